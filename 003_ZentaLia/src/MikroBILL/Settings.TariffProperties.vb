' Holds tariff and group settings and the billing switches. TarifInfo keeps per-router queue IDs
' in lists keyed by TikName and finds the routers that list this tariff's GUID. It also resolves
' linked reservation, turbo, delayed-fee and friendly-access records lazily and caches them;
' changing a Linked* GUID clears the matching cache so the next read looks it up again. Both
' TarifInfo constructors fill every field with the same defaults, and the parameterised one then
' applies its arguments. BillSettings is a set of flags, and GroupInfo keeps upper-case copies of
' its name and queue kind and turns small GUIDs into random ones.
Imports System.Drawing.Drawing2D
Imports MySqlConnector
Imports Newtonsoft.Json
Imports MikroBILL.Core_Base
Imports MikroBILL.Payments

Namespace ZentaLia
Partial Class Settings
    Partial Friend Class TarifInfo
        ''' <summary>
        ''' Type of DayOrMonthCost; both constructors start a tariff at Everymonth.
        ''' </summary>
        Friend Enum TariffPaymentType
            Everyday                        'Каждый день
            DevideByDaysAtMonth             'Деление абонплаты на длину месяца
            AtSelectedDay                   'В выбранный день
            FromCreationDate                'В дату создания
            Everymonth                      'В 1-е число каждого месяца
        End Enum
        ''' <summary>
        ''' Type of PayIfStopedType; new tariffs default to ByOrder.
        ''' </summary>
        Friend Enum DaysToFullPayType
            ByOrder                         'По порядку
            ForYear                         'За год
        End Enum
        ''' <summary>
        ''' Type of DayOrMonth2; new tariffs default to DateToDate, with PeriodLen 30.
        ''' </summary>
        Friend Enum TariffPaymentPerion
            DateToDate                      'От даты до даты
            FreeLen                         'Свободная длина месяца
        End Enum

        ''' <summary>
        ''' Type of TarifFeeTime; both constructors set ModeDefault, with _FeeTime "00:00" and both
        ''' FeeDivSecs values at zero.
        ''' </summary>
        Public Enum TarifFeeTimeType
            ModeDefault             'По умолчанию, после последнего пополнения счета
            AsPrevPayment           'Как в предыдущий раз
            SelectTime              'Выбранное время
        End Enum

        ''' <summary>
        ''' Scans PCQ_UP_ID from the end, so with duplicate TikName entries the one at the highest
        ''' index wins, and Nothing slots are skipped. Returns "" when nothing matches and also when
        ''' an exception is logged, so callers cannot tell "no ID" from "lookup failed". Example:
        ''' entries ("q1",5) then ("q2",5) give "q2" for TikName 5.
        ''' </summary>
        Friend Function GetPCQ_UP_ID(ByVal TikName As Long) As String
            Try
                For ic As Short = PCQ_UP_ID.Count - 1 To 0 Step -1
                    If IsNothing(PCQ_UP_ID(ic)) = False Then
                        If PCQ_UP_ID(ic).TikName = TikName Then
                            Return PCQ_UP_ID(ic).ID
                        End If
                    End If
                Next
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
            Return ""
        End Function
        ''' <summary>
        ''' Upserts or deletes the download ID for one TikName. Only the first match from the end is
        ''' touched: a non-empty ID overwrites it and an empty ID removes it. Exit Sub then stops
        ''' the loop, so RemoveAt never shifts an index still to be visited. With no match, a new
        ''' entry is appended, even when ID is empty. Example: [("a",1),("b",2)] with ("",2) becomes
        ''' [("a",1)]; with ("c",3) it becomes three entries.
        ''' </summary>
        Friend Sub SetPCQ_DOWN_ID(ByVal ID As String, ByVal TikName As Long)
            Try
                For ic As Short = PCQ_DOWN_ID.Count - 1 To 0 Step -1
                    If Not IsNothing(PCQ_DOWN_ID(ic)) Then
                        If PCQ_DOWN_ID(ic).TikName = TikName Then
                            ' A Nothing ID throws here only when a match exists; the Catch logs it
                            ' and the list is left unchanged.
                            If ID.Length > 0 Then
                                PCQ_DOWN_ID(ic).ID = ID
                            Else
                                PCQ_DOWN_ID.RemoveAt(ic)
                            End If
                            Exit Sub
                        End If
                    End If
                Next
                PCQ_DOWN_ID.Add(New IDsAndTiks4(ID, TikName))
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
        End Sub
        ''' <summary>
        ''' Same reverse search as GetPCQ_UP_ID, but over PCQ_DOWN_ID. SetPCQ_DOWN_ID can store an
        ''' empty ID, so "" may also mean a stored empty entry.
        ''' </summary>
        Friend Function GetPCQ_DOWN_ID(ByVal TikName As Long) As String
            Try
                For ic As Short = PCQ_DOWN_ID.Count - 1 To 0 Step -1
                    If IsNothing(PCQ_DOWN_ID(ic)) = False Then
                        If PCQ_DOWN_ID(ic).TikName = TikName Then
                            Return PCQ_DOWN_ID(ic).ID
                        End If
                    End If
                Next
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
            Return ""
        End Function

        ''' <summary>
        ''' Returns the index of the first ConnectParams entry whose LinkedTarifs contains this
        ''' tariff's GUID, or -1. If several routers list the tariff, the lowest index wins, the
        ''' same entry LinkedToTik describes.
        ''' </summary>
        Friend ReadOnly Property FindLinkedTikIndex As Integer
            Get
                For i As Integer = 0 To MyParams.ConnectParams.Count - 1
                    If MyParams.ConnectParams(i).LinkedTarifs.IndexOf(GUID) > -1 Then Return i
                Next
                Return -1
            End Get
        End Property

        ''' <summary>
        ''' The tiny threshold makes zero, and any float noise near zero, count as off: 0 gives
        ''' False, 0.5 gives True, and negatives give False.
        ''' </summary>
        Friend ReadOnly Property AccessWhenBlocked As Boolean
            Get
                Return AccessWhenBlockedSpeedPercent > 0.000000001
            End Get
        End Property
        ''' <summary>
        ''' Writing 0 stores 100, the same value the constructors put straight into
        ''' _CreditSpeedProz. So a zero percent can never be stored through the property: set 0
        ''' reads back 100, set 40 reads back 40.
        ''' </summary>
        Public Property CreditSpeedProz As Single
            Set(value As Single)
                If value = 0 Then value = 100
                _CreditSpeedProz = value
            End Set
            Get
                Return _CreditSpeedProz
            End Get
        End Property

        Friend Property DayOrMonthCost As TariffPaymentType
            Get
                Return _DayOrMonthCost
            End Get
            Set(value As TariffPaymentType)
                _DayOrMonthCost = value
            End Set
        End Property

        ''' <summary>
        ''' Type of PartPayType; new tariffs use Always, with PartPayAfterDays preset to 15 and
        ''' PartPay on.
        ''' </summary>
        Public Enum PartPayTypeInfo
            Always                               'Заморозка истечении периода
            AfterNdays                           'После N дней от окончания периода
        End Enum

        Friend Property UseCallerID As Boolean
            Get
                Return _UseCallerID
            End Get
            Set(value As Boolean)
                _UseCallerID = value
            End Set
        End Property

        Friend Property CallerIDMode As Integer
            Get
                Return _CallerIDMode
            End Get
            Set(value As Integer)
                _CallerIDMode = value
            End Set
        End Property

        Friend Property OutInterface As String = ""
        Friend Property DefInterface As String = ""

        Friend Property OutInterface2 As String = ""

        Friend Property ReservingEnabled As Boolean = False

        ''' <summary>
        ''' A different GUID drops the cached _Reserving so the Reserving getter resolves the new
        ''' link on its next read. Writing the same GUID keeps the cache.
        ''' </summary>
        Friend Property LinkedReservation As Long
            Get
                Return _LinkedReservation
            End Get
            Set(value As Long)
                If value <> _LinkedReservation Then
                    _Reserving = Nothing
                End If
                _LinkedReservation = value
            End Set
        End Property

        ''' <summary>
        ''' Resolves LinkedReservation on first read and caches the result. When no reservation
        ''' matches, MyParams.NullReservation is cached, so a reservation that appears later is not
        ''' picked up until LinkedReservation changes. The setter stores only value.GUID, not the
        ''' object, and a Nothing value throws.
        ''' </summary>
        Friend Property Reserving As Settings.ReservingInfo
            Get
                If IsNothing(_Reserving) Then
                    Dim CR As Settings.ReservingInfo = FindReservationFromGUID(LinkedReservation)
                    If IsNothing(CR) Then
                        _Reserving = MyParams.NullReservation
                        Return _Reserving
                    Else
                        _Reserving = CR
                        Return CR
                    End If
                End If
                Return _Reserving
            End Get
            Set(value As Settings.ReservingInfo)
                LinkedReservation = value.GUID
            End Set
        End Property

        ''' <summary>
        ''' Uses the same first-match search as FindLinkedTikIndex but returns "IP:Port" of that
        ''' connection, or "" when no router lists this tariff.
        ''' </summary>
        Friend ReadOnly Property LinkedToTik As String
            Get
                For i As Integer = 0 To MyParams.ConnectParams.Count - 1
                    If MyParams.ConnectParams(i).LinkedTarifs.IndexOf(GUID) > -1 Then Return MyParams.ConnectParams(i).IP & ":" & MyParams.ConnectParams(i).Port
                Next
                Return ""
            End Get
        End Property

        Friend Property PayTime As PayTimeInfo
            Get
                Return _PayTime
            End Get
            Set(value As PayTimeInfo)
                _PayTime = value
            End Set
        End Property

        ''' <summary>
        ''' Changing the turbo link clears _Turbo so the Turbo getter looks up the new GUID; the
        ''' same value keeps the cache.
        ''' </summary>
        Friend Property LinkedTurbo As Long
            Get
                Return _LinkedTurbo
            End Get
            Set(value As Long)
                If value <> _LinkedTurbo Then
                    _Turbo = Nothing
                End If
                _LinkedTurbo = value
            End Set
        End Property

        ''' <summary>
        ''' Same invalidation rule as LinkedTurbo, applied to the cached _DelayedFee.
        ''' </summary>
        Friend Property LinkedDelayedPay As Long
            Get
                Return _LinkedDelayedPay
            End Get
            Set(value As Long)
                If value <> _LinkedDelayedPay Then
                    _DelayedFee = Nothing
                End If
                _LinkedDelayedPay = value
            End Set
        End Property

        ''' <summary>
        ''' Reads as False whenever LinkedTurbo is below 10000, including the default 0, whatever
        ''' the stored flag says. Example: _TurboEnabled True with LinkedTurbo 0 reads False, and
        ''' with LinkedTurbo 12345 reads True. The setter always stores the flag, so it takes effect
        ''' once a link is set.
        ''' </summary>
        Friend Property TurboEnabled As Boolean
            Get
                If LinkedTurbo < 10000 Then
                    Return False
                Else
                    Return _TurboEnabled
                End If
            End Get
            Set(value As Boolean)
                _TurboEnabled = value
            End Set
        End Property

        ''' <summary>
        ''' Same gate as TurboEnabled: the stored flag only counts when LinkedDelayedPay is at least
        ''' 10000.
        ''' </summary>
        Friend Property DelayedFeeEnabled As Boolean
            Get
                If LinkedDelayedPay < 10000 Then
                    Return False
                Else
                    Return _DelayedFeeEnabled
                End If
            End Get
            Set(value As Boolean)
                _DelayedFeeEnabled = value
            End Set
        End Property

        ''' <summary>
        ''' Looks up LinkedTurbo once and caches the hit. On a miss it caches a fresh default
        ''' TurboInfo, so later reads return that same object without searching again until
        ''' LinkedTurbo changes.
        ''' </summary>
        Public ReadOnly Property Turbo As TurboInfo
            Get
                If IsNothing(_Turbo) Then
                    Dim CT As TurboInfo = FindTurboFromGUID(LinkedTurbo)
                    If Not IsNothing(CT) Then
                        _Turbo = CT
                        Return CT
                    End If
                    _Turbo = New TurboInfo()
                    Return _Turbo
                End If
                Return _Turbo
            End Get
        End Property

        ''' <summary>
        ''' Unlike Turbo, nothing clears this cache. Each read instead checks that the cached
        ''' service's GUID still equals LinkedFriendlyAccess and searches again when it does not. On
        ''' a miss, a new CustomServiceInfo with FriendlyInformer off is cached and returned. It is
        ''' reused on the next read only if its GUID happens to equal the link; otherwise the search
        ''' repeats. The default link is -1.
        ''' </summary>
        Public ReadOnly Property FriendlyAccess As CustomServiceInfo
            Get
                If Not IsNothing(_CurFrienlyAccess) Then
                    If _CurFrienlyAccess.GUID = LinkedFriendlyAccess Then
                        Return _CurFrienlyAccess

                    End If
                End If
                Dim CT As CustomServiceInfo = FindServiceIndexFromGUID(LinkedFriendlyAccess)
                If Not IsNothing(CT) Then
                    _CurFrienlyAccess = CT
                    Return CT
                Else
                    _CurFrienlyAccess = New CustomServiceInfo
                    _CurFrienlyAccess.FriendlyInformer = False
                End If
                Return _CurFrienlyAccess
            End Get
        End Property

        ''' <summary>
        ''' Same lazy pattern as Turbo: a miss caches a new DelayedFeeInfo, which stays until
        ''' LinkedDelayedPay changes.
        ''' </summary>
        Friend ReadOnly Property DelayedFee As DelayedFeeInfo
            Get
                If IsNothing(_DelayedFee) Then
                    Dim CT As DelayedFeeInfo = FindDelayedPayFromGUID(LinkedDelayedPay)
                    If Not IsNothing(CT) Then
                        _DelayedFee = CT
                        Return CT
                    End If
                    _DelayedFee = New DelayedFeeInfo
                    Return _DelayedFee
                End If
                Return _DelayedFee
            End Get
        End Property

        ''' <summary>
        ''' Both constructors start this at True, so a newly built tariff is flagged for a
        ''' speed-limit update.
        ''' </summary>
        Friend Property NeedToUpdateSpeedLimits As Boolean
            Get
                Return _NeedToUpdateSpeedLimits
            End Get
            Set(value As Boolean)
                _NeedToUpdateSpeedLimits = value
            End Set
        End Property

        ''' <summary>
        ''' Every "||" is replaced with "''" on write, so "a||b" is stored as "a''b". The
        ''' constructors write TarifDescr_ directly and bypass this. A Nothing value throws.
        ''' </summary>
        Friend Property TarifDescr As String
            Get
                Return TarifDescr_
            End Get
            Set(value As String)
                TarifDescr_ = value.Replace("||", "''")
            End Set
        End Property

        ''' <summary>
        ''' Applies the full default set first and only then the arguments, so defaults never
        ''' overwrite them. DayCost_ arrives as text and goes through CSng, which uses the current
        ''' culture's decimal separator. Text that is not a number throws InvalidCastException, and
        ''' nothing here catches it.
        ''' </summary>
        Public Sub New(ByVal Name_ As String, ByVal TrafficCost_ As Single,
                           ByVal DayCost_ As String, ByVal DayOrMonthCost_ As TariffPaymentType,
                           ByVal NoCheckTraffic_ As Boolean, ByVal Credit_ As Single,
                           ByVal PayIfActive_ As Boolean, ByVal DefaultBallance_ As Decimal)
            Ind = 0
            NameUP = ""
            _CleanName = ""
            Note = ""
            NoPayOnLowerTariff = False
            UpdatedSkatProfile = False
            SKAT_DPI_Name = ""
            UserSideTariffID = -1
            NoPayAtTheEnd = 0
            UseBlockTariff = True
            EnterTariffServicesListGUIDs = New List(Of Long)
            EnterTariffServicesListGUIDs2 = New List(Of Long)
            LeaveTariffServicesListGUIDs = New List(Of Long)
            LeaveTariffServicesListGUIDs2 = New List(Of Long)
            ClientStartServicesListGUIDs = New List(Of Long)
            ClientStartServicesListGUIDs2 = New List(Of Long)
            ClientStopServicesListGUIDs = New List(Of Long)
            ClientStopServicesListGUIDs2 = New List(Of Long)
            FeeAfterNpays = 0
            _Name = ""
            GUID_ = 0
            RADIUS_Attributes = New List(Of RADIUS_Attribute_Info)
            _SetRx = 0
            _SetTx = 0
            SimpleQueueParent = ""
            SQkind_UP = "SFQ"
            _SQkind = "sfq"
            UseTelnet = False
            _TelnetConnection = 0
            TelnetOnCommands = ""
            TelnetOffCommands = ""
            UseScript = False
            LinkedOnScriptGUID = 0
            LinkedOffScriptGUID = 0
            CorrectBallanceOnPrePayment = False
            AfterBlockMonthPaymentNeeded = False
            PlanedStartAtFirst = False
            PlanedStartAtFirstSize = 3
            QueueTree_BLOCKED = False
            QueueTree_CREDIT = False
            QueueTree_TURBO = False
            UserManagerProfile = ""
            UseFriendlyAccess = False
            _LinkedFriendlyAccess = -1
            TarifFeeTime = TarifFeeTimeType.ModeDefault
            FeeDivSecs = 0
            FeeDivSecs2 = 0
            _FeeTime = "00:00"
            PCQ_Blocled_UP_ID = New List(Of IDsAndTiks4)
            PCQ_Blocled_DOWN_ID = New List(Of IDsAndTiks4)
            PCQ_Credit_UP_ID = New List(Of IDsAndTiks4)
            PCQ_Credit_DOWN_ID = New List(Of IDsAndTiks4)
            PCQ_Turbo_UP_ID = New List(Of IDsAndTiks4)
            PCQ_Turbo_DOWN_ID = New List(Of IDsAndTiks4)
            PCQ_UP_ID = New List(Of IDsAndTiks4)
            PCQ_DOWN_ID = New List(Of IDsAndTiks4)
            AccessWhenBlockedSpeedPercent = 0
            AccessWhenBlockedType = 0
            _CreditSpeedProz = 100
            CreditSpeedType = 0
            MinTrafficSize = 0
            GetoutAfterPeriod = True
            ContractPreffix = ""
            Archive = False
            Credit = 0
            MakeStaticMACOnly = True
            RefreshIP = False
            TrafficCost = 0
            TrafficCostOut = 0
            DayCost = 0
            PayIfStoped = False
            ' Set here as a default, then replaced below by DayOrMonthCost_.
            _DayOrMonthCost = TariffPaymentType.Everymonth
            PeriodLen = 30
            DayOrMonth2 = TariffPaymentPerion.DateToDate
            PayIfActive = False
            DefaultBallance = 0
            TIGroup = False
            LinkedAdrList = ""
            _UseCallerID = False
            _CallerIDMode = 0
            AlwaysFullPay = False
            BlockIfNoMoneyToPay = False
            Information = ""
            FreeTraffic = 0
            FreeTime = 0
            PartPayAfterBlock = False
            GroupOnBallance = False
            PartPay = True
            PartPayType = PartPayTypeInfo.Always
            PartPayAfterDays = 15
            BlockWithoutAgent = False
            PPPprofile = ""
            PPPprofile2 = ""
            NoWriteGetway = False
            InputTrafWithOutput = False
            AfterChangeTarifUseRecalculate = False
            AfterEndTarifUseRecalculate = False
            TarifFeeDate = 1
            UsersFromTarif = New List(Of User)
            DefaultBallanceOption = False
            _LinkedReservation = 0
            _Reserving = Nothing
            _PayTime = PayTimeInfo.PreFee
            PortPay = 0
            PortFeeMaxDays = 999
            PayIfstopedDays = 0
            PayIfStopedType = DaysToFullPayType.ByOrder
            AutoAddClients = False
            AutoAddRanges = New List(Of IPRange)
            LinkedPoolGUID = 0
            LinkedPoolGUID2 = 0
            _LinkedTurbo = 0
            _LinkedDelayedPay = 0
            _TurboEnabled = False
            _DelayedFeeEnabled = False
            _Turbo = Nothing
            _CurFrienlyAccess = Nothing
            _DelayedFee = Nothing
            _NeedToUpdateSpeedLimits = True
            LimitsOnOFF = False
            UseFakeLimits = False
            HideTrafficLimits = False
            Priority = 8
            ' Empty arrays rather than Nothing, so length checks work on a new plan.
            TimeBilling = New User.TimeBillingInfo(New Single() {}, New Single() {}, New Single() {}, New String() {}, New String() {}, New Boolean() {})
            TimeBilling2 = New User.TimeBillingInfo(New Single() {}, New Single() {}, New Single() {}, New String() {}, New String() {}, New Boolean() {})
            ' MonthTrafLimits and DayTrafLimits get the same argument list, so both start from
            ' identical values.
            MonthTrafLimits = New User.MonthLimits(0, Nothing, 0, 0, 0.0!, 0, 0, 8, False, 0, 0)
            DayTrafLimits = New User.DayLimits(0, Nothing, 0, 0, 0.0!, 0, 0, 8, False, 0, 0)
            ThisIsBlocker = False
            ChangeTarifCost = 0
            ChangeTarifTerms2 = 0
            TarifsToChange = New List(Of Long)
            TarifDescr_ = ""
            NeedToSync = False

            ' Name is assigned through its property, not through _Name, so whatever that setter
            ' derives is applied to the argument.
            Name = Name_
            DayCost = CSng(DayCost_)
            _DayOrMonthCost = DayOrMonthCost_
            TrafficCost = TrafficCost_
            Credit = Credit_
            PayIfActive = PayIfActive_
            DefaultBallance = DefaultBallance_
            GUID = 0
        End Sub
        ''' <summary>
        ''' Sets the same defaults as the parameterised constructor, line for line. A new field
        ''' needs its default added in both places, or the two ways of creating a tariff will
        ''' differ.
        ''' </summary>
        Sub New()
            Ind = 0
            NameUP = ""
            _CleanName = ""
            Note = ""
            NoPayOnLowerTariff = False
            UpdatedSkatProfile = False
            SKAT_DPI_Name = ""
            UserSideTariffID = -1
            NoPayAtTheEnd = 0
            UseBlockTariff = True
            EnterTariffServicesListGUIDs = New List(Of Long)
            EnterTariffServicesListGUIDs2 = New List(Of Long)
            LeaveTariffServicesListGUIDs = New List(Of Long)
            LeaveTariffServicesListGUIDs2 = New List(Of Long)
            ClientStartServicesListGUIDs = New List(Of Long)
            ClientStartServicesListGUIDs2 = New List(Of Long)
            ClientStopServicesListGUIDs = New List(Of Long)
            ClientStopServicesListGUIDs2 = New List(Of Long)
            FeeAfterNpays = 0
            _Name = ""
            GUID_ = 0
            RADIUS_Attributes = New List(Of RADIUS_Attribute_Info)
            _SetRx = 0
            _SetTx = 0
            SimpleQueueParent = ""
            SQkind_UP = "SFQ"
            _SQkind = "sfq"
            UseTelnet = False
            _TelnetConnection = 0
            TelnetOnCommands = ""
            TelnetOffCommands = ""
            UseScript = False
            LinkedOnScriptGUID = 0
            LinkedOffScriptGUID = 0
            CorrectBallanceOnPrePayment = False
            AfterBlockMonthPaymentNeeded = False
            PlanedStartAtFirst = False
            PlanedStartAtFirstSize = 3
            QueueTree_BLOCKED = False
            QueueTree_CREDIT = False
            QueueTree_TURBO = False
            UserManagerProfile = ""
            UseFriendlyAccess = False
            _LinkedFriendlyAccess = -1
            TarifFeeTime = TarifFeeTimeType.ModeDefault
            FeeDivSecs = 0
            FeeDivSecs2 = 0
            _FeeTime = "00:00"
            PCQ_Blocled_UP_ID = New List(Of IDsAndTiks4)
            PCQ_Blocled_DOWN_ID = New List(Of IDsAndTiks4)
            PCQ_Credit_UP_ID = New List(Of IDsAndTiks4)
            PCQ_Credit_DOWN_ID = New List(Of IDsAndTiks4)
            PCQ_Turbo_UP_ID = New List(Of IDsAndTiks4)
            PCQ_Turbo_DOWN_ID = New List(Of IDsAndTiks4)
            PCQ_UP_ID = New List(Of IDsAndTiks4)
            PCQ_DOWN_ID = New List(Of IDsAndTiks4)
            AccessWhenBlockedSpeedPercent = 0
            AccessWhenBlockedType = 0
            ' Written directly, so the property's 0-to-100 rule is not involved; 100 is already
            ' its default.
            _CreditSpeedProz = 100
            CreditSpeedType = 0
            MinTrafficSize = 0
            GetoutAfterPeriod = True
            ContractPreffix = ""
            Archive = False
            Credit = 0
            MakeStaticMACOnly = True
            RefreshIP = False
            TrafficCost = 0
            TrafficCostOut = 0
            DayCost = 0
            PayIfStoped = False
            _DayOrMonthCost = TariffPaymentType.Everymonth
            PeriodLen = 30
            DayOrMonth2 = TariffPaymentPerion.DateToDate
            PayIfActive = False
            DefaultBallance = 0
            TIGroup = False
            LinkedAdrList = ""
            _UseCallerID = False
            _CallerIDMode = 0
            AlwaysFullPay = False
            BlockIfNoMoneyToPay = False
            Information = ""
            FreeTraffic = 0
            FreeTime = 0
            PartPayAfterBlock = False
            GroupOnBallance = False
            PartPay = True
            PartPayType = PartPayTypeInfo.Always
            PartPayAfterDays = 15
            BlockWithoutAgent = False
            PPPprofile = ""
            PPPprofile2 = ""
            NoWriteGetway = False
            InputTrafWithOutput = False
            AfterChangeTarifUseRecalculate = False
            AfterEndTarifUseRecalculate = False
            TarifFeeDate = 1
            ' Starts empty so code can add users without a Nothing check.
            UsersFromTarif = New List(Of User)
            DefaultBallanceOption = False
            _LinkedReservation = 0
            _Reserving = Nothing
            _PayTime = PayTimeInfo.PreFee
            PortPay = 0
            PortFeeMaxDays = 999
            PayIfstopedDays = 0
            PayIfStopedType = DaysToFullPayType.ByOrder
            AutoAddClients = False
            AutoAddRanges = New List(Of IPRange)
            LinkedPoolGUID = 0
            LinkedPoolGUID2 = 0
            _LinkedTurbo = 0
            _LinkedDelayedPay = 0
            _TurboEnabled = False
            _DelayedFeeEnabled = False
            _Turbo = Nothing
            _CurFrienlyAccess = Nothing
            _DelayedFee = Nothing
            _NeedToUpdateSpeedLimits = True
            LimitsOnOFF = False
            UseFakeLimits = False
            HideTrafficLimits = False
            Priority = 8
            TimeBilling = New User.TimeBillingInfo(New Single() {}, New Single() {}, New Single() {}, New String() {}, New String() {}, New Boolean() {})
            TimeBilling2 = New User.TimeBillingInfo(New Single() {}, New Single() {}, New Single() {}, New String() {}, New String() {}, New Boolean() {})
            MonthTrafLimits = New User.MonthLimits(0, Nothing, 0, 0, 0.0!, 0, 0, 8, False, 0, 0)
            DayTrafLimits = New User.DayLimits(0, Nothing, 0, 0, 0.0!, 0, 0, 8, False, 0, 0)
            ThisIsBlocker = False
            ChangeTarifCost = 0
            ChangeTarifTerms2 = 0
            TarifsToChange = New List(Of Long)
            TarifDescr_ = ""
            NeedToSync = False
        End Sub
    End Class

    ''' <summary>
    ''' Program-wide switches with field initialisers. UseTimeBilling and ShareTraffic start False
    ''' by the language default, SyncToTI is set False, and every other flag starts True.
    ''' </summary>
    Friend Class BillSettings
        Friend UseTimeBilling As Boolean
        Friend ShareTraffic As Boolean
        Friend CreateNATrules As Boolean = True
        Friend HardSync As Boolean = True
        Friend GenCrendals As Boolean = True
        Friend GenCrendalsIP As Boolean = True
        Friend ReadSpeed As Boolean = True
        Friend EnableKassa As Boolean = True
        Friend SyncToTI As Boolean = False
        Friend TISyncDirection As Boolean = True
    End Class

    Partial Friend Class GroupInfo
        Friend Ind As Integer
        Friend NameUP As String
        Private _Name As String
        ''' <summary>
        ''' The setter also refreshes NameUP with an upper-case copy, so comparisons can use NameUP
        ''' without converting each time. NameUP is a public field, so writing it directly breaks
        ''' that pairing. A Nothing name throws on ToUpper.
        ''' </summary>
        Public Property Name As String
            Get
                Return _Name
            End Get
            Set(value As String)
                _Name = value
                NameUP = value.ToUpper
            End Set
        End Property
        Private _GUID As Long
        ''' <summary>
        ''' Any value below 10000, including 0 and negatives, is replaced by the 14-character string
        ''' GetRandomString builds from the digits 0–9, parsed into a Long. Fourteen digits fit
        ''' easily in a Long. So assigning 5 reads back a large random number, while 123456 is kept
        ''' as is. Each small assignment produces a new number, so never compare the read-back value
        ''' with what was written.
        ''' </summary>
        Public Property GUID As Long
            Get
                Return _GUID
            End Get
            Set(value As Long)
                If value < 10000 Then
                    _GUID = CLng(GetRandomString(14, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9}))
                Else
                    _GUID = value
                End If
            End Set
        End Property

        Friend RADIUS_Attributes As List(Of RADIUS_Attribute_Info)
        Friend SQL_groups_list_Data As Object
        Friend SQL_groups_list_Data2 As Object

        Friend UseTelnet As Boolean
        Friend TelnetConnection As Long
        Friend TelnetOnCommands As String
        Friend TelnetOffCommands As String

        Friend UseScript As Boolean
        Friend LinkedOnScriptGUID As Long
        Friend LinkedOffScriptGUID As Long
        Friend ParentSMSCard As Long
        Friend ParentTelegramCard As Long
        Friend WriteToACL As Boolean
        Friend UseInterfaceSpeedLimit As Boolean
        Friend PersonalWebAuth As Boolean
        Friend DefInterface As String
        Friend OutInterface2 As String
        ''' <summary>
        ''' Backing field of DHCP_Server. It is Friend, so code can read the raw empty value that
        ''' the property hides.
        ''' </summary>
        Friend _DHCP_Server As String
        Friend LinkedPoolGUID As Long
        Friend LinkedPoolGUID2 As Long
        Friend ContractPreffix As String
        Friend Property AutoAdd As Boolean
        Friend InfineteAdrList As Boolean
        Friend Information As String
        Friend UseClientID As Boolean
        Friend AddOnlyOnCreate As Boolean
        Friend LinkedLiqpay As Long
        Friend LinkedYandex As Long
        Friend LinkedPayeer As Long
        Friend LinkedOnpay As Long
        Friend LinkedVivaWallet As Long
        Friend LinkedYaKassa As Long
        Friend LinkedSberbank As Long
        Friend LinkedClickUZ As Long
        Friend LinkediPayUA As Long
        Friend LinkedTinkoff As Long
        Friend LinkedQiwiBOX As String
        Friend LinkedPayPlug As Long
        Friend LinkedROBOKASSA As Long
        Friend LinkedProdamus As Long
        Friend LinkedBusinessRU As Long
        Friend LinkedInitPRO As Long
        Friend LinkedKITonline As Long
        Friend LinkedPayMe As Long
        Friend LinkedPayHUB As Long
        Friend LinkedModulbank As Long
        Friend LinkedRNKB As Long
        Friend LinkedAlphabank As Long
        Friend LinkedPayAnyWay As Long
        Friend LinkedPayKeeper As Long
        Friend LinkedPSB As Long
        Friend OnlySMS As Boolean
        Friend DefaultMaster As Long

        Friend Property LinkedTiks As List(Of Long)

        Friend AutoAddRanges As List(Of IPRange)
        Friend BlockWithoutAgent As Boolean
        Friend PPPprofile As String
        Friend PPPprofile2 As String
        Friend NoWriteGetway As Boolean
        Friend ChangePortStatus As Boolean
        Friend InputTrafWithOutput As Boolean
        Friend GetUsersFirstMAC As Boolean
        Friend NoDHCPandARPForPPP As Boolean
        Friend UseGroupAccount As Boolean
        Friend Balance As Single

#Disable Warning IDE1006 ' Стили именования
        Friend TotalQueueType As String
#Enable Warning IDE1006 ' Стили именования

        Friend AbsoluteSpeed As Boolean
        Friend AbsoluteSpeedProz As Single
        Friend AbsoluteSpeedType As Integer
        Friend TotalSpeed As Boolean
        Friend TotalSpeedProz As Single
        Friend SyncToUserManager As Boolean
        Friend UserManagerCustomer As String
        Friend UserManagerProfile As String
        Friend UserManagerChangeUserState As Boolean
        Friend SetInterfaceIP As Boolean

        Friend SQkind_UP As String

#Disable Warning IDE1006 ' Стили именования
        Private _SQkind As String
#Enable Warning IDE1006 ' Стили именования
        ''' <summary>
        ''' Keeps SQkind_UP as the upper-case form. TarifInfo's constructors set its pair directly
        ''' as "sfq" and "SFQ", bypassing the setter, so that pair must be kept matching by hand.
        ''' </summary>
        Friend Property SQkind As String
            Get
                Return _SQkind
            End Get
            Set(value As String)
                _SQkind = value
                SQkind_UP = value.ToUpper()
            End Set
        End Property

        ''' <summary>
        ''' An empty stored value reads back as "all"; any other value is returned unchanged. A
        ''' Nothing backing field throws on Length.
        ''' </summary>
        Friend Property DHCP_Server As String
            Get
                If _DHCP_Server.Length = 0 Then
                    Return "all"
                Else
                    Return _DHCP_Server
                End If
            End Get
            Set(value As String)
                _DHCP_Server = value
            End Set
        End Property

        ''' <summary>
        ''' Created inline, unlike most fields here, so a new group always has an empty user list
        ''' ready.
        ''' </summary>
        Friend UsersFromGroup As New List(Of User)
        Private _NeedToUpdateSpeedLimits As Boolean
        Friend Property NeedToUpdateSpeedLimits As Boolean
            Get
                Return _NeedToUpdateSpeedLimits
            End Get
            Set(value As Boolean)
                _NeedToUpdateSpeedLimits = value
            End Set
        End Property
        Public LimitsOnOFF As Boolean
        Public TopRx As Long
        Public TopTx As Long
        Public _SetRx As Long
        Public _SetTx As Long


        Public UseTimeBilling As Boolean
        Public TimeBilling As User.TimeBillingInfo

        Friend MonthTrafLimits As User.MonthLimits
        Friend DayTrafLimits As User.DayLimits


        ''' <summary>
        ''' Same IDsAndTiks4 element type as TarifInfo's PCQ lists, pairing a queue ID with a
        ''' TikName.
        ''' </summary>
        Friend DownloadTreeIDs As List(Of IDsAndTiks4)
        Friend UploadTreeIDs As List(Of IDsAndTiks4)

        Friend NeedToSync As Boolean
    End Class


End Class

End Namespace
