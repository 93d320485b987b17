' Declares the state of the Settings class and no logic: eight Integer constants fixed at build
' time, and a long run of per-instance fields that other code reads and assigns directly. The
' fields fall into repeated shapes: per-gateway blocks of a Use flag, minimum payments, titles,
' IP-filter lists and commissions; per-service blocks of credentials, flags, Date stamps and
' lists; and groups of Boolean switches and Integer intervals. A few fields carry initializers,
' and those run on every construction of an instance. Among them are TrafficMoneySaveInterval,
' LoginLenght, Kbit_Size, the script window size, ExportDataSerarationChar, ColumnsToExport,
' CMDsPerTick, WebPersonalize, CardsConfig, freeRADIUS_Stack_Commands, MaxLogFileSize and
' DBsyncTime. No field is Shared apart from the constants, so parts of the program agree on a
' value only when they hold the same Settings object.
Imports System.Collections.Generic
Imports System.Threading
Imports MikroBILL.Core_Base
Imports Renci.SshNet

Namespace ZentaLia
Partial Class Settings

    ''' <summary>
    ''' Const members are implicitly Shared and fixed when the assembly is built. They are read as
    ''' Settings.InternalVersion with no instance, and a new value takes effect only after a
    ''' rebuild. Every field below that is not Const belongs to one Settings instance.
    ''' </summary>
    Friend Const InternalVersion As Integer = 105
    Friend Magic_Date As Date
    ''' <summary>
    ''' Declared String, while CFG_Ver, LastCFG_Ver and LoadedCFG_VER are Integer. Under Option
    ''' Strict Off, an expression such as cfgVersion = CFG_Ver is allowed and converts the text to a
    ''' number before comparing. So "101" matches 101, but non-numeric text such as "v101" makes
    ''' that conversion throw InvalidCastException.
    ''' </summary>
    Friend cfgVersion As String
    ''' <summary>
    ''' Each HASH_ field is a String with no initializer, so it holds Nothing until something
    ''' assigns it. Calling an instance method such as Length or Equals on one before then throws
    ''' NullReferenceException.
    ''' </summary>
    Friend HASH_index As String
    Friend HASH_functions As String
    Friend HASH_tinkoff2 As String
    Friend HASH_gorod74_pay As String
    Friend HASH_pay2 As String
    Friend HASH_pay3 As String
    Friend HASH_robokassa As String
    Friend HASH_vivawallet As String
    Friend HASH_smallfunc As String
    Friend HASH_func As String
    Friend HASH_default As String
    Friend HASH_clear As String
    Friend HASH_style As String
    Friend HASH_version As String
    Friend HASH_yamoney As String
    Friend HASH_yakassa As String
    Friend HASH_tinkoff As String
    Friend HASH_smalldbcore As String
    Friend HASH_sbrf As String
    Friend HASH_qiwibox As String
    Friend HASH_prodamus As String
    Friend HASH_privat24 As String
    Friend HASH_payplug As String
    Friend HASH_payme As String
    Friend HASH_payhub As String
    Friend HASH_payeer As String
    Friend HASH_payanyway As String
    Friend HASH_paykeeper As String
    Friend HASH_osmp_qiwi As String
    Friend HASH_onpay As String
    Friend HASH_modulbank As String
    Friend HASH_ipay As String
    Friend HASH_gorod74 As String
    Friend HASH_easypay As String
    Friend HASH_clickuz As String
    Friend HASH_psbank As String
    Friend HASH_alphabank As String
    Friend HASH_speedtest_worker_min As String
    Friend HASH_TweenMax_min As String
    Friend HASH_chart_min As String
    Friend HASH_jquery_min As String
    Friend HASH_minput As String
    Friend HASH_sn As String
    Friend HASH_core As String
    Friend HASH_script As String
    Friend HASH_getip As String
    Friend HASH_getip2 As String
    Friend HASH_api As String
    Friend HASH_kassa_api As String
    Friend HASH_mysql As String
    Friend Const InternalDBVersion As Integer = 316
    Friend Const InternalRevision As Integer = 0
    Friend InfiniteAPIConnection As Boolean
    Friend PrevMikroBILLver As String
    ''' <summary>
    ''' CFG_Ver is 101 in this build, while LastCFG_Ver and LoadedCFG_VER are ordinary Integer
    ''' fields that stay 0 until assigned. Any comparison made before they are set therefore sees 0
    ''' against 101.
    ''' </summary>
    Friend Const CFG_Ver As Integer = 101
    Friend LastCFG_Ver As Integer
    ''' <summary>
    ''' Private, so only code inside Settings can read or write it. The other Private underscore
    ''' fields follow the same rule: _AccidentSpeedType, _Kbit_SizeExt, _ConfigPathType,
    ''' _UseTelegramMessages, _AutoResolveHostsInFlow, _FeeTime, _ToArchiveAfter, _ImportBadHosts,
    ''' the three _MySQLSrv fields, _RefreshTime and _Initialized.
    ''' </summary>
    Private _GlobalVAT As Single
    ''' <summary>
    ''' Being Const, these four values can stand wherever VB demands a constant expression, as the
    ''' constants above can: a Case label, an attribute argument, an optional parameter's default,
    ''' or another Const's initializer. None of the instance fields in this class can be used in
    ''' those places.
    ''' </summary>
    Friend Const MikroREMOTE_Version As Integer = 2162
    Friend Const API_Engine_Version As Integer = 12
    Friend Const WEB_Version As Integer = 3
    Friend Const MikroTik_Version As Integer = 2
    Friend MonthDiscountType As MonthDiscountTypeInfo
    Friend TalraRen_IP As String
    Friend GoodDate As String
    Friend ShowTrafChart As Boolean
    Friend Alert67 As Boolean
    Friend Alert67_Out As Boolean
    ''' <summary>
    ''' These Boolean switches are plain fields with no synchronization. When one thread sets such a
    ''' flag and another thread polls it, nothing here guarantees the reader sees the new value
    ''' promptly; Volatile.Read and Volatile.Write or a shared lock give that ordering. A
    ''' test-then-set such as If Not X Then X = True is also two separate steps, and two threads can
    ''' both pass the test.
    ''' </summary>
    Friend StockInitialized As Boolean
    Friend ToponymsInitialized As Boolean
    Friend TemplatesInitialized As Boolean
    Friend LiqpaysInitialized As Boolean
    Friend YandexesInitialized As Boolean
    Friend PaymentParamsInitialized As Boolean
    ''' <summary>
    ''' Integer, Long and Single fields start at 0, and Boolean fields at False. An interval, limit
    ''' or size read before the settings are filled in is that default, not a configured value. Code
    ''' that divides by or waits on one of these must allow for 0.
    ''' </summary>
    Friend FullReReadTime As Integer
    Friend SlowConnectionMode As Boolean
    Friend RecMarkup As Single
    ''' <summary>
    ''' No List field in this class has an initializer, so each starts as Nothing. It must be
    ''' created with New before Add, Count, Contains or For Each, or the call throws
    ''' NullReferenceException. An empty list and a missing list are therefore different states.
    ''' </summary>
    Friend AutoAddServices As List(Of Long)
    ''' <summary>
    ''' Date fields start at Date.MinValue. An elapsed-time test against Now on a Date that was
    ''' never set sees an interval of about two thousand years. That exceeds any hour- or day-based
    ''' threshold, so such a check fires on first use.
    ''' </summary>
    Friend UpdatesLastDate As Date
    ''' <summary>
    ''' The initializer runs each time a Settings instance is built, so a fresh instance reads 5
    ''' here rather than the 0 held by the uninitialized Integer fields around it. A later
    ''' assignment replaces it, and nothing restores the 5 if 0 is stored.
    ''' </summary>
    Friend TrafficMoneySaveInterval As Integer = 5
    Friend LastWinACMErefresh As Date
    Friend TikForActivation As Long
    Friend MinSpaceForLogs As Integer
    Friend UseFullLogs As Boolean
    Friend WEB_Secret As String
    Friend HTTPd_Conf As String
    ''' <summary>
    ''' Declared Long, not System.Guid, despite the name. It holds a 64-bit integer starting at 0
    ''' and matches the element type of the List(Of Long) _LinkedGUIDs fields with no conversion.
    ''' MoneyGUIDs and ActionsGUIDs, further down, hold Strings instead.
    ''' </summary>
    Friend DefMasterGUID As Long
    Friend NeedToProcessUserDates As Boolean
    Friend LastCheckHTTPS As Date
    Friend DefaultTicketMaster As Long
    Friend IncorrectLoad As Boolean
    Friend FullPayRecomendationOnMoneyAcc As Boolean
    Friend FullPayRecomendationOnMoneyAccAdmin As Boolean
    Friend NoWEBindex As Boolean
    Friend MoveToHTTPS As Boolean
    Friend SmsErrorThreshold As Integer
    ''' <summary>
    ''' VB's own = operator treats a Nothing String as equal to "", so AdditionalWEBconfig = "" is
    ''' True on a fresh instance. Calling AdditionalWEBconfig.Length or .Equals("") on that same
    ''' instance throws NullReferenceException. String.IsNullOrEmpty covers both states in one test,
    ''' and the same holds for every uninitialized String field here.
    ''' </summary>
    Friend AdditionalWEBconfig As String
    Friend BackupsLifetime As Integer
    Friend AllowAccessOnWeekend As Boolean
    Friend AlwaysSMS As Boolean
    Friend LogScriptsStartStack As Boolean
    Friend AutoCompleateTicketsAddress As Boolean
    Friend UseManualThreadConfig As Boolean
    Friend MaxThreadsCount As Integer
    Friend UseManualSlowThreads As Boolean
    Friend MaxSlowThreads As Integer
    Friend GlobalUseLanBalance As Boolean
    Friend ReadedDNSformMikroTik As List(Of Long)
    Friend UseApartmentPrefix As Boolean
    Friend ApartmentPrefix As String
    Friend UseTicketsForUsers As Boolean
    Friend UseTelegramIPFilter As Boolean
    Friend TelegramAllowedIP As List(Of String)
    Friend WEB_White_Addresses As List(Of String)
    Friend NeedToCheckApacheVersion As Boolean
    Friend NeedToInformAboutOldApache As Boolean
    Friend FullOnlineInWEBkassa As Boolean
    ''' <summary>
    ''' Twelve separate Boolean flags, each False on a new instance. None is computed from another,
    ''' so code that needs to know whether any is set must test all twelve, and setting one leaves
    ''' the others as they were.
    ''' </summary>
    Friend NeedToSync_Config_Abon_And_Logs As Boolean
    Friend NeedToSync_Config_Enter As Boolean
    Friend NeedToSync_Config_YaMap As Boolean
    Friend NeedToSync_Config_Plugin As Boolean
    Friend NeedToSync_Config_PayPlugin As Boolean
    Friend NeedToSync_Config_Finance As Boolean
    Friend NeedToSync_Config_System As Boolean
    Friend NeedToSync_Config_Online_Payments As Boolean
    Friend NeedToSync_Config_DbPref As Boolean
    Friend NeedToSync_Config_UsersAdd As Boolean
    Friend NeedToSync_Config_WEBcaps As Boolean
    Friend NeedToSync_Config_LogsBackupsUpdates As Boolean
    Friend DeletedMasters As List(Of DeletedMasterInfo)
    Friend Columns As List(Of ColumnInfo)
    Friend GenLoginType As LoginTypeInfo

    Friend UseSistema As Boolean
    Friend UseSistemaIPFilter As Boolean
    Friend SistemaAllowedIP As List(Of String)
    ''' <summary>
    ''' Single cannot hold most decimal fractions exactly. A commission of 0.1 is stored as the
    ''' nearest Single, which reads 0.100000001490116 once widened to Double, so multiplying it by
    ''' 1000 in Double arithmetic gives 100.000001490116 rather than 100. For the same reason,
    ''' comparing such a field with = against the Double literal 0.1 gives False.
    ''' </summary>
    Friend OnlinePayComm_Sistema As Single

    ''' <summary>
    ''' Each gateway block here shares one shape: a Use flag, a minimum payment, a linked GUID list,
    ''' a title with its standard-title flag, an IP-filter flag with its allowed-IP list, and one or
    ''' two commission values. An allowed-IP list that was never created is Nothing even when its
    ''' filter flag is True.
    ''' </summary>
    Friend UsePayMe As Boolean
    Friend PayMe_MinPlat As Single
    Friend PayMe_LinkedGUIDs As List(Of Long)
    Friend PayMeTitle As String
    Friend UsePayMeStdTitle As Boolean
    Friend UsePayMeIPFilter As Boolean
    Friend PayMeAllowedIP As List(Of String)
    Friend OnlinePayComm_PayMe As Single
    Friend OnlinePayComm_PayMe2 As Single
    Friend UseClick As Boolean
    Friend Click_MinPlat As Single
    Friend Click_LinkedGUIDs As List(Of Long)
    Friend ClickTitle As String
    Friend UseClickStdTitle As Boolean
    Friend UseClickIPFilter As Boolean
    Friend ClickAllowedIP As List(Of String)
    Friend OnlinePayComm_Click As Single
    Friend OnlinePayComm_Click2 As Single

    Friend UseiPay As Boolean
    Friend iPay_MinPlat As Single
    Friend iPay_LinkedGUIDs As List(Of Long)
    Friend iPayTitle As String
    Friend UseiPayStdTitle As Boolean
    Friend UseiPayIPFilter As Boolean
    Friend iPayAllowedIP As List(Of String)
    Friend OnlinePayComm_iPay As Single
    Friend OnlinePayComm_iPay2 As Single

    Friend UseModulbank As Boolean
    Friend Modulbank_MinPlat As Single
    Friend Modulbank_LinkedGUIDs As List(Of Long)
    Friend ModulbankTitle As String
    Friend UseModulbankStdTitle As Boolean
    Friend UseModulbankIPFilter As Boolean
    Friend Modulbank_AllowedIP As List(Of String)
    Friend OnlinePayComm_Modulbank As Single
    Friend OnlinePayComm_Modulbank2 As Single
    ''' <summary>
    ''' Modulbank's block adds three fields to the shape it shares with PayMe, Click and iPay: a
    ''' Boolean ending in ProviderComission, a merchant String and a Boolean for receipts. On a new
    ''' instance they are False, Nothing and False.
    ''' </summary>
    Friend Modulbank_ProviderComission As Boolean
    Friend ModulbankMerchant As String
    Friend ModulbankUseReceipts As Boolean

    Friend UsePayAnyway As Boolean
    Friend PayAnyway_MinPlat As Single
    Friend PayAnyway_LinkedGUIDs As List(Of Long)
    Friend PayAnywayTitle As String
    Friend UsePayAnywayStdTitle As Boolean
    Friend UsePayAnywayIPFilter As Boolean
    Friend PayAnyway_AllowedIP As List(Of String)
    ''' <summary>
    ''' PayAnyway's block, like PayKeeper's below, has one commission Single. PayMe, Click, iPay and
    ''' Modulbank each also have a second commission ending in 2.
    ''' </summary>
    Friend OnlinePayComm_PayAnyway As Single

    Friend UsePayKeeper As Boolean
    Friend PayKeeper_MinPlat As Single
    Friend PayKeeper_LinkedGUIDs As List(Of Long)
    Friend PayKeeperTitle As String
    Friend UsePayKeeperStdTitle As Boolean
    Friend UsePayKeeperIPFilter As Boolean
    Friend PayKeeper_AllowedIP As List(Of String)
    Friend OnlinePayComm_PayKeeper As Single

    Friend UseWink As Boolean
    Friend Wink_URL As String
    Friend Wink_User As String
    Friend Wink_Pass As String
    Friend Wink_PartnerID As String
    Friend Wink_NeedFIO As Boolean
    Friend Wink_By_Client As Boolean
    Friend Wink_Logs As Boolean
    ''' <summary>
    ''' Wink_Base is one of seven List(Of TrinitYBaseInfo) fields in this class, with
    ''' IPTVPORTAL_Base, ProstoBase, MegogoBase, SweetYBase, TrinitYBase and ZajzevBase. Sharing an
    ''' element type does not make them share contents. Each is a separate list, Nothing until
    ''' created, and an item added to one is absent from the others.
    ''' </summary>
    Friend Wink_Base As List(Of TrinitYBaseInfo)
    Friend LastWink_TVRef As Date
    Friend Wink_PartnerRegionId As String

    Friend UseChatra As Boolean
    Friend ChatraKEY As String
    Friend OpenChatraWindowOnHelpPage As Boolean

    Friend RequiredFields As List(Of String)
    Friend UseLegacyHostResolve As Boolean
    Friend IntegrityCheck As Boolean
    Friend IntegrityStopApache As Boolean
    Friend EvristicAnaliz As Boolean
    Friend RenameData As List(Of RenameInfo)
    Friend NOW_BG_WORKING As Boolean
    Friend UseMaskedLogin As Boolean
    Friend LoginPattern As String
    Friend LoginPlaceholder As String
    Friend LoginInputSlot As String
    Friend UseMaskedTel As Boolean
    Friend TelPattern As String
    Friend TelPlaceholder As String
    Friend TelInputSlot As String
    Friend RADIUS_Attributes As List(Of RADIUS_Attribute_Info)
    Friend LostPayments As List(Of PaymentInfo)
    ''' <summary>
    ''' Friend despite the leading underscore, so any code in the assembly can write it directly.
    ''' The same holds for _UseAccidentMode, _DebugLogMode, _ClientContractLen, _UseFreeRADIUS and
    ''' _WriteLogs.
    ''' </summary>
    Friend _HTTPS_CertType As HTTPS_CertTypeInfo
    Friend UseCallerIDlogin As Boolean
    Friend CallerIDlogFrom As CallerIDlogType
    Friend FieldsAndTypes As List(Of FieldsAndTypesInfo)
    Friend _UseAccidentMode As Boolean
    Friend LockStockItemsToMasters As Boolean
    Friend StockItems As List(Of StockItemInfo)
    Friend StockTypes As List(Of StockTypeInfo)
    Friend AccidentInformation As String
    Friend AccidentUseAutoDisable As Boolean
    ''' <summary>
    ''' Starts at Date.MinValue, so a test of the form Now &gt; AccidentModeEndTime is True on a
    ''' fresh instance and Now &lt; AccidentModeEndTime is False. This holds whatever the Boolean
    ''' flags beside it say.
    ''' </summary>
    Friend AccidentModeEndTime As Date
    Friend UseAccidentSpeed As Boolean
    Friend AccidentLinkedGUIDs As List(Of Long)
    Private _AccidentSpeedType As AccidentSpeedTypeInfo
    Friend AccidentSpeedValue As Single
    Friend Payments As List(Of PaymentTypeInfo)
    Friend CurTable As String

    Friend RefreshClientsLanBuffer As Boolean
    Friend ClientsLanBufferStrings As List(Of String)
    Friend ShortAddressSize As Integer
    Friend HideServicesList As Boolean
    Friend TicketsTypes As List(Of TicketsTypeInfo)
    Friend EmailPaymentComment As String
    Friend SMSPaymentComment As String

    ''' <summary>
    ''' No As clause, so this field is typed Object and starts as Nothing. Any member access on it
    ''' is late-bound and resolved only at run time. A file with such a field compiles only under
    ''' Option Strict Off, because Option Strict On requires every declaration to have an As clause.
    ''' </summary>
    Friend DoubledMikroTiks
    Friend GlobalVariables As List(Of VariablesInfo)
    Friend ScriptsList As List(Of ScriptInfo)

    Friend ConnectParams As List(Of Connection)
    Friend SMSCards As List(Of SMSCardsInfo)
    ''' <summary>
    ''' The field has the same name as its type, and VB resolves the two by context. In a type
    ''' position, such as VirtDev's As clause below, Activation.ActDev names the nested type. In an
    ''' expression, Activation names this instance field.
    ''' </summary>
    Friend Activation As Activation
    Friend VirtDev As Activation.ActDev
    ''' <summary>
    ''' TimeBilling's type is nested inside User, the same type that UsersGUIDs lists; IPandPool
    ''' uses a deeper nested path, User.BillingInfo.IPandPoolInfo. The qualified names are needed
    ''' because these types are declared inside User rather than at namespace level.
    ''' </summary>
    Friend TimeBilling As User.TimeBillingInfo

    Friend SMSInformer As SMSInformerInfo
    Friend ActionStack As List(Of String)
    Friend TIActionStack As List(Of String)
    Friend ClientServices As List(Of CustomServiceInfo)
    ''' <summary>
    ''' Arrays declared with () after the name and no bounds are Nothing until allocated, and
    ''' reading Length before then throws. Once allocated they keep a fixed size. Growing one needs
    ''' ReDim Preserve, which copies the elements into a new array and leaves any other reference
    ''' pointing at the old one.
    ''' </summary>
    Friend CharsToLogin0() As String
    Friend CharsToLogin() As String
    Friend CharsToLogin2() As String
    Friend EtalonChars() As String
    ''' <summary>
    ''' Each Byte element holds 0 to 255. Converting a larger or negative number into it throws
    ''' OverflowException.
    ''' </summary>
    Friend NumbersA() As Byte
    ''' <summary>
    ''' Each Char is one UTF-16 code unit, not a whole character. A symbol outside the Basic
    ''' Multilingual Plane needs two Char elements, so the array's Length can exceed the number of
    ''' visible characters it holds.
    ''' </summary>
    Friend NumbersB() As Char
    ' A new install proposes logins of 8 characters, as its cards do (at 0 every proposal was "" and
    ' the web export's list of free logins looked for a second one for ever, a core busy while idle).
    Friend LoginLenght As Integer = 8
    ''' <summary>
    ''' No initializer, so this starts at 0, unlike LoginLenght on the line above, which starts at
    ''' 8. Until either is assigned, the two lengths differ by 8.
    ''' </summary>
    Friend PassLenght As Integer
    Friend NoSendSMS As Boolean
    Friend UseNewWEB As Boolean

    Friend DHCPPools As List(Of DHCPpool)

    Friend FindedTrafFields As Boolean
    Friend TrafFieldsGUIDS As List(Of Long)
    Friend TrafFields As List(Of Fields)

    Friend FindedSpeedFields As Boolean
    Friend SpeedFieldsGUIDS As List(Of Long)
    Friend SpeedFields As List(Of Fields)
    ''' <summary>
    ''' These six Integer fields and the six Date fields below carry matching name stems, but
    ''' nothing in the declarations links them. Unset, each Integer is 0 and each Date is
    ''' Date.MinValue. MinValue.AddSeconds(0) stays MinValue, while any negative step, such as
    ''' AddSeconds(-1), throws ArgumentOutOfRangeException because the result would fall before the
    ''' earliest Date.
    ''' </summary>
    Friend SaveSpeedsInterval As Integer
    Friend SaveChangeOnOfflineStatusInterval As Integer
    Friend SavePPP_IPsInterval As Integer
    Friend SaveTrafOfDayInterval As Integer
    Friend ActionsLogInterval As Integer
    Friend UseCallerIDloginInterval As Integer
    Friend DropSaveSpeedsInterval As Date
    Friend DropSaveChangeOnOfflineStatusInterval As Date
    Friend DropSavePPP_IPsInterval As Date
    Friend DropSaveTrafOfDayInterval As Date
    Friend DropActionsLogInterval As Date
    Friend DropUseCallerIDloginInterval As Date
    Friend ManyBonuses As Boolean
    Friend NoInternetWithoutOferta As Boolean
    Friend NoInternetWithoutOfertaObjects As List(Of Long)
    Friend OnePoolForAll As Boolean
    Friend UseRNKB As Boolean
    Friend UseRNKBIPFilter As Boolean
    Friend RNKBAllowedIP As List(Of String)
    Friend OnlinePayComm_RNKB As Single
    ''' <summary>
    ''' Long, so values beyond Integer's 2147483647 fit: 3221225472, for example, is held exactly
    ''' here but cannot be stored in an Integer. Multiplying two Long values can still pass
    ''' 9223372036854775807 and throw OverflowException under VB's default checks.
    ''' </summary>
    Friend LineRx As Long
    Friend LineTx As Long
    ''' <summary>Units per kilobit: 1024, or 1000 once Kbit_SizeExt is set.</summary>
    Friend Kbit_Size As Integer = 1024
    Private _Kbit_SizeExt As Boolean
    Friend DB_Key As String
    Friend DB_IV As String
    Friend WEB_Custom_Key_File As String
    Friend WEB_Custom_Crt_File As String
    Friend WEB_Custom_Chain_File As String
    ''' <summary>
    ''' Elements of an Object array box value types. Reading one back as Integer, Date or another
    ''' value type needs a conversion, and a conversion that does not match the stored type fails at
    ''' run time.
    ''' </summary>
    Friend SQL_workparams_Data As Object()

    Friend GoodQueueTypes As List(Of String)

    Friend GoodTotalQueueTypes As List(Of String)
    Friend NoOldAddress As Boolean

    Friend _DebugLogMode As Boolean

    Friend FTP_BackupUseSFTP As Boolean
    Friend FTP_BackupSFTPpath As String
    Friend SFTP_Path As String
    Private _ConfigPathType As ConfigPathTypeInfo

    Friend SpeedTest As List(Of SpeedTestInfo)
    Friend IPandPool As List(Of User.BillingInfo.IPandPoolInfo)
    Friend TelegramHelloMessage As String
    Friend UseSpeedTest As Boolean
    Friend UseExtermalSpeedTest As Boolean
    Friend NeedUpdateAddress As Boolean
    Friend DaysBeforePay As Integer
    ''' <summary>
    ''' Nine Booleans in three groups of three (Card_, SMS_ and Email_), each group using the same
    ''' three suffixes. All nine start False and are set independently, so one group's setting says
    ''' nothing about another's.
    ''' </summary>
    Friend Card_RegistrOnlyDirectLink As Boolean
    Friend Card_RegistrFullData As Boolean
    Friend Card_RegistrShowOferta As Boolean
    Friend SMS_RegistrOnlyDirectLink As Boolean
    Friend SMS_RegistrFullData As Boolean
    Friend SMS_RegistrShowOferta As Boolean
    Friend Email_RegistrOnlyDirectLink As Boolean
    Friend Email_RegistrFullData As Boolean
    Friend Email_RegistrShowOferta As Boolean
    Friend UseBusinessRU As Boolean
    Friend BusinessLogs As Boolean
    Friend BusinessRU_Token As String
    ''' <summary>
    ''' A Date here has no time-zone offset. Subtracting it from Now ignores any daylight-saving
    ''' change between the two moments, so an interval measured across a clock shift can come out an
    ''' hour longer or shorter than the real elapsed time. The same applies to every _Token_Date
    ''' field in this class.
    ''' </summary>
    Friend BusinessRU_Token_Date As Date
    ''' <summary>
    ''' A Long counter: stepping it by 1 runs for 9223372036854775807 steps before overflow, against
    ''' 2147483647 for an Integer. InitPROReceiptNum and KITonlineReceiptNum below are separate
    ''' Longs, each starting at 0.
    ''' </summary>
    Friend BusinessReceiptNum As Long

    Friend InitPROLogs As Boolean
    Friend InitPRO_Token As String
    Friend InitPRO_Token_Date As Date
    Friend InitPROReceiptNum As Long

    Friend KITonlineReceiptNum As Long
    Friend InitPRO_SMSafterPay As Boolean
    Friend InitPRO_SMSafterPayText As String

    Friend UseKITonline As Boolean
    Friend KITonlineLogs As Boolean
    Friend KITonline_SMSafterPay As Boolean
    Friend KITonline_SMSafterPayText As String
    Friend LostReceipts As List(Of LostReceiptInfo)

    Friend Toponyms As List(Of ToponymsClass)
    ''' <summary>
    ''' Each entry is a Short, so values outside -32768 to 32767 cannot be added without an overflow
    ''' on conversion.
    ''' </summary>
    Friend UsersideAddresses As List(Of Short)

    ''' <summary>
    ''' Upper-case like a constant but a plain writable instance field. It is 0 until assigned, and
    ''' each Settings instance holds its own copy. The same goes for MAX_QUERY_LEN,
    ''' MONEY_DOUBLE_TIME, RESOLVER_THREAD_COUNT, RESOLVER_THREAD_DEEP, BAD_HOST_REFRESH_TIME,
    ''' GOOD_HOST_REFRESH_TIME, USERS_TOTAL and NOW_BG_WORKING.
    ''' </summary>
    Friend MAX_QUERY_SIZE As Integer
    Friend MAX_QUERY_LEN As Integer
    Friend MONEY_DOUBLE_TIME As Integer

    Friend LastExportDayTraffic As Date
    Friend LastDiagnoseDB As Date

    Friend ConfFile As String
    Friend InformAboutBGfiles As Boolean
    Friend AutoSMSservice As Boolean
    Friend AutoEmailService As Boolean
    Friend SaveWEBConfError As Boolean
    Friend PingPacketSize As Integer
    ''' <summary>
    ''' Integer, so nothing in the type keeps it within the 0 to 65535 range of a TCP or UDP port;
    ''' 70000 or -1 can be stored, and a fresh instance holds 0. A port outside that range passed to
    ''' .NET's IPEndPoint constructor or TcpClient.Connect throws ArgumentOutOfRangeException. The
    ''' same applies to PHP_API_Port, MySQL_Port, SkatSSH_Port, EmailPaymentPOP3_Port and
    ''' WEB_CapPort.
    ''' </summary>
    Friend MikroREMOTE_Port As Integer
    Friend PHP_API_Port As Integer
    Friend UsePHPapi As Boolean
    Friend Templates As List(Of User.PersonalInfo2.UserFilesInfo)
    Friend WEB_Templates As List(Of WEB_Template_Info)
    Friend UserManagerCustomers As List(Of String)
    Friend UserManagerProfiles As List(Of String)
    Friend UserCanChangeWEBlanguage As Boolean
    Friend NoCaseSensitiveLogin As Boolean
    Friend BackUPsaveTime As Integer
    Friend PrintPaymentMonth As Boolean
    Friend FullHTTPlogs As Boolean
    Friend RocomendedSummOnInteger As Boolean
    Friend RocomendedSummGretherTariff As Boolean
    Friend LastCheckActivityInUserSide As Date
    Friend SMSOnlyToMessangers As Boolean
    Friend StopAds As Boolean
    Friend AdsToFW As Boolean
    Friend AdsToDNS As Boolean
    Friend ADsInterval As Integer
    Friend AdsMikroTiks As List(Of Long)
    Friend AdsMikroTiks2 As List(Of Long)
    Friend LastADsDownload As Date
    Friend ClientCanChangeMAC As Boolean
    Friend ADhost As String
    Friend AutoRecheckUsersMobTel As Boolean
    Friend AutoRecheckUsersMobTelInterval As Integer
    Friend BookmarkMessage As Boolean
    Friend SelectOldTickets As Boolean
    Friend OldTicketsRemontTime As Integer
    Friend OldTicketsConnectTime As Integer
    Friend OldTicketsOtherTime As Integer
    ''' <summary>
    ''' Nothing until allocated. Indexing it before then throws NullReferenceException, and indexing
    ''' past its length throws IndexOutOfRangeException.
    ''' </summary>
    Friend OldTicketsVisible As Boolean()
    Friend NoAccessWithoutPassport As Boolean
    Friend AutoUpdateWEB As Boolean
    Friend GetClientsMAC As Boolean
    Friend GetClientsMAC2 As Boolean
    Friend GetClientsMAC3 As Boolean
    Friend UseUserSide As Boolean
    Friend UserSideAddress As String
    Friend UserSideKey As String
    Friend UserSideBillingID As Integer

    ''' <summary>
    ''' Holds UserSideCommandInfo records, while Skat_Stack_Commands further down holds plain
    ''' Strings, so entries cannot move between the two lists without building the other type.
    ''' </summary>
    Friend UserSide_Stack_Commands As List(Of UserSideCommandInfo)
    Friend LastCheckBalanceInUserSide As Date
    Friend UseUserSideLogs As Boolean
    Friend UseUserSideTariffs As Boolean
    Friend NewUserSide As Boolean
    Friend UseUserSideIPFilter As Boolean
    Friend UserSide_AllowedIP As List(Of String)
    Friend UserSideCashier As Long
    Private _UseTelegramMessages As Boolean
    Friend FirstDaysProcessed As Boolean
    Friend DefWEBPageID As DefWEBpageInfo
    ''' <summary>
    ''' Typed Object by default, like DoubledMikroTiks. Any value of any type can be assigned
    ''' without a compile-time check, so a reader must not assume what it holds.
    ''' </summary>
    Friend CustomDefWEBpage

    Friend SmsRegistrClientsIP As Integer

    Friend EmailRegistrClientsIP As Integer

    Friend InitedFieldsList As List(Of Fields)
    Friend FieldsList As List(Of Fields)

    Friend UseSmotreshka As Boolean
    Friend SmotreshkaURL As String
    Friend LastSmotreshkaRef As Date
    ''' <summary>
    ''' String comparison with VB's = operator under the default Option Compare Binary, and with
    ''' String.Equals, is case-sensitive. Hexadecimal text stored as "ABCD" therefore does not equal
    ''' "abcd". Two such strings produced by different code must agree on letter case before they
    ''' are compared.
    ''' </summary>
    Friend SmotreshkaChannelsMD5 As String
    Friend SmotreshkaSubscriptionsMD5 As String
    Friend Smotreshka_By_Client As Boolean
    Friend SmotreshkaPreffix As String
    ''' <summary>
    ''' An Integer option, not an Enum, so any Integer value can be stored and nothing at compile
    ''' time limits it to the values the code handles. TV24hLoginOption, NetFlowStatMode,
    ''' PrivatIdentOptions and Click2IdentOptions are the same; each starts at 0.
    ''' </summary>
    Friend SmotreshkaLoginOption As Integer
    Friend SmotreshkaRootServices As String
    Friend SmotreshkaNeedFIO As Boolean
    Friend SmotreshkaRegion As String
    Friend Refresh_Smotreshka_Services As Boolean
    Friend Smotreshka_Logs As Boolean

    Friend UseOmegaTV As Boolean
    Friend LastOmegaTVRef As Date
    Friend OmegaTV_PublicKey As String
    Friend OmegaTV_PrivateKey As String
    Friend OmegaTVNeedFIO As Boolean
    Friend OmegaTV_By_Client As Boolean
    Friend OmegaTVChannelsMD5 As String
    Friend OmegaTVSubscriptionsMD5 As String
    Friend OmegaRootServices As String
    Friend Refresh_OmegaTV_Services As Boolean
    Friend Omega_Logs As Boolean
    Friend OmegaTV_API_URL As String
    Friend UseIPTVPORTAL As Boolean
    Friend IPTVPORTAL_Host As String
    Friend IPTVPORTAL_NeedFIO As Boolean
    Friend IPTVPORTAL_By_Client As Boolean
    Friend IPTVPORTAL_Logs As Boolean
    Friend IPTVPORTAL_SessionID As String
    Friend IPTVPORTAL_Token_Date As Date
    Friend IPTVPORTAL_Base As List(Of TrinitYBaseInfo)
    Friend IPTVPORTAL_Login As String
    Friend IPTVPORTAL_Password As String
    Friend LastIPTVPORTAL_TVRef As Date

    Friend Use24hTV As Boolean
    Friend Logs24hTV As Boolean
    Friend TV24h_Token As String
    Friend TV24hNeedFIO As Boolean
    Friend TV24h_By_Client As Boolean
    Friend LastTV24hRef As Date
    Friend TV24hLoginOption As Integer
    Friend TV24hChannelsMD5 As String
    Friend TV24hSubscriptionsMD5 As String
    Friend TV24hRootServices As String
    Friend Refresh_TV24h_Services As Boolean

    Friend UseProstoTV As Boolean
    Friend ProstoTV_Token As String
    Friend ProstoTV_Token_Date As Date
    Friend ProstoTVNeedFIO As Boolean
    Friend ProstoTV_By_Client As Boolean
    Friend ProstoTV_Login As String
    Friend ProstoTV_Password As String
    Friend LastProstoTVRef As Date
    Friend ProstoBase As List(Of TrinitYBaseInfo)
    Friend Prosto_Logs As Boolean

    Friend UseMegogoTV As Boolean
    Friend MegogoPartnerID As String
    Friend MegogoTVNeedFIO As Boolean
    Friend MegogoTV_By_Client As Boolean
    Friend MegogoIsTest As Boolean
    Friend LastMegogoTVRef As Date
    Friend MegogoBase As List(Of TrinitYBaseInfo)
    Friend MegogoSuffix As String
    Friend Megogo_Logs As Boolean

    Friend UseSweetTV As Boolean
    Friend SweetTVNeedFIO As Boolean
    Friend Sweet_By_Client As Boolean
    Friend Sweet_Salt As String
    Friend Sweet_PartnerID As String
    Friend LastSweetTVRef As Date
    Friend SweetYBase As List(Of TrinitYBaseInfo)
    Friend Sweet_Logs As Boolean

    Friend UseTrinityTV As Boolean
    Friend TrinityTVNeedFIO As Boolean
    Friend TrinitY_By_Client As Boolean
    Friend TrinitY_Salt As String
    Friend TrinitY_PartnerID As String
    Friend LastTrinityTVRef As Date
    Friend TrinitYBase As List(Of TrinitYBaseInfo)
    Friend Trinity_Logs As Boolean

    Friend ZajzevBase As List(Of TrinitYBaseInfo)

    Friend UsePHPeval As Boolean
    ''' <summary>
    ''' Two lists under one name stem with different element types: BadStart holds Strings and
    ''' BadStart2 holds Longs. An entry cannot move from one to the other without a conversion,
    ''' which fails for text that is not a whole number.
    ''' </summary>
    Friend BadStart As List(Of String)
    Friend BadStart2 As List(Of Long)
    Friend DefComment As String
    Friend CardClientsIP As Integer
    Friend CardClientsPPP As String
    Friend FirstLimitsCalculated As Boolean
    Friend MySLQ_Update_Errors_Showned As Boolean
    Friend MoneyBillingSizeW As Integer
    Friend MoneyBillingSizeH As Integer
    Friend TicketSizeW As Integer
    Friend TicketSizeH As Integer
    Friend TrafficBillingSizeW As Integer
    Friend TrafficBillingSizeH As Integer
    Friend FreeArchiveIP As Boolean
    Friend NoFilterNetFlowResult As Boolean
    Friend AgentNoChangeIP As Boolean
    Friend AgentDateBallance As Boolean
    Friend AgentCreatePPP As Boolean
    Private _AutoResolveHostsInFlow As Boolean
    Friend RESOLVER_THREAD_COUNT As Integer
    Friend RESOLVER_THREAD_DEEP As Integer
    Friend CheckedDNS As Boolean
    Friend CanSendMoney As Boolean
    Friend SendMoneyPrice As Single
    Friend SendMoneyCommission As Single
    Friend CanSendMoney2 As Boolean
    Friend QiwiLogin As String
    Friend QiwiToken As String
    Friend SendMoneyPrice2 As Single
    Friend SendMoneyCommission2 As Single

    Friend BackUpName As String
    Friend ShowNews As Boolean
    Friend UseAPI As Boolean
    Friend API_Pass As String
    Friend WebAuthorityTimeout As Long

    Friend _ClientContractLen As Integer
    Friend ContractStart As Long
    Friend HTTP_Back As String
    Friend HTTP_Puny As String
    Friend WebCapNew As Boolean
    Friend BlockMoneySize As Single
    ''' <summary>
    ''' The script window's size, kept from its last closing; until then the size of its layout
    ''' (the window opens with it, and a window of no height cannot be painted).
    ''' </summary>
    Friend ScriptWindowDefSizeW As Integer = 750
    Friend ScriptWindowDefSizeH As Integer = 352
    ''' <summary>
    ''' The initializer gives each new instance a zero-length String rather than Nothing, so Length
    ''' and other instance calls work on it from the start, unlike String fields that have no
    ''' initializer.
    ''' </summary>
    Friend CardsDesignerInfo As String = ""
    Friend ArchiveWEBLogin As Boolean
    Friend ShowActivityRx As Boolean
    Friend ShowActivityTx As Boolean
    Friend ReadedDBUsers As Boolean
    Friend ReadedDBUsersError As Boolean
    Friend SMS_Send_Interval As Integer
    ''' <summary>
    ''' No initializer, so this is Nothing on a new instance, while ExportDataSerarationChar below
    ''' starts as ";". Being String, either may hold more than one character. VB's Split(text, sep)
    ''' treats all of sep as one delimiter, so Split("a;,b", ";,") gives a and b. By contrast,
    ''' "a;,b".Split(";,".ToCharArray()) splits on each character and gives a, an empty element, and
    ''' b.
    ''' </summary>
    Friend ImportDataSerarationChar As String
    ''' <summary>
    ''' The client data export's separator (a new install: ";"; an empty one cannot be replaced in
    ''' the fields).
    ''' </summary>
    Friend ExportDataSerarationChar As String = ";"
    Friend FilterConfigArr As List(Of FilterConfInfo)
    ''' <summary>
    ''' Starts at 1 on every new instance, not 0. DBsyncTime and MaxLogFileSize further down are
    ''' also Integers with a nonzero initializer, both 10.
    ''' </summary>
    Friend FlowCollectorTime As Integer = 1
    Friend BadMikroREMOTE As Boolean
    Friend WEB_Language As String
    Friend NewClientsOnTXTImport As Boolean
    Friend JavaIP As Boolean
    Friend ActionsLog As Boolean
    Friend RocomendedSummWithCredit As Boolean
    Friend SMS_Registr As Boolean
    Friend SMS_Registr_Tarif As Long
    Friend SMS_Registr_Group As Long
    Friend SMS_Registr_PPP As String
    Friend SMS_Registr_LoginEqTel As Boolean
    Friend Email_Registr As Boolean
    Friend Email_Registr_Tarif As Long
    Friend Email_Registr_Group As Long
    Friend Email_Registr_PPP As String
    Friend Email_Registr_LoginEqMail As Boolean
    Friend LastMoneyReportSize As Integer
    Friend LastPrintReceipt As Boolean
    Friend MikroBILL_Secret As String
    Friend LKStartWithNews As Boolean
    Friend DayPriority As Boolean
    Friend CurConfGUID As Long
    Friend UseAutoBlock As Boolean
    Friend AutoBlockAfter As Integer
    Friend UserCanStartAt1st As Boolean
    Friend RefreshLanListsInterval As Integer
    Friend GenIPifSelectInGroup As Boolean
    Friend MastersSMStranslit As Boolean
    ''' <summary>
    ''' Two independent lists of Strings. Contains scans the entries one by one, so checking a value
    ''' against 10000 stored strings can take 10000 comparisons. Add stores a duplicate without
    ''' complaint, so the same string can appear several times.
    ''' </summary>
    Friend LastPaymentMailHashs As List(Of String)
    Friend LastPaymentSmsHashs As List(Of String)
    Friend ShowTicketsAlert As Boolean
    Friend InfoAboutMikroREMOTE As Boolean
    Friend UsersStatuses As List(Of UsersStatusesInfo)
    Friend WEB_OLD_ALLERT As Boolean
    Friend FastTrafPeriod As Integer
    Friend UseZajzev As Boolean
    Friend ZajzevLogs As Boolean
    Friend ZajzevKEY As String
    Friend ZajzevObjects As List(Of Long)
    ''' <summary>
    ''' Eight Date fields in four pairs. Nothing here requires the _1 value to come before the _2
    ''' value, so a pair whose end precedes its start can be stored. Unset, both halves are
    ''' Date.MinValue, and _2 minus _1 is TimeSpan.Zero.
    ''' </summary>
    Friend MoneyStatDefDataRange1_1 As Date
    Friend MoneyStatDefDataRange1_2 As Date
    Friend MoneyStatDefDataRange2_1 As Date
    Friend MoneyStatDefDataRange2_2 As Date
    Friend TicketsStatDefDataRange1_1 As Date
    Friend TicketsStatDefDataRange1_2 As Date
    Friend TicketsStatDefDataRange2_1 As Date
    Friend TicketsStatDefDataRange2_2 As Date
    Friend USLetters As List(Of String)
    ''' <summary>
    ''' List(Of Object) accepts values of any type. Nothing checks at compile time what a caller
    ''' reads back, so a reader has to convert each element to the type it expects.
    ''' </summary>
    Friend SQL_services_tarifs_list_Data As List(Of Object)
    Friend SQL_Related_Tarifs_list_Data As List(Of Object)
    Friend UseDBBackup As Boolean
    Friend UseObjectsDBbackup As Boolean
    Friend MT_Full_Config_Opened As Boolean
    Friend LastDBUpdateTime As Date
    Friend GetLastActiveTimeFromPPP As Boolean
    Friend SavePPP_IPs As Boolean
    Friend ShownedPersonalInfo As Boolean
    Friend AllSMSTranslit As Boolean
    Friend TarifForUsersCreatedWithCard As Long
    Friend GroupForUsersCreatedWithCard As Long
    Friend WEB_Basement As String
    Friend LastReadFlowTables As Date
    Friend BAD_HOST_REFRESH_TIME As Integer
    Friend GOOD_HOST_REFRESH_TIME As Integer
    Friend SMS_Tel_RemovePrefix As String
    Friend SMS_Tel_AddPrefix As String
    ''' <summary>
    ''' Fourteen Boolean switches sharing the SMS_To_Master_ prefix, all False on a new instance.
    ''' Each is stored on its own, so code that combines them must read every one.
    ''' </summary>
    Friend SMS_To_Master_TicketN As Boolean
    Friend SMS_To_Master_FIO As Boolean
    Friend SMS_To_Master_Contract As Boolean
    Friend SMS_To_Master_Address As Boolean
    Friend SMS_To_Master_Address2 As Boolean
    Friend SMS_To_Master_MobTel As Boolean
    Friend SMS_To_Master_HomeTel As Boolean
    Friend SMS_To_Master_Email As Boolean
    Friend SMS_To_Master_UsrLogin As Boolean
    Friend SMS_To_Master_UsrPass As Boolean
    Friend SMS_To_Master_IP As Boolean
    Friend SMS_To_Master_MAC As Boolean
    Friend SMS_To_Master_AlertTime As Boolean
    Friend SMS_To_Master_OnlyToMessangers As Boolean
    Friend Shortcuts As List(Of ShortcutInfo)
    Friend CustomMenu As List(Of CustomMenuInfo)
    Friend Contacts As List(Of ContactsInfo)
    Friend BinaryData As List(Of BinaryDataInfo)
    Friend SMSsendErrors As Long
    Friend MapSizeWidth As Integer
    Friend MapSizeHeight As Integer
    Friend UniqueAndArchive As Boolean
    Friend SMSmailingOnArchive As Boolean
    Friend CheckAliveOnBallance As Boolean
    Friend InfoFRM_ShowChanel As Boolean
    Friend InfoFRM_ShowClient As Boolean
    Friend InfoFRM_ShowFin As Boolean
    Friend FilterData As FilterInfo
    Friend AgentGoodIP As String
    Friend SyncMoneyInDBAndInConfig As Boolean
    Friend GlobalAlert_OldVerAlert As Boolean
    Friend AgentClientDisableChangeIP As Boolean
    Friend AutoGetOutFromArchive As Boolean
    Friend PrevCityName As String
    Friend ObjectsToArchive As List(Of Long)
    Friend WhenLogonGotoHotspot As Boolean
    ''' <summary>
    ''' Converting this Integer to thousandths by Integer multiplication (FeeDivSecs * 1000)
    ''' overflows once the value exceeds 2147483. For example, 3600 gives 3600000 safely, but
    ''' 2200000 would need 2200000000 and throws OverflowException under VB's default checks.
    ''' FeeDivSecs2 is a separate Integer with the same limit.
    ''' </summary>
    Friend FeeDivSecs As Integer      'Интервал запуска списания в секундах
    Friend FeeDivSecs2 As Integer
    Friend BackupTime As Date
    Private _FeeTime As String
    ''' <summary>
    ''' Three separate lists with one element type, each Nothing until created.
    ''' freeRADIUS_Stack_Commands has the same element type but is created by its As New
    ''' initializer, so unlike these three it is an empty, usable list on every fresh instance.
    ''' </summary>
    Friend SQL_Delayed_Requests0 As List(Of SQL_Delayed_RequestsInfo)
    Friend SQL_Delayed_Requests1 As List(Of SQL_Delayed_RequestsInfo)
    Friend SQL_Delayed_Requests2 As List(Of SQL_Delayed_RequestsInfo)
    ''' <summary>
    ''' Same as HostsTrouble: the list keeps array references, so modifying an added array alters
    ''' the stored entry.
    ''' </summary>
    Friend OldCashiers As List(Of String())
    Friend ErrorsStack As List(Of String)
    Friend CashiersCanSeeAllTickets As Boolean
    Friend CashiersPreemptiveAuthorization As Boolean
    Friend PrevXMLtext As String
    Friend DB_To_Money_initialized As Boolean
    Friend DB_To_Money_initialized2 As Boolean
    Friend ShowContractOnFirstLogon As Boolean
    Friend FirstLogonPage As String
    Friend UsePhpTime As Boolean
    Private _ToArchiveAfter As Integer
    Friend ToArchiveIfNegativeBallance As Boolean
    Friend AnonymStat As Boolean
    Friend AnonymStat_Alert As Boolean

    Friend BlockWithoutAgent As Boolean
    Friend ComepaySecretWord As String
    Friend UseComepay As Boolean
    Friend WaitInterval As Integer
    ''' <summary>
    ''' Short holds -32768 to 32767. Converting a larger value, such as 40000, into this field
    ''' throws OverflowException.
    ''' </summary>
    Friend CMDsPerTick As Short = 10
    Friend ManyRunsAlarm As Boolean
    Friend UseAgent As Boolean
    Friend AdminsTel As String
    Friend LastShownTables As Date
    ''' <summary>
    ''' Also declared without a type, so it is Object and Nothing until assigned.
    ''' </summary>
    Friend DefMailTheme
    Friend SkatSyncEnabled As Boolean
    Friend SkatSSH_IP As String
    Friend SkatSSH_Login As String
    Friend SkatSSH_Pass As String
    ''' <summary>
    ''' Shares the 0 to 65535 caveat of the other Integer port fields. SkatSSH_IP, SkatSSH_Login and
    ''' SkatSSH_Pass are Strings that stay Nothing until assigned.
    ''' </summary>
    Friend SkatSSH_Port As Integer
    Friend SkatUsesLogin As Boolean
    Friend Skat_Stack_Commands As List(Of String)
    Friend NewSkatAlgoritm As Boolean
    Friend UseSkatLogs As Boolean
    Friend LastSMSWindowSizeX As Integer
    Friend LastSMSWindowSizeY As Integer
    Friend LastMailWindowSizeX As Integer
    Friend LastMailWindowSizeY As Integer
    Friend SMS_CalculateTime As Boolean
    Friend UseSimpleQueues As Boolean
    Friend SimpleQueuesWithOnlyConnectedUsers As Boolean
    Friend ProcessPPP As Boolean
    Friend NoSendOthersLimitsDown As Boolean
    Friend CreateNATrules As Boolean
    Friend OthrerNAT As Boolean
    Friend UseOthersFirewall As Boolean
    Friend ReadIPFromDHCP As Boolean
    Friend ReadARPFromList As Boolean
    Friend Use_WEB_IP_Filter As Boolean
    Friend SMS_RestoreWithoutLogin As Boolean
    Friend LastSendBackupError As Boolean
    Friend LastSendBackupError2 As Boolean
    Friend UseBillPassword As Boolean

    Friend BillPassword As String
    Friend UseWEBAuth As Boolean

    Friend AutoWEBAuth As Boolean
    Friend WEBAuthAutoAdd As Boolean
    Friend WEB_AuthAddOnlyGrayIP As Boolean
    Friend WEBAuthAutoAddMaxNums As Integer
    Friend UseCardEnter As Boolean
    Friend BetaUpdate As Boolean
    Friend EverydayUpdates As Boolean
    Friend LooserCode As String
    Friend PreventSleep As Boolean
    Friend CardPrintFont As String
    Friend Speed_ShowRx As Boolean
    Friend Speed_ShowTx As Boolean
    Friend ClientCanReadTickets As Boolean
    Friend KashiersCanSeeMoneyStat As Boolean
    Friend ShowDayTraffic As Boolean
    Friend ShowMonthTraffic As Boolean
    Friend ShowAllTraffic As Boolean
    ''' <summary>
    ''' The direction is a Boolean, so it has exactly two states. On a fresh instance the pair reads
    ''' 0 and False, which cannot be told apart from values deliberately set to 0 and False.
    ''' </summary>
    Friend TrafSortColumn As Integer
    Friend TrafSortDirection As Boolean
    Friend BlockedAgentCanConnectPPP As Boolean
    Friend AgentWithoutCrendentials As Boolean
    Friend LastDBCompact As Date
    Friend UseOutBalance As Boolean
    Friend MTikObjects As List(Of MikroTikObjects)
    ''' <summary>
    ''' Despite the name, the list holds User objects rather than identifiers, so its elements have
    ''' the User type and not Long or String.
    ''' </summary>
    Friend UsersGUIDs As List(Of User)
    Private _ImportBadHosts As Boolean
    Friend BadHostError As Boolean
    Friend NewBadHostsAlgoritm As Boolean
    Friend NewBadHostsWithoutDomains As Boolean
    Friend NewBadHostsWithoutIPs As Boolean
    Friend OpenSSL_Path As String
    Friend PEM_FilePath As String
    Friend BadHost_Operator As String
    Friend BadHost_INN As String
    Friend BadHost_OGRN As String
    Friend BadHost_Email As String
    Friend BadHost_LastDumpDate As Date
    Friend LastBadHostsReadTime As Date
    Friend CombineBadHostIPs As Boolean
    Friend ImportGoodHosts As Boolean
    Friend GoodHostError As Boolean
    Friend NewGoodHostsWithoutDomains As Boolean
    Friend NewGoodHostsWithoutIPs As Boolean
    Friend NewGoodHostsAlgoritm As Boolean
    Friend GoodHosts_PEM_FilePath As String
    Friend GoodHost_Operator As String
    Friend GoodHost_INN As String
    Friend GoodHost_OGRN As String
    Friend GoodHost_Email As String
    Friend GoodHost_LastDumpDate As Date
    Friend LastGoodHostsReadTime As Date
    Friend VeryLongPools As List(Of String)
    Friend CleanStatTime As Integer
    Friend NetFlowStatMode As Integer
    Friend NetFlowWideStatForLAW As Boolean
    Friend PrevTrafficTabView As Integer
    Friend LastFlowClean As Date
    Friend NetReportSize1 As Integer
    Friend NetReportSize2 As Integer
    Friend ActivateInAllTiks As Boolean
    Friend LastGRP_Window As Integer
    Friend EmailsToTickets As String
    Friend EmailsForACME As String
    ''' <summary>
    ''' Twelve Boolean flags ending in Filter, all False on a new instance and each set
    ''' independently of the rest.
    ''' </summary>
    Friend NameFilter As Boolean
    Friend LoginFilter As Boolean
    Friend ContractFilter As Boolean
    Friend TarifFilter As Boolean
    Friend GroupFilter As Boolean
    Friend IPFilter As Boolean
    Friend MACFilter As Boolean
    Friend FIOFilter As Boolean
    Friend TelFilter As Boolean
    Friend AddressFilter As Boolean
    Friend MailFilter As Boolean
    Friend CommentsFilter As Boolean
    ''' <summary>
    ''' Integer array, Nothing until allocated, the same as the other array fields.
    ''' </summary>
    Friend CustomColors As Integer()
    ''' <summary>
    ''' The client data export's columns, their IDs joined by "*" (a new install: the client's
    ''' name, login and address).
    ''' </summary>
    Friend ColumnsToExport As String = "0*7*22"
    ''' <summary>
    ''' Unlike ColumnsToExport just above, this has no initializer and is Nothing on a new instance,
    ''' so calling its Split method throws NullReferenceException. For a value in ColumnsToExport's
    ''' form, "0*7*22".Split("*"c) gives "0", "7" and "22", and CInt turns these into 0, 7 and 22. A
    ''' doubled separator, as in "0**7", yields an empty element, and CInt on that element throws
    ''' InvalidCastException.
    ''' </summary>
    Friend ColumnsToImport As String
    Friend BallanceImportType As Boolean
    Friend EasyPayServiceID As String
    Friend EasyPay_MinPlat As Single
    Friend EasyPay_MaxPlat As Single
    Friend EasyPayInWEB As Boolean
    Friend EasyPayShopID As String
    Friend UseEasyPayStdTitle As Boolean
    Friend EasyPayTitle As String
    Friend UseEasypaySU As Boolean
    Friend UseEasypayAM As Boolean
    Friend UseMobiDRAM As Boolean
    Friend UsePrivat24 As Boolean
    Friend UseTelCell As Boolean
    Friend MobiDRAM_Token As String
    Friend EasyPayAM_Token As String
    Friend EasyPayAM_Language As String
    Friend UseEmailPayment As Boolean
    Friend EmailPaymentDeleteMailAfterRead As Boolean
    Friend EmailPaymentPOP3_Srv As String
    Friend EmailPaymentPOP3_Port As Integer
    Friend EmailPaymentPOP3_Login As String
    Friend EmailPaymentPOP3_Pass As String
    Friend EmailPaymentPOP3_SSL As Boolean
    Friend EmailPaymentReadInterval As Integer
    ''' <summary>
    ''' A List keeps entries in the order they were added and allows repeats. Remove deletes only
    ''' the first matching entry, so a string added twice is still present after one Remove. The
    ''' four EmailPayment lists here and the four SmsPayment lists below are separate objects, each
    ''' Nothing until created.
    ''' </summary>
    Friend EmailPaymentParams As List(Of String)
    Friend EmailPaymentReplacedChars As List(Of String)
    Friend EmailPaymentRemovedChars As List(Of String)
    Friend EmailPaymentTrustedSenders As List(Of String)
    Friend EmailPaymentKeyWord As String
    Friend EmailPaymentLimit As Integer
    Friend EmailPaymentMinPayment As Single
    Friend UseSMSPayment As Boolean
    Friend SMSPaymentPIN As String
    Friend SmsPaymentDeleteSmsAfterRead As Boolean
    ''' <summary>
    ''' Unlike the Integer port fields in this class, this one is a String. It can hold any text and
    ''' is Nothing on a new instance.
    ''' </summary>
    Friend SmsPayment_Port As String
    Friend SmsPaymentReadInterval As Integer
    Friend SmsPaymentParams As List(Of String)
    Friend SmsPaymentReplacedChars As List(Of String)
    Friend SmsPaymentRemovedChars As List(Of String)
    Friend SmsPaymentTrustedSenders As List(Of String)
    Friend SmsPaymentKeyWord As String
    Friend SmsPaymentLimit As Integer

    Friend UseKrasplat As Boolean
    Friend KrasplatSecretWord As String
    Friend KrasplatSecretWord2 As String
    Friend UseGorod74IPFilter As Boolean
    Friend Gorod74_AllowedIP As List(Of String)
    Friend UseGorod74 As Boolean
    Friend Gorod74Login As String
    Friend Gorod74Password As String
    Friend Gorod74ServiceID As String
    Friend OnlinePayComm_Gorod74 As Single
    Friend Gorod74_LinkedGUIDs As List(Of Long)
    Friend Gorod74Title As String
    Friend Gorod74MinPlat As Single
    Friend QiwiBoxTitle As String
    Friend UseQiwiBox As Boolean
    ''' <summary>
    ''' Long, while Gorod74ServiceID and the other ServiceID fields are Strings. A value moving
    ''' between the two kinds needs a conversion, and text that is not a whole number makes CLng
    ''' throw InvalidCastException.
    ''' </summary>
    Friend QiwiBox_ID As Long
    Friend QiwiPurse As String
    Friend UseQiwi As Boolean
    Friend QiwiBox_LinkedGUIDs As List(Of Long)

    Friend OSMP_Qiwi_ProviderID As String

    Friend LiqpayTitle As String
    ''' <summary>
    ''' Single has a 24-bit significand. Between 1048576 and 2097152 adjacent values are 0.125
    ''' apart, so 1234567.89 is held as 1234567.875. The same limit applies to every Single amount,
    ''' rate, minimum payment and commission field in this class.
    ''' </summary>
    Friend Money_USD As Single
    Friend Money_EUR As Single
    Friend Money_RUR As Single
    Friend Money_UAH As Single
    Friend PaySite As String
    Friend LiqpayMinPlat As Single
    Friend LiqPay_PayInIframe As Boolean
    Friend LiqPay_ProviderComission As Boolean
    Friend LiqPay_LinkedGUIDs As List(Of Long)

    Friend PayPlugTitle As String
    Friend PayPlug_KEY As String
    Friend PayPlug_Shop As String
    Friend UsePayplug As Boolean
    Friend PayplugMinPlat As Single
    Friend PayPlug_PayInIframe As Boolean
    Friend NeedUpdatePayPlug As Boolean
    Friend PayPlug_LinkedGUIDs As List(Of Long)

    Friend YandexMapKey As String
    Friend MapCenterCoords As String
    Friend YandexTitle As String
    Friend UseYa As Boolean
    Friend Ya_ProviderComission As Boolean
    Friend Ya_MinPlat As Single
    Friend Ya_PhonePay As Boolean
    Friend YaMoney_LinkedGUIDs As List(Of Long)

    Friend YandexKassaTitle As String
    Friend UseYaKassa As Boolean
    Friend UseYaKassaIPFilter As Boolean
    Friend YaKassaAllowedIP As List(Of String)
    Friend YaKassaShopID As String
    Friend YaKassaShopKey As String
    Friend NeedUpdateYaKassa As Boolean
    Friend YaKassa_LinkedGUIDs As List(Of Long)

    Friend UsePSB As Boolean
    Friend UsePSBStdTitle As Boolean
    Friend PSBTitle As String
    Friend UsePSBIPFilter As Boolean
    Friend PSBAllowedIP As List(Of String)
    Friend PSB_LinkedGUIDs As List(Of Long)
    Friend OnlinePayComm_PSB As Single
    Friend PSB_MinPlat As Single


    Friend UseAlphabank As Boolean
    Friend UseAlphabankStdTitle As Boolean
    Friend AlphabankTitle As String
    Friend UseAlphabankIPFilter As Boolean
    Friend AlphabankAllowedIP As List(Of String)
    Friend Alphabank_LinkedGUIDs As List(Of Long)
    Friend OnlinePayComm_Alphabank As Single
    Friend Alphabank_MinPlat As Single

    Friend UsePayHUB As Boolean
    Friend UsePayHUBStdTitle As Boolean
    Friend PayHUBTitle As String
    Friend UsePayHUBIPFilter As Boolean
    Friend PayHUBAllowedIP As List(Of String)
    Friend PayHUB_LinkedGUIDs As List(Of Long)
    Friend OnlinePayComm_PayHUB As Single
    Friend OnlinePayComm_PayHUB2 As Single
    Friend PayHUBMinPlat As Single

    Friend SberbankTitle As String
    Friend UseSberbank As Boolean
    Friend SberbankUsername As String
    Friend SberbankPassword As String
    Friend Sberbank_MinPlat As Single
    Friend Sberbank_IsTest As Boolean
    Friend NeedUpdateSberbank As Boolean
    Friend Sberbank_LinkedGUIDs As List(Of Long)

    Friend PayeerTitle As String
    Friend EnablePayWithPayeer As Boolean
    Friend PayeerShopID As String
    Friend PayeerShopKey As String
    Friend PayInIframe As Boolean
    Friend LastExportMoneyOfDay As Date
    Friend PayeerMinPlat As Single
    Friend NeedUpdatePayeer As Boolean
    Friend Payeer_LinkedGUIDs As List(Of Long)

    Friend OnpayTitle As String
    Friend UseOnpay As Boolean
    Friend Onpay_Login As String
    Friend Onpay_SecretCode As String
    Friend Onpay_VerifyAddress As String
    Friend Onpay_Email As String
    Friend Onpay_MinPlat As Single
    Friend Onpay_ProviderComission As Boolean
    Friend NeedUpdateOnpay As Boolean
    Friend Onpay_LinkedGUIDs As List(Of Long)

    Friend VivaWalletTitle As String
    Friend UseVivaWalletIPFilter As Boolean
    Friend VivaWalletAllowedIP As List(Of String)
    Friend UseVivaWallet As Boolean
    Friend VivaWallet_Merchant As String
    Friend VivaWallet_Key As String
    Friend VivaWalletMinPlat As Single
    Friend NeedUpdateVivaWallet As Boolean
    Friend VivaWallet_SourceCode As Integer
    Friend VivaWallet_LinkedGUIDs As List(Of Long)

    Friend UseNonStop As Boolean
    Friend NonStop_SecretCode As String
    Friend NonStop_Service As String
    Friend UseCitypay As Boolean
    Friend Citypay_SecretCode As String
    Friend Citypay_Service As String
    Friend UseCitypaySU As Boolean
    Friend CitypaySU_MinPlat As Single
    Friend UseCity24 As Boolean
    Friend UseLugaPay As Boolean

    Friend ROBOKASSA_Title As String
    Friend Use_ROBOKASSA As Boolean
    Friend ROBOKASSA_Login As String
    Friend ROBOKASSA_Password As String
    Friend ROBOKASSA_Password2 As String
    Friend ROBOKASSA_ProviderComission As Boolean
    Friend PrivatIdentOptions As Integer
    Friend NeedUpdateROBOKASSA As Boolean
    Friend ROBOKASSA_LinkedGUIDs As List(Of Long)

    Friend TinkoffTitle As String
    Friend UseTinkoff As Boolean
    Friend TinkoffPassword As String
    Friend TinkoffTerminalID As String
    Friend TinkoffMinPlat As Single
    Friend NeedUpdateTinkoff As Boolean
    Friend Tinkoff_LinkedGUIDs As List(Of Long)

    Friend UseHayPost As Boolean
    Friend HayPostToken As String

    Friend UseKASService As Boolean
    Friend UseKASPI As Boolean
    Friend ProdamusTitle As String
    Friend OnlinePayComm_Prodamus As Single
    Friend OnlinePayComm_Prodamus2 As Single
    Friend UseProdamus As Boolean
    Friend UseProdamusIPFilter As Boolean
    Friend ProdamusAllowedIP As List(Of String)
    Friend Prodamus_LinkedGUIDs As List(Of Long)

    Friend OnlinePayComm_GlobalMoney As Single
    Friend UseGlobalMoney As Boolean
    Friend GlobalMoneyServiceID As String
    Friend GlobalMoney_MinPlat As Single
    Friend GlobalMoney_MaxPlat As Single
    Friend UseGlobalMoneyIPFilter As Boolean
    Friend GlobalMoneyAllowedIP As List(Of String)

    Friend UseGosBankSU As Boolean
    Friend UseGosBankSU_IPFilter As Boolean
    Friend GosBankSU_AllowedIP As List(Of String)
    Friend OnlinePayComm_GosBankSU As Single

    Friend UsePayBerry As Boolean
    Friend UsePayBerry_IPFilter As Boolean
    Friend PayBerry_AllowedIP As List(Of String)
    Friend OnlinePayComm_PayBerry As Single

    ''' <summary>
    ''' Thirteen StdTitle flags for gateway blocks declared earlier, grouped here instead of sitting
    ''' inside their blocks the way PayMe's and Click's do. Each starts False. Its matching Title
    ''' String may be Nothing whatever the flag says.
    ''' </summary>
    Friend UseLiqPayStdTitle As Boolean
    Friend UsePayeerStdTitle As Boolean
    Friend UseOnpayStdTitle As Boolean
    Friend UseYandexStdTitle As Boolean
    Friend UseVivaWalletStdTitle As Boolean
    Friend UseYandexKassaStdTitle As Boolean
    Friend UseSberbankStdTitle As Boolean
    Friend UseTinkoffStdTitle As Boolean
    Friend UsePayPlugStdTitle As Boolean
    Friend UseROBOKASSAStdTitle As Boolean
    Friend UseProdamusStdTitle As Boolean
    Friend UseQiwiBoxStdTitle As Boolean
    Friend UseGorod74StdTitle As Boolean

    ''' <summary>
    ''' Click2 is a block separate from Click above, with its own Use flag, IP-filter flag,
    ''' allowed-IP list and commission OnlinePayComm_2Click. Setting a field in one block leaves the
    ''' other block unchanged.
    ''' </summary>
    Friend UseClick2 As Boolean
    Friend Click2ServiceID As String
    Friend Click2CompanyID As String
    Friend Click2ServiceName As String
    Friend UseClick2IPFilter As Boolean
    Friend Click2AllowedIP As List(Of String)
    Friend OnlinePayComm_2Click As Single
    Friend Click2IdentOptions As Integer
    Friend Privat24ServiceID As String
    Friend Privat24CompanyID As String
    Friend Privat24ServiceName As String
    Friend Privat24InWEB As Boolean
    Friend Privat24_Token As String
    Friend UsePrivat24StdTitle As Boolean
    Friend Privat24Title As String
    Friend Privat24_MinPlat As Single
    Friend UseCityPaySUIPFilter As Boolean
    Friend CitypaySUAllowedIP As List(Of String)
    Friend UseCityPayIPFilter As Boolean
    Friend CitypayAllowedIP As List(Of String)
    Friend UseCity24IPFilter As Boolean
    Friend City24AllowedIP As List(Of String)
    Friend UseLugaPayIPFilter As Boolean
    Friend LugaPayAllowedIP As List(Of String)
    Friend UseComepayIPFilter As Boolean
    Friend ComepayAllowedIP As List(Of String)
    Friend UseEasyPayIPFilter As Boolean
    Friend EasyPayAllowedIP As List(Of String)
    Friend UseEasyPayAMIPFilter As Boolean
    Friend EasyPayAMAllowedIP As List(Of String)
    Friend UseMobiDramIPFilter As Boolean
    Friend MobiDramAllowedIP As List(Of String)
    Friend UseKrasplatIPFilter As Boolean
    Friend KrasplatAllowedIP As List(Of String)
    Friend UseLiqPayIPFilter As Boolean
    Friend LiqPayAllowedIP As List(Of String)
    Friend UseNonStopIPFilter As Boolean
    Friend NonStopAllowedIP As List(Of String)
    Friend UseOnpayIPFilter As Boolean
    Friend OnpayAllowedIP As List(Of String)
    Friend UsePayeerIPFilter As Boolean
    Friend PayeerAllowedIP As List(Of String)
    Friend UsePayPlugIPFilter As Boolean
    Friend PayPlugAllowedIP As List(Of String)
    Friend UseYandexIPFilter As Boolean
    Friend YandexAllowedIP As List(Of String)
    Friend UsePrivat24IPFilter As Boolean
    Friend Privat24AllowedIP As List(Of String)
    Friend UseSberbankIPFilter As Boolean
    Friend SberbankAllowedIP As List(Of String)
    Friend UseTelCellIPFilter As Boolean
    Friend TelCellAllowedIP As List(Of String)
    Friend UseOSMPIPFilter_Qiwi As Boolean
    Friend OSMPAllowedIP_Qiwi As List(Of String)
    Friend UseOSMP As Boolean
    Friend UseOSMPIPFilter As Boolean
    Friend OSMPAllowedIP As List(Of String)
    Friend UseOSMP_SBRF As Boolean
    Friend UseOSMPIPFilter_SBRF As Boolean
    Friend OSMPAllowedIP_SBRF As List(Of String)
    Friend UseiDRAM As Boolean
    Friend UseiDRAMIPFilter As Boolean
    Friend iDRAMAllowedIP As List(Of String)
    Friend UseCkassa As Boolean
    Friend UseCkassaIPFilter As Boolean
    Friend CkassaAllowedIP As List(Of String)
    Friend UseKassa24 As Boolean
    Friend UseKassa24IPFilter As Boolean
    Friend Kassa24AllowedIP As List(Of String)
    Friend Use_ROBOKASSA_IPFilter As Boolean
    Friend ROBOKASSA_AllowedIP As List(Of String)
    Friend UseTinkoffIPFilter As Boolean
    Friend TinkoffAllowedIP As List(Of String)
    Friend UseHayPostIPFilter As Boolean
    Friend HayPostAllowedIP As List(Of String)
    Friend UseKASServiceIPFilter As Boolean
    Friend KASServiceAllowedIP As List(Of String)
    Friend UseKASPIIPFilter As Boolean
    Friend KASPIAllowedIP As List(Of String)
    ''' <summary>
    ''' Widening a Single commission to Double exposes its binary value: 0.3F becomes
    ''' 0.300000011920929. CDec rounds a Single to at most seven significant digits, so CDec(0.3F)
    ''' gives 0.3. The Double route and the Decimal route can therefore produce amounts that differ
    ''' in the last places.
    ''' </summary>
    Friend OnlinePayComm_LiqPay As Single
    Friend OnlinePayComm_LiqPay2 As Single
    Friend OnlinePayComm_Payeer As Single
    Friend OnlinePayComm_Payeer2 As Single
    Friend OnlinePayComm_Compay As Single
    Friend OnlinePayComm_Onpay As Single
    Friend OnlinePayComm_Onpay2 As Single
    Friend OnlinePayComm_QIWI As Single
    Friend OnlinePayComm_OSMP_Qiwi As Single
    Friend OnlinePayComm_OSMP As Single
    Friend OnlinePayComm_OSMP_SBRF As Single
    Friend OnlinePayComm_iDRAM As Single
    Friend OnlinePayComm_Ckassa As Single
    Friend OnlinePayComm_Kassa24 As Single
    Friend OnlinePayComm_PayPlug As Single
    Friend OnlinePayComm_PayPlug2 As Single
    Friend OnlinePayComm_Krasplat As Single
    Friend OnlinePayComm_YaKassa As Single
    Friend OnlinePayComm_YaKassa2 As Single
    Friend OnlinePayComm_YaKassa3 As Single
    Friend OnlinePayComm_Ya As Single
    Friend OnlinePayComm_Ya2 As Single
    Friend OnlinePayComm_NonStop As Single
    Friend OnlinePayComm_Citypay As Single
    Friend OnlinePayComm_CitypaySU As Single
    Friend OnlinePayComm_City24 As Single
    Friend OnlinePayComm_LugaPay As Single
    Friend OnlinePayComm_EasypaySU As Single
    Friend OnlinePayComm_EasypayAM As Single
    Friend OnlinePayComm_MobiDRAM As Single
    Friend OnlinePayComm_Privat24 As Single
    Friend OnlinePayComm_Sberbank As Single
    Friend OnlinePayComm_Sberbank2 As Single
    Friend OnlinePayComm_TelCell As Single
    Friend OnlinePayComm_Email As Single
    Friend OnlinePayComm_SMS As Single
    Friend OnlinePayComm_ROBOKASSA As Single
    Friend OnlinePayComm_ROBOKASSA2 As Single
    Friend OnlinePayComm_Tinkoff As Single
    Friend OnlinePayComm_Tinkoff2 As Single
    Friend OnlinePayComm_HayPost As Single
    Friend OnlinePayComm_KASService As Single
    Friend OnlinePayComm_KASPI As Single
    Friend OnlinePayComm_VivaWallet As Single
    Friend OnlinePayComm_VivaWallet2 As Single
    Friend FirstDBsyncEnded As Boolean
    ''' <summary>
    ''' Five Boolean switches sharing the Kassa_Show prefix; each is False on a new instance and set
    ''' independently.
    ''' </summary>
    Friend Kassa_ShowClientGroup As Boolean
    Friend Kassa_ShowClientFIO As Boolean
    Friend Kassa_ShowClientAddress As Boolean
    Friend Kassa_ShowClientContract As Boolean
    Friend Kassa_ShowClientName As Boolean
    Friend CashFromUsersToMoneyAcc As Boolean
    Friend MoneyAccounts As List(Of MoneyAccountInfo)
    Friend SMS_Templates As List(Of SMS_TemplateInfo)
    Friend TriggerActions As List(Of TriggerActionInfo)
    ''' <summary>
    ''' TriggerStack and ScriptsStack share the element type TriggerStackInfo but are different
    ''' lists. An entry in one does not appear in the other.
    ''' </summary>
    Friend TriggerStack As List(Of TriggerStackInfo)
    Friend ScriptsStack As List(Of TriggerStackInfo)
    ''' <summary>
    ''' As New creates a WebPersonalizeInfo during each Settings construction, so this field is not
    ''' Nothing on a fresh instance and each instance gets its own object; CardsConfig below is
    ''' created the same way. Assigning another object to either field later replaces the reference,
    ''' and code still holding the old reference keeps using the old object.
    ''' </summary>
    Friend WebPersonalize As New WebPersonalizeInfo

    Friend SMS_Stack As List(Of SMS_SEND_INFO)

    Friend UseTimelyPaymentDiscount As Boolean
    Friend TimelyPaymentDiscounts As List(Of TimelyPaymentDiscountInfo)
    Friend UsePayBonus As Boolean
    Friend PayBonuses As List(Of BonusInfo)
    Friend MyTelnetConnections As List(Of TelnetConnectionInfo)
    Friend BadTiks As List(Of String)
    ''' <summary>
    ''' Nothing until a Thread is created and assigned. A Thread that has finished cannot be started
    ''' again, because Start throws ThreadStateException, so a repeat run needs a new Thread object
    ''' in this field.
    ''' </summary>
    Friend LoadUsers_Thread As System.Threading.Thread

    Friend LoadedCFG_VER As Integer
    Friend USERS_TOTAL As Integer
    Friend LoadUserPos As Integer
    Friend UsersToLoad As List(Of UsersLoadInfo)
    Friend WorkOfServices As List(Of WorkWithServicesInfo)
    Friend SellingPoints As List(Of SellingPointInfo)

    ''' <summary>
    ''' Their types also serve as list element types below: Turbos holds TurboInfo, DelayedPays
    ''' holds DelayedFeeInfo and Reservings holds ReservingInfo. These single fields and the lists
    ''' are separate storage, so assigning one of the fields does not add anything to a list.
    ''' </summary>
    Friend NullTurbo As TurboInfo
    Friend NullDelayedPay As DelayedFeeInfo
    Friend NullReservation As ReservingInfo

    Friend SeriesComment As List(Of SeriesCommentInfo)
    Friend Reservings As List(Of ReservingInfo)
    Friend NetActivityMasters As List(Of NetActivityMasterInfo)
    Friend TicketsMasters As List(Of MasterInfo)
    Friend Triggers As List(Of TriggerInfo)
    Friend Turbos As List(Of TurboInfo)
    Friend DelayedPays As List(Of DelayedFeeInfo)
    Friend Liqpays As List(Of LiqpayInfo)
    Friend Yandexes As List(Of YandexInfo)
    Friend Tarifs As List(Of TarifInfo)
    Friend BillParams As BillSettings
    Friend Groups As List(Of GroupInfo)

    Friend UseEmail As Boolean
    Friend UseEmail2 As Boolean
    Friend MailInfo As MailAcc
    Friend UseFTPconfig As Boolean
    Friend FTPSRV As String
    Friend FTPLogin As String
    Friend FTPPass As String
    ''' <summary>
    ''' Each of the three database groups (the unsuffixed one, _NetFlow and _RADIUS) has its own
    ''' server String, port, database name, login, password, connection list and index. Only the
    ''' first two groups also have an SSL flag. Each server String is Private while the rest are
    ''' Friend, so code outside Settings reaches every part of a group except its server name field.
    ''' </summary>
    Friend UseMySQL As Boolean
    Friend UseMySQLpooling As Boolean
    Private _MySQLSrv As String
    Friend MySQL_Port As Integer
    Friend MySQL_DB_Name As String
    Friend MySQL_Login As String
    Friend MySQL_Pass As String
    Friend MySQL_SSL As Boolean

    ''' <summary>
    ''' A List(Of String) despite the Array suffix: its size is Count, not Length, and it grows with
    ''' Add instead of ReDim. The NetFlow and RADIUS connection lists below are the same.
    ''' </summary>
    Friend MySQLSrv_ConnectionArray As List(Of String)
    ''' <summary>
    ''' Integer starting at 0. Used as an index into MySQLSrv_ConnectionArray, it must stay below
    ''' that list's Count, or the List indexer throws ArgumentOutOfRangeException. The same applies
    ''' to the NetFlow and RADIUS index fields and their arrays.
    ''' </summary>
    Friend MySQLSrv_PrevGoodIPind As Integer

    Friend UseOhterMySQL_NetFlow As Boolean
    Private _MySQLSrv_NetFlow As String
    Friend MySQL_Port_NetFlow As Integer
    Friend MySQL_DB_Name_NetFlow As String
    Friend MySQL_Login_NetFlow As String
    Friend MySQL_Pass_NetFlow As String
    Friend MySQL_SSL_NetFlow As Boolean
    Friend MySQLSrv_NetFlow_ConnectionArray As List(Of String)
    Friend MySQLSrv_NetFlow_PrevGoodIPind As Integer

    Private _MySQLSrv_RADIUS As String
    Friend _UseFreeRADIUS As Boolean

    Friend MySQL_Port_RADIUS As Integer
    Friend MySQL_DB_Name_RADIUS As String
    Friend MySQL_Login_RADIUS As String
    Friend MySQL_Pass_RADIUS As String
    Friend MySQLSrv_RADIUS_ConnectionArray As List(Of String)
    Friend MySQLSrv_RADIUS_PrevGoodIPind As Integer

    Friend freeRADIUS_Stack_Commands As New List(Of SQL_Delayed_RequestsInfo)
    Friend freeRADIUS_AlwaysPPP As Boolean

    Friend ClientEmail As String
    Friend ClientName As String
    Friend AlertAboutSimpleQueues As Boolean
    Friend LimitsByGroup As Boolean

    Friend CacheData As Boolean
    Friend HidePasswords As Boolean
    Private _RefreshTime As Long
    Friend _WriteLogs As Boolean
    Friend MaxLogFileSize As Integer = 10
    Friend HideStart As Boolean
    Friend LogSuffix As String
    Friend DNSResolve As Boolean
    Friend LansList As List(Of LanListInfo)
    ''' <summary>
    ''' List(Of T) does no locking of its own. If LogStack, ErrorsStack, SMS_Stack, ActionStack,
    ''' TriggerStack or any other list here is changed on one thread while another reads or removes,
    ''' callers must synchronize. Otherwise enumeration throws InvalidOperationException or entries
    ''' can be lost.
    ''' </summary>
    Friend LogStack As List(Of String)
    Friend TrippleTrafLayout As Boolean
    Friend ServiceMode As Boolean
    Friend Language As String
    Friend PrevSMSCheckTime As Date
    Friend PrevReadPPPActiveUsers As Date
    Friend PrevReadLanActiveUsers As Date
    Friend PrevTIsync As Date
    ''' <summary>
    ''' Private, while Initialized2 on the next line is Friend. Only code inside Settings can change
    ''' _Initialized, but any code in the assembly can set Initialized2. Both start False, and
    ''' nothing here ties one to the other.
    ''' </summary>
    Private _Initialized As Boolean
    Friend Initialized2 As Boolean
    Friend CheckUpdates As Boolean
    Friend LastDialInClient As Integer
    Friend PrevSetLimit As Date
    ''' <summary>
    ''' Two separate lists with the same element type, each Nothing until created. An item in one is
    ''' not visible through the other unless it is added there too.
    ''' </summary>
    Friend HostIPCache As List(Of HostToResolve)
    Friend HostIPCache2 As List(Of HostToResolve)
    ''' <summary>
    ''' Each entry is a whole String array, and the list stores the array reference. Changing an
    ''' array after it was added changes that entry too. Two entries added from the same array share
    ''' it.
    ''' </summary>
    Friend HostsTrouble As List(Of System.String())
    Friend LastRefStates As Date
    Friend LastRefInterfaces As Date
    Friend LastRefHostIPs As Date
    Friend ShowOutTraffic As Boolean
    Friend ShowInformer As Boolean
    ''' <summary>
    ''' The only Double field in this class, starting at 0.0. Double carries a 53-bit significand,
    ''' far more than the Single fields, yet it still stores 0.1 inexactly.
    ''' </summary>
    Friend AlphaInformer As Double
    Friend SpeedInCap As Boolean
    Friend LastRefTraf As Date
    Friend SaveSpeeds As Boolean
    Friend CleanSpeedDBInterval As Integer
    Friend LastCleanTrafficDay As Date
    Friend LastUsersBackup As Date
    ''' <summary>
    ''' Five Date fields, each starting at Date.MinValue and assigned on its own, so one being set
    ''' tells nothing about the others.
    ''' </summary>
    Friend LastEmailBackupTimeGeneral As Date
    Friend LastEmailBackupTime0 As Date
    Friend LastEmailBackupTime As Date
    Friend LastEmailBackupTime2 As Date
    Friend LastEmailBackupTime3 As Date
    Friend AutoPrintReceipt As Boolean
    Friend DoubleReceipt As Boolean
    Friend TicketsToEmail As Boolean

    Friend AutoSMSToMaster As Boolean
    Friend AutoEmailToMaster As Boolean
    Friend LastRefFlowTablesTime As Date
    Friend FlowTables As List(Of String)
    Friend SMS_ToArchive As Boolean
    Friend DB_UnknownColumError As Boolean
    Friend DB_UnknownColumErrorShown As Boolean
    Friend LicenseChehecked As Boolean
    Friend UseChannelOfSlippedUsers As Boolean
    ''' <summary>
    ''' Long, so moving the value into an Integer parameter or variable needs a narrowing
    ''' conversion. Under Option Strict Off that conversion is implicit, and a value above
    ''' 2147483647 throws OverflowException when the conversion runs instead of failing to compile.
    ''' </summary>
    Friend SleepGane As Long
    Friend EnableUseServices As Boolean
    Friend AutoLogonIfIPMatch As Boolean
    Friend SingleIPLogon As Boolean
    Friend AllowAutoCredit As Boolean
    Friend PortalName As String
    Friend WEB_FTP As Boolean
    Friend WEB_FTP_Login As String
    Friend WEB_FTP_Pass As String
    Friend WEB_FTP_PassiveMode As Boolean
    Friend Backup_FTP As Boolean
    Friend Backup_FTP_Login As String
    Friend Backup_FTP_Pass As String
    Friend Backup_FTP_Path As String
    Friend Backup_FTP_PassiveMode As Boolean
    Friend CurrencyName As String
    Friend DaysToMoney As Boolean
    Friend EnablePayCards As Boolean
    Friend EnablePayCreditCards As Boolean
    Friend CardsConfig As New CardsInfo
    Friend DenyList As List(Of DenyListInfo)
    Friend BadHosts As List(Of BadHostsInfo)
    Friend TIConnectionInfo As TIConnect
    ''' <summary>
    ''' String array with no initial bounds. It is Nothing until assigned, and each element is
    ''' Nothing until set.
    ''' </summary>
    Friend AgentResources() As String
    ''' <summary>
    ''' DSN, DSN_Login and DSN_Pass have no As clause, so all three are Object, not String. Storing
    ''' a String works, but reading one back into a String variable goes through a runtime
    ''' conversion. A value that cannot convert fails there rather than at compile time.
    ''' </summary>
    Friend DSN
    Friend DSN_Login
    Friend DSN_Pass
    Friend DBsyncTime As Integer = 10
    Friend NoMoneyToWEB As Boolean
    ''' <summary>
    ''' Server_IP and WEB_CapIP2 are Strings, so any text can be stored and nothing checks its form
    ''' on assignment. IPAddress.Parse throws FormatException on text that is not an address, while
    ''' IPAddress.TryParse returns False for it.
    ''' </summary>
    Friend Server_IP As String
    Friend WEB_CapPort As Integer
    Friend NoMoneyToWEB2 As Boolean
    Friend WEB_CapIP2 As String
    Friend WEB_CapPort2 As Integer
    Friend WEBFolder As String
    Friend CashiersList As List(Of CashierInfo)
    Friend WEBDebug As Boolean
    Friend WEB_Pass_Restore As Boolean
    Friend WEB_Pass_Restore_Email As Boolean
    Friend UserCanChangePassword As Boolean
    Friend SaveChangeOnOfflineStatus As Boolean
    Friend SaveTrafOfDay As Boolean
    Friend FastDB As Boolean
    Friend UseWinRar As Boolean
    Friend BackupToEmail As Boolean
    Friend BackupToFolder As Boolean
    Friend BackupFolderPath As String
    Friend UserCanChangeTarif As Boolean
    Friend AutoWEBUpdate As Boolean
    ''' <summary>
    ''' Lists of Strings, while the _LinkedGUIDs lists and DefMasterGUID hold Long. A value moving
    ''' from one kind to the other must be converted, and text that is not a whole number makes CLng
    ''' throw InvalidCastException.
    ''' </summary>
    Friend MoneyGUIDs As List(Of String)
    Friend ActionsGUIDs As List(Of String)
    Friend MyFileDate As Date
    Friend LastSendMoneyOfDay As Date
    ''' <summary>
    ''' MoneyColumns, TicketColumns and Columns near the top are three separate lists of ColumnInfo,
    ''' each Nothing until created. Filling or reordering one leaves the other two as they were.
    ''' </summary>
    Friend MoneyColumns As List(Of ColumnInfo)
    Friend TicketColumns As List(Of ColumnInfo)


End Class
End Namespace
