' Applies one scheduled charge to a user and returns its signed amount. Amounts are added straight
' to the balance, so a charge is negative. The work depends on what created the entry: a tariff
' fee, a custom service, a promised payment, its fee, a turbo fee or a reservation. For tariff and
' service entries the amount is scaled by a part-payment coefficient, rounded to two decimals and
' zeroed by balance, traffic or benefit checks. It is then written through the money-action
' writers, added to the balance and spending counters, and the next charge is scheduled. With
' OnlyReturnFeeSize set, most writes are skipped and the amount is returned early as a preview.
Imports System.Net.Mail
Imports OpenPop.Pop3
Imports Newtonsoft.Json
Imports System.Text.RegularExpressions
Imports OpenPop.Pop3.Exceptions
Imports System.Net.Mime

Namespace ZentaLia
Partial Class FeeMonitor
    ''' <summary>
    ''' Both day lists belong to the caller and are changed in place: the tariff branch moves dates
    ''' between them before the part-fee helpers read them. PaySizeOrig is ByRef and first gets the
    ''' raw scheduled amount; in the tariff branch it later gets the scaled, rounded amount.
    ''' OnlyReturnFeeSize makes most state writes conditional and returns before any balance change.
    ''' NoAddNextFee stops the next charge from being scheduled. FromUnblock relaxes the
    ''' stopped-user checks. IgnoreLogic turns on the pay-limit handling for services.
    ''' </summary>
    Friend Function ProcessNewFee(ByVal CurScheduledPay As User.BillingInfo.ScheduledPayingInfo,
                                  ByVal DaysInLastMonthWithNegativeBallance2 As List(Of System.DateTime),
                                  ByVal DaysInLastMonthWithPositiveBallance2 As List(Of System.DateTime),
                                  Optional ByVal AddSeconds As Integer = 0,
                                  Optional ByVal NoAddNextFee As Boolean = False,
                                  Optional ByVal IgnoreLogic As Boolean = False,
                                  Optional ByVal DateCorrector As Integer = 0,
                                  Optional ByVal OnlyReturnFeeSize As Boolean = False,
                                  Optional ByVal OnlyBlockIfNoMoney As Boolean = False,
                                  Optional ByRef PaySizeOrig As Single = 0,
                                  Optional ByVal NoWaitCash As Boolean = False,
                                  Optional ByVal NoLoop As Boolean = False,
                                  Optional ByVal FromUnblock As Boolean = False,
                                  Optional ByVal ForDelayedFee As Boolean = False,
                                  Optional ByVal NoPortPay As Boolean = False) As Single

        ' Any exception is passed to ErrorToLog and the function falls through to return 0, so a
        ' failure looks like a zero charge to the caller.
        Try
            Dim CurAbon As User = CurScheduledPay.Parent
            ' An entry with no owning user yields 0 and changes nothing.
            If IsNothing(CurAbon) = True Then Return 0
            Dim PaySize As Single = CurScheduledPay.PaySize
            ' PaySizeOrig is filled before any scaling, so a caller still sees the raw scheduled
            ' amount when a later path returns early.
            PaySizeOrig = CurScheduledPay.PaySize

            ' CountDaysInMonth is the length of the month before the pay date. A pay date in March
            ' gives February's 28 or 29 days. It serves as the "recent tariff change" window below
            ' and as the look-back for daily discounts.
            Dim PrevMonthDate As DateTime = CurScheduledPay.PayDate.AddMonths(-1)
            Dim CountDaysInMonth As Integer = Date.DaysInMonth(PrevMonthDate.Year, PrevMonthDate.Month)

            Select Case CurScheduledPay.SystemPayInitializer

                Case User.BillingInfo.ScheduledPayingServiceInitializer.Tariff

                    Dim CurTarif As Settings.TarifInfo = Nothing

                    ' Recalculate entries are priced against the tariff the user is leaving
                    ' (PrevGUID); every other action uses the destination tariff.
                    If CurScheduledPay.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.Recalculate Then
                        CurTarif = FindIndexCore.FindTarifIndexFromGUID(CurScheduledPay.PrevGUID)
                    Else
                        CurTarif = FindIndexCore.FindTarifIndexFromGUID(CurScheduledPay.DstGUID)
                    End If

                    ' When the tariff can no longer be found, a real run drops the entry, stamps
                    ' the fee date and time, and returns the raw amount without touching the
                    ' balance. A preview falls through past End Select and returns 0.
                    If IsNothing(CurTarif) = True Then

                        If OnlyReturnFeeSize = False Then
                            CurAbon.Billing.FeeDate = Today
                            CurAbon.Billing.FeeTime = Now
                            CurAbon.Billing.ScheduledPaying.Remove(CurScheduledPay)

                            CurAbon.Billing.NeedToUpdateRecomendations = True
                            Return PaySize
                        End If

                    Else

                        ' AllowProcess is also passed to CheckPrePostFeeOnTariff and is set to
                        ' False by the traffic, active-state and single-tariff failures below. It
                        ' decides whether PaysCountInCurTariff and the write-off stamps advance.
                        Dim AllowProcess As Boolean = True

                        If OnlyReturnFeeSize = False Then
                            If CurScheduledPay.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.ProcessFee Then

                                ' PaymentMinutes counts minutes since midnight of the pay date. A
                                ' run at 10:30 on the pay day stores 630.
                                CurAbon.Billing.PaymentMinutes = (Now() - CurScheduledPay.PayDate.Date).TotalMinutes

                            ElseIf CurScheduledPay.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.PortPay And CurScheduledPay.FromCreate = False Then

                                ' A port payment that did not come from creating the tariff first
                                ' runs the leave-tariff handling on the day lists before the price
                                ' is worked out.
                                LeaveTariffAction2(CurAbon, CurTarif, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2)
                            End If
                        End If

                        ' Prorating applies only to the first charge in a tariff changed within
                        ' the last CountDaysInMonth days. The tariff must not force full pay and
                        ' must bill on a selected day or from the creation date.
                        If CurAbon.Billing.PaysCountInCurTariff = 0 And (Now - CurAbon.Billing.ChangeTarifDate).TotalDays <= CountDaysInMonth And CurTarif.AlwaysFullPay = False And (CurTarif.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.AtSelectedDay Or CurTarif.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.FromCreationDate) Then

                            ' A positive personal fee day overrides the tariff's fee day; zero or
                            ' negative falls back to TarifFeeDate.
                            Dim FeeDayOfMonth As Integer = If(CurAbon.Billing.PersonalFeeDayOfMonth <= 0, CurTarif.TarifFeeDate, CurAbon.Billing.PersonalFeeDayOfMonth)

                            ' Nothing is prorated when today is itself the fee day, since the
                            ' period then starts today.
                            If FeeDayOfMonth <> Today.Day Then

                                ' Every day from the previous fee date up to yesterday is marked
                                ' as a negative-balance day and removed from the positive list,
                                ' without duplicates. With a previous fee date on the 1st and
                                ' today the 5th, days 1 to 4 are added. This makes the part-fee
                                ' coefficient exclude the days before the switch.
                                Dim NegativeDate As DateTime = GetPrevTariffFeeDateFromDate(CurAbon, CurTarif, Now, False, False).Date
                                Dim TodayDate As DateTime = Today

                                Do While (TodayDate - NegativeDate).TotalDays > 0
                                    If DaysInLastMonthWithNegativeBallance2.IndexOf(NegativeDate) < 0 Then DaysInLastMonthWithNegativeBallance2.Add(NegativeDate)
                                    DaysInLastMonthWithPositiveBallance2.Remove(NegativeDate)
                                    NegativeDate = NegativeDate.AddDays(1)
                                Loop

                                ' The negative days counted for the current period are weighed
                                ' against the period length. Start 1 March and end 1 April give 31
                                ' days. With 20 negative days, 11 remain. If PartPayAfterDays is
                                ' 15 then NotEnoughDays is True, and a part-payment tariff jumps
                                ' past the FromCreate assignment. Entries that are from creation
                                ' or from enter never take that jump.
                                If CurAbon.Billing.PaysCountInCurTariff = 0 Then
                                    Dim NegativeDays As Integer = 0
                                    Dim PeriodStart As DateTime = GetPrevTariffFeeDateFromDate(CurAbon, CurTarif, CurScheduledPay.PayDate, False, False)
                                    Dim PeriodEnd As DateTime = GetNextTariffFeeDateFromDate(CurAbon, CurTarif, PeriodStart, False)
                                    Dim PeriodDays As Integer = CInt((PeriodEnd - PeriodStart).TotalDays)
                                    NegativeDays = GetDaysWithNegativeBallanceOnTariff(CurAbon, CurTarif, CurScheduledPay.PayDate, False, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, CurScheduledPay.FromCreate, CurScheduledPay, OnlyReturnFeeSize)
                                    Dim NotEnoughDays As Boolean = PeriodDays - NegativeDays < CurTarif.PartPayAfterDays
                                    If NotEnoughDays And CurTarif.PartPayType <> 0 And CurScheduledPay.FromCreate = False And (CurScheduledPay.FromEnter = False And CurTarif.AlwaysFullPay = False) Then GoTo KeepPartPayment
                                End If

                                ' Every other case inside the prorating block marks the entry
                                ' FromCreate, so later checks treat it as a creation charge.
                                CurScheduledPay.FromCreate = True
KeepPartPayment:
                            End If
                        End If

                        ' PersCoef is the fraction of PaySize that is charged. A personal
                        ' coefficient on the entry is used as is and skips both the computed value
                        ' and the caps below.
                        Dim PersCoef As Single = 1
                        If CurScheduledPay.UsePersonalPaymentK = True Then
                            PersCoef = CurScheduledPay.PersonalPaymentK
                        Else
                            ' Everymonth tariffs cap the coefficient at 1, so one fee never
                            ' exceeds the full price.
                            PersCoef = CheckTariffPartFee(CurAbon, CurTarif, CurScheduledPay, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, OnlyReturnFeeSize, ForDelayedFee)
                            If CurTarif.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.Everymonth Then
                                If PersCoef > 1 Then PersCoef = 1
                            End If

                            ' On a tariff that always bills in full, the first charge is forced to
                            ' full price. The exception is when an after-block monthly payment is
                            ' pending or the tariff allows part pay after a block.
                            If CurTarif.AlwaysFullPay = True Then
                                If CurAbon.Billing.PaysCountInCurTariff = 0 Then
                                    If CurAbon.Billing.AfterBlockMonthPaymentNeeded = False Then
                                        If CurTarif.PartPayAfterBlock = False Then PersCoef = 1
                                    End If
                                End If
                            End If
                        End If


                        ' A preview for an active user on a prepaid tariff with a regular entry
                        ' (not from creation or enter) shows the full price whatever the
                        ' coefficient.
                        If OnlyReturnFeeSize = True Then
                            If CurAbon.Billing.StatusON = True And CurTarif.PayTime = Settings.PayTimeInfo.PreFee And CurScheduledPay.FromCreate = False And CurScheduledPay.FromEnter = False Then
                                PersCoef = 1
                            End If
                        End If

                        Dim TempPaySizeOrig As Single = PaySize * PersCoef

                        ' A negative coefficient is clamped to 0, and InvertZero then turns 0 into
                        ' a full charge. For example, -0.2 becomes 0 and then 1.
                        If PersCoef < 0 Then PersCoef = 0

                        If CurScheduledPay.InvertZero = True Then
                            If PersCoef = 0 Then PersCoef = 1
                        End If

                        ' A prepaid regular fee costs nothing while IsReserving reports a
                        ' reservation for the user.
                        If CurScheduledPay.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.ProcessFee AndAlso CurTarif.PayTime = Settings.PayTimeInfo.PreFee Then
                            If IsReserving(CurAbon, 0) = True Then PaySize = 0
                        End If

                        ' Tariffs divided by days in the month are never multiplied by the
                        ' coefficient. For others the scaled amount is stored back on a real run,
                        ' and Part is set for any coefficient other than 0 or 1, such as 0.5 or
                        ' 1.2.
                        If OnlyReturnFeeSize = False Then

                            If CurTarif.DayOrMonthCost <> Settings.TarifInfo.TariffPaymentType.DevideByDaysAtMonth Then
                                PaySize *= PersCoef
                            End If

                            CurScheduledPay.PaySize = PaySize

                            CurScheduledPay.Part = (Not PersCoef = 0) And (Not PersCoef = 1)
                        Else
                            If CurTarif.DayOrMonthCost <> Settings.TarifInfo.TariffPaymentType.DevideByDaysAtMonth Then
                                PaySize *= PersCoef
                            End If
                        End If

                        ' Negative amounts (charges) go through TrimDigit with 2 digits. Others
                        ' are rounded to 2 decimals half away from zero, so 3.125 becomes 3.13.
                        If PaySize < 0 Then
                            PaySize = TrimDigit(PaySize, 2)
                        Else
                            PaySize = Math.Round(PaySize, 2, MidpointRounding.AwayFromZero)
                        End If

                        ' From here PaySizeOrig holds the scaled, rounded amount. It is both
                        ' reported to the caller and handed to every CheckPrePostFeeOnTariff call
                        ' below.
                        PaySizeOrig = PaySize

                        '--------------------------------------------------------------------------------------------------------------

                        If CurScheduledPay.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.Recalculate Then
                            'пропускаем
                            CurAbon.Billing.MinusOnPrevPay = False

                        Else

                            ' With NoAddNextFee only the current tariff is checked. On failure the
                            ' amount is zeroed, and a real prepaid regular fee sets
                            ' MinusOnPrevPay. On success that flag is cleared, so it reflects only
                            ' the latest prepaid check.
                            If NoAddNextFee = True Then
                                'проверяем ОДИН тариф
                                If CheckPrePostFeeOnTariff(CurAbon, CurTarif, CurScheduledPay, OnlyReturnFeeSize, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, PaySizeOrig, False, AllowProcess, NoLoop) = False Then

                                    If OnlyReturnFeeSize = False Then
                                        If CurScheduledPay.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.ProcessFee Then
                                            If CurTarif.PayTime = Settings.PayTimeInfo.PreFee Then CurAbon.Billing.MinusOnPrevPay = True
                                        End If
                                    End If

                                    PaySize = 0
                                Else
                                    If OnlyReturnFeeSize = False Then
                                        If CurScheduledPay.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.ProcessFee Then
                                            If CurTarif.PayTime = Settings.PayTimeInfo.PreFee Then CurAbon.Billing.MinusOnPrevPay = False
                                        End If
                                    End If
                                End If
                            Else
                                ' The full check runs otherwise; its last flag is True here and
                                ' False in the single-tariff calls.
                                If CheckPrePostFeeOnTariff(CurAbon, CurTarif, CurScheduledPay, OnlyReturnFeeSize, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, PaySizeOrig, True, AllowProcess, NoLoop) = False Then
                                    ' A prepaid fee that fails the check is skipped, unless the
                                    ' call comes from unblocking or PayIfstoped allows charging on
                                    ' the pay date.
                                    If CurTarif.PayTime = Settings.PayTimeInfo.PreFee Then
                                        'на предоплате, если нет денег, то не выполняем
                                        If FromUnblock = False AndAlso CurAbon.Billing.PayIfstoped(CurScheduledPay.PayDate) = False Then
                                            If CurScheduledPay.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.ProcessFee Then PaySize = 0
                                        End If
                                    Else
                                        ' For postpaid regular fees, the first miss only sets
                                        ' MinusOnPrevPay when the tariff has PayIfStoped, so that
                                        ' fee is still charged into debt. Later misses refresh the
                                        ' date through ProcessCurDate and ask GetMinusOnPrevPay
                                        ' whether to keep charging.
                                        If CurScheduledPay.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.ProcessFee Then
                                            'СНЯЛИ ДЕНЬГИ
                                            If CurAbon.Billing.MinusOnPrevPay = False AndAlso CurTarif.PayIfStoped = True Then
                                                If OnlyReturnFeeSize = False Then CurAbon.Billing.MinusOnPrevPay = True
                                            Else
                                                ' This nested test repeats one value on both sides
                                                ' of its Or, so only tariffs divided by days,
                                                ' postpaid and already marked MinusOnPrevPay lose
                                                ' the charge.
                                                ProcessCurDate(CurAbon)
                                                If GetMinusOnPrevPay(CurAbon, CurScheduledPay.PayDate) = True Then
                                                    'оплачиваем дальше если можно
                                                    If CurAbon.Billing.PayIfstoped(Nothing) = False Then
                                                        PaySize = 0
                                                    End If
                                                Else
                                                    If CurTarif.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.DevideByDaysAtMonth Or CurTarif.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.DevideByDaysAtMonth Then
                                                        If CurTarif.PayTime = Settings.PayTimeInfo.PostFee Then
                                                            If CurAbon.Billing.MinusOnPrevPay = True Then
                                                                PaySize = 0
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                Else

                                    ' A postpaid fee that passed the check can still push the
                                    ' balance below the credit line. With Money 5, MyCredit 0 and
                                    ' PaySize -10, the sum is -5. The first such fee only sets
                                    ' MinusOnPrevPay and is charged. After that the same
                                    ' GetMinusOnPrevPay and PayIfstoped test decides.
                                    If CurTarif.PayTime = Settings.PayTimeInfo.PostFee Then

                                        If CurScheduledPay.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.ProcessFee Then

                                            If CurAbon.Billing.Money + CurAbon.Billing.MyCredit + PaySize < 0 Then
                                                If CurAbon.Billing.MinusOnPrevPay = False Then
                                                    'не снимали деньги
                                                    If OnlyReturnFeeSize = False Then CurAbon.Billing.MinusOnPrevPay = True
                                                Else

                                                    ProcessCurDate(CurAbon)

                                                    If GetMinusOnPrevPay(CurAbon, CurScheduledPay.PayDate) = True Then
                                                        'оплачиваем дальше если можно
                                                        If CurAbon.Billing.PayIfstoped(Nothing) = False Then
                                                            PaySize = 0
                                                        End If
                                                    End If
                                                End If
                                            End If

                                        End If

                                    Else

                                        ' A prepaid fee that passed the check is dropped for a
                                        ' stopped user unless PayIfstoped allows the pay date or
                                        ' the call comes from unblocking.
                                        If FromUnblock = False Then
                                            If CurAbon.Billing.StatusON = True Then
                                                'всё ок
                                            Else

                                                If CurScheduledPay.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.ProcessFee Then
                                                    If CurAbon.Billing.PayIfstoped(CurScheduledPay.PayDate) = False Then
                                                        'не выполняем
                                                        If OnlyReturnFeeSize = False Then PaySize = 0
                                                    End If
                                                End If
                                            End If
                                        End If

                                    End If

                                End If


                                ' When CheckMinTraffic fails (port payments excepted), nothing is
                                ' charged. If the full check still passes, a zero-money action is
                                ' recorded: NoDiscount when the amount was nonzero, TariffPaused
                                ' when it was already zero. AllowProcess is cleared so the pays
                                ' counter does not advance.
                                If CheckMinTraffic(CurAbon, CurTarif, OnlyReturnFeeSize) = False And CurScheduledPay.SystemPayAction <> User.BillingInfo.ScheduledPayingServiceAction.PortPay Then
                                    AllowProcess = False

                                    Dim PrePayCheck As Boolean = CheckPrePostFeeOnTariff(CurAbon, CurTarif, CurScheduledPay, OnlyReturnFeeSize, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, PaySizeOrig, True, AllowProcess, NoLoop)

                                    If PrePayCheck = True Then
                                        Dim MoneyDisc As MoneyWriteDiscountInfo = If(PaySize <> 0, MoneyWriteDiscountInfo.NoDiscount, MoneyWriteDiscountInfo.TariffPaused)
                                        If OnlyReturnFeeSize = False Then WriteTariffMoneyAction(CurTarif.DayOrMonthCost, MoneyDisc, CurAbon, CurTarif, 0, CurScheduledPay, AddSeconds, DateCorrector, False, NoPortPay)
                                    End If

                                    PaySize = 0

                                ElseIf CheckPayIfActive(CurAbon, CurTarif, CurScheduledPay, OnlyReturnFeeSize) = False And CurScheduledPay.SystemPayAction <> User.BillingInfo.ScheduledPayingServiceAction.PortPay Then
                                    AllowProcess = False
                                    Dim PrePayCheck As Boolean = CheckPrePostFeeOnTariff(CurAbon, CurTarif, CurScheduledPay, OnlyReturnFeeSize, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, PaySizeOrig, True, AllowProcess, NoLoop)
                                    If PrePayCheck = True Then
                                        Dim MoneyDisc As MoneyWriteDiscountInfo = If(PaySize <> 0, MoneyWriteDiscountInfo.BlockedWithNoMoney, MoneyWriteDiscountInfo.TariffPaused)
                                        If OnlyReturnFeeSize = False Then WriteTariffMoneyAction(CurTarif.DayOrMonthCost, MoneyDisc, CurAbon, CurTarif, 0, CurScheduledPay, AddSeconds, DateCorrector, False, NoPortPay)
                                    End If
                                    PaySize = 0
                                Else
                                    'проверяем ОДИН тариф
                                    If CheckPrePostFeeOnTariff(CurAbon, CurTarif, CurScheduledPay, OnlyReturnFeeSize, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, PaySizeOrig, False, AllowProcess, NoLoop) = False Then
                                        AllowProcess = False
                                        PaySize = 0

                                        If OnlyReturnFeeSize = False Then
                                            If CurScheduledPay.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.ProcessFee Then
                                                If CurTarif.PayTime = Settings.PayTimeInfo.PreFee Then CurAbon.Billing.MinusOnPrevPay = True
                                            End If
                                        End If
                                    Else
                                        If OnlyReturnFeeSize = False Then
                                            If CurScheduledPay.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.ProcessFee Then
                                                If CurTarif.PayTime = Settings.PayTimeInfo.PreFee Then CurAbon.Billing.MinusOnPrevPay = False
                                            End If
                                        End If
                                    End If
                                End If

                            End If

                        End If

                        ' A benefit period makes the first fees free. While PaysCountInCurTariff2
                        ' is below FeeAfterNpays, each fee is recorded as BenefitTime with amount
                        ' 0. With FeeAfterNpays 2, the fees seen while the counter is 0 or 1 cost
                        ' nothing.
                        If PaySize <> 0 Then
                            If CurTarif.FeeAfterNpays > CurAbon.Billing.PaysCountInCurTariff2 Then
                                Dim MoneyDisc As MoneyWriteDiscountInfo = MoneyWriteDiscountInfo.BenefitTime
                                If OnlyReturnFeeSize = False Then WriteTariffMoneyAction(CurTarif.DayOrMonthCost, MoneyDisc, CurAbon, CurTarif, 0, CurScheduledPay, AddSeconds, DateCorrector, False, NoPortPay)
                                PaySize = 0
                            End If
                        End If


                        ' A preview returns here, after all pricing rules and before any balance,
                        ' counter or schedule change.
                        If OnlyReturnFeeSize = True Then Return PaySize

                        ' Entries whose pay date falls in a year before the fixed cutoff are moved
                        ' to today and charge nothing.
                        If CurScheduledPay.PayDate.Year < 2015 Then
                            CurScheduledPay.PayDate = Today
                            PaySize = 0
                        End If

                        Dim IsPortBlockAction As Boolean = False


                        ' A port payment for a user stopped for at least PortFeeMaxDays days is
                        ' not charged. The matching last-fee field is reset before the new value
                        ' is recorded after the write.
                        If CurScheduledPay.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.PortPay Then
                            If CurAbon.Billing.StatusON = False Then
                                If (Now - CurAbon.Billing.StopedDate).TotalDays >= CurTarif.PortFeeMaxDays Then PaySize = 0
                            End If

                            CurAbon.Billing.LastFeeSize2 = 0
                        ElseIf CurScheduledPay.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.ProcessFee Then
                            CurAbon.Billing.LastFeeSize = 0
                        End If

                        Dim NoCashAction As Boolean = False
                        Dim IsPortBlokedAction As Boolean = False

                        ' The write block also runs with a zero amount when the user's personal
                        ' fee algorithm is anything but AsInTariff, except for port payments.
                        If PaySize <> 0 Or (CurAbon.Billing.PersonalFeeAlgoritm <> User.BillingInfo.PersonalFeeOrCreditAlgoritmType.AsInTariff And CurScheduledPay.SystemPayAction <> User.BillingInfo.ScheduledPayingServiceAction.PortPay) Then

                            ' A user already blocked for lack of money gets no write, but the
                            ' bookkeeping at SkipFee still runs.
                            If CurAbon.Billing.BlockedWithNoMoney = True Then
                                GoTo SkipFee
                            End If

                            ' NoSendSMSAfterChangeBallance is held True only around the balance
                            ' update and reset straight after.
                            CurAbon.Billing.NoSendSMSAfterChangeBallance = True

                            SendMoneyOfDay(CurAbon)

' Redo33 is re-entered at most once, by a blocked port payment, to write the charge after all.
Redo33:
                            ' WriteTariffMoneyAction is called twice. The call with True runs
                            ' before the balance moves and supplies LastChangeMoneyComment. The
                            ' call with False runs after Money, SpentMoney and CurDayMoney are
                            ' updated.
                            CurAbon.Billing.LastChangeMoneyComment = WriteTariffMoneyAction(CurTarif.DayOrMonthCost, MoneyWriteDiscountInfo.NoDiscount, CurAbon, CurTarif, PaySize, CurScheduledPay, AddSeconds, DateCorrector, True, NoPortPay)

                            ' The sum is done in Decimal and rounded before going back to Single,
                            ' so 100.1 + -33.33 gives exactly 66.77 and not a float residue.
                            CurAbon.Billing.Money = CSng(Math.Round(CDec(CurAbon.Billing.Money) + CDec(PaySize), 2, MidpointRounding.AwayFromZero))

                            CurAbon.Billing.NoSendSMSAfterChangeBallance = False

                            ' SpentMoney and the day's money counter take the signed amount, so
                            ' they move in the same direction as the balance.
                            CurAbon.Billing.SpentMoney += Math.Round(CDec(PaySize), 2, MidpointRounding.AwayFromZero)

                            CurAbon.DayTrafLimits.CurDayMoney += Math.Round(CDec(PaySize), 2, MidpointRounding.AwayFromZero)

                            WriteTariffMoneyAction(CurTarif.DayOrMonthCost, MoneyWriteDiscountInfo.NoDiscount, CurAbon, CurTarif, PaySize, CurScheduledPay, AddSeconds, DateCorrector, False, NoPortPay)

                            If CurScheduledPay.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.PortPay Then
                                IsPortBlokedAction = True
                            End If

' SkipFee is reached both after a write and directly for blocked users, so the port and fee
' bookkeeping below runs either way.
SkipFee:

                            If CurScheduledPay.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.PortPay Then

                                ' NoCashAction becomes True before the jump back, so a second pass
                                ' skips this block and the loop cannot repeat.
                                If NoCashAction = False Then

                                    ' A port payment blocks the user when money is at or below
                                    ' minus the credit line and the user's current tariff is
                                    ' prepaid without PayIfstoped. A zero-amount entry also
                                    ' suppresses the block message.
                                    If CurAbon.Billing.Money <= -CurAbon.Billing.MyCredit Then
                                        If CurAbon.Billing.Tarif.PayTime = Settings.PayTimeInfo.PreFee AndAlso CurAbon.Billing.PayIfstoped(Nothing) = False Then

                                            If CurScheduledPay.PaySize = 0 Then CurAbon.Billing.NoMessageAboutBlock = True

                                            CurAbon.Billing.BlockedWithNoMoney = True

                                            IsPortBlockAction = True
                                        End If
                                    End If

                                    CurAbon.Billing.LastFeeSize2 = PaySize


                                    ' IsPortBlokedAction is True only when this pass wrote the
                                    ' charge, so the 600-minute test runs only when the write was
                                    ' skipped. If the last port payment lies less than 600 minutes
                                    ' after the previous fee date, the charge is written via
                                    ' Redo33. For example, 08:00 after a fee date at 00:00 is 480
                                    ' minutes. An earlier date gives a negative value and also
                                    ' qualifies.
                                    If IsPortBlokedAction = False Then

                                        Dim PrevDate As DateTime = BG_Fee.GetPrevTariffFeeDateFromDate(CurAbon, CurTarif, CurScheduledPay.PayDate, False, False)

                                        Dim MinInDateOne As Single = (CurAbon.Billing.LastPortPayDate - PrevDate).TotalMinutes

                                        If MinInDateOne < 600 Then
                                            CurAbon.Billing.LastPortPayDate = CurScheduledPay.PayDate
                                            NoCashAction = True
                                            GoTo Redo33
                                        Else
                                            CurAbon.Billing.LastPortPayDate = Now
                                        End If
                                    End If
                                End If
                            ElseIf CurScheduledPay.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.ProcessFee Then
                                ' Regular fees record when they ran and the amount applied, zero
                                ' included.
                                CurAbon.Billing.LastFeeProcessed = Now
                                CurAbon.Billing.LastFeeSize = PaySize
                            End If

                        End If

                        ' ChangeMonthForDiscount is True when the previous fee date falls in a
                        ' different calendar month from the pay date. A previous date of 31
                        ' January and a pay date of 1 February give True.
                        Dim PrevDateFee As DateTime = GetPrevTariffFeeDateFromDate(CurAbon, CurTarif, CurScheduledPay.PayDate, False, False)

                        Dim ChangeMonthForDiscount As Boolean = (PrevDateFee.Month <> CurScheduledPay.PayDate.Date.Month)

                        ' FeeDate always moves to the entry's pay day, whether or not money was
                        ' taken.
                        CurAbon.Billing.FeeDate = CurScheduledPay.PayDate.Date

                        ' The pays counter advances only for processed, unblocked, non-port fees.
                        ' The write-off stamps follow AllowProcess alone.
                        If AllowProcess = True Then
                            If Not CurAbon.Billing.BlockedWithNoMoney Then
                                If CurScheduledPay.SystemPayAction <> User.BillingInfo.ScheduledPayingServiceAction.PortPay Then
                                    CurAbon.Billing.PaysCountInCurTariff += 1
                                End If
                            End If

                            CurAbon.Billing.LastFeeWriteOff = Now
                            CurAbon.Billing.LastFeeWriteOff2 = CurAbon.Billing.FeeDate
                        End If

                        ' PaysCountInCurTariff2 advances even when AllowProcess is False. It is
                        ' the counter behind the benefit-period test above.
                        If FromUnblock = False Then
                            If OnlyReturnFeeSize = False Then
                                If CurScheduledPay.SystemPayAction <> User.BillingInfo.ScheduledPayingServiceAction.PortPay Then CurAbon.Billing.PaysCountInCurTariff2 += 1
                            End If
                        End If

                        CurAbon.Billing.FeeTime = CurScheduledPay.PayDate


                        If NoAddNextFee = False Then
                            ' The next fee is scheduled from the user's current tariff. Port
                            ' payments pass the PortFee option; others pass a one-element array
                            ' holding the option type's default value.
                            Dim RetData = AddNextTariffSubscrFee(CurAbon, CurAbon.Billing.Tarif, CurScheduledPay.PayDate, If(CurScheduledPay.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.PortPay, {AddSubscrFeeOptionsInfo.PortFee}, New AddSubscrFeeOptionsInfo(0) {}), True, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, False)
                            If CurScheduledPay.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.PortPay Then
                                ' Only port payments run ProcessFeeTrigger, after the next fee has
                                ' been queued.
                                ProcessFeeTrigger(CurAbon)
                            End If

                            'чекаем скидку
                            If CurScheduledPay.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.ProcessFee Then
                                ' Timely-payment discounts are walked from the last entry to the
                                ' first. Each linked entry writes PersonalFee, so the lowest-index
                                ' match decides the final value.
                                If MyParams.UseTimelyPaymentDiscount = True Then
                                    'проверяем, понял ли тарфиф нужный действующий
                                    For k As Integer = MyParams.TimelyPaymentDiscounts.Count - 1 To 0 Step -1
                                        Dim TimeDisc = MyParams.TimelyPaymentDiscounts(k)

                                        ' A discount applies only if its linked GUIDs include the
                                        ' tariff, the user's group, or the fixed numeric GUID in
                                        ' the third test.
                                        If TimeDisc.LinkedGUIDs.IndexOf(CurAbon.Billing.Tarif.GUID) > -1 Then
                                            'ok
                                        ElseIf TimeDisc.LinkedGUIDs.IndexOf(CurAbon.Billing.Group.GUID) > -1 Then
                                            'ok
                                        ElseIf TimeDisc.LinkedGUIDs.IndexOf(12211221122112) > -1 Then
                                            'ok
                                        Else
                                            GoTo NextTimeDiscount
                                        End If

                                        ' CheckStartDat tests whether the user has been active
                                        ' since the working date, with HourDiff hours of
                                        ' tolerance. A working date of 1 March 00:00 and a start
                                        ' at 15:00 that day give -15, which is at least -20, so it
                                        ' passes.
                                        Dim CheckStartDat As Boolean = False
                                        Dim HourDiff As Integer = 20

                                        Dim CurWorkingDate As DateTime

                                        ' Day-of-month tariffs measure from the previous fee date.
                                        ' Daily tariffs look back a whole month when the discount
                                        ' counts per day. Otherwise they look back one day with a
                                        ' tolerance of only 1 hour.
                                        If CurTarif.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.AtSelectedDay Or CurTarif.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.Everymonth Or CurTarif.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.FromCreationDate Then
                                            CurWorkingDate = PrevDateFee
                                        Else
                                            If TimeDisc.UseDayDiscount = True Then
                                                CurWorkingDate = CurScheduledPay.PayDate.AddDays(-CountDaysInMonth)
                                            Else
                                                CurWorkingDate = CurScheduledPay.PayDate.AddDays(-1)
                                                HourDiff = 1
                                            End If
                                        End If

                                        If CurAbon.Billing.StatusON = True Then
                                            CheckStartDat = (CurWorkingDate - CurAbon.Billing.StartedDate2).TotalHours >= -HourDiff
                                        End If

                                        If CheckStartDat = True Then
                                            Dim PromisedPayFlag As Boolean = False
                                            ' While a promised payment is active, the discount
                                            ' also needs money plus credit to cover
                                            ' DelayedPayPrevSize and PromisedPayFlag to come back
                                            ' False.
                                            If IsPromisedPay(CurAbon, 0, False, PromisedPayFlag) = True Then
                                                CheckStartDat = CurAbon.Billing.Money + CurAbon.Billing.MyCredit >= CurAbon.Billing.DelayedPayPrevSize And PromisedPayFlag = False
                                            End If
                                        End If


                                        ' A step is granted only with money above minus the credit
                                        ' line and enough fees in the tariff: more than 1 with
                                        ' DefaultBallanceOption, else more than 2. The start check
                                        ' must also pass.
                                        If CurAbon.Billing.Money > -CurAbon.Billing.MyCredit AndAlso CurAbon.Billing.PaysCountInCurTariff > If(CurTarif.DefaultBallanceOption = True, 1, 2) AndAlso CheckStartDat = True Then


                                            ' A personal fee not set by this routine is reset
                                            ' first, so the automatic step always starts from 0
                                            ' and never from a manually entered value.
                                            If CurAbon.Billing.PersonalFeeAutomaticChanged = False Then CurAbon.Billing.PersonalFee = 0

                                            Dim CurDiscountFee As Single = CurAbon.Billing.PersonalFee

                                            ' Monthly tariffs take a step on every fee. Daily
                                            ' tariffs step only when the discount counts per day
                                            ' or the fee crossed into a new month.
                                            If CurTarif.DayOrMonthCost <> Settings.TarifInfo.TariffPaymentType.DevideByDaysAtMonth And CurTarif.DayOrMonthCost <> Settings.TarifInfo.TariffPaymentType.AsInDayAtMonth Then
                                                CurDiscountFee += TimeDisc.DiscountStepSize
                                            Else
                                                If TimeDisc.UseDayDiscount = True OrElse ChangeMonthForDiscount = True Then CurDiscountFee += TimeDisc.DiscountStepSize
                                            End If


                                            ' In percent mode PersonalFee cannot fall below 100
                                            ' minus DiscountMaxSize. With a maximum of 30, a
                                            ' result of 5 is raised to 70. In absolute mode the
                                            ' value is capped at DiscountMaxSize. Each mode also
                                            ' sets the matching algorithm.
                                            If TimeDisc.DiscountType = Settings.TimelyPaymentDiscountInfo.DiscountTypeInfo.FromPercent Then
                                                If CurDiscountFee < 100 - TimeDisc.DiscountMaxSize Then CurDiscountFee = 100 - TimeDisc.DiscountMaxSize
                                                CurAbon.Billing.PersonalFeeAlgoritm = User.BillingInfo.PersonalFeeOrCreditAlgoritmType.PercentOf
                                            Else
                                                If CurDiscountFee > TimeDisc.DiscountMaxSize Then CurDiscountFee = TimeDisc.DiscountMaxSize
                                                CurAbon.Billing.PersonalFeeAlgoritm = User.BillingInfo.PersonalFeeOrCreditAlgoritmType.Discount
                                            End If

                                            ' A positive value is kept, marked automatic, and
                                            ' Continue For skips the reset below. Zero or less
                                            ' turns the automatic discount off.
                                            If CurDiscountFee > 0 Then
                                                CurAbon.Billing.PersonalFeeAutomaticChanged = True
                                                CurAbon.Billing.PersonalFee = CurDiscountFee
                                                Continue For
                                            Else
                                                'выключаем
                                                CurAbon.Billing.PersonalFeeAutomaticChanged = False
                                                CurAbon.Billing.PersonalFee = 0
                                            End If
                                        End If

                                        ' An ineligible user, or a discount reduced to zero, gets
                                        ' a neutral fee: 100 percent, or the tariff's price with
                                        ' AsInTariff. For tariffs divided by days the price is
                                        ' DayCost over the days in the current month, so 300 in a
                                        ' 30-day month gives 10.
                                        If TimeDisc.DiscountType = Settings.TimelyPaymentDiscountInfo.DiscountTypeInfo.FromPercent Then
                                            CurAbon.Billing.PersonalFee = 100
                                        Else
                                            Dim TariffFee As Single = CurAbon.Billing.Tarif.DayCost
                                            If CurAbon.Billing.Tarif.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.DevideByDaysAtMonth Then
                                                Dim DaysInCurMonth As Integer = Date.DaysInMonth(Today.Year, Today.Month)
                                                TariffFee = TrimDigit(TariffFee / DaysInCurMonth, 2)
                                            End If
                                            CurAbon.Billing.PersonalFee = TariffFee
                                            CurAbon.Billing.PersonalFeeAlgoritm = User.BillingInfo.PersonalFeeOrCreditAlgoritmType.AsInTariff
                                        End If


NextTimeDiscount:
                                    Next
                                End If
                            End If
                        End If


                        If IsNothing(CurTarif) = False Then

                            Select Case CurTarif.DayOrMonthCost
                                ' Daily tariffs reset traffic only on real regular fees, and after
                                ' a tariff change only if the tariff asks for it. The day counters
                                ' reset once at least a day has passed. The month counters reset
                                ' after the start month's length, so a start on 1 February resets
                                ' from 1 March.
                                Case Settings.TarifInfo.TariffPaymentType.AsInDayAtMonth, Settings.TarifInfo.TariffPaymentType.DevideByDaysAtMonth

                                    If OnlyReturnFeeSize = False AndAlso CurScheduledPay.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.ProcessFee Then

                                        If CurScheduledPay.FromChangeTariff = False OrElse CurTarif.ResetTrafficAfterSetTarif = True Then
                                            'обросили
                                            If (CurScheduledPay.PayDate.Date - CurAbon.DayTrafLimits.CurDayStart.Date).TotalDays >= 1 Then ResetDayTraffic(CurAbon)
                                            If (CurScheduledPay.PayDate.Date - CurAbon.MonthTrafLimits.CurMonthStart.Date).TotalDays >= Date.DaysInMonth(CurAbon.MonthTrafLimits.CurMonthStart.Year, CurAbon.MonthTrafLimits.CurMonthStart.Month) Then ResetMonthTraffic(CurAbon, CurScheduledPay.PayDate)
                                        End If
                                    End If

                                ' Monthly tariffs reset the month counters on every such fee. The
                                ' exception is NoPortPay on an entry not from a tariff change,
                                ' which waits until the start month's full length has passed.
                                Case Settings.TarifInfo.TariffPaymentType.FromCreationDate, Settings.TarifInfo.TariffPaymentType.Everymonth, Settings.TarifInfo.TariffPaymentType.AtSelectedDay

                                    If OnlyReturnFeeSize = False AndAlso CurScheduledPay.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.ProcessFee Then

                                        If CurScheduledPay.FromChangeTariff = False OrElse CurTarif.ResetTrafficAfterSetTarif = True Then
                                            Dim NeedMonthReset As Boolean = True
                                            If NoPortPay = True And CurScheduledPay.FromChangeTariff = False Then
                                                NeedMonthReset = (CurScheduledPay.PayDate.Date - CurAbon.MonthTrafLimits.CurMonthStart.Date).TotalDays >= Date.DaysInMonth(CurAbon.MonthTrafLimits.CurMonthStart.Year, CurAbon.MonthTrafLimits.CurMonthStart.Month)
                                            End If
                                            If NeedMonthReset = True Then ResetMonthTraffic(CurAbon, CurScheduledPay.PayDate)
                                        End If
                                    End If

                            End Select

                        End If

                        If OnlyReturnFeeSize = False Then
                            ' Any real run through the tariff branch marks recommendations for
                            ' refresh, even when nothing was charged.
                            CurAbon.Billing.NeedToUpdateRecomendations = True
                        End If

                        Return PaySize

                    End If


                ' For services, the definition and the user's handler are looked up by the same
                ' GUID.
                Case User.BillingInfo.ScheduledPayingServiceInitializer.Service

                    Dim CurSrv As Settings.CustomServiceInfo = FindIndexCore.FindServiceIndexFromGUID(CurScheduledPay.DstGUID)
                    Dim CurSrvAbon As CurServiceInfo = FindIndexCore.FindServiceHandlerFromGUID(CurAbon, CurScheduledPay.DstGUID)
                    Dim CurDisc As MoneyWriteDiscountInfo = MoneyWriteDiscountInfo.NoDiscount
                    Dim IsNewService As Boolean = IsNothing(CurSrvAbon)
                    Dim IsOpened As Boolean = True

                    If IsNothing(CurSrvAbon) = False Then IsOpened = CurSrvAbon.MinusOnPrevPay

                    ' When the user has no handler yet, a temporary one is built. IsNewService
                    ' then makes sure the entry is removed from the schedule after it is
                    ' processed.
                    If IsNothing(CurSrvAbon) = True And IsNothing(CurSrv) = False Then CurSrvAbon = New CurServiceInfo(CurAbon, CurSrv.GUID, Now, "", 0, Now, "", Date.MaxValue)


                    ' Both definition and handler must exist. Otherwise a real run removes the
                    ' entry and the function returns 0 at its end.
                    If IsNothing(CurSrv) = False And IsNothing(CurSrvAbon) = False Then

                        ' Service amounts are rounded the same way as tariff amounts before any
                        ' check.
                        If PaySize < 0 Then
                            PaySize = TrimDigit(PaySize, 2)
                        Else
                            PaySize = Math.Round(PaySize, 2, MidpointRounding.AwayFromZero)
                        End If

                        ' A failed balance check sets the handler's MinusOnPrevPay and zeroes the
                        ' amount. With NoAddNextFee, a real run jumps to the pay-count logic first
                        ' and keeps the amount. A passed check clears the flag, and a zero amount
                        ' skips straight to SkipSrvFee.
                        If CheckPrePostFeeOnService(CurAbon, CurSrv, CurSrvAbon, CurScheduledPay, OnlyReturnFeeSize, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, CurScheduledPay.FromEnter) = False Then
                            If OnlyReturnFeeSize = False Then
                                If NoAddNextFee = True Then GoTo CheckSrvPays
                                CurSrvAbon.MinusOnPrevPay = True
                            End If
                            PaySize = 0
                            GoTo SkipSrvFee
                        Else
                            If OnlyReturnFeeSize = False Then CurSrvAbon.MinusOnPrevPay = False

                            If PaySize = 0 Then GoTo SkipSrvFee
                        End If

CheckSrvPays:
                        ' During the service's benefit period, while CurPays is below
                        ' FeeAfterNpays, the amount is 0. It is still written, because CurDisc
                        ' then differs from NoDiscount.
                        If CurSrv.FeeAfterNpays > CurSrvAbon.CurPays Then

                            CurDisc = MoneyWriteDiscountInfo.BenefitTime

                            PaySize = 0

                        Else
                            'Оплата (%)
                            Dim PersCoef As Single = 0

                            ' Recalculate entries always apply the coefficient. Regular entries
                            ' apply it only when it is neither 0 nor 1 and then mark Part. So 0.5
                            ' turns -100 into -50, while 0 leaves -100.
                            If CurScheduledPay.UsePersonalPaymentK = True Then
                                PersCoef = CurScheduledPay.PersonalPaymentK
                            Else
                                PersCoef = CheckServicePartFee(CurAbon, CurSrv, CurScheduledPay, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, CurSrvAbon)
                            End If

                            If PersCoef < 0 Then PersCoef = 0

                            If CurScheduledPay.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.Recalculate Or CurScheduledPay.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.RecalculatePort Then
                                PaySize *= PersCoef
                            Else
                                If PersCoef <> 0 And PersCoef <> 1 Then
                                    PaySize *= PersCoef
                                    If OnlyReturnFeeSize = False Then CurScheduledPay.Part = True
                                End If
                            End If

                        End If


SkipSrvFee:

                        ' An entry dated before the fixed cutoff year is moved to today (real runs
                        ' only) and charges nothing.
                        If CurScheduledPay.PayDate.Year < 2015 Then
                            If OnlyReturnFeeSize = False Then CurScheduledPay.PayDate = Today
                            PaySize = 0
                        End If

                        Dim TempNewMultiplier As String = ""
                        ' A stock multiplier of at least 0.00001 scales the amount and adds a
                        ' label such as " (x0.5)" to the money comment when it is not 1. Smaller
                        ' values leave the amount unscaled.
                        Dim NewMultiplier As Single = TrimDigit(CurSrvAbon.StockMultiplier, 5)

                        If NewMultiplier >= 0.00001 Then
                            PaySize *= NewMultiplier
                            PaySize = TrimDigit(PaySize, 2)
                            If NewMultiplier <> 1 Then TempNewMultiplier = " (x" & NewMultiplier & ")"
                        End If

                        ' A service preview returns here, after multiplier scaling and before any
                        ' pay-limit or balance change.
                        If OnlyReturnFeeSize = True Then Return PaySize

                        If IgnoreLogic = True Then

                            ' With IgnoreLogic and a pay limit, the last allowed payment (CurPays
                            ' at least limit minus 1) is handled here. A service with a multiplier
                            ' is made free and its personal fee is reset once to absolute 0. A
                            ' service without one is disabled.
                            If CurSrv.PaysLimit <> 0 Then

                                If CurSrvAbon.CurPays >= CurSrv.PaysLimit - 1 Then

                                    If Math.Round(CurSrvAbon.StockMultiplier, 5) >= 0.00001 Then

                                        PaySize = 0

                                        If CurSrvAbon.PersonalFee <> 0 OrElse CurSrvAbon.PersonalFeeAlgoritm <> CurServiceInfo.PersonalFeeAlgoritmType.Absolute Then

                                            CurSrvAbon.PersonalFee = 0
                                            CurSrvAbon.PersonalFeeAlgoritm = CurServiceInfo.PersonalFeeAlgoritmType.Absolute

                                            ' CurSubInfo and CurSubSubInfo fill actionsubid and
                                            ' actionsubsubid in the queued row. They default to 12
                                            ' and the service GUID and are replaced for one
                                            ' special service type.
                                            Dim CurSubInfo As Integer = 12
                                            Dim CurSubSubInfo As String = CurSrv.GUID

                                            If CurSrv.ServiceType >= 10 Then
                                                Select Case CurSrv.ServiceType
                                                    Case Settings.CustomServiceInfo.ServiceTypeInfo.Smotreshka
                                                        CurSubInfo = 3
                                                        CurSubSubInfo = 18
                                                End Select
                                            End If

                                            ' The zero-cash row is queued through AddToSQLStack.
                                            ' The balance is written with a dot decimal separator
                                            ' whatever the culture.
                                            AddToSQLStack("INSERT INTO `moneys` (`user_name`,`moneytime`,`cash`,`cash_name`,`value1`,`actball`,`client_login`,`actionid`,`actionsubid`,`corrected`,`basevalue`,`actionsubsubid`,`moneytype`) VALUES ('" & EscapeString(CurAbon.Autorize.MoneyAccountOrShortGUID) & "','" & DateToUNIXtime2(Now) & "', '" & 0 & "','" & EscapeString(MyParams.CurrencyName) & "','" & EscapeString(String.Format(Strings(1768), CurSrv.Name)) & "','" & Math.Round(CDec(CurAbon.Billing.Money), 2, MidpointRounding.AwayFromZero).ToString.Replace(",", ".") & "','" & EscapeString(CurAbon.Autorize.ShortGUID) & "'," & CurSubInfo & ",'" & CurSubSubInfo & "', 0, '" & 0 & "', '0', 0);", True, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
                                        End If

                                    Else
                                        'отключаем бесплатную
                                        ProcessServiceDisable(CurSrv, CurAbon, False, True, InitiatorType.Auto, 0, True, False, False, False)

                                        CurAbon.Billing.NeedToUpdateRecomendations = True
                                    End If
                                End If
                            End If

                        End If

                        ' The write runs for a nonzero amount or a benefit-period record.
                        If PaySize <> 0 Or CurDisc <> MoneyWriteDiscountInfo.NoDiscount Then

                            'проверяем денюжку
                            If OnlyBlockIfNoMoney = True Then

                                If CDec(CurAbon.Billing.Money) + CDec(PaySize) + CDec(CurAbon.Billing.MyCredit) > 0 Then
                                    'all ок

                                Else

                                    If CDec(CurAbon.Billing.Money) + CDec(PaySize) + CDec(CurAbon.Billing.MyCredit) <= 0 Then

                                        If CurSrv.DisableIfNoMoney = True AndAlso PaySize < 0 Then
                                            ProcessServiceDisable(CurSrv, CurAbon, False, True, InitiatorType.Auto, 0, True, False, False, False)
                                            If CurSrv.PayTime = Settings.PayTimeInfo.PreFee Then
                                                If OnlyReturnFeeSize = False Then CurAbon.Billing.NeedToUpdateRecomendations = True
                                                Return 0
                                            End If
                                        End If
                                    End If

                                    CurSrvAbon.BlockedWithNoMoney = True

                                    If OnlyReturnFeeSize = False Then CurAbon.Billing.NeedToUpdateRecomendations = True

                                    Return 0
                                End If

                            Else

                                'не учитываем сервис, если денег нет - отключаем и все
                                If CDec(CurAbon.Billing.Money) + CDec(PaySize) + CDec(CurAbon.Billing.MyCredit) <= 0 Then
                                    If CurSrv.DisableIfNoMoney = True AndAlso PaySize < 0 Then
                                        ProcessServiceDisable(CurSrv, CurAbon, False, True, InitiatorType.Auto, 0, True, False, False, False)
                                        If CurSrv.PayTime = Settings.PayTimeInfo.PreFee Then
                                            If OnlyReturnFeeSize = False Then CurAbon.Billing.NeedToUpdateRecomendations = True
                                            Return 0
                                        End If
                                    End If
                                End If

                            End If

                            ' A one-time service with a multiplier charges only while CurPays is
                            ' still 0.
                            If CurSrv.PayAfterDay2 = Settings.CustomServiceInfo.ServicePaymentType.OneTime Then
                                If Math.Round(CurSrvAbon.StockMultiplier, 5) >= 0.00001 Then
                                    If CurSrvAbon.CurPays > 0 Then
                                        PaySize = 0
                                    End If
                                End If
                            End If


                            ' The service write follows the tariff pattern: the call with True
                            ' supplies the comment before the balance moves, and the call with
                            ' False runs after the counters are updated.
                            WaitNewCash(CurAbon)

                            SendMoneyOfDay(CurAbon)

                            CurAbon.Billing.NoSendSMSAfterChangeBallance = True

                            CurAbon.Billing.LastChangeMoneyComment = WriteServiceMoneyAction(CurSrv.PayAfterDay2, CurDisc, CurAbon, CurSrv, PaySize, CurScheduledPay, AddSeconds, True, TempNewMultiplier)

                            CurAbon.Billing.Money = CSng(Math.Round(CDec(CurAbon.Billing.Money) + CDec(PaySize), 2, MidpointRounding.AwayFromZero))

                            CurAbon.Billing.NoSendSMSAfterChangeBallance = False

                            CurAbon.Billing.SpentMoney += Math.Round(CDec(PaySize), 2, MidpointRounding.AwayFromZero)

                            CurAbon.DayTrafLimits.CurDayMoney += Math.Round(CDec(PaySize), 2, MidpointRounding.AwayFromZero)

                            WriteServiceMoneyAction(CurSrv.PayAfterDay2, CurDisc, CurAbon, CurSrv, PaySize, CurScheduledPay, AddSeconds, False, TempNewMultiplier)

                        End If


                        'обновляем информацию
                        CurSrvAbon.LastFeeDate = CurScheduledPay.PayDate

                        ' Postpaid services count a payment only when the entry is not from enter;
                        ' prepaid services always count it.
                        If CurScheduledPay.FromEnter = False AndAlso CurSrv.PayTime = Settings.PayTimeInfo.PostFee Then
                            CurSrvAbon.CurPays += 1
                        ElseIf CurSrv.PayTime = Settings.PayTimeInfo.PreFee Then
                            CurSrvAbon.CurPays += 1
                        End If


                        ' After the count goes past PaysLimit, a service with a multiplier only
                        ' has its returned amount zeroed, because the balance was already written.
                        ' One without a multiplier is disabled.
                        If IgnoreLogic = True Then

                            If CurSrv.PaysLimit <> 0 Then

                                If CurSrvAbon.CurPays > CurSrv.PaysLimit Then


                                    If Math.Round(CurSrvAbon.StockMultiplier, 5) >= 0.00001 Then
                                        PaySize = 0
                                    Else
                                        ProcessServiceDisable(CurSrv, CurAbon, False, True, InitiatorType.Auto, 0, True, False, False, False)
                                    End If
                                End If
                            End If

                        End If


                        ' Recurring services queue their next charge unless NoAddNextFee is set or
                        ' the entry is Locked.
                        If NoAddNextFee = False AndAlso CurScheduledPay.Locked = False AndAlso CurSrv.PayAfterDay2 <> Settings.CustomServiceInfo.ServicePaymentType.OneTime Then

                            AddNextServiceSubscrFee(CurAbon, CurSrv, True, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, Nothing)

                        ElseIf CurSrv.PayAfterDay2 = Settings.CustomServiceInfo.ServicePaymentType.OneTime Then

                            ' One-time services never reschedule. After the first payment a
                            ' service with a multiplier returns 0 and one without is disabled. An
                            ' unpaid one returns 0.
                            If CurSrvAbon.CurPays >= 1 Then
                                If Math.Round(CurSrvAbon.StockMultiplier, 5) >= 0.00001 Then
                                    PaySize = 0
                                Else
                                    ProcessServiceDisable(CurSrv, CurAbon, False, True, InitiatorType.Auto, 0, False, False, False, False)
                                End If
                            Else
                                PaySize = 0
                            End If

                        End If

                        ' Entries processed through a temporary handler are removed so they are
                        ' not applied again.
                        If IsNewService = True Then CurAbon.Billing.ScheduledPaying.Remove(CurScheduledPay)


                        If OnlyReturnFeeSize = False Then
                            CurAbon.Billing.NeedToUpdateRecomendations = True
                        End If

                        Return PaySize

                    End If

                    If OnlyReturnFeeSize = False Then CurAbon.Billing.ScheduledPaying.Remove(CurScheduledPay)


                Case User.BillingInfo.ScheduledPayingServiceInitializer.PromisedPayment

                    ' The promised-payment end is handled only on a real run. It closes the
                    ' promise, clears the delayed-payment fields, applies the amount and writes
                    ' the record. A preview just returns the amount.
                    If OnlyReturnFeeSize = False Then

                        WaitNewCash(CurAbon)

                        ' StopPromisePay runs before the delayed-payment fields are cleared, so it
                        ' still sees their old values.
                        StopPromisePay(CurAbon, False, False, 0, InitiatorType.Auto, True)

                        CurAbon.Billing.DelayedPayPrevSize = 0

                        CurAbon.Billing.DelayedFeeGUID = 0
                        CurAbon.Billing.DelayedPayPrevStart = Nothing
                        CurAbon.Billing.DelayedPayStartIn = Nothing

                        SendMoneyOfDay(CurAbon)
                        ' The comment is produced before the balance changes, and
                        ' WritePromisedPaymentSQL runs after it, matching the order used for
                        ' tariff and service writes.
                        CurAbon.Billing.LastChangeMoneyComment = GetPromisedPaymentSQL(CurAbon, CurScheduledPay, False)
                        CurAbon.Billing.Money = CSng(Math.Round(CDec(CurAbon.Billing.Money) + CDec(PaySize), 2, MidpointRounding.AwayFromZero))
                        WritePromisedPaymentSQL(CurAbon, CurScheduledPay)

                        CurAbon.Billing.NeedToUpdateRecomendations = True

                        Dim CurText As String = ""

                        ' Users set up for Telegram messages get the second text variant; everyone
                        ' else gets the standard SMS text in their web language.
                        If MyParams.UseTelegramMessages = True AndAlso CurAbon.Billing.TelegramUserID > -1 AndAlso CurAbon.Billing.TelegramGoodUser = True AndAlso CurAbon.Billing.SendToTelegram = True Then
                            CurText = MyParams.SMSInformer.DelayedFeeEndSMSText2(CurAbon.Billing.UserWEBlanguage)
                        Else
                            CurText = MyParams.SMSInformer.DelayedFeeEndSMSText(CurAbon.Billing.UserWEBlanguage)
                        End If

                        ' SMSFirstSend_ByMoney is set whether or not an SMS is queued.
                        CurAbon.Billing.SMSFirstSend_ByMoney = True
                        If CurAbon.Billing.UseSMS = True AndAlso MyParams.SMSInformer.UseDelayedFeeEndSMS = True Then
                            MyParams.SMS_Stack.Add(New Settings.SMS_SEND_INFO(0, CurText, CurAbon, 1, "", False, Now(), False, -1, MyParams.SMSOnlyToMessangers, False, False))
                        End If


                        ' Users with email enabled get an HTML template with the third text
                        ' variant.
                        If CurAbon.Billing.UseEmail = True Then

                            SendHTMLtemplate(CurAbon, MyParams.SMSInformer.DelayedFeeEndSMSText3(CurAbon.Billing.UserWEBlanguage))
                        End If

                    End If

                    Return PaySize

                ' The promised-payment fee is applied with the same wait, comment, balance update
                ' and SQL write sequence, only on real runs.
                Case User.BillingInfo.ScheduledPayingServiceInitializer.PromisedPaymentFee

                    If OnlyReturnFeeSize = False Then
                        WaitNewCash(CurAbon)
                        SendMoneyOfDay(CurAbon)
                        CurAbon.Billing.LastChangeMoneyComment = GertPromisedPaymentFeeSQLComment(CurAbon, CurScheduledPay, False)
                        CurAbon.Billing.Money = CSng(Math.Round(CDec(CurAbon.Billing.Money) + CDec(PaySize), 2, MidpointRounding.AwayFromZero))
                        WritePromisedPaymentFeeSQL(CurAbon, CurScheduledPay)
                        CurAbon.Billing.NeedToUpdateRecomendations = True
                    End If

                    Return PaySize

                ' Turbo fees follow the same sequence with their own comment and SQL writers.
                Case User.BillingInfo.ScheduledPayingServiceInitializer.TurboFee

                    If OnlyReturnFeeSize = False Then

                        WaitNewCash(CurAbon)

                        SendMoneyOfDay(CurAbon)
                        CurAbon.Billing.LastChangeMoneyComment = GetTurboSQLComment(CurAbon, CurScheduledPay, False)
                        CurAbon.Billing.Money = CSng(Math.Round(CDec(CurAbon.Billing.Money) + CDec(PaySize), 2, MidpointRounding.AwayFromZero))
                        WriteTurboFeeSQL(CurAbon, CurScheduledPay)

                        CurAbon.Billing.NeedToUpdateRecomendations = True
                    End If

                    Return PaySize

                ' On a real run without NoAddNextFee, a reservation first schedules the next
                ' tariff fee with the PortFee option. It then queues the next reservation entry at
                ' the PayDate of the second element returned.
                Case User.BillingInfo.ScheduledPayingServiceInitializer.Reservation

                    If OnlyReturnFeeSize = False Then

                        If NoAddNextFee = False Then

                            Dim ProcessFeeCheck = AddNextTariffSubscrFee(CurAbon, CurAbon.Billing.Tarif, CurScheduledPay.PayDate, {AddSubscrFeeOptionsInfo.PortFee}, False, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, False)

                            Dim CurReserving As Settings.ReservingInfo = FindIndexCore.FindReservationFromGUID(CurScheduledPay.DstGUID)
                            If IsNothing(CurReserving) = False Then
                                Dim ReserveSize As Single = CurReserving.PaySize

                                ' For tariffs divided by days, the reservation price is split per
                                ' day of the pay month: 310 in a 31-day month gives 10. It is then
                                ' trimmed and negated, so it is stored as a charge of -10.
                                If CurAbon.Billing.Tarif.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.DevideByDaysAtMonth Then
                                    ReserveSize = CurReserving.PaySize / Date.DaysInMonth(CurScheduledPay.PayDate.Year, CurScheduledPay.PayDate.Month)
                                End If

                                ReserveSize = -TrimDigit(ReserveSize, 2)

                                Dim NewScheduledInfo As New User.BillingInfo.ScheduledPayingInfo(ProcessFeeCheck(1).PayDate, ReserveSize, CurAbon, GetRandomString(7, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9), User.BillingInfo.ScheduledPayingServiceInitializer.Reservation, CurReserving.GUID, 0, User.BillingInfo.ScheduledPayingServiceAction.Reservation, False, False, CurAbon.Billing.PersonalFeeAlgoritm > 0, False, False)

                                CurAbon.Billing.ScheduledPaying.Add(NewScheduledInfo)
                            End If

                            ' WaitNewCash runs only when a follow-up entry was scheduled. The
                            ' balance update and SQL write below happen in both cases.
                            WaitNewCash(CurAbon)
                        End If

                        SendMoneyOfDay(CurAbon)
                        CurAbon.Billing.LastChangeMoneyComment = GetReservSQLComment(CurAbon, CurScheduledPay, False)
                        CurAbon.Billing.Money = CSng(Math.Round(CDec(CurAbon.Billing.Money) + CDec(PaySize), 2, MidpointRounding.AwayFromZero))
                        WriteReservFeeSQL(CurAbon, CurScheduledPay)

                        CurAbon.Billing.NeedToUpdateRecomendations = True

                    End If

                    ' Reservations, like the other non-tariff cases, return the entry's amount
                    ' unchanged, and a preview returns it without writing.
                    Return PaySize

            End Select


        Catch ex As Exception
            ' Logging is the only handling; the user's state may already be partly updated when
            ' the exception is raised.
            ErrorToLog(ex, "", False, False, False)
        End Try

        ' Reached after a logged exception, an unknown initializer, a tariff or service that could
        ' not be found, or a tariff preview with no tariff.
        Return 0
    End Function

End Class
End Namespace
