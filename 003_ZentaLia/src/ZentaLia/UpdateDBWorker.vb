' Upgrades the database schema step by step, starting from the version held in StartVer. Go opens
' an SQL connection, retrying once with different constructor settings. It then picks the step for
' StartVer and uses GoTo labels to fall through every later step up to the 2.0.9 step. Each
' UpdateFrom step runs its statement list one by one, reopening the connection when it drops, then
' does table fixups and sleeps about a second. Outcomes reach the user only as alert commands
' queued on Parent.CMD_Stack.
Imports MikroTikHardware
Imports MySql.Data.MySqlClient
Imports Renci.SshNet.Messages
Imports System.ServiceModel.Security

Namespace ZentaLia
Partial Friend Class UpdateDBWorker
#Region "Let's make a BackGround Thread to update DB at version change"
	''' <summary>
	''' Connection created by Go and handed to every step. Steps receive it by value, so a reconnect
	''' inside a step replaces only that step's copy, and the next step is given this object again.
	''' </summary>
	Friend SQLobj As SQL
	Public NowClosing As Boolean = False
	''' <summary>
	''' Must equal one of the Case strings exactly, for example "2.0.7". Any other value runs no
	''' step, but the success alert is still queued.
	''' </summary>
	Public StartVer As String = ""
	''' <summary>
	''' Receives every alert this worker produces through its CMD_Stack. When it is Nothing, alerts
	''' are dropped and the updates still run.
	''' </summary>
	Public Parent As Settings.ConnectedTerminalInfo

	''' <summary>
	''' Opens the connection, runs the upgrade chain and reports the result. Exceptions raised here
	''' are logged rather than rethrown.
	''' </summary>
	Friend Sub Go()
		Try

			' The first attempt passes MyParams.UseMySQL as the third argument; the fallback below
			' repeats the call with False in that position.
			SQLobj = New SQL("", False, MyParams.UseMySQL, False, True, False, False, False, True, False, 0)
			If IsNothing(SQLobj) OrElse Not SQLobj.isConnected Then
				Dim CMDtoAdd As Settings.ConnectedTerminalInfo.ActionCommand
				WinDoEvents()
				SQLobj = New SQL("", False, False, False, True, False, False, False, True, False, 0)
				If Not SQLobj.isConnected Then
					' Chr(1) separates the ALERT_BAD tag from the message text taken from
					' Strings(770).
					CMDtoAdd = New Settings.ConnectedTerminalInfo.ActionCommand("ALERT_BAD" & Chr(1) & Strings(770), Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1)
					If Not IsNothing(CMDtoAdd) Then If Not IsNothing(Parent) Then Parent.CMD_Stack.Add(CMDtoAdd)
					' This returns from inside the Try, so the GlobalStopDB reset at the end of Go
					' is not reached on this path.
					Exit Sub
				End If
			End If
			' Stamped before any step runs, so it is set even if a step later fails.
			MyParams.LastDBUpdateTime = Now
			' Each Case is an entry point. Its step runs, then GoTo jumps to the next version's
			' label, so every later step follows. Starting from "2.0.7" runs UpdateFrom207,
			' UpdateFrom208 and UpdateFrom209, then leaves the Select.
			Select Case StartVer
				Case "1.4.4"
					UpdateFrom144(SQLobj)
					GoTo Upd145
				Case "1.4.5"
Upd145:
					UpdateFrom145(SQLobj)
					GoTo Upd146
				Case "1.4.6"
Upd146:
					UpdateFrom146(SQLobj)
					GoTo Upd148
				Case "1.4.8"
Upd148:
					UpdateFrom148(SQLobj)
					GoTo Upd150
				Case "1.5.0"
Upd150:
					UpdateFrom150(SQLobj)
					GoTo Upd151
				Case "1.5.1"
Upd151:
					UpdateFrom151(SQLobj)
					GoTo Upd152
				Case "1.5.2"
Upd152:
					UpdateFrom152(SQLobj)
					GoTo Upd153
				Case "1.5.3"
Upd153:
					UpdateFrom153(SQLobj)
					GoTo Upd154
				Case "1.5.4"
Upd154:
					UpdateFrom154(SQLobj)
					GoTo Upd155
				Case "1.5.5"
Upd155:
					UpdateFrom155(SQLobj)
					GoTo Upd158
				Case "1.5.8"
Upd158:
					UpdateFrom158(SQLobj)
					GoTo Upd160
				Case "1.6.0"
Upd160:
					UpdateFrom160(SQLobj)
					GoTo Upd161
				Case "1.6.1"
Upd161:
					UpdateFrom161(SQLobj)
					GoTo Upd162
				Case "1.6.2"
Upd162:
					UpdateFrom162(SQLobj)
					GoTo Upd163
				Case "1.6.3"
Upd163:
					UpdateFrom163(SQLobj)
					GoTo Upd164
				Case "1.6.4"
Upd164:
					UpdateFrom164(SQLobj)
					GoTo Upd165
				Case "1.6.5"
Upd165:
					UpdateFrom165(SQLobj)
					GoTo Upd166
				Case "1.6.6"
Upd166:
					UpdateFrom166(SQLobj)
					GoTo Upd167
				Case "1.6.7"
Upd167:
					UpdateFrom166(SQLobj)
					GoTo Upd168
				Case "1.6.8"
Upd168:
					UpdateFrom168(SQLobj)
					GoTo Upd169
				Case "1.6.9"
Upd169:
					UpdateFrom169(SQLobj)
					GoTo Upd170
				Case "1.7.0"
Upd170:
					UpdateFrom170(SQLobj)
					GoTo Upd171
				Case "1.7.1"
Upd171:
					UpdateFrom171(SQLobj)
					GoTo Upd172
				Case "1.7.2"
Upd172:
					UpdateFrom172(SQLobj)
					GoTo Upd174
				Case "1.7.4"
Upd174:
					UpdateFrom174(SQLobj)
					GoTo Upd175
				Case "1.7.5"
Upd175:
					UpdateFrom175(SQLobj)
					GoTo Upd176
				Case "1.7.6"
Upd176:
					UpdateFrom176(SQLobj)
					GoTo Upd177
				Case "1.7.7"
Upd177:
					UpdateFrom177(SQLobj)
					GoTo Upd178
				Case "1.7.8"
Upd178:
					UpdateFrom178(SQLobj)
					GoTo Upd179
				Case "1.7.9"
Upd179:
					UpdateFrom179(SQLobj)
					GoTo Upd180
				Case "1.8.0"
Upd180:
					UpdateFrom180(SQLobj)
					GoTo Upd200
				Case "2.0.0"
Upd200:
					UpdateFrom200(SQLobj)
					GoTo Upd201
				Case "2.0.1"
Upd201:
					UpdateFrom201(SQLobj)
					GoTo Upd202
				Case "2.0.2"
Upd202:
					UpdateFrom202(SQLobj)
					GoTo Upd203
				Case "2.0.3"
Upd203:
					UpdateFrom203(SQLobj)
					GoTo Upd204
				Case "2.0.4"
Upd204:
					UpdateFrom204(SQLobj)
					GoTo Upd205
				Case "2.0.5"
Upd205:
					UpdateFrom205(SQLobj)
					GoTo Upd206
				Case "2.0.6"
Upd206:
					UpdateFrom206(SQLobj)
					GoTo Upd207
				Case "2.0.7"
Upd207:
					UpdateFrom207(SQLobj)
					GoTo Upd208
				Case "2.0.8"
Upd208:
					UpdateFrom208(SQLobj)
					GoTo Upd209
				Case "2.0.9"
Upd209:
					' The fall-through ends here. The 2.0.10 and 2.0.11 cases are reached only
					' when StartVer names them, and each runs just its own step.
					UpdateFrom209(SQLobj)
				Case "2.0.10"
					UpdateFrom2010(SQLobj)
				Case "2.0.11"
					UpdateFrom2011(SQLobj)
			End Select
			If Not IsNothing(Parent) Then
				' Queued whichever case matched, including none. The text "#STRINGS_663#" is sent
				' as a literal token rather than looked up through Strings, unlike the failure
				' text.
				Dim CMDtoAdd = New Settings.ConnectedTerminalInfo.ActionCommand("ALERT_GOOD" & Chr(1) & "#STRINGS_663#", Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1)
				If Not IsNothing(CMDtoAdd) Then If Not IsNothing(Parent) Then Parent.CMD_Stack.Add(CMDtoAdd)
			End If
		Catch ex As Exception
			' Each step catches its own exceptions, so one failing step does not stop the chain.
			' This handler covers connection setup and queuing the alerts.
			ErrorToLog(ex, "", True, False, False)
		End Try
		' Runs after both a normal finish and a caught exception.
		GlobalStopDB = False
	End Sub

	''' <summary>
	''' On a lost connection this step only queues an alert carrying SQL_Status. Otherwise it
	''' applies its statements, converts the search_tags field_ columns, runs the cashier commands
	''' built by NewWeb and finally calls UpdToponymLevel.
	''' </summary>
	Private Sub UpdateFrom209(SQLobj As SQL)
		Try
			If Not SQLobj.isConnected Then
				Dim CMDtoAdd = New Settings.ConnectedTerminalInfo.ActionCommand(Strings(664) & NewLineConst & SQLobj.SQL_Status, Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1)
				If Not IsNothing(CMDtoAdd) Then If Not IsNothing(Parent) Then Parent.CMD_Stack.Add(CMDtoAdd)
			Else
				If Not SQLobj.isConnected Then SQLobj = New SQL("", False, False, False, True, False, False, False, True, False, 0)
				' DB_VER is written first, as 300, through an upsert, so an existing workparams
				' row is overwritten rather than duplicated. The other statements follow in array
				' order.
				Dim SQLUpdToCheckVersion = {"INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '" & 300 & "') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '" & 300 & "';",
							"ALTER TABLE `unknown_payments` MODIFY COLUMN `id` bigint NOT NULL AUTO_INCREMENT FIRST, ADD PRIMARY KEY (`id`);",
							"UPDATE `news` SET `filename` = REPLACE(`filename`,'.html','');",
							"ALTER TABLE `telegram_users` DROP PRIMARY KEY,ADD PRIMARY KEY (`telegram_id`, `shortguid2`);"}
				WinDoEvents()
				For Each Q In SQLUpdToCheckVersion
					' The connection is reopened before any statement if it has dropped. The
					' ExecuteSQL result is not inspected.
					If Not SQLobj.isConnected Then SQLobj = New SQL("", False, False, False, True, False, False, False, True, False, 0)
					SQLobj.ExecuteSQL(Q, False)
					WinDoEvents()
				Next
				' SHOW COLUMNS puts the column name in the first field of each row. Every column
				' whose name starts with "field_", such as field_3, becomes utf8 mediumtext NOT
				' NULL DEFAULT ''.
				Dim SQLq = "SHOW COLUMNS FROM `search_tags`;"
				Dim SQREAD = SQLobj.ReadSQLQuery(SQLq, False)
				If SQREAD.Count > 0 Then
					Dim SQLVstrings As New Text.StringBuilder
					For Each row In SQREAD
						If row(0).ToString.StartsWith("field_") Then
							SQLobj.ReadSQLQuery("ALTER TABLE `search_tags` " & Chr(13) & Chr(10) &
								"MODIFY COLUMN `" & row(0) & "` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL DEFAULT '';", False)
						End If
					Next
				End If
				' Runs only after the field_ columns have been converted.
				ProcessSerachTagsTable(SQLobj, True)
				Dim CommandsToExecute = New List(Of String)
				Dim BindVars = New List(Of Object)
				Dim ParamCounters = New List(Of Integer)
				Dim WebWorker = New NewWeb
				' The list is walked from the last index down to 0, so the last cashier's commands
				' are appended first and also executed first.
				For AND_Counter As Integer = MyParams.CashiersList.Count - 1 To 0 Step -1 'перебираем список шлюзов
					WebWorker.MakeCashierString(AND_Counter, BindVars, ParamCounters, CommandsToExecute, True)
				Next AND_Counter
				' Statements run in the order MakeCashierString appended them.
				For AND_Counter As Integer = 0 To CommandsToExecute.Count - 1
					SQLobj.ExecuteSQL(CommandsToExecute(AND_Counter), False)
				Next
				UpdToponymLevel(False)
			End If
		Catch ex As Exception
			ErrorToLog(ex, "", False, False, False)
		End Try
		' Pauses about one second after every step, whether it succeeded, failed or only queued
		' the alert, before the chain moves on.
		Threading.Thread.Sleep(999)
	End Sub

	''' <summary>
	''' Same shape as the 2.0.9 step without the cashier commands. It writes DB_VER, creates
	''' operation tables and adds columns, converts the search_tags field_ columns, then calls
	''' ProcessSerachTagsTable and UpdToponymLevel.
	''' </summary>
	Private Sub UpdateFrom208(SQLobj As SQL)
		Try
			If Not SQLobj.isConnected Then
				Dim CMDtoAdd = New Settings.ConnectedTerminalInfo.ActionCommand(Strings(664) & NewLineConst & SQLobj.SQL_Status, Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1)
				If Not IsNothing(CMDtoAdd) Then If Not IsNothing(Parent) Then Parent.CMD_Stack.Add(CMDtoAdd)
			Else
				If Not SQLobj.isConnected Then SQLobj = New SQL("", False, False, False, True, False, False, False, True, False, 0)
				' The CREATE TABLE IF NOT EXISTS statements can be repeated; the ADD COLUMN and
				' MODIFY COLUMN statements carry no such guard. The modulbank table takes its
				' charset from DBCharset, so a value of utf8 yields COLLATE utf8_general_ci.
				Dim SQLUpdToCheckVersion = {"INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '" & 300 & "') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '" & 300 & "';",
							"CREATE TABLE IF NOT EXISTS  `operations_gorod74` (`id` int(11) NOT NULL AUTO_INCREMENT, `contract` varchar(100) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `sum` varchar(10) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `operation_id` varchar(255) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `date` datetime NOT NULL, PRIMARY KEY (`id`)) ENGINE=MyISAM DEFAULT CHARSET=utf8;",
							"CREATE TABLE IF NOT EXISTS `interfaces` (`id` int UNSIGNED NOT NULL AUTO_INCREMENT, `name` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `router` bigint NOT NULL, PRIMARY KEY (`id`)) ENGINE = MyISAM CHARACTER SET = utf8 COLLATE = utf8_general_ci;",
							"ALTER TABLE `tickets` ADD COLUMN `visible` int UNSIGNED NOT NULL DEFAULT 1 AFTER `use_alert_time`;",
										"CREATE TABLE IF NOT EXISTS `operations_modulbank` (`id`  int(11) NOT NULL AUTO_INCREMENT, `sum` decimal(18,2) DEFAULT 0, `operation_id` varchar(64) CHARACTER SET utf8 COLLATE utf8_general_ci DEFAULT '', `status` TEXT CHARACTER SET utf8 COLLATE utf8_general_ci, `actiondate` datetime DEFAULT '2000-01-01 00:00:00', PRIMARY KEY (`id`)) ENGINE=MyISAM DEFAULT CHARACTER SET=" & DBCharset & " COLLATE=" & DBCharset & "_general_ci;",
								"CREATE TABLE IF NOT EXISTS `operations_kaspi` (`id` int(11) NOT NULL AUTO_INCREMENT, `contract` varchar(100) NOT NULL, `sum` varchar(10) NOT NULL, `operation_id` varchar(255) NOT NULL, `date` datetime NOT NULL, PRIMARY KEY (`id`)) ENGINE=MyISAM DEFAULT CHARSET=utf8;",
												"ALTER TABLE `operations_lugapay` MODIFY COLUMN `sum` float(15, 2) NULL DEFAULT NULL AFTER `contract`;",
												"ALTER TABLE `operations_vivawallet` MODIFY COLUMN `sum` float(15, 2) NULL DEFAULT NULL AFTER `contract`;",
												"ALTER TABLE `sms` ADD COLUMN `provider_type` smallint NOT NULL DEFAULT 0 AFTER `message_type`;",
												"CREATE TABLE IF NOT EXISTS `operations_tinkoff` (`id` int(11) NOT NULL AUTO_INCREMENT, `contract` varchar(100) NOT NULL, `sum` varchar(10) NOT NULL, `operation_id` varchar(255) NOT NULL, `date` datetime NOT NULL, PRIMARY KEY (`id`)) ENGINE=MyISAM DEFAULT CHARSET=utf8;"}
				WinDoEvents()
				For Each Q In SQLUpdToCheckVersion
					If Not SQLobj.isConnected Then SQLobj = New SQL("", False, False, False, True, False, False, False, True, False, 0)
					SQLobj.ExecuteSQL(Q, False)
					WinDoEvents()
				Next
				Dim SQLq = "SHOW COLUMNS FROM `search_tags`;"
				Dim SQREAD = SQLobj.ReadSQLQuery(SQLq, False)
				If SQREAD.Count > 0 Then
					Dim SQLVstrings As New Text.StringBuilder
					For Each row In SQREAD
						If row(0).ToString.StartsWith("field_") Then
							SQLobj.ReadSQLQuery("ALTER TABLE `search_tags` " & Chr(13) & Chr(10) &
								"MODIFY COLUMN `" & row(0) & "` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL DEFAULT '';", False)
						End If
					Next
				End If
				ProcessSerachTagsTable(SQLobj, True)
				UpdToponymLevel(False)
			End If
		Catch ex As Exception
			ErrorToLog(ex, "", False, False, False)
		End Try
		Threading.Thread.Sleep(999)
	End Sub

	''' <summary>
	''' Writes DB_VER, adds tables and tarifs columns, then calls ProcessSerachTagsTable. It does
	''' not convert the search_tags columns or call UpdToponymLevel.
	''' </summary>
	Private Sub UpdateFrom207(SQLobj As SQL)
		Try
			If Not SQLobj.isConnected Then
				Dim CMDtoAdd = New Settings.ConnectedTerminalInfo.ActionCommand(Strings(664) & NewLineConst & SQLobj.SQL_Status, Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1)
				If Not IsNothing(CMDtoAdd) Then If Not IsNothing(Parent) Then Parent.CMD_Stack.Add(CMDtoAdd)
			Else
				If Not SQLobj.isConnected Then SQLobj = New SQL("", False, False, False, True, False, False, False, True, False, 0)
				' The three tarifs columns must stay in this order, because each AFTER clause
				' names the column added by the statement before it. Unlike the other tables here,
				' operations_payberry is created without IF NOT EXISTS.
				Dim SQLUpdToCheckVersion = {"INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '" & 300 & "') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '" & 300 & "';",
							"CREATE TABLE IF NOT EXISTS `operations_payhub` (`id` int(11) NOT NULL AUTO_INCREMENT, `contract` varchar(100) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `sum` varchar(10) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `operation_id` varchar(255) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `date` datetime NOT NULL, `status` tinyint(1) NOT NULL, PRIMARY KEY (`id`)) ENGINE=MyISAM DEFAULT CHARSET=utf8;",
										"ALTER TABLE `operations` MODIFY COLUMN `sum` decimal(12,2) NULL DEFAULT 0 AFTER `id`;",
									"CREATE TABLE IF NOT EXISTS `renamed_strings` (`id` int UNSIGNED NOT NULL, `new_value` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `type` tinyint NOT NULL, PRIMARY KEY (`id`)) ENGINE = MyISAM CHARACTER SET = utf8 COLLATE = utf8_general_ci ROW_FORMAT = Dynamic;",
									"CREATE TABLE IF NOT EXISTS `recently_edited` (`shortguid` bigint NOT NULL, `timeval` int NOT NULL, `sessionid` varchar(50) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, PRIMARY KEY (`shortguid`, `sessionid`) USING BTREE) ENGINE = MyISAM CHARACTER SET = utf8 COLLATE = utf8_general_ci ROW_FORMAT = Dynamic;",
							  "CREATE TABLE IF NOT EXISTS `payment_accs_logs` (`id` int UNSIGNED NOT NULL AUTO_INCREMENT, `acc_id` bigint NOT NULL, `operation_id` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, PRIMARY KEY (`id`) USING BTREE) ENGINE = MyISAM CHARACTER SET = utf8 COLLATE = utf8_general_ci ROW_FORMAT = Dynamic;",
							  "CREATE TABLE `operations_payberry` (`id` int(11) NOT NULL AUTO_INCREMENT, `sum` decimal(18, 2) NULL DEFAULT 0.00, `operation_id` varchar(64) CHARACTER SET utf8 COLLATE utf8_general_ci NULL DEFAULT '', `status` text CHARACTER SET utf8 COLLATE utf8_general_ci NULL, `actiondate` datetime NULL DEFAULT '2000-01-01 00:00:00', PRIMARY KEY (`id`) USING BTREE) ENGINE = MyISAM AUTO_INCREMENT = 1 CHARACTER SET = utf8 COLLATE = utf8_general_ci ROW_FORMAT = Dynamic;",
							  "ALTER TABLE `tarifs` ADD COLUMN `temporary_access_description` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL AFTER `temporary_access_count_limit`;",
							  "ALTER TABLE `tarifs` ADD COLUMN `temporary_access_informer` tinyint(1) NOT NULL DEFAULT 1 AFTER `temporary_access_description`;",
							  "ALTER TABLE `tarifs` ADD COLUMN `temporary_access_name` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL AFTER `temporary_access_informer`;"
											  }
				WinDoEvents()
				For Each Q In SQLUpdToCheckVersion
					If Not SQLobj.isConnected Then SQLobj = New SQL("", False, False, False, True, False, False, False, True, False, 0)
					SQLobj.ExecuteSQL(Q, False)
					WinDoEvents()
				Next
				ProcessSerachTagsTable(SQLobj, True)
			End If
		Catch ex As Exception
			ErrorToLog(ex, "", False, False, False)
		End Try
		Threading.Thread.Sleep(999)
	End Sub
#End Region
End Class
End Namespace
