' Three routines move the database schema forward from older versions. Each sends a fixed, ordered
' list of MySQL statements through the SQL object it is given, then hands that object to a
' follow-up routine. When the connection is down at entry, no statements run; instead, an alert
' built from Strings(664) and the connection status is pushed onto Parent.CMD_Stack. Inside the
' loops, a lost connection is replaced by a new SQL object before the next statement, and every
' routine ends with a pause of just under one second. All three store DB_VER as 300, and the 206
' queue positions new search_tags columns after days_to_stop2, which only the 205 queue defines,
' so on a database lacking that column 205 has to run first.
Imports System.Threading

Namespace ZentaLia
Partial Friend Class UpdateDBWorker

#Region "Old versions updates"
    ''' <summary>
    ''' Schema step whose queue ends by storing DB_VER 300. It creates tables such as
    ''' operations_2click, who_was_active and receipts, extends search_tags one column at a time and
    ''' rescales moneys.moneytime. Any statement that throws ends the method through the Catch,
    ''' after which only the pause still runs.
    ''' </summary>
    Private Sub UpdateFrom206(SQLobj As SQL)
        Try
            ' This branch does not try to reconnect. A connection that is down at entry means no
            ' statement in the queue and no follow-up runs on this call, whereas a connection lost
            ' later is replaced inside the loop.
            If Not SQLobj.isConnected Then
                ' The alert text is Strings(664), a line break and the connection's SQL_Status, so
                ' the message carries the reported state of the failed connection.
                Dim act_alert As Settings.ConnectedTerminalInfo.ActionCommand = New Settings.ConnectedTerminalInfo.ActionCommand(Strings(664) & NewLineConst & SQLobj.SQL_Status, Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1L)
                If Not IsNothing(act_alert) Then
                    ' With no Parent there is nowhere to queue the alert, so it is dropped and the
                    ' method falls through to the pause with nothing logged.
                    If Not IsNothing(Parent) Then
                        Parent.CMD_Stack.Add(act_alert)
                    End If
                End If
            Else
                If Not SQLobj.isConnected Then SQLobj = New SQL("", False, False, False, True, False, False, False, True, False, 0)
                ' DB_VER is written last, after every schema change has been tried, so a stop or a
                ' lost connection before the end of the queue leaves the row as it was.
                Dim CMDQueue As String() = {"CREATE TABLE IF NOT EXISTS `operations_2click` (`id` int(11) NOT NULL AUTO_INCREMENT, `sum` decimal(18,2) NULL DEFAULT 0.00, `operation_id` varchar(64) CHARACTER SET utf8 COLLATE utf8_general_ci NULL DEFAULT '', `status` text CHARACTER SET utf8 COLLATE utf8_general_ci NULL, `actiondate` datetime NULL DEFAULT '2000-01-01 00:00:00', PRIMARY KEY (`id`)) ENGINE = MyISAM DEFAULT CHARACTER SET=utf8 COLLATE=utf8_general_ci AUTO_INCREMENT = 1;",
                                            "CREATE TABLE IF NOT EXISTS  `operations_sistema` (`id` int(11) NOT NULL AUTO_INCREMENT, `contract` varchar(100) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `sum` varchar(10) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `operation_id` varchar(255) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `date` datetime(0) NOT NULL, PRIMARY KEY (`id`) USING BTREE, UNIQUE INDEX `operationid`(`operation_id`) USING BTREE) ENGINE = MyISAM AUTO_INCREMENT = 0 CHARACTER SET = utf8 COLLATE = utf8_general_ci ROW_FORMAT = Dynamic;",
                                            "ALTER TABLE `search_tags` ADD COLUMN `money_account_guid` bigint(20) NOT NULL AFTER `days_to_stop2`, ADD COLUMN `money_account_name` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL AFTER `money_account_guid`;",
                                            "CREATE TABLE IF NOT EXISTS `money_accounts` (`id` bigint(20) NOT NULL, `name` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL, PRIMARY KEY (`id`)) ENGINE = MyISAM;",
                                            "CREATE TABLE IF NOT EXISTS `who_was_active` (`timeval` int(10) UNSIGNED NOT NULL, `shortguid` bigint(20) NOT NULL, PRIMARY KEY (`timeval`, `shortguid`) USING BTREE, INDEX `ind`(`shortguid`)) ENGINE = MyISAM;",
                                            "CREATE TABLE IF NOT EXISTS `who_was_enabled` (`timeval` int(10) UNSIGNED NOT NULL, `shortguid` bigint(20) NOT NULL, `state` tinyint(1) NOT NULL, PRIMARY KEY (`timeval`, `shortguid`, `state`) USING BTREE, INDEX `ind`(`shortguid`)) ENGINE = MyISAM;",
                                            "CREATE TABLE IF NOT EXISTS `bookmarks` (`user_id` bigint(20) NOT NULL);",
                                            "ALTER TABLE `operations_clickuz` DROP INDEX `operation_id_UNIQUE`;",
                                            "ALTER TABLE `operations_clickuz` MODIFY COLUMN `sum` float(10, 2) NULL DEFAULT NULL AFTER `status`;",
                                            "ALTER TABLE `search_tags` ADD COLUMN `recommended_pay` float(20, 2) NOT NULL AFTER `money_account_name`;",
                                            "CREATE TABLE IF NOT EXISTS `operations_initpro` (`uid` bigint(20) UNSIGNED NOT NULL, `command_id` tinytext NOT NULL, PRIMARY KEY (`uid`) USING BTREE) ENGINE = MyISAM CHARACTER SET = utf8 COLLATE = utf8_general_ci ROW_FORMAT = Fixed;",
                                            "ALTER TABLE `objects` ADD COLUMN `for_client` tinyint(1) NOT NULL DEFAULT 0 AFTER `file_size`;",
                                            "ALTER TABLE `search_tags` ADD COLUMN `hometel` mediumtext NOT NULL AFTER `recommended_pay`;",
                                            "CREATE TABLE IF NOT EXISTS `operations_paycomuz` (`id` int(11) NOT NULL AUTO_INCREMENT, `contract` varchar(100) NOT NULL, `sum` varchar(10) NOT NULL, `operation_id` varchar(255) NOT NULL, `date` datetime NOT NULL, `status` tinyint(5) NOT NULL COMMENT '1 - зареєстрований, 3 - авторизований, 4 - неуспішний, 5 - успішний', PRIMARY KEY (`id`) USING BTREE, UNIQUE KEY `operationid` (`operation_id`) USING BTREE) ENGINE=MyISAM AUTO_INCREMENT=1 DEFAULT CHARSET=utf8 ROW_FORMAT=DYNAMIC;",
                                            "ALTER TABLE `search_tags` ADD COLUMN `personal_fee_day` tinyint(2) NOT NULL AFTER `hometel`;",
                                            "ALTER TABLE `operations_paycomuz` ADD COLUMN `perform_time` datetime NOT NULL AFTER `status`, ADD COLUMN `cancel_time` datetime NOT NULL AFTER `perform_time`;",
                                            "CREATE TABLE IF NOT EXISTS `unknown_payments` (`id` bigint(18) NOT NULL, `moneytime` int(10) NOT NULL, `cash` float(18, 2) NOT NULL, `pay_type` smallint(3) UNSIGNED NOT NULL, `comment` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL) ENGINE = MyISAM;",
                                            "CREATE TABLE IF NOT EXISTS `receipts` (`id` bigint(20) UNSIGNED NOT NULL, `moneytime` int(10) NOT NULL, `usr` bigint(20) NOT NULL, `cash` float(18, 2) NOT NULL, `vat` float(5, 2) NOT NULL, PRIMARY KEY (`id`)) ENGINE = MyISAM;",
                                            "ALTER TABLE `receipts` MODIFY COLUMN `moneytime` bigint(13) NOT NULL AFTER `id`;",
                                            "ALTER TABLE `moneys` MODIFY COLUMN `moneytime` bigint(13) UNSIGNED NOT NULL DEFAULT 0 AFTER `user_name`;",
                                            "UPDATE `moneys` SET `moneytime` = `moneytime` * 1000 WHERE `moneytime` < 99999999999;",
                                            "INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '" & 300 & "') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '" & 300 & "';"}

                ' Order inside the queue matters. Each search_tags ADD COLUMN names the previous
                ' column in AFTER (days_to_stop2, then money_account_guid, money_account_name,
                ' recommended_pay, hometel), so reordering them makes the later ones fail.
                ' operations_paycomuz and receipts are created before they are altered.
                ' moneys.moneytime is widened to bigint(13) before it is multiplied by 1000: a
                ' value of 1600000000 becomes 1600000000000, thirteen digits, which needs the
                ' wider type. The WHERE limit of 99999999999 leaves thirteen-digit values alone,
                ' so a second run does not scale them again.
                WinDoEvents()
                ' Statements run one at a time in array order and their results are not checked. A
                ' statement MySQL rejects, such as an ADD COLUMN for a column that already exists
                ' on a rerun, does not stop the next one unless ExecuteSQL raises an exception.
                ' The CREATE TABLE IF NOT EXISTS statements, by contrast, are harmless to repeat.
                For Each SQLcmd As String In CMDQueue
                    ' The connection is tested before every statement and replaced with a fresh
                    ' SQL object when lost. SQLobj is passed ByVal, so the replacement only
                    ' changes this method's copy of the reference. The caller keeps its original
                    ' object, while the rest of the queue and the follow-up call below use the new
                    ' one.
                    If Not SQLobj.isConnected Then SQLobj = New SQL("", False, False, False, True, False, False, False, True, False, 0)
                    SQLobj.ExecuteSQL(SQLcmd, False)
                    WinDoEvents()
                Next

                ' Runs only after every statement in the queue has been attempted, so search_tags
                ' has had each ALTER up to personal_fee_day applied or rejected before this call
                ' receives the possibly replaced connection.
                ProcessSerachTagsTable(SQLobj, True)
            End If
        Catch ex As Exception
            ' An exception from any statement or from ProcessSerachTagsTable is logged here and
            ' abandons the rest of the queue. Statements already sent stay applied, since they ran
            ' one by one and nothing here wraps them in a transaction.
            ErrorToLog(ex, "", False, False, False)
        End Try
        ' Outside the Try, so the 999 ms pause happens on every path: after the alert, after a
        ' full run and after a logged exception.
        Thread.Sleep(999)

    End Sub

    ''' <summary>
    ''' Schema step that stores DB_VER 300 first, then adds tables including search_tags,
    ''' users_caller_id, telegram_users and several operations tables. It also adds columns to
    ''' groups and users_ip and changes trafstat.traftime to a nullable timestamp.
    ''' </summary>
    Private Sub UpdateFrom205(SQLobj As SQL)
        Try
            ' Same entry check as UpdateFrom206: without a live connection only the alert is
            ' queued, and neither the queue nor the follow-up runs.
            If Not SQLobj.isConnected Then
                Dim act_alert As Settings.ConnectedTerminalInfo.ActionCommand = New Settings.ConnectedTerminalInfo.ActionCommand(Strings(664) & NewLineConst & SQLobj.SQL_Status, Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1L)
                If Not IsNothing(act_alert) Then
                    If Not IsNothing(Parent) Then
                        Parent.CMD_Stack.Add(act_alert)
                    End If
                End If
            Else
                If Not SQLobj.isConnected Then SQLobj = New SQL("", False, False, False, True, False, False, False, True, False, 0)
                ' DB_VER is the first statement in this queue, so the version row reads 300 as
                ' soon as the loop starts, whatever becomes of the statements after it. The
                ' search_tags table created here ends with days_to_stop2, the column UpdateFrom206
                ' places its new columns after. The operations_mobidram statement takes its
                ' charset and collation from DBCharset: with DBCharset = "utf8" it ends DEFAULT
                ' CHARACTER SET=utf8 COLLATE=utf8_general_ci, whereas the other tables here
                ' hard-code utf8.
                Dim CMDQueue As String() = {"INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '" & 300 & "') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '" & 300 & "';",
                                           "ALTER TABLE `trafstat` MODIFY COLUMN `traftime` timestamp NULL DEFAULT NULL AFTER `out_traf`;",
                                           "CREATE TABLE IF NOT EXISTS  `users_caller_id` (`user_id` bigint(20) NOT NULL, `actiondate` int(11) NOT NULL, `acc_index` tinyint(3) UNSIGNED NOT NULL, `caller_id` tinytext NOT NULL) ENGINE = MyISAM CHARACTER SET = utf8 COLLATE = utf8_general_ci ROW_FORMAT = Dynamic;",
                                           "CREATE TABLE IF NOT EXISTS `telegram_users` (`shortguid2` mediumint(8) UNSIGNED NOT NULL, `telegram_id` bigint(18) NOT NULL, `allowed` int(1) NOT NULL, `last_command` tinyint(3) NOT NULL, PRIMARY KEY (`telegram_id`)) ENGINE = MyISAM CHARACTER SET = utf8 COLLATE = utf8_general_ci ROW_FORMAT = Dynamic;",
                                           "CREATE TABLE IF NOT EXISTS `search_tags` (`shortguid` bigint(20) NOT NULL, `client` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `login` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `fio` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `email` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `tel` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `tariff` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `group` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `ip` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `mac` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `contract` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `address` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `address2` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `comment` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `comment2` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `comment3` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `comment4` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `company` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `principal` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `legal_address` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `mailing_address` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `billing_address` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `ls` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `rs` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `inn` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `state` tinyint(1) UNSIGNED NOT NULL, `online` tinyint(1) UNSIGNED NOT NULL, `traffic_day_rx` float(25, 2) NOT NULL, `traffic_day_tx` float(25, 2) NOT NULL, `traffic_month_rx` float(25, 2) NOT NULL, `traffic_month_tx` float(25, 2) NOT NULL, `traffic_rx` float(25, 2) NOT NULL, `traffic_tx` float(25, 2) NOT NULL, `date1` int(11) UNSIGNED NOT NULL, `date2` int(11) UNSIGNED NOT NULL, `speed_rx` int(11) NOT NULL, `speed_tx` int(11) NOT NULL, `limits_rx` float(20, 2) NOT NULL, `limits_tx` float(20, 2) NOT NULL, `activity_time` int(11) UNSIGNED NOT NULL, `replanish_time` int(11) UNSIGNED NOT NULL, `creation_time` int(11) UNSIGNED NOT NULL, `personal_fee` float(20, 2) NOT NULL, `personal_credit` float(20, 2) NOT NULL, `days_to_stop` mediumint(255) UNSIGNED NOT NULL, `block_reason` smallint(6) NOT NULL, `on_promise_payment` tinyint(1) UNSIGNED NOT NULL, `pesonal_credit_algorithm` tinyint(1) UNSIGNED NOT NULL, `pesonal_fee_algorithm` tinyint(1) UNSIGNED NOT NULL, `tarif_guid` bigint(20) NOT NULL, `group_guid` bigint(20) NOT NULL, `balance` float(20, 2) NOT NULL, `days_to_stop2` int(11) NOT NULL, PRIMARY KEY (`shortguid`) USING BTREE) ENGINE = MyISAM CHARACTER SET = utf8 COLLATE = utf8_general_ci ROW_FORMAT = Dynamic;",
                                           "ALTER TABLE `groups` ADD COLUMN `display_index` mediumint(8) UNSIGNED NOT NULL AFTER `information`;",
                                           "CREATE TABLE IF NOT EXISTS `access_tokens` (`shortguid` bigint(18) NOT NULL, `token` tinytext NOT NULL, PRIMARY KEY (`shortguid`));",
                                           "ALTER TABLE `users_ip` ADD COLUMN `pool` bigint(20) NOT NULL AFTER `ip`;",
                                           "CREATE TABLE IF NOT EXISTS  `operations_mobidram` (`id` int(11) NOT NULL AUTO_INCREMENT, `sum` decimal(18,2) DEFAULT 0, `operation_id` varchar(64) CHARACTER SET utf8 COLLATE utf8_general_ci DEFAULT '', `status` TEXT CHARACTER SET utf8 COLLATE utf8_general_ci, `actiondate` datetime DEFAULT '2000-01-01 00:00:00', PRIMARY KEY (`id`)) ENGINE=MyISAM DEFAULT CHARACTER SET=" & DBCharset & " COLLATE=" & DBCharset & "_general_ci;",
                                           "CREATE TABLE IF NOT EXISTS `operations_clickuz` (`id` int(11) NOT NULL AUTO_INCREMENT, `status` varchar(100) CHARACTER SET utf8 COLLATE utf8_general_ci DEFAULT NULL, `sum` float(10,2) DEFAULT NULL, `operation_id` varchar(45) CHARACTER SET utf8 COLLATE utf8_general_ci DEFAULT NULL, `date` datetime DEFAULT NULL, PRIMARY KEY (`id`)) ENGINE=MyISAM DEFAULT CHARSET=utf8;",
                                           "CREATE TABLE IF NOT EXISTS `operations_ipayua` (`id` int(11) NOT NULL AUTO_INCREMENT, `contract` varchar(100) NOT NULL, `sum` varchar(10) NOT NULL, `operation_id` varchar(255) NOT NULL, `date` datetime NOT NULL, `status` tinyint(5) NOT NULL COMMENT '1 - зареєстрований, 3 - авторизований, 4 - неуспішний, 5 - успішний', PRIMARY KEY (`id`) USING BTREE, UNIQUE KEY `operationid` (`operation_id`) USING BTREE) ENGINE=MyISAM AUTO_INCREMENT=1 DEFAULT CHARSET=utf8 ROW_FORMAT=DYNAMIC;"}

                WinDoEvents()
                For Each SQLcmd As String In CMDQueue
                    ' As in UpdateFrom206, a lost connection is replaced before each statement,
                    ' and only the local SQLobj reference changes.
                    If Not SQLobj.isConnected Then SQLobj = New SQL("", False, False, False, True, False, False, False, True, False, 0)
                    SQLobj.ExecuteSQL(SQLcmd, False)
                    WinDoEvents()
                Next

                ' Called once the queue has run, so the search_tags table created above exists
                ' when this follow-up receives SQLobj, unless that CREATE was rejected.
                ProcessSerachTagsTable(SQLobj, True)

            End If
        Catch ex As Exception
            ' Logs the exception and abandons the remaining statements. DB_VER, sent first, has
            ' already been written by then if that first statement succeeded.
            ErrorToLog(ex, "", False, False, False)
        End Try
        Thread.Sleep(999)

    End Sub

    ''' <summary>
    ''' Schema step that stores DB_VER 300 first and rebuilds operations_vivawallet. It moves
    ''' tickets dates onto timestamp columns, adds columns to services, tarifs, cashiers, onoffline
    ''' and news, redefines the cards columns, then calls UpdTickets2.
    ''' </summary>
    Private Sub UpdateFrom204(SQLobj As SQL)
        Try
            If Not SQLobj.isConnected Then
                Dim act_alert As Settings.ConnectedTerminalInfo.ActionCommand = New Settings.ConnectedTerminalInfo.ActionCommand(Strings(664) & NewLineConst & SQLobj.SQL_Status, Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1L)
                If Not IsNothing(act_alert) Then
                    If Not IsNothing(Parent) Then
                        Parent.CMD_Stack.Add(act_alert)
                    End If
                End If
            Else
                If Not SQLobj.isConnected Then SQLobj = New SQL("", False, False, False, True, False, False, False, True, False, 0)
                ' Order matters at several points. DROP TABLE comes before CREATE TABLE IF NOT
                ' EXISTS for operations_vivawallet so the create builds the new layout rather than
                ' being skipped because the old table exists. The DROP has no IF EXISTS, so on a
                ' database without the table it is rejected, and the create still follows if
                ' ExecuteSQL does not throw. The two tickets UPDATEs reset dates between
                ' '0001-0-0' and '2000-1-1' to 2000-01-01 before tickettime and closedate become
                ' timestamp columns, whose range begins in 1970. The moneys statement names its
                ' schema explicitly, so it only reaches a database of that name.
                Dim CMDQueue As String() = {"INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '" & 300 & "') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '" & 300 & "';",
                                           "ALTER TABLE `mikrobill`.`moneys` MODIFY COLUMN `value1` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL AFTER `cash_name`;",
                                           "CREATE TABLE IF NOT EXISTS `operations_businessru` (`uid` bigint(20) UNSIGNED NOT NULL, `command_id` bigint(20) NOT NULL, PRIMARY KEY (`uid`) USING BTREE) ENGINE = MyISAM CHARACTER SET = utf8 COLLATE = utf8_general_ci ROW_FORMAT = Fixed;",
                                           "ALTER TABLE `operations` MODIFY COLUMN `sum` decimal(10, 2) NULL DEFAULT NULL AFTER `id`;",
                                           "DROP TABLE `operations_vivawallet`;",
                                           "CREATE TABLE IF NOT EXISTS `operations_vivawallet` (`id` int(11) NOT NULL AUTO_INCREMENT,`contract` varchar(100) CHARACTER SET utf8 COLLATE utf8_general_ci NULL DEFAULT NULL, `sum` float(5, 2) NULL DEFAULT NULL, `operation_id` varchar(45) CHARACTER SET utf8 COLLATE utf8_general_ci NULL DEFAULT NULL, `date` datetime NULL DEFAULT NULL, `success` tinyint(255) NULL, PRIMARY KEY (`id`) USING BTREE, UNIQUE INDEX `operation_id_UNIQUE`(`operation_id`) USING BTREE) ENGINE = MyISAM AUTO_INCREMENT = 1 CHARACTER SET = utf8 COLLATE = utf8_general_ci ROW_FORMAT = Dynamic;",
                                           "ALTER TABLE `services` ADD COLUMN `stopcost` float(18, 2) NOT NULL AFTER `grace_period`;",
                                           "ALTER TABLE `tarifs` ADD COLUMN `use_temporary_access` int(1) NOT NULL DEFAULT 0 AFTER `reserving_cost2`, ADD COLUMN `temporary_access_length` float(18, 2) NOT NULL AFTER `use_temporary_access`, ADD COLUMN `temporary_access_count_limit` int(11) NOT NULL AFTER `temporary_access_length`;",
                                           "ALTER TABLE `tickets` ADD COLUMN `alerttime` timestamp NOT NULL DEFAULT '2020-01-01 00:00:00' AFTER `filename`, ADD COLUMN `use_alert_time` bit(1) NOT NULL DEFAULT 0 AFTER `alerttime`;",
                                           "UPDATE `tickets` SET `closedate`='2000-1-1' WHERE `closedate` BETWEEN '0001-0-0' and '2000-1-1';",
                                           "UPDATE `tickets` SET `tickettime`='2000-1-1' WHERE `tickettime` BETWEEN '0001-0-0' and '2000-1-1';",
                                           "ALTER TABLE `tickets` MODIFY COLUMN `tickettime` timestamp NOT NULL DEFAULT '2000-01-01 00:00:00' AFTER `user_name`, MODIFY COLUMN `closedate` timestamp NOT NULL DEFAULT '2000-01-01 00:00:00' AFTER `ticketcomment2`;",
                                           "ALTER TABLE `tickets` MODIFY COLUMN `ticketstatus` bit(1) NOT NULL DEFAULT 0 AFTER `tickettext`, MODIFY COLUMN `ticketreaded` bit(1) NOT NULL DEFAULT 0 AFTER `ticketmaster`;",
                                           "ALTER TABLE `cashiers` ADD COLUMN `parent_master` bigint(20) UNSIGNED NOT NULL AFTER `availablefrom`;",
                                           "ALTER TABLE `cashiers` ADD COLUMN `parent_net_master` bigint(20) UNSIGNED NOT NULL AFTER `parent_master`;",
                                           "ALTER TABLE `onoffline` MODIFY COLUMN `actiontime` timestamp NOT NULL AFTER `user_name`;",
                                           "ALTER TABLE `onoffline` ADD COLUMN `duration` int(8) NOT NULL AFTER `user_login`;",
                                           "UPDATE `fields` SET `data_array` = '0' WHERE `field_type` = 5 AND `data_array` = '';",
                                           "ALTER TABLE `services` ADD COLUMN `can_deactivate` int(1) UNSIGNED NOT NULL AFTER `stopcost`;",
                                           "ALTER TABLE `news` ADD COLUMN `views` int(10) UNSIGNED NOT NULL DEFAULT 0 AFTER `linkedobjects`;",
                                           "UPDATE `tickets` SET `closedate` = '2000-1-1' WHERE (`closedate` BETWEEN '0-0-0 00:00:00' and '0002-11-24 23:59:59');",
                                           "CREATE TABLE IF NOT EXISTS  `operations_lugapay` (`id` int(11) NOT NULL AUTO_INCREMENT, `contract` varchar(100) CHARACTER SET utf8 COLLATE utf8_general_ci DEFAULT NULL, `sum` float(5,2) DEFAULT NULL, `operation_id` varchar(45) CHARACTER SET utf8 COLLATE utf8_general_ci DEFAULT NULL, `date` datetime DEFAULT NULL, PRIMARY KEY (`id`), UNIQUE KEY `operation_id_UNIQUE` (`operation_id`) USING BTREE) ENGINE=MyISAM DEFAULT CHARSET=utf8;",
                                           "ALTER TABLE `stock` MODIFY COLUMN `reserved` float(20, 5) NOT NULL DEFAULT '0.00' AFTER `base_balance`;",
                                           "ALTER TABLE `cards` MODIFY COLUMN `cardlogin` text CHARACTER SET utf8 COLLATE utf8_bin NOT NULL FIRST, MODIFY COLUMN `cardpassword` text CHARACTER SET utf8 COLLATE utf8_bin NOT NULL AFTER `cardlogin`, MODIFY COLUMN `cardpar` float(18, 2) NOT NULL AFTER `cardpassword`, MODIFY COLUMN `createdate` datetime(0) NOT NULL AFTER `activatedate`, MODIFY COLUMN `moneytype` text CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL AFTER `createdate`, MODIFY COLUMN `activator` text CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL AFTER `moneytype`, MODIFY COLUMN `params` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL AFTER `activator`, MODIFY COLUMN `cardno` bigint(18) NOT NULL AFTER `params`, MODIFY COLUMN `cardpar2` float(18, 2) NOT NULL AFTER `cardno`, MODIFY COLUMN `isenabled` int(1) NOT NULL AFTER `cardpar2`, MODIFY COLUMN `selling_point` bigint(20) NOT NULL DEFAULT 0 AFTER `isenabled`, MODIFY COLUMN `series` bigint(20) NOT NULL DEFAULT 0 AFTER `selling_point`;"}

                ' As in the 206 queue, some ADD COLUMN statements here depend on an earlier one in
                ' the same queue. services.can_deactivate goes after stopcost, and
                ' cashiers.parent_net_master goes after parent_master, both added a few statements
                ' before.
                WinDoEvents()
                For Each SQLcmd As String In CMDQueue
                    If Not SQLobj.isConnected Then SQLobj = New SQL("", False, False, False, True, False, False, False, True, False, 0)
                    SQLobj.ExecuteSQL(SQLcmd, False)
                    WinDoEvents()
                Next

                ' UpdTickets2 runs only after the whole queue. It sees tickets with alerttime and
                ' use_alert_time added and tickettime and closedate converted to timestamp,
                ' provided those statements succeeded, and it receives the possibly replaced
                ' connection.
                UpdTickets2(SQLobj)
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        ' Even on the alert path with no connection, the method still waits the full 999 ms before
        ' returning.
        Thread.Sleep(999)

    End Sub

#End Region

End Class
End Namespace
