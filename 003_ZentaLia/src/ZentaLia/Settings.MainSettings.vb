Imports System.Globalization
Imports System.Reflection

Namespace ZentaLia
Partial Class Settings

    ''' <summary>
    ''' The settings kept in the attribute MainSettings of /MikroBill_config/Program, in the order
    ''' they are stored: the database connection first, then every field that the settings
    ''' windows and the service commands set or that only the configuration fills.
    ''' </summary>
    Friend Shared ReadOnly MainSettingsNames As String() = {
        "MySQLSrv", "MySQL_Port", "MySQL_DB_Name", "MySQL_Login", "MySQL_Pass", "InfiniteAPIConnection",
        "TalraRen_IP", "ShowTrafChart", "Alert67",
        "FullReReadTime", "SlowConnectionMode", "RecMarkup", "TrafficMoneySaveInterval", "LastWinACMErefresh", "TikForActivation",
        "MinSpaceForLogs", "UseFullLogs", "HTTPd_Conf", "DefMasterGUID", "DefaultTicketMaster", "FullPayRecomendationOnMoneyAcc",
        "FullPayRecomendationOnMoneyAccAdmin", "NoWEBindex", "AdditionalWEBconfig", "BackupsLifetime", "AllowAccessOnWeekend", "AlwaysSMS",
        "LogScriptsStartStack", "AutoCompleateTicketsAddress", "MaxThreadsCount", "UseManualSlowThreads", "MaxSlowThreads", "GlobalUseLanBalance",
        "UseApartmentPrefix", "ApartmentPrefix", "UseTicketsForUsers", "UseTelegramIPFilter", "NeedToSync_Config_Finance", "NeedToSync_Config_Online_Payments",
        "NeedToSync_Config_DbPref", "UseSistema", "UseSistemaIPFilter", "OnlinePayComm_Sistema", "UsePayMe", "PayMe_MinPlat",
        "PayMeTitle", "UsePayMeStdTitle", "UsePayMeIPFilter", "OnlinePayComm_PayMe", "OnlinePayComm_PayMe2", "UseClick",
        "Click_MinPlat", "ClickTitle", "UseClickStdTitle", "UseClickIPFilter", "OnlinePayComm_Click", "OnlinePayComm_Click2",
        "UseiPay", "iPay_MinPlat", "iPayTitle", "UseiPayStdTitle", "UseiPayIPFilter", "OnlinePayComm_iPay",
        "OnlinePayComm_iPay2", "UseModulbank", "Modulbank_MinPlat", "ModulbankTitle", "UseModulbankStdTitle", "UseModulbankIPFilter",
        "OnlinePayComm_Modulbank", "OnlinePayComm_Modulbank2", "Modulbank_ProviderComission", "ModulbankUseReceipts", "UsePayAnyway", "PayAnyway_MinPlat",
        "PayAnywayTitle", "UsePayAnywayStdTitle", "UsePayAnywayIPFilter", "OnlinePayComm_PayAnyway", "UsePayKeeper", "PayKeeper_MinPlat",
        "PayKeeperTitle", "UsePayKeeperStdTitle", "UsePayKeeperIPFilter", "OnlinePayComm_PayKeeper", "UseWink", "Wink_URL",
        "Wink_User", "Wink_Pass", "Wink_PartnerID", "Wink_NeedFIO", "Wink_By_Client", "Wink_Logs",
        "LastWink_TVRef", "Wink_PartnerRegionId", "UseChatra", "ChatraKEY", "OpenChatraWindowOnHelpPage", "IntegrityCheck",
        "IntegrityStopApache", "EvristicAnaliz", "UseMaskedLogin", "LoginPattern", "LoginPlaceholder", "LoginInputSlot",
        "UseCallerIDlogin", "LockStockItemsToMasters", "AccidentInformation", "AccidentUseAutoDisable", "AccidentModeEndTime", "UseAccidentSpeed",
        "AccidentSpeedValue", "ShortAddressSize", "HideServicesList", "EmailPaymentComment", "SMSPaymentComment", "LoginLenght",
        "PassLenght", "UseNewWEB", "FindedSpeedFields", "SaveSpeedsInterval", "SaveChangeOnOfflineStatusInterval", "SavePPP_IPsInterval",
        "SaveTrafOfDayInterval", "ActionsLogInterval", "UseCallerIDloginInterval", "DropSaveSpeedsInterval", "DropSaveChangeOnOfflineStatusInterval", "DropSavePPP_IPsInterval",
        "DropSaveTrafOfDayInterval", "DropActionsLogInterval", "DropUseCallerIDloginInterval", "ManyBonuses", "NoInternetWithoutOferta", "OnePoolForAll",
        "UseRNKB", "UseRNKBIPFilter", "OnlinePayComm_RNKB", "DB_Key", "DB_IV", "WEB_Custom_Key_File",
        "WEB_Custom_Crt_File", "WEB_Custom_Chain_File", "NoOldAddress", "SFTP_Path", "UseSpeedTest", "UseExtermalSpeedTest",
        "DaysBeforePay", "Card_RegistrOnlyDirectLink", "Card_RegistrFullData", "Card_RegistrShowOferta", "SMS_RegistrOnlyDirectLink", "SMS_RegistrFullData",
        "SMS_RegistrShowOferta", "Email_RegistrOnlyDirectLink", "Email_RegistrFullData", "Email_RegistrShowOferta", "UseBusinessRU", "BusinessLogs",
        "InitPROLogs", "InitPRO_SMSafterPay", "InitPRO_SMSafterPayText", "UseKITonline", "KITonlineLogs", "KITonline_SMSafterPay",
        "KITonline_SMSafterPayText", "MAX_QUERY_SIZE", "MAX_QUERY_LEN", "SaveWEBConfError", "MikroREMOTE_Port", "PHP_API_Port",
        "UsePHPapi", "UserCanChangeWEBlanguage", "NoCaseSensitiveLogin", "PrintPaymentMonth", "FullHTTPlogs", "RocomendedSummOnInteger",
        "RocomendedSummGretherTariff", "StopAds", "AdsToFW", "AdsToDNS", "ADsInterval", "LastADsDownload",
        "ClientCanChangeMAC", "ADhost", "BookmarkMessage", "SelectOldTickets", "OldTicketsRemontTime", "OldTicketsConnectTime",
        "OldTicketsOtherTime", "NoAccessWithoutPassport", "AutoUpdateWEB", "GetClientsMAC", "GetClientsMAC2", "GetClientsMAC3",
        "UseUserSide", "UserSideAddress", "UserSideKey", "UserSideBillingID", "UseUserSideLogs", "UseUserSideTariffs",
        "NewUserSide", "UseUserSideIPFilter", "UserSideCashier", "FirstDaysProcessed", "SmsRegistrClientsIP", "EmailRegistrClientsIP",
        "UseSmotreshka", "SmotreshkaURL", "LastSmotreshkaRef", "SmotreshkaChannelsMD5", "SmotreshkaSubscriptionsMD5", "Smotreshka_By_Client",
        "SmotreshkaPreffix", "SmotreshkaLoginOption", "SmotreshkaRootServices", "SmotreshkaNeedFIO", "SmotreshkaRegion", "Refresh_Smotreshka_Services",
        "Smotreshka_Logs", "UseOmegaTV", "LastOmegaTVRef", "OmegaTV_PublicKey", "OmegaTV_PrivateKey", "OmegaTVNeedFIO",
        "OmegaTV_By_Client", "OmegaTVChannelsMD5", "OmegaTVSubscriptionsMD5", "Refresh_OmegaTV_Services", "Omega_Logs", "OmegaTV_API_URL",
        "UseIPTVPORTAL", "IPTVPORTAL_Host", "IPTVPORTAL_NeedFIO", "IPTVPORTAL_By_Client", "IPTVPORTAL_Logs", "IPTVPORTAL_SessionID",
        "IPTVPORTAL_Login", "IPTVPORTAL_Password", "LastIPTVPORTAL_TVRef", "Use24hTV", "Logs24hTV", "TV24h_Token",
        "TV24hNeedFIO", "TV24h_By_Client", "LastTV24hRef", "TV24hLoginOption", "Refresh_TV24h_Services", "UseProstoTV",
        "ProstoTV_Token", "ProstoTVNeedFIO", "ProstoTV_By_Client", "ProstoTV_Login", "ProstoTV_Password", "LastProstoTVRef",
        "Prosto_Logs", "UseMegogoTV", "MegogoPartnerID", "MegogoTVNeedFIO", "MegogoTV_By_Client", "MegogoIsTest",
        "LastMegogoTVRef", "MegogoSuffix", "Megogo_Logs", "UseSweetTV", "SweetTVNeedFIO", "Sweet_By_Client",
        "Sweet_Salt", "Sweet_PartnerID", "LastSweetTVRef", "Sweet_Logs", "UseTrinityTV", "TrinityTVNeedFIO",
        "TrinitY_By_Client", "TrinitY_Salt", "TrinitY_PartnerID", "LastTrinityTVRef", "Trinity_Logs", "UsePHPeval",
        "CardClientsIP", "CardClientsPPP", "MySLQ_Update_Errors_Showned", "AgentNoChangeIP", "AgentDateBallance", "AgentCreatePPP",
        "CanSendMoney", "SendMoneyPrice", "SendMoneyCommission", "CanSendMoney2", "QiwiLogin", "QiwiToken",
        "SendMoneyPrice2", "SendMoneyCommission2", "ShowNews", "WebAuthorityTimeout", "ContractStart", "HTTP_Back",
        "WebCapNew", "BlockMoneySize", "ArchiveWEBLogin", "ImportDataSerarationChar", "ExportDataSerarationChar", "FlowCollectorTime",
        "WEB_Language", "NewClientsOnTXTImport", "JavaIP", "ActionsLog", "RocomendedSummWithCredit", "SMS_Registr",
        "SMS_Registr_Tarif", "SMS_Registr_Group", "SMS_Registr_PPP", "SMS_Registr_LoginEqTel", "Email_Registr", "Email_Registr_Tarif",
        "Email_Registr_Group", "Email_Registr_PPP", "Email_Registr_LoginEqMail", "MikroBILL_Secret", "LKStartWithNews", "UseAutoBlock",
        "AutoBlockAfter", "UserCanStartAt1st", "RefreshLanListsInterval", "GenIPifSelectInGroup", "MastersSMStranslit", "ShowTicketsAlert",
        "WEB_OLD_ALLERT", "UseZajzev", "ZajzevLogs", "ZajzevKEY", "SavePPP_IPs", "TarifForUsersCreatedWithCard",
        "GroupForUsersCreatedWithCard", "WEB_Basement", "BAD_HOST_REFRESH_TIME", "GOOD_HOST_REFRESH_TIME", "SMS_To_Master_TicketN", "SMS_To_Master_FIO",
        "SMS_To_Master_Contract", "SMS_To_Master_Address", "SMS_To_Master_Address2", "SMS_To_Master_MobTel", "SMS_To_Master_HomeTel", "SMS_To_Master_Email",
        "SMS_To_Master_IP", "SMS_To_Master_MAC", "SMS_To_Master_AlertTime", "SMS_To_Master_OnlyToMessangers", "UniqueAndArchive", "AgentGoodIP",
        "AgentClientDisableChangeIP", "AutoGetOutFromArchive", "PrevCityName", "WhenLogonGotoHotspot", "CashiersCanSeeAllTickets", "CashiersPreemptiveAuthorization",
        "ShowContractOnFirstLogon", "FirstLogonPage", "UsePhpTime", "ToArchiveIfNegativeBallance", "AnonymStat", "AnonymStat_Alert",
        "BlockWithoutAgent", "ComepaySecretWord", "UseComepay", "CMDsPerTick", "UseAgent", "SkatSyncEnabled",
        "SkatSSH_IP", "SkatSSH_Login", "SkatSSH_Pass", "SkatSSH_Port", "SkatUsesLogin", "NewSkatAlgoritm",
        "UseSkatLogs", "UseSimpleQueues", "SimpleQueuesWithOnlyConnectedUsers", "ProcessPPP", "NoSendOthersLimitsDown", "OthrerNAT",
        "UseOthersFirewall", "ReadIPFromDHCP", "ReadARPFromList", "Use_WEB_IP_Filter", "SMS_RestoreWithoutLogin", "UseBillPassword",
        "BillPassword", "UseWEBAuth", "AutoWEBAuth", "WEBAuthAutoAdd", "WEB_AuthAddOnlyGrayIP", "WEBAuthAutoAddMaxNums",
        "UseCardEnter", "BetaUpdate", "EverydayUpdates", "LooserCode", "PreventSleep", "ClientCanReadTickets",
        "KashiersCanSeeMoneyStat", "ShowDayTraffic", "ShowMonthTraffic", "ShowAllTraffic", "TrafSortColumn", "BlockedAgentCanConnectPPP",
        "AgentWithoutCrendentials", "BadHostError", "NewBadHostsAlgoritm", "NewBadHostsWithoutDomains", "NewBadHostsWithoutIPs", "OpenSSL_Path",
        "PEM_FilePath", "BadHost_Operator", "BadHost_INN", "BadHost_OGRN", "BadHost_Email", "LastBadHostsReadTime",
        "CombineBadHostIPs", "ImportGoodHosts", "GoodHostError", "NewGoodHostsWithoutDomains", "NewGoodHostsWithoutIPs", "NewGoodHostsAlgoritm",
        "GoodHosts_PEM_FilePath", "GoodHost_Operator", "GoodHost_INN", "GoodHost_OGRN", "GoodHost_Email", "LastGoodHostsReadTime",
        "CleanStatTime", "NetFlowWideStatForLAW", "LastFlowClean", "ActivateInAllTiks", "EmailsToTickets", "EmailsForACME",
        "ColumnsToExport", "ColumnsToImport", "BallanceImportType", "EasyPayServiceID", "EasyPay_MinPlat", "EasyPay_MaxPlat",
        "EasyPayInWEB", "EasyPayShopID", "UseEasyPayStdTitle", "EasyPayTitle", "UseEasypaySU", "UseEasypayAM",
        "UseMobiDRAM", "UsePrivat24", "UseTelCell", "MobiDRAM_Token", "EasyPayAM_Token", "EasyPayAM_Language",
        "UseEmailPayment", "EmailPaymentDeleteMailAfterRead", "EmailPaymentPOP3_Srv", "EmailPaymentPOP3_Port", "EmailPaymentPOP3_Login", "EmailPaymentPOP3_Pass",
        "EmailPaymentPOP3_SSL", "EmailPaymentReadInterval", "EmailPaymentKeyWord", "EmailPaymentLimit", "EmailPaymentMinPayment", "UseSMSPayment",
        "SMSPaymentPIN", "SmsPaymentDeleteSmsAfterRead", "SmsPayment_Port", "SmsPaymentReadInterval", "SmsPaymentKeyWord", "SmsPaymentLimit",
        "UseKrasplat", "KrasplatSecretWord", "KrasplatSecretWord2", "UseGorod74IPFilter", "UseGorod74", "Gorod74Login",
        "Gorod74Password", "Gorod74ServiceID", "OnlinePayComm_Gorod74", "Gorod74Title", "Gorod74MinPlat", "QiwiBoxTitle",
        "UseQiwiBox", "QiwiBox_ID", "QiwiPurse", "UseQiwi", "OSMP_Qiwi_ProviderID", "LiqpayTitle",
        "PaySite", "LiqpayMinPlat", "LiqPay_PayInIframe", "LiqPay_ProviderComission", "PayPlugTitle", "PayPlug_KEY",
        "PayPlug_Shop", "UsePayplug", "PayplugMinPlat", "PayPlug_PayInIframe", "YandexMapKey", "MapCenterCoords",
        "YandexTitle", "UseYa", "Ya_ProviderComission", "Ya_MinPlat", "Ya_PhonePay", "YandexKassaTitle",
        "UseYaKassa", "UseYaKassaIPFilter", "YaKassaShopID", "YaKassaShopKey", "UsePSB", "UsePSBStdTitle",
        "PSBTitle", "UsePSBIPFilter", "OnlinePayComm_PSB", "PSB_MinPlat", "UseAlphabank", "UseAlphabankStdTitle",
        "AlphabankTitle", "UseAlphabankIPFilter", "OnlinePayComm_Alphabank", "Alphabank_MinPlat", "UsePayHUB", "UsePayHUBStdTitle",
        "PayHUBTitle", "UsePayHUBIPFilter", "OnlinePayComm_PayHUB", "OnlinePayComm_PayHUB2", "PayHUBMinPlat", "SberbankTitle",
        "UseSberbank", "SberbankUsername", "SberbankPassword", "Sberbank_MinPlat", "Sberbank_IsTest", "PayeerTitle",
        "EnablePayWithPayeer", "PayeerShopID", "PayeerShopKey", "PayInIframe", "PayeerMinPlat", "OnpayTitle",
        "UseOnpay", "Onpay_Login", "Onpay_SecretCode", "Onpay_VerifyAddress", "Onpay_Email", "Onpay_MinPlat",
        "Onpay_ProviderComission", "VivaWalletTitle", "UseVivaWalletIPFilter", "UseVivaWallet", "VivaWallet_Merchant", "VivaWallet_Key",
        "VivaWalletMinPlat", "VivaWallet_SourceCode", "UseNonStop", "NonStop_SecretCode", "NonStop_Service", "UseCitypay",
        "Citypay_SecretCode", "Citypay_Service", "UseCitypaySU", "CitypaySU_MinPlat", "UseCity24", "UseLugaPay",
        "ROBOKASSA_Title", "Use_ROBOKASSA", "ROBOKASSA_Login", "ROBOKASSA_Password", "ROBOKASSA_Password2", "ROBOKASSA_ProviderComission",
        "PrivatIdentOptions", "TinkoffTitle", "UseTinkoff", "TinkoffPassword", "TinkoffTerminalID", "TinkoffMinPlat",
        "UseHayPost", "HayPostToken", "UseKASService", "UseKASPI", "ProdamusTitle", "OnlinePayComm_Prodamus",
        "OnlinePayComm_Prodamus2", "UseProdamus", "UseProdamusIPFilter", "OnlinePayComm_GlobalMoney", "UseGlobalMoney", "GlobalMoneyServiceID",
        "GlobalMoney_MinPlat", "GlobalMoney_MaxPlat", "UseGlobalMoneyIPFilter", "UseGosBankSU", "UseGosBankSU_IPFilter", "OnlinePayComm_GosBankSU",
        "UsePayBerry", "UsePayBerry_IPFilter", "OnlinePayComm_PayBerry", "UseLiqPayStdTitle", "UsePayeerStdTitle", "UseOnpayStdTitle",
        "UseYandexStdTitle", "UseVivaWalletStdTitle", "UseYandexKassaStdTitle", "UseSberbankStdTitle", "UseTinkoffStdTitle", "UsePayPlugStdTitle",
        "UseROBOKASSAStdTitle", "UseProdamusStdTitle", "UseQiwiBoxStdTitle", "UseGorod74StdTitle", "UseClick2", "Click2ServiceID",
        "Click2CompanyID", "Click2ServiceName", "UseClick2IPFilter", "OnlinePayComm_2Click", "Click2IdentOptions", "Privat24ServiceID",
        "Privat24CompanyID", "Privat24ServiceName", "Privat24InWEB", "Privat24_Token", "UsePrivat24StdTitle", "Privat24Title",
        "Privat24_MinPlat", "UseCityPaySUIPFilter", "UseCityPayIPFilter", "UseCity24IPFilter", "UseLugaPayIPFilter", "UseComepayIPFilter",
        "UseEasyPayIPFilter", "UseEasyPayAMIPFilter", "UseMobiDramIPFilter", "UseKrasplatIPFilter", "UseLiqPayIPFilter", "UseNonStopIPFilter",
        "UseOnpayIPFilter", "UsePayeerIPFilter", "UsePayPlugIPFilter", "UseYandexIPFilter", "UsePrivat24IPFilter", "UseSberbankIPFilter",
        "UseTelCellIPFilter", "UseOSMPIPFilter_Qiwi", "UseOSMP", "UseOSMPIPFilter", "UseOSMP_SBRF", "UseOSMPIPFilter_SBRF",
        "UseiDRAM", "UseiDRAMIPFilter", "UseCkassa", "UseCkassaIPFilter", "UseKassa24", "UseKassa24IPFilter",
        "Use_ROBOKASSA_IPFilter", "UseTinkoffIPFilter", "UseHayPostIPFilter", "UseKASServiceIPFilter", "UseKASPIIPFilter", "OnlinePayComm_LiqPay",
        "OnlinePayComm_LiqPay2", "OnlinePayComm_Payeer", "OnlinePayComm_Payeer2", "OnlinePayComm_Compay", "OnlinePayComm_Onpay", "OnlinePayComm_Onpay2",
        "OnlinePayComm_QIWI", "OnlinePayComm_OSMP_Qiwi", "OnlinePayComm_OSMP", "OnlinePayComm_OSMP_SBRF", "OnlinePayComm_iDRAM", "OnlinePayComm_Ckassa",
        "OnlinePayComm_Kassa24", "OnlinePayComm_PayPlug", "OnlinePayComm_PayPlug2", "OnlinePayComm_Krasplat", "OnlinePayComm_YaKassa", "OnlinePayComm_YaKassa2",
        "OnlinePayComm_YaKassa3", "OnlinePayComm_Ya", "OnlinePayComm_Ya2", "OnlinePayComm_NonStop", "OnlinePayComm_Citypay", "OnlinePayComm_CitypaySU",
        "OnlinePayComm_City24", "OnlinePayComm_LugaPay", "OnlinePayComm_EasypaySU", "OnlinePayComm_EasypayAM", "OnlinePayComm_MobiDRAM", "OnlinePayComm_Privat24",
        "OnlinePayComm_Sberbank", "OnlinePayComm_Sberbank2", "OnlinePayComm_TelCell", "OnlinePayComm_Email", "OnlinePayComm_SMS", "OnlinePayComm_ROBOKASSA",
        "OnlinePayComm_ROBOKASSA2", "OnlinePayComm_Tinkoff", "OnlinePayComm_Tinkoff2", "OnlinePayComm_HayPost", "OnlinePayComm_KASService", "OnlinePayComm_KASPI",
        "OnlinePayComm_VivaWallet", "OnlinePayComm_VivaWallet2", "CashFromUsersToMoneyAcc", "UseTimelyPaymentDiscount", "UsePayBonus", "UseFTPconfig",
        "FTPSRV", "FTPLogin", "FTPPass", "UseMySQL", "UseMySQLpooling", "MySQL_SSL",
        "UseOhterMySQL_NetFlow", "MySQL_Port_NetFlow", "MySQL_DB_Name_NetFlow", "MySQL_Login_NetFlow", "MySQL_Pass_NetFlow", "MySQL_SSL_NetFlow",
        "MySQL_Port_RADIUS", "MySQL_DB_Name_RADIUS", "MySQL_Login_RADIUS", "MySQL_Pass_RADIUS", "freeRADIUS_AlwaysPPP", "AlertAboutSimpleQueues",
        "LimitsByGroup", "HidePasswords", "MaxLogFileSize", "HideStart", "LogSuffix", "Language",
        "CheckUpdates", "LastRefHostIPs", "ShowOutTraffic", "SpeedInCap", "SaveSpeeds", "CleanSpeedDBInterval",
        "LastEmailBackupTime0", "LastEmailBackupTime", "LastEmailBackupTime2", "LastEmailBackupTime3", "AutoPrintReceipt", "DoubleReceipt",
        "TicketsToEmail", "AutoSMSToMaster", "AutoEmailToMaster", "UseChannelOfSlippedUsers", "SleepGane", "EnableUseServices",
        "AutoLogonIfIPMatch", "SingleIPLogon", "AllowAutoCredit", "PortalName", "WEB_FTP", "WEB_FTP_Login",
        "WEB_FTP_Pass", "WEB_FTP_PassiveMode", "CurrencyName", "DaysToMoney", "EnablePayCards", "EnablePayCreditCards",
        "DBsyncTime", "NoMoneyToWEB", "Server_IP", "WEB_CapPort", "NoMoneyToWEB2", "WEB_CapIP2",
        "WEB_CapPort2", "WEBFolder", "WEBDebug", "WEB_Pass_Restore", "WEB_Pass_Restore_Email", "UserCanChangePassword",
        "SaveChangeOnOfflineStatus", "SaveTrafOfDay", "UserCanChangeTarif", "MyFileDate", "GlobalVAT", "UseInitPRO",
        "AutoResolveHostsInFlow", "FeeTime", "ToArchiveAfter", "ImportBadHosts", "MySQLSrv_NetFlow", "MySQLSrv_RADIUS",
        "UseFreeRADIUS", "WriteLogs", "WEB_CapIP", "PingCheckURL", "PingCheckHost", "PingCheckIP", "BugReportURL", "BadHostsServiceURL",
        "SMS_ToArchive", "AutoSMSservice", "AllSMSTranslit", "AutoEmailService", "SMS_Tel_RemovePrefix",
        "SMS_Tel_AddPrefix", "SMS_Send_Interval", "AutoRecheckUsersMobTel", "AutoRecheckUsersMobTelInterval",
        "UseTelegramMessages", "TelegramHelloMessage", "UseMaskedTel", "TelPattern", "TelPlaceholder", "TelInputSlot",
        "SMSOnlyToMessangers", "SmsErrorThreshold", "SMSInformer.UseSMSInformer", "SMSInformer.UseDateAlarmCheck",
        "SMSInformer.UseMoneyAlarmCheck", "SMSInformer.UseSMSInformerWithAddCash", "SMSInformer.UseDelayedFeeSMS",
        "SMSInformer.UseDelayedFeeEndSMS", "SMSInformer.NoSMSifAgent", "SMSInformer.SendInSleepTime",
        "SMSInformer.DelayedFeeEndSMSifNoMoney", "SMSInformer.AllLanguagesOneText", "SMSInformer.SMSInformerTextCash",
        "SMSInformer.SMSInformerTextCash2", "SMSInformer.SMSInformerTextCash3", "SMSInformer.SMSInformerAddCashText",
        "SMSInformer.SMSInformerAddCashText2", "SMSInformer.SMSInformerAddCashText3", "SMSInformer.SMS_ToArchiveText",
        "SMSInformer.SMS_ToArchiveText2", "SMSInformer.SMS_ToArchiveText3", "SMSInformer.SMS_FromArchiveText",
        "SMSInformer.SMS_FromArchiveText2", "SMSInformer.SMS_FromArchiveText3", "SMSInformer.DelayedFeeSMSText",
        "SMSInformer.DelayedFeeSMSText2", "SMSInformer.DelayedFeeSMSText3", "SMSInformer.DelayedFeeEndSMSText",
        "SMSInformer.DelayedFeeEndSMSText2", "SMSInformer.DelayedFeeEndSMSText3", "SMSInformer.ChangeTelText",
        "SMSInformer.RestorePassSMSText", "SMSInformer.RestorePassSMSText2", "SMSInformer.RestorePassEmailText",
        "SMSInformer.RestorePassEmailText3", "SMSInformer.CreateClientSMSText", "SMSInformer.CreateClientEmailText",
        "SMSInformer.CreateClientEmailText3", "SMSInformer.StopClientSMSText", "SMSInformer.StopClientSMSText2",
        "SMSInformer.StopClientSMSText3", "SMSInformer.UseStopClientSMS", "SMSInformer.StartClientSMSText",
        "SMSInformer.StartClientSMSText2", "SMSInformer.StartClientSMSText3", "SMSInformer.UseStartClientSMS",
        "SMSInformer.Signature", "SMSInformer.Signature2", "SMSInformer.SMSSenderName", "SMSInformer.SMSSendPeriod",
        "SMSInformer.SMSSendPeriod2", "SMSInformer.SendStartHour", "SMSInformer.SendStopHour", "SMSInformer.MinBal",
        "SMSInformer.MinBal2", "SMSInformer.MinSMSsumm", "WebPersonalize.UseWebPersonalize", "WebPersonalize.MainImg",
        "WebPersonalize.LogonImg", "WebPersonalize.Favicon", "WebPersonalize.StyleFile", "WebPersonalize.TemplateDef",
        "WebPersonalize.TemplateClear", "WebPersonalize.StaticPages", "WebPersonalize.OtherPath", "UpdateServerURL"}

    ''' <summary>
    ''' The internet check of the background loop (BG_Class.CheckPing): the page asked first, then
    ''' the host pinged, and the address pinged when the host gives no answer.
    ''' </summary>
    Friend PingCheckURL As String = "http://google.com/generate_204"
    Friend PingCheckHost As String = "vendor-site.example"
    Friend PingCheckIP As String = "8.8.8.8"
    ''' <summary>
    ''' The page the bug report window (AddBug) sends its report to.
    ''' </summary>
    Friend BugReportURL As String = "http://reports.example/addbug.php"
    ''' <summary>
    ''' The register operator's service the blocked-sites register is requested from (NewBadHost).
    ''' </summary>
    Friend BadHostsServiceURL As String = "http://vigruzki.rkn.gov.ru/services/OperatorRequest/"
    ''' <summary>
    ''' The update server the update check asks (UPD: files/main.upd, the notes files/news*.upd,
    ''' updates2.php).
    ''' </summary>
    Friend UpdateServerURL As String = "https://updates.example/"

    ''' <summary>
    ''' The main settings as one string: the values of MainSettingsNames in that order, joined
    ''' by "||". Flags are written as -1 or 0 and numbers and dates in the invariant culture, so
    ''' SaveLoadCore2.GetParamsFromXML reads them back the same on any system.
    ''' </summary>
    Friend Function GetParamString() As String
        Dim xInfo As New Text.StringBuilder
        For i As Integer = 0 To MainSettingsNames.Length - 1
            If i > 0 Then xInfo.Append("||")
            Dim Value As Object = GetMainSetting(MainSettingsNames(i))
            If TypeOf Value Is Boolean Then
                xInfo.Append(Int(CBool(Value)))
            ElseIf TypeOf Value Is Array Then
                xInfo.Append(String.Join("/|\", CType(Value, Array).Cast(Of Object)))
            ElseIf Not IsNothing(Value) Then
                xInfo.Append(Convert.ToString(Value, CultureInfo.InvariantCulture))
            End If
        Next
        Return xInfo.ToString
    End Function

    Private Const MainSettingsFlags As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic

    ''' <summary>
    ''' The object that holds a main setting: the settings, or for a name "Owner.Field" the
    ''' settings' object Owner (SMSInformer, WebPersonalize); Name becomes the field's own name.
    ''' </summary>
    Private Function MainSettingOwner(ByRef Name As String) As Object
        Dim Parts() As String = Name.Split("."c)
        Name = Parts(Parts.Length - 1)
        Return If(Parts.Length = 1, Me, GetType(Settings).GetField(Parts(0), MainSettingsFlags).GetValue(Me))
    End Function

    Private Function GetMainSetting(Name As String) As Object
        Dim Owner As Object = MainSettingOwner(Name)
        Dim F As FieldInfo = Owner.GetType.GetField(Name, MainSettingsFlags)
        If Not IsNothing(F) Then Return F.GetValue(Owner)
        Return Owner.GetType.GetProperty(Name, MainSettingsFlags).GetValue(Owner, Nothing)
    End Function

    ''' <summary>
    ''' Sets one main setting from its stored text. An empty text leaves a number, flag, date or
    ''' list as it is; a list (the informer's texts of each language) is stored joined by "/|\".
    ''' </summary>
    Friend Sub SetMainSetting(Name As String, Value As String)
        Dim Owner As Object = MainSettingOwner(Name)
        Dim F As FieldInfo = Owner.GetType.GetField(Name, MainSettingsFlags)
        Dim P As PropertyInfo = Nothing
        Dim T As Type
        If Not IsNothing(F) Then
            T = F.FieldType
        Else
            P = Owner.GetType.GetProperty(Name, MainSettingsFlags)
            T = P.PropertyType
        End If
        Dim NewValue As Object
        If T Is GetType(String) Then
            NewValue = Value
        ElseIf Value.Length = 0 Then
            Exit Sub
        ElseIf T Is GetType(Boolean) Then
            NewValue = (CInt(Value) <> 0)
        ElseIf T.IsArray Then
            Dim Items() As String = Split(Value, "/|\")
            Dim Arr As Array = Array.CreateInstance(T.GetElementType, Items.Length)
            For i As Integer = 0 To Items.Length - 1
                Arr.SetValue(Convert.ChangeType(Items(i), T.GetElementType, CultureInfo.InvariantCulture), i)
            Next
            NewValue = Arr
        Else
            NewValue = Convert.ChangeType(Value, T, CultureInfo.InvariantCulture)
        End If
        If Not IsNothing(F) Then
            F.SetValue(Owner, NewValue)
        Else
            P.SetValue(Owner, NewValue, Nothing)
        End If
    End Sub
    ''' <summary>
    ''' Creates every list and dictionary of the settings that is still Nothing, so the lists the
    ''' configuration, the workers and the windows fill all exist from the start; a text still
    ''' Nothing becomes empty, as a setting the configuration does not hold reads.
    ''' </summary>
    Friend Sub CreateLists()
        For Each F As FieldInfo In GetType(Settings).GetFields(MainSettingsFlags)
            If F.FieldType.IsGenericType AndAlso IsNothing(F.GetValue(Me)) Then
                Dim G As Type = F.FieldType.GetGenericTypeDefinition
                If G Is GetType(List(Of )) Or G Is GetType(Dictionary(Of ,)) Then F.SetValue(Me, Activator.CreateInstance(F.FieldType))
            ElseIf F.FieldType Is GetType(String) AndAlso IsNothing(F.GetValue(Me)) Then
                F.SetValue(Me, "")
            End If
        Next
    End Sub
End Class
End Namespace
