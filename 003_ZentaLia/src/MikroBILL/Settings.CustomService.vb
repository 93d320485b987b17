' Declares the option enums and small settings-holder classes nested in Settings, so other code
' can store choices as fixed integers and keep per-list, per-connection, SMS and custom-service
' settings together. Most enum members have explicit numbers, and the unnumbered ones take the
' previous value plus one. Most of the behaviour lives in two places. The LanListInfo constructor
' sorts a list by its name and parses address ranges for every list except the bad-hosts one.
' CustomServiceInfo routes Name, GUID and GetoutAfterPeriod through properties that derive or
' adjust the stored values.
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json

Namespace ZentaLia
Partial Class Settings

#Region "Enums"
    ''' <summary>
    ''' PostFee is 0, so an unset PayTimeInfo reads as PostFee; CustomServiceInfo sets PayTime to
    ''' PreFee explicitly for that reason.
    ''' </summary>
    Enum PayTimeInfo
        PreFee = 1
        PostFee = 0
    End Enum
    Enum DefWEBpageInfo
        DefaultPage = 0
        TariffsAndServices = 1
        Payments = 2
        Settings = 3
        Help = 4
        News = 5
        Custom = 6
    End Enum
    Friend Enum AccidentSpeedTypeInfo
        PercentOfTariff = 0
        Absolute = 1
        NoAccess = 2
    End Enum
    ''' <summary>
    ''' The numbers are explicit, so Full is the zero default and DevideFromMonth is 1.
    ''' </summary>
    Enum MonthDiscountTypeInfo
        Full = 0
        DevideFromMonth = 1
    End Enum
    ''' <summary>
    ''' Def is -1, outside the yes/no pair 0 and 1.
    ''' </summary>
    Friend Enum FiscalizeStateInfo
        Def = -1
        NoFiscalize = 0
        Fiscalize = 1
    End Enum
    ''' <summary>
    ''' Group through Shortcut number on from Tarif, giving 1 to 6. Other jumps to 99, so a new
    ''' member placed after Shortcut gets 7 and does not collide with Other.
    ''' </summary>
    Enum ScritStackObjectType
        Tarif = 0
        Group
        Service
        Turbo
        DelayedFee
        Trigger
        Shortcut
        Other = 99
    End Enum
    ''' <summary>
    ''' The members count from zero, so Edited is 0, NetIdent 1 and Removed 2.
    ''' </summary>
    Enum TriggerAction
        Edited = 0
        NetIdent
        Removed
    End Enum
    Enum ConfigPathTypeInfo
        Direct = 0
        FTP
        SFTP
    End Enum

    Friend Enum CallerIDlogType
        FromPPP = 0
        FromNetFlow
    End Enum

    ''' <summary>
    ''' HTTP is -1, below the certificate sources, which run from 0 to 3.
    ''' </summary>
    Enum HTTPS_CertTypeInfo As Integer
        HTTP = -1
        OpenSSL = 0
        WinACME = 1
        Manual = 2
        External = 3
    End Enum

    ''' <summary>
    ''' LoginEqContractAndPrefix has no explicit number and so becomes 3, one past LoginEqContract.
    ''' </summary>
    Enum LoginTypeInfo
        DefaultLogin = 0
        RandomLogin = 1
        LoginEqContract = 2
        LoginEqContractAndPrefix
    End Enum

    ''' <summary>
    ''' Every provider has an explicit number, and Unknown is -1. Inserting a member therefore
    ''' renumbers nothing, but a new entry must take an unused value.
    ''' </summary>
    Public Enum PaymentTypeID
        Unknown = -1
        LiqPay = 0
        Payeer = 1
        Compay = 2
        Onpay = 3
        QiwiBOX = 4
        PayPlug = 5
        YandexMoney = 6
        Krasplat = 7
        NonStop = 8
        Citypay = 9
        CitypaySU = 10
        EasypayUA = 11
        Easypay = 12
        TelCell = 13
        Privat24 = 14
        Mail = 15
        ROBOKASSA = 16
        SMS = 17
        Smotreshka = 18
        OSMP_QIWI = 19
        Tinkoff = 20
        HayPost = 21
        OSMP = 22
        EasypayAM = 23
        KASSservice = 24
        OmegaTV = 25
        TV24h = 26
        TrinitY = 27
        Yandex_Kassa = 28
        Sberbank = 29
        Kaspi = 30
        VivaWallet = 31
        Ckassa = 32
        GosbankSU = 33
        ProstoTV = 34
        Megogo = 35
        OSMP_Sberbank = 36
        Kassa24 = 37
        Prodamus = 38
        GlobalMoney = 39
        BusinessRU = 40
        Cashier = 41
        IPTVPORTAL = 42
        LugaPay = 43
        SweetTV = 44
        MobiDRAM = 45
        Click = 46
        iPay = 47
        Click2 = 48
        Sistema = 49
        InitPRO = 50
        PayMe = 51
        Zajzev = 52
        Wink = 53
        PayHUB = 54
        PayBerry = 55
        Gorod74 = 56
        Modulbank = 57 'ID100
        KITonline = 58 'ID101
        RNKB = 59 'ID103
        PSB = 60 'ID104
        Alphabank = 61 'ID105
        iDRAM = 62
        PayAnyWay = 63
        PayKeeper = 64
        ' The fiscal devices of the remote console's payment window (AddPayment's KIT terminal and
        ' Greek tax-service panels).
        KITterminalFA = 65
        GreeceGov = 66

        ''' <summary>
        ''' PaymentCard sits at 99, which leaves 67 to 98 free for further providers without
        ''' reaching it.
        ''' </summary>
        PaymentCard = 99
    End Enum
#End Region

#Region "Special Classes"
    Partial Friend Class LanListInfo
        Private _Name As String = ""
        Friend Depth As Integer = 0
        Friend _LanText As String = ""

        Friend CurDayTraffic As ULong = 0
        Friend CurMonthTraffic As ULong = 0
        Friend Traffic As ULong = 0

        Friend CurDayTrafficOut As ULong = 0
        Friend CurMonthTrafficOut As ULong = 0
        Friend TrafficOut As ULong = 0

        ''' <summary>
        ''' The assignment order matters: LanText is set before the range parsing below reads it
        ''' back. The traffic counters are copied last, unchanged.
        ''' </summary>
        Public Sub New(Name_ As String, LanText_ As String, UseTrafCost_ As Boolean, TrafCostCorrectionRx_ As Single, TrafCostCorrectionTx_ As Single, RxTrafCorrection_ As Single, TxTrafCorrection_ As Single, GUID_ As Long, _LinkedToTik As List(Of Long),
                       CurDayTraffic_ As ULong, CurMonthTraffic_ As ULong, Traffic_ As ULong, CurDayTrafficOut_ As ULong, CurMonthTrafficOut_ As ULong, TrafficOut_ As ULong)
            Name = Name_
            GUID = GUID_
            LanText = LanText_
            UseTrafCost = UseTrafCost_
            TrafCostCorrectionRx = TrafCostCorrectionRx_
            TrafCostCorrectionTx = TrafCostCorrectionTx_
            RxTrafCorrection = RxTrafCorrection_
            TxTrafCorrection = TxTrafCorrection_
            LinkedToTik = _LinkedToTik

            ' Only the list named exactly "BadHosts" skips parsing LanText into IpRanges, and it
            ' is marked IsBadHosts instead. Every other name, including WhiteHosts and ADs_List,
            ' gets its ranges parsed.
            If Not Name_ = "BadHosts" Then
                IpRanges = GetAddressesRangeFromLanList(LanText)
            Else
                IsBadHosts = True
            End If
            ' These flags come from plain equality with the name, so each is True only for its one
            ' exact name and False for all others. The BadHosts flag above is only ever set to
            ' True here, never cleared.
            IsWhiteHosts = Name_ = "WhiteHosts"
            IsADs_List = Name_ = "ADs_List"

            CurDayTraffic = CurDayTraffic_
            CurMonthTraffic = CurMonthTraffic_
            Traffic = Traffic_
            CurDayTrafficOut = CurDayTrafficOut_
            CurMonthTrafficOut = CurMonthTrafficOut_
            TrafficOut = TrafficOut_

        End Sub
    End Class
    ''' <summary>
    ''' Holds one blocked entry as three strings (IP, URL and domain), each defaulting to empty.
    ''' </summary>
    <Serializable()> Class BadHostsInfo
        Friend IP As String = ""
        Friend URL As String = ""
        Friend Domain As String = ""
        Sub New(IP_ As String, URL_ As String, Domain_ As String)
            IP = IP_
            URL = URL_
            Domain = Domain_
        End Sub
    End Class

    ''' <summary>
    ''' Connection settings with defaults that point at the local loopback address. The defaults
    ''' also allow creating users but not deleting them.
    ''' </summary>
    <Serializable()> Class TIConnect
        Friend TILogin As String = ""
        Friend TIPass As String = ""
        Friend TIIP As String = "127.0.0.1"
        ''' <summary>
        ''' When SyncAllGroups is False, GroupsToSync names the groups to work with. It starts
        ''' empty.
        ''' </summary>
        Friend SyncAllGroups As Boolean = False
        Friend GroupsToSync As New List(Of String)
        Friend CanCreateUsers As Boolean = True
        Friend CanDeleteUsers As Boolean = False
        Friend TILims As Boolean = False

    End Class

    ''' <summary>
    ''' Every text array here has seven slots. Each slot of an array is seeded with the same Strings
    ''' entry, so all slots start identical until edited.
    ''' </summary>
    <Serializable()> Class SMSInformerInfo
        Friend UseSMSInformer As Boolean
        Friend UseDateAlarmCheck As Boolean
        Friend UseMoneyAlarmCheck As Boolean
        Friend UseSMSInformerWithAddCash As Boolean
        Friend UseDelayedFeeSMS As Boolean
        Friend UseDelayedFeeEndSMS As Boolean
        Friend NoSMSifAgent As Boolean = False
        Friend SendInSleepTime As Boolean = True
        Friend DelayedFeeEndSMSifNoMoney As Boolean = False

        Friend AllLanguagesOneText As Boolean = True

        'Tariff DisBalance
        Friend SMSInformerTextCash() As String = {Strings(779), Strings(779), Strings(779), Strings(779), Strings(779), Strings(779), Strings(779)}
        ''' <summary>
        ''' The second text array starts from the same Strings entry as the first, so both variants
        ''' match until one is changed.
        ''' </summary>
        Friend SMSInformerTextCash2() As String = {Strings(779), Strings(779), Strings(779), Strings(779), Strings(779), Strings(779), Strings(779)}
        ''' <summary>
        ''' The Integer companion arrays also have seven slots, each seeded with -1.
        ''' </summary>
        Friend SMSInformerTextCash3() As Integer = {-1, -1, -1, -1, -1, -1, -1}
        'ShowCash
        Friend SMSInformerAddCashText() As String = {Strings(780), Strings(780), Strings(780), Strings(780), Strings(780), Strings(780), Strings(780)}
        Friend SMSInformerAddCashText2() As String = {Strings(780), Strings(780), Strings(780), Strings(780), Strings(780), Strings(780), Strings(780)}
        Friend SMSInformerAddCashText3() As Integer = {-1, -1, -1, -1, -1, -1, -1}

        'User to archive
        Friend SMS_ToArchiveText() As String = {Strings(781), Strings(781), Strings(781), Strings(781), Strings(781), Strings(781), Strings(781)}
        Friend SMS_ToArchiveText2() As String = {Strings(781), Strings(781), Strings(781), Strings(781), Strings(781), Strings(781), Strings(781)}
        Friend SMS_ToArchiveText3() As Integer = {-1, -1, -1, -1, -1, -1, -1}

        'User from archive
        Friend SMS_FromArchiveText() As String = {Strings(782), Strings(782), Strings(782), Strings(782), Strings(782), Strings(782), Strings(782)}
        Friend SMS_FromArchiveText2() As String = {Strings(782), Strings(782), Strings(782), Strings(782), Strings(782), Strings(782), Strings(782)}
        Friend SMS_FromArchiveText3() As Integer = {-1, -1, -1, -1, -1, -1, -1}

        'Delayed Fee
        Friend DelayedFeeSMSText() As String = {Strings(1009), Strings(1009), Strings(1009), Strings(1009), Strings(1009), Strings(1009), Strings(1009)}
        Friend DelayedFeeSMSText2() As String = {Strings(1009), Strings(1009), Strings(1009), Strings(1009), Strings(1009), Strings(1009), Strings(1009)}
        Friend DelayedFeeSMSText3() As Integer = {-1, -1, -1, -1, -1, -1, -1}
        'Delayed Fee End
        Friend DelayedFeeEndSMSText() As String = {Strings(1010), Strings(1010), Strings(1010), Strings(1010), Strings(1010), Strings(1010), Strings(1010)}
        Friend DelayedFeeEndSMSText2() As String = {Strings(1010), Strings(1010), Strings(1010), Strings(1010), Strings(1010), Strings(1010), Strings(1010)}
        Friend DelayedFeeEndSMSText3() As Integer = {-1, -1, -1, -1, -1, -1, -1}

        ''' <summary>
        ''' Unlike the neighbouring messages, this text has no second-variant array and no Integer
        ''' array.
        ''' </summary>
        Friend ChangeTelText() As String = {Strings(1143), Strings(1143), Strings(1143), Strings(1143), Strings(1143), Strings(1143), Strings(1143)}

        Friend RestorePassSMSText() As String = {Strings(858), Strings(858), Strings(858), Strings(858), Strings(858), Strings(858), Strings(858)}
        Friend RestorePassSMSText2() As String = {Strings(858), Strings(858), Strings(858), Strings(858), Strings(858), Strings(858), Strings(858)}

        Friend RestorePassEmailText() As String = {Strings(858), Strings(858), Strings(858), Strings(858), Strings(858), Strings(858), Strings(858)}
        Friend RestorePassEmailText3() As Integer = {-1, -1, -1, -1, -1, -1, -1}

        Friend CreateClientSMSText() As String = {Strings(862), Strings(862), Strings(862), Strings(862), Strings(862), Strings(862), Strings(862)}
        Friend CreateClientEmailText() As String = {Strings(862), Strings(862), Strings(862), Strings(862), Strings(862), Strings(862), Strings(862)}
        Friend CreateClientEmailText3() As Integer = {-1, -1, -1, -1, -1, -1, -1}

        Friend StopClientSMSText() As String = {Strings(1791), Strings(1791), Strings(1791), Strings(1791), Strings(1791), Strings(1791), Strings(1791)}
        Friend StopClientSMSText2() As String = {Strings(1791), Strings(1791), Strings(1791), Strings(1791), Strings(1791), Strings(1791), Strings(1791)}
        Friend StopClientSMSText3() As Integer = {-1, -1, -1, -1, -1, -1, -1}

        Friend UseStopClientSMS As Boolean = False

        Friend StartClientSMSText() As String = {Strings(1792), Strings(1792), Strings(1792), Strings(1792), Strings(1792), Strings(1792), Strings(1792)}
        Friend StartClientSMSText2() As String = {Strings(1792), Strings(1792), Strings(1792), Strings(1792), Strings(1792), Strings(1792), Strings(1792)}
        Friend StartClientSMSText3() As Integer = {-1, -1, -1, -1, -1, -1, -1}

        Friend UseStartClientSMS As Boolean = False

        ''' <summary>
        ''' Both signature arrays start as seven empty strings, and the trailing note marks them as
        ''' text that is not translated.
        ''' </summary>
        Friend Signature() As String = {"", "", "", "", "", "", ""} 'не переводимо
        Friend Signature2() As String = {"", "", "", "", "", "", ""} 'не переводимо
        Friend Property SMSSenderName As String = "internet"

        ''' <summary>
        ''' SMSSendPeriod defaults to 3 and SMSSendPeriod2 to 1. Their units are not fixed by this
        ''' class.
        ''' </summary>
        Friend SMSSendPeriod As Integer = 3

        Friend SMSSendPeriod2 As Integer = 1

        ''' <summary>
        ''' The defaults give an hour span from 10 to 22. SendInSleepTime above defaults to True.
        ''' </summary>
        Friend SendStartHour As Integer = 10
        Friend SendStopHour As Integer = 22

        Friend MinBal As Integer = 0
        Friend MinBal2 As Integer = 0

        Friend MinSMSsumm As Single = 1

    End Class
    ''' <summary>
    ''' Describes one custom service. The property setters keep derived values consistent: NameUP
    ''' follows Name, GUID is forced to at least 10000, and GetoutAfterPeriod reads as zero for
    ''' StopAds services.
    ''' </summary>
    <Serializable()> Class CustomServiceInfo
        Friend NameUP As String = ""
        ''' <summary>
        ''' Assigning Name also refreshes NameUP, so case-insensitive comparisons can use NameUP.
        ''' Writing NameUP directly bypasses this.
        ''' </summary>
        Public Property Name As String
            Get
                Return _Name
            End Get
            Set(value As String)
                _Name = value
                ' ToUpper is called on the incoming value, so assigning Nothing to Name throws a
                ' NullReferenceException.
                NameUP = value.ToUpper
            End Set
        End Property
        Private _Name As String = ""
        Friend PaySize As Single = 0
        Friend PaySize2 As Single = 0
        Friend StartCost As Single = 0
        Friend StopCost As Single = 0
        Public NeedToSync As Boolean = False

        ''' <summary>
        ''' ServiceType defaults to Standart, which is 0 in ServiceTypeInfo.
        ''' </summary>
        Friend ServiceType As ServiceTypeInfo = ServiceTypeInfo.Standart
        Friend PaysLimit As Integer = 0
        Friend DisableOnStopClient As Boolean = False
        Friend BlockWithClient As Boolean = False
        Friend DisableIfNoMoney As Boolean = False
        Friend PayIfClientStoped As Boolean = False
        Friend DisableAfterPeriod As Boolean = False
        Friend Comment As String = ""

        Friend FeeAfterNpays As Integer = 0

        Friend LinkedToTiks As List(Of Long) = New List(Of Long)

        Friend AddressList As Boolean = True
        Friend ServiceFeeDate As Integer = 1
        Friend PartFee As Boolean = True
        Friend PayTime As PayTimeInfo = PayTimeInfo.PreFee

        Friend RootService2 As List(Of Long) = New List(Of Long)
        Friend RootService As Long = 0
        Friend RootLevel As Integer = 0

        Friend PeriodLen As Integer = 30
        Friend AutoRecalculate As Boolean = True

        Friend AfterDisablePrintToLog As Boolean = True
        Friend SetInterfaceIP As Boolean = False

        Friend SMSafterStop As Boolean = False
        ''' <summary>
        ''' Seven identical template texts with the placeholders #SERVICE_NAME#, #PAYSIZE# and
        ''' #CASHNAME# still in place. Something else must replace the placeholders before the text
        ''' is sent.
        ''' </summary>
        Friend SMStext() As String = {"Действие услуги '#SERVICE_NAME#' приостановлено! Пополните счёт на #PAYSIZE# #CASHNAME#.", "Действие услуги '#SERVICE_NAME#' приостановлено! Пополните счёт на #PAYSIZE# #CASHNAME#.", "Действие услуги '#SERVICE_NAME#' приостановлено! Пополните счёт на #PAYSIZE# #CASHNAME#.", "Действие услуги '#SERVICE_NAME#' приостановлено! Пополните счёт на #PAYSIZE# #CASHNAME#.", "Действие услуги '#SERVICE_NAME#' приостановлено! Пополните счёт на #PAYSIZE# #CASHNAME#.", "Действие услуги '#SERVICE_NAME#' приостановлено! Пополните счёт на #PAYSIZE# #CASHNAME#.", "Действие услуги '#SERVICE_NAME#' приостановлено! Пополните счёт на #PAYSIZE# #CASHNAME#."}

        Friend Property Tag As String = ""
        Friend Property Tag2 As String = ""

        ''' <summary>
        ''' DayOrMonth2 defaults to DateToDate. OnetimePaymentType defaults to AfterNdays, the
        ''' second member of its enum.
        ''' </summary>
        Friend DayOrMonth2 As ServicePaymentPerion = ServicePaymentPerion.DateToDate
        Friend OnetimePaymentType As ServiceOneTimePaymentType = ServiceOneTimePaymentType.AfterNdays

        ''' <summary>
        ''' The first five members run 0 to 4, and the next group restarts at 10 and runs on to
        ''' Microimpuls at 23. A new member added after FriendlyAccess would take 5 and would not
        ''' clash with that group.
        ''' </summary>
        Public Enum ServiceTypeInfo
            Standart = 0
            SMSservice
            EmailService
            StopAds
            FriendlyAccess
            'Сервисы iptv
            Smotreshka = 10
            OmegaTV
            TV24h
            TrinitY
            ProstoTV
            Megogo
            IPTVPORTAL
            SweetTV
            Zajzev
            Wink
            TVIPmedia
            Tvime
            Moovi
            Microimpuls
        End Enum
        ''' <summary>
        ''' Everyday is 0 and each following member adds one, so OneTime is 6.
        ''' </summary>
        Friend Enum ServicePaymentType
            Everyday = 0
            DevideByDaysAtMonth
            AtSelectedDay
            FromCreationDate
            Everymonth
            WithFee
            OneTime
        End Enum
        Friend Enum ServicePaymentPerion
            DateToDate = 0
            FreeLen
        End Enum
        Friend Enum ServiceOneTimePaymentType
            AtSelectedDate = 0
            AfterNdays
        End Enum

        ''' <summary>
        ''' PayAfterDay2 defaults to Everymonth. It is one of the two inputs to IsOnetimeService.
        ''' </summary>
        Friend PayAfterDay2 As ServicePaymentType = ServicePaymentType.Everymonth
        Friend ReadOnly Property IsOnetimeService As Boolean
            Get
                ' Either condition alone is enough. For example, PaysLimit 1 with PayAfterDay2 set
                ' to Everymonth is one-time, and so is PaysLimit 0 with OneTime. Or evaluates both
                ' sides, which is harmless here because both are plain comparisons.
                Return PaysLimit = 1 Or PayAfterDay2 = ServicePaymentType.OneTime
            End Get
        End Property

        Friend NewGUID As String = 0

        ''' <summary>
        ''' Assignments through this property guarantee a GUID of at least 10000. The default -1,
        ''' zero and every other small value are replaced with a new value from GetRandomString,
        ''' whose result is converted to Long on assignment.
        ''' </summary>
        Public Property GUID As Long
            Get
                Return _GUID
            End Get
            Set
                ' For example, assigning 5 or -1 yields a fresh random GUID, while 123456 is
                ' stored as given.
                If Value < 10000 Then
                    _GUID = GetRandomString(14, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9)
                Else
                    _GUID = Value
                End If

            End Set
        End Property

        ''' <summary>
        ''' This backing field starts at -1 and can be written directly because it is Friend. A
        ''' direct write, or an instance built with the parameterless constructor, skips the
        ''' at-least-10000 rule.
        ''' </summary>
        Friend _GUID As Long = -1

        ''' <summary>
        ''' The constructor copies the caller's GUIDs into this list with AddRange, so later changes
        ''' to the caller's list do not affect it.
        ''' </summary>
        Friend LinkedGUIDs As New List(Of Long)

        Friend ServicesToDisable As New List(Of Long)

        Friend SQL_services_list_Data As Object
        Friend SQL_services_list_Data2 As Object

        Friend OneStartPerClinet As Boolean = False
        ''' <summary>
        ''' The getter ignores the stored value for StopAds services and returns 0. For example, a
        ''' stored 3 reads as 0 while ServiceType is StopAds and reads as 3 again after the type
        ''' changes.
        ''' </summary>
        Friend Property GetoutAfterPeriod As Integer
            Get
                If ServiceType = ServiceTypeInfo.StopAds Then
                    Return 0
                Else
                    Return _GetoutAfterPeriod
                End If
            End Get
            Set(value As Integer)
                _GetoutAfterPeriod = value
            End Set
        End Property
        ''' <summary>
        ''' Defaults to 1, which is what the getter returns for any type other than StopAds until a
        ''' value is set.
        ''' </summary>
        Private _GetoutAfterPeriod As Integer = 1
        Friend IsVisible As Boolean = True
        Friend CanOnlyDisable As Boolean = True
        Friend ShutdownTime As DateTime = Date.MinValue

        Friend UseTelnet As Boolean = False
        Friend TelnetConnection As Long = 0
        Friend OnCommands As String = ""
        Friend OffCommands As String = ""

        Friend UseScript As Boolean = False
        Friend LinkedOnScriptGUID As Long = 0
        Friend LinkedOffScriptGUID As Long = 0

        Friend UsePools As Boolean = False
        Friend LinkedPoolGUID As Long = 0
        Friend LinkedPoolGUID2 As Long = 0

        'FriendlyAccess
        Friend FriendlySpeed As Single = 70
        Friend FriendlySpeedType As Integer = 0
        Friend FriendlyList As Long = 0
        Friend FriendlyInformer As Boolean = True
        Friend FriendlyPeriod As Integer = 10
        Friend FriendlyMaxStartCount As Integer = 1

        ''' <summary>
        ''' Leaves every field at its declared default, including _GUID at -1, because the GUID
        ''' setter is never run.
        ''' </summary>
        Sub New()

        End Sub
        Sub New(Name_ As String, PaySize_ As Single, OnetimePaymentType_ As ServiceOneTimePaymentType, GUID_ As Long, GetoutAfterPeriod_ As Integer, IsVisible_ As Boolean, StartCost_ As Single, UseTelnet_ As Boolean, TelnetConnection_ As Long, OnCommands_ As String, OffCommands_ As String, _ServiceType As ServiceTypeInfo, _UseScript As Boolean, _LinkedOnScriptGUID As Long, _LinkedOffScriptGUID As Long, _LinkedGUIDs As List(Of Long))
            ' Assigning through the Name property fills NameUP as well.
            Name = Name_
            StartCost = StartCost_
            PaySize = PaySize_
            OnetimePaymentType = OnetimePaymentType_
            ' The order relative to ServiceType does not matter here, because the StopAds check
            ' happens only when the value is read.
            GetoutAfterPeriod = GetoutAfterPeriod_
            IsVisible = IsVisible_
            UseTelnet = UseTelnet_
            TelnetConnection = TelnetConnection_
            OnCommands = OnCommands_
            OffCommands = OffCommands_
            ' GUID goes through its property, so an incoming value below 10000 is replaced with a
            ' random one rather than stored.
            GUID = GUID_
            ServiceType = _ServiceType
            UseScript = _UseScript
            LinkedOnScriptGUID = _LinkedOnScriptGUID
            LinkedOffScriptGUID = _LinkedOffScriptGUID
            ' List.AddRange throws an ArgumentNullException if _LinkedGUIDs is Nothing, so callers
            ' must pass a list, even an empty one.
            LinkedGUIDs.AddRange(_LinkedGUIDs)
        End Sub
    End Class
#End Region

End Class 'SETTINGS
End Namespace
