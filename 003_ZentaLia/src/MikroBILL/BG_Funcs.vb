' Looks up a MAC address for the first IP_MAC entry of Usr and stores it only when the lookup
' returns non-empty text; any exception is logged.
Namespace ZentaLia
Class BG_Funcs
    Friend Usr As User
    Friend Sub _GetMAC()
        Try
            Dim GetM As String = GetMac(Usr.Autorize.IP_MAC(0).IP, Usr, True)
            If GetM.Length > 0 Then Usr.Autorize.IP_MAC(0).MAC = GetM
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

End Class
End Namespace
