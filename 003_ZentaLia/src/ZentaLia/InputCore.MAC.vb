Namespace ZentaLia
' The MAC check of the input boxes: it looks the address up among the clients' DHCP leases of a
' router (FindUSRindexFromLeaseMAC2), so it stands apart from InputCore.vb, which the remote
' console links.
Partial Module InputCore

    Friend Function CheckMAC(ByRef MAC As String, USR As Integer, Optional TikInd As Integer = -1, Optional NoCheckCollisions As Boolean = False) As Color
        ' BadMAC stays True while the MAC is valid and is set False on any failure.
        Dim BadMAC As Boolean = True
        Dim MP As String = MAC
        If Not MP.Contains(":") Then
            ' A bare "AABBCCDDEEFF" becomes "AA:BB:CC:DD:EE:FF".
            Dim i = 2
            While i < 15 And i < MP.Length
                MP = MP.Insert(i, ":")
                i = i + 3
            End While
        End If
        Dim M() As String = MP.Split(":")
        If M.Length <> 6 Then
            BadMAC = False
        Else
            For Each st As String In M
                st = st.Trim
                Dim Res As Integer = 0
                Try
                    Res = Integer.Parse(st, Globalization.NumberStyles.HexNumber)
                Catch
                    BadMAC = False
                    Exit For
                End Try
                ' A long group such as "FFFFFFFF" parses as -1, which the negative test also
                ' rejects.
                If Res < 0 Or Res > 255 Then
                    BadMAC = False
                    Exit For
                End If
            Next
        End If
        If Not NoCheckCollisions Then
            Dim toNum As Long = 0
            Try
                If MP.Length > 11 Then toNum = Long.Parse(MP.Replace(":", ""), Globalization.NumberStyles.HexNumber)
            Catch

            End Try
            Dim RES As Integer = -1
            ' An unparsable MAC, or one of 11 characters or fewer, leaves toNum at 0 and skips the
            ' owner lookup.
            If toNum <> 0 Then
                Dim TIK As Settings.Connection = Nothing
                If TikInd > -1 And TikInd < MyParams.ConnectParams.Count Then TIK = MyParams.ConnectParams(TikInd)
                FindUSRindexFromLeaseMAC2(toNum, TIK, True, 0, 0, "", RES, -1)
            End If
            If RES > -1 And RES <> USR Then BadMAC = False
        End If

        If Not BadMAC Then Return Bad_Data_Color
        Return Good_Data_Color
    End Function

    ''' <summary>
    ''' The input boxes' form of CheckMAC (the windows call it with the box): checks the box's
    ''' text, shows the result as the box's text colour and returns it.
    ''' </summary>
    Public Function CheckMAC(Box As Control, USR As Integer, Optional TikInd As Integer = -1, Optional NoCheckCollisions As Boolean = False) As Color
        Box.ForeColor = CheckMAC(Box.Text, USR, TikInd, NoCheckCollisions)
        Return Box.ForeColor
    End Function

End Module
End Namespace
