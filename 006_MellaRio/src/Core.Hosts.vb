' The console's reverse lookup of an address, for the host names the activity window shows (the
' server's own stands in 003's Core_Base.RoutersAndLogins.vb).
Partial Module Core

    ''' <summary>
    ''' The host name of an address by reverse lookup (PTR record); "" when there is none. The web
    ''' client of the caller is not needed for it.
    ''' </summary>
    Friend Function ReverseIPLookup2(IP As String, WC As MyWebClient) As String
        Try
            Dim Host As String = Net.Dns.GetHostEntry(IP).HostName
            If Host <> IP Then Return Host
        Catch ex As Net.Sockets.SocketException
        End Try
        Return ""
    End Function

End Module
