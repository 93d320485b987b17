' Publishes a list of local files and folders to a web target, or removes objects from it, using
' the transport chosen by MyParams.ConfigPathType: a local directory, FTP or SFTP. Each branch
' first creates the destination folders an entry needs, remembering built prefixes so none is made
' twice, and then copies, uploads or deletes each entry. Every entry runs in its own Try, so a
' failure is logged and the rest continue. Go keeps Clobal_stop_timer True for the whole run and
' ends by deleting the optional KillFilder directory, while the parameterless constructor only
' hooks unhandled-exception logging.
Namespace ZentaLia
Class WEBPersonalizeCopy
    ''' <summary>
    ''' Each entry pairs a source path at (0) with a destination at (1), or with the marker
    ''' "~REMOVE_OBJECT~", in which case (0) is the object to delete, relative to the target root;
    ''' the Direct and FTP branches treat a trailing delimiter on (0) as a directory.
    ''' </summary>
    Friend SrcDstList As List(Of String())
    ''' <summary>
    ''' Empty by default, which skips the directory deletion at the end of Go.
    ''' </summary>
    Friend KillFilder As String = ""

    Sub New(ByVal SrcDstList_ As List(Of String()))
        SrcDstList = SrcDstList_
    End Sub

    ''' <summary>
    ''' Runs the whole transfer synchronously; every error inside is caught and logged, so control
    ''' always reaches the KillFilder cleanup and the reset of Clobal_stop_timer.
    ''' </summary>
    Sub Go()

        Clobal_stop_timer = True

        Try

            WriteToLog("Start WEB personalization! Uploading to '" & MyParams.WEBFolder & "' " & SrcDstList.Count & " objects. ", False)

            Select Case MyParams.ConfigPathType

                Case Settings.ConfigPathTypeInfo.Direct

                    Try

                        Dim FolderCreated As New List(Of String)

                        For i = 0 To SrcDstList.Count - 1
                            ' The guard matters because String.Replace throws when its search
                            ' value is empty; with no WEBFolder, no folders are created and the
                            ' copy loop still runs.
                            If MyParams.WEBFolder.Length > 0 Then
                                If SrcDstList(i)(1) <> "~REMOVE_OBJECT~" Then
                                    ' Worked example with delimiter "\": WEBFolder "C:\www" and
                                    ' destination "C:\www\a\b\f.txt" give "\a\b\f.txt", which
                                    ' splits to "", "a", "b", "f.txt"; dropping the last element
                                    ' leaves the folders to build.
                                    Dim adr = SrcDstList(i)(1).Replace(MyParams.WEBFolder, "")
                                    Dim folders = adr.Split(PathDelemiter)
                                    If folders.Length > 1 Then
                                        ReDim Preserve folders(folders.Length - 2)
                                        Dim cumSumFolderS As New Text.StringBuilder
                                        For k = 0 To folders.Length - 1
                                            ' Empty segments, from a leading or doubled delimiter,
                                            ' are skipped, so the example yields only the prefixes
                                            ' "a\" and "a\b\".
                                            If folders(k).Length > 0 Then
                                                cumSumFolderS.Append(folders(k) & PathDelemiter)
                                                If FolderCreated.IndexOf(cumSumFolderS.ToString) < 0 Then
                                                    FolderCreated.Add(cumSumFolderS.ToString)
                                                    Dim sep As String = ""
                                                    ' A delimiter is inserted only when neither side
                                                    ' supplies one, so "C:\www" plus "a\" becomes
                                                    ' "C:\www\a\".
                                                    If Not MyParams.WEBFolder.EndsWith(PathDelemiter) And Not cumSumFolderS.ToString.StartsWith(PathDelemiter) Then sep = PathDelemiter
                                                    If Not IO.Directory.Exists(MyParams.WEBFolder & sep & cumSumFolderS.ToString) Then
                                                        Try
                                                            ' A failed MkDir is ignored here; the later copy
                                                            ' into that folder then fails and is logged.
                                                            MkDir(MyParams.WEBFolder & sep & cumSumFolderS.ToString)
                                                        Catch ex As Exception
                                                        End Try
                                                    End If
                                                End If
                                            End If
                                        Next

                                    End If
                                End If
                            End If
                        Next

                    Catch ex As Exception
                        ' An exception here ends folder creation for all remaining entries, but
                        ' the copy loop below still runs.
                        ErrorToLog(ex, "", True, False, False)
                    End Try

                    ' Copies run only after every folder pass has finished, so parent folders
                    ' exist before any file lands.
                    For i = 0 To SrcDstList.Count - 1
                        Try
                            If SrcDstList(i)(1) <> "~REMOVE_OBJECT~" Then
                                If Right(SrcDstList(i)(0), 1) <> PathDelemiter Then
                                    ' A missing source file is skipped without logging; an
                                    ' existing destination is overwritten.
                                    If IO.File.Exists(SrcDstList(i)(0)) Then
                                        IO.File.Copy(PreparePath(SrcDstList(i)(0)), PreparePath(SrcDstList(i)(1)), True)
                                    End If
                                Else
                                    CopyFilesRecursively(PreparePath(SrcDstList(i)(0)), PreparePath(SrcDstList(i)(1)), "")
                                End If
                            Else
                                ' For removals, (0) is appended to WEBFolder after its trailing
                                ' delimiter is trimmed, so "C:\www\" and "\old.txt" join as
                                ' "C:\www\old.txt".
                                If Right(SrcDstList(i)(0), 1) <> PathDelemiter Then
                                    If IO.File.Exists(MyParams.WEBFolder.TrimEnd(PathDelemiter) & PreparePath(SrcDstList(i)(0))) Then
                                        IO.File.Delete(MyParams.WEBFolder.TrimEnd(PathDelemiter) & PreparePath(SrcDstList(i)(0)))
                                    End If
                                Else
                                    ' Deletes the folder with all its contents; a missing folder
                                    ' throws and is logged by the per-entry Catch.
                                    IO.Directory.Delete(MyParams.WEBFolder.TrimEnd(PathDelemiter) & PreparePath(SrcDstList(i)(0)), True)
                                End If
                            End If
                        Catch ex As Exception
                            ErrorToLog(ex, "", True, False, False)
                        End Try
                    Next
                    ' Runs this shell command only after the Direct branch, never after FTP or
                    ' SFTP.
                    Core_Win.WinShell("NET START Apache", AppWinStyle.Hide, True, -1)

                Case Settings.ConfigPathTypeInfo.FTP

                    Dim Site As String = ""

                    Dim CutEnd As String = Mid(MyParams.WEBFolder, 7)

                    Dim st = InStr(CutEnd, "/")
                    If st > 0 Then
                        Site = Mid(CutEnd, st + 1).Trim.TrimEnd("/")
                    End If

                    Dim MyFTPFolder As String = ""
                    If Site.Length > 0 Then
                        ' Guarded because an empty folder name has nothing to remove. Only the last
                        ' occurrence, the folder itself, is removed, so the host name stays whole.
                        MyFTPFolder = MyParams.WEBFolder.Remove(MyParams.WEBFolder.LastIndexOf(Site), Site.Length)
                    Else
                        MyFTPFolder = MyParams.WEBFolder
                    End If

                    If MyFTPFolder.EndsWith("//") Then MyFTPFolder = Mid(MyFTPFolder, 1, MyFTPFolder.Length - 1)

                    Dim Ftp As New FTPclient(MyFTPFolder, MyParams.WEB_FTP_Login, MyParams.WEB_FTP_Pass)

                    ' Any error text from the constructor abandons the run. Exit Select still
                    ' reaches the KillFilder cleanup and the clearing of Clobal_stop_timer.
                    If Ftp.ErrText.Length > 1 Then
                        WriteToLog(Ftp.ErrText, False)
                        Exit Select
                    End If

                    Dim FolderCreated As New List(Of String)

                    Try

                        For i = 0 To SrcDstList.Count - 1
                            If SrcDstList(i)(1) <> "~REMOVE_OBJECT~" Then
                                Dim adr = SrcDstList(i)(1).Replace(MyFTPFolder, "").Replace("\", "/")
                                Dim folders = adr.Split("/")
                                If folders.Length > 1 Then
                                    ReDim Preserve folders(folders.Length - 2)
                                    Dim cumSumFolderS As New Text.StringBuilder
                                    For k = 0 To folders.Length - 1
                                        cumSumFolderS.Append(folders(k) & "/")
                                        If FolderCreated.IndexOf(cumSumFolderS.ToString) < 0 Then
                                            FolderCreated.Add(cumSumFolderS.ToString)
                                            Try
                                                Ftp.FtpCreateDirectory(cumSumFolderS.ToString)
                                            Catch ex As Exception
                                                ErrorToLog(ex, "", True, False, False)
                                            End Try
                                        End If
                                    Next
                                End If
                            End If
                        Next

                    Catch ex As Exception
                        ' An error outside the per-folder Try stops creating further folders;
                        ' uploads still follow.
                        ErrorToLog(ex, "", False, False, False)
                    End Try

                    For i = 0 To SrcDstList.Count - 1
                        ' Cleared before each entry so a message left by the previous transfer is
                        ' not logged again.
                        Ftp.ErrText = ""
                        If SrcDstList(i)(1) <> "~REMOVE_OBJECT~" Then
                            If Right(SrcDstList(i)(0), 1) <> PathDelemiter Then
                                Try
                                    Ftp.Upload(PreparePath(SrcDstList(i)(0)), SrcDstList(i)(1).Replace(MyFTPFolder, ""), MyParams.WEB_FTP_PassiveMode)
                                    If Ftp.ErrText.Length > 3 Then
                                        WriteToLog(Ftp.ErrText, False)
                                    End If
                                Catch ex As Exception
                                    ErrorToLog(ex, "", True, False, False)
                                End Try
                            Else
                                Try
                                    ' Trailing separators are trimmed from both paths and
                                    ' backslashes become slashes in the remote one.
                                    Ftp.UploadDirectory(PreparePath(SrcDstList(i)(0)).TrimEnd(PathDelemiter).TrimEnd("/"), SrcDstList(i)(1).Replace(MyFTPFolder, "").TrimEnd(PathDelemiter).TrimEnd("/").Replace("\", "/"), False, MyParams.WEB_FTP_PassiveMode)
                                    If Ftp.ErrText.Length > 3 Then
                                        WriteToLog(Ftp.ErrText, False)
                                    End If
                                Catch ex As Exception
                                    ErrorToLog(ex, "", True, False, False)
                                End Try
                            End If
                        Else
                            If Right(SrcDstList(i)(0), 1) <> PathDelemiter Then
                                Try
                                    ' For removals, the source text itself, with slashes, is the
                                    ' remote path relative to the FTP root.
                                    Ftp.FtpDelete(SrcDstList(i)(0).Replace("\", "/"))
                                    If Ftp.ErrText.Length > 3 Then
                                        WriteToLog(Ftp.ErrText, False)
                                    End If
                                Catch ex As Exception
                                    ErrorToLog(ex, "", True, False, False)
                                End Try
                            Else
                                Try
                                    Ftp.FtpDeleteDirectory(SrcDstList(i)(0).TrimEnd(PathDelemiter).TrimEnd("/").Replace("\", "/"))
                                    If Ftp.ErrText.Length > 3 Then
                                        WriteToLog(Ftp.ErrText, False)
                                    End If
                                Catch ex As Exception
                                    ErrorToLog(ex, "", True, False, False)
                                End Try
                            End If
                        End If
                    Next

                Case Settings.ConfigPathTypeInfo.SFTP

                    Dim Site As String = ""

                    Dim CutEnd As String = Mid(MyParams.WEBFolder, 8)

                    Dim st = InStr(CutEnd, "/")
                    Dim SFTPLogin As String = ""
                    Dim SFTPIP As String = ""
                    If st > 0 Then
                        SFTPLogin = Mid(MyParams.WEBFolder, 8, st - 1)
                        Site = Mid(CutEnd, st).Trim.TrimEnd("/")
                    Else
                        SFTPLogin = Mid(MyParams.WEBFolder, 8)
                    End If

                    Dim sftpPort As Integer = 22

                    Dim parts = SFTPLogin.Split(":")
                    ' SFTPIP keeps the full "host:2222" text, which is later stripped from
                    ' destinations, while SFTPLogin is cut to the host alone.
                    SFTPIP = SFTPLogin

                    ' The port changes only when the part after the colon is numeric; otherwise
                    ' the whole text stays the host and port 22 is used.
                    If parts.Length > 1 Then
                        If IsNumeric(parts(1)) Then
                            sftpPort = CInt(parts(1))
                            SFTPLogin = parts(0)
                        End If
                    End If

                    ' Resets the shared upload counter before this run.
                    CurSFTPFilesUploaded = 0

                    ' A WEBFolder with no path part falls back to the configured SFTP path.
                    If Site.Length = 0 Then Site = MyParams.SFTP_Path

                    ' The Using block disposes the client even when an exception leaves the
                    ' branch.
                    Using SftpClient = New Renci.SshNet.SftpClient(SFTPLogin, sftpPort, MyParams.WEB_FTP_Login, MyParams.WEB_FTP_Pass)

                        SftpClient.Connect()

                        ' If the connection is not established, nothing is transferred and nothing
                        ' is logged.
                        If SftpClient.IsConnected Then

                            ' A missing Site throws here; the outer Catch then abandons every SFTP
                            ' entry.
                            SftpClient.ChangeDirectory(Site)

                            Dim FolderCreated As New List(Of String)

                            ' Unlike the other branches, folder creation and transfer happen
                            ' together, entry by entry.
                            For i = 0 To SrcDstList.Count - 1
                                If SrcDstList(i)(1) <> "~REMOVE_OBJECT~" Then
                                    Dim Info = Mid(SrcDstList(i)(1), 8)
                                    Dim adr = Info.Replace("\", "/")
                                    Dim folders = adr.Split("/")
                                    If folders.Length > 1 Then
                                        ReDim Preserve folders(folders.Length - 2)
                                        Dim cumSumFolderS As New Text.StringBuilder
                                        ' Starting at 1 skips the host segment, so only "a/" and
                                        ' "a/b/" are built.
                                        For k = 1 To folders.Length - 1
                                            cumSumFolderS.Append(folders(k) & "/")
                                            If FolderCreated.IndexOf(cumSumFolderS.ToString) < 0 Then
                                                FolderCreated.Add(cumSumFolderS.ToString)
                                                Try
                                                    ' The Replace collapses a doubled slash when Site
                                                    ' already ends with one, giving "/data/a/" in the
                                                    ' example.
                                                    Dim PathToCheck = (Site & "/").Replace("//", "/") & cumSumFolderS.ToString
                                                    If Not SftpClient.Exists(PathToCheck) Then
                                                        SftpClient.CreateDirectory(PathToCheck)
                                                    End If
                                                Catch ex As Exception
                                                    ErrorToLog(ex, "", True, False, False)
                                                End Try
                                            End If
                                        Next

                                    End If
                                End If

                                Try
                                    If SrcDstList(i)(1) <> "~REMOVE_OBJECT~" Then
                                        ' Directory versus file is read from the local file system
                                        ' here; a missing source throws and is logged for this
                                        ' entry alone.
                                        Dim attr = IO.File.GetAttributes(SrcDstList(i)(0))
                                        Dim IsDirectory As Boolean
                                        'detect whether its a directory or file
                                        IsDirectory = (attr And IO.FileAttributes.Directory) = IO.FileAttributes.Directory
                                        If IsDirectory Then
                                            ' Substring(7) drops the scheme and removing SFTPIP
                                            ' drops the host, so the example destination becomes
                                            ' "/data/a/b/f.txt".
                                            SFTP_UploadDirectory(SftpClient, PreparePath(SrcDstList(i)(0)), Site & SrcDstList(i)(1).Substring(7).Replace(SFTPIP, "").Replace("\", "/"))
                                        Else
                                            SFTP_UploadFile(SftpClient, PreparePath(SrcDstList(i)(0)), Site & SrcDstList(i)(1).Substring(7).Replace(SFTPIP, "").Replace("\", "/"))
                                        End If
                                    Else
                                        ' Removals cannot inspect local attributes, so a trailing
                                        ' slash marks a directory; "\a\old\" becomes
                                        ' "/data/a/old/".
                                        Dim IsDirectory As Boolean = SrcDstList(i)(0).Replace("\", "/").EndsWith("/")
                                        If IsDirectory Then
                                            DeleteDirectory(SftpClient, Site & SrcDstList(i)(0).Replace("\", "/"))
                                        Else
                                            SftpClient.DeleteFile(Site & SrcDstList(i)(0).Replace("\", "/"))
                                        End If
                                    End If
                                Catch ex As Exception
                                    ErrorToLog(ex, "", True, False, False)
                                End Try
                            Next
                        Else
                        End If

                    End Using

            End Select

        Catch ex As Exception
            ' Catches errors outside the per-entry handlers, such as a failed SFTP connect, so the
            ' cleanup below still runs.
            ErrorToLog(ex, "", True, False, False)
        End Try

        Try
            ' The directory is deleted whatever the transfer's outcome.
            If KillFilder.Length > 0 Then
                If IO.Directory.Exists(KillFilder) Then
                    IO.Directory.Delete(KillFilder, True)
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try

        ' Reached after any error caught above.
        Clobal_stop_timer = False

    End Sub

    ''' <summary>
    ''' Empties the remote directory depth-first and then removes it, since an SFTP server removes
    ''' only empty directories.
    ''' </summary>
    Private Sub DeleteDirectory(client As Renci.SshNet.SftpClient, path As String)
        For Each file As Renci.SshNet.Sftp.SftpFile In client.ListDirectory(path)
            ' ListDirectory also returns the "." and ".." entries, and recursing into them would
            ' loop over the same or the parent directory.
            If file.Name <> "." AndAlso file.Name <> ".." Then
                If file.IsDirectory Then
                    'recurse into the directory
                    DeleteDirectory(client, file.FullName)
                Else
                    'delete file
                    client.DeleteFile(file.FullName)
                End If
            End If
        Next
        'delete the directory
        client.DeleteDirectory(path)
    End Sub

    ''' <summary>
    ''' Logs exceptions that no handler caught anywhere in the application domain.
    ''' </summary>
    Private Sub MyExHandler(ByVal sender As Object, ByVal args As UnhandledExceptionEventArgs)
        ErrorToLog(args.ExceptionObject, "", False, False, False)
    End Sub

    ''' <summary>
    ''' Only hooks the domain's unhandled-exception event; SrcDstList is left unset, so the work
    ''' list must come from the other constructor.
    ''' </summary>
    Friend Sub New()
        Dim Domain As AppDomain = AppDomain.CurrentDomain
        AddHandler Domain.UnhandledException, New UnhandledExceptionEventHandler(AddressOf MyExHandler)
    End Sub

End Class
End Namespace
