' Fetches a router's current firewall connection table once over the MikroTik API and keeps the
' reply lines in LanAct. The caller must set MyConnection before calling LAN_ACTIVITY, and can
' then poll Ended, which becomes True only after a successful read.
Namespace ZentaLia
Friend Class CurrLanStat
  Friend LanAct As New List(Of String)
  Private USR As List(Of String)
  Friend MyConnection As Settings.Connection

  Sub New(Usr_ As List(Of String))
    USR = Usr_

  End Sub
    Friend Ended As Boolean = False

    Friend Sub LAN_ACTIVITY()
        Dim MTik_Local As MikroTik = Nothing
        Try
            MTik_Local = New MikroTik(MyConnection.GUID)
            ' If connecting or logging in fails, the method returns with Ended still False and
            ' LanAct unchanged.
            If Not IsNothing(MTik_Local.ConnectToMikroTik(False)) Then
                If Not MTik_Local.Login(MyConnection.Login, MyConnection.Pass) Then
                    MTik_Local.Close()
                    Exit Sub
                End If
            Else
                Exit Sub
            End If
            ' API logging is switched off only while the two request lines are sent, and is
            ' restored before the reply is read.
            MTik_Local.TemporaryNoWriteAPIlogs = True

            MTik_Local.Send("/ip/firewall/connection/print", False)
            ' The .proplist word limits each returned connection entry to the five listed
            ' properties.
            MTik_Local.Send("=.proplist=protocol,src-address,dst-address,timeout,tcp-state", True)
            MTik_Local.TemporaryNoWriteAPIlogs = False
            LanAct = MTik_Local.ReadToEnd
            Ended = True
            MTik_Local.Close()
        Catch ex As Exception
            ' Any error is logged and the session is closed where possible; Ended stays False in
            ' this case.
            ErrorToLog(ex)
            If Not IsNothing(MTik_Local) Then
                Try
                    MTik_Local.Close()
                Catch
                End Try
            End If
        End Try
    End Sub
End Class
End Namespace
