' Handles what a subscriber's balance must undergo when a custom service is entered or left, plus
' the resets of daily and monthly traffic counters and the upkeep of the balance-day history.
' Entering builds a negative ScheduledPayingInfo charge dated Now and hands it to ProcessNewFee.
' Leaving takes one of three paths: it refunds the unused share of a prepaid fee, queues a
' prorated charge for the next fee date, or charges or queues a prorated final charge. Proration
' uses the previous and next fee dates and the user's list of negative-balance days.
' Core_Base.Locked is shared state that LeaveServiceAction sets and leaves set after it returns;
' every method logs its exceptions instead of rethrowing them.
Imports System.Data.SqlClient
Imports System.Management
Imports System.Net.Sockets
Imports System.Runtime.CompilerServices
Imports System.Security.Cryptography
Imports Newtonsoft.Json

Namespace ZentaLia
Partial Class FeeMonitor
    ''' <summary>
    ''' The values are not contiguous: NoDiscount is -1 and FastReturn jumps to 11, so they cannot
    ''' be used as a dense array index.
    ''' </summary>
    Friend Enum MoneyWriteDiscountInfo
        NoDiscount = -1
        ZeroTraffic = 0
        NoActive = 1
        BenefitTime = 2
        FastReturn = 11
    End Enum
    Public Enum AddSubscrFeeOptionsInfo
        StandartFee = 0
        PortFee = 1
        Service = 2
    End Enum

    Friend FirstProcessFee As Boolean = True

    Friend ShortCycle As Boolean = False

    ''' <summary>
    ''' Charges only when the service is prepaid (PayTime PreFee) or ForcedPay is set; otherwise it
    ''' does nothing. The branch is chosen by PayAfterDay2, and only the first branch can scale the
    ''' fee for a partial period. The fee is negated and rounded to two places away from zero, so
    ''' 10.005 becomes -10.01.
    ''' </summary>
    Public Sub EnterServiceAction(Usr As User, SVC As Settings.CustomServiceInfo, SVC_Handler As CurServiceInfo, DaysInLastMonthWithNegativeBallance2 As List(Of DateTime), DaysInLastMonthWithPositiveBallance2 As List(Of DateTime), Optional ForcedPay As Boolean = False, Optional OnlyBlockIfNoMoney As Boolean = False, Optional AddSecs As Integer = 0, Optional NoWaitCash As Boolean = False, Optional TIND As Settings.TarifInfo = Nothing)
        Try
            Dim AddSecs2 As Integer = AddSecs
            ' AtSelectedDay, FromCreationDate and WithFee services share this branch, which
            ' measures the current period so that PartFee services pay only for the days left in
            ' it.
            If SVC.PayAfterDay2 = Settings.CustomServiceInfo.ServicePaymentType.AtSelectedDay Or SVC.PayAfterDay2 = Settings.CustomServiceInfo.ServicePaymentType.FromCreationDate Or
           SVC.PayAfterDay2 = Settings.CustomServiceInfo.ServicePaymentType.WithFee Then 'скорректировать по дням месаца
                If SVC.PayTime = Settings.PayTimeInfo.PreFee Or ForcedPay Then
                    Dim CurServiceFeeSize As Single = Core_Base.GetPersonalServiceFeeSize(Usr, SVC, SVC_Handler, Nothing)
                    Dim CurServiceFeeSize_NEG As Single = Math.Round(-CurServiceFeeSize, 2, MidpointRounding.AwayFromZero)
                    Dim PrevSVCDate As Date = Now
                    Dim PeriodStartDate As Date = Now
                    If SVC.PayAfterDay2 = Settings.CustomServiceInfo.ServicePaymentType.WithFee Then
                        ' In this branch PeriodStartDate is the previous fee date, or Now when
                        ' no fee date has been set yet for a monthly or creation-date tariff.
                        PrevSVCDate = Usr.Billing.FeeDate.Date
                        ' When no tariff is passed, the user's current tariff is used, both for
                        ' the check below and for finding the next fee date.
                        If IsNothing(TIND) Then TIND = Usr.Billing.Tarif
                        ' Comparing a Date with Nothing compares it with the default Date value,
                        ' so an unset FeeDate matches here.
                        If PrevSVCDate = Nothing And (TIND.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.Everymonth Or
                            TIND.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.FromCreationDate) Then
                            PeriodStartDate = Now
                        Else
                            PeriodStartDate = PrevSVCDate
                        End If
                    Else
                        ' For AtSelectedDay and FromCreationDate, the period starts at the
                        ' service's own previous fee date as of Now.
                        PrevSVCDate = GetPrevServiceFeeDateFromDate(Usr, SVC, Now, False)
                        PeriodStartDate = PrevSVCDate
                    End If
                    Dim NextSVDate As Date = GetNextServiceFeeDateFromDate(Usr, SVC, PrevProcessFee, Usr.Billing.DaysInLastMonthWithNegativeBallance2, Usr.Billing.DaysInLastMonthWithPositiveBallance2, False, TIND)
                    ' Both ends are whole dates, so DD is the exact number of days in the period.
                    Dim DD As Integer = (NextSVDate.Date - PeriodStartDate.Date).TotalDays
                    Dim OPK As Single = 1
                    If SVC.PartFee Then
                        ' Example: the period has 30 days and the next fee date is 12 days away,
                        ' so OPK = 12 / 30 = 0.4. A ratio above 1, or one that is zero or negative
                        ' because the next date is today or already past, falls back to the full
                        ' fee.
                        OPK = Math.Ceiling((NextSVDate.Date - Now.Date).TotalDays) / DD
                        If OPK > 1.0F Then
                            OPK = 1.0F
                        ElseIf OPK <= 0.0F Then
                            OPK = 1.0F
                        End If
                    End If
                    ' The initiator id is a random seven-character string drawn from the digits 0
                    ' to 9.
                    Dim SchedulePay_InitiatorGUID As String = Core_Base.GetRandomString(7, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
                    ' In this branch the personal-algorithm flag is read from SVC_Handler; the
                    ' other two branches read it from Usr.Billing.
                    Dim SchedulePayItem As New User.BillingInfo.ScheduledPayingInfo(Now, CurServiceFeeSize_NEG, Usr, SchedulePay_InitiatorGUID, User.BillingInfo.ScheduledPayingServiceInitializer.Service, SVC.GUID, 0, User.BillingInfo.ScheduledPayingServiceAction.ProcessFee, False, False, SVC_Handler.PersonalFeeAlgoritm > 0, False, False)
                    SchedulePayItem.FromEnter = True
                    ' The negative-day list is copied so that removing today below does not change
                    ' Usr.Billing's own list. The positive-day list is passed empty, and this
                    ' branch ignores the day-list parameters.
                    Dim OnlyDaysInLastMonthWithNegativeBallance2 As New List(Of DateTime), OnlyDaysInLastMonthWithPositiveBallance2 As New List(Of DateTime) : OnlyDaysInLastMonthWithNegativeBallance2.AddRange(Usr.Billing.DaysInLastMonthWithNegativeBallance2)
                    Dim StartDay As Date = PrevSVCDate.Date, EndDay As Date = Date.Today
                    'можно ли проходить по дням, где были положительные расчеты?
                    If Usr.Billing.StatusON Then OnlyDaysInLastMonthWithNegativeBallance2.Remove(Date.Today)
                    SchedulePayItem.DoProcessCurDate = False
                    SchedulePayItem.UsePersonalPaymentK = True
                    ' OPK travels on the item so that the fee processor can scale the charge; when
                    ' PartFee is off it stays 1 and the full fee is taken.
                    SchedulePayItem.PersonalPaymentK = OPK
                    ' OnlyBlockIfNoMoney and NoWaitCash are passed straight through. The fourth
                    ' argument is 2 plus the caller's AddSecs.
                    Core_Base.BG_Fee.ProcessNewFee(SchedulePayItem, OnlyDaysInLastMonthWithNegativeBallance2, OnlyDaysInLastMonthWithPositiveBallance2, 2 + AddSecs2, True, False, 0, False, OnlyBlockIfNoMoney, 0, NoWaitCash, False, False)
                End If
            ElseIf SVC.PayAfterDay2 = Settings.CustomServiceInfo.ServicePaymentType.Everymonth Then
                ' Everymonth services are charged the full fee at once, with no proration.
                If SVC.PayTime = Settings.PayTimeInfo.PreFee Or ForcedPay Then
                    Dim CurServiceFeeSize As Single = Core_Base.GetPersonalServiceFeeSize(Usr, SVC, SVC_Handler, Nothing)
                    Dim CurServiceFeeSize_NEG As Single = Math.Round(-CurServiceFeeSize, 2, MidpointRounding.AwayFromZero)
                    Dim PrevSVCDate As Date = Core_Base.BG_Fee.GetPrevServiceFeeDateFromDate(Usr, SVC, Now, False)
                    Dim SchedulePay_InitiatorGUID As String = Core_Base.GetRandomString(7, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
                    Dim SchedulePayItem As New User.BillingInfo.ScheduledPayingInfo(Now, CurServiceFeeSize_NEG, Usr, SchedulePay_InitiatorGUID, User.BillingInfo.ScheduledPayingServiceInitializer.Service, SVC.GUID, 0, User.BillingInfo.ScheduledPayingServiceAction.ProcessFee, False, False, Usr.Billing.PersonalFeeAlgoritm > 0, False, False)
                    SchedulePayItem.FromEnter = True
                    SchedulePayItem.DoProcessCurDate = False
                    ProcessNewFee(SchedulePayItem, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, 2 + AddSecs2, True, False, 0, False, OnlyBlockIfNoMoney, 0, NoWaitCash, False, False)
                End If
            Else
                ' Every other payment type, such as OneTime, is also charged the full fee at once.
                If SVC.PayTime = Settings.PayTimeInfo.PreFee Or ForcedPay Then
                    Dim CurServiceFeeSize As Single = Core_Base.GetPersonalServiceFeeSize(Usr, SVC, SVC_Handler, Nothing)
                    Dim CurServiceFeeSize_NEG As Single = Math.Round(-CurServiceFeeSize, 2, MidpointRounding.AwayFromZero)
                    Dim SchedulePay_InitiatorGUID As String = Core_Base.GetRandomString(7, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
                    Dim SchedulePayItem As New User.BillingInfo.ScheduledPayingInfo(Now, CurServiceFeeSize_NEG, Usr, SchedulePay_InitiatorGUID, User.BillingInfo.ScheduledPayingServiceInitializer.Service, SVC.GUID, 0, User.BillingInfo.ScheduledPayingServiceAction.ProcessFee, False, False, Usr.Billing.PersonalFeeAlgoritm > 0, False, False)
                    SchedulePayItem.FromEnter = True
                    SchedulePayItem.DoProcessCurDate = False
                    ProcessNewFee(SchedulePayItem, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, 2 + AddSecs2, True, False, 0, False, OnlyBlockIfNoMoney, 0, NoWaitCash, False, False)
                End If
            End If
        Catch ex As Exception
            Core_Base.ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Settles the fee of a service the subscriber is leaving. A prepaid service may get a refund
    ''' of the unused days. A postpaid periodic service gets a prorated charge queued for its next
    ''' fee date. Any other postpaid service is charged a prorated amount now, or queued when Locked
    ''' is set.
    ''' </summary>
    Public Sub LeaveServiceAction(Usr As User, PrevSVC As Settings.CustomServiceInfo, SVC_Handler As CurServiceInfo, DaysInLastMonthWithNegativeBallance2 As List(Of DateTime), DaysInLastMonthWithPositiveBallance2 As List(Of DateTime), Optional NoWaitCash As Boolean = False, Optional FromManualDisable As Boolean = False)
        Try
            ' WithFee and OneTime are not periodic here, so postpaid services of those types reach
            ' the final Else.
            Dim PeriodicPay As Boolean = PrevSVC.PayAfterDay2 = Settings.CustomServiceInfo.ServicePaymentType.AtSelectedDay Or PrevSVC.PayAfterDay2 = Settings.CustomServiceInfo.ServicePaymentType.Everymonth Or
        PrevSVC.PayAfterDay2 = Settings.CustomServiceInfo.ServicePaymentType.FromCreationDate
            If (PeriodicPay And PrevSVC.PayTime = Settings.PayTimeInfo.PreFee) Or (Not PeriodicPay And PrevSVC.PayTime <> Settings.PayTimeInfo.PostFee) Then
                'пересчет переплаты
                If PrevSVC.AutoRecalculate And Not SVC_Handler.MinusOnPrevPay And SVC_Handler.CurPays > PrevSVC.FeeAfterNpays Then
                    ' A refund happens only when AutoRecalculate is on, no refund has been made
                    ' yet (MinusOnPrevPay is false) and CurPays exceeds FeeAfterNpays.
                    Dim OldNextFeeDate As Date = GetNextServiceFeeDateFromDate(Usr, PrevSVC, SVC_Handler.LastFeeDate, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, False, Nothing)
                    Dim LastFeeDate As Date = SVC_Handler.LastFeeDate.Date
                    Dim RefundDays As Integer = 0
                    Core_Base.ProcessCurDate(Usr)
                    Dim CurDate As Date = Core_Base.GetCurBillDate(Usr)
                    ' Once the old next fee date has passed, nothing is owed back. Exit Sub also
                    ' skips setting MinusOnPrevPay after the If.
                    If (OldNextFeeDate - CurDate).TotalDays < 0 Then Exit Sub
                    Dim AllDays As Integer = (OldNextFeeDate - LastFeeDate).TotalDays
                    ' Example: the last fee was on the 1st, the old next fee date is the 31st
                    ' (AllDays 30) and the bill date is the 11th (10 days in), so RefundDays = 30
                    ' - 10 - 1 = 19.
                    RefundDays = AllDays - (CurDate - LastFeeDate).TotalDays - 1
                    If RefundDays < 0 Then Exit Sub
                    ' RefundDays equals AllDays only when the bill date lies one day before
                    ' LastFeeDate. The refund is then capped at AllDays - 1 days, except in a
                    ' one-day period.
                    If AllDays > 1 And RefundDays = AllDays Then RefundDays = RefundDays - 1
                    ' Continuing the example, OPK = 19 / 30, about 0.633, and a fee of 300 gives a
                    ' refund of about 190.
                    Dim OPK As Single = RefundDays / AllDays
                    Dim PersonalServiceFeeSize As Single = Core_Base.GetPersonalServiceFeeSize(Usr, PrevSVC, SVC_Handler, Nothing)
                    Dim PersonalServiceFeeSize_Refund As Single = Core_Base.TrimDigit(PersonalServiceFeeSize * OPK, 2)
                    Core_Base.WaitNewCash(Usr)
                    Dim SchedulePay_InitiatorGUID As String = Core_Base.GetRandomString(7, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
                    ' The refund amount stays positive, unlike the charges, and the item uses the
                    ' Recalculate action under SVC_Handler.DstGUID, with PrevGUID naming the
                    ' service left.
                    Dim SchedulePayItem As New User.BillingInfo.ScheduledPayingInfo(Now, PersonalServiceFeeSize_Refund, Usr, SchedulePay_InitiatorGUID, User.BillingInfo.ScheduledPayingServiceInitializer.Service, SVC_Handler.DstGUID, 0, User.BillingInfo.ScheduledPayingServiceAction.Recalculate, False, False, SVC_Handler.PersonalFeeAlgoritm > 0, False, False)
                    SchedulePayItem.PrevGUID = PrevSVC.GUID
                    SchedulePayItem.FixedSumm = True
                    ' The flag is set before processing and again after the If, so the condition
                    ' above blocks a second refund for this handler.
                    SVC_Handler.MinusOnPrevPay = True
                    ProcessNewFee(SchedulePayItem, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, 1, True, True, 0, False, False, 0, NoWaitCash, False, False)
                End If
                SVC_Handler.MinusOnPrevPay = True
            ElseIf PeriodicPay Then
                ' This path is for postpaid periodic services: the days used since the service
                ' started are charged at the next fee date rather than now.
                Dim PrevSVCDate As Date = GetPrevServiceFeeDateFromDate(Usr, PrevSVC, Now, False)
                Dim NextSVDate As Date = GetNextServiceFeeDateFromDate(Usr, PrevSVC, SVC_Handler.LastFeeDate, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, False, Nothing)
                Dim CurServiceFeeSize As Single = Core_Base.GetPersonalServiceFeeSize(Usr, PrevSVC, SVC_Handler, Nothing)
                ' The amount starts at 0 and is filled in once DK is known.
                Dim SchedulePayItem As New User.BillingInfo.ScheduledPayingInfo(NextSVDate, 0, Usr, Core_Base.GetRandomString(7, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9}), User.BillingInfo.ScheduledPayingServiceInitializer.Service, PrevSVC.GUID, 0, User.BillingInfo.ScheduledPayingServiceAction.ProcessFee, False, False, SVC_Handler.PersonalFeeAlgoritm > 0, True, False)
                SchedulePayItem.Changed = True
                Dim DK As Single = 1.0
                Dim NotPayDays As Integer = 0
                ' AllDays is measured from the original previous fee date, before that date may be
                ' moved to the service start below.
                Dim AllDays As Integer = (NextSVDate - PrevSVCDate).TotalDays
                ' If the service started inside the period, counting begins at its start date.
                If (SVC_Handler.StartDate - PrevSVCDate).TotalDays > 0 Then PrevSVCDate = SVC_Handler.StartDate
                Dim CurDate As Date = PrevSVCDate
                Dim ED As Date = Today.AddDays(1)
                ' The loop walks from the start through tomorrow and counts each day after
                ' StartDate that is not in the negative-balance list. The start day itself gives
                ' zero minutes, so it is never counted.
                While (ED - CurDate).TotalDays >= 0
                    If (CurDate - SVC_Handler.StartDate).TotalMinutes > 0 Then
                        'отнимаем от полного периода дни, когда трафик не списывался
                        If (Usr.Billing.DaysInLastMonthWithNegativeBallance2.IndexOf(CurDate.Date) < 0) Then NotPayDays += 1
                    End If

                    CurDate = CurDate.AddDays(1)
                End While
                ' Example: AllDays is 30 and NotPayDays is 9, so DK = 10 / 30 = 0.333, and a fee
                ' of 300 gives -100.00, marked as Part.
                DK = (NotPayDays + 1) / AllDays
                If DK > 1.0F Then
                    DK = 1.0F
                ElseIf DK < 1.0F Then
                    SchedulePayItem.Part = True
                End If
                SchedulePayItem.PaySize = Math.Round(-CurServiceFeeSize * DK, 2, MidpointRounding.AwayFromZero)
                SchedulePayItem.PlannedPaySize = SchedulePayItem.PaySize
                ' The charge is only queued here; no money moves until the scheduled date.
                Usr.Billing.ScheduledPaying.Add(SchedulePayItem) 'добавляем следующий запланированный платеж
            Else
                ' This path is for postpaid services that are not periodic, for example WithFee
                ' and OneTime.
                Dim CurServiceFeeSize As Single = Core_Base.GetPersonalServiceFeeSize(Usr, PrevSVC, SVC_Handler, Nothing)
                Dim CurServiceFeeSize_NEG As Single = Math.Round(-CurServiceFeeSize, 2, MidpointRounding.AwayFromZero)
                Core_Base.WaitNewCash(Usr)
                Dim CheckDate As Date = Now
                ' Locked is shared through Core_Base: false charges immediately, true queues the
                ' item at CheckDate. It keeps its value after this method returns.
                Core_Base.Locked = False
                If PrevSVC.PayAfterDay2 = Settings.CustomServiceInfo.ServicePaymentType.WithFee Then 'если идем назад, то
                    'НОВЫЙ АЛГОРИТМ: ИДЕМ НАЗАД ОТ СЛЕДУЮЩЕГО АБСОЛЮТНОГО СПИСАНИЯ
                    CheckDate = GetRealNextFeeDate(Usr) 'платеж перед следующим полным платежом
                    Core_Base.Locked = True
                ElseIf PrevSVC.PayAfterDay2 = Settings.CustomServiceInfo.ServicePaymentType.OneTime Then 'Однократно
                    ' A OneTime service is settled at its ShutdownTime.
                    CheckDate = PrevSVC.ShutdownTime
                    Core_Base.Locked = True
                End If

                Dim PrevSVCDate As Date = GetPrevServiceFeeDateFromDate(Usr, PrevSVC, Now, False)
                Dim PrevDK As Single = 1.0F
                Dim NotPayDays As Integer = 0
                ' For types other than WithFee and OneTime, CheckDate stays Now, so the period
                ' ends at the moment of leaving.
                Dim AllDays As Integer = (CheckDate - PrevSVCDate).TotalDays
                If (SVC_Handler.StartDate - PrevSVCDate).TotalDays > 0 Then PrevSVCDate = SVC_Handler.StartDate
                Dim CurDate As Date = PrevSVCDate
                Dim ED As Date = Today.AddDays(1)
                While (ED - CurDate).TotalDays >= 0
                    If (CurDate - SVC_Handler.StartDate).TotalMinutes > 0 Then
                        'отнимаем от полного периода дни, когда трафик не списывался
                        If (Usr.Billing.DaysInLastMonthWithNegativeBallance2.IndexOf(CurDate.Date) < 0) Then NotPayDays += 1
                    End If
                    CurDate = CurDate.AddDays(1)
                End While
                ' This uses the same formula as the periodic path, but only values above 1 are
                ' clamped; the result is marked Part when it is below 1.
                PrevDK = (NotPayDays + 1) / AllDays
                If PrevDK > 1.0F Then PrevDK = 1.0F
                CurServiceFeeSize_NEG = Math.Round(-(CurServiceFeeSize * PrevDK), 2, MidpointRounding.AwayFromZero)
                Dim SchedulePayItem As New User.BillingInfo.ScheduledPayingInfo(CheckDate, CurServiceFeeSize_NEG, Usr, Core_Base.GetRandomString(7, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9}), User.BillingInfo.ScheduledPayingServiceInitializer.Service, PrevSVC.GUID, 0, User.BillingInfo.ScheduledPayingServiceAction.ProcessFee, False, False, SVC_Handler.PersonalFeeAlgoritm > 0, Core_Base.Locked, FromManualDisable)

                SchedulePayItem.Changed = True
                If PrevDK < 1.0F Then SchedulePayItem.Part = True
                ' When Locked is false the charge is processed now; otherwise it is queued for
                ' CheckDate.
                If Not Core_Base.Locked Then ProcessNewFee(SchedulePayItem, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, 1, True, True, 0, False, False, 0, NoWaitCash, False, False) Else Usr.Billing.ScheduledPaying.Add(SchedulePayItem) 'добавляем текущая платеж

            End If
        Catch ex As Exception
            Core_Base.ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Saves the current day's traffic through the SQL stack, then zeroes the day counters. The
    ''' inner Try makes sure a failure while building the query still lets the counters reset.
    ''' </summary>
    Friend Sub ResetDayTraffic(ByVal Usr As User)
        Try
            Try
                Dim SQL_Query_List As New List(Of String)
                Dim Tag As New List(Of Object), UsrList As New List(Of User)
                Core_Base.NW.MakeTrafofdayString(Usr, Tag, UsrList, SQL_Query_List)
                ' Only the first query in the list is queued.
                If SQL_Query_List.Count > 0 Then Core_Base.AddToSQLStack(SQL_Query_List(0), False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
            Catch ex As Exception
                Core_Base.ErrorToLog(ex, "", False, False, False)
            End Try
            For i As Integer = Usr.Autorize.IP_MAC.Count - 1 To 0 Step -1
                Usr.Autorize.IP_MAC(i).CurDayTraffic = 0
                Usr.Autorize.IP_MAC(i).CurDayTrafficOut = 0
                ' The bonus counters are reset inside the loop, so a user with no IP_MAC entries
                ' keeps their bonus values.
                Usr.DayTrafLimits.BonusDayTrafRx = 0
                Usr.DayTrafLimits.BonusDayTrafTx = 0
            Next
            ' The new day starts at midnight plus FeeDivSecs; for example, 3600 seconds gives
            ' 01:00 today.
            Usr.DayTrafLimits.CurDayStart = Today.AddSeconds(Usr.Billing.FeeDivSecs)
        Catch ex As Exception
            Core_Base.ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Works like the daily reset: it saves traffic with the same query builder, then zeroes the
    ''' month counters and bonuses and sets the month start to the caller's date.
    ''' </summary>
    Friend Sub ResetMonthTraffic(ByVal Usr As User, MonthStartDate As Date)
        Try
            Try
                Dim SQL_Query_List As New List(Of String)
                Dim Tag As New List(Of Object), UsrList As New List(Of User)
                Core_Base.NW.MakeTrafofdayString(Usr, Tag, UsrList, SQL_Query_List)
                If SQL_Query_List.Count > 0 Then Core_Base.AddToSQLStack(SQL_Query_List(0), False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
            Catch ex As Exception
                Core_Base.ErrorToLog(ex, "", False, False, False)
            End Try
            For i As Integer = Usr.Autorize.IP_MAC.Count - 1 To 0 Step -1
                Usr.Autorize.IP_MAC(i).CurMonthTraffic = 0
                Usr.Autorize.IP_MAC(i).CurMonthTrafficOut = 0
                Usr.MonthTrafLimits.BonusMonthTrafRx = 0
                Usr.MonthTrafLimits.BonusMonthTrafTx = 0
            Next
            Usr.MonthTrafLimits.CurMonthStart = MonthStartDate
        Catch ex As Exception
            Core_Base.ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Drops day entries older than MAX_STAT_DAYS from both balance-day lists, then fires the
    ''' FeeProcessed trigger. The trigger still fires if the pruning fails.
    ''' </summary>
    Friend Sub ProcessFeeTrigger(ByVal Usr As User)
        Try
            Try
                ' The loop walks backwards so that RemoveAt does not shift entries that have not
                ' been checked yet.
                For i As Integer = Usr.Billing.DaysInLastMonthWithPositiveBallance2.Count - 1 To 0 Step -1
                    If (Now - Usr.Billing.DaysInLastMonthWithPositiveBallance2(i)).TotalDays > Core_Base.MAX_STAT_DAYS Then Usr.Billing.DaysInLastMonthWithPositiveBallance2.RemoveAt(i)
                Next
                For i As Integer = Usr.Billing.DaysInLastMonthWithNegativeBallance2.Count - 1 To 0 Step -1
                    If (Now - Usr.Billing.DaysInLastMonthWithNegativeBallance2(i)).TotalDays > Core_Base.MAX_STAT_DAYS Then Usr.Billing.DaysInLastMonthWithNegativeBallance2.RemoveAt(i)
                Next
            Catch ex As Exception
                Core_Base.ErrorToLog(ex, "", False, False, False)
            End Try
            Core_Base.StartTrigger(Usr, Core_Base.TriggerTypeInfo.FeeProcessed, "", False)
        Catch ex As Exception
            Core_Base.ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Scans the queue from its end and returns the PayDate of the first system ProcessFee item
    ''' that comes from the tariff, which is the match with the highest index. If there is none, or
    ''' an error occurs, it returns Now.
    ''' </summary>
    Public Function GetRealNextFeeDate(ByVal Usr As User) As Date 'дата первого последующего запланированного платежа
        Try
            For i As Integer = Usr.Billing.ScheduledPaying.Count - 1 To 0 Step -1
                Dim CurItm As User.BillingInfo.ScheduledPayingInfo = Usr.Billing.ScheduledPaying(i)
                If Not IsNothing(CurItm) Then
                    If CurItm.IsSystemPayment Then
                        If CurItm.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.ProcessFee AndAlso
                            CurItm.SystemPayInitializer = User.BillingInfo.ScheduledPayingServiceInitializer.Tariff Then Return CurItm.PayDate
                    End If
                End If
            Next
        Catch ex As Exception
            Core_Base.ErrorToLog(ex, "", False, False, False)
        End Try
        Return Now
    End Function
    ''' <summary>
    ''' Returns a two-slot array: slot 0 holds the tariff's PortPay item and slot 1 its ProcessFee
    ''' item. Because the scan runs backwards and keeps overwriting, each slot ends up with the
    ''' lowest-index match, and a slot stays Nothing when there is no match.
    ''' </summary>
    Friend Function GetTariffSubscrFee(ByVal Usr As User)
        Try
            Dim SFA(0 To 1) As User.BillingInfo.ScheduledPayingInfo
            For i As Integer = Usr.Billing.ScheduledPaying.Count - 1 To 0 Step -1
                Dim CurItm As User.BillingInfo.ScheduledPayingInfo = Usr.Billing.ScheduledPaying(i)
                If Not IsNothing(CurItm) Then
                    If CurItm.IsSystemPayment And CurItm.SystemPayInitializer = User.BillingInfo.ScheduledPayingServiceInitializer.Tariff Then
                        If CurItm.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.ProcessFee Then
                            SFA(1) = CurItm
                        ElseIf CurItm.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.PortPay Then
                            SFA(0) = CurItm
                        End If
                    End If
                End If
            Next
            Return SFA
        Catch ex As Exception
            Core_Base.ErrorToLog(ex, "", False, False, False)
        End Try
        ' On an error the caller still gets two empty slots, so indexing the result stays valid.
        Return {Nothing, Nothing}
    End Function

End Class
End Namespace
