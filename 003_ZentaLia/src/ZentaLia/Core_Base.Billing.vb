Imports System.Threading

' Client billing: balance changes, day cost, stop date, status, recommended payments, fees,
' time billing and traffic counters.
Partial Module Core

    ''' <summary>
    ''' The limit a cashier or the API sets on a client's day traffic limits (ServiceBG_Core.LansTrafficLimit.vb).
    ''' </summary>
    Friend Enum DayLimitTypes
        DayLimit = 0
        RxLimit
        TxLimit
        PriorityLimit
        MinStepedTrafficLimit_Rx
        MinStepedTrafficLimit_Tx
        MinStepedturnOffTrafficOnLimitZero
        TurnOffClientOnLimitZero
        Start_Time
    End Enum

    ''' <summary>
    ''' The limit a cashier or the API sets on a client's month traffic limits (ServiceBG_Core.LansTrafficLimit.vb).
    ''' </summary>
    Friend Enum MonthLimitTypes
        MonthLimit = 0
        RxLimit
        TxLimit
        PriorityLimit
        MinStepedTrafficLimit_Rx
        MinStepedTrafficLimit_Tx
        MinStepedturnOffTrafficOnLimitZero
        ResetTrafficOnFirstDay
        TurnOffClientOnLimitZero
        Start_Time
    End Enum

    ''' <summary>
    ''' Why a fee record is rebuilt by InitFee; the numbers lie above every config version
    ''' InitFee is also called with.
    ''' </summary>
    Friend Enum FeesType
        AddedManualy = 1000
        PermanentlyDeleted = 1001
    End Enum

    ''' <summary>
    ''' What set a client's next tariff.
    ''' </summary>
    Friend Enum TarifInitiatorType
        Manual = 0
        OnUnblockPayPeriodEnd
    End Enum

    ''' <summary>
    ''' System cursor ids for SetSystemCursor.
    ''' </summary>
    Friend Enum SYSTEM_IDC As UInteger
        IDC_ARROW_ = 32512
    End Enum

    ''' <summary>
    ''' The value PrevMyCredit holds while no credit was taken yet.
    ''' </summary>
    Friend Const UnusedPrevPayValue As Single = -999999

    ''' <summary>
    ''' A client's balance is about to change: the cached recommendations (stop date, next pay,
    ''' turbo and promised-payment flags) are rebuilt on the next read.
    ''' </summary>
    Friend Sub WaitNewCash(Usr As User)
        If IsNothing(Usr) Then Exit Sub
        Usr.Billing.NeedToUpdateRecomendations = True
    End Sub

    ''' <summary>
    ''' The client's state at CurDate: (0) on by balance, dates and the enabled flag alone;
    ''' (1) the working state, which a running promised payment or friendly access keeps on and
    ''' a reservation turns off. Refresh keeps them as the client's state (StatusON2, StatusON) with
    ''' the reason he is off (BlockReason, NoBlock while on), which the unblock checks read.
    ''' </summary>
    Friend Function GetUserStatusON_NEW(Usr As User, CurDate As Date, Optional Refresh As Boolean = False, Optional NoLoop As Boolean = False, Optional Quiet As Boolean = False) As Boolean()
        Dim Res() As Boolean = {False, False}
        Try
            Dim ByDates As Boolean = (CurDate - Usr.Autorize.StartDate).TotalSeconds >= 0 And (CurDate - Usr.Autorize.StopDate).TotalSeconds <= 0
            Dim ByMoney As Boolean = CDec(Usr.Billing.Money) + CDec(Usr.Billing.MyCredit) >= 0 And Not Usr.Billing.BlockedWithNoMoney
            Res(0) = Usr.Autorize.Enabled And ByDates And ByMoney And Not Usr.Billing.IsRemoved
            Res(1) = Res(0)
            If Usr.Autorize.Enabled And ByDates And Not Usr.Billing.IsRemoved Then
                If IsPromisedPay(Usr) Or IsFriendlyAccess(Usr) Then Res(1) = True
            End If
            If IsReserving(Usr) Then Res(1) = False
            If Refresh Then
                Dim NoMoney As Boolean = CDec(Usr.Billing.Money) + CDec(Usr.Billing.MyCredit) < 0
                Usr.Billing.StatusON2 = Res(0)
                Usr.Billing.StatusON = Res(1)
                Usr.Billing.BlockReason = If(Res(1), BlockReasonInfo.NoBlock, If(Not Usr.Autorize.Enabled, BlockReasonInfo.Disabled, If(Not ByDates, BlockReasonInfo.Dates,
                    If(Usr.Billing.BlockedWithNoMoney, If(NoMoney, BlockReasonInfo.NoMoneyToFeeAndBalance, BlockReasonInfo.NoMoneyToFee), If(NoMoney, BlockReasonInfo.Balance, If(IsReserving(Usr), BlockReasonInfo.Reserved, BlockReasonInfo.NoBlock))))))
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Res
    End Function

    ''' <summary>
    ''' Recomputes a client's working state.
    ''' </summary>
    Friend Sub ProcessUserState(Usr As User)
        Try
            GetUserStatusON_NEW(Usr, Now, True)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Follows the client's start and stop dates: stopped by dates outside them.
    ''' </summary>
    Friend Sub ProcessCurDate(Usr As User)
        Try
            Usr.Billing.StopedByDates = (Now - Usr.Autorize.StartDate).TotalSeconds < 0 Or (Now - Usr.Autorize.StopDate).TotalSeconds > 0
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The date the client's current billing period counts from: the last fee date.
    ''' </summary>
    Friend Function GetCurBillDate(Usr As User) As Date
        Try
            Return BG_Fee.GetPrevTariffFeeDateFromDate(Usr, Usr.Billing.Tarif, Now, False, False)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Today
    End Function

    ''' <summary>
    ''' What the client pays from now up to EndDate: the day cost for each day, less the balance
    ''' (WithBalance) and the credit (WithCredit). Never below 0. OnlyOneDay takes one day only.
    ''' </summary>
    Friend Function GetRecomededPayFromDate(Usr As User, EndDate As Date, Optional WithBalance As Boolean = True, Optional WithServices As Boolean = True, Optional WithCredit As Boolean = False, Optional p6 As Boolean = False, Optional p7 As Boolean = False, Optional OnlyOneDay As Boolean = False, Optional p9 As Boolean = False) As Single
        Try
            Dim Days As Double = If(OnlyOneDay, 1, Math.Max(0, Math.Ceiling((EndDate - Now).TotalDays)))
            Dim Pay As Decimal = CDec(GetDayCost(Usr, Not WithServices)) * CDec(Days)
            If WithBalance Then Pay -= CDec(Usr.Billing.Money)
            If WithCredit Then Pay -= CDec(Usr.Billing.MyCredit)
            If Pay < 0 Then Pay = 0
            Return CSng(Math.Round(Pay, 2, MidpointRounding.AwayFromZero))
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' The payment that keeps the client on until its next tariff fee.
    ''' </summary>
    Friend Function GetRecomendedPay(Usr As User) As Single
        Try
            Return GetRecomededPayFromDate(Usr, BG_Fee.GetNextTariffFeeDateFromDate(Usr, Usr.Billing.Tarif, Now), True, True)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' The next tariff fee with the client's services (what the next write-off takes).
    ''' </summary>
    Friend Function GetNextCash(Usr As User, Optional ByRef ServPay As Single = 0) As Single
        Try
            Dim Fee = GetPersonalFeeSize(Usr)
            Dim Pay As Decimal = Fee(0) + Fee(1)
            ServPay = 0
            For Each CS As CurServiceInfo In Usr.Billing.CurServices
                Dim Srv = CS.DstService
                If IsNothing(Srv) OrElse Srv.IsOnetimeService Then Continue For
                ServPay += CSng(GetPersonalServiceFeeSize(Usr, Srv, CS))
            Next
            Return CSng(Math.Round(Pay + CDec(ServPay), 2, MidpointRounding.AwayFromZero))
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' What the client must still add for the next write-off: the next fee less the balance,
    ''' never below 0.
    ''' </summary>
    Friend Function GetNextCash3(Usr As User) As Single
        Try
            Dim Pay As Decimal = CDec(GetNextCash(Usr)) - CDec(Usr.Billing.Money)
            Return CSng(If(Pay < 0, 0, Math.Round(Pay, 2, MidpointRounding.AwayFromZero)))
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' The money the balance is short of a write-off: what a blocked client must pay to be
    ''' started again.
    ''' </summary>
    Friend Function GetBlockCash(Usr As User) As Single
        Dim Need As Decimal = -(CDec(Usr.Billing.Money) + CDec(Usr.Billing.MyCredit))
        Return CSng(If(Need < 0, 0, Math.Round(Need, 2, MidpointRounding.AwayFromZero)))
    End Function

    ''' <summary>
    ''' Writes a balance change: the moneys row, the new balance and the state that follows.
    ''' ZeroBallance first sets a negative balance to 0; StartOn1st moves the fee day to the 1st.
    ''' DataAlarm comes back True when the change could not be made.
    ''' </summary>
    Friend Sub AddCash(Usr As User, PaySize As Decimal, ZeroBallance As Boolean, StartOn1st As Boolean, Comment As String, Optional ByRef DataAlarm As Boolean = False, Optional Cashier As Settings.CashierInfo = Nothing, Optional NoSendSMS As Boolean = False, Optional PaymentType As Integer = -1, Optional FromPaymentSystem As Boolean = False)
        Try
            If IsNothing(Usr) Then DataAlarm = True : Exit Sub
            WaitNewCash(Usr)
            Dim Before As Decimal = CDec(Usr.Billing.Money)
            If ZeroBallance And Before < 0 Then Before = 0
            Dim NewBalance As Decimal = Math.Round(Before + PaySize, 2, MidpointRounding.AwayFromZero)
            Dim CashierGUID As Long = If(IsNothing(Cashier), 0, Cashier.GUID)
            AddToSQLStack("INSERT INTO `moneys` (`user_name`,`moneytime`,`cash`,`cash_name`,`value1`,`actball`,`client_login`,`actionid`,`actionsubid`,`corrected`,`basevalue`,`actionsubsubid`,`moneytype`) VALUES (@p0,@p1,@p2,@p3,@p4,@p5,@p6,@p7,@p8,0,@p2,'',0);",
                          New Object() {CStr(Usr.Autorize.MoneyAccountOrShortGUID), DateToUNIXtime2(Now), Math.Round(PaySize, 2, MidpointRounding.AwayFromZero), MyParams.CurrencyName, Comment, NewBalance, CStr(Usr.Autorize.ShortGUID), If(PaymentType < 0, 1, PaymentType), CStr(CashierGUID)}, True, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
            Usr.Billing.NoSendSMSAfterChangeBallance = NoSendSMS
            Usr.Billing.LastChangeMoneyComment = Comment
            If IsPromisedPay(Usr) And PaySize > 0 Then Usr.Billing.PayedAfterDelayedFee += CSng(PaySize)
            Usr.Billing.Money = CSng(NewBalance)
            If StartOn1st Then SetLastFeeDate(Usr, New Date(Today.Year, Today.Month, 1), False, If(IsNothing(Cashier), InitiatorType.Auto, InitiatorType.Cashier), CashierGUID, False, Nothing)
            ProcessUserState(Usr)
            ProcessStopDate(Usr, Now)
            DataAlarm = False
        Catch ex As Exception
            DataAlarm = True
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the client's balance to NewValue; with DBActions the difference is written to the
    ''' moneys table.
    ''' </summary>
    Friend Sub SetCash(Usr As User, NewValue As Decimal, Optional DBActions As Boolean = True, Optional Cashier As Settings.CashierInfo = Nothing, Optional Comment As String = "")
        Try
            Dim Diff As Decimal = Math.Round(NewValue - CDec(Usr.Billing.Money), 2, MidpointRounding.AwayFromZero)
            If DBActions Then
                AddCash(Usr, Diff, False, False, Comment, False, Cashier, True)
            Else
                WaitNewCash(Usr)
                Usr.Billing.Money = CSng(NewValue)
                ProcessUserState(Usr)
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Books the starting balance of a new client: the tariff's initial balance, when it has
    ''' one, goes to the client with a moneys row.
    ''' </summary>
    Friend Sub ProcessInitialBallance(Usr As User, Tarif As Settings.TarifInfo)
        Try
            If IsNothing(Tarif) Then Exit Sub
            If Tarif.DefaultBallance <> 0 Then AddCash(Usr, Tarif.DefaultBallance, False, False, Strings(1425), False, Nothing, True)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the client's last tariff fee date (ResetCurMonth: to today) and rebuilds the fee
    ''' schedule from it.
    ''' </summary>
    Friend Sub SetLastFeeDate(Usr As User, NewDate As Date, ResetCurMonth As Boolean, Initiator As InitiatorType, InitiatorGUID As Long, Quiet As Boolean, Terminal As Object)
        Try
            If ResetCurMonth Then NewDate = Now
            Usr.Billing.FeeDate = NewDate
            Usr.Billing.LastFeeDateChanged = True
            WriteActionLog(InitiatorAction.ClientEdited, Initiator, InitiatorGUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, CStr(NewDate), "")
            InitFee(Usr, FeesType.AddedManualy)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the last fee date of one of the client's services.
    ''' </summary>
    Friend Sub SetLastServiceFeeDate(Usr As User, ServiceGUID As Long, NewDate As Date, Optional Initiator As InitiatorType = InitiatorType.Cashier, Optional InitiatorGUID As Long = 0, Optional NegativeDays As List(Of Date) = Nothing, Optional PositiveDays As List(Of Date) = Nothing, Optional Terminal As Object = Nothing)
        Try
            Dim CS = FindIndexCore.FindServiceHandlerFromGUID(Usr, ServiceGUID)
            If IsNothing(CS) Then Exit Sub
            CS.LastFeeDate = NewDate
            WriteActionLog(InitiatorAction.ClientSetServiceFeeDate, Initiator, InitiatorGUID, Usr.Autorize.ShortGUID, ServiceGUID, Usr.Autorize.Client, CStr(NewDate), "")
            WaitNewCash(Usr)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Schedules the client's next tariff fees from his last fee (its time, FeeTime, when it fell
    ''' on his last fee date). A loaded or restored client (Reason: the config
    ''' version it was read with) gets them only when it has none; a manual change
    ''' (AddedManualy) rebuilds them; a client deleted for good keeps none.
    ''' </summary>
    Friend Sub InitFee(Usr As User, Reason As Integer)
        Try
            If IsNothing(Usr.Billing.ScheduledPaying) Then Usr.Billing.ScheduledPaying = New List(Of User.BillingInfo.ScheduledPayingInfo)
            Dim IsTariffFee As Predicate(Of User.BillingInfo.ScheduledPayingInfo) = Function(S) S.IsSystemPayment AndAlso S.SystemPayInitializer = User.BillingInfo.ScheduledPayingServiceInitializer.Tariff
            SyncLock Usr.Billing.ScheduledPaying
                If Reason = FeesType.AddedManualy Or Reason = FeesType.PermanentlyDeleted Then
                    Usr.Billing.ScheduledPaying.RemoveAll(IsTariffFee)
                ElseIf Usr.Billing.ScheduledPaying.Exists(IsTariffFee) Then
                    Exit Sub
                End If
            End SyncLock
            If Reason = FeesType.PermanentlyDeleted Then Exit Sub
            If IsNothing(BG_Fee) Then Exit Sub
            BG_Fee.AddNextTariffSubscrFee(Usr, Usr.Billing.Tarif, If(Usr.Billing.FeeTime.Date = Usr.Billing.FeeDate, Usr.Billing.FeeTime, Usr.Billing.FeeDate), {FeeMonitor.AddSubscrFeeOptionsInfo.StandartFee, FeeMonitor.AddSubscrFeeOptionsInfo.PortFee}, True, Usr.Billing.DaysInLastMonthWithNegativeBallance2, Usr.Billing.DaysInLastMonthWithPositiveBallance2)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the client's traffic counters; -1 keeps a counter as it is. The sum goes to the
    ''' client's first address.
    ''' </summary>
    Friend Sub SetUserTraffic(Usr As User, DayRx As Decimal, DayTx As Decimal, MonthRx As Decimal, MonthTx As Decimal, AllRx As Decimal, AllTx As Decimal, Initiator As InitiatorType, InitiatorGUID As Long, Optional Terminal As Object = Nothing)
        Try
            If Usr.Autorize.IP_MAC.Count = 0 Then Exit Sub
            For i = 0 To Usr.Autorize.IP_MAC.Count - 1
                Dim ipm = Usr.Autorize.IP_MAC(i)
                Dim First As Boolean = i = 0
                If DayRx >= 0 Then ipm.CurDayTraffic = If(First, CULng(DayRx), 0UL)
                If DayTx >= 0 Then ipm.CurDayTrafficOut = If(First, CULng(DayTx), 0UL)
                If MonthRx >= 0 Then ipm.CurMonthTraffic = If(First, CULng(MonthRx), 0UL)
                If MonthTx >= 0 Then ipm.CurMonthTrafficOut = If(First, CULng(MonthTx), 0UL)
                If AllRx >= 0 Then ipm.Traffic = If(First, CULng(AllRx), 0UL)
                If AllTx >= 0 Then ipm.TrafficOut = If(First, CULng(AllTx), 0UL)
            Next
            WriteActionLog(InitiatorAction.ClientSetBonusTraffic, Initiator, InitiatorGUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' SetUserTraffic for one address of the client (by its GUID).
    ''' </summary>
    Friend Sub SetUserTraffic2(Usr As User, IP_GUID As Long, DayRx As Decimal, DayTx As Decimal, MonthRx As Decimal, MonthTx As Decimal, AllRx As Decimal, AllTx As Decimal, Initiator As InitiatorType, InitiatorGUID As Long, Optional Terminal As Object = Nothing)
        Try
            For Each ipm In Usr.Autorize.IP_MAC
                If ipm.GUID <> IP_GUID Then Continue For
                If DayRx >= 0 Then ipm.CurDayTraffic = CULng(DayRx)
                If DayTx >= 0 Then ipm.CurDayTrafficOut = CULng(DayTx)
                If MonthRx >= 0 Then ipm.CurMonthTraffic = CULng(MonthRx)
                If MonthTx >= 0 Then ipm.CurMonthTrafficOut = CULng(MonthTx)
                If AllRx >= 0 Then ipm.Traffic = CULng(AllRx)
                If AllTx >= 0 Then ipm.TrafficOut = CULng(AllTx)
            Next
            WriteActionLog(InitiatorAction.ClientSetBonusTraffic, Initiator, InitiatorGUID, Usr.Autorize.ShortGUID, IP_GUID, Usr.Autorize.Client, "", "")
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Zeroes the client's day, month or all traffic counters and starts the day/month anew.
    ''' </summary>
    Friend Sub ResetUserTraffic(Usr As User, What As ResetTrafficInfo, Optional Initiator As InitiatorType = InitiatorType.Auto, Optional InitiatorGUID As Long = 0, Optional NoLog As Boolean = False)
        Try
            Dim Day As Boolean = What = ResetTrafficInfo.DayTraffic Or What = ResetTrafficInfo.AllTraffic
            Dim Month As Boolean = What = ResetTrafficInfo.MonthTraffic Or What = ResetTrafficInfo.AllTraffic
            For Each ipm In Usr.Autorize.IP_MAC
                If Day Then ipm.CurDayTraffic = 0 : ipm.CurDayTrafficOut = 0
                If Month Then ipm.CurMonthTraffic = 0 : ipm.CurMonthTrafficOut = 0
            Next
            If Day Then Usr.DayTrafLimits.CurDayStart = Today
            If Month Then Usr.MonthTrafLimits.CurMonthStart = Today
            Usr.ActiveState.LastResetTraffic = True
            If Not NoLog Then WriteActionLog(InitiatorAction.ClientEdited, Initiator, InitiatorGUID, Usr.Autorize.ShortGUID, CInt(What), Usr.Autorize.Client, "", "")
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Fills the 24 hours of a time-billing schedule from its rows
    ''' ("HH:00  --  HH:00||rx||tx||priority||comment||id"): an hour in a row's range (start
    ''' inclusive, end exclusive) takes the row's values and is marked used; other hours keep
    ''' what they had. Priority starts at 8, or at 1 in price mode.
    ''' </summary>
    Friend Sub TimeBill(TimeBillingData As String(), ByRef TopRx24h As Single(), ByRef TopTx24h As Single(), ByRef Priority24h As Single(), ByRef Comment24h As String(), ByRef Useds As Boolean(), Optional PriceMode As Boolean = False, Optional KeepPriority As Boolean = False)
        Try
            ReDim Preserve TopRx24h(23)
            ReDim Preserve TopTx24h(23)
            ReDim Preserve Priority24h(23)
            ReDim Preserve Comment24h(23)
            ReDim Useds(23)
            For t = 0 To 23
                If Not KeepPriority Or Priority24h(t) = 0 Then Priority24h(t) = If(PriceMode, 1, 8)
            Next
            If IsNothing(TimeBillingData) Then Exit Sub
            For Each Row As String In TimeBillingData
                If IsNothing(Row) OrElse Row.Length <= 7 Then Continue For
                Dim Params() As String = Split(Row, "||")
                Dim Range As String() = Split(Params(0), "  --  ")
                If Range.Length < 2 Or Params.Length < 5 Then Continue For
                Dim t1 As Integer = CInt(Split(Range(0), ":")(0))
                Dim t2 As Integer = CInt(Split(Range(1), ":")(0))
                For h = Math.Max(0, t1) To Math.Min(24, t2) - 1
                    TopRx24h(h) = CSng(Params(1).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                    TopTx24h(h) = CSng(Params(2).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                    Priority24h(h) = CSng(Params(3).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                    Comment24h(h) = Params(4)
                    Useds(h) = True
                Next
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' A time-billing schedule from a form's time list (columns: range, rx, tx, priority or
    ''' price, note), on top of the given flat speeds.
    ''' </summary>
    Friend Function GetTimeBilling(TimeList As ListView, PriceMode As Boolean, TopRx24h As Single(), TopTx24h As Single()) As User.TimeBillingInfo
        Dim Rows As New List(Of String)
        For Each Itm As ListViewItem In TimeList.Items
            Dim Row As New Text.StringBuilder(Itm.Text)
            For i = 1 To 4
                Row.Append("||").Append(If(Itm.SubItems.Count > i, Itm.SubItems(i).Text, ""))
            Next
            Row.Append("||").Append(If(IsNothing(Itm.Tag), GetRandomString(15, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9), CStr(Itm.Tag)))
            Rows.Add(Row.ToString)
        Next
        Dim Rx() As Single = If(IsNothing(TopRx24h), New Single(23) {}, CType(TopRx24h.Clone, Single()))
        Dim Tx() As Single = If(IsNothing(TopTx24h), New Single(23) {}, CType(TopTx24h.Clone, Single()))
        Dim TB As New User.TimeBillingInfo(Rx, Tx, New Single(23) {}, New String(23) {}, Rows.ToArray, New Boolean(23) {})
        TimeBill(TB.TimeBillingData, TB.TopRx24h, TB.TopTx24h, TB.Priority24h, TB.Comment24h, TB.Useds, PriceMode)
        Return TB
    End Function

    ''' <summary>
    ''' Shows a time-billing schedule's rows in a form's time list.
    ''' </summary>
    Friend Sub FillTimeBilling(TimeBillingData As String(), TimeList As ListView)
        TimeList.BeginUpdate()
        TimeList.Items.Clear()
        If Not IsNothing(TimeBillingData) Then
            For Each Row As String In TimeBillingData
                If IsNothing(Row) OrElse Row.Length <= 7 Then Continue For
                Dim Params() As String = Split(Row, "||")
                Dim Itm As New ListViewItem(Params(0))
                For i = 1 To 4
                    Itm.SubItems.Add(If(Params.Length > i, Params(i), ""))
                Next
                If Params.Length > 5 Then Itm.Tag = Params(5)
                TimeList.Items.Add(Itm)
            Next
        End If
        TimeList.EndUpdate()
    End Sub

End Module
