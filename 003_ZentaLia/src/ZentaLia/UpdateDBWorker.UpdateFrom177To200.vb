' Applies a chain of MySQL schema upgrades, one method per step; each sends a fixed list of
' statements through the SQL object it is given and writes DB_VER 300 into workparams. Each method
' first checks the connection. When it is down, the method queues an alert built from Strings(664)
' and the SQL status on Parent.CMD_Stack and changes nothing. Otherwise the statements run one at
' a time, a fresh SQL object replaces the local reference whenever the connection is down, and any
' exception ends the method through ErrorToLog. Later steps place columns AFTER columns that
' earlier steps create, such as services.display_index or cashiers.personal_params, so the methods
' must run from UpdateFrom177 through 178, 179 and 180 to UpdateFrom200.
Imports Microsoft.VisualBasic.CompilerServices
Imports ZentaLia.Core_Base
Namespace ZentaLia
Partial Class UpdateDBWorker

    ''' <summary>
    ''' Last step of the chain. After the common statement run it scans SHOW TABLES and gives tables
    ''' whose name contains trafflow2 a nullable host column after acc_index. Its cashiers ALTER
    ''' needs the personal_params column that UpdateFrom180 creates.
    ''' </summary>
    Private Sub UpdateFrom200(ByVal SQLobj As SQL)
        Try
top1:
            ' With no connection nothing is changed: an alert action carrying message 664 and the
            ' driver's status text is queued for Parent, and the method falls through to the final
            ' pause.
            If SQLobj.isConnected = False Then
                Dim msg = Strings(664) & NewLineConst & SQLobj.SQL_Status
                Dim Action_A = New Settings.ConnectedTerminalInfo.ActionCommand(msg, Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1L)
                If IsNothing(Action_A) = False Then
                    If IsNothing(Parent) = False Then
                        Parent.CMD_Stack.Add(Action_A)
                    End If
                End If
            Else
                ' DB_VER is written first. With ON DUPLICATE KEY UPDATE, a rerun overwrites the
                ' existing row instead of adding a second one, provided param_name has a unique or
                ' primary key. The plain CREATE TABLE statements expect their table to be absent;
                ' only operations_haypost, operations_yandexkassa and operations_sberbank use IF
                ' NOT EXISTS.
                Dim sqls = {"INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '" & 300 & "') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '" & 300 & "';",
                    "CREATE TABLE `actionslog2` (`id` int UNSIGNED NOT NULL AUTO_INCREMENT COMMENT 'Порядковый номер', `timeval` int(11) NOT NULL COMMENT 'UNIX-метка времени', `action` tinyint UNSIGNED NOT NULL COMMENT 'Действие', `initiator_type` tinyint NOT NULL, `initiator` bigint(17) UNSIGNED NOT NULL COMMENT 'Кассир-инициатор', `target`  bigint(17) NOT NULL COMMENT 'Цель, к которой применяется действие', `object` bigint(17) NOT NULL, `comment` text CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `comment2` text CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `comment3` text CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, PRIMARY KEY (`id`)) ENGINE=MyISAM ;",
                    "CREATE TABLE IF NOT EXISTS `operations_haypost` (`id` int(11) NOT NULL AUTO_INCREMENT, `contract` varchar(255) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `sum` float(255, 0) NOT NULL, `transaction_id` int(11) NOT NULL, `date` datetime NOT NULL, PRIMARY KEY (`id`) USING BTREE) ENGINE = MyISAM AUTO_INCREMENT = 1 CHARACTER SET = utf8 COLLATE = utf8_general_ci ROW_FORMAT = Compact;",
                    "CREATE TABLE `contacts` (`contact_name` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `contact_value` varchar(4096) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL) ENGINE=MyISAM;",
                    "ALTER TABLE `cashiers` ADD COLUMN `availablefrom` text CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL AFTER `personal_params`;",
                    "CREATE TABLE `operations_easypayam` (`id`  int(11) NOT NULL AUTO_INCREMENT, `contract` varchar(255) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `sum` float(255, 0) NOT NULL, `transaction_id` int(11) NOT NULL, `date` datetime NOT NULL, PRIMARY KEY (`id`)) ENGINE=MyISAM DEFAULT CHARACTER SET=utf8 COLLATE=utf8_general_ci AUTO_INCREMENT=1 CHECKSUM=0 ROW_FORMAT=Compact DELAY_KEY_WRITE=0;",
                    "CREATE TABLE `operations_kasservice` (`id` int(11) NOT NULL AUTO_INCREMENT, `sum` decimal(18,2) NULL DEFAULT 0.00, `operation_id` varchar(64) CHARACTER SET utf8 COLLATE utf8_general_ci NULL DEFAULT '', `status` text CHARACTER SET utf8 COLLATE utf8_general_ci NULL, `actiondate` datetime NULL DEFAULT '2000-01-01 00:00:00', PRIMARY KEY (`id`)) ENGINE=MyISAM DEFAULT CHARACTER SET=utf8 COLLATE=utf8_general_ci;",
                    "CREATE TABLE `omegatv_channels` (`channel_name` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `channel_image` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `subscription_id` smallint(5) UNSIGNED NOT NULL ) ENGINE=MyISAM DEFAULT CHARACTER SET=utf8 COLLATE=utf8_general_ci;",
                    "CREATE TABLE `omegatv_subscriptions` (`subscription_name` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `subscription_id` smallint(5) UNSIGNED NOT NULL) ENGINE=MyISAM DEFAULT CHARACTER SET=utf8 COLLATE=utf8_general_ci;",
                    "CREATE TABLE `tv24h_channels` (`channel_name` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `channel_image` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `subscription_id` smallint(5) UNSIGNED NOT NULL ) ENGINE=MyISAM DEFAULT CHARACTER SET=utf8 COLLATE=utf8_general_ci;",
                    "CREATE TABLE `tv24h_subscriptions` (`subscription_name` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `subscription_id` smallint(5) UNSIGNED NOT NULL) ENGINE=MyISAM DEFAULT CHARACTER SET=utf8 COLLATE=utf8_general_ci;",
                    "CREATE TABLE `refresh_db` (`do_refresh` smallint(1) NOT NULL) ENGINE=MEMORY;",
                    "CREATE TABLE IF NOT EXISTS `operations_yandexkassa` (`id` int(11) NOT NULL AUTO_INCREMENT, `shortguid` bigint(20) NOT NULL DEFAULT 0, `sum` decimal(18,2) DEFAULT 0.00, `operation_id` varchar(64) DEFAULT '', `status` text DEFAULT NULL, `actiondate` datetime DEFAULT '2000-01-01 00:00:00', PRIMARY KEY (`id`)) ENGINE=MyISAM DEFAULT CHARSET=utf8 AUTO_INCREMENT=1;",
                    "CREATE TABLE IF NOT EXISTS `operations_sberbank` (`id` int(11) NOT NULL AUTO_INCREMENT, `shortguid` bigint(20) NOT NULL DEFAULT 0, `sum` decimal(18,2) NULL DEFAULT 0.00, `operation_id` varchar(64) CHARACTER SET utf8 COLLATE utf8_general_ci NULL DEFAULT '', `status` text CHARACTER SET utf8 COLLATE utf8_general_ci NULL, `actiondate`  datetime NULL DEFAULT '2000-01-01 00:00:00', PRIMARY KEY (`id`)) ENGINE=MyISAM DEFAULT CHARACTER SET=utf8 COLLATE=utf8_general_ci;"
                               }

                If SQLobj.isConnected = False Then
                    ' SQLobj is passed ByVal, so this new object replaces only the local reference
                    ' and the caller keeps its own.
                    SQLobj = New SQL("", False, False, False, True, False, False, False, True, False, 0)
                End If
                WinDoEvents()
                ' Statements run strictly in array order, one call each. The connection is
                ' rechecked before each statement, so a drop between statements is met by a new
                ' SQL object before the next one runs.
                For Each sql_line In sqls
                    If SQLobj.isConnected = False Then
                        SQLobj = New SQL("", False, False, False, True, False, False, False, True, False, 0)
                    End If
                    SQLobj.ExecuteSQL(sql_line, False)
                    WinDoEvents()
                Next
                ' After the list, the table names are read back to find the tables named with
                ' trafflow2.
                Dim ret_value = SQLobj.ReadSQLQuery("SHOW TABLES", False)
                If IsNothing(ret_value) = False Then
                    ' Each row of the SHOW TABLES result is one table, and column 0 holds its
                    ' name.
                    For i = 0 To ret_value.Count - 1
                        If ret_value(0).ToString.Length > 0 Then
                            ' Contains matches the substring anywhere in the name, so a name with
                            ' text before or after trafflow2 also qualifies.
                            If ret_value(i)(0).ToString.Contains("trafflow2") Then
                                ' SHOW CREATE TABLE returns one row whose second field, index 1,
                                ' is the full CREATE statement text, which the host check below
                                ' searches.
                                Dim ret_value1 As String = CStr(SQLobj.ReadSQLQuery("SHOW CREATE TABLE `" & ret_value(i)(0) & "`", False)(0)(1))
                                If IsNothing(ret_value1) = False Then
                                    ' The definition is searched for the quoted column name
                                    ' `host`; a table that has it skips the ALTER.
                                    If ret_value1.ToLower.Contains("`host`") = False Then
                                        ' The inner Try keeps a failed ALTER on one table from
                                        ' ending the scan, so the remaining matching tables are
                                        ' still checked; its exception is dropped and not logged.
                                        Try
                                            SQLobj.ExecuteSQL("ALTER TABLE `" & ret_value(i)(0) & "` ADD COLUMN `host` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `acc_index`;", False)
                                        Catch ex As Exception
                                        End Try
                                    End If
                                End If
                            End If
                        End If
                    Next
                End If

            End If
        Catch ex As Exception
            ' Any exception thrown inside the Try stops the rest of the work; it is logged, and
            ' the method still reaches the pause below.
            ErrorToLog(ex, "", False, False, False)
        End Try
        ' The 999 ms pause sits after the Try block, so it runs whichever branch was taken,
        ' whether the upgrade succeeded or was logged as an error.
        Threading.Thread.Sleep(999)
    End Sub

    ''' <summary>
    ''' Adds file_size to objects (created by UpdateFrom178), creates actions_api and cashiers, and
    ''' adds services.grace_period after the display_index column from UpdateFrom179. It also
    ''' switches the login and password columns in cashiers, stat and cards to utf8_bin.
    ''' </summary>
    Private Sub UpdateFrom180(ByVal SQLobj As SQL)
        Try
top1:
            If SQLobj.isConnected = False Then
                Dim msg = Strings(664) & NewLineConst & SQLobj.SQL_Status
                Dim Action_A = New Settings.ConnectedTerminalInfo.ActionCommand(msg, Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1L)
                If IsNothing(Action_A) = False Then
                    Parent.CMD_Stack.Add(Action_A)
                End If
            Else
                ' The utf8_bin MODIFY statements make those columns compare byte by byte, so case
                ' differences count in lookups. The cashiers MODIFY must follow the CREATE TABLE
                ' for cashiers that sits two entries earlier.
                Dim sqls = {"INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '" & 300 & "') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '" & 300 & "';",
                    "ALTER TABLE `objects` ADD COLUMN `file_size` bigint NOT NULL DEFAULT -1 AFTER `object_data`;",
                    "CREATE TABLE `actions_api` (`id` bigint UNSIGNED NOT NULL AUTO_INCREMENT, `action` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `path` text CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `value` text CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `ret` text CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `time` int UNSIGNED NOT NULL, `processed`  smallint(1) NOT NULL DEFAULT 0, PRIMARY KEY (`id`)) ENGINE=MyISAM;",
                    "CREATE TABLE `cashiers` (`guid` bigint UNSIGNED NOT NULL, `login` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `password` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `enabled` tinyint(1) NOT NULL, `permission` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `linked_objects` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `tel` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `email`  tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `name` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `comment` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `use_talraren` tinyint(1) NOT NULL, `use_mikroremote` tinyint(1) NOT NULL, `created` int(11) UNSIGNED NOT NULL, `columns`  mediumtext NOT NULL, `personal_params` mediumtext NOT NULL, PRIMARY KEY (`guid`)) ENGINE=MyISAM DEFAULT CHARACTER SET=utf8 COLLATE=utf8_general_ci CHECKSUM=0 DELAY_KEY_WRITE=0;",
                    "ALTER TABLE `services` ADD COLUMN `grace_period` mediumint UNSIGNED NOT NULL DEFAULT 0 AFTER `display_index`;",
                    "ALTER TABLE `cashiers` MODIFY COLUMN `login` tinytext CHARACTER SET utf8 COLLATE utf8_bin NOT NULL AFTER `guid`, MODIFY COLUMN `password` tinytext CHARACTER SET utf8 COLLATE utf8_bin NOT NULL AFTER `login`;",
                    "ALTER TABLE `stat` MODIFY COLUMN `user_name` varchar(255) CHARACTER SET utf8 COLLATE utf8_bin NULL DEFAULT NULL FIRST, MODIFY COLUMN `user_pswd` text CHARACTER SET utf8 COLLATE utf8_bin NULL AFTER `user_name`;",
                    "ALTER TABLE `cards` MODIFY COLUMN `cardlogin` text CHARACTER SET utf8 COLLATE utf8_bin NULL FIRST, MODIFY COLUMN `cardpassword` text CHARACTER SET utf8 COLLATE utf8_bin NULL AFTER `cardlogin`;"
                               }

                If SQLobj.isConnected = False Then
                    SQLobj = New SQL("", False, False, False, True, False, False, False, True, False, 0)
                End If
                WinDoEvents()
                For Each sql_line In sqls
                    If SQLobj.isConnected = False Then
                        SQLobj = New SQL("", False, False, False, True, False, False, False, True, False, 0)
                    End If
                    SQLobj.ExecuteSQL(sql_line, False)
                    WinDoEvents()
                Next

            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Threading.Thread.Sleep(999)
    End Sub

    ''' <summary>
    ''' Creates the smotreshka tables and extends services, sms, tickets and tarifs.
    ''' services.service_type is placed after root_service from UpdateFrom177, and
    ''' tarifs.display_index after information from UpdateFrom178.
    ''' </summary>
    Private Sub UpdateFrom179(ByVal SQLobj As SQL)
        Try
top1:
            If SQLobj.isConnected = False Then
                Dim msg = Strings(664) & NewLineConst & SQLobj.SQL_Status
                Dim Action_A = New Settings.ConnectedTerminalInfo.ActionCommand(msg, Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1L)
                If IsNothing(Action_A) = False Then
                    Parent.CMD_Stack.Add(Action_A)
                End If
            Else
                ' Order matters within the list. smotreshka_channels is created before
                ' subscription_id is added after its channel_image. The services columns chain
                ' service_type, root_service2, tag and display_index, each placed AFTER the one
                ' added just before it.
                Dim sqls = {"INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '" & 300 & "') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '" & 300 & "';",
                    "CREATE TABLE `smotreshka_channels` (`channel_name` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `channel_image` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL);",
                    "CREATE TABLE `smotreshka_subscriptions` (`subscription_name` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `subscription_id` smallint UNSIGNED NOT NULL);",
                    "ALTER TABLE `services` ADD COLUMN `service_type` smallint UNSIGNED NOT NULL AFTER `root_service`;",
                    "ALTER TABLE `services` ADD COLUMN `root_service2` mediumtext NOT NULL AFTER `service_type`;",
                    "ALTER TABLE `smotreshka_channels` ADD COLUMN `subscription_id` smallint UNSIGNED NOT NULL AFTER `channel_image`;",
                    "ALTER TABLE `sms` ADD COLUMN `message_type` smallint UNSIGNED NOT NULL DEFAULT 0 AFTER `id`;",
                    "ALTER TABLE `tickets` MODIFY COLUMN `filename` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL AFTER `working_address`;",
                    "ALTER TABLE `services` ADD COLUMN `tag` mediumtext NOT NULL AFTER `root_service2`;",
                    "ALTER TABLE `services` ADD COLUMN `display_index` mediumint UNSIGNED NOT NULL AFTER `tag`;",
                    "ALTER TABLE `tarifs` ADD COLUMN `display_index` mediumint UNSIGNED NULL AFTER `information`;"
                               }

                If SQLobj.isConnected = False Then
                    SQLobj = New SQL("", False, False, False, True, False, False, False, True, False, 0)
                End If
                WinDoEvents()
                For Each sql_line In sqls
                    If SQLobj.isConnected = False Then
                        SQLobj = New SQL("", False, False, False, True, False, False, False, True, False, 0)
                    End If
                    SQLobj.ExecuteSQL(sql_line, False)
                    WinDoEvents()
                Next

            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Threading.Thread.Sleep(999)
    End Sub

    ''' <summary>
    ''' Adds columns to tarifs, groups and cards, creates smspay_log, objects and yandex_params, and
    ''' indexes moneys.user_name. UpdateFrom179 and UpdateFrom180 rely on the tarifs.information and
    ''' objects.object_data columns made here.
    ''' </summary>
    Private Sub UpdateFrom178(ByVal SQLobj As SQL)
        Try
top1:
            If SQLobj.isConnected = False Then
                Dim msg = Strings(664) & NewLineConst & SQLobj.SQL_Status
                Dim Action_A = New Settings.ConnectedTerminalInfo.ActionCommand(msg, Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1L)
                If IsNothing(Action_A) = False Then
                    Parent.CMD_Stack.Add(Action_A)
                End If
            Else
                ' cards.group is added as nullable, existing NULLs are set to 0, and only then is
                ' the column changed to NOT NULL DEFAULT 0, so no row holds NULL when the
                ' constraint arrives. Likewise, reserving_start_at_fee_date must exist before
                ' information is placed after it.
                Dim sqls = {"ALTER TABLE `tarifs` ADD COLUMN `reserving_start_at_fee_date` int(1) NULL AFTER `usr_interface`;",
                    "ALTER TABLE `tarifs` ADD COLUMN `information` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `reserving_start_at_fee_date`;",
                    "ALTER TABLE `groups` ADD COLUMN `information` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `usr_interface`;",
                    "ALTER TABLE `cards` ADD COLUMN `group` bigint(18) NULL AFTER `series`;",
                    "CREATE TABLE `smspay_log` (`id` bigint(20) UNSIGNED NOT NULL AUTO_INCREMENT, `actiondate` int(11) NOT NULL, `sms_text` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `finded_tags` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `result` smallint(1) NOT NULL, PRIMARY KEY (`id`)) ENGINE = MyISAM DEFAULT CHARACTER SET=utf8 COLLATE=utf8_general_ci ROW_FORMAT = COMPACT;",
                    "UPDATE `cards` SET `group`=0 WHERE `group` IS NULL;",
                    "ALTER TABLE `cards` MODIFY COLUMN `group` bigint(18) NOT NULL DEFAULT 0 AFTER `series`;",
                    "INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '" & 300 & "') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '" & 300 & "';",
                    "ALTER TABLE `moneys` ADD INDEX `ind1` (`user_name`);",
                    "CREATE TABLE `objects` (`id` int UNSIGNED NOT NULL AUTO_INCREMENT, `object_name` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `object_data` longblob NOT NULL, PRIMARY KEY (`id`));",
                    "CREATE TABLE `yandex_params` (`guid`  bigint(20) NOT NULL, `name` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `yandex_purse` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `key_1` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, PRIMARY KEY (`guid`)) ENGINE=MyISAM DEFAULT CHARACTER SET=utf8 COLLATE=utf8_general_ci CHECKSUM=0 ROW_FORMAT=DYNAMIC DELAY_KEY_WRITE=0;"
                               }

                If SQLobj.isConnected = False Then
                    SQLobj = New SQL("", False, False, False, True, False, False, False, True, False, 0)
                End If
                WinDoEvents()
                For Each sql_line In sqls
                    If SQLobj.isConnected = False Then
                        SQLobj = New SQL("", False, False, False, True, False, False, False, True, False, 0)
                    End If
                    SQLobj.ExecuteSQL(sql_line, False)
                    WinDoEvents()
                Next

            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Threading.Thread.Sleep(999)
    End Sub

    ''' <summary>
    ''' First step of the chain. It fills NULL corrected and basevalue in moneys with 0, keeps a
    ''' timestamped copy of moneys, renumbers uid as an auto-increment primary key and creates
    ''' payment log tables. When the second moneys column is not yet INT(...), it also appends a
    ''' rebuild that converts moneytime to Unix seconds.
    ''' </summary>
    Private Sub UpdateFrom177(ByVal SQLobj As SQL)
        Try
top1:
            If SQLobj.isConnected = False Then
                Dim msg = Strings(664) & NewLineConst & SQLobj.SQL_Status
                Dim Action_A = New Settings.ConnectedTerminalInfo.ActionCommand(msg, Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1L)
                If IsNothing(Action_A) = False Then
                    Parent.CMD_Stack.Add(Action_A)
                End If
            Else
                ' One stamp is shared by the backup table and the rebuild's new table; its format
                ' gives names like moneys_old_ followed by year_month_day hour_minute_second. The
                ' space in it is legal only because each use wraps the name in backticks.
                Dim t888 = Now.ToString("yyyy_MM_dd HH_mm_ss")
                Dim moneys_new As String = "`moneys_new_" & t888 & "`"

                ' The local time zone is used only for the base UTC offset added to timestamps in
                ' the rebuild.
                Dim ttz = TimeZoneInfo.Local
                ' The NULLs are filled before the copy, so the backup also holds the 0s. The copy
                ' is made before uid is dropped, so the old uid values survive only in
                ' moneys_old_. Re-adding uid as AUTO_INCREMENT makes MySQL number the existing
                ' rows afresh.
                Dim sqls = {"UPDATE `moneys` SET `corrected`=0 WHERE ISNULL(`corrected`);", "UPDATE `moneys` SET `basevalue`=0 WHERE ISNULL(`basevalue`);",
                    "CREATE TABLE `moneys_old_" & t888 & "` LIKE `moneys`;", "INSERT `moneys_old_" & t888 & "` SELECT * FROM `moneys`;",
                    "ALTER TABLE `moneys` DROP COLUMN `uid`;",
                    "ALTER TABLE `moneys` ADD COLUMN `uid` bigint UNSIGNED NOT NULL AUTO_INCREMENT AFTER `client_login`, ADD PRIMARY KEY (`uid`);",
                    "INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '" & 300 & "') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '" & 300 & "';",
                    "CREATE TABLE `operations_qiwi` (`id` int(11) NOT NULL AUTO_INCREMENT, `contract` varchar(100) NOT NULL, `sum` varchar(10) NOT NULL, `operation_id` varchar(255) NOT NULL, `date` datetime NOT NULL, PRIMARY KEY (`id`)) ENGINE=MyISAM DEFAULT CHARSET=utf8;",
                    "ALTER TABLE `services` ADD COLUMN `root_service` bigint NOT NULL DEFAULT 0 AFTER `comment`;",
                    "CREATE TABLE `operations_robokassa` (`id` int(10) unsigned NOT NULL AUTO_INCREMENT, `contract` varchar(255) NOT NULL, `sum` float NOT NULL, `datepay` datetime NOT NULL DEFAULT '1970-01-01 00:00:01', `inv_id` int(10) unsigned DEFAULT NULL, PRIMARY KEY (`id`)) ENGINE=MyISAM AUTO_INCREMENT=33 DEFAULT CHARSET=utf8 ROW_FORMAT=COMPACT;",
                    "CREATE TABLE `emailpay_log` (`id` bigint(20) UNSIGNED NOT NULL AUTO_INCREMENT, `actiondate` int(11) NOT NULL, `email_text` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `finded_tags` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `result` smallint(1) NOT NULL, PRIMARY KEY (`id`)) ENGINE = MyISAM DEFAULT CHARACTER SET=utf8 COLLATE=utf8_general_ci ROW_FORMAT = COMPACT;"
                               }

                If SQLobj.isConnected = False Then
                    SQLobj = New SQL("", False, False, False, True, False, False, False, True, False, 0)
                End If
                ' DESCRIBE returns one row per column in table order, so row 1 is the second
                ' column and field 1 is its type. If the result is Nothing or has fewer than two
                ' rows, the indexing throws and the catch logs it before any statement has run.
                Dim veri = SQLobj.ReadSQLQuery("DESCRIBE `moneys`;", False)
                ' This check runs before the list does, so it sees moneys as it was; an INT( type
                ' there means the rebuild is skipped.
                If veri(1)(1).ToString.ToUpper.StartsWith("INT(") = False Then
                    ' The stamp has one-second resolution. Pausing before taking it again gives
                    ' the clock time to move past the second used for the first moneys_old_ name,
                    ' so the second backup gets a different name and its CREATE does not collide.
                    Threading.Thread.Sleep(999)
                    ' ReDim with upper bound Length+4 grows the array by five: from 11 entries
                    ' (indexes 0 to 10) to 16 (0 to 15), so Length-5 through Length-1 are the new
                    ' slots 11 to 15. Preserve keeps the first 11 statements, which therefore run
                    ' before the rebuild.
                    ReDim Preserve sqls(sqls.Length + 4)
                    t888 = Now.ToString("yyyy_MM_dd HH_mm_ss")
                    sqls(sqls.Length - 5) = "CREATE TABLE `moneys_old_" & t888 & "` LIKE `moneys`;"
                    ' The new table takes MoneyTableCreateQuery with its table name swapped for
                    ' moneys_new, which was built before the pause and so keeps the first stamp.
                    sqls(sqls.Length - 4) = MoneyTableCreateQuery.Replace("`moneys`", moneys_new)
                    ' The SELECT has no column list, so its order must match
                    ' MoneyTableCreateQuery. The full base UTC offset (no daylight saving) is added
                    ' in seconds: for UTC+3 that is 10800, for UTC+05:30 19800.
                    sqls(sqls.Length - 3) = "INSERT " & moneys_new & " SELECT `user_name`,  (UNIX_TIMESTAMP(`moneytime`) + " & CLng(ttz.BaseUtcOffset.TotalSeconds) & "), `cash`, `cash_name`, `value1`, `actball`, `client_login`, `uid`, `actionid`, `actionsubid`, `corrected`, `basevalue`, `actionsubsubid`, `moneytype` FROM `moneys`;"
                    ' The drop runs only after the INSERT has copied the rows into the new table,
                    ' and the rename then puts the converted table under the moneys name.
                    sqls(sqls.Length - 2) = "DROP TABLE `moneys`;"
                    sqls(sqls.Length - 1) = "RENAME TABLE " & moneys_new & " TO `moneys`;"
                End If

                WinDoEvents()
                ' Runs all statements, including any appended rebuild, with the same reconnect
                ' check before each one.
                For Each sql_line In sqls
                    If SQLobj.isConnected = False Then
                        SQLobj = New SQL("", False, False, False, True, False, False, False, True, False, 0)
                    End If
                    SQLobj.ExecuteSQL(sql_line, False)
                    WinDoEvents()
                Next

            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Threading.Thread.Sleep(999)
    End Sub

End Class
End Namespace
