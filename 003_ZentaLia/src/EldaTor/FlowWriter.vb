' Runs an endless loop that opens a database connection once any connection profile enables
' NetFlow, prunes old per-day flow tables, and about once a minute turns each user's buffered
' per-IP flow entries into SQL INSERT statements. Statements collect in Flow_Stack and are
' executed as one batch by Send. Send also adds CREATE TABLE statements for today's and tomorrow's
' tables when MyParams.FlowTables does not list them. CleanFlow rebuilds that list from SHOW
' TABLES, so both methods share it along with MyParams.CurTable.
Namespace ZentaLia
Class FlowWriter
    ''' <summary>
    ''' Stays Nothing until a profile with UseNetFlow is found; a dropped connection is replaced by
    ''' a new object.
    ''' </summary>
    Friend SQLobj As SQL
    ''' <summary>
    ''' While True, CleanFlow also runs on any pass where NowCleanFlow is not set, not only after a
    ''' day.
    ''' </summary>
    Friend RereadTables As Boolean = True
    ''' <summary>
    ''' Starting at construction time delays the first write pass by a minute unless
    ''' FlowCollectorTime is 0.
    ''' </summary>
    Friend LastWriteMinuteFlow As Date = Now
    Friend Flow_Stack As New List(Of String)
    ''' <summary>
    ''' Counts flow entries handled since the last batch; compared with MAX_QUERY_SIZE to flush
    ''' early.
    ''' </summary>
    Private QCounter As Integer = 0
    ''' <summary>
    ''' Never returns: each pass ensures a connection, runs CleanFlow, and when the minute has
    ''' elapsed writes every user's flow and sends the batch, then jumps back to Start.
    ''' </summary>
    Friend Sub Go()
Start:
        Try
            If IsNothing(SQLobj) Then
Connect1:
                ' Profiles are scanned from last to first; the first with UseNetFlow creates the
                ' connection, and if none has it the pass only sleeps 5 seconds.
                For i As Integer = MyParams.ConnectParams.Count - 1 To 0 Step -1
                    If MyParams.ConnectParams(i).UseNetFlow Then GoTo Connect2
                Next
                GoTo SleepConnect
Connect2:
                SQLobj = New SQL("", False, MyParams.UseMySQL, False, True, False, MyParams.UseOhterMySQL_NetFlow, False, True, False, 0)
            ElseIf IsNothing(SQLobj) Then
                GoTo Connect1
            ElseIf Not SQLobj.isConnected Then
                GoTo Connect1
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        ' SQLobj is still Nothing here only if construction threw; the pass then sleeps 5 seconds
        ' here and 5 more at SleepConnect.
        If IsNothing(SQLobj) Then
            Threading.Thread.Sleep(5000)
            GoTo SleepConnect
        Else
            If SQLobj.isConnected Then
                CleanFlow(SQLobj)
            Else
SleepConnect:
                Threading.Thread.Sleep(5000)
            End If
        End If
        Threading.Thread.Sleep(1)
        Try
            If Not IsNothing(SQLobj) Then
                If SQLobj.isConnected Then
                    ' A clock set backwards would give a negative gap that never reaches a minute,
                    ' so the timestamp is reset.
                    If (Now - LastWriteMinuteFlow).TotalSeconds < 0 Then LastWriteMinuteFlow = Now
                    ' FlowCollectorTime of 0 makes every pass a write pass; WriteMinuteFlowStat
                    ' still applies its own per-user interval.
                    If (Now - LastWriteMinuteFlow).TotalMinutes >= 1 Or MyParams.FlowCollectorTime = 0 Then
                        LastWriteMinuteFlow = Now
                        QCounter = 0
                        For q As Integer = UsersArray.Count - 1 To 0 Step -1 'Запись минутных данных
                            WriteMinuteFlowStat(UsersArray(q))
                        Next
                        ' Flushes whatever the users queued below MAX_QUERY_SIZE.
                        Send()
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        GoTo Start
    End Sub

    ''' <summary>
    ''' Does nothing on an empty stack; otherwise it makes sure today's and tomorrow's tables are
    ''' queued for creation and executes all statements as one space-joined batch.
    ''' </summary>
    Sub Send()
        Try
            If Flow_Stack.Count > 0 Then
                QCounter = 0
                MyParams.CurTable = "trafflow2_" & Today.ToString("yyyy-MM-dd")
                Dim NextTableName = "trafflow2_" & Today.AddDays(1).ToString("yyyy-MM-dd")
                ' FlowTables holds names wrapped in backticks, so lookups add them too.
                If MyParams.FlowTables.IndexOf("`" & MyParams.CurTable & "`") < 0 Then
                    Flow_Stack.Add("CREATE TABLE IF NOT EXISTS`" & MyParams.CurTable & "` (`usr` MEDIUMINT UNSIGNED not null, `timeval` INT not null, `ip` INT not null, `port` smallint not null, `protocolanddirection` tinyint UNSIGNED not null, `trafsize` BIGINT UNSIGNED not null, `acc_index` tinyint UNSIGNED not null, `host` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL) ENGINE = MyISAM DEFAULT CHARACTER SET=" & DBCharset & " COLLATE=" & DBCharset & "_general_ci CHECKSUM = 0 ROW_FORMAT = FIXED DELAY_KEY_WRITE = 0;")
                    MyParams.FlowTables.Insert(0, "`" & MyParams.CurTable & "`")
                    ' The default date is far more than a day ago, so the next CleanFlow call runs
                    ' at once.
                    MyParams.LastFlowClean = Nothing
                End If
                ' Creating tomorrow's table now means it already exists when the date changes.
                If MyParams.FlowTables.IndexOf("`" & NextTableName & "`") < 0 Then
                    Flow_Stack.Add("CREATE TABLE IF NOT EXISTS`" & NextTableName & "` (`usr` MEDIUMINT UNSIGNED not null, `timeval` INT not null, `ip` INT not null, `port` smallint not null, `protocolanddirection` tinyint UNSIGNED not null, `trafsize` BIGINT UNSIGNED not null, `acc_index` tinyint UNSIGNED not null, `host` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL) ENGINE = MyISAM DEFAULT CHARACTER SET=" & DBCharset & " COLLATE=" & DBCharset & "_general_ci CHECKSUM = 0 ROW_FORMAT = FIXED DELAY_KEY_WRITE = 0;")
                    MyParams.FlowTables.Insert(0, "`" & NextTableName & "`")
                    MyParams.LastFlowClean = Nothing
                End If
                ' Clear runs only after ExecuteSQL returns; if it throws, the statements stay
                ' queued for the next Send.
                SQLobj.ExecuteSQL(Join(Flow_Stack.ToArray, " "), False)
                Flow_Stack.Clear()
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Writes and removes a user's buffered entries at most once per interval: 1 minute when host
    ''' resolving is on, otherwise FlowCollectorTime minutes.
    ''' </summary>
    Sub WriteMinuteFlowStat(ByVal Usr As User)
        Try
            If (Usr.ActiveState.LastFlowMinuteStart - Now).TotalSeconds > 0 Then Usr.ActiveState.LastFlowMinuteStart = Now 'Автоперекатка флоу при смене дня
            If (Now - Usr.ActiveState.LastFlowMinuteStart).TotalMinutes >= If(MyParams.AutoResolveHostsInFlow, 1, MyParams.FlowCollectorTime) Then
                Usr.ActiveState.LastFlowMinuteStart = Now
                Dim ResolveHostsEnabled As Boolean = MyParams.AutoResolveHostsInFlow
                For a As Integer = Usr.Autorize.IP_MAC.Count - 1 To 0 Step -1 'сброс данных за последнюю минут всех IP (для txt NetFlow)
                    Dim CurIP_MAC = Usr.Autorize.IP_MAC(a)
                    If Not IsNothing(CurIP_MAC) Then
                        ' Walking backwards lets RemoveAt(b) drop entries without shifting the
                        ' ones not yet visited.
                        For b As Integer = CurIP_MAC.LastMinuteFlow2.Count - 1 To 0 Step -1
                            Dim CurMinuteFlow As LastMinuteFlowInfo2 = CurIP_MAC.LastMinuteFlow2(b)
                            Dim CurHost As String = ""
                            Dim TotalFlowSize As Long = 0
                            If Not IsNothing(CurMinuteFlow) Then
                                If ResolveHostsEnabled Then
                                    If Not IsNothing(CurMinuteFlow.Host) Then
                                        If CurMinuteFlow.Host.Finished Then
                                            If Not IsNothing(CurMinuteFlow.Host.Host) Then CurHost = CurMinuteFlow.Host.Host
                                        Else
                                            ' An entry with a pending lookup stays buffered until
                                            ' FlowCollectorTime minutes after ResolveTime, e.g.
                                            ' 300 seconds with 5, then is written without a host.
                                            If (Now - CurMinuteFlow.Host.ResolveTime).TotalSeconds < (60 * MyParams.FlowCollectorTime) Then Continue For
                                        End If
                                    End If
                                End If
                                CurMinuteFlow.Finished = True
                                ' Values above 128 take the outgoing count, the rest the incoming
                                ' one: 129 uses TrafSizeOUT, 128 uses TrafSizeIN.
                                If CurMinuteFlow.ProtocolAndDirection > 128 Then
                                    TotalFlowSize = CurMinuteFlow.TrafSizeOUT
                                Else
                                    TotalFlowSize = CurMinuteFlow.TrafSizeIN
                                End If
                                Dim Acc_indexLocal As Integer = 0
                                ' Negative account indexes are written as 0, matching the unsigned
                                ' column.
                                If CurIP_MAC.Acc_index > 0 Then Acc_indexLocal = CurIP_MAC.Acc_index
                                ' Sizes of zero or above 99999999999 are not written, yet the
                                ' entry is still counted and removed.
                                If TotalFlowSize > 0 And TotalFlowSize <= 99999999999L Then
                                    ' Host text is escaped and quoted; an empty host becomes SQL
                                    ' NULL.
                                    Flow_Stack.Add(String.Format("INSERT INTO `" & MyParams.CurTable & "` VALUES ({0},{1},{2},{3},{4},{5},{6},{7});", Usr.Autorize.ShortGUID2, DateToUNIXtime(CurMinuteFlow.ActionTime), CurMinuteFlow.IP, CurMinuteFlow.Port, CurMinuteFlow.ProtocolAndDirection, TotalFlowSize.ToString, Acc_indexLocal.ToString, If(CurHost.Length = 0, "NULL", "'" & EscapeString(CurHost) & "'")))
                                End If
                                QCounter += 1
                                ' This can flush in the middle of a user, and Send resets
                                ' QCounter.
                                If QCounter >= MyParams.MAX_QUERY_SIZE Then Send()
                                CurMinuteFlow.Finished = True
                            End If
                            ' Null entries are removed as well.
                            CurIP_MAC.LastMinuteFlow2.RemoveAt(b)
                        Next
                    End If
                Next
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Runs when more than a day has passed since the last clean, or when RereadTables is set and
    ''' NowCleanFlow is not; it rebuilds FlowTables and drops flow tables older than CleanStatTime
    ''' months.
    ''' </summary>
    Sub CleanFlow(SQLobj As SQL)
        Try
            ' A future LastFlowClean is moved back CleanStatTime months, which passes the one-day
            ' check when CleanStatTime is at least 1.
            If (Now - MyParams.LastFlowClean).TotalSeconds < 0 Then MyParams.LastFlowClean = Now.AddMonths(-MyParams.CleanStatTime)
            If (Now - MyParams.LastFlowClean).TotalDays > 1 Or (RereadTables And Not NowCleanFlow) Then

                ' Nothing later in this method clears the flag, so after the first run only the
                ' one-day rule triggers it here.
                NowCleanFlow = True

                If SQLobj.ConnectionError = False And SQLobj.isConnected Then
                    ' A CleanStatTime below 1 is raised to 1 and the pass ends, so the next call
                    ' cleans with a one-month limit.
                    If MyParams.CleanStatTime < 1 Then
                        MyParams.CleanStatTime = 1
                        NowCleanFlow = False
                        Exit Sub
                    End If
                    MyParams.CurTable = "trafflow2_" & Today.ToString("yyyy-MM-dd")
                    ' Stamped before querying, so a failed SHOW TABLES waits a day before
                    ' retrying.
                    MyParams.LastFlowClean = Now
                    Dim ExistTables As New Text.StringBuilder
                    Dim sqlResult As List(Of Object()) = SQLobj.ReadSQLQuery("SHOW TABLES", False)
                    If Not IsNothing(sqlResult) Then
                        ' Cleared only when a result came back, so a failed read keeps the old
                        ' list.
                        MyParams.FlowTables.Clear()
                        Dim CurTableFound As Boolean = False
                        For i As Integer = 0 To sqlResult.Count - 1
                            If sqlResult(0).ToString.Length > 0 Then
                                If sqlResult(i)(0).ToString.Contains("trafflow") Then MyParams.FlowTables.Add("`" & sqlResult(i)(0) & "`")
                                If sqlResult(i)(0) = MyParams.CurTable Then CurTableFound = True
                            End If
                        Next
                        ' Today's CREATE TABLE is queued for the next Send when the table is
                        ' missing.
                        If Not CurTableFound Then
                            Flow_Stack.Add("CREATE TABLE IF NOT EXISTS`" & MyParams.CurTable & "` (`usr` MEDIUMINT UNSIGNED not null, `timeval` INT not null, `ip` INT not null, `port` smallint not null, `protocolanddirection` tinyint UNSIGNED not null, `trafsize` BIGINT UNSIGNED not null, `acc_index` tinyint UNSIGNED not null, `host` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL) ENGINE = MyISAM DEFAULT CHARACTER SET=" & DBCharset & " COLLATE=" & DBCharset & "_general_ci CHECKSUM = 0 ROW_FORMAT = FIXED DELAY_KEY_WRITE = 0;")
                        End If
                        ' Backwards so RemoveAt(i) keeps the remaining indexes valid.
                        For i As Integer = MyParams.FlowTables.Count - 1 To 0 Step -1
                            ' A name `trafflow2_Y-M-D` splits at the underscore and then at
                            ' hyphens; the day keeps a trailing backtick, trimmed next.
                            Dim TableDate As String() = MyParams.FlowTables(i).Split("_"c)
                            If TableDate.Length > 1 Then
                                Dim TableDateFull As String() = TableDate(1).Split("-"c)
                                If TableDateFull.Length > 2 Then
                                    TableDateFull(2) = TableDateFull(2).TrimEnd("`"c)
                                    If IsNumeric(TableDateFull(0)) And IsNumeric(TableDateFull(1)) And IsNumeric(TableDateFull(2)) Then
                                        Dim TableDateValue As Date = Nothing
                                        ' Starting from the default first day and adding year-1,
                                        ' month-1 and day-1 rebuilds the table's date.
                                        TableDateValue = TableDateValue.AddYears(Int((TableDateFull(0))) - 1)
                                        TableDateValue = TableDateValue.AddMonths(Int((TableDateFull(1).TrimEnd("`"c))) - 1)
                                        Dim TableDateValue2 As Date = TableDateValue.AddDays(Int((TableDateFull(2).TrimEnd("`"c))) - 1)
                                        ' DateDiff with "m" counts month boundaries crossed, so
                                        ' with CleanStatTime 3 a table is dropped once 4
                                        ' boundaries lie between its date and today.
                                        Dim Months As Integer = DateDiff("m", TableDateValue2, Today)
                                        If Months > MyParams.CleanStatTime Then
                                            SQLobj.ExecuteSQL("DROP TABLE " & MyParams.FlowTables(i) & ";", False)
                                            ' The list entry is removed only when SQL_Status is
                                            ' shorter than 7 characters.
                                            If SQLobj.SQL_Status.Length < 7 Then MyParams.FlowTables.RemoveAt(i)
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

End Class
End Namespace
