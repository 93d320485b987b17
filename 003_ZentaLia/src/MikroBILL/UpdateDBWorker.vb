Imports System.Threading

Namespace ZentaLia
Partial Class UpdateDBWorker
    Friend SQLobj As SQL
    Public NowClosing As Boolean = False
    Public StartVer As String = ""
    Public Parent As Settings.ConnectedTerminalInfo


    Friend Sub Go()
        Try
            ' The first try uses the connection type picked by MyParams.UseMySQL. If that fails,
            ' it retries with the third argument False before giving up.
            SQLobj = New SQL("", False, MyParams.UseMySQL, False, True, False, False, False, True)
            If IsNothing(SQLobj) OrElse Not SQLobj.isConnected Then
                SQLobj = New SQL("", False, False, False, True, False, False, False, True)
                If Not SQLobj.isConnected Then
                    ' Exit Sub here returns before any step runs and also skips the GlobalStopDB
                    ' reset at the end of this method.
                    Dim ACTCMD As Settings.ConnectedTerminalInfo.ActionCommand = New Settings.ConnectedTerminalInfo.ActionCommand("ALERT_BAD" & ChrW(1) & Strings(770), Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1, False)
                    If Not IsNothing(ACTCMD) Then Parent.CMD_Stack.Add(ACTCMD) 'в очередь на отправку сообщений на клиента
                    Exit Sub
                End If
            End If
            MyParams.LastDBUpdateTime = Now() 'возьмём сегодняшнюю дату на всякий случай
            ' Each case runs its own step and then jumps by GoTo to the next case's label. A
            ' database at any listed version therefore passes through every later step in order. A
            ' StartVer that matches no case runs no step but still reaches the success alert
            ' below.
            Select Case StartVer
                Case "1.4.4"
                    UpdateFrom144(SQLobj)
                    GoTo From145
                Case "1.4.5"
From145:
                    UpdateFrom145(SQLobj)
                    GoTo From146
                Case "1.4.6"
From146:
                    UpdateFrom146(SQLobj)
                    GoTo From148
                Case "1.4.8"
From148:
                    UpdateFrom148(SQLobj)
                    GoTo From150
                Case "1.5.0"
From150:
                    UpdateFrom150(SQLobj)
                    GoTo From151
                Case "1.5.1"
From151:
                    UpdateFrom151(SQLobj)
                    GoTo From152
                Case "1.5.2"
From152:
                    UpdateFrom152(SQLobj)
                    GoTo From153
                Case "1.5.3"
From153:
                    UpdateFrom153(SQLobj)
                    GoTo From154
                Case "1.5.4"
From154:
                    UpdateFrom154(SQLobj)
                    GoTo From155
                Case "1.5.5"
From155:
                    UpdateFrom155(SQLobj)
                    GoTo From158
                Case "1.5.8"
From158:
                    UpdateFrom158(SQLobj)
                    GoTo From160
                Case "1.6.0"
From160:
                    UpdateFrom160(SQLobj)
                    GoTo From161
                Case "1.6.1"
From161:
                    UpdateFrom161(SQLobj)
                    GoTo From162
                Case "1.6.2"
From162:
                    UpdateFrom162(SQLobj)
                    GoTo From163
                Case "1.6.3"
From163:
                    UpdateFrom163(SQLobj)
                    GoTo From164
                Case "1.6.4"
From164:
                    UpdateFrom164(SQLobj)
                    GoTo From165
                Case "1.6.5"
From165:
                    UpdateFrom165(SQLobj)
                    GoTo From166
                Case "1.6.6"
From166:
                    UpdateFrom166(SQLobj)
                    GoTo From167
                Case "1.6.7"
From167:
                    UpdateFrom166(SQLobj)
                    GoTo From168
                Case "1.6.8"
From168:
                    UpdateFrom168(SQLobj)
                    GoTo From169
                Case "1.6.9"
From169:
                    UpdateFrom169(SQLobj)
                    GoTo From170
                Case "1.7.0"
From170:
                    UpdateFrom170(SQLobj)
                    GoTo From171
                Case "1.7.1"
From171:
                    UpdateFrom171(SQLobj)
                    GoTo From172
                Case "1.7.2"
From172:
                    UpdateFrom172(SQLobj)
                    GoTo From174
                Case "1.7.4"
From174:
                    UpdateFrom174(SQLobj)
                    GoTo From175
                Case "1.7.5"
From175:
                    UpdateFrom175(SQLobj)
                    GoTo From176
                Case "1.7.6"
From176:
                    UpdateFrom176(SQLobj)
                    GoTo From177
                Case "1.7.7"
From177:
                    UpdateFrom177(SQLobj)
                    GoTo From178
                Case "1.7.8"
From178:
                    UpdateFrom178(SQLobj)
                    GoTo From179
                Case "1.7.9"
From179:
                    UpdateFrom179(SQLobj)
                    GoTo From180
                Case "1.8.0"
From180:
                    UpdateFrom180(SQLobj)
                    GoTo From200
                Case "2.0.0"
From200:
                    UpdateFrom200(SQLobj)
                    GoTo From201
                Case "2.0.1"
From201:
                    UpdateFrom201(SQLobj)
                    GoTo From202
                Case "2.0.2"
From202:
                    UpdateFrom202(SQLobj)
                    GoTo From203
                Case "2.0.3"
From203:
                    UpdateFrom203(SQLobj)
                    GoTo From204
                Case "2.0.4"
From204:
                    UpdateFrom204(SQLobj)
                    GoTo From205
                Case "2.0.5"
From205:
                    UpdateFrom205(SQLobj)
                    GoTo From206
                Case "2.0.6"
From206:
                    UpdateFrom206(SQLobj)
                    GoTo From207
                Case "2.0.7"
From207:
                    UpdateFrom207(SQLobj)
                    GoTo From208
                Case "2.0.8"
From208:
                    UpdateFrom208(SQLobj)
                    GoTo From209
                Case "2.0.9"
From209:
                    UpdateFrom209(SQLobj)
                Case "2.0.10"
                    UpdateFrom2010(SQLobj)
                Case "2.0.11"
                    UpdateFrom2011(SQLobj)
            End Select
            ' CreateDB and the success alert only happen when a terminal is attached. With Parent
            ' Nothing the steps still run, but nobody is told.
            If Not IsNothing(Parent) Then
                CreateDB(, , True)
                Dim ACTCMD As Settings.ConnectedTerminalInfo.ActionCommand = New Settings.ConnectedTerminalInfo.ActionCommand("ALERT_GOOD" & ChrW(1) & "#STRINGS_663#", Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1, False)
                If Not IsNothing(ACTCMD) Then If Not IsNothing(Parent) Then Parent.CMD_Stack.Add(ACTCMD) 'в очередь на отправку сообщений на клиента
                ' Date.MinValue is earlier than any real time.
                DB_Background.PrevRefParams = Date.MinValue
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        ' This is reached after success and after a caught exception, so a failed step still
        ' clears GlobalStopDB.
        GlobalStopDB = False
    End Sub
    Private Sub UpdateFrom2011(SQLobj As SQL)
        Try
            ' With no connection, the terminal gets the connection status text and the whole step
            ' is skipped, including the DB_VER write.
            If Not SQLobj.isConnected Then
                Dim ACTCMD As Settings.ConnectedTerminalInfo.ActionCommand = New Settings.ConnectedTerminalInfo.ActionCommand(Strings(664) & NewLineConst & SQLobj.SQL_Status, Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1, False)
                If Not IsNothing(ACTCMD) Then If Not IsNothing(Parent) Then Parent.CMD_Stack.Add(ACTCMD) 'в очередь на отправку сообщений на клиента
            Else
                If Not SQLobj.isConnected Then SQLobj = New SQL("", False, False, False, True, False, False, False, True)
                ' DB_VER is written first, before the schema changes, so the new version is stored
                ' even if a later statement fails. ON DUPLICATE KEY turns the insert into an
                ' update when the row already exists. The easypay rename comes before its CREATE
                ' IF NOT EXISTS, so an existing old table keeps its rows under the new name, and
                ' the create only adds the table when nothing was renamed.
                Dim SQLStr() As String = {"INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '316') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '316';",
                                  "CREATE TABLE IF NOT EXISTS `operations_payanyway` (`id`  int(11) NOT NULL AUTO_INCREMENT, `shortguid` bigint(20) NOT NULL DEFAULT 0, `sum` decimal(18,2) NULL DEFAULT 0.00, `operation_id` varchar(64) CHARACTER SET utf8 COLLATE utf8_general_ci NULL DEFAULT '', `status` text CHARACTER SET utf8 COLLATE utf8_general_ci NULL, `actiondate`  datetime NULL DEFAULT '2000-01-01 00:00:00', PRIMARY KEY (`id`)) ENGINE=MyISAM DEFAULT CHARACTER SET=utf8 COLLATE=utf8_general_ci;",
                                  "ALTER TABLE `cashiers` ADD COLUMN `access` tinyint(1) NOT NULL DEFAULT 1 AFTER `parent_net_master`;",
                                  "CREATE TABLE IF Not EXISTS `operations_paykeeper` (`id`  int(11) Not NULL AUTO_INCREMENT, `shortguid` bigint(20) Not NULL DEFAULT 0, `sum` decimal(18, 2) NULL DEFAULT 0.00, `operation_id` varchar(64) CHARACTER SET utf8 COLLATE utf8_general_ci NULL DEFAULT '', `status` text CHARACTER SET utf8 COLLATE utf8_general_ci NULL, `actiondate`  datetime NULL DEFAULT '2000-01-01 00:00:00', PRIMARY KEY (`id`)) ENGINE=MyISAM DEFAULT CHARACTER SET=utf8 COLLATE=utf8_general_ci;",
                                  "CREATE TABLE IF NOT EXISTS `ticket_types` (`id` int UNSIGNED NOT NULL AUTO_INCREMENT, `name` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `days_to_expired` int UNSIGNED NOT NULL, `visible` tinyint(1) UNSIGNED NOT NULL, `pos` int UNSIGNED NOT NULL, PRIMARY KEY (`id`));",
                                  "RENAME TABLE `operations_easypayam` TO `operations_easypay_am`;",
                                  "CREATE TABLE IF NOT EXISTS `operations_easypay_am` (`id` int(11) NOT NULL AUTO_INCREMENT, `sum` decimal(18,2) DEFAULT 0, `operation_id` varchar(64) CHARACTER SET utf8 COLLATE utf8_general_ci DEFAULT '', `status` TEXT CHARACTER SET utf8 COLLATE utf8_general_ci, `actiondate` datetime DEFAULT '2000-01-01 00:00:00', PRIMARY KEY (`id`)) ENGINE=MyISAM DEFAULT CHARACTER SET=" & DBCharset & " COLLATE=" & DBCharset & "_general_ci;"}

                ' The connection is rebuilt before each statement if it dropped, so one lost
                ' connection does not cost the remaining statements.
                For Each Update In SQLStr
                    If Not SQLobj.isConnected Then SQLobj = New SQL("", False, False, False, True, False, False, False, True)
                    SQLobj.ExecuteSQL(Update, False)
                Next

                Dim DT As List(Of Object()) = SQLobj.ReadSQLQuery("SHOW COLUMNS FROM `stock`;")
                Try
                    ' The rule applies only when the third row of SHOW COLUMNS, which is the third
                    ' column of `stock`, is named "data". The inner Try keeps a shorter result,
                    ' with fewer than three rows, from aborting the rest of the step.
                    If DT(2)(0) = "data" Then SQLobj.ReadSQLQuery("ALTER TABLE `stock` MODIFY COLUMN `creator` bigint UNSIGNED NOT NULL AFTER `parent`;")
                Catch ex As Exception
                    ErrorToLog(ex, , False)
                End Try

                ' The table is emptied and rebuilt from MyParams.TicketsTypes. `pos` is the list
                ' index, so the first type gets 0. Each in-memory type then takes its new
                ' auto-increment id, so ids in memory match the table.
                SQLobj.ReadSQLQuery("DELETE FROM `ticket_types`")
                For T = 0 To MyParams.TicketsTypes.Count - 1
                    Dim TT = MyParams.TicketsTypes(T)
                    SQLobj.ReadSQLQuery(String.Format("INSERT INTO `ticket_types` (`name`,`days_to_expired`,`visible`,`pos`) VALUES ('{0}','{1}','{2}','{3}')", EscapeString(TT.Name), TT.DaysToExpired, Int(TT.IsVisible), T))
                    TT.ID = SQLobj.LastInsertID
                Next

                Dim SQLCMD = "SHOW COLUMNS FROM `search_tags`;"
                DT = SQLobj.ReadSQLQuery(SQLCMD)
                If DT.Count > 0 Then
                    Dim SB As New Text.StringBuilder
                    For Each columnInfo In DT
                        ' Only columns named "field_..." are changed to mediumtext NOT NULL
                        ' DEFAULT ''. Other columns keep their type.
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
                ' Cashiers are visited from last to first. The queries gathered in SQLquery run in
                ' that same reversed order.
                For C = MyParams.CashiersList.Count - 1 To 0 Step -1
                    JS.MakeCashierString(C, SQLparams, SQLparamsTypes, SQLquery, True)
                Next

                For Q = 0 To SQLquery.Count - 1
                    SQLobj.ExecuteSQL(SQLquery(Q))
                Next

                UpdToponymLevel()
            End If
        Catch ex As Exception
            ErrorToLog(ex, , False)
        End Try
        ' This waits about one second after the step whatever its outcome, including when the
        ' connection was missing.
        Thread.Sleep(999)
    End Sub

End Class
End Namespace
