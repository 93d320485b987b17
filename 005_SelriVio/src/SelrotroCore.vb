Imports System.IO
Imports Renci.SshNet

Module SelrotroCore

    ''' <summary>
    ''' The web-files upload behind ProgressForm: BILL_DIR goes to WEB_PATH, which is an
    ''' "ftp://host/dir" address, an "sftp://host[:port][/dir]" address or a local folder.
    ''' Progress is kept in myFtp.FilesUploaded, CurSFTPFilesUploaded or FilesCopied, the current
    ''' file in myFtp.CurFileUploading or CurSFTPFileUploading; BreakUploading stops a copy.
    ''' </summary>
    Friend Class ProgressForm2
        Friend FTP_Login As String = ""
        Friend FTP_Pass As String = ""
        Friend SFTP_Path As String = ""
        Friend BILL_DIR As String = ""
        Friend WEB_PATH As String = ""
        Friend myFtp As New FTPclient

        Friend Sub ProgressForm_Shown()
            Try
                If WEB_PATH.ToUpper.StartsWith("FTP") Then
                    ' As in WEB_Uploader: "ftp://host/dir/" gives the host "ftp://host/" and the
                    ' folder "dir".
                    Dim st As String = ""
                    Dim str1 As String = Mid(WEB_PATH, 7)
                    Dim j As Integer = InStr(str1, "/")
                    If j > 0 Then st = Mid(str1, j + 1).Trim().TrimEnd("/")
                    myFtp.Hostname = If(st.Length > 0, WEB_PATH.Replace(st, ""), WEB_PATH)
                    myFtp.Username = FTP_Login
                    myFtp.Password = FTP_Pass
                    WriteToLog("Uploading FTP WEB from '" & BILL_DIR & "' to '" & st & "'")
                    myFtp.UploadDirectory(PreparePath(BILL_DIR), st, False, MyParams.WEB_FTP_PassiveMode)
                    If myFtp.ErrText.Length > 0 Then WriteToLog(myFtp.ErrText)
                ElseIf WEB_PATH.ToUpper.StartsWith("SFTP") Then
                    UploadSFTP()
                Else
                    WriteToLog("Uploading WEB from '" & BILL_DIR & "' to '" & WEB_PATH & "'")
                    FilesCopied = 0
                    CopyFolder(New DirectoryInfo(PreparePath(BILL_DIR)), PreparePath(WEB_PATH))
                End If
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
        End Sub

        Private Sub CopyFolder(Src As DirectoryInfo, Dst As String)
            Directory.CreateDirectory(Dst)
            For Each f As FileInfo In Src.GetFiles()
                If BreakUploading Then Exit Sub
                CurSFTPFileUploading = f.Name
                f.CopyTo(Path.Combine(Dst, f.Name), True)
                FilesCopied += 1
                Application.DoEvents()
            Next
            For Each d As DirectoryInfo In Src.GetDirectories()
                If BreakUploading Then Exit Sub
                CopyFolder(d, Path.Combine(Dst, d.Name))
            Next
        End Sub

        ''' <summary>
        ''' As in BG_Class: a path in the address replaces SFTP_Path; the port is 22 unless given.
        ''' </summary>
        Private Sub UploadSFTP()
            Dim CheckSRV As String = Mid(WEB_PATH, 8)
            Dim WorkPath As Integer = InStr(CheckSRV, "/")
            Dim SFTPServer As String = CheckSRV
            Dim PathAfter As String = ""
            If WorkPath > 0 Then
                SFTPServer = Mid(CheckSRV, 1, WorkPath - 1)
                PathAfter = Mid(CheckSRV, WorkPath).Trim.TrimEnd("/")
            End If
            Dim Port As Integer = 22
            Dim tmpA = SFTPServer.Split(":")
            If tmpA.Length > 1 AndAlso IsNumeric(tmpA(1)) Then
                Port = tmpA(1)
                SFTPServer = tmpA(0)
            End If
            Dim DstPath As String = SFTP_Path
            If PathAfter.Trim.Length > 1 Then DstPath = PathAfter
            WriteToLog("Uploading SFTP WEB from '" & BILL_DIR & "' to '" & DstPath & "'")
            CurSFTPFilesUploaded = 0
            Using MyClient As New SftpClient(SFTPServer, Port, FTP_Login, FTP_Pass)
                MyClient.Connect()
                UploadSFTPFolder(MyClient, New DirectoryInfo(PreparePath(BILL_DIR)), DstPath.TrimEnd("/"))
                MyClient.Disconnect()
            End Using
        End Sub

        Private Sub UploadSFTPFolder(MyClient As SftpClient, Src As DirectoryInfo, Dst As String)
            If Dst.Length > 0 AndAlso Not MyClient.Exists(Dst) Then MyClient.CreateDirectory(Dst)
            For Each f As FileInfo In Src.GetFiles()
                If BreakUploading Then Exit Sub
                CurSFTPFileUploading = f.Name
                Using fs As FileStream = f.OpenRead()
                    MyClient.UploadFile(fs, Dst & "/" & f.Name, True)
                End Using
                CurSFTPFilesUploaded += 1
                Application.DoEvents()
            Next
            For Each d As DirectoryInfo In Src.GetDirectories()
                If BreakUploading Then Exit Sub
                UploadSFTPFolder(MyClient, d, Dst & "/" & d.Name)
            Next
        End Sub
    End Class
End Module
