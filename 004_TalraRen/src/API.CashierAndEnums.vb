' Models a cashier account and one custom personal-data field value, both held by a remote API,
' and defines the integer codes used across the API's read and write calls. Cashier and FieldInfo
' keep cached copies of their values. Each getter first runs a staleness check that may ask the
' owning API to reload the object. Each setter first sends the new value to the API and updates
' the cache only when that call returns True. A cashier's access schedule is a fixed 7 by 24 grid
' of flags, indexed by DayOfWeekType and by hour; several internal enums name which attribute a
' generic set-data call should change.
Imports System.Text

Partial Public Class API

    Partial Public Class Client
        Partial Public Class PersonalDataInfo
            ''' <summary>
            ''' One value of a custom field inside a PersonalDataInfo. It reaches both the staleness
            ''' check and the API write through _Parent.Parent, so _Parent must be set before
            ''' FieldValue is read or written.
            ''' </summary>
            Public Class FieldInfo
                Private _GUID As Long = 0
                Public ReadOnly Property GUID As Long
                    Get
                        Return _GUID
                    End Get
                End Property
                ''' <summary>
                ''' Starts at -1 and is Friend, so other code in the assembly can fill it in while
                ''' the public property stays read-only.
                ''' </summary>
                Friend _ParentObjectID As Long = -1
                Public ReadOnly Property ParentObjectID As Long
                    Get
                        Return _ParentObjectID
                    End Get
                End Property
                ''' <summary>
                ''' Typed as Object and starts as a boxed Integer 0 until the assembly assigns it.
                ''' </summary>
                Friend _ParentObjectAmount As Object = 0
                Public ReadOnly Property ParentObjectAmount As Object
                    Get
                        Return _ParentObjectAmount
                    End Get
                End Property
                Friend _FieldValue As Object
                Public Property FieldValue As Object
                    Get
                        ' The staleness check runs on the owning object before the cached value is
                        ' returned, so a due reload can replace _FieldValue first.
                        _Parent.Parent.CheckRefresh()
                        Return _FieldValue
                    End Get
                    Set(value As Object)
                        ' Fields of type File, Stock, Traffic and Unknown are rejected with an
                        ' exception before any API call is made, so their cached value never
                        ' changes through this setter.
                        If _ParentField.FieldType = FieldTypeInfo.File Or _ParentField.FieldType = FieldTypeInfo.Stock Or _ParentField.FieldType = FieldTypeInfo.Traffic Or _ParentField.FieldType = FieldTypeInfo.Unknown Then
                            Throw New Exception("The values of this field cannot be changed via API!")
                        End If
                        ' The owner's GUID, the Field selector and this whole FieldInfo are passed
                        ' together. A False result leaves the old value cached and raises no
                        ' error.
                        Dim v As Boolean = _Parent.Parent.API_Parent.SetPersonalInfo(_Parent.Parent._GUID, PersonalDataType.Field, Me, value)
                        If v Then
                            ' The check runs before the value is stored, so any reload it triggers
                            ' cannot overwrite the value that was just written.
                            _Parent.Parent.CheckRefresh()
                            _FieldValue = value
                        End If
                    End Set
                End Property
                ''' <summary>
                ''' The field definition this value belongs to. Both FieldName and the type check in
                ''' the FieldValue setter read it, so it must not be Nothing when either is used.
                ''' </summary>
                Friend _ParentField As Fields
                Public ReadOnly Property FieldName As String
                    Get
                        Return _ParentField.FieldName
                    End Get
                End Property
                Friend _Parent As PersonalDataInfo
                ''' <summary>
                ''' Only stores the references; it makes no API call and runs no staleness check.
                ''' </summary>
                Public Sub New(GUID_ As Long, FieldValue_ As Object, ParentField_ As Fields, Parent_ As PersonalDataInfo)
                    _GUID = GUID_
                    _FieldValue = FieldValue_
                    _ParentField = ParentField_
                    _Parent = Parent_
                End Sub
            End Class
            ''' <summary>
            ''' Selects which part of a client's personal data a SetPersonalInfo call writes.
            ''' FieldInfo always uses Field (34) for custom fields. The values run from 0 to 38
            ''' without gaps.
            ''' </summary>
            Friend Enum PersonalDataType
                FIO = 0
                Address = 1
                Address2 = 2
                Inform = 3
                Inform2 = 4
                Company = 5
                ICQ = 6
                Mail = 7
                Skype = 8
                Contract = 9
                Passport = 10
                HomeTel = 11
                MobileTel = 12
                BornIn = 13
                BornDate = 14
                Principal = 15
                Bank = 16
                RS = 17
                KS = 18
                INN = 19
                KPP = 20
                BIK = 21
                OGRN = 22
                PassportDate = 23
                PassportCode = 24
                PassportSeria = 25
                PassportNumber = 26
                LS = 27
                LegalAddress = 28
                MailingAddress = 29
                BillingAddress = 30
                Name = 31
                Surname = 32
                MiddleName = 33
                Field = 34
                ContactPerson = 35
                VAT = 36
                UseGlobalVAT = 37
                ZIP_CODE = 38
            End Enum
        End Class
    End Class

    ''' <summary>
    ''' Codes 0 to 8 for the ways a client can be authorized.
    ''' </summary>
    Public Enum AuthorizationType
        IP_MAC = 0
        HotSpot = 1
        PPP_Any = 2
        Async = 3
        L2TP = 4
        OVPN = 5
        PPPoE = 6
        PPTP = 7
        SSTP = 8
    End Enum


    ''' <summary>
    ''' Local copy of one cashier account. Every property getter calls CheckRefresh and then returns
    ''' its cached field. Every setter calls API_Parent.SetCashierData with this cashier's GUID and
    ''' one CashierParamsInfo selector, and changes the cache only when that call returns True.
    ''' API_Parent is set by the constructor and is needed by every other member.
    ''' </summary>
    Public Class Cashier
        ''' <summary>
        ''' Set to the construction time, so a freshly built cashier is not reloaded on its first
        ''' read.
        ''' </summary>
        Friend LastRefresh As Date = Now
        ''' <summary>
        ''' Does nothing unless AutoUpdate is on. Otherwise it reloads through RefreshMe once more
        ''' than AutoUpdateInterval seconds have passed since LastRefresh. For example, with an
        ''' interval of 60, a LastRefresh 61 seconds old triggers a reload, while one exactly 60
        ''' seconds old does not.
        ''' </summary>
        Private Sub CheckRefresh()
            If API_Parent.AutoUpdate Then
                ' If the clock went back and LastRefresh now lies in the future, it is reset to
                ' Nothing, which is Date.MinValue. The elapsed time then becomes huge and forces a
                ' reload on the next line, instead of waiting for the clock to catch up.
                If LastRefresh > Now Then LastRefresh = Nothing
                If (Now - LastRefresh).TotalSeconds > API_Parent.AutoUpdateInterval Then API_Parent.RefreshMe(Me, False)
            End If
        End Sub
        ''' <summary>
        ''' Server identifier sent with every write this cashier makes; it is 0 until the
        ''' constructor sets it.
        ''' </summary>
        Friend _GUID As Long = 0
        Public ReadOnly Property GUID As Long
            Get
                Return _GUID
            End Get
        End Property
        Friend _Name As String = ""
        Public Property Name As String
            Get
                CheckRefresh()
                Return _Name
            End Get
            Set(value As String)
                ' Every setter in this class follows the same steps: write to the server first,
                ' and on success run CheckRefresh before storing. That way a reload triggered by
                ' the check cannot replace the value just written with older data.
                Dim v As Boolean = API_Parent.SetCashierData(_GUID, CashierParamsInfo.Name, value)
                If v Then
                    CheckRefresh()
                    _Name = value
                End If
            End Set
        End Property
        Friend _Login As String = ""
        Public Property Login As String
            Get
                CheckRefresh()
                Return _Login
            End Get
            Set(value As String)
                Dim v As Boolean = API_Parent.SetCashierData(_GUID, CashierParamsInfo.Login, value)
                If v Then
                    CheckRefresh()
                    _Login = value
                End If
            End Set
        End Property
        Friend _Password As String = ""
        Public Property Password As String
            Get
                CheckRefresh()
                Return _Password
            End Get
            Set(value As String)
                Dim v As Boolean = API_Parent.SetCashierData(_GUID, CashierParamsInfo.Password, value)
                If v Then
                    CheckRefresh()
                    _Password = value
                End If
            End Set
        End Property
        Friend _MobileTel As String = ""
        Public Property MobileTel As String
            Get
                CheckRefresh()
                Return _MobileTel
            End Get
            Set(value As String)
                ' MobileTel is written with the Telephone selector; no selector carries its own
                ' name.
                Dim v As Boolean = API_Parent.SetCashierData(_GUID, CashierParamsInfo.Telephone, value)
                If v Then
                    CheckRefresh()
                    _MobileTel = value
                End If
            End Set
        End Property
        Friend _Email As String = ""
        Public Property Email As String
            Get
                CheckRefresh()
                Return _Email
            End Get
            Set(value As String)
                Dim v As Boolean = API_Parent.SetCashierData(_GUID, CashierParamsInfo.Email, value)
                If v Then
                    CheckRefresh()
                    _Email = value
                End If
            End Set
        End Property
        Friend _Comment As String = ""
        Public Property Comment As String
            Get
                CheckRefresh()
                Return _Comment
            End Get
            Set(value As String)
                Dim v As Boolean = API_Parent.SetCashierData(_GUID, CashierParamsInfo.Comment, value)
                If v Then
                    CheckRefresh()
                    _Comment = value
                End If
            End Set
        End Property
        ''' <summary>
        ''' Stays False until the constructor copies the supplied flag.
        ''' </summary>
        Friend _Enabled As Boolean = False
        Public Property Enabled As Boolean
            Get
                CheckRefresh()
                Return _Enabled
            End Get
            Set(value As Boolean)
                Dim v As Boolean = API_Parent.SetCashierData(_GUID, CashierParamsInfo.Enabled, value)
                If v Then
                    CheckRefresh()
                    _Enabled = value
                End If
            End Set
        End Property
        Friend _UseMikroREMOTE As Boolean = False
        Public Property UseMikroREMOTE As Boolean
            Get
                CheckRefresh()
                Return _UseMikroREMOTE
            End Get
            Set(value As Boolean)
                Dim v As Boolean = API_Parent.SetCashierData(_GUID, CashierParamsInfo.UseMikroREMOTE, value)
                If v Then
                    CheckRefresh()
                    _UseMikroREMOTE = value
                End If
            End Set
        End Property
        Friend _UseTalraRen As Boolean = False
        Public Property UseTalraRen As Boolean
            Get
                CheckRefresh()
                Return _UseTalraRen
            End Get
            Set(value As Boolean)
                Dim v As Boolean = API_Parent.SetCashierData(_GUID, CashierParamsInfo.UseTalraRen, value)
                If v Then
                    CheckRefresh()
                    _UseTalraRen = value
                End If
            End Set
        End Property
        ''' <summary>
        ''' The constructor has no parameter for this or for AllowedIP, so both keep their defaults,
        ''' False and "", until something in the assembly or the setter assigns them.
        ''' </summary>
        Friend _UsePHP_API As Boolean = False
        Public Property UsePHP_API As Boolean
            Get
                CheckRefresh()
                Return _UsePHP_API
            End Get
            Set(value As Boolean)
                Dim v As Boolean = API_Parent.SetCashierData(_GUID, CashierParamsInfo.UsePHP_API, value)
                If v Then
                    CheckRefresh()
                    _UsePHP_API = value
                End If
            End Set
        End Property
        Friend _AllowedIP As String = ""
        Public Property AllowedIP As String
            Get
                CheckRefresh()
                Return _AllowedIP
            End Get
            Set(value As String)
                Dim v As Boolean = API_Parent.SetCashierData(_GUID, CashierParamsInfo.AllowedIP, value)
                If v Then
                    CheckRefresh()
                    _AllowedIP = value
                End If
            End Set
        End Property
        ''' <summary>
        ''' These two lists run in parallel: GUIDs and Tariff objects in the same order. The
        ''' LinkedTariffs setter always replaces both together.
        ''' </summary>
        Friend _LinkedTariffsArr As New List(Of Long)
        Friend _LinkedTariffs As New List(Of Tariff)
        Public Property LinkedTariffs As ObjectModel.ReadOnlyCollection(Of Tariff)
            Get
                CheckRefresh()
                ' AsReadOnly wraps the live list rather than a snapshot, so later successful sets
                ' or reloads show through wrappers handed out earlier.
                Return _LinkedTariffs.AsReadOnly
            End Get
            Set(value As ObjectModel.ReadOnlyCollection(Of Tariff))
                ' The new links are collected into local lists first, so value must not be Nothing.
                ' The cached links are replaced only after the server accepts the write.
                Dim arr As New List(Of Long)
                Dim lst As New List(Of Tariff)
                Dim l As New StringBuilder
                For Each m As Tariff In value
                    ' arr holds the GUIDs of lst in the same order, and
                    ' this array is what is sent to the server.
                    arr.Add(m._GUID)
                    lst.Add(m)
                    AddArgsToString(l, m._GUID)
                Next
                ' Only the GUID list is sent, not the Tariff objects. An empty value sends an
                ' empty list and, on success, empties both caches.
                Dim v As Boolean = API_Parent.SetCashierData(_GUID, CashierParamsInfo.LinkedTariffs, arr)
                If v Then
                    CheckRefresh()
                    ' Clear followed by AddRange keeps the same list instances, so read-only views
                    ' already returned see the new contents.
                    _LinkedTariffsArr.Clear()
                    _LinkedTariffsArr.AddRange(arr)
                    _LinkedTariffs.Clear()
                    _LinkedTariffs.AddRange(lst)
                End If
            End Set
        End Property
        ''' <summary>
        ''' Pairs a Group with the tariffs reached through it. Both fields are Friend, so outside
        ''' the assembly they can only be filled through the constructor.
        ''' </summary>
        Public Class LinkedTarifsFromGroupsInfo
            Friend Group As Group
            Friend LinkedTarifs As ObjectModel.ReadOnlyCollection(Of Tariff)
            Public Sub New(Group_ As Group, LinkedTarifs_ As ObjectModel.ReadOnlyCollection(Of Tariff))
                Group = Group_
                LinkedTarifs = LinkedTarifs_
            End Sub
        End Class
        Friend _LinkedGroups As New List(Of LinkedTarifsFromGroupsInfo)
        Public Property LinkedGroups As ObjectModel.ReadOnlyCollection(Of LinkedTarifsFromGroupsInfo)
            Get
                CheckRefresh()
                Return _LinkedGroups.AsReadOnly
            End Get
            Set(value As ObjectModel.ReadOnlyCollection(Of LinkedTarifsFromGroupsInfo))
                ' Unlike LinkedTariffs, the collection itself is passed to the API. After a
                ' successful write its items are copied into the cached list, so value must not be
                ' Nothing.
                Dim v As Boolean = API_Parent.SetCashierData(_GUID, CashierParamsInfo.LinkedGroups, value)
                If v Then
                    CheckRefresh()
                    _LinkedGroups.Clear()
                    _LinkedGroups.AddRange(value)
                End If
            End Set
        End Property
        ''' <summary>
        ''' Assigned only in the constructor and exposed read-only.
        ''' </summary>
        Friend _CreationDate As Date
        Public ReadOnly Property CreationDate As Date
            Get
                CheckRefresh()
                Return _CreationDate
            End Get
        End Property

        ''' <summary>
        ''' Reloads at once, whatever AutoUpdate and the interval say.
        ''' </summary>
        Public Sub Update()
            API_Parent.RefreshMe(Me, False)
        End Sub
        ''' <summary>
        ''' Returns the API's result as is; this object's cached values are left untouched either
        ''' way.
        ''' </summary>
        Public Function Remove() As Boolean
            Dim v As Boolean = API_Parent.RemoveCashier(Me)
            Return v
        End Function

        ''' <summary>
        ''' The first index is the day, 0 to 6 in DayOfWeekType numbering (Monday is 0). The second
        ''' index is the hour, 0 to 23.
        ''' </summary>
        Private _AccessTime(0 To 6, 0 To 23) As Boolean

        ''' <summary>
        ''' Validates the day and hour, then sends them with the Access selector and the flag. The
        ''' grid is updated, and True returned, only when the server accepts the write. For example,
        ''' Friday, 18, False sends 4, 18, False and then sets _AccessTime(4, 18) to False.
        ''' </summary>
        Public Function ChangeAccessTime(DayOfWeek As DayOfWeekType, Hour As Integer, Access As Boolean) As Boolean
            ' An enum parameter can hold any integer, so the range is checked here. Bad input
            ' throws before anything is sent.
            If DayOfWeek < 0 Or DayOfWeek > 6 Then Throw New Exception("Bad week day!")
            If Hour < 0 Or Hour > 23 Then Throw New Exception("Bad hour!")
            Dim v As Boolean = API_Parent.SetCashierData(_GUID, CashierParamsInfo.Access, DayOfWeek, Hour, Access)
            If v Then
                CheckRefresh()
                _AccessTime(DayOfWeek, Hour) = Access
            End If
            Return v
        End Function
        ''' <summary>
        ''' Uses the same range checks as ChangeAccessTime, but only reads the cached grid after a
        ''' possible staleness reload.
        ''' </summary>
        Public Function GetAccessTime(DayOfWeek As DayOfWeekType, Hour As Integer) As Boolean
            If DayOfWeek < 0 Or DayOfWeek > 6 Then Throw New Exception("Bad week day!")
            If Hour < 0 Or Hour > 23 Then Throw New Exception("Bad hour!")
            CheckRefresh()
            Return _AccessTime(DayOfWeek, Hour)
        End Function

        ''' <summary>
        ''' Owning API, through which every write, reload and removal goes.
        ''' </summary>
        Friend API_Parent As API
        ''' <summary>
        ''' Copies the supplied values into the cache without calling the API.
        ''' </summary>
        Public Sub New(GUID_ As Long, Name_ As String, Login_ As String, Password_ As String, Telephone_ As String, Email_ As String, Enabled_ As Boolean, UseMikroREMOTE_ As Boolean, UseTalraRen_ As Boolean, Comment_ As String, CreationDate_ As Date, Parent_API_ As API, Access_(,) As Boolean)
            _GUID = GUID_
            _Name = Name_
            _Login = Login_
            _Password = Password_
            _MobileTel = Telephone_
            _Email = Email_
            _Enabled = Enabled_
            _UseMikroREMOTE = UseMikroREMOTE_
            _UseTalraRen = UseTalraRen_
            _Comment = Comment_
            _CreationDate = CreationDate_
            API_Parent = Parent_API_
            Try
                For i As Integer = 0 To 6
                    For j As Integer = 0 To 23
                        ' A cell is copied only when Access_ exists and is large enough to hold
                        ' it; every other cell becomes True. For example, a 7 by 12 array fills
                        ' hours 0 to 11 and leaves hours 12 to 23 allowed. AndAlso keeps GetLength
                        ' from being called on Nothing.
                        If Not IsNothing(Access_) AndAlso (Access_.GetLength(0) > i And Access_.GetLength(1) > j) Then
                            _AccessTime(i, j) = Access_(i, j)
                        Else
                            _AccessTime(i, j) = True
                        End If
                    Next
                Next
            Catch ex As Exception
                ' Errors are logged, not rethrown, so construction still completes even if the
                ' grid was only partly filled.
                ErrorToLog(ex)
            End Try
        End Sub
    End Class
    ''' <summary>
    ''' NoBlock is -1, outside the 0 to 12 range of the actual block reasons.
    ''' </summary>
    Public Enum BlockReasonType
        NoBlock = -1
        Balance = 0
        NoMoneyToFee = 1
        Dates = 2
        Disabled = 3
        BlockTariff = 4
        Reserved = 5
        Archived = 6
        NoMoneyToFeeAndBalance = 7
        Agent = 8
        NoOferta = 9
        AfterBlockMonthPaymentNeeded = 10
        DayTraffic = 11
        MonthTraffic = 12
    End Enum
    ''' <summary>
    ''' Selects which cashier attribute SetCashierData changes. Each Cashier writer uses exactly one
    ''' of these, including Telephone for MobileTel and Access for the schedule grid.
    ''' </summary>
    Friend Enum CashierParamsInfo
        Name = 0
        Login = 1
        Password = 2
        Telephone = 3
        Email = 4
        Enabled = 5
        UseMikroREMOTE = 6
        UseTalraRen = 7
        Comment = 8
        UsePHP_API = 9
        AllowedIP = 10
        LinkedTariffs = 11
        LinkedGroups = 12
        Access = 13
    End Enum
    ''' <summary>
    ''' Private, so it can be used only inside API; the codes run from 0 to 34.
    ''' </summary>
    Private Enum CashierPermission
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
        ProcessNews = 16
        ProcessTarifs = 17
        ProcessGroups = 18
        EditServices = 19
        ProcessLanLists = 20
        ProcessFirewall = 21
        RebootTik = 22
        Administration = 23
        PromisePayment = 24
        EditMoneyStat = 25
        ShowAllTickets = 26
        SetBalance = 27
        ShowLegend = 28
        ActivateShortcuts = 29
        ProcessMikroTik = 30
        ProcessStock = 31
        StockItems = 32
        MoneyAccounts = 33
        PersonalPayments = 34
    End Enum
    ''' <summary>
    ''' Allowed is 0; codes 1 to 11 name the reasons a delayed fee cannot start.
    ''' </summary>
    Public Enum DelayedFeeBlockReasonType
        Allowed = 0
        NotSetInTariff = 1
        LowSumm = 2
        LimitedByMonthCost = 3
        MinBalance = 4
        NoPayAftetrDelayedPay = 5
        OneStartPerMonth = 6
        ForbiddenToUser = 7
        UserInReserv = 8
        UserStopped = 9
        NowInDelayedFee = 10
        NowInFriendlyAccess = 11
    End Enum
    ''' <summary>
    ''' Monday is 0 and Sunday is 6, unlike System.DayOfWeek, where Sunday is 0. A direct integer
    ''' cast between the two shifts every day by one, so convert by name instead.
    ''' </summary>
    Public Enum DayOfWeekType
        Monday = 0
        Tuesday = 1
        Wednesday = 2
        Thursday = 3
        Friday = 4
        Saturday = 5
        Sunday = 6
    End Enum
    ''' <summary>
    ''' Unknown is -1. FieldInfo's FieldValue setter refuses File, Stock, Traffic and Unknown.
    ''' </summary>
    Public Enum FieldTypeInfo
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
    End Enum
    Public Enum GuaranteedSpeedAlgoritmType
        Percent = 0
        Absolute = 1
    End Enum
    ''' <summary>
    ''' PostPayment 0 and PrePayment 1 repeat in several separate enum types below. They share
    ''' numbers but are different types, so they need an explicit conversion to be used
    ''' interchangeably.
    ''' </summary>
    Public Enum InformingPaymentType
        PostPayment = 0
        PrePayment = 1
    End Enum
    Public Enum ScheduledPayingPeriodType
        Once = 0
        Dayly = 1
        Monthly = 2
    End Enum
    Public Enum PartialFeeTypeInfo
        Always = 0
        AfterNdays = 1
    End Enum
    ''' <summary>
    ''' The first three codes match PersonalFeeAlgoritmType, which adds Discount as 3.
    ''' </summary>
    Public Enum PersonalCreditAlgoritmType
        AsTariff = 0
        Percent = 1
        Absolute = 2
    End Enum
    Public Enum PersonalFeeAlgoritmType
        AsTariff = 0
        Percent = 1
        Absolute = 2
        Discount = 3
    End Enum
    Public Enum PromisedPaymentPaymentType
        PostPayment = 0
        PrePayment = 1
    End Enum
    Public Enum ReservingPaymentType
        PostPayment = 0
        PrePayment = 1
    End Enum
    Public Enum ScriptParamsSetInfo
        Name = 0
        ScriptText = 1
        IgnoreErrors = 2
        Enabled = 3
        Period = 4
        Days = 5
        Hours = 6
        Remove = 7
        Execute = 8
    End Enum
    ''' <summary>
    ''' Has a single member, Name, as 0.
    ''' </summary>
    Friend Enum ServiceParamsInfo
        Name = 0
    End Enum
    ''' <summary>
    ''' The numbers jump from 5 to 10, so integers 6 to 9 name no member.
    ''' </summary>
    Public Enum ServiceTypeInfo
        Standard = 0
        SMSservice = 1
        EmailService = 2
        Turbo = 3
        Reserving = 4
        PromisedPayment = 5
        Smotreshka = 10
        OmegaTV = 11
        TV24h = 12
        TrinitY = 13
    End Enum
    Public Enum SimpleQueueKindType
        SFQ = 0
        PFIFO = 1
        PCQ = 2
        CAKE = 3
        CODEL = 4
    End Enum
    Public Enum SimpleQueueTotalQueueType
        default_type = 0
        default_small = 1
        ethernet_default = 2
        hotspot_default = 3
        EldaTor_PFIFO = 4
        EldaTor_SFQ = 5
    End Enum
    Public Enum TariffDefaultBalanceType
        BalanceOfNewClient = 0
        BalanceAfterDebitingSubscriptionFee = 1
    End Enum
    Public Enum TariffPaymentType
        PostPayment = 0
        PrePayment = 1
    End Enum
    Public Enum TarifficationMonthPeriodType
        FromDateToDate = 0
        FreeLen = 1
    End Enum
    Public Enum TarifficationPeriodType
        Everyday = 0
        DivideEvenlyForMonth = 1
        AtSelectedDay = 2
        FromCreationDate = 3
        Everymonth = 4
    End Enum
    ''' <summary>
    ''' This and the next two enums share the same two codes, but they are distinct types.
    ''' </summary>
    Public Enum SpeedWhenBlockedType
        PercentageOfBaseLimit = 0
        MegabitsPerSecond = 1
    End Enum
    Public Enum SpeedWhenCreditType
        PercentageOfBaseLimit = 0
        MegabitsPerSecond = 1
    End Enum
    Public Enum TurboBurstTypeInfo
        PercentageOfBaseLimit = 0
        MegabitsPerSecond = 1
    End Enum
    Public Enum TurboPaymentType
        PostPayment = 0
        PrePayment = 1
    End Enum

    Public Enum IPdataInfoType
        IsWhite = 0
        CallerID = 1
    End Enum
    Public Enum InterfaceGetewayType
        Automatically = 0
        InterfaceName = 1
        CustomIP = 2
    End Enum
    ''' <summary>
    ''' NotUsed is -1, below the four real choices 0 to 3.
    ''' </summary>
    Public Enum PPPcallerIDType
        NotUsed = -1
        IP_Address = 0
        MAC_Address = 1
        ReadFromFirstConnection = 2
        OperatorsChoice = 3
    End Enum


    ''' <summary>
    ''' AddRange and AddPool name actions rather than stored values, alongside the name and the
    ''' white-IP flag.
    ''' </summary>
    Friend Enum PoolParamsInfo
        Name = 0
        IsWhiteIP = 1
        AddRange = 2
        AddPool = 3
    End Enum
    Friend Enum RangeParamType
        FirstIP = 0
        LastIP = 1
        Comment = 2
    End Enum

    ''' <summary>
    ''' Six codes, 0 to 5.
    ''' </summary>
    Friend Enum TariffClassInfo
        Automatization = 0
        Tariffication = 1
        Billing = 2
        ChangeTariffConditions = 3
        Options = 4
        Services = 5
    End Enum
    Friend Enum TariffParamsInfo
        Name = 0
        SubscriptionFee = 1
        PortFee = 2
        InputTrafficCost = 3
        OutputTrafficCost = 4
        Credit = 5
        CreditSpeedProz = 6
        CreditSpeedType = 7
        PaymentType = 8
        TarifficationPeriodType = 9
        TarifficationMonthPeriod = 10
        TariffFeeDay = 11
        PayIfActive = 12
        MinTrafficForSubscriptionFee = 13
        PartialFee = 14
        PayIfStoped = 15
        BlockIfNoMoneyToFee = 16
        AfterLeaveTariffRecalculateBalance = 17
        FullFeeAtFirstMonth = 18
        UseTariffFeeTime = 19
        FeeTime = 20
        SpeedWhenBlockedType = 21
        SpeedWhenBlocked = 22
        FreeTraffic = 23
        PeriodLen = 24
        AfterBlockMonthPaymentNeeded = 25
        PartialFeeType = 26
        PartialFeeAfterDays = 27
        UseBlockTariff = 28
        SimpleQueueParent = 29
        PortFeeMaxDays = 30
        PayIfstopedDays = 31
        PayIfStopedType = 32
        FreeTime = 33
        Note = 34
        GracePeriod = 35
        AfterEndTarifUseRecalculate = 36
        NoPayAtLastDays = 37
    End Enum
    Friend Enum TariffOptionsSetDataInfo
        TariffDescr = 0
        ContractPreffix = 1
        MakeStaticMACOnly = 2
        NoWriteGetway = 3
        LinkedPool = 4
        LinkedPool2 = 5
        PPPprofile = 6
        PPPprofile2 = 7
        LocalInterface = 8
        OutInterface = 9
        Information = 10
    End Enum
    ''' <summary>
    ''' Members 1 to 7 have the same names and numbers as members 1 to 7 of TurboSetDataInfo and
    ''' GroupAutomatizationSetDataInfo.
    ''' </summary>
    Friend Enum TariffAutomatizationSetDataInfo
        PPPcallerID = 0
        UseScripts = 1
        OnScript = 2
        OffScript = 3
        UseTelnets = 4
        TelnetConnection = 5
        TelnetOnCommands = 6
        TelnetOffCommands = 7
        AutoAddClients = 8
        Add_AutoAddRanges = 9
        Remove_AutoAddRanges = 10
    End Enum
    Friend Enum TariffConditionsSetDataInfo
        ChangeTarifCost = 0
        GetoutPeriod = 1
        GetoutAfterPeriod = 2
        ResetTrafficAfterSetTarif = 3
        RefreshIP = 4
        TariffsToChange = 5
    End Enum
    Friend Enum TariffBillingSetDataInfo
        DefaultBalance = 0
        DefaultBalanceAlgoritm = 1
        BlockWithoutAgent = 2
        InputTrafWithOutput = 3
        UseTimePay = 4
        VariableTrafficCost = 5
    End Enum
    Friend Enum TariffServicesSetDataInfo
        ReservingEnabled = 0
        TurboEnabled = 1
        DelayedFeeEnabled = 2
        UseSMS = 3
        UseEmail = 4
        GroupOnBalance = 5
        LinkedReservation = 6
        LinkedTurbo = 7
        LinkedDelayedPay = 8
        UseTemporaryAccess = 9
        TemporaryAccessLength = 10
        TemporaryAccessMaxStartCount = 11
        LinkedTemporaryAccess = 12
    End Enum
    ''' <summary>
    ''' Starts at 1, so 0 names no member. Codes 1 to 7 match the same-named members of
    ''' TariffAutomatizationSetDataInfo.
    ''' </summary>
    Friend Enum TurboSetDataInfo
        UseScripts = 1
        OnScript = 2
        OffScript = 3
        UseTelnets = 4
        TelnetConnection = 5
        TelnetOnCommands = 6
        TelnetOffCommands = 7
        Enabled = 8
        TurboLen = 9
        BurstRx = 10
        BurstTx = 11
        BurstType = 12
        TurboPause = 13
        TurboCost = 14
        PaymentType = 15
    End Enum
    ''' <summary>
    ''' Public, unlike most selector enums here, and it starts at 1, so 0 names no member.
    ''' </summary>
    Public Enum InformingSetDataInfo
        Enabled = 1
        Comment = 2
        StartCost = 3
        SubscriptionFee = 4
        PaymentType = 5
        TarifficationPeriod = 6
        TarifficationMonthPeriod = 7
        PeriodLen = 8
        PartialFee = 9
        AfterStopServiceRecalculateBalance = 10
        PayIfStoped = 11
        ServiceFeeDay = 12
    End Enum
    Friend Enum GroupClassInfo
        Automatization = 0
        Options = 1
    End Enum
    ''' <summary>
    ''' Codes 1 to 10 share names and numbers with TariffAutomatizationSetDataInfo, but 0 means
    ''' AutoAddClientsOnlyOnCreate here rather than PPPcallerID, and Name adds code 11.
    ''' </summary>
    Friend Enum GroupAutomatizationSetDataInfo
        AutoAddClientsOnlyOnCreate = 0
        UseScripts = 1
        OnScript = 2
        OffScript = 3
        UseTelnets = 4
        TelnetConnection = 5
        TelnetOnCommands = 6
        TelnetOffCommands = 7
        AutoAddClients = 8
        Add_AutoAddRanges = 9
        Remove_AutoAddRanges = 10
        Name = 11
    End Enum
    ''' <summary>
    ''' Members that share names with TariffOptionsSetDataInfo carry different numbers
    ''' (ContractPreffix is 0 here, 1 there), so these codes cannot be reused across the two enums.
    ''' </summary>
    Friend Enum GroupOptionsSetDataInfo
        ContractPreffix = 0
        LinkedPool = 1
        LinkedPool2 = 2
        PPPprofile = 3
        PPPprofile2 = 4
        LocalInterface = 5
        OutInterface = 6
        Information = 7
        RemoveBallanceAdressListWhenClientOffline = 8
        GuaranteedSpeed = 9
        UseGuaranteedSpeed = 10
        GuaranteedSpeedAlgoritm = 11
        UseTotalSpeed = 12
        TotalSpeedPercent = 13
        BlockWithoutMikroAgent = 14
        WriteGetwayForPPP = 15
        UseInterfaceSpeedLimit = 16
        InputTrafficWithOutput = 17
        DisablePortWhenClientBlocked = 18
        AutomaticWEBauth = 19
        WriteClientsToACL = 20
        WriteDHCPclientID = 21
        GetUsersFirstMAC = 22
        DHCPserver = 23
        SimpleQueueKind = 24
        SimpleQueueTotalQueueType = 25
        SyncToUserManager = 26
        UserManagerCustomer = 27
        NoDHCPandARPForPPP = 28
        UserManagerProfile = 29
        UserManagerChangeUserState = 30
    End Enum

    ''' <summary>
    ''' Mixes value selectors with the actions AddInterval and RemoveInterval in one code range.
    ''' </summary>
    Friend Enum SpeedAndTimeIntervalType
        InputSpeedLimit = 0
        OutputSpeedLimit = 1
        Priority = 2
        Comment = 3
        StartHour = 4
        EndHour = 5
        AddInterval = 6
        RemoveInterval = 7
        Access = 8
        DayOfWeek = 9
    End Enum
    Friend Enum SpeedLimitsInfoParams
        InputSpeedLimit = 0
        OutputSpeedLimit = 1
        Burst = 2
        BurstLength = 3
        UsePersonalSpeedLimits = 4
        GuaranteedSpeed = 5
        UseGuaranteedSpeed = 6
        GuaranteedSpeedAlgoritm = 7
        UseTimeVaryingSpeed = 8
        Priority = 9
        UseSpeedLimits = 10
        UseFakeLimits = 11
        FakeTopRx = 12
        FakeTopTx = 13
        SimpleQueueKind = 14
        HideTrafficLimits = 15
    End Enum
    Friend Enum ScheduledPayingType
        PayDate = 0
        PaySize = 1
        Comment = 2
        Period = 3
    End Enum
    Friend Enum ServiceHandlerDataInfo
        PersonalFee = 0
        PersonalFeeAlgoritm = 1
        PersonalFeeAutoDisable = 2
        PersonalFeeAutoDisableDate = 3
        PersonalFeeDisableAtTariffChanged = 4
    End Enum
    Friend Enum BillingDatesParams
        StartDate = 0
        StopDate = 1
    End Enum
    ''' <summary>
    ''' Codes 0 to 17 without gaps.
    ''' </summary>
    Friend Enum BillingSetDataInfo
        Tariff = 0
        NextTariff = 1
        NextTariffChangeDate = 2
        Group = 3
        PersonalCredit = 4
        PersonalCreditAlgoritm = 5
        PersonalFee = 6
        PersonalFeeAlgoritm = 7
        OutInterface = 8
        PersonalCreditAutoDisable = 9
        PersonalFeeAutoDisable = 10
        PersonalCreditAutoDisableDate = 11
        PersonalFeeAutoDisableDate = 12
        CreationDate = 13
        WAN_Interface = 14
        PersonalCreditDisableAtTariffChanged = 15
        PersonalFeeDisableAtTariffChanged = 16
        MoneyAccount = 17
    End Enum

    ''' <summary>
    ''' Six codes, one for each direction (incoming, outgoing) in each period (day, month, all).
    ''' </summary>
    Friend Enum TrafficType
        DayIncoming = 0
        DayOutgoing = 1
        MonthIncoming = 2
        MonthOutgoing = 3
        AllIncoming = 4
        AllOutgoing = 5
    End Enum
    ''' <summary>
    ''' Declared out of numeric order with All first, but because the values are explicit, Day is
    ''' still 0, Month 1 and All 2.
    ''' </summary>
    Friend Enum ResetTrafficPeriod
        All = 2
        Day = 0
        Month = 1
    End Enum
    Friend Enum RADIUS_Attr_Type
        Name = 0
        Value = 1
    End Enum
    Friend Enum MikroTikParams
        IP = 0
        Port = 1
        Login = 2
        Password = 3
        Enabled = 4
        Comment = 5
        Name = 6
        LocationInfo = 7
    End Enum
    Friend Enum TelnetParams
        Name = 0
        IP = 1
        Port = 2
        Login = 3
        Password = 4
        Enabled = 5
        Comment = 6
        Send = 7
        IsSSH = 8
        Timeout = 9
    End Enum
    Friend Enum SMS_SchedulerParams
        SMSText = 0
        Client = 1
        SendTime = 2
        IgnoreQuietTime = 3
        Phone = 4
        OnlyToMessangers = 5
    End Enum

    ''' <summary>
    ''' Two codes, 0 for daily limits and 1 for monthly limits.
    ''' </summary>
    Friend Enum TrafficLimitsType
        DayLimits = 0
        MonthLimits = 1
    End Enum
    ''' <summary>
    ''' Codes 0 to 9 without gaps.
    ''' </summary>
    Friend Enum TrafficLimitsSetDataInfo
        MaxPeriodTraffic = 0
        StepInputSpeed = 1
        StepOutputSpeed = 2
        StepPriority = 3
        MinInputLimit = 4
        MinOutputLimit = 5
        MinPriority = 6
        ResetTrafficOn1stDayInMonth = 7
        BlockOnZero = 8
        CurPeriodStart = 9
    End Enum
End Class
