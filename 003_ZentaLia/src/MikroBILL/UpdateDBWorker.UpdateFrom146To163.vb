' Brings a stored database schema forward one step at a time, with each private UpdateFromNNN
' method holding the statements for one step and all of them sharing one shape. Before touching
' the database a method checks SQLobj.isConnected. If the check fails, it builds an alert
' ActionCommand from entry 664 of Strings plus SQL_Status, queues it on Parent.CMD_Stack and
' returns. Otherwise its statements run in order through ExecuteSQL, and any exception is caught
' and passed to ErrorToLog. Several steps read shared class state (MyParams, UsersArray,
' OldTarifGuids) and pick SQL text by MyParams.UseMySQL; UpdateFrom146 does nothing at all unless
' that flag is set.
Namespace ZentaLia
Partial Friend Class UpdateDBWorker

    ''' <summary>
    ''' Turns the text money columns of moneys into float(18,2) and rewrites card tariff references.
    ''' Each column is cleaned in place before its type changes, so each UPDATE must stay ahead of
    ''' its matching ALTER.
    ''' </summary>
    Private Sub UpdateFrom163(ByVal SQLobj As SQL)
        Try
            Dim ErrCom As Settings.ConnectedTerminalInfo.ActionCommand

            If Not SQLobj.isConnected Then
                ErrCom = New Settings.ConnectedTerminalInfo.ActionCommand(Strings.Item(664) + NewLineConst + SQLobj.SQL_Status, Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1, False)
                ' A freshly constructed object is never Nothing, so this test always passes: both
                ' statements after the colon belong to the single-line Then, so the alert is
                ' queued and Exit Sub runs.
                If Not IsNothing(ErrCom) Then Parent.CMD_Stack.Add(ErrCom) : Exit Sub
            End If

            ' user_name becomes bigint(18) and moves to the first column position.
            SQLobj.ExecuteSQL("ALTER TABLE `moneys` MODIFY COLUMN `user_name` bigint(18) FIRST;", True)
            ' Decimal commas become dots first, so a stored text such as 12,50 is read as 12.50 by
            ' the float conversion on the next line rather than stopping at the comma.
            SQLobj.ExecuteSQL("UPDATE `moneys` SET `basevalue`=replace(`basevalue`,',','.');", True)
            SQLobj.ExecuteSQL("ALTER TABLE `moneys` MODIFY COLUMN `basevalue` float(18,2) NOT NULL AFTER `corrected`;", False)
            ' The same clean-then-convert pair follows for actball and then for cash; the AFTER
            ' clauses also reorder the columns.
            SQLobj.ExecuteSQL("UPDATE `moneys` SET `actball`=replace(`actball`,',','.');", False)
            SQLobj.ExecuteSQL("ALTER TABLE `moneys` MODIFY COLUMN `actball` float(18,2) NOT NULL AFTER `value1`;", False)
            SQLobj.ExecuteSQL("UPDATE `moneys` SET `cash`=replace(`cash`,',','.');", False)
            SQLobj.ExecuteSQL("ALTER TABLE `moneys` MODIFY COLUMN `cash` float(18,2) NOT NULL AFTER `moneytime`;", False)

            ' Each element of OldTarifGuids is a pair: element 0 is the value to find in
            ' cards.params and element 1 is its replacement. Nothing happens when the list is
            ' Nothing.
            If Not IsNothing(OldTarifGuids) Then
                For Each tS As String() In OldTarifGuids
                    ' If(x, "") turns a Nothing element into an empty string, and Replace doubles
                    ' single quotes so the text stays one SQL literal; the pair (a'b, 7) yields
                    ' SET params='7' WHERE params='a''b'.
                    SQLobj.ExecuteSQL("UPDATE `cards` SET `params`='" & If(tS(1), "").Replace("'", "''") & "' WHERE `params`='" & If(tS(0), "").Replace("'", "''") & "';", False)
                Next
            End If

        Catch ex As Exception
            ' An exception thrown anywhere above skips the remaining statements of this step and
            ' is handed to ErrorToLog.
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Empties six tables, gives them and trafofday fixed-type key columns with primary keys, then
    ''' remaps card tariff values the same way UpdateFrom163 does.
    ''' </summary>
    Private Sub UpdateFrom162(ByVal SQLobj As SQL)
        Try
            Dim ErrCom As Settings.ConnectedTerminalInfo.ActionCommand

            If Not SQLobj.isConnected Then
                ErrCom = New Settings.ConnectedTerminalInfo.ActionCommand(Strings.Item(664) + NewLineConst + SQLobj.SQL_Status, Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1, False)
                If Not IsNothing(ErrCom) Then Parent.CMD_Stack.Add(ErrCom) : Exit Sub
            End If

            ' The rows of these six tables are not kept, and emptying them first means the ADD
            ' PRIMARY KEY clauses below meet no duplicate or NULL key values already stored there.
            SQLobj.ExecuteSQL("DELETE FROM `workparams`;", False)
            SQLobj.ExecuteSQL("DELETE FROM `allstat`;", False)
            SQLobj.ExecuteSQL("DELETE FROM `stat`;", False)
            SQLobj.ExecuteSQL("DELETE FROM `groups`;", False)
            SQLobj.ExecuteSQL("DELETE FROM `services`;", False)
            SQLobj.ExecuteSQL("DELETE FROM `tarifs`;", False)

            ' Column type, column order and the composite key (user_name, day) change together in
            ' one ALTER statement.
            SQLobj.ExecuteSQL("ALTER TABLE `trafofday` MODIFY COLUMN `user_name` bigint(18), MODIFY COLUMN `day` datetime NOT NULL AFTER `user_name`, MODIFY COLUMN `traf` tinytext NOT NULL AFTER `day`, ADD PRIMARY KEY (`user_name`, `day`);", False)
            SQLobj.ExecuteSQL("ALTER TABLE `stat` MODIFY COLUMN `shortguid`  bigint(18) NOT NULL AFTER `contract`, ADD PRIMARY KEY (`shortguid`);", False)
            SQLobj.ExecuteSQL("ALTER TABLE `groups` MODIFY COLUMN `group_guid` bigint(18) NOT NULL AFTER `group_name`, ADD PRIMARY KEY (`group_guid`);", False)
            SQLobj.ExecuteSQL("ALTER TABLE `tarifs` MODIFY COLUMN `tarif_guid` bigint(18) NOT NULL DEFAULT 0 AFTER `tarifdescr`, ADD PRIMARY KEY (`tarif_guid`);", False)
            ' services gets float(11,2) money columns with DEFAULT 0 and guid as its primary key.
            SQLobj.ExecuteSQL("ALTER TABLE `services` MODIFY COLUMN `guid`  bigint NOT NULL AFTER `service_name`, MODIFY COLUMN `paysize`  float(11,2) NOT NULL DEFAULT 0 AFTER `guid`, MODIFY COLUMN `startcost`  float(11,2) NOT NULL DEFAULT 0 AFTER `isvisible`, ADD PRIMARY KEY (`guid`);", False)
            SQLobj.ExecuteSQL("ALTER TABLE `workparams` MODIFY COLUMN `param_name` VARCHAR(255) NOT NULL FIRST, ADD PRIMARY KEY (`param_name`);", False)
            SQLobj.ExecuteSQL("ALTER TABLE `allstat` MODIFY COLUMN `cashier` varchar(255) NOT NULL AFTER `debt`, ADD PRIMARY KEY (`cashier`);", False)
            SQLobj.ExecuteSQL("ALTER TABLE `operations_liqpay` MODIFY COLUMN `operation_id` varchar(64) DEFAULT '' AFTER `sum`;", False)

            ' This is the same tariff remapping as in UpdateFrom163, inside the same Try, so an
            ' exception from any statement above skips it.
            If Not IsNothing(OldTarifGuids) Then
                For Each tS As String() In OldTarifGuids
                    SQLobj.ExecuteSQL("UPDATE `cards` SET `params`='" & If(tS(1), "").Replace("'", "''") & "' WHERE `params`='" & If(tS(0), "").Replace("'", "''") & "';", False)
                Next
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Creates the news table and its extra columns, points moneys and tickets rows at numeric user
    ''' ids, and adds three columns to stat.
    ''' </summary>
    Private Sub UpdateFrom161(ByVal SQLobj As SQL)
        Try
            If Not SQLobj.isConnected Then
                Dim ErrCom As New Settings.ConnectedTerminalInfo.ActionCommand(Strings.Item(664) + NewLineConst + SQLobj.SQL_Status, Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1, False)
                If Not IsNothing(ErrCom) Then Parent.CMD_Stack.Add(ErrCom) : Exit Sub
            End If
            ' news gets an auto-increment primary key on id; its later columns are added through
            ' separate ALTER statements rather than in the CREATE.
            SQLobj.ExecuteSQL("CREATE TABLE `news` (`id`  int(11) NOT NULL AUTO_INCREMENT, `actiondate` datetime NOT NULL DEFAULT '2010-01-01 00:00:00', `newsheader` text NOT NULL, `newstext` text(8388352) NOT NULL, PRIMARY KEY (`id`)) AUTO_INCREMENT = 1;", False)
            SQLobj.ExecuteSQL("ALTER TABLE `news` ADD `planetext` TINYTEXT;", False)
            SQLobj.ExecuteSQL("ALTER TABLE `news` ADD `filename` TINYTEXT;", False)
            SQLobj.ExecuteSQL("ALTER TABLE `news` ADD `isvisible` TINYINT NOT NULL DEFAULT 1;", False)
            SQLobj.ExecuteSQL("ALTER TABLE `news` ADD `linkedobjects` TEXT(65536) NOT NULL;", False)

            ' This multi-table UPDATE gives each moneys row whose client_login equals a
            ' stat.user_name that stat row's shortguid. With a stat row user_name='abc',
            ' shortguid=42, a moneys row with client_login='abc' gets user_name=42. Rows with no
            ' matching login keep their old value.
            SQLobj.ExecuteSQL("UPDATE `moneys`,`stat` SET `moneys`.`user_name`=`stat`.`shortguid` WHERE `stat`.`user_name`=`moneys`.`client_login`;", False)
            ' The same login-to-shortguid mapping is applied to tickets, matched on user_login.
            SQLobj.ExecuteSQL("UPDATE `tickets`,`stat` SET `tickets`.`user_name`=`stat`.`shortguid` WHERE `stat`.`user_name`=`tickets`.`user_login`;", False)
            SQLobj.ExecuteSQL("ALTER TABLE `stat` ADD `reserving` TINYINT;", False)
            SQLobj.ExecuteSQL("ALTER TABLE `stat` ADD `reservingnext` TINYINT;", False)
            SQLobj.ExecuteSQL("ALTER TABLE `stat` ADD `paytime` text;", False)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Adds the operations_compay table with an auto-increment id, sum, a 64-character
    ''' operation_id, status and actiondate.
    ''' </summary>
    Private Sub UpdateFrom160(ByVal SQLobj As SQL)
        Try
            If Not SQLobj.isConnected Then
                Dim ErrCom As New Settings.ConnectedTerminalInfo.ActionCommand(Strings.Item(664) + NewLineConst + SQLobj.SQL_Status, Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1, False)
                If Not IsNothing(ErrCom) Then Parent.CMD_Stack.Add(ErrCom) : Exit Sub
            End If
            SQLobj.ExecuteSQL("CREATE TABLE `operations_compay` (`id`  int(11) NOT NULL AUTO_INCREMENT, `sum` decimal DEFAULT 0, `operation_id` varchar(64) DEFAULT '', `status` TEXT, `actiondate` datetime DEFAULT '2000-01-01 00:00:00', PRIMARY KEY (`id`));", False)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Adds classification columns to moneys and fills them by matching each row's free-text value1
    ''' against fixed phrases, then creates operations_liqpay and removes moneys rows whose
    ''' user_name is not all digits. The UPDATEs run one after another. A row matching several
    ''' patterns keeps the value from the last one that applies, so their order decides the result.
    ''' </summary>
    Private Sub UpdateFrom158(ByVal SQLobj As SQL)
        Try
            If Not SQLobj.isConnected Then
                Dim ErrCom1 As New Settings.ConnectedTerminalInfo.ActionCommand(Strings.Item(664) + NewLineConst + SQLobj.SQL_Status, Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1, False)
                If Not IsNothing(ErrCom1) Then Parent.CMD_Stack.Add(ErrCom1) : Exit Sub
            End If
            ' The new columns start as NULL for existing rows; the fill with 99 further down
            ' relies on that to mark rows no pattern matched.
            SQLobj.ExecuteSQL("ALTER TABLE moneys ADD `actionid` INT , ADD `actionsubid` TEXT, ADD `corrected` INT, ADD `basevalue` TEXT, ADD `actionsubsubid` TEXT, ADD `moneytype` INT", False)
            SQLobj.ExecuteSQL("UPDATE moneys SET actionid = 0 WHERE value1 LIKE '%из MikroBILL%';", False)
            ' actionsubid first receives value1 with the cashier prefix removed. The loop below
            ' overwrites it with the cashier GUID where value1 is exactly the prefix plus a known
            ' login, so unknown logins keep the stripped text.
            SQLobj.ExecuteSQL("UPDATE moneys SET actionid=1, actionsubid=REPLACE(moneys.value1,'Кассир ','') WHERE value1 LIKE '%Кассир %';", False)
            For Each MyCashier As Settings.CashierInfo In MyParams.CashiersList
                ' The login is quoted with doubled single quotes; a Nothing login becomes an empty
                ' string and then matches only a value1 holding the bare prefix.
                SQLobj.ExecuteSQL("UPDATE moneys SET actionsubid = '" & CStr(MyCashier.GUID) & "' WHERE actionid=1 and value1 = 'Кассир " & If(MyCashier.CashierLogin, "").Replace("'", "''") & "';", False)
            Next
            SQLobj.ExecuteSQL("UPDATE moneys SET actionid = 2, actionsubid = REPLACE(moneys.value1,'Карта  №', '') WHERE value1 LIKE '%Карта  №%';", False)
            ' actionid 3 groups several payment services, which the following lines tell apart by
            ' actionsubid '0' to '3'.
            SQLobj.ExecuteSQL("UPDATE moneys SET actionid=3, actionsubid='0' WHERE ((value1 LIKE '%Visa / MasterCard%') or (value1 LIKE '%LiqPay%')); ", False)
            SQLobj.ExecuteSQL("UPDATE moneys SET actionid=3, actionsubid='1' WHERE value1 LIKE '%Payeer%'; ", False)
            SQLobj.ExecuteSQL("UPDATE moneys SET actionid=3, actionsubid='2' WHERE value1 LIKE '%Compay%';", False)
            SQLobj.ExecuteSQL("UPDATE moneys SET actionid=3, actionsubid='3' WHERE value1 LIKE '%Onpay%';", False)
            SQLobj.ExecuteSQL("UPDATE moneys SET actionid=4 WHERE value1 LIKE '%Зачисление стартовго баланса%';", False)
            SQLobj.ExecuteSQL("UPDATE moneys SET actionid=5 WHERE value1 LIKE '%Получен денежный перевод от %';", False)
            SQLobj.ExecuteSQL("UPDATE moneys SET actionid=7 WHERE value1 LIKE '%Бонус (%';", False)
            ' This UPDATE matches any row containing both substrings, including the phrase tested
            ' two lines later. That later UPDATE turns those rows from 10 into 12; swapping the
            ' two lines would leave them at 10.
            SQLobj.ExecuteSQL("UPDATE `moneys` SET `actionid` = 10 WHERE `value1` LIKE '%Абон%' and `value1` LIKE '%плат%'; ", False)
            SQLobj.ExecuteSQL("UPDATE moneys SET actionid=11 WHERE value1 LIKE '%Плата за аренду порта%';", False)
            SQLobj.ExecuteSQL("UPDATE moneys SET actionid=12 WHERE value1 LIKE '%Абон. плата за пользование сервисом%'; ", False)
            SQLobj.ExecuteSQL("UPDATE moneys SET actionid=12 WHERE value1 LIKE '%Смена тарифа c %'; ", False)
            SQLobj.ExecuteSQL("UPDATE moneys SET actionid=14 WHERE value1 LIKE '%Активирован режим ускорения!%';", False)
            SQLobj.ExecuteSQL("UPDATE moneys SET actionid=15 WHERE value1 LIKE '%Плата за использование обещанного платежа%';", False)
            SQLobj.ExecuteSQL("UPDATE moneys SET actionid=8 WHERE value1 LIKE '%Активирован обещанный платёж%';", False)
            SQLobj.ExecuteSQL("UPDATE moneys SET actionid=17 WHERE value1 LIKE '%Денежный перевод для %'", False)
            ' Exact equality rather than LIKE, so only rows whose whole value1 is this text are
            ' tagged; the next two lines work the same way.
            SQLobj.ExecuteSQL("UPDATE moneys SET actionid=20, actionsubid='0' WHERE value1 = 'Корректировка баланса (Script)'; ", False)
            SQLobj.ExecuteSQL("UPDATE moneys SET actionid=6 WHERE value1 = 'Пополнение баланса (Script)'; ", False)
            SQLobj.ExecuteSQL("UPDATE moneys SET actionid=21, actionsubid='0' WHERE value1 = 'Обнуление перед пополнением'; ", False)
            ' moneytype is 1 for rows whose whole value1 is that single word and 0 for all others.
            ' A row with NULL value1 matches neither comparison and stays NULL.
            SQLobj.ExecuteSQL("UPDATE moneys SET moneytype=1 WHERE value1 = 'Дней'; ", False)
            SQLobj.ExecuteSQL("UPDATE moneys SET moneytype=0 WHERE value1 <> 'Дней'; ", False)
            ' Rows left NULL by every pattern above get the catch-all 99 in all three columns;
            ' actionsubid and actionsubsubid are TEXT, so they hold it as text.
            SQLobj.ExecuteSQL("update moneys set actionid=99 where isnull(actionid);", False)
            SQLobj.ExecuteSQL("update moneys set actionsubid=99 where isnull(actionsubid);", False)
            SQLobj.ExecuteSQL("update moneys set actionsubsubid=99 where isnull(actionsubsubid);", False)
            ' These run after the fill with 99, so a matching row whose actionid was still NULL
            ' first gets 99 and is then set to 15 or 16.
            SQLobj.ExecuteSQL("UPDATE moneys SET actionid=15 WHERE value1 LIKE '%Отмена обещанного платежа и оплаты за него!%';", False)
            SQLobj.ExecuteSQL("UPDATE moneys SET actionid=16 WHERE value1 LIKE '%Обещанный платёж окончен!%';", False)
            SQLobj.ExecuteSQL("CREATE TABLE `operations_liqpay` (`id` int(11) NOT NULL auto_increment, `sum` decimal default 0, `operation_id` varchar(64) default '', `status` TEXT default '', `actiondate` datetime default NULL, PRIMARY KEY  (`id`));", False)
            ' Only rows whose user_name is entirely digits are kept: 123 stays, while abc or 12a
            ' is deleted. A NULL user_name gives a NULL test result and is not deleted.
            SQLobj.ExecuteSQL("DELETE from moneys WHERE user_name NOT REGEXP '^[0-9]+$';", False)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Creates the operations_payeer table with an auto-increment id, sum, a 20-character
    ''' operation_id, status and actiondate.
    ''' </summary>
    Private Sub UpdateFrom155(ByVal SQLobj As SQL)
        Try
            If Not SQLobj.isConnected Then
                Dim ErrCom As New Settings.ConnectedTerminalInfo.ActionCommand(Strings.Item(664) + NewLineConst + SQLobj.SQL_Status, Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1, False)
                If Not IsNothing(ErrCom) Then Parent.CMD_Stack.Add(ErrCom) : Exit Sub
            End If
            SQLobj.ExecuteSQL("CREATE TABLE `operations_payeer` (`id` int(11) NOT NULL auto_increment, `sum` decimal default 0, `operation_id` varchar(20) default '', `status` TEXT default '', `actiondate` datetime default NULL, PRIMARY KEY  (`id`))", False)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Adds startcost to services and uid to moneys, fills the uids, enables cards with no
    ''' isenabled value and creates the operations table. The SQL text differs per dialect, chosen
    ''' by MyParams.UseMySQL.
    ''' </summary>
    Private Sub UpdateFrom154(ByVal SQLobj As SQL)
        Try
            If Not SQLobj.isConnected Then
                Dim ErrCom As New Settings.ConnectedTerminalInfo.ActionCommand(Strings.Item(664) + NewLineConst + SQLobj.SQL_Status, Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1, False)
                If Not IsNothing(ErrCom) Then Parent.CMD_Stack.Add(ErrCom) : Exit Sub
            End If
            SQLobj.ExecuteSQL("ALTER TABLE services ADD `startcost` INT", False)
            ' Outside MySQL a bare TEXT gets a (255) length suffix; the same pattern recurs in the
            ' older steps below.
            SQLobj.ExecuteSQL("ALTER TABLE moneys ADD `uid` TEXT" & If(MyParams.UseMySQL, "", "(255)"), False)
            If MyParams.UseMySQL Then
                ' Under MySQL every existing row gets the md5 hex digest of a random number from
                ' 100000 up to 110000; the other branch stores that number itself.
                SQLobj.ExecuteSQL("update moneys set uid = md5(100000 + rand()*10000)", False)
                SQLobj.ExecuteSQL("ALTER TABLE stat MODIFY otherinfo TEXT(65500);", False)
            Else
                SQLobj.ExecuteSQL("update moneys set uid = 100000 + rnd()*10000", False)
            End If
            ' Only NULL values change, so cards already stored with 0 stay disabled.
            SQLobj.ExecuteSQL("UPDATE cards set isenabled = 1 WHERE isenabled is NULL", False)
            If MyParams.UseMySQL Then
                ' The MySQL table gets an auto-increment primary key and the utf8 charset; the
                ' other dialect uses COUNTER for id and REAL for sum, with no declared key.
                SQLobj.ExecuteSQL("CREATE TABLE `operations` (`id` int(11) NOT NULL auto_increment, `sum` decimal default NULL, `user_id` varchar(20) default NULL, `status` int(11) default 0, `type` varchar(64) default NULL, `comment` varchar(255) default NULL, `description` varchar(255) default NULL, `date` datetime default NULL, PRIMARY KEY  (`id`)) DEFAULT CHARSET=utf8;", False)
            Else
                SQLobj.ExecuteSQL("CREATE TABLE `operations` (`id` COUNTER, `sum` REAL, `user_id` varchar(20), `status` int default 0, `type` varchar(64), `comment` varchar(255), `description` varchar(255), `date` datetime);", False)
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Adds isenabled to cards and switches trafofday and cards from names to numeric ids taken
    ''' from the in-memory users and tariffs. It then creates the services table.
    ''' </summary>
    Private Sub UpdateFrom153(ByVal SQLobj As SQL)
        Try
            If Not SQLobj.isConnected Then
                Dim ErrCom As New Settings.ConnectedTerminalInfo.ActionCommand(Strings.Item(664) + NewLineConst + SQLobj.SQL_Status, Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1, False)
                If Not IsNothing(ErrCom) Then Parent.CMD_Stack.Add(ErrCom) : Exit Sub
            End If
            SQLobj.ExecuteSQL("ALTER TABLE cards ADD `isenabled` INT", False)
            ' Every existing card is enabled here, whereas UpdateFrom154 touches only NULL values.
            SQLobj.ExecuteSQL(" UPDATE cards set isenabled = 1;", False)
            ' One UPDATE runs per user in UsersArray: rows keyed by that user's Login get its
            ' ShortGUID, so a login with no user in memory keeps its text.
            For i As Integer = 0 To UsersArray.Count - 1
                SQLobj.ExecuteSQL("UPDATE trafofday SET user_name = '" & CStr(UsersArray(i).Autorize.ShortGUID) & "' WHERE user_name = '" & If(UsersArray(i).Autorize.Login, "").Replace("'", "''") & "';", False)
            Next
            ' The same name-to-GUID swap is applied to cards.params, driven by MyParams.Tarifs; a
            ' card whose params matches no tariff name is left as it is.
            For i As Integer = 0 To MyParams.Tarifs.Count - 1
                SQLobj.ExecuteSQL("UPDATE cards SET params = '" & CStr(MyParams.Tarifs(i).GUID) & "' WHERE params = '" & If(MyParams.Tarifs(i).Name, "").Replace("'", "''") & "';", False)
            Next
            ' The UNIQUE rule on service_name is written inline on the column for the other
            ' dialect and as a table-level clause for MySQL.
            SQLobj.ExecuteSQL("CREATE TABLE services (`service_name` " & If(MyParams.UseMySQL, "VARCHAR(255)", "VARCHAR(255) UNIQUE") & ", `guid` TEXT(50), `paysize` INT, `payafterday` INT, `period` INT, `isvisible` INT" & If(MyParams.UseMySQL, ", UNIQUE (`service_name`)", "") & ")", False)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Adds tracking columns to tickets and stat, creates groups with two first_free_ip columns,
    ''' and turns decimal commas in moneys.actball into dots.
    ''' </summary>
    Private Sub UpdateFrom152(ByVal SQLobj As SQL)
        Try
            If Not SQLobj.isConnected Then
                Dim ErrCom As New Settings.ConnectedTerminalInfo.ActionCommand(Strings.Item(664) + NewLineConst + SQLobj.SQL_Status, Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1, False)
                If Not IsNothing(ErrCom) Then Parent.CMD_Stack.Add(ErrCom) : Exit Sub
            End If
            SQLobj.ExecuteSQL("ALTER TABLE tickets ADD `ticketcomment2` TEXT" & If(MyParams.UseMySQL, "", "(255)"), False)
            SQLobj.ExecuteSQL("ALTER TABLE tickets ADD `closedate` TEXT" & If(MyParams.UseMySQL, "", "(255)"), False)
            SQLobj.ExecuteSQL("ALTER TABLE stat ADD `isarchived` INT", False)
            SQLobj.ExecuteSQL("ALTER TABLE stat ADD `group_guid` TEXT" & If(MyParams.UseMySQL, "", "(255)"), False)
            SQLobj.ExecuteSQL("ALTER TABLE stat ADD `todaytraffic` TEXT" & If(MyParams.UseMySQL, "", "(255)"), False)
            SQLobj.ExecuteSQL("ALTER TABLE stat ADD `monthtraffic` TEXT" & If(MyParams.UseMySQL, "", "(255)"), False)
            SQLobj.ExecuteSQL("ALTER TABLE stat ADD `group_name` TEXT" & If(MyParams.UseMySQL, "", "(255)"), False)
            SQLobj.ExecuteSQL("ALTER TABLE stat ADD `group_name` TEXT" & If(MyParams.UseMySQL, "", "(255)"), False)
            SQLobj.ExecuteSQL("ALTER TABLE stat ADD `daystopay` INT", False)
            SQLobj.ExecuteSQL("ALTER TABLE stat ADD `paysize` FLOAT", False)
            SQLobj.ExecuteSQL("CREATE TABLE groups (`group_name` TEXT" & If(MyParams.UseMySQL, "", "(255)") & ", `group_guid` TEXT" & If(MyParams.UseMySQL, "", "(255)") & ")", False)
            SQLobj.ExecuteSQL("ALTER TABLE groups ADD `first_free_ip` TEXT" & If(MyParams.UseMySQL, "", "(255)"), False)
            SQLobj.ExecuteSQL("ALTER TABLE groups ADD `first_free_ip2` TEXT" & If(MyParams.UseMySQL, "", "(255)"), False)
            ' A stored 12,50 becomes 12.50; UpdateFrom163 repeats this before actball is converted
            ' to float.
            SQLobj.ExecuteSQL("UPDATE moneys SET moneys.actball = REPLACE(moneys.actball,',','.');", False)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Adds a cashier column to allstat, a guid column to actions and an isarchived column to stat.
    ''' </summary>
    Private Sub UpdateFrom151(ByVal SQLobj As SQL)
        Try
            If Not SQLobj.isConnected Then
                Dim ErrCom As New Settings.ConnectedTerminalInfo.ActionCommand(Strings.Item(664) + NewLineConst + SQLobj.SQL_Status, Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1, False)
                If Not IsNothing(ErrCom) Then Parent.CMD_Stack.Add(ErrCom) : Exit Sub
            End If
            SQLobj.ExecuteSQL("ALTER TABLE allstat ADD `cashier` TEXT" & If(MyParams.UseMySQL, "", "(255)"), False)
            SQLobj.ExecuteSQL("ALTER TABLE actions ADD `guid` TEXT" & If(MyParams.UseMySQL, "", "(255)"), False)
            SQLobj.ExecuteSQL("ALTER TABLE stat ADD `isarchived` INT", False)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Adds ticketcreator to tickets and the two first_free_ip columns to tarifs.
    ''' </summary>
    Private Sub UpdateFrom150(ByVal SQLobj As SQL)
        Try
            If Not SQLobj.isConnected Then
                Dim ErrCom As New Settings.ConnectedTerminalInfo.ActionCommand(Strings.Item(664) + NewLineConst + SQLobj.SQL_Status, Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1, False)
                If Not IsNothing(ErrCom) Then Parent.CMD_Stack.Add(ErrCom) : Exit Sub
            End If
            SQLobj.ExecuteSQL("ALTER TABLE tickets ADD `ticketcreator` TEXT" & If(MyParams.UseMySQL, "", "(255)"), False)
            SQLobj.ExecuteSQL("ALTER TABLE tarifs ADD `first_free_ip` TEXT" & If(MyParams.UseMySQL, "", "(255)"), False)
            SQLobj.ExecuteSQL("ALTER TABLE tarifs ADD `first_free_ip2` TEXT" & If(MyParams.UseMySQL, "", "(255)"), False)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Creates tickets, where ticketguid is the only column declared NOT NULL UNIQUE.
    ''' </summary>
    Private Sub UpdateFrom148(ByVal SQLobj As SQL)
        Try
            If Not SQLobj.isConnected Then
                Dim ErrCom As New Settings.ConnectedTerminalInfo.ActionCommand(Strings.Item(664) + NewLineConst + SQLobj.SQL_Status, Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1, False)
                If Not IsNothing(ErrCom) Then Parent.CMD_Stack.Add(ErrCom) : Exit Sub
            End If
            SQLobj.ExecuteSQL("CREATE TABLE tickets (`user_name` TEXT(255), `tickettime` datetime, `tickettext` TEXT" & If(MyParams.UseMySQL, "", "(255)") & " , `ticketstatus` TEXT(255), `tickettype` TEXT(255), `ticketcomment` TEXT(255), `ticketmaster` TEXT(255), `ticketguid` VARCHAR(50) NOT NULL UNIQUE, `ticketreaded` TEXT(255), `ticketn` INT, `user_login` TEXT(255));", False)
            ' MySQL cannot index a TEXT column without a prefix length, so the index covers the
            ' first 20 characters of user_name.
            SQLobj.ExecuteSQL("CREATE INDEX ind ON tickets (user_name(20));", False)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' The connection check and both statements sit inside the UseMySQL branch, so for the other
    ''' dialect this method returns without doing anything.
    ''' </summary>
    Private Sub UpdateFrom146(ByVal SQLobj As SQL)
        Try
            If MyParams.UseMySQL Then
                If Not SQLobj.isConnected Then
                    Dim ErrCom As New Settings.ConnectedTerminalInfo.ActionCommand(Strings.Item(664) + NewLineConst + SQLobj.SQL_Status, Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1, False)
                    If Not IsNothing(ErrCom) Then Parent.CMD_Stack.Add(ErrCom) : Exit Sub
                End If
                ' CHANGE keeps the column name and sets the type to DECIMAL(20), a whole number of
                ' up to 20 digits, for both traffic counters.
                SQLobj.ExecuteSQL("ALTER TABLE trafstat CHANGE in_traf in_traf DECIMAL(20)", False)
                SQLobj.ExecuteSQL("ALTER TABLE trafstat CHANGE out_traf out_traf DECIMAL(20)", False)
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
End Class
End Namespace
