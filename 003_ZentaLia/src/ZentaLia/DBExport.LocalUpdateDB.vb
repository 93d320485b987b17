' Brings the MySQL schema up to the version this program expects, then applies pending cashier and
' payment-provider settings. It reads the stored DB_VER value from workparams and steps through a
' loop one version at a time. Each pass runs the SQL for the current number, adds one, and saves
' the new number through UpdDBver, so a later call resumes from the last saved step. Everything
' runs only while the shared CheckDBVer flag is True, and the method clears that flag as it goes.
' After the schema work, flags on MyParams (UpdatedDB and the NeedUpdate flags) cause in-memory
' cashier records and payment_params rows to be rewritten, and each flag is cleared once it has
' been handled.
Imports MySql.Data.MySqlClient

Namespace ZentaLia
Partial Class DBExport
  ''' <summary>
  ''' All the work, including the cashier cleanup and provider blocks near the end, sits inside the
  ''' CheckDBVer guard, so a call made while the flag is False does nothing. The version block needs
  ''' SqlObj to be connected. When it is not connected, that block is skipped and CheckDBVer stays
  ''' True, but the later blocks still send their statements through the same SqlObj.
  ''' </summary>
  Sub LocalUpdateDB(SqlObj As SQL)
    ' Any exception thrown below is logged by the outer handler and ends the call. This includes a
    ' failed conversion of the stored version and any error raised by a step. Versions already
    ' saved by UpdDBver stay saved, so the next run starts from the last saved number.
    Try
      If CheckDBVer = True Then
        ' LastDBactivity is stamped here and again on every loop pass, so a long chain of steps
        ' keeps the timestamp current.
        LastDBactivity = Now
        If SqlObj.isConnected Then
          ' Rows come back as object arrays. Later the code takes column index 1 of the first row
          ' as the stored version.
          Dim MySQLReader As List(Of Object()) = SqlObj.ReadSQLQuery("SELECT * FROM workparams WHERE param_name='DB_VER'", False)
          Dim _MyCurrentVersion As Integer = 144
          ' When the query returns Nothing, both the migration and the fallback insert are skipped
          ' and CheckDBVer stays True, so the next call tries again.
          If IsNothing(MySQLReader) = False Then
            If MySQLReader.Count > 0 Then
              ' The cell is converted to Integer implicitly. A stored value of '250' becomes 250,
              ' and a non-numeric value throws to the outer Catch before any step runs.
              _MyCurrentVersion = MySQLReader(0)(1)  'читаем текущую версию базы
              MySQLReader.Clear()
              ' Each pass handles exactly one version: it matches the current number, runs that
              ' step's statements, adds one, and saves the result. For example, starting at 297
              ' the passes apply steps 297, 298 and 299. The counter then reaches 300 and the
              ' check at the top of the loop exits.
              While True
                LastDBactivity = Now
                ' 300 is the end of the chain. A stored value at or above it leaves the loop
                ' before any step or reset runs.
                If 300 <= _MyCurrentVersion Then Exit While
                ' The update-error buffer and its shown flag are reset before every step, so each
                ' step starts with an empty buffer.
                MyParams.MySLQ_Update_Errors.Length = 0
                MyParams.MySLQ_Update_Errors_Showned = False
                If _MyCurrentVersion < 222 Then
                  ' Versions below 222 are handed to OldUpd together with the current number, and
                  ' the loop exits straight after. The steps from 222 on do not follow in the same
                  ' call. They run only on a later call made while CheckDBVer is True.
                  OldUpd(SqlObj, _MyCurrentVersion) : Exit While
                ElseIf _MyCurrentVersion = 222 Then
                  ' Steps 222 to 247 run their SQL first and only then save the new version. If an
                  ' exception is thrown in the middle of such a step, the old number stays stored
                  ' and the whole step runs again next time. ExecuteSQL results are never checked,
                  ' so a rejected statement still advances the version.
                  Dim SQL As String = "CREATE TABLE IF NOT EXISTS  `operations_kassa24` (`id` int(11) NOT NULL AUTO_INCREMENT, `contract` varchar(100) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `sum` varchar(10) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `operation_id` varchar(255) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `date` datetime NOT NULL, PRIMARY KEY (`id`)) ENGINE=MyISAM DEFAULT CHARSET=utf8;"
                  SqlObj.ExecuteSQL(SQL, False)
                  _MyCurrentVersion = 223
                  ' The loop never reads CheckDBVer, so clearing it here does not stop the chain
                  ' in this call. It only makes later calls skip the version block.
                  UpdDBver(_MyCurrentVersion, SqlObj) : CheckDBVer = False
                ElseIf _MyCurrentVersion = 223 Then
                  ' The bit column is declared NOT NULL with default 0, so existing stock rows get
                  ' a value when the column is added. Step 245 later turns it into a fractional
                  ' column.
                  Dim SQL As String = "ALTER TABLE `stock` ADD COLUMN `reserved` bit(1) NOT NULL DEFAULT 0 AFTER `base_balance`;"
                  SqlObj.ExecuteSQL(SQL, False)
                  _MyCurrentVersion = 224
                  UpdDBver(_MyCurrentVersion, SqlObj) : CheckDBVer = False
                ElseIf _MyCurrentVersion = 224 Then
                  ' This table is created without any key. Step 226 adds an auto-increment id and
                  ' a primary key, and step 227 adds a status column.
                  Dim SQL As String = "CREATE TABLE IF NOT EXISTS `operations_prodamus` (`shortguid` bigint(18) NOT NULL, `user_name` varchar(255) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `amount` float(10, 2) NULL, `data_init` datetime NULL, `prodamus_id` bigint(18) NOT NULL) ENGINE = MyISAM CHARACTER SET = utf8 COLLATE = utf8_general_ci;"
                  SqlObj.ExecuteSQL(SQL, False)
                  _MyCurrentVersion = 225
                  UpdDBver(_MyCurrentVersion, SqlObj) : CheckDBVer = False
                ElseIf _MyCurrentVersion = 225 Then
                  Dim SQL As String = "CREATE TABLE `speedtest` (`id` bigint(18) NOT NULL AUTO_INCREMENT, `time` int(10) UNSIGNED NOT NULL, `guid` bigint(18) NOT NULL, `ip` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `spdlim` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `json` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, PRIMARY KEY (`id`) USING BTREE) ENGINE = MyISAM AUTO_INCREMENT = 1 CHARACTER SET = utf8 COLLATE = utf8_general_ci ROW_FORMAT = Dynamic;"
                  SqlObj.ExecuteSQL(SQL, False)
                  _MyCurrentVersion = 226
                  UpdDBver(_MyCurrentVersion, SqlObj) : CheckDBVer = False
                ElseIf _MyCurrentVersion = 226 Then
                  ' Adds an auto-increment id as the first column. MySQL requires an
                  ' auto-increment column to be indexed, which is why ADD PRIMARY KEY is part of
                  ' the same statement.
                  Dim SQL As String = "ALTER TABLE `operations_prodamus` ADD COLUMN `id` bigint(0) UNSIGNED NOT NULL AUTO_INCREMENT FIRST, ADD PRIMARY KEY (`id`);"
                  SqlObj.ExecuteSQL(SQL, False)
                  _MyCurrentVersion = 227
                  UpdDBver(_MyCurrentVersion, SqlObj) : CheckDBVer = False
                ElseIf _MyCurrentVersion = 227 Then
                  ' The table name is qualified with a fixed schema name, so this statement
                  ' targets that schema whatever default database the connection uses. Step 229
                  ' does the same for moneys.
                  Dim SQL As String = "ALTER TABLE `mikrobill`.`operations_prodamus` ADD COLUMN `status` tinyint(255) UNSIGNED NOT NULL DEFAULT 0 AFTER `prodamus_id`;"
                  SqlObj.ExecuteSQL(SQL, False)
                  _MyCurrentVersion = 228
                  UpdDBver(_MyCurrentVersion, SqlObj) : CheckDBVer = False
                ElseIf _MyCurrentVersion = 228 Then
                  ' The unique key on operation_id makes MySQL reject a second row with the same
                  ' operation id.
                  Dim SQL As String = "CREATE TABLE IF NOT EXISTS  `operations_globalmoney` (`id` int(11) NOT NULL AUTO_INCREMENT, `contract` varchar(100) CHARACTER SET utf8 COLLATE utf8_general_ci DEFAULT NULL, `sum` varchar(10) CHARACTER SET utf8 COLLATE utf8_general_ci DEFAULT NULL, `operation_id` varchar(45) CHARACTER SET utf8 COLLATE utf8_general_ci DEFAULT NULL, `date` datetime DEFAULT NULL, `confirmed` bit(1) DEFAULT NULL, PRIMARY KEY (`id`), UNIQUE KEY `operation_id_UNIQUE` (`operation_id`) USING BTREE) ENGINE=MyISAM DEFAULT CHARSET=utf8;"
                  SqlObj.ExecuteSQL(SQL, False)
                  _MyCurrentVersion = 229
                  UpdDBver(_MyCurrentVersion, SqlObj) : CheckDBVer = False
                ElseIf _MyCurrentVersion = 229 Then
                  ' Redefines value1 in moneys as NOT NULL mediumtext, keeping its position after
                  ' cash_name.
                  Dim SQL As String = "ALTER TABLE `mikrobill`.`moneys` MODIFY COLUMN `value1` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL AFTER `cash_name`;"
                  SqlObj.ExecuteSQL(SQL, False)
                  _MyCurrentVersion = 230
                  UpdDBver(_MyCurrentVersion, SqlObj) : CheckDBVer = False
                ElseIf _MyCurrentVersion = 230 Then
                  ' Sets actionsubsubid to 99 on rows whose value1 equals one of three fixed
                  ' message texts. Rows with any other wording are left as they are.
                  Dim SQL As String = "UPDATE `moneys` SET `actionsubsubid` = '99' WHERE `value1` = 'Доступ заблокирован - недостаточно средств на счёте!' or `value1` = 'Access blocked! Not enough money in the account!' or `value1` = 'Доступ заблокований - недостатньо коштів на рахунку!';"
                  SqlObj.ExecuteSQL(SQL, False)
                  _MyCurrentVersion = 231
                  UpdDBver(_MyCurrentVersion, SqlObj) : CheckDBVer = False

                ElseIf _MyCurrentVersion = 231 Then
                  ' uid is the primary key, so each uid can hold only one command_id row.
                  Dim SQL As String = "CREATE TABLE IF NOT EXISTS `operations_businessru` (`uid` bigint(20) UNSIGNED NOT NULL, `command_id` bigint(20) NOT NULL, PRIMARY KEY (`uid`) USING BTREE) ENGINE = MyISAM CHARACTER SET = utf8 COLLATE = utf8_general_ci ROW_FORMAT = Fixed;"
                  SqlObj.ExecuteSQL(SQL, False)
                  _MyCurrentVersion = 232
                  UpdDBver(_MyCurrentVersion, SqlObj) : CheckDBVer = False

                ElseIf _MyCurrentVersion = 232 Then
                  ' Drops and recreates the table in a single string, which discards any rows
                  ' stored before. The new layout has a unique index on operation_id and a
                  ' float(5,2) sum that step 291 widens.
                  Dim SQL As String = "DROP TABLE `operations_vivawallet`; CREATE TABLE IF NOT EXISTS `operations_vivawallet` (`id` int(11) NOT NULL AUTO_INCREMENT,`contract` varchar(100) CHARACTER SET utf8 COLLATE utf8_general_ci NULL DEFAULT NULL, `sum` float(5, 2) NULL DEFAULT NULL, `operation_id` varchar(45) CHARACTER SET utf8 COLLATE utf8_general_ci NULL DEFAULT NULL, `date` datetime NULL DEFAULT NULL, `success` tinyint(255) NULL, PRIMARY KEY (`id`) USING BTREE, UNIQUE INDEX `operation_id_UNIQUE`(`operation_id`) USING BTREE) ENGINE = MyISAM AUTO_INCREMENT = 1 CHARACTER SET = utf8 COLLATE = utf8_general_ci ROW_FORMAT = Dynamic;"
                  SqlObj.ExecuteSQL(SQL, False)
                  _MyCurrentVersion = 233
                  UpdDBver(_MyCurrentVersion, SqlObj) : CheckDBVer = False

                ElseIf _MyCurrentVersion = 233 Then
                  ' decimal(10,2) stores exact amounts with two decimals. Step 279 widens it
                  ' again, to decimal(12,2) with default 0.
                  Dim SQL As String = "ALTER TABLE `operations` MODIFY COLUMN `sum` decimal(10, 2) NULL DEFAULT NULL AFTER `id`;"
                  SqlObj.ExecuteSQL(SQL, False)
                  _MyCurrentVersion = 234
                  UpdDBver(_MyCurrentVersion, SqlObj) : CheckDBVer = False

                ElseIf _MyCurrentVersion = 234 Then
                  ' stopcost is added as NOT NULL with no explicit default. Existing services rows
                  ' therefore get MySQL's implicit zero for the column.
                  Dim SQL As String = "ALTER TABLE `services` ADD COLUMN `stopcost` float(18, 2) NOT NULL AFTER `grace_period`;"
                  SqlObj.ExecuteSQL(SQL, False)
                  _MyCurrentVersion = 235
                  UpdDBver(_MyCurrentVersion, SqlObj) : CheckDBVer = False

                ElseIf _MyCurrentVersion = 235 Then
                  ' Adds three columns in one ALTER, each placed after the one before it. Only
                  ' use_temporary_access has an explicit default.
                  Dim SQL As String = "ALTER TABLE `tarifs` ADD COLUMN `use_temporary_access` int(1) NOT NULL DEFAULT 0 AFTER `reserving_cost2`, ADD COLUMN `temporary_access_length` float(18, 2) NOT NULL AFTER `use_temporary_access`, ADD COLUMN `temporary_access_count_limit` int(11) NOT NULL AFTER `temporary_access_length`;"
                  SqlObj.ExecuteSQL(SQL, False)
                  _MyCurrentVersion = 236
                  UpdDBver(_MyCurrentVersion, SqlObj) : CheckDBVer = False

                ElseIf _MyCurrentVersion = 236 Then
                  ' Order matters in this step. The two new columns are added first. Then
                  ' closedate and tickettime values up to 2000-01-01 are overwritten with that
                  ' date, and only after that are both columns converted to timestamp with that
                  ' default. MySQL's timestamp range starts in 1970, so the clamp has to run
                  ' before the conversion.
                  Dim SQL As String = "ALTER TABLE `tickets` ADD COLUMN `alerttime` timestamp NOT NULL DEFAULT '2000-01-01 00:00:00' AFTER `filename`, ADD COLUMN `use_alert_time` bit(1) NOT NULL DEFAULT 0 AFTER `alerttime`;"
                  SqlObj.ExecuteSQL(SQL, False)
                  SQL = "UPDATE `tickets` SET `closedate`='2000-1-1' WHERE `closedate` BETWEEN '0001-0-0' and '2000-1-1';"
                  SqlObj.ExecuteSQL(SQL, False)
                  SQL = "UPDATE `tickets` SET `tickettime`='2000-1-1' WHERE `tickettime` BETWEEN '0001-0-0' and '2000-1-1';"
                  SqlObj.ExecuteSQL(SQL, False)
                  SQL = "ALTER TABLE `tickets` MODIFY COLUMN `tickettime` timestamp NOT NULL DEFAULT '2000-01-01 00:00:00' AFTER `user_name`, MODIFY COLUMN `closedate` timestamp NOT NULL DEFAULT '2000-01-01 00:00:00' AFTER `ticketcomment2`;"
                  SqlObj.ExecuteSQL(SQL, False)
                  SQL = "ALTER TABLE `tickets` MODIFY COLUMN `ticketstatus` bit(1) NOT NULL DEFAULT 0 AFTER `tickettext`, MODIFY COLUMN `ticketreaded` bit(1) NOT NULL DEFAULT 0 AFTER `ticketmaster`;"
                  SqlObj.ExecuteSQL(SQL, False)
                  ' UpdTickets2 runs after all the ticket columns have their final types, and
                  ' before the version moves to 237.
                  Dim wrk As New UpdateDBWorker : wrk.UpdTickets2(SqlObj)
                  _MyCurrentVersion = 237
                  UpdDBver(_MyCurrentVersion, SqlObj) : CheckDBVer = False

                ElseIf _MyCurrentVersion = 237 Then
                  ' Adds parent_master to cashiers. Step 238 then places parent_net_master right
                  ' after it.
                  Dim SQL As String = "ALTER TABLE `cashiers` ADD COLUMN `parent_master` bigint(20) UNSIGNED NOT NULL AFTER `availablefrom`;"
                  SqlObj.ExecuteSQL(SQL, False)
                  _MyCurrentVersion = 238
                  UpdDBver(_MyCurrentVersion, SqlObj) : CheckDBVer = False

                ElseIf _MyCurrentVersion = 238 Then
                  Dim SQL As String = "ALTER TABLE `cashiers` ADD COLUMN `parent_net_master` bigint(20) UNSIGNED NOT NULL AFTER `parent_master`;"
                  SqlObj.ExecuteSQL(SQL, False)
                  _MyCurrentVersion = 239
                  UpdDBver(_MyCurrentVersion, SqlObj) : CheckDBVer = False

                ElseIf _MyCurrentVersion = 239 Then
                  ' Makes actiontime a timestamp and adds duration after user_login, as two
                  ' separate statements. Step 247 sends the same two changes again as one ALTER.
                  Dim SQL As String = "ALTER TABLE `onoffline` MODIFY COLUMN `actiontime` timestamp NOT NULL AFTER `user_name`;"
                  SqlObj.ExecuteSQL(SQL, False)
                  SQL = "ALTER TABLE `onoffline` ADD COLUMN `duration` int(8) NOT NULL AFTER `user_login`;"
                  SqlObj.ExecuteSQL(SQL, False)
                  _MyCurrentVersion = 240
                  UpdDBver(_MyCurrentVersion, SqlObj) : CheckDBVer = False

                ElseIf _MyCurrentVersion = 240 Then
                  ' Rows in fields with field_type 5 and an empty data_array get '0'. Rows that
                  ' already hold something keep it.
                  Dim SQL As String = "UPDATE `fields` SET `data_array` = '0' WHERE `field_type` = 5 AND `data_array` = '';"
                  SqlObj.ExecuteSQL(SQL, False)
                  _MyCurrentVersion = 241
                  UpdDBver(_MyCurrentVersion, SqlObj) : CheckDBVer = False

                ElseIf _MyCurrentVersion = 241 Then
                  ' can_deactivate is placed after stopcost, which step 234 added.
                  Dim SQL As String = "ALTER TABLE `services` ADD COLUMN `can_deactivate` int(1) UNSIGNED NOT NULL AFTER `stopcost`;"
                  SqlObj.ExecuteSQL(SQL, False)
                  _MyCurrentVersion = 242
                  UpdDBver(_MyCurrentVersion, SqlObj) : CheckDBVer = False
                ElseIf _MyCurrentVersion = 242 Then
                  ' views starts at 0 for existing news rows because of the explicit default.
                  Dim SQL As String = "ALTER TABLE `news` ADD COLUMN `views` int(10) UNSIGNED NOT NULL DEFAULT 0 AFTER `linkedobjects`;"
                  SqlObj.ExecuteSQL(SQL, False)
                  _MyCurrentVersion = 243
                  UpdDBver(_MyCurrentVersion, SqlObj) : CheckDBVer = False
                ElseIf _MyCurrentVersion = 243 Then
                  ' A second clamp on closedate. Values from the zero date up to the end of 24
                  ' November of year 2 become 2000-01-01.
                  Dim SQL As String = "UPDATE `tickets` SET `closedate` = '2000-1-1' WHERE (`closedate` BETWEEN  '0-0-0 00:00:00' and  '0002-11-24 23:59:59');"
                  SqlObj.ExecuteSQL(SQL, False)
                  ' From here on, steps add one instead of assigning a fixed target number. The
                  ' result is the same because each branch matches exactly one value.
                  _MyCurrentVersion += 1
                  UpdDBver(_MyCurrentVersion, SqlObj) : CheckDBVer = False

                ElseIf _MyCurrentVersion = 244 Then
                  ' sum is float(5,2), which holds at most 999.99. Step 291 widens it to
                  ' float(15,2).
                  Dim SQL As String = "CREATE TABLE IF NOT EXISTS  `operations_lugapay` (`id` int(11) NOT NULL AUTO_INCREMENT, `contract` varchar(100) CHARACTER SET utf8 COLLATE utf8_general_ci DEFAULT NULL, `sum` float(5,2) DEFAULT NULL, `operation_id` varchar(45) CHARACTER SET utf8 COLLATE utf8_general_ci DEFAULT NULL, `date` datetime DEFAULT NULL, PRIMARY KEY (`id`), UNIQUE KEY `operation_id_UNIQUE` (`operation_id`) USING BTREE) ENGINE=MyISAM DEFAULT CHARSET=utf8;"
                  SqlObj.ExecuteSQL(SQL, False)
                  _MyCurrentVersion += 1
                  UpdDBver(_MyCurrentVersion, SqlObj) : CheckDBVer = False
                ElseIf _MyCurrentVersion = 245 Then
                  ' Changes reserved from the bit flag added at step 223 to float(20,5) with
                  ' default 0, so the column can hold fractional values.
                  Dim SQL As String = "ALTER TABLE `stock` MODIFY COLUMN `reserved` float(20, 5) NOT NULL DEFAULT '0.00' AFTER `base_balance`;"
                  SqlObj.ExecuteSQL(SQL, False)
                  _MyCurrentVersion += 1
                  UpdDBver(_MyCurrentVersion, SqlObj) : CheckDBVer = False

                ElseIf _MyCurrentVersion = 246 Then
                  ' Redefines the types and order of the cards columns. The utf8_bin collation on
                  ' cardlogin and cardpassword makes comparisons on those two columns
                  ' case-sensitive and byte-exact.
                  Dim SQL As String = "ALTER TABLE `cards` MODIFY COLUMN `cardlogin` text CHARACTER SET utf8 COLLATE utf8_bin NOT NULL FIRST, MODIFY COLUMN `cardpassword` text CHARACTER SET utf8 COLLATE utf8_bin NOT NULL AFTER `cardlogin`, MODIFY COLUMN `cardpar` float(18, 2) NOT NULL AFTER `cardpassword`, MODIFY COLUMN `createdate` datetime(0) NOT NULL AFTER `activatedate`, MODIFY COLUMN `moneytype` text CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL AFTER `createdate`, MODIFY COLUMN `activator` text CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL AFTER `moneytype`, MODIFY COLUMN `params` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL AFTER `activator`, MODIFY COLUMN `cardno` bigint(18) NOT NULL AFTER `params`, MODIFY COLUMN `cardpar2` float(18, 2) NOT NULL AFTER `cardno`, MODIFY COLUMN `isenabled` int(1) NOT NULL AFTER `cardpar2`, MODIFY COLUMN `selling_point` bigint(20) NOT NULL DEFAULT 0 AFTER `isenabled`, MODIFY COLUMN `series` bigint(20) NOT NULL DEFAULT 0 AFTER `selling_point`;"
                  SqlObj.ExecuteSQL(SQL, False)
                  _MyCurrentVersion += 1
                  UpdDBver(_MyCurrentVersion, SqlObj) : CheckDBVer = False

                ElseIf _MyCurrentVersion = 247 Then
                  ' Sends the onoffline changes from step 239 again, this time combined into a
                  ' single ALTER.
                  Dim SQL As String = "ALTER TABLE `onoffline` MODIFY COLUMN `actiontime` timestamp NOT NULL AFTER `user_name`, ADD COLUMN `duration` int(8) NOT NULL AFTER `user_login`;"
                  SqlObj.ExecuteSQL(SQL, False)
                  _MyCurrentVersion += 1
                  UpdDBver(_MyCurrentVersion, SqlObj) : CheckDBVer = False

                ElseIf _MyCurrentVersion = 248 Then
                  ' From step 248 on, apart from steps 284 to 295, the new version is saved before
                  ' the SQL runs. An exception after UpdDBver therefore leaves the step marked as
                  ' done, and it is not retried.
                  _MyCurrentVersion += 1
                  UpdDBver(_MyCurrentVersion, SqlObj)
                  ' timestamp NULL with default NULL lets traftime be empty instead of receiving
                  ' an automatic value.
                  Dim SQL As String = "ALTER TABLE `trafstat` MODIFY COLUMN `traftime` timestamp NULL DEFAULT NULL AFTER `out_traf`;"
                  SqlObj.ExecuteSQL(SQL, False)
                  CheckDBVer = False
                ElseIf _MyCurrentVersion = 249 Then
                  _MyCurrentVersion += 1
                  UpdDBver(_MyCurrentVersion, SqlObj)
                  ' users_caller_id has no primary key, so the same user and index can be stored
                  ' more than once.
                  Dim SQL As String = "CREATE TABLE IF NOT EXISTS `users_caller_id` (`user_id` bigint(20) NOT NULL, `actiondate` int(11) NOT NULL, `acc_index` tinyint(3) UNSIGNED NOT NULL,`caller_id` tinytext NOT NULL) ENGINE = MyISAM CHARACTER SET = utf8 COLLATE = utf8_general_ci ROW_FORMAT = Dynamic;"
                  SqlObj.ExecuteSQL(SQL, False)
                  CheckDBVer = False
                ElseIf _MyCurrentVersion = 250 Then
                  _MyCurrentVersion += 1
                  UpdDBver(_MyCurrentVersion, SqlObj)
                  ' telegram_id is the primary key here. Step 299 replaces it with a key on both
                  ' telegram_id and shortguid2.
                  Dim SQL As String = "CREATE TABLE IF NOT EXISTS `telegram_users` (`shortguid2` mediumint(8) UNSIGNED NOT NULL, `telegram_id` bigint(18) NOT NULL, `allowed` int(1) NOT NULL, `last_command` tinyint(3) NOT NULL, PRIMARY KEY (`telegram_id`)) ENGINE = MyISAM CHARACTER SET = utf8 COLLATE = utf8_general_ci ROW_FORMAT = Dynamic;"
                  SqlObj.ExecuteSQL(SQL, False)
                  CheckDBVer = False
                ElseIf _MyCurrentVersion = 251 Then
                  _MyCurrentVersion += 1
                  UpdDBver(_MyCurrentVersion, SqlObj)
                  ' search_tags holds one row per shortguid. Many text columns are NOT NULL with
                  ' no default, and steps 262 to 271 and 295 add or change its columns.
                  Dim SQL As String = "CREATE TABLE IF NOT EXISTS `search_tags` (`shortguid` bigint(20) NOT NULL, `client` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `login` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `fio` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `email` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `tel` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `tariff` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `group` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `ip` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `mac` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `contract` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `address` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `address2` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `comment` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `comment2` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `comment3` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `comment4` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `company` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `principal` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `legal_address` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `mailing_address` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `billing_address` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `ls` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `rs` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `inn` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `state` tinyint(1) UNSIGNED NOT NULL, `online` tinyint(1) UNSIGNED NOT NULL, `traffic_day_rx` float(25, 2) NOT NULL, `traffic_day_tx` float(25, 2) NOT NULL, `traffic_month_rx` float(25, 2) NOT NULL, `traffic_month_tx` float(25, 2) NOT NULL, `traffic_rx` float(25, 2) NOT NULL, `traffic_tx` float(25, 2) NOT NULL, `date1` int(11) UNSIGNED NOT NULL, `date2` int(11) UNSIGNED NOT NULL, `speed_rx` int(11) NOT NULL, `speed_tx` int(11) NOT NULL, `limits_rx` float(20, 2) NOT NULL, `limits_tx` float(20, 2) NOT NULL, `activity_time` int(11) UNSIGNED NOT NULL, `replanish_time` int(11) UNSIGNED NOT NULL, `creation_time` int(11) UNSIGNED NOT NULL, `personal_fee` float(20, 2) NOT NULL, `personal_credit` float(20, 2) NOT NULL, `days_to_stop` mediumint(255) UNSIGNED NOT NULL, `block_reason` smallint(6) NOT NULL, `on_promise_payment` tinyint(1) UNSIGNED NOT NULL, `pesonal_credit_algorithm` tinyint(1) UNSIGNED NOT NULL, `pesonal_fee_algorithm` tinyint(1) UNSIGNED NOT NULL, `tarif_guid` bigint(20) NOT NULL, `group_guid` bigint(20) NOT NULL, `balance` float(20, 2) NOT NULL, `days_to_stop2` int(11) NOT NULL, PRIMARY KEY (`shortguid`) USING BTREE) ENGINE = MyISAM CHARACTER SET = utf8 COLLATE = utf8_general_ci ROW_FORMAT = Dynamic;"
                  SqlObj.ExecuteSQL(SQL, False)
                  ' ProcessSerachTagsTable is called with True right after the table exists.
                  ProcessSerachTagsTable(SqlObj, True)
                  CheckDBVer = False
                ElseIf _MyCurrentVersion = 252 Then
                  _MyCurrentVersion += 1
                  UpdDBver(_MyCurrentVersion, SqlObj)

                  ' This is the same create as in step 251, so it does nothing when the table
                  ' already exists. The processing call that follows is repeated with the same
                  ' argument.
                  Dim SQL As String = "CREATE TABLE IF NOT EXISTS `search_tags` (`shortguid` bigint(20) NOT NULL, `client` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `login` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `fio` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `email` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `tel` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `tariff` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `group` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `ip` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `mac` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `contract` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `address` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `address2` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `comment` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `comment2` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `comment3` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `comment4` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `company` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `principal` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `legal_address` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `mailing_address` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `billing_address` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `ls` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `rs` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `inn` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `state` tinyint(1) UNSIGNED NOT NULL, `online` tinyint(1) UNSIGNED NOT NULL, `traffic_day_rx` float(25, 2) NOT NULL, `traffic_day_tx` float(25, 2) NOT NULL, `traffic_month_rx` float(25, 2) NOT NULL, `traffic_month_tx` float(25, 2) NOT NULL, `traffic_rx` float(25, 2) NOT NULL, `traffic_tx` float(25, 2) NOT NULL, `date1` int(11) UNSIGNED NOT NULL, `date2` int(11) UNSIGNED NOT NULL, `speed_rx` int(11) NOT NULL, `speed_tx` int(11) NOT NULL, `limits_rx` float(20, 2) NOT NULL, `limits_tx` float(20, 2) NOT NULL, `activity_time` int(11) UNSIGNED NOT NULL, `replanish_time` int(11) UNSIGNED NOT NULL, `creation_time` int(11) UNSIGNED NOT NULL, `personal_fee` float(20, 2) NOT NULL, `personal_credit` float(20, 2) NOT NULL, `days_to_stop` mediumint(255) UNSIGNED NOT NULL, `block_reason` smallint(6) NOT NULL, `on_promise_payment` tinyint(1) UNSIGNED NOT NULL, `pesonal_credit_algorithm` tinyint(1) UNSIGNED NOT NULL, `pesonal_fee_algorithm` tinyint(1) UNSIGNED NOT NULL, `tarif_guid` bigint(20) NOT NULL, `group_guid` bigint(20) NOT NULL, `balance` float(20, 2) NOT NULL, `days_to_stop2` int(11) NOT NULL, PRIMARY KEY (`shortguid`) USING BTREE) ENGINE = MyISAM CHARACTER SET = utf8 COLLATE = utf8_general_ci ROW_FORMAT = Dynamic;"
                  SqlObj.ExecuteSQL(SQL, False)
                  ProcessSerachTagsTable(SqlObj, True)
                  CheckDBVer = False
                ElseIf _MyCurrentVersion = 253 Then
                  _MyCurrentVersion += 1
                  UpdDBver(_MyCurrentVersion, SqlObj)
                  ' display_index is added after information in groups, with no explicit default.
                  Dim SQL As String = "ALTER TABLE `groups` ADD COLUMN `display_index` mediumint(8) UNSIGNED NOT NULL AFTER `information`;"
                  SqlObj.ExecuteSQL(SQL, False)
                  CheckDBVer = False
                ElseIf _MyCurrentVersion = 254 Then
                  _MyCurrentVersion += 1
                  UpdDBver(_MyCurrentVersion, SqlObj)
                  ' Keyed on shortguid, so the table stores at most one token per shortguid.
                  Dim SQL As String = "CREATE TABLE IF NOT EXISTS `access_tokens` (`shortguid` bigint(18) NOT NULL, `token` tinytext NOT NULL, PRIMARY KEY (`shortguid`));"
                  SqlObj.ExecuteSQL(SQL, False)
                  CheckDBVer = False
                ElseIf _MyCurrentVersion = 255 Then
                  _MyCurrentVersion += 1
                  UpdDBver(_MyCurrentVersion, SqlObj)
                  ' Adds pool to users_ip, placed after the ip column.
                  Dim SQL As String = "ALTER TABLE `users_ip` ADD COLUMN `pool` bigint(20) NOT NULL AFTER `ip`;"
                  SqlObj.ExecuteSQL(SQL, False)
                  CheckDBVer = False
                ElseIf _MyCurrentVersion = 256 Then
                  _MyCurrentVersion += 1
                  UpdDBver(_MyCurrentVersion, SqlObj)
                  ' The charset and collation come from DBCharset. A value such as utf8 produces
                  ' CHARACTER SET=utf8 COLLATE=utf8_general_ci. Step 289 builds its table the same
                  ' way.
                  Dim SQL As String = "CREATE TABLE IF NOT EXISTS  `operations_mobidram` (`id` int(11) NOT NULL AUTO_INCREMENT, `sum` decimal(18,2) DEFAULT 0, `operation_id` varchar(64) CHARACTER SET utf8 COLLATE utf8_general_ci DEFAULT '', `status` TEXT CHARACTER SET utf8 COLLATE utf8_general_ci, `actiondate` datetime DEFAULT '2000-01-01 00:00:00', PRIMARY KEY (`id`)) ENGINE=MyISAM DEFAULT CHARACTER SET=" & DBCharset & " COLLATE=" & DBCharset & "_general_ci;"
                  SqlObj.ExecuteSQL(SQL, False)
                  CheckDBVer = False
                ElseIf _MyCurrentVersion = 257 Then
                  _MyCurrentVersion += 1
                  UpdDBver(_MyCurrentVersion, SqlObj)
                  ' This table starts with a unique index on operation_id. Step 265 drops that
                  ' index.
                  Dim SQL As String = "CREATE TABLE IF NOT EXISTS `operations_clickuz` (`id` int(11) NOT NULL AUTO_INCREMENT, `status` varchar(100) CHARACTER SET utf8 COLLATE utf8_general_ci DEFAULT NULL, `sum` float(10,2) DEFAULT NULL, `operation_id` varchar(45) CHARACTER SET utf8 COLLATE utf8_general_ci DEFAULT NULL, `date` datetime DEFAULT NULL, PRIMARY KEY (`id`), UNIQUE KEY `operation_id_UNIQUE` (`operation_id`) USING BTREE) ENGINE=MyISAM DEFAULT CHARSET=utf8;"
                  SqlObj.ExecuteSQL(SQL, False)
                  CheckDBVer = False
                ElseIf _MyCurrentVersion = 258 Then
                  _MyCurrentVersion += 1
                  UpdDBver(_MyCurrentVersion, SqlObj)
                  ' The status column carries its meaning in a column COMMENT. operation_id is
                  ' unique through the operationid key.
                  Dim SQL As String = "CREATE TABLE IF NOT EXISTS `operations_ipayua` (`id` int(11) NOT NULL AUTO_INCREMENT, `contract` varchar(100) NOT NULL, `sum` varchar(10) NOT NULL, `operation_id` varchar(255) NOT NULL, `date` datetime NOT NULL, `status` tinyint(5) NOT NULL COMMENT '1 - зареєстрований, 3 - авторизований, 4 - неуспішний, 5 - успішний', PRIMARY KEY (`id`) USING BTREE, UNIQUE KEY `operationid` (`operation_id`) USING BTREE) ENGINE=MyISAM AUTO_INCREMENT=1 DEFAULT CHARSET=utf8 ROW_FORMAT=DYNAMIC;"
                  SqlObj.ExecuteSQL(SQL, False)
                  CheckDBVer = False
                ElseIf _MyCurrentVersion = 259 Then
                  _MyCurrentVersion += 1
                  UpdDBver(_MyCurrentVersion, SqlObj)
                  ' Same layout as the step 259 and 284 tables: a decimal sum with default 0.00
                  ' and a datetime actiondate defaulting to 2000-01-01.
                  Dim SQL As String = "CREATE TABLE IF NOT EXISTS `operations_2click` (`id` int(11) NOT NULL AUTO_INCREMENT, `sum` decimal(18,2) NULL DEFAULT 0.00, `operation_id` varchar(64) CHARACTER SET utf8 COLLATE utf8_general_ci NULL DEFAULT '', `status` text CHARACTER SET utf8 COLLATE utf8_general_ci NULL, `actiondate` datetime NULL DEFAULT '2000-01-01 00:00:00', PRIMARY KEY (`id`)) ENGINE = MyISAM DEFAULT CHARACTER SET=utf8 COLLATE=utf8_general_ci AUTO_INCREMENT = 1;"
                  SqlObj.ExecuteSQL(SQL, False)
                  CheckDBVer = False
                ElseIf _MyCurrentVersion = 260 Then
                  _MyCurrentVersion += 1
                  UpdDBver(_MyCurrentVersion, SqlObj)
                  ' AUTO_INCREMENT = 0 is given in the create. The unique operationid index
                  ' rejects duplicate operation ids.
                  Dim SQL As String = "CREATE TABLE IF NOT EXISTS  `operations_sistema` (`id` int(11) NOT NULL AUTO_INCREMENT, `contract` varchar(100) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `sum` varchar(10) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `operation_id` varchar(255) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `date` datetime(0) NOT NULL, PRIMARY KEY (`id`) USING BTREE, UNIQUE INDEX `operationid`(`operation_id`) USING BTREE) ENGINE = MyISAM AUTO_INCREMENT = 0 CHARACTER SET = utf8 COLLATE = utf8_general_ci ROW_FORMAT = Dynamic;"
                  SqlObj.ExecuteSQL(SQL, False)
                  CheckDBVer = False
                ElseIf _MyCurrentVersion = 261 Then
                  _MyCurrentVersion += 1
                  UpdDBver(_MyCurrentVersion, SqlObj)
                  ' Step 261 changes no schema. It only moves the stored version forward.
                  CheckDBVer = False
                ElseIf _MyCurrentVersion = 262 Then
                  _MyCurrentVersion += 1
                  UpdDBver(_MyCurrentVersion, SqlObj)
                  ' Adds two money-account columns to search_tags and creates money_accounts keyed
                  ' by id, as two separate statements.
                  Dim SQL As String = "ALTER TABLE `search_tags` ADD COLUMN `money_account_guid` bigint(20) NOT NULL AFTER `days_to_stop2`, ADD COLUMN `money_account_name` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL AFTER `money_account_guid`;"
                  SqlObj.ExecuteSQL(SQL, False)
                  SQL = "CREATE TABLE IF NOT EXISTS `money_accounts` (`id` bigint(0) NOT NULL, `name` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL, PRIMARY KEY (`id`)) ENGINE = MyISAM;"
                  SqlObj.ExecuteSQL(SQL, False)
                  CheckDBVer = False
                ElseIf _MyCurrentVersion = 263 Then
                  _MyCurrentVersion += 1
                  UpdDBver(_MyCurrentVersion, SqlObj)
                  ' Both tables use the time value and shortguid in their primary key. That allows
                  ' one row per user per time value, and for who_was_enabled one per state as
                  ' well. A separate index on shortguid alone serves lookups by user.
                  Dim SQL As String = "CREATE TABLE IF NOT EXISTS `who_was_active` (`timeval` int(10) UNSIGNED NOT NULL, `shortguid` bigint(20) NOT NULL, PRIMARY KEY (`timeval`, `shortguid`) USING BTREE, INDEX `ind`(`shortguid`)) ENGINE = MyISAM;"
                  SqlObj.ExecuteSQL(SQL, False)
                  SQL = "CREATE TABLE IF NOT EXISTS `who_was_enabled` (`timeval` int(10) UNSIGNED NOT NULL, `shortguid` bigint(20) NOT NULL, `state` tinyint(1) NOT NULL, PRIMARY KEY (`timeval`, `shortguid`, `state`) USING BTREE, INDEX `ind`(`shortguid`)) ENGINE = MyISAM;"
                  SqlObj.ExecuteSQL(SQL, False)
                  ' The backfill has its own handler. A failure is logged, and the method still
                  ' clears CheckDBVer, with version 264 already saved.
                  Try
                    Dim Users As List(Of User) = New List(Of User)
                    ' AddRange copies the entries of UsersArray into a local list, so the loop
                    ' walks a fixed set of user references.
                    Users.AddRange(UsersArray)
                    Dim sqlTextBuilder As New Text.StringBuilder
                    ' Users are walked from last to first. Each user's INSERTs are built into one
                    ' string and queued through AddToSQLStack rather than executed here.
                    For n As Integer = Users.Count - 1 To 0 Step -1
                      With Users(n)
                        ' The builder is cleared for each user, so each queued batch holds only
                        ' that user's rows. A user with no listed days queues an empty string.
                        sqlTextBuilder.Clear()
                        For z As Integer = .Billing.DaysInLastMonthWithNegativeBallance2.Count - 1 To 0 Step -1
                          ' Days with a negative balance get state 0 and days with a positive
                          ' balance get state 1, each date converted by DateToUNIXtime. For
                          ' example, a user with 2 negative days and 3 positive days produces 5
                          ' INSERT statements in one batch.
                          sqlTextBuilder.Append(String.Format("INSERT INTO `who_was_enabled` (`timeval`, `shortguid`, `state`) VALUES ({0}, {1}, {2});", New Object() {DateToUNIXtime(.Billing.DaysInLastMonthWithNegativeBallance2(z)), .Autorize.ShortGUID, 0}))
                        Next
                        For z As Integer = .Billing.DaysInLastMonthWithPositiveBallance2.Count - 1 To 0 Step -1
                          sqlTextBuilder.Append(String.Format("INSERT INTO `who_was_enabled` (`timeval`, `shortguid`, `state`) VALUES ({0}, {1}, {2});", New Object() {DateToUNIXtime(.Billing.DaysInLastMonthWithPositiveBallance2(z)), .Autorize.ShortGUID, 1}))
                        Next
                        AddToSQLStack(sqlTextBuilder.ToString, False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
                      End With
                    Next
                    ' The builder and the local list are released once every user has been queued.
                    sqlTextBuilder.Clear() : sqlTextBuilder = Nothing
                    Users.Clear() : Users = Nothing
                  Catch ex As Exception
                    ErrorToLog(ex, "", True, False, False)
                  End Try
                  CheckDBVer = False
                ElseIf _MyCurrentVersion = 264 Then
                  _MyCurrentVersion += 1
                  UpdDBver(_MyCurrentVersion, SqlObj)
                  ' bookmarks has a single user_id column and no key.
                  Dim SQL As String = "CREATE TABLE IF NOT EXISTS `bookmarks` (`user_id` bigint(20) NOT NULL);"
                  SqlObj.ExecuteSQL(SQL, False)
                  CheckDBVer = False
                ElseIf _MyCurrentVersion = 265 Then
                  _MyCurrentVersion += 1
                  UpdDBver(_MyCurrentVersion, SqlObj)
                  ' Drops the unique index on operation_id first, so repeated operation ids are
                  ' accepted. Then sum is redefined and placed after status.
                  Dim SQL As String = "ALTER TABLE `operations_clickuz` DROP INDEX `operation_id_UNIQUE`;"
                  SqlObj.ExecuteSQL(SQL, False)
                  SQL = "ALTER TABLE `operations_clickuz` MODIFY COLUMN `sum` float(10, 2) NULL DEFAULT NULL AFTER `status`;"
                  SqlObj.ExecuteSQL(SQL, False)
                  CheckDBVer = False
                ElseIf _MyCurrentVersion = 266 Then
                  _MyCurrentVersion += 1
                  UpdDBver(_MyCurrentVersion, SqlObj)
                  ' recommended_pay is placed after money_account_name, which step 262 added.
                  Dim SQL As String = "ALTER TABLE `search_tags` ADD COLUMN `recommended_pay` float(20, 2) NOT NULL AFTER `money_account_name`;"
                  SqlObj.ExecuteSQL(SQL, False)
                  CheckDBVer = False
                ElseIf _MyCurrentVersion = 267 Then
                  _MyCurrentVersion += 1
                  UpdDBver(_MyCurrentVersion, SqlObj)
                  ' Keyed on uid, with command_id stored as text.
                  Dim SQL As String = "CREATE TABLE IF NOT EXISTS `operations_initpro` (`uid` bigint(20) UNSIGNED NOT NULL, `command_id` tinytext NOT NULL, PRIMARY KEY (`uid`) USING BTREE) ENGINE = MyISAM CHARACTER SET = utf8 COLLATE = utf8_general_ci ROW_FORMAT = Fixed;"
                  SqlObj.ExecuteSQL(SQL, False)
                  CheckDBVer = False
                ElseIf _MyCurrentVersion = 268 Then
                  _MyCurrentVersion += 1
                  UpdDBver(_MyCurrentVersion, SqlObj)
                  ' for_client defaults to 0, so existing objects rows start with 0.
                  Dim SQL As String = "ALTER TABLE `objects` ADD COLUMN `for_client` tinyint(1) NOT NULL DEFAULT 0 AFTER `file_size`;"
                  SqlObj.ExecuteSQL(SQL, False)
                  CheckDBVer = False
                ElseIf _MyCurrentVersion = 269 Then
                  _MyCurrentVersion += 1
                  UpdDBver(_MyCurrentVersion, SqlObj)
                  ' hometel is placed after recommended_pay. Step 271 then adds personal_fee_day
                  ' after hometel.
                  Dim SQL As String = "ALTER TABLE `search_tags` ADD COLUMN `hometel` mediumtext NOT NULL AFTER `recommended_pay`;"
                  SqlObj.ExecuteSQL(SQL, False)
                  CheckDBVer = False
                ElseIf _MyCurrentVersion = 270 Then
                  _MyCurrentVersion += 1
                  UpdDBver(_MyCurrentVersion, SqlObj)
                  ' Same layout as the step 258 table, including the status COMMENT and the unique
                  ' operationid key.
                  Dim SQL As String = "CREATE TABLE IF NOT EXISTS `operations_paycomuz` (`id` int(11) NOT NULL AUTO_INCREMENT, `contract` varchar(100) NOT NULL, `sum` varchar(10) NOT NULL, `operation_id` varchar(255) NOT NULL, `date` datetime NOT NULL, `status` tinyint(5) NOT NULL COMMENT '1 - зареєстрований, 3 - авторизований, 4 - неуспішний, 5 - успішний', PRIMARY KEY (`id`) USING BTREE, UNIQUE KEY `operationid` (`operation_id`) USING BTREE) ENGINE=MyISAM AUTO_INCREMENT=1 DEFAULT CHARSET=utf8 ROW_FORMAT=DYNAMIC;"
                  SqlObj.ExecuteSQL(SQL, False)
                  CheckDBVer = False
                ElseIf _MyCurrentVersion = 271 Then
                  _MyCurrentVersion += 1
                  UpdDBver(_MyCurrentVersion, SqlObj)
                  Dim SQL As String = "ALTER TABLE `search_tags` ADD COLUMN `personal_fee_day` tinyint(2) NOT NULL AFTER `hometel`;"
                  SqlObj.ExecuteSQL(SQL, False)
                  CheckDBVer = False
                ElseIf _MyCurrentVersion = 272 Then
                  _MyCurrentVersion += 1
                  UpdDBver(_MyCurrentVersion, SqlObj)
                  ' Renames the table under the older name to the name the step 270 create uses.
                  ' The result is not checked, so the version advances either way.
                  Dim SQL As String = "RENAME TABLE `operations_paycomua` TO `operations_paycomuz`;"
                  SqlObj.ExecuteSQL(SQL, False)
                  CheckDBVer = False
                ElseIf _MyCurrentVersion = 273 Then
                  _MyCurrentVersion += 1
                  UpdDBver(_MyCurrentVersion, SqlObj)
                  ' Adds perform_time and cancel_time after status, both NOT NULL datetime columns
                  ' with no explicit default.
                  Dim SQL As String = "ALTER TABLE `operations_paycomuz` ADD COLUMN `perform_time` datetime NOT NULL AFTER `status`, ADD COLUMN `cancel_time` datetime NOT NULL AFTER `perform_time`;"
                  SqlObj.ExecuteSQL(SQL, False)
                  CheckDBVer = False
                ElseIf _MyCurrentVersion = 274 Then
                  _MyCurrentVersion += 1
                  UpdDBver(_MyCurrentVersion, SqlObj)
                  ' unknown_payments starts without a key. Step 296 turns id into an
                  ' auto-increment primary key.
                  Dim SQL As String = "CREATE TABLE IF NOT EXISTS `unknown_payments` (`id` bigint(18) NOT NULL, `moneytime` int(10) NOT NULL, `cash` float(18, 2) NOT NULL, `pay_type` smallint(3) UNSIGNED NOT NULL, `comment` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL) ENGINE = MyISAM;"
                  SqlObj.ExecuteSQL(SQL, False)
                  CheckDBVer = False
                ElseIf _MyCurrentVersion = 275 Then
                  _MyCurrentVersion += 1
                  UpdDBver(_MyCurrentVersion, SqlObj)
                  ' receipts is keyed by an unsigned id. Step 276 widens moneytime to bigint(13).
                  Dim SQL As String = "CREATE TABLE IF NOT EXISTS `receipts` (`id` bigint(20) UNSIGNED NOT NULL, `moneytime` int(10) NOT NULL, `usr` bigint(20) NOT NULL, `cash` float(18, 2) NOT NULL, `vat` float(5, 2) NOT NULL, PRIMARY KEY (`id`)) ENGINE = MyISAM;"
                  SqlObj.ExecuteSQL(SQL, False)
                  CheckDBVer = False
                ElseIf _MyCurrentVersion = 276 Then
                  _MyCurrentVersion += 1
                  UpdDBver(_MyCurrentVersion, SqlObj)
                  Dim SQL As String = "ALTER TABLE `receipts` MODIFY COLUMN `moneytime` bigint(13) NOT NULL AFTER `id`;"
                  SqlObj.ExecuteSQL(SQL, False)
                  CheckDBVer = False
                ElseIf _MyCurrentVersion = 277 Then
                  _MyCurrentVersion += 1
                  UpdDBver(_MyCurrentVersion, SqlObj)
                  ' Repeats the unknown_payments create, which does nothing when the table is
                  ' present. This step then reworks moneys.
                  Dim SQL As String = "CREATE TABLE IF NOT EXISTS `unknown_payments` (`id` bigint(18) NOT NULL, `moneytime` int(10) NOT NULL, `cash` float(18, 2) NOT NULL, `pay_type` smallint(3) UNSIGNED NOT NULL, `comment` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL) ENGINE = MyISAM;"
                  SqlObj.ExecuteSQL(SQL, False)
                  ' moneytime is widened to an unsigned bigint before the scaling below, so the
                  ' multiplied values fit.
                  SQL = "ALTER TABLE `moneys` MODIFY COLUMN `moneytime` bigint(13) UNSIGNED NOT NULL DEFAULT 0 AFTER `user_name`;"
                  SqlObj.ExecuteSQL(SQL, False)
                  ' Values below 99999999999 are multiplied by 1000. For example, 1600000000
                  ' becomes 1600000000000. Any value of at least 100000000 ends above the
                  ' threshold after one pass, so running the statement again leaves it alone.
                  SQL = "UPDATE `moneys` SET `moneytime` = `moneytime` * 1000 WHERE `moneytime` < 99999999999;"
                  SqlObj.ExecuteSQL(SQL, False)
                  CheckDBVer = False
                ElseIf _MyCurrentVersion = 278 Then
                  _MyCurrentVersion += 1
                  UpdDBver(_MyCurrentVersion, SqlObj)
                  Dim SQL As String = "CREATE TABLE IF NOT EXISTS `operations_payhub` (`id` int(11) NOT NULL AUTO_INCREMENT, `contract` varchar(100) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `sum` varchar(10) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `operation_id` varchar(255) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `date` datetime NOT NULL, `status` tinyint(1) NOT NULL, PRIMARY KEY (`id`)) ENGINE=MyISAM DEFAULT CHARSET=utf8;"
                  SqlObj.ExecuteSQL(SQL, False)
                  CheckDBVer = False
                ElseIf _MyCurrentVersion = 279 Then
                  _MyCurrentVersion += 1
                  UpdDBver(_MyCurrentVersion, SqlObj)
                  ' Widens sum from the decimal(10,2) of step 233 to decimal(12,2), and sets the
                  ' default to 0.
                  Dim SQL As String = "ALTER TABLE `operations` MODIFY COLUMN `sum` decimal(12,2) NULL DEFAULT 0 AFTER `id`;"
                  SqlObj.ExecuteSQL(SQL, False)
                  CheckDBVer = False
                ElseIf _MyCurrentVersion = 280 Then
                  _MyCurrentVersion += 1
                  UpdDBver(_MyCurrentVersion, SqlObj)
                  Dim SQL As String = "CREATE TABLE IF NOT EXISTS `renamed_strings` (`id` int UNSIGNED NOT NULL, `new_value` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `type` tinyint NOT NULL, PRIMARY KEY (`id`)) ENGINE = MyISAM CHARACTER SET = utf8 COLLATE = utf8_general_ci ROW_FORMAT = Dynamic;"
                  SqlObj.ExecuteSQL(SQL, False)
                  CheckDBVer = False
                ElseIf _MyCurrentVersion = 281 Then
                  _MyCurrentVersion += 1
                  UpdDBver(_MyCurrentVersion, SqlObj)
                  ' The first layout of recently_edited is keyed on shortguid alone. Step 282
                  ' replaces it.
                  Dim SQL As String = "CREATE TABLE IF NOT EXISTS `recently_edited` (`shortguid` bigint NOT NULL, `timeval` int NULL, PRIMARY KEY (`shortguid`)) ENGINE = MyISAM CHARACTER SET = utf8 COLLATE = utf8_general_ci ROW_FORMAT = Dynamic;"
                  SqlObj.ExecuteSQL(SQL, False)
                  CheckDBVer = False
                ElseIf _MyCurrentVersion = 282 Then
                  _MyCurrentVersion += 1
                  UpdDBver(_MyCurrentVersion, SqlObj)
                  ' Dropping the table discards its rows. The recreated table is keyed on
                  ' shortguid and sessionid together, so one record can have a row for each
                  ' session.
                  Dim SQL As String = "DROP TABLE IF EXISTS `recently_edited`;"
                  SqlObj.ExecuteSQL(SQL, False)
                  SQL = "CREATE TABLE IF NOT EXISTS `recently_edited` (`shortguid` bigint NOT NULL, `timeval` int NOT NULL, `sessionid` varchar(50) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, PRIMARY KEY (`shortguid`, `sessionid`) USING BTREE) ENGINE = MyISAM CHARACTER SET = utf8 COLLATE = utf8_general_ci ROW_FORMAT = Dynamic;"
                  SqlObj.ExecuteSQL(SQL, False)
                  CheckDBVer = False
                ElseIf _MyCurrentVersion = 283 Then
                  _MyCurrentVersion += 1
                  UpdDBver(_MyCurrentVersion, SqlObj)
                  ' Each log row gets its own auto-increment id, so the same acc_id and
                  ' operation_id pair can appear more than once.
                  Dim SQL As String = "CREATE TABLE IF NOT EXISTS `payment_accs_logs` (`id` int UNSIGNED NOT NULL AUTO_INCREMENT, `acc_id` bigint NOT NULL, `operation_id` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, PRIMARY KEY (`id`) USING BTREE) ENGINE = MyISAM CHARACTER SET = utf8 COLLATE = utf8_general_ci ROW_FORMAT = Dynamic;"
                  SqlObj.ExecuteSQL(SQL, False)
                  CheckDBVer = False
                ElseIf _MyCurrentVersion = 284 Then
                  ' Steps 284 to 295 go back to running the SQL before saving the version, so a
                  ' thrown error leaves the step to be retried.
                  Dim SQL As String = "CREATE TABLE `operations_payberry` (`id` int(11) NOT NULL AUTO_INCREMENT, `sum` decimal(18, 2) NULL DEFAULT 0.00, `operation_id` varchar(64) CHARACTER SET utf8 COLLATE utf8_general_ci NULL DEFAULT '', `status` text CHARACTER SET utf8 COLLATE utf8_general_ci NULL, `actiondate` datetime NULL DEFAULT '2000-01-01 00:00:00', PRIMARY KEY (`id`) USING BTREE) ENGINE = MyISAM AUTO_INCREMENT = 1 CHARACTER SET = utf8 COLLATE = utf8_general_ci ROW_FORMAT = Dynamic;"
                  SqlObj.ExecuteSQL(SQL, False)
                  _MyCurrentVersion += 1
                  UpdDBver(_MyCurrentVersion, SqlObj)
                  CheckDBVer = False
                ElseIf _MyCurrentVersion = 285 Then
                  ' Adds three temporary-access columns to tarifs in sequence. Each is placed
                  ' after the one before, following temporary_access_count_limit from step 235.
                  Dim SQL As String = "ALTER TABLE `tarifs` ADD COLUMN `temporary_access_description` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL AFTER `temporary_access_count_limit`;"
                  SqlObj.ExecuteSQL(SQL, False)
                  SQL = "ALTER TABLE `tarifs` ADD COLUMN `temporary_access_informer` tinyint(1) NOT NULL DEFAULT 1 AFTER `temporary_access_description`;"
                  SqlObj.ExecuteSQL(SQL, False)
                  SQL = "ALTER TABLE `tarifs` ADD COLUMN `temporary_access_name` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL AFTER `temporary_access_informer`;"
                  SqlObj.ExecuteSQL(SQL, False)
                  _MyCurrentVersion += 1
                  UpdDBver(_MyCurrentVersion, SqlObj)
                  CheckDBVer = False
                ElseIf _MyCurrentVersion = 286 Then
                  Dim SQL As String = "CREATE TABLE IF NOT EXISTS `operations_gorod74` (`id` int(11) NOT NULL AUTO_INCREMENT, `contract` varchar(100) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `sum` varchar(10) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `operation_id` varchar(255) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `date` datetime NOT NULL, PRIMARY KEY (`id`)) ENGINE=MyISAM DEFAULT CHARSET=utf8;"
                  SqlObj.ExecuteSQL(SQL, False)
                  _MyCurrentVersion += 1
                  UpdDBver(_MyCurrentVersion, SqlObj)
                  CheckDBVer = False
                ElseIf _MyCurrentVersion = 287 Then
                  ' interfaces gets an auto-increment id. Each row records a name and the value
                  ' from the router column.
                  Dim SQL As String = "CREATE TABLE IF NOT EXISTS `interfaces` (`id` int UNSIGNED NOT NULL AUTO_INCREMENT, `name` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `router` bigint NOT NULL, PRIMARY KEY (`id`)) ENGINE = MyISAM CHARACTER SET = utf8 COLLATE = utf8_general_ci;"
                  SqlObj.ExecuteSQL(SQL, False)
                  _MyCurrentVersion += 1
                  UpdDBver(_MyCurrentVersion, SqlObj)
                  ' The version is saved before the rows below are inserted, so an exception
                  ' during the inserts does not repeat this step.
                  CheckDBVer = False

                  ' Inserts one row per name in each ConnectParams entry's InterfacesList, with
                  ' router set to that entry's GUID. Names pass through EscapeString before they
                  ' go into the quoted literal.
                  For ni As Integer = MyParams.ConnectParams.Count - 1 To 0 Step -1
                    With MyParams.ConnectParams(ni)
                      For k As Integer = 0 To .InterfacesList.Count - 1
                        SqlObj.ExecuteSQL(String.Format("INSERT INTO `interfaces` (`name`,`router`) VALUES('{0}',{1});", EscapeString(.InterfacesList(k)), .GUID), False)
                      Next
                    End With
                  Next

                ElseIf _MyCurrentVersion = 288 Then
                  ' visible is added with default 1, and then every existing ticket row is also
                  ' set to 1 explicitly.
                  Dim SQL As String = "ALTER TABLE `tickets` ADD COLUMN `visible` int UNSIGNED NOT NULL DEFAULT 1 AFTER `use_alert_time`;"
                  SqlObj.ExecuteSQL(SQL, False)
                  SQL = "UPDATE `tickets` SET `visible` = 1;"
                  SqlObj.ExecuteSQL(SQL, False)
                  _MyCurrentVersion += 1
                  UpdDBver(_MyCurrentVersion, SqlObj)
                  CheckDBVer = False
                ElseIf _MyCurrentVersion = 289 Then
                  Dim SQL As String = "CREATE TABLE IF NOT EXISTS `operations_modulbank` (`id`  int(11) NOT NULL AUTO_INCREMENT, `sum` decimal(18,2) DEFAULT 0, `operation_id` varchar(64) CHARACTER SET utf8 COLLATE utf8_general_ci DEFAULT '', `status` TEXT CHARACTER SET utf8 COLLATE utf8_general_ci, `actiondate` datetime DEFAULT '2000-01-01 00:00:00', PRIMARY KEY (`id`)) ENGINE=MyISAM DEFAULT CHARACTER SET=" & DBCharset & " COLLATE=" & DBCharset & "_general_ci;"
                  SqlObj.ExecuteSQL(SQL, False)
                  _MyCurrentVersion += 1
                  UpdDBver(_MyCurrentVersion, SqlObj)
                  CheckDBVer = False
                ElseIf _MyCurrentVersion = 290 Then
                  Dim SQL As String = "CREATE TABLE IF NOT EXISTS `operations_kaspi` (`id` int(11) NOT NULL AUTO_INCREMENT, `contract` varchar(100) NOT NULL, `sum` varchar(10) NOT NULL, `operation_id` varchar(255) NOT NULL, `date` datetime NOT NULL, PRIMARY KEY (`id`)) ENGINE=MyISAM DEFAULT CHARSET=utf8;"
                  SqlObj.ExecuteSQL(SQL, False)
                  _MyCurrentVersion += 1
                  UpdDBver(_MyCurrentVersion, SqlObj)
                  CheckDBVer = False
                ElseIf _MyCurrentVersion = 291 Then
                  ' Widens sum from float(5,2) to float(15,2) in the tables from steps 244 and
                  ' 232, so a value like 12345.67 fits.
                  Dim SQL As String = "ALTER TABLE `operations_lugapay` MODIFY COLUMN `sum` float(15, 2) NULL DEFAULT NULL AFTER `contract`;"
                  SqlObj.ExecuteSQL(SQL, False)
                  SQL = "ALTER TABLE `operations_vivawallet` MODIFY COLUMN `sum` float(15, 2) NULL DEFAULT NULL AFTER `contract`;"
                  SqlObj.ExecuteSQL(SQL, False)
                  _MyCurrentVersion += 1
                  UpdDBver(_MyCurrentVersion, SqlObj)
                  CheckDBVer = False
                ElseIf _MyCurrentVersion = 292 Then
                  ' provider_type defaults to 0 for existing sms rows.
                  Dim SQL As String = "ALTER TABLE `sms` ADD COLUMN `provider_type` smallint NOT NULL DEFAULT 0 AFTER `message_type`;"
                  SqlObj.ExecuteSQL(SQL, False)
                  _MyCurrentVersion += 1
                  UpdDBver(_MyCurrentVersion, SqlObj)
                  CheckDBVer = False
                ElseIf _MyCurrentVersion = 293 Then
                  Dim SQL As String = "CREATE TABLE IF NOT EXISTS `operations_tinkoff` (`id` int(11) NOT NULL AUTO_INCREMENT, `contract` varchar(100) NOT NULL, `sum` varchar(10) NOT NULL, `operation_id` varchar(255) NOT NULL, `date` datetime NOT NULL, PRIMARY KEY (`id`)) ENGINE=MyISAM DEFAULT CHARSET=utf8;"
                  SqlObj.ExecuteSQL(SQL, False)
                  _MyCurrentVersion += 1
                  UpdDBver(_MyCurrentVersion, SqlObj)
                  CheckDBVer = False
                ElseIf _MyCurrentVersion = 294 Then
                  ' Step 294 changes no schema. It only moves the stored version forward.
                  _MyCurrentVersion += 1
                  UpdDBver(_MyCurrentVersion, SqlObj)
                  CheckDBVer = False
                ElseIf _MyCurrentVersion = 295 Then
                  ' SHOW COLUMNS returns one row per column, with the column name first. Every
                  ' column whose name starts with field_ becomes NOT NULL mediumtext with an empty
                  ' default. Other columns are left as they are.
                  Dim SQL As String = "SHOW COLUMNS FROM `search_tags`;"
                  Dim ColumnsList As List(Of Object()) = SqlObj.ReadSQLQuery(SQL, False)
                  If ColumnsList.Count > 0 Then
                    Dim sb As New Text.StringBuilder
                    For Each RowData As Object() In ColumnsList
                      If RowData(0).ToString.StartsWith("field_") Then
                        ' ReadSQLQuery is used to send the ALTER, and its return value is ignored.
                        SqlObj.ReadSQLQuery("ALTER TABLE `search_tags` " & vbCrLf & "MODIFY COLUMN `" & RowData(0) & "` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL DEFAULT '';", False)
                      End If
                    Next
                  End If
                  _MyCurrentVersion += 1
                  UpdDBver(_MyCurrentVersion, SqlObj)
                  CheckDBVer = False
                ElseIf _MyCurrentVersion = 296 Then
                  _MyCurrentVersion += 1
                  UpdDBver(_MyCurrentVersion, SqlObj)
                  ' Turns id into an auto-increment primary key placed first. MySQL accepts the
                  ' new key only if the existing rows have distinct ids.
                  SqlObj.ReadSQLQuery("ALTER TABLE `unknown_payments` " & vbCrLf & "MODIFY COLUMN `id` bigint NOT NULL AUTO_INCREMENT FIRST, ADD PRIMARY KEY (`id`);", False)
                  CheckDBVer = False
                ElseIf _MyCurrentVersion = 297 Then
                  _MyCurrentVersion += 1
                  UpdDBver(_MyCurrentVersion, SqlObj)
                  ' Removes every '.html' occurrence from news filenames. For example,
                  ' 'promo.html' becomes 'promo'.
                  SqlObj.ReadSQLQuery("UPDATE `news` SET `filename` = REPLACE(`filename`,'.html','');", False)
                  CheckDBVer = False
                ElseIf _MyCurrentVersion = 298 Then
                  _MyCurrentVersion += 1
                  UpdDBver(_MyCurrentVersion, SqlObj)
                  ' SQLList collects statements from MakeCashierString for each cashier index,
                  ' from last to first, with Vals and ValsIdxs shared across the calls. All
                  ' collected statements are then executed in list order.
                  Dim SQLList As List(Of String) = New List(Of String)
                  Dim Vals As New List(Of Object), ValsIdxs As New List(Of Integer)
                  Dim w As New NewWeb
                  For ni As Integer = MyParams.CashiersList.Count - 1 To 0 Step -1
                    w.MakeCashierString(ni, Vals, ValsIdxs, SQLList, True)
                  Next
                  For k As Integer = 0 To SQLList.Count - 1
                    SqlObj.ExecuteSQL(SQLList(k), False)
                  Next
                  CheckDBVer = False
                ElseIf _MyCurrentVersion = 299 Then
                  _MyCurrentVersion += 1
                  UpdDBver(_MyCurrentVersion, SqlObj)
                  ' Replaces the telegram_id primary key with the pair telegram_id and shortguid2,
                  ' so one telegram id can appear with several shortguid2 values.
                  SqlObj.ReadSQLQuery("ALTER TABLE `telegram_users` DROP PRIMARY KEY,ADD PRIMARY KEY (`telegram_id`, `shortguid2`);", False)
                  CheckDBVer = False
                Else
                  Exit While
                End If
              End While
              ' Reached after a normal loop exit: version 300 or higher, a handoff to OldUpd, or
              ' the final Else.
              CheckDBVer = False
            Else
              ' With no DB_VER row, the database is taken as current. DB_LATEST_VER is written as
              ' an upsert and no step runs in this call, and later calls read that value back as
              ' the starting version.
              SqlObj.ExecuteSQL("INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '" & DB_LATEST_VER & "') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '" & DB_LATEST_VER & "';", False)
            End If
            ' The flag is cleared both after migrating and after stamping a fresh row. It stays
            ' True only when the version query returned Nothing or the connection was down.
            CheckDBVer = False
          End If
        End If

        Try
          ' UpdatedDB is a one-shot flag cleared before the loop. If the loop throws and the inner
          ' handler logs it, the cleanup is not retried on a later call.
          If UpdatedDB = True Then
            UpdatedDB = False
            'пробегаемся по всем кассирам и, если какой-то из них прописан в глобальные кассиры сети, то очищаем поле глобального кассира сети
            For n As Integer = MyParams.CashiersList.Count - 1 To 0 Step -1
              With MyParams.CashiersList(n)
                ' PersonalParams is a list separated by ||. Element 133 is reset only when the
                ' list has at least 134 entries, which keeps the index in range. For example,
                ' 'a||b' has 2 parts and is left unchanged. Only the in-memory cashier objects
                ' change here, and no SQL is sent.
                Dim Parts() As String = Split(.PersonalParams, "||")
                If Parts.Length > 133 Then
                  ' The integer 0 is stored as the string "0" when it goes into the array, and
                  ' Join rebuilds the list with the same separator.
                  Parts(133) = 0
                  .PersonalParams = Join(Parts, "||")
                End If
              End With
            Next
          End If
        Catch ex As Exception
          ' This handler only logs, so the payment-provider blocks below still run after a cleanup
          ' failure.
          ErrorToLog(ex, "", False, False, False)
        End Try

        ' Each provider block follows the same pattern. It deletes the existing '[main]' row of
        ' that payment type, inserts a fresh row only when both required values are non-empty, and
        ' then clears the NeedUpdate flag. Emptying the credentials therefore deletes the row
        ' without replacing it.
        If MyParams.NeedUpdatePayeer Then
          SqlObj.ExecuteSQL("DELETE FROM `payment_params` WHERE `name`='[main] Payeer' and `type`=" & Settings.PaymentTypeID.Payeer, False)
          If (MyParams.PayeerShopID.Length > 0) And (MyParams.PayeerShopKey.Length > 0) Then
            ' The id comes from GetRandomString with length 13 and the digits 0 to 9, not from an
            ' auto-increment. params is stored as name||value||name||value. EscapeString covers
            ' everything after the first name, including the inner separators and the second name.
            SqlObj.ExecuteSQL("INSERT INTO `payment_params` (`id`, `name`, `type`, `params`) VALUES (" & GetRandomString(13, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9) & ",'[main] Payeer'," & Settings.PaymentTypeID.Payeer & ",'" & "PayeerShopID||" & EscapeString(MyParams.PayeerShopID & "||PayeerShopKey||" & MyParams.PayeerShopKey) & "');", False)
          End If
          ' The flag is cleared whether or not a row was inserted. If a statement above throws,
          ' this line is skipped and the flag stays set for the next call.
          MyParams.NeedUpdatePayeer = False
        End If
        If MyParams.NeedUpdateOnpay Then
          ' The delete matches on both the '[main]' name and this provider's type id, so rows
          ' saved under other names for the same type are kept.
          SqlObj.ExecuteSQL("DELETE FROM `payment_params` WHERE `name`='[main] Onpay' and `type`=" & Settings.PaymentTypeID.Onpay, False)
          If (MyParams.Onpay_Login.Length > 0) And (MyParams.Onpay_SecretCode.Length > 0) Then
            SqlObj.ExecuteSQL("INSERT INTO `payment_params` (`id`, `name`, `type`, `params`) VALUES (" & GetRandomString(13, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9) & ",'[main] Onpay'," & Settings.PaymentTypeID.Onpay & ",'" & "Onpay_Login||" & EscapeString(MyParams.Onpay_Login & "||Onpay_SecretCode||" & MyParams.Onpay_SecretCode) & "');", False)
          End If
          MyParams.NeedUpdateOnpay = False
        End If
        If MyParams.NeedUpdateVivaWallet Then
          ' Same delete-then-insert sequence. The insert needs both the merchant value and the key
          ' to be non-empty.
          SqlObj.ExecuteSQL("DELETE FROM `payment_params` WHERE `name`='[main] VivaWallet' and `type`=" & Settings.PaymentTypeID.VivaWallet, False)
          If (MyParams.VivaWallet_Merchant.Length > 0) And (MyParams.VivaWallet_Key.Length > 0) Then
            SqlObj.ExecuteSQL("INSERT INTO `payment_params` (`id`, `name`, `type`, `params`) VALUES (" & GetRandomString(13, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9) & ",'[main] VivaWallet'," & Settings.PaymentTypeID.VivaWallet & ",'" & "VivaWallet_Merchant||" & EscapeString(MyParams.VivaWallet_Merchant & "||VivaWallet_Key||" & MyParams.VivaWallet_Key) & "');", False)
          End If
          MyParams.NeedUpdateVivaWallet = False
        End If
        If MyParams.NeedUpdateYaKassa Then
          ' The name used in the delete must match the name written by the insert below, or each
          ' update would leave an older row behind.
          SqlObj.ExecuteSQL("DELETE FROM `payment_params` WHERE `name`='[main] Yandex.Kassa' and `type`=" & Settings.PaymentTypeID.Yandex_Kassa, False)
          If (MyParams.YaKassaShopID.Length > 0) And (MyParams.YaKassaShopKey.Length > 0) Then
            SqlObj.ExecuteSQL("INSERT INTO `payment_params` (`id`, `name`, `type`, `params`) VALUES (" & GetRandomString(13, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9) & ",'[main] Yandex.Kassa'," & Settings.PaymentTypeID.Yandex_Kassa & ",'" & "YaKassaShopID||" & EscapeString(MyParams.YaKassaShopID & "||YaKassaShopKey||" & MyParams.YaKassaShopKey) & "');", False)
          End If
          MyParams.NeedUpdateYaKassa = False
        End If
        If MyParams.NeedUpdateSberbank Then
          ' The insert below needs a non-empty username and password.
          SqlObj.ExecuteSQL("DELETE FROM `payment_params` WHERE `name`='[main] Sberbank' and `type`=" & Settings.PaymentTypeID.Sberbank, False)
          If (MyParams.SberbankUsername.Length > 0) And (MyParams.SberbankPassword.Length > 0) Then
            ' This variant adds a third pair, the test-mode flag, outside the EscapeString call.
            ' The flag is concatenated in its string form.
            SqlObj.ExecuteSQL("INSERT INTO `payment_params` (`id`, `name`, `type`, `params`) VALUES (" & GetRandomString(13, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9) & ",'[main] Sberbank'," & Settings.PaymentTypeID.Sberbank & ",'" & "SberbankUsername||" & EscapeString(MyParams.SberbankUsername & "||SberbankPassword||" & MyParams.SberbankPassword) & "||Sberbank_IsTest||" & MyParams.Sberbank_IsTest & "');", False)
          End If
          MyParams.NeedUpdateSberbank = False
        End If
        If MyParams.NeedUpdateTinkoff Then
          SqlObj.ExecuteSQL("DELETE FROM `payment_params` WHERE `name`='[main] Tinkoff' and `type`=" & Settings.PaymentTypeID.Tinkoff, False)
          If (MyParams.TinkoffTerminalID.Length > 0) And (MyParams.TinkoffPassword.Length > 0) Then
            ' params stores the terminal id first and the password second, with both values inside
            ' the escaped portion.
            SqlObj.ExecuteSQL("INSERT INTO `payment_params` (`id`, `name`, `type`, `params`) VALUES (" & GetRandomString(13, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9) & ",'[main] Tinkoff'," & Settings.PaymentTypeID.Tinkoff & ",'" & "TinkoffTerminalID||" & EscapeString(MyParams.TinkoffTerminalID & "||TinkoffPassword||" & MyParams.TinkoffPassword) & "');", False)
          End If
          MyParams.NeedUpdateTinkoff = False
        End If
        If MyParams.NeedUpdatePayPlug Then
          SqlObj.ExecuteSQL("DELETE FROM `payment_params` WHERE `name`='[main] PayPlug' and `type`=" & Settings.PaymentTypeID.PayPlug, False)
          ' The check reads the key first, but params stores the shop value first and the key
          ' second.
          If (MyParams.PayPlug_KEY.Length > 0) And (MyParams.PayPlug_Shop.Length > 0) Then
            SqlObj.ExecuteSQL("INSERT INTO `payment_params` (`id`, `name`, `type`, `params`) VALUES (" & GetRandomString(13, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9) & ",'[main] PayPlug'," & Settings.PaymentTypeID.PayPlug & ",'" & "PayPlug_Shop||" & EscapeString(MyParams.PayPlug_Shop & "||PayPlug_KEY||" & MyParams.PayPlug_KEY) & "');", False)
          End If
          MyParams.NeedUpdatePayPlug = False
        End If
        If MyParams.NeedUpdateROBOKASSA Then
          SqlObj.ExecuteSQL("DELETE FROM `payment_params` WHERE `name`='[main] ROBOKASSA' and `type`=" & Settings.PaymentTypeID.ROBOKASSA, False)
          If (MyParams.ROBOKASSA_Login.Length > 0) And (MyParams.ROBOKASSA_Password2.Length > 0) Then
            ' Three pairs are stored, but the insert requires only the login and the second
            ' password. The first password may be empty and is still written.
            SqlObj.ExecuteSQL("INSERT INTO `payment_params` (`id`, `name`, `type`, `params`) VALUES (" & GetRandomString(13, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9) & ",'[main] ROBOKASSA'," & Settings.PaymentTypeID.ROBOKASSA & ",'" & "ROBOKASSA_Login||" & EscapeString(MyParams.ROBOKASSA_Login & "||ROBOKASSA_Password||" & MyParams.ROBOKASSA_Password & "||ROBOKASSA_Password2||" & MyParams.ROBOKASSA_Password2) & "');", False)
          End If
          MyParams.NeedUpdateROBOKASSA = False
        End If
      End If

    Catch ex As Exception
      ' Logs any failure from the version steps, the ExecuteSQL calls, or the provider blocks.
      ' Flags that were not reached keep their current values for the next call.
      ErrorToLog(ex, "", False, False, False)
    End Try
  End Sub

End Class
End Namespace
