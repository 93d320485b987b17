' Works out when a tariff fee next falls due and when it last fell due, and schedules the next
' service or tariff charge on a user. The date functions branch on the tariff's payment type.
' Daily types step one day, monthly types step one month or a fixed period, and selected-day types
' pick a pay day, clamp it to the month's length and add the user's per-tariff seconds offset from
' FeeDivSecs. AddNextTariffSubscrFee places its charge with GetNextTariffFeeDateFromDate, sizes
' it, may run ProcessNewFee on it, and appends it to Usr.Billing.ScheduledPaying unless a matching
' system payment is already there. Errors are logged, and the caller then gets a fallback result.
Imports MySqlConnector
Imports Microsoft.VisualBasic.DateAndTime
Imports Microsoft.VisualBasic.FileIO.FileSystem
Namespace ZentaLia
Partial Class FeeMonitor
#Region "FeeDate Utils"
    'Следующая дата списания абонплаты
    Friend Function GetNextTariffFeeDateFromDate(Usr As User, MyTariff As Settings.TarifInfo, LastFeeDate As Date, Optional FromEnter As Boolean = False) As Date
        ' PayDay is set either by the selected-day branch or from the user's personal fee day. An
        ' Everymonth tariff reaches the code after the Select only when a personal day is set.
        Dim PayDay As Integer
        Try
            ' Keeps the caller's exact value so the daily branch can tell when its result equals
            ' the input.
            Dim OrigLastFeeDate As Date = LastFeeDate
            ' Year 1 is the default Date, read as "no last fee", so counting starts from the
            ' current time.
            If LastFeeDate.Year = 1 Then LastFeeDate = Now()
            ' Negative when the time of day is before today's fee moment (midnight plus the
            ' offset). For example, an offset of 3600 and 00:30 give -1800, so today's fee is
            ' still ahead.
            Dim SecsDif As Integer = (LastFeeDate - LastFeeDate.Date.AddSeconds(Usr.Billing.FeeDivSecs(MyTariff))).TotalSeconds
            Select Case MyTariff.DayOrMonthCost
                Case Settings.TarifInfo.TariffPaymentType.Everyday, Settings.TarifInfo.TariffPaymentType.DevideByDaysAtMonth
                    LastFeeDate = LastFeeDate.Date
                    ' The next fee is today before the fee moment, otherwise tomorrow. For
                    ' example, 10:00 with an offset of 3600 gives tomorrow at 01:00.
                    Dim PlusDay As Integer = If(SecsDif < 0, 0, 1)
                    Dim NextFeeDate As Date = LastFeeDate.AddDays(PlusDay).AddSeconds(Usr.Billing.FeeDivSecs(MyTariff))
                    ' Stops the input moment itself from being returned as the next fee by moving
                    ' it one more day.
                    If NextFeeDate = OrigLastFeeDate Then NextFeeDate = NextFeeDate.AddDays(1)
                    Return NextFeeDate
                Case Settings.TarifInfo.TariffPaymentType.AtSelectedDay, Settings.TarifInfo.TariffPaymentType.FromCreationDate
                    ' A fee day of 0 is treated as day 1.
                    If MyTariff.TarifFeeDate = 0 Then MyTariff.TarifFeeDate = 1
                    PayDay = If(MyTariff.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.AtSelectedDay, MyTariff.TarifFeeDate, Usr.Billing.CreationDate.Day)
                Case Settings.TarifInfo.TariffPaymentType.Everymonth
                    ' If no personal day in the range 1 to 31 is set, the Everymonth type returns
                    ' here. If one is set, it falls through to the pay-day logic below.
                    If Not (Usr.Billing.PersonalFeeDayOfMonth > 0 And Usr.Billing.PersonalFeeDayOfMonth <= 31) Then
                        ' The time part is dropped for calendar-month periods and for free-length
                        ' periods of at least one day. A shorter free length steps from the exact
                        ' moment.
                        If MyTariff.DayOrMonth2 <> Settings.TarifInfo.TariffPaymentPerion.FreeLen Or MyTariff.PeriodLen >= 1 Then LastFeeDate = LastFeeDate.Date
                        ' A calendar month uses AddMonths, which clamps, so 31 Jan becomes 28 or
                        ' 29 Feb. A free length adds PeriodLen days plus the tariff offset. Both
                        ' then add the offset for Nothing.
                        Dim NextFeeDate As Date = If(MyTariff.DayOrMonth2 <> Settings.TarifInfo.TariffPaymentPerion.FreeLen, LastFeeDate.AddMonths(1), LastFeeDate.AddDays(MyTariff.PeriodLen).AddSeconds(Usr.Billing.FeeDivSecs(MyTariff))).AddSeconds(Usr.Billing.FeeDivSecs(Nothing))
                        Return NextFeeDate
                    End If
                ' Unknown payment types jump to the fallback at Unknown.
                Case Else
                    GoTo Unknown
            End Select

            LastFeeDate = LastFeeDate.Date

            Dim PersDay As Boolean = False
            ' A valid personal day overrides the tariff's pay day and is flagged for the
            ' change-date check further down.
            If Usr.Billing.PersonalFeeDayOfMonth > 0 And Usr.Billing.PersonalFeeDayOfMonth <= 31 Then
                PayDay = Usr.Billing.PersonalFeeDayOfMonth
                PersDay = True
            End If
            Dim PlusMonth As Integer = 0
            Dim DaysInMonth As Integer = Date.DaysInMonth(LastFeeDate.Year, LastFeeDate.Month)
            If LastFeeDate.Day < PayDay Then
                ' When the pay day is past the end of this month and today is the last day, the
                ' clamped fee is today, so the next one is in the following month. For example,
                ' PayDay 31 on 30 Apr gives 31 May.
                If PayDay > DaysInMonth And LastFeeDate.Day = DaysInMonth Then
                    PlusMonth = 1
                Else
                    PlusMonth = 0
                End If
            ElseIf LastFeeDate.Day = PayDay Then
                ' On the pay day itself, the fee stays in this month only while the fee moment is
                ' still ahead.
                PlusMonth = If(SecsDif < 0, 0, 1)
            Else
                PlusMonth = 1
            End If

            Dim NextFeeDate1 As Date = LastFeeDate.AddMonths(PlusMonth)
            ' Clamps to the target month, so PayDay 31 in February 2024 becomes 29.
            If PayDay > Date.DaysInMonth(NextFeeDate1.Year, NextFeeDate1.Month) Then PayDay = Date.DaysInMonth(NextFeeDate1.Year, NextFeeDate1.Month)
            Dim FirstDayPrevMonth As Date = Date.MinValue

            ' The first day of the target month, plus PayDay - 1 days, plus the offset. For
            ' example, 10 Mar with PayDay 5 gives 5 Mar plus the offset.
            FirstDayPrevMonth = NextFeeDate1.AddDays(-NextFeeDate1.Day + 1).AddDays(PayDay - 1).AddSeconds(Usr.Billing.FeeDivSecs(MyTariff))
            If PersDay Then
                ' If the personal day was changed more than 0.1 day after the computed date, the
                ' fee moves one month later.
                If (Usr.Billing.PersonalFeeDayOfMonthChangeDate - FirstDayPrevMonth).TotalDays > 0.1 Then FirstDayPrevMonth = FirstDayPrevMonth.AddMonths(1)
            Else
                ' A result on the input date moves one month later, unless FromEnter is set or it
                ' is an Everymonth tariff with PeriodLen below 1.
                If LastFeeDate.Date = FirstDayPrevMonth.Date And Not FromEnter AndAlso (MyTariff.PeriodLen >= 1 Or MyTariff.DayOrMonthCost <> Settings.TarifInfo.TariffPaymentType.Everymonth) Then FirstDayPrevMonth = FirstDayPrevMonth.AddMonths(1)
            End If
            Return FirstDayPrevMonth

        Catch ex As Exception
            ' After logging, execution falls through to the fallback.
            ErrorToLog(ex, "", False, False, False)
        End Try
Unknown:
        ' The fallback is tomorrow at the fee moment.
        Return Today.AddDays(1).AddSeconds(Usr.Billing.FeeDivSecs(MyTariff))
    End Function
    ''' <summary>
    ''' Mirrors the next-date function backwards and returns the fee moment at or before
    ''' LastFeeDate. AlwaysPrevMonth forces the previous month for day-of-month types. NoYesterday
    ''' suppresses the extra daily step back.
    ''' </summary>
    Friend Function GetPrevTariffFeeDateFromDate(Usr As User, MyTariff As Settings.TarifInfo, LastFeeDate As Date,
                                                 Optional AlwaysPrevMonth As Boolean = False, Optional NoYesterday As Boolean = False) As Date
        Dim PayDay As Integer
        Try
            ' Nothing here is the default Date, so the current time is used.
            If LastFeeDate = Nothing Then LastFeeDate = Now()
            Dim SecsDif As Integer = (LastFeeDate - LastFeeDate.Date.AddSeconds(Usr.Billing.FeeDivSecs(MyTariff))).TotalSeconds

            LastFeeDate = LastFeeDate.Date
            Select Case MyTariff.DayOrMonthCost
                Case Settings.TarifInfo.TariffPaymentType.Everyday, Settings.TarifInfo.TariffPaymentType.DevideByDaysAtMonth
                    ' Today's moment is used once it has passed, otherwise yesterday's.
                    Dim PlusDay As Integer = If(SecsDif >= 0, 0, 1)
                    Dim NextFeeDate As Date = LastFeeDate.AddDays(-PlusDay).AddSeconds(Usr.Billing.FeeDivSecs(MyTariff))
                    ' LastFeeDate is midnight here, so with a non-negative offset and today's
                    ' moment this always holds, and the result moves back a day unless NoYesterday
                    ' is set. For example, 10:00 with an offset of 3600 gives yesterday at 01:00.
                    If (LastFeeDate - NextFeeDate).TotalSeconds < 1 And Not NoYesterday Then NextFeeDate = NextFeeDate.AddDays(-1)
                    Return NextFeeDate
                Case Settings.TarifInfo.TariffPaymentType.AtSelectedDay, Settings.TarifInfo.TariffPaymentType.FromCreationDate
                    ' A fee day of 0 is read as day 1, as for the next fee date.
                    If MyTariff.TarifFeeDate = 0 Then MyTariff.TarifFeeDate = 1
                    PayDay = If(MyTariff.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.AtSelectedDay, MyTariff.TarifFeeDate, Usr.Billing.CreationDate.Day)

                Case Settings.TarifInfo.TariffPaymentType.Everymonth
                    If Not (Usr.Billing.PersonalFeeDayOfMonth > 0 And Usr.Billing.PersonalFeeDayOfMonth <= 31) Then
                        ' Steps back PeriodLen days for a free length, otherwise one calendar
                        ' month, from midnight. Only the offset for Nothing is added, not the
                        ' tariff's own offset.
                        Dim NextFeeDate As Date = If(MyTariff.DayOrMonth2 = Settings.TarifInfo.TariffPaymentPerion.FreeLen, LastFeeDate.AddDays(-MyTariff.PeriodLen), LastFeeDate.AddMonths(-1)).AddSeconds(Usr.Billing.FeeDivSecs(Nothing))
                        Return NextFeeDate
                    End If

                Case Else
                    ' Unknown payment types jump to the fallback at Unknown.
                    GoTo Unknown

            End Select

            ' A valid personal day overrides the tariff's pay day, as in the next-date function.
            If Usr.Billing.PersonalFeeDayOfMonth > 0 And Usr.Billing.PersonalFeeDayOfMonth <= 31 Then
                PayDay = Usr.Billing.PersonalFeeDayOfMonth
            End If

            Dim PlusMonth As Integer = 0
            If LastFeeDate.Day < PayDay Then
                PlusMonth = 1
            ElseIf LastFeeDate.Day = PayDay Then
                ' The current month counts only when strictly past the fee moment, so SecsDif of 0
                ' means the previous month here, while the next-date function treats 0 as already
                ' passed.
                PlusMonth = If(SecsDif > 0, 0, 1)
            Else
                PlusMonth = 0
            End If

            Dim NextFeeDate1 As Date = LastFeeDate.AddMonths(-PlusMonth)
            ' AlwaysPrevMonth forces the previous month even when the pay day has already passed
            ' this month.
            If PayDay > LastFeeDate.Day Or AlwaysPrevMonth Then NextFeeDate1 = LastFeeDate.AddMonths(-1)
            If PayDay > Date.DaysInMonth(NextFeeDate1.Year, NextFeeDate1.Month) Then PayDay = Date.DaysInMonth(NextFeeDate1.Year, NextFeeDate1.Month)

            ' For example, 3 Mar 2023 with PayDay 31 moves to February, clamps to 28, and gives 28
            ' Feb plus the offset.
            Dim FirstDayPrevMonth As Date = NextFeeDate1.AddDays(-NextFeeDate1.Day + 1).AddDays(PayDay - 1).AddSeconds(Usr.Billing.FeeDivSecs(MyTariff))
            Return FirstDayPrevMonth

        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
Unknown:
        ' The fallback is yesterday at the fee moment.
        Return Today.AddDays(-1).AddSeconds(Usr.Billing.FeeDivSecs(MyTariff))
    End Function

#End Region

#Region "Add NextSubscrFee"
    ''' <summary>
    ''' Builds the next charge for a custom service. The date comes from
    ''' GetNextServiceFeeDateFromDate unless PersonalFeeDate is given. When RealAdd is set and the
    ''' user already holds a system payment for this service GUID, CheckServiceFeeExist runs instead
    ''' and the new payment is returned without being added.
    ''' </summary>
    Friend Function AddNextServiceSubscrFee(Usr As User, MyService As Settings.CustomServiceInfo, RealAdd As Boolean, DaysInLastMonthWithNegativeBallance2 As List(Of Date),
                                         DaysInLastMonthWithPositiveBallance2 As List(Of Date), Optional PersonalFeeDate As Date = Nothing) As User.BillingInfo.ScheduledPayingInfo
        Dim NewPaying As User.BillingInfo.ScheduledPayingInfo = Nothing
        Try
            Dim MyServiceHandler As CurServiceInfo = FindServiceHandlerFromGUID(Usr, MyService.GUID)
            ' Without a handler the function exits and returns Nothing.
            If IsNothing(MyServiceHandler) Then Exit Function
            Dim NextFeeDate As Date
            If PersonalFeeDate = Nothing Then
                NextFeeDate = GetNextServiceFeeDateFromDate(Usr, MyService, MyServiceHandler.LastFeeDate, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, False, Nothing)
            Else
                NextFeeDate = PersonalFeeDate
            End If
            ' The amount is negated so the charge reduces the balance. It is sized with the date
            ' from before the sentinel replacement below.
            Dim Sum As Single = -GetPersonalServiceFeeSize(Usr, MyService, MyServiceHandler, NextFeeDate)
            ' Years 1 and 9999 are the Date extremes and are replaced by the current time.
            If NextFeeDate.Year = 1 Or NextFeeDate.Year = 9999 Then NextFeeDate = Now()
            ' The id is a random 7-character string of digits. VB's And binds tighter than Or, so
            ' the last flag is true when the handler's algorithm is above 0, or when it is
            ' AsInService and the user's algorithm is PercentOf.
            NewPaying = New User.BillingInfo.ScheduledPayingInfo(NextFeeDate, Sum, Usr, GetRandomString(7, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9}), User.BillingInfo.ScheduledPayingServiceInitializer.Service, MyService.GUID, 0, User.BillingInfo.ScheduledPayingServiceAction.ProcessFee,
                                                                 False, False, MyServiceHandler.PersonalFeeAlgoritm > 0 Or MyServiceHandler.PersonalFeeAlgoritm = CurServiceInfo.PersonalFeeAlgoritmType.AsInService And Usr.Billing.PersonalFeeAlgoritm = User.BillingInfo.PersonalFeeOrCreditAlgoritmType.PercentOf, False, False)

            If RealAdd Then
                If Not IsNothing(NewPaying) Then
                    ' Without initialized parameters, PlannedPaySize keeps the value the
                    ' constructor gave it.
                    If MyParams.Initialized Then NewPaying.PlannedPaySize = ProcessNewFee(NewPaying, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, 0, False, False, 0, True, False, 0, False, False, False, False, False)

                    For i = Usr.Billing.ScheduledPaying.Count - 1 To 0 Step -1
                        Dim MyPaying As User.BillingInfo.ScheduledPayingInfo = Usr.Billing.ScheduledPaying.Item(i)
                        If Not IsNothing(MyPaying) AndAlso MyPaying.IsSystemPayment AndAlso MyPaying.SystemPayInitializer = User.BillingInfo.ScheduledPayingServiceInitializer.Service AndAlso MyPaying.DstGUID = MyService.GUID Then
                            CheckServiceFeeExist(Usr, MyService, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, False, False, Nothing, Nothing)
                            Return NewPaying
                        End If
                    Next
                    Usr.Billing.ScheduledPaying.Add(NewPaying)
                End If
            End If

            Return NewPaying
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns a two-slot array: slot 0 holds the standard fee and slot 1 the port fee. Each slot
    ''' is filled only when its option is in AddOptions and is otherwise Nothing.
    ''' </summary>
    Friend Function AddNextTariffSubscrFee(Usr As User, MyTariff As Settings.TarifInfo, LastFeeDate As Date,
                                           AddOptions() As AddSubscrFeeOptionsInfo, RealAdd As Boolean,
                                           DaysInLastMonthWithNegativeBallance2 As List(Of Date), DaysInLastMonthWithPositiveBallance2 As List(Of Date),
                                           Optional FromEnter As Boolean = False) As User.BillingInfo.ScheduledPayingInfo()
        Dim NewPayings(1) As User.BillingInfo.ScheduledPayingInfo
        Try
            Dim NextFeeDate As Date
            ' Both arms of the If pass LastFeeDate, so PayTime does not change the date.
            NextFeeDate = GetNextTariffFeeDateFromDate(Usr, MyTariff, If(MyTariff.PayTime = Settings.PayTimeInfo.PreFee, LastFeeDate, LastFeeDate), FromEnter)
            Dim FeeDiv() As Single = GetPersonalFeeSize(Usr, MyTariff, NextFeeDate, False, False, False)
            ' The amount is negated before rounding away from zero, so a fee of 7.125 becomes
            ' -7.13.
            Dim Sum As Single = Math.Round(-FeeDiv(0), 2, MidpointRounding.AwayFromZero)
            Dim FeeSumPort As Single = Math.Round(-FeeDiv(1), 2, MidpointRounding.AwayFromZero)
            ' Year sentinels are replaced after sizing, so the fee size uses the original date.
            If NextFeeDate.Year = 1 Or NextFeeDate.Year = 9999 Then NextFeeDate = Now()
            If Array.IndexOf(AddOptions, AddSubscrFeeOptionsInfo.StandartFee) > -1 Then
                Dim NewPay As New User.BillingInfo.ScheduledPayingInfo(NextFeeDate, Sum, Usr, GetRandomString(7, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9}), User.BillingInfo.ScheduledPayingServiceInitializer.Tariff, MyTariff.GUID, 0, User.BillingInfo.ScheduledPayingServiceAction.ProcessFee,
                                                                 False, False, Usr.Billing.PersonalFeeAlgoritm > 0, False, False)
                If Not IsNothing(NewPay) AndAlso RealAdd Then

                    If MyParams.Initialized Then NewPay.PlannedPaySize = ProcessNewFee(NewPay, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, 0, False, False, 0, True, False, 0, False, False, False, False, False)

                    Dim FeeExists As Boolean = False
                    For i = Usr.Billing.ScheduledPaying.Count - 1 To 0 Step -1
                        Dim MyPaying As User.BillingInfo.ScheduledPayingInfo = Usr.Billing.ScheduledPaying.Item(i)
                        ' Any tariff ProcessFee system payment matches, whatever its tariff GUID.
                        ' A match leaves the new payment out of the list, but it is still returned
                        ' in slot 0.
                        If Not IsNothing(MyPaying) AndAlso MyPaying.IsSystemPayment AndAlso MyPaying.SystemPayInitializer = User.BillingInfo.ScheduledPayingServiceInitializer.Tariff AndAlso
                            MyPaying.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.ProcessFee Then
                            ' The options array holds one element with the enum's default value,
                            ' 0.
                            CheckTariffFeeExist(Usr, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, False, False, Nothing, New AddSubscrFeeOptionsInfo(0) {}, False, False, Nothing, False, False)
                            FeeExists = True
                            Exit For
                        End If
                    Next
                    If Not FeeExists Then Usr.Billing.ScheduledPaying.Add(NewPay)
                End If
                NewPayings(0) = NewPay
            End If
            If Array.IndexOf(AddOptions, AddSubscrFeeOptionsInfo.PortFee) > -1 Then
                Dim NewPort As New User.BillingInfo.ScheduledPayingInfo(NextFeeDate, FeeSumPort, Usr, GetRandomString(7, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9}), User.BillingInfo.ScheduledPayingServiceInitializer.Tariff, MyTariff.GUID, 0, User.BillingInfo.ScheduledPayingServiceAction.PortPay,
                                                                 False, False, Usr.Billing.PersonalFeeAlgoritm > 0, False, False)
                If Not IsNothing(NewPort) AndAlso RealAdd Then
                    If MyParams.Initialized Then NewPort.PlannedPaySize = ProcessNewFee(NewPort, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, 0, False, False, 0, True, False, 0, False, False, False, False, False)

                    Dim PortExists As Boolean = False
                    For i = Usr.Billing.ScheduledPaying.Count - 1 To 0 Step -1
                        Dim MyPaying As User.BillingInfo.ScheduledPayingInfo = Usr.Billing.ScheduledPaying.Item(i)
                        If Not IsNothing(MyPaying) AndAlso MyPaying.IsSystemPayment AndAlso MyPaying.SystemPayInitializer = User.BillingInfo.ScheduledPayingServiceInitializer.Tariff AndAlso
                            MyPaying.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.PortPay Then
                            ' Port fees get the same check, restricted to PortFee.
                            CheckTariffFeeExist(Usr, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, False, False, Nothing, {AddSubscrFeeOptionsInfo.PortFee}, False, False, Nothing, False, False)
                            PortExists = True
                            Exit For
                        End If
                    Next

                    If Not PortExists Then Usr.Billing.ScheduledPaying.Add(NewPort)
                End If
                NewPayings(1) = NewPort
            End If

        Catch ex As Exception
            ' On an error the array is returned with whatever slots were filled before the
            ' failure.
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return NewPayings
    End Function
#End Region

End Class
End Namespace
