''' <summary>
''' Two background helpers: one holds phone numbers and message text for an SMS request, the other
''' downloads one file using the first connection's login and password.
''' </summary>
Class SMS_RequesInfo
    Public TelNumbers As New List(Of String)
    Public Text As String = ""
End Class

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
            ' No UI is shown, the timeout is 60 seconds, and an existing file is overwritten.
            My.Computer.Network.DownloadFile(FileAddress, FilePath, MyParams.ConnectParams(0).Login, MyParams.ConnectParams(0).Pass, False, 60000, True)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
        ' Done is set even after a failed download, so a caller polling it cannot tell success
        ' from failure.
        Done = True
    End Sub
End Class
