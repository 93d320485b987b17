' Three private steps of UpdateDBWorker move a database schema forward by running fixed lists of
' SQL statements strictly in array order. Each step takes an SQL object; if it is not connected,
' the step only queues an alert command on Parent's command stack. Otherwise it writes DB_VER as
' 300 in workparams and then runs the remaining statements one by one, building a fresh SQL object
' whenever the connection has dropped. UpdateFrom201 also calls UpdTickets first and afterwards
' adds a host column to trafflow2 tables on two connections. Every step logs exceptions through
' ErrorToLog and then pauses the calling thread for about one second.
Namespace ZentaLia
Partial Friend Class UpdateDBWorker

    ''' <summary>
    ''' Runs the statement list that creates the stock tables, the stock_types table, the field
    ''' tables and several operations tables, then extends them with ALTER statements.
    ''' </summary>
    Private Sub UpdateFrom203(ByVal SQLobj As SQL)
        Try
            ' A disconnected object is reported, not repaired: the alert branch runs no SQL at
            ' all, and the method still reaches the one-second sleep at the end.
            If Not SQLobj.isConnected = True Then
                ' The alert text is Strings(664), a line break and the connection's SQL_Status, so
                ' the alert carries the reason the connection failed.
                Dim cmd As New Settings.ConnectedTerminalInfo.ActionCommand(Strings(664) & NewLineConst & SQLobj.SQL_Status, Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1)
                If Not IsNothing(cmd) Then
                    ' With no Parent the alert is dropped silently, and the update is skipped
                    ' without any visible trace.
                    If Not IsNothing(Parent) Then
                        Parent.CMD_Stack.Add(cmd)
                    End If
                End If
            Else
                If Not SQLobj.isConnected = True Then
                    SQLobj = New SQL("", False, False, False, True, False, False, False, True, False, 0)
                End If
                ' Array order is execution order and carries dependencies: stock and stock_types
                ' are created before they are altered, and each ADD COLUMN ... AFTER names a
                ' column added by an earlier entry. For example, the chain is pos, then countable
                ' after pos, then measure after countable, then icon after measure; on stock it is
                ' balance, then base_balance, then reserved. The DB_VER row is an upsert, so when
                ' param_name holds a unique key a rerun overwrites the value instead of adding a
                ' second row.
                Dim SQLsl As String() = New String() {
                    "INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '" & 300 & "') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '" & 300 & "';",
                    "CREATE TABLE `stock` (`id` bigint(20) UNSIGNED NOT NULL AUTO_INCREMENT, `parent` bigint(20) UNSIGNED NOT NULL, `data` varchar(8192) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `create_date` int(10) UNSIGNED NOT NULL, `creator` bigint(20) UNSIGNED NOT NULL, `linked_to` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, PRIMARY KEY (`id`) USING BTREE) ENGINE = MyISAM AUTO_INCREMENT = 9 CHARACTER SET = utf8 COLLATE = utf8_general_ci ROW_FORMAT = Dynamic;",
                    "CREATE TABLE `fields` (`id` bigint(18) UNSIGNED NOT NULL, `field_name` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `field_type` smallint(2) UNSIGNED NOT NULL, `data_array` text CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `main` bit NOT NULL, `pos` int(5) NOT NULL, PRIMARY KEY (`id`) USING BTREE) ENGINE = MyISAM CHARACTER SET = utf8 COLLATE = utf8_general_ci ROW_FORMAT = Dynamic;",
                    "CREATE TABLE `stock_types` (`id` bigint(18) UNSIGNED NOT NULL, `name` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `comment` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `fields` text CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, PRIMARY KEY (`id`) USING BTREE) ENGINE = MyISAM CHARACTER SET = utf8 COLLATE = utf8_general_ci ROW_FORMAT = Dynamic;",
                    "ALTER TABLE `stock_types` ADD COLUMN `pos` int(5) NOT NULL AFTER `fields`;",
                    "ALTER TABLE `stock_types` ADD COLUMN `countable` bit(1) NOT NULL AFTER `pos`;",
                    "ALTER TABLE `stock_types` ADD COLUMN `measure` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL AFTER `countable`;",
                    "ALTER TABLE `stock` ADD COLUMN `balance` float(20, 5) NOT NULL AFTER `linked_to`;",
                    "ALTER TABLE `stock_types` ADD COLUMN `icon` longblob NOT NULL AFTER `measure`;",
                    "ALTER TABLE `stock` ADD COLUMN `base_balance` float(20, 5) NOT NULL AFTER `balance`;",
                    "CREATE TABLE IF NOT EXISTS `operations_gosbanklnr` (`id` int(11) NOT NULL AUTO_INCREMENT, `sum` decimal(18, 2) NULL DEFAULT 0.00, `operation_id` varchar(64) CHARACTER SET utf8 COLLATE utf8_general_ci NULL DEFAULT '', `status` text CHARACTER SET utf8 COLLATE utf8_general_ci NULL, `actiondate` datetime NULL DEFAULT '2000-01-01 00:00:00', PRIMARY KEY (`id`) USING BTREE) ENGINE = MyISAM AUTO_INCREMENT = 1 CHARACTER SET = utf8 COLLATE = utf8_general_ci ROW_FORMAT = Dynamic;",
                    "CREATE TABLE IF NOT EXISTS `operations_osmp_sbrf` (`id` int(11) NOT NULL AUTO_INCREMENT, `contract` varchar(100) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `sum` varchar(10) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `operation_id` varchar(255) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `date` datetime NOT NULL, PRIMARY KEY (`id`)) ENGINE=MyISAM DEFAULT CHARSET=utf8;",
                    "CREATE TABLE IF NOT EXISTS `payment_params` (`id` bigint(0) UNSIGNED NOT NULL, `name` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `type` tinyint(255) NOT NULL, `params` text CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, PRIMARY KEY (`id`)) ENGINE = MyISAM CHARACTER SET = utf8 COLLATE = utf8_general_ci;",
                    "CREATE TABLE IF NOT EXISTS  `operations_kassa24` (`id` int(11) NOT NULL AUTO_INCREMENT, `contract` varchar(100) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `sum` varchar(10) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `operation_id` varchar(255) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `date` datetime NOT NULL, PRIMARY KEY (`id`)) ENGINE=MyISAM DEFAULT CHARSET=utf8;",
                    "ALTER TABLE `stock` ADD COLUMN `reserved` bit(1) NOT NULL DEFAULT 0 AFTER `base_balance`;",
                    "CREATE TABLE IF NOT EXISTS `operations_prodamus` (`shortguid` bigint(18) NOT NULL, `user_name` varchar(255) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `amount` float(10, 2) NULL, `data_init` datetime NULL, `prodamus_id` bigint(18) NOT NULL) ENGINE = MyISAM CHARACTER SET = utf8 COLLATE = utf8_general_ci;",
                    "ALTER TABLE `operations_prodamus` ADD COLUMN `id` bigint(0) UNSIGNED NOT NULL AUTO_INCREMENT FIRST, ADD PRIMARY KEY (`id`);",
                    "ALTER TABLE `eldator`.`operations_prodamus` ADD COLUMN `status` tinyint(255) UNSIGNED NOT NULL DEFAULT 0 AFTER `prodamus_id`;",
                    "CREATE TABLE `speedtest` (`id` bigint(18) NOT NULL AUTO_INCREMENT, `time` int(10) UNSIGNED NOT NULL, `guid` bigint(18) NOT NULL, `ip` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `spdlim` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `json` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, PRIMARY KEY (`id`) USING BTREE) ENGINE = MyISAM AUTO_INCREMENT = 1 CHARACTER SET = utf8 COLLATE = utf8_general_ci ROW_FORMAT = Dynamic;",
                    "CREATE TABLE IF NOT EXISTS  `operations_globalmoney` (`id` int(11) NOT NULL AUTO_INCREMENT, `contract` varchar(100) CHARACTER SET utf8 COLLATE utf8_general_ci DEFAULT NULL, `sum` varchar(10) CHARACTER SET utf8 COLLATE utf8_general_ci DEFAULT NULL, `operation_id` varchar(45) CHARACTER SET utf8 COLLATE utf8_general_ci DEFAULT NULL, `date` datetime DEFAULT NULL, `confirmed` bit(1) DEFAULT NULL, PRIMARY KEY (`id`), UNIQUE KEY `operation_id_UNIQUE` (`operation_id`) USING BTREE) ENGINE=MyISAM DEFAULT CHARSET=utf8;",
                    "ALTER TABLE `operations` MODIFY COLUMN `sum` decimal(10, 2) NULL DEFAULT NULL AFTER `id`;"}
                WinDoEvents()
                ' Each string is sent on its own, so a failure partway leaves every earlier
                ' statement already applied; MyISAM tables, as used here, have no transactions to
                ' roll them back.
                For Each db_str As String In SQLsl
                    ' The check runs before every statement because the connection can drop during
                    ' a long list. SQLobj is passed ByVal, so replacing it here changes only the
                    ' local reference, and the caller keeps its old object.
                    If Not SQLobj.isConnected = True Then
                        SQLobj = New SQL("", False, False, False, True, False, False, False, True, False, 0)
                    End If
                    ' The result of ExecuteSQL is not inspected; only an exception that escapes it
                    ' stops the loop, through the outer Catch.
                    SQLobj.ExecuteSQL(db_str, False)
                    WinDoEvents()
                Next
            End If
        Catch ex As Exception
            ' Any escaping exception ends the step here, so statements after the failing one in
            ' the array are not run on this call.
            ErrorToLog(ex, "", False, False, False)
        End Try
        ' The sleep sits after the Try block, so it runs on success, on failure and on the
        ' disconnected path alike.
        Threading.Thread.Sleep(999)
    End Sub
    ''' <summary>
    ''' Same pattern as UpdateFrom203, with a shorter list: toponyms with its parent column, a
    ''' quick_info column on system_objects, and one operations table.
    ''' </summary>
    Private Sub UpdateFrom202(ByVal SQLobj As SQL)
        Try
            If Not SQLobj.isConnected = True Then
                Dim cmd As New Settings.ConnectedTerminalInfo.ActionCommand(Strings(664) & NewLineConst & SQLobj.SQL_Status, Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1)
                If Not IsNothing(cmd) Then
                    If Not IsNothing(Parent) Then
                        Parent.CMD_Stack.Add(cmd)
                    End If
                End If
            Else
                If Not SQLobj.isConnected = True Then
                    SQLobj = New SQL("", False, False, False, True, False, False, False, True, False, 0)
                End If
                ' toponyms is created with IF NOT EXISTS before parent is added AFTER `type`, so
                ' the ALTER always finds the table and its type column. The quick_info column goes
                ' AFTER object_data on system_objects, a table that UpdateFrom201 creates with
                ' that column.
                Dim SQLsl As String() = New String() {
                    "INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '" & 300 & "') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '" & 300 & "';",
                    "CREATE TABLE IF NOT EXISTS `toponyms` (`id` int(10) UNSIGNED NOT NULL AUTO_INCREMENT, `name` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `type` smallint(255) NULL, PRIMARY KEY (`id`)) ENGINE = MyISAM AUTO_INCREMENT = 1 CHARACTER SET = utf8 COLLATE = utf8_general_ci;",
                    "ALTER TABLE `toponyms` ADD COLUMN `parent` int(10) UNSIGNED NOT NULL AFTER `type`;",
                    "ALTER TABLE `system_objects` ADD COLUMN `quick_info` mediumtext NOT NULL AFTER `object_data`;",
                    "CREATE TABLE IF NOT EXISTS `operations_ckassa` (`id` int(11) NOT NULL AUTO_INCREMENT, `contract` varchar(100) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `sum` varchar(10) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `operation_id` varchar(255) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `date` datetime NOT NULL, PRIMARY KEY (`id`)) ENGINE=MyISAM DEFAULT CHARSET=utf8;"}
                WinDoEvents()
                ' The loop here matches the one in UpdateFrom203: reconnect if needed, execute,
                ' then call WinDoEvents before the next string.
                For Each db_str As String In SQLsl
                    If Not SQLobj.isConnected = True Then
                        SQLobj = New SQL("", False, False, False, True, False, False, False, True, False, 0)
                    End If
                    SQLobj.ExecuteSQL(db_str, False)
                    WinDoEvents()
                Next
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Threading.Thread.Sleep(999)
    End Sub

    ''' <summary>
    ''' The largest step. It runs UpdTickets, a statement list, and then a scan that adds a host
    ''' column to every trafflow2 table on the given connection and on a second SQL object.
    ''' </summary>
    Private Sub UpdateFrom201(ByVal SQLobj As SQL)
        Try
            If Not SQLobj.isConnected = True Then
                Dim cmd As New Settings.ConnectedTerminalInfo.ActionCommand(Strings(664) & NewLineConst & SQLobj.SQL_Status, Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1)
                If Not IsNothing(cmd) Then
                    If Not IsNothing(Parent) Then
                        Parent.CMD_Stack.Add(cmd)
                    End If
                End If
            Else
                If Not SQLobj.isConnected = True Then
                    SQLobj = New SQL("", False, False, False, True, False, False, False, True, False, 0)
                End If
                ' UpdTickets runs before DB_VER is written and before any table below exists, and
                ' it receives the current connection object.
                UpdTickets(SQLobj)
                ' The ordering matters for refresh_system_db: its do_refresh column is first
                ' widened to bigint, then made the primary key, and only then is initiator added
                ' AFTER do_refresh. The tarifs columns also chain: reserving_can_set_date goes
                ' after display_index, and reserving_cost2 goes after that.
                Dim SQLsl As String() = New String() {
                    "INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '" & 300 & "') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '" & 300 & "';",
                "CREATE TABLE IF NOT EXISTS `online_cashiers` (`cashier` bigint(18) NOT NULL , `session_id` varchar(255) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `ip`  tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `uptime` int(11) NOT NULL, `last_activity` int(11) NOT NULL, `infinite` bit(1) NOT NULL, PRIMARY KEY (`cashier`, `session_id`)) ENGINE=MyISAM DEFAULT CHARACTER SET=utf8 COLLATE=utf8_general_ci CHECKSUM=0 ROW_FORMAT=DYNAMIC DELAY_KEY_WRITE=0;",
                "CREATE TABLE IF NOT EXISTS `refresh_system_db` (`do_refresh` SMALLINT(1) NOT NULL) ENGINE = MEMORY CHARACTER SET = utf8 COLLATE = utf8_general_ci ROW_FORMAT = Fixed;",
                "CREATE TABLE  IF NOT EXISTS `system_objects` (`id` bigint(18) UNSIGNED NOT NULL, `object_type` SMALLINT(1) NOT NULL, `object_data` text(65536) NOT NULL, PRIMARY KEY (`id`) USING BTREE) ENGINE = MyISAM CHARACTER SET = utf8 COLLATE = utf8_general_ci ROW_FORMAT = Dynamic;",
                "CREATE TABLE IF NOT EXISTS `custom_menu` (`menu_id` smallint(0) NOT NULL, `menu_name` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `menu_value` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `in_new_window` bit(1) NOT NULL, `in_interface` bit(1) NOT NULL) ENGINE = MyISAM;",
                "CREATE TABLE IF NOT EXISTS `last_users` (`user_login` varchar(255) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `shortguid` bigint(18) NOT NULL, `creator_id` bigint(18) NOT NULL, `actiontime` bigint(20) NULL, PRIMARY KEY (`user_login`)) ENGINE = MyISAM CHARACTER SET = utf8 COLLATE = utf8_general_ci ROW_FORMAT = Dynamic;",
                "CREATE TABLE IF NOT EXISTS `operations_kaspi` (`id` int(11) NOT NULL AUTO_INCREMENT, `contract` varchar(100) NOT NULL, `sum` varchar(10) NOT NULL, `operation_id` varchar(255) NOT NULL, `date` datetime NOT NULL, PRIMARY KEY (`id`)) ENGINE=MyISAM DEFAULT CHARSET=utf8;",
                "ALTER TABLE `refresh_system_db` MODIFY COLUMN `do_refresh` bigint(18) NOT NULL FIRST;",
                "ALTER TABLE `smotreshka_channels` MODIFY COLUMN `subscription_id` int(10) UNSIGNED NOT NULL AFTER `channel_image`;",
                "ALTER TABLE `smotreshka_subscriptions` MODIFY COLUMN `subscription_id` int(10) UNSIGNED NOT NULL AFTER `subscription_name`;",
                "ALTER TABLE `omegatv_channels` MODIFY COLUMN `subscription_id` int(10) UNSIGNED NOT NULL AFTER `channel_image`;",
                "ALTER TABLE `omegatv_subscriptions` MODIFY COLUMN `subscription_id` int(10) UNSIGNED NOT NULL AFTER `subscription_name`;",
                "ALTER TABLE `tv24h_channels` MODIFY COLUMN `subscription_id` int(10) UNSIGNED NOT NULL AFTER `channel_image`;",
                "ALTER TABLE `tv24h_subscriptions` MODIFY COLUMN `subscription_id` int(10) UNSIGNED NOT NULL AFTER `subscription_name`;",
                "ALTER TABLE `refresh_system_db` ADD PRIMARY KEY (`do_refresh`);",
                "ALTER TABLE `tarifs` ADD COLUMN `reserving_can_set_date` int(1) NOT NULL AFTER `display_index`;",
                "ALTER TABLE `system_objects` ADD COLUMN `object_name` tinytext NOT NULL AFTER `id`;",
                "ALTER TABLE `refresh_system_db` ADD COLUMN `initiator` bigint(18) NOT NULL AFTER `do_refresh`;",
                "CREATE TABLE IF NOT EXISTS `last_tel_check` (`shortguid` bigint(18) UNSIGNED NOT NULL, `timeval` bigint(18) UNSIGNED NOT NULL, PRIMARY KEY (`shortguid`)) ENGINE = MyISAM;",
                "ALTER TABLE `tarifs` ADD COLUMN `reserving_cost2` float(18, 2) NOT NULL AFTER `reserving_can_set_date`;"}
                WinDoEvents()
                For Each db_str As String In SQLsl
                    If Not SQLobj.isConnected = True Then
                        SQLobj = New SQL("", False, False, False, True, False, False, False, True, False, 0)
                    End If
                    SQLobj.ExecuteSQL(db_str, False)
                    WinDoEvents()
                Next
                ' SHOW TABLES returns one row per table with the table name in column 0. A Nothing
                ' result skips the whole scan, and an empty result gives zero loop passes.
                Dim get_data = SQLobj.ReadSQLQuery("SHOW TABLES", False)
                If Not IsNothing(get_data) Then
                    For i As Integer = 0 To get_data.Count - 1
                        If get_data.Item(0).ToString.Length > 0 Then
                            ' The match is a substring test, so any name containing trafflow2 (for
                            ' example trafflow2 plus a suffix) is patched, not only an exact name.
                            If get_data.Item(i)(0).ToString.Contains("trafflow2") Then
                                ' Row 0, column 1 of SHOW CREATE TABLE is the full CREATE
                                ' statement for the table. Doubling backticks keeps the quoting
                                ' intact: a name a`b becomes `a``b`. This read has no inner Try,
                                ' so an exception here goes to the outer Catch and ends the rest
                                ' of the scan and the second-connection pass.
                                Dim rez As String = SQLobj.ReadSQLQuery("SHOW CREATE TABLE `" & get_data.Item(i)(0).ToString.Replace("`", "``") & "`", False)(0)(1)
                                If Not IsNothing(rez) Then
                                    ' The lowercased DDL is searched for the quoted column name
                                    ' `host`; a table that has it is skipped.
                                    If Not rez.ToLower.Contains("`host`") Then
                                        Try
                                            ' The new column is placed AFTER acc_index. The empty
                                            ' Catch discards any exception from this ALTER, for
                                            ' example on a table without acc_index, so the scan
                                            ' continues with the next table.
                                            SQLobj.ExecuteSQL("ALTER TABLE `" & get_data.Item(i)(0).ToString.Replace("`", "``") & "` ADD COLUMN `host` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `acc_index`;", False)
                                        Catch : End Try
                                    End If
                                End If
                            End If
                        End If
                    Next
                End If
                ' A separate SQL object is built with the seventh constructor argument set to
                ' True, unlike the main connections. It gets the same trafflow2 host pass,
                ' independent of SQLobj.
                Dim msSQL As New SQL("", False, False, False, True, False, True, False, True, False, 0)
                Try
                    ' If this second object is not connected, the pass is skipped with no alert
                    ' and no log entry, unlike the alert path at the top of the method.
                    If msSQL.isConnected Then
                        Dim get_data1 = msSQL.ReadSQLQuery("SHOW TABLES", False)
                        If Not IsNothing(get_data1) Then
                            For i As Integer = 0 To get_data1.Count - 1
                                If get_data1.Item(0).ToString.Length > 0 Then
                                    ' Same substring match as the first pass, applied to the table
                                    ' list of the second connection.
                                    If get_data1.Item(i)(0).ToString.Contains("trafflow2") Then
                                        ' The DDL text is again read from column 1 of the first
                                        ' row. Any exception in this pass, including this read,
                                        ' lands in the empty Catch that wraps the whole block, so
                                        ' it never reaches ErrorToLog.
                                        Dim rez As String = msSQL.ReadSQLQuery("SHOW CREATE TABLE `" & get_data1.Item(i)(0).ToString.Replace("`", "``") & "`", False)(0)(1)
                                        If Not IsNothing(rez) Then
                                            ' As in the first pass, a table whose lowercased DDL
                                            ' already contains the quoted column name host is left
                                            ' unchanged, so repeat runs add nothing.
                                            If Not rez.ToLower.Contains("`host`") Then
                                                Try
                                                    ' A per-table failure is swallowed here too, so one
                                                    ' table that cannot be altered does not stop the
                                                    ' others.
                                                    msSQL.ExecuteSQL("ALTER TABLE `" & get_data1.Item(i)(0).ToString.Replace("`", "``") & "` ADD COLUMN `host` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `acc_index`;", False)
                                                Catch : End Try
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    End If
                Catch : End Try
            End If
        Catch ex As Exception
            ' Only exceptions from the alert path, UpdTickets, the statement list or the first
            ' scan reach this log call.
            ErrorToLog(ex, "", False, False, False)
        End Try
        ' The same one-second pause as in the other steps follows, whatever path the method took.
        Threading.Thread.Sleep(999)
    End Sub

End Class
End Namespace
