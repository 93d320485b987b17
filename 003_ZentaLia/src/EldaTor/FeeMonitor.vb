' Handles the billing side of attaching a custom service to a user, detaching it, resetting
' traffic counters and reading a user's scheduled payments. EnterServiceAction and
' LeaveServiceAction work out a fee from GetPersonalServiceFeeSize and wrap it in a
' ScheduledPayingInfo. That entry either goes straight to ProcessNewFee or is appended to
' Usr.Billing.ScheduledPaying for later. The day and month resets queue one SQL statement from
' NW.MakeTrafofdayString before zeroing the in-memory counters. ProcessFeeTrigger prunes old
' balance-day history and then fires the FeeProcessed trigger. GetRealNextFeeDate and
' GetTariffSubscrFee scan the schedule from its end for tariff-initiated system payments.
Namespace ZentaLia
Partial Class FeeMonitor
    ''' <summary>
    ''' Start date handed to GetNextServiceFeeDateFromDate in EnterServiceAction; a Date field left
    ''' unassigned holds Date.MinValue.
    ''' </summary>
    Friend PrevProcessFee As Date

    ''' <summary>
    ''' Picks one of three branches by PayAfterDay2: AtSelectedDay, FromCreationDate or WithFee;
    ''' Everymonth; or any other type. Each branch acts only when PayTime is PreFee or ForcedPay is
    ''' set, so a PostFee service entered without ForcedPay is not charged here. Exceptions are
    ''' logged and swallowed.
    ''' </summary>
    Public Sub EnterServiceAction(Usr As User, SVC As Settings.CustomServiceInfo, SVC_Handler As CurServiceInfo, DaysInLastMonthWithNegativeBallance2 As List(Of Date), DaysInLastMonthWithPositiveBallance2 As List(Of Date), Optional ForcedPay As Boolean = False, Optional OnlyBlockIfNoMoney As Boolean = False, Optional AddSecs As Integer = 0, Optional NoWaitCash As Boolean = False, Optional TIND As Settings.TarifInfo = Nothing)
        Try
            If SVC.PayAfterDay2 = Settings.CustomServiceInfo.ServicePaymentType.AtSelectedDay Or SVC.PayAfterDay2 = Settings.CustomServiceInfo.ServicePaymentType.FromCreationDate Or SVC.PayAfterDay2 = Settings.CustomServiceInfo.ServicePaymentType.WithFee Then
                If SVC.PayTime = Settings.PayTimeInfo.PreFee Or ForcedPay Then
                    Dim PayDaySumm As Single = GetPersonalServiceFeeSize(Usr, SVC, SVC_Handler, Date.MinValue)

                    ' The fee is negated so the entry is a debit, then rounded to cents away from
                    ' zero, so 12.345 becomes -12.35.
                    Dim PaySumm As Single = CSng(Math.Round(-PayDaySumm, 2, MidpointRounding.AwayFromZero))

                    Dim PayDate As Date = Date.Now
                    Dim CompareDate As Date = Date.Now

                    ' For WithFee the pay date follows the tariff cycle. The next tariff fee date
                    ' is taken from FeeDate's midnight shifted by FeeDivSecs, and stepping back
                    ' one period gives the start of the current cycle.
                    If SVC.PayAfterDay2 = Settings.CustomServiceInfo.ServicePaymentType.WithFee Then
                        Dim NextTFD As Date = GetNextTariffFeeDateFromDate(Usr, Usr.Billing.Tarif, Usr.Billing.FeeDate.Date.AddSeconds(Usr.Billing.FeeDivSecs(Nothing)), False)
                        Dim PrevTFD As Date = GetPrevTariffFeeDateFromDate(Usr, Usr.Billing.Tarif, NextTFD, False, False)
                        PayDate = PrevTFD.Date

                        ' TIND falls back to the user's own tariff; it is read on the next line
                        ' and passed on to GetNextServiceFeeDateFromDate.
                        If TIND Is Nothing Then TIND = Usr.Billing.Tarif

                        ' Comparing a Date with Nothing tests for Date.MinValue, meaning no
                        ' previous tariff fee date was found.
                        If PayDate = Nothing And (TIND.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.Everymonth Or TIND.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.FromCreationDate) Then CompareDate = Now
                    Else
                        ' For AtSelectedDay and FromCreationDate the period starts at the last
                        ' service fee date before now.
                        PayDate = GetPrevServiceFeeDateFromDate(Usr, SVC, Now, False)
                        CompareDate = PayDate
                    End If

                    ' The negative and positive day lists here come from Usr.Billing itself, not
                    ' from this method's list parameters.
                    Dim NextServiceFeeDate As Date = GetNextServiceFeeDateFromDate(Usr, SVC, PrevProcessFee, Usr.Billing.DaysInLastMonthWithNegativeBallance2, Usr.Billing.DaysInLastMonthWithPositiveBallance2, False, TIND)

                    ' Both ends are midnights, so TotalDays is a whole number and the Integer
                    ' conversion loses nothing.
                    Dim DaysToNext As Integer = (NextServiceFeeDate.Date - PayDate.Date).TotalDays
                    Dim Part As Single = 1
                    If SVC.PartFee Then
                        ' Prorates by the days left in the period. A 30-day period with 10 days
                        ' left gives 10/30 ≈ 0.333. A result above 1, or one of zero or below,
                        ' falls back to 1, a full charge.
                        Part = ((NextServiceFeeDate.Date - Now.Date).TotalDays) / DaysToNext
                        If Part > 1 Then Part = 1 Else If Part <= 0 Then Part = 1
                    End If

                    ' The personal-fee flag is read from the handler's PersonalFeeAlgoritm in this
                    ' branch, while the other two branches read Usr.Billing.PersonalFeeAlgoritm.
                    Dim SchPaying As New User.BillingInfo.ScheduledPayingInfo(Now, PaySumm, Usr, GetRandomString(7, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9), User.BillingInfo.ScheduledPayingServiceInitializer.Service, SVC.GUID, 0, User.BillingInfo.ScheduledPayingServiceAction.ProcessFee, False, False, SVC_Handler.PersonalFeeAlgoritm > 0, False, False)
                    SchPaying.FromEnter = True

                    ' The negative-day list is copied so that removing today below leaves the
                    ' user's stored history unchanged. The positive-day list is passed empty.
                    Dim LastDayInLastMonthWithNegativeBallance2 As New List(Of Date), LastDayInLastMonthWithPositiveBallance2 As New List(Of Date)
                    LastDayInLastMonthWithNegativeBallance2.AddRange(Usr.Billing.DaysInLastMonthWithNegativeBallance2)

                    ' While the user's status is on, today is dropped from the copy so it is not
                    ' treated as a negative-balance day for this charge.
                    If Usr.Billing.StatusON Then LastDayInLastMonthWithNegativeBallance2.Remove(Now.Date)

                    SchPaying.DoProcessCurDate = False

                    ' PaySumm stays the full fee; the proration factor travels to ProcessNewFee
                    ' through PersonalPaymentK.
                    SchPaying.UsePersonalPaymentK = True
                    SchPaying.PersonalPaymentK = Part

                    ' The caller's day lists are not used in this branch; the prepared copies are
                    ' passed instead, with a delay argument of 2 + AddSecs.
                    BG_Fee.ProcessNewFee(SchPaying, LastDayInLastMonthWithNegativeBallance2, LastDayInLastMonthWithPositiveBallance2, 2 + AddSecs, True, False, 0, False, OnlyBlockIfNoMoney, 0, NoWaitCash, False, False, False, False)
                End If
            ElseIf SVC.PayAfterDay2 = Settings.CustomServiceInfo.ServicePaymentType.Everymonth Then
                If SVC.PayTime = Settings.PayTimeInfo.PreFee Or ForcedPay Then
                    Dim PayDaySumm As Single = GetPersonalServiceFeeSize(Usr, SVC, SVC_Handler, Date.MinValue)

                    Dim PaySumm As Single = CSng(Math.Round(-PayDaySumm, 2, MidpointRounding.AwayFromZero))

                    Dim PayDate As Date = BG_Fee.GetPrevServiceFeeDateFromDate(Usr, SVC, Now, False)

                    ' Everymonth services get no proration: the full rounded fee is charged, and
                    ' the caller's day lists are passed through unchanged.
                    Dim SchPaying As New User.BillingInfo.ScheduledPayingInfo(Now, PaySumm, Usr, GetRandomString(7, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9), User.BillingInfo.ScheduledPayingServiceInitializer.Service, SVC.GUID, 0, User.BillingInfo.ScheduledPayingServiceAction.ProcessFee, False, False, Usr.Billing.PersonalFeeAlgoritm > 0, False, False)
                    SchPaying.FromEnter = True
                    SchPaying.DoProcessCurDate = False
                    ProcessNewFee(SchPaying, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, 2 + AddSecs, True, False, 0, False, OnlyBlockIfNoMoney, 0, NoWaitCash, False, False, False, False)
                End If
            Else
                If SVC.PayTime = Settings.PayTimeInfo.PreFee Or ForcedPay Then
                    Dim PayDaySumm As Single = GetPersonalServiceFeeSize(Usr, SVC, SVC_Handler, Date.MinValue)

                    Dim PaySumm As Single = CSng(Math.Round(-PayDaySumm, 2, MidpointRounding.AwayFromZero))

                    ' Any other payment type is handled the same way as Everymonth, with a full
                    ' charge and no proration.
                    Dim SchPaying As New User.BillingInfo.ScheduledPayingInfo(Now, PaySumm, Usr, GetRandomString(7, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9), User.BillingInfo.ScheduledPayingServiceInitializer.Service, SVC.GUID, 0, User.BillingInfo.ScheduledPayingServiceAction.ProcessFee, False, False, Usr.Billing.PersonalFeeAlgoritm > 0, False, False)
                    SchPaying.FromEnter = True
                    SchPaying.DoProcessCurDate = False
                    ProcessNewFee(SchPaying, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, 2 + AddSecs, True, False, 0, False, OnlyBlockIfNoMoney, 0, NoWaitCash, False, False, False, False)
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' PeriodicPay covers AtSelectedDay, Everymonth and FromCreationDate but not WithFee. A PreFee
    ''' or non-periodic service may get a credit for unused days. A periodic service that is not
    ''' PreFee gets a prorated charge queued at its next fee date. A non-periodic PostFee service is
    ''' charged for the days used.
    ''' </summary>
    Public Sub LeaveServiceAction(Usr As User, PrevSVC As Settings.CustomServiceInfo, SVC_Handler As CurServiceInfo, DaysInLastMonthWithNegativeBallance2 As List(Of Date), DaysInLastMonthWithPositiveBallance2 As List(Of Date), Optional NoWaitCash As Boolean = False, Optional FromManualDisable As Boolean = False)
        Try
            Dim PeriodicPay As Boolean = PrevSVC.PayAfterDay2 = Settings.CustomServiceInfo.ServicePaymentType.AtSelectedDay Or PrevSVC.PayAfterDay2 = Settings.CustomServiceInfo.ServicePaymentType.Everymonth Or PrevSVC.PayAfterDay2 = Settings.CustomServiceInfo.ServicePaymentType.FromCreationDate
            If PeriodicPay Or PrevSVC.PayTime <> Settings.PayTimeInfo.PostFee Then
                If PrevSVC.PayTime = Settings.PayTimeInfo.PreFee Or Not PeriodicPay Then
                    ' Credit is given only when auto-recalculation is on, no credit was already
                    ' made (MinusOnPrevPay), and more than FeeAfterNpays payments have been taken.
                    If PrevSVC.AutoRecalculate And Not SVC_Handler.MinusOnPrevPay And SVC_Handler.CurPays > PrevSVC.FeeAfterNpays Then
                        Dim NextFeeDate As Date = SVC_Handler.LastFeeDate
                        ' For WithFee the reference point is the start of the current tariff cycle
                        ' rather than the handler's LastFeeDate.
                        If PrevSVC.PayAfterDay2 = Settings.CustomServiceInfo.ServicePaymentType.WithFee Then
                            Dim NextTFD As Date = GetNextTariffFeeDateFromDate(Usr, Usr.Billing.Tarif, Usr.Billing.FeeDate.Date.AddSeconds(Usr.Billing.FeeDivSecs(Nothing)), False)
                            Dim PrevTFD As Date = GetPrevTariffFeeDateFromDate(Usr, Usr.Billing.Tarif, NextTFD, False, False)
                            NextFeeDate = PrevTFD
                        End If

                        Dim NextSVCFeeDateTime As Date = GetNextServiceFeeDateFromDate(Usr, PrevSVC, SVC_Handler.LastFeeDate, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, False, Nothing)
                        Dim AddDays As Integer = 0

                        ProcessCurDate(Usr)
                        Dim CurBillDate As Date = GetCurBillDate(Usr)

                        ' If the next service fee date already lies before the current billing
                        ' date, no unused days remain and nothing is credited.
                        If (NextSVCFeeDateTime - CurBillDate).TotalDays < 0 Then Exit Sub

                        ' The one-minute shift moves the reference just past NextFeeDate before
                        ' the previous fee date is looked up.
                        Dim PrevSVCFeeDateTime As Date = GetPrevServiceFeeDateFromDate(Usr, PrevSVC, NextFeeDate.AddMinutes(1), False)
                        Dim DaysInFeeDiap As Integer = (NextSVCFeeDateTime - PrevSVCFeeDateTime).TotalDays
                        ' Despite its name, DaysInUsed holds the whole days left until the next
                        ' fee, floored, so 9.7 days gives 9. A negative value exits without any
                        ' credit.
                        Dim DaysInUsed As Integer = Math.Floor((NextSVCFeeDateTime - Now).TotalDays)
                        If DaysInUsed < 0 Then Exit Sub

                        ' Leaving on the first day of a period of more than one day would credit
                        ' the whole period. Subtracting one day keeps a day charged, so 30 of 30
                        ' days left becomes 29.
                        If DaysInFeeDiap > 1 And DaysInUsed = DaysInFeeDiap Then DaysInUsed -= 1

                        ' Integer / Integer gives a Double here, and the cap keeps the credit at
                        ' most one full fee. With a fee of 300 and 29/30, NewPaySumm is 290.
                        Dim UsedK As Single = (DaysInUsed) / DaysInFeeDiap
                        If UsedK > 1 Then UsedK = 1

                        Dim PayDaySumm As Single = GetPersonalServiceFeeSize(Usr, PrevSVC, SVC_Handler, Date.MinValue)

                        Dim NewPaySumm As Single = TrimDigit(PayDaySumm * UsedK, 2)

                        WaitNewCash(Usr)

                        ' The credit is positive, not negated. It carries the Recalculate action
                        ' and the handler's DstGUID, with PrevGUID recording the service being
                        ' left.
                        Dim SchPaying As New User.BillingInfo.ScheduledPayingInfo(Now, NewPaySumm, Usr, GetRandomString(7, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9), User.BillingInfo.ScheduledPayingServiceInitializer.Service, SVC_Handler.DstGUID, 0, User.BillingInfo.ScheduledPayingServiceAction.Recalculate, False, False, SVC_Handler.PersonalFeeAlgoritm > 0, False, False)
                        SchPaying.PrevGUID = PrevSVC.GUID
                        SchPaying.FixedSumm = True
                        SVC_Handler.MinusOnPrevPay = True


                        ProcessNewFee(SchPaying, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, 1, True, True, 0, False, False, 0, NoWaitCash, False, False, False, False)
                    End If
                    ' MinusOnPrevPay is set even when the credit conditions failed, so later calls
                    ' on this handler skip the credit.
                    SVC_Handler.MinusOnPrevPay = True
                Else
                    ' A periodic service that is not PreFee is billed for the days used so far,
                    ' with the entry dated at the next fee date.
                    Dim PayDate As Date = GetPrevServiceFeeDateFromDate(Usr, PrevSVC, Now, False)
                    Dim NextFeeDateTime As Date = GetNextServiceFeeDateFromDate(Usr, PrevSVC, SVC_Handler.LastFeeDate, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, False, Nothing)

                    Dim PayDaySumm As Single = GetPersonalServiceFeeSize(Usr, PrevSVC, SVC_Handler, Date.MinValue)
                    Dim SchPaying As New User.BillingInfo.ScheduledPayingInfo(NextFeeDateTime, 0, Usr, GetRandomString(7, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9), User.BillingInfo.ScheduledPayingServiceInitializer.Service, PrevSVC.GUID, 0, User.BillingInfo.ScheduledPayingServiceAction.ProcessFee, False, False, SVC_Handler.PersonalFeeAlgoritm > 0, True, False)

                    SchPaying.Changed = True

                    Dim Part As Single = 1
                    Dim DayInPause As Integer = 0

                    Dim DaysInFeeDiap As Integer = (NextFeeDateTime - PayDate).TotalDays
                    Dim DaysInUsed As Integer

                    ' Counting starts at the later of the period start and the service start date.
                    If (SVC_Handler.StartDate - PayDate).TotalDays > 0 Then PayDate = SVC_Handler.StartDate

                    Dim i As Date = PayDate
                    Dim LastDate As Date = Now.Date.AddDays(1)
                    ' Counts each day strictly after StartDate, through midnight tomorrow, that is
                    ' not listed as a negative-balance day. Example: start 10:00 on day D with now
                    ' on D+3 visits D+1, D+2 and D+3 at 10:00, giving 3. DaysInUsed is then 4,
                    ' Part is 4/30 for a 30-day period, and a fee of 300 becomes -40.00.
                    Do While (LastDate - i).TotalDays >= 0
                        If (i - SVC_Handler.StartDate).TotalMinutes > 0 Then
                            If Usr.Billing.DaysInLastMonthWithNegativeBallance2.IndexOf(i.Date) < 0 Then DayInPause += 1
                        End If
                        i = i.AddDays(1)
                    Loop

                    DaysInUsed = DayInPause + 1

                    Part = DaysInUsed / DaysInFeeDiap
                    ' Part is capped at 1, and the entry is flagged as partial when it is below 1.
                    If Part > 1 Then Part = 1 Else If Part < 1 Then SchPaying.Part = True

                    SchPaying.PaySize = Math.Round(-PayDaySumm * Part, 2, MidpointRounding.AwayFromZero)
                    SchPaying.PlannedPaySize = SchPaying.PaySize

                    ' The entry is appended to the schedule for later processing instead of going
                    ' to ProcessNewFee now.
                    Usr.Billing.ScheduledPaying.Add(SchPaying)
                End If
            Else
                If PrevSVC.PayTime = Settings.PayTimeInfo.PostFee Then
                    Dim PayDaySumm As Single = GetPersonalServiceFeeSize(Usr, PrevSVC, SVC_Handler, Date.MinValue)

                    Dim PaySumm As Single = CSng(Math.Round(-PayDaySumm, 2, MidpointRounding.AwayFromZero))
                    WaitNewCash(Usr)
                    Dim PayDate As Date = Now

                    ' locked is not declared in this method. It is reset here and set when the
                    ' charge must wait for a fixed future date.
                    locked = False

                    ' WithFee charges at the tariff's next scheduled fee date and OneTime at the
                    ' service's ShutdownTime; both are queued. Other types are charged now.
                    If PrevSVC.PayAfterDay2 = Settings.CustomServiceInfo.ServicePaymentType.WithFee Then
                        PayDate = GetRealNextFeeDate(Usr)
                        locked = True
                    ElseIf PrevSVC.PayAfterDay2 = Settings.CustomServiceInfo.ServicePaymentType.OneTime Then
                        PayDate = PrevSVC.ShutdownTime
                        locked = True
                    End If

                    Dim PrevSVCFeeDateTime As Date = GetPrevServiceFeeDateFromDate(Usr, PrevSVC, Now, False)
                    Dim Part As Single = 1
                    Dim DayInPause As Integer = 0

                    ' The period length runs from the previous service fee date to PayDate and is
                    ' measured before that start is clipped to the service start date.
                    Dim DaysInFeeDiap As Integer = (PayDate - PrevSVCFeeDateTime).TotalDays
                    Dim DaysInUsed As Integer

                    If (SVC_Handler.StartDate - PrevSVCFeeDateTime).TotalDays > 0 Then PrevSVCFeeDateTime = SVC_Handler.StartDate

                    ' Same day count as the non-PreFee branch above: days after StartDate through
                    ' tomorrow that are not in the negative-balance list, plus one.
                    Dim i As Date = PrevSVCFeeDateTime
                    Dim LastDate As Date = Now.Date.AddDays(1)
                    Do While (LastDate - i).TotalDays >= 0
                        If (i - SVC_Handler.StartDate).TotalMinutes > 0 Then
                            If Usr.Billing.DaysInLastMonthWithNegativeBallance2.IndexOf(i.Date) < 0 Then DayInPause += 1
                        End If
                        i = i.AddDays(1)
                    Loop

                    DaysInUsed = DayInPause + 1

                    Part = DaysInUsed / DaysInFeeDiap
                    If Part > 1 Then Part = 1
                    ' The full-fee PaySumm is replaced by the prorated, negated amount rounded to
                    ' cents.
                    PaySumm = Math.Round(-PayDaySumm * Part, 2, MidpointRounding.AwayFromZero)

                    Dim SchPaying As New User.BillingInfo.ScheduledPayingInfo(PayDate, PaySumm, Usr, GetRandomString(7, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9), User.BillingInfo.ScheduledPayingServiceInitializer.Service, PrevSVC.GUID, 0, User.BillingInfo.ScheduledPayingServiceAction.ProcessFee, False, False, SVC_Handler.PersonalFeeAlgoritm > 0, locked, FromManualDisable)
                    SchPaying.Changed = True

                    If Part < 1 Then SchPaying.Part = True

                    ' An unlocked charge is processed immediately with a delay argument of 1; a
                    ' locked one waits in the schedule until its date.
                    If Not locked Then
                        ProcessNewFee(SchPaying, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, 1, True, True, 0, False, False, 0, NoWaitCash, False, False, False, False)
                    Else
                        Usr.Billing.ScheduledPaying.Add(SchPaying)
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' The day's traffic statement is queued first, and only the first string produced is sent. A
    ''' failure there is logged but does not stop the reset.
    ''' </summary>
    Friend Sub ResetDayTraffic(Usr As User)
        Try
            Try
                Dim D As New List(Of String), SrvDB As New List(Of Object), UsrDB As New List(Of User)
                NW.MakeTrafofdayString(Usr, SrvDB, UsrDB, D)
                If D.Count > 0 Then
                    AddToSQLStack(D(0), False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
                End If
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try

            ' The bonus counters are cleared inside the loop, so a user with no IP_MAC entries
            ' keeps them.
            For i = Usr.Autorize.IP_MAC.Count - 1 To 0 Step -1
                Usr.Autorize.IP_MAC(i).CurDayTraffic = 0
                Usr.Autorize.IP_MAC(i).CurDayTrafficOut = 0
                Usr.DayTrafLimits.BonusDayTrafRx = 0
                Usr.DayTrafLimits.BonusDayTrafTx = 0
            Next

            ' The new traffic day starts at today's midnight plus the FeeDivSecs offset, so 3600
            ' gives 01:00.
            Usr.DayTrafLimits.CurDayStart = Now.Date.AddSeconds(Usr.Billing.FeeDivSecs(Nothing))
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors ResetDayTraffic for the month counters; the new month start is taken from the caller
    ''' rather than computed.
    ''' </summary>
    Friend Sub ResetMonthTraffic(Usr As User, MonthStartDate As Date)
        Try
            Try
                Dim D As New List(Of String), SrvDB As New List(Of Object), UsrDB As New List(Of User)
                NW.MakeTrafofdayString(Usr, SrvDB, UsrDB, D)
                If D.Count > 0 Then
                    AddToSQLStack(D(0), False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
                End If
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try

            For i = Usr.Autorize.IP_MAC.Count - 1 To 0 Step -1
                Usr.Autorize.IP_MAC(i).CurMonthTraffic = 0
                Usr.Autorize.IP_MAC(i).CurMonthTrafficOut = 0
                Usr.MonthTrafLimits.BonusMonthTrafRx = 0
                Usr.MonthTrafLimits.BonusMonthTrafTx = 0
            Next
            Usr.MonthTrafLimits.CurMonthStart = MonthStartDate
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    Friend Sub ProcessFeeTrigger(Usr As User)
        Try
            Try
                ' Walks backwards so that RemoveAt does not shift entries not yet visited. Dates
                ' more than MAX_STAT_DAYS days before now are dropped from both lists.
                For i = Usr.Billing.DaysInLastMonthWithPositiveBallance2.Count - 1 To 0 Step -1
                    If (Now - Usr.Billing.DaysInLastMonthWithPositiveBallance2(i)).TotalDays > MAX_STAT_DAYS Then
                        Usr.Billing.DaysInLastMonthWithPositiveBallance2.RemoveAt(i)
                    End If
                Next
                For i = Usr.Billing.DaysInLastMonthWithNegativeBallance2.Count - 1 To 0 Step -1
                    If (Now - Usr.Billing.DaysInLastMonthWithNegativeBallance2(i)).TotalDays > MAX_STAT_DAYS Then
                        Usr.Billing.DaysInLastMonthWithNegativeBallance2.RemoveAt(i)
                    End If
                Next
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
            ' The outer block keeps the trigger firing even when pruning threw.
            StartTrigger(Usr, TriggerTypeInfo.FeeProcessed, "", False)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the pay date of the tariff ProcessFee system payment with the highest index in the
    ''' schedule, and Now when there is none or an error occurs.
    ''' </summary>
    Public Function GetRealNextFeeDate(Usr As User) As Date
        Try
            For i = Usr.Billing.ScheduledPaying.Count - 1 To 0 Step -1

                Dim SchPaying As User.BillingInfo.ScheduledPayingInfo = Usr.Billing.ScheduledPaying(i)
                If Not IsNothing(SchPaying) Then
                    If SchPaying.IsSystemPayment Then
                        If SchPaying.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.ProcessFee Then
                            If SchPaying.SystemPayInitializer = User.BillingInfo.ScheduledPayingServiceInitializer.Tariff Then
                                Return SchPaying.PayDate
                            End If
                        End If
                    End If
                End If

            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return Now
    End Function

    ''' <summary>
    ''' Returns a two-element array: index 1 holds a tariff ProcessFee payment and index 0 a tariff
    ''' PortPay payment. Because the scan runs backwards and overwrites, the lowest-index match of
    ''' each kind wins. On error both slots are Nothing.
    ''' </summary>
    Friend Function GetTariffSubscrFee(Usr As User)
        Try
            Dim TID(1) As User.BillingInfo.ScheduledPayingInfo
            For i = Usr.Billing.ScheduledPaying.Count - 1 To 0 Step -1
                Dim SchPaying As User.BillingInfo.ScheduledPayingInfo = Usr.Billing.ScheduledPaying(i)
                If Not IsNothing(SchPaying) Then
                    If SchPaying.IsSystemPayment And SchPaying.SystemPayInitializer = User.BillingInfo.ScheduledPayingServiceInitializer.Tariff Then
                        If SchPaying.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.ProcessFee Then
                            TID(1) = SchPaying
                        ElseIf SchPaying.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.PortPay Then
                            TID(0) = SchPaying
                        End If
                    End If
                End If
            Next
            Return TID
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return New Object(1) {}
    End Function

End Class
End Namespace
