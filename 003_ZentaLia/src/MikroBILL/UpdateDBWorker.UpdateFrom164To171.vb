' Each method migrates the MySQL schema and data one step, through the SQL object it is handed.
' Every method first checks the connection and, if it is down, only pushes an alert built from
' string 664 and the SQL status onto Parent.CMD_Stack; otherwise it runs its statements. The
' trafofday and cards migrations rebuild a table the same way: create a staging table, read every
' old row, turn each row into an INSERT, run the INSERTs in batches, then swap the tables by
' renaming. Exceptions are passed to ErrorToLog and are not rethrown.
Imports System.Text
Imports System.Linq

Namespace ZentaLia
Partial Class UpdateDBWorker


#Region "Обновления БД"
    ''' <summary>
    ''' Splits the combined traffic column of trafofday into separate numeric in/out columns keyed
    ''' by user and day, and also adds the liqpay_params and users_ip tables.
    ''' </summary>
    Private Sub UpdateFrom171(SQLobj As SQL)

        Try
            If Not SQLobj.isConnected Then
                ' The alert text is string 664, a line break, and the current SQL_Status; nothing
                ' is executed on this path.
                Dim cmd As New Settings.ConnectedTerminalInfo.ActionCommand(Core_Base.Strings(664) + NewLineConst + SQLobj.SQL_Status, Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1, False)
                If Not IsNothing(cmd) Then Parent.CMD_Stack.Add(cmd)
            Else
                Dim sQueries As String() = {"CREATE TABLE `liqpay_params` (`guid` bigint(20) NOT NULL, `name` tinytext NOT NULL, `merchant_tel` tinytext NOT NULL, `key_1` tinytext NOT NULL, `key_2` tinytext NOT NULL, PRIMARY KEY (`guid`)) ENGINE=MyISAM;",
                                            "CREATE TABLE `users_ip` (`user_id` bigint NOT NULL, `actiondate` int NOT NULL, `ip` int NOT NULL) ENGINE=MyISAM;",
                                            "ALTER TABLE `stat` MODIFY COLUMN `usrip` text NULL AFTER `spdlim`, MODIFY COLUMN `pinfo` text NULL AFTER `usrip`;"}
                Dim result As List(Of Object())
                For Each sQuery In sQueries
                    ' If the connection has dropped, a new SQL object replaces the local parameter
                    ' only (ByVal), so the rest of this method uses the new object and the caller
                    ' keeps its own.
                    If Not SQLobj.isConnected Then
                        SQLobj = New SQL
                    End If
                    SQLobj.ExecuteSQL(sQuery)
                Next
                ' Dropping any leftover staging table first lets the method start clean if an
                ' earlier run stopped before the rename.
                SQLobj.ExecuteSQL("DROP TABLE IF EXISTS `trafofday_new`;")
                SQLobj.ExecuteSQL("CREATE TABLE `trafofday_new` (`user_name` bigint(18) NOT NULL DEFAULT 0, `day` INT not null DEFAULT 0, `traf_in` float(18,2) UNSIGNED NOT NULL DEFAULT 0, `traf_out` float(18,2) UNSIGNED NOT NULL DEFAULT 0, PRIMARY KEY (`user_name`, `day`)) ENGINE = MyISAM DEFAULT CHARACTER SET=cp1251 COLLATE=cp1251_general_ci CHECKSUM = 0;")
                result = SQLobj.ReadSQLQuery("SELECT * FROM `trafofday`;")
                If Not IsNothing(result) Then
                    Dim MaxUpdatesAtTime As Integer
                    Dim sBQ As New StringBuilder
                    Dim SetOfSQLIns As New List(Of String)
                    For I = 0 To result.Count - 1
                        Dim dt As Date = Date.MinValue
                        ' Rows whose column 1 is not a date are skipped and do not reach the new
                        ' table.
                        If IsDate(result(I)(1)) Then
                            dt = result(I)(1)

                            Dim vls As String() = Split(result(I)(2), " / ") 'Входящий/исходящий трафик скомбинирован в одной записи
                            If Not IsNothing(vls) Then
                                If vls.Length > 1 Then

                                    Dim tIN As String = "0"
                                    Dim tOUT As String = "0"

                                    ' Commas become dots so the SQL parses the numbers, e.g. "1,5
                                    ' / 2,25" gives tIN 1.5 and tOUT 2.25.
                                    tIN = vls(0).Replace(",", ".")
                                    tOUT = vls(1).Replace(",", ".")
                                    ' Column 0 is inserted as the user key, and the day is stored
                                    ' as the Unix time of the row's date.
                                    SetOfSQLIns.Add("INSERT INTO `trafofday_new` VALUES (" & result(I)(0) & ",'" & DateToUNIXtime(dt) &
                                                            "'," & tIN &
                                                            "," & tOUT & ");")
                                End If

                            End If
                        End If
                    Next
                    ' Each batch holds up to MaxUpdatesAtTime + 1 INSERTs. For example, with a
                    ' value of 10 and 25 statements, the batches are 0–10, 11–21 and 22–24.
                    MaxUpdatesAtTime = (MyParams.MAX_QUERY_SIZE \ 3)
                    For I = 0 To SetOfSQLIns.Count - 1
                        Dim idx As Integer = 0
                        For K = 0 To MaxUpdatesAtTime
                            idx = I + K
                            If idx >= SetOfSQLIns.Count Then
                                I = idx
                                Exit For
                            End If
                            sBQ.Append(SetOfSQLIns(idx) + NewLineConst)
                        Next
                        SQLobj.SQL_Status = ""
                        SQLobj.ExecuteSQL(sBQ.ToString())
                        sBQ.Length = 0
                        I = idx
                    Next
                End If
                ' The renames run even when no rows were read. The previous data stays in
                ' trafofday_old.
                SQLobj.ExecuteSQL("RENAME TABLE `trafofday` TO `trafofday_old`;")
                SQLobj.ExecuteSQL("RENAME TABLE `trafofday_new` TO `trafofday`;")
            End If

        Catch ex As Exception
            ErrorToLog(ex)

        End Try
        ' Because this pause is outside the Try, it also happens after a logged failure.
        Threading.Thread.Sleep(999)
    End Sub

    ''' <summary>
    ''' Widens tickets.ticketcomment, creates agent_msgs, changes operation sums to decimal(10,2),
    ''' and makes every moneys cash value with actionid 18 non-positive.
    ''' </summary>
    Private Sub UpdateFrom170(SQLobj As SQL)

        Try
            If Not SQLobj.isConnected Then
                Dim cmd As New Settings.ConnectedTerminalInfo.ActionCommand(Core_Base.Strings(664) + NewLineConst + SQLobj.SQL_Status, Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1, False)
                If Not IsNothing(cmd) Then Parent.CMD_Stack.Add(cmd)
            Else
                Dim sQueries As String() = {"ALTER TABLE `tickets` MODIFY COLUMN `ticketcomment` text NOT NULL AFTER `tickettype`;",
                                            "CREATE TABLE `agent_msgs` (`user_name` tinytext NOT NULL, `user_guid` bigint(18) NOT NULL, `action_time`  datetime NOT NULL DEFAULT '0000-00-01 00:00:00', `msg` longtext NOT NULL, `short_msg` tinytext NOT NULL, `msg_guid` bigint NOT NULL, `isreaded` tinyint(1) NOT NULL) ENGINE = MyISAM DEFAULT CHARACTER SET=cp1251 COLLATE=cp1251_general_ci CHECKSUM = 0 ROW_FORMAT = DYNAMIC DELAY_KEY_WRITE = 0;",
                                            "UPDATE `moneys` SET `cash`=-ABS(`cash`) WHERE `actionid`=18;",
                                            "ALTER TABLE `operations_compay` MODIFY COLUMN `sum` decimal(10,2) NULL DEFAULT 0 AFTER `id`;",
                                            "ALTER TABLE `operations` MODIFY COLUMN `sum` decimal(10,2) NULL DEFAULT 0 AFTER `id`;",
                                            "ALTER TABLE `operations_liqpay` MODIFY COLUMN `sum` decimal(10,2) NULL DEFAULT 0 AFTER `id`;",
                                            "ALTER TABLE `operations_payeer` MODIFY COLUMN `sum` decimal(10,2) NULL DEFAULT 0 AFTER `id`;",
                                            "ALTER TABLE `operations_payplug` MODIFY COLUMN `sum` decimal(10,2) NULL DEFAULT 0 AFTER `id`;"}
                For Each sQuery As String In sQueries
                    If Not SQLobj.isConnected Then
                        SQLobj = New SQL
                    End If
                    SQLobj.ExecuteSQL(sQuery)
                Next

            End If

        Catch ex As Exception
            ErrorToLog(ex)

        End Try
        Threading.Thread.Sleep(999)
    End Sub

    ''' <summary>
    ''' Turns the text columns of tickets and cards into typed columns. Each value that the new type
    ''' could not hold is rewritten before the ALTER that changes that column's type.
    ''' </summary>
    Private Sub UpdateFrom169(SQLobj As SQL)
        Try
            If Not SQLobj.isConnected Then
                Dim cmd As New Settings.ConnectedTerminalInfo.ActionCommand(Core_Base.Strings(664) + NewLineConst + SQLobj.SQL_Status, Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1, False)
                If Not IsNothing(cmd) Then Parent.CMD_Stack.Add(cmd)
            Else
                ' Statement order matters. Empty '0-0-0' dates get NOW(), and NULLs get
                ' '0001-01-01', before the ALTER makes activatedate NOT NULL with that default.
                Dim sQueries As String() = {"UPDATE `cards` set `activatedate`=NOW() WHERE `activatedate`='0-0-0';",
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
                ' Text ticket types map to 0, 1 and 2. For ticketreaded, any value other than
                ' 'True' or 'False' first becomes 0, and then False becomes 0 and True becomes 1.
                For Each sQuery As String In sQueries
                    If Not SQLobj.isConnected Then
                        SQLobj = New SQL
                    End If
                    SQLobj.ExecuteSQL(sQuery)
                Next

                ' Any closedate text that contains a dot is reset to '1-1-1' before closedate
                ' becomes a datetime. A value read twice issues the same UPDATE twice, and the
                ' second one matches nothing.
                Dim result As List(Of Object()) = SQLobj.ReadSQLQuery("SELECT `closedate` FROM `tickets`;")
                Dim reqb As String
                If Not IsNothing(result) Then

                    For Each record As Object() In result
                        reqb = record(0).ToString
                        If reqb.Contains(".") Then
                            SQLobj.ExecuteSQL("UPDATE `tickets` SET `closedate`='1-1-1' WHERE `closedate`='" + EscapeString(reqb) + "';")
                        End If
                    Next
                End If
                ' This second group runs only after the cleanup above. It retypes the tickets
                ' columns, adds filename, and rewrites user_name in moneys and tickets to
                ' stat.shortguid by joining on the login.
                sQueries = {"ALTER TABLE `tickets` MODIFY COLUMN `user_name` bigint(18) NOT NULL FIRST , MODIFY COLUMN `tickettime` datetime NOT NULL DEFAULT '1-1-1' AFTER `user_name`, MODIFY COLUMN `tickettext` text CHARACTER SET cp1251 COLLATE cp1251_general_ci NOT NULL AFTER `tickettime`, MODIFY COLUMN `ticketstatus` tinyint(2) NOT NULL AFTER `tickettext`, MODIFY COLUMN `tickettype` tinyint(2) NOT NULL AFTER `ticketstatus`, MODIFY COLUMN `ticketcomment` tinytext CHARACTER SET cp1251 COLLATE cp1251_general_ci NOT NULL AFTER `tickettype`, MODIFY COLUMN `ticketmaster` tinytext CHARACTER SET cp1251 COLLATE cp1251_general_ci NOT NULL AFTER `ticketcomment`, MODIFY COLUMN `ticketreaded` tinyint(1) NOT NULL AFTER `ticketguid`, MODIFY COLUMN `ticketn` int(11) NOT NULL AFTER `ticketreaded`, MODIFY COLUMN `user_login` tinytext CHARACTER SET cp1251 COLLATE cp1251_general_ci NOT NULL AFTER `ticketn`, MODIFY COLUMN `ticketcreator` text CHARACTER SET cp1251 COLLATE cp1251_general_ci NOT NULL AFTER `user_login`, MODIFY COLUMN `ticketcomment2` text CHARACTER SET cp1251 COLLATE cp1251_general_ci NOT NULL AFTER `ticketcreator`, MODIFY COLUMN `closedate` datetime NOT NULL DEFAULT '1-1-1' AFTER `ticketcomment2`, MODIFY COLUMN `working_address` text CHARACTER SET cp1251 COLLATE cp1251_general_ci NOT NULL AFTER `closedate`;",
                                       "ALTER TABLE `tickets` ADD COLUMN `filename` tinytext NOT NULL AFTER `working_address`;",
                            "UPDATE `tickets` set `closedate`='1-1-1' WHERE `closedate`='0000-00-00 00:00:00';",
                            "ALTER TABLE `trafstat` DROP COLUMN `user_login`;",
                            "UPDATE `moneys`,`stat` SET `moneys`.`user_name`=`stat`.`shortguid` WHERE `stat`.`user_name`=`moneys`.`user_login`;",
                            "UPDATE `tickets`,`stat` SET `tickets`.`user_name`=`stat`.`shortguid` WHERE `stat`.`user_name`=`tickets`.`client_login`;",
                            "CREATE TABLE `addcash2` (`client` bigint(20) NULL DEFAULT NULL, `cash` float(18,2) NULL DEFAULT NULL, `days` float(18,2) NULL DEFAULT NULL, `activator` tinytext CHARACTER SET cp1251 COLLATE cp1251_general_ci NULL, `actcheck` int(11) NULL DEFAULT NULL, `uid` tinytext CHARACTER SET cp1251 COLLATE cp1251_general_ci NULL, `comment` tinytext CHARACTER SET cp1251 COLLATE cp1251_general_ci NULL, `actiondate` datetime NULL DEFAULT NULL) ENGINE = MyISAM DEFAULT CHARACTER SET=cp1251 COLLATE=cp1251_general_ci ROW_FORMAT = COMPACT;",
                            "ALTER TABLE `actionslog` MODIFY COLUMN `dateday` datetime NOT NULL DEFAULT '1-1-1' FIRST;"}
                For Each sQuery As String In sQueries
                    If Not SQLobj.isConnected Then
                        SQLobj = New SQL
                    End If
                    SQLobj.ExecuteSQL(sQuery)
                Next
            End If

        Catch ex As Exception
            ErrorToLog(ex)

        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds cards into cards_new with typed columns: the money type text becomes a number,
    ''' dates are parsed, and decimal commas become dots. The new table is then swapped in, and the
    ''' previous data is kept as cards_old.
    ''' </summary>
    Private Sub UpdateFrom168(SQLobj As SQL)

        Try
            If Not SQLobj.isConnected Then
                Dim cmd As New Settings.ConnectedTerminalInfo.ActionCommand(Core_Base.Strings(664) + NewLineConst + SQLobj.SQL_Status, Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1, False)
                If Not IsNothing(cmd) Then Parent.CMD_Stack.Add(cmd)
            Else
                SQLobj.ExecuteSQL("ALTER TABLE `stat` MODIFY COLUMN `paysize` float(18,2) NULL DEFAULT NULL AFTER `daystopay`;")
                ' Adding series here means cards has a column at index 12 when its rows are read
                ' and copied below.
                SQLobj.ExecuteSQL("ALTER TABLE `cards` ADD COLUMN `series` bigint(20) NULL DEFAULT 0 AFTER `selling_point`;")
                SQLobj.ExecuteSQL("ALTER TABLE `mails` MODIFY COLUMN `mailtext` mediumtext NULL AFTER `mailtime`;")
                SQLobj.ExecuteSQL("alter table mails CONVERT TO CHARACTER SET cp1251 COLLATE cp1251_general_ci;")
                SQLobj.ExecuteSQL("DROP TABLE IF EXISTS `cards_new`;")
                SQLobj.ExecuteSQL("CREATE TABLE `cards_new` (`cardlogin` TEXT(255), `cardpassword` TEXT(255), `cardpar` float(18,2), `activatedate` datetime default NULL, `createdate` datetime default NULL, `moneytype` int(2), `activator` TEXT(255), `params` mediumtext, `cardno` BIGINT(18), `cardpar2` float(18,2), `isenabled` INT(1), `selling_point` bigint(20) NULL DEFAULT 0, `series` bigint(20) DEFAULT 0, unique(cardlogin(255))) ENGINE=MyISAM DEFAULT CHARACTER SET=cp1251 COLLATE=cp1251_general_ci;")
                ' '0-0-0' dates become 2010-01-01 before reading, so they parse as dates during
                ' the copy.
                SQLobj.ExecuteSQL("UPDATE `cards` set `activatedate`='2010-01-01' WHERE `activatedate`='0-0-0';")
                SQLobj.ExecuteSQL("UPDATE `cards` set `createdate`='2010-01-01' WHERE `createdate`='0-0-0';")
                Dim result As List(Of Object()) = SQLobj.ReadSQLQuery("SELECT * FROM `cards`;")
                If Not IsNothing(result) Then
                    Dim SetOfSQLIns As New List(Of String)
                    For I = 0 To result.Count - 1
                        Dim dt As Date = Date.MinValue
                        ' An activatedate of five characters or fewer is treated as missing and
                        ' written as NULL. Longer values have slashes replaced by spaces before
                        ' CDate parses them.
                        If result(I)(3).ToString.Length > 5 Then
                            dt = CDate(result(I)(3).ToString().Replace("/", " "))
                        End If
                        Dim cmode As Integer = 0
                        ' Column 5 maps "days" to 1 and "NEW_CLIENT" to 2; any other value gives
                        ' 0.
                        Select Case CStr(result(I)(5))
                            Case "days"
                                cmode = 1
                            Case "NEW_CLIENT"
                                cmode = 2
                        End Select
                        ' A createdate that is not a date is replaced in the read row with
                        ' 2013-01-01, so the CDate below always succeeds.
                        If Not IsDate(result(I)(4)) Then result(I)(4) = New Date(2013, 1, 1)
                        ' Text fields are escaped, and a Nothing value becomes "" through & "". An
                        ' empty column 9 is written as 0. Columns 8, 10, 11 and 12 go in as they
                        ' were read.
                        SetOfSQLIns.Add("INSERT INTO `cards_new` VALUES ('" & EscapeString(CStr(result(I)(0)) & "") & "','" & EscapeString(CStr(result(I)(1)) & "") & "','" & result(I)(2).ToString.Replace(",", ".") &
                                            "'," & If(dt = Date.MinValue, "NULL", "'" & dt.ToString("yyyy-MM-dd HH:mm:ss") & "'") &
                                            ",'" & CDate(result(I)(4)).ToString("yyyy-MM-dd HH:mm:ss") &
                                            "'," & cmode.ToString &
                                            ",'" & EscapeString(CStr(result(I)(6)) & "") &
                                            "','" & EscapeString(CStr(result(I)(7)) & "") &
                                            "', " & CStr(result(I)(8)) &
                                            "," & If(CStr(result(I)(9)).Length > 0, CStr(result(I)(9)).Replace(",", "."), "0") &
                                            "," & CStr(result(I)(10)) &
                                            "," & CStr(result(I)(11)) & "," & CStr(result(I)(12)) & ");")
                    Next
                    ' Batching works exactly as in UpdateFrom171: up to MaxUpdatesAtTime + 1
                    ' INSERTs run per ExecuteSQL call.
                    Dim MaxUpdatesAtTime As Integer = (MyParams.MAX_QUERY_SIZE \ 3)
                    Dim sBQ As New StringBuilder
                    For I = 0 To SetOfSQLIns.Count - 1
                        Dim idx As Integer = 0
                        For K = 0 To MaxUpdatesAtTime
                            idx = I + K
                            If idx >= SetOfSQLIns.Count Then
                                I = idx
                                Exit For
                            End If
                            sBQ.Append(SetOfSQLIns(idx) + NewLineConst)
                        Next
                        SQLobj.ExecuteSQL(sBQ.ToString())
                        sBQ.Length = 0
                        I = idx
                    Next
                End If
                SQLobj.ExecuteSQL("RENAME TABLE `cards` TO `cards_old`;")
                SQLobj.ExecuteSQL("RENAME TABLE `cards_new` TO `cards`;")
                ' This now targets the swapped-in table.
                SQLobj.ExecuteSQL("UPDATE `cards` set `activatedate`=NOW() WHERE `activatedate`='0-0-0';")
            End If

        Catch ex As Exception
            ErrorToLog(ex)

        End Try
    End Sub

    ''' <summary>
    ''' Adds cards.selling_point, the operations_payplug and sms_templates tables, and
    ''' services.linked_guids, and widens workparams.param_value.
    ''' </summary>
    Private Sub UpdateFrom167(SQLobj As SQL)
        Try
            If Not SQLobj.isConnected Then
                Dim cmd As New Settings.ConnectedTerminalInfo.ActionCommand(Core_Base.Strings(664) + NewLineConst + SQLobj.SQL_Status, Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1, False)
                If Not IsNothing(cmd) Then Parent.CMD_Stack.Add(cmd)
            Else
                SQLobj.ExecuteSQL("ALTER TABLE `cards` ADD COLUMN `selling_point` bigint(20) NULL DEFAULT 0 AFTER `isenabled`;")
                SQLobj.ExecuteSQL("CREATE TABLE `operations_payplug` (`id` int(11) NOT NULL auto_increment, `sum` decimal default 0, `operation_id` varchar(64) default '', `status` TEXT(255), `actiondate` datetime default '2000-01-01 00:00:00', PRIMARY KEY  (`id`)) ENGINE=MyISAM;")
                SQLobj.ExecuteSQL("ALTER TABLE `workparams` MODIFY COLUMN `param_value` text(65025) NULL AFTER `param_name`;")
                SQLobj.ExecuteSQL("ALTER TABLE `services` ADD COLUMN `linked_guids` mediumtext NULL AFTER `one_time_service`;")
                SQLobj.ExecuteSQL("CREATE TABLE `sms_templates` (`id` int UNSIGNED NOT NULL AUTO_INCREMENT,`sms_text` mediumtext NOT NULL, PRIMARY KEY  (`id`)) ENGINE=MyISAM;")
                ' Each in-memory SMS template becomes one escaped INSERT; the auto-increment ids
                ' follow list order.
                For I = 0 To MyParams.SMS_Templates.Count - 1
                    SQLobj.ExecuteSQL("INSERT INTO `sms_templates` (`sms_text`) VALUES('" + EscapeString(MyParams.SMS_Templates.Item(I).Text) + "');")
                Next
            End If

        Catch ex As Exception
            ErrorToLog(ex)

        End Try

    End Sub
    ''' <summary>
    ''' Adds the service, tariff, stat and ticket columns, then writes each cashier's GUID into the
    ''' moneys rows whose value1 begins with string 825, a space, and that cashier's login.
    ''' </summary>
    Private Sub UpdateFrom166(SQLobj As SQL)

        Try
            If Not SQLobj.isConnected Then
                Dim cmd As New Settings.ConnectedTerminalInfo.ActionCommand(Core_Base.Strings(664) + NewLineConst + SQLobj.SQL_Status, Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1, False)
                If Not IsNothing(cmd) Then Parent.CMD_Stack.Add(cmd)
            Else
                SQLobj.ExecuteSQL("ALTER TABLE `services` ADD COLUMN `one_time_service` int(1) NULL AFTER `startcost`;")
                SQLobj.ExecuteSQL("ALTER TABLE `tarifs` ADD COLUMN `reserving_cost` float(18,2) NULL DEFAULT 0 AFTER `turbo_type`, ADD COLUMN `reserving_max_days` int NULL DEFAULT 180 AFTER `reserving_cost`, ADD COLUMN `reserving_min_days` int(30) NULL DEFAULT 30 AFTER `reserving_max_days`;")
                SQLobj.ExecuteSQL("ALTER TABLE `stat` ADD COLUMN `webauth` tinyint(1) NULL DEFAULT 0 AFTER `paytime`;")
                SQLobj.ExecuteSQL("ALTER TABLE `stat` ADD COLUMN `can_reserving` tinyint(1) NULL DEFAULT 0 AFTER `webauth`;")
                SQLobj.ExecuteSQL("ALTER TABLE `tickets` ADD COLUMN `working_address` text NULL AFTER `closedate`;")
                ' LIKE matches by prefix. For logins 'ann' and 'anna', rows of 'anna' also match
                ' 'ann%', so shorter logins run first and the longer login sets the final
                ' actionsubid.
                Dim cashierOrder As Integer() = Enumerable.Range(0, MyParams.CashiersList.Count).OrderBy(Function(k) (MyParams.CashiersList(k).CashierLogin & "").Length).ToArray()
                For Each I As Integer In cashierOrder
                    ' A Nothing login becomes "". Its length is 0, so it sorts first, and its
                    ' pattern matches every row with the prefix until longer logins overwrite
                    ' those rows.
                    SQLobj.ExecuteSQL("UPDATE `moneys` SET `actionsubid`= '" + CStr(MyParams.CashiersList(I).GUID) + "' WHERE value1 LIKE '" + Core_Base.Strings(825) + " " + EscapeString(MyParams.CashiersList(I).CashierLogin & "") + "%';")
                Next
            End If

        Catch ex As Exception
            ErrorToLog(ex)

        End Try


    End Sub
    ''' <summary>
    ''' Creates the mails table, adds user_guid to sms and turbo_type to tarifs, negates positive
    ''' actionid-10 cash values, and gives each moneys row a uid before that column becomes bigint
    ''' NOT NULL.
    ''' </summary>
    Private Sub UpdateFrom165(SQLobj As SQL)
        Try
            If Not SQLobj.isConnected Then
                Dim cmd As New Settings.ConnectedTerminalInfo.ActionCommand(Core_Base.Strings(664) + NewLineConst + SQLobj.SQL_Status, Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1, False)
                If Not IsNothing(cmd) Then Parent.CMD_Stack.Add(cmd)
            Else
                SQLobj.ExecuteSQL("CREATE TABLE mails (`user_name` TEXT(255), `email` TEXT(255), `mailtime` DATETIME, `mailtext` TEXT(255), `srvret` TEXT(255), `user_guid` BIGINT(20)) ENGINE=MyISAM;")
                SQLobj.ExecuteSQL("ALTER TABLE `sms` ADD COLUMN `user_guid` bigint(20) NULL AFTER `srvret`;")
                SQLobj.ExecuteSQL("ALTER TABLE `tarifs` ADD COLUMN `turbo_type` tinytext NULL AFTER `first_free_ip2`;")
                ' The cash > 0 filter means a repeat run does not flip values back.
                SQLobj.ExecuteSQL("UPDATE `moneys` SET `cash`=-`cash` WHERE `cash` > 0 and `actionid`=10;")
                ' RAND() is evaluated for each row, so each row gets its own value in the range 0
                ' to just under 10^15, which fits the bigint(18) set next.
                SQLobj.ExecuteSQL("update `moneys` set uid=rand()*1000000000000000;")
                SQLobj.ExecuteSQL("ALTER TABLE `moneys` MODIFY COLUMN `uid` bigint(18) NOT NULL DEFAULT 0 AFTER `client_login`;")
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try

    End Sub
    ''' <summary>
    ''' Creates login_first and remaps old cashier actionsubid values in moneys using the pairs in
    ''' MyParams.OldCashiers.
    ''' </summary>
    Private Sub UpdateFrom164(SQLobj As SQL)
        Try
            If Not SQLobj.isConnected Then
                Dim cmd As New Settings.ConnectedTerminalInfo.ActionCommand(Core_Base.Strings(664) + NewLineConst + SQLobj.SQL_Status, Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1, False)
                If Not IsNothing(cmd) Then Parent.CMD_Stack.Add(cmd)
                ' Only this method returns early here; the others fall through to the end of the
                ' Try.
                Exit Sub
            Else
                SQLobj.ExecuteSQL("CREATE TABLE `login_first`(`user_id` bigint(18) NOT NULL, PRIMARY KEY (`user_id`)) ENGINE=MyISAM;")
                If Not IsNothing(MyParams.OldCashiers) Then
                    ' Each pair maps the old actionsubid at index 0 to the new one at index 1.
                    ' All pairs apply in one statement, so each row is remapped at most once.
                    Dim sCase As New StringBuilder
                    ' The parameter names come from the current vals count, e.g. pairs (A,B) and
                    ' (C,D) give "WHEN @p0 THEN @p1 WHEN @p2 THEN @p3", IN (@p0,@p2), and vals
                    ' [A,B,C,D].
                    Dim sIn As New StringBuilder
                    Dim vals As New List(Of Object)
                    For Each oldnew In MyParams.OldCashiers
                        sCase.Append(" WHEN @p" & vals.Count & " THEN @p" & (vals.Count + 1))
                        If sIn.Length > 0 Then sIn.Append(",")
                        sIn.Append("@p" & vals.Count)
                        ' & "" turns each element into a string, and Nothing into "".
                        vals.Add(oldnew(0) & "") : vals.Add(oldnew(1) & "")
                    Next
                    ' An empty OldCashiers list leaves sIn empty, so no UPDATE runs rather than
                    ' one with an empty IN list.
                    If sIn.Length > 0 Then
                        SQLobj.ExecuteSQLparams("UPDATE `moneys` SET `actionsubid`=CASE `actionsubid`" + sCase.ToString() + " END WHERE `actionsubid` IN (" + sIn.ToString() + ");", False, vals.ToArray())
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
#End Region
End Class

End Namespace
