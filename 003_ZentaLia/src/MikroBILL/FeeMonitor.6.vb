Imports Renci

Namespace ZentaLia
Partial Class FeeMonitor


    Friend Function CheckServicePartFee(Usr As User, MyService As CustomServiceInfo, CurScheduledPay As User.BillingInfo.ScheduledPayingInfo, DaysInLastMonthWithNegativeBallance2 As List(Of Date), DaysInLastMonthWithPositiveBallance2 As List(Of Date), SVC_Handler As CurServiceInfo) As Single
        Try
            'Проверки если в этот же месяц была сторнированая абонплата
            If CurScheduledPay.FixedSumm Then Return 1
            ' By VB precedence this reads as: a post-paid part fee, or any recalculation, or a
            ' pre-paid part fee entered with FromEnter. Every other case falls through to the full
            ' fee of 1.
            If (MyService.PartFee And MyService.PayTime = PayTimeInfo.PostFee) Or CurScheduledPay.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.Recalculate Or (CurScheduledPay.FromEnter And MyService.PartFee And MyService.PayTime = PayTimeInfo.PreFee) Then
                ' And binds tighter than Or here, so the tariff type test applies only to WithFee
                ' services. AtSelectedDay and Everymonth services pass whatever the tariff is.
                If (MyService.PayAfterDay2 = CustomServiceInfo.ServicePaymentType.AtSelectedDay Or MyService.PayAfterDay2 = CustomServiceInfo.ServicePaymentType.Everymonth Or MyService.PayAfterDay2 = CustomServiceInfo.ServicePaymentType.WithFee _
                   And (Usr.Billing.Tarif.DayOrMonthCost = TarifInfo.TariffPaymentType.AtSelectedDay Or Usr.Billing.Tarif.DayOrMonthCost = TarifInfo.TariffPaymentType.Everymonth)) Then
                    Dim CalcDate As Date = SVC_Handler.StartDate
                    ' FromCreate is true for AtSelectedDay and DevideByDaysAtMonth tariffs. The
                    ' service start date is passed as the edge, and negative days on or before it
                    ' are not counted.
                    Dim DaysWithNegativeAccount = GetDaysWithNegativeBallanceOnService(Usr, MyService, CurScheduledPay.PayDate, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, Usr.Billing.Tarif.DayOrMonthCost = TarifInfo.TariffPaymentType.AtSelectedDay Or Usr.Billing.Tarif.DayOrMonthCost = TarifInfo.TariffPaymentType.DevideByDaysAtMonth, CalcDate)

                    Dim DateDiff = 0
                    If CurScheduledPay.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.Recalculate Then
                        ' Example: a 31-day previous month with 30 or 32 negative days resets the
                        ' count to 0, and the full fee of 1 is returned.
                        DateDiff = Date.DaysInMonth(CurScheduledPay.PayDate.AddMonths(-1).Year, CurScheduledPay.PayDate.AddMonths(-1).Month)
                        'Если разница в один день то считаем все дни единицей
                        If Math.Abs(DateDiff - DaysWithNegativeAccount) = 1 Then DaysWithNegativeAccount = 0
                    Else
                        ' Pre-paid fees are prorated over the month containing PayDate, and
                        ' post-paid ones over the month before it.
                        If MyService.PayTime = PayTimeInfo.PreFee Then
                            DateDiff = Date.DaysInMonth(CurScheduledPay.PayDate.Year, CurScheduledPay.PayDate.Month)
                        Else
                            DateDiff = Date.DaysInMonth(CurScheduledPay.PayDate.AddMonths(-1).Year, CurScheduledPay.PayDate.AddMonths(-1).Month)
                        End If

                    End If
                    ' VB "/" divides in floating point, so 6 negative days in a 30-day month give
                    ' 1 - 6/30 = 0.8. DateDiff is at least 28 here.
                    Return 1 - (DaysWithNegativeAccount / DateDiff)
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        ' Any exception, or a case not matched above, yields the full fee of 1.
        Return 1
    End Function

    Friend Function GetDaysWithNegativeBallanceOnService(Usr As User, Service As CustomServiceInfo, LastFeeDate As Date, DaysInLastMonthWithNegativeBallance2 As List(Of Date), DaysInLastMonthWithPositiveBallance2 As List(Of Date), Optional FromCreate As Boolean = False, Optional EdgeDate As Date = Nothing) As Integer
        Try
            Dim NegativeDays As Integer = 0
            ' Truncating before the previous-date lookup makes that lookup see midnight rather
            ' than the time of day.
            LastFeeDate = LastFeeDate.Date
            Dim PrevFeeDate As Date = GetPrevServiceFeeDateFromDate(Usr, Service, LastFeeDate)
            ' Passing ForceNextDate as True makes a WithFee service take the tariff's next date
            ' directly instead of simulating fees.
            Dim NextFeeDate As Date = GetNextServiceFeeDateFromDate(Usr, Service, PrevFeeDate, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, True, Nothing).Date
            PrevFeeDate = PrevFeeDate.Date
            Dim MinusDate As Date = PrevFeeDate.Date
            For i = DaysInLastMonthWithNegativeBallance2.Count - 1 To 0 Step -1
                ' Both halves of the Or require the date to be on or after PrevFeeDate, so
                ' FromCreate does not change which dates count. The window runs from PrevFeeDate
                ' to NextFeeDate with both ends included.
                If ((DaysInLastMonthWithNegativeBallance2(i) - PrevFeeDate).TotalDays >= 0 And Not FromCreate Or (DaysInLastMonthWithNegativeBallance2(i) - PrevFeeDate).TotalDays >= 0 And FromCreate) And (NextFeeDate - DaysInLastMonthWithNegativeBallance2(i)).TotalDays >= 0 Then
                    If (DaysInLastMonthWithNegativeBallance2(i) - MinusDate).TotalSeconds >= 1 Then MinusDate = DaysInLastMonthWithNegativeBallance2(i)
                    ' Only negative days strictly after EdgeDate are counted. The default EdgeDate
                    ' is Date.MinValue, so without one every day in the window qualifies. A day
                    ' that also appears in the positive list is skipped, matched by exact Date
                    ' value.
                    If (DaysInLastMonthWithNegativeBallance2(i) - EdgeDate).TotalSeconds > 0 Then
                        If DaysInLastMonthWithPositiveBallance2.IndexOf(DaysInLastMonthWithNegativeBallance2(i)) < 0 Then
                            NegativeDays += 1
                        End If
                    End If
                End If
            Next
            If Service.PayAfterDay2 = CustomServiceInfo.ServicePaymentType.AtSelectedDay Or Service.PayAfterDay2 = CustomServiceInfo.ServicePaymentType.Everymonth Or Service.PayAfterDay2 = CustomServiceInfo.ServicePaymentType.FromCreationDate Or Service.PayAfterDay2 = CustomServiceInfo.ServicePaymentType.WithFee Then
                If (EdgeDate - PrevFeeDate).TotalSeconds >= 1 Then
                    ' This is the number of days from the period start to EdgeDate, and Math.Round
                    ' rounds a half to even. Example: for a period of Mar 1 to Apr 1 (31 days) and
                    ' an EdgeDate of Mar 11, the result is 31 - 21 = 10. With 4 counted negative
                    ' days, the count then becomes 10.
                    Dim SStop As Integer = Math.Round((NextFeeDate - PrevFeeDate).TotalDays - (NextFeeDate - EdgeDate).TotalDays)
                    ' A stop that covers the whole period is cut by one day, so it never equals
                    ' the period length.
                    If SStop = (NextFeeDate - PrevFeeDate).TotalDays Then SStop -= 1
                    If SStop <> 0 And SStop > NegativeDays Then NegativeDays = SStop
                End If
            End If
            Return NegativeDays
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' The result is False as soon as any positive day lies in [previous tariff fee, NextFeeDate).
    ''' Only if none does can a negative day in that window give True. An empty positive list gives
    ''' True, and an exception gives False.
    ''' </summary>
    Friend Function GetMinusOnPrevPay(Usr As User, NextFeeDate As Date) As Boolean
        Try
            Dim PrevFeeDate As Date = GetPrevTariffFeeDateFromDate(Usr, Usr.Billing.Tarif, NextFeeDate, False, False).Date
            If Usr.Billing.DaysInLastMonthWithPositiveBallance2.Count = 0 Then
                Return True
            End If
            For i = Usr.Billing.DaysInLastMonthWithPositiveBallance2.Count - 1 To 0 Step -1
                If (Usr.Billing.DaysInLastMonthWithPositiveBallance2(i) - PrevFeeDate).TotalDays >= 0 And (NextFeeDate - Usr.Billing.DaysInLastMonthWithPositiveBallance2(i)).TotalDays > 0 Then
                    Return False
                End If
            Next
            For i = Usr.Billing.DaysInLastMonthWithNegativeBallance2.Count - 1 To 0 Step -1
                If (Usr.Billing.DaysInLastMonthWithNegativeBallance2(i) - PrevFeeDate).TotalDays >= 0 And (NextFeeDate - Usr.Billing.DaysInLastMonthWithNegativeBallance2(i)).TotalDays > 0 Then
                    Return True
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' This counts positive days in [previous fee, next fee); the end is excluded. LastFeeDate is
    ''' truncated only after the lookup, so its time of day decides the previous fee date.
    ''' </summary>
    Friend Function GetDaysWithPositiveBallanceOnService(Usr As User, Service As CustomServiceInfo, LastFeeDate As Date, DaysInLastMonthWithNegativeBallance2 As List(Of Date), DaysInLastMonthWithPositiveBallance2 As List(Of Date)) As Integer
        Try
            Dim PositiveDays As Integer = 0
            Dim PrevFeeDate As Date = GetPrevServiceFeeDateFromDate(Usr, Service, LastFeeDate)
            Dim NextFeeDate As Date = GetNextServiceFeeDateFromDate(Usr, Service, PrevFeeDate, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, True, Nothing).Date
            LastFeeDate = LastFeeDate.Date
            PrevFeeDate = PrevFeeDate.Date
            For i = DaysInLastMonthWithPositiveBallance2.Count - 1 To 0 Step -1
                If (DaysInLastMonthWithPositiveBallance2(i) - PrevFeeDate).TotalDays >= 0 And (NextFeeDate - DaysInLastMonthWithPositiveBallance2(i)).TotalDays > 0 Then
                    PositiveDays += 1
                End If
            Next
            Return PositiveDays
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Counts negative-balance days in the current tariff period for prorating. With
    ''' OnlyReturnFeeSize, the period is first moved forward to the one covering Now.
    ''' </summary>
    Friend Function GetDaysWithNegativeBallanceOnTariff(Usr As User, Tariff As TarifInfo, LastFeeDate As Date, WithoutCheckPositiveDays As Boolean, DaysInLastMonthWithNegativeBallance2 As List(Of Date), DaysInLastMonthWithPositiveBallance2 As List(Of Date), FromCreate As Boolean, CurScheduledPay As User.BillingInfo.ScheduledPayingInfo, OnlyReturnFeeSize As Boolean) As Integer
        Try
            Dim Negatives As Integer = 0
            Dim PrevFeeDate As Date
            Dim NextFeeDate As Date
            LastFeeDate = LastFeeDate
            'Если необходим размер абонплаты просто узнать, а не для рассчёта баланса такой возможности нет, и если в абонплате - не не в месяц при 1 день, и не проверка на следующий день, то возьмём следующий день от этого
            Do
                PrevFeeDate = GetPrevTariffFeeDateFromDate(Usr, Tariff, LastFeeDate, False, False)
                NextFeeDate = GetNextTariffFeeDateFromDate(Usr, Tariff, PrevFeeDate, False)
                If Not OnlyReturnFeeSize Then Exit Do
                ' The loop continues only if the tariff is not FreeLen or its PeriodLen is at
                ' least 1.
                If Not (Not (Tariff.DayOrMonth2 = TarifInfo.TariffPaymentPerion.FreeLen) Or Tariff.PeriodLen >= 1) Then Exit Do
                ' It also continues only while both period ends lie before Now. Each pass moves
                ' LastFeeDate to the next fee, so the window ends up covering the present.
                If Not ((Now - PrevFeeDate).TotalDays > 0 And (Now - NextFeeDate).TotalDays > 0) Then Exit Do
                LastFeeDate = GetNextTariffFeeDateFromDate(Usr, Tariff, LastFeeDate, False)
            Loop
            Dim TarMinus As Integer = 0
            If CurScheduledPay.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.Recalculate Then
                ' A recalculation starts the period at the last write-off when that write-off is
                ' in the past and at least a day after the period start. The added FeeDivSecs only
                ' matter if they cross midnight, because the time is dropped next.
                If (Now - Usr.Billing.LastFeeWriteOff).TotalSeconds > 0 And (Usr.Billing.LastFeeWriteOff - PrevFeeDate).TotalDays >= 1 Then
                    If TarMinus < 0 Then TarMinus = 0
                    PrevFeeDate = Usr.Billing.LastFeeWriteOff.Date.AddSeconds(Usr.Billing.FeeDivSecs(Tariff))
                End If
            End If
            PrevFeeDate = PrevFeeDate.Date

            If CurScheduledPay.DoProcessCurDate Then ProcessCurDate(Usr)
            If OnlyReturnFeeSize Then FromCreate = True

            Dim PrevDate As New List(Of Date)
            For i = DaysInLastMonthWithNegativeBallance2.Count - 1 To 0 Step -1
                ' FromCreate, which OnlyReturnFeeSize forces on, has no effect on this window.
                If ((DaysInLastMonthWithNegativeBallance2(i) - PrevFeeDate).TotalDays >= 0 And Not FromCreate Or (DaysInLastMonthWithNegativeBallance2(i) - PrevFeeDate).TotalDays >= 0 And FromCreate) And (NextFeeDate - DaysInLastMonthWithNegativeBallance2(i)).TotalDays >= 0 Then
                    ' In the checked branch, a date equal to NextFeeDate is not counted, nor is a
                    ' date also listed as positive or a repeated date. With
                    ' WithoutCheckPositiveDays, every entry in the window counts, including
                    ' repeats and the end date.
                    If Not WithoutCheckPositiveDays Then
                        If DaysInLastMonthWithPositiveBallance2.IndexOf(DaysInLastMonthWithNegativeBallance2(i)) < 0 Then
                            If PrevDate.IndexOf(DaysInLastMonthWithNegativeBallance2(i)) < 0 Then
                                If Not (NextFeeDate - DaysInLastMonthWithNegativeBallance2(i)).TotalDays = 0 Then
                                    PrevDate.Add(DaysInLastMonthWithNegativeBallance2(i))
                                    Negatives += 1
                                End If
                            End If
                        End If
                    Else
                        Negatives += 1
                    End If
                End If
            Next
            'Тарифные сутки - должен проверяться только если только в этот день вместе с биллингом запустили сервис, а до это ещё не была в сумме абонплаты
            Return Negatives + TarMinus
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Uses the user's own tariff and day lists. PrevFeeDate keeps its time of day here.
    ''' </summary>
    Friend Function GetDaysWithPositiveBallanceOnTariff(Usr As User, NextFeeDate As Date) As Integer
        Try
            Dim Pozitives As Integer = 0
            Dim PrevFeeDate As Date = GetPrevTariffFeeDateFromDate(Usr, Usr.Billing.Tarif, NextFeeDate, False, False)
            For i = Usr.Billing.DaysInLastMonthWithPositiveBallance2.Count - 1 To 0 Step -1
                If (Usr.Billing.DaysInLastMonthWithPositiveBallance2(i) - PrevFeeDate).TotalDays >= 0 And (NextFeeDate - Usr.Billing.DaysInLastMonthWithPositiveBallance2(i)).TotalDays > 0 Then
                    Pozitives += 1
                End If
            Next
            Return Pozitives
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Counts positive days in the tariff period. Recalculations take the period start from
    ''' CurScheduledPay.Tag. Otherwise the end is capped at Now, so days not yet reached are not
    ''' counted.
    ''' </summary>
    Friend Function GetDaysWithPositiveBallanceOnTariff(Usr As User, Tariff As TarifInfo, LastFeeDate As Date, DaysInLastMonthWithNegativeBallance2 As List(Of Date), DaysInLastMonthWithPositiveBallance2 As List(Of Date), CurScheduledPay As User.BillingInfo.ScheduledPayingInfo) As Integer
        Try
            Dim Daysd As Integer = 0
            LastFeeDate = LastFeeDate.Date
            Dim PrevFeeDate As Date = Now
            Dim NextFeeDate As Date = Now
            If CurScheduledPay.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.Recalculate Or CurScheduledPay.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.RecalculatePort Then
                PrevFeeDate = CurScheduledPay.Tag
                NextFeeDate = GetNextTariffFeeDateFromDate(Usr, Tariff, PrevFeeDate, False).Date
            Else
                PrevFeeDate = GetPrevTariffFeeDateFromDate(Usr, Tariff, LastFeeDate, False, False)
                NextFeeDate = GetNextTariffFeeDateFromDate(Usr, Tariff, PrevFeeDate, False).Date
                If (NextFeeDate - Now).TotalSeconds > 0 Then NextFeeDate = Now
            End If

            Dim PrevDate As New List(Of Date)

            PrevFeeDate = PrevFeeDate.Date
            ' Only Recalculate, not RecalculatePort, moves the start to the last write-off.
            ' NextFeeDate is then recomputed and keeps its time of day.
            If CurScheduledPay.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.Recalculate Then
                If (Now - Usr.Billing.LastFeeWriteOff).TotalSeconds > 0 And (Usr.Billing.LastFeeWriteOff - PrevFeeDate).TotalDays >= 1 Then
                    PrevFeeDate = Usr.Billing.LastFeeWriteOff.Date.AddSeconds(Usr.Billing.FeeDivSecs(Tariff))
                    NextFeeDate = GetNextTariffFeeDateFromDate(Usr, Tariff, PrevFeeDate, False)
                End If
            End If

            For i = DaysInLastMonthWithPositiveBallance2.Count - 1 To 0 Step -1
                If (DaysInLastMonthWithPositiveBallance2(i) - PrevFeeDate).TotalDays >= 0 And (NextFeeDate - DaysInLastMonthWithPositiveBallance2(i)).TotalDays > 0 Then
                    Daysd += 1
                End If
            Next
            Return Daysd
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Returns the next fee date and time for a service after LastFeeDate, at the time of day set
    ''' by FeeDivSecs.
    ''' </summary>
    Friend Function GetNextServiceFeeDateFromDate(Usr As User, MyService As CustomServiceInfo, LastFeeDate As Date, DaysInLastMonthWithNegativeBallance2 As List(Of Date), DaysInLastMonthWithPositiveBallance2 As List(Of Date), Optional ForceNextDate As Boolean = False, Optional TIND As TarifInfo = Nothing) As Date
        Try
            Dim BackFee As Date = LastFeeDate
            ' Year 1 is the default Date, meaning no last fee, and the count then starts from Now.
            ' BackFee keeps the value passed in for the comparison below.
            If LastFeeDate.Year = 1 Then LastFeeDate = Now
            ' This is the number of seconds LastFeeDate lies past that day's fee time (midnight
            ' plus FeeDivSecs). A negative value means the fee time has not yet come. Example:
            ' FeeDivSecs 3600 and a time of 00:30 give -1800.
            Dim FromLastToday As Integer = Math.Round((LastFeeDate - LastFeeDate.Date.AddSeconds(Usr.Billing.FeeDivSecs(Nothing))).TotalSeconds)

            Select Case MyService.PayAfterDay2
                Case CustomServiceInfo.ServicePaymentType.Everyday, CustomServiceInfo.ServicePaymentType.DevideByDaysAtMonth
                    ' Before that day's fee time, the next fee falls on the same day. At or after
                    ' it, the next fee falls on the following day.
                    Dim FromLastToday1 = If(FromLastToday < 0, 0, 1)
                    Dim BackDate As Date = LastFeeDate.Date.AddDays(FromLastToday1)
                    'Если получили дату абонплаты равную уже прошедшей - то нужно сократить отображение на 1 день
                    Dim BackDate1 = BackDate.AddSeconds(Usr.Billing.FeeDivSecs(Nothing))
                    If Date.Compare(BackDate1, BackFee) = 0 Then BackDate1 = BackDate1.AddDays(1)
                    Return BackDate1
                Case CustomServiceInfo.ServicePaymentType.AtSelectedDay
                    Dim PayDayAt As Integer = MyService.ServiceFeeDate
                    Dim Plus1Month As Integer = 0
                    Dim DaysAtMonth = Date.DaysInMonth(LastFeeDate.Year, LastFeeDate.Month)
                    'Если последняя плата ранее, чем должна, но сегодня должна быть абонплата
                    If LastFeeDate.Day < PayDayAt Then
                        'Если абонплата сегодня в последний день или за последний не прошедший по какой то причине день - то берём следующий за сегодня день
                        If PayDayAt > DaysAtMonth And LastFeeDate.Day = DaysAtMonth Then
                            Plus1Month = 1
                        Else
                            Plus1Month = 0
                        End If
                    Else
                        ' On the pay day itself, a time before the fee time keeps this month. At
                        ' or after the fee time, the next month is used.
                        If LastFeeDate.Day = PayDayAt Then
                            'Если она должна быть сегодня - то прибавим ещё на следующий месяц
                            Plus1Month = If(FromLastToday < 0, 0, 1)
                        Else
                            Plus1Month = 1
                        End If
                    End If
                    ' Example with PayDayAt 31: Feb 28 of a 28-day February moves to Mar 28 and
                    ' ends on Mar 31. Mar 31 at or after the fee time moves to Apr 30, and the day
                    ' is clamped to 30.
                    Dim BackDate As Date = LastFeeDate.AddMonths(Plus1Month)

                    'Проверим - если существует дата к которой идёт прибавление большая чем дней в месяце, то сделаем её равной последнему дню месяца
                    If PayDayAt > Date.DaysInMonth(BackDate.Year, BackDate.Month) Then PayDayAt = Date.DaysInMonth(BackDate.Year, BackDate.Month)

                    'Переводим календарный месяц к первому числу и прибавляем к нему необходимое число дней
                    BackDate = BackDate.Date.AddDays(-BackDate.Day + 1)
                    BackDate = BackDate.AddDays(PayDayAt - 1)
                    Return BackDate.AddSeconds(Usr.Billing.FeeDivSecs(Nothing))

                Case CustomServiceInfo.ServicePaymentType.FromCreationDate
                    Dim PayDayAt As Integer = Usr.Billing.CreationDate.Day
                    Dim Plus1Month As Integer = 0

                    Dim DaysAtMonth = Date.DaysInMonth(LastFeeDate.Year, LastFeeDate.Month)
                    'Если последняя плата ранее, чем должна, но сегодня должна быть абонплата
                    If LastFeeDate.Day < PayDayAt Then
                        'Если абонплата сегодня в последний день или за последний не прошедший по какой то причине день - то берём следующий за сегодня день
                        If PayDayAt > DaysAtMonth And LastFeeDate.Day = DaysAtMonth Then
                            Plus1Month = 1
                        Else
                            Plus1Month = 0
                        End If
                    Else
                        If LastFeeDate.Day = PayDayAt Then
                            'Если она должна быть сегодня - то прибавим ещё на следующий месяц
                            Plus1Month = If(FromLastToday < 0, 0, 1)
                        Else
                            'если абоплата уже через следующий день - то нужно попробовать таким образом выбрать следующий месяц
                            Plus1Month = 1
                        End If
                    End If
                    Dim BackDate As Date = LastFeeDate.AddMonths(Plus1Month)

                    'Проверим - если существует дата к которой идёт прибавление большая чем дней в месяце, то сделаем её равной последнему дню месяца
                    If PayDayAt > Date.DaysInMonth(BackDate.Year, BackDate.Month) Then PayDayAt = Date.DaysInMonth(BackDate.Year, BackDate.Month)
                    'Переводим календарный месяц к первому числу и прибавляем к нему необходимое число дней
                    BackDate = BackDate.Date.AddDays(-BackDate.Day + 1)
                    BackDate = BackDate.AddDays(PayDayAt - 1)
                    BackDate = BackDate.Date
                    Return BackDate.AddSeconds(Usr.Billing.FeeDivSecs(Nothing))

                Case CustomServiceInfo.ServicePaymentType.Everymonth
                    Dim BackDate As Date
                    ' AddMonths clamps to the month end, so Jan 31 gives Feb 28 or 29. FreeLen
                    ' services step PeriodLen days instead.
                    If Not MyService.DayOrMonth2 = CustomServiceInfo.ServicePaymentPerion.FreeLen Then
                        BackDate = LastFeeDate.Date.AddMonths(1)
                    Else
                        BackDate = LastFeeDate.Date.AddDays(MyService.PeriodLen)
                    End If
                    Return BackDate.AddSeconds(Usr.Billing.FeeDivSecs(Nothing))
                Case CustomServiceInfo.ServicePaymentType.WithFee
                    If Not ForceNextDate Then
                        If IsNothing(TIND) Then TIND = Usr.Billing.Tarif
                        Dim BackDate As Date = Usr.Billing.FeeTime.Date.AddSeconds(Usr.Billing.FeeDivSecs(Nothing))
                        BackDate = BackDate.AddMinutes(10)
                        Dim FeeDate As Date
                        ' The loop steps through tariff fees from 10 minutes past today's fee
                        ' time. It stops once the simulated fee date differs from both the start
                        ' point and LastFeeDate. An empty Fees result throws and ends in the
                        ' tomorrow fallback.
                        Do
                            Dim Fees = AddNextTariffSubscrFee(Usr, TIND, BackDate, {FeeMonitor.AddSubscrFeeOptionsInfo.StandartFee, FeeMonitor.AddSubscrFeeOptionsInfo.PortFee}, False, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, False)
                            FeeDate = Fees(0).PayDate
                            If Not (Date.Compare(BackDate, FeeDate) = 0 Or Date.Compare(LastFeeDate, FeeDate) = 0) Then Exit Do
                            BackDate = GetNextTariffFeeDateFromDate(Usr, TIND, BackDate, False)
                        Loop
                        ' The service is placed 5 minutes after the tariff fee when PaySize is
                        ' zero or more, and 5 minutes before it when PaySize is negative.
                        Return FeeDate.AddMinutes(If(MyService.PaySize >= 0, 5, -5))
                    Else
                        ' This path always uses the user's current tariff, and TIND is ignored.
                        Return GetNextTariffFeeDateFromDate(Usr, Usr.Billing.Tarif, LastFeeDate.AddMinutes(10), False)
                    End If
                Case CustomServiceInfo.ServicePaymentType.OneTime
                    ' AfterNdays counts GetoutAfterPeriod days from LastFeeDate's date. Otherwise
                    ' the fixed ShutdownTime is returned with its own time of day.
                    If MyService.OnetimePaymentType = CustomServiceInfo.ServiceOneTimePaymentType.AfterNdays Then
                        Return LastFeeDate.Date.AddDays(MyService.GetoutAfterPeriod).AddSeconds(Usr.Billing.FeeDivSecs(Nothing))
                    Else
                        Return MyService.ShutdownTime
                    End If
            End Select

        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        ' Reached on an exception or an unlisted PayAfterDay2 value, and returns tomorrow at the
        ' fee time.
        Return Date.Today.AddDays(1).AddSeconds(Usr.Billing.FeeDivSecs(Nothing))
    End Function

    ''' <summary>
    ''' Returns the service fee date and time that precedes LastFeeDate.
    ''' </summary>
    Friend Function GetPrevServiceFeeDateFromDate(Usr As User, MyService As CustomServiceInfo, LastFeeDate As Date, Optional AlwaysPrevMonth As Boolean = False) As Date

        Try
            ' Nothing compares equal to the default Date, so a missing date means Now.
            If LastFeeDate = Nothing Then LastFeeDate = Now
            Dim FromLastToday As Integer = Math.Round((LastFeeDate - LastFeeDate.Date.AddSeconds(Usr.Billing.FeeDivSecs(Nothing))).TotalSeconds)
            ' FromLastToday is taken before this truncation, and everything below works from
            ' midnight of LastFeeDate.
            LastFeeDate = LastFeeDate.Date
            Select Case MyService.PayAfterDay2
                Case CustomServiceInfo.ServicePaymentType.Everyday, CustomServiceInfo.ServicePaymentType.DevideByDaysAtMonth
                    ' Если абонплата ежедневно то возвращаем вчерашний день
                    Dim FromLastToday1 = If(FromLastToday > 0, 0, 1)
                    Dim BackDate As Date = LastFeeDate.AddDays(-FromLastToday1)
                    Dim BackDate1 = BackDate.AddSeconds(Usr.Billing.FeeDivSecs(Nothing))
                    ' LastFeeDate is already truncated, so this compares against today's midnight.
                    ' A candidate less than one second before it, such as today's fee time, moves
                    ' back one day.
                    If (LastFeeDate - BackDate1).TotalSeconds < 1 Then BackDate1 = BackDate1.AddDays(-1)
                    Return BackDate1
                Case CustomServiceInfo.ServicePaymentType.AtSelectedDay
                    Dim PayDayAt As Integer = MyService.ServiceFeeDate
                    Dim Minus1Month As Integer = 0
                    If LastFeeDate.Day < PayDayAt Then
                        Minus1Month = 1
                    Else
                        If LastFeeDate.Day = PayDayAt Then
                            'Если ёё надо возвращать сегодня - то если время абонплаты уже прошло - то снимаем с этого дня деньги, а если не прошло - то снимаем с предыдущей
                            Minus1Month = If(FromLastToday > 0, 0, 1)
                        Else
                            Minus1Month = 0
                        End If
                    End If
                    Dim BackDate As Date = LastFeeDate.AddMonths(-Minus1Month)
                    ' A PayDayAt above the day of month, or AlwaysPrevMonth, forces the previous
                    ' month. Example: PayDayAt 31 and Mar 10 give Feb 10, which is clamped to Feb
                    ' 28 in a 28-day February.
                    If PayDayAt > LastFeeDate.Day Or AlwaysPrevMonth Then
                        BackDate = LastFeeDate.AddMonths(-1)
                    End If
                    'Проверим - если существует дата к которой идёт прибавление большая чем дней в месяце, то сделаем её равной последнему дню месяца
                    If PayDayAt > Date.DaysInMonth(BackDate.Year, BackDate.Month) Then PayDayAt = Date.DaysInMonth(BackDate.Year, BackDate.Month)
                    BackDate = BackDate.AddDays(-BackDate.Day + 1)
                    BackDate = BackDate.AddDays(PayDayAt - 1)

                    Return BackDate.AddSeconds(Usr.Billing.FeeDivSecs(Nothing))

                Case CustomServiceInfo.ServicePaymentType.FromCreationDate
                    Dim PayDayAt As Integer = Usr.Billing.CreationDate.Day
                    Dim Minus1Month As Integer = 0
                    If LastFeeDate.Day < PayDayAt Then
                        Minus1Month = 1
                    Else
                        If LastFeeDate.Day = PayDayAt Then
                            'Если ёё надо возвращать сегодня - то если время абонплаты уже прошло - то снимаем с этого дня деньги, а если не прошло - то снимаем с предыдущей
                            Minus1Month = If(FromLastToday > 0, 0, 1)
                        Else
                            Minus1Month = 0
                        End If
                    End If
                    Dim BackDate As Date = LastFeeDate.AddMonths(-Minus1Month)
                    ' This check uses today's day of month, not LastFeeDate's, so for a past
                    ' LastFeeDate the result depends on the day it runs.
                    If PayDayAt > Date.Today.Day Or AlwaysPrevMonth Then
                        BackDate = LastFeeDate.AddMonths(-1)
                    End If
                    'Проверим - если существует дата к которой идёт прибавление большая чем дней в месяце, то сделаем её равной последнему дню месяца
                    If PayDayAt > Date.DaysInMonth(BackDate.Year, BackDate.Month) Then PayDayAt = Date.DaysInMonth(BackDate.Year, BackDate.Month)
                    BackDate = BackDate.AddDays(-BackDate.Day + 1)
                    BackDate = BackDate.AddDays(PayDayAt - 1)
                    Return BackDate.AddSeconds(Usr.Billing.FeeDivSecs(Nothing))

                Case CustomServiceInfo.ServicePaymentType.Everymonth
                    Dim BackDate As Date = If(MyService.DayOrMonth2 = CustomServiceInfo.ServicePaymentPerion.FreeLen, LastFeeDate.AddDays(-MyService.PeriodLen), LastFeeDate.AddMonths(-1))
                    Return BackDate.AddSeconds(Usr.Billing.FeeDivSecs(Nothing))
                Case CustomServiceInfo.ServicePaymentType.WithFee
                    Return GetPrevTariffFeeDateFromDate(Usr, Usr.Billing.Tarif, LastFeeDate, False, False)
                Case CustomServiceInfo.ServicePaymentType.OneTime
                    ' OneTime ignores LastFeeDate and returns today at the fee time.
                    Return Date.Today.AddSeconds(Usr.Billing.FeeDivSecs(Nothing))
            End Select
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        ' Reached on an exception or an unlisted PayAfterDay2 value, and returns yesterday at the
        ' fee time.
        Return Date.Today.AddDays(-1).AddSeconds(Usr.Billing.FeeDivSecs(Nothing))
    End Function

End Class
End Namespace
