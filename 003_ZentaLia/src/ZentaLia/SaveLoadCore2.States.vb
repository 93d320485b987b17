Imports ZentaLia.MikroTikObjects

' The states of the LANs and routers that the server sends to its consoles; apart from
' SaveLoadCore2.vb, which the remote console links.
Namespace ZentaLia
Partial Class SaveLoadCore2

#Region "Состояния"
    Friend Function GetLansStates() As String
        Try
            Dim sb = New System.Text.StringBuilder
            For i = MyParams.LansList.Count - 1 To 0 Step -1
                Dim tmpLan = MyParams.LansList(i)
                sb.Append(tmpLan.GUID & "||" & tmpLan.CurDayTraffic & "||" & tmpLan.CurDayTrafficOut & "||" & tmpLan.CurMonthTraffic & "||" &
                     tmpLan.CurMonthTrafficOut & "||" & tmpLan.Traffic & "||" & tmpLan.TrafficOut & "/*\")
            Next
            Return sb.ToString
        Catch ex As Exception
            ErrorToLog(ex)
            ' Any exception discards the partial text and returns "".
            Return ""
        End Try
    End Function

    Friend Function GetMikroTikStates() As String
        Try
            Dim sb As New System.Text.StringBuilder
            For j = MyParams.MTikObjects.Count - 1 To 0 Step -1
                Dim MT = MyParams.MTikObjects(j)
                Dim cntTmp = MT.MyConnection
                ' A router without a connection produces no record at all.
                If IsNothing(cntTmp) Then Continue For
                Dim HAState = ""
                Dim HAStateText = ""
                Dim UserManList As New System.Text.StringBuilder
                For Each ttt In cntTmp.UserManagerCustomers
                    UserManList.Append(ttt & "**")
                Next
                ' Drops the trailing "**" separator. An empty list stays empty.
                If UserManList.Length > 0 Then UserManList.Length -= 2

                Dim AddrList As New System.Text.StringBuilder
                For Each ttt In MT.ServerIPList
                    AddrList.Append(ttt & "**")
                Next
                If AddrList.Length > 0 Then AddrList.Length -= 2

                ' Version 6.10 is reported when the router has no version info.
                Dim Ver As New MikroTik.VerInfo(6, 10, "dbg")
                If Not IsNothing(MT.MTik.Ver) Then Ver = MT.MTik.Ver

                Dim UserManProf As New System.Text.StringBuilder
                For Each je In cntTmp.UserManagerProfiles
                    UserManProf.Append(je & "**")
                Next
                ' HAState and HAStateText are always empty here but keep the later field positions
                ' fixed. True becomes -1 and False 0. Profiles keep their trailing "**", unlike
                ' customers and addresses.
                sb.Append(cntTmp.GUID & "||" & Int(MT.MTik.LogedIn) & "||" & MT.MTik.ErrText & "||" & Ver.MajorVer & "||" & Ver.MinorVer & "||" &
                     HAState & "||" & HAStateText & "||" & MT.MTik.RedAlert & "||" & UserManList.ToString & "||" & Int(cntTmp.FasttrackAlert) & "||" & AddrList.ToString & "||" & Int(cntTmp.Enabled) & "||" & UserManProf.ToString & "/*\")
                UserManList.Length = 0 : UserManList = Nothing
                AddrList.Length = 0 : AddrList = Nothing
            Next
            Return sb.ToString
        Catch ex As Exception
            ErrorToLog(ex, , True)
            Return ""
        End Try
    End Function

#End Region

End Class
End Namespace
