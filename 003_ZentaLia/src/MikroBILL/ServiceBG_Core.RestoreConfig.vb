' Restores the server from a backup when an administrator asks for it. It first writes a safety
' backup of the current configuration, points MySQL at the server named in the command and
' disconnects every other terminal. It then unpacks the archive, reloads the configuration,
' replays SQL dumps table by table and finally calls StopMikroBILL. Service_RESTORE_CONFIG drives
' the whole sequence and reports progress to the requesting terminal through WAITER messages with
' stages 0 to 3. IsEntryInsideFolder checks each archive entry before it is extracted. Shared
' module state such as NowBackupRestoring, GlobalStopDB and the MyParams MySQL fields is set
' during the run, and the first two are cleared at the end even when an exception was caught.
Imports Ionic.Zip

Namespace ZentaLia
Partial Module ServiceBG_Core

#Region "SERVICE"

    ''' <summary>
    ''' MyCommand must hold at least 11 items. Index 1 is an id echoed back in every WAITER message,
    ''' 2 is the backup path, 3 to 5 are the cfg, users and SQL flags, and 6 to 10 are the MySQL
    ''' host, port, login, password and database. A short array, a non-numeric port or a flag CBool
    ''' cannot parse throws into the outer Catch, which only logs it.
    ''' </summary>
    Friend Sub Service_RESTORE_CONFIG(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand As String(), CIND As Settings.CashierInfo)
        Try
            'RESTORE_CONFIG   !!!UI:
            '                 1          2               3       4       5       6
            '[BG_CALL]: .RESTORE_CONFIG\file.cfg.zip\true\false(users)\true\false(sql)\host\port\login\pass\db
            '                 [BG_CALL]: .RESTORE_CONFIG\file.sql.zip\true\false(users)\true\false(sql)\host\port\login\pass\db


            If IsNothing(CIND) Then Exit Sub

            ' Returns silently, sending nothing back, when the cashier lacks Administration
            ' permission; no state has been touched yet at this point.
            If CIND.CheckPermission(CashierPermission.Administration) = False Then Exit Sub

            ' Collects the full paths of .sql entries extracted from the archive; only these files
            ' are replayed in the SQL stage, so the list stays empty when no archive exists.
            Dim UnpackedFiles As New List(Of String)

            Dim PathToFile As String = MyCommand(2)
            Dim RestoreCfg As Boolean = CBool(MyCommand(3))
            Dim RestoreUsers As Boolean = CBool(MyCommand(4))
            Dim RestoreSQL As Boolean = CBool(MyCommand(5))
            ' Set when any executed chunk or line leaves SQL_Status longer than five characters;
            ' it produces a single alert after all files are processed.
            Dim _ERR As Boolean = False

            ' This is switched back off only near the end of the Try, so it stays True if an
            ' exception reaches the outer Catch.
            GLOBAL_WRITE_ERRORS = True

            ' A forced backup of the current configuration is written before anything changes,
            ' named with a dd-MM-yyyy HH-mm-ss suffix. Both settings are reset right after GO so
            ' later saves do not produce another forced backup.
            SaveCFGcore.ForceBackUP = True
            SaveCFGcore.ForceBackUPName = "Before_Restore_" & Now.ToString("dd-MM-yyyy HH-mm-ss")
            SaveCFGcore.GO()
            SaveCFGcore.ForceBackUPName = ""
            SaveCFGcore.ForceBackUP = False


            'SET NEW MYSQL PARAMS
            MyParams.MySQLSrv = MyCommand(6)
            MyParams.MySQL_Port = CInt(MyCommand(7))
            MyParams.MySQL_Login = MyCommand(8)
            MyParams.MySQL_Pass = MyCommand(9)
            MyParams.MySQL_DB_Name = MyCommand(10)

            'SUPER FUCKING HACK
            Dim mySQL As New SQL("", False, MyParams.UseMySQL, False, True, False, False, False, True, False, 0)

            ' The initiator's GUID is recorded before the kick loop so that loop can skip the
            ' terminal that asked for the restore, leaving it connected to receive progress
            ' messages.
            BackupRestoreInitiator = ConnectedTerminal.TerminalGUID
            NowBackupRestoring = True

            ' terminate all connections before init restore
            For i As Integer = ConnectedTerminals.Count - 1 To 0 Step -1
                ' Each kick has its own Try, so a failure for one terminal is logged without
                ' stopping the rest. Walking from the end keeps the remaining indexes valid if
                ' entries leave the list meanwhile.
                Try
                    Dim _connectedTerminal As Settings.ConnectedTerminalInfo = ConnectedTerminals(i)
                    If _connectedTerminal.TerminalGUID <> BackupRestoreInitiator Then
                        SVCc.Send(_connectedTerminal, "KICK")
                    End If
                Catch ex As Exception
                    Call ErrorToLog(ex)
                End Try
            Next

            ' rename tables
            If RestoreUsers Then
                ' With users restore on, users_list and stat are moved aside under a name suffixed
                ' with the current time, then UsersTableCreateQuery and StatTableCreateQuery run
                ' in their place. Backticks let the new name hold the hyphens and the space of
                ' that suffix.
                mySQL.ExecuteSQL("RENAME TABLE `users_list` TO `users_list_old_" & Now.ToString("dd-MM-yyyy HH-mm-ss") & "`;")
                mySQL.ExecuteSQL(UsersTableCreateQuery)
                mySQL.ExecuteSQL("RENAME TABLE `stat` TO `stat_old_" & Now.ToString("dd-MM-yyyy HH-mm-ss") & "`;")
                mySQL.ExecuteSQL(StatTableCreateQuery)
            End If

            ' check initial connection to mysql
            If mySQL.isConnected = False Then SBG.Send(ConnectedTerminal, "ALERT_BAD", {"#STRINGS_821#"})

            ' if path start with \ it is relative path
            If PathToFile.StartsWith(PreparePath("\")) Then
                ' Example, where PreparePath keeps backslashes: ConfPath "C:\MB" and path
                ' "\bk\cfg" concatenate to "C:\MB\\bk\cfg", and the Replace collapses the doubled
                ' separator to "C:\MB\bk\cfg".
                PathToFile = PreparePath(ConfPath & "\" & PathToFile).Replace("\\", "\")
            End If

            ' The archive is found by appending .zip to the given path. If it is absent, the path
            ' is treated as a bare configuration name and ".xml" is appended further down instead.
            Dim ZipFileName As String = PathToFile & ".zip"
            Dim _FileToProcessAsOLD As Boolean = False

            ' cfg file not present - we prcacess as before 09-09-2021
            If IO.File.Exists(ZipFileName) Then

                ' Each entry is handled in its own Try, so a failed extraction is logged and the
                ' loop moves on; extensions other than .sql and .xml are ignored.
                Dim Zip As ZipFile = New ZipFile(ZipFileName)
                For Each e In Zip
                    Try
                        Select Case IO.Path.GetExtension(e.FileName).ToLower
                            Case ".sql"
                                ' .sql entries land beside the archive and overwrite files of the
                                ' same name. Each one is checked against that folder first, so a
                                ' name containing ".." or a rooted path is skipped rather than
                                ' written elsewhere.
                                If IsEntryInsideFolder(IO.Path.GetDirectoryName(ZipFileName), e.FileName) = False Then
                                    WriteToLog("Archive entry outside of target folder skipped: " & e.FileName, True)
                                    Continue For
                                End If
                                UnpackedFiles.Add(PreparePath(IO.Path.GetDirectoryName(ZipFileName) & "\" & e.FileName))
                                e.Extract(IO.Path.GetDirectoryName(ZipFileName), ExtractExistingFileAction.OverwriteSilently)
                            Case ".xml"
                                If IsEntryInsideFolder(PreparePath(ConfPath & "\"), e.FileName) = False Then
                                    WriteToLog("Archive entry outside of target folder skipped: " & e.FileName, True)
                                    Continue For
                                End If
                                ' .xml entries go into ConfPath and PathToFile is repointed at the
                                ' extracted file, so with several .xml entries the last one in
                                ' archive order is what gets loaded below.
                                PathToFile = PreparePath(ConfPath & "\" & e.FileName)
                                e.Extract(PreparePath(ConfPath & "\"), ExtractExistingFileAction.OverwriteSilently)
                        End Select
                    Catch ex As Exception
                        Call ErrorToLog(ex)
                    End Try
                Next

                ' The archive is disposed before KillTMPinPath runs on the same folder; any error
                ' from that cleanup is swallowed.
                Zip.Dispose()
                Zip = Nothing

                Try
                    KillTMPinPath(IO.Path.GetDirectoryName(ZipFileName))
                Catch ex As Exception
                End Try
            Else
                ' Without an archive UnpackedFiles stays empty, so the SQL stage replays nothing
                ' even when RestoreSQL is set.
                _FileToProcessAsOLD = True
            End If

            Dim IsOK As Boolean = False

            If RestoreUsers Then

                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), 0, Strings(1092), 0, 0}) ' Запущено восстановление ОЧИСТКА...

                If _FileToProcessAsOLD Then
                    PathToFile = PathToFile & ".xml"
                End If

                MyParams.Initialized = False
                If IO.File.Exists(PathToFile) Then

                    ' Inside this branch RestoreUsers is already True, so the test reduces to
                    ' RestoreCfg = False. With cfg off, StartRestore handles the file. With both
                    ' on, the file is copied straight over ConfPath\ConfName and IsOK later skips
                    ' SaveCFG.
                    If RestoreUsers = False Or RestoreCfg = False Then
                        StartRestore(PathToFile, RestoreCfg, CIND)
                    Else
                        IsOK = True
                        IO.File.Copy(PreparePath(PathToFile), PreparePath(ConfPath & "\" & ConfName), True)
                    End If
                Else
                    WriteToLog("File to restore not found: " & PathToFile, True)
                End If

                MyParams.DB_To_Money_initialized = True

            Else

                ' Without users restore, StopAllTikThreads runs before the file goes to
                ' SLC.ReadCFG, and users_list and stat are left untouched.
                StopAllTikThreads()

                If _FileToProcessAsOLD Then
                    PathToFile = PathToFile & ".xml"
                End If

                SLC.ReadCFG(PathToFile, False, Nothing, False, True, False, False, CIND)
            End If

            ' The MySQL fields are written again after the configuration load, so the server named
            ' in the command wins over any values the restored configuration carried.
            MyParams.MySQLSrv = MyCommand(6)
            MyParams.MySQL_Port = CInt(MyCommand(7))
            MyParams.MySQL_Login = MyCommand(8)
            MyParams.MySQL_Pass = MyCommand(9)
            MyParams.MySQL_DB_Name = MyCommand(10)


            If RestoreSQL Then

                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), 1, Strings(1093), 0, 0}) ' Запущено восстановление БД...

                If mySQL.isConnected Then

                    ' Stays True for the whole replay and is cleared only after the outer Try,
                    ' whether or not the replay fails.
                    GlobalStopDB = True


                    For Each _sf In UnpackedFiles

                        ' Files whose path contains "objects" take the line-by-line route in the
                        ' Else branch; all others are read fully into memory and sent in chunks.
                        If IO.File.Exists(_sf) = False Then Continue For

                        If _sf.ToLower.Contains("objects") = False Then

                            Dim sqlLines As New List(Of String)

                            sqlLines.AddRange(IO.File.ReadAllLines(_sf, System.Text.Encoding.UTF8))

                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), 2, Strings(1093), 0, sqlLines.Count})

                            ' Files with zero or one line are skipped entirely, including their
                            ' table rename.
                            If sqlLines.Count > 1 Then

                                ' backup cards to main folder
                                If _sf.ToLower.Contains("cards_") Then
                                    Try
                                        ' Before a known table is replaced, its dump is copied
                                        ' into ConfPath\Backup with day.month.year and hour-minute
                                        ' in the name, and copy errors are ignored. The live table
                                        ' is then renamed with a timestamp suffix so its prior
                                        ' rows are kept. Each match is a substring test on the
                                        ' lowercased full path.
                                        FileCopy(_sf, PreparePath(ConfPath & "\Backup\" & Today.Day & "." & Today.Month & "." & Today.Year & "_cards_before_restore__" & Now.Hour & "-" & Now.Minute & ".sql"))
                                    Catch ex As Exception
                                    End Try

                                    mySQL.ExecuteSQL("RENAME TABLE `cards` TO `cards_old_" & Now.ToString("dd-MM-yyyy HH-mm-ss") & "`;")
                                End If

                                If _sf.ToLower.Contains("moneys_") Then
                                    Try
                                        FileCopy(_sf, PreparePath(ConfPath & "\Backup\" & Today.Day & "." & Today.Month & "." & Today.Year & "_moneys_before_restore__" & Now.Hour & "-" & Now.Minute & ".sql"))
                                    Catch ex As Exception
                                    End Try

                                    mySQL.ExecuteSQL("RENAME TABLE `moneys` TO `moneys_old_" & Now.ToString("dd-MM-yyyy HH-mm-ss") & "`;")
                                End If

                                ' "tickets_" with its trailing underscore does not match a path
                                ' holding only "ticket_types", which has its own block further
                                ' down.
                                If _sf.ToLower.Contains("tickets_") Then
                                    Try
                                        FileCopy(_sf, PreparePath(ConfPath & "\Backup\" & Today.Day & "." & Today.Month & "." & Today.Year & "_tickets_before_restore__" & Now.Hour & "-" & Now.Minute & ".sql"))
                                    Catch ex As Exception
                                    End Try

                                    mySQL.ExecuteSQL("RENAME TABLE `tickets` TO `tickets_old_" & Now.ToString("dd-MM-yyyy HH-mm-ss") & "`;")
                                End If

                                If _sf.ToLower.Contains("sms_templates_") Then
                                    Try
                                        FileCopy(_sf, PreparePath(ConfPath & "\Backup\" & Today.Day & "." & Today.Month & "." & Today.Year & "_sms_templates_before_restore__" & Now.Hour & "-" & Now.Minute & ".sql"))
                                    Catch ex As Exception
                                    End Try

                                    mySQL.ExecuteSQL("RENAME TABLE `sms_templates` TO `sms_templates_old_" & Now.ToString("dd-MM-yyyy HH-mm-ss") & "`;")
                                End If


                                ' backup liqpay params
                                If _sf.ToLower.Contains("liqpay_params_") Then
                                    Try
                                        FileCopy(_sf, PreparePath(ConfPath & "\Backup\" & Today.Day & "." & Today.Month & "." & Today.Year & "_liqpay_params_before_restore__" & Now.Hour & "-" & Now.Minute & ".sql"))
                                    Catch ex As Exception
                                    End Try

                                    mySQL.ExecuteSQL("RENAME TABLE `liqpay_params` TO `liqpay_params_old_" & Now.ToString("dd-MM-yyyy HH-mm-ss") & "`;")
                                End If

                                ' backup yandex params
                                If _sf.ToLower.Contains("yandex_params_") Then
                                    Try
                                        FileCopy(_sf, PreparePath(ConfPath & "\Backup\" & Today.Day & "." & Today.Month & "." & Today.Year & "_yandex_params_before_restore__" & Now.Hour & "-" & Now.Minute & ".sql"))
                                    Catch ex As Exception
                                    End Try

                                    mySQL.ExecuteSQL("RENAME TABLE `yandex_params` TO `yandex_params_old_" & Now.ToString("dd-MM-yyyy HH-mm-ss") & "`;")
                                End If

                                If _sf.ToLower.Contains("toponyms") Then
                                    Try
                                        FileCopy(_sf, PreparePath(ConfPath & "\Backup\" & Today.Day & "." & Today.Month & "." & Today.Year & "_toponyms_before_restore__" & Now.Hour & "-" & Now.Minute & ".sql"))
                                    Catch ex As Exception
                                    End Try

                                    mySQL.ExecuteSQL("RENAME TABLE `toponyms` TO `toponyms_old_" & Now.ToString("dd-MM-yyyy HH-mm-ss") & "`;")
                                End If

                                If _sf.ToLower.Contains("fields") Then
                                    Try
                                        FileCopy(_sf, PreparePath(ConfPath & "\Backup\" & Today.Day & "." & Today.Month & "." & Today.Year & "_fields_before_restore__" & Now.Hour & "-" & Now.Minute & ".sql"))
                                    Catch ex As Exception
                                    End Try

                                    mySQL.ExecuteSQL("RENAME TABLE `fields` TO `fields_old_" & Now.ToString("dd-MM-yyyy HH-mm-ss") & "`;")
                                End If

                                ' stock_types
                                If _sf.ToLower.Contains("stock_types") Then
                                    Try
                                        FileCopy(_sf, PreparePath(ConfPath & "\Backup\" & Today.Day & "." & Today.Month & "." & Today.Year & "_stock_types_before_restore__" & Now.Hour & "-" & Now.Minute & ".sql"))
                                    Catch ex As Exception
                                    End Try

                                    mySQL.ExecuteSQL("RENAME TABLE `stock_types` TO `stock_types_old_" & Now.ToString("dd-MM-yyyy HH-mm-ss") & "`;")
                                End If

                                ' stock_types
                                If _sf.ToLower.Contains("stock_types") Then
                                    Try
                                        FileCopy(_sf, PreparePath(ConfPath & "\Backup\" & Today.Day & "." & Today.Month & "." & Today.Year & "_stock_types_before_restore__" & Now.Hour & "-" & Now.Minute & ".sql"))
                                    Catch ex As Exception
                                    End Try

                                    mySQL.ExecuteSQL("RENAME TABLE `stock_types` TO `stock_types_old_" & Now.ToString("dd-MM-yyyy HH-mm-ss") & "`;")
                                End If

                                ' operations_businessru
                                If _sf.ToLower.Contains("operations_businessru") Then
                                    Try
                                        FileCopy(_sf, PreparePath(ConfPath & "\Backup\" & Today.Day & "." & Today.Month & "." & Today.Year & "_operations_businessru_before_restore__" & Now.Hour & "-" & Now.Minute & ".sql"))
                                    Catch ex As Exception
                                    End Try

                                    mySQL.ExecuteSQL("RENAME TABLE `operations_businessru` TO `operations_businessru_old_" & Now.ToString("dd-MM-yyyy HH-mm-ss") & "`;")
                                End If

                                ' stock
                                If _sf.ToLower.Contains("stock") AndAlso _sf.ToLower.Contains("stock_types") = False Then
                                    ' The "stock" test excludes paths containing "stock_types", so
                                    ' a stock_types dump does not also rename the stock table.
                                    Try
                                        FileCopy(_sf, PreparePath(ConfPath & "\Backup\" & Today.Day & "." & Today.Month & "." & Today.Year & "_stock_before_restore__" & Now.Hour & "-" & Now.Minute & ".sql"))
                                    Catch ex As Exception
                                    End Try

                                    mySQL.ExecuteSQL("RENAME TABLE `stock` TO `stock_old_" & Now.ToString("dd-MM-yyyy HH-mm-ss") & "`;")
                                End If

                                ' ticket_types
                                If _sf.ToLower.Contains("ticket_types") Then
                                    Try
                                        FileCopy(_sf, PreparePath(ConfPath & "\Backup\" & Today.Day & "." & Today.Month & "." & Today.Year & "_ticket_types_before_restore__" & Now.Hour & "-" & Now.Minute & ".sql"))
                                    Catch ex As Exception
                                    End Try

                                    mySQL.ExecuteSQL("RENAME TABLE `ticket_types` TO `ticket_types_old_" & Now.ToString("dd-MM-yyyy HH-mm-ss") & "`;")
                                End If


                                ' process queries list
                                Dim _cnt As Integer = MyParams.MAX_QUERY_SIZE \ 25
                                Dim _qq As New System.Text.StringBuilder
                                ' The loop index is rewritten inside the body: after a chunk, i is
                                ' set to the chunk's last line so Next moves to the first unsent
                                ' line. At the end i equals Count and the loop exits.
                                For i As Integer = 0 To sqlLines.Count - 1

                                    Dim ind As Integer = 0

                                    For j As Integer = 0 To _cnt
                                        ind = i + j
                                        If ind >= sqlLines.Count Then
                                            i = ind
                                            GoTo ExecuteChunk
                                        End If

                                        ' skip comments
                                        If sqlLines(ind).StartsWith("#") = False Then _qq.Append(sqlLines(ind) & NewLineConst)
                                    Next

                                    ' Starts at the last line the For took; if that line already
                                    ' ends with ";" nothing more is added. Running off the end
                                    ' moves i past the data, which ends the outer loop after this
                                    ' chunk.
                                    While sqlLines(ind).Trim.EndsWith(";") = False

                                        ind += 1

                                        If ind >= sqlLines.Count Then
                                            i = ind
                                            Exit While
                                        End If

                                        ' skip comments
                                        If sqlLines(ind).StartsWith("#") = False Then _qq.Append(sqlLines(ind) & NewLineConst)
                                    End While

ExecuteChunk:
                                    ' Cleared before each chunk so a status left from an earlier
                                    ' statement cannot mark this chunk as failed.
                                    mySQL.SQL_Status = ""
                                    mySQL.ExecuteSQL(_qq.ToString)

                                    If mySQL.SQL_Status.Length > 5 Then _ERR = True

                                    _qq.Length = 0

                                    i = ind
                                    ' Progress reports the index of the last line sent against the
                                    ' file's total line count, formatted through Strings(666).
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), 2, (String.Format(Strings(666), CStr(i), sqlLines.Count)), i, sqlLines.Count})
                                Next

                            End If

                        Else

                            Try
                                ' The objects dump is backed up and the objects table renamed
                                ' without the line-count check that other files get.
                                FileCopy(_sf, PreparePath(ConfPath & "\Backup\" & Today.Day & "." & Today.Month & "." & Today.Year & "_objects_before_restore__" & Now.Hour & "-" & Now.Minute & ".sql"))
                            Catch ex As Exception
                            End Try

                            mySQL.ExecuteSQL("RENAME TABLE `objects` TO `objects_old_" & Now.ToString("dd-MM-yyyy HH-mm-ss") & "`;")

                            ' Objects are streamed and each line runs as its own statement, so
                            ' every statement in this file must fit on one line. Progress carries
                            ' the running line count with "?" as total.
                            Dim sr As New IO.StreamReader(_sf, System.Text.Encoding.UTF8)
                            Dim _linec As Integer = 0

                            While sr.EndOfStream = False
                                Dim ReadLine As String = sr.ReadLine

                                mySQL.SQL_Status = ""
                                mySQL.ExecuteSQL(ReadLine)

                                If mySQL.SQL_Status.Length > 5 Then _ERR = True

                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), 2, (String.Format(Strings(666), CStr(_linec), "?")), CStr(_linec), CStr(99999)})

                                _linec += 1
                            End While
                            sr.Close()
                        End If

                    Next

                    ' After all dumps, stat and search_tags are emptied, the cache is cleared, and
                    ' FullWriteDBusers and CheckDBVer are raised.
                    mySQL.ExecuteSQL("DELETE FROM `stat`;")
                    mySQL.ExecuteSQL("DELETE FROM `search_tags`;")

                    ' RELOAD DATA
                    ClearCashe()
                    'вотё после рестора не нашли перечитать юзеров
                    FullWriteDBusers = True
                    CheckDBVer = True
                Else
                    ' Sent when the connection is down at the SQL stage; the configuration part
                    ' above has already run by then.
                    SBG.Send(ConnectedTerminal, "ALERT_BAD", {Strings(770) & NewLineConst & Strings(1120)})
                End If
            End If

            ' One alert covers every failed chunk or line, not one alert per failure.
            If _ERR Then SBG.Send(ConnectedTerminal, "ALERT_BAD", {Strings(1096)})

            ' END MESSAGE
            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), 3, "", 0, 0})

            MyParams.LastEmailBackupTime = Now
            MyParams.LastEmailBackupTime0 = Now
            MyParams.LastEmailBackupTime2 = Now
            MyParams.LastEmailBackupTime3 = Now

            SaveCFGcore.ForceBackUP = False

            ' IsOK is True only in the direct-copy case, so only that case skips this save.
            ' Otherwise the settings are saved with FORCED_SAVE_TO_DB_USERS raised, followed by a
            ' short wait before shutdown.
            If IsOK = False Then
                FORCED_SAVE_TO_DB_USERS = True
                SLC.SaveCFG(True)
                WaitALittle(3)
            End If

            Try
                ' save.mb in ConfPath is removed if present; a failure is logged and shutdown
                ' continues.
                If IO.File.Exists(PreparePath(ConfPath & "\save.mb")) Then IO.File.Delete(PreparePath(ConfPath & "\save.mb"))
            Catch ex As Exception
                Call ErrorToLog(ex)
            End Try

            ' The flag is set before StopMikroBILL so it is already in place when shutdown begins.
            NO_SAVE_ON_THIS_EXIT = True
            StopMikroBILL()

            GLOBAL_WRITE_ERRORS = False

        Catch ex As Exception
            Call ErrorToLog(ex)
        End Try

        ' Both are reset outside the Try, so they are cleared after success and after a logged
        ' exception alike.
        GlobalStopDB = False
        NowBackupRestoring = False
    End Sub

    ''' <summary>
    ''' Returns True only when EntryName, resolved against BaseFolder, stays inside that folder; an
    ''' empty BaseFolder means the current directory.
    ''' </summary>
    Private Function IsEntryInsideFolder(BaseFolder As String, EntryName As String) As Boolean
        If String.IsNullOrEmpty(BaseFolder) Then BaseFolder = "."
        Dim baseFull As String = IO.Path.GetFullPath(BaseFolder)
        ' The trailing separator stops a sibling such as "C:\config\a.sql" from passing as inside
        ' "C:\conf".
        If baseFull.EndsWith(IO.Path.DirectorySeparatorChar) = False Then baseFull &= IO.Path.DirectorySeparatorChar
        Dim entryPath As String = EntryName.Replace("\"c, IO.Path.DirectorySeparatorChar).Replace("/"c, IO.Path.DirectorySeparatorChar)
        ' Example: base "C:\data" and entry "..\x.sql" combine to "C:\data\..\x.sql", which
        ' GetFullPath resolves to "C:\x.sql". That does not start with "C:\data\", so the result
        ' is False. A rooted entry replaces the base in Combine and fails the same way.
        Dim targetFull As String = IO.Path.GetFullPath(IO.Path.Combine(baseFull, entryPath))
        ' The prefix comparison ignores case, so "C:\DATA\" and "c:\data\" count as the same
        ' folder.
        Return targetFull.StartsWith(baseFull, StringComparison.OrdinalIgnoreCase)
    End Function

#End Region


End Module
End Namespace
