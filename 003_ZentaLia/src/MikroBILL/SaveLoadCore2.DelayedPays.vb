' Turns XML nodes into billing settings objects: delayed-fee plans, reservations, timely-payment
' discounts, money accounts and pay bonuses. Each reader starts from local defaults and overwrites
' only the values whose attributes are present on the node. It then looks up an object already
' registered under the node's GUID through FindIndexCore, and either updates that instance in
' place or constructs a new one, so a known GUID is reused rather than duplicated. Attribute text
' is converted implicitly, with the decimal separator normalised first for most fractional fields.
' Any exception is logged with ErrorToLog and the reader returns Nothing instead of a partly built
' object.
Imports System.Xml.Serialization
Imports MikroBILL.User.BillingInfo

Namespace ZentaLia
#Disable Warning
Partial Friend Class SaveLoadCore2
#Enable Warning

    ''' <summary>
    ''' Reads one delayed-fee plan from the node's attributes and returns the registered or newly
    ''' built instance, or Nothing if any conversion fails.
    ''' </summary>
    Friend Function GetDelayedPayFromXML(ByVal DelayedPays_Node As System.Xml.XmlNode, Optional ByVal IsImport As Boolean = False) As Settings.DelayedFeeInfo
        Try
            ' These defaults stand whenever an attribute is missing. An empty node therefore
            ' yields a plan with GUID 0, a length of 30, the credit limit in use, a
            ' CashFromDaysMin of -500 and a MaxAutoSumm of 1000.
            Dim Enabled As Boolean = True
            Dim DelayedFeeAddDays As Long = 0
            Dim DelayedFeeAddMoney As Single = 0
            Dim DelayedFeeLen As Single = 30
            Dim DelayedFeeLenAsTariffFee As Boolean = False
            Dim GUID As Long = 0
            Dim DelayedFantim_uvaeName As String = ""
            Dim DelayedFeeCost As Single = 0
            Dim DelayedFeeOnlyOneInMonth As Boolean = False
            Dim CashFromDays As Boolean = False
            Dim CashFromDaysMin As Single = -500
            Dim AsTarifCost As Boolean = False
            Dim MaxAutoSumm As Single = 1000

            Dim AutoFinish As Boolean = False
            Dim IfPayLarger As Boolean = False
            Dim FastReturn_NoFee As Boolean = False
            Dim FastReturn_NoFee_Size As Single = 1
            Dim AutoEndIfClientStoped As Boolean = False
            Dim UseCreditLimit As Boolean = True
            Dim UseTelnet As Boolean = False
            Dim TelnetConnection As Long = 0
            Dim OnCommands As String = ""
            Dim OffCommands As String = ""
            Dim UseScript As Boolean = False
            Dim LinkedOnScriptGUID As Long = 0
            Dim LinkedOffScriptGUID As Long = 0

            ' Each assignment converts the attribute text implicitly to the local's type. A value
            ' that cannot be converted, such as "abc" for GUID, throws and jumps to the Catch, so
            ' the whole plan is dropped rather than partly read.
            If Not IsNothing(DelayedPays_Node.Attributes("GUID")) Then GUID = DelayedPays_Node.Attributes("GUID").Value
            If Not IsNothing(DelayedPays_Node.Attributes("Enabled")) Then Enabled = DelayedPays_Node.Attributes("Enabled").Value
            If Not IsNothing(DelayedPays_Node.Attributes("DelayedFeeName")) Then DelayedFantim_uvaeName = DelayedPays_Node.Attributes("DelayedFeeName").Value
            ' For fractional fields, BadDecimalSeparator is swapped for GoodDecimalSeparator
            ' before the text becomes a Single. This lets a value written with the other separator
            ' still convert under the current rules.
            If Not IsNothing(DelayedPays_Node.Attributes("DelayedFeeAddMoney")) Then DelayedFeeAddMoney = DelayedPays_Node.Attributes("DelayedFeeAddMoney").Value.Replace(BadDecimalSeparator, GoodDecimalSeparator)
            If Not IsNothing(DelayedPays_Node.Attributes("DelayedFeeAddDays")) Then DelayedFeeAddDays = DelayedPays_Node.Attributes("DelayedFeeAddDays").Value
            If Not IsNothing(DelayedPays_Node.Attributes("DelayedFeeLen")) Then DelayedFeeLen = DelayedPays_Node.Attributes("DelayedFeeLen").Value.Replace(BadDecimalSeparator, GoodDecimalSeparator)
            If Not IsNothing(DelayedPays_Node.Attributes("DelayedFeeLenAsTariffFee")) Then DelayedFeeLenAsTariffFee = DelayedPays_Node.Attributes("DelayedFeeLenAsTariffFee").Value
            If Not IsNothing(DelayedPays_Node.Attributes("AutoFinish")) Then AutoFinish = DelayedPays_Node.Attributes("AutoFinish").Value
            If Not IsNothing(DelayedPays_Node.Attributes("IfPayLarger")) Then IfPayLarger = DelayedPays_Node.Attributes("IfPayLarger").Value
            If Not IsNothing(DelayedPays_Node.Attributes("UseCreditLimit")) Then UseCreditLimit = DelayedPays_Node.Attributes("UseCreditLimit").Value
            If Not IsNothing(DelayedPays_Node.Attributes("DelayedFeeCost")) Then DelayedFeeCost = DelayedPays_Node.Attributes("DelayedFeeCost").Value.Replace(BadDecimalSeparator, GoodDecimalSeparator)
            If Not IsNothing(DelayedPays_Node.Attributes("DelayedFeeOnlyOneInMonth")) Then DelayedFeeOnlyOneInMonth = DelayedPays_Node.Attributes("DelayedFeeOnlyOneInMonth").Value
            If Not IsNothing(DelayedPays_Node.Attributes("CashFromDays")) Then CashFromDays = DelayedPays_Node.Attributes("CashFromDays").Value
            If Not IsNothing(DelayedPays_Node.Attributes("CashFromDaysMin")) Then CashFromDaysMin = DelayedPays_Node.Attributes("CashFromDaysMin").Value.Replace(BadDecimalSeparator, GoodDecimalSeparator)
            If Not IsNothing(DelayedPays_Node.Attributes("AsTarifCost")) Then AsTarifCost = DelayedPays_Node.Attributes("AsTarifCost").Value.Replace(BadDecimalSeparator, GoodDecimalSeparator)
            If Not IsNothing(DelayedPays_Node.Attributes("MaxAutoSumm")) Then MaxAutoSumm = DelayedPays_Node.Attributes("MaxAutoSumm").Value.Replace(BadDecimalSeparator, GoodDecimalSeparator)
            If Not IsNothing(DelayedPays_Node.Attributes("FastReturn_NoFee")) Then FastReturn_NoFee = DelayedPays_Node.Attributes("FastReturn_NoFee").Value
            If Not IsNothing(DelayedPays_Node.Attributes("FastReturn_NoFee_Size")) Then FastReturn_NoFee_Size = DelayedPays_Node.Attributes("FastReturn_NoFee_Size").Value.Replace(BadDecimalSeparator, GoodDecimalSeparator)
            If Not IsNothing(DelayedPays_Node.Attributes("AutoEndIfClientStoped")) Then AutoEndIfClientStoped = DelayedPays_Node.Attributes("AutoEndIfClientStoped").Value
            If Not IsNothing(DelayedPays_Node.Attributes("UseTelnet")) Then UseTelnet = DelayedPays_Node.Attributes("UseTelnet").Value
            If Not IsNothing(DelayedPays_Node.Attributes("TelnetConnection")) Then TelnetConnection = DelayedPays_Node.Attributes("TelnetConnection").Value
            If Not IsNothing(DelayedPays_Node.Attributes("OnCommands")) Then OnCommands = DelayedPays_Node.Attributes("OnCommands").Value
            If Not IsNothing(DelayedPays_Node.Attributes("OffCommands")) Then OffCommands = DelayedPays_Node.Attributes("OffCommands").Value
            If Not IsNothing(DelayedPays_Node.Attributes("UseScript")) Then UseScript = DelayedPays_Node.Attributes("UseScript").Value
            If Not IsNothing(DelayedPays_Node.Attributes("LinkedOnScriptGUID")) Then LinkedOnScriptGUID = DelayedPays_Node.Attributes("LinkedOnScriptGUID").Value
            If Not IsNothing(DelayedPays_Node.Attributes("LinkedOffScriptGUID")) Then LinkedOffScriptGUID = DelayedPays_Node.Attributes("LinkedOffScriptGUID").Value
            ' Keeps CashFromDaysMin non-positive. A stored 200 becomes -200, while -500 or 0 pass
            ' through unchanged.
            If CashFromDaysMin > 0 Then CashFromDaysMin = -CashFromDaysMin
            ' When Ver is below 143, double quotes in the plan name are turned into single quotes;
            ' otherwise the name is kept exactly as read.
            If Ver < 143 Then DelayedFantim_uvaeName = DelayedFantim_uvaeName.Replace(ChrW(34), "'")
            ' A plan already registered under this GUID is updated in place, so holders of that
            ' instance see the reloaded values. Otherwise a new instance is built from the parsed
            ' values.
            Dim NewDelayedPay As Settings.DelayedFeeInfo = FindIndexCore.FindDelayedPayFromGUID(GUID)
            If IsNothing(NewDelayedPay) Then
                ' The constructor takes only part of the settings; the remaining ones are set in
                ' the shared block after the If.
                NewDelayedPay = New Settings.DelayedFeeInfo(GUID, DelayedFantim_uvaeName, DelayedFeeAddMoney, DelayedFeeAddDays, DelayedFeeLen, DelayedFeeCost, DelayedFeeOnlyOneInMonth, CashFromDays, CashFromDaysMin, AutoFinish, Enabled, MaxAutoSumm, AsTarifCost, IfPayLarger)
            Else
                ' The update branch writes the same fields the constructor would have received, so
                ' both paths reach the same state before the shared block.
                With NewDelayedPay
                    .Name = DelayedFantim_uvaeName
                    .DelayedFeeAddMoney = DelayedFeeAddMoney
                    .DelayedFeeAddDays = DelayedFeeAddDays
                    .DelayedFeeLen = DelayedFeeLen
                    .DelayedFeeCost = DelayedFeeCost
                    .DelayedFeeOnlyOneInMonth = DelayedFeeOnlyOneInMonth
                    .CashFromDays = CashFromDays
                    .CashFromDaysMin = CashFromDaysMin
                    .AutoFinish = AutoFinish
                    .Enabled = Enabled
                    .MaxAutoSumm = MaxAutoSumm
                    .AsTarifCost = AsTarifCost
                    .IfPayLarger = IfPayLarger
                End With
            End If
            ' Runs on both paths, because neither the constructor nor the update branch sets the
            ' fast-return, credit-limit, telnet and script fields.
            With NewDelayedPay
                .FastReturn_NoFee = FastReturn_NoFee
                .FastReturn_NoFee_Size = FastReturn_NoFee_Size
                .AutoEndIfClientStoped = AutoEndIfClientStoped
                .UseCreditLimit = UseCreditLimit
                .DelayedFeeLenAsTariffFee = DelayedFeeLenAsTariffFee

                .UseTelnet = UseTelnet
                .TelnetConnection = TelnetConnection
                .OnCommands = OnCommands
                .OffCommands = OffCommands
                .UseScript = UseScript
                .LinkedOnScriptGUID = LinkedOnScriptGUID
                .LinkedOffScriptGUID = LinkedOffScriptGUID
            End With
            ' RefDBoj is reached only when parsing succeeded; the Catch path returns without
            ' calling it.
            RefDBoj()
            Return NewDelayedPay
        Catch ex As Exception
            ErrorToLog(ex)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Reads one reservation setting with the same pattern as the delayed-fee reader. Missing
    ''' attributes leave the declared defaults: 30 to 180 days, cost 0, enabled, starting at the fee
    ''' date and at most 3 starts per year.
    ''' </summary>
    Friend Function GetReservingFromXML(ByVal Reservings_Node As System.Xml.XmlNode, Optional ByVal IsImport As Boolean = False) As Settings.ReservingInfo
        Try
            Dim GUID As Long = 0
            Dim Name As String = ""
            Dim MaxReservingDays As Integer = 180
            Dim MinReservingDays As Integer = 30
            Dim ReservingCost As Single = 0
            Dim Enabled As Boolean = True
            Dim StartAtFeeDate As Boolean = True
            Dim StartIfBlocked As Boolean = False
            Dim CanSetStartDate As Boolean = False
            Dim PaySize As Single = 0
            Dim MaxStartsPerYear As Integer = 3
            Dim UseTelnet As Boolean = False
            Dim TelnetConnection As Long = 0
            Dim OnCommands As String = ""
            Dim OffCommands As String = ""
            Dim UseScript As Boolean = False
            Dim LinkedOnScriptGUID As Long = 0
            Dim LinkedOffScriptGUID As Long = 0
            Dim UsePools As Boolean = False
            Dim LinkedPoolGUID As Long = 0
            Dim LinkedPoolGUID2 As Long = 0

            ' Integer and Long fields are converted straight from the attribute text. Only
            ' ReservingCost and PaySize get the decimal separator normalised first.
            If Not IsNothing(Reservings_Node.Attributes("GUID")) Then GUID = Reservings_Node.Attributes("GUID").Value
            If Not IsNothing(Reservings_Node.Attributes("Name")) Then Name = Reservings_Node.Attributes("Name").Value
            If Not IsNothing(Reservings_Node.Attributes("Enabled")) Then Enabled = Reservings_Node.Attributes("Enabled").Value
            If Not IsNothing(Reservings_Node.Attributes("MaxReservingDays")) Then MaxReservingDays = Reservings_Node.Attributes("MaxReservingDays").Value
            If Not IsNothing(Reservings_Node.Attributes("MinReservingDays")) Then MinReservingDays = Reservings_Node.Attributes("MinReservingDays").Value
            If Not IsNothing(Reservings_Node.Attributes("ReservingCost")) Then ReservingCost = Reservings_Node.Attributes("ReservingCost").Value.Replace(BadDecimalSeparator, GoodDecimalSeparator)
            If Not IsNothing(Reservings_Node.Attributes("StartAtFeeDate")) Then StartAtFeeDate = Reservings_Node.Attributes("StartAtFeeDate").Value
            If Not IsNothing(Reservings_Node.Attributes("StartIfBlocked")) Then StartIfBlocked = Reservings_Node.Attributes("StartIfBlocked").Value
            If Not IsNothing(Reservings_Node.Attributes("CanSetStartDate")) Then CanSetStartDate = Reservings_Node.Attributes("CanSetStartDate").Value
            If Not IsNothing(Reservings_Node.Attributes("PaySize")) Then PaySize = Reservings_Node.Attributes("PaySize").Value.Replace(BadDecimalSeparator, GoodDecimalSeparator)
            If Not IsNothing(Reservings_Node.Attributes("MaxStartsPerYear")) Then MaxStartsPerYear = Reservings_Node.Attributes("MaxStartsPerYear").Value
            If Not IsNothing(Reservings_Node.Attributes("UsePools")) Then UsePools = Reservings_Node.Attributes("UsePools").Value
            If Not IsNothing(Reservings_Node.Attributes("LinkedPoolGUID")) Then LinkedPoolGUID = Reservings_Node.Attributes("LinkedPoolGUID").Value
            If Not IsNothing(Reservings_Node.Attributes("LinkedPoolGUID2")) Then LinkedPoolGUID2 = Reservings_Node.Attributes("LinkedPoolGUID2").Value
            If Not IsNothing(Reservings_Node.Attributes("UseTelnet")) Then UseTelnet = Reservings_Node.Attributes("UseTelnet").Value
            If Not IsNothing(Reservings_Node.Attributes("TelnetConnection")) Then TelnetConnection = Reservings_Node.Attributes("TelnetConnection").Value
            If Not IsNothing(Reservings_Node.Attributes("OnCommands")) Then OnCommands = Reservings_Node.Attributes("OnCommands").Value
            If Not IsNothing(Reservings_Node.Attributes("OffCommands")) Then OffCommands = Reservings_Node.Attributes("OffCommands").Value
            If Not IsNothing(Reservings_Node.Attributes("UseScript")) Then UseScript = Reservings_Node.Attributes("UseScript").Value
            If Not IsNothing(Reservings_Node.Attributes("LinkedOnScriptGUID")) Then LinkedOnScriptGUID = Reservings_Node.Attributes("LinkedOnScriptGUID").Value
            If Not IsNothing(Reservings_Node.Attributes("LinkedOffScriptGUID")) Then LinkedOffScriptGUID = Reservings_Node.Attributes("LinkedOffScriptGUID").Value

            ' Quote replacement in the name applies only when Ver is below 143, as in the
            ' delayed-fee reader.
            If Ver < 143 Then Name = Name.Replace(ChrW(34), "'")
            ' An existing reservation with this GUID is reused and its core fields overwritten.
            ' Otherwise a new one is constructed from the first eight parsed values.
            Dim NewReserving As Settings.ReservingInfo = FindIndexCore.FindReservationFromGUID(GUID)
            If IsNothing(NewReserving) Then
                NewReserving = New Settings.ReservingInfo(GUID, Name, Enabled, MaxReservingDays, MinReservingDays, ReservingCost, StartAtFeeDate, StartIfBlocked)
            Else
                With NewReserving
                    .Name = Name
                    .Enabled = Enabled
                    .MaxReservingDays = MaxReservingDays
                    .MinReservingDays = MinReservingDays
                    .ReservingCost = ReservingCost
                    .StartAtFeeDate = StartAtFeeDate
                    .StartIfBlocked = StartIfBlocked
                End With
            End If
            ' Start limits, pool links, telnet and script settings are not taken by the
            ' constructor, so they are set here for both new and reused reservations.
            With NewReserving
                .MaxStartsPerYear = MaxStartsPerYear
                .CanSetStartDate = CanSetStartDate
                .PaySize = PaySize
                .UsePools = UsePools
                .LinkedPoolGUID = LinkedPoolGUID
                .LinkedPoolGUID2 = LinkedPoolGUID2
                .UseTelnet = UseTelnet
                .TelnetConnection = TelnetConnection
                .OnCommands = OnCommands
                .OffCommands = OffCommands
                .UseScript = UseScript
                .LinkedOnScriptGUID = LinkedOnScriptGUID
                .LinkedOffScriptGUID = LinkedOffScriptGUID
            End With
            ' As with delayed fees, RefDBoj runs only after a complete object has been built or
            ' updated.
            RefDBoj()
            Return NewReserving
        Catch ex As Exception
            ErrorToLog(ex)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Reads one timely-payment discount. Missing attributes leave a step and minimum of 0, the
    ''' percent type and the day discount switched on.
    ''' </summary>
    Friend Function GetDiscountFromXML(ByVal Discounts_Node As System.Xml.XmlNode, Optional ByVal IsImport As Boolean = False) As Settings.TimelyPaymentDiscountInfo
        Try
            Dim DiscountStepSize As Single = 0
            Dim DiscountMinSize As Single = 0
            Dim DiscountType As Settings.TimelyPaymentDiscountInfo.DiscountTypeInfo = Settings.TimelyPaymentDiscountInfo.DiscountTypeInfo.FromPercent
            Dim LinkedGUIDs As New List(Of Long)
            Dim LinkedGUIDStr As String = ""
            Dim GUID As Long = 0
            Dim UseDayDiscount As Boolean = True
            Dim SaveDiscountAtTariffChange As Boolean = False

            If Not IsNothing(Discounts_Node.Attributes("DiscountStepSize")) Then DiscountStepSize = Discounts_Node.Attributes("DiscountStepSize").Value.Replace(BadDecimalSeparator, GoodDecimalSeparator)
            If Not IsNothing(Discounts_Node.Attributes("DiscountMinSize")) Then DiscountMinSize = Discounts_Node.Attributes("DiscountMinSize").Value.Replace(BadDecimalSeparator, GoodDecimalSeparator)
            ' The attribute text is converted implicitly to the enum through its numeric value.
            ' Text that is not a number throws, and the method returns Nothing.
            If Not IsNothing(Discounts_Node.Attributes("DiscountType")) Then DiscountType = Discounts_Node.Attributes("DiscountType").Value
            If Not IsNothing(Discounts_Node.Attributes("UseDayDiscount")) Then UseDayDiscount = Discounts_Node.Attributes("UseDayDiscount").Value
            If Not IsNothing(Discounts_Node.Attributes("SaveDiscountAtTariffChange")) Then SaveDiscountAtTariffChange = Discounts_Node.Attributes("SaveDiscountAtTariffChange").Value
            ' Linked GUIDs are stored as one string separated by "||". For example, "5||abc||7"
            ' yields 5 and 7, and an empty attribute yields an empty list.
            If Not IsNothing(Discounts_Node.Attributes("LinkedGUIDs")) Then
                LinkedGUIDStr = Discounts_Node.Attributes("LinkedGUIDs").Value
                Dim LinkedGUIDStr_Array As String() = Split(LinkedGUIDStr, "||")
                For Each LinkedAccountGUID1 In LinkedGUIDStr_Array
                    ' IsNumeric drops empty and non-numeric pieces. Each kept piece is converted
                    ' to Long as it is added.
                    If IsNumeric(LinkedAccountGUID1) Then LinkedGUIDs.Add(LinkedAccountGUID1)
                Next
            End If
            If Not IsNothing(Discounts_Node.Attributes("GUID")) Then GUID = Discounts_Node.Attributes("GUID").Value
            ' The discount is looked up by GUID after every other attribute has been parsed. A
            ' GUID that fails to convert throws before the lookup.
            Dim NewDiscount As Settings.TimelyPaymentDiscountInfo = FindIndexCore.FindDiscountFromGUID(GUID)
            If IsNothing(NewDiscount) Then
                ' A new discount receives every parsed value, including the freshly built link
                ' list.
                NewDiscount = New Settings.TimelyPaymentDiscountInfo(DiscountStepSize, DiscountMinSize, GUID, DiscountType, LinkedGUIDs, UseDayDiscount, SaveDiscountAtTariffChange)
            Else
                ' A reused discount has its fields overwritten from the parsed values, and its
                ' link list is replaced by the list built above.
                NewDiscount.DiscountStepSize = DiscountStepSize
                NewDiscount.DiscountMaxSize = DiscountMinSize
                NewDiscount.DiscountType = DiscountType
                NewDiscount.LinkedGUIDs.Clear()
                NewDiscount.LinkedGUIDs = LinkedGUIDs
                NewDiscount.UseDayDiscount = UseDayDiscount
                NewDiscount.SaveDiscountAtTariffChange = SaveDiscountAtTariffChange
            End If
            Return NewDiscount
        Catch ex As Exception
            ErrorToLog(ex)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Reads one money account and returns the registered or new instance. Only a newly created
    ''' account takes the parsed balance, schedule and recommended pay.
    ''' </summary>
    Friend Function GetMoneyAccountFromXML(ByVal Bonus_Node As System.Xml.XmlNode, Optional ByVal IsImport As Boolean = False) As Settings.MoneyAccountInfo
        Try
            Dim Name As String = ""
            Dim GUID As Long = 0
            Dim Comment As String = ""
            Dim DefaultMoney As Decimal = 0
            Dim ScheduledPays As New List(Of User.BillingInfo.ScheduledPayingInfo)
            Dim ScheduledPaysString As String = ""
            Dim RecomendedPay As Single = 0
            Dim Credit As Single = 0

            If Not IsNothing(Bonus_Node.Attributes("Name")) Then Name = Bonus_Node.Attributes("Name").Value
            If Not IsNothing(Bonus_Node.Attributes("GUID")) Then GUID = Bonus_Node.Attributes("GUID").Value
            If Not IsNothing(Bonus_Node.Attributes("Comment")) Then Comment = Bonus_Node.Attributes("Comment").Value
            If Not IsNothing(Bonus_Node.Attributes("RecomendedPay")) Then RecomendedPay = Bonus_Node.Attributes("RecomendedPay").Value.Replace(BadDecimalSeparator, GoodDecimalSeparator)
            If Not IsNothing(Bonus_Node.Attributes("ScheduledPays")) Then ScheduledPaysString = Bonus_Node.Attributes("ScheduledPays").Value
            If Not IsNothing(Bonus_Node.Attributes("Credit")) Then Credit = Bonus_Node.Attributes("Credit").Value.Replace(BadDecimalSeparator, GoodDecimalSeparator)
            Dim SplittedScheduledPays As String() = Split(ScheduledPaysString, "/*\")
            ' The balance is parsed in its own Try. A bad Money value is logged and leaves
            ' DefaultMoney at 0 without discarding the rest of the account.
            Try
                If Not IsNothing(Bonus_Node.Attributes("Money")) Then DefaultMoney = Bonus_Node.Attributes("Money").Value.Replace(BadDecimalSeparator, GoodDecimalSeparator)
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            ' The schedule has its own Try as well. An entry that fails conversion is logged and
            ' ends the loop, but entries added before it are kept.
            Try
                For Each ScheduledPaySTR In SplittedScheduledPays
                    Dim DoubleSplittedScheduledPay As String() = Split(ScheduledPaySTR, "**")
                    ' An entry needs at least five "**"-separated fields; shorter entries are
                    ' skipped and extra fields are ignored. Field 0 is Unix time passed through
                    ' DateFromUNIXtime, field 1 is the amount as a Single after separator
                    ' normalisation, and field 2 is passed as text. Fields 3 and 4 are converted
                    ' to Integers, and Nothing fills the fourth argument. For example,
                    ' "a**b**c**d" has four fields and is dropped.
                    If DoubleSplittedScheduledPay.Length > 4 Then
                        Dim NewSchedule As New User.BillingInfo.ScheduledPayingInfo(DateFromUNIXtime(CLng(DoubleSplittedScheduledPay(0))), CSng(DoubleSplittedScheduledPay(1).Replace(BadDecimalSeparator, GoodDecimalSeparator)), DoubleSplittedScheduledPay(2), Nothing, CInt(DoubleSplittedScheduledPay(3)), CInt(DoubleSplittedScheduledPay(4)))
                        If Not IsNothing(NewSchedule) Then ScheduledPays.Add(NewSchedule)
                    End If
                Next
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            ' Lookup by GUID happens only after the separately guarded balance and schedule
            ' parsing has finished.
            Dim NewBonus As Settings.MoneyAccountInfo = FindIndexCore.FindMoneyAccountFromGUID(GUID)
            If IsNothing(NewBonus) Then
                NewBonus = New Settings.MoneyAccountInfo(GUID, Name, Comment, DefaultMoney, ScheduledPays, RecomendedPay)
            Else
                ' An existing account changes only its Name and Comment, inside a lock on that
                ' instance. Its balance, schedule and recommended pay stay as they were.
                SyncLock NewBonus
                    NewBonus.Name = Name
                    NewBonus.Comment = Comment
                End SyncLock
            End If
            ' Credit is applied on both paths, outside the lock, so a reused account still gets
            ' the value from the node.
            NewBonus.Credit = Credit
            Return NewBonus
        Catch ex As Exception
            ErrorToLog(ex)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Reads one pay bonus and returns the registered or new instance. Unlike the other readers,
    ''' PaySize and BonusSize are converted from their text without swapping decimal separators.
    ''' </summary>
    Friend Function GetPayBonusFromXML(ByVal Bonus_Node As System.Xml.XmlNode, Optional ByVal IsImport As Boolean = False) As Settings.BonusInfo
        Try
            Dim PaySize As Single = 0
            Dim BonusSize As Single = 0
            Dim BonusType As Settings.BonusInfo.BonusTypeInfo = Settings.BonusInfo.BonusTypeInfo.FromPaySize
            Dim BonusSizeType As Settings.BonusInfo.BonusTypeInfo = Settings.BonusInfo.BonusTypeInfo.FromPaySize
            Dim LinkedGUIDs As New List(Of Long)
            Dim LinkedGUIDStr As String = ""
            Dim GUID As Long = 0

            If Not IsNothing(Bonus_Node.Attributes("PaySize")) Then PaySize = Bonus_Node.Attributes("PaySize").Value
            If Not IsNothing(Bonus_Node.Attributes("BonusSize")) Then BonusSize = Bonus_Node.Attributes("BonusSize").Value
            ' Both type attributes convert to BonusTypeInfo through their numeric value. Text that
            ' is not a number ends in the Catch.
            If Not IsNothing(Bonus_Node.Attributes("BonusType")) Then BonusType = Bonus_Node.Attributes("BonusType").Value
            If Not IsNothing(Bonus_Node.Attributes("BonusSizeType")) Then BonusSizeType = Bonus_Node.Attributes("BonusSizeType").Value
            ' Links use the same "||" format and numeric filtering as the discount reader.
            If Not IsNothing(Bonus_Node.Attributes("LinkedGUIDs")) Then
                LinkedGUIDStr = Bonus_Node.Attributes("LinkedGUIDs").Value
                Dim LinkedGUIDStr_Array As String() = Split(LinkedGUIDStr, "||")
                For Each LinkedAccountGUID1 In LinkedGUIDStr_Array
                    If IsNumeric(LinkedAccountGUID1) Then LinkedGUIDs.Add(LinkedAccountGUID1)
                Next
            Else
                ' Without a LinkedGUIDs attribute, the list holds this single fixed value instead
                ' of staying empty. An attribute that is present but empty still gives an empty
                ' list.
                LinkedGUIDs.Add(12211221122112)
            End If
            If Not IsNothing(Bonus_Node.Attributes("GUID")) Then GUID = Bonus_Node.Attributes("GUID").Value
            ' The lookup goes through FindPayBonusFromGUID2, and a found bonus is updated rather
            ' than replaced.
            Dim NewBonus As Settings.BonusInfo = FindIndexCore.FindPayBonusFromGUID2(GUID)
            If IsNothing(NewBonus) Then
                NewBonus = New Settings.BonusInfo(PaySize, BonusSize, GUID, BonusType, BonusSizeType, LinkedGUIDs)
            Else
                ' All bonus fields, including the link list, are overwritten under a lock on the
                ' shared instance, so they change together for code that locks the same object.
                SyncLock NewBonus
                    NewBonus.PaySize = PaySize
                    NewBonus.BonusSize = BonusSize
                    NewBonus.BonusType = BonusType
                    NewBonus.BonusSizeType = BonusSizeType
                    NewBonus.LinkedGUIDs.Clear()
                    NewBonus.LinkedGUIDs = LinkedGUIDs
                End SyncLock
            End If
            ' RefDBoj runs only on success, after the bonus holds its final values.
            RefDBoj()
            Return NewBonus
        Catch ex As Exception
            ErrorToLog(ex)
            Return Nothing
        End Try
    End Function

End Class
End Namespace
