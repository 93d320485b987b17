Imports MySql.Data
Imports MySql.Data.MySqlClient
Imports System
Imports System.Text
Imports Newtonsoft.Json
Imports System.Threading
Imports System.Net.WebRequestMethods
Imports MikroBILL.Settings
Imports MikroBILL.Form1

Namespace ZentaLia
''' <summary>
''' Flush loops for three queues of delayed SQL, plus the startup reconciliation of balances, fee
''' dates and blocked state against the latest `moneys` rows.
''' </summary>
Class SQL_BG2
    Friend LastTickTime As Date = Now

    Friend FirstCreateDB As Boolean = False
    Private SQLactionInterval As Integer = 7
    Private SQLactionThreshold As Integer = 100
    Private PrevInfinitySQL As New List(Of String)
    Private PrevInsertID As Long = -1

#Region "ProcessMysql"


    Friend Sub ProcessSQL()
        Try
            ' With NO_SYNC_BALLANCE both flags are set up front, so Action never reconciles and
            ' queues 1 and 2 are released at once.
            If NO_SYNC_BALLANCE Then
                MyParams.DB_To_Money_initialized = True
                MyParams.DB_To_Money_initialized2 = True
            End If
            LastTickTime = Now
            Dim ThreadDelay As Integer = 100
            ' The pause between passes grows with user count: 100 ms under 10,000 users, 500 ms up
            ' to 29,999, 1,000 ms up to 59,999, and 1,500 ms from 60,000.
            If UsersArray.Count >= 10000 And UsersArray.Count < 30000 Then
                ThreadDelay = 500
            ElseIf UsersArray.Count >= 30000 And UsersArray.Count < 60000 Then
                ThreadDelay = 1000
            ElseIf UsersArray.Count >= 60000 Then
                ThreadDelay = 1500
            End If

            Dim PrevTime0 As Date = Now
            Do
                Try
                    Dim RunAction As Boolean = True
                    ' Until reconciliation has run, every pass connects so Action can try it.
                    ' Queue timing applies only afterwards.
                    If MyParams.DB_To_Money_initialized Then
                        Dim Sec0 As Single = (Now - PrevTime0).TotalSeconds
                        If MyParams.SQL_Delayed_Requests0.Count > 0 Then
                            If Sec0 < 0 Then
                                PrevTime0 = Now
                                RunAction = False
                            ElseIf Not (Sec0 > 1.5 Or MyParams.SQL_Delayed_Requests0.Count >= SQLactionThreshold) Then
                                RunAction = False
                            End If
                        Else
                            ' While idle the timer is refreshed only every 7 s, so the first item
                            ' after a quiet spell usually finds more than 1.5 s elapsed and goes
                            ' out on the next pass.
                            If Sec0 > SQLactionInterval Then
                                PrevTime0 = Now
                            End If
                            RunAction = False
                        End If
                    End If
                    If RunAction Then
                        Dim SQLobj As New SQL("", False, False, False, True, False, False, False, True, False, 0)
                        If SQLobj.isConnected Then
                            ' CreateDB runs once per process, on the first successful connection.
                            If Not FirstCreateDB Then
                                FirstCreateDB = True
                                CreateDB("", False, True, True, SQLobj, True, False, False)
                            End If
                            ' Action2 goes first, so rows queued in SQL_Delayed_Requests0 are
                            ' already written when Action reads the latest `moneys` rows.
                            Action2(SQLobj)
                            Action(SQLobj)
                            PrevTime0 = Now
                        Else
                            ' No connection: waits about 10 s before the next attempt.
                            Thread.Sleep(9999)
                        End If
                        SQLobj.ConnectionClose()
                        SQLobj = Nothing
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", True, False, False)
                End Try
                LastTickTime = Now
                Thread.Sleep(ThreadDelay)
                ' Set after the first pass, whatever its outcome.
                MyParams.FirstDBsyncEnded = True
            Loop
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub


    Friend Sub ProcessSQL1()
        Try
            Dim ThreadDelay As Integer = 100
            If UsersArray.Count >= 10000 And UsersArray.Count < 30000 Then
                ThreadDelay = 500
            ElseIf UsersArray.Count >= 30000 And UsersArray.Count < 60000 Then
                ThreadDelay = 1000
            ElseIf UsersArray.Count >= 60000 Then
                ThreadDelay = 1500
            End If

            Dim PrevTime1 As Date = Now
            Do
                Dim Sec1 As Single = (Now - PrevTime1).TotalSeconds
                ' Queue 1 waits until reconciliation sets DB_To_Money_initialized2. If that flag
                ' is never set, it is released 5 minutes after start.
                If MyParams.SQL_Delayed_Requests1.Count > 0 And (MyParams.DB_To_Money_initialized2 Or (Now - BILLstartTime).TotalMinutes > 5) Then
                    ' A negative elapsed time means the clock went back; the timer restarts
                    ' instead of waiting for it to catch up.
                    If Sec1 < 0 Then
                        PrevTime1 = Now
                    ElseIf Sec1 > SQLactionInterval Or MyParams.SQL_Delayed_Requests1.Count >= SQLactionThreshold Then

                        Dim SQLobj As New SQL("", False, False, False, True, False, False, False, True, False, 0)
                        If SQLobj.isConnected Then
                            Action1(SQLobj)
                            PrevTime1 = Now
                        Else
                            Thread.Sleep(9999)
                        End If
                        SQLobj.ConnectionClose()
                        SQLobj = Nothing
                    End If
                Else
                    If Sec1 > SQLactionInterval Then
                        PrevTime1 = Now
                    End If
                End If
                Thread.Sleep(ThreadDelay)
            Loop
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' delayed MONEY
    ''' </summary>
    Friend Sub Action1(ByVal SQLobj As SQL)
        Try
            If ExitInitialized Then Exit Sub
            Dim sqlMain As New StringBuilder
            Dim sqlText As New List(Of String)
            Dim text_Counter As Integer = 0
            Dim SQLqueryMaxCount As Integer = 200
            Dim SQLqueryMaxLength As Integer = 35000
            PrevInsertID = -1
            If SLOW_DB_MODE Then
                SQLqueryMaxCount = 1
            End If

            Dim SQL_Delayed_Requests As New List(Of SQL_Delayed_RequestsInfo)(0)

            ' Drains the shared queue into a local list under its lock, so producers wait only for
            ' the copy and not for the database work. Null entries are dropped.
            SyncLock MyParams.SQL_Delayed_Requests1
                Do While MyParams.SQL_Delayed_Requests1.Count > 0
                    Dim item As SQL_Delayed_RequestsInfo = MyParams.SQL_Delayed_Requests1(0)
                    MyParams.SQL_Delayed_Requests1.RemoveAt(0)
                    If Not IsNothing(item) Then
                        SQL_Delayed_Requests.Add(item)
                    End If
                    LastTickTime = Now
                Loop
            End SyncLock

            Dim TimeStart As Date = Now


            sqlMain.Clear()
            sqlText.Clear()
            text_Counter = 0
            For i As Integer = 0 To SQL_Delayed_Requests.Count - 1
                Dim item As SQL_Delayed_RequestsInfo = SQL_Delayed_Requests(i)
                ' The first statement of a pass runs alone so PrevInsertID holds a LastInsertID
                ' baseline. The retry below measures a failed batch against it.
                If PrevInsertID = -1 Then
                    SQLobj.ExecuteSQL(item.SQLtext, False)
                    PrevInsertID = SQLobj.LastInsertID
                Else
                    ' A batch closes at 200 statements (1 in SLOW_DB_MODE) or at 35,000
                    ' characters. Length is checked before appending, so a batch can run over by
                    ' one statement.
                    If text_Counter < SQLqueryMaxCount And i < SQL_Delayed_Requests.Count And sqlMain.Length < SQLqueryMaxLength Then
                        If item.SQLtext.Length > 0 Then
                            ' Statements are joined into one multi-statement query, so each needs
                            ' a terminating semicolon.
                            sqlMain.Append(item.SQLtext & If(Not item.SQLtext.Trim.EndsWith(";"), ";", ""))
                            sqlText.Add(item.SQLtext)
                        End If
                    Else
                        If sqlMain.Length > 0 Then
                            SQLobj.ExecuteSQL(sqlMain.ToString, False)
                            PrevInsertID = SQLobj.LastInsertID
                        End If
                        sqlMain.Clear()
                        text_Counter = 0
                        If item.SQLtext.Length > 0 Then
                            sqlMain.Append(item.SQLtext & If(Not item.SQLtext.Trim.EndsWith(";"), ";", ""))
                            sqlText.Add(item.SQLtext)
                        End If

                        Dim TotalSec As Single = (Now - TimeStart).TotalSeconds
                        ' Checked only when a batch is flushed. After 45 s in one pass, the rest
                        ' goes back to the shared queue instead of holding this thread. Example:
                        ' 9,000 items in 60 s logs 150 queries per second.
                        If TotalSec > 45 Then
                            WriteToLog("WARNING! Low MySQL database performance! Queries per second: " & CInt(i / TotalSec) & " (Queries in stack: " & SQL_Delayed_Requests.Count & ")", False)
                            ' Drops items 0 to i. Item i is already in sqlMain and goes out with
                            ' the final flush after the loop, so only later items are put back.
                            SQL_Delayed_Requests.RemoveRange(0, i + 1)
                            If SQL_Delayed_Requests.Count > 0 Then
                                SyncLock MyParams.SQL_Delayed_Requests1
                                    ' Put back at the front so they keep their order and stay
                                    ' ahead of anything queued meanwhile.
                                    MyParams.SQL_Delayed_Requests1.InsertRange(0, SQL_Delayed_Requests)
                                End SyncLock
                            End If
                            Exit For
                        End If
                    End If
                    text_Counter += 1
                End If
                LastTickTime = Now
            Next
            If sqlMain.Length > 0 Then
                SQLobj.ExecuteSQL(sqlMain.ToString, False)
                sqlMain.Clear()
                If SQLobj.SQL_Status.Length > 5 Then
                    ' Retries after a failed batch. A status longer than five characters counts as
                    ' an error. The start index assumes each batched statement inserted one row
                    ' with consecutive ids. With PrevInsertID 500 and LastInsertID 504, four went
                    ' in, index 4 is taken as the failed one, and statements from index 5 on run
                    ' one by one.
                    For i As Integer = SQLobj.LastInsertID - PrevInsertID + 1 To sqlText.Count - 1
                        SQLobj.ExecuteSQL(sqlText(i), False)
                    Next
                    PrevInsertID = SQLobj.LastInsertID
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub
#End Region

    Friend Sub ProcessSQL2()
        Try
            Dim ThreadDelay As Integer = 100
            If UsersArray.Count >= 10000 And UsersArray.Count < 30000 Then
                ThreadDelay = 500
            ElseIf UsersArray.Count >= 30000 And UsersArray.Count < 60000 Then
                ThreadDelay = 1000
            ElseIf UsersArray.Count >= 60000 Then
                ThreadDelay = 1500
            End If

            Dim PrevTime2 As Date = Now
            Do
                Dim Sec2 As Single = (Now - PrevTime2).TotalSeconds
                ' Same gating and timing as queue 1.
                If MyParams.SQL_Delayed_Requests2.Count > 0 And (MyParams.DB_To_Money_initialized2 Or (Now - BILLstartTime).TotalMinutes > 5) Then
                    If Sec2 < 0 Then
                        PrevTime2 = Now
                    ElseIf Sec2 > SQLactionInterval Or MyParams.SQL_Delayed_Requests2.Count >= SQLactionThreshold Then
                        Dim SQLobj As New SQL("", False, False, False, True, False, False, False, True, False, 0)
                        If SQLobj.isConnected Then
                            Action3(SQLobj)
                            PrevTime2 = Now
                        Else
                            Thread.Sleep(9999)
                        End If
                        SQLobj.ConnectionClose()
                        SQLobj = Nothing
                    End If
                Else
                    If Sec2 > SQLactionInterval Then
                        PrevTime2 = Now
                    End If
                End If
                Thread.Sleep(ThreadDelay)
            Loop
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' delayed RADIUS
    ''' </summary>
    Private Sub Action3(ByVal SQLobj As SQL)
        Try
            If ExitInitialized Then Exit Sub
            Dim sqlMain As New StringBuilder
            Dim sqlText As New List(Of String)
            Dim text_Counter As Integer = 0
            Dim SQLqueryMaxCount As Integer = 200
            Dim SQLqueryMaxLength As Integer = 35000
            PrevInsertID = -1
            If SLOW_DB_MODE Then
                SQLqueryMaxCount = 1
            End If

            Dim SQL_Delayed_Requests As New List(Of SQL_Delayed_RequestsInfo)(0)

            SyncLock MyParams.SQL_Delayed_Requests2
                Do While MyParams.SQL_Delayed_Requests2.Count > 0
                    Dim item As SQL_Delayed_RequestsInfo = MyParams.SQL_Delayed_Requests2(0)
                    MyParams.SQL_Delayed_Requests2.RemoveAt(0)
                    If Not IsNothing(item) Then
                        SQL_Delayed_Requests.Add(item)
                    End If
                    LastTickTime = Now
                Loop
            End SyncLock

            Dim TimeStart As Date = Now


            sqlMain.Clear()
            sqlText.Clear()
            text_Counter = 0
            For i As Integer = 0 To SQL_Delayed_Requests.Count - 1
                Dim item As SQL_Delayed_RequestsInfo = SQL_Delayed_Requests(i)
                If PrevInsertID = -1 Then
                    SQLobj.ExecuteSQL(item.SQLtext, False)
                    PrevInsertID = SQLobj.LastInsertID
                Else
                    If text_Counter < SQLqueryMaxCount And i < SQL_Delayed_Requests.Count And sqlMain.Length < SQLqueryMaxLength Then
                        If item.SQLtext.Length > 0 Then
                            sqlMain.Append(item.SQLtext & If(Not item.SQLtext.Trim.EndsWith(";"), ";", ""))
                            sqlText.Add(item.SQLtext)
                        End If
                    Else
                        If sqlMain.Length > 0 Then
                            SQLobj.ExecuteSQL(sqlMain.ToString, False)
                            PrevInsertID = SQLobj.LastInsertID
                        End If
                        sqlMain.Clear()
                        text_Counter = 0
                        If item.SQLtext.Length > 0 Then
                            sqlMain.Append(item.SQLtext & If(Not item.SQLtext.Trim.EndsWith(";"), ";", ""))
                            sqlText.Add(item.SQLtext)
                        End If

                        Dim TotalSec As Single = (Now - TimeStart).TotalSeconds
                        If TotalSec > 45 Then
                            WriteToLog("WARNING! Low MySQL database performance! Queries per second: " & CInt(i / TotalSec) & " (Queries in stack: " & SQL_Delayed_Requests.Count & ")", False)
                            SQL_Delayed_Requests.RemoveRange(0, i + 1)
                            If SQL_Delayed_Requests.Count > 0 Then
                                SyncLock MyParams.SQL_Delayed_Requests2
                                    MyParams.SQL_Delayed_Requests2.InsertRange(0, SQL_Delayed_Requests)
                                End SyncLock
                            End If
                            Exit For
                        End If
                    End If
                    text_Counter += 1
                End If
                LastTickTime = Now
            Next
            If sqlMain.Length > 0 Then
                SQLobj.ExecuteSQL(sqlMain.ToString, False)
                sqlMain.Clear()
                If SQLobj.SQL_Status.Length > 5 Then
                    For i As Integer = SQLobj.LastInsertID - PrevInsertID + 1 To sqlText.Count - 1
                        SQLobj.ExecuteSQL(sqlText(i), False)
                    Next
                    PrevInsertID = SQLobj.LastInsertID
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub


    Private Sub Action(ByVal SQLobj As SQL)
        Try
            If ExitInitialized Then Exit Sub
            Dim Time1 As Date = Now
            Dim TotalChanges As Integer = 0
            Dim Time1Sec As Single
            If MyParams.DB_To_Money_initialized = False Then
                Dim ListOfUsers As New List(Of User)
                ' A snapshot copy, so indexes found in ListOfUsers1 still point at the same users
                ' if UsersArray changes meanwhile.
                ListOfUsers.AddRange(UsersArray)
                Dim DataSQL As List(Of Object())
                Dim dt_ver As Integer = 144
                If SQLobj.isConnected Then
                    LastDBconnectionTime = Now
                    DataSQL = SQLobj.ReadSQLQuery("SELECT * FROM workparams WHERE param_name='DB_VER'", False)
                    If Not IsNothing(DataSQL) Then
                        If DataSQL.Count > 0 Then
                            dt_ver = DataSQL(0)(1)
                            ' Only DB version 316 is accepted. Any other result returns before
                            ' either flag is set. ProcessSQL then retries on every pass, and
                            ' queues 1 and 2 wait for the five-minute fallback.
                            If dt_ver = 316 Then
                                CheckDBVer = False
                            Else
                                Exit Sub
                            End If
                        Else
                            Exit Sub
                        End If
                    Else
                        Exit Sub
                    End If

                    ' Set before the reads, so a failure further down does not make the
                    ' reconciliation run again.
                    MyParams.DB_To_Money_initialized = True
                    MyParams.SyncMoneyInDBAndInConfig = True
                    If SUNC_MONEY_IN_DB_AND_CONFIG Or MyParams.SyncMoneyInDBAndInConfig Then
                        Dim ReadLimit As Integer = 70
                        If UsersArray.Count > 30000 Then
                            ReadLimit = 32
                        End If
                        For i As Integer = MyParams.Tarifs.Count - 1 To 0 Step -1
                            If MyParams.Tarifs(i).DayOrMonthCost <> 0 And MyParams.Tarifs(i).DayOrMonthCost <> 0 Then GoTo ReadLimitDone
                        Next
                        ReadLimit = If(UsersArray.Count > 30000, 10, 15)
ReadLimitDone:
                        ' Latest moneytype 0 row per user_name. Rows tied on the maximum moneytime
                        ' all come back, and the one processed later overwrites the earlier.
                        Dim SQL_Actions As List(Of Money_DB) = SQLobj.ReadMoneyQuery("SELECT `user_name`, `moneytime`, `actionid`, `actionsubid`, `actball`, `uid`, `actionsubsubid` FROM `moneys` JOIN (SELECT max( `moneytime` ) AS `time`, `user_name` as `name` FROM `moneys` GROUP BY `user_name`) AS `m` ON `moneys`.`moneytime` = m.`time` and  `moneys`.`user_name` = m.`name` and `moneytype` = 0;")
                        Dim ListOfUsers1 As New List(Of Long)
                        For i As Integer = 0 To ListOfUsers.Count - 1
                            ListOfUsers1.Add(ListOfUsers(i).Autorize.ShortGUID)
                        Next
                        LastTickTime = Now
                        If Not IsNothing(SQL_Actions) Then
                            For i As Integer = 0 To SQL_Actions.Count - 1
                                Try
                                    LastTickTime = Now
                                    ' Skips rows dated more than a day ahead of now or before
                                    ' 2000.
                                    If (Now - SQL_Actions(i).moneytime).TotalDays < -1 Or SQL_Actions(i).moneytime.Year < 2000 Then
                                        Continue For
                                    End If
                                    Dim usr As User = Nothing
                                    Dim moneyAcc As MoneyAccountInfo = Nothing
                                    ' A positive user_name is matched to a subscriber's ShortGUID;
                                    ' zero or negative is looked up as a money account.
                                    If SQL_Actions(i).user_name > 0 Then
                                        Dim uidIndex As Integer = ListOfUsers1.IndexOf(SQL_Actions(i).user_name)
                                        If uidIndex > -1 Then usr = ListOfUsers(uidIndex)
                                    Else
                                        moneyAcc = FindMoneyAccountFromGUID(SQL_Actions(i).user_name)
                                    End If
                                    If Not IsNothing(usr) Then
                                        usr.Billing.PlannedMoney2 = Math.Round(SQL_Actions(i).actball, 2, MidpointRounding.AwayFromZero)
                                        usr.Billing.FindedPlannedMoney2 = True
                                        usr.Billing.PlannedLastMoneyDate = SQL_Actions(i).moneytime
                                        Try
                                            ' Action 10 with sub ids "0" and "99" plans a block,
                                            ' but only when the personal fee totals at least
                                            ' 0.00001, so users without a fee stay unblocked.
                                            ' Action 10 with other sub ids plans an unblock. Any
                                            ' other row leaves the blocked state undetermined.
                                            If SQL_Actions(i).actionid = 10 And SQL_Actions(i).actionsubid = "0" And SQL_Actions(i).actionsubsubid = "99" Then
                                                Dim PersonalFee As Single() = GetPersonalFeeSize(usr, Nothing, DateTime.MinValue, False, False, False)
                                                If PersonalFee(0) + PersonalFee(1) >= 0.00001 Then
                                                    usr.Billing.FindedPlannedBlockedWithNoMoney = True
                                                    usr.Billing.PlannedBlockedWithNoMoney = True
                                                End If
                                            ElseIf SQL_Actions(i).actionid = 10 And SQL_Actions(i).actionsubid <> "0" And SQL_Actions(i).actionsubsubid <> "99" Then
                                                usr.Billing.FindedPlannedBlockedWithNoMoney = True
                                                usr.Billing.PlannedBlockedWithNoMoney = False
                                            End If
                                        Catch ex As Exception
                                            ErrorToLog(ex, "", False, False, False)
                                        End Try
                                    End If
                                    If Not IsNothing(moneyAcc) Then
                                        moneyAcc.PlannedMoney2 = Math.Round(SQL_Actions(i).actball, 2, MidpointRounding.AwayFromZero)
                                        moneyAcc.FindedPlannedMoney2 = True
                                    End If

                                Catch ex As Exception
                                    ErrorToLog(ex, "", True, False, False)
                                End Try
                            Next
                        End If

                        Dim DataArr(UsersArray.Count - 1) As Boolean
                        ' Second read: latest row among actions 10 and 11 per user, used for the
                        ' fee date. For PreFee tariffs its blocked result overrides the one from
                        ' the first read.
                        SQL_Actions = SQLobj.ReadMoneyQuery("SELECT `user_name`, `moneytime`, `actionid`, `actionsubid`, `actball`, `uid`, `actionsubsubid` FROM `moneys` JOIN (SELECT max( moneytime ) AS `time`, user_name as `name` FROM moneys where actionid in(10, 11) GROUP BY user_name) AS `m` ON moneys.moneytime = m.`time` and  moneys.user_name = m.`name` and `moneytype` = 0;")
                        If Not IsNothing(SQL_Actions) Then
                            For i As Integer = 0 To SQL_Actions.Count - 1
                                Try
                                    '11	0	1	ПЕРЕПОДКЛЮЧЕНИЕ
                                    '11	0	2	ОБНОВЛЕНИЕ ТАРИФА (старая расчетка - до 30.01.2022)
                                    '10	ubr	m/froma	Обновление тарифа (новая расчетка - после 30.01.2022)
                                    If (Now - SQL_Actions(i).moneytime).TotalDays < -1 Or SQL_Actions(i).moneytime.Year < 2000 Then Continue For

                                    Dim usr As User = Nothing
                                    If SQL_Actions(i).user_name > 0 Then
                                        Dim uidIndex As Integer = ListOfUsers1.IndexOf(SQL_Actions(i).user_name)
                                        If uidIndex > -1 Then
                                            usr = ListOfUsers(uidIndex)
                                            usr.Billing.FindedPlannedSetFeeDate = True
                                            ' Date and tariff are taken only from sub-sub ids
                                            ' shorter than four characters, but the found flag is
                                            ' set either way.
                                            If SQL_Actions(i).actionsubsubid.Length < 4 Then  '8a 2 пары цифр максимум
                                                usr.Billing.PlannedSetFeeDate = SQL_Actions(i).moneytime
                                                If IsNumeric(SQL_Actions(i).actionsubid) Then usr.Billing.PlannedSetFeeDateTariff = SQL_Actions(i).actionsubid
                                            End If
                                            Try
                                                If usr.Billing.Tarif.PayTime = PayTimeInfo.PreFee Then
                                                    If SQL_Actions(i).actionid = 10 And SQL_Actions(i).actionsubid = "0" And SQL_Actions(i).actionsubsubid = "99" Then
                                                        Dim PersonalFee As Single() = GetPersonalFeeSize(usr, Nothing, DateTime.MinValue, False, False, False)
                                                        If PersonalFee(0) + PersonalFee(1) >= 0.00001 Then
                                                            usr.Billing.FindedPlannedBlockedWithNoMoney = True
                                                            usr.Billing.PlannedBlockedWithNoMoney = True
                                                        End If
                                                    ElseIf SQL_Actions(i).actionid = 10 And SQL_Actions(i).actionsubid <> "0" And SQL_Actions(i).actionsubsubid <> "99" Then
                                                        usr.Billing.FindedPlannedBlockedWithNoMoney = True
                                                        usr.Billing.PlannedBlockedWithNoMoney = False
                                                    End If
                                                End If
                                            Catch ex As Exception
                                                ErrorToLog(ex, "", False, False, False)
                                            End Try
                                        End If

                                    End If
                                Catch ex As Exception
                                    ErrorToLog(ex, "", False, False, False)
                                End Try
                            Next
                        End If
                        LastTickTime = Now
                    End If
                Else
                    WriteToLog("Can`t sync money - no connection to DB!", False)
                End If

                For i As Integer = MyParams.MoneyAccounts.Count - 1 To 0 Step -1
                    Dim macc As MoneyAccountInfo = MyParams.MoneyAccounts(i)
                    If macc.FindedPlannedMoney2 Then
                        If Convert.ToSingle(Math.Round(macc.Money, 2)) <> macc.PlannedMoney2 Then
                            macc._Money = macc.PlannedMoney2
                        End If
                    End If
                Next


                For i As Integer = ListOfUsers.Count - 1 To 0 Step -1
                    Try
                        Dim usr As User = ListOfUsers(i)
                        If usr.Billing.MoneyAccount >= 0 Then

                            LastTickTime = Now
                            Dim UserWiilBeResynced As Boolean = False
                            If usr.Billing.FindedPlannedMoney2 Then
                                ' Compared after rounding to cents, so sub-cent differences do not
                                ' count as a mismatch.
                                Dim usrBill As Single = Math.Round(usr.Billing.Money, 2, MidpointRounding.AwayFromZero)
                                If usrBill <> usr.Billing.PlannedMoney2 Then
                                    UserWiilBeResynced = True
                                    ' A mismatch still counts toward the fee-date fix below even
                                    ' when NoReadDBmoneyOnStartup keeps the current balance.
                                    If Not usr.Billing.NoReadDBmoneyOnStartup Then
                                        WriteToLog("Fixed User '" & usr.Autorize.Login & "' money: " & GetStackTrace(), False)
                                        SetBal(usr, usr.Billing.PlannedMoney2, If(usr.Billing.FindedPlannedPrevMoney2, usr.Billing.PlannedPrevMoney2, usr.Billing.PrevMoney))
                                    End If
                                End If
                                ' Applied only when the record's tariff is the current one and the
                                ' date differs. Non-PreFee tariffs also need a balance mismatch.
                                If usr.Billing.FindedPlannedSetFeeDate And usr.Billing.PlannedSetFeeDateTariff = usr.Billing.Tarif.GUID Then
                                    If usr.Billing.FeeDate.Date <> usr.Billing.PlannedSetFeeDate.Date Then
                                        If usr.Billing.Tarif.PayTime = PayTimeInfo.PreFee Or UserWiilBeResynced Then
                                            WriteToLog("Fixed User '" & usr.Autorize.Login & "' fee time: " & GetStackTrace(), False)
                                            usr.Billing.FeeDate = usr.Billing.PlannedSetFeeDate.Date
                                            ' Example: a planned date of midnight plus 3,600
                                            ' FeeDivSecs gives a fee time of 01:00 that day.
                                            Dim newFeeDate As Date = usr.Billing.PlannedSetFeeDate.Date.AddSeconds(usr.Billing.FeeDivSecs(Nothing))
                                            usr.Billing.FeeTime = newFeeDate
                                            ' Cleared so the planned date is not applied a second
                                            ' time.
                                            usr.Billing.FindedPlannedSetFeeDate = False
                                            InitFee(usr, 101)
                                        End If
                                    End If
                                End If
                            End If
                            If usr.Billing.FindedPlannedBlockedWithNoMoney Then
                                If usr.Billing._BlockedWithNoMoney <> usr.Billing.PlannedBlockedWithNoMoney Then
                                    WriteToLog("Fixed User '" & usr.Autorize.Login & "' blocked = " & usr.Billing.PlannedBlockedWithNoMoney & ": " & GetStackTrace(), False)
                                    usr.Billing._BlockedWithNoMoney = usr.Billing.PlannedBlockedWithNoMoney
                                    ' A planned block also records the stop time and registers the
                                    ' user with AddCheckUnblock; a planned unblock only changes
                                    ' the flag.
                                    If usr.Billing.PlannedBlockedWithNoMoney = True Then
                                        usr.Billing.StopedDate = Now
                                        AddCheckUnblock(usr)
                                    End If
                                End If
                            End If
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex, "", True, False, False)
                    End Try
                    LastTickTime = Now
                Next


                ListOfUsers.Clear()
                ListOfUsers = Nothing
                MyParams.DB_To_Money_initialized2 = True
            End If
            Time1Sec = (Now - Time1).TotalSeconds

        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
        Try
            ' Runs even when reconciliation threw, so queues 1 and 2 are released. An Exit Sub
            ' above skips it.
            MyParams.DB_To_Money_initialized2 = True
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' The two No… flags are raised only around the writes, so they cover this database-driven
    ''' change and not later ones.
    ''' </summary>
    Public Sub SetBal(ByVal Usr As User, ByVal Bal As Single, ByVal PrevBal As Single)
        Usr.Billing.NoSendSMSAfterChangeBallance = True ''no sms when sql syncing money
        Usr.Billing.NoRemoveFromArchive = True
        Usr.Billing._Money = Bal
        Usr.Billing.PrevMoney = PrevBal
        Usr.Billing.NoSendSMSAfterChangeBallance = False
        Usr.Billing.NoRemoveFromArchive = False
        LastTickTime = Now
    End Sub

    Public Sub Action2(ByVal SQLobj As SQL)
        Try
            Dim SQL_Delayed_RequestsCount As Integer = MyParams.SQL_Delayed_Requests0.Count
            ' Empty queue: the connection opened in ProcessSQL still counts as a successful
            ' contact.
            If SQL_Delayed_RequestsCount = 0 Then
                LastDBconnectionTime = Now
                Exit Sub
            End If
            If SQLobj.isConnected Then
                LastDBconnectionTime = Now
                If ExitInitialized Then Exit Sub
                Dim SQL_Delayed_Requests As New List(Of SQL_Delayed_RequestsInfo)

                SyncLock MyParams.SQL_Delayed_Requests0
                    Do While MyParams.SQL_Delayed_Requests0.Count > 0
                        Dim item As SQL_Delayed_RequestsInfo = MyParams.SQL_Delayed_Requests0(0)
                        MyParams.SQL_Delayed_Requests0.RemoveAt(0)
                        If Not IsNothing(item) Then
                            ' An item whose exact text matches one of the last five accepted texts
                            ' is discarded. The list is a field, so this holds across passes.
                            If PrevInfinitySQL.IndexOf(item.SQLtext) = -1 Then
                                PrevInfinitySQL.Add(item.SQLtext)
                                If PrevInfinitySQL.Count > 5 Then PrevInfinitySQL.RemoveAt(0)
                                SQL_Delayed_Requests.Add(item)
                            End If
                        End If
                        LastTickTime = Now
                    Loop
                End SyncLock

                Dim sqlMain As New StringBuilder
                Dim sqlText As New List(Of String)
                Dim SQLqueryCurrentCount As Integer = 0
                Dim SQLqueryMaxCount As Integer = 200
                Dim SQLqueryMaxLength As Integer = 30000
                PrevInsertID = -1
                If SLOW_DB_MODE Then
                    SQLqueryMaxCount = 1
                End If

                For i As Integer = 0 To SQL_Delayed_Requests.Count - 1
                    Dim reqItem As SQL_Delayed_RequestsInfo = SQL_Delayed_Requests(i)
                    If Not IsNothing(reqItem) Then
                        Dim ActionDone As Boolean = False
                        Dim actionReceiptDone As Boolean = False
                        ' The first item runs alone to set the LastInsertID baseline.
                        ' actionReceiptDone keeps the receipt and fiscal-log branches from
                        ' executing it again.
                        If PrevInsertID = -1 Then
                            SQLobj.ExecuteSQL(reqItem.SQLtext, False)
                            PrevInsertID = SQLobj.LastInsertID
                            ActionDone = True
                            actionReceiptDone = True
                        End If
                        ' Items with a receipt run on their own, because the receipt row takes the
                        ' id inserted by this statement.
                        If Not IsNothing(reqItem.ReceiptObj) Then
                            If Not actionReceiptDone Then SQLobj.ExecuteSQL(reqItem.SQLtext, False)

                            ' Written only when an id came back and the status is short enough to
                            ' count as success.
                            If SQLobj.LastInsertID > -1 And SQLobj.SQL_Status.Length < 5 Then
                                Dim strCash As String = ""
                                ' Cash is rounded to two places with a dot as decimal separator,
                                ' whatever the culture.
                                strCash = Math.Round(CDec(reqItem.ReceiptObj.Cash), 2).ToString.Replace(",", ".")
                                Dim SQLtextReceipt As String = "INSERT INTO `receipts` (`id`,`moneytime`,`usr`,`cash`,`vat`) VALUES " &
                                                     "(" & SQLobj.LastInsertID & "," &
                                                     DateToUNIXtime(reqItem.ReceiptObj.MoneyTime) & "," & reqItem.ReceiptObj.Usr.Autorize.ShortGUID & "," & strCash & ",'" &
                                                     reqItem.ReceiptObj.VAT.ToString.Replace(BadDecimalSeparator, GoodDecimalSeparator) & "');"
                                SQLobj.ExecuteSQL(SQLtextReceipt, False)
                            End If
                            ActionDone = True
                        End If
                        ' "-1" or empty means no fiscal-service log. The log row stores this
                        ' statement's inserted id as uid, so the statement runs on its own.
                        If reqItem.LogToBusiness <> "-1" And reqItem.LogToBusiness.Length > 0 Then
                            If Not actionReceiptDone Then SQLobj.ExecuteSQL(reqItem.SQLtext, False)
                            If SQLobj.SQL_Status.Length < 5 Then
                                Select Case reqItem.LogPaymentType
                                    Case PaymentTypeID.BusinessRU
                                        Dim SQLtextBusiness As String = "INSERT INTO `operations_businessru` (`uid`,`command_id`) VALUES (" & SQLobj.LastInsertID & ",'" & EscapeString(reqItem.LogToBusiness) & "')"
                                        SQLobj.ExecuteSQL(SQLtextBusiness, False)
                                    Case PaymentTypeID.InitPRO
                                        Dim SQLtextInitPro As String = "INSERT INTO `operations_initpro` (`uid`,`command_id`) VALUES (" & SQLobj.LastInsertID & ",'" & EscapeString(reqItem.LogToBusiness) & "')"
                                        SQLobj.ExecuteSQL(SQLtextInitPro, False)
                                End Select
                                LastTickTime = Now
                            End If
                            ActionDone = True
                        End If
                        If Not ActionDone Then
                            ' Same batching as Action1, but with a 30,000-character limit.
                            If SQLqueryCurrentCount < SQLqueryMaxCount And i < SQL_Delayed_Requests.Count And sqlMain.Length < SQLqueryMaxLength Then
AddSQLdata:
                                If reqItem.SQLtext.Length > 0 Then
                                    sqlMain.Append(reqItem.SQLtext & If(Not reqItem.SQLtext.Trim.EndsWith(";"), ";", ""))
                                    sqlText.Add(reqItem.SQLtext)
                                End If
                            Else
                                If sqlMain.Length > 0 Then
                                    SQLobj.ExecuteSQL(sqlMain.ToString, False)
                                    If SQLobj.SQL_Status.Length > 5 Then
                                        For ii As Integer = SQLobj.LastInsertID - PrevInsertID + 1 To sqlText.Count - 1
                                            SQLobj.ExecuteSQL(sqlText(ii), False)
                                        Next
                                    End If
                                    PrevInsertID = SQLobj.LastInsertID
                                End If
                                sqlMain.Clear()
                                sqlText.Clear()
                                SQLqueryCurrentCount = 0
                                ' After flushing a full batch, jumps back to add the current item
                                ' to the fresh one. sqlText was just cleared, so the retry index
                                ' counts from this batch.
                                GoTo AddSQLdata
                            End If
                        End If
                    End If
                    ' Counted for every item, including those executed on their own.
                    SQLqueryCurrentCount += 1
                Next
                If sqlMain.Length > 0 Then
                    SQLobj.ExecuteSQL(sqlMain.ToString, False)
                    sqlMain.Clear()
                    If SQLobj.SQL_Status.Length > 5 Then
                        For i As Integer = SQLobj.LastInsertID - PrevInsertID + 1 To sqlText.Count - 1
                            SQLobj.ExecuteSQL(sqlText(i), False)
                        Next
                        PrevInsertID = SQLobj.LastInsertID
                    End If
                End If
                SQL_Delayed_Requests.Clear()

            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub


End Class
End Namespace
