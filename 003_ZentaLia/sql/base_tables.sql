-- Tables of the billing database that no CREATE TABLE text in the code makes.
-- Paths are relative to 003_ZentaLia/src/.
--
-- The code only ever alters, reads and writes these tables (they are the oldest tables of the
-- database). Each column below is one that the code's own SQL names; its type is the one the
-- code's latest ALTER ... ADD/MODIFY COLUMN gives it, or, where no ALTER names a type, the type
-- of the values the code writes. Order and keys follow the ALTER statements (FIRST/AFTER,
-- ADD PRIMARY KEY, ADD INDEX).
--
-- moneys     payments and charges (the job log of every balance change).
--            Columns: INSERT INTO `moneys` (13 columns) in FeeMonitor.MoneyActions.vb:271, User.MoneyAccount.vb:53,
--            DBExport.ReadKassa.vb:626 and 30 more; SELECT ... `uid` ... in MoneyReport.vb:154,
--            MoneyBILLING.LoadReport.vb:246, SQL_BG2.vb:403; DELETE ... WHERE uid in MoneyBilling.BillingList.vb:266.
--            Types: UpdateDBWorker.UpdateFrom153To166.vb:90 (user_name), DBExport.LocalUpdateDB.vb:473 (moneytime, ms since
--            1970), UpdateDBWorker.UpdateFrom153To166.vb:105/101/97 (cash, actball, basevalue),
--            UpdateDBWorker.UpdateFrom175To176.vb:117 and DBExport.LocalUpdateDB.vb:92 (text columns), UpdateDBWorker.UpdateFrom153To166.vb:195
--            (actionid, corrected, moneytype INT), UpdateDBWorker.UpdateFrom177To200.vb:247 (uid AUTO_INCREMENT key),
--            UpdateDBWorker.UpdateFrom177To200.vb:197 (index ind1).
--            The code's own CREATE text for this table is the constant
--            Core_Base.MoneyTableCreateQuery (used in UpdateDBWorker.UpdateFrom177To200.vb:279), which is not in
--            the repository.
-- stat       per-client state exported for the web cabinet.
--            Columns: INSERT INTO `stat` (40 columns) ... ON DUPLICATE KEY UPDATE in
--            NewWeb.MakeUserString.vb:1612; UPDATE `stat` in User.Money.vb:326; DELETE in Masters.vb:168,
--            NewWeb.vb:119; SELECT `shortguid` in NewWeb.vb:101.
--            Types: UpdateDBWorker.UpdateFrom175To176.vb:117 (text columns), UpdateDBWorker.UpdateFrom177To200.vb:109 (user_name,
--            user_pswd), UpdateDBWorker.UpdateFrom153To166.vb:137 (shortguid, primary key), UpdateDBWorker.UpdateFrom144To152.vb:21-28
--            (isarchived, daystopay INT), UpdateDBWorker.UpdateFrom167To174.vb:363 (paysize),
--            UpdateDBWorker.UpdateFrom153To166.vb:169-171 (reserving, reservingnext, paytime),
--            UpdateDBWorker.UpdateFrom153To166.vb:30-31 (webauth, can_reserving), UpdateDBWorker.UpdateFrom167To174.vb:34 (usrpppip),
--            UpdateDBWorker.UpdateFrom175To176.vb:32 (shortguid2).
-- tarifs     tariffs exported for the web cabinet.
--            Columns: INSERT INTO `tarifs` (34 columns) ... ON DUPLICATE KEY UPDATE in
--            NewWeb.MakeTarifString.vb:176; SELECT * / DELETE ... WHERE `tarif_guid` in NewWeb.vb:152,162,
--            ServiceBG_Core.WaiterRemoveTarif.vb:49.
--            Types: UpdateDBWorker.UpdateFrom175To176.vb:117 (text columns), UpdateDBWorker.UpdateFrom153To166.vb:139 (tarif_guid,
--            primary key), UpdateDBWorker.UpdateFrom153To166.vb:29 (reserving_*), UpdateDBWorker.UpdateFrom175To176.vb:32
--            (usr_interface), UpdateDBWorker.UpdateFrom177To200.vb:197 (reserving_start_at_fee_date, information),
--            DBExport.OldUpd.vb:323 (display_index), UpdateDBWorker.UpdateFrom201To203.vb:134 (reserving_can_set_date),
--            DBExport.OldUpd.vb:817 (reserving_cost2), DBExport.LocalUpdateDB.vb:137,530,532,534 (temporary_access_*).
-- sms        sent SMS log.
--            Columns: INSERT INTO `sms` (7 columns) in EldaTor/SMS.vb:420.
--            Types: UpdateDBWorker.UpdateFrom175To176.vb:117 (text columns), UpdateDBWorker.UpdateFrom153To166.vb:51 (user_guid),
--            UpdateDBWorker.UpdateFrom167To174.vb:34 (id, primary key), UpdateDBWorker.UpdateFrom177To200.vb:152 (message_type),
--            DBExport.LocalUpdateDB.vb:596 (provider_type); smstime takes 'yyyy-MM-dd HH:mm:ss' values and is
--            the one column the text conversion in UpdateDBWorker.UpdateFrom175To176.vb:117 leaves alone: datetime.
-- allstat    totals per cashier for the web cabinet.
--            Columns: INSERT INTO `allstat` (10 columns) ... ON DUPLICATE KEY UPDATE in
--            NewWeb.ExportAllstat.vb:267.
--            Types: UpdateDBWorker.UpdateFrom175To176.vb:117; primary key UpdateDBWorker.UpdateFrom153To166.vb:142.
-- moneyofday daily charges.
--            Columns: DELETE FROM moneyofday WHERE user_name = <number> and day = 'yyyy-MM-dd
--            HH:mm:ss' in MoneyBilling.BillingList.vb:284; UPDATE moneyofday SET user_name, client_login in
--            UpdateDBWorker.UpdateFrom144To152.vb:252 (user_name becomes the client's ShortGUID, as in moneys).
--            Types: from those values; client_login as UpdateDBWorker.UpdateFrom144To152.vb:176. money (the fees
--            of the day) and traf_money (money spent on traffic that day), one row a client and
--            day: SendMoneyOfDay in Core_Base.RadiusToponyms.vb.
--
-- Left out, with the reason:
--   addcash, actions, actionslog, billing, operations_krasplat: only the database upgrade steps
--     (UpdateDBWorker.UpdateFrom175To176.vb:117, UpdateDBWorker.UpdateFrom144To152.vb:192-196, UpdateDBWorker.UpdateFrom167To174.vb:82,321) name them;
--     no job reads or writes them.
--   users, user_stat, groups_list, tarifs_list, services_list: only deleted from
--     (Masters.vb:170-171, GRPForm.AddRemoveEdit.vb:299, GRPForm.GroupsAndServices.vb:281, GRPFORM.ServicesMenu.vb:33,50), and only when
--     WEB_20 is set; nothing sets WEB_20.

CREATE TABLE IF NOT EXISTS `moneys` (
  `user_name` bigint(18) NULL DEFAULT NULL,
  `moneytime` bigint(13) UNSIGNED NOT NULL DEFAULT 0,
  `cash` float(18,2) NOT NULL,
  `cash_name` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL,
  `value1` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL,
  `actball` float(18,2) NOT NULL,
  `client_login` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL,
  `uid` bigint UNSIGNED NOT NULL AUTO_INCREMENT,
  `actionid` int NULL DEFAULT NULL,
  `actionsubid` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL,
  `corrected` int NULL DEFAULT NULL,
  `basevalue` float(18,2) NOT NULL,
  `actionsubsubid` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL,
  `moneytype` int NULL DEFAULT NULL,
  PRIMARY KEY (`uid`),
  INDEX `ind1` (`user_name`)
) ENGINE = MyISAM CHARACTER SET = utf8 COLLATE = utf8_general_ci;

CREATE TABLE IF NOT EXISTS `stat` (
  `user_name` varchar(255) CHARACTER SET utf8 COLLATE utf8_bin NULL DEFAULT NULL,
  `user_pswd` text CHARACTER SET utf8 COLLATE utf8_bin NULL,
  `FIO` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL,
  `tarif` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL,
  `ballance` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL,
  `traffic` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL,
  `data1` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL,
  `data2` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL,
  `state` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL,
  `turbo` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL,
  `turboenabled` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL,
  `turboisallowed` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL,
  `promisepay` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL,
  `promisepayenabled` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL,
  `curspd` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL,
  `spdlim` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL,
  `usrip` text CHARACTER SET utf8 COLLATE utf8_general_ci NULL,
  `pinfo` text CHARACTER SET utf8 COLLATE utf8_general_ci NULL,
  `tarifends` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL,
  `nexttarif` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL,
  `otherinfo` text CHARACTER SET utf8 COLLATE utf8_general_ci NULL,
  `stopdate` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL,
  `contract` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL,
  `shortguid` bigint(18) NOT NULL,
  `client_name2` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL,
  `tarif_guid` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL,
  `isarchived` int NULL DEFAULT NULL,
  `group_guid` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL,
  `todaytraffic` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL,
  `monthtraffic` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL,
  `group_name` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL,
  `daystopay` int NULL DEFAULT NULL,
  `paysize` float(18,2) NULL DEFAULT NULL,
  `reserving` tinyint NULL DEFAULT NULL,
  `reservingnext` tinyint NULL DEFAULT NULL,
  `paytime` text CHARACTER SET utf8 COLLATE utf8_general_ci NULL,
  `webauth` tinyint(1) NULL DEFAULT 0,
  `can_reserving` tinyint(1) NULL DEFAULT 0,
  `usrpppip` text CHARACTER SET utf8 COLLATE utf8_general_ci NULL,
  `shortguid2` mediumint(8) UNSIGNED NULL DEFAULT NULL,
  PRIMARY KEY (`shortguid`)
) ENGINE = MyISAM CHARACTER SET = utf8 COLLATE = utf8_general_ci;

CREATE TABLE IF NOT EXISTS `tarifs` (
  `tarif_name` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL,
  `turbo_value` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL,
  `turbo_len` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL,
  `turbo_pause` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL,
  `turbo_cost` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL,
  `turbo_enabled` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL,
  `promisepay_addmoney` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL,
  `promisepay_adddays` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL,
  `promisepay_enabled` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL,
  `promisepay_len` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL,
  `followingtarifs` text CHARACTER SET utf8 COLLATE utf8_general_ci NULL,
  `changetarifcost` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL,
  `tarifdescr` text CHARACTER SET utf8 COLLATE utf8_general_ci NULL,
  `tarif_guid` bigint(18) NOT NULL DEFAULT 0,
  `user_pay` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL,
  `port_pay` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL,
  `first_free_ip` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL,
  `first_free_ip2` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL,
  `turbo_type` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL,
  `reserving_cost` float(18,2) NULL DEFAULT 0,
  `reserving_max_days` int NULL DEFAULT 180,
  `reserving_min_days` int(30) NULL DEFAULT 30,
  `usr_interface` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL,
  `reserving_start_at_fee_date` int(1) NULL DEFAULT NULL,
  `information` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NULL,
  `display_index` mediumint UNSIGNED NULL DEFAULT NULL,
  `reserving_can_set_date` int(1) NOT NULL,
  `reserving_cost2` float(18,2) NOT NULL,
  `use_temporary_access` int(1) NOT NULL DEFAULT 0,
  `temporary_access_length` float(18,2) NOT NULL,
  `temporary_access_count_limit` int(11) NOT NULL,
  `temporary_access_description` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL,
  `temporary_access_informer` tinyint(1) NOT NULL DEFAULT 1,
  `temporary_access_name` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL,
  PRIMARY KEY (`tarif_guid`)
) ENGINE = MyISAM CHARACTER SET = utf8 COLLATE = utf8_general_ci;

CREATE TABLE IF NOT EXISTS `sms` (
  `user_name` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL,
  `tel` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL,
  `smstime` datetime NULL DEFAULT NULL,
  `smstext` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NULL,
  `srvret` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL,
  `user_guid` bigint(20) NULL DEFAULT NULL,
  `id` int UNSIGNED NOT NULL AUTO_INCREMENT,
  `message_type` smallint UNSIGNED NOT NULL DEFAULT 0,
  `provider_type` smallint NOT NULL DEFAULT 0,
  PRIMARY KEY (`id`)
) ENGINE = MyISAM CHARACTER SET = utf8 COLLATE = utf8_general_ci;

CREATE TABLE IF NOT EXISTS `allstat` (
  `trafic` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL,
  `speed` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL,
  `lineload` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL,
  `conline` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL,
  `onclients` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL,
  `offclients` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL,
  `balance` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL,
  `spent` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL,
  `debt` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL,
  `cashier` varchar(255) CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL DEFAULT '',
  PRIMARY KEY (`cashier`)
) ENGINE = MyISAM CHARACTER SET = utf8 COLLATE = utf8_general_ci;

CREATE TABLE IF NOT EXISTS `moneyofday` (
  `user_name` bigint(18) NULL DEFAULT NULL,
  `day` datetime NULL DEFAULT NULL,
  `client_login` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NULL,
  `money` float(18,2) NOT NULL DEFAULT 0,
  `traf_money` float(18,2) NOT NULL DEFAULT 0,
  UNIQUE KEY `user_day` (`user_name`,`day`)
) ENGINE = MyISAM CHARACTER SET = utf8 COLLATE = utf8_general_ci;
