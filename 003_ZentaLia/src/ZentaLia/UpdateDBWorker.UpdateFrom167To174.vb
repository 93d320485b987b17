' Migrates the MySQL schema and its data forward, one step per method. Each method takes a SQL
' connection object. If it is not connected, the method only queues an alert on Parent.CMD_Stack.
' Otherwise it runs a fixed sequence of CREATE, ALTER and UPDATE statements through ExecuteSQL and
' passes any exception to ErrorToLog instead of rethrowing. Two steps rebuild a whole table,
' trafofday in UpdateFrom171 and cards in UpdateFrom168: they read every row, write converted
' INSERT IGNORE statements into a *_new table in batches sized from MyParams.MAX_QUERY_SIZE, and
' then swap the tables by renaming. Later steps rely on earlier ones, since UpdateFrom170 alters
' operations_payplug, which UpdateFrom167 creates.
Imports System.Text
Imports ZentaLia.Global_Variables
Imports System.Threading
Imports System.Net.Mail
Imports MySql.Data.MySqlClient
Imports Newtonsoft.Json.Linq
Imports Newtonsoft.Json

Namespace ZentaLia
Partial Class UpdateDBWorker

    ''' <summary>
    ''' Обновление БД с 1.7.4
    ''' </summary>
    ''' <param name="SQLobj"></param>
    ''' <remarks></remarks>
    Private Sub UpdateFrom174(ByVal SQLobj As SQL)
        ''обновляем структуру БД
        Try

            ' Nothing is changed while the connection is down. An alert made of Strings(664), a
            ' line break and the current SQL_Status is queued on Parent.CMD_Stack, and Exit Try
            ' jumps past End Try, so the Thread.Sleep(999) at the end still runs.
            If Not SQLobj.isConnected Then

                Dim CMD_toSend As Settings.ConnectedTerminalInfo.ActionCommand = New Settings.ConnectedTerminalInfo.ActionCommand(Strings(664) & NewLineConst & SQLobj.SQL_Status, Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1)
                If Not IsNothing(CMD_toSend) Then
                    Parent.CMD_Stack.Add(CMD_toSend)
                End If

                Exit Try
            End If

            ' The statements run strictly in this order. Both operations_citypay tables share one
            ' layout. Adding an AUTO_INCREMENT primary key to sms and mails gives every existing
            ' row of those tables a number.
            Dim alter_command As String() = {"CREATE TABLE `operations_citypay` (`id` int(11) NOT NULL AUTO_INCREMENT, `sum` decimal(18,2) NULL DEFAULT 0.00, `operation_id` varchar(64) CHARACTER SET cp1251 COLLATE cp1251_general_ci NULL DEFAULT '', `status` text CHARACTER SET cp1251 COLLATE cp1251_general_ci NULL, `actiondate` datetime NULL DEFAULT '2000-01-01 00:00:00', PRIMARY KEY (`id`)) ENGINE = MyISAM DEFAULT CHARACTER SET=cp1251 COLLATE=cp1251_general_ci;",
                                             "ALTER TABLE `services` ADD COLUMN `comment` mediumtext NULL AFTER `linked_guids`;",
                                             "ALTER TABLE `stat` ADD COLUMN `usrpppip` text CHARACTER SET cp1251 COLLATE cp1251_general_ci NULL AFTER `can_reserving`;",
                                             "ALTER TABLE `news` MODIFY COLUMN `planetext` text CHARACTER SET cp1251 COLLATE cp1251_general_ci NULL AFTER `newstext`;",
                                             "CREATE TABLE `operations_citypaysu` (`id` int(11) NOT NULL AUTO_INCREMENT, `sum` decimal(18,2) NULL DEFAULT 0.00, `operation_id` varchar(64) CHARACTER SET cp1251 COLLATE cp1251_general_ci NULL DEFAULT '', `status` text CHARACTER SET cp1251 COLLATE cp1251_general_ci NULL, `actiondate` datetime NULL DEFAULT '2000-01-01 00:00:00', PRIMARY KEY (`id`)) ENGINE = MyISAM DEFAULT CHARACTER SET=cp1251 COLLATE=cp1251_general_ci;",
                                             "ALTER TABLE `sms` ADD COLUMN `id` int UNSIGNED NOT NULL AUTO_INCREMENT AFTER `user_guid`, ADD PRIMARY KEY (`id`);",
                                             "ALTER TABLE `mails` ADD COLUMN `id` int UNSIGNED NOT NULL AUTO_INCREMENT AFTER `user_guid`, ADD PRIMARY KEY (`id`);"}

            WinDoEvents()
            ' Before each statement the connection is checked, and if it has dropped a new SQL
            ' object is opened with the fixed argument list. Because SQLobj is passed ByVal, that
            ' replacement is used only for the rest of this method, and the caller keeps its own
            ' reference.
            For Each sql_q In alter_command
                If Not SQLobj.isConnected Then
                    SQLobj = New SQL("", False, False, False, True, False, False, False, True, False, 0)
                End If
                ' No result of ExecuteSQL is examined, so the loop moves on whatever the outcome.
                ' Only an exception leaves the loop, and then the remaining statements are
                ' skipped.
                SQLobj.ExecuteSQL(sql_q, False)
                WinDoEvents()
            Next


        Catch ex As Exception
            ' The exception is logged and swallowed, so the method returns normally and the caller
            ' cannot tell that part of the step was not applied.
            ErrorToLog(ex, "", False, False, False)
        End Try
        ' Runs on every path: after success, after the disconnected alert and after a logged
        ' exception.
        Thread.Sleep(999)
    End Sub

    ''' <summary>
    ''' Обновление БД с 1.7.2
    ''' </summary>
    ''' <param name="SQLobj"></param>
    ''' <remarks></remarks>
    Private Sub UpdateFrom172(ByVal SQLobj As SQL)
        ''обновляем структуру БД
        Try

            ' Same disconnected guard as in UpdateFrom174: the alert is queued, no statement runs,
            ' and the pause is still taken.
            If Not SQLobj.isConnected Then

                Dim CMD_toSend As Settings.ConnectedTerminalInfo.ActionCommand = New Settings.ConnectedTerminalInfo.ActionCommand(Strings(664) & NewLineConst & SQLobj.SQL_Status, Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1)
                If Not IsNothing(CMD_toSend) Then
                    Parent.CMD_Stack.Add(CMD_toSend)
                End If

                Exit Try
            End If

            ' logons keeps actiondate as a bigint rather than a datetime, and none of its columns
            ' accept NULL. operations_yandexmoney gives its text columns no explicit character
            ' set, so they take the table's cp1251 default.
            Dim alter_command As String() = {
                                             "CREATE TABLE `logons` (`user_id` bigint NOT NULL, `user_type` smallint NOT NULL, `actiondate` bigint NOT NULL, `ip` tinytext NOT NULL, `state` tinytext NOT NULL);",
                                             "CREATE TABLE `operations_yandexmoney` (`id`  int(11) NOT NULL AUTO_INCREMENT, `sum` decimal(18,2) DEFAULT 0, `operation_id` varchar(64) DEFAULT '', `status` TEXT, `actiondate` datetime DEFAULT '2000-01-01 00:00:00', PRIMARY KEY (`id`)) ENGINE=MyISAM DEFAULT CHARACTER SET=cp1251 COLLATE=cp1251_general_ci;",
                                             "CREATE TABLE `operations_nonstop` (`id` int(11) NOT NULL AUTO_INCREMENT, `sum` decimal(18,2) NULL DEFAULT 0.00, `operation_id` varchar(64) CHARACTER SET cp1251 COLLATE cp1251_general_ci NULL DEFAULT '', `status` text CHARACTER SET cp1251 COLLATE cp1251_general_ci NULL, `actiondate` datetime NULL DEFAULT '2000-01-01 00:00:00', PRIMARY KEY (`id`)) ENGINE = MyISAM DEFAULT CHARACTER SET=cp1251 COLLATE=cp1251_general_ci;",
                                             "ALTER TABLE `actionslog` ADD COLUMN `initiator` tinytext NULL AFTER `value3`;"}

            WinDoEvents()
            For Each sql_q In alter_command
                If Not SQLobj.isConnected Then
                    SQLobj = New SQL("", False, False, False, True, False, False, False, True, False, 0)
                End If
                SQLobj.ExecuteSQL(sql_q, False)
                WinDoEvents()
            Next


        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Thread.Sleep(999)
    End Sub

    ''' <summary>
    ''' Обновление БД с 1.7.1
    ''' </summary>
    ''' <param name="SQLobj"></param>
    ''' <remarks></remarks>
    Private Sub UpdateFrom171(ByVal SQLobj As SQL)
        ''обновляем структуру БД
        Try

            If Not SQLobj.isConnected Then

                Dim CMD_toSend As Settings.ConnectedTerminalInfo.ActionCommand = New Settings.ConnectedTerminalInfo.ActionCommand(Strings(664) & NewLineConst & SQLobj.SQL_Status, Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1)
                If Not IsNothing(CMD_toSend) Then
                    Parent.CMD_Stack.Add(CMD_toSend)
                End If

                Exit Try
            End If

            ' liqpay_params is keyed by guid, so a second row with the same guid is rejected.
            ' users_ip stores both actiondate and ip as int columns, and the stat MODIFY makes
            ' usrip and pinfo nullable text.
            Dim alter_command As String() = {"CREATE TABLE `liqpay_params` (`guid` bigint(20) NOT NULL, `name` tinytext NOT NULL, `merchant_tel` tinytext NOT NULL, `key_1` tinytext NOT NULL, `key_2` tinytext NOT NULL, PRIMARY KEY (`guid`)) ENGINE=MyISAM;",
                                             "CREATE TABLE `users_ip` (`user_id` bigint NOT NULL, `actiondate` int NOT NULL, `ip` int NOT NULL) ENGINE=MyISAM;",
                                             "ALTER TABLE `stat` MODIFY COLUMN `usrip` text NULL AFTER `spdlim`, MODIFY COLUMN `pinfo` text NULL AFTER `usrip`;"}

            WinDoEvents()
            For Each sql_q In alter_command
                If Not SQLobj.isConnected Then
                    SQLobj = New SQL("", False, False, False, True, False, False, False, True, False, 0)
                End If
                SQLobj.ExecuteSQL(sql_q, False)
                WinDoEvents()
            Next


            'меняем структуру таблицы trafofday с varchar на float
            SQLobj.ExecuteSQL("DROP TABLE IF EXISTS `trafofday_new`;", False)
            ' The DROP just above lets a rerun start from an empty copy. The key on user_name and
            ' day makes a second source row for the same user and day skip its INSERT.
            SQLobj.ExecuteSQL("CREATE TABLE `trafofday_new` (`user_name` bigint(18) NOT NULL DEFAULT 0, `day` INT not null DEFAULT 0, `traf_in` float(18,2) UNSIGNED NOT NULL DEFAULT 0, `traf_out` float(18,2) UNSIGNED NOT NULL DEFAULT 0, PRIMARY KEY (`user_name`, `day`)) ENGINE = MyISAM DEFAULT CHARACTER SET=cp1251 COLLATE=cp1251_general_ci CHECKSUM = 0;", False)

            ' Each trafofday row is read by position. Index 0 is the user, written unquoted into
            ' the bigint user_name. Index 1 is the day, and index 2 is a text pair of traffic
            ' values. If the read returns Nothing, no copy is made and the tables are not swapped.
            Dim updtrafsql = SQLobj.ReadSQLQuery("SELECT * FROM `trafofday`;", False)
            If Not IsNothing(updtrafsql) Then
                Dim updatetrafQueries As New List(Of String)
                For i = 0 To updtrafsql.Count - 1
                    Dim dt As Date = Nothing
                    ' A row whose day does not parse as a date is left out of the copy.
                    If IsDate(updtrafsql(i)(1)) Then
                        dt = CDate(updtrafsql(i)(1))
                        ' For example, '12,5 / 3,75' splits into '12,5' and '3,75'. A value
                        ' without the exact ' / ' separator gives one element, so the row is
                        ' dropped at the length check.
                        Dim aresult2 As String() = Split(CStr(updtrafsql(i)(2)), " / ")
                        If Not IsNothing(aresult2) Then
                            If aresult2.Length > 1 Then
                                Dim traf_up As String = "0"
                                Dim traf_down As String = "0"
                                ' Commas become dots so the numbers reach SQL with a dot as
                                ' decimal separator: '12,5' becomes 12.5.
                                traf_up = aresult2(0).Replace(",", ".")
                                traf_down = aresult2(1).Replace(",", ".")
                                ' Worked example: user 42 with traffic '12,5 / 3,75' yields INSERT
                                ' IGNORE INTO trafofday_new VALUES (42,'T',12.5,3.75). Here T is
                                ' DateToUNIXtime of the row's day, quoted although the day column
                                ' is INT.
                                updatetrafQueries.Add("INSERT IGNORE INTO `trafofday_new` VALUES (" & CStr(updtrafsql(i)(0)) & ",'" & DateToUNIXtime(dt) & "'," & traf_up & "," & traf_down & ");")
                            End If
                        End If
                    End If
                Next

                ' The integer division result is used as a statement count. The inner loop runs
                ' from 0 to that value inclusive, so each ExecuteSQL call gets up to
                ' MAX_QUERY_SIZE \ 3 + 1 statements joined by NewLineConst. With MAX_QUERY_SIZE 10
                ' that is 3 + 1 = 4, and any value below 3 still gives batches of one.
                Dim BB_countP2 As Integer = MyParams.MAX_QUERY_SIZE \ 3
                Dim sb2 As New StringBuilder
                ' The loop variable is moved by hand. Trace 5 queries with BB_countP2 = 1: BBb 0
                ' sends q0 and q1, leaves BBb at 1, and Next makes it 2. That batch sends q2 and
                ' q3, and Next makes it 4. The last batch appends q4, cntr2 reaches 5 and the loop
                ' ends. Each query goes out once, and an empty list sends nothing.
                For BBb = 0 To updatetrafQueries.Count - 1
                    Dim cntr2 = 0
                    For ccn2 = 0 To BB_countP2
                        cntr2 = BBb + ccn2
                        ' Only the last batch reaches this. It stops before indexing past the
                        ' list, and setting BBb to the count makes the outer loop finish after
                        ' this batch is sent.
                        If cntr2 >= updatetrafQueries.Count Then
                            BBb = cntr2
                            Exit For
                        End If
                        sb2.Append(updatetrafQueries(cntr2) & NewLineConst)
                    Next

                    SQLobj.SQL_Status = ""
                    SQLobj.ExecuteSQL(sb2.ToString, False)
                    sb2.Length = 0
                    ' cntr2 is the index of the last query appended, and Next adds one, so the
                    ' following batch starts right after it.
                    BBb = cntr2
                Next

                ' These run only when trafofday was read; otherwise trafofday stays as it was.
                ' If trafofday_old already exists, MySQL rejects the first rename, and the second
                ' then fails because trafofday still exists.
                SQLobj.ExecuteSQL("RENAME TABLE `trafofday` TO `trafofday_old`;", False)
                SQLobj.ExecuteSQL("RENAME TABLE `trafofday_new` TO `trafofday`;", False)
            End If


        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Thread.Sleep(999)
    End Sub

    ''' <summary>
    ''' Обновление БД с 1.7.0
    ''' </summary>
    ''' <param name="SQLobj"></param>
    ''' <remarks></remarks>
    Private Sub UpdateFrom170(ByVal SQLobj As SQL)
        ''обновляем структуру БД
        Try

            If Not SQLobj.isConnected Then

                Dim CMD_toSend As Settings.ConnectedTerminalInfo.ActionCommand = New Settings.ConnectedTerminalInfo.ActionCommand(Strings(664) & NewLineConst & SQLobj.SQL_Status, Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1)
                If Not IsNothing(CMD_toSend) Then
                    Parent.CMD_Stack.Add(CMD_toSend)
                End If

                Exit Try
            End If

            ' The UPDATE makes cash for actionid 18 negative whatever its sign: 150 becomes -150
            ' and -20 stays -20, so running it again changes nothing. The operations_payplug
            ' MODIFY needs the table that UpdateFrom167 creates.
            Dim alter_command As String() = {"ALTER TABLE `tickets` MODIFY COLUMN `ticketcomment` text NOT NULL AFTER `tickettype`;",
                                             "CREATE TABLE `agent_msgs` (`user_name` tinytext NOT NULL, `user_guid` bigint(18) NOT NULL, `action_time`  datetime NOT NULL DEFAULT '0000-00-01 00:00:00', `msg` longtext NOT NULL, `short_msg` tinytext NOT NULL, `msg_guid` bigint NOT NULL, `isreaded` tinyint(1) NOT NULL) ENGINE = MyISAM DEFAULT CHARACTER SET=cp1251 COLLATE=cp1251_general_ci CHECKSUM = 0 ROW_FORMAT = DYNAMIC DELAY_KEY_WRITE = 0;",
                                             "UPDATE `moneys` SET `cash`=-ABS(`cash`) WHERE `actionid`=18;",
                                             "ALTER TABLE `operations_compay` MODIFY COLUMN `sum` decimal(10,2) NULL DEFAULT 0 AFTER `id`;",
                                             "ALTER TABLE `operations` MODIFY COLUMN `sum` decimal(10,2) NULL DEFAULT 0 AFTER `id`;",
                                             "ALTER TABLE `operations_liqpay` MODIFY COLUMN `sum` decimal(10,2) NULL DEFAULT 0 AFTER `id`;",
                                             "ALTER TABLE `operations_payeer` MODIFY COLUMN `sum` decimal(10,2) NULL DEFAULT 0 AFTER `id`;",
                                             "ALTER TABLE `operations_payplug` MODIFY COLUMN `sum` decimal(10,2) NULL DEFAULT 0 AFTER `id`;"}

            WinDoEvents()
            For Each sql_q In alter_command
                If Not SQLobj.isConnected Then
                    SQLobj = New SQL("", False, False, False, True, False, False, False, True, False, 0)
                End If
                SQLobj.ExecuteSQL(sql_q, False)
                WinDoEvents()
            Next


        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Thread.Sleep(999)
    End Sub

    ''' <summary>
    ''' Обновление БД с 1.6.9
    ''' </summary>
    ''' <param name="SQLobj"></param>
    ''' <remarks></remarks>
    Private Sub UpdateFrom169(ByVal SQLobj As SQL)
        ''обновляем структуру БД
        Try

            If Not SQLobj.isConnected Then

                Dim CMD_toSend As Settings.ConnectedTerminalInfo.ActionCommand = New Settings.ConnectedTerminalInfo.ActionCommand(Strings(664) & NewLineConst & SQLobj.SQL_Status, Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1)
                If Not IsNothing(CMD_toSend) Then
                    Parent.CMD_Stack.Add(CMD_toSend)
                End If

                Exit Try
            End If

            ''приведение к номальному виду таблицы cards
            Dim alter_command As String() = {"UPDATE `cards` set `activatedate`=NOW() WHERE `activatedate`='0-0-0';",
                                            "UPDATE `cards` set `activatedate`='0001-01-01 00:00:00' WHERE `activatedate` IS NULL;",
                                             "ALTER TABLE `cards` MODIFY COLUMN `activatedate` datetime NOT NULL DEFAULT '0001-01-01 00:00:00' AFTER `cardpar`;",
                                             "UPDATE `tickets` set `user_name`=0 WHERE `user_name`='' or `user_name`='?';",
                                             "UPDATE `tickets` set `tickettype`=0 WHERE `tickettype`='Ремонт';",
                                             "UPDATE `tickets` set `tickettype`=1 WHERE `tickettype`='Подключение';",
                                             "UPDATE `tickets` set `tickettype`=2 WHERE `tickettype`='Прочее';",
                                             "UPDATE `tickets` set `ticketreaded`=0 WHERE `ticketreaded`<>'True' and `ticketreaded`<>'False';",
                                             "UPDATE `tickets` set `ticketreaded`=0 WHERE `ticketreaded`='False';",
                                             "UPDATE `tickets` set `ticketreaded`=1 WHERE `ticketreaded`='True';",
                                             "UPDATE `tickets` set `closedate`='1-1-1' WHERE `closedate`='';",
                                             "UPDATE `tickets` set `working_address`='' WHERE `working_address` IS NULL;"}

            ' The cards updates come before the MODIFY, so no '0-0-0' text or NULL is left when
            ' activatedate becomes a NOT NULL datetime. The tickets updates turn user_name,
            ' tickettype and ticketreaded into numbers before the later ALTER makes them bigint
            ' and tinyint. Users '' and '?' become 0, the three text ticket types become 0, 1 and
            ' 2, ticketreaded 'True' becomes 1, and every other non-NULL value becomes 0.
            For Each sql_q In alter_command
                If Not SQLobj.isConnected Then
                    SQLobj = New SQL("", False, False, False, True, False, False, False, True, False, 0)
                End If
                SQLobj.ExecuteSQL(sql_q, False)
                WinDoEvents()
            Next

            'фикс дефектной db в поле tickets.closedate
            Dim datestring As String = ""
            ' Before closedate becomes a datetime, every closedate read that contains a dot is
            ' reset to '1-1-1', with one UPDATE per row read.
            Dim tclosedate = SQLobj.ReadSQLQuery("SELECT `closedate` FROM `tickets`;", False)
            If Not IsNothing(tclosedate) Then
                For Each td In tclosedate
                    datestring = td(0).ToString
                    If datestring.Contains(".") Then
                        ' Rows that share a value each issue the same UPDATE; the first changes
                        ' them all, and the rest match nothing.
                        SQLobj.ExecuteSQL("UPDATE `tickets` SET `closedate`='1-1-1' WHERE `closedate`='" & EscapeString(datestring) & "';", False)
                    End If
                    WinDoEvents()
                Next
            End If


            ' This stage runs only after the cleanup above. The large MODIFY sets the types and
            ' column order of tickets, filename is appended, and closedate values left as
            ' '0000-00-00 00:00:00' move to '1-1-1'. The two joined UPDATEs set moneys.user_name
            ' and tickets.user_name to the stat.shortguid whose stat.user_name equals
            ' moneys.user_login or tickets.client_login, and rows without a match keep their
            ' value.
            alter_command = {"ALTER TABLE `tickets` MODIFY COLUMN `user_name` bigint(18) NOT NULL FIRST , MODIFY COLUMN `tickettime` datetime NOT NULL DEFAULT '1-1-1' AFTER `user_name`, MODIFY COLUMN `tickettext` text CHARACTER SET cp1251 COLLATE cp1251_general_ci NOT NULL AFTER `tickettime`, MODIFY COLUMN `ticketstatus` tinyint(2) NOT NULL AFTER `tickettext`, MODIFY COLUMN `tickettype` tinyint(2) NOT NULL AFTER `ticketstatus`, MODIFY COLUMN `ticketcomment` tinytext CHARACTER SET cp1251 COLLATE cp1251_general_ci NOT NULL AFTER `tickettype`, MODIFY COLUMN `ticketmaster` tinytext CHARACTER SET cp1251 COLLATE cp1251_general_ci NOT NULL AFTER `ticketcomment`, MODIFY COLUMN `ticketreaded` tinyint(1) NOT NULL AFTER `ticketguid`, MODIFY COLUMN `ticketn` int(11) NOT NULL AFTER `ticketreaded`, MODIFY COLUMN `user_login` tinytext CHARACTER SET cp1251 COLLATE cp1251_general_ci NOT NULL AFTER `ticketn`, MODIFY COLUMN `ticketcreator` text CHARACTER SET cp1251 COLLATE cp1251_general_ci NOT NULL AFTER `user_login`, MODIFY COLUMN `ticketcomment2` text CHARACTER SET cp1251 COLLATE cp1251_general_ci NOT NULL AFTER `ticketcreator`, MODIFY COLUMN `closedate` datetime NOT NULL DEFAULT '1-1-1' AFTER `ticketcomment2`, MODIFY COLUMN `working_address` text CHARACTER SET cp1251 COLLATE cp1251_general_ci NOT NULL AFTER `closedate`;",
                          "ALTER TABLE `tickets` ADD COLUMN `filename` tinytext NOT NULL AFTER `working_address`;",
                          "UPDATE `tickets` set `closedate`='1-1-1' WHERE `closedate`='0000-00-00 00:00:00';",
                          "ALTER TABLE `trafstat` DROP COLUMN `user_login`;",
                        "UPDATE `moneys`,`stat` SET `moneys`.`user_name`=`stat`.`shortguid` WHERE `stat`.`user_name`=`moneys`.`user_login`;",
                        "UPDATE `tickets`,`stat` SET `tickets`.`user_name`=`stat`.`shortguid` WHERE `stat`.`user_name`=`tickets`.`client_login`;",
            "CREATE TABLE `addcash2` (`client` bigint(20) NULL DEFAULT NULL, `cash` float(18,2) NULL DEFAULT NULL, `days` float(18,2) NULL DEFAULT NULL, `activator` tinytext CHARACTER SET cp1251 COLLATE cp1251_general_ci NULL, `actcheck` int(11) NULL DEFAULT NULL, `uid` tinytext CHARACTER SET cp1251 COLLATE cp1251_general_ci NULL, `comment` tinytext CHARACTER SET cp1251 COLLATE cp1251_general_ci NULL, `actiondate` datetime NULL DEFAULT NULL) ENGINE = MyISAM DEFAULT CHARACTER SET=cp1251 COLLATE=cp1251_general_ci ROW_FORMAT = COMPACT;",
                          "ALTER TABLE `actionslog` MODIFY COLUMN `dateday` datetime NOT NULL DEFAULT '1-1-1' FIRST;"}

            For Each sql_q In alter_command
                If Not SQLobj.isConnected Then
                    SQLobj = New SQL("", False, False, False, True, False, False, False, True, False, 0)
                End If
                SQLobj.ExecuteSQL(sql_q, False)
                WinDoEvents()
            Next


        Catch ex As Exception
            ' Unlike the steps above it, this step ends with no pause.
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Обновление БД с 1.6.8
    ''' </summary>
    ''' <param name="SQLobj"></param>
    ''' <remarks></remarks>
    Private Sub UpdateFrom168(ByVal SQLobj As SQL)
        ''обновляем структуру БД
        Try

            ' Same disconnected guard as the other steps; here nothing runs at all, including the
            ' cards rebuild.
            If Not SQLobj.isConnected Then

                Dim CMD_toSend As Settings.ConnectedTerminalInfo.ActionCommand = New Settings.ConnectedTerminalInfo.ActionCommand(Strings(664) & NewLineConst & SQLobj.SQL_Status, Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1)
                If Not IsNothing(CMD_toSend) Then
                    Parent.CMD_Stack.Add(CMD_toSend)
                End If

                Exit Try
            End If

            ' These statements run one by one with no connection check, so a dropped connection is
            ' not reopened anywhere in this step.
            SQLobj.ExecuteSQL("ALTER TABLE `stat` MODIFY COLUMN `paysize` float(18,2) NULL DEFAULT NULL AFTER `daystopay`;", False)

            SQLobj.ExecuteSQL("ALTER TABLE `cards` ADD COLUMN `series` bigint(20) NULL DEFAULT 0 AFTER `selling_point`;", False)

            SQLobj.ExecuteSQL("ALTER TABLE `mails` MODIFY COLUMN `mailtext` mediumtext NULL AFTER `mailtime`;", False)
            ' CONVERT TO also re-encodes the data already held in the text columns of mails into
            ' cp1251.
            SQLobj.ExecuteSQL("alter table mails CONVERT TO CHARACTER SET cp1251 COLLATE cp1251_general_ci;", False)

            ''пересоздаем таблицу cards
            SQLobj.ExecuteSQL("DROP TABLE IF EXISTS `cards_new`;", False)
            ' The unique key on cardlogin makes a duplicate login in the old table skip its
            ' INSERT.
            SQLobj.ExecuteSQL("CREATE TABLE `cards_new` (`cardlogin` TEXT(255), `cardpassword` TEXT(255), `cardpar` float(18,2), `activatedate` datetime default NULL, `createdate` datetime default NULL, `moneytype` int(2), `activator` TEXT(255), `params` mediumtext, `cardno` BIGINT(18), `cardpar2` float(18,2), `isenabled` INT(1), `selling_point` bigint(20) NULL DEFAULT 0, `series` bigint(20) DEFAULT 0, unique(cardlogin(255))) ENGINE=MyISAM DEFAULT CHARACTER SET=cp1251 COLLATE=cp1251_general_ci;", False)

            'следующее актуально для старых баз, где еще встречается 0-0-0
            SQLobj.ExecuteSQL("UPDATE `cards` set `activatedate`='2010-01-01' WHERE `activatedate`='0-0-0';", False)
            ' After these two updates the old rows hold a real date instead of '0-0-0', so the
            ' copy keeps that date rather than writing NULL or the createdate fallback.
            SQLobj.ExecuteSQL("UPDATE `cards` set `createdate`='2010-01-01' WHERE `createdate`='0-0-0';", False)

            ' If the read returns Nothing, cards_new stays empty and unused, cards is not renamed,
            ' and only the final UPDATE runs.
            Dim updausersql = SQLobj.ReadSQLQuery("SELECT * FROM `cards`;", False)
            If Not IsNothing(updausersql) Then
                Dim updateuserQueries As New List(Of String)
                ' Per row, activatedate, moneytype and createdate are converted and the other
                ' columns are copied as text. moneytype 'days' becomes 1, 'NEW_CLIENT' becomes 2
                ' and any other value becomes 0.
                For i = 0 To updausersql.Count - 1
                    Dim activationdate As Date = Nothing
                    ' activatedate text of 5 characters or fewer, such as an empty value, leaves
                    ' activationdate at Nothing and is written as NULL. A longer value has '/'
                    ' turned into spaces and goes through CDate, which throws on text it cannot
                    ' parse. A result equal to Date's default value also compares equal to Nothing
                    ' and becomes NULL.
                    If updausersql(i)(3).ToString.Length > 5 Then activationdate = CDate(updausersql(i)(3).ToString.Replace("/", " "))
                    Dim moneytypeInt As Integer = 0
                    Dim MoneyType_from_file As String = CStr(updausersql(i)(5))
                    Select Case MoneyType_from_file
                        Case "days"
                            moneytypeInt = 1
                        Case "NEW_CLIENT"
                            moneytypeInt = 2
                    End Select
                    ' A createdate that is not a date is overwritten in the row array with the
                    ' fixed fallback date, so the INSERT always formats a datetime there.
                    If Not IsDate(updausersql(i)(4)) Then
                        updausersql(i)(4) = New Date(2013, 1, 1)
                    End If
                    ' The INSERT lists no columns, so the old cards table must have exactly the 13
                    ' columns of cards_new in the same order. Index 12 exists only because series
                    ' was added above. Columns 8 to 12 go in quoted, and a non-numeric value there
                    ' is stored as 0; only cardpar2 falls back to 0 when empty.
                    updateuserQueries.Add("INSERT IGNORE INTO `cards_new` VALUES ('" & EscapeString(CStr(updausersql(i)(0))) & "','" & EscapeString(CStr(updausersql(i)(1))) & "','" & updausersql(i)(2).ToString.Replace(",", ".") & "'," & If(activationdate = Nothing, "NULL", "'" & activationdate.ToString("yyyy-MM-dd HH:mm:ss") & "'") & ",'" & CDate(updausersql(i)(4)).ToString("yyyy-MM-dd HH:mm:ss") & "'," & moneytypeInt & ",'" & EscapeString(CStr(updausersql(i)(6))) & "','" & EscapeString(CStr(updausersql(i)(7))) & "', '" & EscapeString(CStr(updausersql(i)(8))) & "','" & EscapeString(If(CStr(updausersql(i)(9)).Length > 0, CStr(updausersql(i)(9)).Replace(",", "."), "0")) & "','" & EscapeString(CStr(updausersql(i)(10))) & "','" & EscapeString(CStr(updausersql(i)(11))) & "','" & EscapeString(CStr(updausersql(i)(12))) & "');")
                Next
                'вносим актуальные данные из старой базы в новую............
                Dim BB_countP As Integer = MyParams.MAX_QUERY_SIZE \ 3
                Dim sb As New StringBuilder
                ' Same batching as the trafofday rebuild in UpdateFrom171: up to MAX_QUERY_SIZE \
                ' 3 + 1 INSERTs per ExecuteSQL call, each sent once, and nothing sent for an empty
                ' list. SQL_Status is not reset between batches here.
                For BBb = 0 To updateuserQueries.Count - 1
                    Dim cntr = 0
                    For ccn = 0 To BB_countP
                        cntr = BBb + ccn
                        If cntr >= updateuserQueries.Count Then
                            BBb = cntr
                            Exit For
                        End If
                        sb.Append(updateuserQueries(cntr) & NewLineConst)
                    Next

                    SQLobj.ExecuteSQL(sb.ToString, False)
                    sb.Length = 0
                    BBb = cntr
                Next

                ' Same as the traffic rebuild: these run only when cards was read, and they fail
                ' if cards_old already exists.
                SQLobj.ExecuteSQL("RENAME TABLE `cards` TO `cards_old`;", False)
                SQLobj.ExecuteSQL("RENAME TABLE `cards_new` TO `cards`;", False)

            End If

            ' Runs whether or not the rebuild happened; after a successful swap it applies to the
            ' new cards table.
            SQLobj.ExecuteSQL("UPDATE `cards` set `activatedate`=NOW() WHERE `activatedate`='0-0-0';", False)

        Catch ex As Exception
            ' A CDate failure, or CStr on a DBNull column, lands here before any batch is sent.
            ' cards_new then stays without the copied rows, and cards is not renamed.
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Обновление БД с 1.6.7
    ''' </summary>
    ''' <param name="SQLobj"></param>
    ''' <remarks></remarks>
    Private Sub UpdateFrom167(ByVal SQLobj As SQL)
        ''обновляем структуру БД
        Try

            ' Same disconnected guard; this step also ends with no pause.
            If Not SQLobj.isConnected Then

                Dim CMD_toSend As Settings.ConnectedTerminalInfo.ActionCommand = New Settings.ConnectedTerminalInfo.ActionCommand(Strings(664) & NewLineConst & SQLobj.SQL_Status, Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1)
                If Not IsNothing(CMD_toSend) Then
                    Parent.CMD_Stack.Add(CMD_toSend)
                End If

                Exit Try
            End If


            'здесь взяедели скуль траблы, торопился, не проверил, забыл....
            SQLobj.ExecuteSQL("ALTER TABLE `cards` ADD COLUMN `selling_point` bigint(20) NULL DEFAULT 0 AFTER `isenabled`;", False) 'sqlite_schema version 1.6.5

            ' sum is created as plain decimal, and UpdateFrom170 later changes it to
            ' decimal(10,2).
            SQLobj.ExecuteSQL("CREATE TABLE `operations_payplug` (`id` int(11) NOT NULL auto_increment, `sum` decimal default 0, `operation_id` varchar(64) default '', `status` TEXT(255), `actiondate` datetime default '2000-01-01 00:00:00', PRIMARY KEY  (`id`)) ENGINE=MyISAM;", False)

            SQLobj.ExecuteSQL("ALTER TABLE `workparams` MODIFY COLUMN `param_value` text(65025) NULL AFTER `param_name`;", False)
            SQLobj.ExecuteSQL("ALTER TABLE `services` ADD COLUMN `linked_guids` mediumtext NULL AFTER `one_time_service`;", False)

            SQLobj.ExecuteSQL("CREATE TABLE `sms_templates` (`id` int UNSIGNED NOT NULL AUTO_INCREMENT,`sms_text` mediumtext NOT NULL, PRIMARY KEY  (`id`)) ENGINE=MyISAM;", False)
            ' One row is inserted per entry of MyParams.SMS_Templates, in list order, so the
            ' AUTO_INCREMENT ids follow that order, and an empty list leaves the table empty. Each
            ' insert runs separately, so an exception stops the remaining templates.
            For nnsm = 0 To MyParams.SMS_Templates.Count - 1
                SQLobj.ExecuteSQL("INSERT INTO `sms_templates` (`sms_text`) VALUES('" & EscapeString(MyParams.SMS_Templates(nnsm).Text) & "');", False)
            Next


        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

End Class
End Namespace
