' Holds two jobs that log and swallow their own errors: a file download using the first
' connection's login and password, and a MAC lookup for a user's first IP address.
Namespace ZentaLia
Class BG_File_Downloader
    Private FileAddress As String = ""
    Private FilePath As String = ""
    Public Done As Boolean = False
    Public Sub New(FileAddress_ As String, FilePath_ As String)
        FileAddress = FileAddress_
        FilePath = FilePath_
    End Sub
    Public Sub Go()
        Try
            My.Computer.Network.DownloadFile(FileAddress, FilePath, MyParams.ConnectParams(0).Login, MyParams.ConnectParams(0).Pass, False, 60000, True)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        ' Set even after a logged failure, so Done means the attempt ended, not that the file
        ' exists.
        Done = True
    End Sub
End Class
Class BG_Funcs
    Friend Usr As User
    Friend Sub _GetMAC()
        Try
            Dim Mac As String = GetMac(Usr.Autorize.IP_MAC(0).IP, Usr, True)
            If Mac.Length > 0 Then Usr.Autorize.IP_MAC(0).MAC = Mac
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
End Class
End Namespace
