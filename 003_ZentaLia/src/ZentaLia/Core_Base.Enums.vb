' The enums of the Core module that the server shares with its clients: the codes stored in the
' configuration and the action log and sent over the protocol. The file needs nothing else of
' the server, so a client can take it by link.
Partial Module Core

    ''' <summary>
    ''' A cashier's rights: each value is the slot of its flag in the cashier's "||"-joined
    ''' permission list (CheckPermission). 0 to 34 are the values of the API library's enum
    ''' (004_TalraRen API.CashierPermission); SetBallance is the server's spelling of SetBalance.
    ''' The rights the library does not know follow from 35.
    ''' </summary>
    Friend Enum CashierPermission
        ShowPersonalInfo = 0
        ShowLanStat = 1
        ShowMoneyStat = 2
        ViewClientInfo = 3
        SendSMSorEmail = 4
        ChangeBallance = 5
        EnableDisableClient = 6
        EditClient = 7
        CreateClient = 8
        RemoveClients = 9
        ProcessServices = 10
        ProcessTickets = 11
        ProcessCards = 12
        ProcessScripts = 13
        ProcessTelnets = 14
        ProcessCashiers = 15
        ProcessTarifs = 17
        ProcessGroups = 18
        EditServices = 19
        ProcessLanLists = 20
        ProcessFirewall = 21
        Administration = 23
        PromisePayment = 24
        EditMoneyStat = 25
        SetBalance = 27
        SetBallance = 27
        ActivateShortcuts = 29
        ProcessMikroTik = 30
        ProcessStock = 31
        StockItems = 32
        MoneyAccounts = 33
        PersonalPayments = 34
        InitPayments = 35
        NetInitPayments = 36
        InitSignals = 37
        NetInitSignals = 38
        NetAccessDenied = 39
        ViewAllNews = 40
        Cashiers = 41
        FullNetInfo = 42
        NewsSending = 43
        TurnOffRestrictions = 44
        Payments = 45
        MoveDeposits = 46
    End Enum

    ''' <summary>
    ''' Who did a logged action: the actionslog2.initiator_type code WriteActionLog writes. NoLog
    ''' is never written. 0 to 5 are the codes the console's action log reads.
    ''' </summary>
    Friend Enum InitiatorType
        NoLog = -1
        Client = 0
        Cashier = 1
        Script = 2
        Auto = 3
        CashierAPI = 4
        Card = 5
        API_Engine = 6
        BillingTerminal = 7
    End Enum

    ''' <summary>
    ''' What a logged action did: the actionslog2.action code WriteActionLog writes.
    ''' </summary>
    Friend Enum InitiatorAction As Byte
        ADsBlockingConfigured = 0
        BonusAdd = 1
        BonusEdit = 2
        BonusRemove = 3
        CardCreate = 4
        CardEdit = 5
        CardRemove = 6
        CardSetSelingpoint = 7
        CashierAdd = 8
        CashierEdit = 9
        CashierRemove = 10
        ChangeOfertaState = 11
        ChatraConfigured = 12
        ClientAdded = 13
        ClientAutoPromisedPay = 14
        ClientBlockedOrStarted = 15
        ClientEdited = 16
        ClientEnableOrDisable = 17
        ClientIPrefreshed = 18
        ClientPermanentlyDeleted = 19
        ClientRemove = 20
        ClientResetCallerID = 21
        ClientResetSmotreshkaLogin = 22
        ClientRestored = 23
        ClientScheduledPaymentAdd = 24
        ClientScheduledPaymentEdit = 25
        ClientScheduledPaymentRemove = 26
        ClientServiceEnableOrDisable = 27
        ClientSetBonusTraffic = 28
        ClientSetComment = 29
        ClientSetInformation = 30
        ClientSetPersonalCredit = 31
        ClientSetPersonalFee = 32
        ClientSetServiceFeeDate = 33
        ClientSetStatus = 34
        ClientsLogPrefsChanged = 35
        ClientsPrefsChanged = 36
        DiscountAdd = 37
        DiscountEdit = 38
        DiscountRemove = 39
        FieldAdd = 40
        FieldEdit = 41
        FieldRemove = 42
        FirewallRuleAdd = 43
        FirewallRuleEdit = 44
        FirewallRuleRemove = 45
        GroupAdd = 46
        GroupEdit = 47
        GroupRemove = 48
        LanListAdd = 49
        LanListEdit = 50
        LanListRemove = 51
        MikroTikAdd = 52
        MikroTikEdit = 53
        MikroTikRemove = 54
        MoneyAccountAdd = 55
        MoneyAccountEdit = 56
        MoneyAccountRemove = 57
        MoneyConfigChanged = 58
        MySQLRemoteConfigured = 59
        NewsConfigChanged = 60
        NewsCreate = 61
        NewsEdit = 62
        NewsRemove = 63
        PoolAdd = 64
        PoolEdit = 65
        PoolRemove = 66
        ResendAutoSMS = 67
        ReservationStart = 68
        ReservationStop = 69
        SMScardAdd = 70
        SMScardEdit = 71
        SMScardRemove = 72
        ScriptAdd = 73
        ScriptEdit = 74
        ScriptEnableOrDisable = 75
        ScriptExecuted = 76
        ScriptRemove = 77
        ScriptResetStartCounter = 78
        ServiceAdd = 79
        ServiceEdit = 80
        ServiceRemove = 81
        ShortcutAdd = 82
        ShortcutEdit = 83
        ShortcutRemove = 84
        SpeedTestAdd = 85
        SpeedTestEdit = 86
        SpeedTestRemove = 87
        StatusAdd = 88
        StatusEdit = 89
        StatusRemove = 90
        StockItemAdd = 91
        StockItemEdit = 92
        StockItemRemove = 93
        TariffAdd = 94
        TariffEdit = 95
        TariffRemove = 96
        TelnetAdd = 97
        TelnetEdit = 98
        TelnetRemove = 99
        TriggerResetStartCounter = 100
        UpdateEldaTor = 101
    End Enum

    ''' <summary>
    ''' Type of a client's extra field (Settings.Fields); 0 to 10 are the values of the API
    ''' library's API.FieldTypeInfo.
    ''' </summary>
    Friend Enum FieldTypeInfo
        Unknown = -1
        TextValue = 0
        NumValue = 1
        DateValue = 2
        FlagValue = 3
        ListValue = 4
        GPS_Coords = 5
        IP_Address = 6
        MAC_Address = 7
        File = 8
        Stock = 9
        Traffic = 10
        Master = 11
        Speed = 12
    End Enum

    ''' <summary>
    ''' The kind of a trigger (Settings.TriggerInfo.TriggerType). The trigger editor stores combo
    ''' index 2 as 14, 3 as 15 and 4 to 15 as 2 to 13.
    ''' </summary>
    Friend Enum TriggerTypeInfo
        TrafficLimit = 0
        BalanceBelowLimit = 1
        ClientStoped = 2
        ClientStarted = 3
        ClientEdited = 4
        ClientRemoved = 5
        NetIdentEdited = 6
        FeeProcessed = 7
        MovedToArchive = 8
        ReturnFromArchive = 9
        TariffEdited = 10
        ClientConnected = 11
        ClientDisconnected = 12
        ServiceEdited = 13
        BalanceAboveLimit = 14
        BalanceChanged = 15
        MoneyAccReplanish = 16
    End Enum

End Module
