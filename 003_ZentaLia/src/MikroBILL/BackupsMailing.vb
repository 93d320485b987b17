' Builds a dated backup archive and delivers it. The constructor copies a settings file into the
' Backup folder, and Go then does the rest in order: it dumps the listed database tables to .sql
' files through DumpTable, zips those dumps with the settings copy, and deletes the sources. Go
' then runs each queued delivery (mail, BackupToFTP, or a folder copy) and prunes old archives and
' dumps. Results and timestamps are written back into the shared MyParams object, and every
' failure is logged rather than thrown.
Imports Renci.SshNet
Imports System.Text
Imports System.IO
Imports Ionic.Zip

Namespace ZentaLia
''' <summary>
''' Create one instance per backup run, fill ActionType, and then call Go once.
''' </summary>
Class BackupsMailing
    Friend Property NewFileName As String = ""
    ''' <summary>
    ''' When empty, the archive is named after today's date; otherwise this text plus ".zip" is
    ''' used.
    ''' </summary>
    Friend ForceBackUPName As String = ""
    ''' <summary>
    ''' Delivery codes handled by Go: 0 sends mail, 1 calls BackupToFTP, 2 copies to
    ''' MyParams.BackupFolderPath. Duplicate codes repeat the delivery, and an empty list leaves
    ''' only the local archive.
    ''' </summary>
    Friend ActionType As New List(Of Byte)
    Public Sub New(NewFileName_ As String)
        NewFileName = NewFileName_

        Try
            ' The settings file is copied into the Backup folder, and Go later zips and deletes
            ' NewFileName. If the copy fails, NewFileName is cleared so the original is kept.
            File.Copy(NewFileName, PreparePath(ConfPath & "\Backup\" & IO.Path.GetFileName(NewFileName_)), True)
            NewFileName = PreparePath(ConfPath & "\Backup\" & IO.Path.GetFileName(NewFileName_))
        Catch ex As Exception
            NewFileName = ""
            ErrorToLog(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Tables dumped when MyParams.UseDBBackup is set. Go appends "objects" to this array only when
    ''' MyParams.UseObjectsDBbackup is set.
    ''' </summary>
    Friend Tables() As String = {"moneys", "cards", "tickets", "sms_templates", "liqpay_params", "yandex_params",
        "toponyms", "fields", "stock_types", "payment_params", "operations_businessru", "stock",
        "ticket_types"}

    ''' <summary>
    ''' Runs the whole pipeline. Each stage has its own Try, so a failed dump, file or delivery is
    ''' logged and the later stages still run, except after an out-of-memory flag during dumping.
    ''' </summary>
    Public Sub Go()
        Try
            Dim strBack = ""
            If MyParams.BackUpName.Length > 0 Then strBack = " [" & MyParams.BackUpName & "] "

            If MyParams.UseDBBackup Then
                If MyParams.UseObjectsDBbackup Then
                    ' Grows the array by one slot so "objects" becomes the last table dumped and
                    ' zipped.
                    ReDim Preserve Tables(Tables.Length)
                    Tables(Tables.Length - 1) = "objects"
                End If

                WriteToLog(Strings(899), False)
                Dim SQLobj As New SQL("", False, MyParams.UseMySQL, False, True, False, False, False, True, False, 0)
                If SQLobj.isConnected Then
                    For Each Tab In Tables
                        DumpTable(SQLobj, Tab)
                        ' Stops the run before any archive is built, so no partial zip is created
                        ' or sent.
                        If OUT_OF_MEMORY_ERROR Then Exit Sub
                    Next
                Else
                    WriteToLog(Strings(898), False)
                End If
            End If
            Dim Files() As String = {}

            If MyParams.UseDBBackup Then
                ' These names must match the ones DumpTable writes into the Backup folder
                ' (unpadded day and month), or the dumps are left out of the archive.
                ReDim Preserve Files(Tables.Length - 1)
                Try
                    For i As Integer = 0 To Tables.Length - 1
                        Files(i) = PreparePath(ConfPath & "\Backup\" & Tables(i) & "_" & Today.Day & "." & Today.Month & "." & Today.Year & ".sql")
                    Next
                Catch ex As Exception
                    ErrorToLog(ex, "", True)
                End Try
            End If

            ' The settings copy always goes last. If the constructor cleared it, the Exists check
            ' below skips it.
            ReDim Preserve Files(Files.Length)
            Files(Files.Length - 1) = NewFileName

            Dim ZipName As String = ""

            Dim dtToday = Today
            Dim NewTodayDay As String = dtToday.Day
            ' Zero-pads so the archive name has the same width every day; day 5 and month 3 give
            ' "05.03.<year>.zip".
            If NewTodayDay.Length = 1 Then NewTodayDay = "0" & NewTodayDay
            Dim NewMonthDay As String = dtToday.Month
            If NewMonthDay.Length = 1 Then NewMonthDay = "0" & NewMonthDay

            If ForceBackUPName.Length = 0 Then
                ZipName = NewTodayDay & "." & NewMonthDay & "." & Today.Year & ".zip"
            Else
                ZipName = ForceBackUPName & ".zip"
            End If

            Dim ZipPath = PreparePath(ConfPath & "\Backup\" & ZipName)
            Dim ZipF As ZipFile = New ZipFile
            ZipF.UseUnicodeAsNecessary = True
            ' Forces Zip64 when the x64 flag is set, independent of archive size.
            If x64 Then ZipF.UseZip64WhenSaving = Zip64Option.Always
            ZipF.CompressionLevel = Ionic.Zlib.CompressionLevel.Default
            For Each File In Files
                Try
                    ' Missing files, such as a table whose dump failed, are skipped silently, and
                    ' "\" stores each file at the archive root.
                    If System.IO.File.Exists(File) Then ZipF.AddFile(File, "\")
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
            Next
            ZipF.Save(ZipPath)
            ZipF.Dispose()
            ZipF = Nothing

            ' Removes the zipped sources from the Backup folder, leaving only the archive there;
            ' DumpTable's working copies in ConfPath are not touched.
            For i As Integer = 0 To Files.Length - 1
                Try
                    System.IO.File.Delete(Files(i))
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
            Next

            For Each act In ActionType
                If act = 0 Then  'Mail
                    Try
                        ' The body gets the backup-name tag via strBack, while the subject is
                        ' formatted with an empty tag.
                        Dim Mail As New MikroBILL.Mail(MyParams.MailInfo.SrvAcc, String.Format(Strings(893), strBack))
                        Mail.Subject = String.Format(Strings(893), "")
                        Mail.AttachFile.Add(ZipPath)
                        Mail.SendMail()
                        ' Success and failure are recorded in MyParams, and LastEmailBackupTime
                        ' only moves on success.
                        If Not Mail.ErrDetected Then
                            MyParams.LastSendBackupError = False
                            WriteToLog(Strings(896), False)
                            MyParams.LastEmailBackupTime = Now
                        Else
                            MyParams.LastSendBackupError = True
                            WriteToLog(Strings(895) & " " & Mail.ErrorText, False)
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex, "", True)
                    End Try
                ElseIf act = 1 Then 'FTP
                    BackupToFTP(ZipPath, ZipName)
                ElseIf act = 2 Then
                    ' A folder setting of two characters or fewer counts as unset, and the copy is
                    ' skipped.
                    If MyParams.BackupFolderPath.Length > 2 Then
                        Try

                            IO.File.Copy(ZipPath, MikroBILL.PreparePath($"{MyParams.BackupFolderPath.TrimEnd(PathDelemiter)}\{ZipName}"), True)
                            WriteToLog(Strings(1082), False)
                        Catch ex As Exception
                            WriteToLog($"{Strings(1083)} {ex.Message}", False)
                        End Try
                    End If
                End If
            Next

            Dim Files2 As New List(Of String)
            ' Pruning scans the whole Backup folder, so any .zip, .xml or .sql there is a
            ' candidate, not just files from this run.
            Files2.AddRange(Directory.GetFiles(PreparePath(ConfPath & "\Backup\"), "*.zip"))
            Files2.AddRange(Directory.GetFiles(PreparePath(ConfPath & "\Backup\"), "*.xml"))
            Files2.AddRange(Directory.GetFiles(PreparePath(ConfPath & "\Backup\"), "*.sql"))

            For Each F In Files2
                Try
                    Dim fn As String = Path.GetFileNameWithoutExtension(F)
                    Dim ex As String = Path.GetExtension(F).ToLower
                    If ex = ".zip" Then
                        ' Only names of the form d.m.yyyy are dated. A ForceBackUPName archive
                        ' that does not split into three numbers is never pruned.
                        Dim arr() = fn.Split("."c)
                        If arr.Length = 3 Then
                            If IsNumeric(arr(0)) And IsNumeric(arr(1)) And IsNumeric(arr(2)) Then
                                Dim fd As New Date(arr(2), arr(1), arr(0))
                                ' Age is counted in whole 30-day blocks, so 95 days gives 3, and
                                ' the file is deleted once that exceeds BackUPsaveTime.
                                If (Now - fd).TotalDays \ 30 > MyParams.BackUPsaveTime Then
                                    Try
                                        IO.File.Delete(F)
                                    Catch ex1 As Exception
                                        ErrorToLog(ex1)
                                    End Try
                                End If
                            End If
                        End If
                    ElseIf ex = ".sql" Then
                        ' Takes the text after the last underscore, so "sms_templates_5.3.<year>"
                        ' still yields the date part.
                        Dim arr() = fn.Split("_"c)
                        arr = arr(arr.Length - 1).Split(".")
                        If arr.Length = 3 Then
                            If IsNumeric(arr(0)) And IsNumeric(arr(1)) And IsNumeric(arr(2)) Then
                                Dim fd As New Date(arr(2), arr(1), arr(0))
                                If (Now - fd).TotalDays \ 30 > MyParams.BackUPsaveTime Then
                                    Try
                                        IO.File.Delete(F)
                                    Catch ex1 As Exception
                                        ErrorToLog(ex1)
                                    End Try
                                End If
                            End If
                        End If
                    Else
                        ' Files without a date in their name, such as the .xml files, are aged by
                        ' last write time instead.
                        Dim fd As New FileInfo(F)
                        If (Now - fd.LastWriteTime).TotalDays \ 30 > MyParams.BackUPsaveTime Then
                            Try
                                IO.File.Delete(F)
                            Catch ex1 As Exception
                                ErrorToLog(ex1)
                            End Try
                        End If
                    End If
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Uploads the archive over FTP or SFTP depending on MyParams.FTP_BackupUseSFTP, and records
    ''' the outcome in LastSendBackupError2.
    ''' </summary>
    Public Sub BackupToFTP(Target As String, ZipName As String)
        Try
            If Not MyParams.FTP_BackupUseSFTP Then
                If Not MyParams.Backup_FTP_Path.ToUpper.Contains("FTP://") Then MyParams.Backup_FTP_Path = "ftp://" & MyParams.Backup_FTP_Path
            Else
                If Not MyParams.Backup_FTP_Path.ToUpper.Contains("SFTP://") Then MyParams.Backup_FTP_Path = "sftp://" & MyParams.Backup_FTP_Path
            End If

            If Not MyParams.FTP_BackupUseSFTP Then
                Dim Path_ As String = ""
                Dim ftpPath = Mid(MyParams.Backup_FTP_Path, 7)
                Dim FirstSlash = InStr(2, ftpPath, "/")
                If FirstSlash > 0 Then Path_ = Mid(ftpPath, FirstSlash + 1).Trim.TrimEnd("/")
                Dim FTPworkPath As String = ""
                If Path_.Length > 0 Then
                    FTPworkPath = Mid(MyParams.Backup_FTP_Path, 1, 6 + FirstSlash - 1)
                Else
                    FTPworkPath = MyParams.Backup_FTP_Path
                End If

                FTPworkPath = FTPworkPath.Replace("///", "//").TrimEnd("/").Trim
                Dim ftp As New FTPclient(FTPworkPath, MyParams.Backup_FTP_Login, MyParams.Backup_FTP_Pass)

                Try
                    ' Removes any same-named remote archive first; errors are ignored because the
                    ' file may not exist.
                    ftp.FtpDelete(Path_ & "/" & ZipName)
                Catch ex As Exception
                End Try
                ' Cleared so that only an error from this upload is checked below.
                ftp.ErrText = ""
                ftp.Upload(Target.TrimEnd("/"), Path_ & "/" & ZipName, MyParams.Backup_FTP_PassiveMode)
                If ftp.ErrText.Length > 0 Then
                    WriteToLog(Strings(1072) & ftp.ErrText, False)
                    MyParams.LastSendBackupError2 = True
                    Exit Sub
                End If
                WriteToLog(Strings(1071), False)
            Else
                Try
                    Dim SFTPpath As String = ""
                    Dim ftpPath = Mid(MyParams.Backup_FTP_Path, 8)
                    Dim FirstSlash = InStr(ftpPath, "/")
                    Dim SFTPserver As String = ""
                    If FirstSlash > 0 Then
                        SFTPserver = Mid(MyParams.Backup_FTP_Path, 8, FirstSlash - 1)
                        SFTPpath = Mid(ftpPath, FirstSlash).Trim.TrimEnd("/")
                    Else
                        SFTPserver = Mid(MyParams.Backup_FTP_Path, 8)
                    End If

                    Dim port = 22
                    ' A numeric suffix after a colon overrides the default port 22; otherwise the
                    ' text is used unchanged as the host.
                    Dim arrSS = SFTPserver.Split(":"c)
                    If arrSS.Length > 1 Then
                        If IsNumeric(arrSS(1)) Then
                            port = arrSS(1)
                            SFTPserver = arrSS(0)
                        End If
                    End If

                    Using sftp As New SftpClient(SFTPserver, port, MyParams.Backup_FTP_Login, MyParams.Backup_FTP_Pass)
                        sftp.Connect()

                        If sftp.IsConnected Then
                            ' The SFTP target folder comes from FTP_BackupSFTPpath rather than the
                            ' URL, and the remote name is the local archive's file name.
                            sftp.ChangeDirectory(MyParams.FTP_BackupSFTPpath)
                            SFTP_UploadFile(sftp, Target.TrimEnd("/"), MyParams.FTP_BackupSFTPpath.TrimEnd("/") & "/" & IO.Path.GetFileName(Target.TrimEnd("/")))
                        End If
                    End Using
                Catch ex As Exception
                    ErrorToLog(ex, "", True)
                    MyParams.LastSendBackupError2 = True
                    Exit Sub
                End Try
            End If

            ' Reached only when neither branch exited early, and it also sets LastEmailBackupTime.
            MyParams.LastSendBackupError2 = False
            MyParams.LastEmailBackupTime = Now
        Catch ex As Exception
            MyParams.LastSendBackupError2 = True
            ErrorToLog(ex, Strings(1072))
        End Try
    End Sub

    ''' <summary>
    ''' Writes one table as a replayable SQL script to ConfPath, then copies it into the Backup
    ''' folder under the dated name Go expects. The script records DB_VER, drops and recreates the
    ''' table, and wraps row INSERTs in LOCK TABLES and UNLOCK TABLES.
    ''' </summary>
    Public Sub DumpTable(SQLobj As SQL, Tablename As String)
        Try
            Dim utf8WithoutBom As New UTF8Encoding(False)
            If System.IO.File.Exists(PreparePath(ConfPath & "\" & Tablename & ".sql")) Then System.IO.File.Delete(PreparePath(ConfPath & "\" & Tablename & ".sql"))
            ' The row count sets how many LIMIT pages are read below.
            Dim C = CInt(SQLobj.ReadSQLQuery("SELECT COUNT(1) FROM `" & Tablename & "`", False)(0)(0))
            Dim ctable = SQLobj.ReadSQLQuery("SHOW CREATE TABLE `" & Tablename & "`", False)(0)(1)
            Dim CreateTable As String = ""
            If TypeOf ctable Is Byte() Then
                ' SHOW CREATE TABLE can return the statement as bytes, so it is decoded before
                ' use.
                CreateTable = GetStringFromByteArray(ctable, True) & ";"
            Else
                CreateTable = ctable & ";"
            End If

            Dim DBver As Integer = 316
            Try
                ' Keeps the fallback value when the workparams lookup fails.
                DBver = SQLobj.ReadSQLQuery("SELECT `param_value` FROM `workparams` WHERE `param_name`='DB_VER';", False)(0)(0)
            Catch ex As Exception
            End Try

            ' A status text longer than five characters is treated as a query error, and the table
            ' is skipped without writing a file.
            If IsNothing(CreateTable) Or SQLobj.SQL_Status.Length > 5 Then
                WriteToLog("Can`t get 'CREATE' SQL code for table `" & Tablename & "`!", False)
                Exit Sub
            End If

            If Not IsNothing(CreateTable) Then
                If CreateTable.Length < 10 Then
                    WriteToLog("Can`t get 'CREATE' SQL code for table `" & Tablename & "`!", False)
                    Exit Sub
                End If
            End If

            ' Flattens the CREATE statement so it fits on one line of the dump.
            CreateTable = CreateTable.Replace(NewLineConst, " ").Replace(Chr(13), " ").Replace(Chr(10), " ")

            Dim strDump As New StringBuilder
            Dim str_ As New StringBuilder

            strDump.Append("# MikroBILL v." & System.Reflection.Assembly.GetEntryAssembly.GetName.Version.ToString & NewLineConst)
            strDump.Append("# " & Strings(889) & NewLineConst)
            strDump.Append("INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '" & CStr(DBver) & "') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '" & CStr(DBver) & "';" & NewLineConst)
            strDump.Append("DROP TABLE IF EXISTS `" & Tablename & "`;" & NewLineConst)
            strDump.Append(CreateTable & NewLineConst)
            strDump.Append("LOCK TABLES `" & Tablename & "` WRITE;" & NewLineConst)
            strDump.Append("SET NAMEs " & DBCharset & ";" & NewLineConst)

            Using sw As New IO.StreamWriter(PreparePath(ConfPath & "\" & Tablename & ".sql"), False, utf8WithoutBom)
                ' Page size: 15 rows for "objects" and 15000 otherwise. With C = 30000, pages
                ' start at 0, 15000 and 30000, and the last one returns no rows.
                Dim by As Integer = If(Tablename.ToLower = "objects", 15, 15000)
                For i As Integer = 0 To C Step by
                    Dim obj As Object = Nothing
                    obj = SQLobj.ReadSQLQuery("SELECT * FROM `" & Tablename & "` LIMIT " & CStr(i) & "," & CStr(by), False)
                    If Not IsNothing(obj) Then
                        If obj.Count > 0 Then
                            Dim obj2 = obj
                            For Each row In obj2
                                strDump.Append("INSERT INTO `" & Tablename & "` SET ")
                                str_.Length = 0
                                For ic As Integer = 0 To SQLobj.Columns.Count - 1
                                    Dim q As String = "'"

                                    ' NULL and binary values skip the shared quoting and escaping
                                    ' step at the end of the loop.
                                    If IsDBNull(row(ic)) OrElse row(ic) Is Nothing Then
                                        str_.Append("`" & SQLobj.Columns(ic) & "` = NULL,")
                                        Continue For
                                    ElseIf TypeOf row(ic) Is Date Then
                                        row(ic) = CDate(row(ic)).ToString("yyyy-MM-dd HH:mm:ss")
                                    ElseIf TypeOf row(ic) Is Boolean Then
                                        ' Booleans are stored as numbers, and because q stays "'"
                                        ' the number is written quoted.
                                        row(ic) = Int(row(ic))
                                    ElseIf TypeOf row(ic) Is Integer Or TypeOf row(ic) Is Long Or
                                       TypeOf row(ic) Is Single Or TypeOf row(ic) Is Double Or
                                       TypeOf row(ic) Is Int16 Or TypeOf row(ic) Is UInt64 Or TypeOf row(ic) Is UInt16 Or TypeOf row(ic) Is UInt32 Then
                                        ' Listed numeric types are written unquoted, with any
                                        ' decimal comma turned into a point. Decimal is not
                                        ' listed, so it falls through to the quoted branch.
                                        row(ic) = row(ic).ToString.Replace(",", ".")
                                        q = ""
                                    ElseIf TypeOf row(ic) Is Byte() Then
                                        ' Binary data is written as a hex literal so no escaping
                                        ' is needed.
                                        str_.Append("`" & SQLobj.Columns(ic) & "` = 0x" & ByteArrayToString(row(ic)) & ",")
                                        Continue For
                                    End If

                                    ' Line breaks become \n and NUL characters are dropped, so
                                    ' each INSERT stays on one line.
                                    str_.Append("`" & SQLobj.Columns(ic) & "` = " & q & EscapeString(row(ic).ToString).Replace(NewLineConst, "\n").Replace(Chr(10), "\n").Replace(Chr(13), "\n").Replace(Chr(0), "") & q & ",")
                                Next
                                strDump.Append(str_.ToString.TrimEnd(",") & ";" & NewLineConst)
                            Next

                            ' The header is written with the first non-empty page. If the table
                            ' has no rows, it is written together with UNLOCK TABLES below.
                            sw.Write(strDump.ToString)
                            strDump.Length = 0
                            strDump.Clear()
                        End If
                    End If
                Next

                strDump.Append("UNLOCK TABLES;" & NewLineConst)
                If strDump.Length > 0 Then
                    sw.Write(strDump.ToString)
                    strDump.Length = 0
                End If
                sw.Close()
            End Using

            ' The day and month are not padded here, matching Go's file list and the pruning
            ' parser.
            Dim SQLfn As String = PreparePath(ConfPath & "\Backup\" & Tablename & "_" & Today.Day & "." & Today.Month & "." & Today.Year & ".sql")
            FileCopy(PreparePath(ConfPath & "\" & Tablename & ".sql"), SQLfn)

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

End Class
End Namespace
