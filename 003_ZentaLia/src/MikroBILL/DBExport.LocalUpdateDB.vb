' Brings the billing database schema up to LastDBverNumber and then refreshes some stored
' settings, all through the SQL object passed in. LocalUpdateDB reads the stored DB_VER from
' workparams and enters a loop that applies one numbered migration per pass. Each ElseIf branch
' matches exactly one version, runs its DDL or data statements, and records the next number with
' UpdDBver. Versions below 222 are handed to OldUpd, and the call ends there. After migration, a
' pending UpdatedDB flag triggers a cashier parameter reset and a CreateDB call, and each
' NeedUpdate flag checked here rewrites one '[main]' row of payment_params. The shared CheckDBVer
' flag gates the whole routine and is cleared once the version block has been handled.
Imports System.Text

Namespace ZentaLia
Partial Class DBExport

    ''' <summary>
    ''' Runs only while CheckDBVer is True and the connection is up. Every exception not caught by
    ''' an inner Try ends in the outer Catch and is logged; this includes one from reading the
    ''' version or running a migration statement. If CheckDBVer was not yet cleared, it stays True,
    ''' so the next call starts again from the version stored in workparams. Migrations are applied
    ''' in ascending order in one call until curDBver reaches LastDBverNumber, except that the
    ''' pre-222 path returns after OldUpd.
    ''' </summary>
    Public Sub LocalUpdateDB(SqlObj As SQL)
        Try
            ' This test comes before everything else, so once the version work has run and
            ' CheckDBVer is False, no later section executes in this call. That includes the
            ' payment_params refresh at the end, so its NeedUpdate flags stay set until CheckDBVer
            ' is True again.
            If CheckDBVer = False Then Exit Sub

            ' Stamped before the connection test, so LastDBactivity moves forward even when the
            ' call then leaves because the connection is down.
            LastDBactivity = Now

            ' With no connection nothing below can run, and CheckDBVer is left unchanged, so a
            ' later call tries again.
            If SqlObj.isConnected = False Then Exit Sub

            ' SELECT * relies on the column order of workparams: index 0 is param_name and index 1
            ' is param_value, the layout the table is rebuilt with at step 305. A Nothing result
            ' skips the whole version block and also leaves CheckDBVer True, because the reset at
            ' the end of that block is never reached.
            Dim DBV As List(Of Object()) = SqlObj.ReadSQLQuery("SELECT * FROM workparams WHERE param_name='DB_VER'", False)
            ' 144 is only a starting value. It is overwritten from the stored row whenever one
            ' exists, and when no row exists the database is not migrated at all but stamped with
            ' LastDBverNumber.
            Dim curDBver As Integer = 144

            If IsNothing(DBV) = False Then
                ' A table without a DB_VER row is treated as already current: the Else branch
                ' below inserts LastDBverNumber instead of running any migration.
                If DBV.Count > 0 Then
                    ' CInt turns the stored text into a number, for example '251' into 251. A
                    ' non-numeric value throws, and the outer Catch logs it before any migration
                    ' runs.
                    curDBver = CInt(DBV(0)(1))
                    DBV.Clear()
                    ' Each pass runs exactly one branch, and every branch except the pre-222 one
                    ' raises curDBver by one. A database at 300 with LastDBverNumber 303 therefore
                    ' runs steps 300, 301 and 302 in one call and stops when curDBver equals 303.
                    Do While curDBver < LastDBverNumber
                        ' Refreshed on every pass, so during a long migration the activity time
                        ' follows each step rather than only the entry to the method.
                        LastDBactivity = Now

                        ' The update error buffer and its shown flag are reset before each step,
                        ' so whatever is gathered there afterwards belongs to the current step
                        ' only.
                        MyParams.MySLQ_Update_Errors.Length = 0
                        MyParams.MySLQ_Update_Errors_Showned = False

                        ' Databases older than 222 go through OldUpd with the current number, and
                        ' the method returns at once. The table check and the payment_params
                        ' refresh below are skipped in this call, and CheckDBVer stays True, so
                        ' the next call reads DB_VER again and carries on.
                        If curDBver < 222 Then
                            OldUpd(SqlObj, curDBver)
                            Exit Sub
                        ElseIf curDBver = 222 Then
                            ' Branches 222 to 247 and 284 to 295 run their statements first and
                            ' only then store the raised number with UpdDBver. Branches 248 to 283
                            ' and from 296 on store the number first and then run the statements.
                            ' With store-first, a step whose statements did not take effect is not
                            ' attempted again, because the next read of DB_VER already shows the
                            ' later number.
                            Dim sSQL2 As String = "CREATE TABLE IF NOT EXISTS  `operations_kassa24` (" &
                        "`id` int(11) NOT NULL AUTO_INCREMENT, " &
                        "`contract` varchar(100) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, " &
                        "`sum` varchar(10) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, " &
                        "`operation_id` varchar(255) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, " &
                        "`date` datetime NOT NULL, " &
                        "PRIMARY KEY (`id`)" &
                        ") ENGINE=MyISAM DEFAULT CHARSET=utf8;"
                            ' ExecuteSQL is called with False as its second argument throughout
                            ' this method, and its return value is never inspected. Only an
                            ' exception would stop the version from being raised after it.
                            SqlObj.ExecuteSQL(sSQL2, False)
                            ' Steps up to 242 assign the next number literally; from 243 on the
                            ' branches use curDBver += 1, which has the same effect.
                            curDBver = 223

                            ' UpdDBver receives the new number, so the stored DB_VER follows each
                            ' step; a restart after this point resumes at 223.
                            UpdDBver(curDBver, SqlObj)
                            ' CheckDBVer is cleared in every branch and again after the loop.
                            ' Clearing it here does not end the loop, which is governed only by
                            ' curDBver against LastDBverNumber.
                            CheckDBVer = False
                        ElseIf curDBver = 223 Then
                            ' Adds reserved as a tinyint with default 0; step 245 later redefines
                            ' the same column as float(20, 5).
                            Dim sSQL1 As String = "ALTER TABLE `stock` " &
                "ADD COLUMN `reserved` tinyint(1) NOT NULL DEFAULT 0 AFTER `base_balance`;"
                            SqlObj.ExecuteSQL(sSQL1, False)
                            curDBver = 224

                            UpdDBver(curDBver, SqlObj)
                            CheckDBVer = False
                        ElseIf curDBver = 224 Then
                            ' operations_prodamus is created here without a primary key. Step 226
                            ' adds an auto-increment id as its first column and key, and step 227
                            ' adds status after prodamus_id.
                            Dim sSQL2 As String = "CREATE TABLE IF NOT EXISTS `operations_prodamus` (" &
                "`shortguid` bigint(18) NOT NULL, " &
                "`user_name` varchar(255) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, " &
                "`amount` float(10, 2) NULL, " &
                "`data_init` datetime NULL, " &
                "`prodamus_id` bigint(18) NOT NULL" &
                ") ENGINE = MyISAM CHARACTER SET = utf8 COLLATE = utf8_general_ci;"
                            SqlObj.ExecuteSQL(sSQL2, False)
                            curDBver = 225

                            UpdDBver(curDBver, SqlObj)
                            CheckDBVer = False
                        ElseIf curDBver = 225 Then
                            ' Unlike most CREATE statements in this method, this one has no IF NOT
                            ' EXISTS, so it expects speedtest to be absent at this version.
                            Dim sSQL2 As String = "CREATE TABLE `speedtest` (" &
                "`id` bigint(18) NOT NULL AUTO_INCREMENT, " &
                "`time` int(10) UNSIGNED NOT NULL, " &
                "`guid` bigint(18) NOT NULL, " &
                "`ip` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, " &
                "`spdlim` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, " &
                "`json` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, " &
                "PRIMARY KEY (`id`) USING BTREE" &
                ") ENGINE = MyISAM AUTO_INCREMENT = 1 CHARACTER SET = utf8 COLLATE = utf8_general_ci ROW_FORMAT = Dynamic;"
                            SqlObj.ExecuteSQL(sSQL2, False)
                            curDBver = 226

                            UpdDBver(curDBver, SqlObj)
                            CheckDBVer = False
                        ElseIf curDBver = 226 Then
                            ' The new id column is placed FIRST and becomes the primary key in the
                            ' same ALTER, which numbers the rows that step 224's table already
                            ' holds.
                            Dim sSQL2 As String = "ALTER TABLE `operations_prodamus` " &
"ADD COLUMN `id` bigint(0) UNSIGNED NOT NULL AUTO_INCREMENT FIRST, " &
"ADD PRIMARY KEY (`id`);"
                            SqlObj.ExecuteSQL(sSQL2, False)
                            curDBver = 227

                            UpdDBver(curDBver, SqlObj)
                            CheckDBVer = False
                        ElseIf curDBver = 227 Then
                            ' Qualified with the mikrobill schema name, as is step 229; status is
                            ' added with default 0 after prodamus_id.
                            Dim sSQL2 As String = "ALTER TABLE `mikrobill`.`operations_prodamus` " &
"ADD COLUMN `status` tinyint(255) UNSIGNED NOT NULL DEFAULT 0 AFTER `prodamus_id`;"
                            SqlObj.ExecuteSQL(sSQL2, False)
                            curDBver = 228

                            UpdDBver(curDBver, SqlObj)
                            CheckDBVer = False
                        ElseIf curDBver = 228 Then
                            ' operation_id carries a unique key, so a second row with the same
                            ' operation_id is refused by the table. Rows whose operation_id is
                            ' NULL are not limited by that key.
                            Dim sSQL2 As String = "CREATE TABLE IF NOT EXISTS  `operations_globalmoney` (" &
"`id` int(11) NOT NULL AUTO_INCREMENT, " &
"`contract` varchar(100) CHARACTER SET utf8 COLLATE utf8_general_ci DEFAULT NULL, " &
"`sum` varchar(10) CHARACTER SET utf8 COLLATE utf8_general_ci DEFAULT NULL, " &
"`operation_id` varchar(45) CHARACTER SET utf8 COLLATE utf8_general_ci DEFAULT NULL, " &
"`date` datetime DEFAULT NULL, " &
"`confirmed` tinyint(1) DEFAULT NULL, " &
"PRIMARY KEY (`id`), " &
"UNIQUE KEY `operation_id_UNIQUE` (`operation_id`) USING BTREE" &
") ENGINE=MyISAM DEFAULT CHARSET=utf8;"
                            SqlObj.ExecuteSQL(sSQL2, False)
                            curDBver = 229

                            UpdDBver(curDBver, SqlObj)
                            CheckDBVer = False
                        ElseIf curDBver = 229 Then
                            ' value1 is redefined as mediumtext NOT NULL and keeps its position
                            ' after cash_name.
                            Dim sSQL2 As String = "ALTER TABLE `mikrobill`.`moneys` " &
"MODIFY COLUMN `value1` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL AFTER `cash_name`;"
                            SqlObj.ExecuteSQL(sSQL2, False)
                            curDBver = 230

                            UpdDBver(curDBver, SqlObj)
                            CheckDBVer = False
                        ElseIf curDBver = 230 Then
                            ' The three value1 texts are one insufficient-funds block message in
                            ' Russian, English and Ukrainian. Every moneys row carrying exactly
                            ' one of them gets actionsubsubid '99'; rows with any other wording
                            ' are left as they are.
                            Dim sSQL2 As String = "UPDATE `moneys` " &
"SET `actionsubsubid` = '99' " &
"WHERE `value1` = 'Доступ заблокирован - недостаточно средств на счёте!' or `value1` = 'Access blocked! Not enough money in the account!' or `value1` = 'Доступ заблокований - недостатньо коштів на рахунку!';"
                            SqlObj.ExecuteSQL(sSQL2, False)
                            curDBver = 231

                            UpdDBver(curDBver, SqlObj)
                            CheckDBVer = False
                        ElseIf curDBver = 231 Then
                            ' uid is the primary key, so each uid holds at most one command_id
                            ' row.
                            Dim sSQL2 As String = "CREATE TABLE IF NOT EXISTS `operations_businessru` (" &
"`uid` bigint(20) UNSIGNED NOT NULL, " &
"`command_id` bigint(20) NOT NULL, " &
"PRIMARY KEY (`uid`) USING BTREE" &
") ENGINE = MyISAM CHARACTER SET = utf8 COLLATE = utf8_general_ci ROW_FORMAT = Fixed;"
                            SqlObj.ExecuteSQL(sSQL2, False)
                            curDBver = 232

                            UpdDBver(curDBver, SqlObj)
                            CheckDBVer = False
                        ElseIf curDBver = 232 Then
                            ' Two statements travel in one ExecuteSQL call: the existing
                            ' operations_vivawallet is dropped, together with its rows, and
                            ' recreated with a unique operation_id index. Rows held in the old
                            ' table are not carried over.
                            Dim sSQL2 As String = "DROP TABLE `operations_vivawallet`; " &
"CREATE TABLE IF NOT EXISTS `operations_vivawallet` (`id` int(11) NOT NULL AUTO_INCREMENT," &
"`contract` varchar(100) CHARACTER SET utf8 COLLATE utf8_general_ci NULL DEFAULT NULL, " &
"`sum` float(5, 2) NULL DEFAULT NULL, " &
"`operation_id` varchar(45) CHARACTER SET utf8 COLLATE utf8_general_ci NULL DEFAULT NULL, " &
"`date` datetime NULL DEFAULT NULL, " &
"`success` tinyint(255) NULL, " &
"PRIMARY KEY (`id`) USING BTREE, " &
"UNIQUE INDEX `operation_id_UNIQUE`(`operation_id`) USING BTREE" &
") ENGINE = MyISAM AUTO_INCREMENT = 1 CHARACTER SET = utf8 COLLATE = utf8_general_ci ROW_FORMAT = Dynamic;"
                            SqlObj.ExecuteSQL(sSQL2, False)
                            curDBver = 233

                            UpdDBver(curDBver, SqlObj)
                            CheckDBVer = False
                        ElseIf curDBver = 233 Then
                            ' sum becomes decimal(10, 2); step 279 widens it again to decimal(12,
                            ' 2) with default 0.
                            Dim sSQL2 As String = "ALTER TABLE `operations` " &
"MODIFY COLUMN `sum` decimal(10, 2) NULL DEFAULT NULL AFTER `id`;"
                            SqlObj.ExecuteSQL(sSQL2, False)
                            curDBver = 234

                            UpdDBver(curDBver, SqlObj)
                            CheckDBVer = False
                        ElseIf curDBver = 234 Then
                            ' stopcost is NOT NULL without a default, so existing services rows
                            ' receive MySQL's implicit zero for the type.
                            Dim sSQL2 As String = "ALTER TABLE `services` " &
"ADD COLUMN `stopcost` float(18, 2) NOT NULL AFTER `grace_period`;"
                            SqlObj.ExecuteSQL(sSQL2, False)
                            curDBver = 235

                            UpdDBver(curDBver, SqlObj)
                            CheckDBVer = False
                        ElseIf curDBver = 235 Then
                            ' Three temporary-access columns are added in one ALTER; step 285
                            ' later adds description, informer and name after
                            ' temporary_access_count_limit.
                            Dim sSQL2 As String = "ALTER TABLE `tarifs` " &
"ADD COLUMN `use_temporary_access` int(1) NOT NULL DEFAULT 0 AFTER `reserving_cost2`, " &
"ADD COLUMN `temporary_access_length` float(18, 2) NOT NULL AFTER `use_temporary_access`, " &
"ADD COLUMN `temporary_access_count_limit` int(11) NOT NULL AFTER `temporary_access_length`;"
                            SqlObj.ExecuteSQL(sSQL2, False)
                            curDBver = 236

                            UpdDBver(curDBver, SqlObj)
                            CheckDBVer = False
                        ElseIf curDBver = 236 Then
                            ' Step 236 runs its work in order: it adds the alert columns, moves
                            ' closedate and tickettime values below 2000-1-1 up to 2000-1-1,
                            ' converts both columns to timestamp with that default, tightens
                            ' ticketstatus and ticketreaded, and then calls UpdTickets2.
                            Dim sSQL2 As String = "ALTER TABLE `tickets` " &
"ADD COLUMN `alerttime` timestamp NOT NULL DEFAULT '2000-01-01 00:00:00' AFTER `filename`, " &
"ADD COLUMN `use_alert_time` tinyint(1) NOT NULL DEFAULT 0 AFTER `alerttime`;"
                            SqlObj.ExecuteSQL(sSQL2, False)

                            ' The clamp must come before the timestamp conversion below, because a
                            ' MySQL TIMESTAMP cannot hold dates before 1970. For example, a
                            ' closedate of 1999-05-01 becomes 2000-01-01 00:00:00 here and then
                            ' survives the type change.
                            sSQL2 = "UPDATE `tickets` SET `closedate`='2000-1-1' WHERE `closedate` BETWEEN '0001-0-0' and '2000-1-1';"
                            SqlObj.ExecuteSQL(sSQL2, False)
                            sSQL2 = "UPDATE `tickets` SET `tickettime`='2000-1-1' WHERE `tickettime` BETWEEN '0001-0-0' and '2000-1-1';"
                            SqlObj.ExecuteSQL(sSQL2, False)
                            ' Both columns now default to 2000-01-01 00:00:00, the same value the
                            ' clamp wrote, so old and new rows share one placeholder date.
                            sSQL2 = "ALTER TABLE `tickets` " &
"MODIFY COLUMN `tickettime` timestamp NOT NULL DEFAULT '2000-01-01 00:00:00' AFTER `user_name`, " &
"MODIFY COLUMN `closedate` timestamp NOT NULL DEFAULT '2000-01-01 00:00:00' AFTER `ticketcomment2`;"
                            SqlObj.ExecuteSQL(sSQL2, False)
                            ' ticketstatus and ticketreaded become NOT NULL tinyint(1) with
                            ' default 0, keeping their places in the table.
                            sSQL2 = "ALTER TABLE `tickets` " &
"MODIFY COLUMN `ticketstatus` tinyint(1) NOT NULL DEFAULT 0 AFTER `tickettext`, " &
"MODIFY COLUMN `ticketreaded` tinyint(1) NOT NULL DEFAULT 0 AFTER `ticketmaster`;"
                            SqlObj.ExecuteSQL(sSQL2, False)
                            ' UpdTickets2 runs after all the ticket DDL, so it works on the new
                            ' columns and the clamped dates; the version is raised only once it
                            ' returns.
                            Dim UDB As New UpdateDBWorker
                            UDB.UpdTickets2(SqlObj)
                            curDBver = 237

                            UpdDBver(curDBver, SqlObj)
                            CheckDBVer = False
                        ElseIf curDBver = 237 Then
                            ' parent_master is added NOT NULL without a default. Step 238 places
                            ' parent_net_master after it, and step 312 adds access after that.
                            Dim sSQL2 As String = "ALTER TABLE `cashiers` " &
"ADD COLUMN `parent_master` bigint(20) UNSIGNED NOT NULL AFTER `availablefrom`;"
                            SqlObj.ExecuteSQL(sSQL2, False)
                            curDBver = 238

                            UpdDBver(curDBver, SqlObj)
                            CheckDBVer = False
                        ElseIf curDBver = 238 Then
                            Dim sSQL2 As String = "ALTER TABLE `cashiers` " &
"ADD COLUMN `parent_net_master` bigint(20) UNSIGNED NOT NULL AFTER `parent_master`;"
                            SqlObj.ExecuteSQL(sSQL2, False)
                            curDBver = 239

                            UpdDBver(curDBver, SqlObj)
                            CheckDBVer = False
                        ElseIf curDBver = 239 Then
                            ' actiontime is redefined as timestamp NOT NULL before duration is
                            ' added; the two ALTERs are sent separately, and step 247 issues the
                            ' same pair again as one statement.
                            Dim sSQL2 As String = "ALTER TABLE `onoffline` MODIFY COLUMN `actiontime` timestamp NOT NULL AFTER `user_name`;"
                            SqlObj.ExecuteSQL(sSQL2, False)

                            sSQL2 = "ALTER TABLE `onoffline` ADD COLUMN `duration` int(8) NOT NULL AFTER `user_login`;"
                            SqlObj.ExecuteSQL(sSQL2, False)
                            curDBver = 240

                            UpdDBver(curDBver, SqlObj)
                            CheckDBVer = False
                        ElseIf curDBver = 240 Then
                            ' Only field_type 5 rows whose data_array is empty are touched; they
                            ' receive the text '0'.
                            Dim sSQL2 As String = "UPDATE `fields` " &
"SET `data_array` = '0' " &
"WHERE `field_type` = 5 AND `data_array` = '';"
                            SqlObj.ExecuteSQL(sSQL2, False)
                            curDBver = 241

                            UpdDBver(curDBver, SqlObj)
                            CheckDBVer = False
                        ElseIf curDBver = 241 Then
                            ' can_deactivate is placed after stopcost, so step 234 must already
                            ' have created that column for the AFTER clause to resolve.
                            Dim sSQL2 As String = "ALTER TABLE `services` " &
                            "ADD COLUMN `can_deactivate` int(1) UNSIGNED NOT NULL AFTER `stopcost`;"
                            SqlObj.ExecuteSQL(sSQL2, False)
                            curDBver = 242

                            UpdDBver(curDBver, SqlObj)
                            CheckDBVer = False
                        ElseIf curDBver = 242 Then
                            ' views starts at 0 for every existing news row through its DEFAULT.
                            Dim sSQL2 As String = "ALTER TABLE `news` " &
                            "ADD COLUMN `views` int(10) UNSIGNED NOT NULL DEFAULT 0 AFTER `linkedobjects`;"
                            SqlObj.ExecuteSQL(sSQL2, False)
                            curDBver = 243

                            UpdDBver(curDBver, SqlObj)
                            CheckDBVer = False
                        ElseIf curDBver = 243 Then
                            ' Moves closedate values between the zero date and 0002-11-24 23:59:59
                            ' to 2000-1-1, the same placeholder that step 236 used for early
                            ' dates.
                            Dim sSQL2 As String = "UPDATE `tickets` " &
                            "SET `closedate` = '2000-1-1' " &
                            "WHERE (`closedate` BETWEEN  '0-0-0 00:00:00' and  '0002-11-24 23:59:59');"
                            SqlObj.ExecuteSQL(sSQL2, False)
                            ' From here branches raise curDBver with += 1 instead of a literal.
                            ' Each branch must stay bound to its own ElseIf value for the chain to
                            ' advance one step at a time.
                            curDBver += 1

                            UpdDBver(curDBver, SqlObj)
                            CheckDBVer = False
                        ElseIf curDBver = 244 Then
                            ' sum is float(5,2) here, so it holds at most 999.99; step 291 widens
                            ' it to float(15, 2).
                            Dim sSQL2 As String = "CREATE TABLE IF NOT EXISTS  `operations_lugapay` (" &
"`id` int(11) NOT NULL AUTO_INCREMENT, " &
"`contract` varchar(100) CHARACTER SET utf8 COLLATE utf8_general_ci DEFAULT NULL, " &
"`sum` float(5,2) DEFAULT NULL, " &
"`operation_id` varchar(45) CHARACTER SET utf8 COLLATE utf8_general_ci DEFAULT NULL, " &
"`date` datetime DEFAULT NULL, " &
"PRIMARY KEY (`id`), " &
"UNIQUE KEY `operation_id_UNIQUE` (`operation_id`) USING BTREE" &
") ENGINE=MyISAM DEFAULT CHARSET=utf8;"
                            SqlObj.ExecuteSQL(sSQL2, False)
                            curDBver += 1

                            UpdDBver(curDBver, SqlObj)
                            CheckDBVer = False
                        ElseIf curDBver = 245 Then
                            ' reserved from step 223 becomes float(20, 5) with default 0, so it
                            ' can hold fractional values.
                            Dim sSQL2 As String = "ALTER TABLE `stock` " &
                                                        "MODIFY COLUMN `reserved` float(20, 5) NOT NULL DEFAULT '0.00' AFTER `base_balance`;"
                            SqlObj.ExecuteSQL(sSQL2, False)
                            curDBver += 1

                            UpdDBver(curDBver, SqlObj)
                            CheckDBVer = False
                        ElseIf curDBver = 246 Then
                            ' Redefines every listed cards column in one ALTER and places
                            ' cardlogin first. cardlogin and cardpassword move to the utf8_bin
                            ' collation, which compares byte by byte, so comparisons on them
                            ' become case-sensitive.
                            Dim sSQL2 As String = "ALTER TABLE `cards` " &
                                                        "MODIFY COLUMN `cardlogin` text CHARACTER SET utf8 COLLATE utf8_bin NOT NULL FIRST, " &
                                                        "MODIFY COLUMN `cardpassword` text CHARACTER SET utf8 COLLATE utf8_bin NOT NULL AFTER `cardlogin`, " &
                                                        "MODIFY COLUMN `cardpar` float(18, 2) NOT NULL AFTER `cardpassword`, " &
                                                        "MODIFY COLUMN `createdate` datetime(0) NOT NULL AFTER `activatedate`, " &
                                                        "MODIFY COLUMN `moneytype` text CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL AFTER `createdate`, " &
                                                        "MODIFY COLUMN `activator` text CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL AFTER `moneytype`, " &
                                                        "MODIFY COLUMN `params` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL AFTER `activator`, " &
                                                        "MODIFY COLUMN `cardno` bigint(18) NOT NULL AFTER `params`, " &
                                                        "MODIFY COLUMN `cardpar2` float(18, 2) NOT NULL AFTER `cardno`, " &
                                                        "MODIFY COLUMN `isenabled` int(1) NOT NULL AFTER `cardpar2`, " &
                                                        "MODIFY COLUMN `selling_point` bigint(20) NOT NULL DEFAULT 0 AFTER `isenabled`, " &
                                                        "MODIFY COLUMN `series` bigint(20) NOT NULL DEFAULT 0 AFTER `selling_point`;"
                            SqlObj.ExecuteSQL(sSQL2, False)
                            curDBver += 1

                            UpdDBver(curDBver, SqlObj)
                            CheckDBVer = False
                        ElseIf curDBver = 247 Then
                            ' The same change as step 239, combined into a single ALTER.
                            Dim sSQL2 As String = "ALTER TABLE `onoffline` " &
"MODIFY COLUMN `actiontime` timestamp NOT NULL AFTER `user_name`, " &
"ADD COLUMN `duration` int(8) NOT NULL AFTER `user_login`;"
                            SqlObj.ExecuteSQL(sSQL2, False)
                            curDBver += 1

                            UpdDBver(curDBver, SqlObj)
                            CheckDBVer = False
                        ElseIf curDBver = 248 Then
                            ' Store-first order begins here, so if the ALTER below does not take
                            ' effect, the next call does not try it again.
                            curDBver += 1

                            UpdDBver(curDBver, SqlObj)

                            ' traftime becomes a nullable timestamp with default NULL, placed
                            ' after out_traf.
                            Dim sSQL2 As String = "ALTER TABLE `trafstat` " &
                                               "MODIFY COLUMN `traftime` timestamp NULL DEFAULT NULL AFTER `out_traf`;"
                            SqlObj.ExecuteSQL(sSQL2, False)

                            CheckDBVer = False
                        ElseIf curDBver = 249 Then
                            curDBver += 1

                            UpdDBver(curDBver, SqlObj)

                            ' users_caller_id has no primary key, so the same user_id may appear
                            ' in many rows.
                            Dim sSQL2 As String = "CREATE TABLE IF NOT EXISTS `users_caller_id` (" &
                                               "`user_id` bigint(20) NOT NULL, " &
                                                "`actiondate` int(11) NOT NULL, " &
                                                "`acc_index` tinyint(3) UNSIGNED NOT NULL," &
                                                "`caller_id` tinytext NOT NULL" &
                                                ") ENGINE = MyISAM CHARACTER SET = utf8 COLLATE = utf8_general_ci ROW_FORMAT = Dynamic;"
                            SqlObj.ExecuteSQL(sSQL2, False)

                            CheckDBVer = False
                        ElseIf curDBver = 250 Then
                            curDBver += 1

                            UpdDBver(curDBver, SqlObj)

                            ' telegram_id alone is the key at first. Step 299 replaces it with
                            ' (telegram_id, shortguid2), which lets one Telegram id be paired with
                            ' several shortguid2 values.
                            Dim sSQL2 As String = "CREATE TABLE IF NOT EXISTS `telegram_users` (" &
                                                   "`shortguid2` mediumint(8) UNSIGNED NOT NULL, " &
                                                   "`telegram_id` bigint(18) NOT NULL, " &
                                                   "`allowed` int(1) NOT NULL, " &
                                                   "`last_command` tinyint(3) NOT NULL, " &
                                                   "PRIMARY KEY (`telegram_id`)" &
                                                   ") ENGINE = MyISAM CHARACTER SET = utf8 COLLATE = utf8_general_ci ROW_FORMAT = Dynamic;"
                            SqlObj.ExecuteSQL(sSQL2, False)

                            CheckDBVer = False
                        ElseIf curDBver = 251 Then
                            curDBver += 1

                            UpdDBver(curDBver, SqlObj)

                            ' search_tags is keyed by shortguid, so each shortguid has one wide
                            ' row in it.
                            Dim sSQL2 As String = "CREATE TABLE IF NOT EXISTS `search_tags` (" &
                                                   "`shortguid` bigint(20) NOT NULL, " &
                                                   "`client` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, " &
                                                   "`login` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, " &
                                                   "`fio` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, " &
                                                   "`email` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, " &
                                                   "`tel` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, " &
                                                   "`tariff` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, " &
                                                   "`group` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, " &
                                                   "`ip` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, " &
                                                   "`mac` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, " &
                                                   "`contract` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, " &
                                                   "`address` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, " &
                                                   "`address2` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, " &
                                                   "`comment` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, " &
                                                   "`comment2` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, " &
                                                   "`comment3` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, " &
                                                   "`comment4` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, " &
                                                   "`company` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, " &
                                                   "`principal` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, " &
                                                   "`legal_address` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, " &
                                                   "`mailing_address` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, " &
                                                   "`billing_address` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, " &
                                                   "`ls` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, " &
                                                   "`rs` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, " &
                                                   "`inn` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, " &
                                                   "`state` tinyint(1) UNSIGNED NOT NULL, " &
                                                   "`online` tinyint(1) UNSIGNED NOT NULL, " &
                                                   "`traffic_day_rx` float(25, 2) NOT NULL, " &
                                                   "`traffic_day_tx` float(25, 2) NOT NULL, " &
                                                   "`traffic_month_rx` float(25, 2) NOT NULL, " &
                                                   "`traffic_month_tx` float(25, 2) NOT NULL, " &
                                                   "`traffic_rx` float(25, 2) NOT NULL, " &
                                                   "`traffic_tx` float(25, 2) NOT NULL, " &
                                                   "`date1` int(11) UNSIGNED NOT NULL, " &
                                                   "`date2` int(11) UNSIGNED NOT NULL, " &
                                                   "`speed_rx` int(11) NOT NULL, " &
                                                   "`speed_tx` int(11) NOT NULL, " &
                                                   "`limits_rx` float(20, 2) NOT NULL, " &
                                                   "`limits_tx` float(20, 2) NOT NULL, " &
                                                   "`activity_time` int(11) UNSIGNED NOT NULL, " &
                                                   "`replanish_time` int(11) UNSIGNED NOT NULL, " &
                                                   "`creation_time` int(11) UNSIGNED NOT NULL, " &
                                                   "`personal_fee` float(20, 2) NOT NULL, " &
                                                   "`personal_credit` float(20, 2) NOT NULL, " &
                                                   "`days_to_stop` mediumint(255) UNSIGNED NOT NULL, " &
                                                   "`block_reason` smallint(6) NOT NULL, " &
                                                   "`on_promise_payment` tinyint(1) UNSIGNED NOT NULL, " &
                                                   "`pesonal_credit_algorithm` tinyint(1) UNSIGNED NOT NULL, " &
                                                   "`pesonal_fee_algorithm` tinyint(1) UNSIGNED NOT NULL, " &
                                                   "`tarif_guid` bigint(20) NOT NULL, " &
                                                   "`group_guid` bigint(20) NOT NULL, " &
                                                   "`balance` float(20, 2) NOT NULL, " &
                                                   "`days_to_stop2` int(11) NOT NULL, " &
                                                   "PRIMARY KEY (`shortguid`) USING BTREE" &
                                                   ") ENGINE = MyISAM CHARACTER SET = utf8 COLLATE = utf8_general_ci ROW_FORMAT = Dynamic;"
                            SqlObj.ExecuteSQL(sSQL2, False)

                            ' ProcessSerachTagsTable is called with True right after the CREATE,
                            ' so it works on the table in this step's layout.
                            ProcessSerachTagsTable(SqlObj, True)

                            CheckDBVer = False
                        ElseIf curDBver = 252 Then
                            curDBver += 1

                            UpdDBver(curDBver, SqlObj)

                            ' Step 252 repeats step 251 exactly. With IF NOT EXISTS the CREATE
                            ' changes nothing when 251 already built the table, and
                            ' ProcessSerachTagsTable is called with True once more.
                            Dim sSQL2 As String = "CREATE TABLE IF NOT EXISTS `search_tags` (" &
                                                   "`shortguid` bigint(20) NOT NULL, " &
                                                   "`client` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, " &
                                                   "`login` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, " &
                                                   "`fio` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, " &
                                                   "`email` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, " &
                                                   "`tel` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, " &
                                                   "`tariff` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, " &
                                                   "`group` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, " &
                                                   "`ip` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, " &
                                                   "`mac` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, " &
                                                   "`contract` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, " &
                                                   "`address` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, " &
                                                   "`address2` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, " &
                                                   "`comment` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, " &
                                                   "`comment2` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, " &
                                                   "`comment3` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, " &
                                                   "`comment4` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, " &
                                                   "`company` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, " &
                                                   "`principal` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, " &
                                                   "`legal_address` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, " &
                                                   "`mailing_address` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, " &
                                                   "`billing_address` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, " &
                                                   "`ls` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, " &
                                                   "`rs` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, " &
                                                   "`inn` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, " &
                                                   "`state` tinyint(1) UNSIGNED NOT NULL, " &
                                                   "`online` tinyint(1) UNSIGNED NOT NULL, " &
                                                   "`traffic_day_rx` float(25, 2) NOT NULL, " &
                                                   "`traffic_day_tx` float(25, 2) NOT NULL, " &
                                                   "`traffic_month_rx` float(25, 2) NOT NULL, " &
                                                   "`traffic_month_tx` float(25, 2) NOT NULL, " &
                                                   "`traffic_rx` float(25, 2) NOT NULL, " &
                                                   "`traffic_tx` float(25, 2) NOT NULL, " &
                                                   "`date1` int(11) UNSIGNED NOT NULL, " &
                                                   "`date2` int(11) UNSIGNED NOT NULL, " &
                                                   "`speed_rx` int(11) NOT NULL, " &
                                                   "`speed_tx` int(11) NOT NULL, " &
                                                   "`limits_rx` float(20, 2) NOT NULL, " &
                                                   "`limits_tx` float(20, 2) NOT NULL, " &
                                                   "`activity_time` int(11) UNSIGNED NOT NULL, " &
                                                   "`replanish_time` int(11) UNSIGNED NOT NULL, " &
                                                   "`creation_time` int(11) UNSIGNED NOT NULL, " &
                                                   "`personal_fee` float(20, 2) NOT NULL, " &
                                                   "`personal_credit` float(20, 2) NOT NULL, " &
                                                   "`days_to_stop` mediumint(255) UNSIGNED NOT NULL, " &
                                                   "`block_reason` smallint(6) NOT NULL, " &
                                                   "`on_promise_payment` tinyint(1) UNSIGNED NOT NULL, " &
                                                   "`pesonal_credit_algorithm` tinyint(1) UNSIGNED NOT NULL, " &
                                                   "`pesonal_fee_algorithm` tinyint(1) UNSIGNED NOT NULL, " &
                                                   "`tarif_guid` bigint(20) NOT NULL, " &
                                                   "`group_guid` bigint(20) NOT NULL, " &
                                                   "`balance` float(20, 2) NOT NULL, " &
                                                   "`days_to_stop2` int(11) NOT NULL, " &
                                                   "PRIMARY KEY (`shortguid`) USING BTREE" &
                                                   ") ENGINE = MyISAM CHARACTER SET = utf8 COLLATE = utf8_general_ci ROW_FORMAT = Dynamic;"
                            SqlObj.ExecuteSQL(sSQL2, False)

                            ProcessSerachTagsTable(SqlObj, True)

                            CheckDBVer = False
                        ElseIf curDBver = 253 Then
                            curDBver += 1

                            UpdDBver(curDBver, SqlObj)

                            ' display_index is NOT NULL without a default, so existing groups rows
                            ' receive 0.
                            Dim sSQL2 As String = "ALTER TABLE `groups` ADD COLUMN `display_index` mediumint(8) UNSIGNED NOT NULL AFTER `information`;"
                            SqlObj.ExecuteSQL(sSQL2, False)

                            CheckDBVer = False
                        ElseIf curDBver = 254 Then
                            curDBver += 1

                            UpdDBver(curDBver, SqlObj)

                            ' shortguid is the key, so each shortguid keeps a single token row.
                            Dim sSQL2 As String = "CREATE TABLE IF NOT EXISTS `access_tokens` (" &
                                                   "`shortguid` bigint(18) NOT NULL, " &
                                                   "`token` tinytext NOT NULL, " &
                                                   "PRIMARY KEY (`shortguid`)" &
                                                   ");"
                            SqlObj.ExecuteSQL(sSQL2, False)

                            CheckDBVer = False
                        ElseIf curDBver = 255 Then
                            curDBver += 1

                            UpdDBver(curDBver, SqlObj)

                            ' pool is added NOT NULL after ip without a default, so existing
                            ' users_ip rows receive 0.
                            Dim sSQL2 As String = "ALTER TABLE `users_ip` ADD COLUMN `pool` bigint(20) NOT NULL AFTER `ip`;"
                            SqlObj.ExecuteSQL(sSQL2, False)

                            CheckDBVer = False
                        ElseIf curDBver = 256 Then
                            curDBver += 1

                            UpdDBver(curDBver, SqlObj)

                            ' The table charset comes from DBCharset, and the collation is
                            ' DBCharset with '_general_ci' appended. If DBCharset held utf8, the
                            ' clause would read CHARACTER SET=utf8 COLLATE=utf8_general_ci. Steps
                            ' 289 and 315 build their clauses the same way.
                            Dim sSQL2 As String = "CREATE TABLE IF NOT EXISTS  `operations_mobidram` (" &
"`id` int(11) NOT NULL AUTO_INCREMENT, " &
"`sum` decimal(18,2) DEFAULT 0, " &
"`operation_id` varchar(64) CHARACTER SET utf8 COLLATE utf8_general_ci DEFAULT '', " &
"`status` TEXT CHARACTER SET utf8 COLLATE utf8_general_ci, " &
"`actiondate` datetime DEFAULT '2000-01-01 00:00:00', " &
"PRIMARY KEY (`id`)" &
") ENGINE=MyISAM DEFAULT CHARACTER SET=" & DBCharset & " COLLATE=" & DBCharset & "_general_ci;"
                            SqlObj.ExecuteSQL(sSQL2, False)

                            CheckDBVer = False
                        ElseIf curDBver = 257 Then
                            curDBver += 1

                            UpdDBver(curDBver, SqlObj)

                            ' The unique key on operation_id created here is dropped again at step
                            ' 265.
                            Dim sSQL2 As String = "CREATE TABLE IF NOT EXISTS `operations_clickuz` (" &
"`id` int(11) NOT NULL AUTO_INCREMENT, " &
"`status` varchar(100) CHARACTER SET utf8 COLLATE utf8_general_ci DEFAULT NULL, " &
"`sum` float(10,2) DEFAULT NULL, " &
"`operation_id` varchar(45) CHARACTER SET utf8 COLLATE utf8_general_ci DEFAULT NULL, " &
"`date` datetime DEFAULT NULL, " &
"PRIMARY KEY (`id`), " &
"UNIQUE KEY `operation_id_UNIQUE` (`operation_id`) USING BTREE" &
") ENGINE=MyISAM AUTO_INCREMENT = 1 DEFAULT CHARSET=utf8;"
                            SqlObj.ExecuteSQL(sSQL2, False)

                            CheckDBVer = False
                        ElseIf curDBver = 258 Then
                            curDBver += 1

                            UpdDBver(curDBver, SqlObj)

                            ' The COMMENT on status lists its codes: 1 registered, 3 authorized, 4
                            ' unsuccessful, 5 successful. The same list is used for
                            ' operations_paycomuz at step 270.
                            Dim sSQL2 As String = "CREATE TABLE IF NOT EXISTS `operations_ipayua` (" &
    "`id` int(11) NOT NULL AUTO_INCREMENT, " &
    "`contract` varchar(100) NOT NULL, " &
    "`sum` varchar(10) NOT NULL, " &
    "`operation_id` varchar(255) NOT NULL, " &
    "`date` datetime NOT NULL, " &
    "`status` tinyint(5) NOT NULL COMMENT '1 - зареєстрований, 3 - авторизований, 4 - неуспішний, 5 - успішний', " &
    "PRIMARY KEY (`id`) USING BTREE, " &
    "UNIQUE KEY `operationid` (`operation_id`) USING BTREE" &
    ") ENGINE=MyISAM AUTO_INCREMENT=1 DEFAULT CHARSET=utf8 ROW_FORMAT=DYNAMIC;"
                            SqlObj.ExecuteSQL(sSQL2, False)

                            CheckDBVer = False
                        ElseIf curDBver = 259 Then
                            curDBver += 1

                            UpdDBver(curDBver, SqlObj)
                            ' UpdDBver has already recorded 260 by the time this CREATE runs.
                            Dim sSQL2 As String = "CREATE TABLE IF NOT EXISTS `operations_2click` (" &
                                "`id` int(11) NOT NULL AUTO_INCREMENT, " &
                                "`sum` decimal(18,2) NULL DEFAULT 0.00, " &
                                "`operation_id` varchar(64) CHARACTER SET utf8 COLLATE utf8_general_ci NULL DEFAULT '', " &
                                "`status` text CHARACTER SET utf8 COLLATE utf8_general_ci NULL, " &
                                "`actiondate` datetime NULL DEFAULT '2000-01-01 00:00:00', " &
                                "PRIMARY KEY (`id`)" &
                                ") ENGINE = MyISAM DEFAULT CHARACTER SET=utf8 COLLATE=utf8_general_ci AUTO_INCREMENT = 1;"
                            SqlObj.ExecuteSQL(sSQL2, False)

                            CheckDBVer = False
                        ElseIf curDBver = 260 Then
                            curDBver += 1

                            UpdDBver(curDBver, SqlObj)

                            Dim sSQL2 As String = "CREATE TABLE IF NOT EXISTS  `operations_sistema` (" &
                    "`id` int(11) NOT NULL AUTO_INCREMENT, " &
                    "`contract` varchar(100) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, " &
                    "`sum` varchar(10) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, " &
                    "`operation_id` varchar(255) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, " &
                    "`date` datetime(0) NOT NULL, " &
                    "PRIMARY KEY (`id`) USING BTREE, " &
                    "UNIQUE INDEX `operationid`(`operation_id`) USING BTREE" &
                    ") ENGINE = MyISAM AUTO_INCREMENT = 0 CHARACTER SET = utf8 COLLATE = utf8_general_ci ROW_FORMAT = Dynamic;"
                            SqlObj.ExecuteSQL(sSQL2, False)

                            CheckDBVer = False
                        ElseIf curDBver = 261 Then
                            ' Step 261 makes no schema change; it only advances the stored
                            ' version, as steps 294, 304 and 311 do.
                            curDBver += 1

                            UpdDBver(curDBver, SqlObj)

                            CheckDBVer = False
                        ElseIf curDBver = 262 Then
                            curDBver += 1

                            UpdDBver(curDBver, SqlObj)

                            ' Adds the money account columns to search_tags after days_to_stop2,
                            ' then creates money_accounts keyed by id.
                            Dim sSQL2 As String = "ALTER TABLE `search_tags` " &
    "ADD COLUMN `money_account_guid` bigint(20) NOT NULL AFTER `days_to_stop2`, " &
    "ADD COLUMN `money_account_name` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL AFTER `money_account_guid`;"
                            SqlObj.ExecuteSQL(sSQL2, False)

                            sSQL2 = "CREATE TABLE IF NOT EXISTS `money_accounts` (" &
    "`id` bigint(0) NOT NULL, " &
    "`name` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL, " &
    "PRIMARY KEY (`id`)" &
    ") ENGINE = MyISAM;"
                            SqlObj.ExecuteSQL(sSQL2, False)

                            CheckDBVer = False
                        ElseIf curDBver = 263 Then
                            curDBver += 1

                            UpdDBver(curDBver, SqlObj)

                            ' who_was_active is keyed on (timeval, shortguid), so a shortguid is
                            ' stored at most once per time value. The secondary index ind serves
                            ' lookups by shortguid alone.
                            Dim sSQL2 As String = "CREATE TABLE IF NOT EXISTS `who_was_active` (" &
"`timeval` int(10) UNSIGNED NOT NULL, " &
"`shortguid` bigint(20) NOT NULL, " &
"PRIMARY KEY (`timeval`, `shortguid`) USING BTREE, " &
"INDEX `ind`(`shortguid`)" &
") ENGINE = MyISAM;"
                            SqlObj.ExecuteSQL(sSQL2, False)

                            ' state is part of the key, so one user may have both a 0 row and a 1
                            ' row for the same timeval, but not two rows with the same state.
                            sSQL2 = "CREATE TABLE IF NOT EXISTS `who_was_enabled` (" &
"`timeval` int(10) UNSIGNED NOT NULL, " &
"`shortguid` bigint(20) NOT NULL, " &
"`state` tinyint(1) NOT NULL, " &
"PRIMARY KEY (`timeval`, `shortguid`, `state`) USING BTREE, " &
"INDEX `ind`(`shortguid`)" &
") ENGINE = MyISAM;"
                            SqlObj.ExecuteSQL(sSQL2, False)

                            ' Seeding who_was_enabled has its own Try. A failure here is logged by
                            ' ErrorToLog, and the loop goes on with the next version, which has
                            ' already been stored as 264.
                            Try
                                Dim UserList As New List(Of User)
                                ' UsersArray is copied into a new list first, so the loop walks
                                ' the entries as they were at this point.
                                UserList.AddRange(UsersArray)

                                Dim sbq As New StringBuilder

                                ' Users are walked from last to first. For each one a single
                                ' string of INSERT statements is built, one per recorded day, and
                                ' queued as one unit.
                                For I = UserList.Count - 1 To 0 Step -1
                                    Dim U As User = UserList(I)
                                    sbq.Clear()
                                    ' Days with a negative balance become state 0 rows. timeval is
                                    ' the day converted by DateToUNIXtime, and shortguid is the
                                    ' user's Autorize.ShortGUID. A user with two negative days and
                                    ' three positive days yields five INSERTs in one string.
                                    For J = U.Billing.DaysInLastMonthWithNegativeBallance2.Count - 1 To 0 Step -1
                                        sbq.Append(String.Format("INSERT INTO `who_was_enabled` (`timeval`, `shortguid`, `state`) VALUES ({0}, {1}, {2});", DateToUNIXtime(U.Billing.DaysInLastMonthWithNegativeBallance2(J)), U.Autorize.ShortGUID, 0))
                                    Next

                                    ' Days with a positive balance become state 1 rows and are
                                    ' appended after the state 0 rows.
                                    For J = U.Billing.DaysInLastMonthWithPositiveBallance2.Count - 1 To 0 Step -1
                                        sbq.Append(String.Format("INSERT INTO `who_was_enabled` (`timeval`, `shortguid`, `state`) VALUES ({0}, {1}, {2});", DateToUNIXtime(U.Billing.DaysInLastMonthWithPositiveBallance2(J)), U.Autorize.ShortGUID, 1))
                                    Next

                                    ' The statements are queued through AddToSQLStack instead of
                                    ' being run now. A user with no recorded days still passes an
                                    ' empty string; the other arguments are passed exactly as
                                    ' given.
                                    AddToSQLStack(sbq.ToString, False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
                                Next
                                ' The builder and the list are cleared and released once every
                                ' user has been queued.
                                sbq.Clear()
                                sbq = Nothing
                                UserList.Clear()
                                UserList = Nothing

                            Catch ex As Exception
                                ErrorToLog(ex, "", True, False, False)
                            End Try

                            CheckDBVer = False
                        ElseIf curDBver = 264 Then
                            curDBver += 1

                            UpdDBver(curDBver, SqlObj)

                            ' bookmarks has a single user_id column and no key, so duplicate
                            ' user_id rows are allowed.
                            Dim sSQL2 As String = "CREATE TABLE IF NOT EXISTS `bookmarks` (" &
"`user_id` bigint(20) NOT NULL" &
");"
                            SqlObj.ExecuteSQL(sSQL2, False)

                            CheckDBVer = False
                        ElseIf curDBver = 265 Then
                            curDBver += 1

                            UpdDBver(curDBver, SqlObj)

                            ' Removes the unique key that step 257 put on operation_id, so from
                            ' now on the table accepts duplicate operation_id values. Then sum is
                            ' redefined as nullable float(10, 2) after status.
                            Dim sSQL2 As String = "ALTER TABLE `operations_clickuz` DROP INDEX `operation_id_UNIQUE`;"
                            SqlObj.ExecuteSQL(sSQL2, False)
                            sSQL2 = "ALTER TABLE `operations_clickuz` MODIFY COLUMN `sum` float(10, 2) NULL DEFAULT NULL AFTER `status`;"
                            SqlObj.ExecuteSQL(sSQL2, False)

                            CheckDBVer = False
                        ElseIf curDBver = 266 Then
                            curDBver += 1

                            UpdDBver(curDBver, SqlObj)
                            ' recommended_pay follows money_account_name, so step 262 must have
                            ' run first.
                            Dim sSQL2 As String = "ALTER TABLE `search_tags` ADD COLUMN `recommended_pay` float(20, 2) NOT NULL AFTER `money_account_name`;"
                            SqlObj.ExecuteSQL(sSQL2, False)

                            CheckDBVer = False
                        ElseIf curDBver = 267 Then
                            curDBver += 1

                            UpdDBver(curDBver, SqlObj)

                            ' Same layout as operations_businessru from step 231, except that
                            ' command_id is tinytext.
                            Dim sSQL2 As String = "CREATE TABLE IF NOT EXISTS `operations_initpro` (" &
"`uid` bigint(20) UNSIGNED NOT NULL, " &
"`command_id` tinytext NOT NULL, " &
"PRIMARY KEY (`uid`) USING BTREE" &
") ENGINE = MyISAM CHARACTER SET = utf8 COLLATE = utf8_general_ci ROW_FORMAT = Fixed;"
                            SqlObj.ExecuteSQL(sSQL2, False)

                            CheckDBVer = False
                        ElseIf curDBver = 268 Then
                            curDBver += 1

                            UpdDBver(curDBver, SqlObj)

                            ' for_client defaults to 0, so existing objects rows start with it
                            ' unset.
                            Dim sSQL2 As String = "ALTER TABLE `objects` ADD COLUMN `for_client` tinyint(1) NOT NULL DEFAULT 0 AFTER `file_size`;"
                            SqlObj.ExecuteSQL(sSQL2, False)

                            CheckDBVer = False
                        ElseIf curDBver = 269 Then
                            curDBver += 1

                            UpdDBver(curDBver, SqlObj)

                            ' hometel is placed after recommended_pay from step 266.
                            Dim sSQL2 As String = "ALTER TABLE `search_tags` ADD COLUMN `hometel` mediumtext NOT NULL AFTER `recommended_pay`;"
                            SqlObj.ExecuteSQL(sSQL2, False)

                            CheckDBVer = False
                        ElseIf curDBver = 270 Then
                            curDBver += 1

                            UpdDBver(curDBver, SqlObj)
                            Dim sSQL2 As String = "CREATE TABLE IF NOT EXISTS `operations_paycomuz` (" &
    "`id` int(11) NOT NULL AUTO_INCREMENT, " &
    "`contract` varchar(100) NOT NULL, " &
    "`sum` varchar(10) NOT NULL, " &
    "`operation_id` varchar(255) NOT NULL, " &
    "`date` datetime NOT NULL, " &
    "`status` tinyint(5) NOT NULL COMMENT '1 - зареєстрований, 3 - авторизований, 4 - неуспішний, 5 - успішний', " &
    "PRIMARY KEY (`id`) USING BTREE, " &
    "UNIQUE KEY `operationid` (`operation_id`) USING BTREE" &
    ") ENGINE=MyISAM AUTO_INCREMENT=1 DEFAULT CHARSET=utf8 ROW_FORMAT=DYNAMIC;"
                            SqlObj.ExecuteSQL(sSQL2, False)

                            CheckDBVer = False
                        ElseIf curDBver = 271 Then
                            curDBver += 1

                            UpdDBver(curDBver, SqlObj)

                            ' personal_fee_day is placed after hometel from step 269.
                            Dim sSQL2 As String = "ALTER TABLE `search_tags` ADD COLUMN `personal_fee_day` tinyint(2) NOT NULL AFTER `hometel`;"
                            SqlObj.ExecuteSQL(sSQL2, False)

                            CheckDBVer = False
                        ElseIf curDBver = 272 Then
                            curDBver += 1

                            UpdDBver(curDBver, SqlObj)

                            ' Renames operations_paycomua to the name that step 270 used for its
                            ' CREATE.
                            Dim sSQL2 As String = "RENAME TABLE `operations_paycomua` TO `operations_paycomuz`;"
                            SqlObj.ExecuteSQL(sSQL2, False)

                            CheckDBVer = False
                        ElseIf curDBver = 273 Then
                            curDBver += 1

                            UpdDBver(curDBver, SqlObj)

                            ' perform_time and cancel_time are NOT NULL datetime columns without
                            ' defaults, placed after status.
                            Dim sSQL2 As String = "ALTER TABLE `operations_paycomuz` ADD COLUMN `perform_time` datetime NOT NULL AFTER `status`, ADD COLUMN `cancel_time` datetime NOT NULL AFTER `perform_time`;"
                            SqlObj.ExecuteSQL(sSQL2, False)

                            CheckDBVer = False
                        ElseIf curDBver = 274 Then
                            curDBver += 1

                            UpdDBver(curDBver, SqlObj)

                            ' unknown_payments starts without a key; step 296 turns id into an
                            ' auto-increment primary key.
                            Dim sSQL2 As String = "CREATE TABLE IF NOT EXISTS `unknown_payments` (" &
"`id` bigint(18) NOT NULL, " &
"`moneytime` int(10) NOT NULL, " &
"`cash` float(18, 2) NOT NULL, " &
"`pay_type` smallint(3) UNSIGNED NOT NULL, " &
"`comment` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL" &
") ENGINE = MyISAM;"
                            SqlObj.ExecuteSQL(sSQL2, False)

                            CheckDBVer = False
                        ElseIf curDBver = 275 Then
                            curDBver += 1

                            UpdDBver(curDBver, SqlObj)

                            ' receipts is keyed by id; moneytime starts as int(10), and step 276
                            ' widens it to bigint(13).
                            Dim sSQL2 As String = "CREATE TABLE IF NOT EXISTS `receipts` (" &
                "`id` bigint(20) UNSIGNED NOT NULL, " &
                "`moneytime` int(10) NOT NULL, " &
                "`usr` bigint(20) NOT NULL, " &
                "`cash` float(18, 2) NOT NULL, " &
                "`vat` float(5, 2) NOT NULL, " &
                "PRIMARY KEY (`id`)" &
                ") ENGINE = MyISAM;"
                            SqlObj.ExecuteSQL(sSQL2, False)

                            CheckDBVer = False
                        ElseIf curDBver = 276 Then
                            curDBver += 1

                            UpdDBver(curDBver, SqlObj)

                            Dim sSQL2 As String = "ALTER TABLE `receipts` MODIFY COLUMN `moneytime` bigint(13) NOT NULL AFTER `id`;"
                            SqlObj.ExecuteSQL(sSQL2, False)

                            CheckDBVer = False
                        ElseIf curDBver = 277 Then
                            curDBver += 1

                            UpdDBver(curDBver, SqlObj)

                            ' Step 277 first repeats the unknown_payments CREATE from step 274,
                            ' which changes nothing when the table exists, and then moves
                            ' moneys.moneytime to millisecond values.
                            Dim sSQL2 As String = "CREATE TABLE IF NOT EXISTS `unknown_payments` (" &
"`id` bigint(18) NOT NULL, " &
"`moneytime` int(10) NOT NULL, " &
"`cash` float(18, 2) NOT NULL, " &
"`pay_type` smallint(3) UNSIGNED NOT NULL, " &
"`comment` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL" &
") ENGINE = MyISAM;"
                            SqlObj.ExecuteSQL(sSQL2, False)

                            ' The column is widened to unsigned bigint before the multiply below,
                            ' because millisecond values need more digits. For example, 1600000000
                            ' times 1000 is 1600000000000, far above the 32-bit range.
                            sSQL2 = "ALTER TABLE `moneys` MODIFY COLUMN `moneytime` bigint(13) UNSIGNED NOT NULL DEFAULT 0 AFTER `user_name`;"
                            SqlObj.ExecuteSQL(sSQL2, False)

                            ' The 99999999999 bound separates the two scales: second values have
                            ' about 10 digits and millisecond values about 13. Only rows still in
                            ' seconds are multiplied, so 1600000000 becomes 1600000000000, while
                            ' 1600000000000 is left alone and a rerun does not scale it twice.
                            sSQL2 = "UPDATE `moneys` SET `moneytime` = `moneytime` * 1000 WHERE `moneytime` < 99999999999;" 'timestamp
                            SqlObj.ExecuteSQL(sSQL2, False)

                            CheckDBVer = False
                        ElseIf curDBver = 278 Then
                            curDBver += 1

                            UpdDBver(curDBver, SqlObj)

                            Dim sSQL2 As String = "CREATE TABLE IF NOT EXISTS `operations_payhub` (" &
"`id` int(11) NOT NULL AUTO_INCREMENT, " &
"`contract` varchar(100) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, " &
"`sum` varchar(10) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, " &
"`operation_id` varchar(255) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, " &
"`date` datetime NOT NULL, " &
"`status` tinyint(1) NOT NULL, " &
"PRIMARY KEY (`id`)" &
") ENGINE=MyISAM DEFAULT CHARSET=utf8;"
                            SqlObj.ExecuteSQL(sSQL2, False)

                            CheckDBVer = False
                        ElseIf curDBver = 279 Then
                            curDBver += 1

                            UpdDBver(curDBver, SqlObj)

                            ' sum widens from the decimal(10, 2) of step 233 to decimal(12, 2),
                            ' with NULL allowed and default 0.
                            Dim sSQL2 As String = "ALTER TABLE `operations` MODIFY COLUMN `sum` decimal(12,2) NULL DEFAULT 0 AFTER `id`;"
                            SqlObj.ExecuteSQL(sSQL2, False)

                            CheckDBVer = False
                        ElseIf curDBver = 280 Then
                            curDBver += 1

                            UpdDBver(curDBver, SqlObj)

                            ' renamed_strings is keyed by id alone, so one id holds one new_value
                            ' whatever its type.
                            Dim sSQL2 As String = "CREATE TABLE IF NOT EXISTS `renamed_strings` (" &
"`id` int UNSIGNED NOT NULL, " &
"`new_value` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, " &
"`type` tinyint NOT NULL, " &
"PRIMARY KEY (`id`)" &
") ENGINE = MyISAM CHARACTER SET = utf8 COLLATE = utf8_general_ci ROW_FORMAT = Dynamic;"
                            SqlObj.ExecuteSQL(sSQL2, False)

                            CheckDBVer = False
                        ElseIf curDBver = 281 Then
                            curDBver += 1

                            UpdDBver(curDBver, SqlObj)

                            Dim sSQL2 As String = "CREATE TABLE IF NOT EXISTS `recently_edited` (" &
"`shortguid` bigint NOT NULL, " &
"`timeval` int NULL, " &
"PRIMARY KEY (`shortguid`)" &
") ENGINE = MyISAM CHARACTER SET = utf8 COLLATE = utf8_general_ci ROW_FORMAT = Dynamic;"
                            SqlObj.ExecuteSQL(sSQL2, False)

                            CheckDBVer = False
                        ElseIf curDBver = 282 Then
                            curDBver += 1

                            UpdDBver(curDBver, SqlObj)

                            ' recently_edited from step 281 is dropped with all its rows and
                            ' rebuilt with sessionid in the key, so the same shortguid may now
                            ' appear once per session.
                            Dim sSQL2 As String = "DROP TABLE IF EXISTS `recently_edited`;"
                            SqlObj.ExecuteSQL(sSQL2, False)

                            sSQL2 = "CREATE TABLE IF NOT EXISTS `recently_edited` (" &
"`shortguid` bigint NOT NULL, " &
"`timeval` int NOT NULL, " &
"`sessionid` varchar(50) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, " &
"PRIMARY KEY (`shortguid`, `sessionid`) USING BTREE" &
") ENGINE = MyISAM CHARACTER SET = utf8 COLLATE = utf8_general_ci ROW_FORMAT = Dynamic;"
                            SqlObj.ExecuteSQL(sSQL2, False)

                            CheckDBVer = False
                        ElseIf curDBver = 283 Then
                            curDBver += 1

                            UpdDBver(curDBver, SqlObj)

                            ' payment_accs_logs numbers its rows with an auto-increment id; acc_id
                            ' and operation_id have no key on them.
                            Dim sSQL2 As String = "CREATE TABLE IF NOT EXISTS `payment_accs_logs` (" &
"`id` int UNSIGNED NOT NULL AUTO_INCREMENT, " &
"`acc_id` bigint NOT NULL, " &
"`operation_id` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, " &
"PRIMARY KEY (`id`) USING BTREE" &
") ENGINE = MyISAM CHARACTER SET = utf8 COLLATE = utf8_general_ci ROW_FORMAT = Dynamic;"
                            SqlObj.ExecuteSQL(sSQL2, False)

                            CheckDBVer = False
                        ElseIf curDBver = 284 Then
                            ' Running statements before UpdDBver applies again from here through
                            ' step 295.
                            Dim sSQL2 As String = "CREATE TABLE `operations_payberry` (" &
            "`id` int(11) NOT NULL AUTO_INCREMENT, " &
            "`sum` decimal(18, 2) NULL DEFAULT 0.00, " &
            "`operation_id` varchar(64) CHARACTER SET utf8 COLLATE utf8_general_ci NULL DEFAULT '', " &
            "`status` text CHARACTER SET utf8 COLLATE utf8_general_ci NULL, " &
            "`actiondate` datetime NULL DEFAULT '2000-01-01 00:00:00', " &
            "PRIMARY KEY (`id`) USING BTREE" &
            ") ENGINE = MyISAM AUTO_INCREMENT = 1 CHARACTER SET = utf8 COLLATE = utf8_general_ci ROW_FORMAT = Dynamic;"
                            SqlObj.ExecuteSQL(sSQL2, False)

                            curDBver += 1

                            UpdDBver(curDBver, SqlObj)

                            CheckDBVer = False
                        ElseIf curDBver = 285 Then
                            ' Three separate ALTERs add description, informer (default 1) and name
                            ' to tarifs. Each is placed after the column the previous one created,
                            ' so they must run in this order.
                            Dim sSQL2 As String = "ALTER TABLE `tarifs` " &
            "ADD COLUMN `temporary_access_description` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL AFTER `temporary_access_count_limit`;"
                            SqlObj.ExecuteSQL(sSQL2, False)

                            sSQL2 = "ALTER TABLE `tarifs` " &
        "ADD COLUMN `temporary_access_informer` tinyint(1) NOT NULL DEFAULT 1 AFTER `temporary_access_description`;"
                            SqlObj.ExecuteSQL(sSQL2, False)

                            sSQL2 = "ALTER TABLE `tarifs` " &
        "ADD COLUMN `temporary_access_name` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL AFTER `temporary_access_informer`;"
                            SqlObj.ExecuteSQL(sSQL2, False)
                            curDBver += 1

                            UpdDBver(curDBver, SqlObj)

                            CheckDBVer = False
                        ElseIf curDBver = 286 Then
                            Dim sSQL2 As String = "CREATE TABLE IF NOT EXISTS `operations_gorod74` (" &
                            "`id` int(11) NOT NULL AUTO_INCREMENT, " &
                            "`contract` varchar(100) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, " &
                            "`sum` varchar(10) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, " &
                            "`operation_id` varchar(255) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, " &
                            "`date` datetime NOT NULL, " &
                            "PRIMARY KEY (`id`)" &
                            ") ENGINE=MyISAM DEFAULT CHARSET=utf8;"
                            SqlObj.ExecuteSQL(sSQL2, False)

                            curDBver += 1

                            UpdDBver(curDBver, SqlObj)

                            CheckDBVer = False
                        ElseIf curDBver = 287 Then
                            ' The interfaces table is created and the version stored before the
                            ' table is filled. An exception while inserting therefore leaves
                            ' DB_VER at 288, and the rows are not inserted again on a later call.
                            Dim sSQL2 As String = "CREATE TABLE IF NOT EXISTS `interfaces` (" &
"`id` int UNSIGNED NOT NULL AUTO_INCREMENT, " &
"`name` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, " &
"`router` bigint NOT NULL, " &
"PRIMARY KEY (`id`)" &
") ENGINE = MyISAM CHARACTER SET = utf8 COLLATE = utf8_general_ci;"
                            SqlObj.ExecuteSQL(sSQL2, False)

                            curDBver += 1

                            UpdDBver(curDBver, SqlObj)

                            CheckDBVer = False

                            ' Connections are walked from last to first. Each name in a
                            ' connection's InterfacesList becomes one row whose router is that
                            ' connection's GUID, and the name passes through EscapeString before
                            ' being quoted. A connection with three interfaces adds three rows.
                            For K = MyParams.ConnectParams.Count - 1 To 0 Step -1
                                Dim cp As Settings.Connection = MyParams.ConnectParams(K)
                                For I = 0 To cp.InterfacesList.Count - 1
                                    SqlObj.ExecuteSQL(String.Format("INSERT INTO `interfaces` (`name`,`router`) VALUES('{0}',{1});", EscapeString(cp.InterfacesList(I)), cp.GUID), False)
                                Next
                            Next
                        ElseIf curDBver = 288 Then
                            ' visible is added with default 1 and then set to 1 explicitly on
                            ' every tickets row.
                            Dim sSQL2 As String = "ALTER TABLE `tickets` " &
"ADD COLUMN `visible` int UNSIGNED NOT NULL DEFAULT 1 AFTER `use_alert_time`;"
                            SqlObj.ExecuteSQL(sSQL2, False)
                            sSQL2 = "UPDATE `tickets` SET `visible` = 1;"
                            SqlObj.ExecuteSQL(sSQL2, False)

                            curDBver += 1

                            UpdDBver(curDBver, SqlObj)

                            CheckDBVer = False
                        ElseIf curDBver = 289 Then
                            Dim sSQL2 As String = "CREATE TABLE IF NOT EXISTS `operations_modulbank` (" &
"`id`  int(11) NOT NULL AUTO_INCREMENT, " &
"`sum` decimal(18,2) DEFAULT 0, " &
"`operation_id` varchar(64) CHARACTER SET utf8 COLLATE utf8_general_ci DEFAULT '', " &
"`status` TEXT CHARACTER SET utf8 COLLATE utf8_general_ci, " &
"`actiondate` datetime DEFAULT '2000-01-01 00:00:00', " &
"PRIMARY KEY (`id`)" &
") ENGINE=MyISAM DEFAULT CHARACTER SET=" & DBCharset & " COLLATE=" & DBCharset & "_general_ci;"
                            SqlObj.ExecuteSQL(sSQL2, False)

                            curDBver += 1

                            UpdDBver(curDBver, SqlObj)

                            CheckDBVer = False
                        ElseIf curDBver = 290 Then
                            Dim sSQL2 As String = "CREATE TABLE IF NOT EXISTS `operations_kaspi` (" &
"`id` int(11) NOT NULL AUTO_INCREMENT, " &
"`contract` varchar(100) NOT NULL, " &
"`sum` varchar(10) NOT NULL, " &
"`operation_id` varchar(255) NOT NULL, " &
"`date` datetime NOT NULL, " &
"PRIMARY KEY (`id`)" &
") ENGINE=MyISAM DEFAULT CHARSET=utf8;"
                            SqlObj.ExecuteSQL(sSQL2, False)

                            curDBver += 1

                            UpdDBver(curDBver, SqlObj)

                            CheckDBVer = False
                        ElseIf curDBver = 291 Then
                            ' Widens sum on operations_lugapay (step 244) and
                            ' operations_vivawallet (step 232) from float(5, 2), which caps at
                            ' 999.99, to float(15, 2).
                            Dim sSQL2 As String = "ALTER TABLE `operations_lugapay` MODIFY COLUMN `sum` float(15, 2) NULL DEFAULT NULL AFTER `contract`;"
                            SqlObj.ExecuteSQL(sSQL2, False)
                            sSQL2 = "ALTER TABLE `operations_vivawallet` MODIFY COLUMN `sum` float(15, 2) NULL DEFAULT NULL AFTER `contract`;"
                            SqlObj.ExecuteSQL(sSQL2, False)

                            curDBver += 1

                            UpdDBver(curDBver, SqlObj)

                            CheckDBVer = False
                        ElseIf curDBver = 292 Then
                            ' provider_type defaults to 0 for existing sms rows.
                            Dim sSQL2 As String = "ALTER TABLE `sms` ADD COLUMN `provider_type` smallint NOT NULL DEFAULT 0 AFTER `message_type`;"
                            SqlObj.ExecuteSQL(sSQL2, False)

                            curDBver += 1

                            UpdDBver(curDBver, SqlObj)

                            CheckDBVer = False
                        ElseIf curDBver = 293 Then
                            Dim sSQL2 As String = "CREATE TABLE IF NOT EXISTS `operations_tinkoff` (" &
"`id` int(11) NOT NULL AUTO_INCREMENT, " &
"`contract` varchar(100) NOT NULL, " &
"`sum` varchar(10) NOT NULL, " &
"`operation_id` varchar(255) NOT NULL, " &
"`date` datetime NOT NULL, " &
"PRIMARY KEY (`id`)" &
") ENGINE=MyISAM DEFAULT CHARSET=utf8;"
                            SqlObj.ExecuteSQL(sSQL2, False)

                            curDBver += 1

                            UpdDBver(curDBver, SqlObj)

                            CheckDBVer = False
                        ElseIf curDBver = 294 Then
                            ' Step 294 only advances the stored version.
                            curDBver += 1
                            UpdDBver(curDBver, SqlObj)
                            CheckDBVer = False
                        ElseIf curDBver = 295 Then
                            ' Step 295 lists the columns of search_tags, and every column whose
                            ' name starts with field_ is reissued as mediumtext NOT NULL DEFAULT
                            ' ''; other columns are untouched. The column name is the first value
                            ' of each SHOW COLUMNS row.
                            Dim sSQL2 As String = "SHOW COLUMNS FROM `search_tags`;"
                            Dim res4 As List(Of Object()) = SqlObj.ReadSQLQuery(sSQL2, False)
                            ' An empty column list skips the loop, and the version still advances.
                            If res4.Count > 0 Then
                                Dim sb As New StringBuilder
                                For Each el2 In res4
                                    If el2(0).ToString.StartsWith("field_") Then
                                        ' The ALTER is sent through ReadSQLQuery and its result is
                                        ' discarded. One ALTER goes out per matching column, with
                                        ' the name placed inside backticks as read.
                                        SqlObj.ReadSQLQuery("ALTER TABLE `search_tags` " & vbNewLine &
                         "MODIFY COLUMN `" & el2(0) & "` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL DEFAULT '';", False)
                                    End If
                                Next
                            End If
                            curDBver += 1

                            UpdDBver(curDBver, SqlObj)

                            CheckDBVer = False
                        ElseIf curDBver = 296 Then
                            ' Store-first order resumes here and holds for every later step.
                            curDBver += 1

                            UpdDBver(curDBver, SqlObj)

                            ' id becomes an auto-increment primary key placed first; adding the
                            ' key requires the existing id values to be unique.
                            SqlObj.ReadSQLQuery("ALTER TABLE `unknown_payments` " & vbNewLine &
                         "MODIFY COLUMN `id` bigint NOT NULL AUTO_INCREMENT FIRST, ADD PRIMARY KEY (`id`);", False)

                            CheckDBVer = False
                        ElseIf curDBver = 297 Then
                            curDBver += 1

                            UpdDBver(curDBver, SqlObj)

                            ' Strips every '.html' occurrence from news filenames; for example,
                            ' 'promo.html' becomes 'promo'.
                            SqlObj.ReadSQLQuery("UPDATE `news` SET `filename` = REPLACE(`filename`,'.html','');", False)

                            CheckDBVer = False
                        ElseIf curDBver = 298 Then
                            curDBver += 1

                            UpdDBver(curDBver, SqlObj)

                            ' For each cashier, walking CashiersList from last to first,
                            ' MakeCashierString is given the three lists and True. The statements
                            ' it leaves in MySQL_Fields are then executed one by one.
                            Dim MySQL_Fields As New List(Of String) : Dim MySQL_Params As New List(Of Object) : Dim MySQL_Params_Index As New List(Of Integer)
                            Dim NW As New NewWeb
                            For I = MyParams.CashiersList.Count - 1 To 0 Step -1
                                NW.MakeCashierString(I, MySQL_Params, MySQL_Params_Index, MySQL_Fields, True)
                            Next
                            For I = 0 To MySQL_Fields.Count - 1
                                SqlObj.ExecuteSQL(MySQL_Fields(I), False)
                            Next

                            CheckDBVer = False
                        ElseIf curDBver = 299 Then
                            curDBver += 1

                            UpdDBver(curDBver, SqlObj)

                            ' The key becomes (telegram_id, shortguid2). Dropping and adding the
                            ' key in one ALTER means the table is never left without a primary key
                            ' between statements.
                            SqlObj.ReadSQLQuery("ALTER TABLE `telegram_users` DROP PRIMARY KEY,ADD PRIMARY KEY (`telegram_id`, `shortguid2`);", False)

                            CheckDBVer = False
                        ElseIf curDBver = 300 Then
                            curDBver += 1

                            UpdDBver(curDBver, SqlObj)

                            ' Statements from here on are sent through ReadSQLQuery with the
                            ' result ignored.
                            SqlObj.ReadSQLQuery("CREATE TABLE IF NOT EXISTS `operations_rnkb` (" &
                                "`id` int(11) NOT NULL AUTO_INCREMENT, " &
                                "`contract` varchar(100) NOT NULL, " &
                                "`sum` varchar(10) NOT NULL, " &
                                "`operation_id` varchar(255) NOT NULL, " &
                                "`date` datetime NOT NULL, " &
                                "PRIMARY KEY (`id`)" &
                                ") ENGINE=MyISAM DEFAULT CHARSET=utf8;", False)

                            CheckDBVer = False
                        ElseIf curDBver = 301 Then
                            curDBver += 1

                            UpdDBver(curDBver, SqlObj)

                            ' operations_psbank stores shortguid next to sum, operation_id, status
                            ' and actiondate, as the alphabank, payanyway and paykeeper tables
                            ' below also do.
                            SqlObj.ReadSQLQuery("CREATE TABLE IF NOT EXISTS `operations_psbank` (" &
                            "`id`  int(11) NOT NULL AUTO_INCREMENT, " &
                            "`shortguid` bigint(20) NOT NULL DEFAULT 0, " &
                            "`sum` decimal(18,2) NULL DEFAULT 0.00, " &
                            "`operation_id` varchar(64) CHARACTER SET utf8 COLLATE utf8_general_ci NULL DEFAULT '', " &
                            "`status` text CHARACTER SET utf8 COLLATE utf8_general_ci NULL, " &
                            "`actiondate`  datetime NULL DEFAULT '2000-01-01 00:00:00', " &
                            "PRIMARY KEY (`id`)" &
                            ") ENGINE=MyISAM DEFAULT CHARACTER SET=utf8 COLLATE=utf8_general_ci;", False)

                            CheckDBVer = False
                        ElseIf curDBver = 302 Then
                            curDBver += 1

                            UpdDBver(curDBver, SqlObj)

                            SqlObj.ReadSQLQuery("CREATE TABLE IF NOT EXISTS `operations_alphabank` (" &
                            "`id`  int(11) NOT NULL AUTO_INCREMENT, " &
                            "`shortguid` bigint(20) NOT NULL DEFAULT 0, " &
                            "`sum` decimal(18,2) NULL DEFAULT 0.00, " &
                            "`operation_id` varchar(64) CHARACTER SET utf8 COLLATE utf8_general_ci NULL DEFAULT '', " &
                            "`status` text CHARACTER SET utf8 COLLATE utf8_general_ci NULL, " &
                            "`actiondate`  datetime NULL DEFAULT '2000-01-01 00:00:00', " &
                            "PRIMARY KEY (`id`)" &
                            ") ENGINE=MyISAM DEFAULT CHARACTER SET=utf8 COLLATE=utf8_general_ci;", False)

                            CheckDBVer = False
                        ElseIf curDBver = 303 Then
                            curDBver += 1

                            UpdDBver(curDBver, SqlObj)

                            ' SHOW COLUMNS returns one row per column in table order, with the
                            ' name first. If the third column is named data, creator is redefined
                            ' as unsigned bigint after parent. A table with fewer than three
                            ' columns makes res4(2) throw; the inner Catch logs it, and the
                            ' cashier statements still run.
                            Dim res4 As List(Of Object()) = SqlObj.ReadSQLQuery("SHOW COLUMNS FROM `stock`;", False)
                            Try
                                If res4(2)(0) = "data" Then
                                    SqlObj.ReadSQLQuery("ALTER TABLE `stock` MODIFY COLUMN `creator` bigint UNSIGNED NOT NULL AFTER `parent`;", False)
                                End If
                            Catch ex As Exception
                                ErrorToLog(ex, "", False, False, False)
                            End Try

                            ' The same cashier pass as step 298, but with False as the last
                            ' argument, and each statement is sent through ReadSQLQuery.
                            Dim MySQL_Fields As New List(Of String) : Dim MySQL_Params As New List(Of Object) : Dim MySQL_Params_Index As New List(Of Integer)
                            For I = MyParams.CashiersList.Count - 1 To 0 Step -1
                                NW.MakeCashierString(I, MySQL_Params, MySQL_Params_Index, MySQL_Fields, False)
                            Next
                            For Each fstr In MySQL_Fields
                                SqlObj.ReadSQLQuery(fstr, False)
                            Next

                            CheckDBVer = False
                        ElseIf curDBver = 304 Then
                            curDBver += 1

                            UpdDBver(curDBver, SqlObj)

                            CheckDBVer = False
                        ElseIf curDBver = 305 Then
                            curDBver += 1

                            UpdDBver(curDBver, SqlObj)

                            ' Dropping workparams also deletes the DB_VER row that UpdDBver has
                            ' just written, along with every other parameter stored there. The
                            ' table is rebuilt with param_name as primary key.
                            SqlObj.ReadSQLQuery("DROP TABLE `workparams`;", False)
                            SqlObj.ReadSQLQuery("CREATE TABLE IF NOT EXISTS `workparams` (" &
"`param_name` varchar(64) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, " &
"`param_value` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NULL, " &
"PRIMARY KEY (`param_name`) USING BTREE" &
") ENGINE = MyISAM CHARACTER SET = utf8 COLLATE = utf8_general_ci ROW_FORMAT = Dynamic;", False)

                            ' UpdDBver is called a second time because the drop erased the version
                            ' just stored. Without it the next DB_VER read would find no row, and
                            ' the Else branch would write LastDBverNumber instead.
                            UpdDBver(curDBver, SqlObj)

                            CheckDBVer = False
                        ElseIf curDBver = 306 Then
                            curDBver += 1

                            UpdDBver(curDBver, SqlObj)

                            SqlObj.ReadSQLQuery("CREATE TABLE IF NOT EXISTS `operations_idram` (" &
                            "`id` int(11) NOT NULL AUTO_INCREMENT, " &
                            "`contract` varchar(100) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, " &
                            "`sum` varchar(10) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, " &
                            "`operation_id` varchar(255) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, " &
                            "`date` datetime NOT NULL, " &
                            "PRIMARY KEY (`id`)" &
                            ") ENGINE=MyISAM DEFAULT CHARSET=utf8;", False)

                            CheckDBVer = False
                        ElseIf curDBver = 307 Then
                            curDBver += 1

                            UpdDBver(curDBver, SqlObj)

                            SqlObj.ReadSQLQuery("CREATE TABLE IF NOT EXISTS `operations_psbank2` (" &
                            "`id` int(11) NOT NULL AUTO_INCREMENT, " &
                            "`contract` varchar(100) CHARACTER SET utf8 COLLATE utf8_general_ci DEFAULT NULL, " &
                            "`sum` float(5,2) DEFAULT NULL, " &
                            "`operation_id` varchar(45) CHARACTER SET utf8 COLLATE utf8_general_ci DEFAULT NULL, " &
                            "`date` datetime DEFAULT NULL, " &
                            "PRIMARY KEY (`id`), " &
                            "UNIQUE KEY `operation_id_UNIQUE` (`operation_id`) USING BTREE" &
                            ") ENGINE=MyISAM DEFAULT CHARSET=utf8;", False)

                            CheckDBVer = False
                        ElseIf curDBver = 308 Then
                            curDBver += 1
                            UpdDBver(curDBver, SqlObj)

                            ' Service statements are gathered into one MySQL_Fields list from
                            ' ClientServices, DelayedPays, Turbos and Reservings, each walked from
                            ' last to first.
                            Dim MySQL_Fields As New List(Of String)
                            For I = MyParams.ClientServices.Count - 1 To 0 Step -1
                                NW.MakeServiceString2(MyParams.ClientServices(I), MySQL_Fields, False)
                            Next
                            For I = MyParams.DelayedPays.Count - 1 To 0 Step -1
                                NW.MakeServiceString2(MyParams.DelayedPays(I), MySQL_Fields, False)
                            Next
                            For I = MyParams.Turbos.Count - 1 To 0 Step -1
                                NW.MakeServiceString2(MyParams.Turbos(I), MySQL_Fields, False)
                            Next
                            For I = MyParams.Reservings.Count - 1 To 0 Step -1
                                NW.MakeServiceString2(MyParams.Reservings(I), MySQL_Fields, False)
                            Next
                            ' The collected statements are sent in batches joined by NewLineConst.
                            ' A batch closes after MaxIndex + 1 statements (MAX_QUERY_SIZE \ 3
                            ' plus one) or as soon as its text reaches MAX_QUERY_LEN, whichever
                            ' comes first.
                            Dim sb As New StringBuilder
                            Dim Index As Integer = 0
                            Dim MaxIndex As Integer = MyParams.MAX_QUERY_SIZE \ 3
                            For I = 0 To MySQL_Fields.Count - 1
                                Dim i2 As Integer = 0
                                For J = 0 To MaxIndex
                                    i2 = I + J
                                    If i2 >= MySQL_Fields.Count Then
                                        I = i2
                                        Exit For
                                    End If
                                    sb.Append(MySQL_Fields(i2) & NewLineConst)
                                    ' The length test comes after the append, so the statement
                                    ' that crosses MAX_QUERY_LEN is still part of this batch. If
                                    ' that happens at index 2, indices 0 to 2 are sent and the
                                    ' next batch starts at 3.
                                    If sb.Length >= MyParams.MAX_QUERY_LEN Then
                                        Exit For
                                    End If
                                Next
                                SqlObj.ExecuteSQL(sb.ToString, False)
                                ' Setting Length to 0 empties the builder for the next batch.
                                sb.Length = 0
                                I = i2
                                Index = I
                            Next

                            CheckDBVer = False
                        ElseIf curDBver = 309 Then
                            curDBver += 1
                            UpdDBver(curDBver, SqlObj)

                            ' The flag is set before ExportServices2 is called with True.
                            NW.NeedToUpdateServicesAndPools = True
                            NW.ExportServices2(SqlObj, True)

                            CheckDBVer = False
                        ElseIf curDBver = 310 Then
                            curDBver += 1
                            UpdDBver(curDBver, SqlObj)

                            SqlObj.ReadSQLQuery("CREATE TABLE IF NOT EXISTS `operations_payanyway` (" &
                            "`id`  int(11) NOT NULL AUTO_INCREMENT, " &
                            "`shortguid` bigint(20) NOT NULL DEFAULT 0, " &
                            "`sum` decimal(18,2) NULL DEFAULT 0.00, " &
                            "`operation_id` varchar(64) CHARACTER SET utf8 COLLATE utf8_general_ci NULL DEFAULT '', " &
                            "`status` text CHARACTER SET utf8 COLLATE utf8_general_ci NULL, " &
                            "`actiondate`  datetime NULL DEFAULT '2000-01-01 00:00:00', " &
                            "PRIMARY KEY (`id`)" &
                            ") ENGINE=MyISAM DEFAULT CHARACTER SET=utf8 COLLATE=utf8_general_ci;", False)

                            CheckDBVer = False
                        ElseIf curDBver = 311 Then
                            curDBver += 1
                            UpdDBver(curDBver, SqlObj)

                            CheckDBVer = False
                        ElseIf curDBver = 312 Then
                            curDBver += 1
                            UpdDBver(curDBver, SqlObj)

                            SqlObj.ReadSQLQuery("ALTER TABLE `cashiers` ADD COLUMN `access` tinyint(1) NOT NULL DEFAULT 1 AFTER `parent_net_master`;", False)

                            CheckDBVer = False
                        ElseIf curDBver = 313 Then
                            curDBver += 1
                            UpdDBver(curDBver, SqlObj)

                            SqlObj.ReadSQLQuery("CREATE TABLE IF NOT EXISTS `operations_paykeeper` (" &
                            "`id`  int(11) NOT NULL AUTO_INCREMENT, " &
                            "`shortguid` bigint(20) NOT NULL DEFAULT 0, " &
                            "`sum` decimal(18,2) NULL DEFAULT 0.00, " &
                            "`operation_id` varchar(64) CHARACTER SET utf8 COLLATE utf8_general_ci NULL DEFAULT '', " &
                            "`status` text CHARACTER SET utf8 COLLATE utf8_general_ci NULL, " &
                            "`actiondate`  datetime NULL DEFAULT '2000-01-01 00:00:00', " &
                            "PRIMARY KEY (`id`)" &
                            ") ENGINE=MyISAM DEFAULT CHARACTER SET=utf8 COLLATE=utf8_general_ci;", False)

                            CheckDBVer = False
                        ElseIf curDBver = 314 Then
                            curDBver += 1
                            UpdDBver(curDBver, SqlObj)

                            SqlObj.ReadSQLQuery("CREATE TABLE IF NOT EXISTS `ticket_types` (" &
                             "`id` int UNSIGNED NOT NULL AUTO_INCREMENT, " &
                             "`name` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL, " &
                             "`days_to_expired` int UNSIGNED NOT NULL, " &
                             "`visible` tinyint(1) UNSIGNED NOT NULL, " &
                             "`pos` int UNSIGNED NOT NULL, " &
                             "PRIMARY KEY (`id`));", False)

                            ' ticket_types is emptied and rebuilt from MyParams.TicketsTypes, so
                            ' pos equals the list index and the new ids are assigned in list
                            ' order.
                            SqlObj.ReadSQLQuery("DELETE FROM `ticket_types`", False)
                            For I = 0 To MyParams.TicketsTypes.Count - 1
                                Dim tt As Settings.TicketsTypeInfo = MyParams.TicketsTypes(I)
                                ' All four values are quoted as strings. visible is written as 1
                                ' or 0 from IsVisible, and the name passes through EscapeString.
                                SqlObj.ReadSQLQuery(String.Format("INSERT INTO `ticket_types` (`name`,`days_to_expired`,`visible`,`pos`) VALUES ('{0}','{1}','{2}','{3}')",
                                                                  EscapeString(tt.Name), tt.DaysToExpired, If(tt.IsVisible, 1, 0), I), False)
                                ' The new auto-increment id is written back to the in-memory
                                ' entry, keeping each TicketsTypeInfo paired with its row.
                                tt.ID = SqlObj.LastInsertID
                            Next

                            CheckDBVer = False
                        ElseIf curDBver = 315 Then
                            curDBver += 1
                            UpdDBver(curDBver, SqlObj)

                            ' The old table is renamed first, so the CREATE IF NOT EXISTS builds
                            ' operations_easypay_am only when there was no old table to rename.
                            SqlObj.ReadSQLQuery("RENAME TABLE `operations_easypayam` TO `operations_easypay_am`;", False)
                            SqlObj.ReadSQLQuery("CREATE TABLE IF NOT EXISTS `operations_easypay_am` (" &
            "`id` int(11) NOT NULL AUTO_INCREMENT, " &
            "`sum` decimal(18,2) DEFAULT 0, " &
            "`operation_id` varchar(64) CHARACTER SET utf8 COLLATE utf8_general_ci DEFAULT '', " &
            "`status` TEXT CHARACTER SET utf8 COLLATE utf8_general_ci, " &
            "`actiondate` datetime DEFAULT '2000-01-01 00:00:00', " &
            "PRIMARY KEY (`id`)" &
            ") ENGINE=MyISAM DEFAULT CHARACTER SET=" & DBCharset & " COLLATE=" & DBCharset & "_general_ci;", False)

                            CheckDBVer = False
                        End If
                    Loop
                    ' Reached once curDBver equals LastDBverNumber; an already-current database
                    ' skips the loop and arrives here directly.
                    CheckDBVer = False
                Else
                    ' An empty workparams gets DB_VER set to LastDBverNumber. If a row with the
                    ' same key already exists, ON DUPLICATE KEY UPDATE turns the insert into an
                    ' update of param_value.
                    SqlObj.ExecuteSQL("INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '" & LastDBverNumber & "') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '" & LastDBverNumber & "';", False)
                End If
                ' Cleared whether the version was migrated or freshly written, so the next call
                ' returns at the first check.
                CheckDBVer = False
            End If

            '================ Дальше код проверки наличия таблиц ========================================================================
            Try

                ' UpdatedDB is cleared before the work starts, so the work runs once per setting.
                ' An exception inside leaves the flag False and is logged by the inner Catch, and
                ' the payment sections below still run.
                If UpdatedDB = True Then
                    UpdatedDB = False
                    For I = MyParams.CashiersList.Count - 1 To 0 Step -1
                        Dim C As Settings.CashierInfo = MyParams.CashiersList(I)
                        ' PersonalParams is a '||'-separated list. When it has more than 133
                        ' entries, entry 133 is set to 0 and the list is joined back with MyJoin;
                        ' a list of 134 entries, indexes 0 to 133, is the shortest that qualifies.
                        Dim cashierParams() As String = Split(C.PersonalParams, "||")

                        If cashierParams.Length > 133 Then
                            ' Assigning 0 to an element of a String array stores the text '0'.
                            cashierParams(133) = 0
                            C.PersonalParams = cashierParams.MyJoin("||")
                        End If
                    Next
                    ' CreateDB is called after every cashier has been adjusted, with the argument
                    ' values shown.
                    CreateDB("", False, True, True, Nothing, False, False, False)
                End If

                ' PrevRefParams is reset on every pass through this section, whether or not
                ' UpdatedDB was set.
                DB_Background.PrevRefParams = Nothing
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
            ' Each payment provider block follows one pattern. It deletes the '[main]' row of that
            ' provider type from payment_params and inserts a fresh one only when both required
            ' values are non-empty. It then clears the NeedUpdate flag, so blank values leave no
            ' row behind.
            If MyParams.NeedUpdatePayeer = True Then
                SqlObj.ExecuteSQL("DELETE FROM `payment_params` WHERE `name`='[main] Payeer' and `type`=" & ConnectionType.Payeer, False)
                If MyParams.PayeerShopID.Length > 0 And MyParams.PayeerShopKey.Length > 0 Then
                    ' The new row id comes from GetRandomString, called with 13 and the digit
                    ' arguments, and params is a '||'-joined string of key/value pairs.
                    ' EscapeString covers everything from the first value to the end, including
                    ' the later key names, while the leading key name sits outside it.
                    SqlObj.ExecuteSQL("INSERT INTO `payment_params` (`id`, `name`, `type`, `params`) VALUES (" & GetRandomString(13, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9) & ",'[main] Payeer'," & ConnectionType.Payeer & ",'PayeerShopID||" & EscapeString(MyParams.PayeerShopID & "||PayeerShopKey||" & MyParams.PayeerShopKey) & "');", False)
                End If
                MyParams.NeedUpdatePayeer = False
            End If
            If MyParams.NeedUpdateOnpay = True Then
                SqlObj.ExecuteSQL("DELETE FROM `payment_params` WHERE `name`='[main] Onpay' and `type`=" & ConnectionType.Onpay, False)
                ' The same pattern for Onpay, keyed on Onpay_Login and Onpay_SecretCode.
                If MyParams.Onpay_Login.Length > 0 And MyParams.Onpay_SecretCode.Length > 0 Then
                    SqlObj.ExecuteSQL("INSERT INTO `payment_params` (`id`, `name`, `type`, `params`) VALUES (" & GetRandomString(13, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9) & ",'[main] Onpay'," & ConnectionType.Onpay & ",'Onpay_Login||" & EscapeString(MyParams.Onpay_Login & "||Onpay_SecretCode||" & MyParams.Onpay_SecretCode) & "');", False)
                End If
                MyParams.NeedUpdateOnpay = False
            End If

            If MyParams.NeedUpdateVivaWallet = True Then
                ' The same pattern for VivaWallet, keyed on VivaWallet_Merchant and
                ' VivaWallet_Key.
                SqlObj.ExecuteSQL("DELETE FROM `payment_params` WHERE `name`='[main] VivaWallet' and `type`=" & ConnectionType.VivaWallet, False)
                If MyParams.VivaWallet_Merchant.Length > 0 And MyParams.VivaWallet_Key.Length > 0 Then
                    SqlObj.ExecuteSQL("INSERT INTO `payment_params` (`id`, `name`, `type`, `params`) VALUES (" & GetRandomString(13, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9) & ",'[main] VivaWallet'," & ConnectionType.VivaWallet & ",'VivaWallet_Merchant||" & EscapeString(MyParams.VivaWallet_Merchant & "||VivaWallet_Key||" & MyParams.VivaWallet_Key) & "');", False)
                End If
                MyParams.NeedUpdateVivaWallet = False
            End If

            If MyParams.NeedUpdateYaKassa = True Then
                ' The same pattern for Yandex.Kassa, keyed on YaKassaShopID and YaKassaShopKey.
                SqlObj.ExecuteSQL("DELETE FROM `payment_params` WHERE `name`='[main] Yandex.Kassa' and `type`=" & ConnectionType.YandexKassa, False)
                If MyParams.YaKassaShopID.Length > 0 And MyParams.YaKassaShopKey.Length > 0 Then
                    SqlObj.ExecuteSQL("INSERT INTO `payment_params` (`id`, `name`, `type`, `params`) VALUES (" & GetRandomString(13, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9) & ",'[main] Yandex.Kassa'," & ConnectionType.YandexKassa & ",'YaKassaShopID||" & EscapeString(MyParams.YaKassaShopID & "||YaKassaShopKey||" & MyParams.YaKassaShopKey) & "');", False)
                End If
                MyParams.NeedUpdateYaKassa = False
            End If
            If MyParams.NeedUpdateSberbank = True Then
                SqlObj.ExecuteSQL("DELETE FROM `payment_params` WHERE `name`='[main] Sberbank' and `type`=" & ConnectionType.Sberbank, False)
                If MyParams.SberbankUsername.Length > 0 And MyParams.SberbankPassword.Length > 0 Then
                    ' Sberbank_IsTest is appended after the escaped part, outside EscapeString, as
                    ' the text form of MyParams.Sberbank_IsTest.
                    SqlObj.ExecuteSQL("INSERT INTO `payment_params` (`id`, `name`, `type`, `params`) VALUES (" & GetRandomString(13, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9) & ",'[main] Sberbank'," & ConnectionType.Sberbank & ",'SberbankUsername||" & EscapeString(MyParams.SberbankUsername & "||SberbankPassword||" & MyParams.SberbankPassword) & "||Sberbank_IsTest||" & MyParams.Sberbank_IsTest & "');", False)
                End If
                MyParams.NeedUpdateSberbank = False
            End If

            If MyParams.NeedUpdateTinkoff = True Then
                ' The same pattern for Tinkoff, keyed on TinkoffTerminalID and TinkoffPassword.
                SqlObj.ExecuteSQL("DELETE FROM `payment_params` WHERE `name`='[main] Tinkoff' and `type`=" & ConnectionType.TinkoffAcquiring, False)
                If MyParams.TinkoffTerminalID.Length > 0 And MyParams.TinkoffPassword.Length > 0 Then
                    SqlObj.ExecuteSQL("INSERT INTO `payment_params` (`id`, `name`, `type`, `params`) VALUES (" & GetRandomString(13, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9) & ",'[main] Tinkoff'," & ConnectionType.TinkoffAcquiring & ",'TinkoffTerminalID||" & EscapeString(MyParams.TinkoffTerminalID & "||TinkoffPassword||" & MyParams.TinkoffPassword) & "');", False)
                End If
                MyParams.NeedUpdateTinkoff = False
            End If

            If MyParams.NeedUpdatePayPlug = True Then
                SqlObj.ExecuteSQL("DELETE FROM `payment_params` WHERE `name`='[main] PayPlug' and `type`=" & ConnectionType.PayPlug, False)
                ' PayPlug requires both PayPlug_KEY and PayPlug_Shop, and the stored params list
                ' the shop before the key.
                If MyParams.PayPlug_KEY.Length > 0 And MyParams.PayPlug_Shop.Length > 0 Then
                    SqlObj.ExecuteSQL("INSERT INTO `payment_params` (`id`, `name`, `type`, `params`) VALUES (" & GetRandomString(13, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9) & ",'[main] PayPlug'," & ConnectionType.PayPlug & ",'PayPlug_Shop||" & EscapeString(MyParams.PayPlug_Shop & "||PayPlug_KEY||" & MyParams.PayPlug_KEY) & "');", False)
                End If
                MyParams.NeedUpdatePayPlug = False
            End If

            If MyParams.NeedUpdateROBOKASSA = True Then
                SqlObj.ExecuteSQL("DELETE FROM `payment_params` WHERE `name`='[main] ROBOKASSA' and `type`=" & ConnectionType.ROBOKASSA, False)
                ' Only Login and Password2 are tested for content, but the stored params hold
                ' Login, Password and Password2.
                If MyParams.ROBOKASSA_Login.Length > 0 And MyParams.ROBOKASSA_Password2.Length > 0 Then
                    SqlObj.ExecuteSQL("INSERT INTO `payment_params` (`id`, `name`, `type`, `params`) VALUES (" & GetRandomString(13, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9) & ",'[main] ROBOKASSA'," & ConnectionType.ROBOKASSA & ",'ROBOKASSA_Login||" & EscapeString(MyParams.ROBOKASSA_Login & "||ROBOKASSA_Password||" & MyParams.ROBOKASSA_Password & "||ROBOKASSA_Password2||" & MyParams.ROBOKASSA_Password2) & "');", False)
                End If
                MyParams.NeedUpdateROBOKASSA = False
            End If
        Catch ex As Exception
            ' Any exception not handled above ends here. Flags that were not yet cleared stay set,
            ' so their work is retried on the next call.
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

End Class
End Namespace
