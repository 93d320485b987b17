' Applies one scheduled billing entry to its customer. It either changes the balance, the counters
' and the schedule, or, with OnlyReturnFeeSize set, only works out the amount for that entry. A
' Select on the entry's initializer sends tariff fees, services, promised payments,
' promised-payment fees, turbo fees and reservations down separate paths. Charges are negative
' amounts added to Billing.Money. The two day lists are shared with the part-fee and pre/post-fee
' helpers, which read them and may change them. Each path that charges follows the same order:
' build the money comment, update the balance in Decimal, then write the money record. Any
' exception is logged and the method returns 0.
Namespace ZentaLia
Partial Class FeeMonitor
    ''' <summary>
    ''' Returns the signed amount applied, or the amount that would be applied when
    ''' OnlyReturnFeeSize is set. PaySizeOrig is set ByRef to the entry's original PaySize at the
    ''' start. On the tariff path it is reset to the scaled, rounded size before the pre/post
    ''' checks. Callers can read it back even when the return value has been zeroed.
    ''' </summary>
    Friend Function ProcessNewFee(CurScheduledPay As User.BillingInfo.ScheduledPayingInfo,
                                  DaysInLastMonthWithNegativeBallance2 As List(Of Date),
                                  DaysInLastMonthWithPositiveBallance2 As List(Of Date),
                                  Optional AddSeconds As Integer = 0,
                                  Optional NoAddNextFee As Boolean = False,
                                  Optional IgnoreLogic As Boolean = False,
                                  Optional DateCorrector As Integer = 0,
                                  Optional OnlyReturnFeeSize As Boolean = False,
                                  Optional OnlyBlockIfNoMoney As Boolean = False,
                                  Optional ByRef PaySizeOrig As Single = 0,
                                  Optional NoWaitCash As Boolean = False,
                                  Optional NoLoop As Boolean = False,
                                  Optional FromUnblock As Boolean = False) As Single
        Try
            ' An entry with no parent customer returns 0 and changes nothing.
            Dim P As User = CurScheduledPay.Parent
            If IsNothing(P) Then
                Return 0
            End If
            Dim PaySize = CurScheduledPay.PaySize
            Dim PaySize2 As Single
            ' Seeds the ByRef output, so any early return still hands back the unscaled scheduled
            ' size.
            PaySizeOrig = CurScheduledPay.PaySize
            Select Case CurScheduledPay.SystemPayInitializer
                Case User.BillingInfo.ScheduledPayingServiceInitializer.Tariff
                    Dim Tarif As Settings.TarifInfo = Nothing
                    ' A Recalculate entry is priced against the tariff named by PrevGUID. Every
                    ' other action uses DstGUID.
                    If CurScheduledPay.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.Recalculate Then
                        Tarif = FindIndexCore.FindTarifIndexFromGUID(CurScheduledPay.PrevGUID)
                    Else
                        Tarif = FindIndexCore.FindTarifIndexFromGUID(CurScheduledPay.DstGUID)
                    End If
                    If IsNothing(Tarif) = False Then
                        Dim ManagePayData As Boolean = True
                        If OnlyReturnFeeSize = False Then
                            If CurScheduledPay.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.ProcessFee Then
                                ' Stores the whole minutes elapsed since midnight of the pay date.
                                ' For example, a pay date of today and a current time of 02:30
                                ' gives 150.
                                P.Billing.PaymentMinutes = (Now - CurScheduledPay.PayDate.Date).TotalMinutes
                            ElseIf CurScheduledPay.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.PortPay And CurScheduledPay.FromCreate = False Then
                                ' A port payment that did not come from account creation first
                                ' runs the leave-tariff handling with the shared day lists.
                                LeaveTariffAction2(P, Tarif, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2)
                            End If
                        End If
                        ' Only the first fee in a tariff that allows part payment goes through
                        ' this block. It decides whether the entry counts as a fresh start
                        ' (FromCreate) or keeps the part-fee rules.
                        If P.Billing.PaysCountInCurTariff = 0 And Tarif.AlwaysFullPay = False Then
                            If Tarif.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.AtSelectedDay Or Tarif.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.FromCreationDate Then
                                ' On the tariff's own fee day the period starts today, so no
                                ' earlier days need marking.
                                If Tarif.TarifFeeDate <> Today.Day Then
                                    Dim CurDate = GetPrevTariffFeeDateFromDate(P, Tarif, Now, False, False)
                                    Dim TempDate2 = CurDate.Date
                                    Dim CurToday = Today
                                    ' Marks every day from the previous fee date up to yesterday
                                    ' as a negative-balance day and drops it from the positive
                                    ' list. For example, a previous fee date on the 10th and a
                                    ' current date of the 13th marks the 10th, 11th and 12th.
                                    ' IndexOf keeps the negative list free of duplicates.
                                    While (CurToday - TempDate2).TotalDays > 0
                                        If DaysInLastMonthWithNegativeBallance2.IndexOf(TempDate2) < 0 Then
                                            DaysInLastMonthWithNegativeBallance2.Add(TempDate2)
                                        End If
                                        DaysInLastMonthWithPositiveBallance2.Remove(TempDate2)
                                        TempDate2 = TempDate2.AddDays(1)
                                    End While
                                    If P.Billing.PaysCountInCurTariff = 0 Then
                                        Dim Counter1 As Integer = 0
                                        Dim StartDay = GetPrevTariffFeeDateFromDate(P, Tarif, CurScheduledPay.PayDate, False, False)
                                        Dim EndDay = GetNextTariffFeeDateFromDate(P, Tarif, StartDay)
                                        ' Counter2 is the length of the current fee period in
                                        ' days. Counter1 is how many of those days had a negative
                                        ' balance.
                                        Dim Counter2 As Integer = CInt((EndDay - StartDay).TotalDays)
                                        Counter1 = GetDaysWithNegativeBallanceOnTariff(P, Tarif, CurScheduledPay.PayDate, False,
                                                                                       DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, CurScheduledPay.FromCreate,
                                                                                       CurScheduledPay, OnlyReturnFeeSize)
                                        ' Skips setting FromCreate when too few paid days remain.
                                        ' For example, a 30-day period with 25 negative days
                                        ' leaves 5; with PartPayAfterDays of 7, 5 is less than 7,
                                        ' so the jump is taken. Entries from creation or enter,
                                        ' and AlwaysFullPay tariffs, never take it.
                                        If Counter2 - Counter1 < Tarif.PartPayAfterDays And Tarif.PartPayType <> 0 And CurScheduledPay.FromCreate = False And CurScheduledPay.FromEnter = False And Tarif.AlwaysFullPay = False Then
                                            GoTo NoFullPay1
                                        End If
                                    End If
                                    ' Reached when the period qualifies, so later checks treat
                                    ' this first fee as a creation fee.
                                    CurScheduledPay.FromCreate = True
                                End If
                            End If
                        End If
NoFullPay1:
                        ' ActiveDOY is the share of the full fee to charge. 1 means full, 0 means
                        ' nothing, and values in between are part fees.
                        Dim ActiveDOY As Single = 1
                        If CurScheduledPay.UsePersonalPaymentK = True Then
                            ActiveDOY = CurScheduledPay.PersonalPaymentK
                        Else
                            ActiveDOY = CheckTariffPartFee(P, Tarif, CurScheduledPay,
                                                               DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, OnlyReturnFeeSize)
                            ' A monthly tariff can never charge more than one full fee, so a
                            ' coefficient of 1.5 becomes 1.
                            If Tarif.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.Everymonth And ActiveDOY > 1 Then
                                ActiveDOY = 1
                            End If
                        End If
                        If OnlyReturnFeeSize Then
                            ' When only quoting for an active pre-paid account, the quote is the
                            ' full fee unless the entry comes from creation or enter.
                            If P.Billing.StatusON And Tarif.PayTime = Settings.PayTimeInfo.PreFee And CurScheduledPay.FromCreate = False And CurScheduledPay.FromEnter = False Then
                                ActiveDOY = 1
                            End If
                        End If
                        PaySize2 = PaySize * ActiveDOY
                        ' The negative clamp runs before the InvertZero step. Because of that, a
                        ' negative coefficient also becomes 1 when InvertZero is set.
                        If ActiveDOY < 0 Then
                            ActiveDOY = 0
                        End If
                        If CurScheduledPay.InvertZero Then
                            If ActiveDOY = 0 Then
                                ActiveDOY = 1
                            End If
                        End If
                        ' A pre-paid fee for an account found reserving is zeroed before scaling.
                        ' The later checks then see a zero amount.
                        If CurScheduledPay.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.ProcessFee And Tarif.PayTime = Settings.PayTimeInfo.PreFee Then
                            If IsReserving(P, 0) Then
                                PaySize = 0
                            End If
                        End If
                        If OnlyReturnFeeSize = False Then
                            ' Tariffs split by days in the month are not scaled by the coefficient
                            ' here.
                            If Tarif.DayOrMonthCost <> Settings.TarifInfo.TariffPaymentType.DevideByDaysAtMonth Then
                                PaySize *= ActiveDOY
                            End If
                            CurScheduledPay.PaySize = PaySize
                            ' Part is true only for a real fraction. For example, 0.5 sets it,
                            ' while 0 and 1 do not.
                            CurScheduledPay.Part = (ActiveDOY <> 0 And ActiveDOY <> 1)
                        Else
                            If Tarif.DayOrMonthCost <> Settings.TarifInfo.TariffPaymentType.DevideByDaysAtMonth Then
                                PaySize *= ActiveDOY
                            End If
                        End If
                        ' Negative amounts go through TrimDigit to two places. Others round half
                        ' away from zero, so 12.345 becomes 12.35.
                        If PaySize < 0 Then
                            PaySize = TrimDigit(PaySize, 2)
                        Else
                            PaySize = Math.Round(PaySize, 2, MidpointRounding.AwayFromZero)
                        End If
                        PaySizeOrig = PaySize
                        ' A Recalculate entry skips all pre/post-fee checks and only clears the
                        ' flag that records a missed previous payment.
                        If CurScheduledPay.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.Recalculate Then
                            P.Billing.MinusOnPrevPay = False
                        Else
                            ' With NoAddNextFee there is a single check, with its fourth argument
                            ' False. Failure zeroes the fee. For pre-paid ProcessFee entries,
                            ' failure sets MinusOnPrevPay and success clears it.
                            If NoAddNextFee = True Then
                                If CheckPrePostFeeOnTariff(P, Tarif, CurScheduledPay, OnlyReturnFeeSize, DaysInLastMonthWithNegativeBallance2,
                                                               DaysInLastMonthWithPositiveBallance2, PaySizeOrig, False, ManagePayData, NoLoop) = False Then
                                    If OnlyReturnFeeSize = False Then
                                        If CurScheduledPay.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.ProcessFee Then
                                            If Tarif.PayTime = Settings.PayTimeInfo.PreFee Then
                                                P.Billing.MinusOnPrevPay = True
                                            End If
                                        End If
                                    End If
                                    PaySize = 0
                                Else
                                    If OnlyReturnFeeSize = False Then
                                        If CurScheduledPay.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.ProcessFee Then
                                            If Tarif.PayTime = Settings.PayTimeInfo.PreFee Then
                                                P.Billing.MinusOnPrevPay = False
                                            End If
                                        End If
                                    End If
                                End If
                            Else
                                ' The normal path first runs the check with its fourth argument
                                ' True. On failure, a pre-paid fee is dropped, while a post-paid
                                ' fee follows the MinusOnPrevPay rules below.
                                If CheckPrePostFeeOnTariff(P, Tarif, CurScheduledPay, OnlyReturnFeeSize, DaysInLastMonthWithNegativeBallance2,
                                                                               DaysInLastMonthWithPositiveBallance2, PaySizeOrig, True, ManagePayData, NoLoop) = False Then
                                    If Tarif.PayTime = Settings.PayTimeInfo.PreFee Then
                                        PaySize = 0
                                    Else
                                        If CurScheduledPay.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.ProcessFee Then
                                            ' The first miss on a tariff that charges while
                                            ' stopped only sets the flag. The fee is still charged
                                            ' this time.
                                            If P.Billing.MinusOnPrevPay = False And Tarif.PayIfStoped = True Then
                                                If OnlyReturnFeeSize = False Then
                                                    P.Billing.MinusOnPrevPay = True
                                                End If
                                            Else
                                                ' On a later miss, the current date state is
                                                ' refreshed before asking whether the previous
                                                ' payment for this pay date was missed.
                                                ProcessCurDate(P)
                                                If GetMinusOnPrevPay(P, CurScheduledPay.PayDate) Then
                                                    If P.Billing.PayIfstoped = False Then
                                                        PaySize = 0
                                                    End If
                                                ElseIf Tarif.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.DevideByDaysAtMonth Or
                                                       Tarif.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.DevideByDaysAtMonth Then
                                                    If Tarif.PayTime = Settings.PayTimeInfo.PostFee And P.Billing.MinusOnPrevPay Then
                                                        PaySize = 0
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                Else
                                    ' Even when the check passes, a post-paid ProcessFee that
                                    ' would take balance plus credit below zero is handled here.
                                    ' For example, Money 5, credit 0 and PaySize -10 gives -5. The
                                    ' first time this only sets MinusOnPrevPay. A repeat zeroes
                                    ' the fee unless the account pays while stopped.
                                    If Tarif.PayTime = Settings.PayTimeInfo.PostFee Then
                                        If CurScheduledPay.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.ProcessFee Then
                                            If P.Billing.Money + P.Billing.MyCredit + PaySize < 0 Then
                                                If P.Billing.MinusOnPrevPay = False Then
                                                    If OnlyReturnFeeSize = False Then
                                                        P.Billing.MinusOnPrevPay = True
                                                    End If
                                                Else
                                                    ProcessCurDate(P)
                                                    If GetMinusOnPrevPay(P, CurScheduledPay.PayDate) And P.Billing.PayIfstoped = False Then
                                                        PaySize = 0
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                                ' An account that fails the minimum-traffic rule (port payments
                                ' excepted) is not charged. If the pre/post check, run with
                                ' ManagePayData False, passes, a zero-amount money record is
                                ' written. It is labelled ZeroTraffic only when a fee was due.
                                If CheckMinTraffic(P, Tarif, OnlyReturnFeeSize) = False And CurScheduledPay.SystemPayAction <> User.BillingInfo.ScheduledPayingServiceAction.PortPay Then
                                    ManagePayData = False
                                    Dim CurState = CheckPrePostFeeOnTariff(P, Tarif, CurScheduledPay, OnlyReturnFeeSize, DaysInLastMonthWithNegativeBallance2,
                                                                           DaysInLastMonthWithPositiveBallance2, PaySizeOrig, True, ManagePayData, NoLoop)
                                    If CurState Then
                                        Dim WriteOffInfo = FeeMonitor.MoneyWriteDiscountInfo.NoDiscount
                                        If PaySize <> 0 Then
                                            WriteOffInfo = FeeMonitor.MoneyWriteDiscountInfo.ZeroTraffic
                                        End If
                                        If OnlyReturnFeeSize = False Then
                                            WriteTariffMoneyAction(Tarif.DayOrMonthCost, WriteOffInfo, P, Tarif, 0, CurScheduledPay, AddSeconds, DateCorrector, False)
                                        End If
                                    End If
                                    PaySize = 0
                                ElseIf CheckPayIfActive(P, Tarif, CurScheduledPay, OnlyReturnFeeSize) = False And CurScheduledPay.SystemPayAction <> User.BillingInfo.ScheduledPayingServiceAction.PortPay Then
                                    ManagePayData = False
                                    Dim CurState = CheckPrePostFeeOnTariff(P, Tarif, CurScheduledPay, OnlyReturnFeeSize, DaysInLastMonthWithNegativeBallance2,
                                                                           DaysInLastMonthWithPositiveBallance2, PaySizeOrig, True, ManagePayData, NoLoop)
                                    If CurState Then
                                        Dim WriteOffInfo = FeeMonitor.MoneyWriteDiscountInfo.NoDiscount
                                        If PaySize <> 0 Then
                                            WriteOffInfo = FeeMonitor.MoneyWriteDiscountInfo.NoActive
                                        End If
                                        If OnlyReturnFeeSize = False Then
                                            WriteTariffMoneyAction(Tarif.DayOrMonthCost, WriteOffInfo, P, Tarif, 0, CurScheduledPay, AddSeconds, DateCorrector, False)
                                        End If
                                    End If
                                    PaySize = 0
                                Else
                                    ' The last check runs with its fourth argument False. Failure
                                    ' zeroes the fee and stops the pay counters and write-off
                                    ' dates from being updated below.
                                    If CheckPrePostFeeOnTariff(P, Tarif, CurScheduledPay, OnlyReturnFeeSize, DaysInLastMonthWithNegativeBallance2,
                                                               DaysInLastMonthWithPositiveBallance2, PaySizeOrig, False, ManagePayData, NoLoop) = False Then
                                        ManagePayData = False
                                        PaySize = 0
                                        If OnlyReturnFeeSize = False Then
                                            If CurScheduledPay.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.ProcessFee Then
                                                If Tarif.PayTime = Settings.PayTimeInfo.PreFee Then
                                                    P.Billing.MinusOnPrevPay = True
                                                End If
                                            End If
                                        End If
                                    Else
                                        If OnlyReturnFeeSize = False Then
                                            If CurScheduledPay.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.ProcessFee Then
                                                If Tarif.PayTime = Settings.PayTimeInfo.PreFee Then
                                                    P.Billing.MinusOnPrevPay = False
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                        If PaySize <> 0 Then
                            ' Benefit period: while fewer than FeeAfterNpays fees have been
                            ' counted, a zero BenefitTime record is written instead of a charge.
                            ' For example, with FeeAfterNpays of 2, counts 0 and 1 are free and
                            ' the third fee is charged.
                            If Tarif.FeeAfterNpays > P.Billing.PaysCountInCurTariff2 Then
                                If OnlyReturnFeeSize = False Then
                                    WriteTariffMoneyAction(Tarif.DayOrMonthCost, FeeMonitor.MoneyWriteDiscountInfo.BenefitTime, P, Tarif, 0, CurScheduledPay, AddSeconds, DateCorrector, False)
                                End If
                                PaySize = 0
                            End If
                        End If
                        ' Quote mode stops here, before any balance or schedule change. The day
                        ' lists may already have been changed above.
                        If OnlyReturnFeeSize Then
                            GoTo ExitFunction2
                        End If
                        ' A pay date before year 2015 is moved to today and nothing is charged.
                        If CurScheduledPay.PayDate.Year < 2015 Then
                            CurScheduledPay.PayDate = Today
                            PaySize = 0
                        End If
                        Dim IsPortBlock As Boolean = False
                        If CurScheduledPay.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.PortPay Then
                            If P.Billing.StatusON = False Then
                                ' A port fee is not charged once the account has been stopped for
                                ' at least PortFeeMaxDays days.
                                If (Now - P.Billing.StopedDate).TotalDays >= Tarif.PortFeeMaxDays Then
                                    PaySize = 0
                                End If
                            End If
                            ' The last-fee fields are cleared first, so a run that charges nothing
                            ' leaves them at 0.
                            P.Billing.LastFeeSize2 = 0
                        ElseIf CurScheduledPay.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.ProcessFee Then
                            P.Billing.LastFeeSize = 0
                        End If
                        ' A record is also written for a zero amount when the account uses a
                        ' personal fee algorithm, except for port payments.
                        If PaySize <> 0 Or (P.Billing.PersonalFeeAlgoritm <> User.BillingInfo.PersonalFeeOrCreditAlgoritmType.AsInTariff And CurScheduledPay.SystemPayAction <> User.BillingInfo.ScheduledPayingServiceAction.PortPay) Then
                            ' Balance-change notices are suppressed only while the balance is
                            ' updated, and turned back on right after.
                            P.Billing.NoSendSMSAfterChangeBallance = True
                            SendMoneyOfDay(P)
                            ' The call with True returns the comment for this change, stored
                            ' before Money is updated. The call with False after the balance
                            ' update writes the record.
                            P.Billing.LastChangeMoneyComment =
                                WriteTariffMoneyAction(Tarif.DayOrMonthCost, FeeMonitor.MoneyWriteDiscountInfo.NoDiscount, P, Tarif, PaySize, CurScheduledPay,
                                                       AddSeconds, DateCorrector, True)
                            ' Decimal arithmetic keeps Single rounding error out of the stored
                            ' balance. For example, 100 plus -12.5 gives 87.5.
                            P.Billing.Money = Math.Round(CDec(P.Billing.Money) + CDec(PaySize), 2, MidpointRounding.AwayFromZero)
                            P.Billing.NoSendSMSAfterChangeBallance = False
                            P.Billing.SpentMoney += Math.Round(CDec(PaySize), 2, MidpointRounding.AwayFromZero)
                            P.DayTrafLimits.CurDayMoney += Math.Round(CDec(PaySize), 2, MidpointRounding.AwayFromZero)
                            WriteTariffMoneyAction(Tarif.DayOrMonthCost, FeeMonitor.MoneyWriteDiscountInfo.NoDiscount, P, Tarif, PaySize, CurScheduledPay,
                                                  AddSeconds, DateCorrector, False)
                            If CurScheduledPay.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.PortPay Then
                                P.Billing.LastPortPayDate = Now
                                ' A port payment that leaves the balance at or below minus the
                                ' credit limit blocks a pre-paid account that does not pay while
                                ' stopped. For example, Money -50 with a credit of 50 blocks. A
                                ' zero scheduled amount blocks without a message.
                                If P.Billing.Money <= -P.Billing.MyCredit Then
                                    If P.Billing.Tarif.PayTime = Settings.PayTimeInfo.PreFee And P.Billing.PayIfstoped = False Then
                                        If CurScheduledPay.PaySize = 0 Then
                                            P.Billing.NoMessageAboutBlock = True
                                        End If
                                        P.Billing.BlockedWithNoMoney = True
                                        IsPortBlock = True
                                    End If
                                End If
                                P.Billing.LastFeeSize2 = PaySize
                            ElseIf CurScheduledPay.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.ProcessFee Then
                                P.Billing.LastFeeProcessed = Now
                                P.Billing.LastFeeSize = PaySize
                            End If
                        End If
                        Dim PrevTariffFeeDate As Date
                        PrevTariffFeeDate = GetPrevTariffFeeDateFromDate(P, Tarif, CurScheduledPay.PayDate, False, False)
                        ' True when the previous fee date falls in an earlier month than this pay
                        ' date, meaning this is the first fee of the month.
                        Dim FeeOnFirstDayAtMonth As Boolean = (PrevTariffFeeDate.Month <> CurScheduledPay.PayDate.Date.Month)
                        Dim FeeDateDayBeforeFirstDayAtMonth = CurScheduledPay.PayDate.AddMonths(-1)
                        ' Days in the month before the pay date. For example, a pay date of 15
                        ' March gives 28 or 29.
                        Dim MaxDaysCountAtPrevMonth As Integer = Date.DaysInMonth(FeeDateDayBeforeFirstDayAtMonth.Year, FeeDateDayBeforeFirstDayAtMonth.Month)
                        P.Billing.FeeDate = CurScheduledPay.PayDate.Date
                        ' ManagePayData was cleared on the zero-traffic, inactive and failed-check
                        ' paths, so those runs do not advance the tariff pay count or the
                        ' write-off dates.
                        If ManagePayData Then
                            If P.Billing.BlockedWithNoMoney = False And CurScheduledPay.SystemPayAction <> User.BillingInfo.ScheduledPayingServiceAction.PortPay Then
                                P.Billing.PaysCountInCurTariff += 1
                            End If
                            P.Billing.LastFeeWriteOff = Now
                            P.Billing.LastFeeWriteOff2 = P.Billing.FeeDate
                        End If
                        ' PaysCountInCurTariff2, used by the benefit-period test, counts every
                        ' non-port run except those started by an unblock.
                        If FromUnblock = False Then
                            If OnlyReturnFeeSize = False And CurScheduledPay.SystemPayAction <> User.BillingInfo.ScheduledPayingServiceAction.PortPay Then
                                P.Billing.PaysCountInCurTariff2 += 1
                            End If
                        End If
                        P.Billing.FeeTime = CurScheduledPay.PayDate
                        If NoAddNextFee = False Then
                            ' Schedules the following fee. Port payments pass the PortFee option.
                            ' Others pass a one-element array holding the option's default value.
                            Dim SchelFees = AddNextTariffSubscrFee(P, P.Billing.Tarif, CurScheduledPay.PayDate,
                                        If(CurScheduledPay.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.PortPay,
                                            New AddSubscrFeeOptionsInfo() {AddSubscrFeeOptionsInfo.PortFee},
                                            New AddSubscrFeeOptionsInfo(0) {}), True, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2)
                            If CurScheduledPay.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.PortPay Then
                                ProcessFeeTrigger(P)
                            End If
                            If CurScheduledPay.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.ProcessFee Then
                                If MyParams.UseTimelyPaymentDiscount Then
                                    ' Entries are visited from last to first, so when several
                                    ' match, the one at the lowest index is applied last. An entry
                                    ' matches on the tariff GUID, the group GUID, or the fixed
                                    ' value in the code.
                                    For i = MyParams.TimelyPaymentDiscounts.Count - 1 To 0 Step -1
                                        Dim CurDisc As Settings.TimelyPaymentDiscountInfo = MyParams.TimelyPaymentDiscounts(i)
                                        If CurDisc.LinkedGUIDs.IndexOf(P.Billing.Tarif.GUID) > -1 Or CurDisc.LinkedGUIDs.IndexOf(P.Billing.Group.GUID) > -1 Or
                                        CurDisc.LinkedGUIDs.IndexOf(12211221122112L) > -1 Then
                                            Dim CanUseDiscount As Boolean = False
                                            Dim HoursReserve As Integer = 20
                                            Dim DiscountCheckDate As Date
                                            ' Monthly-type tariffs check from the previous fee
                                            ' date. Day discounts on other tariffs check from one
                                            ' previous-month length back. Otherwise the check is
                                            ' from the day before, with only one hour of slack.
                                            If Tarif.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.AtSelectedDay Or
                                                Tarif.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.Everymonth Or
                                                Tarif.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.FromCreationDate Then
                                                DiscountCheckDate = PrevTariffFeeDate
                                            ElseIf CurDisc.UseDayDiscount Then
                                                DiscountCheckDate = CurScheduledPay.PayDate.AddDays(-MaxDaysCountAtPrevMonth)
                                            Else
                                                DiscountCheckDate = CurScheduledPay.PayDate.AddDays(-1)
                                                HoursReserve = 1
                                            End If
                                            If P.Billing.StatusON Then
                                                ' The account must be on and must have started no
                                                ' more than HoursReserve hours after the check date.
                                                ' For example, starting 19 hours after it passes
                                                ' with the default 20 hours of slack.
                                                CanUseDiscount = (DiscountCheckDate - P.Billing.StartedDate2).TotalHours >= -HoursReserve
                                            End If
                                            If CanUseDiscount Then
                                                Dim PromisedPayFlag As Boolean = False
                                                If IsPromisedPay(P, 0, False, PromisedPayFlag) Then
                                                    ' While a promised payment is open, the discount
                                                    ' also needs balance plus credit to cover the
                                                    ' promised amount, and no promised-pay flag.
                                                    CanUseDiscount = (P.Billing.Money + P.Billing.MyCredit >= P.Billing.DelayedPayPrevSize And Not PromisedPayFlag)
                                                End If
                                            End If
                                            ' A discount step also needs a positive available
                                            ' balance and more than 1 or 2 paid fees in the
                                            ' tariff, depending on DefaultBallanceOption.
                                            If P.Billing.Money > -P.Billing.MyCredit And P.Billing.PaysCountInCurTariff > If(Tarif.DefaultBallanceOption, 1, 2) And CanUseDiscount Then
                                                ' A personal fee that was set by hand is dropped to
                                                ' 0 before stepping, so steps build only on a value
                                                ' set automatically.
                                                If Not P.Billing.PersonalFeeAutomaticChanged Then
                                                    P.Billing.PersonalFee = 0
                                                End If
                                                Dim PersonalFee As Single = P.Billing.PersonalFee
                                                ' Daily tariff types step only for day discounts or
                                                ' on the first fee of a month.
                                                If Tarif.DayOrMonthCost <> Settings.TarifInfo.TariffPaymentType.DevideByDaysAtMonth And
                                                    Tarif.DayOrMonthCost <> Settings.TarifInfo.TariffPaymentType.Everyday Then
                                                    PersonalFee += CurDisc.DiscountStepSize
                                                Else
                                                    If CurDisc.UseDayDiscount Or FeeOnFirstDayAtMonth Then
                                                        PersonalFee += CurDisc.DiscountStepSize
                                                    End If
                                                End If
                                                If CurDisc.DiscountType = Settings.TimelyPaymentDiscountInfo.DiscountTypeInfo.FromPercent Then
                                                    ' Percent discounts are raised to at least 100 minus
                                                    ' the maximum. For example, a maximum of 20 and a
                                                    ' stepped value of 5 gives 80. Fixed discounts are
                                                    ' capped at the maximum, so steps of 5 with a cap of
                                                    ' 12 give 5, 10, 12.
                                                    If PersonalFee < 100 - CurDisc.DiscountMaxSize Then
                                                        PersonalFee = 100 - CurDisc.DiscountMaxSize
                                                    End If
                                                    P.Billing.PersonalFeeAlgoritm = User.BillingInfo.PersonalFeeOrCreditAlgoritmType.PercentOf
                                                Else
                                                    If PersonalFee > CurDisc.DiscountMaxSize Then
                                                        PersonalFee = CurDisc.DiscountMaxSize
                                                    End If
                                                    P.Billing.PersonalFeeAlgoritm = User.BillingInfo.PersonalFeeOrCreditAlgoritmType.Discount
                                                End If
                                                If PersonalFee > 0 Then
                                                    P.Billing.PersonalFeeAutomaticChanged = True
                                                    P.Billing.PersonalFee = PersonalFee
                                                Else
                                                    P.Billing.PersonalFeeAutomaticChanged = False
                                                    P.Billing.PersonalFee = 0
                                                    GoTo ShowOldPrice
                                                End If
                                                ' Continue For skips the reset below, so the stepped
                                                ' value is kept.
                                                Continue For
                                            End If
' Reached when the discount does not apply or ends at 0. A percent discount goes back to 100. A
' fixed one goes back to the tariff day cost, divided by the days in the current month for split
' tariffs (for example, 300 over 30 days gives 10).
ShowOldPrice:
                                            If CurDisc.DiscountType = Settings.TimelyPaymentDiscountInfo.DiscountTypeInfo.FromPercent Then
                                                P.Billing.PersonalFee = 100
                                            Else
                                                Dim NewDiscount = P.Billing.Tarif.DayCost
                                                If P.Billing.Tarif.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.DevideByDaysAtMonth Then
                                                    Dim DaysCount0 As Integer = Date.DaysInMonth(Today.Year, Today.Month)
                                                    NewDiscount = TrimDigit(NewDiscount / DaysCount0, 2)
                                                End If
                                                P.Billing.PersonalFee = NewDiscount
                                                P.Billing.PersonalFeeAlgoritm = User.BillingInfo.PersonalFeeOrCreditAlgoritmType.AsInTariff
                                            End If
                                        End If
                                    Next
                                End If
                            End If
                        End If
' Shared exit for the tariff path. The missing-tariff branch also jumps here, and this Nothing
' test then skips the traffic resets.
ExitFunction:
                        If IsNothing(Tarif) = False Then
                            Select Case Tarif.DayOrMonthCost
                                Case Settings.TarifInfo.TariffPaymentType.Everyday, Settings.TarifInfo.TariffPaymentType.DevideByDaysAtMonth
                                    If OnlyReturnFeeSize = False Then
                                        If CurScheduledPay.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.ProcessFee Then
                                            If CurScheduledPay.FromChangeTariff = False Or Tarif.ResetTrafficAfterSetTarif Then
                                                Dim N2 As Integer = 0
                                                ' Daily tariffs reset day traffic once the pay date
                                                ' is a full day past the current day start. They
                                                ' reset month traffic once it is at least that
                                                ' month's length past the month start. For example,
                                                ' a month starting 1 February (28 days) resets from
                                                ' 1 March.
                                                If (CurScheduledPay.PayDate.Date - P.DayTrafLimits.CurDayStart.Date).TotalDays >= 1 Then
                                                    ResetDayTraffic(P)
                                                End If
                                                N2 = Date.DaysInMonth(P.MonthTrafLimits.CurMonthStart.Year, P.MonthTrafLimits.CurMonthStart.Month)
                                                If (CurScheduledPay.PayDate.Date - P.MonthTrafLimits.CurMonthStart.Date).TotalDays >= N2 Then
                                                    ResetMonthTraffic(P, CurScheduledPay.PayDate)
                                                End If
                                            End If
                                        End If
                                    End If
                                Case Settings.TarifInfo.TariffPaymentType.Everymonth, Settings.TarifInfo.TariffPaymentType.AtSelectedDay, Settings.TarifInfo.TariffPaymentType.FromCreationDate
                                    If OnlyReturnFeeSize = False Then
                                        If CurScheduledPay.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.ProcessFee Then
                                            ' Monthly tariffs reset month traffic on every
                                            ' processed fee. Fees scheduled from a tariff change
                                            ' reset only when ResetTrafficAfterSetTarif is set.
                                            If CurScheduledPay.FromChangeTariff = False Or Tarif.ResetTrafficAfterSetTarif Then
                                                ResetMonthTraffic(P, CurScheduledPay.PayDate)
                                            End If
                                        End If
                                    End If
                            End Select
                        End If
ExitFunction2:
                        If OnlyReturnFeeSize = False Then
                            P.Billing.NeedToUpdateRecomendations = True
                        End If
                        ' Returns the final signed amount, which is 0 when any check dropped the
                        ' fee.
                        Return PaySize
                    Else
                        ' An unknown tariff removes the entry, stamps the fee date and time, and
                        ' returns the unscaled scheduled size through the shared exit. In quote
                        ' mode it returns 0 instead.
                        If OnlyReturnFeeSize = False Then
                            P.Billing.FeeDate = Today
                            P.Billing.FeeTime = Now
                            P.Billing.ScheduledPaying.Remove(CurScheduledPay)
                            GoTo ExitFunction
                        End If
                    End If
                Case User.BillingInfo.ScheduledPayingServiceInitializer.Service
                    Dim CustomService As Settings.CustomServiceInfo = FindServiceIndexFromGUID(CurScheduledPay.DstGUID)
                    Dim UsedService As CurServiceInfo = FindServiceHandlerFromGUID(P, CurScheduledPay.DstGUID)
                    Dim WriteOffInfo = FeeMonitor.MoneyWriteDiscountInfo.NoDiscount
                    ' IsNewService marks a service the customer does not have yet. A temporary
                    ' handler is created for it, and the entry is removed after processing.
                    Dim IsNewService As Boolean = IsNothing(UsedService)
                    Dim MinusOnPrevPay As Boolean = True
                    If IsNothing(UsedService) = False Then
                        MinusOnPrevPay = UsedService.MinusOnPrevPay
                    End If
                    If IsNothing(UsedService) And IsNothing(CustomService) = False Then
                        UsedService = New CurServiceInfo(P, CustomService.GUID, Now, "", 0, Now, "", Date.MaxValue)
                    End If
                    If IsNothing(CustomService) = False And IsNothing(UsedService) = False Then
                        If PaySize < 0 Then
                            PaySize = TrimDigit(PaySize, 2)
                        Else
                            PaySize = Math.Round(PaySize, 2, MidpointRounding.AwayFromZero)
                        End If
                        ' If the service pre/post check fails, the service is marked as having
                        ' missed its previous payment and nothing is charged. With NoAddNextFee,
                        ' the run jumps straight to the benefit and part-fee step, keeping the
                        ' amount.
                        If CheckPrePostFeeOnService(P, CustomService, UsedService, CurScheduledPay, OnlyReturnFeeSize, DaysInLastMonthWithNegativeBallance2,
                                                     DaysInLastMonthWithPositiveBallance2) = False Then
                            If OnlyReturnFeeSize = False Then
                                If NoAddNextFee = False Then
                                    UsedService.MinusOnPrevPay = True
                                Else
                                    GoTo NoCheckPrePostFee
                                End If
                            End If
                            PaySize = 0
                        Else
                            If OnlyReturnFeeSize = False Then
                                UsedService.MinusOnPrevPay = False
                            End If
                            If PaySize <> 0 Then
NoCheckPrePostFee:
                                ' Benefit period for services, counted by the service's own pay
                                ' count. BenefitTime makes a zero record get written below.
                                If CustomService.FeeAfterNpays > UsedService.CurPays Then
                                    WriteOffInfo = FeeMonitor.MoneyWriteDiscountInfo.BenefitTime
                                    PaySize = 0
                                Else
                                    Dim PartDOM As Single = 0
                                    If CurScheduledPay.UsePersonalPaymentK = True Then
                                        PartDOM = CurScheduledPay.PersonalPaymentK
                                    Else
                                        PartDOM = CheckServicePartFee(P, CustomService, CurScheduledPay, DaysInLastMonthWithNegativeBallance2,
                                                                       DaysInLastMonthWithPositiveBallance2, UsedService)
                                    End If
                                    If PartDOM < 0 Then
                                        PartDOM = 0
                                    End If
                                    ' Recalculation entries always apply the coefficient,
                                    ' including 0 and 1. Other actions scale only by a real
                                    ' fraction and then mark the entry as a part fee.
                                    If CurScheduledPay.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.Recalculate Or
                                        CurScheduledPay.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.RecalculatePort Then
                                        PaySize *= PartDOM
                                    ElseIf PartDOM <> 0 And PartDOM <> 1 Then
                                        PaySize *= PartDOM
                                        If OnlyReturnFeeSize = False Then
                                            CurScheduledPay.Part = True
                                        End If
                                    End If
                                End If
                            End If
                        End If
                        If CurScheduledPay.PayDate.Year < 2015 Then
                            If OnlyReturnFeeSize = False Then
                                CurScheduledPay.PayDate = Today
                            End If
                            PaySize = 0
                        End If
                        Dim Msg_Stock = ""
                        ' A stock multiplier of at least 0.00001 after trimming to five places
                        ' scales the fee. For example, k 0.5 turns -10 into -5 and adds " (x0.5)"
                        ' to the record text. A zero multiplier leaves the fee unscaled.
                        If TrimDigit(UsedService.StockMultiplier, 5) >= 0.00001 Then
                            Dim k = TrimDigit(UsedService.StockMultiplier, 5)
                            PaySize *= k
                            PaySize = TrimDigit(PaySize, 2)
                            If k <> 1 Then
                                Msg_Stock = " (x" & k & ")"
                            End If
                        End If
                        If OnlyReturnFeeSize = False Then
                            If IgnoreLogic Then
                                ' With IgnoreLogic, the last allowed payment is reached when
                                ' CurPays is limit minus one (for example, 2 of 3). The fee is
                                ' then zeroed while a stock multiplier is active; otherwise the
                                ' service is disabled.
                                If CustomService.PaysLimit <> 0 Then
                                    If UsedService.CurPays >= CustomService.PaysLimit - 1 Then
                                        If Math.Round(UsedService.StockMultiplier, 5) >= 0.00001 Then
                                            PaySize = 0
                                        Else
                                            ProcessServiceDisable(CustomService, P, False, True, InitiatorType.Auto, 0, True, False, False, False)
                                            P.Billing.NeedToUpdateRecomendations = True
                                        End If
                                    End If
                                End If
                            End If
                            ' A record is written for any nonzero amount, or for a zero
                            ' benefit-period amount.
                            If PaySize <> 0 Or WriteOffInfo <> FeeMonitor.MoneyWriteDiscountInfo.NoDiscount Then
                                If OnlyBlockIfNoMoney Then
                                    ' With OnlyBlockIfNoMoney, a payment that would leave balance
                                    ' plus fee plus credit at or below zero is not charged; it
                                    ' returns 0. The service is disabled first when
                                    ' DisableIfNoMoney applies; if not disabled, or if disabled
                                    ' but post-paid, it is marked blocked for lack of money. For
                                    ' example, Money 5, credit 0 and fee -10 gives -5.
                                    If CDec(P.Billing.Money) + CDec(PaySize) + CDec(P.Billing.MyCredit) <= 0 Then
                                        If CDec(P.Billing.Money) + CDec(PaySize) + CDec(P.Billing.MyCredit) <= 0 And CustomService.DisableIfNoMoney And PaySize < 0 Then
                                            ProcessServiceDisable(CustomService, P, False, True, InitiatorType.Auto, 0, True, False, False, False)
                                            If CustomService.PayTime = Settings.PayTimeInfo.PreFee Then
                                                P.Billing.NeedToUpdateRecomendations = True
                                                Return 0
                                            End If
                                        End If
                                        UsedService.BlockedWithNoMoney = True
                                        P.Billing.NeedToUpdateRecomendations = True
                                        Return 0
                                    End If
                                End If
                                ' Without OnlyBlockIfNoMoney, the same shortfall disables the
                                ' service. A pre-paid service then returns 0, while a post-paid
                                ' one is still charged.
                                If CDec(P.Billing.Money) + CDec(PaySize) + CDec(P.Billing.MyCredit) <= 0 And CustomService.DisableIfNoMoney And PaySize < 0 Then
                                    ProcessServiceDisable(CustomService, P, False, True, InitiatorType.Auto, 0, True, False, False, False)
                                    If CustomService.PayTime = Settings.PayTimeInfo.PreFee Then
                                        P.Billing.NeedToUpdateRecomendations = True
                                        Return 0
                                    End If
                                End If
                                ' A one-time service already paid once under an active stock
                                ' multiplier is recorded at zero.
                                If CustomService.PayAfterDay2 = Settings.CustomServiceInfo.ServicePaymentType.OneTime Then
                                    If Math.Round(UsedService.StockMultiplier, 5) >= 0.00001 And UsedService.CurPays > 0 Then
                                        PaySize = 0
                                    End If
                                End If
                                WaitNewCash(P)
                                SendMoneyOfDay(P)
                                P.Billing.NoSendSMSAfterChangeBallance = True
                                ' The same order as on the tariff path: comment first, then the
                                ' Decimal balance update, then the record.
                                P.Billing.LastChangeMoneyComment =
                                        WriteServiceMoneyAction(CustomService.PayAfterDay2, WriteOffInfo, P, CustomService, PaySize, CurScheduledPay,
                                                                AddSeconds, True, Msg_Stock)
                                P.Billing.Money = Math.Round(CDec(P.Billing.Money) + CDec(PaySize), 2, MidpointRounding.AwayFromZero)
                                P.Billing.NoSendSMSAfterChangeBallance = False
                                P.Billing.SpentMoney += Math.Round(CDec(PaySize), 2, MidpointRounding.AwayFromZero)
                                P.DayTrafLimits.CurDayMoney += Math.Round(CDec(PaySize), 2, MidpointRounding.AwayFromZero)
                                WriteServiceMoneyAction(CustomService.PayAfterDay2, WriteOffInfo, P, CustomService, PaySize, CurScheduledPay,
                                                        AddSeconds, False, Msg_Stock)
                            End If
                            UsedService.LastFeeDate = CurScheduledPay.PayDate
                            ' Pre-paid services always count the payment. Post-paid ones skip
                            ' counting entries that came from enter.
                            If CurScheduledPay.FromEnter = False And CustomService.PayTime = Settings.PayTimeInfo.PostFee Then
                                UsedService.CurPays += 1
                            ElseIf CustomService.PayTime = Settings.PayTimeInfo.PreFee Then
                                UsedService.CurPays += 1
                            End If
                            If IgnoreLogic Then
                                If CustomService.PaysLimit <> 0 Then
                                    ' This check follows the increment, so it fires once the count
                                    ' passes the limit. Zeroing here changes only the returned
                                    ' value, because the balance was already updated above.
                                    If UsedService.CurPays > CustomService.PaysLimit Then
                                        If Math.Round(UsedService.StockMultiplier, 5) >= 0.00001 Then
                                            PaySize = 0
                                        Else
                                            ProcessServiceDisable(CustomService, P, False, True, InitiatorType.Auto, 0, True, False, False, False)
                                        End If
                                    End If
                                End If
                            End If
                            ' Recurring services get their next fee scheduled unless NoAddNextFee
                            ' is set or the entry is locked.
                            If NoAddNextFee = False And CurScheduledPay.Locked = False And CustomService.PayAfterDay2 <> Settings.CustomServiceInfo.ServicePaymentType.OneTime Then
                                AddNextServiceSubscrFee(P, CustomService, True, DaysInLastMonthWithNegativeBallance2,
                                                        DaysInLastMonthWithPositiveBallance2, Date.MinValue)
                            ElseIf CustomService.PayAfterDay2 = Settings.CustomServiceInfo.ServicePaymentType.OneTime Then
                                ' A one-time service that has been paid is disabled, or only
                                ' zeroed while a stock multiplier is active. One that has not been
                                ' paid returns 0.
                                If UsedService.CurPays >= 1 Then
                                    If Math.Round(UsedService.StockMultiplier, 5) >= 0.00001 Then
                                        PaySize = 0
                                    Else
                                        ProcessServiceDisable(CustomService, P, False, True, InitiatorType.Auto, 0, False, False, False, False)
                                    End If
                                Else
                                    PaySize = 0
                                End If
                            End If
                            If IsNewService Then
                                P.Billing.ScheduledPaying.Remove(CurScheduledPay)
                            End If
                        End If
                        If OnlyReturnFeeSize = False Then
                            P.Billing.NeedToUpdateRecomendations = True
                        End If
                        Return PaySize
                    Else
                        ' An unknown service, or one without a handler, has its entry removed. The
                        ' run then falls through to return 0.
                        If OnlyReturnFeeSize = False Then
                            P.Billing.ScheduledPaying.Remove(CurScheduledPay)
                        End If
                    End If
                Case User.BillingInfo.ScheduledPayingServiceInitializer.PromisedPayment
                    If OnlyReturnFeeSize = False Then
                        WaitNewCash(P)
                        ' Settling a promised payment clears all promised-pay tracking before the
                        ' balance changes.
                        P.Billing.DelayedPayPrevSize = 0
                        P.Billing.DelayedFeeGUID = 0
                        P.Billing.DelayedPayPrevStart = Nothing
                        P.Billing.DelayedPayStartIn = Nothing
                        SendMoneyOfDay(P)
                        P.Billing.LastChangeMoneyComment = GetPromisedPaymentSQL(P, CurScheduledPay, False)
                        P.Billing.Money = Math.Round(CDec(P.Billing.Money) + CDec(PaySize), 2, MidpointRounding.AwayFromZero)
                        WritePromisedPaymentSQL(P, CurScheduledPay)
                        P.Billing.NeedToUpdateRecomendations = True
                        Dim MultiText As String = ""
                        ' Customers linked to Telegram who have it enabled get the second text
                        ' variant. Everyone else gets the first.
                        If MyParams.UseTelegramMessages And P.Billing.TelegramUserID > -1 And P.Billing.TelegramGoodUser And P.Billing.SendToTelegram Then
                            MultiText = MyParams.SMSInformer.DelayedFeeEndSMSText2(P.Billing.UserWEBlanguage)
                        Else
                            MultiText = MyParams.SMSInformer.DelayedFeeEndSMSText(P.Billing.UserWEBlanguage)
                        End If
                        ' One message is always queued. A second copy is queued when the customer
                        ' uses SMS.
                        MyParams.SMS_Stack.Add(New Settings.SMS_SEND_INFO(0, MultiText, P, 1, P.PersonalInfo.MobileTel, False, Nothing, False, -1, MyParams.SMSOnlyToMessangers, False, False))
                        P.Billing.SMSFirstSend_ByMoney = True
                        If P.Billing.UseSMS Then
                            MyParams.SMS_Stack.Add(New Settings.SMS_SEND_INFO(0, MultiText, P, 1, P.PersonalInfo.MobileTel, False, Nothing, False, -1, MyParams.SMSOnlyToMessangers, False, False))
                        End If
                        If P.Billing.UseEmail Then
                            SendHTMLtemplate(P, MyParams.SMSInformer.DelayedFeeEndSMSText3)
                        End If
                    End If
                    ' Returns the scheduled size unchanged, including in quote mode.
                    Return PaySize
                Case User.BillingInfo.ScheduledPayingServiceInitializer.PromisedPaymentFee
                    If OnlyReturnFeeSize = False Then
                        ' Same comment, balance and record order as the other charging paths, with
                        ' no extra checks.
                        WaitNewCash(P)
                        SendMoneyOfDay(P)
                        P.Billing.LastChangeMoneyComment = GertPromisedPaymentFeeSQLComment(P, CurScheduledPay, False)
                        P.Billing.Money = Math.Round(CDec(P.Billing.Money) + CDec(PaySize), 2, MidpointRounding.AwayFromZero)
                        WritePromisedPaymentFeeSQL(P, CurScheduledPay)
                        P.Billing.NeedToUpdateRecomendations = True
                    End If
                    Return PaySize
                Case User.BillingInfo.ScheduledPayingServiceInitializer.TurboFee
                    If OnlyReturnFeeSize = False Then
                        WaitNewCash(P)
                        SendMoneyOfDay(P)
                        P.Billing.LastChangeMoneyComment = GetTurboSQLComment(P, CurScheduledPay, False)
                        P.Billing.Money = Math.Round(CDec(P.Billing.Money) + CDec(PaySize), 2, MidpointRounding.AwayFromZero)
                        WriteTurboFeeSQL(P, CurScheduledPay)
                        P.Billing.NeedToUpdateRecomendations = True
                    End If
                    Return PaySize
                Case User.BillingInfo.ScheduledPayingServiceInitializer.Reservation
                    If OnlyReturnFeeSize = False Then
                        If NoAddNextFee = False Then
                            ' Schedules the next tariff fee with the PortFee option. The second
                            ' returned entry's date becomes the next reservation date; if fewer
                            ' come back, the exception is caught below and 0 is returned.
                            Dim SchelFees = AddNextTariffSubscrFee(P, P.Billing.Tarif, CurScheduledPay.PayDate, {AddSubscrFeeOptionsInfo.PortFee}, False,
                                                        DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2)
                            Dim CurReservInfo = FindReservationFromGUID(CurScheduledPay.DstGUID)
                            If IsNothing(CurReservInfo) = False Then
                                Dim ReservPaySize = CurReservInfo.PaySize
                                ' On split tariffs the reservation price is divided by the days in
                                ' the pay-date month. For example, 310 over 31 days gives 10,
                                ' stored as -10.
                                If P.Billing.Tarif.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.DevideByDaysAtMonth Then
                                    ReservPaySize /= Date.DaysInMonth(CurScheduledPay.PayDate.Year, CurScheduledPay.PayDate.Month)
                                End If
                                ReservPaySize = -TrimDigit(ReservPaySize, 2)
                                Dim ResrvTemp = New User.BillingInfo.ScheduledPayingInfo(SchelFees(1).PayDate, ReservPaySize, P,
                                                                                         GetRandomString(7, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9),
                                                                                         User.BillingInfo.ScheduledPayingServiceInitializer.Reservation,
                                                                                         CurReservInfo.GUID, 0, User.BillingInfo.ScheduledPayingServiceAction.Reservation,
                                                                                         False, False, P.Billing.PersonalFeeAlgoritm, False, False)
                                P.Billing.ScheduledPaying.Add(ResrvTemp)
                            End If
                            WaitNewCash(P)
                        End If
                        SendMoneyOfDay(P)
                        P.Billing.LastChangeMoneyComment = GetReservSQLComment(P, CurScheduledPay, False)
                        P.Billing.Money = Math.Round(CDec(P.Billing.Money) + CDec(PaySize), 2, MidpointRounding.AwayFromZero)
                        WriteReservFeeSQL(P, CurScheduledPay)
                        P.Billing.NeedToUpdateRecomendations = True
                    End If
                    Return PaySize
            End Select
        Catch ex As Exception
            ' Any failure is logged and 0 is returned. Changes made before the failure stay in
            ' place.
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return 0
    End Function
End Class
End Namespace
