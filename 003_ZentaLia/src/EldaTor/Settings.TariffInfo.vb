' Defines settings record types used by the Settings class: triggers, turbo add-ons, delayed
' (promised) payments, tariffs and two payment-service account types. Five of the six types shown
' (all but TriggerInfo) hold their identifier in a GUID property whose setter replaces any value
' below 10000 with a number parsed from GetRandomString. Because of this, constructors that pass 0
' get a new identifier. The Name setters of DelayedFeeInfo and TarifInfo keep the uppercase and
' cleaned forms of the name in step with the name itself. The one real computation is
' DelayedFeeInfo.DelayedFeeLen2, which works out a user's promised-payment window in minutes from
' scheduled payments or from fees returned by BG_Fee, and falls back to a fixed number of days.
Imports Newtonsoft.Json
Imports TurboWinBoxPB

Namespace ZentaLia
Partial Class Settings

#Region "Type dec"
    Partial Friend Class TriggerInfo
        ''' <summary>
        ''' In the full constructor a parameter is also named _GUID and shadows this field, so GUID
        ''' = _GUID there hands the argument to the GUID property, not to this field.
        ''' </summary>
        Private _GUID As Long = 0
        Friend Enabled As Boolean = True
        Private _TriggerType As Integer = 0
        Private _NameUP As String = ""
        Private _Name As String = ""
        Friend LinkedObjects As New List(Of Long)
        Friend TelnetGUID As Long = 0
        Friend TelnetCommands As String = ""
        Friend ScriptGUID As Long = 0
        ''' <summary>
        ''' Raw text of the traffic limit. TrafLimNum below is its numeric form, parsed only by the
        ''' full constructor and only for trigger type 0, so assigning _TrafLimit later leaves
        ''' TrafLimNum unchanged.
        ''' </summary>
        Friend _TrafLimit As String = ""
        Friend TrafLimNum As Double = 0
        Friend TrafType As Integer = 0
        Friend TrafCalculationType As Integer = 0
        Friend TicksWithoutPing As Integer = 0
        Friend _RunsCount As Long = 0

        Sub New()

        End Sub

        ''' <summary>
        ''' Inside this body every underscore-prefixed name except _TrafLimit is an argument. GUID,
        ''' Name, TriggerType, UseScript and RunsCount are assigned through properties rather than
        ''' fields, and the Integer run count widens to Long.
        ''' </summary>
        Sub New(_GUID As Long, _Name As String, _TriggerType As Integer, _Enabled As Boolean, _TelnetGUID As Long, _TelnetCommands As String, _ScriptGUID As Long, TrafLimit_ As String, _UseScript As Boolean, _TrafType As Integer, _TrafCalculationType As Integer, _TicksWithoutPing As Integer, _RunsCount As Integer)
            GUID = _GUID
            Name = _Name
            TriggerType = _TriggerType
            Enabled = _Enabled
            TelnetGUID = _TelnetGUID
            TelnetCommands = _TelnetCommands
            ScriptGUID = _ScriptGUID
            _TrafLimit = TrafLimit_
            TrafType = _TrafType
            TrafCalculationType = _TrafCalculationType
            UseScript = _UseScript
            TicksWithoutPing = _TicksWithoutPing
            RunsCount = _RunsCount

            ' CDbl parses using the current culture after BadDecimalSeparator is swapped for
            ' GoodDecimalSeparator. Text that is still not a number makes CDbl throw
            ' InvalidCastException out of the constructor.
            If _TriggerType = 0 Then TrafLimNum = CDbl(_TrafLimit.Replace(BadDecimalSeparator, GoodDecimalSeparator))
        End Sub

    End Class

    Friend Class TurboInfo
        Private _GUID As Long = 0

        Public Property GUID As Long
            Get
                Return _GUID
            End Get
            Set(value As Long)
                ' Any value below 10000, including 0 and negatives, is discarded and replaced by
                ' CLng of GetRandomString called with length 14 and the ten digit characters.
                ' Values of 10000 or more are stored as given.
                If value < 10000 Then
                    _GUID = CLng(GetRandomString(14, "0", "1", "2", "3", "4", "5", "6", "7", "8", "9"))
                Else
                    _GUID = value
                End If
            End Set
        End Property
        ''' <summary>
        ''' The Boolean is initialised from 0, which converts to False.
        ''' </summary>
        Public NeedToSync As Boolean = 0
        Friend Enabled As Boolean = True


        Public TurboLen As Single = 60
        Public TurboType As Integer = 0
        Public TurboProzRx As Single = 100
        Public TurboProzTx As Single = 100
        Friend TurboCost As Single = 0

        Friend TurboPause As Long = 1440

        Friend PayTime As PayTimeInfo = PayTimeInfo.PreFee
        Public Name As String = ""
        Friend UseTelnet As Boolean = False
        Friend TelnetConnection As Long = 0
        Friend OnCommands As String = ""
        Friend OffCommands As String = ""
        Friend UseScript As Boolean = False
        Friend LinkedOnScriptGUID As Long = 0
        Friend LinkedOffScriptGUID As Long = 0
        ''' <summary>
        ''' Assigning 0 through the property makes every default-constructed instance generate its
        ''' own GUID.
        ''' </summary>
        Public Sub New()
            GUID = 0
        End Sub

        ''' <summary>
        ''' Only the listed values are set, so the telnet, script and sync fields keep their
        ''' declared defaults. The Long length widens to the Single TurboLen.
        ''' </summary>
        Public Sub New(_GUID As Long, _Name As String, _TurboLen As Long, _TurboProzRx As Single, _TurboCost As Single, _TurboPause As Long, _TurboType As Integer, Enabled_ As Boolean, PayTime_ As PayTimeInfo, _TurboProzTx As Single)
            GUID = _GUID
            Name = _Name
            TurboLen = _TurboLen
            TurboProzRx = _TurboProzRx
            TurboProzTx = _TurboProzTx
            TurboCost = _TurboCost
            TurboPause = _TurboPause
            TurboType = _TurboType
            Enabled = Enabled_
            PayTime = PayTime_
        End Sub
    End Class


    Friend Class DelayedFeeInfo
        Private _GUID As Long = 0
        Public Property GUID As Long
            Get
                Return _GUID
            End Get
            Set(value As Long)
                ' Same rule as TurboInfo.GUID: below 10000 is replaced by a generated number,
                ' anything else is kept.
                If value < 10000 Then
                    _GUID = CLng(GetRandomString(14, "0", "1", "2", "3", "4", "5", "6", "7", "8", "9"))
                Else
                    _GUID = value
                End If
            End Set
        End Property

        Friend NameUP As String = ""
        ''' <summary>
        ''' Because this field is Friend, writing it directly skips the Name setter and leaves
        ''' NameUP holding the old uppercase name.
        ''' </summary>
        Friend _Name As String = ""
        Public Property Name As String
            Get
                Return _Name
            End Get
            Set(value As String)
                ' NameUP is computed before _Name is stored. Assigning Nothing throws
                ' NullReferenceException from ToUpper and leaves both fields unchanged.
                NameUP = value.ToUpper
                _Name = value
            End Set
        End Property

        Public Property NeedToSync As Boolean = 0


        Friend DelayedFeeAddMoney As Single = 0
        Friend DelayedFeeAddDays As Long = 1440

        ''' <summary>
        ''' Treated as days: DelayedFeeLen2 multiplies it by 1440 to give minutes for its fallback
        ''' result, so the default 30 yields 43200.
        ''' </summary>
        Friend Property DelayedFeeLen As Single = 30
        ''' <summary>
        ''' Returns the promised-payment window in minutes. The web path first looks for a scheduled
        ''' promised payment, then falls through to the tariff path. The tariff path measures up to
        ''' the next subscription fee computed by BG_Fee. If neither path yields a result, or any
        ''' step throws, the method returns DelayedFeeLen days in minutes.
        ''' </summary>
        Friend Function DelayedFeeLen2(Usr As User, Optional forced As Boolean = False, Optional ToWeb As Boolean = False) As Double

            Try
                Dim tmp As Boolean = 0
                ' The web path begins with the schedule and only reaches FromTariff if no promised
                ' payment is scheduled.
                If ToWeb Then GoTo FromSchedule
FromTariff:
                ' All three conditions must hold for the tariff path; otherwise Exit Try below
                ' leads to the fixed fallback.
                If Not IsNothing(Usr) AndAlso DelayedFeeLenAsTariffFee AndAlso Not IsNothing(BG_Fee) Then
                    ' The first fee is computed from the previous delayed-pay start, and only
                    ' element 0 of the returned fees is read.
                    Dim nextfee = BG_Fee.AddNextTariffSubscrFee(Usr, Usr.Billing.Tarif, Usr.Billing.DelayedPayPrevStart, {Nothing}, False, Usr.Billing.DaysInLastMonthWithNegativeBallance2, Usr.Billing.DaysInLastMonthWithPositiveBallance2)
                    Dim PromisedPay = IsPromisedPay(Usr)
                    Dim PromisedPayDate = nextfee(0).PayDate
                    ' The window starts at the recorded delayed-pay start for a user already on
                    ' promised pay, and at the current time otherwise.
                    Dim LastPayDate = If(PromisedPay, Usr.Billing.DelayedPayStartIn, Now)
                    ' VB's And binds tighter than Or, so the bracketed test reads (not
                    ' PrevDalayedFeeOnBlockedState And PromisedPay) Or (forced And (Not ToWeb Or
                    ' tmp)). Tariffs with payment type 0 or DevideByDaysAtMonth never take the
                    ' extra period below.
                    If Usr.Billing.Tarif.DayOrMonthCost <> 0 And Not Usr.Billing.Tarif.DayOrMonthCost = TarifInfo.TariffPaymentType.DevideByDaysAtMonth AndAlso
                                (Not Usr.Billing.PrevDalayedFeeOnBlockedState And PromisedPay Or forced And
                                (Not ToWeb Or tmp)) Then
                        ' The window is extended to the following fee only when the first fee's
                        ' date lies within 31 days of the reference point. With forced that point
                        ' is Now; otherwise it is DelayedPayStartIn.
                        If Math.Abs((PromisedPayDate - If(forced, Now, Usr.Billing.DelayedPayStartIn)).TotalDays) <= 31 Then
                            nextfee = BG_Fee.AddNextTariffSubscrFee(Usr, Usr.Billing.Tarif, PromisedPayDate, {Nothing}, False, Usr.Billing.DaysInLastMonthWithNegativeBallance2, Usr.Billing.DaysInLastMonthWithPositiveBallance2)
                            PromisedPayDate = nextfee(0).PayDate
                        End If
                    End If
                    ' The window ends three minutes before the chosen pay date. For example, a pay
                    ' date 10 days after LastPayDate gives 14400 − 3 = 14397 minutes.
                    Return (PromisedPayDate.AddMinutes(-3) - LastPayDate).TotalMinutes
                End If
                ' Leaving the Try here stops execution from falling into FromSchedule. Without it,
                ' a user failing the tariff test would bounce between the two labels forever.
                Exit Try
FromSchedule:
                ' The list is walked from the end, so the last matching promised payment wins and
                ' its remaining minutes are returned directly.
                For i = Usr.Billing.ScheduledPaying.Count - 1 To 0 Step -1
                    Dim tmppay = Usr.Billing.ScheduledPaying(i)
                    If tmppay.SystemPayInitializer = User.BillingInfo.ScheduledPayingServiceInitializer.PromisedPayment Then
                        Return (tmppay.PayDate - Now).TotalMinutes
                    End If
                Next
                ' tmp marks that the schedule had no promised payment, which lets a forced web
                ' request take the extra fee period in the tariff path.
                tmp = True
                GoTo FromTariff
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            ' Reached after Exit Try or a logged exception.
            Return DelayedFeeLen * 1440
        End Function

        ''' <summary>
        ''' Enables the tariff-fee calculation in DelayedFeeLen2; while False, that method returns
        ''' the fixed DelayedFeeLen.
        ''' </summary>
        Friend DelayedFeeLenAsTariffFee As Boolean = 0
        Friend DelayedFeeCost As Single = 0


        Friend DelayedFeeOnlyOneInMonth As Boolean = 0

        Friend CashFromDays As Boolean = 0
        Friend CashFromDaysMin As Single = -500

        Friend AsTarifCost As Boolean = 0

        Friend MaxAutoSumm As Single = 1000

        Friend AutoFinish As Boolean = 0

        Friend IfPayLarger As Boolean = 0

        Friend Enabled As Boolean = True

        Friend FastReturn_NoFee As Boolean = False
        Friend FastReturn_NoFee_Size As Single = 1

        Friend AutoEndIfClientStoped As Boolean = True
        Friend UseCreditLimit As Boolean = True

        Friend UseTelnet As Boolean = False
        Friend TelnetConnection As Long = 0
        Friend OnCommands As String = ""
        Friend OffCommands As String = ""
        Friend UseScript As Boolean = False
        Friend LinkedOnScriptGUID As Long = 0
        Friend LinkedOffScriptGUID As Long = 0
        Public Sub New()
            GUID = 0
        End Sub

        Public Sub New(_GUID As Long, _Name As String, _DelayedFeeAddMoney As Single, _DelayedFeeAddDays As Long, _DelayedFeeLen As Single, _DelayedFeeCost As Single, _DelayedFeeOnlyOneInMonth As Boolean, _CashFromDays As Boolean, _CashFromDaysMin As Single, AutoFinish_ As Boolean, Enabled_ As Boolean, _MaxAutoSumm As Single, _AsTarifCost As Boolean, _IfPayLarger As Boolean)
            GUID = _GUID
            Name = _Name
            DelayedFeeAddMoney = _DelayedFeeAddMoney
            DelayedFeeAddDays = _DelayedFeeAddDays
            DelayedFeeLen = _DelayedFeeLen
            DelayedFeeCost = _DelayedFeeCost
            DelayedFeeOnlyOneInMonth = _DelayedFeeOnlyOneInMonth
            CashFromDays = _CashFromDays
            CashFromDaysMin = _CashFromDaysMin
            AsTarifCost = _AsTarifCost
            MaxAutoSumm = _MaxAutoSumm
            AutoFinish = AutoFinish_
            Enabled = Enabled_
            IfPayLarger = _IfPayLarger
        End Sub
    End Class

    Partial Friend Class TarifInfo

        Private TarifDescr_ As String
        Friend NeedToSync As Boolean

#Region "Core"

        Friend Property Ind As Integer


        ''' <summary>
        ''' Overwritten by the Name setter on every rename, so direct writes last only until the
        ''' next rename.
        ''' </summary>
        Friend NameUP As String
        Private _CleanName As String
        ''' <summary>
        ''' Read-only outside the class; only the Name setter changes it.
        ''' </summary>
        Friend ReadOnly Property CleanName As String
            Get
                Return _CleanName
            End Get
        End Property
        Friend Note As String

        Friend NoPayOnLowerTariff As Boolean
        Friend UpdatedSkatProfile As Boolean
        Friend SKAT_DPI_Name As String
        Friend UserSideTariffID As Long

        Private _NameToMangle As String
        ''' <summary>
        ''' Read-only; it holds Name with every slash and backslash turned into an underscore.
        ''' </summary>
        Public ReadOnly Property NameToMangle As String
            Get
                Return _NameToMangle
            End Get
        End Property

        Private _Name As String
        Public Property Name As String
            Get
                Return _Name
            End Get
            Set(value As String)

                _Name = value
                ' The property sets all four derived values, so they change together on every
                ' rename. For example, "Home 10/5,5" gives NameToMangle "Home 10_5,5", CleanName
                ' "Home 10/5.5" and LinkedAdrList "MikroBILL_Tarif_Home 10/5.5".
                _NameToMangle = value.Replace("/", "_").Replace("\", "_")
                NameUP = _Name.ToUpper
                _CleanName = _Name.Replace(",", ".")
                LinkedAdrList = "MikroBILL_Tarif_" & _CleanName

            End Set
        End Property
        Private GUID_ As Long

        Public Property GUID As Long
            Get
                Return GUID_
            End Get
            Set(value As Long)
                ' Same identifier rule as the other GUID setters in this file.
                If value < 10000 Then
                    GUID_ = CLng(GetRandomString(14, "0", "1", "2", "3", "4", "5", "6", "7", "8", "9"))
                Else
                    GUID_ = value
                End If
            End Set
        End Property

        Friend NoPayAtTheEnd As Single
        Friend UseBlockTariff As Boolean
        Friend EnterTariffServicesListGUIDs As List(Of Long)
        Friend EnterTariffServicesListGUIDs2 As List(Of Long)
        Friend LeaveTariffServicesListGUIDs As List(Of Long)
        Friend LeaveTariffServicesListGUIDs2 As List(Of Long)
        Friend ClientStartServicesListGUIDs As List(Of Long)
        Friend ClientStartServicesListGUIDs2 As List(Of Long)
        Friend ClientStopServicesListGUIDs As List(Of Long)
        Friend ClientStopServicesListGUIDs2 As List(Of Long)
        Friend FeeAfterNpays As Integer
        Friend RADIUS_Attributes As List(Of RADIUS_Attribute_Info)

        Friend SimpleQueueParent As String

        ''' <summary>
        ''' Declared without As, these two fields and TmpValue below are typed Object and accept any
        ''' value.
        ''' </summary>
        Friend SQL_tarifs_list_Data
        Friend SQL_tarifs_list_Data2

        Friend UseTelnet As Boolean
        Friend TelnetOnCommands As String
        Friend TelnetOffCommands As String
        Friend UseScript As Boolean
        Friend LinkedOnScriptGUID As Long
        Friend LinkedOffScriptGUID As Long
        Friend CorrectBallanceOnPrePayment As Boolean
        Friend AfterBlockMonthPaymentNeeded As Boolean
        Friend PlanedStartAtFirst As Boolean
        Friend PlanedStartAtFirstSize As Integer

        Public QueueTree_BLOCKED As Boolean
        Public QueueTree_CREDIT As Boolean
        Public QueueTree_TURBO As Boolean

        Friend UserManagerProfile As String

        Friend UseFriendlyAccess As Boolean

        Friend TarifFeeTime As TarifFeeTimeType

        Friend PCQ_DOWN_ID As List(Of Core_Base.IDsAndTiks4)

        Private _CreditSpeedProz As Single
        Friend MinTrafficSize As Single

        Friend GetoutAfterPeriod As Boolean


        Friend ContractPreffix As String

        Friend Archive As Boolean
#Region "01"

        Friend Credit As Single
        Friend MakeStaticMACOnly As Boolean

        Friend RefreshIP As Boolean


        Friend TrafficCost As Single
        Friend TrafficCostOut As Single
        Friend DayCost As Single
        Friend PayIfStoped As Boolean
        ''' <summary>
        ''' DelayedFeeLen2 reads this through DayOrMonthCost. A value of 0 or DevideByDaysAtMonth
        ''' keeps a delayed payment from stretching to a second fee.
        ''' </summary>
        Friend _DayOrMonthCost As TariffPaymentType

        Friend PeriodLen As Single
        Friend DayOrMonth2 As TariffPaymentPerion

        Friend PayIfActive As Boolean


        Friend DefaultBallance As Decimal

        Friend TIGroup As Boolean

        ''' <summary>
        ''' Rebuilt from CleanName with the "MikroBILL_Tarif_" prefix whenever Name is set.
        ''' </summary>
        Friend LinkedAdrList As String

#End Region


        Private _UseCallerID As Boolean
        Private _CallerIDMode As Integer

        Friend AlwaysFullPay As Boolean
#Region "02"
        Friend BlockIfNoMoneyToPay As Boolean
#End Region

#End Region
#Region "03"

        Friend FreeTraffic As Single
        Friend FreeTime As Long
        Friend PartPayAfterBlock As Boolean
        Friend GroupOnBallance As Boolean
        Friend PartPay As Boolean

        Friend PartPayType As PartPayTypeInfo
        Friend PartPayAfterDays As Integer
        Friend BlockWithoutAgent As Boolean

        Friend PPPprofile As String
        Friend PPPprofile2 As String

        Friend NoWriteGetway As Boolean
        Friend InputTrafWithOutput As Boolean
        Friend AfterChangeTarifUseRecalculate As Boolean
        Friend AfterEndTarifUseRecalculate As Boolean

        Friend TarifFeeDate As Integer

        Public UsersFromTarif As List(Of User)
#End Region
        Friend DefaultBallanceOption As Boolean
        Friend _LinkedReservation As Long
        Friend _Reserving As ReservingInfo
        Private _PayTime As PayTimeInfo
        Friend PortPay As Single

        Friend PortFeeMaxDays As Integer
        Friend PayIfstopedDays As Integer

        Friend PayIfStopedType As DaysToFullPayType

        Friend AutoAddClients As Boolean

        Friend AutoAddRanges As List(Of IPRange)

        Friend UseTimePay As Boolean
        Friend LinkedPoolGUID As Long
        Friend LinkedPoolGUID2 As Long
        Friend ResetTrafficAfterSetTarif As Boolean

        Friend _LinkedTurbo As Long
        Friend _LinkedDelayedPay As Long

        Private _TurboEnabled As Boolean
        Private _DelayedFeeEnabled As Boolean

        Friend _Turbo As TurboInfo
        Friend _DelayedFee As DelayedFeeInfo

        Friend TmpValue
        Public LimitsOnOFF As Boolean

        Private _NeedToUpdateSpeedLimits As Boolean

        Public TopRx As Long
        Public TopTx As Long

        Public FakeTopRx As Long
        Public FakeTopTx As Long

        Public UseFakeLimits As Boolean

        Public HideTrafficLimits As Boolean

        Public BurstTime As Integer
        Public Priority As Integer

        Public UseTimeBilling As Boolean

        Public TimeBilling As User.TimeBillingInfo
        Friend TimeBilling2 As User.TimeBillingInfo

        Friend MonthTrafLimits As User.MonthLimits
        Friend DayTrafLimits As User.DayLimits

        Friend ThisIsBlocker As Boolean

        Friend ChangeTarifCost As Single
        Friend ChangeTarifTerms2 As Integer
        Friend TarifsToChange As List(Of Long)


    End Class

#End Region

#Region "Pays"


#End Region

#Region "Types"

    ''' <summary>
    ''' Has no parameterless constructor, so every instance receives all five values. The GUID
    ''' argument still passes through the below-10000 replacement rule.
    ''' </summary>
    Friend Class LiqpayInfo
        Sub New(GUID_ As Long, Name_ As String, MerchantTel_ As String, Key1_ As String, Key2_ As String)
            GUID = GUID_
            Name = Name_
            MerchantTel = MerchantTel_
            Key1 = Key1_
            Key2 = Key2_
        End Sub
        Private _GUID As Long
        Public Property GUID As Long
            Get
                Return _GUID
            End Get
            Set(value As Long)
                If value < 10000 Then
                    _GUID = CLng(GetRandomString(14, "0", "1", "2", "3", "4", "5", "6", "7", "8", "9"))
                Else
                    _GUID = value
                End If
            End Set
        End Property
        Friend Key1 As String = ""
        Friend Key2 As String = ""
        Public Name As String = ""
        Friend MerchantTel As String = ""

    End Class
    ''' <summary>
    ''' Like LiqpayInfo, it is built only through this constructor, and a GUID argument below 10000
    ''' is replaced by a generated one.
    ''' </summary>
    Friend Class YandexInfo
        Sub New(GUID_ As Long, Name_ As String, Purse_ As String, Key1_ As String)
            GUID = GUID_
            Name = Name_
            Purse = Purse_
            Key1 = Key1_
        End Sub
        Private _GUID As Long
        Public Property GUID As Long
            Get
                Return _GUID
            End Get
            Set(value As Long)
                If value < 10000 Then
                    _GUID = CLng(GetRandomString(14, "0", "1", "2", "3", "4", "5", "6", "7", "8", "9"))
                Else
                    _GUID = value
                End If
            End Set
        End Property
        Friend Key1 As String = ""
        Friend Purse As String = ""
        Public Name As String = ""
    End Class

#End Region

End Class
End Namespace
