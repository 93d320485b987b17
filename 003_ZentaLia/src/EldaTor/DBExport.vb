' Brings a MySQL schema forward one version at a time, from 146 up to 222, running each version's
' statements through the passed SQL object and then storing the next version number: inline in
' workparams for versions 147 to 171, and through UpdDBver after that. Versions 146 to 173 are
' separate If blocks, so one pass can climb several of them. Versions 174 to 221 form an ElseIf
' chain that runs one step per pass and then jumps back to Upd. A step that checks SQL_Status and
' fails logs to MyParams.MySLQ_Update_Errors and returns, so a later call resumes at the stored
' version.
Imports System.IO
Imports MySqlConnector

Namespace ZentaLia
Partial Class DBExport

    ''' <summary>
    ''' DB_VER is the version currently stored, and it is passed ByVal, so the increments below only
    ''' steer this call and never reach the caller; the database row is what keeps progress. A
    ''' starting value below 146 or above 221 matches no step and reaches the final Else, so the
    ''' method returns without running anything. SqlObj carries both the statements and the
    ''' SQL_Status that is read after each one.
    ''' </summary>
    Public Sub OldUpd(ByVal SqlObj As SQL, ByVal DB_VER As Int32)
        ' Any exception from any step ends the run with its message appended to
        ' MySLQ_Update_Errors, and the stored version stays at the last step recorded before it.
        Try
' Upd is the re-entry point of the loop. Every jump back lands here with a higher DB_VER, the
' blocks for lower versions are skipped, and the first block matching the current value runs. Each
' step raises DB_VER by exactly one, so the loop ends at 222, which matches no block. Example:
' starting at 170, one pass runs 170, 171, 172 and 173 in turn, then the 174 branch of the chain,
' and the jump then starts the next pass at 175.
Upd:        If DB_VER = 146 Then
                ' Creates operations_qiwi with the amount kept as varchar(10) text rather than a
                ' number. The same statement is run again, without a status check, at version 178.
                Dim sql3 As String = "CREATE TABLE `operations_qiwi` (`id` int(11) NOT NULL AUTO_INCREMENT, `contract` varchar(100) NOT NULL, `sum` varchar(10) NOT NULL, `operation_id` varchar(255) NOT NULL, `date` datetime NOT NULL, PRIMARY KEY (`id`)) ENGINE=MyISAM DEFAULT CHARSET=utf8;"
                SqlObj.ExecuteSQL(sql3, False)
                ' A status of fewer than five characters counts as success, and anything longer is
                ' taken as an error text. For example, a four-character status lets the step
                ' advance, while a five-character one logs and stops. Every checking step below
                ' uses the same test, applied to the status of the last statement it ran.
                If SqlObj.SQL_Status.Length < 5 Then
                    ' The version write's own status is not examined, so the step counts as done
                    ' once the schema change succeeded. The ON DUPLICATE KEY UPDATE branch only
                    ' fires when the insert collides with a unique or primary key, so it
                    ' overwrites the existing DB_VER row only if workparams keys on param_name.
                    SqlObj.ExecuteSQL("INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '147') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '147';", False)
                    ' Raising the local copy lets the next If block, for 147, match in this same
                    ' pass without a jump back.
                    DB_VER = 147
                    CheckDBVer = False
                Else
                    ' The logged entry holds the Strings entry at 1199 followed by the failed
                    ' statement, then, after NewLineConst, the entry at 1200 followed by the
                    ' status. The log therefore shows both what ran and what came back. Every
                    ' checking step builds its entry the same way.
                    MyParams.MySLQ_Update_Errors.AppendLine(NewLineConst & Strings(1199) & " " & sql3 & NewLineConst & Strings(1200) & " " & SqlObj.SQL_Status)
                    ' Returning here keeps the stored version at 146, because the version write
                    ' only happens on success, so the next call starts with this same statement.
                    Exit Sub
                End If
            End If

            If DB_VER = 147 Then
                ' Existing services rows get root_service 0 from the default. The step at version
                ' 160 places service_type after this column, so that later step depends on this
                ' one having run.
                Dim sql3 As String = "ALTER TABLE `services` ADD COLUMN `root_service` bigint NOT NULL DEFAULT 0 AFTER `comment`;"
                SqlObj.ExecuteSQL(sql3, False)
                If SqlObj.SQL_Status.Length < 5 Then
                    SqlObj.ExecuteSQL("INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '148') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '148';", False)
                    DB_VER = 148
                    CheckDBVer = False
                Else
                    MyParams.MySLQ_Update_Errors.AppendLine(NewLineConst & Strings(1199) & " " & sql3 & NewLineConst & Strings(1200) & " " & SqlObj.SQL_Status)
                    Exit Sub
                End If
            End If

            If DB_VER = 148 Then
                ' AUTO_INCREMENT=33 starts the counter so that the first row inserted gets id 33
                ' rather than 1. Rows inserted without a payment date take the fixed datetime
                ' default.
                Dim sql3 As String = "CREATE TABLE `operations_robokassa` (`id` int(10) unsigned NOT NULL AUTO_INCREMENT, `contract` varchar(255) NOT NULL, `sum` float NOT NULL, `datepay` datetime NOT NULL DEFAULT '1970-01-01 00:00:01', `inv_id` int(10) unsigned DEFAULT NULL, PRIMARY KEY (`id`)) ENGINE=MyISAM AUTO_INCREMENT=33 DEFAULT CHARSET=utf8 ROW_FORMAT=COMPACT;"
                SqlObj.ExecuteSQL(sql3, False)
                If SqlObj.SQL_Status.Length < 5 Then
                    SqlObj.ExecuteSQL("INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '149') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '149';", False)
                    DB_VER = 149
                    CheckDBVer = False
                Else
                    MyParams.MySLQ_Update_Errors.AppendLine(NewLineConst & Strings(1199) & " " & sql3 & NewLineConst & Strings(1200) & " " & SqlObj.SQL_Status)
                    Exit Sub
                End If
            End If

            If DB_VER = 149 Then
                ' Creates emailpay_log with the action time as an int(11) value rather than a
                ' datetime, and result as a smallint. The step at version 153 creates smspay_log
                ' with this same column layout.
                Dim sql3 As String = "CREATE TABLE `emailpay_log` " & _
                                     "(`id` bigint(20) UNSIGNED NOT NULL AUTO_INCREMENT, " & _
                                     "`actiondate` int(11) NOT NULL, " & _
                                     "`email_text` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, " & _
                                     "`finded_tags` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, " & _
                                     "`result` smallint(1) NOT NULL, PRIMARY KEY" & _
                                     " (`id`)) ENGINE = MyISAM DEFAULT CHARACTER SET=utf8 COLLATE=utf8_general_ci ROW_FORMAT = COMPACT;"
                SqlObj.ExecuteSQL(sql3, False)
                If SqlObj.SQL_Status.Length < 5 Then
                    SqlObj.ExecuteSQL("INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '150') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '150';", False)
                    DB_VER = 150
                    CheckDBVer = False
                Else
                    MyParams.MySLQ_Update_Errors.AppendLine(NewLineConst & Strings(1199) & " " & sql3 & NewLineConst & Strings(1200) & " " & SqlObj.SQL_Status)
                    Exit Sub
                End If
            End If

            If DB_VER = 150 Then
                ' The column is nullable with no default, so existing tariffs hold NULL. Later
                ' steps chain tarifs column positions off it: information goes after it at 151,
                ' display_index after information at 167, reserving_can_set_date after
                ' display_index at 203, and reserving_cost2 after that at 207.
                Dim sql3 As String = "ALTER TABLE `tarifs` ADD COLUMN `reserving_start_at_fee_date` int(1) NULL AFTER `usr_interface`;"
                SqlObj.ExecuteSQL(sql3, False)
                If SqlObj.SQL_Status.Length < 5 Then
                    SqlObj.ExecuteSQL("INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '151') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '151';", False)
                    DB_VER = 151
                    CheckDBVer = False
                Else
                    MyParams.MySLQ_Update_Errors.AppendLine(NewLineConst & Strings(1199) & " " & sql3 & NewLineConst & Strings(1200) & " " & SqlObj.SQL_Status)
                    Exit Sub
                End If
            End If

            If DB_VER = 151 Then
                ' Both new information columns are nullable mediumtext, so existing tariffs and
                ' groups rows hold NULL in them.
                Dim sql3 As String = "ALTER TABLE `tarifs` ADD COLUMN `information` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `reserving_start_at_fee_date`;"
                Dim sql4 As String = "ALTER TABLE `groups` ADD COLUMN `information` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `usr_interface`;"
                ' Both ALTERs are run even when the first one fails, and each failure is logged
                ' separately, so one call can record two errors for this version.
                SqlObj.ExecuteSQL(sql3, False)
                Dim ok As Boolean = SqlObj.SQL_Status.Length < 5
                If Not ok Then
                    MyParams.MySLQ_Update_Errors.AppendLine(NewLineConst & Strings(1199) & " " & sql3 & NewLineConst & Strings(1200) & " " & SqlObj.SQL_Status)
                End If
                SqlObj.ExecuteSQL(sql4, False)
                Dim ok2 As Boolean = SqlObj.SQL_Status.Length < 5
                If Not ok2 Then
                    MyParams.MySLQ_Update_Errors.AppendLine(NewLineConst & Strings(1199) & " " & sql4 & NewLineConst & Strings(1200) & " " & SqlObj.SQL_Status)
                End If
                ' The version moves to 152 only when both statements succeeded. If only one did,
                ' the stored version stays at 151, and the next call runs both ALTERs again,
                ' including the one that already took effect.
                If ok And ok2 Then
                    SqlObj.ExecuteSQL("INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '152') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '152';", False)
                    DB_VER = 152
                    CheckDBVer = False
                    ' The explicit jump lands back at Upd, where the blocks for 146 to 151 no
                    ' longer match and the 152 block runs, which is the same place the
                    ' fall-through would reach.
                    GoTo Upd
                Else
                    Exit Sub
                End If
            End If

            If DB_VER = 152 Then
                ' The group column starts out nullable, so existing cards hold NULL. The step at
                ' version 155 fills those with 0 and then makes the column NOT NULL DEFAULT 0.
                Dim sql3 As String = "ALTER TABLE `cards` ADD COLUMN `group` bigint(18) NULL AFTER `series`;"
                SqlObj.ExecuteSQL(sql3, False)
                Dim ok As Boolean = SqlObj.SQL_Status.Length < 5
                If Not ok Then
                    MyParams.MySLQ_Update_Errors.AppendLine(NewLineConst & Strings(1199) & " " & sql3 & NewLineConst & Strings(1200) & " " & SqlObj.SQL_Status)
                End If
                ' As in the 151 step, a failed ALTER has already been logged above when the Else
                ' returns, so the error is recorded once and the version stays at 152.
                If ok Then
                    SqlObj.ExecuteSQL("INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '153') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '153';", False)
                    DB_VER = 153
                    CheckDBVer = False
                    GoTo Upd
                Else
                    Exit Sub
                End If
            End If

            If DB_VER = 153 Then
                ' smspay_log is created with the same columns as emailpay_log, including
                ' email_text. The step at version 154 renames that column to sms_text and adds
                ' sender.
                Dim sql3 As String = "CREATE TABLE `smspay_log` " & _
                                     "(`id` bigint(20) UNSIGNED NOT NULL AUTO_INCREMENT, " & _
                                     "`actiondate` int(11) NOT NULL, " & _
                                     "`email_text` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, " & _
                                     "`finded_tags` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, " & _
                                     "`result` smallint(1) NOT NULL, PRIMARY KEY" & _
                                     " (`id`)) ENGINE = MyISAM DEFAULT CHARACTER SET=utf8 COLLATE=utf8_general_ci ROW_FORMAT = COMPACT;"
                SqlObj.ExecuteSQL(sql3, False)
                If SqlObj.SQL_Status.Length < 5 Then
                    SqlObj.ExecuteSQL("INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '154') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '154';", False)
                    DB_VER = 154
                    CheckDBVer = False
                Else
                    MyParams.MySLQ_Update_Errors.AppendLine(NewLineConst & Strings(1199) & " " & sql3 & NewLineConst & Strings(1200) & " " & SqlObj.SQL_Status)
                    Exit Sub
                End If
            End If

            If DB_VER = 154 Then
                ' The rename and the new column sit in one ALTER TABLE, so they run as a single
                ' statement with a single status. A failure logs the whole combined text.
                Dim sql3 As String = "ALTER TABLE `smspay_log` CHANGE COLUMN `email_text` `sms_text` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL AFTER `actiondate`, ADD COLUMN `sender` tinytext NOT NULL AFTER `result`;"
                SqlObj.ExecuteSQL(sql3, False)
                If SqlObj.SQL_Status.Length < 5 Then
                    SqlObj.ExecuteSQL("INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '155') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '155';", False)
                    DB_VER = 155
                    CheckDBVer = False
                Else
                    MyParams.MySLQ_Update_Errors.AppendLine(NewLineConst & Strings(1199) & " " & sql3 & NewLineConst & Strings(1200) & " " & SqlObj.SQL_Status)
                    Exit Sub
                End If
            End If

            If DB_VER = 155 Then
                ' The UPDATE runs first so that no card still holds NULL in group when the MODIFY
                ' makes the column NOT NULL DEFAULT 0. Both statements travel in one string
                ' through a single ExecuteSQL call, and SQL_Status is read only once, after that
                ' call.
                Dim sql3 As String = "UPDATE `cards` SET `group`=0 WHERE `group` IS NULL; ALTER TABLE `cards` MODIFY COLUMN `group` bigint(18) NOT NULL DEFAULT 0 AFTER `series`;"
                SqlObj.ExecuteSQL(sql3, False)
                If SqlObj.SQL_Status.Length < 5 Then
                    SqlObj.ExecuteSQL("INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '156') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '156';", False)
                    DB_VER = 156
                    CheckDBVer = False
                Else
                    MyParams.MySLQ_Update_Errors.AppendLine(NewLineConst & Strings(1199) & " " & sql3 & NewLineConst & Strings(1200) & " " & SqlObj.SQL_Status)
                    Exit Sub
                End If
            End If

            If DB_VER = 156 Then
                ' This version has no schema change of its own. The stored number is moved on to
                ' 157 unconditionally.
                SqlObj.ExecuteSQL("INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '157') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '157';", False)
                DB_VER = 157
                CheckDBVer = False
            End If

            If DB_VER = 157 Then
                ' objects keeps each object's data as longblob, which holds up to 4 GB per value.
                ' The statement gives no ENGINE clause, so the table gets the server's default
                ' engine.
                Dim sql3 As String = "CREATE TABLE `objects` (`id` int UNSIGNED NOT NULL AUTO_INCREMENT, `object_name` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `object_data` longblob NOT NULL, PRIMARY KEY (`id`));"
                SqlObj.ExecuteSQL(sql3, False)
                If SqlObj.SQL_Status.Length < 5 Then
                    SqlObj.ExecuteSQL("INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '158') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '158';", False)
                    DB_VER = 158
                    CheckDBVer = False
                Else
                    MyParams.MySLQ_Update_Errors.AppendLine(NewLineConst & Strings(1199) & " " & sql3 & NewLineConst & Strings(1200) & " " & SqlObj.SQL_Status)
                    Exit Sub
                End If
            End If

            If DB_VER = 158 Then
                ' The index on moneys.user_name is added without reading SQL_Status. The version
                ' therefore moves to 159 even when the ALTER fails, for instance because an index
                ' named ind1 already exists.
                Dim sql3 As String = "ALTER TABLE `moneys` ADD INDEX `ind1` (`user_name`);"
                SqlObj.ExecuteSQL(sql3, False)
                SqlObj.ExecuteSQL("INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '159') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '159';", False)
                DB_VER = 159
                CheckDBVer = False
            End If

            If DB_VER = 159 Then
                ' yandex_params is keyed by a supplied guid with no AUTO_INCREMENT, so every
                ' insert must provide a distinct guid.
                Dim sql3 As String = "CREATE TABLE `yandex_params` (`guid`  bigint(20) NOT NULL, `name` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `yandex_purse` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `key_1` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, PRIMARY KEY (`guid`)) ENGINE=MyISAM DEFAULT CHARACTER SET=utf8 COLLATE=utf8_general_ci CHECKSUM=0 ROW_FORMAT=DYNAMIC DELAY_KEY_WRITE=0;"
                SqlObj.ExecuteSQL(sql3, False)
                If SqlObj.SQL_Status.Length < 5 Then
                    SqlObj.ExecuteSQL("INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '160') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '160';", False)
                    DB_VER = 160
                    CheckDBVer = False
                Else
                    MyParams.MySLQ_Update_Errors.AppendLine(NewLineConst & Strings(1199) & " " & sql3 & NewLineConst & Strings(1200) & " " & SqlObj.SQL_Status)
                    Exit Sub
                End If
            End If

            If DB_VER = 160 Then
                Dim sql3 As String = "CREATE TABLE `smotreshka_channels` (`channel_name` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `channel_image` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL); "
                ' Three statements run here in turn, but SQL_Status is read only after the third.
                ' Failures of the two CREATE TABLEs are neither logged nor able to stop the step,
                ' and on failure the log names only the services ALTER.
                SqlObj.ExecuteSQL(sql3, False)
                sql3 = "CREATE TABLE `smotreshka_subscriptions` (`subscription_name` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `subscription_id` smallint UNSIGNED NOT NULL);"
                SqlObj.ExecuteSQL(sql3, False)
                ' service_type is NOT NULL with no default, so MySQL fills existing services rows
                ' with the type's implicit default, 0 for this unsigned smallint. The column goes
                ' after root_service, which the 147 step added.
                sql3 = "ALTER TABLE `services` ADD COLUMN `service_type` smallint UNSIGNED NOT NULL AFTER `root_service`;"
                SqlObj.ExecuteSQL(sql3, False)
                If SqlObj.SQL_Status.Length < 5 Then
                    SqlObj.ExecuteSQL("INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '161') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '161';", False)
                    DB_VER = 161
                    CheckDBVer = False
                Else
                    MyParams.MySLQ_Update_Errors.AppendLine(NewLineConst & Strings(1199) & " " & sql3 & NewLineConst & Strings(1200) & " " & SqlObj.SQL_Status)
                    Exit Sub
                End If
            End If

            If DB_VER = 161 Then
                ' root_service2 follows service_type. The steps at 165, 166 and 171 keep appending
                ' services columns in turn: tag, display_index and grace_period.
                Dim sql3 As String = "ALTER TABLE `services` ADD COLUMN `root_service2` mediumtext NOT NULL AFTER `service_type`;"
                SqlObj.ExecuteSQL(sql3, False)
                If SqlObj.SQL_Status.Length < 5 Then
                    SqlObj.ExecuteSQL("INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '162') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '162';", False)
                    DB_VER = 162
                    CheckDBVer = False
                Else
                    MyParams.MySLQ_Update_Errors.AppendLine(NewLineConst & Strings(1199) & " " & sql3 & NewLineConst & Strings(1200) & " " & SqlObj.SQL_Status)
                    Exit Sub
                End If
            End If

            If DB_VER = 162 Then
                Dim sql3 As String = "ALTER TABLE `smotreshka_channels` ADD COLUMN `subscription_id` smallint UNSIGNED NOT NULL AFTER `channel_image`;"
                SqlObj.ExecuteSQL(sql3, False)
                If SqlObj.SQL_Status.Length < 5 Then
                    SqlObj.ExecuteSQL("INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '163') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '163';", False)
                    DB_VER = 163
                    CheckDBVer = False
                Else
                    MyParams.MySLQ_Update_Errors.AppendLine(NewLineConst & Strings(1199) & " " & sql3 & NewLineConst & Strings(1200) & " " & SqlObj.SQL_Status)
                    Exit Sub
                End If
            End If

            If DB_VER = 163 Then
                ' Existing sms rows get message_type 0 from the default, and the column is placed
                ' right after id.
                Dim sql3 As String = "ALTER TABLE `sms` ADD COLUMN `message_type` smallint UNSIGNED NOT NULL DEFAULT 0 AFTER `id`;"
                SqlObj.ExecuteSQL(sql3, False)
                If SqlObj.SQL_Status.Length < 5 Then
                    SqlObj.ExecuteSQL("INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '164') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '164';", False)
                    DB_VER = 164
                    CheckDBVer = False
                Else
                    MyParams.MySLQ_Update_Errors.AppendLine(NewLineConst & Strings(1199) & " " & sql3 & NewLineConst & Strings(1200) & " " & SqlObj.SQL_Status)
                    Exit Sub
                End If
            End If

            If DB_VER = 164 Then
                ' Widening filename to mediumtext lets a value grow up to 16,777,215 bytes, and
                ' the column keeps its place after working_address.
                Dim sql3 As String = "ALTER TABLE `tickets` MODIFY COLUMN `filename` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL AFTER `working_address`;"
                SqlObj.ExecuteSQL(sql3, False)
                If SqlObj.SQL_Status.Length < 5 Then
                    SqlObj.ExecuteSQL("INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '165') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '165';", False)
                    DB_VER = 165
                    CheckDBVer = False
                Else
                    MyParams.MySLQ_Update_Errors.AppendLine(NewLineConst & Strings(1199) & " " & sql3 & NewLineConst & Strings(1200) & " " & SqlObj.SQL_Status)
                    Exit Sub
                End If
            End If

            If DB_VER = 165 Then
                Dim sql3 As String = "ALTER TABLE `services` ADD COLUMN `tag` mediumtext NOT NULL AFTER `root_service2`;"
                SqlObj.ExecuteSQL(sql3, False)
                If SqlObj.SQL_Status.Length < 5 Then
                    SqlObj.ExecuteSQL("INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '166') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '166';", False)
                    DB_VER = 166
                    CheckDBVer = False
                Else
                    MyParams.MySLQ_Update_Errors.AppendLine(NewLineConst & Strings(1199) & " " & sql3 & NewLineConst & Strings(1200) & " " & SqlObj.SQL_Status)
                    Exit Sub
                End If
            End If

            If DB_VER = 166 Then
                ' display_index on services is NOT NULL with no default, so existing rows get 0.
                ' The tarifs column of the same name at 167 is nullable instead.
                Dim sql3 As String = "ALTER TABLE `services` ADD COLUMN `display_index` mediumint UNSIGNED NOT NULL AFTER `tag`;"
                SqlObj.ExecuteSQL(sql3, False)
                If SqlObj.SQL_Status.Length < 5 Then
                    SqlObj.ExecuteSQL("INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '167') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '167';", False)
                    DB_VER = 167
                    CheckDBVer = False
                Else
                    MyParams.MySLQ_Update_Errors.AppendLine(NewLineConst & Strings(1199) & " " & sql3 & NewLineConst & Strings(1200) & " " & SqlObj.SQL_Status)
                    Exit Sub
                End If
            End If

            If DB_VER = 167 Then
                ' Existing tariffs hold NULL in display_index, because the column is nullable with
                ' no default.
                Dim sql3 As String = "ALTER TABLE `tarifs` ADD COLUMN `display_index` mediumint UNSIGNED NULL AFTER `information`;"
                SqlObj.ExecuteSQL(sql3, False)
                If SqlObj.SQL_Status.Length < 5 Then
                    SqlObj.ExecuteSQL("INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '168') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '168';", False)
                    DB_VER = 168
                    CheckDBVer = False
                Else
                    MyParams.MySLQ_Update_Errors.AppendLine(NewLineConst & Strings(1199) & " " & sql3 & NewLineConst & Strings(1200) & " " & SqlObj.SQL_Status)
                    Exit Sub
                End If
            End If

            If DB_VER = 168 Then
                ' Existing objects rows receive -1 from the default rather than 0.
                Dim sql3 As String = "ALTER TABLE `objects` ADD COLUMN `file_size` bigint NOT NULL DEFAULT -1 AFTER `object_data`;"
                SqlObj.ExecuteSQL(sql3, False)
                If SqlObj.SQL_Status.Length < 5 Then
                    SqlObj.ExecuteSQL("INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '169') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '169';", False)
                    DB_VER = 169
                    CheckDBVer = False
                Else
                    MyParams.MySLQ_Update_Errors.AppendLine(NewLineConst & Strings(1199) & " " & sql3 & NewLineConst & Strings(1200) & " " & SqlObj.SQL_Status)
                    Exit Sub
                End If
            End If

            If DB_VER = 169 Then
                ' Rows in actions_api start with processed 0 unless an insert sets it. The time
                ' column is an unsigned int, so it ranges from 0 to 4294967295.
                Dim sql3 As String = "CREATE TABLE `actions_api` (`id` bigint UNSIGNED NOT NULL AUTO_INCREMENT, `action` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `path` text CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `value` text CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `ret` text CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `time` int UNSIGNED NOT NULL, `processed` smallint(1) NOT NULL DEFAULT 0, PRIMARY KEY (`id`)) ENGINE=MyISAM;"
                SqlObj.ExecuteSQL(sql3, False)
                If SqlObj.SQL_Status.Length < 5 Then
                    SqlObj.ExecuteSQL("INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '170') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '170';", False)
                    DB_VER = 170
                    CheckDBVer = False
                Else
                    MyParams.MySLQ_Update_Errors.AppendLine(NewLineConst & Strings(1199) & " " & sql3 & NewLineConst & Strings(1200) & " " & SqlObj.SQL_Status)
                    Exit Sub
                End If
            End If

            If DB_VER = 170 Then
                ' cashiers is keyed by a supplied guid with no AUTO_INCREMENT. login and password
                ' start with the case-insensitive utf8_general_ci collation and are switched to
                ' utf8_bin at 172.
                Dim sql3 As String = "CREATE TABLE `cashiers` (`guid` bigint UNSIGNED NOT NULL, `login` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `password` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `enabled` tinyint(1) NOT NULL, `permission` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `linked_objects` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `tel` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `email`  tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `name` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `comment` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `use_talraren` tinyint(1) NOT NULL, `use_mikroremote` tinyint(1) NOT NULL, `created` int(11) UNSIGNED NOT NULL, `columns` mediumtext NOT NULL, `personal_params` mediumtext NOT NULL, PRIMARY KEY (`guid`)) ENGINE=MyISAM DEFAULT CHARACTER SET=utf8 COLLATE=utf8_general_ci CHECKSUM=0 DELAY_KEY_WRITE=0;"
                SqlObj.ExecuteSQL(sql3, False)
                If SqlObj.SQL_Status.Length < 5 Then
                    SqlObj.ExecuteSQL("INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '171') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '171';", False)
                    DB_VER = 171
                    CheckDBVer = False
                Else
                    MyParams.MySLQ_Update_Errors.AppendLine(NewLineConst & Strings(1199) & " " & sql3 & NewLineConst & Strings(1200) & " " & SqlObj.SQL_Status)
                    Exit Sub
                End If
            End If

            If DB_VER = 171 Then
                Dim sql3 As String = "ALTER TABLE `services` ADD COLUMN `grace_period` mediumint UNSIGNED NOT NULL DEFAULT 0 AFTER `display_index`;"
                SqlObj.ExecuteSQL(sql3, False)
                If SqlObj.SQL_Status.Length < 5 Then
                    ' From this step on, the new number is assigned first and then passed to
                    ' UpdDBver, which replaces the inline workparams INSERT used up to 171. The
                    ' order matters because UpdDBver receives the already-raised value.
                    DB_VER = 172
                    UpdDBver(DB_VER, SqlObj)
                    CheckDBVer = False
                Else
                    MyParams.MySLQ_Update_Errors.AppendLine(NewLineConst & Strings(1199) & " " & sql3 & NewLineConst & Strings(1200) & " " & SqlObj.SQL_Status)
                    Exit Sub
                End If
            End If

            If DB_VER = 172 Then
                ' Moving login, password and the stat user_name and user_pswd columns to the
                ' utf8_bin collation makes comparisons on them byte-wise. Under it, 'Admin' and
                ' 'admin' no longer compare equal, as they do under utf8_general_ci. The two ALTER
                ' TABLE statements share one string and one status check.
                Dim sql3 As String = "ALTER TABLE `cashiers` MODIFY COLUMN `login` tinytext CHARACTER SET utf8 COLLATE utf8_bin NOT NULL AFTER `guid`, MODIFY COLUMN `password` tinytext CHARACTER SET utf8 COLLATE utf8_bin NOT NULL AFTER `login`; ALTER TABLE `stat` MODIFY COLUMN `user_name` varchar(255) CHARACTER SET utf8 COLLATE utf8_bin NULL DEFAULT NULL FIRST, MODIFY COLUMN `user_pswd` text CHARACTER SET utf8 COLLATE utf8_bin NULL AFTER `user_name`;"
                SqlObj.ExecuteSQL(sql3, False)
                If SqlObj.SQL_Status.Length < 5 Then
                    DB_VER = 173
                    UpdDBver(DB_VER, SqlObj)
                    CheckDBVer = False
                Else
                    MyParams.MySLQ_Update_Errors.AppendLine(NewLineConst & Strings(1199) & " " & sql3 & NewLineConst & Strings(1200) & " " & SqlObj.SQL_Status)
                    Exit Sub
                End If
            End If

            If DB_VER = 173 Then
                ' Gives cards.cardlogin and cardpassword the same byte-wise utf8_bin comparison,
                ' and both stay nullable text.
                Dim sql3 As String = "ALTER TABLE `cards` MODIFY COLUMN `cardlogin` text CHARACTER SET utf8 COLLATE utf8_bin NULL FIRST, MODIFY COLUMN `cardpassword` text CHARACTER SET utf8 COLLATE utf8_bin NULL AFTER `cardlogin`;"
                SqlObj.ExecuteSQL(sql3, False)
                If SqlObj.SQL_Status.Length < 5 Then
                    DB_VER = 174
                    UpdDBver(DB_VER, SqlObj)
                    CheckDBVer = False
                Else
                    MyParams.MySLQ_Update_Errors.AppendLine(NewLineConst & Strings(1199) & " " & sql3 & NewLineConst & Strings(1200) & " " & SqlObj.SQL_Status)
                    Exit Sub
                End If
            End If

            If DB_VER = 174 Then
                ' This If opens the ElseIf chain, so from here on a pass runs at most one step
                ' before the jump back to Upd. actionslog2 has no ENGINE clause and gets the
                ' server's default engine.
                Dim sql3 As String = "CREATE TABLE `actionslog2` (`id` int UNSIGNED NOT NULL AUTO_INCREMENT COMMENT 'Порядковый номер', `timeval` int(11) NOT NULL COMMENT 'UNIX-метка времени', `action` tinyint UNSIGNED NOT NULL COMMENT 'Действие', `initiator_type` tinyint NOT NULL, `initiator` bigint(17) UNSIGNED NOT NULL COMMENT 'Кассир-инициатор', `target` bigint(17) NOT NULL COMMENT 'Цель, к которой применяется действие', `object` bigint(17) NOT NULL, `comment` text CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `comment2` text CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `comment3` text CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, PRIMARY KEY (`id`));"
                SqlObj.ExecuteSQL(sql3, False)
                If SqlObj.SQL_Status.Length < 5 Then
                    DB_VER = 175
                    UpdDBver(DB_VER, SqlObj)
                    CheckDBVer = False
                Else
                    ' Failure is not logged here. Any existing actionslog2 is dropped along with
                    ' its rows and then recreated, and the version moves to 175 whatever that
                    ' second CREATE returns, so this step never stops the run.
                    SqlObj.ExecuteSQL("DROP TABLE IF EXISTS `actionslog2`", False)
                    SqlObj.ExecuteSQL("CREATE TABLE `actionslog2` (`id` int UNSIGNED NOT NULL AUTO_INCREMENT COMMENT 'Порядковый номер', `timeval` int(11) NOT NULL COMMENT 'UNIX-метка времени', `action` tinyint UNSIGNED NOT NULL COMMENT 'Действие', `initiator_type` tinyint NOT NULL, `initiator` bigint(17) UNSIGNED NOT NULL COMMENT 'Кассир-инициатор', `target` bigint(17) NOT NULL COMMENT 'Цель, к которой применяется действие', `object` bigint(17) NOT NULL, `comment` text CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `comment2` text CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `comment3` text CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, PRIMARY KEY (`id`));", False)
                    DB_VER = 175
                    UpdDBver(DB_VER, SqlObj)
                    CheckDBVer = False
                End If
            ElseIf DB_VER = 175 Then
                ' Versions 175 and 176 only advance the stored number, with no statements of their
                ' own.
                DB_VER = 176
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
            ElseIf DB_VER = 176 Then
                DB_VER = 177
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
            ElseIf DB_VER = 177 Then
                ' IF NOT EXISTS means an existing operations_haypost is left as it is instead of
                ' being created again.
                Dim sql3 As String = "CREATE TABLE IF NOT EXISTS `operations_haypost` (`id` int(11) NOT NULL AUTO_INCREMENT, `contract` varchar(255) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `sum` float(255, 0) NOT NULL, `transaction_id` int(11) NOT NULL, `date` datetime NOT NULL, PRIMARY KEY (`id`) USING BTREE) ENGINE = MyISAM AUTO_INCREMENT = 1 CHARACTER SET = utf8 COLLATE = utf8_general_ci ROW_FORMAT = Compact;"
                SqlObj.ExecuteSQL(sql3, False)
                If SqlObj.SQL_Status.Length < 5 Then
                    DB_VER = 178
                    UpdDBver(DB_VER, SqlObj)
                    CheckDBVer = False
                Else
                    MyParams.MySLQ_Update_Errors.AppendLine(NewLineConst & Strings(1199) & " " & sql3 & NewLineConst & Strings(1200) & " " & SqlObj.SQL_Status)
                    Exit Sub
                End If
            ElseIf DB_VER = 178 Then
                ' operations_qiwi is created again here, after the 146 step already made it. No
                ' status is read, so an error from the existing table is ignored, operations_osmp
                ' is still created, and the version moves to 179 in any case.
                Dim sql3 As String = "CREATE TABLE `operations_qiwi` (`id` int(11) NOT NULL AUTO_INCREMENT, `contract` varchar(100) NOT NULL, `sum` varchar(10) NOT NULL, `operation_id` varchar(255) NOT NULL, `date` datetime NOT NULL, PRIMARY KEY (`id`)) ENGINE=MyISAM DEFAULT CHARSET=utf8;"
                SqlObj.ExecuteSQL(sql3, False)
                sql3 = "CREATE TABLE `operations_osmp` (`id` int(11) NOT NULL AUTO_INCREMENT, `contract` varchar(100) NOT NULL, `sum` varchar(10) NOT NULL, `operation_id` varchar(255) NOT NULL, `date` datetime NOT NULL, PRIMARY KEY (`id`)) ENGINE=MyISAM DEFAULT CHARSET=utf8;"
                SqlObj.ExecuteSQL(sql3, False)
                DB_VER = 179
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
            ElseIf DB_VER = 179 Then
                ' SHOW TABLES returns one row per table with the name in its first column, and the
                ' loop walks every row by index.
                Dim tns As List(Of Object()) = SqlObj.ReadSQLQuery("SHOW TABLES", False)
                If Not IsNothing(tns) Then
                    For tni As Int32 = 0 To tns.Count - 1
                        If tns(0).ToString.Length > 0 Then
                            ' Matching is by substring, so any table whose name contains trafflow2
                            ' anywhere, including ones with text before or after it, gets the
                            ' column check.
                            If tns(tni)(0).ToString.Contains("trafflow2") Then
                                ' SHOW CREATE TABLE yields a row whose second column, index 1, is
                                ' the full CREATE TABLE text searched below.
                                Dim crt As String = SqlObj.ReadSQLQuery("SHOW CREATE TABLE `" & tns(tni)(0) & "`", False)(0)(1)
                                ' A Nothing definition skips the table without trying the ALTER.
                                If Not IsNothing(crt) Then
                                    ' The definition is searched, case-insensitively, for the
                                    ' quoted column name `host`; if present, the ALTER is skipped.
                                    If Not crt.ToLower.Contains("`host`") Then
                                        Try
                                            ' The new column goes after acc_index. Any exception
                                            ' from this ALTER is swallowed, so one table that
                                            ' cannot take the column does not stop the loop or the
                                            ' step.
                                            SqlObj.ExecuteSQL("ALTER TABLE `" & tns(tni)(0) & "` ADD COLUMN `host` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `acc_index`;", False)
                                        Catch ex As Exception
                                        End Try
                                    End If
                                End If
                            End If
                        End If
                    Next
                End If

                ' A second SQL object is opened with its own set of constructor flags, and the
                ' same trafflow2 check is repeated on whatever database it reaches. Everything in
                ' this part sits in a Try whose Catch is empty, so a failed connection or query
                ' here never stops the run or keeps the version from moving to 180.
                Dim sql2 As New SQL("", False, False, False, True, False, True, False, True, False, 0)
                Try
                    ' Nothing is read through the second object unless isConnected reports a
                    ' connection.
                    If sql2.isConnected Then
                        Dim tns2 As List(Of Object()) = sql2.ReadSQLQuery("SHOW TABLES", False)
                        If Not IsNothing(tns2) Then
                            For tni As Int32 = 0 To tns2.Count - 1
                                If tns2(0).ToString.Length > 0 Then
                                    If tns2(tni)(0).ToString.Contains("trafflow2") Then
                                        ' This scan mirrors the first one exactly, with every
                                        ' query going through sql2 instead of SqlObj.
                                        Dim crt As String = sql2.ReadSQLQuery("SHOW CREATE TABLE `" & tns2(tni)(0) & "`", False)(0)(1)
                                        If Not IsNothing(crt) Then
                                            If Not crt.ToLower.Contains("`host`") Then
                                                Try
                                                    sql2.ExecuteSQL("ALTER TABLE `" & tns2(tni)(0) & "` ADD COLUMN `host` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL AFTER `acc_index`;", False)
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

                ' The version moves on whatever the two scans found or failed to do, so tables
                ' missed here are not revisited by this method.
                DB_VER = 180
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
            ElseIf DB_VER = 180 Then
                ' Deletes users_list rows whose billing value is under 99 bytes, since MySQL
                ' LENGTH counts bytes rather than characters. A 98-byte value is removed and a
                ' 99-byte one is kept, and multi-byte utf8 characters count more than once. Rows
                ' with NULL billing stay, because LENGTH of NULL is NULL and the comparison is not
                ' true.
                Dim sql3 As String = "delete from `users_list` where LENGTH(`billing`) < 99;"
                SqlObj.ExecuteSQL(sql3, False)
                DB_VER = 181
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
            ElseIf DB_VER = 181 Then
                ' contacts has no key, so inserting the same name and value twice would store two
                ' identical rows.
                Dim sql3 As String = "CREATE TABLE `contacts` (`contact_name` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `contact_value` varchar(4096) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL) ENGINE=MyISAM;"
                SqlObj.ExecuteSQL(sql3, False)
                ' The settings contacts are copied in only when the CREATE succeeded, so a call
                ' that finds the table already present does not insert them a second time.
                If SqlObj.SQL_Status.Length < 5 Then
                    For n As Int32 = 0 To MyParams.Contacts.Count - 1
                        Dim ctct As Settings.ContactsInfo = MyParams.Contacts(n)
                        ' A Nothing name or value becomes an empty string through If, and
                        ' MySqlHelper.EscapeString escapes quotes and other special characters
                        ' before the values go inside the quoted literals. Each INSERT is handed
                        ' to AddToSQLStack rather than being run through SqlObj.
                        AddToSQLStack("INSERT INTO `contacts` VALUES ('" & MySqlHelper.EscapeString(If(ctct.ContactName, "")) & "', '" & MySqlHelper.EscapeString(If(ctct.ContactValue, "")) & "')", False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
                    Next
                End If
                ' The version moves to 182 whether or not contacts was created.
                DB_VER = 182
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
            ElseIf DB_VER = 182 Then
                ' The status of this ALTER is not read, so the version advances even if
                ' availablefrom could not be added.
                Dim sql3 As String = "ALTER TABLE `cashiers` ADD COLUMN `availablefrom` text CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL AFTER `personal_params`;"
                SqlObj.ExecuteSQL(sql3, False)
                DB_VER = 183
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
            ElseIf DB_VER = 183 Then
                DB_VER = 184
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
            ElseIf DB_VER = 184 Then
                ' From here on, most steps run their statements without reading SQL_Status. A
                ' failing statement, such as a CREATE on a table that already exists, does not
                ' stop the version from advancing.
                Dim sql3 As String = "CREATE TABLE `operations_easypayam` (`id`  int(11) NOT NULL AUTO_INCREMENT, `contract` varchar(255) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `sum` float(255, 0) NOT NULL, `transaction_id` int(11) NOT NULL, `date` datetime NOT NULL, PRIMARY KEY (`id`)) ENGINE=MyISAM DEFAULT CHARACTER SET=utf8 COLLATE=utf8_general_ci AUTO_INCREMENT=1 CHECKSUM=0 ROW_FORMAT=Compact DELAY_KEY_WRITE=0;"
                SqlObj.ExecuteSQL(sql3, False)
                DB_VER = 185
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
            ElseIf DB_VER = 185 Then
                ' sum is decimal(18,2), which keeps exactly two fractional digits, so an amount of
                ' 12.345 is stored as 12.35. actiondate falls back to a fixed datetime default
                ' when it is not given.
                Dim sql3 As String = "CREATE TABLE `operations_kasservice` (`id` int(11) NOT NULL AUTO_INCREMENT, `sum` decimal(18,2) NULL DEFAULT 0.00, `operation_id` varchar(64) CHARACTER SET utf8 COLLATE utf8_general_ci NULL DEFAULT '', `status` text CHARACTER SET utf8 COLLATE utf8_general_ci NULL, `actiondate` datetime NULL DEFAULT '2000-01-01 00:00:00', PRIMARY KEY (`id`)) ENGINE=MyISAM DEFAULT CHARACTER SET=utf8 COLLATE=utf8_general_ci;"
                SqlObj.ExecuteSQL(sql3, False)
                DB_VER = 186
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
            ElseIf DB_VER = 186 Then
                Dim sql3 As String = "CREATE TABLE `omegatv_channels` (`channel_name` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `channel_image` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `subscription_id` smallint(5) UNSIGNED NOT NULL ) ENGINE=MyISAM DEFAULT CHARACTER SET=utf8 COLLATE=utf8_general_ci;"
                SqlObj.ExecuteSQL(sql3, False)
                sql3 = "CREATE TABLE `omegatv_subscriptions` (`subscription_name` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `subscription_id` smallint(5) UNSIGNED NOT NULL) ENGINE=MyISAM DEFAULT CHARACTER SET=utf8 COLLATE=utf8_general_ci;"
                SqlObj.ExecuteSQL(sql3, False)
                DB_VER = 187
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
            ElseIf DB_VER = 187 Then
                Dim sql3 As String = "CREATE TABLE `tv24h_channels` (`channel_name` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `channel_image` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `subscription_id` smallint(5) UNSIGNED NOT NULL ) ENGINE=MyISAM DEFAULT CHARACTER SET=utf8 COLLATE=utf8_general_ci;"
                SqlObj.ExecuteSQL(sql3, False)
                sql3 = "CREATE TABLE `tv24h_subscriptions` (`subscription_name` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `subscription_id` smallint(5) UNSIGNED NOT NULL) ENGINE=MyISAM DEFAULT CHARACTER SET=utf8 COLLATE=utf8_general_ci;"
                SqlObj.ExecuteSQL(sql3, False)
                DB_VER = 188
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
            ElseIf DB_VER = 188 Then
                ' refresh_db uses the MEMORY engine, so its rows live only in server memory and
                ' are gone after a MySQL restart, while the table definition stays.
                Dim sql3 As String = "CREATE TABLE `refresh_db` (`do_refresh` smallint(1) NOT NULL) ENGINE=MEMORY;"
                SqlObj.ExecuteSQL(sql3, False)
                DB_VER = 189
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
            ElseIf DB_VER = 189 Then
                ' The vbTab characters are only whitespace inside the column list and do not
                ' change the table definition.
                Dim sql3 As String = "CREATE TABLE IF NOT EXISTS `operations_yandexkassa` (`id` int(11) NOT NULL AUTO_INCREMENT, `shortguid` bigint(20) NOT NULL DEFAULT 0, `sum` decimal(18,2) DEFAULT 0.00," & vbTab & "`operation_id` varchar(64) DEFAULT '', " & vbTab & "`status` text DEFAULT NULL, `actiondate` datetime DEFAULT '2000-01-01 00:00:00', PRIMARY KEY (`id`)) ENGINE=MyISAM DEFAULT CHARSET=utf8 AUTO_INCREMENT=1;"
                SqlObj.ExecuteSQL(sql3, False)
                DB_VER = 190
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
            ElseIf DB_VER = 190 Then
                Dim sql3 As String = "CREATE TABLE IF NOT EXISTS `operations_sberbank` (`id` int(11) NOT NULL AUTO_INCREMENT, `shortguid` bigint(20) NOT NULL DEFAULT 0, `sum` decimal(18,2) NULL DEFAULT 0.00, `operation_id` varchar(64) CHARACTER SET utf8 COLLATE utf8_general_ci NULL DEFAULT '', `status` text CHARACTER SET utf8 COLLATE utf8_general_ci NULL, `actiondate`  datetime NULL DEFAULT '2000-01-01 00:00:00', PRIMARY KEY (`id`)) ENGINE=MyISAM DEFAULT CHARACTER SET=utf8 COLLATE=utf8_general_ci;"
                SqlObj.ExecuteSQL(sql3, False)
                DB_VER = 191
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
            ElseIf DB_VER = 191 Then
                ' The primary key spans cashier and session_id, so one cashier can hold several
                ' sessions while the same pair cannot be inserted twice.
                Dim sql3 As String = "CREATE TABLE IF NOT EXISTS `online_cashiers` (`cashier` bigint(18) NOT NULL , `session_id` varchar(255) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `ip` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `uptime` int(11) NOT NULL, `last_activity` int(11) NOT NULL, `infinite` tinyint(1) NOT NULL, PRIMARY KEY (`cashier`, `session_id`)) ENGINE=MyISAM DEFAULT CHARACTER SET=utf8 COLLATE=utf8_general_ci CHECKSUM=0 ROW_FORMAT=DYNAMIC DELAY_KEY_WRITE=0;"
                SqlObj.ExecuteSQL(sql3, False)
                DB_VER = 192
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
            ElseIf DB_VER = 192 Then
                ' UpdTickets runs on the same SqlObj. If it throws, the outer Catch ends the run
                ' before the version moves to 193, so the next call repeats it.
                Dim f As New UpdateDBWorker
                f.UpdTickets(SqlObj)
                DB_VER = 193
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
            ElseIf DB_VER = 193 Then
                ' refresh_system_db starts as a MEMORY table with a smallint do_refresh column.
                ' The steps at 198, 202 and 205 widen that column to bigint, make it the primary
                ' key and add initiator.
                Dim sql3 As String = "CREATE TABLE IF NOT EXISTS `refresh_system_db` (`do_refresh` SMALLINT(1) NOT NULL) ENGINE = MEMORY CHARACTER SET = utf8 COLLATE = utf8_general_ci ROW_FORMAT = Fixed;"
                SqlObj.ExecuteSQL(sql3, False)
                ' system_objects is keyed by a supplied id. The steps at 204 and 210 add
                ' object_name and quick_info to it.
                sql3 = "CREATE TABLE  IF NOT EXISTS `system_objects` (`id` bigint(18) UNSIGNED NOT NULL, `object_type` SMALLINT(1) NOT NULL, `object_data` text(65536) NOT NULL, PRIMARY KEY (`id`) USING BTREE) ENGINE = MyISAM CHARACTER SET = utf8 COLLATE = utf8_general_ci ROW_FORMAT = Dynamic;"
                SqlObj.ExecuteSQL(sql3, False)
                DB_VER = 194
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
            ElseIf DB_VER = 194 Then
                Dim sql3 As String = "CREATE TABLE IF NOT EXISTS `custom_menu` (`menu_id` smallint(0) NOT NULL, `menu_name` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `menu_value` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `in_new_window` tinyint(1) NOT NULL, `in_interface` tinyint(1) NOT NULL) ENGINE = MyISAM;"
                SqlObj.ExecuteSQL(sql3, False)
                DB_VER = 195
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
            ElseIf DB_VER = 195 Then
                ' user_login is the primary key, so last_users holds at most one row per login.
                Dim sql3 As String = "CREATE TABLE IF NOT EXISTS `last_users` (`user_login` varchar(255) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `shortguid` bigint(18) NOT NULL, `creator_id` bigint(18) NOT NULL, `actiontime` bigint(20) NULL, PRIMARY KEY (`user_login`)) ENGINE = MyISAM CHARACTER SET = utf8 COLLATE = utf8_general_ci ROW_FORMAT = Dynamic;"
                SqlObj.ExecuteSQL(sql3, False)
                DB_VER = 196
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
            ElseIf DB_VER = 196 Then
                ' The MODIFY restates id with the same unsigned bigint(18) NOT NULL definition it
                ' was created with and moves it to the first position.
                Dim sql3 As String = "ALTER TABLE `system_objects` MODIFY COLUMN `id` bigint(18) UNSIGNED NOT NULL FIRST;"
                SqlObj.ExecuteSQL(sql3, False)
                DB_VER = 197
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
            ElseIf DB_VER = 197 Then
                ' operations_kaspi copies the operations_qiwi layout, including the amount stored
                ' as varchar(10).
                Dim sql3 As String = "CREATE TABLE `operations_kaspi` (`id` int(11) NOT NULL AUTO_INCREMENT, `contract` varchar(100) NOT NULL, `sum` varchar(10) NOT NULL, `operation_id` varchar(255) NOT NULL, `date` datetime NOT NULL, PRIMARY KEY (`id`)) ENGINE=MyISAM DEFAULT CHARSET=utf8;"
                SqlObj.ExecuteSQL(sql3, False)
                DB_VER = 198
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
            ElseIf DB_VER = 198 Then
                Dim sql3 As String = "ALTER TABLE `refresh_system_db` MODIFY COLUMN `do_refresh` bigint(18) NOT NULL FIRST;"
                SqlObj.ExecuteSQL(sql3, False)
                DB_VER = 199
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
            ElseIf DB_VER = 199 Then
                DB_VER = 200
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
            ElseIf DB_VER = 200 Then
                ' In utf8, at up to 3 bytes per character, value1, value2 and value3 can take
                ' 3072, 45000 and 3072 bytes, 51144 in total. That total counts toward MySQL's
                ' 65535-byte row size limit together with the other columns of actions.
                Dim sql3 As String = "ALTER TABLE `actions` MODIFY COLUMN `value1` varchar(1024) CHARACTER SET utf8 COLLATE utf8_general_ci NULL DEFAULT NULL AFTER `actiontext`, MODIFY COLUMN `value2` varchar(15000) CHARACTER SET utf8 COLLATE utf8_general_ci NULL DEFAULT NULL AFTER `value1`, MODIFY COLUMN `value3` varchar(1024) CHARACTER SET utf8 COLLATE utf8_general_ci NULL DEFAULT NULL AFTER `value2`;"
                SqlObj.ExecuteSQL(sql3, False)
                DB_VER = 201
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
            ElseIf DB_VER = 201 Then
                ' Each subscription_id goes from smallint(5) unsigned, which tops out at 65535, to
                ' int(10) unsigned, which reaches 4294967295, on the channels and subscriptions
                ' tables for smotreshka, omegatv and tv24h. The six ALTERs run one after another
                ' with no status check, so a missing table does not stop the rest.
                Dim sql3 As String = "ALTER TABLE `smotreshka_channels` MODIFY COLUMN `subscription_id` int(10) UNSIGNED NOT NULL AFTER `channel_image`;"
                SqlObj.ExecuteSQL(sql3, False)
                sql3 = "ALTER TABLE `smotreshka_subscriptions` MODIFY COLUMN `subscription_id` int(10) UNSIGNED NOT NULL AFTER `subscription_name`;"
                SqlObj.ExecuteSQL(sql3, False)
                sql3 = "ALTER TABLE `omegatv_channels` MODIFY COLUMN `subscription_id` int(10) UNSIGNED NOT NULL AFTER `channel_image`;"
                SqlObj.ExecuteSQL(sql3, False)
                sql3 = "ALTER TABLE `omegatv_subscriptions` MODIFY COLUMN `subscription_id` int(10) UNSIGNED NOT NULL AFTER `subscription_name`;"
                SqlObj.ExecuteSQL(sql3, False)
                sql3 = "ALTER TABLE `tv24h_channels` MODIFY COLUMN `subscription_id` int(10) UNSIGNED NOT NULL AFTER `channel_image`;"
                SqlObj.ExecuteSQL(sql3, False)
                sql3 = "ALTER TABLE `tv24h_subscriptions` MODIFY COLUMN `subscription_id` int(10) UNSIGNED NOT NULL AFTER `subscription_name`;"
                SqlObj.ExecuteSQL(sql3, False)
                DB_VER = 202
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
            ElseIf DB_VER = 202 Then
                ' Adding a primary key on do_refresh fails if the table already holds duplicate
                ' values. The status is not read, so the version moves to 203 either way.
                Dim sql3 As String = "ALTER TABLE `refresh_system_db` ADD PRIMARY KEY (`do_refresh`);"
                SqlObj.ExecuteSQL(sql3, False)
                DB_VER = 203
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
            ElseIf DB_VER = 203 Then
                ' reserving_can_set_date is NOT NULL with no default, so existing tariffs get 0.
                Dim sql3 As String = "ALTER TABLE `tarifs` ADD COLUMN `reserving_can_set_date` int(1) NOT NULL AFTER `display_index`;"
                SqlObj.ExecuteSQL(sql3, False)
                DB_VER = 204
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
            ElseIf DB_VER = 204 Then
                Dim sql3 As String = "ALTER TABLE `system_objects` ADD COLUMN `object_name` tinytext NOT NULL AFTER `id`;"
                SqlObj.ExecuteSQL(sql3, False)
                DB_VER = 205
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
            ElseIf DB_VER = 205 Then
                Dim sql3 As String = "ALTER TABLE `refresh_system_db` ADD COLUMN `initiator` bigint(18) NOT NULL AFTER `do_refresh`;"
                SqlObj.ExecuteSQL(sql3, False)
                DB_VER = 206
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
            ElseIf DB_VER = 206 Then
                ' shortguid is the primary key, so last_tel_check keeps one timestamp per
                ' shortguid.
                Dim sql3 As String = "CREATE TABLE IF NOT EXISTS `last_tel_check` (`shortguid` bigint(18) UNSIGNED NOT NULL, `timeval` bigint(18) UNSIGNED NOT NULL, PRIMARY KEY (`shortguid`)) ENGINE = MyISAM;"
                SqlObj.ExecuteSQL(sql3, False)
                DB_VER = 207
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
            ElseIf DB_VER = 207 Then
                ' float(18, 2) rounds stored values to two decimal places, but as a floating-point
                ' type it does not keep them exact the way decimal does.
                Dim sql3 As String = "ALTER TABLE `tarifs` ADD COLUMN `reserving_cost2` float(18, 2) NOT NULL AFTER `reserving_can_set_date`;"
                SqlObj.ExecuteSQL(sql3, False)
                DB_VER = 208
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
            ElseIf DB_VER = 208 Then
                ' toponyms rows get an AUTO_INCREMENT id, and type is nullable.
                Dim sql3 As String = "CREATE TABLE `toponyms` (`id` int(10) UNSIGNED NOT NULL AUTO_INCREMENT, `name` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `type` smallint(255) NULL, PRIMARY KEY (`id`)) ENGINE = MyISAM CHARACTER SET = utf8 COLLATE = utf8_general_ci;"
                SqlObj.ExecuteSQL(sql3, False)
                DB_VER = 209
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
            ElseIf DB_VER = 209 Then
                ' parent is NOT NULL with no default, so existing toponyms rows get 0.
                Dim sql3 As String = "ALTER TABLE `toponyms` ADD COLUMN `parent` int(10) UNSIGNED NOT NULL AFTER `type`;"
                SqlObj.ExecuteSQL(sql3, False)
                DB_VER = 210
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
            ElseIf DB_VER = 210 Then
                Dim sql3 As String = "ALTER TABLE `system_objects` ADD COLUMN `quick_info` mediumtext NOT NULL AFTER `object_data`;"
                SqlObj.ExecuteSQL(sql3, False)
                ' quick_info is added before UpdateToponyms_ runs. If UpdateToponyms_ throws, the
                ' outer Catch ends the run with the version still at 210.
                UpdateToponyms_()
                DB_VER = 211
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
            ElseIf DB_VER = 211 Then
                ' Version 211 only advances the stored number.
                DB_VER = 212
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
            ElseIf DB_VER = 212 Then
                ' stock is created here with its full column set, including create_date, creator,
                ' linked_to, balance and base_balance. The 215 and 216 steps then try to add those
                ' columns again.
                Dim sql3 As String = "CREATE TABLE IF NOT EXISTS `stock` (`id` bigint(20) UNSIGNED NOT NULL AUTO_INCREMENT, `parent` bigint(20) UNSIGNED NOT NULL, `creator` bigint(20) UNSIGNED NOT NULL, `data` varchar(8192) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `create_date` int(10) UNSIGNED NOT NULL, `linked_to` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `balance` float(20, 5) NOT NULL, `base_balance` float(20, 5) NOT NULL, PRIMARY KEY (`id`)) ENGINE = MyISAM CHARACTER SET = utf8 COLLATE = utf8_general_ci;"
                SqlObj.ExecuteSQL(sql3, False)
                DB_VER = 213
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
            ElseIf DB_VER = 213 Then
                Dim sql3 As String = "CREATE TABLE IF NOT EXISTS  `operations_ckassa` (`id` int(11) NOT NULL AUTO_INCREMENT, `contract` varchar(100) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `sum` varchar(10) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `operation_id` varchar(255) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `date` datetime NOT NULL, PRIMARY KEY (`id`)) ENGINE=MyISAM DEFAULT CHARSET=utf8;"
                SqlObj.ExecuteSQL(sql3, False)
                DB_VER = 214
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
            ElseIf DB_VER = 214 Then
                Dim sqlarr() As String = {"CREATE TABLE `fields` (`id` bigint(18) UNSIGNED NOT NULL, `field_name` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `field_type` smallint(2) UNSIGNED NOT NULL, `data_array` text CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, PRIMARY KEY (`id`) USING BTREE) ENGINE = MyISAM CHARACTER SET = utf8 COLLATE = utf8_general_ci ROW_FORMAT = Dynamic;",
                                          "CREATE TABLE `stock_types` (`id` bigint(18) UNSIGNED NOT NULL, `name` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `comment` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `fields` text CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, PRIMARY KEY (`id`) USING BTREE) ENGINE = MyISAM CHARACTER SET = utf8 COLLATE = utf8_general_ci ROW_FORMAT = Dynamic;"}
                ' Both CREATE TABLE statements run in order with no status check.
                For Each q In sqlarr
                    SqlObj.ExecuteSQL(q, False)
                Next
                DB_VER = 215
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
            ElseIf DB_VER = 215 Then
                Dim sql3 As String = "ALTER TABLE `fields` ADD COLUMN `main` tinyint(1) NOT NULL AFTER `data_array`;"
                SqlObj.ExecuteSQL(sql3, False)
                sql3 = "ALTER TABLE `fields` ADD COLUMN `pos` int(5) NOT NULL AFTER `main`;"
                SqlObj.ExecuteSQL(sql3, False)
                ' On a stock table that already has create_date, creator and linked_to from the
                ' 212 step, this ALTER fails on the duplicate column, and because no status is
                ' read the step still advances. The same holds for balance and base_balance at
                ' 216.
                sql3 = "ALTER TABLE `stock` ADD COLUMN `create_date` int(10) UNSIGNED NOT NULL AFTER `data`, ADD COLUMN `creator` bigint(20) UNSIGNED NOT NULL AFTER `create_date`, ADD COLUMN `linked_to` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL AFTER `creator`;"
                SqlObj.ExecuteSQL(sql3, False)
                DB_VER = 216
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
            ElseIf DB_VER = 216 Then
                Dim sql3 As String = "ALTER TABLE `stock_types` ADD COLUMN `pos` int(5) NOT NULL AFTER `fields`;"
                SqlObj.ExecuteSQL(sql3, False)
                sql3 = "ALTER TABLE `stock_types` ADD COLUMN `countable` tinyint(1) NOT NULL AFTER `pos`;"
                SqlObj.ExecuteSQL(sql3, False)
                sql3 = "ALTER TABLE `stock_types` ADD COLUMN `measure` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL AFTER `countable`;"
                SqlObj.ExecuteSQL(sql3, False)
                sql3 = "ALTER TABLE `stock` ADD COLUMN `balance` float(20, 5) NOT NULL AFTER `linked_to`;"
                SqlObj.ExecuteSQL(sql3, False)
                sql3 = "ALTER TABLE `stock_types` ADD COLUMN `icon` longblob NOT NULL AFTER `measure`;"
                SqlObj.ExecuteSQL(sql3, False)
                sql3 = "ALTER TABLE `stock` ADD COLUMN `base_balance` float(20, 5) NOT NULL AFTER `balance`;"
                SqlObj.ExecuteSQL(sql3, False)
                DB_VER = 217
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
            ElseIf DB_VER = 217 Then
                ' IF NOT EXISTS makes this a no-op where stock already exists, and creates it with
                ' the full layout where it does not.
                Dim sql3 As String = "CREATE TABLE IF NOT EXISTS `stock` (`id` bigint(20) UNSIGNED NOT NULL AUTO_INCREMENT, `parent` bigint(20) UNSIGNED NOT NULL, `creator` bigint(20) UNSIGNED NOT NULL, `data` varchar(8192) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `create_date` int(10) UNSIGNED NOT NULL, `linked_to` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `balance` float(20, 5) NOT NULL, `base_balance` float(20, 5) NOT NULL, PRIMARY KEY (`id`)) ENGINE = MyISAM CHARACTER SET = utf8 COLLATE = utf8_general_ci;"
                SqlObj.ExecuteSQL(sql3, False)
                DB_VER = 218
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
            ElseIf DB_VER = 218 Then
                ' linked_to grows from tinytext, at most 255 bytes, to mediumtext, at most
                ' 16,777,215 bytes.
                Dim sql3 As String = "ALTER TABLE `stock` MODIFY COLUMN `linked_to` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL AFTER `create_date`;"
                SqlObj.ExecuteSQL(sql3, False)
                DB_VER = 219
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
            ElseIf DB_VER = 219 Then
                Dim sql3 As String = "CREATE TABLE `operations_gosbanklnr` (`id` int(11) NOT NULL AUTO_INCREMENT, `sum` decimal(18, 2) NULL DEFAULT 0.00, `operation_id` varchar(64) CHARACTER SET utf8 COLLATE utf8_general_ci NULL DEFAULT '', `status` text CHARACTER SET utf8 COLLATE utf8_general_ci NULL, `actiondate` datetime NULL DEFAULT '2000-01-01 00:00:00', PRIMARY KEY (`id`) USING BTREE) ENGINE = MyISAM AUTO_INCREMENT = 1 CHARACTER SET = utf8 COLLATE = utf8_general_ci ROW_FORMAT = Dynamic;"
                SqlObj.ExecuteSQL(sql3, False)
                DB_VER = 220
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
            ElseIf DB_VER = 220 Then
                ' operations_osmp_sbrf repeats the operations_osmp layout under its own name, and
                ' IF NOT EXISTS leaves an existing one untouched.
                Dim sql3 As String = "CREATE TABLE IF NOT EXISTS `operations_osmp_sbrf` (`id` int(11) NOT NULL AUTO_INCREMENT, `contract` varchar(100) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `sum` varchar(10) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `operation_id` varchar(255) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `date` datetime NOT NULL, PRIMARY KEY (`id`)) ENGINE=MyISAM DEFAULT CHARSET=utf8;"
                SqlObj.ExecuteSQL(sql3, False)
                DB_VER = 221
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
            ElseIf DB_VER = 221 Then
                ' payment_params is keyed by a supplied id with no AUTO_INCREMENT. After this step
                ' the stored version is 222, which no block matches.
                Dim sql3 As String = "CREATE TABLE IF NOT EXISTS `payment_params` (`id` bigint(0) UNSIGNED NOT NULL, `name` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, `type` tinyint(255) NOT NULL, `params` text CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, PRIMARY KEY (`id`)) ENGINE = MyISAM CHARACTER SET = utf8 COLLATE = utf8_general_ci;"
                SqlObj.ExecuteSQL(sql3, False)
                DB_VER = 222
                UpdDBver(DB_VER, SqlObj)
                CheckDBVer = False
            Else
                ' Reached at 222 after the last step, and also for any starting version that no
                ' block matches, such as one below 146 or above 221. Apart from the failure
                ' returns, this is the loop's only way out.
                Exit Sub
            End If
            ' Every chain branch that did not return ends here and jumps back to Upd, so the chain
            ' runs one step per pass until the Else is reached.
            GoTo Upd
        Catch ex As Exception
            MyParams.MySLQ_Update_Errors.AppendLine(NewLineConst & ex.Message)
        End Try
    End Sub

End Class
End Namespace
