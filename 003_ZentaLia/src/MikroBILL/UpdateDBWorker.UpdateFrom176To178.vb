' Three database schema migration steps. Each one takes an SQL connection and runs a fixed list of
' MySQL statements in order. If the connection is down at the start, an alert made from
' Strings(664) and the connection status is pushed onto Parent.CMD_Stack and no statement runs.
' Otherwise the list, sometimes extended after querying the current data or schema, is executed
' one statement at a time, and a new SQL object replaces the connection whenever it reports itself
' disconnected. Any exception is logged through Core_Base.ErrorToLog and ends the step, and every
' step finishes with a pause of almost one second.
Namespace ZentaLia
Partial Friend Class UpdateDBWorker

    ''' <summary>
    ''' Adds columns to tarifs, groups and cards, creates the smspay_log, objects and yandex_params
    ''' tables, indexes moneys by user_name and writes DB_VER 316 into workparams.
    ''' </summary>
    Private Sub UpdateFrom178(SQLobj As SQL)
        Try
            If SQLobj.isConnected = False Then
                ' The alert text is Strings(664), a newline, then the SQL_Status of the failed
                ' connection; nothing is executed on this path.
                Dim ActionD = New Settings.ConnectedTerminalInfo.ActionCommand(Core_Base.Strings(664) + Core_Base.NewLineConst + SQLobj.SQL_Status, Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1, False)
                If IsNothing(ActionD) = False Then
                    Parent.CMD_Stack.Add(ActionD)
                End If
            Else
                ' The order matters for cards.group: it is added as nullable, existing NULLs are
                ' set to 0, and only then is it changed to NOT NULL DEFAULT 0, so no existing row
                ' still holds NULL when the constraint is applied.
                Dim UpdateList As String() =
                    {
                                "ALTER TABLE `tarifs` ADD COLUMN `reserving_start_at_fee_date` int(1) NULL AFTER `usr_interface`;",
                                "ALTER TABLE `tarifs` ADD COLUMN `information` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `reserving_start_at_fee_date`;",
                                "ALTER TABLE `groups` ADD COLUMN `information` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `usr_interface`;",
                                "ALTER TABLE `cards` ADD COLUMN `group` bigint(18) NULL AFTER `series`;",
                                "CREATE TABLE `smspay_log` (`id` bigint(20) UNSIGNED NOT NULL AUTO_INCREMENT, `actiondate` int(11) NOT NULL, `sms_text` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `finded_tags` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `result` smallint(1) NOT NULL, PRIMARY KEY (`id`)) ENGINE = MyISAM DEFAULT CHARACTER SET=utf8 COLLATE=utf8_general_ci ROW_FORMAT = COMPACT;",
                                "UPDATE `cards` SET `group`=0 WHERE `group` IS NULL;",
                                "ALTER TABLE `cards` MODIFY COLUMN `group` bigint(18) NOT NULL DEFAULT 0 AFTER `series`;",
                                "INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '" & 316 & "') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '" & 316 & "';",
                                "ALTER TABLE `moneys` ADD INDEX `ind1` (`user_name`);",
                                "CREATE TABLE `objects` (`id` int UNSIGNED NOT NULL AUTO_INCREMENT, `object_name` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `object_data` longblob NOT NULL, PRIMARY KEY (`id`));",
                                "CREATE TABLE `yandex_params` (`guid`  bigint(20) NOT NULL, `name` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `yandex_purse` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `key_1` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, PRIMARY KEY (`guid`)) ENGINE=MyISAM DEFAULT CHARACTER SET=utf8 COLLATE=utf8_general_ci CHECKSUM=0 ROW_FORMAT=DYNAMIC DELAY_KEY_WRITE=0;"
                            }
                If SQLobj.isConnected = False Then SQLobj = New SQL("", False, False, False, True, False, False, False, True, False, 0)
                For Each s1 In UpdateList
                    ' Checked before every statement, so a connection that drops mid-list is
                    ' replaced by a fresh SQL object and the remaining statements still run.
                    If SQLobj.isConnected = False Then SQLobj = New SQL("", False, False, False, True, False, False, False, True, False, 0)
                    SQLobj.ExecuteSQL(s1, False)
                Next
            End If
        Catch ex As Exception
            ' An exception stops the loop, so statements after the failing one are not run; the
            ' error is only logged, not reported through CMD_Stack.
            Core_Base.ErrorToLog(ex, "", False, False, False)
        End Try
        ' Runs on every path, whether the step succeeded, failed or was skipped for lack of a
        ' connection.
        Threading.Thread.Sleep(999)
    End Sub
    ''' <summary>
    ''' Backs up moneys, zeroes NULL corrected and basevalue values, renumbers uid as an
    ''' auto-increment primary key and adds payment log tables. When DESCRIBE shows a non-INT type
    ''' in the inspected field, it also rebuilds moneys with moneytime converted to a Unix
    ''' timestamp.
    ''' </summary>
    Private Sub UpdateFrom177(SQLobj As SQL)
        Try
            If SQLobj.isConnected = False Then
                Dim ActionD = New Settings.ConnectedTerminalInfo.ActionCommand(Core_Base.Strings(664) + Core_Base.NewLineConst + SQLobj.SQL_Status, Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1, False)
                If IsNothing(ActionD) = False Then
                    Parent.CMD_Stack.Add(ActionD)
                End If
            Else
                ' The timestamp suffix contains a space, which is why every table name built from
                ' it is wrapped in backquotes.
                Dim drp As String = Now.ToString("yyyy_MM_dd HH_mm_ss")
                ' Already backquoted, so it can directly replace "`moneys`" inside
                ' MoneyTableCreateQuery below.
                Dim NewName = "`moneys_new_" + drp + "`"
                ' Only BaseUtcOffset is used later, so daylight saving is ignored in the moneytime
                ' conversion.
                Dim LClientTZinfo = TimeZoneInfo.Local
                ' The NULLs are cleared before the backup copy is taken, so moneys_old_ receives 0
                ' instead of NULL for corrected and basevalue. uid is dropped and re-added only
                ' after the copy, so the backup keeps the old uid values while moneys gets fresh
                ' sequential numbers.
                Dim UpdateList As String() =
                    {
                                "UPDATE `moneys` SET `corrected`=0 WHERE ISNULL(`corrected`);",
                                "UPDATE `moneys` SET `basevalue`=0 WHERE ISNULL(`basevalue`);",
                                "CREATE TABLE `moneys_old_" + drp + "` LIKE `moneys`;",
                                "INSERT `moneys_old_" + drp + "` SELECT * FROM `moneys`;",
                                "ALTER TABLE `moneys` DROP COLUMN `uid`;",
                                "ALTER TABLE `moneys` ADD COLUMN `uid` bigint UNSIGNED NOT NULL AUTO_INCREMENT AFTER `client_login`, ADD PRIMARY KEY (`uid`);",
                                "INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '" & 316 & "') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '" & 316 & "';",
                                "CREATE TABLE `operations_qiwi` (`id` int(11) NOT NULL AUTO_INCREMENT, `contract` varchar(100) NOT NULL, `sum` varchar(10) NOT NULL, `operation_id` varchar(255) NOT NULL, `date` datetime NOT NULL, PRIMARY KEY (`id`)) ENGINE=MyISAM DEFAULT CHARSET=utf8;",
                                "ALTER TABLE `services` ADD COLUMN `root_service` bigint NOT NULL DEFAULT 0 AFTER `comment`;",
                                "CREATE TABLE `operations_robokassa` (`id` int(10) unsigned NOT NULL AUTO_INCREMENT, `contract` varchar(255) NOT NULL, `sum` float NOT NULL, `datepay` datetime NOT NULL DEFAULT '1970-01-01 00:00:01', `inv_id` int(10) unsigned DEFAULT NULL, PRIMARY KEY (`id`)) ENGINE=MyISAM AUTO_INCREMENT=33 DEFAULT CHARSET=utf8 ROW_FORMAT=COMPACT;",
                                "CREATE TABLE `emailpay_log` (`id` bigint(20) UNSIGNED NOT NULL AUTO_INCREMENT, `actiondate` int(11) NOT NULL, `email_text` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `finded_tags` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `result` smallint(1) NOT NULL, PRIMARY KEY (`id`)) ENGINE = MyISAM DEFAULT CHARACTER SET=utf8 COLLATE=utf8_general_ci ROW_FORMAT = COMPACT;"
                            }
                If SQLobj.isConnected = False Then SQLobj = New SQL("", False, False, False, True, False, False, False, True, False, 0)
                ' The decision below uses field 1 of row 1 of the DESCRIBE result, taken as the
                ' type text of that column.
                Dim gtm = SQLobj.ReadSQLQuery("DESCRIBE `moneys`;", False)
                ' If that type text already starts with INT(, the rebuild is skipped and only the
                ' fixed list runs.
                If Not gtm(1)(1).ToString.ToUpper.StartsWith("INT(") Then
                    ' Waits almost a second before taking a new timestamp, so this second backup
                    ' name normally differs from the one already in the list.
                    Threading.Thread.Sleep(999)
                    ' ReDim takes an upper bound, so the length grows by five: 11 statements
                    ' become 16, and the new ones fill indices 11 to 15.
                    ReDim Preserve UpdateList(UpdateList.Length + 4)
                    drp = Now.ToString("yyyy_MM_dd HH_mm_ss")
                    UpdateList(UpdateList.Length - 5) = "CREATE TABLE `moneys_old_" + drp + "` LIKE `moneys`;"
                    ' Creates the new table under the timestamped name, using the column layout
                    ' that the INSERT below relies on.
                    UpdateList(UpdateList.Length - 4) = Core_Base.MoneyTableCreateQuery.Replace("`moneys`", NewName)
                    ' The SELECT list is positional and must follow the column order of
                    ' MoneyTableCreateQuery. The full local base offset in seconds is added,
                    ' without daylight saving. UTC+3 adds 10800; a +05:30 zone adds 19800.
                    UpdateList(UpdateList.Length - 3) = "INSERT " + NewName + " SELECT `user_name`,  (UNIX_TIMESTAMP(`moneytime`) + " & CLng(LClientTZinfo.BaseUtcOffset.TotalSeconds) & "), `cash`, `cash_name`, `value1`, `actball`, `client_login`, `uid`, `actionid`, `actionsubid`, `corrected`, `basevalue`, `actionsubsubid`, `moneytype` FROM `moneys`;"
                    ' The old table is dropped only after its rows have been copied into the new
                    ' one, and the rename then restores the moneys name.
                    UpdateList(UpdateList.Length - 2) = "DROP TABLE `moneys`;"
                    UpdateList(UpdateList.Length - 1) = "RENAME TABLE " + NewName + " TO `moneys`;"
                End If
                ' The appended rebuild statements run last, after the uid renumbering, so the
                ' copied uid values are the new auto-increment ones.
                For Each s1 In UpdateList
                    If SQLobj.isConnected = False Then SQLobj = New SQL("", False, False, False, True, False, False, False, True, False, 0)
                    SQLobj.ExecuteSQL(s1, False)
                Next
            End If
        Catch ex As Exception
            ' If an exception stops the loop between the DROP and the RENAME, moneys is gone and
            ' its rows remain only in the moneys_new_ and moneys_old_ tables.
            Core_Base.ErrorToLog(ex, "", False, False, False)
        End Try
        Threading.Thread.Sleep(999)
    End Sub
    ''' <summary>
    ''' Creates the easypay, privat, city24 and telcell operation tables, adds usr_interface, result
    ''' and shortguid2 columns, and removes every USER_COLUMNS_ setting from workparams.
    ''' </summary>
    Private Sub UpdateFrom176(SQLobj As SQL)
        Try
            If SQLobj.isConnected = False Then
                Dim ActionD = New Settings.ConnectedTerminalInfo.ActionCommand(Core_Base.Strings(664) + Core_Base.NewLineConst + SQLobj.SQL_Status, Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1, False)
                If IsNothing(ActionD) = False Then
                    Parent.CMD_Stack.Add(ActionD)
                End If
            Else
                Dim UpdateList As String() =
                    {
                                "CREATE TABLE `operations_easypay` (`id` int(11) NOT NULL AUTO_INCREMENT, `contract` varchar(100) DEFAULT NULL, `sum` varchar(10) DEFAULT NULL, `operation_id` varchar(45) DEFAULT NULL, `date` datetime DEFAULT NULL, `confirmed` tinyint(1) DEFAULT NULL, PRIMARY KEY (`id`), UNIQUE KEY `operation_id_UNIQUE` (`operation_id`) USING BTREE) ENGINE=MyISAM DEFAULT CHARSET=utf8;",
                                "CREATE TABLE `operations_privat` (`id`  int(11) NOT NULL AUTO_INCREMENT, `sum` decimal(18,2) NULL DEFAULT 0.00, `operation_id` varchar(64) CHARACTER SET utf8 COLLATE utf8_general_ci NULL DEFAULT '', `status` text CHARACTER SET utf8 COLLATE utf8_general_ci NULL, `actiondate` datetime NULL DEFAULT '2000-01-01 00:00:00', PRIMARY KEY (`id`)) ENGINE = MyISAM DEFAULT CHARACTER SET=utf8 COLLATE=utf8_general_ci AUTO_INCREMENT = 1;",
                                "CREATE TABLE `operations_city24` (`id` int(11) NOT NULL AUTO_INCREMENT, `contract` varchar(100) DEFAULT NULL, `sum` float(5,2) DEFAULT NULL, `operation_id` varchar(45) DEFAULT NULL, `date` datetime DEFAULT NULL, PRIMARY KEY (`id`), UNIQUE KEY `operation_id_UNIQUE` (`operation_id`) USING BTREE) ENGINE=MyISAM DEFAULT CHARSET=utf8;",
                                "CREATE TABLE `operations_telcell` (`id`  int(11) NOT NULL AUTO_INCREMENT, `sum` decimal(18,2) NULL DEFAULT 0.00, `operation_id` varchar(64) CHARACTER SET utf8 COLLATE utf8_general_ci NULL DEFAULT '', `status` text CHARACTER SET utf8 COLLATE utf8_general_ci NULL, `actiondate` datetime NULL DEFAULT '2000-01-01 00:00:00', PRIMARY KEY (`id`)) ENGINE = MyISAM DEFAULT CHARACTER SET=utf8 COLLATE=utf8_general_ci AUTO_INCREMENT = 1;",
                                "ALTER TABLE `groups` ADD COLUMN `usr_interface` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `first_free_ip2`;",
                                "ALTER TABLE `tarifs` ADD COLUMN `usr_interface` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `reserving_min_days`;",
                                "ALTER TABLE `logons` ADD COLUMN `result` tinyint(1) NOT NULL DEFAULT 1 AFTER `state`;",
                                "ALTER TABLE `stat` ADD COLUMN `shortguid2` mediumint(8) UNSIGNED NULL AFTER `usrpppip`;",
                                "DELETE FROM `workparams` WHERE `param_name` LIKE 'USER_COLUMNS_%';"
                            }
                ' Takes the row count from the first field of the first result row and converts it
                ' to Integer.
                Dim ulc As Integer = CInt(SQLobj.ReadSQLQuery("SELECT count(*) from `users_list`", False)(0)(0))
                ' Only an empty users_list is dropped and recreated with the new layout; a table
                ' that holds rows is left unchanged.
                If ulc = 0 Then
                    ' An upper bound one higher gives two new slots: 9 statements become 11, at
                    ' indices 9 and 10.
                    ReDim Preserve UpdateList(UpdateList.Length + 1)
                    UpdateList(UpdateList.Length - 2) = "DROP TABLE `users_list`;"
                    UpdateList(UpdateList.Length - 1) = "CREATE TABLE `users_list` (`shortguid` BIGINT(20) NOT NULL DEFAULT '0', `user_type` SMALLINT(6) NOT NULL DEFAULT '1', `autorize` MEDIUMTEXT NULL, `billing` MEDIUMTEXT NULL, `day_traf_limits` MEDIUMTEXT NULL, `month_traf_limits` MEDIUMTEXT NULL, `personal_info` MEDIUMTEXT NULL, `time_billing_data` MEDIUMTEXT NULL, PRIMARY KEY (`shortguid`)) COLLATE='utf8_general_ci' ENGINE=MyISAM;"
                End If
                For Each s1 In UpdateList
                    If SQLobj.isConnected = False Then SQLobj = New SQL("", False, False, False, True, False, False, False, True, False, 0)
                    ' DROP comes before CREATE in the list, so the new users_list is created only
                    ' after the old table is gone.
                    SQLobj.ExecuteSQL(s1, False)
                Next
            End If
        Catch ex As Exception
            Core_Base.ErrorToLog(ex, "", False, False, False)
        End Try
        ' The pause happens after logging as well, so a failed step takes as long as a successful
        ' one before it returns.
        Threading.Thread.Sleep(999)
    End Sub
End Class
End Namespace
