' Brings the application's MySQL schema forward in steps, each of which runs a fixed array of
' CREATE TABLE, ALTER TABLE and INSERT statements over the SQL object passed to it. Every step has
' the same shape. If the connection is down, it queues an alert on Parent.CMD_Stack and changes
' nothing. Otherwise it runs its statements in array order, rebuilding the connection before a
' statement whenever it has dropped, and then sleeps just under a second. The steps depend on each
' other through AFTER clauses: UpdateFrom201 modifies columns that UpdateFrom179 and UpdateFrom200
' create, UpdateFrom200 places a column after one from UpdateFrom180, and UpdateFrom180 places one
' after a column from UpdateFrom179. All four steps set the DB_VER row to 316, and UpdateFrom201
' and UpdateFrom200 also add a nullable host column to trafflow2 tables that lack one.
Imports System.IO
Imports System.Threading

Namespace ZentaLia
Partial Friend Class UpdateDBWorker

    ''' <summary>
    ''' Runs UpdTickets, then the sqlstring1 statements, then the trafflow2 host-column pass twice:
    ''' once over SQLobj and once over a second connection, BSQLobj. An exception outside the inner
    ''' Try blocks ends all remaining work and is logged by the outer Catch.
    ''' </summary>
    Private Sub UpdateFrom201(SQLobj As SQL)
        Try
            If Not SQLobj.isConnected Then
                ' The alert text joins entry 664 of Strings, a newline and SQLobj.SQL_Status, so
                ' the queued message carries the connection's own status text.
                Dim Newcommand = New Settings.ConnectedTerminalInfo.ActionCommand(Strings(664) & NewLineConst & SQLobj.SQL_Status, Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1L, False)
                If Not IsNothing(Newcommand) Then
                    ' Parent is checked for Nothing here and in UpdateFrom200, so a missing Parent
                    ' simply drops the alert instead of raising an exception.
                    If Not IsNothing(Parent) Then
                        Parent.CMD_Stack.Add(Newcommand)
                    End If
                End If
            Else
                ' This branch is reached only when isConnected was True, so the rebuild fires only
                ' if the connection dropped between the two checks. Every rebuild in this file
                ' passes the same constructor arguments; only BSQLobj differs.
                If Not SQLobj.isConnected Then SQLobj = New SQL("", False, False, False, True, False, False, False, True, False, 0)

                ' UpdTickets runs on the same SQLobj before any statement in sqlstring1, so it
                ' sees the schema as it stood before this step.
                UpdTickets(SQLobj)

                ' DB_VER is the last statement, so it is written after the schema changes run.
                ' ON DUPLICATE KEY makes repeated runs overwrite the row instead of failing. Order
                ' inside the array matters. `system_objects` must exist before `object_name` is
                ' added to it. `do_refresh` becomes bigint before the primary key is added, and
                ' `initiator` is placed AFTER it. `reserving_cost2` is placed AFTER
                ' `reserving_can_set_date`, so those two must stay in sequence.
                Dim sqlstring1 = {"CREATE TABLE IF NOT EXISTS `online_cashiers` (`cashier` bigint(18) NOT NULL , `session_id` varchar(255) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `ip`  tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `uptime` int(11) NOT NULL, `last_activity` int(11) NOT NULL, `infinite` tinyint(1) NOT NULL, PRIMARY KEY (`cashier`, `session_id`)) ENGINE=MyISAM DEFAULT CHARACTER SET=utf8 COLLATE=utf8_general_ci CHECKSUM=0 ROW_FORMAT=DYNAMIC DELAY_KEY_WRITE=0;",
"CREATE TABLE IF NOT EXISTS `refresh_system_db` (`do_refresh` SMALLINT(1) NOT NULL) ENGINE = MEMORY CHARACTER SET = utf8 COLLATE = utf8_general_ci ROW_FORMAT = Fixed;",
"CREATE TABLE  IF NOT EXISTS `system_objects` (`id` bigint(18) UNSIGNED NOT NULL, `object_type` SMALLINT(1) NOT NULL, `object_data` text(65536) NOT NULL, PRIMARY KEY (`id`) USING BTREE) ENGINE = MyISAM CHARACTER SET = utf8 COLLATE = utf8_general_ci ROW_FORMAT = Dynamic;",
"CREATE TABLE IF NOT EXISTS `custom_menu` (`menu_id` smallint(0) NOT NULL, `menu_name` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `menu_value` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `in_new_window` tinyint(1) NOT NULL, `in_interface` tinyint(1) NOT NULL) ENGINE = MyISAM;",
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
"ALTER TABLE `tarifs` ADD COLUMN `reserving_cost2` float(18, 2) NOT NULL AFTER `reserving_can_set_date`;",
"INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '" & 316 & "') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '" & 316 & "';"}

                ' Each element of lists is one Object() row from SHOW TABLES, and element 0 of
                ' that row is the table name.
                Dim lists As List(Of Object())
                ' Each statement is sent on its own. If ExecuteSQL raises an exception, the rest
                ' of the array and both trafflow2 passes are skipped, and control goes to the
                ' outer Catch.
                For Each sqlstr As String In sqlstring1
                    ' Checking before every statement, not just once, lets a connection lost
                    ' partway through the list be replaced before the next statement. The
                    ' statement that was running when it dropped is not retried.
                    If Not SQLobj.isConnected Then SQLobj = New SQL("", False, False, False, True, False, False, False, True, False, 0)
                    SQLobj.ExecuteSQL(sqlstr, False)
                Next
                ' The table scan comes after the statement loop, so any table the loop created is
                ' already in the list.
                lists = SQLobj.ReadSQLQuery("SHOW TABLES", False)
                If Not IsNothing(lists) Then
                    For i = 0 To lists.Count - 1
                        If lists(0).ToString.Length > 0 Then
                            ' Contains matches a substring, so every table whose name includes
                            ' trafflow2 anywhere is processed, not only a table named exactly
                            ' trafflow2.
                            If lists(i)(0).ToString.Contains("trafflow2") Then
                                ' SHOW CREATE TABLE returns one row whose element 0 is the table
                                ' name and element 1 is the full CREATE TABLE text; (0)(1) picks
                                ' that text. This read is outside the inner Try, so a failure here
                                ' ends the scan through the outer Catch.
                                Dim CreateTableCmd As String = CStr(SQLobj.ReadSQLQuery("SHOW CREATE TABLE `" & lists(i)(0) & "`", False)(0)(1))
                                ' The search text includes the closing backtick, so a table with a
                                ' column named `hostname` does not count as having `host` and
                                ' still gets the column added.
                                If Not IsNothing(CreateTableCmd) Then
                                    ' The test looks for the quoted column name `host` in the
                                    ' DDL, case-insensitively; if present, the ALTER is skipped.
                                    If Not CreateTableCmd.ToLower.Contains("`host`") Then
                                        Try
                                            ' The new column goes after acc_index, so the table
                                            ' must already have an acc_index column. Any failure
                                            ' of this ALTER is swallowed by the empty Catch, and
                                            ' the loop moves on to the next table.
                                            SQLobj.ExecuteSQL("ALTER TABLE `" & lists(i)(0) & "` ADD COLUMN `host` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `acc_index`;", False)
                                        Catch ex As Exception
                                        End Try
                                    End If
                                End If
                            End If
                        End If
                    Next
                End If
                ' BSQLobj is a separate connection whose seventh constructor argument is True
                ' rather than False, and the same host-column pass is repeated over whatever
                ' database it reaches. It is only created if everything above finished without an
                ' exception.
                Dim BSQLobj = New SQL("", False, False, False, True, False, True, False, True, False, 0)
                ' If BSQLobj is not connected, the pass is skipped with no alert. Any exception
                ' inside it is dropped by the empty Catch, so nothing from this pass reaches
                ' ErrorToLog.
                Try
                    If BSQLobj.isConnected Then
                        Dim lists2 = BSQLobj.ReadSQLQuery("SHOW TABLES", False)
                        If Not IsNothing(lists2) Then
                            For i = 0 To lists2.Count - 1
                                If lists2(0).ToString.Length > 0 Then
                                    If lists2(i)(0).ToString.Contains("trafflow2") Then
                                        Dim CreateTableCmd As String = CStr(BSQLobj.ReadSQLQuery("SHOW CREATE TABLE `" & lists2(i)(0) & "`", False)(0)(1))
                                        If Not IsNothing(CreateTableCmd) Then
                                            If Not CreateTableCmd.ToLower.Contains("`host`") Then
                                                Try
                                                    ' This is the same ALTER as in the first pass,
                                                    ' issued on BSQLobj, so its success or failure is
                                                    ' independent of the SQLobj pass.
                                                    BSQLobj.ExecuteSQL("ALTER TABLE `" & lists2(i)(0) & "` ADD COLUMN `host` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `acc_index`;", False)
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

                End Try
            End If
        Catch ex As Exception
            ' The exception is logged and not rethrown, so the caller cannot tell from this method
            ' whether the step completed.
            ErrorToLog(ex, "", False, False, False)
        End Try
        ' The 999 ms pause runs on every path, including the alert path and after a logged
        ' exception, and it blocks the calling thread.
        Thread.Sleep(999)
    End Sub

    ''' <summary>
    ''' Runs sqlstring1 and then the trafflow2 host-column pass over SQLobj only. Unlike
    ''' UpdateFrom201, it makes no UpdTickets call and opens no second connection.
    ''' </summary>
    Private Sub UpdateFrom200(SQLobj As SQL)
        Try
            If Not SQLobj.isConnected Then
                Dim Newcommand = New Settings.ConnectedTerminalInfo.ActionCommand(Strings(664) & NewLineConst & SQLobj.SQL_Status, Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1L, False)
                If Not IsNothing(Newcommand) Then
                    If Not IsNothing(Parent) Then
                        Parent.CMD_Stack.Add(Newcommand)
                    End If
                End If
            Else

                ' DB_VER is the first entry here, so the version row already reads 316 even if a
                ' later statement raises an exception. Most CREATE TABLE entries lack IF NOT
                ' EXISTS; only operations_haypost, operations_yandexkassa and operations_sberbank
                ' have it. availablefrom is placed after personal_params, a column defined by the
                ' cashiers table in UpdateFrom180. The omegatv and tv24h subscription_id columns
                ' start as smallint(5) and are widened to int(10) UNSIGNED by UpdateFrom201.
                Dim sqlstring1 = {"INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '" & 316 & "') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '" & 316 & "';",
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
"CREATE TABLE IF NOT EXISTS `operations_sberbank` (`id` int(11) NOT NULL AUTO_INCREMENT, `shortguid` bigint(20) NOT NULL DEFAULT 0, `sum` decimal(18,2) NULL DEFAULT 0.00, `operation_id` varchar(64) CHARACTER SET utf8 COLLATE utf8_general_ci NULL DEFAULT '', `status` text CHARACTER SET utf8 COLLATE utf8_general_ci NULL, `actiondate`  datetime NULL DEFAULT '2000-01-01 00:00:00', PRIMARY KEY (`id`)) ENGINE=MyISAM DEFAULT CHARACTER SET=utf8 COLLATE=utf8_general_ci;"}

                Dim lists As List(Of Object())

                ' This Else branch runs only after the isConnected test succeeded, so this rebuild
                ' happens only if the connection dropped since then.
                If Not SQLobj.isConnected Then SQLobj = New SQL("", False, False, False, True, False, False, False, True, False, 0)

                ' Statements run in array order. An exception from ExecuteSQL skips the remaining
                ' entries and the trafflow2 pass, and is then logged.
                For Each sqlstr As String In sqlstring1
                    If Not SQLobj.isConnected Then SQLobj = New SQL("", False, False, False, True, False, False, False, True, False, 0)
                    SQLobj.ExecuteSQL(sqlstr, False)
                Next
                ' This is the same trafflow2 host-column pass as in UpdateFrom201, run over SQLobj
                ' after all of this step's tables exist.
                lists = SQLobj.ReadSQLQuery("SHOW TABLES", False)
                If Not IsNothing(lists) Then
                    For i = 0 To lists.Count - 1
                        If lists(0).ToString.Length > 0 Then
                            If lists(i)(0).ToString.Contains("trafflow2") Then
                                ' As in UpdateFrom201, the DDL is the second column of the first
                                ' result row. If this read throws, the tables not yet visited are
                                ' skipped.
                                Dim CreateTableCmd As String = CStr(SQLobj.ReadSQLQuery("SHOW CREATE TABLE `" & lists(i)(0) & "`", False)(0)(1))
                                If Not IsNothing(CreateTableCmd) Then
                                    If Not CreateTableCmd.ToLower.Contains("`host`") Then
                                        Try
                                            ' A failed ALTER is ignored here, so one table that
                                            ' lacks acc_index does not stop the others from being
                                            ' updated.
                                            SQLobj.ExecuteSQL("ALTER TABLE `" & lists(i)(0) & "` ADD COLUMN `host` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `acc_index`;", False)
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
            ' The exception is logged and not rethrown, and the method still reaches the sleep
            ' below.
            ErrorToLog(ex, "", False, False, False)
        End Try
        ' The pause runs whether the step succeeded, failed or only queued an alert.
        Thread.Sleep(999)
    End Sub

    ''' <summary>
    ''' Runs one fixed statement list, with no trafflow2 pass.
    ''' </summary>
    Private Sub UpdateFrom180(SQLobj As SQL)
        Try
            'Кусок кода для обновления Базы данных
            If Not SQLobj.isConnected Then
                Dim Newcommand = New Settings.ConnectedTerminalInfo.ActionCommand(Strings(664) & NewLineConst & SQLobj.SQL_Status, Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1L, False)
                If Not IsNothing(Newcommand) Then
                    ' Parent is used without a Nothing check. If it is Nothing, the exception is
                    ' logged by the outer Catch and no alert is queued.
                    Parent.CMD_Stack.Add(Newcommand)
                End If
            Else

                ' utf8_bin compares bytes, so after the three MODIFY COLUMN statements, login,
                ' password, user_name, user_pswd, cardlogin and cardpassword compare
                ' case-sensitively; for example, 'Admin' and 'admin' stop matching in WHERE
                ' clauses. The cashiers MODIFY must come after its CREATE TABLE, and grace_period
                ' is placed after display_index, which UpdateFrom179 adds to services. Existing
                ' objects rows get file_size = -1 from the column default.
                Dim sqlstring = {
"INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '" & 316 & "') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '" & 316 & "';",
"ALTER TABLE `objects` ADD COLUMN `file_size` bigint NOT NULL DEFAULT -1 AFTER `object_data`;",
"CREATE TABLE `actions_api` (`id` bigint UNSIGNED NOT NULL AUTO_INCREMENT, `action` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `path` text CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `value` text CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `ret` text CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `time` int UNSIGNED NOT NULL, `processed`  smallint(1) NOT NULL DEFAULT 0, PRIMARY KEY (`id`)) ENGINE=MyISAM;",
"CREATE TABLE `cashiers` (`guid` bigint UNSIGNED NOT NULL, `login` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `password` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `enabled` tinyint(1) NOT NULL, `permission` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `linked_objects` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `tel` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `email`  tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `name` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `comment` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `use_talraren` tinyint(1) NOT NULL, `use_mikroremote` tinyint(1) NOT NULL, `created` int(11) UNSIGNED NOT NULL, `columns`  mediumtext NOT NULL, `personal_params` mediumtext NOT NULL, PRIMARY KEY (`guid`)) ENGINE=MyISAM DEFAULT CHARACTER SET=utf8 COLLATE=utf8_general_ci CHECKSUM=0 DELAY_KEY_WRITE=0;",
"ALTER TABLE `services` ADD COLUMN `grace_period` mediumint UNSIGNED NOT NULL DEFAULT 0 AFTER `display_index`;",
"ALTER TABLE `cashiers` MODIFY COLUMN `login` tinytext CHARACTER SET utf8 COLLATE utf8_bin NOT NULL AFTER `guid`, MODIFY COLUMN `password` tinytext CHARACTER SET utf8 COLLATE utf8_bin NOT NULL AFTER `login`;",
"ALTER TABLE `stat` MODIFY COLUMN `user_name` varchar(255) CHARACTER SET utf8 COLLATE utf8_bin NULL DEFAULT NULL FIRST, MODIFY COLUMN `user_pswd` text CHARACTER SET utf8 COLLATE utf8_bin NULL AFTER `user_name`;",
"ALTER TABLE `cards` MODIFY COLUMN `cardlogin` text CHARACTER SET utf8 COLLATE utf8_bin NULL FIRST, MODIFY COLUMN `cardpassword` text CHARACTER SET utf8 COLLATE utf8_bin NULL AFTER `cardlogin`;"
}
                ' The first check is redundant with the isConnected test above unless the
                ' connection dropped in between. The check inside the loop repeats it per
                ' statement.
                If Not SQLobj.isConnected Then SQLobj = New SQL("", False, False, False, True, False, False, False, True, False, 0)
                For Each sqlstr As String In sqlstring
                    If Not SQLobj.isConnected Then SQLobj = New SQL("", False, False, False, True, False, False, False, True, False, 0)
                    ' Each statement is sent on its own, and an exception from one skips the rest
                    ' before being logged below.
                    SQLobj.ExecuteSQL(sqlstr, False)
                Next
            End If
        Catch ex As Exception
            ' The exception is logged and not rethrown, so the sleep below still runs.
            ErrorToLog(ex, "", False, False, False)
        End Try
        ' The calling thread pauses 999 ms on every path out of this method.
        Thread.Sleep(999)
    End Sub

    ''' <summary>
    ''' Lays down the smotreshka tables and the services, sms, tickets and tarifs columns that
    ''' UpdateFrom180 and UpdateFrom201 later refer to in their AFTER and MODIFY clauses.
    ''' </summary>
    Private Sub UpdateFrom179(SQLobj As SQL)
        Try
            'Кусок кода для обновления Базы данных
            If Not SQLobj.isConnected Then
                Dim Newcommand = New Settings.ConnectedTerminalInfo.ActionCommand(Strings(664) & NewLineConst & SQLobj.SQL_Status, Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1L, False)
                If Not IsNothing(Newcommand) Then
                    ' Parent is not checked for Nothing. If it is missing, the exception goes to
                    ' the outer Catch and the alert is lost.
                    Parent.CMD_Stack.Add(Newcommand)
                End If
            Else

                ' smotreshka_channels is created without subscription_id and gets it from a later
                ' ALTER, placed after channel_image. The services columns form a chain
                ' (service_type after root_service, root_service2 after service_type, then tag,
                ' then display_index), so these entries must keep their relative order.
                ' tarifs.display_index is nullable and is the anchor UpdateFrom201 uses for
                ' reserving_can_set_date.
                Dim sqlstring = {
"INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '" & 316 & "') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '" & 316 & "';",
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
                ' The rebuild uses the same fixed constructor arguments as every other SQLobj
                ' rebuild in this class.
                If Not SQLobj.isConnected Then SQLobj = New SQL("", False, False, False, True, False, False, False, True, False, 0)
                For Each sqlstr As String In sqlstring
                    If Not SQLobj.isConnected Then SQLobj = New SQL("", False, False, False, True, False, False, False, True, False, 0)
                    ' Unlike UpdateFrom200 and UpdateFrom201, no trafflow2 pass follows this loop.
                    SQLobj.ExecuteSQL(sqlstr, False)
                Next
            End If
        Catch ex As Exception
            ' The exception is logged and not rethrown, so the calling code continues as if the
            ' step had finished.
            ErrorToLog(ex, "", False, False, False)
        End Try
        ' The same pause as in the other steps, taken on every path, including the alert path.
        Thread.Sleep(999)
    End Sub

End Class
End Namespace
