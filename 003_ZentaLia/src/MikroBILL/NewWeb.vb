' Performs database housekeeping and pushes user data to the database. Diagnose starts DiagnoseBG
' on a lowest-priority background thread. At most once per interval, DiagnoseBG compares database
' rows against the in-memory settings and UsersArray and queues DELETE statements for rows that
' have no match. ExportUsers2 runs on the caller's thread and makes two passes over UsersArray:
' the first builds statements with MakeUserString and the second with MakeUserString2. Each pass
' sends its statements in multi-statement batches and falls back to single statements when a batch
' fails. Both methods read UsersArray and MyParams, and both refresh LastDBactivity inside their
' long loops.
Imports System.Data.SqlTypes
Imports System.Management
Imports System.Net.Sockets
Imports System.Text
Imports System.Text.Json
Imports System.Threading
Imports Renci.SshNet

Namespace ZentaLia
Partial Friend Class NewWeb
    '---------------------- Веб клиент -------------------------

    Public Sub Diagnose(SQLobj As SQL)
        Try
            ' The thread runs DiagnoseBG, which opens its own SQL connection, so this call returns
            ' at once while the scan proceeds in the background.
            Dim bgThread As New Thread(AddressOf DiagnoseBG)
            bgThread.Priority = ThreadPriority.Lowest
            bgThread.Start()

        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the whole cleanup scan. Each step only reads tables and adds DELETE text to a list, and
    ''' every queued statement goes through AddToSQLStack at the end.
    ''' </summary>
    Public Sub DiagnoseBG()
        Try
            ' If this new connection is not up, the method returns before touching LastDiagnoseDB,
            ' so a later call tries again.
            Dim SQLobj As SQL = New SQL("", False, False, False, True, False, False, False, True, False, 0)
            If Not (SQLobj.isConnected) Then Return
            LastDBactivity = Date.Now

            ' The interval grows with the user count. For example, 5000 users give 12 hours and
            ' 20000 give 24. Exactly 99999 users match the 30000–99999 branch first and give 48.
            ' Only 100000 or more give 72.
            Dim hour As Integer = 12
            If UsersArray.Count > 10000 And UsersArray.Count < 30000 Then
                hour = 24
            ElseIf UsersArray.Count >= 30000 And UsersArray.Count < 100000 Then
                hour = 48
            ElseIf UsersArray.Count >= 99999 Then
                hour = 72
            End If

            ' A LastDiagnoseDB in the future is reset to Date.MinValue so that the check below
            ' treats the pass as overdue instead of waiting for that time.
            If (MyParams.LastDiagnoseDB - Date.Now).TotalSeconds > 0 Then MyParams.LastDiagnoseDB = Date.MinValue
            ' Runs at most once per the interval in hours chosen above. LastDiagnoseDB is set only after the commands are
            ' queued, so an early return repeats the whole pass on the next call.
            If (Date.Now - MyParams.LastDiagnoseDB).TotalHours > hour Or (Date.Now - MyParams.LastDiagnoseDB).TotalSeconds < 0 Then
                Dim lookuptable As List(Of Object())
                Dim commands As New List(Of String)
                Dim StartTime As Date

                If Not SQLobj.isConnected Then Return

                ' With MULTI_BILL_DB set, every scan is skipped and the command list stays empty,
                ' yet LastDiagnoseDB is still stamped below.
                If Not MULTI_BILL_DB Then

                    ' In system_objects, object_type 0, 1 and 2 are checked against tariffs,
                    ' groups and connections, because those are what the lookups in each Case
                    ' search. Rows whose id equals the matching Null object's GUID are never
                    ' deleted.
                    lookuptable = SQLobj.ReadSQLQuery("SELECT `id`, `object_type` FROM `system_objects`;", False)
                    If Not SQLobj.isConnected Then Return
                    If Not IsNothing(lookuptable) Then
                        For i = 0 To lookuptable.Count - 1
                            Select Case lookuptable.Item(i)(1)
                                Case 0
                                    If lookuptable(i)(0) <> NullTarif.GUID Then
                                        Dim tarif As Settings.TarifInfo = FindIndexCore.FindTarifIndexFromGUID(lookuptable(i)(0))
                                        If IsNothing(tarif) Then
                                            ' A tariff row is also kept when its id equals the
                                            ' GUID of the last entry in MyParams.Tarifs, even
                                            ' though the lookup did not find it.
                                            If lookuptable(i)(0) <> MyParams.Tarifs(MyParams.Tarifs.Count - 1).GUID Then
                                                commands.Add("DELETE FROM `system_objects` WHERE `id` = '" & lookuptable(i)(0) & "';")
                                            End If
                                        End If
                                    End If
                                Case 1
                                    If lookuptable(i)(0) <> NullGroup.GUID Then
                                        Dim Group As Settings.GroupInfo = FindIndexCore.FindGroupIndexFromGUID(lookuptable(i)(0))
                                        If IsNothing(Group) Then
                                            commands.Add("DELETE FROM `system_objects` WHERE `id` = '" & lookuptable(i)(0) & "';")
                                        End If
                                    End If
                                Case 2
                                    If lookuptable(i)(0) <> NullConnection.GUID Then
                                        Dim Connection As Settings.Connection = FindIndexCore.FindTikIndexFromGUID2(lookuptable(i)(0))
                                        If IsNothing(Connection) Then
                                            commands.Add("DELETE FROM `system_objects` WHERE `id` = '" & lookuptable(i)(0) & "';")
                                        End If
                                    End If
                            End Select
                        Next
                    End If

                    ' Any stat row whose shortguid belongs to no user in UsersArray is marked for
                    ' deletion.
                    lookuptable = SQLobj.ReadSQLQuery("SELECT `shortguid` FROM stat;", False)
                    StartTime = Date.Now

                    ' This list holds the ShortGUID of every loaded user. It is built once and
                    ' shared by the stat and search_tags scans.
                    Dim nodeshortguids As New List(Of Long)

                    For i = UsersArray.Count - 1 To 0 Step -1
                        nodeshortguids.Add(UsersArray(i).Autorize.ShortGUID)
                    Next

                    Dim deleteitems As Single
                    If Not IsNothing(lookuptable) Then
                        Dim Del As New List(Of String)
                        For i = 0 To lookuptable.Count - 1
                            LastDBactivity = Date.Now
                            ' IndexOf walks the whole list, so each scan costs about rows times
                            ' users comparisons. LastDBactivity is refreshed on every row during
                            ' this work.
                            If nodeshortguids.IndexOf(lookuptable(i)(0)) < 0 Then
                                Del.Add(lookuptable(i)(0))

                                ' Orphan ids are grouped 100 per statement. For example, 250
                                ' orphans give IN lists of 100, 100 and 50, with the last one
                                ' added after the loop.
                                If Del.Count >= 100 Then
                                    commands.Add("DELETE FROM `stat` WHERE `shortguid` IN (" & MyJoin(Del.ToArray, ",") & ");")
                                    Del.Clear()
                                End If

                            End If
                        Next
                        If Del.Count > 0 Then
                            commands.Add("DELETE FROM `stat` WHERE `shortguid` IN (" & MyJoin(Del.ToArray, ",") & ");")
                            Del.Clear()
                        End If
                    End If

                    deleteitems = (Date.Now - StartTime).TotalSeconds

                    ' search_tags is pruned with the same ShortGUID test and the same 100-id
                    ' grouping as stat.
                    lookuptable = SQLobj.ReadSQLQuery("SELECT `shortguid` FROM `search_tags`;", False)
                    If Not IsNothing(lookuptable) Then
                        Dim Del As New List(Of String)
                        For i = 0 To lookuptable.Count - 1
                            LastDBactivity = Date.Now
                            If nodeshortguids.IndexOf(lookuptable(i)(0)) < 0 Then
                                Del.Add(lookuptable(i)(0))
                                If Del.Count >= 100 Then
                                    commands.Add("DELETE FROM `search_tags` WHERE `shortguid` IN (" & MyJoin(Del.ToArray, ",") & ");")
                                    Del.Clear()
                                End If

                            End If
                        Next
                        If Del.Count > 0 Then
                            commands.Add("DELETE FROM `search_tags` WHERE `shortguid` IN (" & MyJoin(Del.ToArray, ",") & ");")
                            Del.Clear()
                        End If
                    End If

                    ' Column 13 of tarifs holds the tariff GUID. Only numeric values are looked
                    ' up, so rows with a non-numeric value there are left alone.
                    lookuptable = SQLobj.ReadSQLQuery("SELECT * FROM `tarifs`", False)
                    If Not SQLobj.isConnected Then Return
                    If Not IsNothing(lookuptable) Then
                        For i = 0 To lookuptable.Count - 1
                            If IsNumeric(lookuptable(i)(13)) Then
                                Dim Tarif As Settings.TarifInfo = FindIndexCore.FindTarifIndexFromGUID(lookuptable(i)(13))
                                If IsNothing(Tarif) Then
                                    commands.Add("DELETE FROM `tarifs` WHERE `tarif_guid` = '" & lookuptable(i)(13) & "';")
                                End If
                            End If
                        Next
                    End If

                    ' In groups, column 1 is the GUID. The numeric guard and the delete-on-missing
                    ' rule are the same as for tariffs.
                    lookuptable = SQLobj.ReadSQLQuery("SELECT * FROM `groups`", False)
                    If Not SQLobj.isConnected Then Return
                    If Not IsNothing(lookuptable) Then
                        For i = 0 To lookuptable.Count - 1
                            If IsNumeric(lookuptable(i)(1)) Then
                                Dim group As Settings.GroupInfo = FindIndexCore.FindGroupIndexFromGUID(lookuptable(i)(1))
                                If IsNothing(group) Then
                                    commands.Add("DELETE FROM `groups` WHERE `group_guid` = '" & lookuptable(i)(1) & "';")
                                End If
                            End If
                        Next
                    End If

                    ' In services, column 1 is the GUID and is checked against the configured
                    ' custom services.
                    lookuptable = SQLobj.ReadSQLQuery("SELECT * FROM `services`", False)
                    If Not SQLobj.isConnected Then Return
                    If Not IsNothing(lookuptable) Then
                        For i = 0 To lookuptable.Count - 1
                            If IsNumeric(lookuptable(i)(1)) Then
                                Dim service As Settings.CustomServiceInfo = FindIndexCore.FindServiceIndexFromGUID(lookuptable(i)(1))
                                If IsNothing(service) Then
                                    commands.Add("DELETE FROM `services` WHERE `guid` = '" & lookuptable(i)(1) & "';")
                                End If
                            End If
                        Next
                    End If

                    lookuptable = SQLobj.ReadSQLQuery("SELECT * FROM `cashiers`", False)
                    If Not SQLobj.isConnected Then Return
                    If Not IsNothing(lookuptable) Then
                        For i = 0 To lookuptable.Count - 1
                            ' Cashier rows have no numeric guard: every row's column 0 is looked
                            ' up, and any miss queues a delete.
                            Dim cashier As Settings.CashierInfo = FindIndexCore.FindCashierIndexFromGUID(lookuptable(i)(0))
                            If IsNothing(cashier) Then
                                commands.Add("DELETE FROM `cashiers` WHERE `guid` = '" & lookuptable(i)(0) & "';")
                            End If
                        Next
                    End If

                    If Not IsNothing(lookuptable) Then lookuptable.Clear()
                    lookuptable = Nothing
                End If

                ' Statements are handed to the SQL stack rather than run on SQLobj, so they run on
                ' the stack's own schedule.
                For i = 0 To commands.Count - 1
                    AddToSQLStack(commands.Item(i), False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
                Next
                commands.Clear()
                commands = Nothing

                ' The stamp is set only after every statement has been queued, so an exception
                ' anywhere above leaves the timer unchanged.
                MyParams.LastDiagnoseDB = Date.Now
            End If

        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub


    ''' <summary>
    ''' Writes every eligible user to the database in two passes, each with its own hourly
    ''' forced-write timer.
    ''' </summary>
    <STAThread>
    Public Sub ExportUsers2(ByVal SQLobj As SQL)
        Try
            ' Nothing is written while disconnected, while the program is exiting, or after an
            ' out-of-memory error has been flagged.
            If Not SQLobj.isConnected Or ExitInitialized Then Return
            If OUT_OF_MEMORY_ERROR Then Return

            ' Clearing the status makes the "ОК" checks after each ExecuteSQL reflect only batches
            ' sent in this call.
            SQLobj.SQL_Status = ""

            Dim commands As New List(Of String)

            Dim exportarchivedusers As Boolean = False
            ' Users on archived tariffs are included only once per RefreshTime/100 seconds. For
            ' example, a RefreshTime of 6000 lets them through at most once a minute.
            If (Date.Now - lastArchiveUsersProcessed).TotalSeconds > MyParams.RefreshTime / 100 Then
                exportarchivedusers = True
                lastArchiveUsersProcessed = Date.Now
            End If

            For i = UsersArray.Count - 1 To 0 Step -1
                ' Users who are in the middle of payment processing are skipped in both passes and
                ' picked up on a later call.
                If UsersArray(i).Billing.NowProcessPayments Then Continue For

                LastDBactivity = Date.Now

                Dim currentUser As User = UsersArray(i)

                If Not currentUser.Billing.Tarif.Archive Or exportarchivedusers Then
                    Dim force_write As Boolean = False
                    ' Once an hour per user, force_write is passed as true, and ForcedRefillUsers
                    ' is restamped at that moment.
                    If (Date.Now - currentUser.ActiveState.ForcedRefillUsers).TotalMinutes > 60 Then
                        currentUser.ActiveState.ForcedRefillUsers = Date.Now
                        force_write = True
                    End If
                    MakeUserString(currentUser, commands, force_write)
                End If

            Next

            If commands.Count > 0 Then

                Dim bstr As New StringBuilder
                Dim stage As Integer = 0
                Dim M As Integer = MyParams.MAX_QUERY_SIZE

                ' Each outer step packs up to MAX_QUERY_SIZE+1 statements, stopping early once the
                ' text reaches MAX_QUERY_LEN. For example, with MAX_QUERY_SIZE 3 and 10 commands,
                ' batches cover indexes 0–3, 4–7 and 8–9. The outer loop then resumes after the
                ' last index sent.
                For i As Integer = 0 To commands.Count - 1

                    Dim c As Integer = 0
                    Dim b As Integer = M
                    Dim s As Integer = i
                    For at As Integer = 0 To b
                        c = i + at
                        If c >= commands.Count Then
                            i = c
                            Exit For
                        End If
                        bstr.Append(commands.Item(c) & NewLineConst)
                        ' This pass stops a batch once the length reaches the limit (>=), while
                        ' the second pass stops only when the length exceeds it (>).
                        If bstr.Length >= MyParams.MAX_QUERY_LEN Then Exit For
                    Next

                    SQLobj.ExecuteSQL(bstr.ToString, False)
                    bstr.Length = 0

                    ' On failure, commands from the batch start s through s+MAX_QUERY_SIZE are run
                    ' one by one, even if the batch ended earlier on length. Setting i = c then
                    ' skips past all of them, so none is sent twice by a later batch.
                    If SQLobj.SQL_Status = "ОК" Then
                    Else
                        For at As Integer = 0 To M
                            c = s + at
                            If c >= commands.Count Then
                                i = c
                                Exit For
                            End If
                            SQLobj.ExecuteSQL(commands.Item(c), False)
                        Next
                    End If

                    ' c is the last index sent. The For's Next adds one, so the next batch starts
                    ' just after it. When c has reached commands.Count, the loop ends.
                    i = c
                    stage = i
                Next

                bstr.Length = 0
                bstr = Nothing

            End If
            commands.Clear()

            Dim process_tags As Boolean = False
            ' The search-tags table is processed only on the first export after start. That same
            ' run forces MakeUserString2 to write every eligible user.
            If Not FirstUsersExported Then
                FirstUsersExported = True
                process_tags = True
                ProcessSerachTagsTable(SQLobj, False)
            End If

            '----------------------------------------------------------
            For i = UsersArray.Count - 1 To 0 Step -1
                LastDBactivity = Date.Now
                Dim currentUser As User = UsersArray(i)
                If currentUser.Billing.NowProcessPayments Then Continue For
                If Not currentUser.Billing.Tarif.Archive Or exportarchivedusers Then
                    Dim force_write As Boolean = False
                    ' The second pass keeps its own hourly timer, ForcedRefillUsers2, which runs
                    ' independently of the first pass's timer.
                    If (Date.Now - currentUser.ActiveState.ForcedRefillUsers2).TotalMinutes > 60 Then
                        currentUser.ActiveState.ForcedRefillUsers2 = Date.Now
                        force_write = True
                    End If
                    MakeUserString2(currentUser, commands, force_write Or process_tags)
                End If

            Next

            If commands.Count > 0 Then

                Dim bstr As New StringBuilder
                Dim stage As Integer = 0
                Dim M As Integer = MyParams.MAX_QUERY_SIZE

                For i As Integer = 0 To commands.Count - 1

                    Dim c As Integer = 0
                    Dim b As Integer = M
                    Dim s As Integer = i
                    For at As Integer = 0 To b
                        c = i + at
                        If c >= commands.Count Then
                            i = c
                            Exit For
                        End If
                        bstr.Append(commands.Item(c) & NewLineConst)
                        ' The batching is the same as in the first pass, except that the length
                        ' check here is strict.
                        If bstr.Length > MyParams.MAX_QUERY_LEN Then Exit For
                    Next

                    SQLobj.ExecuteSQL(bstr.ToString, False)
                    bstr.Length = 0

                    ' Here i moves to the batch end before the retry loop, so any retry counts
                    ' from the saved batch start s up to that position.
                    i = c
                    If SQLobj.SQL_Status = "ОК" Then
                    Else
                        ' Unlike the first pass, the retry covers exactly the statements in the
                        ' failed batch, from s to the batch end now held in i.
                        For at As Integer = 0 To i - s
                            c = s + at
                            If c >= commands.Count Then
                                i = c
                                Exit For
                            End If
                            SQLobj.ExecuteSQL(commands.Item(c), False)
                        Next
                    End If

                    stage = i
                Next

                bstr.Length = 0
                bstr = Nothing

            End If

            ' The list was cleared after the first pass and reused for the second. It is dropped
            ' only now, after both passes.
            commands.Clear()
            commands = Nothing
            '----------------------------------------------------------

        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

End Class
End Namespace
