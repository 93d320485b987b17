' Upgrades the database schema from an older layout, as one step of the partial UpdateDBWorker
' class. With no connection, it only queues an alert for the parent. With a connection, it runs a
' fixed list of DDL statements, then adjusts the `stock` and `search_tags` columns. It then
' generates and runs cashier SQL and finishes with the toponym update. Errors are logged rather
' than raised, and the method always ends with a short pause.
Imports System.Text
Imports ZentaLia.Settings.ConnectedTerminalInfo

Namespace ZentaLia
Partial Class UpdateDBWorker

    Private Sub UpdateFrom2010(SQLobj As SQL)
        Try

            Dim notconnectedCMD As ActionCommand = Nothing
            If Not SQLobj.isConnected Then
                ' The alert text is string resource 664 followed by the connection's status text
                ' on a new line.
                notconnectedCMD = New ActionCommand(Strings(664) & NewLineConst & SQLobj.SQL_Status, ActionCommand.ActionTypeInfo.Alert, -1)
                If Not IsNothing(notconnectedCMD) Then
                    ' Without a Parent the alert has nowhere to go and is dropped, so the method
                    ' ends silently apart from the pause.
                    If Not IsNothing(Parent) Then
                        Parent.CMD_Stack.Add(notconnectedCMD)
                    End If
                End If
            Else
                If Not SQLobj.isConnected Then SQLobj = New SQL("", False, False, False, True, False, False, False, True, False, 0)

                Dim DBUpdateNum As Integer = 315
                ' The version stamp comes first and is upserted, so running this again overwrites
                ' the existing DB_VER row instead of adding a second one. The other statements use
                ' IF NOT EXISTS or MODIFY, so repeating them leaves the schema as it is.
                Dim QueryList As String() = {"INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '" & DBUpdateNum & "') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '" & DBUpdateNum & "';",
                                    "CREATE TABLE IF NOT EXISTS `operations_rnkb` (`id` int(11) NOT NULL AUTO_INCREMENT, `contract` varchar(100) NOT NULL, `sum` varchar(10) NOT NULL, `operation_id` varchar(255) NOT NULL, `date` datetime NOT NULL, PRIMARY KEY (`id`)) ENGINE=MyISAM DEFAULT CHARSET=utf8;",
                                    "CREATE TABLE IF NOT EXISTS `operations_psbank` (`id`  int(11) NOT NULL AUTO_INCREMENT, `shortguid` bigint(20) NOT NULL DEFAULT 0, `sum` decimal(18,2) NULL DEFAULT 0.00, `operation_id` varchar(64) CHARACTER SET utf8 COLLATE utf8_general_ci NULL DEFAULT '', `status` text CHARACTER SET utf8 COLLATE utf8_general_ci NULL, `actiondate`  datetime NULL DEFAULT '2000-01-01 00:00:00', PRIMARY KEY (`id`)) ENGINE=MyISAM DEFAULT CHARACTER SET=utf8 COLLATE=utf8_general_ci;",
                                    "CREATE TABLE IF NOT EXISTS `operations_alphabank` (`id`  int(11) NOT NULL AUTO_INCREMENT, `shortguid` bigint(20) NOT NULL DEFAULT 0, `sum` decimal(18,2) NULL DEFAULT 0.00, `operation_id` varchar(64) CHARACTER SET utf8 COLLATE utf8_general_ci NULL DEFAULT '', `status` text CHARACTER SET utf8 COLLATE utf8_general_ci NULL, `actiondate`  datetime NULL DEFAULT '2000-01-01 00:00:00', PRIMARY KEY (`id`)) ENGINE=MyISAM DEFAULT CHARACTER SET=utf8 COLLATE=utf8_general_ci;",
                                    "ALTER TABLE `workparams` MODIFY COLUMN `param_name` varchar(64) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, MODIFY COLUMN `param_value` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NULL, ENGINE = MyISAM, DEFAULT CHARACTER SET = utf8 COLLATE = utf8_general_ci, ROW_FORMAT = Dynamic;",
                                    "CREATE TABLE IF NOT EXISTS `workparams` (`param_name` varchar(64) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `param_value` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NULL, PRIMARY KEY (`param_name`) USING BTREE) ENGINE = MyISAM CHARACTER SET = utf8 COLLATE = utf8_general_ci ROW_FORMAT = Dynamic;",
                                    "CREATE TABLE IF NOT EXISTS `operations_idram` (`id` int(11) NOT NULL AUTO_INCREMENT, `contract` varchar(100) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `sum` varchar(10) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `operation_id` varchar(255) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `date` datetime NOT NULL, PRIMARY KEY (`id`)) ENGINE=MyISAM DEFAULT CHARSET=utf8;",
                                    "CREATE TABLE IF NOT EXISTS `operations_psbank2` (`id` int(11) NOT NULL AUTO_INCREMENT, `contract` varchar(100) CHARACTER SET utf8 COLLATE utf8_general_ci DEFAULT NULL, `sum` float(5,2) DEFAULT NULL, `operation_id` varchar(45) CHARACTER SET utf8 COLLATE utf8_general_ci DEFAULT NULL, `date` datetime DEFAULT NULL, PRIMARY KEY (`id`), UNIQUE KEY `operation_id_UNIQUE` (`operation_id`) USING BTREE) ENGINE=MyISAM DEFAULT CHARSET=utf8;"}

                For Each q In QueryList

                    ' Before each statement the connection is checked and rebuilt with the same
                    ' arguments, so one dropped connection does not make the rest of the list
                    ' fail.
                    If Not SQLobj.isConnected Then SQLobj = New SQL("", False, False, False, True, False, False, False, True, False, 0)
                    SQLobj.ExecuteSQL(q)

                Next

                Dim tbl As List(Of Object()) = SQLobj.ReadSQLQuery("SHOW COLUMNS FROM `stock`;")

                Try
                    ' SHOW COLUMNS returns one row per column, with the column name in field 0, so
                    ' this tests whether the third column is named "data". A table with fewer than
                    ' three columns throws here. That error is caught and logged, so the later
                    ' steps still run.
                    If tbl(2)(0) = "data" Then
                        SQLobj.ReadSQLQuery("ALTER TABLE `stock` MODIFY COLUMN `creator` bigint UNSIGNED NOT NULL AFTER `parent`;")
                    End If
                Catch ex As Exception
                    ErrorToLog(ex)

                End Try

                Dim sqlstr As String = "SHOW COLUMNS FROM `search_tags`;"
                tbl = SQLobj.ReadSQLQuery(sqlstr)

                ' An empty result means the table has no columns to adjust, so the loop is skipped
                ' but the tag processing below still runs.
                If tbl.Count > 0 Then
                    Dim sb As New StringBuilder()
                    For Each dr In tbl
                        ' Only generated tag columns are widened. For example, a column `field_3`
                        ' becomes mediumtext NOT NULL DEFAULT '', while `id` is left untouched.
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
                ' Cashier indices are visited from last to first. With three cashiers, n takes the
                ' values 2, 1 and 0, and each call appends its SQL to n_list.
                For n As Integer = MyParams.CashiersList.Count - 1 To 0 Step -1
                    wb.MakeCashierString(n, l1, l2, n_list, True)
                Next
                ' The collected statements run in the order they were appended, which is reverse
                ' cashier order.
                For n As Integer = 0 To n_list.Count - 1
                    SQLobj.ExecuteSQL(n_list(n))
                Next

                UpdToponymLevel()

            End If
        Catch ex As Exception
            ' An exception here stops every step that has not run yet, and it is only logged.
            ErrorToLog(ex)
        End Try
        ' This pause runs after both success and failure, because it sits outside the Try block.
        Threading.Thread.Sleep(999)
    End Sub

End Class

End Namespace
