Imports System.Text
Imports MikroBILL.Settings.ConnectedTerminalInfo

Namespace ZentaLia
Partial Class UpdateDBWorker

    ''' <summary>
    ''' Applies one schema step. Every exception is caught and logged here, so the caller cannot
    ''' tell whether the step succeeded.
    ''' </summary>
    Private Sub UpdateFrom2010(SQLobj As SQL)
        Try

            Dim notconnectedCMD As ActionCommand = Nothing
            ' When there is no connection, no statement runs. An alert is queued only if Parent is
            ' set; otherwise nothing is reported beyond returning.
            If Not SQLobj.isConnected Then
                notconnectedCMD = New ActionCommand(Strings(664) & NewLineConst & SQLobj.SQL_Status, ActionCommand.ActionTypeInfo.Alert)
                If Not IsNothing(notconnectedCMD) Then
                    If Not IsNothing(Parent) Then
                        Parent.CMD_Stack.Add(notconnectedCMD)
                    End If
                End If
            Else
                If Not SQLobj.isConnected Then SQLobj = New SQL("", master_db:=True)

                ' DB_VER is written before any other change, so a later failure still leaves the
                ' new number recorded. ON DUPLICATE KEY UPDATE lets the row be rewritten on a
                ' rerun. CREATE TABLE IF NOT EXISTS statements are no-ops on a rerun; ALTER and
                ' DROP statements have no such guard.
                NVKobj.QueryList = {"INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '" & DBUpdateNum & "') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '" & DBUpdateNum & "';",
                                    "CREATE TABLE IF NOT EXISTS `operations_rnkb` (`id` int(11) NOT NULL AUTO_INCREMENT, `contract` varchar(100) NOT NULL, `sum` varchar(10) NOT NULL, `operation_id` varchar(255) NOT NULL, `date` datetime NOT NULL, PRIMARY KEY (`id`)) ENGINE=MyISAM DEFAULT CHARSET=utf8;",
                                    "CREATE TABLE IF NOT EXISTS `operations_psbank` (`id`  int(11) NOT NULL AUTO_INCREMENT, `shortguid` bigint(20) NOT NULL DEFAULT 0, `sum` decimal(18,2) NULL DEFAULT 0.00, `operation_id` varchar(64) CHARACTER SET utf8 COLLATE utf8_general_ci NULL DEFAULT '', `status` text CHARACTER SET utf8 COLLATE utf8_general_ci NULL, `actiondate`  datetime NULL DEFAULT '2000-01-01 00:00:00', PRIMARY KEY (`id`)) ENGINE=MyISAM DEFAULT CHARACTER SET=utf8 COLLATE=utf8_general_ci;",
                                    "CREATE TABLE IF NOT EXISTS `operations_alphabank` (`id`  int(11) NOT NULL AUTO_INCREMENT, `shortguid` bigint(20) NOT NULL DEFAULT 0, `sum` decimal(18,2) NULL DEFAULT 0.00, `operation_id` varchar(64) CHARACTER SET utf8 COLLATE utf8_general_ci NULL DEFAULT '', `status` text CHARACTER SET utf8 COLLATE utf8_general_ci NULL, `actiondate`  datetime NULL DEFAULT '2000-01-01 00:00:00', PRIMARY KEY (`id`)) ENGINE=MyISAM DEFAULT CHARACTER SET=utf8 COLLATE=utf8_general_ci;",
                                    "DROP TABLE `workparams`;",
                                    "CREATE TABLE IF NOT EXISTS `workparams` (`param_name` varchar(64) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `param_value` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NULL, PRIMARY KEY (`param_name`) USING BTREE) ENGINE = MyISAM CHARACTER SET = utf8 COLLATE = utf8_general_ci ROW_FORMAT = Dynamic;",
                                    "CREATE TABLE IF NOT EXISTS `operations_idram` (`id` int(11) NOT NULL AUTO_INCREMENT, `contract` varchar(100) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `sum` varchar(10) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `operation_id` varchar(255) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `date` datetime NOT NULL, PRIMARY KEY (`id`)) ENGINE=MyISAM DEFAULT CHARSET=utf8;",
                                    "CREATE TABLE IF NOT EXISTS `operations_psbank2` (`id` int(11) NOT NULL AUTO_INCREMENT, `contract` varchar(100) CHARACTER SET utf8 COLLATE utf8_general_ci DEFAULT NULL, `sum` float(5,2) DEFAULT NULL, `operation_id` varchar(45) CHARACTER SET utf8 COLLATE utf8_general_ci DEFAULT NULL, `date` datetime DEFAULT NULL, PRIMARY KEY (`id`), UNIQUE KEY `operation_id_UNIQUE` (`operation_id`) USING BTREE) ENGINE=MyISAM DEFAULT CHARSET=utf8;"}

                For Each q In NVKobj.QueryList

                    ' The connection is checked again before each statement, so a dropped link
                    ' only affects the statement in flight. The new object goes to the ByVal
                    ' parameter, so the caller keeps its own SQL object.
                    If Not SQLobj.isConnected Then SQLobj = New SQL("", master_db:=True)
                    SQLobj.ExecuteSQL(q)

                Next

                Dim tbl As List(Of Object()) = SQLobj.ReadSQLQuery("SHOW COLUMNS FROM `stock`;")

                Try
                    ' This alters `creator` only when the third column of `stock` is named "data".
                    ' If `stock` has fewer than three columns, the index fails and the inner Catch
                    ' logs it. The rest of the update still runs.
                    If tbl(2)(0) = "data" Then
                        SQLobj.ReadSQLQuery("ALTER TABLE `stock` MODIFY COLUMN `creator` bigint UNSIGNED NOT NULL AFTER `parent`;")
                    End If
                Catch ex As Exception
                    ErrorToLog(ex)

                End Try

                Dim sqlstr As String = "SHOW COLUMNS FROM `search_tags`;"
                tbl = SQLobj.ReadSQLQuery(sqlstr)

                If tbl.Count > 0 Then
                    Dim sb As New StringBuilder()
                    ' Column name is the first field of each SHOW COLUMNS row. Every `field_`
                    ' column is made mediumtext NOT NULL with an empty default, one ALTER per
                    ' column.
                    For Each dr In tbl
                        If dr(0).ToString.StartsWith("field_") Then
                            SQLobj.ReadSQLQuery("ALTER TABLE `search_tags` " & vbNewLine & "MODIFY COLUMN `" & dr(0) & "` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL DEFAULT '';")
                        End If
                    Next

                End If
                ' This runs after the column changes, so it works on the altered `search_tags`
                ' definition.
                ProcessSerachTagsTable(SQLobj, True)

                Dim n_list As New List(Of String)
                Dim l1 As New List(Of Object)
                Dim l2 As New List(Of Integer)
                Dim wb As New NewWeb
                ' Cashiers are visited from the last index down to 0. l1, l2 and n_list are shared
                ' across calls, and n_list keeps the order in which MakeCashierString adds to it.
                For n As Integer = MyParams.CashiersList.Count - 1 To 0 Step -1
                    wb.MakeCashierString(n, l1, l2, n_list, True)
                Next
                ' Statements run in the order they were added to n_list.
                For n As Integer = 0 To n_list.Count - 1
                    SQLobj.ExecuteSQL(n_list(n))
                Next

                UpdToponymLevel()

            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        ' This runs on every exit path, including the alert path and after a logged error, so each
        ' step blocks the calling thread for about one second.
        Threading.Thread.Sleep(999)
    End Sub
    ''' <summary>
    ''' Same pattern as UpdateFrom2010, without the workparams rebuild or the `stock` check.
    ''' </summary>
    Private Sub UpdateFrom209(SQLobj As SQL)
        Try

            Dim notconnectedCMD As ActionCommand = Nothing
            If Not SQLobj.isConnected Then
                notconnectedCMD = New ActionCommand(Strings(664) & NewLineConst & SQLobj.SQL_Status, ActionCommand.ActionTypeInfo.Alert)
                If Not IsNothing(notconnectedCMD) Then
                    If Not IsNothing(Parent) Then
                        Parent.CMD_Stack.Add(notconnectedCMD)
                    End If
                End If
            Else
                If Not SQLobj.isConnected Then SQLobj = New SQL("", master_db:=True)

                ' REPLACE strips every ".html" in `filename`, not only a trailing one, so
                ' "a.html.b" becomes "a.b".
                NVKobj.QueryList = {"INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '" & DBUpdateNum & "') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '" & DBUpdateNum & "';",
"ALTER TABLE `unknown_payments` MODIFY COLUMN `id` bigint NOT NULL AUTO_INCREMENT FIRST, ADD PRIMARY KEY (`id`);",
"UPDATE `news` SET `filename` = REPLACE(`filename`,'.html','');",
"ALTER TABLE `telegram_users` DROP PRIMARY KEY,ADD PRIMARY KEY (`telegram_id`, `shortguid2`);"}

                For Each q In NVKobj.QueryList

                    ' Reconnects before each statement; see UpdateFrom2010.
                    If Not SQLobj.isConnected Then SQLobj = New SQL("", master_db:=True)
                    SQLobj.ExecuteSQL(q)

                Next

                Dim sqlstr As String = "SHOW COLUMNS FROM `search_tags`;"
                Dim tbl = SQLobj.ReadSQLQuery(sqlstr)

                ' Same `field_` column pass as in UpdateFrom2010.
                If tbl.Count > 0 Then
                    Dim sb As New StringBuilder()
                    For Each dr In tbl
                        If dr(0).ToString.StartsWith("field_") Then
                            SQLobj.ReadSQLQuery("ALTER TABLE `search_tags` " & vbNewLine & "MODIFY COLUMN `" & dr(0) & "` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL DEFAULT '';")
                        End If
                    Next

                End If
                ProcessSerachTagsTable(SQLobj, True)

                Dim n_list As New List(Of String)
                Dim l1 As New List(Of Object)
                Dim l2 As New List(Of Integer)
                Dim wb As New NewWeb
                ' Same cashier rebuild as in UpdateFrom2010.
                For n As Integer = MyParams.CashiersList.Count - 1 To 0 Step -1
                    wb.MakeCashierString(n, l1, l2, n_list, True)
                Next
                For n As Integer = 0 To n_list.Count - 1
                    SQLobj.ExecuteSQL(n_list(n))
                Next

                UpdToponymLevel()

            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        ' Runs on every exit path; see UpdateFrom2010.
        Threading.Thread.Sleep(999)
    End Sub
    ''' <summary>
    ''' Same pattern, but no cashier rebuild.
    ''' </summary>
    Private Sub UpdateFrom208(SQLobj As SQL)
        Try

            Dim notconnectedCMD As ActionCommand = Nothing
            If Not SQLobj.isConnected Then
                notconnectedCMD = New ActionCommand(Strings(664) & NewLineConst & SQLobj.SQL_Status, ActionCommand.ActionTypeInfo.Alert)
                If Not IsNothing(notconnectedCMD) Then
                    If Not IsNothing(Parent) Then
                        Parent.CMD_Stack.Add(notconnectedCMD)
                    End If
                End If
            Else
                If Not SQLobj.isConnected Then SQLobj = New SQL("", master_db:=True)

                ' The collation for `operations_modulbank` is built from DBCharset, so "utf8"
                ' gives "utf8_general_ci". All other tables here use a fixed utf8.
                NVKobj.QueryList = {"INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '" & DBUpdateNum & "') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '" & DBUpdateNum & "';",
                                    "CREATE TABLE IF NOT EXISTS  `operations_gorod74` (`id` int(11) NOT NULL AUTO_INCREMENT, `contract` varchar(100) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `sum` varchar(10) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `operation_id` varchar(255) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `date` datetime NOT NULL, PRIMARY KEY (`id`)) ENGINE=MyISAM DEFAULT CHARSET=utf8;",
                                    "CREATE TABLE IF NOT EXISTS `interfaces` (`id` int UNSIGNED NOT NULL AUTO_INCREMENT, `name` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `router` bigint NOT NULL, PRIMARY KEY (`id`)) ENGINE = MyISAM CHARACTER SET = utf8 COLLATE = utf8_general_ci;",
                                    "ALTER TABLE `tickets` ADD COLUMN `visible` int UNSIGNED NOT NULL DEFAULT 1 AFTER `use_alert_time`;",
                                    "CREATE TABLE IF NOT EXISTS `operations_modulbank` (`id`  int(11) NOT NULL AUTO_INCREMENT, `sum` decimal(18,2) DEFAULT 0, `operation_id` varchar(64) CHARACTER SET utf8 COLLATE utf8_general_ci DEFAULT '', `status` TEXT CHARACTER SET utf8 COLLATE utf8_general_ci, `actiondate` datetime DEFAULT '2000-01-01 00:00:00', PRIMARY KEY (`id`)) ENGINE=MyISAM DEFAULT CHARACTER SET=" & DBCharset & " COLLATE=" & DBCharset & "_general_ci;",
                                    "CREATE TABLE IF NOT EXISTS `operations_kaspi` (`id` int(11) NOT NULL AUTO_INCREMENT, `contract` varchar(100) NOT NULL, `sum` varchar(10) NOT NULL, `operation_id` varchar(255) NOT NULL, `date` datetime NOT NULL, PRIMARY KEY (`id`)) ENGINE=MyISAM DEFAULT CHARSET=utf8;",
                                    "ALTER TABLE `operations_lugapay` MODIFY COLUMN `sum` float(15, 2) NULL DEFAULT NULL AFTER `contract`;",
                                    "ALTER TABLE `operations_vivawallet` MODIFY COLUMN `sum` float(15, 2) NULL DEFAULT NULL AFTER `contract`;",
                                    "ALTER TABLE `sms` ADD COLUMN `provider_type` smallint NOT NULL DEFAULT 0 AFTER `message_type`;",
                                    "CREATE TABLE IF NOT EXISTS `operations_tinkoff` (`id` int(11) NOT NULL AUTO_INCREMENT, `contract` varchar(100) NOT NULL, `sum` varchar(10) NOT NULL, `operation_id` varchar(255) NOT NULL, `date` datetime NOT NULL, PRIMARY KEY (`id`)) ENGINE=MyISAM DEFAULT CHARSET=utf8;"}

                For Each q In NVKobj.QueryList

                    ' Reconnects before each statement; see UpdateFrom2010.
                    If Not SQLobj.isConnected Then SQLobj = New SQL("", master_db:=True)
                    SQLobj.ExecuteSQL(q)

                Next

                Dim sqlstr As String = "SHOW COLUMNS FROM `search_tags`;"
                Dim tbl = SQLobj.ReadSQLQuery(sqlstr)

                If tbl.Count > 0 Then
                    Dim sb As New StringBuilder()
                    For Each dr In tbl
                        If dr(0).ToString.StartsWith("field_") Then
                            SQLobj.ReadSQLQuery("ALTER TABLE `search_tags` " & vbNewLine & "MODIFY COLUMN `" & dr(0) & "` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL DEFAULT '';")
                        End If
                    Next

                End If
                ProcessSerachTagsTable(SQLobj, True)

                ' Unlike UpdateFrom209 and UpdateFrom2010, cashier records are not rebuilt in this
                ' step.
                UpdToponymLevel()

            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Threading.Thread.Sleep(999)
    End Sub
    ''' <summary>
    ''' Older step: it uses its own local QueryList rather than NVKobj.QueryList.
    ''' </summary>
    Private Sub UpdateFrom207(SQLobj As SQL)
        Try

            Dim notconnectedCMD As ActionCommand = Nothing
            If Not SQLobj.isConnected Then
                notconnectedCMD = New ActionCommand(Strings(664) & NewLineConst & SQLobj.SQL_Status, ActionCommand.ActionTypeInfo.Alert, -1, False)
                If Not IsNothing(notconnectedCMD) Then
                    If Not IsNothing(Parent) Then
                        Parent.CMD_Stack.Add(notconnectedCMD)
                    End If
                End If
            Else
                If Not SQLobj.isConnected Then SQLobj = New SQL("", False, False, False, True, False, False, False, True, False, 0)

                ' This writes the literal 316 as DB_VER. The three `tarifs` columns chain AFTER
                ' one another and must keep this order. `operations_payberry` has no IF NOT
                ' EXISTS, so that statement errors when the table is already there.
                Dim QueryList As String() = {"INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '" & 316 & "') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '" & 316 & "';",
                                    "CREATE TABLE IF NOT EXISTS `operations_payhub` (`id` int(11) NOT NULL AUTO_INCREMENT, `contract` varchar(100) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `sum` varchar(10) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `operation_id` varchar(255) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `date` datetime NOT NULL, `status` tinyint(1) NOT NULL, PRIMARY KEY (`id`)) ENGINE=MyISAM DEFAULT CHARSET=utf8;",
                                    "ALTER TABLE `operations` MODIFY COLUMN `sum` decimal(12,2) NULL DEFAULT 0 AFTER `id`;",
                                    "CREATE TABLE IF NOT EXISTS `renamed_strings` (`id` int UNSIGNED NOT NULL, `new_value` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `type` tinyint NOT NULL, PRIMARY KEY (`id`)) ENGINE = MyISAM CHARACTER SET = utf8 COLLATE = utf8_general_ci ROW_FORMAT = Dynamic;",
                                    "CREATE TABLE IF NOT EXISTS `recently_edited` (`shortguid` bigint NOT NULL, `timeval` int NOT NULL, `sessionid` varchar(50) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, PRIMARY KEY (`shortguid`, `sessionid`) USING BTREE) ENGINE = MyISAM CHARACTER SET = utf8 COLLATE = utf8_general_ci ROW_FORMAT = Dynamic;",
                                    "CREATE TABLE IF NOT EXISTS `payment_accs_logs` (`id` int UNSIGNED NOT NULL AUTO_INCREMENT, `acc_id` bigint NOT NULL, `operation_id` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, PRIMARY KEY (`id`) USING BTREE) ENGINE = MyISAM CHARACTER SET = utf8 COLLATE = utf8_general_ci ROW_FORMAT = Dynamic;",
                                    "CREATE TABLE `operations_payberry` (`id` int(11) NOT NULL AUTO_INCREMENT, `sum` decimal(18, 2) NULL DEFAULT 0.00, `operation_id` varchar(64) CHARACTER SET utf8 COLLATE utf8_general_ci NULL DEFAULT '', `status` text CHARACTER SET utf8 COLLATE utf8_general_ci NULL, `actiondate` datetime NULL DEFAULT '2000-01-01 00:00:00', PRIMARY KEY (`id`) USING BTREE) ENGINE = MyISAM AUTO_INCREMENT = 1 CHARACTER SET = utf8 COLLATE = utf8_general_ci ROW_FORMAT = Dynamic;",
                                    "ALTER TABLE `tarifs` ADD COLUMN `temporary_access_description` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL AFTER `temporary_access_count_limit`;",
                                    "ALTER TABLE `tarifs` ADD COLUMN `temporary_access_informer` tinyint(1) NOT NULL DEFAULT 1 AFTER `temporary_access_description`;",
                                    "ALTER TABLE `tarifs` ADD COLUMN `temporary_access_name` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL AFTER `temporary_access_informer`;"}

                ' Statements are sent one at a time, in list order.
                For Each q In QueryList

                    If Not SQLobj.isConnected Then SQLobj = New SQL("", False, False, False, True, False, False, False, True, False, 0)
                    SQLobj.ExecuteSQL(q, False)

                Next

                ' The `field_` column pass and UpdToponymLevel are not run in this step.
                ProcessSerachTagsTable(SQLobj, True)
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Threading.Thread.Sleep(999)
    End Sub
    ''' <summary>
    ''' Older step with the same shape as UpdateFrom207.
    ''' </summary>
    Private Sub UpdateFrom206(SQLobj As SQL)
        Try

            Dim notconnectedCMD As ActionCommand = Nothing
            If Not SQLobj.isConnected Then
                notconnectedCMD = New ActionCommand(Strings(664) & NewLineConst & SQLobj.SQL_Status, ActionCommand.ActionTypeInfo.Alert, -1, False)
                If Not IsNothing(notconnectedCMD) Then
                    If Not IsNothing(Parent) Then
                        Parent.CMD_Stack.Add(notconnectedCMD)
                    End If
                End If
            Else
                If Not SQLobj.isConnected Then SQLobj = New SQL("", False, False, False, True, False, False, False, True, False, 0)

                ' The last statement turns seconds into milliseconds, for example 1600000000
                ' becomes 1600000000000. Rows already at or above 99999999999 are left alone, so
                ' running it again does not multiply them twice. The ALTER just before it widens
                ' the column to bigint so the scaled values fit, and the two must stay in this
                ' order.
                Dim QueryList As String() = {"INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '" & 316 & "') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '" & 316 & "';",
                                    "CREATE TABLE IF NOT EXISTS `operations_2click` (`id` int(11) NOT NULL AUTO_INCREMENT, `sum` decimal(18,2) NULL DEFAULT 0.00, `operation_id` varchar(64) CHARACTER SET utf8 COLLATE utf8_general_ci NULL DEFAULT '', `status` text CHARACTER SET utf8 COLLATE utf8_general_ci NULL, `actiondate` datetime NULL DEFAULT '2000-01-01 00:00:00', PRIMARY KEY (`id`)) ENGINE = MyISAM DEFAULT CHARACTER SET=utf8 COLLATE=utf8_general_ci AUTO_INCREMENT = 1;",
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
                                    "UPDATE `moneys` SET `moneytime` = `moneytime` * 1000 WHERE `moneytime` < 99999999999;"}

                ' One statement per call, in list order, so the ALTERs that follow a CREATE see
                ' the new table.
                For Each q In QueryList

                    If Not SQLobj.isConnected Then SQLobj = New SQL("", False, False, False, True, False, False, False, True, False, 0)
                    SQLobj.ExecuteSQL(q, False)

                Next

                ' `search_tags` is refreshed after its new columns are added above.
                ProcessSerachTagsTable(SQLobj, True)
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        ' Runs on every exit path; see UpdateFrom2010.
        Threading.Thread.Sleep(999)
    End Sub

End Class

End Namespace
