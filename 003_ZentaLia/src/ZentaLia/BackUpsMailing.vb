' Builds a zip backup from a supplied file plus optional per-table SQL dumps, then delivers it by
' email, FTP/SFTP or a copy to a folder. The constructor first copies the supplied file into the
' Backup folder. Go then dumps each table in Tables through DumpTable, packs the dumps and that
' copy into one archive under Backup, deletes those sources, and runs each entry of ActionType in
' list order. DumpTable writes to ConfPath and then copies the result into the Backup folder under
' the name and date pattern that Go rebuilds to find it. Delivery outcomes go to MyParams flags
' and the log instead of being thrown.
Imports System.IO
Imports System.Net.Mail
Imports System.Text
Imports Ionic
Imports Renci
Imports Renci.SshNet
Namespace ZentaLia
Class BackupsMailing
    Friend Property NewFileName As String = ""
    ''' <summary>
    ''' When non-empty, this replaces the day.month.year zip name.
    ''' </summary>
    Friend ForceBackUPName As String = ""
    ''' <summary>
    ''' Delivery codes handled by Go: 0 sends email, 1 uploads by FTP or SFTP, and 2 copies to
    ''' BackupFolderPath. Other values are ignored, and a repeated code runs again.
    ''' </summary>
    Friend ActionType As New List(Of Byte)
    ''' <summary>
    ''' These tables are dumped when UseDBBackup is set. Go appends "objects" when
    ''' UseObjectsDBbackup is also set.
    ''' </summary>
    Friend Tables As String() = {"moneys", "cards", "tickets", "sms_templates", "liqpay_params", "yandex_params", "toponyms", "fields", "stock_types", "payment_params", "operations_businessru", "stock"}
    ''' <summary>
    ''' Copies the given file into the Backup folder and switches NewFileName to the copy, so the
    ''' copy is what gets zipped and deleted afterwards. If the copy fails, NewFileName is cleared so
    ''' the original is kept.
    ''' </summary>
    Public Sub New(NewFileName_ As String)
        NewFileName = NewFileName_
        Try
            ' Overwrite is on, so an earlier copy with the same name is replaced.
            File.Copy(NewFileName, PreparePath(ConfPath & "\Backup\" & System.IO.Path.GetFileName(NewFileName_)), True)
            NewFileName = PreparePath(ConfPath & "\Backup\" & System.IO.Path.GetFileName(NewFileName_))
        Catch ex As Exception
            NewFileName = ""
            ErrorToLog(ex)
        End Try
    End Sub
    Public Sub Go()
        Try
            Dim BKPName As String = ""
            ' Brackets and spaces are added only for a non-empty name. This text goes into the
            ' mail text only; the subject is formatted with an empty name.
            If MyParams.BackUpName.Length > 0 Then BKPName = " [" & MyParams.BackUpName & "] "

            If MyParams.UseDBBackup Then
                If MyParams.UseObjectsDBbackup Then
                    ' ReDim takes an upper bound, so this grows the array by exactly one slot, and
                    ' the last slot receives "objects".
                    ReDim Preserve Tables(Tables.Length)
                    Tables(Tables.Length - 1) = "objects"
                End If
                WriteToLog(Strings(899), False)
                Dim SQLC As New SQL("", False, MyParams.UseMySQL, False, True, False, False, False, True, False, 0)
                ' Without a connection no dumps are written. The expected paths are still listed
                ' below, and the File.Exists check skips the missing ones.
                If SQLC.isConnected Then
                    For Each TableName As String In Tables
                        DumpTable(SQLC, TableName)
                    Next
                Else
                    WriteToLog(Strings(898), False)
                End If
            End If

            Dim AttachFiles As String() = {}
            If MyParams.UseDBBackup Then
                ' The upper bound Length-1 gives one slot per table. The names must match the copy
                ' made at the end of DumpTable: day and month are not zero-padded here, unlike the
                ' zip name.
                ReDim Preserve AttachFiles(Tables.Length - 1)
                Try
                    For a As Integer = 0 To Tables.Length - 1
                        AttachFiles(a) = PreparePath(ConfPath & "\Backup\" & Tables(a) & "_" & Today.Day & "." & Today.Month & "." & Today.Year & ".sql")
                    Next
                Catch ex As Exception
                    ErrorToLog(ex, "", True, False, False)
                End Try
            End If
            ' This adds one slot for the constructor's copy. If that copy failed, NewFileName is
            ' empty, and File.Exists leaves it out of the archive.
            ReDim Preserve AttachFiles(AttachFiles.Length)
            AttachFiles(AttachFiles.Length - 1) = NewFileName
            Dim ZipName As String = ""
            Dim dates As Date = Today

            ' A single-digit day such as 7 becomes "07", and the month is padded the same way, so
            ' zip names sort by date within a month.
            Dim DayStr As String = dates.Day
            If DayStr.Length = 1 Then DayStr = "0" & DayStr
            Dim MonthStr As String = dates.Month
            If MonthStr.Length = 1 Then MonthStr = "0" & MonthStr
            If ForceBackUPName.Length = 0 Then
                ZipName = DayStr & "." & MonthStr & "." & Today.Year & ".zip"
            Else
                ZipName = ForceBackUPName & ".zip"
            End If

            Dim ArchiveName As String = PreparePath(ConfPath & "\Backup\" & ZipName)
            Dim zipFile2 As New Ionic.Zip.ZipFile
            zipFile2.UseUnicodeAsNecessary = True
            ' Zip64 is forced only on 64-bit, presumably for archives past the classic zip limits.
            If x64 Then zipFile2.UseZip64WhenSaving = Ionic.Zip.Zip64Option.Always
            zipFile2.CompressionLevel = Ionic.Zlib.CompressionLevel.Default
            For Each SourceFile As String In AttachFiles
                Try
                    If File.Exists(SourceFile) Then
                        ' The archive path "\" is used in place of the source folder, so entries
                        ' are not stored under their original directory structure.
                        zipFile2.AddFile(SourceFile, "\")
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
            Next
            ' The archive is saved even when no source file existed.
            zipFile2.Save(ArchiveName)
            zipFile2.Dispose()
            zipFile2 = Nothing
            ' Sources are removed once they are zipped, so the archive is the only copy left in
            ' Backup. File.Delete does not fail for a missing file.
            For a As Integer = 0 To AttachFiles.Length - 1
                Try
                    File.Delete(AttachFiles(a))
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
            Next

            Try

                For Each ActionTypeO As Byte In ActionType
                    If ActionTypeO = 0 Then
                        Try
                            'Отправка е-мейл
                            Dim mailSend2 As Mail = New Mail(MyParams.MailInfo.SrvAcc, String.Format(Strings(893), BKPName), Nothing)
                            mailSend2.Subject = String.Format(Strings(893), "")
                            mailSend2.AttachFile.Add(ArchiveName)
                            mailSend2.SendMail()
                            If Not mailSend2.ErrDetected Then
                                MyParams.LastSendBackupError = False
                                WriteToLog(Strings(896), False)

                                MyParams.LastEmailBackupTime = Now
                            Else
                                MyParams.LastSendBackupError = True
                                WriteToLog(Strings(895) & " " & mailSend2.ErrorText, False)
                            End If
                        Catch ex As Exception
                            ErrorToLog(ex, "", True, False, False)
                        End Try
                    ElseIf ActionTypeO = 1 Then
                        ' BackupToFTP sets LastSendBackupError2 itself.
                        BackupToFTP(ArchiveName, ZipName)
                    ElseIf ActionTypeO = 2 AndAlso MyParams.BackupFolderPath.Length > 2 Then
                        Try
                            ' The trailing delimiter is trimmed so that joining with "\" does not
                            ' double the separator.
                            File.Copy(ArchiveName, PreparePath(MyParams.BackupFolderPath.TrimEnd(PathDelemiter) & "\" & ZipName), True)
                            WriteToLog(Strings(1082), False)
                        Catch ex As Exception
                            WriteToLog(Strings(1083) & " " & ex.Message, False)
                        End Try
                    End If
                Next
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    Public Sub BackupToFTP(Target As String, ZipName As String)
        Try
            If Not MyParams.FTP_BackupUseSFTP Then
                If Not MyParams.Backup_FTP_Path.ToUpper.Contains("FTP://") Then MyParams.Backup_FTP_Path = "ftp://" & MyParams.Backup_FTP_Path
            Else
                If Not MyParams.Backup_FTP_Path.ToUpper.Contains("SFTP://") Then MyParams.Backup_FTP_Path = "sftp://" & MyParams.Backup_FTP_Path
            End If

            If Not MyParams.FTP_BackupUseSFTP Then
                Dim DIR As String = ""
                Dim ST As String = Mid(MyParams.Backup_FTP_Path, 7)
                Dim SlashPos As Integer = InStr(2, ST, "/")

                If SlashPos > 0 Then
                    DIR = Mid(ST, SlashPos + 1).Trim.TrimEnd("/"c)
                End If
                Dim FTPpath As String = ""
                If DIR.Length > 0 Then
                    FTPpath = Mid(MyParams.Backup_FTP_Path, 1, 6 + SlashPos - 1)
                Else
                    FTPpath = MyParams.Backup_FTP_Path
                End If
                ' This collapses a tripled slash and drops the trailing slash so the client gets a
                ' bare server address.
                FTPpath = FTPpath.Replace("///", "//").TrimEnd("/"c).Trim
                Dim ftp As FTPclient = New FTPclient(FTPpath, MyParams.Backup_FTP_Login, MyParams.Backup_FTP_Pass)
                Try
                    ' Any existing remote file with the same name is removed first. An error here,
                    ' such as the file being absent, is ignored.
                    ftp.FtpDelete(DIR & "/" & ZipName)
                Catch ex As Exception
                End Try

                ' ErrText is cleared so that only errors from the upload decide failure.
                ftp.ErrText = ""
                ftp.Upload(Target.TrimEnd("/"c), DIR & "/" & ZipName, MyParams.Backup_FTP_PassiveMode)
                If ftp.ErrText.Length > 0 Then
                    WriteToLog(Strings(1072) & ftp.ErrText, False)
                    MyParams.LastSendBackupError2 = True
                    ' Leaving here skips the success flags set at the end.
                    Exit Sub
                End If
                WriteToLog(Strings(1071), False)
            Else
                'https://github.com/sshnet/SSH.NET
                Try
                    Dim DIR As String = ""
                    Dim ST As String = Mid(MyParams.Backup_FTP_Path, 8)
                    Dim SlashPos As Integer = InStr(ST, "/")
                    Dim Server As String = ""
                    If SlashPos > 0 Then
                        Server = Mid(MyParams.Backup_FTP_Path, 8, SlashPos - 1)
                        DIR = Mid(ST, SlashPos).Trim.TrimEnd("/"c)
                    Else
                        Server = Mid(MyParams.Backup_FTP_Path, 8)
                    End If
                    Dim ports As Integer = 22
                    Dim arr As String() = Server.Split(":"c)
                    ' A non-numeric port part leaves Server unsplit, and the default port 22
                    ' stays.
                    If arr.Length > 1 Then
                        If IsNumeric(arr(1)) Then
                            ports = arr(1)
                            Server = arr(0)
                        End If
                    End If
                    Using sftp2 As New SftpClient(Server, ports, MyParams.Backup_FTP_Login, MyParams.Backup_FTP_Pass)
                        sftp2.Connect()
                        If sftp2.IsConnected Then
                            ' The remote target is FTP_BackupSFTPpath plus the archive's file
                            ' name, not the directory parsed from Backup_FTP_Path.
                            sftp2.ChangeDirectory(MyParams.FTP_BackupSFTPpath)
                            SFTP_UploadFile(sftp2, Target.TrimEnd("/"c), MyParams.FTP_BackupSFTPpath.TrimEnd("/"c) & "/" & System.IO.Path.GetFileName(Target.TrimEnd("/"c)))
                        End If
                    End Using
                Catch ex As Exception
                    ErrorToLog(ex, "", True, False, False)
                    MyParams.LastSendBackupError2 = True
                    Exit Sub
                End Try
            End If
            ' Success in either mode also updates LastEmailBackupTime, the same timestamp the
            ' email path uses.
            MyParams.LastSendBackupError2 = False
            MyParams.LastEmailBackupTime = Now
        Catch ex As Exception
            MyParams.LastSendBackupError2 = True
            ErrorToLog(ex, Strings(1072), False, False, False)
        End Try
    End Sub
    Public Sub DumpTable(SQLobj As SQL, Tablename As String)
        Try
            Dim encoding As Text.Encoding = New Text.UTF8Encoding(False)
            ' A stale dump from an earlier run is removed before writing.
            If File.Exists(PreparePath(ConfPath & "\" & Tablename & ".sql")) Then File.Delete(PreparePath(ConfPath & "\" & Tablename & ".sql"))
            ' The row count only bounds the paging loop below.
            Dim records As Integer = SQLobj.ReadSQLQuery("SELECT COUNT(1) FROM `" & Tablename & "`", False)(0)(0)
            ' Column 1 of SHOW CREATE TABLE holds the statement. It may arrive as bytes, which are
            ' converted to a string.
            Dim Res As Object = SQLobj.ReadSQLQuery("SHOW CREATE TABLE `" & Tablename & "`", False)(0)(1)
            Dim CreateStmt As String = ""
            If TypeOf Res Is Byte() Then
                CreateStmt = GetStringFromByteArray(Res, True) & ";"
            Else
                CreateStmt = Res & ";"
            End If
            ' 300 is kept if workparams cannot be read.
            Dim DB_VER As Integer = 300
            Try
                DB_VER = SQLobj.ReadSQLQuery("SELECT `param_value` FROM `workparams` WHERE `param_name`='DB_VER';", False)(0)(0)
            Catch ex As Exception

            End Try

            ' An SQL_Status longer than five characters is treated as a failed query.
            If IsNothing(CreateStmt) Or SQLobj.SQL_Status.Length > 5 Then
                WriteToLog("Can`t get 'CREATE' SQL code for table `" & Tablename & "`!", False)

                Exit Sub
            End If
            If Not IsNothing(CreateStmt) Then
                ' A statement under 10 characters is rejected as unusable.
                If CreateStmt.Length < 10 Then
                    WriteToLog("Can`t get 'CREATE' SQL code for table `" & Tablename & "`!", False)
                    Exit Sub
                End If
            End If

            ' The statement is flattened to one line so that each dump statement occupies a single
            ' line.
            CreateStmt = CreateStmt.Replace(NewLineConst, " ").Replace(vbCr, " ").Replace(vbLf, " ")

            Dim res2 As New System.Text.StringBuilder()
            Dim scurrow As New System.Text.StringBuilder()
            'dump table header eg. drop table if exists, create table
            res2.Append("# MikroBILL v." & System.Reflection.Assembly.GetEntryAssembly.GetName.Version.ToString & NewLineConst)
            res2.Append("# " & Strings(889) & NewLineConst)
            ' The dump carries the source DB_VER, so a restore also writes it back to workparams.
            res2.Append("INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '" & DB_VER & "') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '" & DB_VER & "';" & NewLineConst)
            res2.Append("DROP TABLE IF EXISTS `" & Tablename & "`;" & NewLineConst)
            res2.Append(CreateStmt & NewLineConst)
            res2.Append("LOCK TABLES `" & Tablename & "` WRITE;" & NewLineConst)
            res2.Append("SET NAMEs " & DBCharset & ";" & NewLineConst)
            Using sw As StreamWriter = New StreamWriter(PreparePath(ConfPath & "\" & Tablename & ".sql"), False, encoding)
                'dump all table values
                Dim step_t As Integer = 15000
                ' Rows of objects are fetched 15 at a time instead of 15000.
                If Tablename.ToLower = "objects" Then step_t = 15 'На объекты делаем свой лимит
                ' The bound is inclusive. With 30000 rows and a step of 15000, offsets 0, 15000
                ' and 30000 are queried, and the last query returns nothing. With 0 rows, one
                ' query at offset 0 runs.
                For i As Integer = 0 To records Step step_t
                    Dim tlist As Object = Nothing
                    tlist = SQLobj.ReadSQLQuery("SELECT * FROM `" & Tablename & "` LIMIT " & i & "," & step_t, False)
                    If Not IsNothing(tlist) Then
                        If tlist.Count > 0 Then
                            For Each srow As Object In tlist
                                res2.Append("INSERT INTO `" & Tablename & "` SET ")
                                scurrow.Length = 0
                                For column As Integer = 0 To SQLobj.Columns.Count - 1
                                    'escape the columns and values
                                    Dim Q As String = "'"
                                    ' A DBNull value is written as NULL without quotes.
                                    If IsDBNull(srow(column)) Then scurrow.Append("`" & SQLobj.Columns(column) & "` = NULL,") : Continue For
                                    If TypeOf srow(column) Is DateTime Then
                                        ' Dates become MySQL's text format and stay quoted.
                                        srow(column) = CDate(srow(column)).ToString("yyyy-MM-dd HH:mm:ss")
                                    ElseIf TypeOf srow(column) Is Boolean Then
                                        srow(column) = Int(srow(column))
                                    ElseIf TypeOf srow(column) Is Integer Or TypeOf srow(column) Is Long Or TypeOf srow(column) Is Single Or TypeOf srow(column) Is Double Or TypeOf srow(column) Is Short Or TypeOf srow(column) Is ULong Or TypeOf srow(column) Is UShort Or TypeOf srow(column) Is UInteger Then
                                        ' These numeric types are written unquoted. A comma
                                        ' decimal separator from the current culture is replaced
                                        ' with a dot.
                                        srow(column) = srow(column).ToString.Replace(",", ".")
                                        Q = ""
                                    ElseIf TypeOf srow(column) Is Byte() Then
                                        ' A byte array is written as a hex literal rather than a
                                        ' quoted string.
                                        scurrow.Append("`" & SQLobj.Columns(column) & "` = 0x" & ByteArrayToString(srow(column)) & ",")
                                        Continue For
                                    End If
                                    ' Line breaks become the \n escape so each INSERT stays on one
                                    ' line. A DBNull value is written as NULL above.
                                    scurrow.Append("`" & SQLobj.Columns(column) & "` = " & Q & EscapeString(srow(column).ToString).Replace(NewLineConst, "\n").Replace(vbLf, "\n").Replace(vbCr, "\n").Replace(vbNullChar, "") & Q & ",")
                                Next
                                ' The trailing comma is dropped, which yields one INSERT per row
                                ' per line.
                                res2.Append(scurrow.ToString.TrimEnd(","c) & ";" & NewLineConst)
                            Next
                            ' Each page is flushed and the builder is emptied, so memory holds one
                            ' page at a time. The header goes out with the first non-empty page.
                            sw.Write(res2.ToString)
                            res2.Length = 0
                            res2.Clear()
                        End If
                    End If
                Next
                res2.Append("UNLOCK TABLES;" & NewLineConst)
                ' For an empty table, the header has not been written yet, so it goes out here
                ' together with UNLOCK TABLES.
                If res2.Length > 0 Then
                    sw.Write(res2.ToString)
                    res2.Length = 0
                End If
                sw.Close()
            End Using
            ' The copy is named with the same unpadded day.month.year pattern that Go uses to
            ' collect the dumps.
            Dim NewBackupName As String = PreparePath(ConfPath & "\BackUP\" & Tablename & "_" & Today.Day & "." & Today.Month & "." & Today.Year & ".sql")
            FileCopy(PreparePath(ConfPath & "\" & Tablename & ".sql"), NewBackupName)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
End Class
End Namespace
