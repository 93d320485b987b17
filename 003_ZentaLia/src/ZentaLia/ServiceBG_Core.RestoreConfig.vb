' Restores configuration and database content from a backup chosen by a connected terminal, and on
' the normal path ends the process afterwards. The command array carries a request id in element
' 1, the backup path in 2, three flags in 3 to 5 and MySQL connection settings in 6 to 10. Only a
' cashier with Administration permission gets past the gate. The method forces a pre-restore
' backup, unpacks a matching .zip with each entry checked by IsEntryInsideFolder, reloads the XML
' config by one of two routes, and can optionally replay the extracted SQL dumps into the
' database. Progress goes back to the terminal as WAITER messages, and the method then saves the
' config, removes save.mb and calls Environment.Exit(9).
Imports System.IO
Imports System.Xml
Imports MikroTikAPI
Imports MySql.Data.MySqlClient
Imports System.Net.Mail
Imports System.Text
Imports Renci.SshNet
Imports Renci.SshNet.Common
Imports System.Security.Cryptography
Imports Renci.SshNet.Sftp
Imports Microsoft.VisualBasic.Logging
Imports System.Reflection
Imports System.ServiceProcess
Imports Microsoft.Win32
Imports System.Media
Imports System.Collections.Concurrent
Imports Newtonsoft.Json
Imports System.Management
Imports System.Net.WebRequestMethods
Imports OpenPop
Imports File = System.IO.File
Imports Ionic.Zip
Imports System.Drawing.Printing
Imports System.DirectoryServices.ActiveDirectory
Imports System.Text.Encodings
Imports System.ServiceModel
Imports System.Threading.Timer
Imports System.Web.UI.WebControls
Namespace ZentaLia
Partial Module ServiceBG_Core
	
	''' <summary>
	''' Returns silently when CIND is Nothing or lacks Administration. Inside the gate, every path
	''' ends at Environment.Exit(9) unless an exception is thrown, in which case the outer Catch
	''' logs it and the method returns.
	''' </summary>
	Friend Sub Service_RESTORE_CONFIG(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim PathsToRemove As List(Of String) = New List(Of String)
                    Dim PathToFile As String = MyCommand(2)

                    ' CBool accepts strings such as "True", "False" or numeric text; anything else
                    ' throws here, and the outer Catch ends the call before any backup or restore
                    ' has happened. A command array shorter than 11 elements fails the same way.
                    Dim NeedReload As Boolean = CBool(MyCommand(3))
                    Dim ClearCMDBBefore As Boolean = CBool(MyCommand(4))
                    Dim AllowRestoreToAnotoherMYSQL As Boolean = CBool(MyCommand(5))
                    Dim RemoteSQLOK As Boolean = False

                    ' A forced backup is taken before anything is overwritten, named
                    ' "Before_Restore_" plus the time in dd-MM-yyyy HH-mm-ss form. The two fields
                    ' are reset right after, so only this one save is forced and named.
                    SaveCFGcore.ForceBackUP = True
                    SaveCFGcore.ForceBackUPName = "Before_Restore_" & Now.ToString("dd-MM-yyyy HH-mm-ss")
                    SaveCFGcore.GO()
                    SaveCFGcore.ForceBackUPName = ""
                    SaveCFGcore.ForceBackUP = False

                    MyParams.MySQLSrv = MyCommand(6)
                    MyParams.MySQL_Port = CInt(MyCommand(7))
                    MyParams.MySQL_Login = MyCommand(8)
                    MyParams.MySQL_Pass = MyCommand(9)
                    MyParams.MySQL_DB_Name = MyCommand(10)

                    Dim SQLTMP As SQL = New SQL("", False, MyParams.UseMySQL, False, True, False, False, False, True, False, 0)

                    ' The old users_list and stat tables are renamed with a timestamp suffix
                    ' rather than dropped, then recreated empty from the stored create queries, so
                    ' their earlier rows stay in the renamed copies.
                    If ClearCMDBBefore Then
                        SQLTMP.ExecuteSQL("RENAME TABLE `users_list` TO `users_list_old_" & Now.ToString("dd-MM-yyyy HH-mm-ss") & "`;", False)
                        SQLTMP.ExecuteSQL(UsersTableCreateQuery, False)
                        SQLTMP.ExecuteSQL("RENAME TABLE `stat` TO `stat_old_" & Now.ToString("dd-MM-yyyy HH-mm-ss") & "`;", False)
                        SQLTMP.ExecuteSQL(StatTableCreateQuery, False)
                    End If

                    If SQLTMP.isConnected = False Then
                        SBG.Send(ConnectedTerminal, "ALERT_BAD", New String() {"#STRINGS_821#"}, False)
                    End If

                    ' A path that starts with the prepared separator is treated as relative to
                    ' ConfPath, and the doubled separator from joining the two parts is collapsed
                    ' to one.
                    If PathToFile.StartsWith(PreparePath("\")) Then PathToFile = PreparePath(ConfPath & "\" & PathToFile).Replace("\\", "\")

                    ' The archive is found by appending ".zip" to the given path, so "Backup\cfg"
                    ' looks for "Backup\cfg.zip". Without it, the old route appends ".xml" to the
                    ' path later.
                    Dim IsZIPvar As String = PathToFile & ".zip"
                    Dim ExecuteOldRestore As Boolean = False

                    If File.Exists(IsZIPvar) Then
                        Dim ZipToUnpack As New ZipFile(IsZIPvar)
                        For Each TempFile As ZipEntry In ZipToUnpack
                            Try
                                ' The extension is lowercased before matching; entries other than
                                ' .sql and .xml are not extracted.
                                Select Case IO.Path.GetExtension(TempFile.FileName).ToLower
                                    Case ".sql"
                                        ' SQL entries are extracted next to the archive, and each
                                        ' accepted path is queued in PathsToRemove, which later
                                        ' drives the replay loop.
                                        If Not IsEntryInsideFolder(IO.Path.GetDirectoryName(IsZIPvar), TempFile.FileName) Then
                                            WriteToLog("Skipped archive entry outside of target folder: " & TempFile.FileName, True)
                                            Continue For
                                        End If
                                        PathsToRemove.Add(PreparePath(IO.Path.GetDirectoryName(IsZIPvar) & "\" & TempFile.FileName))
                                        TempFile.Extract(IO.Path.GetDirectoryName(IsZIPvar), ExtractExistingFileAction.OverwriteSilently)
                                    Case ".xml"
                                        ' XML entries go into ConfPath, and PathToFile is switched
                                        ' to the extracted file. If the archive holds several XML
                                        ' entries, the last one processed wins.
                                        If Not IsEntryInsideFolder(PreparePath(ConfPath & "\"), TempFile.FileName) Then
                                            WriteToLog("Skipped archive entry outside of target folder: " & TempFile.FileName, True)
                                            Continue For
                                        End If
                                        PathToFile = PreparePath(ConfPath & "\" & TempFile.FileName)
                                        TempFile.Extract(PreparePath(ConfPath & "\"), ExtractExistingFileAction.OverwriteSilently)
                                End Select
                            Catch ex As Exception
                                ErrorToLog(ex, "", False, False, False)
                            End Try
                        Next
                        ' The archive is disposed before KillTMPinPath runs on the same folder,
                        ' which releases its file handle; errors from that cleanup are ignored.
                        ZipToUnpack.Dispose()
                        ZipToUnpack = Nothing

                        Try
                            KillTMPinPath(IO.Path.GetDirectoryName(IsZIPvar))
                        Catch ex As Exception
                        End Try
                    Else
                        ExecuteOldRestore = True
                    End If

                    ' With ClearCMDBBefore the config goes through StartRestore; otherwise tik
                    ' threads are stopped and the file is reread with SLC.ReadCFG. On the old
                    ' route both branches first append ".xml" to the given path.
                    If ClearCMDBBefore Then
                        ' The second WAITER element steps through 0, 1, 2 and 3 across this
                        ' method, and the last two elements carry the current and total progress
                        ' counts.
                        SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), 0, Strings(1092), 0, 0}, False)
                        If ExecuteOldRestore Then
                            PathToFile &= ".xml"
                        End If
                        ' A missing file is only logged; the method still continues to the save
                        ' and exit below.
                        If IO.File.Exists(PathToFile) Then
                            StartRestore(PathToFile, NeedReload, CIND)
                        Else
                            WriteToLog("File to restore not found: " & PathToFile, True)
                        End If

                        ' This is set whether or not StartRestore actually ran.
                        MyParams.DB_To_Money_initialized = True
                    Else
                        StopAllTikThreads()
                        If ExecuteOldRestore Then
                            PathToFile &= ".xml"
                        End If
                        SLC.ReadCFG(PathToFile, False, Nothing, False, True, False, False, CIND)
                    End If

                    MyParams.MySQLSrv = MyCommand(6)
                    MyParams.MySQL_Port = CInt(MyCommand(7))
                    MyParams.MySQL_Login = MyCommand(8)
                    MyParams.MySQL_Pass = MyCommand(9)
                    MyParams.MySQL_DB_Name = MyCommand(10)

                    ' The SQL replay runs only when this flag is set, and it is abandoned if the
                    ' connection is down, jumping straight to the exit steps.
                    If AllowRestoreToAnotoherMYSQL Then
                        SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), 1, Strings(1093), 0, 0}, False)
                        If SQLTMP.isConnected = False Then
                            SBG.Send(ConnectedTerminal, "ALERT_BAD", New String() {Strings(770) & NewLineConst & Strings(1120)}, False)
                            GoTo ExitFunction
                        End If
                        GlobalStopDB = True

                        For Each RestoredFile As String In PathsToRemove
                            ' Paths that were queued but are no longer on disk are skipped.
                            If Not File.Exists(RestoredFile) Then
                                Continue For
                            End If
                            ' The test looks at the whole lowercased path, folders included.
                            ' Matching paths are executed line by line below, and all others are
                            ' sent in batches.
                            If Not RestoredFile.ToLower.Contains("objects") Then
                                Dim TMPlst As New List(Of String)

                                TMPlst.AddRange(IO.File.ReadAllLines(RestoredFile, System.Text.Encoding.UTF8))
                                SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), 2, Strings(1093), 0, TMPlst.Count}, False)

                                ' A dump with zero or one line is read but never executed.
                                If TMPlst.Count > 1 Then
                                    ' Each matching dump is copied to Backup under an unpadded
                                    ' day.month.year prefix and an hour-minute suffix; a failed
                                    ' copy is ignored. The live table is then renamed aside so the
                                    ' dump can recreate it. One path can match several substrings
                                    ' and rename several tables.
                                    If RestoredFile.ToLower.Contains("cards_") Then
                                        Try
                                            FileSystem.FileCopy(RestoredFile, PreparePath(ConfPath & "\Backup\" & Today.Day & "." & Today.Month & "." & Today.Year & "_cards_before_restore__" & Now.Hour & "-" & Now.Minute & ".sql"))
                                        Catch ex As Exception
                                        End Try
                                        SQLTMP.ExecuteSQL("RENAME TABLE `cards` TO `cards_old_" & Now.ToString("dd-MM-yyyy HH-mm-ss") & "`;", False)
                                    End If
                                    If RestoredFile.ToLower.Contains("moneys_") Then
                                        Try
                                            FileSystem.FileCopy(RestoredFile, PreparePath(ConfPath & "\Backup\" & Today.Day & "." & Today.Month & "." & Today.Year & "_moneys_before_restore__" & Now.Hour & "-" & Now.Minute & ".sql"))
                                        Catch ex As Exception
                                        End Try
                                        SQLTMP.ExecuteSQL("RENAME TABLE `moneys` TO `moneys_old_" & Now.ToString("dd-MM-yyyy HH-mm-ss") & "`;", False)
                                    End If
                                    If RestoredFile.ToLower.Contains("tickets_") Then
                                        Try
                                            FileSystem.FileCopy(RestoredFile, PreparePath(ConfPath & "\Backup\" & Today.Day & "." & Today.Month & "." & Today.Year & "_tickets_before_restore__" & Now.Hour & "-" & Now.Minute & ".sql"))
                                        Catch ex As Exception
                                        End Try
                                        SQLTMP.ExecuteSQL("RENAME TABLE `tickets` TO `tickets_old_" & Now.ToString("dd-MM-yyyy HH-mm-ss") & "`;", False)
                                    End If
                                    If RestoredFile.ToLower.Contains("sms_templates_") Then
                                        Try
                                            FileSystem.FileCopy(RestoredFile, PreparePath(ConfPath & "\Backup\" & Today.Day & "." & Today.Month & "." & Today.Year & "_sms_templates_before_restore__" & Now.Hour & "-" & Now.Minute & ".sql"))
                                        Catch ex As Exception
                                        End Try
                                        SQLTMP.ExecuteSQL("RENAME TABLE `sms_templates` TO `sms_templates_old_" & Now.ToString("dd-MM-yyyy HH-mm-ss") & "`;", False)
                                    End If
                                    If RestoredFile.ToLower.Contains("liqpay_params_") Then
                                        Try
                                            FileSystem.FileCopy(RestoredFile, PreparePath(ConfPath & "\Backup\" & Today.Day & "." & Today.Month & "." & Today.Year & "_liqpay_params_before_restore__" & Now.Hour & "-" & Now.Minute & ".sql"))
                                        Catch ex As Exception
                                        End Try
                                        SQLTMP.ExecuteSQL("RENAME TABLE `liqpay_params` TO `liqpay_params_old_" & Now.ToString("dd-MM-yyyy HH-mm-ss") & "`;", False)
                                    End If
                                    If RestoredFile.ToLower.Contains("yandex_params_") Then
                                        Try
                                            FileSystem.FileCopy(RestoredFile, PreparePath(ConfPath & "\Backup\" & Today.Day & "." & Today.Month & "." & Today.Year & "_yandex_params_before_restore__" & Now.Hour & "-" & Now.Minute & ".sql"))
                                        Catch ex As Exception
                                        End Try
                                        SQLTMP.ExecuteSQL("RENAME TABLE `yandex_params` TO `yandex_params_old_" & Now.ToString("dd-MM-yyyy HH-mm-ss") & "`;", False)
                                    End If
                                    If RestoredFile.ToLower.Contains("toponyms") Then
                                        Try
                                            FileSystem.FileCopy(RestoredFile, PreparePath(ConfPath & "\Backup\" & Today.Day & "." & Today.Month & "." & Today.Year & "_toponyms_before_restore__" & Now.Hour & "-" & Now.Minute & ".sql"))
                                        Catch ex As Exception
                                        End Try
                                        SQLTMP.ExecuteSQL("RENAME TABLE `toponyms` TO `toponyms_old_" & Now.ToString("dd-MM-yyyy HH-mm-ss") & "`;", False)
                                    End If
                                    If RestoredFile.ToLower.Contains("fields") Then
                                        Try
                                            FileSystem.FileCopy(RestoredFile, PreparePath(ConfPath & "\Backup\" & Today.Day & "." & Today.Month & "." & Today.Year & "_fields_before_restore__" & Now.Hour & "-" & Now.Minute & ".sql"))
                                        Catch ex As Exception
                                        End Try
                                        SQLTMP.ExecuteSQL("RENAME TABLE `fields` TO `fields_old_" & Now.ToString("dd-MM-yyyy HH-mm-ss") & "`;", False)
                                    End If
                                    If RestoredFile.ToLower.Contains("stock_types") Then
                                        Try
                                            FileSystem.FileCopy(RestoredFile, PreparePath(ConfPath & "\Backup\" & Today.Day & "." & Today.Month & "." & Today.Year & "_stock_types_before_restore__" & Now.Hour & "-" & Now.Minute & ".sql"))
                                        Catch ex As Exception
                                        End Try
                                        SQLTMP.ExecuteSQL("RENAME TABLE `stock_types` TO `stock_types_old_" & Now.ToString("dd-MM-yyyy HH-mm-ss") & "`;", False)
                                    End If
                                    If RestoredFile.ToLower.Contains("stock_types") Then
                                        Try
                                            FileSystem.FileCopy(RestoredFile, PreparePath(ConfPath & "\Backup\" & Today.Day & "." & Today.Month & "." & Today.Year & "_stock_types_before_restore__" & Now.Hour & "-" & Now.Minute & ".sql"))
                                        Catch ex As Exception
                                        End Try
                                        SQLTMP.ExecuteSQL("RENAME TABLE `stock_types` TO `stock_types_old_" & Now.ToString("dd-MM-yyyy HH-mm-ss") & "`;", False)
                                    End If
                                    If RestoredFile.ToLower.Contains("operations_businessru") Then
                                        Try
                                            FileSystem.FileCopy(RestoredFile, PreparePath(ConfPath & "\Backup\" & Today.Day & "." & Today.Month & "." & Today.Year & "_operations_businessru_before_restore__" & Now.Hour & "-" & Now.Minute & ".sql"))
                                        Catch ex As Exception
                                        End Try
                                        SQLTMP.ExecuteSQL("RENAME TABLE `operations_businessru` TO `operations_businessru_old_" & Now.ToString("dd-MM-yyyy HH-mm-ss") & "`;", False)
                                    End If
                                    ' Paths containing "stock_types" are excluded here so that a
                                    ' stock_types dump does not also rename the stock table.
                                    If RestoredFile.ToLower.Contains("stock") AndAlso RestoredFile.ToLower.Contains("stock_types") = False Then
                                        Try
                                            FileSystem.FileCopy(RestoredFile, PreparePath(ConfPath & "\Backup\" & Today.Day & "." & Today.Month & "." & Today.Year & "_stock_before_restore__" & Now.Hour & "-" & Now.Minute & ".sql"))
                                        Catch ex As Exception
                                        End Try
                                        SQLTMP.ExecuteSQL("RENAME TABLE `stock` TO `stock_old_" & Now.ToString("dd-MM-yyyy HH-mm-ss") & "`;", False)
                                    End If

                                    ' Integer division sets the base batch size. For example, a
                                    ' MAX_QUERY_SIZE of 1000 gives 40, and the inner loop from 0
                                    ' to 40 then takes 41 lines per batch.
                                    Dim PER_STRING_DO As Integer = MyParams.MAX_QUERY_SIZE \ 25

                                    Dim TMPstrb As StringBuilder = New StringBuilder

                                    For i = 0 To TMPlst.Count - 1
                                        Dim linenum As Integer = 0
                                        Dim PER_STRING As Integer = PER_STRING_DO
                                        For t = 0 To PER_STRING
                                            linenum = i + t
                                            ' When the batch reaches past the end of the file,
                                            ' whatever has been collected is executed. Because i
                                            ' is set to Count, the outer loop then ends.
                                            If Not linenum < TMPlst.Count Then
                                                i = linenum
                                                GoTo UponWarningLoop
                                            End If
                                            ' Only lines whose very first character is "#" are
                                            ' dropped; indented comment lines are kept.
                                            If Not TMPlst(linenum).StartsWith("#") Then
                                                TMPstrb.Append(TMPlst(linenum) & NewLineConst)
                                            End If
                                        Next
                                        ' The batch keeps growing until a line ends with ";", so
                                        ' no statement is split across two ExecuteSQL calls.
                                        While Not TMPlst(linenum).Trim.EndsWith(";")
                                            linenum += 1
                                            If Not linenum < TMPlst.Count Then
                                                i = linenum
                                                Exit While
                                            End If
                                            If Not TMPlst(linenum).StartsWith("#") Then
                                                TMPstrb.Append(TMPlst(linenum) & NewLineConst)
                                            End If
                                        End While
UponWarningLoop:

                                        ' SQL_Status is cleared before each batch. Any status
                                        ' longer than five characters sets RemoteSQLOK, which
                                        ' triggers the Strings(1096) alert after the replay.
                                        SQLTMP.SQL_Status = ""
                                        SQLTMP.ExecuteSQL(TMPstrb.ToString, False)
                                        If SQLTMP.SQL_Status.Length > 5 Then
                                            RemoteSQLOK = True
                                        End If
                                        TMPstrb.Length = 0
                                        i = linenum
                                        ' The message reports the last consumed line index against
                                        ' the total line count.
                                        SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), 2, String.Format(Strings(666), i, TMPlst.Count), i, TMPlst.Count}, False)
                                    Next
                                End If
                            Else
                                Try
                                    ' The objects dump runs each physical line as its own
                                    ' statement, so it must hold one complete statement per line.
                                    ' Because the total is unknown, "?" and 99999 are sent as the
                                    ' progress total.
                                    FileSystem.FileCopy(RestoredFile, PreparePath(ConfPath & "\Backup\" & Today.Day & "." & Today.Month & "." & Today.Year & "_objects_before_restore__" & Now.Hour & "-" & Now.Minute & ".sql"))
                                Catch ex As Exception
                                End Try
                                SQLTMP.ExecuteSQL("RENAME TABLE `objects` TO `objects_old_" & Now.ToString("dd-MM-yyyy HH-mm-ss") & "`;", False)
                                Dim FSTREAM As StreamReader = New System.IO.StreamReader(RestoredFile, System.Text.Encoding.UTF8)
                                Dim cnt As Integer = 0
                                While Not FSTREAM.EndOfStream
                                    Dim line As String = FSTREAM.ReadLine
                                    SQLTMP.SQL_Status = ""
                                    SQLTMP.ExecuteSQL(line, False)
                                    If SQLTMP.SQL_Status.Length > 5 Then
                                        RemoteSQLOK = True
                                    End If
                                    SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), 2, String.Format(Strings(666), cnt, "?"), cnt, 99999}, False)
                                    cnt += 1
                                End While
                                FSTREAM.Close()
                            End If
                        Next

                        ' After every dump has been replayed, the stat and search_tags tables are
                        ' emptied, and cache and database flags are set for the next start.
                        SQLTMP.ExecuteSQL("DELETE FROM `stat`;", False)
                        SQLTMP.ExecuteSQL("DELETE FROM `search_tags`;", False)
                        ClearCashe()
                        FullWriteDBusers = True
                        CheckDBVer = True
                    End If

                    If RemoteSQLOK Then
                        SBG.Send(ConnectedTerminal, "ALERT_BAD", New String() {Strings(1096)}, False)
                    End If

ExitFunction:
                    SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), 3, "", 0, 0}, False)
                    MyParams.LastEmailBackupTime = Now
                    MyParams.LastEmailBackupTime0 = Now
                    MyParams.LastEmailBackupTime2 = Now
                    MyParams.LastEmailBackupTime3 = Now
                    SaveCFGcore.ForceBackUP = False
                    ' The config is saved with the terminal's MySQL settings and the reset backup
                    ' times, and then the method waits before touching save.mb.
                    SLC.SaveCFG(True, False, False, False, "")
                    Core_Win.WaitALittle(3, False)
                    Try
                        ' A failure to delete save.mb is only logged; NO_SAVE_ON_THIS_EXIT and the
                        ' exit still follow.
                        If File.Exists(PreparePath(ConfPath & "\save.mb")) Then
                            File.Delete(PreparePath(ConfPath & "\save.mb"))
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                    NO_SAVE_ON_THIS_EXIT = True
                    Environment.Exit(9)
                End If
            End If
        Catch ex As Exception
            ' Catches failed flag conversions, short command arrays and IO errors from any step.
            ' After logging, the method returns without exiting.
            ErrorToLog(ex, "", False, False, False)
        End Try
        GlobalStopDB = False
    End Sub

    ''' <summary>
    ''' Both paths are resolved to full form, and the base gets a trailing separator so that
    ''' "C:\conf" does not match "C:\config\x.sql". An entry such as "..\x.sql" under "C:\conf"
    ''' resolves to "C:\x.sql" and returns False. Path.Combine returns a rooted entry unchanged, so
    ''' rooted names outside the base are rejected too. An empty base falls back to the current
    ''' directory, and the comparison ignores case.
    ''' </summary>
    Private Function IsEntryInsideFolder(BaseFolder As String, EntryName As String) As Boolean
        If String.IsNullOrEmpty(BaseFolder) Then BaseFolder = "."
        Dim BaseFull As String = IO.Path.GetFullPath(BaseFolder)
        If Not BaseFull.EndsWith(IO.Path.DirectorySeparatorChar.ToString()) Then BaseFull &= IO.Path.DirectorySeparatorChar
        Dim TargetFull As String = IO.Path.GetFullPath(IO.Path.Combine(BaseFull, EntryName))
        Return TargetFull.StartsWith(BaseFull, StringComparison.OrdinalIgnoreCase)
    End Function


	
End Module
End Namespace
