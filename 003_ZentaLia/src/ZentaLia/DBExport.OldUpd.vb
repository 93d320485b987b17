' Brings a MySQL schema forward one version at a time, starting from the version number passed in,
' until no step matches. The body is a single chain of If blocks, each keyed to one version value
' and ordered from 146 upward. After a block succeeds it stores the next version in `workparams`,
' raises the local DB_VER, clears CheckDBVer and jumps back to lblUpd. The scan then restarts and
' lands on the next block, so one call can apply every remaining step in sequence. Failures either
' end the call with a message in MyParams.MySLQ_Update_Errors or are ignored, depending on the
' step.
Imports MySql.Data.MySqlClient
Namespace ZentaLia
Partial Class DBExport
    ''' <summary>
    ''' DB_VER is passed ByVal, so the increments below change only this call's copy; the caller
    ''' sees progress only through the `workparams` rows written along the way. Any value below 146
    ''' or above 221 matches no block, and the method returns without running anything. For example,
    ''' 146 walks every block through to 222, and 221 runs only the last block.
    ''' </summary>
    Public Sub OldUpd(SqlObj As SQL, DB_VER As Integer)
        ' Any exception ends the method here with its message appended to MySLQ_Update_Errors.
        ' Versions stored before the exception stay stored.
        Try
' Each successful step jumps back here. Because the blocks are in ascending version order, every
' earlier If fails on the new DB_VER and control reaches the one block for that number. Example:
' after the 146 step sets DB_VER to 147, the 146 test is false and the 147 block runs next.
lblUpd:
            ' Steps 146 to 171 share one shape. They run the DDL, test SqlObj.SQL_Status, write
            ' the next DB_VER row inline, and on failure log the statement and stop.
            If DB_VER = 146 Then
                ' A plain CREATE TABLE with no IF NOT EXISTS, so it fails if the table is already
                ' there. The call then stops with an error and the stored version is left
                ' unchanged.
                Dim query = "CREATE TABLE `operations_qiwi` (`id` int(11) NOT NULL AUTO_INCREMENT, `contract` varchar(100) NOT NULL, `sum` varchar(10) NOT NULL, `operation_id` varchar(255) NOT NULL, `date` datetime NOT NULL, PRIMARY KEY (`id`)) ENGINE=MyISAM DEFAULT CHARSET=utf8;"
                SqlObj.ExecuteSQL(query, False)
                ' A status shorter than five characters is what every checked step treats as
                ' success. Anything longer is taken as an error text and copied into the log.
                If SqlObj.SQL_Status.Length < 5 Then
                    ' With ON DUPLICATE KEY UPDATE, a duplicate-key hit rewrites the existing
                    ' DB_VER row to 147 instead of failing. The status of this write is not read,
                    ' so the in-memory DB_VER below advances whatever it reports.
                    SqlObj.ExecuteSQL("INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '147') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '147';", False)
                    ' This number must equal the one just written to `workparams`, so that the
                    ' stored version and the loop position stay in step.
                    DB_VER = 147
                    ' CheckDBVer is a shared class member. It is cleared after every stored
                    ' version, including the version-only steps further down.
                    CheckDBVer = False
                    ' Jumping back rather than falling through makes the order of the If blocks
                    ' irrelevant to which step runs next. The restart picks up the block matching
                    ' the new number.
                    GoTo lblUpd
                Else
                    ' The log entry holds two labelled parts, each starting with NewLineConst. The
                    ' first carries the failed statement text and the second carries
                    ' SqlObj.SQL_Status.
                    MyParams.MySLQ_Update_Errors.AppendLine(NewLineConst + Strings(1199) + " " + query + NewLineConst + Strings(1200) + " " + SqlObj.SQL_Status)
                    ' Leaving here means the version row still names this step, because its
                    ' version INSERT never ran. Versions stored by earlier steps in this same call
                    ' stay stored.
                    Exit Sub
                End If
            End If
            If DB_VER = 147 Then
                ' The DEFAULT 0 gives every existing `services` row a value, so the NOT NULL
                ' column can be added to a filled table.
                Dim query = "ALTER TABLE `services` ADD COLUMN `root_service` bigint NOT NULL DEFAULT 0 AFTER `comment`;"
                SqlObj.ExecuteSQL(query, False)
                If SqlObj.SQL_Status.Length < 5 Then
                    SqlObj.ExecuteSQL("INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '148') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '148';", False)
                    DB_VER = 148
                    CheckDBVer = False
                    GoTo lblUpd
                Else
                    MyParams.MySLQ_Update_Errors.AppendLine(NewLineConst + Strings(1199) + " " + query + NewLineConst + Strings(1200) + " " + SqlObj.SQL_Status)
                    Exit Sub
                End If
            End If
            If DB_VER = 148 Then
                ' AUTO_INCREMENT=33 makes the first generated `id` 33. Rows that omit `datepay`
                ' get the fixed datetime default instead of NULL.
                Dim query = "CREATE TABLE `operations_robokassa` (`id` int(10) unsigned NOT NULL AUTO_INCREMENT, `contract` varchar(255) NOT NULL, `sum` float NOT NULL, `datepay` datetime NOT NULL DEFAULT '1970-01-01 00:00:01', `inv_id` int(10) unsigned DEFAULT NULL, PRIMARY KEY (`id`)) ENGINE=MyISAM AUTO_INCREMENT=33 DEFAULT CHARSET=utf8 ROW_FORMAT=COMPACT;"
                SqlObj.ExecuteSQL(query, False)
                If SqlObj.SQL_Status.Length < 5 Then
                    SqlObj.ExecuteSQL("INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '149') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '149';", False)
                    DB_VER = 149
                    CheckDBVer = False
                    GoTo lblUpd
                Else
                    MyParams.MySLQ_Update_Errors.AppendLine(NewLineConst + Strings(1199) + " " + query + NewLineConst + Strings(1200) + " " + SqlObj.SQL_Status)
                    Exit Sub
                End If
            End If
            If DB_VER = 149 Then
                ' Creates a log table whose column layout the 153 step repeats for a second log
                ' table.
                Dim query = "CREATE TABLE `emailpay_log` (`id` bigint(20) UNSIGNED NOT NULL AUTO_INCREMENT, `actiondate` int(11) NOT NULL, `email_text` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `finded_tags` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `result` smallint(1) NOT NULL, PRIMARY KEY (`id`)) ENGINE = MyISAM DEFAULT CHARACTER SET=utf8 COLLATE=utf8_general_ci ROW_FORMAT = COMPACT;"
                SqlObj.ExecuteSQL(query, False)
                If SqlObj.SQL_Status.Length < 5 Then
                    SqlObj.ExecuteSQL("INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '150') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '150';", False)
                    DB_VER = 150
                    CheckDBVer = False
                    GoTo lblUpd
                Else
                    MyParams.MySLQ_Update_Errors.AppendLine(NewLineConst + Strings(1199) + " " + query + NewLineConst + Strings(1200) + " " + SqlObj.SQL_Status)
                    Exit Sub
                End If
            End If
            If DB_VER = 150 Then
                ' The column is nullable with no default, so existing tariff rows get NULL.
                Dim query = "ALTER TABLE `tarifs` ADD COLUMN `reserving_start_at_fee_date` int(1) NULL AFTER `usr_interface`;" ' Резервировать с момента абон платежа
                SqlObj.ExecuteSQL(query, False)
                If SqlObj.SQL_Status.Length < 5 Then
                    SqlObj.ExecuteSQL("INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '151') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '151';", False)
                    DB_VER = 151
                    CheckDBVer = False
                    GoTo lblUpd
                Else
                    MyParams.MySLQ_Update_Errors.AppendLine(NewLineConst + Strings(1199) + " " + query + NewLineConst + Strings(1200) + " " + SqlObj.SQL_Status)
                    Exit Sub
                End If
            End If
            If DB_VER = 151 Then
                ' Two statements make up this step, and both always run even if the first fails.
                Dim query = "ALTER TABLE `tarifs` ADD COLUMN `information` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `reserving_start_at_fee_date`;"
                Dim query2 = "ALTER TABLE `groups` ADD COLUMN `information` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `usr_interface`;"
                ' Each of the two ALTERs is judged by its own status, read right after it runs,
                ' before the next statement overwrites SqlObj.SQL_Status.
                SqlObj.ExecuteSQL(query, False)
                Dim s1 = False
                ' A failure is logged immediately here, not at the end of the block. So the Else
                ' branch at the bottom has nothing left to log.
                If SqlObj.SQL_Status.Length < 5 Then s1 = True Else MyParams.MySLQ_Update_Errors.AppendLine(NewLineConst + Strings(1199) + " " + query + NewLineConst + Strings(1200) + " " + SqlObj.SQL_Status)
                SqlObj.ExecuteSQL(query2, False)
                Dim s2 = False
                If SqlObj.SQL_Status.Length < 5 Then s2 = True Else MyParams.MySLQ_Update_Errors.AppendLine(NewLineConst + Strings(1199) + " " + query2 + NewLineConst + Strings(1200) + " " + SqlObj.SQL_Status)
                ' The version advances only if both ALTERs succeeded. If only one did, the call
                ' exits at 151, and a later run at 151 executes both statements again.
                If s1 And s2 Then
                    SqlObj.ExecuteSQL("INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '152') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '152';", False)
                    DB_VER = 152
                    CheckDBVer = False
                    GoTo lblUpd
                Else
                    ' The failing statement or statements were already logged above, so the exit
                    ' adds no further entry.
                    Exit Sub
                End If
            End If
            If DB_VER = 152 Then
                ' The column is added as nullable here. The 155 step later fills NULLs with 0 and
                ' makes it NOT NULL DEFAULT 0.
                Dim query = "ALTER TABLE `cards` ADD COLUMN `group` bigint(18) NULL AFTER `series`;"
                SqlObj.ExecuteSQL(query, False)
                Dim s1 = False
                ' Same one-line check-and-log form as the 151 step. Here s1 alone decides whether
                ' the version moves to 153.
                If SqlObj.SQL_Status.Length < 5 Then s1 = True Else MyParams.MySLQ_Update_Errors.AppendLine(NewLineConst + Strings(1199) + " " + query + NewLineConst + Strings(1200) + " " + SqlObj.SQL_Status)
                If s1 Then
                    SqlObj.ExecuteSQL("INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '153') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '153';", False)
                    DB_VER = 153
                    CheckDBVer = False
                    GoTo lblUpd
                Else
                    Exit Sub
                End If
            End If
            If DB_VER = 153 Then
                ' The column layout matches the `emailpay_log` table from the 149 step. The 154
                ' step then renames `email_text` and adds `sender`.
                Dim query = "CREATE TABLE `smspay_log` (`id` bigint(20) UNSIGNED NOT NULL AUTO_INCREMENT, `actiondate` int(11) NOT NULL, `email_text` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `finded_tags` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `result` smallint(1) NOT NULL, PRIMARY KEY (`id`)) ENGINE = MyISAM DEFAULT CHARACTER SET=utf8 COLLATE=utf8_general_ci ROW_FORMAT = COMPACT;"
                SqlObj.ExecuteSQL(query, False)
                If SqlObj.SQL_Status.Length < 5 Then
                    SqlObj.ExecuteSQL("INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '154') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '154';", False)
                    DB_VER = 154
                    CheckDBVer = False
                    GoTo lblUpd
                Else
                    MyParams.MySLQ_Update_Errors.AppendLine(NewLineConst + Strings(1199) + " " + query + NewLineConst + Strings(1200) + " " + SqlObj.SQL_Status)
                    Exit Sub
                End If
            End If
            If DB_VER = 154 Then
                ' One ALTER does both the rename and the add, so the checked status covers the
                ' pair together.
                Dim query = "ALTER TABLE `smspay_log` CHANGE COLUMN `email_text` `sms_text` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL AFTER `actiondate`, ADD COLUMN `sender` tinytext NOT NULL AFTER `result`;"
                SqlObj.ExecuteSQL(query, False)
                If SqlObj.SQL_Status.Length < 5 Then
                    SqlObj.ExecuteSQL("INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '155') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '155';", False)
                    DB_VER = 155
                    CheckDBVer = False
                    GoTo lblUpd
                Else
                    MyParams.MySLQ_Update_Errors.AppendLine(NewLineConst + Strings(1199) + " " + query + NewLineConst + Strings(1200) + " " + SqlObj.SQL_Status)
                    Exit Sub
                End If
            End If
            If DB_VER = 155 Then
                ' The UPDATE comes first so that no NULL `group` values remain when the MODIFY
                ' turns the column NOT NULL. The two statements travel in one string passed to a
                ' single ExecuteSQL call.
                Dim query = "UPDATE `cards` SET `group`=0 WHERE `group` IS NULL; ALTER TABLE `cards` MODIFY COLUMN `group` bigint(18) NOT NULL DEFAULT 0 AFTER `series`;"
                SqlObj.ExecuteSQL(query, False)
                If SqlObj.SQL_Status.Length < 5 Then
                    SqlObj.ExecuteSQL("INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '156') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '156';", False)
                    DB_VER = 156
                    CheckDBVer = False
                    GoTo lblUpd
                Else
                    MyParams.MySLQ_Update_Errors.AppendLine(NewLineConst + Strings(1199) + " " + query + NewLineConst + Strings(1200) + " " + SqlObj.SQL_Status)
                    Exit Sub
                End If
            End If
            ' Version-only step: it runs no DDL and only moves the stored version from 156 to 157.
            If DB_VER = 156 Then
                SqlObj.ExecuteSQL("INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '157') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '157';", False)
                DB_VER = 157
                CheckDBVer = False
                GoTo lblUpd
            End If
            If DB_VER = 157 Then
                ' No ENGINE clause is given, so the server's default storage engine applies.
                ' `object_data` is a longblob for arbitrary binary content.
                Dim query = "CREATE TABLE `objects` (`id` int UNSIGNED NOT NULL AUTO_INCREMENT, `object_name` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `object_data` longblob NOT NULL, PRIMARY KEY (`id`));"
                SqlObj.ExecuteSQL(query, False)
                If SqlObj.SQL_Status.Length < 5 Then
                    SqlObj.ExecuteSQL("INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '158') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '158';", False)
                    DB_VER = 158
                    CheckDBVer = False
                    GoTo lblUpd
                Else
                    MyParams.MySLQ_Update_Errors.AppendLine(NewLineConst + Strings(1199) + " " + query + NewLineConst + Strings(1200) + " " + SqlObj.SQL_Status)
                    Exit Sub
                End If
            End If
            If DB_VER = 158 Then
                ' The index ALTER's status is never read. The step always advances to 159, even if
                ' `ind1` already exists.
                Dim upd As String = "ALTER TABLE `moneys` ADD INDEX `ind1` (`user_name`);"
                SqlObj.ExecuteSQL(upd, False)
                SqlObj.ExecuteSQL("INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '159') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '159';", False)
                DB_VER = 159
                CheckDBVer = False
                GoTo lblUpd
            End If
            If DB_VER = 159 Then
                Dim query = "CREATE TABLE `yandex_params` (`guid`  bigint(20) NOT NULL, `name` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `yandex_purse` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `key_1` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, PRIMARY KEY (`guid`)) ENGINE=MyISAM DEFAULT CHARACTER SET=utf8 COLLATE=utf8_general_ci CHECKSUM=0 ROW_FORMAT=DYNAMIC DELAY_KEY_WRITE=0;"
                SqlObj.ExecuteSQL(query, False)
                If SqlObj.SQL_Status.Length < 5 Then
                    SqlObj.ExecuteSQL("INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '160') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '160';", False)
                    DB_VER = 160
                    CheckDBVer = False
                    GoTo lblUpd
                Else
                    MyParams.MySLQ_Update_Errors.AppendLine(NewLineConst + Strings(1199) + " " + query + NewLineConst + Strings(1200) + " " + SqlObj.SQL_Status)
                    Exit Sub
                End If
            End If
            If DB_VER = 160 Then
                ' Three statements run in sequence, but the check below reads only the status left
                ' by the last ALTER. The two CREATE TABLE results do not affect whether the
                ' version advances.
                Dim query = "CREATE TABLE `smotreshka_channels` (`channel_name` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `channel_image` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL); "
                SqlObj.ExecuteSQL(query, False)
                query = "CREATE TABLE `smotreshka_subscriptions` (`subscription_name` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `subscription_id` smallint UNSIGNED NOT NULL);"
                SqlObj.ExecuteSQL(query, False)
                query = "ALTER TABLE `services` ADD COLUMN `service_type` smallint UNSIGNED NOT NULL AFTER `root_service`;" ' Значение по умолчанию 0
                SqlObj.ExecuteSQL(query, False)
                ' The variable `query` now holds the third statement. So on failure, only that
                ' ALTER is named in the log.
                If SqlObj.SQL_Status.Length < 5 Then
                    SqlObj.ExecuteSQL("INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '161') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '161';", False)
                    DB_VER = 161
                    CheckDBVer = False
                    GoTo lblUpd
                Else
                    MyParams.MySLQ_Update_Errors.AppendLine(NewLineConst + Strings(1199) + " " + query + NewLineConst + Strings(1200) + " " + SqlObj.SQL_Status)
                    Exit Sub
                End If
            End If
            If DB_VER = 161 Then
                ' Declared NOT NULL with no DEFAULT clause. Existing rows therefore get the
                ' server's implicit value for the type.
                Dim query = "ALTER TABLE `services` ADD COLUMN `root_service2` mediumtext NOT NULL AFTER `service_type`;" ' Значение по умолчанию ""
                SqlObj.ExecuteSQL(query, False)
                If SqlObj.SQL_Status.Length < 5 Then
                    SqlObj.ExecuteSQL("INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '162') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '162';", False)
                    DB_VER = 162
                    CheckDBVer = False
                    GoTo lblUpd
                Else
                    MyParams.MySLQ_Update_Errors.AppendLine(NewLineConst + Strings(1199) + " " + query + NewLineConst + Strings(1200) + " " + SqlObj.SQL_Status)
                    Exit Sub
                End If
            End If
            If DB_VER = 162 Then
                ' Adds the column the later 201 step widens from smallint UNSIGNED to int
                ' UNSIGNED.
                Dim query = "ALTER TABLE `smotreshka_channels` ADD COLUMN `subscription_id` smallint UNSIGNED NOT NULL AFTER `channel_image`;"
                SqlObj.ExecuteSQL(query, False)
                If SqlObj.SQL_Status.Length < 5 Then
                    SqlObj.ExecuteSQL("INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '163') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '163';", False)
                    DB_VER = 163
                    CheckDBVer = False
                    GoTo lblUpd
                Else
                    MyParams.MySLQ_Update_Errors.AppendLine(NewLineConst + Strings(1199) + " " + query + NewLineConst + Strings(1200) + " " + SqlObj.SQL_Status)
                    Exit Sub
                End If
            End If
            If DB_VER = 163 Then
                ' DEFAULT 0 fills the new column for existing rows. AFTER `id` places it second in
                ' the table.
                Dim query = "ALTER TABLE `sms` ADD COLUMN `message_type` smallint UNSIGNED NOT NULL DEFAULT 0 AFTER `id`;"
                SqlObj.ExecuteSQL(query, False)
                If SqlObj.SQL_Status.Length < 5 Then
                    SqlObj.ExecuteSQL("INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '164') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '164';", False)
                    DB_VER = 164
                    CheckDBVer = False
                    GoTo lblUpd
                Else
                    MyParams.MySLQ_Update_Errors.AppendLine(NewLineConst + Strings(1199) + " " + query + NewLineConst + Strings(1200) + " " + SqlObj.SQL_Status)
                    Exit Sub
                End If
            End If
            If DB_VER = 164 Then
                ' MODIFY rewrites the whole column definition, so the character set, collation and
                ' NOT NULL are restated here along with the new mediumtext type.
                Dim query = "ALTER TABLE `tickets` MODIFY COLUMN `filename` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL AFTER `working_address`;"
                SqlObj.ExecuteSQL(query, False)
                If SqlObj.SQL_Status.Length < 5 Then
                    SqlObj.ExecuteSQL("INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '165') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '165';", False)
                    DB_VER = 165
                    CheckDBVer = False
                    GoTo lblUpd
                Else
                    MyParams.MySLQ_Update_Errors.AppendLine(NewLineConst + Strings(1199) + " " + query + NewLineConst + Strings(1200) + " " + SqlObj.SQL_Status)
                    Exit Sub
                End If
            End If
            If DB_VER = 165 Then
                ' Adds `tag` after `root_service2`, so it must run after the 161 step created that
                ' column. The chain order guarantees this.
                Dim query = "ALTER TABLE `services` ADD COLUMN `tag` mediumtext NOT NULL AFTER `root_service2`;"
                SqlObj.ExecuteSQL(query, False)
                If SqlObj.SQL_Status.Length < 5 Then
                    SqlObj.ExecuteSQL("INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '166') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '166';", False)
                    DB_VER = 166
                    CheckDBVer = False
                    GoTo lblUpd
                Else
                    MyParams.MySLQ_Update_Errors.AppendLine(NewLineConst + Strings(1199) + " " + query + NewLineConst + Strings(1200) + " " + SqlObj.SQL_Status)
                    Exit Sub
                End If
            End If
            If DB_VER = 166 Then
                ' Positioned after `tag`, which the 165 step added. In `services` it is NOT NULL,
                ' whereas the 167 step adds a nullable column of the same name to `tarifs`.
                Dim query = "ALTER TABLE `services` ADD COLUMN `display_index` mediumint UNSIGNED NOT NULL AFTER `tag`;"
                SqlObj.ExecuteSQL(query, False)
                If SqlObj.SQL_Status.Length < 5 Then
                    SqlObj.ExecuteSQL("INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '167') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '167';", False)
                    DB_VER = 167
                    CheckDBVer = False
                    GoTo lblUpd
                Else
                    MyParams.MySLQ_Update_Errors.AppendLine(NewLineConst + Strings(1199) + " " + query + NewLineConst + Strings(1200) + " " + SqlObj.SQL_Status)
                    Exit Sub
                End If
            End If
            If DB_VER = 167 Then
                ' Nullable `display_index` for tariffs. The 203 step adds `reserving_can_set_date`
                ' immediately after this column.
                Dim query = "ALTER TABLE `tarifs` ADD COLUMN `display_index` mediumint UNSIGNED NULL AFTER `information`;"
                SqlObj.ExecuteSQL(query, False)
                If SqlObj.SQL_Status.Length < 5 Then
                    SqlObj.ExecuteSQL("INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '168') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '168';", False)
                    DB_VER = 168
                    CheckDBVer = False
                    GoTo lblUpd
                Else
                    MyParams.MySLQ_Update_Errors.AppendLine(NewLineConst + Strings(1199) + " " + query + NewLineConst + Strings(1200) + " " + SqlObj.SQL_Status)
                    Exit Sub
                End If
            End If
            If DB_VER = 168 Then
                ' Existing rows get -1 in `file_size` through the DEFAULT.
                Dim query = "ALTER TABLE `objects` ADD COLUMN `file_size` bigint NOT NULL DEFAULT -1 AFTER `object_data`;"
                SqlObj.ExecuteSQL(query, False)
                If SqlObj.SQL_Status.Length < 5 Then
                    SqlObj.ExecuteSQL("INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '169') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '169';", False)
                    DB_VER = 169
                    CheckDBVer = False
                    GoTo lblUpd
                Else
                    MyParams.MySLQ_Update_Errors.AppendLine(NewLineConst + Strings(1199) + " " + query + NewLineConst + Strings(1200) + " " + SqlObj.SQL_Status)
                    Exit Sub
                End If
            End If
            If DB_VER = 169 Then
                ' `processed` defaults to 0, so inserts that omit it start with 0. `time` is an
                ' unsigned int.
                Dim query = "CREATE TABLE `actions_api` (`id` bigint UNSIGNED NOT NULL AUTO_INCREMENT, `action` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `path` text CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `value` text CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `ret` text CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `time` int UNSIGNED NOT NULL, `processed` smallint(1) NOT NULL DEFAULT 0, PRIMARY KEY (`id`)) ENGINE=MyISAM;"
                SqlObj.ExecuteSQL(query, False)
                If SqlObj.SQL_Status.Length < 5 Then
                    SqlObj.ExecuteSQL("INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '170') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '170';", False)
                    DB_VER = 170
                    CheckDBVer = False
                    GoTo lblUpd
                Else
                    MyParams.MySLQ_Update_Errors.AppendLine(NewLineConst + Strings(1199) + " " + query + NewLineConst + Strings(1200) + " " + SqlObj.SQL_Status)
                    Exit Sub
                End If
            End If
            If DB_VER = 170 Then
                ' `guid` is supplied by the inserting code, not generated, since the key has no
                ' AUTO_INCREMENT.
                Dim query = "CREATE TABLE `cashiers` (`guid` bigint UNSIGNED NOT NULL, `login` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `password` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `enabled` tinyint(1) NOT NULL, `permission` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `linked_objects` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `tel` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `email`  tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `name` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `comment` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `use_talraren` tinyint(1) NOT NULL, `use_mikroremote` tinyint(1) NOT NULL, `created` int(11) UNSIGNED NOT NULL, `columns` mediumtext NOT NULL, `personal_params` mediumtext NOT NULL, PRIMARY KEY (`guid`)) ENGINE=MyISAM DEFAULT CHARACTER SET=utf8 COLLATE=utf8_general_ci CHECKSUM=0 DELAY_KEY_WRITE=0;"
                SqlObj.ExecuteSQL(query, False)
                If SqlObj.SQL_Status.Length < 5 Then
                    SqlObj.ExecuteSQL("INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '171') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '171';", False)
                    DB_VER = 171
                    CheckDBVer = False
                    GoTo lblUpd
                Else
                    MyParams.MySLQ_Update_Errors.AppendLine(NewLineConst + Strings(1199) + " " + query + NewLineConst + Strings(1200) + " " + SqlObj.SQL_Status)
                    Exit Sub
                End If
            End If
            If DB_VER = 171 Then
                Dim query = "ALTER TABLE `services` ADD COLUMN `grace_period` mediumint UNSIGNED NOT NULL DEFAULT 0 AFTER `display_index`;"
                SqlObj.ExecuteSQL(query, False)
                If SqlObj.SQL_Status.Length < 5 Then
                    ' From here on the version is stored through UpdDBver, not an inline INSERT.
                    ' DB_VER is raised before the call because UpdDBver receives the current
                    ' value. Swapping the two lines would store 171 again.
                    DB_VER = 172
                    UpdDBver(DB_VER, SqlObj)
                    CheckDBVer = False
                    GoTo lblUpd
                Else
                    MyParams.MySLQ_Update_Errors.AppendLine(NewLineConst + Strings(1199) + " " + query + NewLineConst + Strings(1200) + " " + SqlObj.SQL_Status)
                    Exit Sub
                End If
            End If
            If DB_VER = 172 Then
                ' Switching to the utf8_bin collation makes comparisons on these login and
                ' password columns case-sensitive and byte-exact. Two tables are altered in one
                ' string, and a single status check covers both.
                Dim query = "ALTER TABLE `cashiers` MODIFY COLUMN `login` tinytext CHARACTER SET utf8 COLLATE utf8_bin NOT NULL AFTER `guid`, MODIFY COLUMN `password` tinytext CHARACTER SET utf8 COLLATE utf8_bin NOT NULL AFTER `login`; ALTER TABLE `stat` MODIFY COLUMN `user_name` varchar(255) CHARACTER SET utf8 COLLATE utf8_bin NULL DEFAULT NULL FIRST, MODIFY COLUMN `user_pswd` text CHARACTER SET utf8 COLLATE utf8_bin NULL AFTER `user_name`;"
                SqlObj.ExecuteSQL(query, False)
                If SqlObj.SQL_Status.Length < 5 Then
                    DB_VER = 173
                    UpdDBver(DB_VER, SqlObj)
                    CheckDBVer = False
                    GoTo lblUpd
                Else
                    MyParams.MySLQ_Update_Errors.AppendLine(NewLineConst + Strings(1199) + " " + query + NewLineConst + Strings(1200) + " " + SqlObj.SQL_Status)
                    Exit Sub
                End If
            End If
            If DB_VER = 173 Then
                ' Applies the same binary collation change to the `cards` credential columns that
                ' the 172 step applied to `cashiers` and `stat`.
                Dim query = "ALTER TABLE `cards` MODIFY COLUMN `cardlogin` text CHARACTER SET utf8 COLLATE utf8_bin NULL FIRST, MODIFY COLUMN `cardpassword` text CHARACTER SET utf8 COLLATE utf8_bin NULL AFTER `cardlogin`;"
                SqlObj.ExecuteSQL(query, False)
                If SqlObj.SQL_Status.Length < 5 Then
                    DB_VER = 174
                    UpdDBver(DB_VER, SqlObj)
                    CheckDBVer = False
                    GoTo lblUpd
                Else
                    MyParams.MySLQ_Update_Errors.AppendLine(NewLineConst + Strings(1199) + " " + query + NewLineConst + Strings(1200) + " " + SqlObj.SQL_Status)
                    Exit Sub
                End If
            End If
            If DB_VER = 174 Then
                ' Defines `actionslog2`. The same CREATE text is repeated verbatim in the failure
                ' branch below.
                Dim query = "CREATE TABLE `actionslog2` (`id` int UNSIGNED NOT NULL AUTO_INCREMENT COMMENT 'Порядковый номер', `timeval` int(11) NOT NULL COMMENT 'UNIX-метка времени', `action` tinyint UNSIGNED NOT NULL COMMENT 'Действие', `initiator_type` tinyint NOT NULL, `initiator` bigint(17) UNSIGNED NOT NULL COMMENT 'Кассир-инициатор', `target` bigint(17) NOT NULL COMMENT 'Цель, к которой применяется действие', `object` bigint(17) NOT NULL, `comment` text CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `comment2` text CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `comment3` text CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, PRIMARY KEY (`id`));"
                SqlObj.ExecuteSQL(query, False)
                If SqlObj.SQL_Status.Length < 5 Then
                    DB_VER = 175
                    UpdDBver(DB_VER, SqlObj)
                    CheckDBVer = False
                Else
                    ' On failure, any existing `actionslog2` is dropped and the table is recreated
                    ' from scratch. The recreate's status is not read, and the version moves to
                    ' 175 in both branches.
                    SqlObj.ExecuteSQL("DROP TABLE IF EXISTS `actionslog2`", False)
                    SqlObj.ExecuteSQL("CREATE TABLE `actionslog2` (`id` int UNSIGNED NOT NULL AUTO_INCREMENT COMMENT 'Порядковый номер', `timeval` int(11) NOT NULL COMMENT 'UNIX-метка времени', `action` tinyint UNSIGNED NOT NULL COMMENT 'Действие', `initiator_type` tinyint NOT NULL, `initiator` bigint(17) UNSIGNED NOT NULL COMMENT 'Кассир-инициатор', `target` bigint(17) NOT NULL COMMENT 'Цель, к которой применяется действие', `object` bigint(17) NOT NULL, `comment` text CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `comment2` text CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `comment3` text CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, PRIMARY KEY (`id`));", False)
                    DB_VER = 175
                    UpdDBver(DB_VER, SqlObj)
                    CheckDBVer = False
                End If
                ' The jump sits outside the If/Else because both branches end in the same stored
                ' version.
                GoTo lblUpd
            End If
            If DB_VER = 175 Then
                ' The 175, 176, 183, 199 and 211 steps only advance the stored version, with no
                ' schema change.
                DB_VER = 176
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
                GoTo lblUpd
            End If
            If DB_VER = 176 Then
                DB_VER = 177
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
                GoTo lblUpd
            End If
            If DB_VER = 177 Then
                ' IF NOT EXISTS lets this CREATE succeed when the table is already present. A
                ' later failure here would therefore come from something other than the table
                ' existing.
                Dim query = "CREATE TABLE IF NOT EXISTS `operations_haypost` (`id` int(11) NOT NULL AUTO_INCREMENT, `contract` varchar(255) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `sum` float(255, 0) NOT NULL, `transaction_id` int(11) NOT NULL, `date` datetime NOT NULL, PRIMARY KEY (`id`) USING BTREE) ENGINE = MyISAM AUTO_INCREMENT = 1 CHARACTER SET = utf8 COLLATE = utf8_general_ci ROW_FORMAT = Compact;"
                SqlObj.ExecuteSQL(query, False)
                If SqlObj.SQL_Status.Length < 5 Then
                    DB_VER = 178
                    UpdDBver(DB_VER, SqlObj)
                    CheckDBVer = False
                    GoTo lblUpd
                Else
                    MyParams.MySLQ_Update_Errors.AppendLine(NewLineConst + Strings(1199) + " " + query + NewLineConst + Strings(1200) + " " + SqlObj.SQL_Status)
                    Exit Sub
                End If
            End If
            If DB_VER = 178 Then
                ' Two payment-operations tables with identical column layouts are created. Neither
                ' status is read, so the version advances even when a table already exists,
                ' including the one the 146 step created.
                Dim query = "CREATE TABLE `operations_qiwi` (`id` int(11) NOT NULL AUTO_INCREMENT, `contract` varchar(100) NOT NULL, `sum` varchar(10) NOT NULL, `operation_id` varchar(255) NOT NULL, `date` datetime NOT NULL, PRIMARY KEY (`id`)) ENGINE=MyISAM DEFAULT CHARSET=utf8;"
                SqlObj.ExecuteSQL(query, False)
                query = "CREATE TABLE `operations_osmp` (`id` int(11) NOT NULL AUTO_INCREMENT, `contract` varchar(100) NOT NULL, `sum` varchar(10) NOT NULL, `operation_id` varchar(255) NOT NULL, `date` datetime NOT NULL, PRIMARY KEY (`id`)) ENGINE=MyISAM DEFAULT CHARSET=utf8;"
                SqlObj.ExecuteSQL(query, False)
                DB_VER = 179
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
                GoTo lblUpd
            End If
            If DB_VER = 179 Then

                ' Scans every table of the main connection. The `host` column is added below only
                ' to tables whose name contains "trafflow2" and that lack it.
                Dim dt = SqlObj.ReadSQLQuery("SHOW TABLES", False)
                If Not IsNothing(dt) Then
                    For i = 0 To dt.Count - 1
                        If dt(0).ToString.Length > 0 Then
                            ' A substring match, so any table whose name merely contains
                            ' "trafflow2" is included.
                            If dt(i)(0).ToString.Contains("trafflow2") Then
                                ' Column 1 of the first SHOW CREATE TABLE row is the full CREATE
                                ' statement, which is searched below.
                                Dim ct As String = SqlObj.ReadSQLQuery("SHOW CREATE TABLE `" & dt(i)(0) & "`", False)(0)(1)
                                If Not IsNothing(ct) Then
                                    ' The lowercased CREATE statement is searched for the quoted
                                    ' column name `host`; a table that has it skips the ALTER.
                                    If Not ct.ToLower.Contains("`host`") Then
                                        ' A failing ALTER on one table is swallowed so the loop
                                        ' can go on to the remaining tables.
                                        Try
                                            ' The column is placed AFTER `acc_index`, so this
                                            ' needs the matched table to have that column.
                                            SqlObj.ExecuteSQL("ALTER TABLE `" & dt(i)(0) & "` ADD COLUMN `host` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `acc_index`;", False)
                                        Catch ex As Exception
                                        End Try
                                    End If
                                End If
                            End If
                        End If
                    Next
                End If

                ' A second SQL object with its own constructor arguments is scanned the same way.
                ' Its outcome never stops the step.
                Dim sql2 = New SQL("", False, False, False, True, False, True, False, True, False, 0)
                Try
                    ' The second scan runs only when sql2 reports a connection. Otherwise this
                    ' part is skipped silently.
                    If sql2.isConnected Then
                        Dim dt2 = sql2.ReadSQLQuery("SHOW TABLES", False)
                        If Not IsNothing(dt2) Then
                            For i = 0 To dt2.Count - 1
                                If dt2(0).ToString.Length > 0 Then
                                    If dt2(i)(0).ToString.Contains("trafflow2") Then
                                        Dim ct As String = sql2.ReadSQLQuery("SHOW CREATE TABLE `" & dt2(i)(0) & "`", False)(0)(1)
                                        If Not IsNothing(ct) Then
                                            If Not ct.ToLower.Contains("`host`") Then
                                                Try
                                                    sql2.ExecuteSQL("ALTER TABLE `" & dt2(i)(0) & "` ADD COLUMN `host` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `acc_index`;", False)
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
                ' The version is written through SqlObj only, after both scans and whether or not
                ' sql2 connected.
                DB_VER = 180
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
                GoTo lblUpd
            End If
            If DB_VER = 180 Then
                ' MySQL's LENGTH counts bytes. So a row whose `billing` value is 98 bytes is
                ' deleted, while a 99-byte one is kept.
                Dim query = "delete from `users_list` where LENGTH(`billing`) < 99;"
                SqlObj.ExecuteSQL(query, False)
                DB_VER = 181
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
                GoTo lblUpd
            End If
            If DB_VER = 181 Then
                ' A table with no key, holding name and value pairs up to 4096 characters.
                Dim query = "CREATE TABLE `contacts` (`contact_name` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `contact_value` varchar(4096) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL) ENGINE=MyISAM;"
                SqlObj.ExecuteSQL(query, False)
                ' Existing contacts from MyParams are copied into the table only when the CREATE
                ' succeeded. A table that already existed therefore does not get a second copy.
                If SqlObj.SQL_Status.Length < 5 Then
                    For i = 0 To MyParams.Contacts.Count - 1
                        Dim item = MyParams.Contacts(i)
                        ' Both values are escaped with MySqlHelper.EscapeString, and Nothing
                        ' becomes an empty string. The INSERTs are handed to AddToSQLStack rather
                        ' than run on SqlObj here. An empty Contacts list adds nothing.
                        AddToSQLStack("INSERT INTO `contacts` VALUES ('" & MySqlHelper.EscapeString(If(item.ContactName, "")) & "', '" & MySqlHelper.EscapeString(If(item.ContactValue, "")) & "')", False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
                    Next
                End If
                ' The version advances whether or not the contacts table was created.
                DB_VER = 182
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
                GoTo lblUpd
            End If
            If DB_VER = 182 Then
                ' NOT NULL text with no default; the status is ignored and the step always
                ' advances.
                Dim query = "ALTER TABLE `cashiers` ADD COLUMN `availablefrom` text CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL AFTER `personal_params`;"
                SqlObj.ExecuteSQL(query, False)
                DB_VER = 183
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
                GoTo lblUpd
            End If
            If DB_VER = 183 Then
                DB_VER = 184
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
                GoTo lblUpd
            End If
            If DB_VER = 184 Then
                ' From here to the end no step reads SQL_Status. A failed statement only leaves
                ' the schema unchanged while the version still moves on.
                Dim query = "CREATE TABLE `operations_easypayam` (`id`  int(11) NOT NULL AUTO_INCREMENT, `contract` varchar(255) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `sum` float(255, 0) NOT NULL, `transaction_id` int(11) NOT NULL, `date` datetime NOT NULL, PRIMARY KEY (`id`)) ENGINE=MyISAM DEFAULT CHARACTER SET=utf8 COLLATE=utf8_general_ci AUTO_INCREMENT=1 CHECKSUM=0 ROW_FORMAT=Compact DELAY_KEY_WRITE=0;"
                SqlObj.ExecuteSQL(query, False)
                DB_VER = 185
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
                GoTo lblUpd
            End If
            If DB_VER = 185 Then
                ' `sum` is a decimal(18,2) here rather than the varchar or float used by older
                ' operations tables.
                Dim query = "CREATE TABLE `operations_kasservice` (`id` int(11) NOT NULL AUTO_INCREMENT, `sum` decimal(18,2) NULL DEFAULT 0.00, `operation_id` varchar(64) CHARACTER SET utf8 COLLATE utf8_general_ci NULL DEFAULT '', `status` text CHARACTER SET utf8 COLLATE utf8_general_ci NULL, `actiondate` datetime NULL DEFAULT '2000-01-01 00:00:00', PRIMARY KEY (`id`)) ENGINE=MyISAM DEFAULT CHARACTER SET=utf8 COLLATE=utf8_general_ci;"
                SqlObj.ExecuteSQL(query, False)
                DB_VER = 186
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
                GoTo lblUpd
            End If
            If DB_VER = 186 Then
                ' A channel table and its subscription table, created as a pair. The 201 step
                ' widens their `subscription_id` columns.
                Dim query = "CREATE TABLE `omegatv_channels` (`channel_name` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `channel_image` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `subscription_id` smallint(5) UNSIGNED NOT NULL ) ENGINE=MyISAM DEFAULT CHARACTER SET=utf8 COLLATE=utf8_general_ci;"
                SqlObj.ExecuteSQL(query, False)
                query = "CREATE TABLE `omegatv_subscriptions` (`subscription_name` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `subscription_id` smallint(5) UNSIGNED NOT NULL) ENGINE=MyISAM DEFAULT CHARACTER SET=utf8 COLLATE=utf8_general_ci;"
                SqlObj.ExecuteSQL(query, False)
                DB_VER = 187
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
                GoTo lblUpd
            End If
            If DB_VER = 187 Then
                Dim query = "CREATE TABLE `tv24h_channels` (`channel_name` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `channel_image` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `subscription_id` smallint(5) UNSIGNED NOT NULL ) ENGINE=MyISAM DEFAULT CHARACTER SET=utf8 COLLATE=utf8_general_ci;"
                SqlObj.ExecuteSQL(query, False)
                query = "CREATE TABLE `tv24h_subscriptions` (`subscription_name` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `subscription_id` smallint(5) UNSIGNED NOT NULL) ENGINE=MyISAM DEFAULT CHARACTER SET=utf8 COLLATE=utf8_general_ci;"
                SqlObj.ExecuteSQL(query, False)
                DB_VER = 188
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
                GoTo lblUpd
            End If
            If DB_VER = 188 Then
                ' The MEMORY engine keeps its rows only in server memory, so they are lost on
                ' restart.
                Dim query = "CREATE TABLE `refresh_db` (`do_refresh` smallint(1) NOT NULL) ENGINE=MEMORY;"
                SqlObj.ExecuteSQL(query, False)
                DB_VER = 189
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
                GoTo lblUpd
            End If
            If DB_VER = 189 Then
                ' IF NOT EXISTS makes this step a no-op when the table is already there.
                Dim query = "CREATE TABLE IF NOT EXISTS `operations_yandexkassa` (`id` int(11) NOT NULL AUTO_INCREMENT, `shortguid` bigint(20) NOT NULL DEFAULT 0, `sum` decimal(18,2) DEFAULT 0.00,	`operation_id` varchar(64) DEFAULT '', 	`status` text DEFAULT NULL, `actiondate` datetime DEFAULT '2000-01-01 00:00:00', PRIMARY KEY (`id`)) ENGINE=MyISAM DEFAULT CHARSET=utf8 AUTO_INCREMENT=1;"
                SqlObj.ExecuteSQL(query, False)
                DB_VER = 190
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
                GoTo lblUpd
            End If
            If DB_VER = 190 Then
                Dim query = "CREATE TABLE IF NOT EXISTS `operations_sberbank` (`id` int(11) NOT NULL AUTO_INCREMENT, `shortguid` bigint(20) NOT NULL DEFAULT 0, `sum` decimal(18,2) NULL DEFAULT 0.00, `operation_id` varchar(64) CHARACTER SET utf8 COLLATE utf8_general_ci NULL DEFAULT '', `status` text CHARACTER SET utf8 COLLATE utf8_general_ci NULL, `actiondate`  datetime NULL DEFAULT '2000-01-01 00:00:00', PRIMARY KEY (`id`)) ENGINE=MyISAM DEFAULT CHARACTER SET=utf8 COLLATE=utf8_general_ci;"
                SqlObj.ExecuteSQL(query, False)
                DB_VER = 191
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
                GoTo lblUpd
            End If
            If DB_VER = 191 Then
                ' The composite key allows one row per cashier per session id, so one cashier can
                ' hold several sessions.
                Dim query = "CREATE TABLE IF NOT EXISTS `online_cashiers` (`cashier` bigint(18) NOT NULL , `session_id` varchar(255) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `ip` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `uptime` int(11) NOT NULL, `last_activity` int(11) NOT NULL, `infinite`  bit(1) NOT NULL, PRIMARY KEY (`cashier`, `session_id`)) ENGINE=MyISAM DEFAULT CHARACTER SET=utf8 COLLATE=utf8_general_ci CHECKSUM=0 ROW_FORMAT=DYNAMIC DELAY_KEY_WRITE=0;"
                SqlObj.ExecuteSQL(query, False)
                DB_VER = 192
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
                GoTo lblUpd
            End If
            If DB_VER = 192 Then
                ' A fresh UpdateDBWorker does the 192 step on the same SqlObj. The version
                ' advances after UpdTickets returns, and an exception from it goes to the outer
                ' Catch.
                Dim db As New UpdateDBWorker
                db.UpdTickets(SqlObj)
                DB_VER = 193
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
                GoTo lblUpd
            End If
            If DB_VER = 193 Then
                ' Another MEMORY table. The 198 step widens its column and the 202 and 205 steps
                ' add a key and a column.
                Dim query = "CREATE TABLE IF NOT EXISTS `refresh_system_db` (`do_refresh` SMALLINT(1) NOT NULL) ENGINE = MEMORY CHARACTER SET = utf8 COLLATE = utf8_general_ci ROW_FORMAT = Fixed;"
                SqlObj.ExecuteSQL(query, False)
                ' `id` is supplied, not generated.
                query = "CREATE TABLE  IF NOT EXISTS `system_objects` (`id` bigint(18) UNSIGNED NOT NULL, `object_type` SMALLINT(1) NOT NULL, `object_data` text(65536) NOT NULL, PRIMARY KEY (`id`) USING BTREE) ENGINE = MyISAM CHARACTER SET = utf8 COLLATE = utf8_general_ci ROW_FORMAT = Dynamic;"
                SqlObj.ExecuteSQL(query, False)
                DB_VER = 194
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
                GoTo lblUpd
            End If
            If DB_VER = 194 Then
                ' The key-less menu table stores its two flags as bit(1) columns.
                Dim query = "CREATE TABLE IF NOT EXISTS `custom_menu` (`menu_id` smallint(0) NOT NULL, `menu_name` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `menu_value` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `in_new_window` bit(1) NOT NULL, `in_interface` bit(1) NOT NULL) ENGINE = MyISAM;"
                SqlObj.ExecuteSQL(query, False)
                DB_VER = 195
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
                GoTo lblUpd
            End If
            If DB_VER = 195 Then
                ' With `user_login` as the primary key, a second insert for the same login fails
                ' unless that code replaces the row.
                Dim query = "CREATE TABLE IF NOT EXISTS `last_users` (`user_login` varchar(255) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `shortguid` bigint(18) NOT NULL, `creator_id` bigint(18) NOT NULL, `actiontime` bigint(20) NULL, PRIMARY KEY (`user_login`)) ENGINE = MyISAM CHARACTER SET = utf8 COLLATE = utf8_general_ci ROW_FORMAT = Dynamic;"
                SqlObj.ExecuteSQL(query, False)
                DB_VER = 196
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
                GoTo lblUpd
            End If
            If DB_VER = 196 Then
                ' Restates the `id` definition unchanged apart from FIRST.
                Dim query = "ALTER TABLE `system_objects` MODIFY COLUMN `id` bigint(18) UNSIGNED NOT NULL FIRST;"
                SqlObj.ExecuteSQL(query, False)
                DB_VER = 197
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
                GoTo lblUpd
            End If
            If DB_VER = 197 Then
                ' Same column layout as the varchar-sum operations tables created at 146 and 178.
                Dim query = "CREATE TABLE `operations_kaspi` (`id` int(11) NOT NULL AUTO_INCREMENT, `contract` varchar(100) NOT NULL, `sum` varchar(10) NOT NULL, `operation_id` varchar(255) NOT NULL, `date` datetime NOT NULL, PRIMARY KEY (`id`)) ENGINE=MyISAM DEFAULT CHARSET=utf8;"
                SqlObj.ExecuteSQL(query, False)
                DB_VER = 198
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
                GoTo lblUpd
            End If
            If DB_VER = 198 Then
                ' Widens `do_refresh` to bigint(18) before the 202 step makes it the primary key.
                Dim query = "ALTER TABLE `refresh_system_db` MODIFY COLUMN `do_refresh` bigint(18) NOT NULL FIRST;"
                SqlObj.ExecuteSQL(query, False)
                DB_VER = 199
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
                GoTo lblUpd
            End If
            If DB_VER = 199 Then
                DB_VER = 200
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
                GoTo lblUpd
            End If
            If DB_VER = 200 Then
                ' Widens three `actions` columns. `value2` goes to varchar(15000); the new lengths
                ' must fit MySQL's row size limit.
                Dim query = "ALTER TABLE `actions` MODIFY COLUMN `value1` varchar(1024) CHARACTER SET utf8 COLLATE utf8_general_ci NULL DEFAULT NULL AFTER `actiontext`, MODIFY COLUMN `value2` varchar(15000) CHARACTER SET utf8 COLLATE utf8_general_ci NULL DEFAULT NULL AFTER `value1`, MODIFY COLUMN `value3` varchar(1024) CHARACTER SET utf8 COLLATE utf8_general_ci NULL DEFAULT NULL AFTER `value2`;"
                SqlObj.ExecuteSQL(query, False)
                DB_VER = 201
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
                GoTo lblUpd
            End If
            If DB_VER = 201 Then
                ' Moving from smallint UNSIGNED to int UNSIGNED raises the largest
                ' `subscription_id` from 65535 to 4294967295. The same change is applied to all
                ' six channel and subscription tables.
                Dim query = "ALTER TABLE `smotreshka_channels` MODIFY COLUMN `subscription_id` int(10) UNSIGNED NOT NULL AFTER `channel_image`;"
                SqlObj.ExecuteSQL(query, False)
                query = "ALTER TABLE `smotreshka_subscriptions` MODIFY COLUMN `subscription_id` int(10) UNSIGNED NOT NULL AFTER `subscription_name`;"
                SqlObj.ExecuteSQL(query, False)
                query = "ALTER TABLE `omegatv_channels` MODIFY COLUMN `subscription_id` int(10) UNSIGNED NOT NULL AFTER `channel_image`;"
                SqlObj.ExecuteSQL(query, False)
                query = "ALTER TABLE `omegatv_subscriptions` MODIFY COLUMN `subscription_id` int(10) UNSIGNED NOT NULL AFTER `subscription_name`;"
                SqlObj.ExecuteSQL(query, False)
                query = "ALTER TABLE `tv24h_channels` MODIFY COLUMN `subscription_id` int(10) UNSIGNED NOT NULL AFTER `channel_image`;"
                SqlObj.ExecuteSQL(query, False)
                query = "ALTER TABLE `tv24h_subscriptions` MODIFY COLUMN `subscription_id` int(10) UNSIGNED NOT NULL AFTER `subscription_name`;"
                SqlObj.ExecuteSQL(query, False)
                DB_VER = 202
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
                GoTo lblUpd
            End If
            If DB_VER = 202 Then
                ' Adding the key fails if `refresh_system_db` already holds duplicate `do_refresh`
                ' values. The status is not checked, so the version still advances.
                Dim query = "ALTER TABLE `refresh_system_db` ADD PRIMARY KEY (`do_refresh`);"
                SqlObj.ExecuteSQL(query, False)
                DB_VER = 203
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
                GoTo lblUpd
            End If
            If DB_VER = 203 Then
                ' NOT NULL with no default; existing tariff rows get the server's implicit value.
                Dim query = "ALTER TABLE `tarifs` ADD COLUMN `reserving_can_set_date` int(1) NOT NULL AFTER `display_index`;"
                SqlObj.ExecuteSQL(query, False)
                DB_VER = 204
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
                GoTo lblUpd
            End If
            If DB_VER = 204 Then
                Dim query = "ALTER TABLE `system_objects` ADD COLUMN `object_name` tinytext NOT NULL AFTER `id`;"
                SqlObj.ExecuteSQL(query, False)
                DB_VER = 205
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
                GoTo lblUpd
            End If
            If DB_VER = 205 Then
                ' `initiator` follows `do_refresh`, which the 198 step widened.
                Dim query = "ALTER TABLE `refresh_system_db` ADD COLUMN `initiator` bigint(18) NOT NULL AFTER `do_refresh`;"
                SqlObj.ExecuteSQL(query, False)
                DB_VER = 206
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
                GoTo lblUpd
            End If
            If DB_VER = 206 Then
                ' One row per `shortguid`, keyed on it.
                Dim query = "CREATE TABLE IF NOT EXISTS `last_tel_check` (`shortguid` bigint(18) UNSIGNED NOT NULL, `timeval` bigint(18) UNSIGNED NOT NULL, PRIMARY KEY (`shortguid`)) ENGINE = MyISAM;"
                SqlObj.ExecuteSQL(query, False)
                DB_VER = 207
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
                GoTo lblUpd
            End If
            If DB_VER = 207 Then
                ' float(18,2) stores a float rounded for display to two decimals, not an exact
                ' decimal.
                Dim query = "ALTER TABLE `tarifs` ADD COLUMN `reserving_cost2` float(18, 2) NOT NULL AFTER `reserving_can_set_date`;"
                SqlObj.ExecuteSQL(query, False)
                DB_VER = 208
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
                GoTo lblUpd
            End If
            If DB_VER = 208 Then
                ' `type` is nullable. The 209 step adds `parent` after it.
                Dim query = "CREATE TABLE `toponyms` (`id` int(10) UNSIGNED NOT NULL AUTO_INCREMENT, `name` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `type` smallint(255) NULL, PRIMARY KEY (`id`)) ENGINE = MyISAM CHARACTER SET = utf8 COLLATE = utf8_general_ci;"
                SqlObj.ExecuteSQL(query, False)
                DB_VER = 209
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
                GoTo lblUpd
            End If
            If DB_VER = 209 Then
                Dim query = "ALTER TABLE `toponyms` ADD COLUMN `parent` int(10) UNSIGNED NOT NULL AFTER `type`;"
                SqlObj.ExecuteSQL(query, False)
                DB_VER = 210
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
                GoTo lblUpd
            End If
            If DB_VER = 210 Then
                Dim query = "ALTER TABLE `system_objects` ADD COLUMN `quick_info` mediumtext NOT NULL AFTER `object_data`;"
                SqlObj.ExecuteSQL(query, False)
                ' UpdateToponyms_ runs once the `quick_info` ALTER has been issued, whatever its
                ' result, and before version 211 is stored.
                UpdateToponyms_()
                DB_VER = 211
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
                GoTo lblUpd
            End If
            If DB_VER = 211 Then
                DB_VER = 212
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
                GoTo lblUpd
            End If
            If DB_VER = 212 Then
                ' IF NOT EXISTS, and already declares the columns that the 215 and 216 steps also
                ' try to add.
                Dim query = "CREATE TABLE IF NOT EXISTS `stock` (`id` bigint(20) UNSIGNED NOT NULL AUTO_INCREMENT, `parent` bigint(20) UNSIGNED NOT NULL, `creator` bigint(20) UNSIGNED NOT NULL, `data` varchar(8192) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `create_date` int(10) UNSIGNED NOT NULL, `linked_to` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `balance` float(20, 5) NOT NULL, `base_balance` float(20, 5) NOT NULL, PRIMARY KEY (`id`)) ENGINE = MyISAM CHARACTER SET = utf8 COLLATE = utf8_general_ci;"
                SqlObj.ExecuteSQL(query, False)
                DB_VER = 213
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
                GoTo lblUpd
            End If
            If DB_VER = 213 Then
                Dim query = "CREATE TABLE IF NOT EXISTS  `operations_ckassa` (`id` int(11) NOT NULL AUTO_INCREMENT, `contract` varchar(100) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `sum` varchar(10) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `operation_id` varchar(255) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `date` datetime NOT NULL, PRIMARY KEY (`id`)) ENGINE=MyISAM DEFAULT CHARSET=utf8;"
                SqlObj.ExecuteSQL(query, False)
                DB_VER = 214
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
                GoTo lblUpd
            End If
            If DB_VER = 214 Then
                ' The statements run in list order, with their statuses ignored.
                Dim stLst As New List(Of String) From {
                    "CREATE TABLE `fields` (`id` bigint(18) UNSIGNED NOT NULL, `field_name` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `field_type` smallint(2) UNSIGNED NOT NULL, `data_array` text CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, PRIMARY KEY (`id`) USING BTREE) ENGINE = MyISAM CHARACTER SET = utf8 COLLATE = utf8_general_ci ROW_FORMAT = Dynamic;",
                    "CREATE TABLE `stock_types` (`id` bigint(18) UNSIGNED NOT NULL, `name` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `comment` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `fields` text CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, PRIMARY KEY (`id`) USING BTREE) ENGINE = MyISAM CHARACTER SET = utf8 COLLATE = utf8_general_ci ROW_FORMAT = Dynamic;"
                }
                For Each stItem In stLst
                    SqlObj.ExecuteSQL(stItem, False)
                Next
                DB_VER = 215
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
                GoTo lblUpd
            End If
            If DB_VER = 215 Then
                ' On a `stock` table created by the 212 step, these columns already exist, so the
                ' ALTER adding them fails. No status is read, so the step advances regardless.
                SqlObj.ExecuteSQL("ALTER TABLE `fields` ADD COLUMN `main` bit NOT NULL AFTER `data_array`;", False)
                SqlObj.ExecuteSQL("ALTER TABLE `fields` ADD COLUMN `pos` int(5) NOT NULL AFTER `main`;", False)
                SqlObj.ExecuteSQL("ALTER TABLE `stock` ADD COLUMN `create_date` int(10) UNSIGNED NOT NULL AFTER `data`, ADD COLUMN `creator` bigint(20) UNSIGNED NOT NULL AFTER `create_date`, ADD COLUMN `linked_to` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL AFTER `creator`;", False)
                DB_VER = 216
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
                GoTo lblUpd
            End If
            If DB_VER = 216 Then
                ' The six ALTERs run one by one, and an error in one does not stop the rest.
                SqlObj.ExecuteSQL("ALTER TABLE `stock_types` ADD COLUMN `pos` int(5) NOT NULL AFTER `fields`;", False)
                SqlObj.ExecuteSQL("ALTER TABLE `stock_types` ADD COLUMN `countable` bit(1) NOT NULL AFTER `pos`;", False)
                SqlObj.ExecuteSQL("ALTER TABLE `stock_types` ADD COLUMN `measure` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL AFTER `countable`;", False)
                SqlObj.ExecuteSQL("ALTER TABLE `stock` ADD COLUMN `balance` float(20, 5) NOT NULL AFTER `linked_to`;", False)
                SqlObj.ExecuteSQL("ALTER TABLE `stock_types` ADD COLUMN `icon` longblob NOT NULL AFTER `measure`;", False)
                SqlObj.ExecuteSQL("ALTER TABLE `stock` ADD COLUMN `base_balance` float(20, 5) NOT NULL AFTER `balance`;", False)
                DB_VER = 217
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
                GoTo lblUpd
            End If
            If DB_VER = 217 Then
                ' Repeats the 212 definition; IF NOT EXISTS makes it a no-op wherever `stock`
                ' exists.
                Dim stLst = "CREATE TABLE IF NOT EXISTS `stock` (`id` bigint(20) UNSIGNED NOT NULL AUTO_INCREMENT, `parent` bigint(20) UNSIGNED NOT NULL, `creator` bigint(20) UNSIGNED NOT NULL, `data` varchar(8192) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `create_date` int(10) UNSIGNED NOT NULL, `linked_to` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `balance` float(20, 5) NOT NULL, `base_balance` float(20, 5) NOT NULL, PRIMARY KEY (`id`)) ENGINE = MyISAM CHARACTER SET = utf8 COLLATE = utf8_general_ci;"
                SqlObj.ExecuteSQL(stLst, False)
                DB_VER = 218
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
                GoTo lblUpd
            End If
            If DB_VER = 218 Then
                ' tinytext holds at most 255 bytes, while mediumtext holds up to about 16 MB, so
                ' existing `linked_to` values keep fitting.
                Dim stLst = "ALTER TABLE `stock` MODIFY COLUMN `linked_to` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL AFTER `create_date`;"
                SqlObj.ExecuteSQL(stLst, False)
                DB_VER = 219
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
                GoTo lblUpd
            End If
            If DB_VER = 219 Then
                ' Plain CREATE TABLE without IF NOT EXISTS. A failure is not read, and the version
                ' moves to 220.
                Dim query = "CREATE TABLE `operations_gosbanklnr` (`id` int(11) NOT NULL AUTO_INCREMENT, `sum` decimal(18, 2) NULL DEFAULT 0.00, `operation_id` varchar(64) CHARACTER SET utf8 COLLATE utf8_general_ci NULL DEFAULT '', `status` text CHARACTER SET utf8 COLLATE utf8_general_ci NULL, `actiondate` datetime NULL DEFAULT '2000-01-01 00:00:00', PRIMARY KEY (`id`) USING BTREE) ENGINE = MyISAM AUTO_INCREMENT = 1 CHARACTER SET = utf8 COLLATE = utf8_general_ci ROW_FORMAT = Dynamic;"
                SqlObj.ExecuteSQL(query, False)
                DB_VER = 220
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
                GoTo lblUpd
            End If
            If DB_VER = 220 Then
                ' Same layout as the operations table at 213, created only if missing.
                Dim query = "CREATE TABLE IF NOT EXISTS `operations_osmp_sbrf` (`id` int(11) NOT NULL AUTO_INCREMENT, `contract` varchar(100) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `sum` varchar(10) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `operation_id` varchar(255) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `date` datetime NOT NULL, PRIMARY KEY (`id`)) ENGINE=MyISAM DEFAULT CHARSET=utf8;"
                SqlObj.ExecuteSQL(query, False)
                DB_VER = 221
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
                GoTo lblUpd
            End If
            If DB_VER = 221 Then
                ' The last step. Once 222 is stored, the rescan matches no block and the Try block
                ' ends.
                Dim upd = "CREATE TABLE IF NOT EXISTS `payment_params` (`id` bigint(0) UNSIGNED NOT NULL, `name` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `type` tinyint(255) NOT NULL, `params` text CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, PRIMARY KEY (`id`)) ENGINE = MyISAM CHARACTER SET = utf8 COLLATE = utf8_general_ci;"
                SqlObj.ExecuteSQL(upd, False)
                DB_VER = 222
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
                GoTo lblUpd
            End If
        Catch ex As Exception
            ' Only the exception message is logged, not the statement that was running. The Try
            ' covers the whole chain, so the call stops at the step that threw.
            MyParams.MySLQ_Update_Errors.AppendLine(NewLineConst + ex.Message)
        End Try
    End Sub
End Class
End Namespace
