Namespace ZentaLia
' The console's own pieces of the settings model that 003 links in (Settings) and of 003's
' message dialog (ScriptMSG): the values and types only the console reads from the server.
Partial Class Settings
    ' State the server reports, and the console's own bookkeeping
    Friend CAN_DEMO As Boolean
    Friend UNLOCK_ZAJZEV As Boolean
    Friend IsWin As Boolean
    Friend ServerTime As Date
    Friend ServerTimeHoursDiff As Integer
    Friend LastSentErrors As New List(Of String)
    Friend SQL_Delayed_Requests As New List(Of SQL_Delayed_RequestsInfo)
    Friend SortedUsersGUIDs As Boolean
    Friend NeedREcalculateMoneyAccUsers As Boolean
    Friend ShortAddressClearFree As Boolean
    Friend ShortAddressType As Boolean

    ' Lists the server sends (cashier groups, router types, queues the billing leaves alone, report columns)
    Friend CashierGroups As New List(Of CashierGroupInfo)
    Friend RouterTypes As New List(Of RouterTypeInfo)
    Friend NoBillSimpleQueue As New List(Of String)
    Friend ShowTrafficParams As New List(Of ShowTrafficInfo)
    Friend Reports_AccessAllowColumns As New List(Of ColumnInfo)
    Friend Reports_AccessDenyColumns As New List(Of ColumnInfo)
    Friend Reports_OnlineColumns As New List(Of ColumnInfo)

    ' Billing, payment and router polling parameters
    Friend NO_SYNC_BALLANCE As Boolean
    Friend NO_SYNC_FEE_DATE As Boolean
    Friend FixMoneyGap As Boolean
    Friend ChangePortPayName As Boolean
    Friend PortPayName As String = ""
    Friend UseDefaultPayment As Boolean
    Friend DefaultPaymentID As Integer
    Friend ActivityThreshold2 As Double
    Friend ActivityThreshold3 As Double

    ' Logs, mail and backups
    Friend WriteLogs2 As Boolean
    Friend MailUseNTLM As Boolean
    Friend UseMikroTikBackup As Boolean

    ' Clients: offer, passports, web cabinet language, tickets
    Friend NoPayWithoutOferta As Boolean
    Friend BlockWithoutTariff As Boolean
    Friend UseAutoRecheckPassports As Boolean
    Friend BlockAccessIfOldPassport As Boolean
    Friend AutoRecheckPassportsStr As String = ""
    Friend WhenPayStartFriendlyAccess As Boolean
    Friend SVC_Language As String = ""
    Friend AutoTicketFromError As Boolean

    ' Clients created from an e-mail or an SMS
    Friend Email_Registr_AllLanguagesOneText As Boolean
    Friend Email_Registr_NeedHomeAddress As Boolean
    Friend Email_Registr_NeedInstallationAddress As Boolean
    Friend Email_Registr_NeedPassportPhoto As Boolean
    Friend Email_Registr_NeedPostAddress As Boolean
    Friend Email_Registr_TariffInURL As Boolean
    Friend SMS_Registr_AllLanguagesOneText As Boolean
    Friend SMS_Registr_NeedHomeAddress As Boolean
    Friend SMS_Registr_NeedInstallationAddress As Boolean
    Friend SMS_Registr_NeedPassportPhoto As Boolean
    Friend SMS_Registr_NeedPostAddress As Boolean
    Friend SMS_Registr_TariffInURL As Boolean

    ' Messages
    Friend TelegramOnlyFromPhone As Boolean
    Friend EmailFirstElseSMS As Boolean

    ' Fiscal devices
    Friend UseGreeceGovFiscalize As Boolean
    Friend UseKITterminalFA As Boolean
    Friend UseModulKassa As Boolean

    ' Online payment systems
    Friend AlifBankAllowedIP As New List(Of String)
    Friend AlifBankSecret As String = ""
    Friend OnlinePayComm_AlifBank As Single
    Friend UseAlifBank As Boolean
    Friend UseAlifBankIPFilter As Boolean
    Friend CryptoCloudTitle As String = ""
    Friend CryptoCloud_AllowedIP As New List(Of String)
    Friend CryptoCloud_LinkedGUIDs As New List(Of Long)
    Friend CryptoCloud_MinPlat As Single
    Friend OnlinePayComm_CryptoCloud As Single
    Friend UseCryptoCloud As Boolean
    Friend UseCryptoCloudIPFilter As Boolean
    Friend UseCryptoCloudStdTitle As Boolean
    Friend DCbankAllowedIP As New List(Of String)
    Friend DCbankSecret As String = ""
    Friend OnlinePayComm_DCbank As Single
    Friend UseDCbank As Boolean
    Friend UseDCbankIPFilter As Boolean
    Friend DonateStreamAllowedIP As New List(Of String)
    Friend DonateStreamCode As String = ""
    Friend OnlinePayComm_DonateStream As Single
    Friend UseDonateStream As Boolean
    Friend UseDonateStreamIPFilter As Boolean
    Friend EskhataBankAllowedIP As New List(Of String)
    Friend EskhataBankSecret As String = ""
    Friend OnlinePayComm_EskhataBank As Single
    Friend UseEskhataBank As Boolean
    Friend UseEskhataBankIPFilter As Boolean
    Friend HaznaAllowedIP As New List(Of String)
    Friend HaznaLogin As String = ""
    Friend HaznaPassword As String = ""
    Friend OnlinePayComm_Hazna As Single
    Friend UseHazna As Boolean
    Friend UseHaznaIPFilter As Boolean
    Friend OSMP_SBRF_BIK As String = ""
    Friend OSMP_SBRF_Bank As String = ""
    Friend OSMP_SBRF_Company As String = ""
    Friend OSMP_SBRF_INN As String = ""
    Friend OSMP_SBRF_KPP As String = ""
    Friend OSMP_SBRF_KS As String = ""
    Friend OSMP_SBRF_LS As String = ""
    Friend OSMP_SBRF_LinkedGUIDs As New List(Of Long)
    Friend OSMP_SBRF_MinPlat As Single
    Friend OSMP_SBRF_Title As String = ""
    Friend OSMP_SBRF_UseQR As Boolean
    Friend UseOSMP_SBRF_StdTitle As Boolean
    Friend OnlinePayComm_Ozon As Single
    Friend OzonAllowedIP As New List(Of String)
    Friend OzonTitle As String = ""
    Friend Ozon_LinkedGUIDs As New List(Of Long)
    Friend Ozon_MinPlat As Single
    Friend UseOzon As Boolean
    Friend UseOzonIPFilter As Boolean
    Friend UseOzonStdTitle As Boolean
    Friend OnlinePayComm_PayvandBank As Single
    Friend PayvandBankAllowedIP As New List(Of String)
    Friend PayvandBankSecret As String = ""
    Friend UsePayvandBank As Boolean
    Friend UsePayvandBankIPFilter As Boolean
    Friend ROBOKASSA_MinPlat As Single
    Friend OnlinePayComm_SelfWork As Single
    Friend SelfWorkAllowedIP As New List(Of String)
    Friend SelfWorkTitle As String = ""
    Friend SelfWork_LinkedGUIDs As New List(Of Long)
    Friend SelfWork_MinPlat As Single
    Friend UseSelfWork As Boolean
    Friend UseSelfWorkIPFilter As Boolean
    Friend UseSelfWorkStdTitle As Boolean
    Friend OnlinePayComm_UZpaynet As Single
    Friend UZpaynetAllowedIP As New List(Of String)
    Friend UZpaynetLogin As String = ""
    Friend UZpaynetPassword As String = ""
    Friend UZpaynetServiceID As String = ""
    Friend UseUZpaynet As Boolean
    Friend UseUZpaynetIPFilter As Boolean
    Friend OnlinePayComm_Uzum As Single
    Friend UseUzum As Boolean
    Friend UseUzumIPFilter As Boolean
    Friend UzumAllowedIP As New List(Of String)
    Friend UzumLogin As String = ""
    Friend UzumPassword As String = ""
    Friend UzumServiceID As Long
    Friend Microimpuls_SecretCode As String = ""

    ' TV services
    Friend IPTVmedia_API_URL As String = ""
    Friend IPTVmedia_By_Client As Boolean
    Friend IPTVmedia_DevsPerAcc As Integer
    Friend IPTVmedia_Login As String = ""
    Friend IPTVmedia_Logs As Boolean
    Friend IPTVmedia_NeedFIO As Boolean
    Friend IPTVmedia_Password As String = ""
    Friend IPTVmedia_SyncUserPass As Boolean
    Friend UseIPTVmedia As Boolean
    Friend Microimpuls_Base As New List(Of TrinitYBaseInfo)
    Friend Microimpuls_By_Client As Boolean
    Friend Microimpuls_Logs As Boolean
    Friend Microimpuls_NeedFIO As Boolean
    Friend Microimpuls_URL As String = ""
    Friend UseMicroimpuls As Boolean
    Friend MooviAllowedIP As New List(Of String)
    Friend Moovi_Base As New List(Of TrinitYBaseInfo)
    Friend Moovi_By_Client As Boolean
    Friend Moovi_Login As String = ""
    Friend Moovi_Logs As Boolean
    Friend Moovi_NeedFIO As Boolean
    Friend Moovi_Password As String = ""
    Friend UseMoovi As Boolean
    Friend UseMooviIPFilter As Boolean
    Friend Sweet_Autostop As Boolean
    Friend Sweet_AutostopAfter As Integer
    Friend TV24h_URL As String = ""
    Friend h24_Logs As Boolean
    Friend Trinity_Autostop As Boolean
    Friend Trinity_AutostopAfter As Integer
    Friend TvimeBase As New List(Of TrinitYBaseInfo)
    Friend TvimeSTBidFrom As Integer
    Friend TvimeTestAcc As String = ""
    Friend TvimeToken As String = ""
    Friend Tvime_By_Client As Boolean
    Friend Tvime_Logs As Boolean
    Friend Tvime_NeedFIO As Boolean
    Friend UseTvime As Boolean
    Friend Wink_Token As String = ""

    ' The cashier's own layout and view settings (SET_PARAMS2, the fields in the order they arrive)
    Friend UsersListProperties As New UsersListPropertiesInfo
    Friend ColSort As Integer
    Friend DirectionSort As Integer
    Friend MainWindowSize As Size
    Friend LastCheckUpdates As Date
    Friend GroupLinstTrafficParams As New TrafficViewInfo
    Friend ShowDayBonusTraffic As Boolean
    Friend ShowMonthBonusTraffic As Boolean
    Friend ShowOutBonusTraffic As Boolean
    Friend TrafBonusSortColumn As Integer
    Friend TrafBonusSortDirection As Boolean
    Friend MultiSearchFilter As Boolean
    Friend ConnectionLogDate1 As Date
    Friend ConnectionLogDate2 As Date
    Friend CashiersAuthLogDate1 As Date
    Friend CashiersAuthLogDate2 As Date
    Friend GRP_Form_Widht As Integer
    Friend GRP_Form_Height As Integer
    Friend UseExpertSpeedMode As Boolean
    Friend FasttrackAlertShown As Boolean
    Friend TicketBaseColumnsParams As String = ""
    Friend MoneyBaseColumnsParams As String = ""
    Friend DayToMoneyPriority As Boolean
    Friend LegalFilter As Boolean
    Friend CustomFieldsFilter As Boolean
    Friend ShortAddress As Boolean
    Friend SkladMainFullSize As Boolean
    Friend SkladMainWidth As Integer
    Friend SkladMainHeight As Integer
    Friend NoShowFastTrackAlert As Boolean
    Friend StockFilterType As Integer
    Friend SpeedInKB As Boolean
    Friend LansLinstTrafficParams As New TrafficViewInfo
    Friend TicketAddressSize As Integer
    Friend ShowToolTip As Boolean
    Friend IPmashWidht As Integer
    Friend IPmashHeight As Integer
    Friend ExportTextEncoding As String = ""
    Friend ImportTextEncoding As String = ""
    Friend ExportDocumentType As Integer
    Friend ImportDocumentType As Integer
    Friend TrafficInMB As Boolean
    Friend NoUpdatesAlert As Boolean
    Friend UseActionHUB As Boolean
    Friend DefComments As New List(Of String)
    Friend StockFiledWidthAddUsers As Integer
    Friend StockFiledWidthPrihod As Integer
    Friend StockFiledWidthStockType As Integer
    Friend SkladMainListData As String = ""
    Friend KLADR_Question As Boolean
    Friend GroupsSortEnabled As Boolean
    Friend TariffsSortEnabled As Boolean
    Friend ServicesSortEnabled As Boolean
    Friend GroupsColSort As Integer
    Friend TarifsColSort As Integer
    Friend ServicesColSort As Integer
    Friend GroupsDirectionSort As Integer
    Friend TarifsDirectionSort As Integer
    Friend ServicesDirectionSort As Integer
    Friend TiksColSort As Integer
    Friend TiksDirectionSort As Integer
    Friend HideNoUseStockItems As Boolean
    Friend UserDaysStatDefDataRange1_1 As Date
    Friend UserDaysStatDefDataRange1_2 As Date
    Friend UnknownnMoneyStatDefDataRange1 As Date
    Friend UnknownnMoneyStatDefDataRange2 As Date
    Friend UnknownMoneySizeW As Integer
    Friend UnknownMoneySizeH As Integer
    Friend CashiersWindowWidth As Integer
    Friend CashiersWindowHeight As Integer
    Friend CashiersWindowFullScreen As Boolean
    Friend RoutersWindowWidth As Integer
    Friend RoutersWindowHeight As Integer
    Friend RoutersWindowFullScreen As Boolean
    Friend LogsWindowWidth As Integer
    Friend LogsWindowHeight As Integer
    Friend LogsWindowFullScreen As Boolean
    Friend PluginsWindowWidth As Integer
    Friend PluginsWindowHeight As Integer
    Friend PluginsWindowFullScreen As Boolean
    Friend BonusesWindowWidth As Integer
    Friend BonusesWindowHeight As Integer
    Friend BonusesWindowFullScreen As Boolean
    Friend DiscountsWindowWidth As Integer
    Friend DiscountsWindowHeight As Integer
    Friend DiscountsWindowFullScreen As Boolean
    Friend ShowAdditionalFields As Boolean
    Friend ExitByCloseButton As Boolean
    Friend SortAtMenuForm As Boolean
    Friend CreateCardDstTariff As Long
    Friend CreateCardDstGroup As Long
    Friend CreateCardCount As Integer
    Friend CreateCardPaySize As Single
    Friend CreateCardPayType As Integer
    Friend FieldsColSort As Integer
    Friend FieldsDirectionSort As Integer
    Friend ColumnsToExportStock As String = ""
    Friend ColumnsToImportStock As String = ""
    Friend LastStockTypeToExport As Long
    Friend LastStockTypeToImport As Long
    Friend ImportDataSerarationCharStock As String = ""
    Friend ExportDataSerarationCharStock As String = ""
    Friend ExportTextEncodingStock As String = ""
    Friend ImportTextEncodingStock As String = ""
    Friend ExportDocumentTypeStock As Integer
    Friend ImportDocumentTypeStock As Integer
    Friend Reports_AccessAllowColumns_Params As String = ""
    Friend Reports_AccessDenyColumns_Params As String = ""
    Friend Reports_OnlineColumns_Params As String = ""
    Friend FieldsSortEnabled As Boolean
    Friend CashiersColSort As Integer
    Friend CashiersDirectionSort As Integer
    Friend LastPrinterName As String = ""
    Friend LastFiscalize As Boolean
    Friend FormatMoney As Boolean
    Friend MastersColSort As Integer
    Friend MastersDirectionSort As Integer
    Friend ImportTextStartRow As Integer
    Friend AutoResizeSerachBox As Boolean
    Friend ImportToponymsEncoding As String = ""
    Friend ImportToponymSerarationChar As String = ""
    Friend RouterTypesWindowWidth As Integer
    Friend RouterTypesWindowHeight As Integer
    Friend RouterTypesWindowFullScreen As Boolean
    Friend RouterTypesColSort As Integer
    Friend RouterTypesDirectionSort As Integer
    Friend CashierGroupsColSort As Integer
    Friend CashierGroupsDirectionSort As Integer
    Friend CashierGroupsWindowWidth As Integer
    Friend CashierGroupsWindowHeight As Integer
    Friend CashierGroupsWindowFullScreen As Boolean
    Friend OnlyCanonicalIPrange As Boolean
    Friend ScheduledPayingSizeW As Integer
    Friend ScheduledPayingSizeH As Integer
    Friend ShowChatAIalerts As Boolean
    Friend ChatAISizeW As Integer
    Friend ChatAISizeH As Integer
    Friend ChatAIpanelV As Integer
    Friend ChatAIpanelH As Integer
    Friend UseEmail3 As Boolean
    Friend AutoHideAIalerts As Boolean
    Friend OpenChatImagesInExternalBrowser As Boolean
    Friend MainWindowFont As String = ""
    Friend UseEmail4 As Boolean
    Friend TelnetsColSort As Integer
    Friend TelnetsDirectionSort As Integer
    Friend ConnectionReportSizeW As Integer
    Friend ConnectionReportSizeH As Integer
    Friend LastConnectionReportSize As Integer

    ''' <summary>
    ''' The tariff cost types of the promised-payment check: the types below percent (every
    ''' TarifInfo.TariffPaymentType of this version) count promises by calendar month.
    ''' </summary>
    Friend Class Tarif
        Friend Enum PayInfoType
            percent = TarifInfo.TariffPaymentType.Everymonth + 1
        End Enum
    End Class

    ''' <summary>
    ''' Which traffic columns a list shows (the groups' and the LANs' lists).
    ''' </summary>
    Friend Class TrafficViewInfo
        Friend ShowDayTraffic As Boolean
        Friend ShowMonthTraffic As Boolean
        Friend ShowAllTraffic As Boolean
        Friend ShowOutTraffic As Boolean
    End Class

    ''' <summary>
    ''' How one traffic field is shown (MyParams.ShowTrafficParams).
    ''' </summary>
    Friend Class ShowTrafficInfo
        Friend Number As Long
        Friend Show As Boolean
        Friend TariffView As Boolean
        Friend ShowInstantTraff As Boolean
        Friend TraffViewCode As Integer
        Friend ShowInReports As Boolean
        Friend ShowInGroupStat As Boolean
        Public Sub New(Number_ As Long, Show_ As Boolean, TariffView_ As Boolean, ShowInstantTraff_ As Boolean, TraffViewCode_ As Integer, ShowInReports_ As Boolean, ShowInGroupStat_ As Boolean)
            Number = Number_
            Show = Show_
            TariffView = TariffView_
            ShowInstantTraff = ShowInstantTraff_
            TraffViewCode = TraffViewCode_
            ShowInReports = ShowInReports_
            ShowInGroupStat = ShowInGroupStat_
        End Sub
    End Class

    ''' <summary>
    ''' Which clients the main list shows, and its style.
    ''' </summary>
    Friend Class UsersListPropertiesInfo
        Friend HideReserved As Boolean
        Friend ShowArchived As Boolean
        Friend ShowUnactived As Boolean
        Friend ShowStoped As Boolean
        Friend ShowUnautorized As Boolean
        Friend ShowWhoInDelayedPay As Boolean
        Friend ShowWhoIsTurbo As Boolean
        Friend UsersListStyle As Integer
    End Class

    ''' <summary>
    ''' A group of cashiers (MyParams.CashierGroups): the permissions, access hours and objects
    ''' its cashiers share.
    ''' </summary>
    Friend Class CashierGroupInfo
        Friend GUID As Long = 0
        Friend Name As String = ""
        Friend Comment As String = ""
        Friend CashierPermissions As Object = ""
        Friend Access(6, 23) As Boolean
        Friend AvailableFrom As String = ""
        Friend CashierGroups As New List(Of String)
        Friend HideObjects As New List(Of ULong)
        Friend LinkedObjects As New List(Of Long)
        Friend LinkedTarifsFromGroups As New List(Of Long)
        Friend UseAPI_Engine As Boolean = False
        Friend UseMikroREMOTE As Boolean = True
        Friend UsePHP_API As Boolean = False
    End Class

    ''' <summary>
    ''' A router type the server knows (the connection's ConnectionTypeObj).
    ''' </summary>
    Friend Class RouterTypeInfo
        Friend GUID As Long = 0
        Friend Name As String = ""
        Friend Icon As Image
    End Class

    ''' <summary>
    ''' A chat with a client and its messages, by message ID.
    ''' </summary>
    Friend Class ChatInfo
        Friend Messages As New Dictionary(Of Long, MessageInfo)
        Friend Class MessageInfo
        End Class
    End Class

    ''' <summary>
    ''' A payment that no client could be found for.
    ''' </summary>
    Friend Class UnknownMoney_DB
    End Class

    Partial Friend Class Connection
        ''' <summary>
        ''' The RouterOS version the server read from the router.
        ''' </summary>
        Friend Class VerInfo
            Friend Ver_INT As Integer = 0
            Friend VerSTR As String = ""
            Public Sub New(Ver_INT_ As Integer, VerSTR_ As String)
                Ver_INT = Ver_INT_
                VerSTR = VerSTR_
            End Sub
        End Class
        Friend Enum RadiusDisconnectInfo As Integer
            Def = 0
        End Enum

        ' The router's state as the server reports it (MIKROTIKS_STATES)
        Friend LastConnectState As Boolean
        Friend ErrText As String = ""
        Friend Ver As VerInfo
        Friend ActionProz As Integer
        Friend ActionProz2 As Integer
        Friend RedAlert As Boolean
        Friend CycleInterval As Single
        Friend ServerIPList As New List(Of String)

        ' The router's settings
        Friend ConnectionType As Long = 0
        Friend SpeedLimitsAtDHCP As Boolean = False
        Friend NetFlow10Mode As Boolean = False
        Friend CleanStatTime As Integer = 3
        Friend ProcessQueueTypes As Boolean = True
        Friend UseFreeRADIUS As Boolean = False
        Friend RADIUS_Port As Long = 0
        Friend RADIUS_Secret As String = ""
        Friend NAS_Addr_For_RADIUS As String = ""
        Friend ReadOnlineFromRADIUS As Boolean = False
        Friend RadiusDisconnectOption As RadiusDisconnectInfo = RadiusDisconnectInfo.Def

        Public Sub New(IP_ As String, Port_ As Integer, Login_ As String, Pass_ As String, LinkedTarifs_ As List(Of Long), Enabled_ As Boolean, UseSimpleQueues_ As Boolean, SimpleQueuesWithOnlyConnectedUsers_ As Boolean, ProcessPPP_ As Boolean, NoSendOthersLimitsDown_ As Boolean, CreateNATrules_ As Boolean, UseFirewall_ As Boolean, ReadIPFromDHCP_ As Boolean, ReadARPFromList_ As Boolean, OtherNAT_ As Boolean, GUID_ As String, Comment_ As String, FlowPort_ As Integer, _Address_Lists_CreateFor_Tarifs As Boolean, _Address_Lists_CreateFor_Groups As Boolean, _Address_Lists_CreateFor_Services As Boolean, _Address_Lists_CreateFor_Turbo As Boolean, _Address_Lists_CreateFor_DelayedFee As Boolean, _Address_Lists_CreateFor_OFFClients As Boolean, _UseQueueTree As Boolean, _Address_Lists_CreateFor_Tarifs_OFF As Boolean, _Address_Lists_CreateFor_Tarifs_Credit As Boolean, _ProcessPPP2 As Boolean, OtherMangle_ As Boolean, CreatePPPserv_ As Boolean, PoolsInMikroTik_ As Boolean, ProcessRoutes_ As Boolean, ProcessMangle_ As Boolean, OtherFirewall_ As Boolean, InterfaceBallance_ As List(Of InterfaceBallanceInfo), RemoveArchivePPP_ As Boolean, HotSpotIP_ As String, ProcessUserManager_ As Boolean, ProcessQueueTypes_ As Boolean)
            Me.New(IP_, Port_, Login_, Pass_, LinkedTarifs_, Enabled_, UseSimpleQueues_, SimpleQueuesWithOnlyConnectedUsers_, ProcessPPP_, NoSendOthersLimitsDown_, CreateNATrules_, UseFirewall_, ReadIPFromDHCP_, ReadARPFromList_, OtherNAT_, GUID_, Comment_, FlowPort_, _Address_Lists_CreateFor_Tarifs, _Address_Lists_CreateFor_Groups, _Address_Lists_CreateFor_Services, _Address_Lists_CreateFor_Turbo, _Address_Lists_CreateFor_DelayedFee, _Address_Lists_CreateFor_OFFClients, _UseQueueTree, _Address_Lists_CreateFor_Tarifs_OFF, _Address_Lists_CreateFor_Tarifs_Credit, _ProcessPPP2, OtherMangle_, CreatePPPserv_, PoolsInMikroTik_, ProcessRoutes_, ProcessMangle_, OtherFirewall_, InterfaceBallance_, RemoveArchivePPP_, HotSpotIP_, ProcessUserManager_)
            ProcessQueueTypes = ProcessQueueTypes_
        End Sub

        ''' <summary>
        ''' The router type of ConnectionType, or Nothing when the server knows no such type.
        ''' </summary>
        Friend ReadOnly Property ConnectionTypeObj As RouterTypeInfo
            Get
                Return FindIndexCore.FindRouterTypeIndexFromGUID(ConnectionType)
            End Get
        End Property
    End Class

    Partial Friend Class TarifInfo
        Friend NameLNG As New Dictionary(Of String, String)
        Friend TarifDescrLNG As New Dictionary(Of String, String)
        Friend AllLanguagesOneText As Boolean = True
        Friend UseBlockDelay As Boolean = False
        Friend BlockDelaySize As Single = 15
        Friend UseCustomGateway As Boolean = False
        Friend CustomGateway As String = ""
        Friend UseAutoNextTariff As Boolean = False
        Friend NextTariff As Long = 0
        Friend NextTariffAfter As Integer = 0
        Friend OnlyFullPayments As Boolean = False
    End Class

    Partial Friend Class GroupInfo
        ' The group's counters, kept when the server sends the groups again
        Friend UsersCount As Integer = 0
        Friend CurRx As ULong = 0
        Friend CurTx As ULong = 0
        Friend CurDayTraffic As ULong = 0
        Friend CurDayTrafficOut As ULong = 0
        Friend CurMonthTraffic As ULong = 0
        Friend CurMonthTrafficOut As ULong = 0
        Friend CurAllTraffic As ULong = 0
        Friend CurAllTrafficOut As ULong = 0
    End Class

    Partial Friend Class CashierInfo
        ''' <summary>
        ''' The cashier group the cashier belongs to (0: none).
        ''' </summary>
        Friend ParentCashierGroupGUID As Long = 0
        Friend ReadOnly Property ParentCashierGroup As CashierGroupInfo
            Get
                Return FindIndexCore.FindCashierGroupIndexFromGUID(ParentCashierGroupGUID)
            End Get
        End Property

        ' The cashier's own values, which a cashier group's editor copies: in this model they
        ' are the cashier's fields themselves.
        Friend Property _Access As Boolean(,)
            Get
                Return Access
            End Get
            Set(value As Boolean(,))
                Access = value
            End Set
        End Property
        Friend Property _HideObjects_ As List(Of ULong)
            Get
                Return HideObjects
            End Get
            Set(value As List(Of ULong))
                HideObjects = value
            End Set
        End Property
        Friend Property _LinkedObjects As List(Of Long)
            Get
                Return LinkedObjects
            End Get
            Set(value As List(Of Long))
                LinkedObjects = value
            End Set
        End Property
        Friend Property _LinkedTarifsFromGroups As List(Of Long)
            Get
                Return LinkedTarifsFromGroups
            End Get
            Set(value As List(Of Long))
                LinkedTarifsFromGroups = value
            End Set
        End Property
        Friend Property _UseAPI_Engine As Boolean
            Get
                Return UseAPI_Engine
            End Get
            Set(value As Boolean)
                UseAPI_Engine = value
            End Set
        End Property
        Friend Property _UseMikroREMOTE As Boolean
            Get
                Return UseMikroREMOTE
            End Get
            Set(value As Boolean)
                UseMikroREMOTE = value
            End Set
        End Property
        Friend Property _UsePHP_API As Boolean
            Get
                Return UsePHP_API
            End Get
            Set(value As Boolean)
                UsePHP_API = value
            End Set
        End Property
    End Class

    Partial Class SMSInformerInfo
        ' The gateway each message goes out through
        Friend TextCashMessageGateway As Integer
        Friend AddCashTextMessageGateway As Integer
        Friend ToArchiveTextMessageGateway As Integer
        Friend FromArchiveTextMessageGateway As Integer
        Friend DelayedFeeSMSTextMessageGateway As Integer
        Friend DelayedFeeEndSMSTextMessageGateway As Integer
        Friend ChangeTelTextMessageGateway As Integer
        Friend RestorePassSMSTextMessageGateway As Integer
        Friend CreateClientSMSTextMessageGateway As Integer
        Friend StopClientSMSTextMessageGateway As Integer
        Friend StartClientSMSTextMessageGateway As Integer
        Friend NoSMSifPWA As Boolean = False
        ' The web templates of the second texts, one per language
        Friend SMSInformerTextCash3_2() As Integer = {-1, -1, -1, -1, -1, -1, -1}
        Friend SMSInformerAddCashText3_2() As Integer = {-1, -1, -1, -1, -1, -1, -1}
        Friend DelayedFeeSMSText3_2() As Integer = {-1, -1, -1, -1, -1, -1, -1}
        Friend DelayedFeeEndSMSText3_2() As Integer = {-1, -1, -1, -1, -1, -1, -1}
        Friend StartClientSMSText3_2() As Integer = {-1, -1, -1, -1, -1, -1, -1}
        Friend StopClientSMSText3_2() As Integer = {-1, -1, -1, -1, -1, -1, -1}
        Friend SMS_ToArchiveText3_2() As Integer = {-1, -1, -1, -1, -1, -1, -1}
        Friend SMS_FromArchiveText3_2() As Integer = {-1, -1, -1, -1, -1, -1, -1}
    End Class

    Partial Class WEB_Template_Info
        ''' <summary>
        ''' The name the template's file is stored under (MyParams.Templates), as the template
        ''' lists show it and FindWEBTemplateByName looks it up; the template's own FileName when
        ''' no stored file has its DB_ID.
        ''' </summary>
        Friend ReadOnly Property CleanFileName As String
            Get
                Dim StoredFile = FindIndexCore.FindTemplateByID(DB_ID)
                Return If(IsNothing(StoredFile), FileName, StoredFile.FileName)
            End Get
        End Property
    End Class

    Partial Class IP_MAC_Info
        ''' <summary>
        ''' The MAC as it is stored, and in capitals for the search filters.
        ''' </summary>
        Friend ReadOnly Property MAC_ As String
            Get
                Return _MAC
            End Get
        End Property
        Friend ReadOnly Property MAC_UP As String
            Get
                Return _MAC.ToUpper
            End Get
        End Property
    End Class

    Partial Class ShortcutInfo
        Friend Enabled As Boolean = True
        Friend Icon As Image
    End Class

    Partial Class MoneyAccountInfo
        ''' <summary>
        ''' How many clients pay from the account.
        ''' </summary>
        Friend Clients As Integer = 0
    End Class

    Partial Class TicketsTypeInfo
        Public Sub New(ID_ As Long, Name_ As String, DaysToExpired_ As Integer, IsVisible_ As Boolean)
            Me.New(Name_, DaysToExpired_, IsVisible_)
            ID = ID_
        End Sub
        ''' <summary>
        ''' How many tickets of the type there are.
        ''' </summary>
        Friend Count As Integer = 0
    End Class

    Partial Class StockTypeInfo
        Friend Icon As Image
        Public Sub New(GUID_ As Long, Name_ As String, Comment_ As String, Countable_ As Boolean, MeasureName_ As String, Icon_ As Image, Fields_ As List(Of Fields))
            Me.New(GUID_, Name_, Comment_, Countable_, MeasureName_, Fields_)
            Icon = Icon_
        End Sub
    End Class

End Class

''' <summary>
''' A router of the server (Settings.MTikObjects). The console holds no router connections: the
''' settings model it shares with the server names this type, and the console makes one only to
''' write a router's record for the server (SaveLoadCore3.GetMikrotikXMLstring; its members are in
''' Core.ServerModel.vb).
''' </summary>
Partial Class MikroTikObjects
End Class

Partial Class ScriptMSG
    Friend Enum ReturnObjInfo
        NoReturn
    End Enum
    Friend ReturnType As ReturnObjInfo
    Friend Alert As Boolean
    Friend OkCancel As Boolean
    Friend ShowAfter As Integer = -1
End Class
End Namespace
