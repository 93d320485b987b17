' Upgrades the database to schema version 316 and resyncs several tables from in-memory settings.
' If the connection is down, it queues an alert for the client and changes nothing. Otherwise it
' runs a fixed list of schema statements, conditionally alters `stock`, widens `search_tags`
' columns, rebuilds `ticket_types` and cashier rows, and refreshes toponym levels, in that order.
' Failures are logged instead of rethrown, and every path ends with a pause of 999 ms.
Imports System.Threading

Namespace ZentaLia
Partial Class UpdateDBWorker


    Private Sub UpdateFrom2011(SQLobj As SQL)
        Try
            If Not SQLobj.isConnected Then
                ' The alert text is string 664, a line break, then the connection's own status
                ' text, so the client sees why the update could not run.
                Dim ACTCMD As Settings.ConnectedTerminalInfo.ActionCommand = New Settings.ConnectedTerminalInfo.ActionCommand(Strings(664) & NewLineConst & SQLobj.SQL_Status, Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1, False)
                If Not IsNothing(ACTCMD) Then If Not IsNothing(Parent) Then Parent.CMD_Stack.Add(ACTCMD) 'в очередь на отправку сообщений на клиента
            Else
                If Not SQLobj.isConnected Then SQLobj = New SQL("", False, False, False, True, False, False, False, True)
                ' The first statement records DB_VER as 316, and ON DUPLICATE KEY turns a repeat
                ' run into an update. The final CREATE takes its table charset from DBCharset,
                ' while its columns stay fixed at utf8.
                Dim SQLStr() As String = {"INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '316') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '316';",
                                  "CREATE TABLE IF NOT EXISTS `operations_payanyway` (`id`  int(11) NOT NULL AUTO_INCREMENT, `shortguid` bigint(20) NOT NULL DEFAULT 0, `sum` decimal(18,2) NULL DEFAULT 0.00, `operation_id` varchar(64) CHARACTER SET utf8 COLLATE utf8_general_ci NULL DEFAULT '', `status` text CHARACTER SET utf8 COLLATE utf8_general_ci NULL, `actiondate`  datetime NULL DEFAULT '2000-01-01 00:00:00', PRIMARY KEY (`id`)) ENGINE=MyISAM DEFAULT CHARACTER SET=utf8 COLLATE=utf8_general_ci;",
                                  "ALTER TABLE `cashiers` ADD COLUMN `access` tinyint(1) NOT NULL DEFAULT 1 AFTER `parent_net_master`;",
                                  "CREATE TABLE IF Not EXISTS `operations_paykeeper` (`id`  int(11) Not NULL AUTO_INCREMENT, `shortguid` bigint(20) Not NULL DEFAULT 0, `sum` decimal(18, 2) NULL DEFAULT 0.00, `operation_id` varchar(64) CHARACTER SET utf8 COLLATE utf8_general_ci NULL DEFAULT '', `status` text CHARACTER SET utf8 COLLATE utf8_general_ci NULL, `actiondate`  datetime NULL DEFAULT '2000-01-01 00:00:00', PRIMARY KEY (`id`)) ENGINE=MyISAM DEFAULT CHARACTER SET=utf8 COLLATE=utf8_general_ci;",
                                  "CREATE TABLE IF NOT EXISTS `ticket_types` (`id` int UNSIGNED NOT NULL AUTO_INCREMENT, `name` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `days_to_expired` int UNSIGNED NOT NULL, `visible` tinyint(1) UNSIGNED NOT NULL, `pos` int UNSIGNED NOT NULL, PRIMARY KEY (`id`));",
                                  "RENAME TABLE `operations_easypayam` TO `operations_easypay_am`;",
                                  "CREATE TABLE IF NOT EXISTS `operations_easypay_am` (`id` int(11) NOT NULL AUTO_INCREMENT, `sum` decimal(18,2) DEFAULT 0, `operation_id` varchar(64) CHARACTER SET utf8 COLLATE utf8_general_ci DEFAULT '', `status` TEXT CHARACTER SET utf8 COLLATE utf8_general_ci, `actiondate` datetime DEFAULT '2000-01-01 00:00:00', PRIMARY KEY (`id`)) ENGINE=MyISAM DEFAULT CHARACTER SET=" & DBCharset & " COLLATE=" & DBCharset & "_general_ci;"}

                For Each Update In SQLStr
                    ' The connection is checked before each statement, so if one statement drops
                    ' it, the rest run on a freshly created SQL object.
                    If Not SQLobj.isConnected Then SQLobj = New SQL("", False, False, False, True, False, False, False, True)
                    SQLobj.ExecuteSQL(Update, False)
                Next

                Dim DT As List(Of Object()) = SQLobj.ReadSQLQuery("SHOW COLUMNS FROM `stock`;")
                Try
                    ' DT(2)(0) is the name of the third column of `stock`. Only when that column
                    ' is "data" is `creator` moved after `parent`. If the table has fewer than
                    ' three columns, the index error is logged here and the upgrade goes on.
                    If DT(2)(0) = "data" Then SQLobj.ReadSQLQuery("ALTER TABLE `stock` MODIFY COLUMN `creator` bigint UNSIGNED NOT NULL AFTER `parent`;")
                Catch ex As Exception
                    ErrorToLog(ex, , False)
                End Try

                ' The table is emptied and refilled from MyParams.TicketsTypes. Each row's `pos`
                ' is its list index, so the third type gets pos 2. Each new auto-increment ID is
                ' written back to its TicketsTypes entry, so the in-memory IDs match the new rows.
                SQLobj.ReadSQLQuery("DELETE FROM `ticket_types`")
                For T = 0 To MyParams.TicketsTypes.Count - 1
                    Dim TT = MyParams.TicketsTypes(T)
                    SQLobj.ReadSQLQuery(String.Format("INSERT INTO `ticket_types` (`name`,`days_to_expired`,`visible`,`pos`) VALUES ('{0}','{1}','{2}','{3}')", EscapeString(TT.Name), TT.DaysToExpired, If(TT.IsVisible, 1, 0), T))
                    TT.ID = SQLobj.LastInsertID
                Next

                Dim SQLCMD = "SHOW COLUMNS FROM `search_tags`;"
                DT = SQLobj.ReadSQLQuery(SQLCMD)
                If DT.Count > 0 Then
                    Dim SB As New Text.StringBuilder
                    For Each columnInfo In DT
                        ' Only columns whose names start with "field_" become mediumtext NOT NULL
                        ' DEFAULT ''. Other columns are left as they are.
                        If columnInfo(0).ToString.StartsWith("field_") Then
                            SQLobj.ReadSQLQuery("ALTER TABLE `search_tags` " & vbNewLine &
                        "MODIFY COLUMN `" & columnInfo(0) & "` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL DEFAULT '';")
                        End If
                    Next
                End If
                ProcessSerachTagsTable(SQLobj, True)

                Dim SQLquery As New List(Of String)
                Dim SQLparams As New List(Of Object)
                Dim SQLparamsTypes As New List(Of Integer)
                Dim JS As New NewWeb
                ' Cashiers are visited from the last index down to 0. MakeCashierString appends to
                ' all three lists, but only the query texts in SQLquery are executed below, in the
                ' order they were added.
                For C = MyParams.CashiersList.Count - 1 To 0 Step -1
                    JS.MakeCashierString(C, SQLparams, SQLparamsTypes, SQLquery, True)
                Next

                For Q = 0 To SQLquery.Count - 1
                    SQLobj.ExecuteSQL(SQLquery(Q))
                Next

                UpdToponymLevel()
            End If
        Catch ex As Exception
            ' Any error outside the `stock` check stops all remaining steps. It is logged, not
            ' propagated, so the caller cannot tell a partial upgrade from a full one.
            ErrorToLog(ex, , False)
        End Try
        Thread.Sleep(999)
    End Sub

End Class
End Namespace
