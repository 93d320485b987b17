' Publishes the web subfolder of BILL_DIR to WEB_PATH, either as a local directory copy or through
' FTPclient. Callers set the fields before calling Go, which splits an FTP WEB_PATH into a host
' and a remote folder.
Imports ZentaLia.FTP

Namespace ZentaLia
Class WEB_Uploader
    Friend FTP_Login As String = ""
    Friend FTP_Pass As String = ""
    Friend BILL_DIR As String = ""
    Friend WEB_PATH As String = ""
    Friend myFtp As New FTPclient
    Friend Sub Go()
        Try
            ' An empty login means a local copy, overwriting existing files.
            If FTP_Login.Length = 0 Then
                WriteToLog("Uploading WEB from '" & BILL_DIR & "\web\' to '" & WEB_PATH & "'", False)
                My.Computer.FileSystem.CopyDirectory(BILL_DIR & "\web\", WEB_PATH, True)
                Exit Sub
            End If
            Dim st As String = ""
            ' Mid is 1-based, so position 7 skips the 6-character scheme.
            Dim str1 As String = Mid(WEB_PATH, 7) ''-- crop ftp://
            ' Takes everything after the first slash past the host as the remote folder, without
            ' trailing slashes; with no slash, st stays empty.
            Dim j As Integer = InStr(str1, "/")
            If j > 0 Then
                st = Mid(str1, j + 1).Trim().TrimEnd("/")
            End If


            WriteToLog("Uploading FTP WEB from '" & BILL_DIR & "\web\' to '" & st & "'", False)
            Dim host As String = ""
            If st.Length > 0 Then
                host = WEB_PATH.Remove(WEB_PATH.LastIndexOf(st), st.Length)
            Else
                host = WEB_PATH
            End If
            myFtp.Hostname = host
            myFtp.Username = FTP_Login
            myFtp.Password = FTP_Pass
            myFtp.UploadDirectory(BILL_DIR & "\web\", st, False)
        Catch ex As Exception
            ' Errors are logged, not rethrown.
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub
End Class
End Namespace
