' Brings an older database up to the current layout one version step at a time: each UpdateFrom
' method receives the open SQL object and sends its own ALTER, CREATE, UPDATE and DELETE
' statements through ExecuteSQL one after another. Every step first checks isConnected, and when
' the link is down it queues an alert built from Strings(664) and the connection status on
' Parent.CMD_Stack and runs nothing. An exception inside a step skips that step's remaining
' statements and goes to ErrorToLog instead of propagating, so the caller sees no failure. Later
' steps rely on columns and values made by earlier ones: the moneys classification columns created
' in UpdateFrom158 are converted in UpdateFrom163 and remapped in UpdateFrom164 and UpdateFrom166.
' SqlValue escapes every value that is pasted into a quoted SQL literal.
Namespace ZentaLia
Partial Class UpdateDBWorker

#Region "UpdateDB"

    ''' <summary>
    ''' Prepares text for use between single quotes: Nothing yields an empty string and each quote
    ''' is doubled, so O'Neil becomes O''Neil. The two replacements never create each other's
    ''' character, so their order does not change the result.
    ''' </summary>
    Private Function SqlValue(ByVal value As String) As String
        If value Is Nothing Then Return ""
        value = value.Replace("'", "''")
        ' MySQL reads a backslash inside a string literal as an escape, so on that engine it is
        ' doubled as well, and a\b becomes a\\b; the non-MySQL path leaves backslashes alone.
        If MyParams.UseMySQL Then value = value.Replace("\", "\\")
        Return value
    End Function

    ''' <summary>
    ''' Adds the reservation, web-auth and ticket address columns, then stamps each cashier's GUID
    ''' onto the payment rows whose value1 starts with that cashier's label and login.
    ''' </summary>
    Private Sub UpdateFrom166(ByVal SQLobj As SQL)
        Try
            If Not SQLobj.isConnected Then
                Dim alertCmd As New Settings.ConnectedTerminalInfo.ActionCommand(Strings(664) & NewLineConst & SQLobj.SQL_Status, Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1)
                If Not IsNothing(alertCmd) Then Parent.CMD_Stack.Add(alertCmd)
                Exit Sub
            End If
            ' These ALTERs run before the cashier loop, so if one of them throws, the Catch also
            ' skips every remapping UPDATE below.
            SQLobj.ExecuteSQL("ALTER TABLE `services` ADD COLUMN `one_time_service` int(1) NULL AFTER `startcost`;", False)
            SQLobj.ExecuteSQL("ALTER TABLE `tarifs` ADD COLUMN `reserving_cost` float(18,2) NULL DEFAULT 0 AFTER `turbo_type`, ADD COLUMN `reserving_max_days` int NULL DEFAULT 180 AFTER `reserving_cost`, ADD COLUMN `reserving_min_days` int(30) NULL DEFAULT 30 AFTER `reserving_max_days`;", False)
            SQLobj.ExecuteSQL("ALTER TABLE `stat` ADD COLUMN `webauth` tinyint(1) NULL DEFAULT 0 AFTER `paytime`;", False)
            SQLobj.ExecuteSQL("ALTER TABLE `stat` ADD COLUMN `can_reserving` tinyint(1) NULL DEFAULT 0 AFTER `webauth`;", False)
            SQLobj.ExecuteSQL("ALTER TABLE `tickets` ADD COLUMN `working_address` text NULL AFTER `closedate`;", False)
            ' The loop walks list indexes sorted by login length, and & "" turns a Nothing login
            ' into an empty string of length 0. OrderBy is stable, so logins of equal length keep
            ' list order. For logins ann and anna, the ann pass also writes ann's GUID on rows
            ' starting with anna, and the later anna pass then overwrites those rows with anna's
            ' GUID.
            For Each c In Enumerable.Range(0, MyParams.CashiersList.Count).OrderBy(Function(k) (MyParams.CashiersList(k).CashierLogin & "").Length)
                ' Rows are matched by the start of value1, and the login is escaped for quotes
                ' only. A login that is a prefix of another login also matches that cashier's
                ' rows, so shorter logins run first and the longer login sets the final value.
                SQLobj.ExecuteSQL("UPDATE `moneys` SET `actionsubid`= '" & MyParams.CashiersList(c).GUID & "' WHERE value1 LIKE '" & Strings(825) & " " & SqlValue(MyParams.CashiersList(c).CashierLogin) & "%';", False)
            Next
        Catch ex As Exception
            Call ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Creates the mails table, adds user_guid and turbo_type columns, makes subscription charges
    ''' negative and turns moneys.uid into a random bigint.
    ''' </summary>
    Private Sub UpdateFrom165(ByVal SQLobj As SQL)
        Try
            If Not SQLobj.isConnected Then
                Dim alertCmd As New Settings.ConnectedTerminalInfo.ActionCommand(Strings(664) & NewLineConst & SQLobj.SQL_Status, Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1)
                If Not IsNothing(alertCmd) Then Parent.CMD_Stack.Add(alertCmd)
                Exit Sub
            End If
            SQLobj.ExecuteSQL("CREATE TABLE mails (`user_name` TEXT(255), `email` TEXT(255), `mailtime` DATETIME, `mailtext` TEXT(255), `srvret` TEXT(255), `user_guid` BIGINT(20)) ENGINE=MyISAM;", False)
            SQLobj.ExecuteSQL("ALTER TABLE `sms` ADD COLUMN `user_guid` bigint(20) NULL AFTER `srvret`;", False)
            SQLobj.ExecuteSQL("ALTER TABLE `tarifs` ADD COLUMN `turbo_type` tinytext NULL AFTER `first_free_ip2`;", False)
            ' Only rows with actionid 10, the subscription-charge class set in UpdateFrom158, are
            ' touched, and only while cash is positive. A charge of 150.00 becomes -150.00, and a
            ' second run leaves it unchanged because it is no longer above zero.
            SQLobj.ExecuteSQL("UPDATE `moneys` SET `cash`=-`cash` WHERE `cash` > 0 and `actionid`=10;", False)
            ' Every row gets its own rand() value, scaled to a number from 0 up to 10^15. This
            ' replaces the md5 text written in UpdateFrom154, so the following MODIFY to bigint
            ' converts numeric text.
            SQLobj.ExecuteSQL("update `moneys` set uid=rand()*1000000000000000;", False)
            SQLobj.ExecuteSQL("ALTER TABLE `moneys` MODIFY COLUMN `uid` bigint(18) NOT NULL DEFAULT 0 AFTER `client_login`;", False)
        Catch ex As Exception
            Call ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Creates the login_first table, then moves moneys.actionsubid from old cashier ids to new
    ''' ones in a single parameterised statement built from MyParams.OldCashiers.
    ''' </summary>
    Private Sub UpdateFrom164(ByVal SQLobj As SQL)
        Try
            If Not SQLobj.isConnected Then
                Dim alertCmd As New Settings.ConnectedTerminalInfo.ActionCommand(Strings(664) & NewLineConst & SQLobj.SQL_Status, Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1)
                If Not IsNothing(alertCmd) Then Parent.CMD_Stack.Add(alertCmd)
            Else
                SQLobj.ExecuteSQL("CREATE TABLE `login_first`(`user_id` bigint(18) NOT NULL, PRIMARY KEY (`user_id`)) ENGINE=MyISAM;", False)
                If Not IsNothing(MyParams.OldCashiers) Then
                    ' Each OldCashiers row maps an old id in column 0 to a new one in column 1.
                    ' All rows apply in one statement, so each payment is remapped at most once.
                    ' Nothing is remapped when the list is Nothing.
                    Dim sCase As New System.Text.StringBuilder
                    Dim sIn As New System.Text.StringBuilder
                    Dim vals As New List(Of Object)
                    For Each Row In MyParams.OldCashiers
                        ' Placeholder numbers come from vals.Count before the two values are
                        ' added, so the old id of a row always gets the even index and the new id
                        ' the odd one. For rows (5,a) and (7,b) this builds WHEN @p0 THEN @p1 WHEN
                        ' @p2 THEN @p3, the list @p0,@p2 and the values 5,a,7,b.
                        sCase.Append(" WHEN @p" & vals.Count & " THEN @p" & (vals.Count + 1))
                        If sIn.Length > 0 Then sIn.Append(",")
                        sIn.Append("@p" & vals.Count)
                        ' Both ids are sent as strings, and & "" turns a Nothing cell into an
                        ' empty string.
                        vals.Add(Row(0) & "") : vals.Add(Row(1) & "")
                    Next
                    ' With no rows the IN list would be empty, so the statement is not sent at
                    ' all.
                    If sIn.Length > 0 Then
                        ' The CASE has no ELSE, so a row that matched no WHEN would be set to
                        ' NULL. The IN filter restricts the update to the old ids, leaving all
                        ' other rows unchanged.
                        SQLobj.ExecuteSQLparams("UPDATE `moneys` SET `actionsubid`=CASE `actionsubid`" & sCase.ToString & " END WHERE `actionsubid` IN (" & sIn.ToString & ");", False, vals.ToArray)
                    End If
                End If
            End If
        Catch ex As Exception
            Call ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Turns the moneys columns user_name, basevalue, actball and cash into numeric types, and then
    ''' rewrites card tariff references from OldTarifGuids.
    ''' </summary>
    Private Sub UpdateFrom163(ByVal SQLobj As SQL)
        Try
            If Not SQLobj.isConnected Then
                Dim alertCmd As New Settings.ConnectedTerminalInfo.ActionCommand(Strings(664) & NewLineConst & SQLobj.SQL_Status, Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1)
                If Not IsNothing(alertCmd) Then Parent.CMD_Stack.Add(alertCmd)
            Else
                SQLobj.ExecuteSQL("ALTER TABLE `moneys` MODIFY COLUMN `user_name` bigint(18) FIRST;", True)
                WinDoEvents()
                ' Each text column has its decimal commas replaced before it is retyped, so 12,50
                ' becomes 12.50 and the following float conversion reads the whole value. The
                ' conversion has to run after this replace.
                SQLobj.ExecuteSQL("UPDATE `moneys` SET `basevalue`=replace(`basevalue`,',','.');", True)
                WinDoEvents()
                SQLobj.ExecuteSQL("ALTER TABLE `moneys` MODIFY COLUMN `basevalue` float(18,2) NOT NULL AFTER `corrected`;", False)
                WinDoEvents()
                SQLobj.ExecuteSQL("UPDATE `moneys` SET `actball`=replace(`actball`,',','.');", False)
                WinDoEvents()
                SQLobj.ExecuteSQL("ALTER TABLE `moneys` MODIFY COLUMN `actball` float(18,2) NOT NULL AFTER `value1`;", False)
                WinDoEvents()
                SQLobj.ExecuteSQL("UPDATE `moneys` SET `cash`=replace(`cash`,',','.');", False)
                WinDoEvents()
                SQLobj.ExecuteSQL("ALTER TABLE `moneys` MODIFY COLUMN `cash` float(18,2) NOT NULL AFTER `moneytime`;", False)
                ' Each OldTarifGuids row maps an old params value in column 0 to a new one in
                ' column 1, and each pair runs as its own UPDATE in list order. With rows (A,B)
                ' then (B,C), a card holding A ends up holding C. A Nothing list skips the remap.
                If Not IsNothing(OldTarifGuids) Then
                    For Each Row In OldTarifGuids
                        SQLobj.ExecuteSQL("UPDATE `cards` SET `params`='" & SqlValue(Row(1)) & "' WHERE `params`='" & SqlValue(Row(0)) & "';", False)
                    Next
                End If
            End If
        Catch ex As Exception
            Call ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Empties six tables, then retypes their key columns and adds primary keys, and finally
    ''' repeats the card tariff remap from OldTarifGuids.
    ''' </summary>
    Private Sub UpdateFrom162(ByVal SQLobj As SQL)
        Try
            If Not SQLobj.isConnected Then
                Dim alertCmd As New Settings.ConnectedTerminalInfo.ActionCommand(Strings(664) & NewLineConst & SQLobj.SQL_Status, Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1)
                If Not IsNothing(alertCmd) Then Parent.CMD_Stack.Add(alertCmd)
            Else
                WinDoEvents()
                ' The tables are emptied before the NOT NULL and PRIMARY KEY changes below, so
                ' rows already stored cannot make those changes fail with duplicate or null keys.
                SQLobj.ExecuteSQL("DELETE FROM `workparams`;", False)
                SQLobj.ExecuteSQL("DELETE FROM `allstat`;", False)
                SQLobj.ExecuteSQL("DELETE FROM `stat`;", False)
                SQLobj.ExecuteSQL("DELETE FROM `groups`;", False)
                SQLobj.ExecuteSQL("DELETE FROM `services`;", False)
                SQLobj.ExecuteSQL("DELETE FROM `tarifs`;", False)
                ' trafofday is not emptied, so its existing rows must already be unique per
                ' (user_name, day) pair for the composite key to be added.
                SQLobj.ExecuteSQL("ALTER TABLE `trafofday` MODIFY COLUMN `user_name` bigint(18), MODIFY COLUMN `day` datetime NOT NULL AFTER `user_name`, MODIFY COLUMN `traf` tinytext NOT NULL AFTER `day`, ADD PRIMARY KEY (`user_name`, `day`);", False)
                SQLobj.ExecuteSQL("ALTER TABLE `stat` MODIFY COLUMN `shortguid`  bigint(18) NOT NULL AFTER `contract`, ADD PRIMARY KEY (`shortguid`);", False)
                SQLobj.ExecuteSQL("ALTER TABLE `groups` MODIFY COLUMN `group_guid` bigint(18) NOT NULL AFTER `group_name`, ADD PRIMARY KEY (`group_guid`);", False)
                SQLobj.ExecuteSQL("ALTER TABLE `tarifs` MODIFY COLUMN `tarif_guid` bigint(18) NOT NULL DEFAULT 0 AFTER `tarifdescr`, ADD PRIMARY KEY (`tarif_guid`);", False)
                SQLobj.ExecuteSQL("ALTER TABLE `services` MODIFY COLUMN `guid`  bigint NOT NULL AFTER `service_name`, MODIFY COLUMN `paysize`  float(11,2) NOT NULL DEFAULT 0 AFTER `guid`, MODIFY COLUMN `startcost`  float(11,2) NOT NULL DEFAULT 0 AFTER `isvisible`, ADD PRIMARY KEY (`guid`);", False)
                SQLobj.ExecuteSQL("ALTER TABLE `workparams` MODIFY COLUMN `param_name` VARCHAR(255) NOT NULL FIRST, ADD PRIMARY KEY (`param_name`);", False)
                SQLobj.ExecuteSQL("ALTER TABLE `allstat` MODIFY COLUMN `cashier` varchar(255) NOT NULL AFTER `debt`, ADD PRIMARY KEY (`cashier`);", False)
                SQLobj.ExecuteSQL("ALTER TABLE `operations_liqpay` MODIFY COLUMN `operation_id` varchar(64) DEFAULT '' AFTER `sum`;", False)
                If Not IsNothing(OldTarifGuids) Then
                    For Each Row In OldTarifGuids
                        SQLobj.ExecuteSQL("UPDATE `cards` SET `params`='" & SqlValue(Row(1)) & "' WHERE `params`='" & SqlValue(Row(0)) & "';", False)
                    Next
                End If
            End If
        Catch ex As Exception
            Call ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Creates the news table and its extra columns, swaps login text for the user's shortguid in
    ''' moneys and tickets, and adds the stat reservation and paytime columns.
    ''' </summary>
    Private Sub UpdateFrom161(ByVal SQLobj As SQL)
        Try
            If Not SQLobj.isConnected Then
                Dim alertCmd As New Settings.ConnectedTerminalInfo.ActionCommand(Strings(664) & NewLineConst & SQLobj.SQL_Status, Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1)
                If Not IsNothing(alertCmd) Then Parent.CMD_Stack.Add(alertCmd)
            Else
                SQLobj.ExecuteSQL("CREATE TABLE `news` (`id`  int(11) NOT NULL AUTO_INCREMENT, `actiondate` datetime NOT NULL DEFAULT '2010-01-01 00:00:00', `newsheader` text NOT NULL, `newstext` text(8388352) NOT NULL, PRIMARY KEY (`id`)) AUTO_INCREMENT = 1;", False)
                SQLobj.ExecuteSQL("ALTER TABLE `news` ADD `planetext` TINYTEXT;", False)
                SQLobj.ExecuteSQL("ALTER TABLE `news` ADD `filename` TINYTEXT;", False)
                SQLobj.ExecuteSQL("ALTER TABLE `news` ADD `isvisible` TINYINT NOT NULL DEFAULT 1;", False)
                SQLobj.ExecuteSQL("ALTER TABLE `news` ADD `linkedobjects` TEXT(65536) NOT NULL;", False)
                ' This multi-table UPDATE joins on the stored login. A moneys or tickets row whose
                ' login has no matching stat.user_name keeps its old user_name.
                SQLobj.ExecuteSQL("UPDATE `moneys`,`stat` SET `moneys`.`user_name`=`stat`.`shortguid` WHERE `stat`.`user_name`=`moneys`.`client_login`;", False)
                SQLobj.ExecuteSQL("UPDATE `tickets`,`stat` SET `tickets`.`user_name`=`stat`.`shortguid` WHERE `stat`.`user_name`=`tickets`.`user_login`;", False)
                SQLobj.ExecuteSQL("ALTER TABLE `stat` ADD `reserving` TINYINT;", False)
                SQLobj.ExecuteSQL("ALTER TABLE `stat` ADD `reservingnext` TINYINT;", False)
                SQLobj.ExecuteSQL("ALTER TABLE `stat` ADD `paytime` text;", False)
            End If
        Catch ex As Exception
            Call ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Creates the operations_compay table for Compay payment records.
    ''' </summary>
    Private Sub UpdateFrom160(ByVal SQLobj As SQL)
        Try
            If Not SQLobj.isConnected Then
                Dim alertCmd As New Settings.ConnectedTerminalInfo.ActionCommand(Strings(664) & NewLineConst & SQLobj.SQL_Status, Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1)
                If Not IsNothing(alertCmd) Then Parent.CMD_Stack.Add(alertCmd)
            Else
                SQLobj.ExecuteSQL("CREATE TABLE `operations_compay` (`id`  int(11) NOT NULL AUTO_INCREMENT, `sum` decimal DEFAULT 0, `operation_id` varchar(64) DEFAULT '', `status` TEXT, `actiondate` datetime DEFAULT '2000-01-01 00:00:00', PRIMARY KEY (`id`));", False)
            End If
        Catch ex As Exception
            Call ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Adds classification columns to moneys and fills them by matching text fragments in value1.
    ''' The UPDATEs run in order, so a row matching several patterns keeps the last one applied: a
    ''' row matching both the 10 pattern and the 12 service-fee pattern ends up with 12.
    ''' </summary>
    Private Sub UpdateFrom158(ByVal SQLobj As SQL)
        Try
            If Not SQLobj.isConnected Then
                Dim alertCmd As New Settings.ConnectedTerminalInfo.ActionCommand(Strings(664) & NewLineConst & SQLobj.SQL_Status, Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1)
                If Not IsNothing(alertCmd) Then Parent.CMD_Stack.Add(alertCmd)
            Else
                SQLobj.ExecuteSQL("ALTER TABLE moneys ADD `actionid` INT , ADD `actionsubid` TEXT, ADD `corrected` INT, ADD `basevalue` TEXT, ADD `actionsubsubid` TEXT, ADD `moneytype` INT", False)
                WinDoEvents()
                SQLobj.ExecuteSQL("UPDATE moneys SET actionid = 0 WHERE value1 LIKE '%из MikroBILL%';", False)
                WinDoEvents()
                ' For cashier rows, actionsubid first receives value1 with the prefix removed,
                ' which is the login. The loop below then replaces it with the GUID when value1
                ' equals the prefix plus a listed login exactly, so logins not in CashiersList
                ' keep the login text.
                SQLobj.ExecuteSQL("UPDATE moneys SET actionid=1, actionsubid=REPLACE(moneys.value1,'Кассир ','') WHERE value1 LIKE '%Кассир %';", False)
                For Each cashier In MyParams.CashiersList
                    WinDoEvents()
                    SQLobj.ExecuteSQL("UPDATE moneys SET actionsubid = '" & cashier.GUID & "' WHERE actionid=1 and value1 = 'Кассир " & SqlValue(cashier.CashierLogin) & "';", False)
                Next
                WinDoEvents()
                ' For card rows, actionsubid receives value1 with the card prefix removed. The
                ' double space in the pattern has to match the stored text for a row to be
                ' classified here.
                SQLobj.ExecuteSQL("UPDATE moneys SET actionid = 2, actionsubid = REPLACE(moneys.value1,'Карта  №', '') WHERE value1 LIKE '%Карта  №%';", False)
                WinDoEvents()
                ' Payment-service rows share actionid 3, and actionsubid tells the services apart
                ' with the codes 0 to 3.
                SQLobj.ExecuteSQL("UPDATE moneys SET actionid=3, actionsubid='0' WHERE ((value1 LIKE '%Visa / MasterCard%') or (value1 LIKE '%LiqPay%')); ", False)
                WinDoEvents()
                SQLobj.ExecuteSQL("UPDATE moneys SET actionid=3, actionsubid='1' WHERE value1 LIKE '%Payeer%'; ", False)
                WinDoEvents()
                SQLobj.ExecuteSQL("UPDATE moneys SET actionid=3, actionsubid='2' WHERE value1 LIKE '%Compay%';", False)
                WinDoEvents()
                SQLobj.ExecuteSQL("UPDATE moneys SET actionid=3, actionsubid='3' WHERE value1 LIKE '%Onpay%';", False)
                WinDoEvents()
                SQLobj.ExecuteSQL("UPDATE moneys SET actionid=4 WHERE value1 LIKE '%Зачисление стартовго баланса%';", False)
                WinDoEvents()
                SQLobj.ExecuteSQL("UPDATE moneys SET actionid=5 WHERE value1 LIKE '%Получен денежный перевод от %';", False)
                WinDoEvents()

                SQLobj.ExecuteSQL("UPDATE moneys SET actionid=7 WHERE value1 LIKE '%Бонус (%';", False)
                WinDoEvents()
                SQLobj.ExecuteSQL("UPDATE `moneys` SET `actionid` = 10 WHERE `value1` LIKE '%Абон%' and `value1` LIKE '%плат%'; ", False)
                WinDoEvents()
                SQLobj.ExecuteSQL("UPDATE moneys SET actionid=11 WHERE value1 LIKE '%Плата за аренду порта%';", False)
                WinDoEvents()
                SQLobj.ExecuteSQL("UPDATE moneys SET actionid=12 WHERE value1 LIKE '%Абон. плата за пользование сервисом%'; ", False)
                WinDoEvents()
                SQLobj.ExecuteSQL("UPDATE moneys SET actionid=12 WHERE value1 LIKE '%Смена тарифа c %'; ", False)
                WinDoEvents()
                SQLobj.ExecuteSQL("UPDATE moneys SET actionid=14 WHERE value1 LIKE '%Активирован режим ускорения!%';", False)
                WinDoEvents()
                SQLobj.ExecuteSQL("UPDATE moneys SET actionid=15 WHERE value1 LIKE '%Плата за использование обещанного платежа%';", False)
                WinDoEvents()
                SQLobj.ExecuteSQL("UPDATE moneys SET actionid=8 WHERE value1 LIKE '%Активирован обещанный платёж%';", False)
                WinDoEvents()
                SQLobj.ExecuteSQL("UPDATE moneys SET actionid=17 WHERE value1 LIKE '%Денежный перевод для %'", False)
                WinDoEvents()
                SQLobj.ExecuteSQL("UPDATE moneys SET actionid=20, actionsubid='0' WHERE value1 = 'Корректировка баланса (Script)'; ", False)
                WinDoEvents()
                SQLobj.ExecuteSQL("UPDATE moneys SET actionid=6 WHERE value1 = 'Пополнение баланса (Script)'; ", False)
                WinDoEvents()
                SQLobj.ExecuteSQL("UPDATE moneys SET actionid=21, actionsubid='0' WHERE value1 = 'Обнуление перед пополнением'; ", False)
                WinDoEvents()
                ' Only an exact value1 of that word gives moneytype 1. A row whose value1 is NULL
                ' matches neither this statement nor the <> below, so its moneytype stays NULL.
                SQLobj.ExecuteSQL("UPDATE moneys SET moneytype=1 WHERE value1 = 'Дней'; ", False)
                WinDoEvents()
                SQLobj.ExecuteSQL("UPDATE moneys SET moneytype=0 WHERE value1 <> 'Дней'; ", False)
                WinDoEvents()

                ' This runs after the pattern updates, so 99 goes only to rows that none of them
                ' classified. actionsubid and actionsubsubid are TEXT columns, so they store the
                ' text 99.
                SQLobj.ExecuteSQL("update moneys set actionid=99 where isnull(actionid);", False)
                WinDoEvents()
                SQLobj.ExecuteSQL("update moneys set actionsubid=99 where isnull(actionsubid);", False)
                WinDoEvents()
                SQLobj.ExecuteSQL("update moneys set actionsubsubid=99 where isnull(actionsubsubid);", False)
                WinDoEvents()

                ' These two updates come after the 99 fill, so they also reclassify matching rows
                ' that had just been set to 99.
                SQLobj.ExecuteSQL("UPDATE moneys SET actionid=15 WHERE value1 LIKE '%Отмена обещанного платежа и оплаты за него!%';", False)
                WinDoEvents()
                SQLobj.ExecuteSQL("UPDATE moneys SET actionid=16 WHERE value1 LIKE '%Обещанный платёж окончен!%';", False)
                WinDoEvents()
                ' Creates operations_liqpay with the same column layout later used for
                ' operations_compay.
                SQLobj.ExecuteSQL("CREATE TABLE `operations_liqpay` " & _
                                  "(`id` int(11) NOT NULL auto_increment, " & _
                                  "`sum` decimal default 0, " & _
                                  "`operation_id` varchar(64) default '', " & _
                                  "`status` TEXT default '', " & _
                                  "`actiondate` datetime default NULL, " & _
                                  "PRIMARY KEY  (`id`));", False)
                WinDoEvents()
                ' Deletes every row whose user_name is not made only of digits, so rows still
                ' holding a login are removed. A NULL user_name makes the REGEXP test NULL, so
                ' those rows are kept.
                SQLobj.ExecuteSQL("DELETE from moneys WHERE user_name NOT REGEXP '^[0-9]+$';", False)
            End If
        Catch ex As Exception
            Call ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Creates the operations_payeer table, whose operation_id is limited to 20 characters.
    ''' </summary>
    Private Sub UpdateFrom155(ByVal SQLobj As SQL)
        Try
            If Not SQLobj.isConnected Then
                Dim alertCmd As New Settings.ConnectedTerminalInfo.ActionCommand(Strings(664) & NewLineConst & SQLobj.SQL_Status, Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1)
                If Not IsNothing(alertCmd) Then Parent.CMD_Stack.Add(alertCmd)
            Else
                SQLobj.ExecuteSQL("CREATE TABLE `operations_payeer` " & _
                                  "(`id` int(11) NOT NULL auto_increment, " & _
                                  "`sum` decimal default 0, " & _
                                  "`operation_id` varchar(20) default '', " & _
                                  "`status` TEXT default '', " & _
                                  "`actiondate` datetime default NULL, " & _
                                  "PRIMARY KEY  (`id`))", False)
            End If
        Catch ex As Exception
            Call ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Adds startcost, uid and the operations table, using MySQL syntax or the other engine's
    ''' syntax depending on MyParams.UseMySQL, and sets isenabled to 1 on cards where it is still
    ''' NULL.
    ''' </summary>
    Private Sub UpdateFrom154(ByVal SQLobj As SQL)
        Try
            If Not SQLobj.isConnected Then
                Dim alertCmd As New Settings.ConnectedTerminalInfo.ActionCommand(Strings(664) & NewLineConst & SQLobj.SQL_Status, Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1)
                If Not IsNothing(alertCmd) Then Parent.CMD_Stack.Add(alertCmd)
            Else
                SQLobj.ExecuteSQL("ALTER TABLE services ADD `startcost` INT", False)
                ' The (255) length is appended only on the non-MySQL path, and MySQL gets a plain
                ' TEXT column.
                SQLobj.ExecuteSQL("ALTER TABLE moneys ADD `uid` TEXT" & If(MyParams.UseMySQL, "", "(255)"), False)
                If MyParams.UseMySQL Then
                    ' rand() runs once per row, so each row gets the md5 hex text of its own
                    ' number from 100000 up to 110000.
                    SQLobj.ExecuteSQL("update moneys set uid = md5(100000 + rand()*10000)", False)
                    SQLobj.ExecuteSQL("ALTER TABLE stat MODIFY otherinfo TEXT(65500);", False)
                Else
                    ' Rnd is given a row-dependent argument, and appending 'x' keeps its length at
                    ' least 1, so it stays positive even when value1 is empty.
                    SQLobj.ExecuteSQL("update moneys set uid = 100000 + rnd(len(value1 & 'x'))*10000", False)
                End If
                SQLobj.ExecuteSQL("UPDATE cards set isenabled = 1 WHERE isenabled is NULL", False)
                If MyParams.UseMySQL Then
                    ' Both branches create the same operations columns; the MySQL one uses
                    ' auto_increment and utf8, and the other uses COUNTER and REAL.
                    SQLobj.ExecuteSQL("CREATE TABLE `operations` (`id` int(11) NOT NULL auto_increment, `sum` decimal default NULL, `user_id` varchar(20) default NULL, `status` int(11) default 0, `type` varchar(64) default NULL, `comment` varchar(255) default NULL, `description` varchar(255) default NULL, `date` datetime default NULL, PRIMARY KEY  (`id`)) DEFAULT CHARSET=utf8;", False)
                Else
                    SQLobj.ExecuteSQL("CREATE TABLE `operations` (`id` COUNTER, `sum` REAL, `user_id` varchar(20), `status` int default 0, `type` varchar(64), `comment` varchar(255), `description` varchar(255), `date` datetime);", False)
                End If
            End If
        Catch ex As Exception
            Call ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Adds and enables the isenabled flag on cards, replaces logins in trafofday with ShortGUIDs
    ''' and tariff names in cards.params with tariff GUIDs, then creates the services table.
    ''' </summary>
    Private Sub UpdateFrom153(ByVal SQLobj As SQL)
        Try
            If Not SQLobj.isConnected Then
                Dim alertCmd As New Settings.ConnectedTerminalInfo.ActionCommand(Strings(664) & NewLineConst & SQLobj.SQL_Status, Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1)
                If Not IsNothing(alertCmd) Then Parent.CMD_Stack.Add(alertCmd)
            Else
                SQLobj.ExecuteSQL("ALTER TABLE cards ADD `isenabled` INT", False)
                SQLobj.ExecuteSQL(" UPDATE cards set isenabled = 1;", False)
                Dim i As Integer
                ' One UPDATE runs per loaded user, so UsersArray must already be filled; an empty
                ' array leaves trafofday unchanged. The tariff loop below relies on
                ' MyParams.Tarifs in the same way.
                For i = 0 To UsersArray.Count - 1
                    SQLobj.ExecuteSQL("UPDATE trafofday SET user_name = '" & UsersArray(i).Autorize.ShortGUID & "' WHERE user_name = '" & SqlValue(UsersArray(i).Autorize.Login) & "';", False)
                    WinDoEvents()
                Next
                For i = 0 To MyParams.Tarifs.Count - 1
                    SQLobj.ExecuteSQL("UPDATE cards SET params = '" & MyParams.Tarifs(i).GUID & "' WHERE params = '" & SqlValue(MyParams.Tarifs(i).Name) & "';", False)
                    WinDoEvents()
                Next
                ' The unique constraint on service_name is a table-level clause on MySQL and a
                ' column-level keyword on the other engine, which is why the closing text also
                ' differs.
                SQLobj.ExecuteSQL("CREATE TABLE services (`service_name` " & If(MyParams.UseMySQL, "VARCHAR(255)", "VARCHAR(255) UNIQUE") & ", `guid` TEXT(50), `paysize` INT, `payafterday` INT, `period` INT, `isvisible` INT" & If(MyParams.UseMySQL, ", UNIQUE (`service_name`))", ")"), False)
            End If
        Catch ex As Exception
            Call ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
#End Region


End Class
End Namespace
