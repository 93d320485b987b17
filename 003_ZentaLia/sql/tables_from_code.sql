-- Tables of the billing database whose CREATE TABLE text is in the code (110 tables).
-- Paths are relative to 003_ZentaLia/src/.
--
-- Why this file exists: the code runs these CREATE texts only inside its database upgrade
-- steps, and none of those steps runs on a new, empty database:
--   * UpdateDBWorker.Go (UpdateFrom144 ... UpdateFrom209, UpdateFrom2010/2011) runs only from the
--     UpdateDB form (UpdateDB.vb:50), which nothing opens, and only from the version put in
--     StartVer;
--   * DBExport.LocalUpdateDB / OldUpd (DB_VER steps 146 ... 299, DBExport.OldUpd.vb, DBExport.LocalUpdateDB.vb)
--     run only when `workparams` already holds a DB_VER row below 300 (DBExport.vb:196-206),
--     and `workparams` itself is made only by UpdateFrom2010 (and by MikroBILL/DBExport.LocalUpdateDB.vb,
--     which is left out of the build).
-- A new database is meant to be made from CREATE_DB_Q (006_MellaRio/src/Core.vb:629), which
-- SQL.ProcessError (MikroBILL/SQL_Core.vb:51) and MyConfig (MyConfig.ServerSetup.vb:120) fill by calling
-- Make_Create_DB_Array; that method is in no file. This file and base_tables.sql are what it
-- is to hold.
--
-- How the text below was made from the code: the code's own DDL statements were run in the
-- order the code runs them on an empty MariaDB database, and each resulting table was written
-- out with SHOW CREATE TABLE (AUTO_INCREMENT counters dropped, "IF NOT EXISTS" added):
--   1. UpdateFrom144 ... UpdateFrom209 (ZentaLia/UpdateDBWorker*.vb), in version order, the
--      MySQL branch of each If(MyParams.UseMySQL, ...), DBCharset = utf8;
--   2. the CREATE TABLE texts and the ADD clauses of the DB_VER steps 146 ... 299
--      (ZentaLia/DBExport.OldUpd.vb, DBExport.LocalUpdateDB.vb), for what step 1 does not make;
--   3. the ALTERs of `stock` from step 1 again: the code's CREATE text for `stock` in
--      UpdateFrom203 (UpdateDBWorker.UpdateFrom201To203.vb:29) names `creator` twice and fails, so `stock` comes
--      from DB_VER step 212 (DBExport.OldUpd.vb:863);
--   4. UpdateFrom2010 and UpdateFrom2011 (MikroBILL/UpdateDBWorker.UpdateFrom2010.vb, MikroBILL/UpdateDBWorker.vb).
-- `cards` and `trafofday` come from the code's texts for `cards_new` and `trafofday_new`, which
-- the same steps rename (UpdateDBWorker.UpdateFrom167To174.vb:438, :198).
-- Left out: statements on the tables of base_tables.sql, the backup copies (*_old_<time>),
-- the per-month NetFlow tables trafflow2_* (the program makes them itself: FlowWriter.vb:82,
-- SaveLoadCore.ReadCFG.vb:1481) and the custom field_* columns of `search_tags` (made from the
-- program's field list at run time).
-- Where the code names no ENGINE (the oldest texts), the server's default engine stands.
--
-- Where each table comes from (CREATE text, then the ALTER statements that changed it):
-- access_tokens: CREATE ZentaLia/UpdateDBWorker.UpdateFrom204To206.vb:93
-- actions_api: CREATE ZentaLia/UpdateDBWorker.UpdateFrom177To200.vb:109
-- actionslog2: CREATE ZentaLia/UpdateDBWorker.UpdateFrom177To200.vb:25
-- addcash2: CREATE ZentaLia/UpdateDBWorker.UpdateFrom167To174.vb:321; then ALTER ZentaLia/UpdateDBWorker.UpdateFrom175To176.vb:117
-- agent_msgs: CREATE ZentaLia/UpdateDBWorker.UpdateFrom167To174.vb:229; then ALTER ZentaLia/UpdateDBWorker.UpdateFrom175To176.vb:117
-- bookmarks: CREATE ZentaLia/UpdateDBWorker.UpdateFrom204To206.vb:26
-- cards: CREATE ZentaLia/UpdateDBWorker.UpdateFrom167To174.vb:376; renamed ZentaLia/UpdateDBWorker.UpdateFrom167To174.vb:438; then ALTER ZentaLia/UpdateDBWorker.UpdateFrom167To174.vb:275, ZentaLia/UpdateDBWorker.UpdateFrom175To176.vb:117, ZentaLia/UpdateDBWorker.UpdateFrom177To200.vb:197, ZentaLia/UpdateDBWorker.UpdateFrom177To200.vb:109, ZentaLia/UpdateDBWorker.UpdateFrom204To206.vb:141
-- cashiers: CREATE ZentaLia/UpdateDBWorker.UpdateFrom177To200.vb:109; then ALTER ZentaLia/UpdateDBWorker.UpdateFrom177To200.vb:109, ZentaLia/UpdateDBWorker.UpdateFrom177To200.vb:25, ZentaLia/UpdateDBWorker.UpdateFrom204To206.vb:141, MikroBILL/UpdateDBWorker.vb:21
-- contacts: CREATE ZentaLia/UpdateDBWorker.UpdateFrom177To200.vb:25
-- custom_menu: CREATE ZentaLia/UpdateDBWorker.UpdateFrom201To203.vb:134
-- emailpay_log: CREATE ZentaLia/UpdateDBWorker.UpdateFrom177To200.vb:247
-- fields: CREATE ZentaLia/UpdateDBWorker.UpdateFrom201To203.vb:27
-- groups: CREATE ZentaLia/UpdateDBWorker.UpdateFrom144To152.vb:29; then ALTER ZentaLia/UpdateDBWorker.UpdateFrom144To152.vb:30, ZentaLia/UpdateDBWorker.UpdateFrom144To152.vb:31, ZentaLia/UpdateDBWorker.UpdateFrom153To166.vb:138, ZentaLia/UpdateDBWorker.UpdateFrom175To176.vb:117, ZentaLia/UpdateDBWorker.UpdateFrom175To176.vb:32, ZentaLia/UpdateDBWorker.UpdateFrom177To200.vb:197, ZentaLia/UpdateDBWorker.UpdateFrom204To206.vb:93
-- interfaces: CREATE ZentaLia/UpdateDBWorker.vb:300
-- last_tel_check: CREATE ZentaLia/UpdateDBWorker.UpdateFrom201To203.vb:134
-- last_users: CREATE ZentaLia/UpdateDBWorker.UpdateFrom201To203.vb:134
-- liqpay_params: CREATE ZentaLia/UpdateDBWorker.UpdateFrom167To174.vb:123; then ALTER ZentaLia/UpdateDBWorker.UpdateFrom175To176.vb:117
-- login_first: CREATE ZentaLia/UpdateDBWorker.UpdateFrom153To166.vb:71
-- logons: CREATE ZentaLia/UpdateDBWorker.UpdateFrom167To174.vb:82; then ALTER ZentaLia/UpdateDBWorker.UpdateFrom175To176.vb:32
-- mails: CREATE ZentaLia/UpdateDBWorker.UpdateFrom153To166.vb:50; then ALTER ZentaLia/UpdateDBWorker.UpdateFrom167To174.vb:368, ZentaLia/UpdateDBWorker.UpdateFrom167To174.vb:370, ZentaLia/UpdateDBWorker.UpdateFrom167To174.vb:34, ZentaLia/UpdateDBWorker.UpdateFrom175To176.vb:117
-- money_accounts: CREATE ZentaLia/UpdateDBWorker.UpdateFrom204To206.vb:26
-- news: CREATE ZentaLia/UpdateDBWorker.UpdateFrom153To166.vb:160; then ALTER ZentaLia/UpdateDBWorker.UpdateFrom153To166.vb:161, ZentaLia/UpdateDBWorker.UpdateFrom153To166.vb:162, ZentaLia/UpdateDBWorker.UpdateFrom153To166.vb:163, ZentaLia/UpdateDBWorker.UpdateFrom153To166.vb:164, ZentaLia/UpdateDBWorker.UpdateFrom167To174.vb:34, ZentaLia/UpdateDBWorker.UpdateFrom175To176.vb:117, ZentaLia/UpdateDBWorker.UpdateFrom204To206.vb:141
-- objects: CREATE ZentaLia/UpdateDBWorker.UpdateFrom177To200.vb:197; then ALTER ZentaLia/UpdateDBWorker.UpdateFrom177To200.vb:109, ZentaLia/UpdateDBWorker.UpdateFrom204To206.vb:26
-- omegatv_channels: CREATE ZentaLia/UpdateDBWorker.UpdateFrom177To200.vb:25; then ALTER ZentaLia/UpdateDBWorker.UpdateFrom201To203.vb:134
-- omegatv_subscriptions: CREATE ZentaLia/UpdateDBWorker.UpdateFrom177To200.vb:25; then ALTER ZentaLia/UpdateDBWorker.UpdateFrom201To203.vb:134
-- online_cashiers: CREATE ZentaLia/UpdateDBWorker.UpdateFrom201To203.vb:134
-- onoffline: CREATE ZentaLia/UpdateDBWorker.UpdateFrom144To152.vb:186; then ALTER ZentaLia/UpdateDBWorker.UpdateFrom144To152.vb:199, ZentaLia/UpdateDBWorker.UpdateFrom175To176.vb:117, ZentaLia/UpdateDBWorker.UpdateFrom204To206.vb:141
-- operations: CREATE ZentaLia/UpdateDBWorker.UpdateFrom153To166.vb:327; then ALTER ZentaLia/UpdateDBWorker.UpdateFrom167To174.vb:229, ZentaLia/UpdateDBWorker.UpdateFrom201To203.vb:27, ZentaLia/UpdateDBWorker.UpdateFrom204To206.vb:141, ZentaLia/UpdateDBWorker.vb:343
-- operations_2click: CREATE ZentaLia/UpdateDBWorker.UpdateFrom204To206.vb:26
-- operations_alphabank: CREATE MikroBILL/UpdateDBWorker.UpdateFrom2010.vb:31
-- operations_businessru: CREATE ZentaLia/UpdateDBWorker.UpdateFrom204To206.vb:141
-- operations_city24: CREATE ZentaLia/UpdateDBWorker.UpdateFrom175To176.vb:32
-- operations_citypay: CREATE ZentaLia/UpdateDBWorker.UpdateFrom167To174.vb:34; then ALTER ZentaLia/UpdateDBWorker.UpdateFrom175To176.vb:117
-- operations_citypaysu: CREATE ZentaLia/UpdateDBWorker.UpdateFrom167To174.vb:34; then ALTER ZentaLia/UpdateDBWorker.UpdateFrom175To176.vb:117
-- operations_ckassa: CREATE ZentaLia/UpdateDBWorker.UpdateFrom201To203.vb:89
-- operations_clickuz: CREATE ZentaLia/UpdateDBWorker.UpdateFrom204To206.vb:93; then ALTER ZentaLia/UpdateDBWorker.UpdateFrom204To206.vb:26
-- operations_compay: CREATE ZentaLia/UpdateDBWorker.UpdateFrom153To166.vb:183; then ALTER ZentaLia/UpdateDBWorker.UpdateFrom167To174.vb:229, ZentaLia/UpdateDBWorker.UpdateFrom175To176.vb:117
-- operations_easypay: CREATE ZentaLia/UpdateDBWorker.UpdateFrom175To176.vb:32
-- operations_easypay_am: CREATE ZentaLia/UpdateDBWorker.UpdateFrom177To200.vb:25; renamed MikroBILL/UpdateDBWorker.vb:21
-- operations_globalmoney: CREATE ZentaLia/UpdateDBWorker.UpdateFrom201To203.vb:27
-- operations_gorod74: CREATE ZentaLia/UpdateDBWorker.vb:300
-- operations_gosbanklnr: CREATE ZentaLia/UpdateDBWorker.UpdateFrom201To203.vb:27
-- operations_haypost: CREATE ZentaLia/UpdateDBWorker.UpdateFrom177To200.vb:25
-- operations_idram: CREATE MikroBILL/UpdateDBWorker.UpdateFrom2010.vb:31
-- operations_initpro: CREATE ZentaLia/UpdateDBWorker.UpdateFrom204To206.vb:26
-- operations_ipayua: CREATE ZentaLia/UpdateDBWorker.UpdateFrom204To206.vb:93
-- operations_kaspi: CREATE ZentaLia/UpdateDBWorker.UpdateFrom201To203.vb:134
-- operations_kassa24: CREATE ZentaLia/UpdateDBWorker.UpdateFrom201To203.vb:27
-- operations_kasservice: CREATE ZentaLia/UpdateDBWorker.UpdateFrom177To200.vb:25
-- operations_liqpay: CREATE ZentaLia/UpdateDBWorker.UpdateFrom153To166.vb:271; then ALTER ZentaLia/UpdateDBWorker.UpdateFrom153To166.vb:143, ZentaLia/UpdateDBWorker.UpdateFrom167To174.vb:229, ZentaLia/UpdateDBWorker.UpdateFrom175To176.vb:117
-- operations_lugapay: CREATE ZentaLia/UpdateDBWorker.UpdateFrom204To206.vb:141; then ALTER ZentaLia/UpdateDBWorker.vb:300
-- operations_mobidram: CREATE ZentaLia/UpdateDBWorker.UpdateFrom204To206.vb:93
-- operations_modulbank: CREATE ZentaLia/UpdateDBWorker.vb:300
-- operations_nonstop: CREATE ZentaLia/UpdateDBWorker.UpdateFrom167To174.vb:82; then ALTER ZentaLia/UpdateDBWorker.UpdateFrom175To176.vb:117
-- operations_osmp: CREATE ZentaLia/DBExport.OldUpd.vb:476 (DB_VER step 178)
-- operations_osmp_sbrf: CREATE ZentaLia/UpdateDBWorker.UpdateFrom201To203.vb:27
-- operations_payanyway: CREATE MikroBILL/UpdateDBWorker.vb:21
-- operations_payberry: CREATE ZentaLia/UpdateDBWorker.vb:343
-- operations_paycomuz: CREATE ZentaLia/UpdateDBWorker.UpdateFrom204To206.vb:26; then ALTER ZentaLia/UpdateDBWorker.UpdateFrom204To206.vb:26
-- operations_payeer: CREATE ZentaLia/UpdateDBWorker.UpdateFrom153To166.vb:294; then ALTER ZentaLia/UpdateDBWorker.UpdateFrom167To174.vb:229, ZentaLia/UpdateDBWorker.UpdateFrom175To176.vb:117
-- operations_payhub: CREATE ZentaLia/UpdateDBWorker.vb:343
-- operations_paykeeper: CREATE MikroBILL/UpdateDBWorker.vb:21
-- operations_payplug: CREATE ZentaLia/UpdateDBWorker.UpdateFrom167To174.vb:473; then ALTER ZentaLia/UpdateDBWorker.UpdateFrom167To174.vb:229, ZentaLia/UpdateDBWorker.UpdateFrom175To176.vb:117
-- operations_privat: CREATE ZentaLia/UpdateDBWorker.UpdateFrom175To176.vb:32
-- operations_prodamus: CREATE ZentaLia/UpdateDBWorker.UpdateFrom201To203.vb:27; then ALTER ZentaLia/UpdateDBWorker.UpdateFrom201To203.vb:27
-- operations_psbank: CREATE MikroBILL/UpdateDBWorker.UpdateFrom2010.vb:31
-- operations_psbank2: CREATE MikroBILL/UpdateDBWorker.UpdateFrom2010.vb:31
-- operations_qiwi: CREATE ZentaLia/UpdateDBWorker.UpdateFrom177To200.vb:247
-- operations_rnkb: CREATE MikroBILL/UpdateDBWorker.UpdateFrom2010.vb:31
-- operations_robokassa: CREATE ZentaLia/UpdateDBWorker.UpdateFrom177To200.vb:247
-- operations_sberbank: CREATE ZentaLia/UpdateDBWorker.UpdateFrom177To200.vb:25
-- operations_sistema: CREATE ZentaLia/UpdateDBWorker.UpdateFrom204To206.vb:26
-- operations_telcell: CREATE ZentaLia/UpdateDBWorker.UpdateFrom175To176.vb:32
-- operations_tinkoff: CREATE ZentaLia/UpdateDBWorker.vb:300
-- operations_vivawallet: CREATE ZentaLia/UpdateDBWorker.UpdateFrom204To206.vb:141; then ALTER ZentaLia/UpdateDBWorker.vb:300
-- operations_yandexkassa: CREATE ZentaLia/UpdateDBWorker.UpdateFrom177To200.vb:25
-- operations_yandexmoney: CREATE ZentaLia/UpdateDBWorker.UpdateFrom167To174.vb:82; then ALTER ZentaLia/UpdateDBWorker.UpdateFrom175To176.vb:117
-- payment_accs_logs: CREATE ZentaLia/UpdateDBWorker.vb:343
-- payment_params: CREATE ZentaLia/UpdateDBWorker.UpdateFrom201To203.vb:27
-- receipts: CREATE ZentaLia/UpdateDBWorker.UpdateFrom204To206.vb:26; then ALTER ZentaLia/UpdateDBWorker.UpdateFrom204To206.vb:26
-- recently_edited: CREATE ZentaLia/UpdateDBWorker.vb:343
-- refresh_db: CREATE ZentaLia/UpdateDBWorker.UpdateFrom177To200.vb:25
-- refresh_system_db: CREATE ZentaLia/UpdateDBWorker.UpdateFrom201To203.vb:134; then ALTER ZentaLia/UpdateDBWorker.UpdateFrom201To203.vb:134
-- renamed_strings: CREATE ZentaLia/UpdateDBWorker.vb:343
-- search_tags: CREATE ZentaLia/UpdateDBWorker.UpdateFrom204To206.vb:93; then ALTER ZentaLia/UpdateDBWorker.UpdateFrom204To206.vb:26
-- services: CREATE ZentaLia/UpdateDBWorker.UpdateFrom153To166.vb:361; then ALTER ZentaLia/UpdateDBWorker.UpdateFrom153To166.vb:312, ZentaLia/UpdateDBWorker.UpdateFrom153To166.vb:140, ZentaLia/UpdateDBWorker.UpdateFrom153To166.vb:28, ZentaLia/UpdateDBWorker.UpdateFrom167To174.vb:476, ZentaLia/UpdateDBWorker.UpdateFrom167To174.vb:34, ZentaLia/UpdateDBWorker.UpdateFrom175To176.vb:117, ZentaLia/UpdateDBWorker.UpdateFrom177To200.vb:247, ZentaLia/UpdateDBWorker.UpdateFrom177To200.vb:152, ZentaLia/UpdateDBWorker.UpdateFrom177To200.vb:109, ZentaLia/UpdateDBWorker.UpdateFrom204To206.vb:141
-- smotreshka_channels: CREATE ZentaLia/UpdateDBWorker.UpdateFrom177To200.vb:152; then ALTER ZentaLia/UpdateDBWorker.UpdateFrom177To200.vb:152, ZentaLia/UpdateDBWorker.UpdateFrom201To203.vb:134
-- smotreshka_subscriptions: CREATE ZentaLia/UpdateDBWorker.UpdateFrom177To200.vb:152; then ALTER ZentaLia/UpdateDBWorker.UpdateFrom201To203.vb:134
-- sms_templates: CREATE ZentaLia/UpdateDBWorker.UpdateFrom167To174.vb:478; then ALTER ZentaLia/UpdateDBWorker.UpdateFrom175To176.vb:117
-- smspay_log: CREATE ZentaLia/UpdateDBWorker.UpdateFrom177To200.vb:197; then ALTER ZentaLia/DBExport.OldUpd.vb:151 (DB_VER step 154)
-- speedtest: CREATE ZentaLia/UpdateDBWorker.UpdateFrom201To203.vb:27
-- stock: CREATE ZentaLia/DBExport.OldUpd.vb:863 (DB_VER step 212); then ALTER ZentaLia/DBExport.LocalUpdateDB.vb:57 (DB_VER step 223), ZentaLia/UpdateDBWorker.UpdateFrom204To206.vb:141, MikroBILL/UpdateDBWorker.UpdateFrom2010.vb:57
-- stock_types: CREATE ZentaLia/UpdateDBWorker.UpdateFrom201To203.vb:27; then ALTER ZentaLia/UpdateDBWorker.UpdateFrom201To203.vb:27
-- system_objects: CREATE ZentaLia/UpdateDBWorker.UpdateFrom201To203.vb:134; then ALTER ZentaLia/UpdateDBWorker.UpdateFrom201To203.vb:134, ZentaLia/UpdateDBWorker.UpdateFrom201To203.vb:89
-- telegram_users: CREATE ZentaLia/UpdateDBWorker.UpdateFrom204To206.vb:93; then ALTER ZentaLia/UpdateDBWorker.vb:238
-- ticket_types: CREATE MikroBILL/UpdateDBWorker.vb:21
-- tickets: CREATE ZentaLia/UpdateDBWorker.UpdateFrom144To152.vb:77; then ALTER ZentaLia/UpdateDBWorker.UpdateFrom144To152.vb:80, ZentaLia/UpdateDBWorker.UpdateFrom144To152.vb:59, ZentaLia/UpdateDBWorker.UpdateFrom144To152.vb:19, ZentaLia/UpdateDBWorker.UpdateFrom144To152.vb:20, ZentaLia/UpdateDBWorker.UpdateFrom153To166.vb:32, ZentaLia/UpdateDBWorker.UpdateFrom167To174.vb:321, ZentaLia/UpdateDBWorker.UpdateFrom167To174.vb:229, ZentaLia/UpdateDBWorker.UpdateFrom175To176.vb:117, ZentaLia/UpdateDBWorker.UpdateFrom177To200.vb:152, ZentaLia/UpdateDBWorker.UpdateFrom204To206.vb:141, ZentaLia/UpdateDBWorker.vb:300
-- toponyms: CREATE ZentaLia/UpdateDBWorker.UpdateFrom201To203.vb:89; then ALTER ZentaLia/UpdateDBWorker.UpdateFrom201To203.vb:89
-- trafofday: CREATE ZentaLia/UpdateDBWorker.UpdateFrom167To174.vb:141; renamed ZentaLia/UpdateDBWorker.UpdateFrom167To174.vb:198
-- trafstat: CREATE ZentaLia/UpdateDBWorker.UpdateFrom144To152.vb:190; then ALTER ZentaLia/UpdateDBWorker.UpdateFrom144To152.vb:200, ZentaLia/UpdateDBWorker.UpdateFrom144To152.vb:116, ZentaLia/UpdateDBWorker.UpdateFrom144To152.vb:94, ZentaLia/UpdateDBWorker.UpdateFrom144To152.vb:95, ZentaLia/UpdateDBWorker.UpdateFrom167To174.vb:321, ZentaLia/UpdateDBWorker.UpdateFrom204To206.vb:93
-- tv24h_channels: CREATE ZentaLia/UpdateDBWorker.UpdateFrom177To200.vb:25; then ALTER ZentaLia/UpdateDBWorker.UpdateFrom201To203.vb:134
-- tv24h_subscriptions: CREATE ZentaLia/UpdateDBWorker.UpdateFrom177To200.vb:25; then ALTER ZentaLia/UpdateDBWorker.UpdateFrom201To203.vb:134
-- unknown_payments: CREATE ZentaLia/UpdateDBWorker.UpdateFrom204To206.vb:26; then ALTER ZentaLia/UpdateDBWorker.vb:238
-- users_caller_id: CREATE ZentaLia/UpdateDBWorker.UpdateFrom204To206.vb:93
-- users_ip: CREATE ZentaLia/UpdateDBWorker.UpdateFrom167To174.vb:123; then ALTER ZentaLia/UpdateDBWorker.UpdateFrom204To206.vb:93
-- users_list: CREATE ZentaLia/UpdateDBWorker.UpdateFrom175To176.vb:57
-- who_was_active: CREATE ZentaLia/UpdateDBWorker.UpdateFrom204To206.vb:26
-- who_was_enabled: CREATE ZentaLia/UpdateDBWorker.UpdateFrom204To206.vb:26
-- workparams: CREATE MikroBILL/UpdateDBWorker.UpdateFrom2010.vb:31
-- yandex_params: CREATE ZentaLia/UpdateDBWorker.UpdateFrom177To200.vb:197

CREATE TABLE IF NOT EXISTS `access_tokens` (
  `shortguid` bigint(18) NOT NULL,
  `token` tinytext NOT NULL,
  PRIMARY KEY (`shortguid`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci;

CREATE TABLE IF NOT EXISTS `actions_api` (
  `id` bigint(20) unsigned NOT NULL AUTO_INCREMENT,
  `action` tinytext NOT NULL,
  `path` text NOT NULL,
  `value` text NOT NULL,
  `ret` text NOT NULL,
  `time` int(10) unsigned NOT NULL,
  `processed` smallint(1) NOT NULL DEFAULT 0,
  PRIMARY KEY (`id`)
) ENGINE=MyISAM DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci;

CREATE TABLE IF NOT EXISTS `actionslog2` (
  `id` int(10) unsigned NOT NULL AUTO_INCREMENT COMMENT 'Порядковый номер',
  `timeval` int(11) NOT NULL COMMENT 'UNIX-метка времени',
  `action` tinyint(3) unsigned NOT NULL COMMENT 'Действие',
  `initiator_type` tinyint(4) NOT NULL,
  `initiator` bigint(17) unsigned NOT NULL COMMENT 'Кассир-инициатор',
  `target` bigint(17) NOT NULL COMMENT 'Цель, к которой применяется действие',
  `object` bigint(17) NOT NULL,
  `comment` text NOT NULL,
  `comment2` text NOT NULL,
  `comment3` text NOT NULL,
  PRIMARY KEY (`id`)
) ENGINE=MyISAM DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci;

CREATE TABLE IF NOT EXISTS `addcash2` (
  `client` bigint(20) DEFAULT NULL,
  `cash` float(18,2) DEFAULT NULL,
  `days` float(18,2) DEFAULT NULL,
  `activator` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci DEFAULT NULL,
  `actcheck` int(11) DEFAULT NULL,
  `uid` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci DEFAULT NULL,
  `comment` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci DEFAULT NULL,
  `actiondate` datetime DEFAULT NULL
) ENGINE=MyISAM DEFAULT CHARSET=cp1251 COLLATE=cp1251_general_ci ROW_FORMAT=COMPACT;

CREATE TABLE IF NOT EXISTS `agent_msgs` (
  `user_name` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL,
  `user_guid` bigint(18) NOT NULL,
  `action_time` datetime NOT NULL DEFAULT '0000-00-01 00:00:00',
  `msg` longtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL,
  `short_msg` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL,
  `msg_guid` bigint(20) NOT NULL,
  `isreaded` tinyint(1) NOT NULL
) ENGINE=MyISAM DEFAULT CHARSET=cp1251 COLLATE=cp1251_general_ci ROW_FORMAT=DYNAMIC;

CREATE TABLE IF NOT EXISTS `bookmarks` (
  `user_id` bigint(20) NOT NULL
) ENGINE=InnoDB DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci;

CREATE TABLE IF NOT EXISTS `cards` (
  `cardlogin` text CHARACTER SET utf8 COLLATE utf8_bin NOT NULL,
  `cardpassword` text CHARACTER SET utf8 COLLATE utf8_bin NOT NULL,
  `cardpar` float(18,2) NOT NULL,
  `activatedate` datetime NOT NULL DEFAULT '0001-01-01 00:00:00',
  `createdate` datetime NOT NULL,
  `moneytype` text CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL,
  `activator` text CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL,
  `params` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL,
  `cardno` bigint(18) NOT NULL,
  `cardpar2` float(18,2) NOT NULL,
  `isenabled` int(1) NOT NULL,
  `selling_point` bigint(20) NOT NULL DEFAULT 0,
  `series` bigint(20) NOT NULL DEFAULT 0,
  `group` bigint(18) NOT NULL DEFAULT 0,
  UNIQUE KEY `cardlogin` (`cardlogin`(255))
) ENGINE=MyISAM DEFAULT CHARSET=cp1251 COLLATE=cp1251_general_ci;

CREATE TABLE IF NOT EXISTS `cashiers` (
  `guid` bigint(20) unsigned NOT NULL,
  `login` tinytext CHARACTER SET utf8 COLLATE utf8_bin NOT NULL,
  `password` tinytext CHARACTER SET utf8 COLLATE utf8_bin NOT NULL,
  `enabled` tinyint(1) NOT NULL,
  `permission` mediumtext NOT NULL,
  `linked_objects` mediumtext NOT NULL,
  `tel` tinytext NOT NULL,
  `email` tinytext NOT NULL,
  `name` tinytext NOT NULL,
  `comment` tinytext NOT NULL,
  `use_talraren` tinyint(1) NOT NULL,
  `use_mikroremote` tinyint(1) NOT NULL,
  `created` int(11) unsigned NOT NULL,
  `columns` mediumtext NOT NULL,
  `personal_params` mediumtext NOT NULL,
  `availablefrom` text NOT NULL,
  `parent_master` bigint(20) unsigned NOT NULL,
  `parent_net_master` bigint(20) unsigned NOT NULL,
  `access` tinyint(1) NOT NULL DEFAULT 1,
  PRIMARY KEY (`guid`)
) ENGINE=MyISAM DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci;

CREATE TABLE IF NOT EXISTS `contacts` (
  `contact_name` tinytext NOT NULL,
  `contact_value` varchar(4096) NOT NULL
) ENGINE=MyISAM DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci;

CREATE TABLE IF NOT EXISTS `custom_menu` (
  `menu_id` smallint(6) NOT NULL,
  `menu_name` tinytext NOT NULL,
  `menu_value` tinytext NOT NULL,
  `in_new_window` bit(1) NOT NULL,
  `in_interface` bit(1) NOT NULL
) ENGINE=MyISAM DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci;

CREATE TABLE IF NOT EXISTS `emailpay_log` (
  `id` bigint(20) unsigned NOT NULL AUTO_INCREMENT,
  `actiondate` int(11) NOT NULL,
  `email_text` mediumtext NOT NULL,
  `finded_tags` mediumtext NOT NULL,
  `result` smallint(1) NOT NULL,
  PRIMARY KEY (`id`)
) ENGINE=MyISAM DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci ROW_FORMAT=COMPACT;

CREATE TABLE IF NOT EXISTS `fields` (
  `id` bigint(18) unsigned NOT NULL,
  `field_name` tinytext NOT NULL,
  `field_type` smallint(2) unsigned NOT NULL,
  `data_array` text NOT NULL,
  `main` bit(1) NOT NULL,
  `pos` int(5) NOT NULL,
  PRIMARY KEY (`id`) USING BTREE
) ENGINE=MyISAM DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci ROW_FORMAT=DYNAMIC;

CREATE TABLE IF NOT EXISTS `groups` (
  `group_name` tinytext DEFAULT NULL,
  `group_guid` bigint(18) NOT NULL,
  `first_free_ip` tinytext DEFAULT NULL,
  `first_free_ip2` tinytext DEFAULT NULL,
  `usr_interface` tinytext DEFAULT NULL,
  `information` mediumtext DEFAULT NULL,
  `display_index` mediumint(8) unsigned NOT NULL,
  PRIMARY KEY (`group_guid`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci;

CREATE TABLE IF NOT EXISTS `interfaces` (
  `id` int(10) unsigned NOT NULL AUTO_INCREMENT,
  `name` tinytext NOT NULL,
  `router` bigint(20) NOT NULL,
  PRIMARY KEY (`id`)
) ENGINE=MyISAM DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci;

CREATE TABLE IF NOT EXISTS `last_tel_check` (
  `shortguid` bigint(18) unsigned NOT NULL,
  `timeval` bigint(18) unsigned NOT NULL,
  PRIMARY KEY (`shortguid`)
) ENGINE=MyISAM DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci;

CREATE TABLE IF NOT EXISTS `last_users` (
  `user_login` varchar(255) NOT NULL,
  `shortguid` bigint(18) NOT NULL,
  `creator_id` bigint(18) NOT NULL,
  `actiontime` bigint(20) DEFAULT NULL,
  PRIMARY KEY (`user_login`)
) ENGINE=MyISAM DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci ROW_FORMAT=DYNAMIC;

CREATE TABLE IF NOT EXISTS `liqpay_params` (
  `guid` bigint(20) NOT NULL,
  `name` tinytext NOT NULL,
  `merchant_tel` tinytext NOT NULL,
  `key_1` tinytext NOT NULL,
  `key_2` tinytext NOT NULL,
  PRIMARY KEY (`guid`)
) ENGINE=MyISAM DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci;

CREATE TABLE IF NOT EXISTS `login_first` (
  `user_id` bigint(18) NOT NULL,
  PRIMARY KEY (`user_id`)
) ENGINE=MyISAM DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci;

CREATE TABLE IF NOT EXISTS `logons` (
  `user_id` bigint(20) NOT NULL,
  `user_type` smallint(6) NOT NULL,
  `actiondate` bigint(20) NOT NULL,
  `ip` tinytext NOT NULL,
  `state` tinytext NOT NULL,
  `result` tinyint(1) NOT NULL DEFAULT 1
) ENGINE=InnoDB DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci;

CREATE TABLE IF NOT EXISTS `mails` (
  `user_name` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci DEFAULT NULL,
  `email` tinytext CHARACTER SET utf8 COLLATE utf8_general_ci DEFAULT NULL,
  `mailtime` datetime DEFAULT NULL,
  `mailtext` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci DEFAULT NULL,
  `srvret` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci DEFAULT NULL,
  `user_guid` bigint(20) DEFAULT NULL,
  `id` int(10) unsigned NOT NULL AUTO_INCREMENT,
  PRIMARY KEY (`id`)
) ENGINE=MyISAM DEFAULT CHARSET=cp1251 COLLATE=cp1251_general_ci;

CREATE TABLE IF NOT EXISTS `money_accounts` (
  `id` bigint(20) NOT NULL,
  `name` tinytext DEFAULT NULL,
  PRIMARY KEY (`id`)
) ENGINE=MyISAM DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci;

CREATE TABLE IF NOT EXISTS `news` (
  `id` int(11) NOT NULL AUTO_INCREMENT,
  `actiondate` datetime NOT NULL DEFAULT '2010-01-01 00:00:00',
  `newsheader` text NOT NULL,
  `newstext` mediumtext NOT NULL,
  `planetext` text NOT NULL,
  `filename` tinytext NOT NULL,
  `isvisible` tinyint(4) NOT NULL DEFAULT 1,
  `linkedobjects` mediumtext NOT NULL,
  `views` int(10) unsigned NOT NULL DEFAULT 0,
  PRIMARY KEY (`id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci;

CREATE TABLE IF NOT EXISTS `objects` (
  `id` int(10) unsigned NOT NULL AUTO_INCREMENT,
  `object_name` tinytext NOT NULL,
  `object_data` longblob NOT NULL,
  `file_size` bigint(20) NOT NULL DEFAULT -1,
  `for_client` tinyint(1) NOT NULL DEFAULT 0,
  PRIMARY KEY (`id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci;

CREATE TABLE IF NOT EXISTS `omegatv_channels` (
  `channel_name` tinytext NOT NULL,
  `channel_image` tinytext NOT NULL,
  `subscription_id` int(10) unsigned NOT NULL
) ENGINE=MyISAM DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci;

CREATE TABLE IF NOT EXISTS `omegatv_subscriptions` (
  `subscription_name` tinytext NOT NULL,
  `subscription_id` int(10) unsigned NOT NULL
) ENGINE=MyISAM DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci;

CREATE TABLE IF NOT EXISTS `online_cashiers` (
  `cashier` bigint(18) NOT NULL,
  `session_id` varchar(255) NOT NULL,
  `ip` tinytext NOT NULL,
  `uptime` int(11) NOT NULL,
  `last_activity` int(11) NOT NULL,
  `infinite` bit(1) NOT NULL,
  PRIMARY KEY (`cashier`,`session_id`)
) ENGINE=MyISAM DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci ROW_FORMAT=DYNAMIC;

CREATE TABLE IF NOT EXISTS `onoffline` (
  `user_name` bigint(20) DEFAULT NULL,
  `actiontime` timestamp NOT NULL,
  `value1` int(11) DEFAULT NULL,
  `user_login` tinytext DEFAULT NULL,
  `duration` int(8) NOT NULL,
  KEY `ind8` (`user_name`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci;

CREATE TABLE IF NOT EXISTS `operations` (
  `id` int(11) NOT NULL AUTO_INCREMENT,
  `sum` decimal(12,2) DEFAULT 0.00,
  `user_id` varchar(20) DEFAULT NULL,
  `status` int(11) DEFAULT 0,
  `type` varchar(64) DEFAULT NULL,
  `comment` varchar(255) DEFAULT NULL,
  `description` varchar(255) DEFAULT NULL,
  `date` datetime DEFAULT NULL,
  PRIMARY KEY (`id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci;

CREATE TABLE IF NOT EXISTS `operations_2click` (
  `id` int(11) NOT NULL AUTO_INCREMENT,
  `sum` decimal(18,2) DEFAULT 0.00,
  `operation_id` varchar(64) DEFAULT '',
  `status` text DEFAULT NULL,
  `actiondate` datetime DEFAULT '2000-01-01 00:00:00',
  PRIMARY KEY (`id`)
) ENGINE=MyISAM DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci;

CREATE TABLE IF NOT EXISTS `operations_alphabank` (
  `id` int(11) NOT NULL AUTO_INCREMENT,
  `shortguid` bigint(20) NOT NULL DEFAULT 0,
  `sum` decimal(18,2) DEFAULT 0.00,
  `operation_id` varchar(64) DEFAULT '',
  `status` text DEFAULT NULL,
  `actiondate` datetime DEFAULT '2000-01-01 00:00:00',
  PRIMARY KEY (`id`)
) ENGINE=MyISAM DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci;

CREATE TABLE IF NOT EXISTS `operations_businessru` (
  `uid` bigint(20) unsigned NOT NULL,
  `command_id` bigint(20) NOT NULL,
  PRIMARY KEY (`uid`) USING BTREE
) ENGINE=MyISAM DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci ROW_FORMAT=FIXED;

CREATE TABLE IF NOT EXISTS `operations_city24` (
  `id` int(11) NOT NULL AUTO_INCREMENT,
  `contract` varchar(100) DEFAULT NULL,
  `sum` float(5,2) DEFAULT NULL,
  `operation_id` varchar(45) DEFAULT NULL,
  `date` datetime DEFAULT NULL,
  PRIMARY KEY (`id`),
  UNIQUE KEY `operation_id_UNIQUE` (`operation_id`) USING BTREE
) ENGINE=MyISAM DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci;

CREATE TABLE IF NOT EXISTS `operations_citypay` (
  `id` int(11) NOT NULL AUTO_INCREMENT,
  `sum` decimal(18,2) DEFAULT 0.00,
  `operation_id` varchar(64) CHARACTER SET utf8 COLLATE utf8_general_ci DEFAULT '',
  `status` text CHARACTER SET utf8 COLLATE utf8_general_ci DEFAULT NULL,
  `actiondate` datetime DEFAULT '2000-01-01 00:00:00',
  PRIMARY KEY (`id`)
) ENGINE=MyISAM DEFAULT CHARSET=cp1251 COLLATE=cp1251_general_ci;

CREATE TABLE IF NOT EXISTS `operations_citypaysu` (
  `id` int(11) NOT NULL AUTO_INCREMENT,
  `sum` decimal(18,2) DEFAULT 0.00,
  `operation_id` varchar(64) CHARACTER SET utf8 COLLATE utf8_general_ci DEFAULT '',
  `status` text CHARACTER SET utf8 COLLATE utf8_general_ci DEFAULT NULL,
  `actiondate` datetime DEFAULT '2000-01-01 00:00:00',
  PRIMARY KEY (`id`)
) ENGINE=MyISAM DEFAULT CHARSET=cp1251 COLLATE=cp1251_general_ci;

CREATE TABLE IF NOT EXISTS `operations_ckassa` (
  `id` int(11) NOT NULL AUTO_INCREMENT,
  `contract` varchar(100) NOT NULL,
  `sum` varchar(10) NOT NULL,
  `operation_id` varchar(255) NOT NULL,
  `date` datetime NOT NULL,
  PRIMARY KEY (`id`)
) ENGINE=MyISAM DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci;

CREATE TABLE IF NOT EXISTS `operations_clickuz` (
  `id` int(11) NOT NULL AUTO_INCREMENT,
  `status` varchar(100) DEFAULT NULL,
  `sum` float(10,2) DEFAULT NULL,
  `operation_id` varchar(45) DEFAULT NULL,
  `date` datetime DEFAULT NULL,
  PRIMARY KEY (`id`)
) ENGINE=MyISAM DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci;

CREATE TABLE IF NOT EXISTS `operations_compay` (
  `id` int(11) NOT NULL AUTO_INCREMENT,
  `sum` decimal(10,2) DEFAULT 0.00,
  `operation_id` varchar(64) DEFAULT '',
  `status` text DEFAULT NULL,
  `actiondate` datetime DEFAULT '2000-01-01 00:00:00',
  PRIMARY KEY (`id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci;

CREATE TABLE IF NOT EXISTS `operations_easypay` (
  `id` int(11) NOT NULL AUTO_INCREMENT,
  `contract` varchar(100) DEFAULT NULL,
  `sum` varchar(10) DEFAULT NULL,
  `operation_id` varchar(45) DEFAULT NULL,
  `date` datetime DEFAULT NULL,
  `confirmed` bit(1) DEFAULT NULL,
  PRIMARY KEY (`id`),
  UNIQUE KEY `operation_id_UNIQUE` (`operation_id`) USING BTREE
) ENGINE=MyISAM DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci;

CREATE TABLE IF NOT EXISTS `operations_easypay_am` (
  `id` int(11) NOT NULL AUTO_INCREMENT,
  `contract` varchar(255) NOT NULL,
  `sum` float(255,0) NOT NULL,
  `transaction_id` int(11) NOT NULL,
  `date` datetime NOT NULL,
  PRIMARY KEY (`id`)
) ENGINE=MyISAM DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci ROW_FORMAT=COMPACT;

CREATE TABLE IF NOT EXISTS `operations_globalmoney` (
  `id` int(11) NOT NULL AUTO_INCREMENT,
  `contract` varchar(100) DEFAULT NULL,
  `sum` varchar(10) DEFAULT NULL,
  `operation_id` varchar(45) DEFAULT NULL,
  `date` datetime DEFAULT NULL,
  `confirmed` bit(1) DEFAULT NULL,
  PRIMARY KEY (`id`),
  UNIQUE KEY `operation_id_UNIQUE` (`operation_id`) USING BTREE
) ENGINE=MyISAM DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci;

CREATE TABLE IF NOT EXISTS `operations_gorod74` (
  `id` int(11) NOT NULL AUTO_INCREMENT,
  `contract` varchar(100) NOT NULL,
  `sum` varchar(10) NOT NULL,
  `operation_id` varchar(255) NOT NULL,
  `date` datetime NOT NULL,
  PRIMARY KEY (`id`)
) ENGINE=MyISAM DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci;

CREATE TABLE IF NOT EXISTS `operations_gosbanklnr` (
  `id` int(11) NOT NULL AUTO_INCREMENT,
  `sum` decimal(18,2) DEFAULT 0.00,
  `operation_id` varchar(64) DEFAULT '',
  `status` text DEFAULT NULL,
  `actiondate` datetime DEFAULT '2000-01-01 00:00:00',
  PRIMARY KEY (`id`) USING BTREE
) ENGINE=MyISAM DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci ROW_FORMAT=DYNAMIC;

CREATE TABLE IF NOT EXISTS `operations_haypost` (
  `id` int(11) NOT NULL AUTO_INCREMENT,
  `contract` varchar(255) NOT NULL,
  `sum` float(255,0) NOT NULL,
  `transaction_id` int(11) NOT NULL,
  `date` datetime NOT NULL,
  PRIMARY KEY (`id`) USING BTREE
) ENGINE=MyISAM DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci ROW_FORMAT=COMPACT;

CREATE TABLE IF NOT EXISTS `operations_idram` (
  `id` int(11) NOT NULL AUTO_INCREMENT,
  `contract` varchar(100) NOT NULL,
  `sum` varchar(10) NOT NULL,
  `operation_id` varchar(255) NOT NULL,
  `date` datetime NOT NULL,
  PRIMARY KEY (`id`)
) ENGINE=MyISAM DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci;

CREATE TABLE IF NOT EXISTS `operations_initpro` (
  `uid` bigint(20) unsigned NOT NULL,
  `command_id` tinytext NOT NULL,
  PRIMARY KEY (`uid`) USING BTREE
) ENGINE=MyISAM DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci ROW_FORMAT=FIXED;

CREATE TABLE IF NOT EXISTS `operations_ipayua` (
  `id` int(11) NOT NULL AUTO_INCREMENT,
  `contract` varchar(100) NOT NULL,
  `sum` varchar(10) NOT NULL,
  `operation_id` varchar(255) NOT NULL,
  `date` datetime NOT NULL,
  `status` tinyint(5) NOT NULL COMMENT '1 - зареєстрований, 3 - авторизований, 4 - неуспішний, 5 - успішний',
  PRIMARY KEY (`id`) USING BTREE,
  UNIQUE KEY `operationid` (`operation_id`) USING BTREE
) ENGINE=MyISAM DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci ROW_FORMAT=DYNAMIC;

CREATE TABLE IF NOT EXISTS `operations_kaspi` (
  `id` int(11) NOT NULL AUTO_INCREMENT,
  `contract` varchar(100) NOT NULL,
  `sum` varchar(10) NOT NULL,
  `operation_id` varchar(255) NOT NULL,
  `date` datetime NOT NULL,
  PRIMARY KEY (`id`)
) ENGINE=MyISAM DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci;

CREATE TABLE IF NOT EXISTS `operations_kassa24` (
  `id` int(11) NOT NULL AUTO_INCREMENT,
  `contract` varchar(100) NOT NULL,
  `sum` varchar(10) NOT NULL,
  `operation_id` varchar(255) NOT NULL,
  `date` datetime NOT NULL,
  PRIMARY KEY (`id`)
) ENGINE=MyISAM DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci;

CREATE TABLE IF NOT EXISTS `operations_kasservice` (
  `id` int(11) NOT NULL AUTO_INCREMENT,
  `sum` decimal(18,2) DEFAULT 0.00,
  `operation_id` varchar(64) DEFAULT '',
  `status` text DEFAULT NULL,
  `actiondate` datetime DEFAULT '2000-01-01 00:00:00',
  PRIMARY KEY (`id`)
) ENGINE=MyISAM DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci;

CREATE TABLE IF NOT EXISTS `operations_liqpay` (
  `id` int(11) NOT NULL AUTO_INCREMENT,
  `sum` decimal(10,2) DEFAULT 0.00,
  `operation_id` varchar(64) DEFAULT '',
  `status` text DEFAULT NULL,
  `actiondate` datetime DEFAULT NULL,
  PRIMARY KEY (`id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci;

CREATE TABLE IF NOT EXISTS `operations_lugapay` (
  `id` int(11) NOT NULL AUTO_INCREMENT,
  `contract` varchar(100) DEFAULT NULL,
  `sum` float(15,2) DEFAULT NULL,
  `operation_id` varchar(45) DEFAULT NULL,
  `date` datetime DEFAULT NULL,
  PRIMARY KEY (`id`),
  UNIQUE KEY `operation_id_UNIQUE` (`operation_id`) USING BTREE
) ENGINE=MyISAM DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci;

CREATE TABLE IF NOT EXISTS `operations_mobidram` (
  `id` int(11) NOT NULL AUTO_INCREMENT,
  `sum` decimal(18,2) DEFAULT 0.00,
  `operation_id` varchar(64) DEFAULT '',
  `status` text DEFAULT NULL,
  `actiondate` datetime DEFAULT '2000-01-01 00:00:00',
  PRIMARY KEY (`id`)
) ENGINE=MyISAM DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci;

CREATE TABLE IF NOT EXISTS `operations_modulbank` (
  `id` int(11) NOT NULL AUTO_INCREMENT,
  `sum` decimal(18,2) DEFAULT 0.00,
  `operation_id` varchar(64) DEFAULT '',
  `status` text DEFAULT NULL,
  `actiondate` datetime DEFAULT '2000-01-01 00:00:00',
  PRIMARY KEY (`id`)
) ENGINE=MyISAM DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci;

CREATE TABLE IF NOT EXISTS `operations_nonstop` (
  `id` int(11) NOT NULL AUTO_INCREMENT,
  `sum` decimal(18,2) DEFAULT 0.00,
  `operation_id` varchar(64) CHARACTER SET utf8 COLLATE utf8_general_ci DEFAULT '',
  `status` text CHARACTER SET utf8 COLLATE utf8_general_ci DEFAULT NULL,
  `actiondate` datetime DEFAULT '2000-01-01 00:00:00',
  PRIMARY KEY (`id`)
) ENGINE=MyISAM DEFAULT CHARSET=cp1251 COLLATE=cp1251_general_ci;

CREATE TABLE IF NOT EXISTS `operations_osmp` (
  `id` int(11) NOT NULL AUTO_INCREMENT,
  `contract` varchar(100) NOT NULL,
  `sum` varchar(10) NOT NULL,
  `operation_id` varchar(255) NOT NULL,
  `date` datetime NOT NULL,
  PRIMARY KEY (`id`)
) ENGINE=MyISAM DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci;

CREATE TABLE IF NOT EXISTS `operations_osmp_sbrf` (
  `id` int(11) NOT NULL AUTO_INCREMENT,
  `contract` varchar(100) NOT NULL,
  `sum` varchar(10) NOT NULL,
  `operation_id` varchar(255) NOT NULL,
  `date` datetime NOT NULL,
  PRIMARY KEY (`id`)
) ENGINE=MyISAM DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci;

CREATE TABLE IF NOT EXISTS `operations_payanyway` (
  `id` int(11) NOT NULL AUTO_INCREMENT,
  `shortguid` bigint(20) NOT NULL DEFAULT 0,
  `sum` decimal(18,2) DEFAULT 0.00,
  `operation_id` varchar(64) DEFAULT '',
  `status` text DEFAULT NULL,
  `actiondate` datetime DEFAULT '2000-01-01 00:00:00',
  PRIMARY KEY (`id`)
) ENGINE=MyISAM DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci;

CREATE TABLE IF NOT EXISTS `operations_payberry` (
  `id` int(11) NOT NULL AUTO_INCREMENT,
  `sum` decimal(18,2) DEFAULT 0.00,
  `operation_id` varchar(64) DEFAULT '',
  `status` text DEFAULT NULL,
  `actiondate` datetime DEFAULT '2000-01-01 00:00:00',
  PRIMARY KEY (`id`) USING BTREE
) ENGINE=MyISAM DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci ROW_FORMAT=DYNAMIC;

CREATE TABLE IF NOT EXISTS `operations_paycomuz` (
  `id` int(11) NOT NULL AUTO_INCREMENT,
  `contract` varchar(100) NOT NULL,
  `sum` varchar(10) NOT NULL,
  `operation_id` varchar(255) NOT NULL,
  `date` datetime NOT NULL,
  `status` tinyint(5) NOT NULL COMMENT '1 - зареєстрований, 3 - авторизований, 4 - неуспішний, 5 - успішний',
  `perform_time` datetime NOT NULL,
  `cancel_time` datetime NOT NULL,
  PRIMARY KEY (`id`) USING BTREE,
  UNIQUE KEY `operationid` (`operation_id`) USING BTREE
) ENGINE=MyISAM DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci ROW_FORMAT=DYNAMIC;

CREATE TABLE IF NOT EXISTS `operations_payeer` (
  `id` int(11) NOT NULL AUTO_INCREMENT,
  `sum` decimal(10,2) DEFAULT 0.00,
  `operation_id` varchar(64) DEFAULT '',
  `status` text DEFAULT NULL,
  `actiondate` datetime DEFAULT NULL,
  PRIMARY KEY (`id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci;

CREATE TABLE IF NOT EXISTS `operations_payhub` (
  `id` int(11) NOT NULL AUTO_INCREMENT,
  `contract` varchar(100) NOT NULL,
  `sum` varchar(10) NOT NULL,
  `operation_id` varchar(255) NOT NULL,
  `date` datetime NOT NULL,
  `status` tinyint(1) NOT NULL,
  PRIMARY KEY (`id`)
) ENGINE=MyISAM DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci;

CREATE TABLE IF NOT EXISTS `operations_paykeeper` (
  `id` int(11) NOT NULL AUTO_INCREMENT,
  `shortguid` bigint(20) NOT NULL DEFAULT 0,
  `sum` decimal(18,2) DEFAULT 0.00,
  `operation_id` varchar(64) DEFAULT '',
  `status` text DEFAULT NULL,
  `actiondate` datetime DEFAULT '2000-01-01 00:00:00',
  PRIMARY KEY (`id`)
) ENGINE=MyISAM DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci;

CREATE TABLE IF NOT EXISTS `operations_payplug` (
  `id` int(11) NOT NULL AUTO_INCREMENT,
  `sum` decimal(10,2) DEFAULT 0.00,
  `operation_id` varchar(64) DEFAULT '',
  `status` text DEFAULT NULL,
  `actiondate` datetime DEFAULT '2000-01-01 00:00:00',
  PRIMARY KEY (`id`)
) ENGINE=MyISAM DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci;

CREATE TABLE IF NOT EXISTS `operations_privat` (
  `id` int(11) NOT NULL AUTO_INCREMENT,
  `sum` decimal(18,2) DEFAULT 0.00,
  `operation_id` varchar(64) DEFAULT '',
  `status` text DEFAULT NULL,
  `actiondate` datetime DEFAULT '2000-01-01 00:00:00',
  PRIMARY KEY (`id`)
) ENGINE=MyISAM DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci;

CREATE TABLE IF NOT EXISTS `operations_prodamus` (
  `id` bigint(20) unsigned NOT NULL AUTO_INCREMENT,
  `shortguid` bigint(18) NOT NULL,
  `user_name` varchar(255) NOT NULL,
  `amount` float(10,2) DEFAULT NULL,
  `data_init` datetime DEFAULT NULL,
  `prodamus_id` bigint(18) NOT NULL,
  PRIMARY KEY (`id`)
) ENGINE=MyISAM DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci;

CREATE TABLE IF NOT EXISTS `operations_psbank` (
  `id` int(11) NOT NULL AUTO_INCREMENT,
  `shortguid` bigint(20) NOT NULL DEFAULT 0,
  `sum` decimal(18,2) DEFAULT 0.00,
  `operation_id` varchar(64) DEFAULT '',
  `status` text DEFAULT NULL,
  `actiondate` datetime DEFAULT '2000-01-01 00:00:00',
  PRIMARY KEY (`id`)
) ENGINE=MyISAM DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci;

CREATE TABLE IF NOT EXISTS `operations_psbank2` (
  `id` int(11) NOT NULL AUTO_INCREMENT,
  `contract` varchar(100) DEFAULT NULL,
  `sum` float(5,2) DEFAULT NULL,
  `operation_id` varchar(45) DEFAULT NULL,
  `date` datetime DEFAULT NULL,
  PRIMARY KEY (`id`),
  UNIQUE KEY `operation_id_UNIQUE` (`operation_id`) USING BTREE
) ENGINE=MyISAM DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci;

CREATE TABLE IF NOT EXISTS `operations_qiwi` (
  `id` int(11) NOT NULL AUTO_INCREMENT,
  `contract` varchar(100) NOT NULL,
  `sum` varchar(10) NOT NULL,
  `operation_id` varchar(255) NOT NULL,
  `date` datetime NOT NULL,
  PRIMARY KEY (`id`)
) ENGINE=MyISAM DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci;

CREATE TABLE IF NOT EXISTS `operations_rnkb` (
  `id` int(11) NOT NULL AUTO_INCREMENT,
  `contract` varchar(100) NOT NULL,
  `sum` varchar(10) NOT NULL,
  `operation_id` varchar(255) NOT NULL,
  `date` datetime NOT NULL,
  PRIMARY KEY (`id`)
) ENGINE=MyISAM DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci;

CREATE TABLE IF NOT EXISTS `operations_robokassa` (
  `id` int(10) unsigned NOT NULL AUTO_INCREMENT,
  `contract` varchar(255) NOT NULL,
  `sum` float NOT NULL,
  `datepay` datetime NOT NULL DEFAULT '1970-01-01 00:00:01',
  `inv_id` int(10) unsigned DEFAULT NULL,
  PRIMARY KEY (`id`)
) ENGINE=MyISAM DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci ROW_FORMAT=COMPACT;

CREATE TABLE IF NOT EXISTS `operations_sberbank` (
  `id` int(11) NOT NULL AUTO_INCREMENT,
  `shortguid` bigint(20) NOT NULL DEFAULT 0,
  `sum` decimal(18,2) DEFAULT 0.00,
  `operation_id` varchar(64) DEFAULT '',
  `status` text DEFAULT NULL,
  `actiondate` datetime DEFAULT '2000-01-01 00:00:00',
  PRIMARY KEY (`id`)
) ENGINE=MyISAM DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci;

CREATE TABLE IF NOT EXISTS `operations_sistema` (
  `id` int(11) NOT NULL AUTO_INCREMENT,
  `contract` varchar(100) NOT NULL,
  `sum` varchar(10) NOT NULL,
  `operation_id` varchar(255) NOT NULL,
  `date` datetime NOT NULL,
  PRIMARY KEY (`id`) USING BTREE,
  UNIQUE KEY `operationid` (`operation_id`) USING BTREE
) ENGINE=MyISAM DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci ROW_FORMAT=DYNAMIC;

CREATE TABLE IF NOT EXISTS `operations_telcell` (
  `id` int(11) NOT NULL AUTO_INCREMENT,
  `sum` decimal(18,2) DEFAULT 0.00,
  `operation_id` varchar(64) DEFAULT '',
  `status` text DEFAULT NULL,
  `actiondate` datetime DEFAULT '2000-01-01 00:00:00',
  PRIMARY KEY (`id`)
) ENGINE=MyISAM DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci;

CREATE TABLE IF NOT EXISTS `operations_tinkoff` (
  `id` int(11) NOT NULL AUTO_INCREMENT,
  `contract` varchar(100) NOT NULL,
  `sum` varchar(10) NOT NULL,
  `operation_id` varchar(255) NOT NULL,
  `date` datetime NOT NULL,
  PRIMARY KEY (`id`)
) ENGINE=MyISAM DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci;

CREATE TABLE IF NOT EXISTS `operations_vivawallet` (
  `id` int(11) NOT NULL AUTO_INCREMENT,
  `contract` varchar(100) DEFAULT NULL,
  `sum` float(15,2) DEFAULT NULL,
  `operation_id` varchar(45) DEFAULT NULL,
  `date` datetime DEFAULT NULL,
  `success` tinyint(255) DEFAULT NULL,
  PRIMARY KEY (`id`) USING BTREE,
  UNIQUE KEY `operation_id_UNIQUE` (`operation_id`) USING BTREE
) ENGINE=MyISAM DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci ROW_FORMAT=DYNAMIC;

CREATE TABLE IF NOT EXISTS `operations_yandexkassa` (
  `id` int(11) NOT NULL AUTO_INCREMENT,
  `shortguid` bigint(20) NOT NULL DEFAULT 0,
  `sum` decimal(18,2) DEFAULT 0.00,
  `operation_id` varchar(64) DEFAULT '',
  `status` text DEFAULT NULL,
  `actiondate` datetime DEFAULT '2000-01-01 00:00:00',
  PRIMARY KEY (`id`)
) ENGINE=MyISAM DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci;

CREATE TABLE IF NOT EXISTS `operations_yandexmoney` (
  `id` int(11) NOT NULL AUTO_INCREMENT,
  `sum` decimal(18,2) DEFAULT 0.00,
  `operation_id` varchar(64) CHARACTER SET utf8 COLLATE utf8_general_ci DEFAULT '',
  `status` text CHARACTER SET utf8 COLLATE utf8_general_ci DEFAULT NULL,
  `actiondate` datetime DEFAULT '2000-01-01 00:00:00',
  PRIMARY KEY (`id`)
) ENGINE=MyISAM DEFAULT CHARSET=cp1251 COLLATE=cp1251_general_ci;

CREATE TABLE IF NOT EXISTS `payment_accs_logs` (
  `id` int(10) unsigned NOT NULL AUTO_INCREMENT,
  `acc_id` bigint(20) NOT NULL,
  `operation_id` tinytext NOT NULL,
  PRIMARY KEY (`id`) USING BTREE
) ENGINE=MyISAM DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci ROW_FORMAT=DYNAMIC;

CREATE TABLE IF NOT EXISTS `payment_params` (
  `id` bigint(20) unsigned NOT NULL,
  `name` tinytext NOT NULL,
  `type` tinyint(255) NOT NULL,
  `params` text NOT NULL,
  PRIMARY KEY (`id`)
) ENGINE=MyISAM DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci;

CREATE TABLE IF NOT EXISTS `receipts` (
  `id` bigint(20) unsigned NOT NULL,
  `moneytime` bigint(13) NOT NULL,
  `usr` bigint(20) NOT NULL,
  `cash` float(18,2) NOT NULL,
  `vat` float(5,2) NOT NULL,
  PRIMARY KEY (`id`)
) ENGINE=MyISAM DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci;

CREATE TABLE IF NOT EXISTS `recently_edited` (
  `shortguid` bigint(20) NOT NULL,
  `timeval` int(11) NOT NULL,
  `sessionid` varchar(50) NOT NULL,
  PRIMARY KEY (`shortguid`,`sessionid`) USING BTREE
) ENGINE=MyISAM DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci ROW_FORMAT=DYNAMIC;

CREATE TABLE IF NOT EXISTS `refresh_db` (
  `do_refresh` smallint(1) NOT NULL
) ENGINE=MEMORY DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci;

CREATE TABLE IF NOT EXISTS `refresh_system_db` (
  `do_refresh` bigint(18) NOT NULL,
  `initiator` bigint(18) NOT NULL,
  PRIMARY KEY (`do_refresh`)
) ENGINE=MEMORY DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci ROW_FORMAT=FIXED;

CREATE TABLE IF NOT EXISTS `renamed_strings` (
  `id` int(10) unsigned NOT NULL,
  `new_value` mediumtext NOT NULL,
  `type` tinyint(4) NOT NULL,
  PRIMARY KEY (`id`)
) ENGINE=MyISAM DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci ROW_FORMAT=DYNAMIC;

CREATE TABLE IF NOT EXISTS `search_tags` (
  `shortguid` bigint(20) NOT NULL,
  `client` mediumtext NOT NULL,
  `login` mediumtext NOT NULL,
  `fio` mediumtext NOT NULL,
  `email` mediumtext NOT NULL,
  `tel` mediumtext NOT NULL,
  `tariff` mediumtext NOT NULL,
  `group` mediumtext NOT NULL,
  `ip` mediumtext NOT NULL,
  `mac` mediumtext NOT NULL,
  `contract` mediumtext NOT NULL,
  `address` mediumtext NOT NULL,
  `address2` mediumtext NOT NULL,
  `comment` mediumtext NOT NULL,
  `comment2` mediumtext NOT NULL,
  `comment3` mediumtext NOT NULL,
  `comment4` mediumtext NOT NULL,
  `company` mediumtext NOT NULL,
  `principal` mediumtext NOT NULL,
  `legal_address` mediumtext NOT NULL,
  `mailing_address` mediumtext NOT NULL,
  `billing_address` mediumtext NOT NULL,
  `ls` mediumtext NOT NULL,
  `rs` mediumtext NOT NULL,
  `inn` mediumtext NOT NULL,
  `state` tinyint(1) unsigned NOT NULL,
  `online` tinyint(1) unsigned NOT NULL,
  `traffic_day_rx` float(25,2) NOT NULL,
  `traffic_day_tx` float(25,2) NOT NULL,
  `traffic_month_rx` float(25,2) NOT NULL,
  `traffic_month_tx` float(25,2) NOT NULL,
  `traffic_rx` float(25,2) NOT NULL,
  `traffic_tx` float(25,2) NOT NULL,
  `date1` int(11) unsigned NOT NULL,
  `date2` int(11) unsigned NOT NULL,
  `speed_rx` int(11) NOT NULL,
  `speed_tx` int(11) NOT NULL,
  `limits_rx` float(20,2) NOT NULL,
  `limits_tx` float(20,2) NOT NULL,
  `activity_time` int(11) unsigned NOT NULL,
  `replanish_time` int(11) unsigned NOT NULL,
  `creation_time` int(11) unsigned NOT NULL,
  `personal_fee` float(20,2) NOT NULL,
  `personal_credit` float(20,2) NOT NULL,
  `days_to_stop` mediumint(255) unsigned NOT NULL,
  `block_reason` smallint(6) NOT NULL,
  `on_promise_payment` tinyint(1) unsigned NOT NULL,
  `pesonal_credit_algorithm` tinyint(1) unsigned NOT NULL,
  `pesonal_fee_algorithm` tinyint(1) unsigned NOT NULL,
  `tarif_guid` bigint(20) NOT NULL,
  `group_guid` bigint(20) NOT NULL,
  `balance` float(20,2) NOT NULL,
  `days_to_stop2` int(11) NOT NULL,
  `money_account_guid` bigint(20) NOT NULL,
  `money_account_name` tinytext NOT NULL,
  `recommended_pay` float(20,2) NOT NULL,
  `hometel` mediumtext NOT NULL,
  `personal_fee_day` tinyint(2) NOT NULL,
  PRIMARY KEY (`shortguid`) USING BTREE
) ENGINE=MyISAM DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci ROW_FORMAT=DYNAMIC;

CREATE TABLE IF NOT EXISTS `services` (
  `service_name` varchar(255) DEFAULT NULL,
  `guid` bigint(20) NOT NULL,
  `paysize` float(11,2) NOT NULL DEFAULT 0.00,
  `payafterday` int(11) DEFAULT NULL,
  `period` int(11) DEFAULT NULL,
  `isvisible` int(11) DEFAULT NULL,
  `startcost` float(11,2) NOT NULL DEFAULT 0.00,
  `one_time_service` int(1) DEFAULT NULL,
  `linked_guids` mediumtext DEFAULT NULL,
  `comment` mediumtext DEFAULT NULL,
  `root_service` bigint(20) NOT NULL DEFAULT 0,
  `service_type` smallint(5) unsigned NOT NULL,
  `root_service2` mediumtext NOT NULL,
  `tag` mediumtext NOT NULL,
  `display_index` mediumint(8) unsigned NOT NULL,
  `grace_period` mediumint(8) unsigned NOT NULL DEFAULT 0,
  `stopcost` float(18,2) NOT NULL,
  `can_deactivate` int(1) unsigned NOT NULL,
  PRIMARY KEY (`guid`),
  UNIQUE KEY `service_name` (`service_name`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci;

CREATE TABLE IF NOT EXISTS `smotreshka_channels` (
  `channel_name` tinytext NOT NULL,
  `channel_image` tinytext NOT NULL,
  `subscription_id` int(10) unsigned NOT NULL
) ENGINE=InnoDB DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci;

CREATE TABLE IF NOT EXISTS `smotreshka_subscriptions` (
  `subscription_name` tinytext NOT NULL,
  `subscription_id` int(10) unsigned NOT NULL
) ENGINE=InnoDB DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci;

CREATE TABLE IF NOT EXISTS `sms_templates` (
  `id` int(10) unsigned NOT NULL AUTO_INCREMENT,
  `sms_text` mediumtext NOT NULL,
  PRIMARY KEY (`id`)
) ENGINE=MyISAM DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci;

CREATE TABLE IF NOT EXISTS `smspay_log` (
  `id` bigint(20) unsigned NOT NULL AUTO_INCREMENT,
  `actiondate` int(11) NOT NULL,
  `sms_text` mediumtext NOT NULL,
  `finded_tags` mediumtext NOT NULL,
  `result` smallint(1) NOT NULL,
  `sender` tinytext NOT NULL,
  PRIMARY KEY (`id`)
) ENGINE=MyISAM DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci ROW_FORMAT=COMPACT;

CREATE TABLE IF NOT EXISTS `speedtest` (
  `id` bigint(18) NOT NULL AUTO_INCREMENT,
  `time` int(10) unsigned NOT NULL,
  `guid` bigint(18) NOT NULL,
  `ip` tinytext NOT NULL,
  `spdlim` tinytext NOT NULL,
  `json` mediumtext NOT NULL,
  PRIMARY KEY (`id`) USING BTREE
) ENGINE=MyISAM DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci ROW_FORMAT=DYNAMIC;

CREATE TABLE IF NOT EXISTS `stock` (
  `id` bigint(20) unsigned NOT NULL AUTO_INCREMENT,
  `parent` bigint(20) unsigned NOT NULL,
  `creator` bigint(20) unsigned NOT NULL,
  `data` varchar(8192) NOT NULL,
  `create_date` int(10) unsigned NOT NULL,
  `linked_to` tinytext NOT NULL,
  `balance` float(20,5) NOT NULL,
  `base_balance` float(20,5) NOT NULL,
  `reserved` float(20,5) NOT NULL DEFAULT 0.00000,
  PRIMARY KEY (`id`)
) ENGINE=MyISAM DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci;

CREATE TABLE IF NOT EXISTS `stock_types` (
  `id` bigint(18) unsigned NOT NULL,
  `name` tinytext NOT NULL,
  `comment` tinytext NOT NULL,
  `fields` text NOT NULL,
  `pos` int(5) NOT NULL,
  `countable` bit(1) NOT NULL,
  `measure` tinytext NOT NULL,
  `icon` longblob NOT NULL,
  PRIMARY KEY (`id`) USING BTREE
) ENGINE=MyISAM DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci ROW_FORMAT=DYNAMIC;

CREATE TABLE IF NOT EXISTS `system_objects` (
  `id` bigint(18) unsigned NOT NULL,
  `object_name` tinytext NOT NULL,
  `object_type` smallint(1) NOT NULL,
  `object_data` mediumtext NOT NULL,
  `quick_info` mediumtext NOT NULL,
  PRIMARY KEY (`id`) USING BTREE
) ENGINE=MyISAM DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci ROW_FORMAT=DYNAMIC;

CREATE TABLE IF NOT EXISTS `telegram_users` (
  `shortguid2` mediumint(8) unsigned NOT NULL,
  `telegram_id` bigint(18) NOT NULL,
  `allowed` int(1) NOT NULL,
  `last_command` tinyint(3) NOT NULL,
  PRIMARY KEY (`telegram_id`,`shortguid2`)
) ENGINE=MyISAM DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci ROW_FORMAT=DYNAMIC;

CREATE TABLE IF NOT EXISTS `ticket_types` (
  `id` int(10) unsigned NOT NULL AUTO_INCREMENT,
  `name` tinytext NOT NULL,
  `days_to_expired` int(10) unsigned NOT NULL,
  `visible` tinyint(1) unsigned NOT NULL,
  `pos` int(10) unsigned NOT NULL,
  PRIMARY KEY (`id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci;

CREATE TABLE IF NOT EXISTS `tickets` (
  `id` int(10) unsigned NOT NULL AUTO_INCREMENT,
  `user_name` bigint(18) NOT NULL,
  `tickettime` timestamp NOT NULL DEFAULT '2000-01-01 00:00:00',
  `tickettext` text NOT NULL,
  `ticketstatus` bit(1) NOT NULL DEFAULT b'0',
  `tickettype` tinyint(2) NOT NULL,
  `ticketcomment` text NOT NULL,
  `ticketmaster` tinytext NOT NULL,
  `ticketreaded` bit(1) NOT NULL DEFAULT b'0',
  `user_login` tinytext NOT NULL,
  `ticketcreator` text NOT NULL,
  `ticketcomment2` text NOT NULL,
  `closedate` timestamp NOT NULL DEFAULT '2000-01-01 00:00:00',
  `working_address` text NOT NULL,
  `filename` mediumtext NOT NULL,
  `alerttime` timestamp NOT NULL DEFAULT '2020-01-01 00:00:00',
  `use_alert_time` bit(1) NOT NULL DEFAULT b'0',
  `visible` int(10) unsigned NOT NULL DEFAULT 1,
  PRIMARY KEY (`id`),
  KEY `ind` (`user_name`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci;

CREATE TABLE IF NOT EXISTS `toponyms` (
  `id` int(10) unsigned NOT NULL AUTO_INCREMENT,
  `name` tinytext NOT NULL,
  `type` smallint(255) DEFAULT NULL,
  `parent` int(10) unsigned NOT NULL,
  PRIMARY KEY (`id`)
) ENGINE=MyISAM DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci;

CREATE TABLE IF NOT EXISTS `trafofday` (
  `user_name` bigint(18) NOT NULL DEFAULT 0,
  `day` int(11) NOT NULL DEFAULT 0,
  `traf_in` float(18,2) unsigned NOT NULL DEFAULT 0.00,
  `traf_out` float(18,2) unsigned NOT NULL DEFAULT 0.00,
  PRIMARY KEY (`user_name`,`day`)
) ENGINE=MyISAM DEFAULT CHARSET=cp1251 COLLATE=cp1251_general_ci;

CREATE TABLE IF NOT EXISTS `trafstat` (
  `user_name` bigint(20) DEFAULT NULL,
  `in_traf` decimal(20,0) DEFAULT NULL,
  `out_traf` decimal(20,0) DEFAULT NULL,
  `traftime` timestamp NULL DEFAULT NULL,
  KEY `ind9` (`user_name`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci;

CREATE TABLE IF NOT EXISTS `tv24h_channels` (
  `channel_name` tinytext NOT NULL,
  `channel_image` tinytext NOT NULL,
  `subscription_id` int(10) unsigned NOT NULL
) ENGINE=MyISAM DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci;

CREATE TABLE IF NOT EXISTS `tv24h_subscriptions` (
  `subscription_name` tinytext NOT NULL,
  `subscription_id` int(10) unsigned NOT NULL
) ENGINE=MyISAM DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci;

CREATE TABLE IF NOT EXISTS `unknown_payments` (
  `id` bigint(20) NOT NULL AUTO_INCREMENT,
  `moneytime` int(10) NOT NULL,
  `cash` float(18,2) NOT NULL,
  `pay_type` smallint(3) unsigned NOT NULL,
  `comment` tinytext NOT NULL,
  PRIMARY KEY (`id`)
) ENGINE=MyISAM DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci;

CREATE TABLE IF NOT EXISTS `users_caller_id` (
  `user_id` bigint(20) NOT NULL,
  `actiondate` int(11) NOT NULL,
  `acc_index` tinyint(3) unsigned NOT NULL,
  `caller_id` tinytext NOT NULL
) ENGINE=MyISAM DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci ROW_FORMAT=DYNAMIC;

CREATE TABLE IF NOT EXISTS `users_ip` (
  `user_id` bigint(20) NOT NULL,
  `actiondate` int(11) NOT NULL,
  `ip` int(11) NOT NULL,
  `pool` bigint(20) NOT NULL
) ENGINE=MyISAM DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci;

CREATE TABLE IF NOT EXISTS `users_list` (
  `shortguid` bigint(20) NOT NULL DEFAULT 0,
  `user_type` smallint(6) NOT NULL DEFAULT 1,
  `autorize` mediumtext DEFAULT NULL,
  `billing` mediumtext DEFAULT NULL,
  `day_traf_limits` mediumtext DEFAULT NULL,
  `month_traf_limits` mediumtext DEFAULT NULL,
  `personal_info` mediumtext DEFAULT NULL,
  `time_billing_data` mediumtext DEFAULT NULL,
  PRIMARY KEY (`shortguid`)
) ENGINE=MyISAM DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci;

CREATE TABLE IF NOT EXISTS `who_was_active` (
  `timeval` int(10) unsigned NOT NULL,
  `shortguid` bigint(20) NOT NULL,
  PRIMARY KEY (`timeval`,`shortguid`) USING BTREE,
  KEY `ind` (`shortguid`)
) ENGINE=MyISAM DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci;

CREATE TABLE IF NOT EXISTS `who_was_enabled` (
  `timeval` int(10) unsigned NOT NULL,
  `shortguid` bigint(20) NOT NULL,
  `state` tinyint(1) NOT NULL,
  PRIMARY KEY (`timeval`,`shortguid`,`state`) USING BTREE,
  KEY `ind` (`shortguid`)
) ENGINE=MyISAM DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci;

CREATE TABLE IF NOT EXISTS `workparams` (
  `param_name` varchar(64) NOT NULL,
  `param_value` mediumtext DEFAULT NULL,
  PRIMARY KEY (`param_name`) USING BTREE
) ENGINE=MyISAM DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci ROW_FORMAT=DYNAMIC;

CREATE TABLE IF NOT EXISTS `yandex_params` (
  `guid` bigint(20) NOT NULL,
  `name` tinytext NOT NULL,
  `yandex_purse` tinytext NOT NULL,
  `key_1` tinytext NOT NULL,
  PRIMARY KEY (`guid`)
) ENGINE=MyISAM DEFAULT CHARSET=utf8 COLLATE=utf8_general_ci ROW_FORMAT=DYNAMIC;

-- The schema above is the one the upgrade steps end at (DB_VER 300). This is the code's own
-- statement that records it (DBExport.DBVersion.vb:9, UpdateDBWorker.UpdateFrom177To200.vb:247); with it, DBExport.Go0
-- (DBExport.vb:194-208) finds the version current, runs no upgrade step and clears CheckDBVer.
-- Recorded only where none is: the file run again (a connection's first missing-table error runs
-- it) never lowers the version a database update step has recorded.
INSERT IGNORE INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '300');
