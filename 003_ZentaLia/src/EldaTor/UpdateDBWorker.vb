' Upgrades a MySQL schema in fixed batches: each of the four UpdateFrom methods holds an array of
' SQL statements and runs them one by one through the SQL object passed in, with a row setting
' DB_VER to 316 always first. When the connection is closed on entry, no statement runs; the
' method instead queues an alert ActionCommand on Parent.CMD_Stack. Inside the loop, a dropped
' connection is replaced by a new SQL object before each statement. Any exception ends the batch
' where it occurs and goes to ErrorToLog, and every path ends with a 999 ms pause on the calling
' thread. UpdateFrom205 and UpdateFrom204 then pass the connection on to ProcessSerachTagsTable
' and UpdTickets2.
Imports System.Threading

Namespace ZentaLia
Partial Friend Class UpdateDBWorker
    ''' <summary>
    ''' Receives the alerts: a method that finds the connection closed adds an ActionCommand to
    ''' CMD_Stack here, and if Parent is Nothing the alert is not queued anywhere.
    ''' </summary>
    Public Parent As Settings.ConnectedTerminalInfo
    ''' <summary>
    ''' Inside the UpdateFrom methods, a parameter with the same name hides this field, so SQLobj
    ''' there means the argument, including any replacement made in the loop.
    ''' </summary>
    Friend SQLobj As SQL

#Region "Program"

    ''' <summary>
    ''' Records DB_VER and creates the caller-id, Telegram, search-tag, token and payment-operation
    ''' tables. It adds columns to `groups` and `users_ip`, changes `trafstat`.`traftime`, and then
    ''' fills the search tags through ProcessSerachTagsTable.
    ''' </summary>
    Private Sub UpdateFrom205(ByVal SQLobj As SQL)
        Try

            ' This check comes before anything else, so on a closed connection the only effects
            ' are the queued alert and the 999 ms sleep after the Try block.
            If Not SQLobj.isConnected Then
                ' The alert text is Strings(664), then a line break from NewLineConst, then the
                ' connection's SQL_Status, so the stored message is followed by the connection's
                ' current state.
                Dim act As New Settings.ConnectedTerminalInfo.ActionCommand(Strings(664) & NewLineConst & SQLobj.SQL_Status, Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1, False)
                If Not IsNothing(act) Then If Not IsNothing(Parent) Then Parent.CMD_Stack.Add(act)
            Else

                If Not SQLobj.isConnected Then
                    SQLobj = New SQL("", False, False, False, True, False, False, False, True, False, 0)
                End If

                ' The version row comes first, so DB_VER reads 316 once it runs, even if a later
                ' statement throws and ends the batch. ON DUPLICATE KEY UPDATE makes a repeated
                ' run overwrite the existing row instead of failing on the key. The
                ' `operations_mobidram` statement builds its charset and collation from DBCharset:
                ' with DBCharset "utf8" it reads CHARACTER SET=utf8 COLLATE=utf8_general_ci.
                Dim cmdSQLs As String() = {"INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '" & 316 & "') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '" & 316 & "';",
                                           "ALTER TABLE `trafstat` MODIFY COLUMN `traftime` timestamp NULL DEFAULT NULL AFTER `out_traf`;",
                                           "CREATE TABLE IF NOT EXISTS  `users_caller_id` (`user_id` bigint(20) NOT NULL, `actiondate` int(11) NOT NULL, `acc_index` tinyint(3) UNSIGNED NOT NULL, `caller_id` tinytext NOT NULL) ENGINE = MyISAM CHARACTER SET = utf8 COLLATE = utf8_general_ci ROW_FORMAT = Dynamic;",
                                           "CREATE TABLE IF NOT EXISTS `telegram_users` (`shortguid2` mediumint(8) UNSIGNED NOT NULL, `telegram_id` bigint(18) NOT NULL, `allowed` int(1) NOT NULL, `last_command` tinyint(3) NOT NULL, PRIMARY KEY (`telegram_id`)) ENGINE = MyISAM CHARACTER SET = utf8 COLLATE = utf8_general_ci ROW_FORMAT = Dynamic;",
                                           "CREATE TABLE IF NOT EXISTS `search_tags` (`shortguid` bigint(20) NOT NULL, `client` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `login` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `fio` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `email` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `tel` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `tariff` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `group` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `ip` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `mac` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `contract` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `address` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `address2` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `comment` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `comment2` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `comment3` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `comment4` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `company` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `principal` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `legal_address` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `mailing_address` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `billing_address` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `ls` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `rs` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `inn` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `state` tinyint(1) UNSIGNED NOT NULL, `online` tinyint(1) UNSIGNED NOT NULL, `traffic_day_rx` float(25, 2) NOT NULL, `traffic_day_tx` float(25, 2) NOT NULL, `traffic_month_rx` float(25, 2) NOT NULL, `traffic_month_tx` float(25, 2) NOT NULL, `traffic_rx` float(25, 2) NOT NULL, `traffic_tx` float(25, 2) NOT NULL, `date1` int(11) UNSIGNED NOT NULL, `date2` int(11) UNSIGNED NOT NULL, `speed_rx` int(11) NOT NULL, `speed_tx` int(11) NOT NULL, `limits_rx` float(20, 2) NOT NULL, `limits_tx` float(20, 2) NOT NULL, `activity_time` int(11) UNSIGNED NOT NULL, `replanish_time` int(11) UNSIGNED NOT NULL, `creation_time` int(11) UNSIGNED NOT NULL, `personal_fee` float(20, 2) NOT NULL, `personal_credit` float(20, 2) NOT NULL, `days_to_stop` mediumint(255) UNSIGNED NOT NULL, `block_reason` smallint(6) NOT NULL, `on_promise_payment` tinyint(1) UNSIGNED NOT NULL, `pesonal_credit_algorithm` tinyint(1) UNSIGNED NOT NULL, `pesonal_fee_algorithm` tinyint(1) UNSIGNED NOT NULL, `tarif_guid` bigint(20) NOT NULL, `group_guid` bigint(20) NOT NULL, `balance` float(20, 2) NOT NULL, `days_to_stop2` int(11) NOT NULL, PRIMARY KEY (`shortguid`) USING BTREE) ENGINE = MyISAM CHARACTER SET = utf8 COLLATE = utf8_general_ci ROW_FORMAT = Dynamic;",
                                           "ALTER TABLE `groups` ADD COLUMN `display_index` mediumint(8) UNSIGNED NOT NULL AFTER `information`;",
                                           "CREATE TABLE IF NOT EXISTS `access_tokens` (`shortguid` bigint(18) NOT NULL, `token` tinytext NOT NULL, PRIMARY KEY (`shortguid`));",
                                           "ALTER TABLE `users_ip` ADD COLUMN `pool` bigint(20) NOT NULL AFTER `ip`;",
                                           "CREATE TABLE IF NOT EXISTS  `operations_mobidram` (`id` int(11) NOT NULL AUTO_INCREMENT, `sum` decimal(18,2) DEFAULT 0, `operation_id` varchar(64) CHARACTER SET utf8 COLLATE utf8_general_ci DEFAULT '', `status` TEXT CHARACTER SET utf8 COLLATE utf8_general_ci, `actiondate` datetime DEFAULT '2000-01-01 00:00:00', PRIMARY KEY (`id`)) ENGINE=MyISAM DEFAULT CHARACTER SET=" & DBCharset & " COLLATE=" & DBCharset & "_general_ci;",
                                           "CREATE TABLE IF NOT EXISTS `operations_clickuz` (`id` int(11) NOT NULL AUTO_INCREMENT, `status` varchar(100) CHARACTER SET utf8 COLLATE utf8_general_ci DEFAULT NULL, `sum` float(10,2) DEFAULT NULL, `operation_id` varchar(45) CHARACTER SET utf8 COLLATE utf8_general_ci DEFAULT NULL, `date` datetime DEFAULT NULL, PRIMARY KEY (`id`)) ENGINE=MyISAM  AUTO_INCREMENT = 1 DEFAULT CHARSET=utf8;",
                                           "CREATE TABLE IF NOT EXISTS `operations_ipayua` (`id` int(11) NOT NULL AUTO_INCREMENT, `contract` varchar(100) NOT NULL, `sum` varchar(10) NOT NULL, `operation_id` varchar(255) NOT NULL, `date` datetime NOT NULL, `status` tinyint(5) NOT NULL COMMENT '1 - зареєстрований, 3 - авторизований, 4 - неуспішний, 5 - успішний', PRIMARY KEY (`id`) USING BTREE, UNIQUE KEY `operationid` (`operation_id`) USING BTREE) ENGINE=MyISAM AUTO_INCREMENT=1 DEFAULT CHARSET=utf8 ROW_FORMAT=DYNAMIC;"}
                ' Statements run strictly in array order. The CREATE TABLE IF NOT EXISTS lines do
                ' nothing on a repeat run, but the ALTER TABLE ADD COLUMN lines have no such
                ' guard, and MySQL rejects them once the column already exists.
                For Each q In cmdSQLs
                    ' The connection is checked again before every statement. A replacement made
                    ' here is assigned to the ByVal parameter, so it lives only inside this call,
                    ' and it is the object passed on after the loop.
                    If Not SQLobj.isConnected Then SQLobj = New SQL("", False, False, False, True, False, False, False, True, False, 0)
                    ' If ExecuteSQL throws, control jumps to the Catch, and the rest of the array
                    ' is skipped along with the call after the loop.
                    SQLobj.ExecuteSQL(q, False)
                Next

                ' Runs only after the loop, so `search_tags`, created by the fifth statement in
                ' the array, already exists when ProcessSerachTagsTable gets the connection.
                ProcessSerachTagsTable(SQLobj, True)

            End If
        Catch ex As Exception
            ' The exception is logged, not rethrown, so the caller gets no signal that the batch
            ' stopped partway.
            Call ErrorToLog(ex, "", False, False, False)
        End Try
        ' Placed outside the Try, so the pause happens on every path: not connected, finished, or
        ' failed.
        Thread.Sleep(999)
    End Sub

    ''' <summary>
    ''' Records DB_VER and reshapes `tickets`, `cards`, `operations`, `onoffline`, `stock` and
    ''' `moneys`. It adds columns to `services`, `tarifs`, `cashiers` and `news`, rebuilds
    ''' `operations_vivawallet`, and then calls UpdTickets2 on the same connection.
    ''' </summary>
    Private Sub UpdateFrom204(ByVal SQLobj As SQL)
        Try

            ' Same guard as in UpdateFrom205: a closed connection yields only the queued alert and
            ' the final sleep.
            If Not SQLobj.isConnected Then
                Dim act As New Settings.ConnectedTerminalInfo.ActionCommand(Strings(664) & NewLineConst & SQLobj.SQL_Status, Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1, False)
                If Not IsNothing(act) Then If Not IsNothing(Parent) Then Parent.CMD_Stack.Add(act)
            Else

                If Not SQLobj.isConnected Then
                    SQLobj = New SQL("", False, False, False, True, False, False, False, True, False, 0)
                End If

                ' DROP TABLE `operations_vivawallet` comes before its CREATE, so the table is
                ' rebuilt with the new definition and its rows are lost; MySQL rejects the DROP
                ' when the table is absent. The first two `tickets` UPDATEs run before the MODIFY
                ' COLUMN to timestamp, so that change meets 2000-01-01 in place of the older
                ' dates. `stock`.`reserved` (a tinyint(1) from UpdateFrom203) becomes float(20, 5)
                ' here, and `fields`, also created there, is updated.
                Dim cmdSQLs As String() = {"INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '" & 316 & "') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '" & 316 & "';",
                                           "ALTER TABLE `eldator`.`moneys` MODIFY COLUMN `value1` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL AFTER `cash_name`;",
                                           "CREATE TABLE IF NOT EXISTS `operations_businessru` (`uid` bigint(20) UNSIGNED NOT NULL, `command_id` bigint(20) NOT NULL, PRIMARY KEY (`uid`) USING BTREE) ENGINE = MyISAM CHARACTER SET = utf8 COLLATE = utf8_general_ci ROW_FORMAT = Fixed;",
                                           "ALTER TABLE `operations` MODIFY COLUMN `sum` decimal(10, 2) NULL DEFAULT NULL AFTER `id`;",
                                           "DROP TABLE `operations_vivawallet`;",
                                           "CREATE TABLE IF NOT EXISTS `operations_vivawallet` (`id` int(11) NOT NULL AUTO_INCREMENT,`contract` varchar(100) CHARACTER SET utf8 COLLATE utf8_general_ci NULL DEFAULT NULL, `sum` float(5, 2) NULL DEFAULT NULL, `operation_id` varchar(45) CHARACTER SET utf8 COLLATE utf8_general_ci NULL DEFAULT NULL, `date` datetime NULL DEFAULT NULL, `success` tinyint(255) NULL, PRIMARY KEY (`id`) USING BTREE, UNIQUE INDEX `operation_id_UNIQUE`(`operation_id`) USING BTREE) ENGINE = MyISAM AUTO_INCREMENT = 1 CHARACTER SET = utf8 COLLATE = utf8_general_ci ROW_FORMAT = Dynamic;",
                                           "ALTER TABLE `services` ADD COLUMN `stopcost` float(18, 2) NOT NULL AFTER `grace_period`;",
                                           "ALTER TABLE `tarifs` ADD COLUMN `use_temporary_access` int(1) NOT NULL DEFAULT 0 AFTER `reserving_cost2`, ADD COLUMN `temporary_access_length` float(18, 2) NOT NULL AFTER `use_temporary_access`, ADD COLUMN `temporary_access_count_limit` int(11) NOT NULL AFTER `temporary_access_length`;",
                                           "ALTER TABLE `tickets` ADD COLUMN `alerttime` timestamp NOT NULL DEFAULT '2020-01-01 00:00:00' AFTER `filename`, ADD COLUMN `use_alert_time` tinyint(1) NOT NULL DEFAULT 0 AFTER `alerttime`;",
                                           "UPDATE `tickets` SET `closedate`='2000-1-1' WHERE `closedate` BETWEEN '0001-0-0' and '2000-1-1';",
                                           "UPDATE `tickets` SET `tickettime`='2000-1-1' WHERE `tickettime` BETWEEN '0001-0-0' and '2000-1-1';",
                                           "ALTER TABLE `tickets` MODIFY COLUMN `tickettime` timestamp NOT NULL DEFAULT '2000-01-01 00:00:00' AFTER `user_name`, MODIFY COLUMN `closedate` timestamp NOT NULL DEFAULT '2000-01-01 00:00:00' AFTER `ticketcomment2`;",
                                           "ALTER TABLE `tickets` MODIFY COLUMN `ticketstatus` tinyint(1) NOT NULL DEFAULT 0 AFTER `tickettext`, MODIFY COLUMN `ticketreaded` tinyint(1) NOT NULL DEFAULT 0 AFTER `ticketmaster`;",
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

                ' Same per-statement order and reconnect check as in UpdateFrom205. A statement
                ' that throws ends this loop and also skips UpdTickets2.
                For Each q In cmdSQLs
                    ' The parameter is ByVal, so a new SQL object made here reaches UpdTickets2
                    ' below but never the caller.
                    If Not SQLobj.isConnected Then SQLobj = New SQL("", False, False, False, True, False, False, False, True, False, 0)
                    SQLobj.ExecuteSQL(q, False)
                Next

                ' Reached only when every statement ran without an exception, so the `tickets`
                ' columns and dates above are already in their new form.
                UpdTickets2(SQLobj)

            End If
        Catch ex As Exception
            ' Same as the other methods: the error is logged and the method still goes on to the
            ' sleep.
            Call ErrorToLog(ex, "", False, False, False)
        End Try
        Thread.Sleep(999)
    End Sub

    ''' <summary>
    ''' Creates `stock`, `stock_types`, `fields`, `speedtest`, `payment_params` and several
    ''' payment-operation tables, and widens `operations`.`sum`. Nothing is called after the loop.
    ''' </summary>
    Private Sub UpdateFrom203(ByVal SQLobj As SQL)
        Try

            If Not SQLobj.isConnected Then
                Dim act As New Settings.ConnectedTerminalInfo.ActionCommand(Strings(664) & NewLineConst & SQLobj.SQL_Status, Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1, False)
                If Not IsNothing(act) Then If Not IsNothing(Parent) Then Parent.CMD_Stack.Add(act)
            Else

                If Not SQLobj.isConnected Then
                    SQLobj = New SQL("", False, False, False, True, False, False, False, True, False, 0)
                End If

                ' The CREATE TABLE lines for `stock`, `fields`, `stock_types` and `speedtest` have
                ' no IF NOT EXISTS, so MySQL rejects them on a repeat run. Each ALTER places its
                ' column AFTER the one the previous ALTER added: `stock_types` gets pos,
                ' countable, measure, icon, and `stock` gets balance, base_balance, reserved.
                ' Names prefixed with `eldator`. address that schema whatever database the
                ' connection has selected.
                Dim cmdSQLs As String() = {"INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '" & 316 & "') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '" & 316 & "';",
                                           "CREATE TABLE `stock` (`id` bigint(20) UNSIGNED NOT NULL AUTO_INCREMENT, `parent` bigint(20) UNSIGNED NOT NULL, `data` varchar(8192) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `create_date` int(10) UNSIGNED NOT NULL, `creator` bigint(20) UNSIGNED NOT NULL, `linked_to` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, PRIMARY KEY (`id`) USING BTREE) ENGINE = MyISAM AUTO_INCREMENT = 9 CHARACTER SET = utf8 COLLATE = utf8_general_ci ROW_FORMAT = Dynamic;",
                                           "CREATE TABLE `fields` (`id` bigint(18) UNSIGNED NOT NULL, `field_name` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `field_type` smallint(2) UNSIGNED NOT NULL, `data_array` text CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `main` tinyint(1) NOT NULL, `pos` int(5) NOT NULL, PRIMARY KEY (`id`) USING BTREE) ENGINE = MyISAM CHARACTER SET = utf8 COLLATE = utf8_general_ci ROW_FORMAT = Dynamic;",
                                           "CREATE TABLE `stock_types` (`id` bigint(18) UNSIGNED NOT NULL, `name` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `comment` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `fields` text CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, PRIMARY KEY (`id`) USING BTREE) ENGINE = MyISAM CHARACTER SET = utf8 COLLATE = utf8_general_ci ROW_FORMAT = Dynamic;",
                                           "ALTER TABLE `stock_types` ADD COLUMN `pos` int(5) NOT NULL AFTER `fields`;",
                                           "ALTER TABLE `stock_types` ADD COLUMN `countable` tinyint(1) NOT NULL AFTER `pos`;",
                                           "ALTER TABLE `stock_types` ADD COLUMN `measure` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL AFTER `countable`;",
                                           "ALTER TABLE `stock` ADD COLUMN `balance` float(20, 5) NOT NULL AFTER `linked_to`;",
                                           "ALTER TABLE `stock_types` ADD COLUMN `icon` longblob NOT NULL AFTER `measure`;",
                                           "ALTER TABLE `stock` ADD COLUMN `base_balance` float(20, 5) NOT NULL AFTER `balance`;",
                                           "CREATE TABLE IF NOT EXISTS `operations_gosbanklnr` (`id` int(11) NOT NULL AUTO_INCREMENT, `sum` decimal(18, 2) NULL DEFAULT 0.00, `operation_id` varchar(64) CHARACTER SET utf8 COLLATE utf8_general_ci NULL DEFAULT '', `status` text CHARACTER SET utf8 COLLATE utf8_general_ci NULL, `actiondate` datetime NULL DEFAULT '2000-01-01 00:00:00', PRIMARY KEY (`id`) USING BTREE) ENGINE = MyISAM AUTO_INCREMENT = 1 CHARACTER SET = utf8 COLLATE = utf8_general_ci ROW_FORMAT = Dynamic;",
                                           "CREATE TABLE IF NOT EXISTS `operations_osmp_sbrf` (`id` int(11) NOT NULL AUTO_INCREMENT, `contract` varchar(100) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `sum` varchar(10) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `operation_id` varchar(255) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `date` datetime NOT NULL, PRIMARY KEY (`id`)) ENGINE=MyISAM DEFAULT CHARSET=utf8;",
                                           "CREATE TABLE IF NOT EXISTS `payment_params` (`id` bigint(0) UNSIGNED NOT NULL, `name` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `type` tinyint(255) NOT NULL, `params` text CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, PRIMARY KEY (`id`)) ENGINE = MyISAM CHARACTER SET = utf8 COLLATE = utf8_general_ci;",
                                           "CREATE TABLE IF NOT EXISTS  `operations_kassa24` (`id` int(11) NOT NULL AUTO_INCREMENT, `contract` varchar(100) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `sum` varchar(10) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `operation_id` varchar(255) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `date` datetime NOT NULL, PRIMARY KEY (`id`)) ENGINE=MyISAM DEFAULT CHARSET=utf8;",
                                           "ALTER TABLE `stock` ADD COLUMN `reserved` tinyint(1) NOT NULL DEFAULT 0 AFTER `base_balance`;",
                                           "CREATE TABLE IF NOT EXISTS `operations_prodamus` (`shortguid` bigint(18) NOT NULL, `user_name` varchar(255) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `amount` float(10, 2) NULL, `data_init` datetime NULL, `prodamus_id` bigint(18) NOT NULL) ENGINE = MyISAM CHARACTER SET = utf8 COLLATE = utf8_general_ci;",
                                           "ALTER TABLE `operations_prodamus` ADD COLUMN `id` bigint(0) UNSIGNED NOT NULL AUTO_INCREMENT FIRST, ADD PRIMARY KEY (`id`);",
                                           "ALTER TABLE `eldator`.`operations_prodamus` ADD COLUMN `status` tinyint(255) UNSIGNED NOT NULL DEFAULT 0 AFTER `prodamus_id`;",
                                           "CREATE TABLE `speedtest` (`id` bigint(18) NOT NULL AUTO_INCREMENT, `time` int(10) UNSIGNED NOT NULL, `guid` bigint(18) NOT NULL, `ip` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `spdlim` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `json` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, PRIMARY KEY (`id`) USING BTREE) ENGINE = MyISAM AUTO_INCREMENT = 1 CHARACTER SET = utf8 COLLATE = utf8_general_ci ROW_FORMAT = Dynamic;",
                                           "CREATE TABLE IF NOT EXISTS  `operations_globalmoney` (`id` int(11) NOT NULL AUTO_INCREMENT, `contract` varchar(100) CHARACTER SET utf8 COLLATE utf8_general_ci DEFAULT NULL, `sum` varchar(10) CHARACTER SET utf8 COLLATE utf8_general_ci DEFAULT NULL, `operation_id` varchar(45) CHARACTER SET utf8 COLLATE utf8_general_ci DEFAULT NULL, `date` datetime DEFAULT NULL, `confirmed` tinyint(1) DEFAULT NULL, PRIMARY KEY (`id`), UNIQUE KEY `operation_id_UNIQUE` (`operation_id`) USING BTREE) ENGINE=MyISAM DEFAULT CHARSET=utf8;",
                                           "ALTER TABLE `operations` MODIFY COLUMN `sum` decimal(10, 2) NULL DEFAULT NULL AFTER `id`;"}
                ' Same loop as the other methods; if any statement throws, the rest of this array
                ' is never applied.
                For Each q In cmdSQLs
                    ' A replacement connection made here stays local to this call, because the
                    ' parameter is ByVal.
                    If Not SQLobj.isConnected Then SQLobj = New SQL("", False, False, False, True, False, False, False, True, False, 0)
                    SQLobj.ExecuteSQL(q, False)
                Next

            End If
        Catch ex As Exception
            ' Logged without rethrowing, so a partly applied batch looks the same to the caller as
            ' a complete one.
            Call ErrorToLog(ex, "", False, False, False)
        End Try
        ' Runs on every path, including the not-connected one.
        Thread.Sleep(999)
    End Sub

    ''' <summary>
    ''' Records DB_VER, creates `toponyms` and `operations_ckassa`, and adds `toponyms`.`parent` and
    ''' `system_objects`.`quick_info`.
    ''' </summary>
    Private Sub UpdateFrom202(ByVal SQLobj As SQL)
        Try

            If Not SQLobj.isConnected Then
                Dim act As New Settings.ConnectedTerminalInfo.ActionCommand(Strings(664) & NewLineConst & SQLobj.SQL_Status, Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1, False)
                If Not IsNothing(act) Then If Not IsNothing(Parent) Then Parent.CMD_Stack.Add(act)
            Else

                If Not SQLobj.isConnected Then
                    SQLobj = New SQL("", False, False, False, True, False, False, False, True, False, 0)
                End If

                ' `toponyms` is created before the ALTER that adds `parent` AFTER `type`, so the
                ' ALTER finds both the table and the column it anchors to. On a repeat run, IF NOT
                ' EXISTS skips the CREATE, but MySQL rejects ADD COLUMN for a column that already
                ' exists.
                Dim cmdSQLs As String() = {"INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '" & 316 & "') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '" & 316 & "';",
                                           "CREATE TABLE IF NOT EXISTS `toponyms` (`id` int(10) UNSIGNED NOT NULL AUTO_INCREMENT, `name` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `type` smallint(255) NULL, PRIMARY KEY (`id`)) ENGINE = MyISAM AUTO_INCREMENT = 1 CHARACTER SET = utf8 COLLATE = utf8_general_ci;",
                                           "ALTER TABLE `toponyms` ADD COLUMN `parent` int(10) UNSIGNED NOT NULL AFTER `type`;",
                                           "ALTER TABLE `system_objects` ADD COLUMN `quick_info` mediumtext NOT NULL AFTER `object_data`;",
                                           "CREATE TABLE IF NOT EXISTS `operations_ckassa` (`id` int(11) NOT NULL AUTO_INCREMENT, `contract` varchar(100) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `sum` varchar(10) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `operation_id` varchar(255) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `date` datetime NOT NULL, PRIMARY KEY (`id`)) ENGINE=MyISAM DEFAULT CHARSET=utf8;"}
                ' Statements run in array order; an exception from any of them skips the rest.
                For Each q In cmdSQLs
                    ' A new SQL object assigned here replaces only the local ByVal parameter.
                    If Not SQLobj.isConnected Then SQLobj = New SQL("", False, False, False, True, False, False, False, True, False, 0)
                    SQLobj.ExecuteSQL(q, False)
                Next

            End If
        Catch ex As Exception
            ' The error is logged, and execution continues to the sleep below.
            Call ErrorToLog(ex, "", False, False, False)
        End Try
        ' The 999 ms pause follows the Try block, so it applies whether the batch ran, failed or
        ' never started.
        Thread.Sleep(999)
    End Sub

#End Region

End Class
End Namespace
