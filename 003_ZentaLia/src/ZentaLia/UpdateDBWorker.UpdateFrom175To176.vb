' Upgrades the application's MySQL schema in two batches, each run by a private method of this
' partial class that receives a SQL object. Both methods follow the same path. When the object is
' not connected, they only queue an alert on Parent.CMD_Stack. Otherwise they build an ordered
' array of statements and run each one through ExecuteSQL, building a new SQL object if the
' connection drops part way. Any exception is passed to ErrorToLog and swallowed, and each method
' then sleeps for 999 ms, whether or not it succeeded.
Imports MikroTikUtils

Namespace ZentaLia
Partial Class UpdateDBWorker

#Region "UpdateDB апдейт на 140 мерсию"
    ''' <summary>
    ''' Applies the batch that adds payment-operation tables and new columns. It reads the row count
    ''' of `users_list` before running anything. Only when that count is zero does it append a
    ''' drop-and-recreate of that table, so the new layout replaces the old one.
    ''' </summary>
    Private Sub UpdateFrom176(SQLobj As SQL)
        Try
            ' With no connection nothing is executed; the method queues the alert and then still
            ' reaches the pause at the end.
            If Not SQLobj.isConnected Then
                ' The alert text is the Strings(664) message, a line break and the status string
                ' the SQL object reports, so the cause is shown with it; -1L is passed unchanged.
                Dim _ActionCommand As New Settings.ConnectedTerminalInfo.ActionCommand(Strings(664) & NewLineConst & SQLobj.SQL_Status,
                                                                                       Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1L)
                If Not IsNothing(_ActionCommand) Then
                    ' The alert is only added to the parent's CMD_Stack; this method does not
                    ' display it itself.
                    Parent.CMD_Stack.Add(_ActionCommand)
                End If
            Else
                WinDoEvents()

                ' The ALTERs place new columns AFTER `first_free_ip2`, `reserving_min_days`,
                ' `state` and `usrpppip`, so those columns must already exist. The UNIQUE keys on
                ' `operation_id` in two of the new tables make the server reject a second row with
                ' the same operation_id. In the final DELETE, each underscore in 'USER_COLUMNS_%'
                ' is itself a LIKE wildcard for any single character, so the pattern matches
                ' slightly more than the literal prefix.
                Dim sqlCMD_Array() As String = {"CREATE TABLE `operations_easypay` (`id` int(11) NOT NULL AUTO_INCREMENT, `contract` varchar(100) DEFAULT NULL, `sum` varchar(10) DEFAULT NULL, `operation_id` varchar(45) DEFAULT NULL, `date` datetime DEFAULT NULL, `confirmed` bit(1) DEFAULT NULL, PRIMARY KEY (`id`), UNIQUE KEY `operation_id_UNIQUE` (`operation_id`) USING BTREE) ENGINE=MyISAM DEFAULT CHARSET=utf8;",
"CREATE TABLE `operations_privat` (`id`  int(11) NOT NULL AUTO_INCREMENT, `sum` decimal(18,2) NULL DEFAULT 0.00, `operation_id` varchar(64) CHARACTER SET utf8 COLLATE utf8_general_ci NULL DEFAULT '', `status` text CHARACTER SET utf8 COLLATE utf8_general_ci NULL, `actiondate` datetime NULL DEFAULT '2000-01-01 00:00:00', PRIMARY KEY (`id`)) ENGINE = MyISAM DEFAULT CHARACTER SET=utf8 COLLATE=utf8_general_ci AUTO_INCREMENT = 1;",
"CREATE TABLE `operations_city24` (`id` int(11) NOT NULL AUTO_INCREMENT, `contract` varchar(100) DEFAULT NULL, `sum` float(5,2) DEFAULT NULL, `operation_id` varchar(45) DEFAULT NULL, `date` datetime DEFAULT NULL, PRIMARY KEY (`id`), UNIQUE KEY `operation_id_UNIQUE` (`operation_id`) USING BTREE) ENGINE=MyISAM DEFAULT CHARSET=utf8;",
"CREATE TABLE `operations_telcell` (`id`  int(11) NOT NULL AUTO_INCREMENT, `sum` decimal(18,2) NULL DEFAULT 0.00, `operation_id` varchar(64) CHARACTER SET utf8 COLLATE utf8_general_ci NULL DEFAULT '', `status` text CHARACTER SET utf8 COLLATE utf8_general_ci NULL, `actiondate` datetime NULL DEFAULT '2000-01-01 00:00:00', PRIMARY KEY (`id`)) ENGINE = MyISAM DEFAULT CHARACTER SET=utf8 COLLATE=utf8_general_ci AUTO_INCREMENT = 1;",
"ALTER TABLE `groups` ADD COLUMN `usr_interface` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `first_free_ip2`;",
"ALTER TABLE `tarifs` ADD COLUMN `usr_interface` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `reserving_min_days`;",
"ALTER TABLE `logons` ADD COLUMN `result` tinyint(1) NOT NULL DEFAULT 1 AFTER `state`;",
"ALTER TABLE `stat` ADD COLUMN `shortguid2` mediumint(8) UNSIGNED NULL AFTER `usrpppip`;",
"DELETE FROM `workparams` WHERE `param_name` LIKE 'USER_COLUMNS_%';"}

                ' Takes the first cell of the first result row as the count, converted to Integer
                ' on assignment. Any exception while reading it jumps to the Catch before the
                ' loop, so in that case none of the batch is executed.
                Dim users_list_count As Integer = SQLobj.ReadSQLQuery("SELECT count(*) from `users_list`", False)(0)(0)
                ' Only an empty table is dropped and recreated, so the rebuild never discards user
                ' rows; a table with rows keeps its existing layout.
                If users_list_count = 0 Then
                    ' ReDim takes the new upper bound, not the length. With the nine statements
                    ' above, Length is 9, so the new upper bound is 10 and the array grows to 11
                    ' slots. Preserve keeps indices 0 to 8 and leaves 9 and 10 empty.
                    ReDim Preserve sqlCMD_Array(sqlCMD_Array.Length + 1)
                    ' Length - 2 and Length - 1 point exactly at the two new slots (9 and 10 in
                    ' that example). As a result, DROP runs before CREATE, and both run after
                    ' every fixed statement.
                    sqlCMD_Array(sqlCMD_Array.Length - 2) = "DROP TABLE `users_list`;"
                    ' The rebuilt table is keyed on `shortguid` (BIGINT, default 0), so at most
                    ' one row can exist per shortguid; the other data lives in MEDIUMTEXT columns.
                    sqlCMD_Array(sqlCMD_Array.Length - 1) = "CREATE TABLE `users_list` (`shortguid` BIGINT(20) NOT NULL DEFAULT '0', `user_type` SMALLINT(6) NOT NULL DEFAULT '1', `autorize` MEDIUMTEXT NULL, `billing` MEDIUMTEXT NULL, `day_traf_limits` MEDIUMTEXT NULL, `month_traf_limits` MEDIUMTEXT NULL, `personal_info` MEDIUMTEXT NULL, `time_billing_data` MEDIUMTEXT NULL, PRIMARY KEY (`shortguid`)) COLLATE='utf8_general_ci' ENGINE=MyISAM;"
                End If
                WinDoEvents()

                ' Statements run strictly in array order, one ExecuteSQL call each. An exception
                ' from any of them leaves the loop, skips the remaining statements and goes to the
                ' Catch.
                For Each sqlCMD As String In sqlCMD_Array
                    ' If the connection is lost between statements, a new SQL object is built with
                    ' fixed arguments and used for the rest of the loop. SQLobj is a ByVal
                    ' parameter, so the replacement stays local and the caller keeps its own
                    ' object.
                    If Not SQLobj.isConnected Then SQLobj = New SQL("", False, False, False, True, False, False, False, True, False, 0)
                    SQLobj.ExecuteSQL(sqlCMD, False)
                    WinDoEvents()
                Next
            End If
        Catch ex As Exception
            ' The exception is logged and not rethrown, so the caller gets no sign that the batch
            ' stopped part way. Statements that already ran stay applied, because MyISAM tables
            ' and DDL are not rolled back.
            ErrorToLog(ex, "", False, False, False)
        End Try

        ' Placed outside the Try, so the 999 ms pause happens on every path: no connection,
        ' success, or a logged failure.
        Threading.Thread.Sleep(999)
    End Sub
#End Region

#Region "UpdateDB апдейт на 139 мерсию"
    ''' <summary>
    ''' Applies the batch that backs up `moneys`, `tickets` and `cards`, restructures `tickets`, and
    ''' moves the database default and many text columns to utf8 with utf8_general_ci. It shares the
    ''' connection guard, execution loop, logging and pause with UpdateFrom176, but reads no data
    ''' before building its list.
    ''' </summary>
    Private Sub UpdateFrom175(SQLobj As SQL)
        Try
            If Not SQLobj.isConnected Then
                Dim _ActionCommand As New Settings.ConnectedTerminalInfo.ActionCommand(Strings(664) & NewLineConst & SQLobj.SQL_Status,
                                                                                       Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1L)
                If Not IsNothing(_ActionCommand) Then
                    Parent.CMD_Stack.Add(_ActionCommand)
                End If
            Else
                ' Later entries in the list below rely on earlier ones. The last two entries widen
                ' `actions` value1 to value3 and `actionslog` value1 to value3 and `initiator`,
                ' which earlier entries in the same array had set to tinytext, so those columns
                ' end up as text.
                Dim sqlCMD_Array() As String
                ' The suffix is the local time when the array is built: year_month_day, a space,
                ' then hour_minute_second. Because it sits inside backtick-quoted names, the space
                ' is legal. Runs in different seconds get separate backup tables, while a second
                ' run within the same second would hit names that already exist.
                Dim OldTablesSuffix As String = Now.ToString("yyyy_MM_dd HH_mm_ss")

                ' Each CREATE TABLE ... LIKE copies a table's structure and the following INSERT
                ' ... SELECT * copies all its rows. Both happen before the `tickets` ALTER that
                ' drops `ticketguid` and `ticketn`, so those values survive only in the backup.
                ' The added AUTO_INCREMENT `id` numbers existing tickets and becomes the primary
                ' key. ALTER DATABASE changes only the default for new tables, which is why the
                ' MODIFY COLUMN statements that follow convert the existing columns.
                sqlCMD_Array = {
"CREATE TABLE `moneys_old_" & OldTablesSuffix & "` LIKE `moneys`;",
"INSERT `moneys_old_" & OldTablesSuffix & "` SELECT * FROM `moneys`;",
"CREATE TABLE `tickets_old_" & OldTablesSuffix & "` LIKE `tickets`;",
"INSERT `tickets_old_" & OldTablesSuffix & "` SELECT * FROM `tickets`;",
"CREATE TABLE `cards_old_" & OldTablesSuffix & "` LIKE `cards`;",
"INSERT `cards_old_" & OldTablesSuffix & "` SELECT * FROM `cards`;",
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
                WinDoEvents()

                ' The same in-order loop as UpdateFrom176. Because the backup statements come
                ' first, a failure later in the list still leaves the copied tables in place.
                For Each sqlCMD As String In sqlCMD_Array
                    If Not SQLobj.isConnected Then SQLobj = New SQL("", False, False, False, True, False, False, False, True, False, 0)
                    SQLobj.ExecuteSQL(sqlCMD, False)
                    WinDoEvents()
                Next

            End If
        Catch ex As Exception
            ' After a failure part way, the backups and any ALTERs already executed remain, the
            ' rest are not applied, and only the log records where the run stopped.
            ErrorToLog(ex, "", False, False, False)
        End Try

        ' Runs on every path, as in UpdateFrom176.
        Threading.Thread.Sleep(999)
    End Sub
#End Region

End Class
End Namespace
