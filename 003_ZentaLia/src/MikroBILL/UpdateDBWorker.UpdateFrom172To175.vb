' Brings a MySQL billing database schema forward through three upgrade steps, each a private
' method of the partial UpdateDBWorker class that receives an SQL connection object. Every step
' has the same shape. When the connection is down it queues an alert ActionCommand on
' Parent.CMD_Stack and runs nothing. Otherwise it executes a fixed array of DDL statements one by
' one, opening a new connection if the link drops part-way. UpdateFrom175 modifies tables and
' columns that UpdateFrom172 and UpdateFrom174 create, so the steps must run in ascending order.
' Exceptions are logged, not rethrown, and each step ends with a pause of just under a second.
Imports System.ComponentModel
Imports System.Net.Mail
Imports System.Threading

Namespace ZentaLia
Partial Friend Class UpdateDBWorker

    ''' <summary>
    ''' Backs up three tables under timestamped names, restructures tickets, then converts the
    ''' database default and a long series of text columns to utf8 with utf8_general_ci collation.
    ''' It needs the tables and columns added by UpdateFrom172 and UpdateFrom174. Several MODIFY
    ''' clauses here change them, for example operations_citypay, services.comment, stat.usrpppip
    ''' and actionslog.initiator, or use them as AFTER anchors.
    ''' </summary>
    Private Sub UpdateFrom175(SQLobj As SQL)
        Dim ActionCommand As Settings.ConnectedTerminalInfo.ActionCommand
        Try
            ' A disconnected object at entry ends the whole step. Nothing is executed and no
            ' exception reaches the caller, only the queued alert.
            If Not SQLobj.isConnected Then
                ' The alert text is entry 664 of Strings, then a line break, then the connection
                ' object's own status text.
                ActionCommand = New Settings.ConnectedTerminalInfo.ActionCommand(Strings(664) & NewLineConst & SQLobj.SQL_Status, Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1L, False)
                If Not IsNothing(ActionCommand) Then
                    ' The alert is only queued here. Execution then falls through to the pause and
                    ' returns.
                    Parent.CMD_Stack.Add(ActionCommand)
                End If
            Else
                Dim CommandsList As String()
                ' A timestamp down to the second, with underscores and one space, appended to the
                ' backup table names. The space is why every such name is wrapped in backticks.
                ' Each run of this step therefore writes a new set of backup tables instead of
                ' reusing an earlier one.
                Dim DateSuffix As String = Now.ToString("yyyy_MM_dd HH_mm_ss")
                ' The first six statements copy moneys, tickets and cards before anything alters
                ' them. CREATE ... LIKE copies the definition and indexes, and INSERT ... SELECT *
                ' then copies the rows, which works because the copy has identical columns. The
                ' tickets statement drops ticketguid and ticketn, whose values then survive only
                ' in the backup, and adds an auto-numbered id as the first column and primary key,
                ' which MySQL fills for existing rows.
                CommandsList = {"CREATE TABLE `moneys_old_" & DateSuffix & "` LIKE `moneys`;",
                    "INSERT `moneys_old_" & DateSuffix & "` SELECT * FROM `moneys`;",
                    "CREATE TABLE `tickets_old_" & DateSuffix & "` LIKE `tickets`;",
                    "INSERT `tickets_old_" & DateSuffix & "` SELECT * FROM `tickets`;",
                    "CREATE TABLE `cards_old_" & DateSuffix & "` LIKE `cards`;",
                    "INSERT `cards_old_" & DateSuffix & "` SELECT * FROM `cards`;",
                    "ALTER TABLE `tickets` DROP COLUMN `ticketguid`, DROP COLUMN `ticketn`, ADD COLUMN `id` int UNSIGNED NOT NULL AUTO_INCREMENT FIRST, ADD PRIMARY KEY (`id`);",
                    "ALTER DATABASE `" & MyParams.MySQL_DB_Name & "` CHARACTER SET utf8 COLLATE utf8_general_ci;",
                    "ALTER TABLE `actions` MODIFY COLUMN `actiontext` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL FIRST, MODIFY COLUMN `value1` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `actiontext`, MODIFY COLUMN `value2` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `value1`, MODIFY COLUMN `value3` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `value2`, MODIFY COLUMN `guid` text CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `value3`;",
                    "ALTER TABLE `actionslog` MODIFY COLUMN `action` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `dateday`, MODIFY COLUMN `value1` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `action`, MODIFY COLUMN `value2` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `value1`, MODIFY COLUMN `value3` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `value2`, MODIFY COLUMN `initiator` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `value3`;",
                    "ALTER TABLE `addcash` MODIFY COLUMN `client` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL FIRST, MODIFY COLUMN `cash` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `client`, MODIFY COLUMN `days` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `cash`, MODIFY COLUMN `activator` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `days`, MODIFY COLUMN `uid` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `actcheck`, MODIFY COLUMN `comment` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `uid`;",
                    "ALTER TABLE `addcash2` MODIFY COLUMN `activator` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `days`, MODIFY COLUMN `uid` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `actcheck`, MODIFY COLUMN `comment` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `uid`;",
                    "ALTER TABLE `agent_msgs` MODIFY COLUMN `user_name` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL FIRST, MODIFY COLUMN `msg` longtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL AFTER `action_time`, MODIFY COLUMN `short_msg` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL AFTER `msg`;",
                    "ALTER TABLE `allstat` MODIFY COLUMN `trafic` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL FIRST, MODIFY COLUMN `speed` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `trafic`, MODIFY COLUMN `lineload` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `speed`, MODIFY COLUMN `conline` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `lineload`, MODIFY COLUMN `onclients` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `conline`, MODIFY COLUMN `offclients` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `onclients`, MODIFY COLUMN `balance` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `offclients`, MODIFY COLUMN `spent` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `balance`, MODIFY COLUMN `debt` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `spent`, MODIFY COLUMN `cashier` varchar(255) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL DEFAULT '' AFTER `debt`;",
                    "ALTER TABLE `billing` MODIFY COLUMN `user_name` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL FIRST, MODIFY COLUMN `action` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `day`, MODIFY COLUMN `description` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `action`;",
                    "ALTER TABLE `cards` MODIFY COLUMN `cardlogin` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL FIRST, MODIFY COLUMN `cardpassword` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `cardlogin`, MODIFY COLUMN `moneytype` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `createdate`, MODIFY COLUMN `activator` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `moneytype`, MODIFY COLUMN `params` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `activator`;",
                    "ALTER TABLE `groups` MODIFY COLUMN `group_name`  tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL FIRST, MODIFY COLUMN `first_free_ip` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `group_guid`, MODIFY COLUMN `first_free_ip2` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `first_free_ip`;",
                    "ALTER TABLE `liqpay_params` MODIFY COLUMN `name` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL AFTER `guid`, MODIFY COLUMN `merchant_tel` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL AFTER `name`, MODIFY COLUMN `key_1` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL AFTER `merchant_tel`, MODIFY COLUMN `key_2` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL AFTER `key_1`;",
                    "ALTER TABLE `mails` MODIFY COLUMN `user_name` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL FIRST, MODIFY COLUMN `email` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `user_name`, MODIFY COLUMN `mailtext` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `mailtime`, MODIFY COLUMN `srvret` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `mailtext`;",
                    "ALTER TABLE `moneys` MODIFY COLUMN `cash_name` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL AFTER `cash`, MODIFY COLUMN `value1` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL AFTER `cash_name`, MODIFY COLUMN `client_login` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL AFTER `actball`, MODIFY COLUMN `actionsubid` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL AFTER `actionid`, MODIFY COLUMN `actionsubsubid` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL AFTER `basevalue`;",
                    "ALTER TABLE `news` MODIFY COLUMN `newsheader` text CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL AFTER `actiondate`, MODIFY COLUMN `newstext` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL AFTER `newsheader`, MODIFY COLUMN `planetext` text CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL AFTER `newstext`, MODIFY COLUMN `filename` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL AFTER `planetext`, MODIFY COLUMN `linkedobjects` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL AFTER `isvisible`;",
                    "ALTER TABLE `onoffline` MODIFY COLUMN `user_login` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `value1`;",
                    "ALTER TABLE `operations_citypay` MODIFY COLUMN `operation_id` varchar(64) CHARACTER SET utf8 COLLATE utf8_general_ci NULL DEFAULT '' AFTER `sum`, MODIFY COLUMN `status` text CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `operation_id`;",
                    "ALTER TABLE `operations_citypaysu` MODIFY COLUMN `operation_id` varchar(64) CHARACTER SET utf8 COLLATE utf8_general_ci NULL DEFAULT '' AFTER `sum`, MODIFY COLUMN `status` text CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `operation_id`;",
                    "ALTER TABLE `operations_compay` MODIFY COLUMN `operation_id` varchar(64) CHARACTER SET utf8 COLLATE utf8_general_ci NULL DEFAULT '' AFTER `sum`, MODIFY COLUMN `status` text CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `operation_id`;",
                    "ALTER TABLE `operations_krasplat` MODIFY COLUMN `operation_id`  varchar(64) CHARACTER SET utf8 COLLATE utf8_general_ci NULL DEFAULT '' AFTER `sum`, MODIFY COLUMN `status` text CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `dst_guid`;",
                    "ALTER TABLE `operations_liqpay` MODIFY COLUMN `operation_id` varchar(64) CHARACTER SET utf8 COLLATE utf8_general_ci NULL DEFAULT '' AFTER `sum`, MODIFY COLUMN `status` text CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `operation_id`;",
                    "ALTER TABLE `operations_nonstop` MODIFY COLUMN `operation_id` varchar(64) CHARACTER SET utf8 COLLATE utf8_general_ci NULL DEFAULT '' AFTER `sum`, MODIFY COLUMN `status` text CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `operation_id`;",
                    "ALTER TABLE `operations_payeer` MODIFY COLUMN `operation_id` varchar(64) CHARACTER SET utf8 COLLATE utf8_general_ci NULL DEFAULT '' AFTER `sum`, MODIFY COLUMN `status` text CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `operation_id`;",
                    "ALTER TABLE `operations_payplug` MODIFY COLUMN `operation_id` varchar(64) CHARACTER SET utf8 COLLATE utf8_general_ci NULL DEFAULT '' AFTER `sum`, MODIFY COLUMN `status` text CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `operation_id`;",
                    "ALTER TABLE `operations_yandexmoney` MODIFY COLUMN `operation_id` varchar(64) CHARACTER SET utf8 COLLATE utf8_general_ci NULL DEFAULT '' AFTER `sum`, MODIFY COLUMN `status` text CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `operation_id`;",
                    "ALTER TABLE `services` MODIFY COLUMN `service_name`  varchar(255) CHARACTER SET utf8 COLLATE utf8_general_ci NULL DEFAULT NULL FIRST, MODIFY COLUMN `linked_guids` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `one_time_service`, MODIFY COLUMN `comment` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `linked_guids`;",
                    "ALTER TABLE `sms` MODIFY COLUMN `user_name` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL FIRST, MODIFY COLUMN `tel` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `user_name`, MODIFY COLUMN `smstext` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `smstime`, MODIFY COLUMN `srvret` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `smstext`;",
                    "ALTER TABLE `sms_templates` MODIFY COLUMN `sms_text` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL AFTER `id`;",
                    "ALTER TABLE `stat` MODIFY COLUMN `user_name` varchar(255) CHARACTER SET utf8 COLLATE utf8_general_ci NULL DEFAULT NULL FIRST, MODIFY COLUMN `user_pswd` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `user_name`, MODIFY COLUMN `FIO` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `user_pswd`, MODIFY COLUMN `tarif` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `FIO`, MODIFY COLUMN `ballance` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `tarif`, MODIFY COLUMN `traffic` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `ballance`, MODIFY COLUMN `data1` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `traffic`, MODIFY COLUMN `data2` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `data1`, MODIFY COLUMN `state` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `data2`, MODIFY COLUMN `turbo` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `state`, MODIFY COLUMN `turboenabled` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `turbo`, MODIFY COLUMN `turboisallowed` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `turboenabled`, MODIFY COLUMN `promisepay` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `turboisallowed`, MODIFY COLUMN `promisepayenabled` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `promisepay`, MODIFY COLUMN `curspd` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `promisepayenabled`, MODIFY COLUMN `spdlim` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `curspd`, MODIFY COLUMN `usrip` text CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `spdlim`, MODIFY COLUMN `pinfo` text CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `usrip`, MODIFY COLUMN `tarifends` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `pinfo`, MODIFY COLUMN `nexttarif` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `tarifends`, MODIFY COLUMN `otherinfo` text CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `nexttarif`, MODIFY COLUMN `stopdate` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `otherinfo`, MODIFY COLUMN `contract` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `stopdate`, MODIFY COLUMN `client_name2` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `shortguid`, MODIFY COLUMN `tarif_guid` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `client_name2`, MODIFY COLUMN `group_guid` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `isarchived`, MODIFY COLUMN `todaytraffic` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `group_guid`, MODIFY COLUMN `monthtraffic` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `todaytraffic`, MODIFY COLUMN `group_name` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `monthtraffic`, MODIFY COLUMN `paytime` text CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `reservingnext`, MODIFY COLUMN `usrpppip` text CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `can_reserving`;",
                    "ALTER TABLE `tarifs` MODIFY COLUMN `tarif_name` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL FIRST, MODIFY COLUMN `turbo_value` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `tarif_name`, MODIFY COLUMN `turbo_len` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `turbo_value`, MODIFY COLUMN `turbo_pause` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `turbo_len`, MODIFY COLUMN `turbo_cost` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `turbo_pause`, MODIFY COLUMN `turbo_enabled` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `turbo_cost`, MODIFY COLUMN `promisepay_addmoney` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `turbo_enabled`, MODIFY COLUMN `promisepay_adddays` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `promisepay_addmoney`, MODIFY COLUMN `promisepay_enabled` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `promisepay_adddays`, MODIFY COLUMN `promisepay_len` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `promisepay_enabled`, MODIFY COLUMN `followingtarifs` text CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `promisepay_len`, MODIFY COLUMN `changetarifcost` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `followingtarifs`, MODIFY COLUMN `tarifdescr` text CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `changetarifcost`, MODIFY COLUMN `user_pay` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `tarif_guid`, MODIFY COLUMN `port_pay` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `user_pay`, MODIFY COLUMN `first_free_ip` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `port_pay`, MODIFY COLUMN `first_free_ip2` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `first_free_ip`, MODIFY COLUMN `turbo_type` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `first_free_ip2`;",
                    "ALTER TABLE `tickets` MODIFY COLUMN `tickettext` text CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL AFTER `tickettime`, MODIFY COLUMN `ticketcomment` text CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL AFTER `tickettype`, MODIFY COLUMN `ticketmaster` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL AFTER `ticketcomment`, MODIFY COLUMN `user_login` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL AFTER `ticketreaded`, MODIFY COLUMN `ticketcreator` text CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL AFTER `user_login`, MODIFY COLUMN `ticketcomment2` text CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL AFTER `ticketcreator`, MODIFY COLUMN `working_address` text CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL AFTER `closedate`, MODIFY COLUMN `filename` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL AFTER `working_address`;",
                    "ALTER TABLE `workparams` MODIFY COLUMN `param_name` varchar(255) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL DEFAULT '' FIRST, MODIFY COLUMN `param_value` text CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `param_name`;",
                    "ALTER TABLE `actions` MODIFY COLUMN `value1` text CHARACTER SET utf8 COLLATE utf8_general_ci NULL DEFAULT NULL AFTER `actiontext`, MODIFY COLUMN `value2`  text CHARACTER SET utf8 COLLATE utf8_general_ci NULL DEFAULT NULL AFTER `value1`, MODIFY COLUMN `value3` text CHARACTER SET utf8 COLLATE utf8_general_ci NULL DEFAULT NULL AFTER `value2`;",
                    "ALTER TABLE `actionslog` MODIFY COLUMN `value1`  text CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `action`, MODIFY COLUMN `value2` text CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `value1`, MODIFY COLUMN `value3`  text CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `value2`, MODIFY COLUMN `initiator` text CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `value3`;"}
                ' ALTER DATABASE only sets the default for tables created later, so every existing
                ' text column is redefined one by one. The last two statements turn value1 to
                ' value3, and initiator in actionslog, into text after earlier statements in this
                ' list made them tinytext (at most 255 bytes), so text is the final type.
                ' Statements run strictly in array order, and every AFTER clause names a column
                ' that must already exist at that point.
                For Each SQLcommand In CommandsList

                    ' If the link drops between statements, a fresh SQL object is built with fixed
                    ' constructor flags and the loop goes on with the next statement. SQLobj is
                    ' passed ByVal, so the replacement lives only inside this method and the
                    ' caller keeps its original object.
                    If Not SQLobj.isConnected Then SQLobj = New SQL("", False, False, False, True, False, False, False, True, False, 0)
                    ' The result is not checked. If ExecuteSQL throws, the remaining statements
                    ' are skipped and control goes to the Catch. Statements already run stay
                    ' applied, since MySQL DDL commits implicitly.
                    SQLobj.ExecuteSQL(SQLcommand, False)
                Next
            End If
        Catch ex As Exception
            ' Any exception, including one raised while building the alert or the statement list,
            ' is written to the log and swallowed. This Sub returns nothing, so the caller cannot
            ' tell a failed step from a finished one.
            ErrorToLog(ex, "", False, False, False)
        End Try
        ' Reached after both branches and after a caught exception, so every call takes at least
        ' about one second to return.
        Thread.Sleep(999)
    End Sub

    ''' <summary>
    ''' Creates the operations_citypay and operations_citypaysu tables, adds services.comment and
    ''' stat.usrpppip, and redefines news.planetext as nullable cp1251 text. It also gives sms and
    ''' mails an auto-numbered id primary key after user_guid. UpdateFrom175 later converts these
    ''' same objects to utf8 and anchors some of its changes on them.
    ''' </summary>
    Private Sub UpdateFrom174(SQLobj As SQL)
        Dim ActionCommand As Settings.ConnectedTerminalInfo.ActionCommand
        Try
            ' Same guard as in UpdateFrom175: with no connection, only the alert is queued and no
            ' statement runs.
            If Not SQLobj.isConnected Then
                ActionCommand = New Settings.ConnectedTerminalInfo.ActionCommand(Strings(664) & NewLineConst & SQLobj.SQL_Status, Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1L, False)
                If Not IsNothing(ActionCommand) Then
                    Parent.CMD_Stack.Add(ActionCommand)
                End If
            Else
                ' Both new payment tables use MyISAM and the same layout: an auto-increment id
                ' key, a decimal(18,2) sum defaulting to 0.00, a 64-character operation_id, status
                ' text and an actiondate with a fixed default. Each id added to sms and mails is
                ' declared primary key in the same statement, because MySQL requires an
                ' auto-increment column to be indexed, and existing rows get numbered.
                Dim CommandsList As String() =
                    {"CREATE TABLE `operations_citypay` (`id` int(11) NOT NULL AUTO_INCREMENT, `sum` decimal(18,2) NULL DEFAULT 0.00, `operation_id` varchar(64) CHARACTER SET cp1251 COLLATE cp1251_general_ci NULL DEFAULT '', `status` text CHARACTER SET cp1251 COLLATE cp1251_general_ci NULL, `actiondate` datetime NULL DEFAULT '2000-01-01 00:00:00', PRIMARY KEY (`id`)) ENGINE = MyISAM DEFAULT CHARACTER SET=cp1251 COLLATE=cp1251_general_ci;",
                     "ALTER TABLE `services` ADD COLUMN `comment` mediumtext NULL AFTER `linked_guids`;",
                     "ALTER TABLE `stat` ADD COLUMN `usrpppip` text CHARACTER SET cp1251 COLLATE cp1251_general_ci NULL AFTER `can_reserving`;",
                     "ALTER TABLE `news` MODIFY COLUMN `planetext` text CHARACTER SET cp1251 COLLATE cp1251_general_ci NULL AFTER `newstext`;",
                     "CREATE TABLE `operations_citypaysu` (`id` int(11) NOT NULL AUTO_INCREMENT, `sum` decimal(18,2) NULL DEFAULT 0.00, `operation_id` varchar(64) CHARACTER SET cp1251 COLLATE cp1251_general_ci NULL DEFAULT '', `status` text CHARACTER SET cp1251 COLLATE cp1251_general_ci NULL, `actiondate` datetime NULL DEFAULT '2000-01-01 00:00:00', PRIMARY KEY (`id`)) ENGINE = MyISAM DEFAULT CHARACTER SET=cp1251 COLLATE=cp1251_general_ci;",
                     "ALTER TABLE `sms` ADD COLUMN `id` int UNSIGNED NOT NULL AUTO_INCREMENT AFTER `user_guid`, ADD PRIMARY KEY (`id`);",
                     "ALTER TABLE `mails` ADD COLUMN `id` int UNSIGNED NOT NULL AUTO_INCREMENT AFTER `user_guid`, ADD PRIMARY KEY (`id`);"}
                ' Statements run in array order with no existence checks. On a database that
                ' already has these tables or columns, MySQL rejects the CREATE or ADD statements,
                ' and what follows depends on how ExecuteSQL reports that.
                For Each SQLcommand In CommandsList

                    ' Opens a new connection between statements exactly as UpdateFrom175 does; the
                    ' new object replaces only the local parameter.
                    If Not SQLobj.isConnected Then SQLobj = New SQL("", False, False, False, True, False, False, False, True, False, 0)
                    SQLobj.ExecuteSQL(SQLcommand, False)
                Next
            End If

        Catch ex As Exception
            ' Logs and swallows any exception; statements executed before it remain applied.
            ErrorToLog(ex, "", False, False, False)
        End Try
        ' Same fixed pause as the other steps, taken whether or not anything ran.
        Thread.Sleep(999)
    End Sub

    ''' <summary>
    ''' Earliest of the three steps. It adds the logons table, the operations_yandexmoney and
    ''' operations_nonstop payment tables, and the initiator column of actionslog. UpdateFrom175
    ''' later modifies the operation_id and status columns of both payment tables and widens
    ''' initiator to text, so this step must have run first.
    ''' </summary>
    Private Sub UpdateFrom172(SQLobj As SQL)
        Dim ActionCommand As Settings.ConnectedTerminalInfo.ActionCommand
        Try
            ' Disconnected at entry: queue the alert and skip all statements.
            If Not SQLobj.isConnected Then
                ActionCommand = New Settings.ConnectedTerminalInfo.ActionCommand(Strings(664) & NewLineConst & SQLobj.SQL_Status, Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1L, False)
                If Not IsNothing(ActionCommand) Then
                    Parent.CMD_Stack.Add(ActionCommand)
                End If
            Else
                ' logons has no primary key and names neither engine nor character set, so it
                ' takes the server and database defaults; UpdateFrom175 does not touch it.
                ' operations_yandexmoney is written more briefly than operations_nonstop but ends
                ' up with the same nullable columns in cp1251. initiator is added as nullable
                ' tinytext after value3, the same anchor UpdateFrom175 uses when widening it.
                Dim CommandsList As String() =
                    {"CREATE TABLE `logons` (`user_id` bigint NOT NULL, `user_type` smallint NOT NULL, `actiondate` bigint NOT NULL, `ip` tinytext NOT NULL, `state` tinytext NOT NULL);",
                        "CREATE TABLE `operations_yandexmoney` (`id`  int(11) NOT NULL AUTO_INCREMENT, `sum` decimal(18,2) DEFAULT 0, `operation_id` varchar(64) DEFAULT '', `status` TEXT, `actiondate` datetime DEFAULT '2000-01-01 00:00:00', PRIMARY KEY (`id`)) ENGINE=MyISAM DEFAULT CHARACTER SET=cp1251 COLLATE=cp1251_general_ci;",
                        "CREATE TABLE `operations_nonstop` (`id` int(11) NOT NULL AUTO_INCREMENT, `sum` decimal(18,2) NULL DEFAULT 0.00, `operation_id` varchar(64) CHARACTER SET cp1251 COLLATE cp1251_general_ci NULL DEFAULT '', `status` text CHARACTER SET cp1251 COLLATE cp1251_general_ci NULL, `actiondate` datetime NULL DEFAULT '2000-01-01 00:00:00', PRIMARY KEY (`id`)) ENGINE = MyISAM DEFAULT CHARACTER SET=cp1251 COLLATE=cp1251_general_ci;",
                        "ALTER TABLE `actionslog` ADD COLUMN `initiator` tinytext NULL AFTER `value3`;"}
                ' Sequential execution. A thrown error stops the loop at the failing statement and
                ' leaves the later ones unrun.
                For Each SQLcommand In CommandsList

                    ' If the connection is lost between statements, a new SQL object with the same
                    ' fixed arguments takes over for the rest of this loop only.
                    If Not SQLobj.isConnected Then SQLobj = New SQL("", False, False, False, True, False, False, False, True, False, 0)
                    SQLobj.ExecuteSQL(SQLcommand, False)
                Next
            End If

        Catch ex As Exception
            ' Errors are logged only; nothing signals the caller that the step was incomplete.
            ErrorToLog(ex, "", False, False, False)
        End Try
        ' Pause of 999 milliseconds on every exit path, matching the other two steps.
        Thread.Sleep(999)
    End Sub
End Class
End Namespace
