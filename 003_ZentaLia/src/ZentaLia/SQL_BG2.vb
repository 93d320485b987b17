' Writes three shared queues of delayed SQL statements to the database in endless polling loops
' and, once per start-up, loads the latest stored balances, blocking marks and fee dates into the
' in-memory users and money accounts. ProcessSQL serves queue 0 and the balance load, opening a
' fresh SQL connection each pass and calling Action2 and then Action. ProcessSQL1 and ProcessSQL2
' do the same for queues 1 and 2 through Action1 and Action3. Each queue method empties its queue
' under a lock into a local list, runs the first statement alone, then joins the rest with
' semicolons into capped batches, replaying a failed batch statement by statement. PrevInsertID is
' shared by the three queue methods, each resetting it to -1 at its start.
Option Explicit On
Imports System.Text
Imports System.Threading

Namespace ZentaLia
Class SQL_BG2
    'Второй тред обработки SQL запросов
    'Запускается при старте

    Friend LastTickTime As Date = Now
    ''' <summary>
    ''' Keys are the statement text, plus its parameter values joined with Chr(0) when there are
    ''' any. The list keeps its contents across calls of Action2, so a statement queued again on a
    ''' later pass is still caught.
    ''' </summary>
    Private PrevInfinitySQL As New List(Of String) 'Список запросов, которые зацикливаются. Т.е. когда запрос в очередь sql запросов попал через секунду опять и опять.

    ''' <summary>
    ''' The loop never ends on its own; only an exception outside the inner Try stops it. Within a
    ''' pass Action2 runs before Action, so queue 0 writes reach the database before balances are
    ''' read on the same connection.
    ''' </summary>
    Friend Sub ProcessSQL() '2-й обработчик SQL запросов
        Try
            ' Marking both flags as done up front makes the loop condition and Action skip the
            ' balance load, so only queue 0 keeps this loop busy.
            If NO_SYNC_BALLANCE Then
                MyParams.DB_To_Money_initialized = True
                MyParams.DB_To_Money_initialized2 = True
            End If

            LastTickTime = Now
            ' The poll interval depends on the user count, read once before the loop. Under 10000
            ' users it is 100 ms, 10000 to 29999 give 500 ms, 30000 to 59999 give 1000 ms, and
            ' 60000 or more give 1500 ms; for example, 45000 users sleep 1000 ms.
            Dim SleepTime As Integer = 100
            If UsersArray.Count >= 10000 And UsersArray.Count < 30000 Then
                SleepTime = 500
            ElseIf UsersArray.Count >= 30000 And UsersArray.Count < 60000 Then
                SleepTime = 1000
            ElseIf UsersArray.Count >= 60000 Then
                SleepTime = 1500
            End If

            While True

                Try
                    ' A connection is opened only while balances are still unloaded or queue 0 has
                    ' items. The count is read without the lock, so an item added just after the
                    ' read waits one more pass.
                    If MyParams.DB_To_Money_initialized = False Or MyParams.SQL_Delayed_Requests0.Count > 0 Then
                        ' A new SQL object is built each pass and closed at the end of that pass
                        ' whether or not it connected, so no connection is held during the sleep.
                        Dim SQLObj2 As New SQL("", , , , True, , , , True, , 0)
                        If SQLObj2.isConnected Then
                            Action2(SQLObj2)
                            Action(SQLObj2)
                        End If
                        SQLObj2.ConnectionClose()
                        SQLObj2 = Nothing

                    End If
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try

                LastTickTime = Now
                Thread.Sleep(SleepTime)
                ' This is set after the first pass and its sleep even if that pass failed, because
                ' the inner Try catches every error.
                MyParams.FirstDBsyncEnded = True
            End While

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' This is the same polling scheme for queue 1, but there is no connection check here: Action1
    ''' receives the SQL object in whatever state it is in.
    ''' </summary>
    Friend Sub ProcessSQL1() '3-й обработчик SQL запросов
        Try
            Dim SleepTime As Integer = 100
            If UsersArray.Count >= 10000 And UsersArray.Count < 30000 Then
                SleepTime = 500
            ElseIf UsersArray.Count >= 30000 And UsersArray.Count < 60000 Then
                SleepTime = 1000
            ElseIf UsersArray.Count >= 60000 Then
                SleepTime = 1500
            End If

            While True
                If MyParams.SQL_Delayed_Requests1.Count > 0 Then
                    Dim SQL2 As New SQL("", , , , True, , , , True, , 0)
                    Action1(SQL2)
                    SQL2.ConnectionClose()
                    SQL2 = Nothing
                End If

                Thread.Sleep(SleepTime)
            End While
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Holds the insert id after the last statement or batch ran. A failed batch takes its replay
    ''' start index from the gap between this value and the new last insert id. A value of -1 means
    ''' nothing has run yet in the current call.
    ''' </summary>
    Private PrevInsertID As Long = -1
    ''' <summary>
    ''' Takes every item from queue 1 in one locked pass and writes them out. Items added while
    ''' writing wait for the next call, and null entries are dropped while copying.
    ''' </summary>
    Friend Sub Action1(ByVal SQLObj As SQL)
        Try
            If ExitInitialized Then Exit Sub
            Dim SQLText As New System.Text.StringBuilder
            Dim SQLList As New List(Of String)
            Dim i As Integer = 0
            ' A batch holds up to 200 statements or grows until its text reaches 35000 characters.
            ' SLOW_DB_MODE lowers the count to 1. The length test is made before appending, so a
            ' batch can exceed the cap by the size of its last statement.
            Dim MaxSQL As Integer = 200
            Dim MaxSQLText As Integer = 35000
            PrevInsertID = -1

            If SLOW_DB_MODE Then MaxSQL = 1
            Dim fakelist As New List(Of SQL_Delayed_RequestsInfo)
            ' The lock is held only while copying, so producers are not blocked during database
            ' work.
            SyncLock MyParams.SQL_Delayed_Requests1
                While MyParams.SQL_Delayed_Requests1.Count > 0

                    Dim r As SQL_Delayed_RequestsInfo = MyParams.SQL_Delayed_Requests1(0)
                    MyParams.SQL_Delayed_Requests1.RemoveAt(0)
                    If IsNothing(r) = False Then
                        fakelist.Add(r)
                    End If

                    LastTickTime = Now 'Метка времени последнего тика
                End While
            End SyncLock

            Dim NewTime As Date = Now
            SQLText.Clear()
            SQLList.Clear()
            i = 0
            For k = 0 To fakelist.Count - 1
                Dim r As SQL_Delayed_RequestsInfo = fakelist(k)

                'Если PrevInsertID = -1, то просто пишем в базу - Это первый запрос сесии.
                If PrevInsertID = -1 Then
                    ' The first statement runs alone to give a base insert id. If LastInsertID
                    ' comes back as -1, PrevInsertID stays -1 and the next item also runs alone,
                    ' so batching starts only once an id is known.
                    SQLObj.ExecuteSQL(r.SQLText, False)
                    PrevInsertID = SQLObj.LastInsertID

                Else

                    ' i counts the items since the last flush and grows only in this branch. After
                    ' the first item, k = 1 to 200 fill a batch with i = 0 to 199; then k = 201
                    ' meets i = 200, flushes the batch and starts the next batch with itself.
                    If (i < MaxSQL And k < fakelist.Count) And SQLText.Length < MaxSQLText Then
                        If r.SQLText.Length > 0 Then
                            ' A semicolon is added only when the trimmed text lacks one, which
                            ' keeps the joined statements separated. The raw text goes into
                            ' SQLList for any replay.
                            SQLText.Append(r.SQLText & If(r.SQLText.Trim.EndsWith(";"), "", ";"))

                            SQLList.Add(r.SQLText)
                        End If

                    Else

                        If SQLText.Length > 0 Then
                            SQLObj.ExecuteSQL(SQLText.ToString, False)
                            ' A status longer than five characters is treated as a failed batch.
                            ' The statements are then rerun one by one from index LastInsertID -
                            ' PrevInsertID + 1; for example, PrevInsertID 100 and LastInsertID 103
                            ' resume at index 4 of SQLList.
                            If SQLObj.SQL_Status.Length > 5 Then
                                For fi = CInt(SQLObj.LastInsertID - PrevInsertID + 1) To SQLList.Count - 1
                                    SQLObj.ExecuteSQL(SQLList(fi), False)
                                Next
                            End If
                            ' The base for the next replay index is moved whether the batch
                            ' succeeded or failed.
                            PrevInsertID = SQLObj.LastInsertID
                        End If

                        SQLText.Clear()
                        SQLList.Clear()
                        i = 0

                        ' The item that caused the flush becomes the first statement of the new
                        ' batch, so it is not lost.
                        If r.SQLText.Length > 0 Then
                            SQLText.Append(r.SQLText & If(r.SQLText.Trim.EndsWith(";"), "", ";"))
                            SQLList.Add(r.SQLText)
                        End If

                        ' Elapsed seconds since writing began, checked only when a batch is
                        ' flushed. Past 45 seconds the run stops early; for example, k = 900 after
                        ' 50 seconds logs 18 queries per second.
                        Dim Speed1 As Single = (Now - NewTime).TotalSeconds
                        If Speed1 > 45 Then
                            WriteToLog("WARNING! Low MySQL database performance! Queries per second: " & CInt(k / Speed1) & " (Queries in stack: " & fakelist.Count & ")", False)
                            ' Items 0 through k are removed because they have run or sit in the
                            ' pending batch, item k having just been appended. The remaining items
                            ' go back to the front of queue 1 in their original order, ahead of
                            ' anything queued in the meantime.
                            fakelist.RemoveRange(0, k + 1)

                            If fakelist.Count > 0 Then
                                SyncLock MyParams.SQL_Delayed_Requests1
                                    MyParams.SQL_Delayed_Requests1.InsertRange(0, fakelist)
                                End SyncLock
                            End If
                            ' Leaving the loop still reaches the final flush below, which runs the
                            ' batch that holds item k.
                            Exit For


                        End If
                    End If
                    i += 1

                End If
                LastTickTime = Now 'Метка времени последнего тика

            Next

            ' The final flush runs the partly filled batch. After a failure it uses the same
            ' per-statement replay. After a success PrevInsertID is left alone, since the next
            ' call resets it.
            If SQLText.Length > 0 Then
                SQLObj.ExecuteSQL(SQLText.ToString, False)
                SQLText.Clear()
                If SQLObj.SQL_Status.Length <= 5 Then
                Else
                    For k = CInt(SQLObj.LastInsertID - PrevInsertID + 1) To SQLList.Count - 1
                        SQLObj.ExecuteSQL(SQLList(k), False)
                    Next
                    PrevInsertID = SQLObj.LastInsertID
                End If
            End If


        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' This is the same polling loop as ProcessSQL1, but for queue 2, and it passes a fresh SQL
    ''' object to Action3 on each pass that finds items.
    ''' </summary>
    Friend Sub ProcessSQL2() '4-й обработчик SQL запросов
        Try
            Dim SleepTime As Integer = 100
            If UsersArray.Count >= 10000 And UsersArray.Count < 30000 Then
                SleepTime = 500
            ElseIf UsersArray.Count >= 30000 And UsersArray.Count < 60000 Then
                SleepTime = 1000
            ElseIf UsersArray.Count >= 60000 Then
                SleepTime = 1500
            End If

            While True
                If MyParams.SQL_Delayed_Requests2.Count > 0 Then
                    Dim SQL2 As New SQL("", , , , True, , , , True, , 0)
                    Action3(SQL2)
                    SQL2.ConnectionClose()
                    SQL2 = Nothing
                End If

                Thread.Sleep(SleepTime)
            End While
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors Action1 for queue 2. It uses the same 200-statement and 35000-character batch caps,
    ''' the same lone first statement, the same replay after a failed batch, and the same 45-second
    ''' cutoff that returns unprocessed items to the front of queue 2.
    ''' </summary>
    Private Sub Action3(ByVal SQLObj As SQL)
        Try
            If ExitInitialized Then Exit Sub
            Dim SQLText As New System.Text.StringBuilder
            Dim SQLList As New List(Of String)
            Dim i As Integer = 0
            Dim MaxSQL As Integer = 200
            Dim MaxSQLText As Integer = 35000

            PrevInsertID = -1

            If SLOW_DB_MODE Then MaxSQL = 1
            Dim fakelist As New List(Of SQL_Delayed_RequestsInfo)
            SyncLock MyParams.SQL_Delayed_Requests2
                While MyParams.SQL_Delayed_Requests2.Count > 0

                    Dim r As SQL_Delayed_RequestsInfo = MyParams.SQL_Delayed_Requests2(0)
                    MyParams.SQL_Delayed_Requests2.RemoveAt(0)
                    If IsNothing(r) = False Then
                        fakelist.Add(r)
                    End If
                    LastTickTime = Now 'Метка времени последнего тика
                End While
            End SyncLock

            Dim NewTime As Date = Now
            SQLText.Clear()
            SQLList.Clear()
            i = 0
            For k = 0 To fakelist.Count - 1
                Dim r As SQL_Delayed_RequestsInfo = fakelist(k)
                'Если PrevInsertID = -1, то просто пишем в базу - Это первый запрос сесии.
                If PrevInsertID = -1 Then
                    SQLObj.ExecuteSQL(r.SQLText, False)
                    PrevInsertID = SQLObj.LastInsertID

                Else

                    ' As in Action1, i grows only in this Else branch, so the first statement run
                    ' alone does not count toward the 200.
                    If (i < MaxSQL And k < fakelist.Count) And SQLText.Length < MaxSQLText Then
                        If r.SQLText.Length > 0 Then
                            SQLText.Append(r.SQLText & If(r.SQLText.Trim.EndsWith(";"), "", ";"))
                            SQLList.Add(r.SQLText)
                        End If

                    Else

                        If SQLText.Length > 0 Then
                            SQLObj.ExecuteSQL(SQLText.ToString, False)
                            If SQLObj.SQL_Status.Length > 5 Then
                                For fi = CInt(SQLObj.LastInsertID - PrevInsertID + 1) To SQLList.Count - 1
                                    SQLObj.ExecuteSQL(SQLList(fi), False)
                                Next
                            End If
                            PrevInsertID = SQLObj.LastInsertID
                        End If

                        SQLText.Clear()
                        SQLList.Clear()
                        i = 0

                        If r.SQLText.Length > 0 Then
                            SQLText.Append(r.SQLText & If(r.SQLText.Trim.EndsWith(";"), "", ";"))
                            SQLList.Add(r.SQLText)
                        End If

                        Dim Speed1 As Single = (Now - NewTime).TotalSeconds
                        If Speed1 > 45 Then
                            WriteToLog("WARNING! Low MySQL database performance! Queries per second: " & CInt(k / Speed1) & " (Queries in stack: " & fakelist.Count & ")", False)
                            ' Items up to k are removed because item k was just placed in the new
                            ' batch, which the final flush after Exit For runs.
                            fakelist.RemoveRange(0, k + 1)

                            If fakelist.Count > 0 Then
                                SyncLock MyParams.SQL_Delayed_Requests2
                                    MyParams.SQL_Delayed_Requests2.InsertRange(0, fakelist)
                                End SyncLock
                            End If
                            Exit For

                        End If
                    End If
                    i += 1
                End If

                LastTickTime = Now 'Метка времени последнего тика
            Next

            If SQLText.Length > 0 Then
                SQLObj.ExecuteSQL(SQLText.ToString, False)
                SQLText.Clear()
                If SQLObj.SQL_Status.Length <= 5 Then
                Else
                    For k = CInt(SQLObj.LastInsertID - PrevInsertID + 1) To SQLList.Count - 1
                        SQLObj.ExecuteSQL(SQLList(k), False)
                    Next
                    PrevInsertID = SQLObj.LastInsertID
                End If
            End If

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The load runs only while DB_To_Money_initialized is False. Once connected, that flag is set
    ''' before reading, so an error during the read does not cause another attempt on the next pass.
    ''' DB_To_Money_initialized2 ends True on every path.
    ''' </summary>
    Private Sub Action(ByVal SQLObj As SQL)
        Try
            If ExitInitialized Then Exit Sub
            Dim StartTime As Date = Now
            Dim TotalPeriod As Integer = 0
            Dim EndTime As Single


            If MyParams.DB_To_Money_initialized = False Then
                ' The lookups work on a copy of UsersArray that keeps a fixed order. listOfGUIDs
                ' is built from this copy, so one index addresses the same user in both lists.
                Dim ArrayOfUsers As New List(Of User)
                ArrayOfUsers.AddRange(UsersArray)

                'READ ACTUAL BALLANCES from DB:
                If SQLObj.isConnected Then
                    LastDBconnectionTime = Now
                    MyParams.DB_To_Money_initialized = True
                    ' With this set to True, the If below is always entered when connected,
                    ' whatever SUNC_MONEY_IN_DB_AND_CONFIG holds.
                    MyParams.SyncMoneyInDBAndInConfig = True

                    If SUNC_MONEY_IN_DB_AND_CONFIG Or MyParams.SyncMoneyInDBAndInConfig Then
                        Dim MaxDaysRead As Integer = 70
                        If UsersArray.Count > 30000 Then MaxDaysRead = 32

                        Dim CostTariffFound As Boolean = False
                        For i = MyParams.Tarifs.Count - 1 To 0 Step -1

                            If MyParams.Tarifs(i).DayOrMonthCost <> Nothing And CInt(MyParams.Tarifs(i).DayOrMonthCost) <> Nothing Then
                                CostTariffFound = True
                                Exit For

                            End If
                        Next
                        If Not CostTariffFound Then MaxDaysRead = If(UsersArray.Count > 30000, 10, 15)

                        ' For each user_name, this reads the moneytype 0 rows whose moneytime
                        ' equals that name's latest moneytime over all rows. When several rows
                        ' share that time, all are returned and the last one in the loop wins.
                        Dim listOfMoneys As List(Of Money_DB) = SQLObj.ReadMoneyQuery("SELECT `user_name`, `moneytime`, `actionid`, `actionsubid`, `actball`, `uid`, `actionsubsubid` FROM `moneys` JOIN (SELECT max( `moneytime` ) AS `time`, `user_name` as `name` FROM `moneys` GROUP BY `user_name`) AS `m` ON `moneys`.`moneytime` = m.`time` and  `moneys`.`user_name` = m.`name` and `moneytype` = 0;", False)

                        Dim listOfGUIDs As New List(Of Long)
                        For i = 0 To ArrayOfUsers.Count - 1
                            listOfGUIDs.Add(ArrayOfUsers(i).Autorize.ShortGUID)
                        Next

                        LastTickTime = Now
                        If IsNothing(listOfMoneys) = False Then


                            For i = 0 To listOfMoneys.Count - 1

                                Try
                                    LastTickTime = Now

                                    ' Rows stamped more than one day ahead of now are skipped. A
                                    ' row 30 hours ahead gives -1.25 days and is ignored, while a
                                    ' row 20 hours ahead is kept.
                                    If (Now - listOfMoneys(i).moneytime).TotalDays < -1 Then
                                        Continue For
                                    End If
                                    Dim TempUsr As User = Nothing
                                    Dim moneyAcct As MoneyAccountInfo = Nothing

                                    ' A positive user_name is a user's ShortGUID, found in the
                                    ' parallel list; zero or a negative value goes to the
                                    ' money-account lookup. A name that is not found leaves both
                                    ' targets as Nothing, and the row changes nothing.
                                    If listOfMoneys(i).user_name > 0 Then 'User

                                        Dim ShortGUIDindex As Integer = listOfGUIDs.IndexOf(listOfMoneys(i).user_name)
                                        If ShortGUIDindex > -1 Then
                                            TempUsr = ArrayOfUsers(ShortGUIDindex)
                                        End If
                                    Else 'Money account


                                        moneyAcct = FindIndexCore.FindMoneyAccountFromGUID(listOfMoneys(i).user_name)
                                    End If

                                    If IsNothing(TempUsr) = False Then
                                        ' The balance is rounded to two places with halves going
                                        ' away from zero, so 12.346 becomes 12.35. The Finded flag
                                        ' tells the apply step below that a stored value exists.
                                        TempUsr.Billing.PlannedMoney2 = CSng(Math.Round(listOfMoneys(i).actball, 2, MidpointRounding.AwayFromZero))
                                        TempUsr.Billing.FindedPlannedMoney2 = True ' Ставим пометку о том, что баланс найден

                                        Try
                                            ' Only the exact combination of actionid 10,
                                            ' actionsubid "0" and actionsubsubid "99" sets the
                                            ' planned block. The inner Try keeps a bad field here
                                            ' from undoing the balance that was already stored.
                                            If listOfMoneys(i).actionid = 10 And listOfMoneys(i).actionsubid = "0" And listOfMoneys(i).actionsubsubid = "99" Then
                                                TempUsr.Billing.FindedPlannedBlockedWithNoMoney = True
                                                TempUsr.Billing.PlannedBlockedWithNoMoney = True
                                            End If
                                        Catch ex As Exception
                                            ErrorToLog(ex, , False)
                                        End Try
                                    End If

                                    If IsNothing(moneyAcct) = False Then
                                        moneyAcct.PlannedMoney2 = CSng(Math.Round(listOfMoneys(i).actball, 2, MidpointRounding.AwayFromZero))
                                        moneyAcct.FindedPlannedMoney2 = True ' Ставим пометку о том, что баланс найден
                                    End If


                                Catch ex As Exception
                                    ErrorToLog(ex)
                                End Try
                            Next
                        End If

                        ' The second query takes, for each user_name, the latest row among
                        ' actionid 10 or 11 with a non-zero actionsubid. It is applied to users
                        ' only, never to money accounts.
                        listOfMoneys = SQLObj.ReadMoneyQuery("SELECT `user_name`, `moneytime`, `actionid`, `actionsubid`, `actball`, `uid`, `actionsubsubid` FROM `moneys` JOIN (SELECT max( moneytime ) AS `time`, user_name as `name` FROM moneys where actionid in(10, 11) and actionsubid <> '0' GROUP BY user_name) AS `m` ON moneys.moneytime = m.`time` and  moneys.user_name = m.`name` and `moneytype` = 0;", False)
                        If IsNothing(listOfMoneys) = False Then

                            For i = 0 To listOfMoneys.Count - 1

                                Try
                                    Dim TempUsr As User = Nothing

                                    If listOfMoneys(i).user_name > 0 Then 'User

                                        Dim ShortGUIDindex As Integer = listOfGUIDs.IndexOf(listOfMoneys(i).user_name)
                                        If ShortGUIDindex > -1 Then
                                            TempUsr = ArrayOfUsers(ShortGUIDindex)
                                            TempUsr.Billing.FindedPlannedSetFeeDate = True
                                            TempUsr.Billing.PlannedSetFeeDate = listOfMoneys(i).moneytime
                                            ' A non-numeric actionsubid still sets the date but
                                            ' leaves PlannedSetFeeDateTariff as it was. That value
                                            ' must still match the current tariff for the date to
                                            ' be applied below.
                                            If IsNumeric(listOfMoneys(i).actionsubid) Then
                                                TempUsr.Billing.PlannedSetFeeDateTariff = CLng(listOfMoneys(i).actionsubid)
                                            End If
                                        End If
                                    End If


                                Catch ex As Exception
                                    ErrorToLog(ex, , False)
                                End Try
                            Next
                        End If
                        LastTickTime = Now
                    End If

                Else
                    WriteToLog("Can`t sync money - no connection to DB!")
                End If

                ' A money account takes the stored balance directly through _Money when its
                ' rounded balance differs, and no previous balance is set.
                For i = MyParams.MoneyAccounts.Count - 1 To 0 Step -1


                    Dim moneyAcct As MoneyAccountInfo = MyParams.MoneyAccounts(i)

                    If moneyAcct.FindedPlannedMoney2 Then
                        If Convert.ToSingle(Math.Round(moneyAcct.Money, 2)) <> moneyAcct.PlannedMoney2 Then
                            moneyAcct._Money = moneyAcct.PlannedMoney2
                        End If

                    End If
                Next


                ' This runs over the whole snapshot even after a failed connection. In that case
                ' this pass set no Finded flags, so only values flagged earlier can take effect.
                For i = ArrayOfUsers.Count - 1 To 0 Step -1
                    Try
                        Dim User As User = ArrayOfUsers(i)
                        If User.Billing.MoneyAccount >= 0 Then 'Не пробовать на счетах!
                            LastTickTime = Now 'Метка времени последнего тика

                            If User.Billing.FindedPlannedMoney2 Then
                                ' The comparison uses the rounded in-memory balance, so 5.004 in
                                ' memory against a stored 5.00 counts as equal and is left alone.
                                Dim iMoney As Single = CSng(Math.Round(User.Billing.Money, 2, MidpointRounding.AwayFromZero))
                                If iMoney <> User.Billing.PlannedMoney2 Then
                                    ' The previous balance comes from PlannedPrevMoney2 when that
                                    ' value is flagged; otherwise the current PrevMoney is written
                                    ' back. NoReadDBmoneyOnStartup skips the write for that user.
                                    If Not User.Billing.NoReadDBmoneyOnStartup Then SetBal(User, User.Billing.PlannedMoney2, If(User.Billing.FindedPlannedPrevMoney2, User.Billing.PlannedPrevMoney2, User.Billing.PrevMoney))
                                End If

                                ' The stored fee time is applied only for the user's current
                                ' tariff and only if it is later than the fee time in memory (a
                                ' fee taken after the last save of the client), and the fee
                                ' schedule is made anew from it. An earlier one is ignored.
                                If User.Billing.FindedPlannedSetFeeDate = True And User.Billing.PlannedSetFeeDateTariff = User.Billing.Tarif.GUID Then
                                    If User.Billing.FeeTime < User.Billing.PlannedSetFeeDate Then
                                        ' This also requires the in-memory FeeDate to fall on or
                                        ' before the stored fee day. FeeDate on day 10 against a
                                        ' stored day 12 gives -2 and is applied; day 12 against
                                        ' day 10 gives 2 and is skipped.
                                        If (User.Billing.FeeDate.Date - User.Billing.PlannedSetFeeDate.Date).TotalDays <= 0 Then
                                            User.Billing.FeeDate = User.Billing.PlannedSetFeeDate.Date
                                            User.Billing.FeeTime = User.Billing.PlannedSetFeeDate
                                            ' Clearing the flag stops the same stored date from
                                            ' being applied again. When either test fails, the
                                            ' flag stays set.
                                            User.Billing.FindedPlannedSetFeeDate = False
                                            InitFee(User, 1000) ' FeesType.AddedManualy: made anew
                                        End If
                                    End If
                                End If
                            End If

                            ' The planned block is copied through the backing field, and only when
                            ' the first query found the marking row.
                            If User.Billing.FindedPlannedBlockedWithNoMoney = True Then User.Billing._BlockedWithNoMoney = User.Billing.PlannedBlockedWithNoMoney

                        End If
                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try

                    LastTickTime = Now 'Метка времени последнего тика
                Next

                ArrayOfUsers.Clear()
                ArrayOfUsers = Nothing
                MyParams.DB_To_Money_initialized2 = True

            End If
            EndTime = (Now - StartTime).TotalSeconds

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        ' This sets the second flag again in its own Try, so it ends True even when the load threw
        ' an error partway through.
        Try
            MyParams.DB_To_Money_initialized2 = True

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Writes the balance and previous balance through the backing fields. The two flags are True
    ''' only while those two writes take place and are lowered right after.
    ''' </summary>
    Sub SetBal(ByVal Usr As User, ByVal Bal As Single, ByVal PrevBal As Single)
        Usr.Billing.NoSendSMSAfterChangeBallance = True
        Usr.Billing.NoRemoveFromArchive = True
        Usr.Billing._Money = Bal
        Usr.Billing.PrevMoney = PrevBal
        Usr.Billing.NoSendSMSAfterChangeBallance = False
        Usr.Billing.NoRemoveFromArchive = False

        LastTickTime = Now 'Метка времени последнего тика
    End Sub


    ''' <summary>
    ''' Handles queue 0 by dropping repeats, then running each item alone or in a batch depending on
    ''' its kind. When the object is not connected, the queue is left untouched for the next pass.
    ''' </summary>
    Sub Action2(ByVal SQLObj As SQL)
        Try
            Dim SQL_Delayed_Requests0Count As Integer = MyParams.SQL_Delayed_Requests0.Count
            If SQL_Delayed_Requests0Count = 0 Then
                LastDBconnectionTime = Now
                Exit Sub
            End If

            If SQLObj.isConnected Then
                LastDBconnectionTime = Now


                If ExitInitialized Then Exit Sub
                Dim FakeList As New List(Of SQL_Delayed_RequestsInfo)
                SyncLock MyParams.SQL_Delayed_Requests0
                    While MyParams.SQL_Delayed_Requests0.Count > 0
                        Dim r As SQL_Delayed_RequestsInfo = MyParams.SQL_Delayed_Requests0(0)
                        MyParams.SQL_Delayed_Requests0.RemoveAt(0)

                        If Not IsNothing(r) Then
                            ' A text already among the last five accepted is dropped without
                            ' running; a statement with values is compared with its values.
                            Dim Key As String = r.SQLText & If(IsNothing(r.Values), "", Chr(0) & String.Join(Chr(0), r.Values))
                            If PrevInfinitySQL.IndexOf(Key) > -1 Then

                            Else
                                PrevInfinitySQL.Add(Key)
                                ' Only the five newest keys are kept, and adding a sixth pushes
                                ' out the oldest. A statement is caught only if it recurs within
                                ' five accepted items.
                                If PrevInfinitySQL.Count > 5 Then PrevInfinitySQL.RemoveAt(0)
                                FakeList.Add(r)

                            End If

                        End If
                        LastTickTime = Now 'Метка времени последнего тика
                    End While
                End SyncLock
                Dim SQLText As New System.Text.StringBuilder
                Dim SQLList As New List(Of String)
                Dim i As Integer = 0
                Dim MaxSQL As Integer = 200
                ' The batch caps match Action1, except that the text cap is 30000 characters.
                Dim MaxSQLText As Integer = 30000

                PrevInsertID = -1
                If SLOW_DB_MODE Then MaxSQL = 1

                For k = 0 To FakeList.Count - 1
                    Dim r As SQL_Delayed_RequestsInfo = FakeList(k)

                    If IsNothing(r) = False Then
                        ' DoNotBreakLoop0 marks an item that is handled outside batching.
                        ' DoNotBreakLoop1 marks that its text has already run, so the later
                        ' branches do not run it a second time.
                        Dim DoNotBreakLoop0 As Boolean = False
                        Dim DoNotBreakLoop1 As Boolean = False


                        'Если PrevInsertID = -1, то просто пишем в базу - Это первый запрос сесии.
                        ' A statement with values always runs alone.
                        If PrevInsertID = -1 Or Not IsNothing(r.Values) Then
                            SQLObj.ExecuteSQLparams(r.SQLText, False, If(r.Values, New Object() {}))
                            PrevInsertID = SQLObj.LastInsertID
                            DoNotBreakLoop0 = True
                            DoNotBreakLoop1 = True
                        End If

                        ' An item with a receipt first runs its text alone to get a fresh insert
                        ' id, then stores the receipt row under that id. The cash value is rounded
                        ' to two places, and a comma becomes a dot, so "12,5" is written as 12.5.
                        If IsNothing(r.ReceiptObj) = False Then
                            If DoNotBreakLoop1 = False Then SQLObj.ExecuteSQL(r.SQLText, False)
                            DoNotBreakLoop1 = True
                            ' The receipt row is written only when an insert id exists and the
                            ' status is under five characters. Either way the item counts as
                            ' handled.
                            If SQLObj.LastInsertID > -1 And SQLObj.SQL_Status.Length < 5 Then
                                Dim CashValue As String = ""
                                CashValue = Math.Round(CDec(r.ReceiptObj.Cash), 2).ToString.Replace(",", ".")

                                Dim SQLReceipt As String = "INSERT INTO `receipts` (`id`,`moneytime`,`usr`,`cash`,`vat`) VALUES (" & SQLObj.LastInsertID & "," & DateToUNIXtime(r.ReceiptObj.MoneyTime) & "," & r.ReceiptObj.Usr.Autorize.ShortGUID & "," & CashValue & ",'" & r.ReceiptObj.VAT.ToString.Replace(BadDecimalSeparator, GoodDecimalSeparator) & "');"
                                SQLObj.ExecuteSQL(SQLReceipt, False)


                            End If
                            DoNotBreakLoop0 = True
                        End If

                        ' A log code other than empty or "-1" runs the text if it has not run yet,
                        ' then records the code under the same insert id in the table chosen by
                        ' LogPaymentType. Other payment types write nothing extra.
                        If r.LogToBusiness <> "-1" And r.LogToBusiness.Length > 0 Then
                            If DoNotBreakLoop1 = False Then SQLObj.ExecuteSQL(r.SQLText, False)
                            If SQLObj.SQL_Status.Length < 5 Then

                                Select Case r.LogPaymentType
                                    Case PaymentTypeID.BusinessRU
                                        Dim SQLbusinessru As String = "INSERT INTO `operations_businessru` (`uid`,`command_id`) VALUES (" & SQLObj.LastInsertID & "," & EscapeString(r.LogToBusiness) & ")"
                                        SQLObj.ExecuteSQL(SQLbusinessru, False)

                                    Case PaymentTypeID.InitPRO
                                        Dim SQLInitPRO As String = "INSERT INTO `operations_initpro` (`uid`,`command_id`) VALUES (" & SQLObj.LastInsertID & ",'" & EscapeString(r.LogToBusiness) & "')"
                                        SQLObj.ExecuteSQL(SQLInitPRO, False)

                                End Select

                                LastTickTime = Now
                            End If
                            DoNotBreakLoop0 = True
                        End If
                        ' Ordinary items enter the batch only here. Special items run at once
                        ' while earlier ordinary items may still wait in SQLText, so they can
                        ' reach the database ahead of items queued before them.
                        If DoNotBreakLoop0 = False Then

                            If (i < MaxSQL And k < FakeList.Count) And SQLText.Length < MaxSQLText Then

                                If r.SQLText.Length > 0 Then
                                    SQLText.Append(r.SQLText & If(r.SQLText.Trim.EndsWith(";"), "", ";"))
                                    SQLList.Add(r.SQLText)
                                End If
                            Else
                                If SQLText.Length > 0 Then
                                    SQLObj.ExecuteSQL(SQLText.ToString, False)
                                    If SQLObj.SQL_Status.Length > 5 Then
                                        For fi = CInt(SQLObj.LastInsertID - PrevInsertID + 1) To SQLList.Count - 1
                                            SQLObj.ExecuteSQL(SQLList(fi), False)
                                        Next
                                    End If
                                    PrevInsertID = SQLObj.LastInsertID
                                End If
                                SQLText.Clear()
                                SQLList.Clear()
                                i = 0
                                If r.SQLText.Length > 0 Then 'Add current item text to next requests packet
                                    SQLText.Append(r.SQLText & If(r.SQLText.Trim.EndsWith(";"), "", ";"))
                                    SQLList.Add(r.SQLText)
                                End If

                            End If

                        End If

                    End If
                    ' Unlike in Action1, i counts every item here, including those run alone and
                    ' null entries, so a batch may hold fewer than 200 statements.
                    i += 1
                Next
                ' The final flush works as in Action1, and PrevInsertID moves only when the replay
                ' runs. This method has no time cutoff, so every accepted item is attempted within
                ' this call.
                If SQLText.Length > 0 Then
                    SQLObj.ExecuteSQL(SQLText.ToString, False)
                    SQLText.Clear()
                    If SQLObj.SQL_Status.Length > 5 Then
                        For k = CInt(SQLObj.LastInsertID - PrevInsertID + 1) To SQLList.Count - 1
                            SQLObj.ExecuteSQL(SQLList(k), False)
                        Next
                        PrevInsertID = SQLObj.LastInsertID
                    End If
                End If
                FakeList.Clear()
            End If

        Catch ex As Exception
            ErrorToLog(ex)
        End Try

    End Sub

End Class
End Namespace
