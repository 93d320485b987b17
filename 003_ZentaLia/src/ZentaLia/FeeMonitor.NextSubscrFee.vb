' Computes fee dates and creates scheduled subscription-fee entries for a user's tariff and custom
' services, and builds the text written with each service charge. AddNextTariffSubscrFee and
' AddNextServiceSubscrFee follow the same path: they get the next fee date, get the fee size and
' negate it, and wrap both in a ScheduledPayingInfo. When RealAdd is set they price it with
' ProcessNewFee and append it to Usr.Billing.ScheduledPaying. If a matching system payment is
' already queued, they call the matching Check…FeeExist routine and skip the append.
' GetPrevTariffFeeDateFromDate works back from a date to the previous fee moment, which falls
' Usr.Billing.FeeDivSecs seconds after midnight. WriteServiceMoneyAction builds the period label
' and comment for a service charge, then either returns that text or hands it to WriteServiceSQL.
' Exceptions are logged through ErrorToLog, and each function falls back to a default result.
Namespace ZentaLia
Partial Class FeeMonitor
    ''' <summary>
    ''' Returns the previous fee moment at or before LastFeeDate, as a calendar day plus
    ''' Usr.Billing.FeeDivSecs seconds. Daily tariffs step back by days. Monthly tariffs step back
    ''' to the fee day of the current or previous month. AlwaysPrevMonth forces the previous month
    ''' for day-of-month tariffs. NoYesterday stops the extra one-day step back for daily tariffs.
    ''' </summary>
    Friend Function GetPrevTariffFeeDateFromDate(ByVal Usr As User, ByVal MyTariff As Settings.TarifInfo,
                                                 ByVal LastFeeDate As Date, Optional AlwaysPrevMonth As Boolean = False,
                                                 Optional NoYesterday As Boolean = False) As Date

        Try
            ' A missing date (Nothing, i.e. Date.MinValue) is replaced by the current moment.
            If LastFeeDate = Nothing Then LastFeeDate = Now
            ' dif is the signed number of seconds between LastFeeDate and that day's fee time. dif
            ' >= 0 means the fee time of that day has already been reached. For example,
            ' FeeDivSecs = 3600 and 00:30 gives dif = -1800.
            Dim dif As Integer = CInt((LastFeeDate - LastFeeDate.Date.AddSeconds(Usr.Billing.FeeDivSecs)).TotalSeconds)
            ' From here on LastFeeDate holds only the date part; the time of day survives only
            ' through dif.
            LastFeeDate = LastFeeDate.Date

            Select Case MyTariff.DayOrMonthCost
                Case Settings.TarifInfo.TariffPaymentType.Everyday, Settings.TarifInfo.TariffPaymentType.DevideByDaysAtMonth
                    ' Steps back one day when the day's fee time has not yet been reached.
                    Dim day As Integer = If(dif >= 0, 0, 1)
                    Dim FeeDate As Date = LastFeeDate.AddDays(-day)
                    Dim NewFeeDate As Date = FeeDate.AddSeconds(Usr.Billing.FeeDivSecs)
                    ' For a positive FeeDivSecs this holds whenever day = 0, so the result moves
                    ' to the previous day's fee time. With FeeDivSecs = 3600 and LastFeeDate at
                    ' 15:00 on day 10, the result is day 9 at 01:00, or day 10 at 01:00 when
                    ' NoYesterday is set.
                    If (LastFeeDate - NewFeeDate).TotalSeconds < 1 And Not NoYesterday Then NewFeeDate = NewFeeDate.AddDays(-1)
                    Return NewFeeDate
                Case Settings.TarifInfo.TariffPaymentType.Everymonth,
                    Settings.TarifInfo.TariffPaymentType.AtSelectedDay, Settings.TarifInfo.TariffPaymentType.FromCreationDate
                    ' A monthly tariff without a valid personal fee day (1 to 31) simply counts
                    ' back one period from the date part of LastFeeDate. That period is PeriodLen
                    ' days for FreeLen tariffs, otherwise one calendar month.
                    If MyTariff.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.Everymonth Then
                        If Usr.Billing.PersonalFeeDayOfMonth <= 0 Or Usr.Billing.PersonalFeeDayOfMonth > 31 Then
                            Dim PeriodFeeDate As Date = If(MyTariff.DayOrMonth2 = Settings.TarifInfo.TariffPaymentPerion.FreeLen,
                                LastFeeDate.AddDays(-MyTariff.PeriodLen), LastFeeDate.AddMonths(-1))

                            Dim PeriodNewFeeDate As Date = PeriodFeeDate.AddSeconds(Usr.Billing.FeeDivSecs)
                            Return PeriodNewFeeDate
                        End If
                    End If

                    Dim day As Integer = 0
                    If MyTariff.DayOrMonthCost <> Settings.TarifInfo.TariffPaymentType.Everymonth Then
                        ' A fee day of 0 is treated as the 1st, as for the next fee date.
                        If MyTariff.TarifFeeDate = 0 Then MyTariff.TarifFeeDate = 1
                        ' day becomes the fee day of the month: the tariff's selected day for
                        ' AtSelectedDay, or the day the billing was created for FromCreationDate.
                        ' For Everymonth it stays 0 unless a personal day is set below.
                        day = If(MyTariff.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.AtSelectedDay,
                                 MyTariff.TarifFeeDate, Usr.Billing.CreationDate.Day)
                    End If

                    ' A valid personal fee day overrides the tariff's own day for every monthly
                    ' type.
                    If Usr.Billing.PersonalFeeDayOfMonth > 0 And Usr.Billing.PersonalFeeDayOfMonth <= 31 Then
                        day = Usr.Billing.PersonalFeeDayOfMonth
                    End If


                    ' MonthShift picks the month of the previous fee. A fee day still ahead in the
                    ' current month means last month. On the fee day itself, only a moment
                    ' strictly past the fee time (dif > 0) counts for this month. Example: day =
                    ' 15 and the 20th give this month's 15th, while the 10th gives last month's
                    ' 15th.
                    Dim MonthShift As Integer = 0
                    If LastFeeDate.Day < day Then
                        MonthShift = 1
                    ElseIf LastFeeDate.Day = day Then
                        If dif > 0 Then
                            MonthShift = 0
                        Else
                            MonthShift = 1
                        End If
                    Else
                        MonthShift = 0
                    End If

                    Dim LastFeeDate2 As Date = LastFeeDate.AddMonths(-MonthShift)
                    ' AlwaysPrevMonth forces a step back of one month, even when this month's fee
                    ' day has already passed.
                    If day > LastFeeDate.Day Or AlwaysPrevMonth Then LastFeeDate2 = LastFeeDate.AddMonths(-1)

                    ' Fee days beyond the target month's length are clamped to its last day. For
                    ' example, day = 31 with a target of February gives the 28th or the 29th.
                    If day > Date.DaysInMonth(LastFeeDate2.Year, LastFeeDate2.Month) Then day = Date.DaysInMonth(LastFeeDate2.Year, LastFeeDate2.Month)

                    ' Goes to the first of the target month, then moves forward day - 1 days, so
                    ' the result lands on the (clamped) fee day.
                    Dim FeeDate As Date = LastFeeDate2.AddDays(-LastFeeDate2.Day + 1)
                    FeeDate = FeeDate.AddDays(day - 1)

                    Dim NewFeeDate As Date = FeeDate.AddSeconds(Usr.Billing.FeeDivSecs)
                    Return NewFeeDate
            End Select

        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        ' Reached after an exception, and also when the tariff's payment type matches none of the
        ' cases above. The fallback is yesterday at the fee time.
        Return Today.AddDays(-1).AddSeconds(Usr.Billing.FeeDivSecs)
    End Function

    ''' <summary>
    ''' Builds the next scheduled fee for one custom service of the user and returns it. When
    ''' RealAdd is set, it also queues the fee unless one is already queued. Returns Nothing when
    ''' the user has no handler for the service, and also after a logged exception.
    ''' </summary>
    Friend Function AddNextServiceSubscrFee(ByVal Usr As User, ByVal MyService As Settings.CustomServiceInfo,
                                            ByVal RealAdd As Boolean,
                                            ByVal DaysInLastMonthWithNegativeBallance2 As List(Of Date),
                                            ByVal DaysInLastMonthWithPositiveBallance2 As List(Of Date),
                                            Optional PersonalFeeDate As Date = Nothing) As User.BillingInfo.ScheduledPayingInfo

        Try
            ' The per-user service handler supplies the last fee date and the personal fee
            ' algorithm. Without it, no fee can be scheduled.
            Dim CurServiceHandler As CurServiceInfo = FindServiceHandlerFromGUID(Usr, MyService.GUID)
            If IsNothing(CurServiceHandler) Then Return Nothing
            Dim NewFeeDate As Date
            ' A caller-supplied PersonalFeeDate bypasses the next-date calculation. Otherwise the
            ' next date is computed from the handler's last fee date.
            If PersonalFeeDate = Nothing Then
                NewFeeDate = GetNextServiceFeeDateFromDate(Usr, MyService, CurServiceHandler.LastFeeDate,
                                                           DaysInLastMonthWithNegativeBallance2,
                                                           DaysInLastMonthWithPositiveBallance2,
                                                           False, Nothing)
            Else
                NewFeeDate = PersonalFeeDate
            End If
            ' Fee sizes are stored as negative amounts, because the scheduled payment debits the
            ' account.
            Dim spay As Single = -GetPersonalServiceFeeSize(Usr, MyService, CurServiceHandler, NewFeeDate)

            ' Year 1 and year 9999 are the Date minimum and maximum values. A date sitting on
            ' either bound is replaced with the current moment so the fee is not scheduled at a
            ' sentinel date.
            If NewFeeDate.Year = 1 Or NewFeeDate.Year = 9999 Then NewFeeDate = Now

            ' The identifier is a random 7-digit string, which always fits in an Integer. In the
            ' flag argument, VB's And binds tighter than Or. It is therefore true for any positive
            ' handler algorithm, or for AsInService when the user's own algorithm is PercentOf.
            Dim spi As New User.BillingInfo.ScheduledPayingInfo(NewFeeDate, spay, Usr, CInt(GetRandomString(7, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})), User.BillingInfo.ScheduledPayingServiceInitializer.Service,
                MyService.GUID, 0, User.BillingInfo.ScheduledPayingServiceAction.ProcessFee, False,
                False, CurServiceHandler.PersonalFeeAlgoritm > 0 Or CurServiceHandler.PersonalFeeAlgoritm = CurServiceInfo.PersonalFeeAlgoritmType.AsInService And Usr.Billing.PersonalFeeAlgoritm = User.BillingInfo.PersonalFeeOrCreditAlgoritmType.PercentOf, False, False)
            If RealAdd Then
                If Not IsNothing(spi) Then
                    ' PlannedPaySize is recalculated by ProcessNewFee only once MyParams is
                    ' initialized. Before that, the raw size from the constructor is kept.
                    If MyParams.Initialized Then spi.PlannedPaySize =
                        ProcessNewFee(spi, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2,
                                      0, False, False, 0, True, False, 0, False, False, False)

                    ' Scans the queue backwards for a system payment raised by this same service
                    ' (matching GUID). If one is found, the existing entry is rechecked through
                    ' CheckServiceFeeExist. The new spi is then returned without being added, so
                    ' the queue never holds two fees for the service.
                    For i As Integer = Usr.Billing.ScheduledPaying.Count - 1 To 0 Step -1
                        Dim csp As User.BillingInfo.ScheduledPayingInfo = Usr.Billing.ScheduledPaying(i)
                        If Not IsNothing(csp) Then
                            If csp.IsSystemPayment Then
                                If csp.SystemPayInitializer = User.BillingInfo.ScheduledPayingServiceInitializer.Service And
                            csp.DstGUID = MyService.GUID Then
                                    CheckServiceFeeExist(Usr, MyService, DaysInLastMonthWithNegativeBallance2,
                                                         DaysInLastMonthWithPositiveBallance2, False, False, Nothing, Nothing)
                                    Return spi
                                End If
                            End If
                        End If
                    Next

                    ' Only reached when no fee for this service is queued yet.
                    Usr.Billing.ScheduledPaying.Add(spi)
                End If
            End If

            Return spi

        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns a two-slot array: slot 0 holds the standard tariff fee and slot 1 the port fee. Each
    ''' slot is filled only when AddOptions asks for it. Otherwise it stays Nothing. On an exception
    ''' the slots filled so far are returned.
    ''' </summary>
    Friend Function AddNextTariffSubscrFee(ByVal Usr As User, ByVal MyTariff As Settings.TarifInfo,
        ByVal LastFeeDate As Date, ByVal AddOptions() As AddSubscrFeeOptionsInfo,
        ByVal RealAdd As Boolean, ByVal DaysInLastMonthWithNegativeBallance2 As List(Of Date),
        ByVal DaysInLastMonthWithPositiveBallance2 As List(Of Date)) As User.BillingInfo.ScheduledPayingInfo()
        Dim ReturnArray() As User.BillingInfo.ScheduledPayingInfo = New User.BillingInfo.ScheduledPayingInfo() {Nothing, Nothing}
        Try
            Dim NewFeeDate As Date = GetNextTariffFeeDateFromDate(Usr, MyTariff, If(MyTariff.PayTime = Settings.PayTimeInfo.PreFee, LastFeeDate, LastFeeDate))
            ' GetPersonalFeeSize returns the standard fee at index 0 and the port fee at index 1.
            Dim spays() As Decimal = GetPersonalFeeSize(Usr, Nothing, NewFeeDate, False)
            ' Negated, then rounded half away from zero to cents before the conversion to Single.
            ' For example, a Decimal fee of 12.345 becomes -12.35.
            Dim spay As Single = CSng(Math.Round(-spays(0), 2, MidpointRounding.AwayFromZero))
            Dim spay2 As Single = CSng(Math.Round(-spays(1), 2, MidpointRounding.AwayFromZero))

            If NewFeeDate.Year = 1 Or NewFeeDate.Year = 9999 Then NewFeeDate = Now
            ' Array.IndexOf throws when AddOptions is Nothing. The Catch then returns the array
            ' with both slots empty.
            If Array.IndexOf(AddOptions, AddSubscrFeeOptionsInfo.StandartFee) > -1 Then
                Dim spi As New User.BillingInfo.ScheduledPayingInfo(NewFeeDate, spay, Usr, CInt(GetRandomString(7, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})),
                User.BillingInfo.ScheduledPayingServiceInitializer.Tariff,
                MyTariff.GUID, 0, User.BillingInfo.ScheduledPayingServiceAction.ProcessFee, False, False, Usr.Billing.PersonalFeeAlgoritm > 0, False, False)
                If Not IsNothing(spi) Then
                    If RealAdd Then

                        If MyParams.Initialized Then spi.PlannedPaySize =
                            ProcessNewFee(spi, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2,
                                          0, False, False, 0, True, False, 0, False, False, False)


                        ' Any queued tariff ProcessFee system payment counts as a duplicate,
                        ' whatever its GUID. In that case CheckTariffFeeExist is run with a
                        ' one-element options array holding the enum's default value, and the jump
                        ' skips the Add.
                        For i As Integer = Usr.Billing.ScheduledPaying.Count - 1 To 0 Step -1
                            Dim csp As User.BillingInfo.ScheduledPayingInfo = Usr.Billing.ScheduledPaying(i)
                            If Not IsNothing(csp) Then
                                If csp.IsSystemPayment Then
                                    If csp.SystemPayInitializer = User.BillingInfo.ScheduledPayingServiceInitializer.Tariff And
                                csp.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.ProcessFee Then
                                        CheckTariffFeeExist(Usr, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2,
                                                            False, False, Nothing, New AddSubscrFeeOptionsInfo(0) {}, False, False)
                                        GoTo StandartFeeAdded
                                    End If
                                End If
                            End If
                        Next

                        Usr.Billing.ScheduledPaying.Add(spi)
StandartFeeAdded:
                    End If
                End If
                ' spi is returned even when an existing fee blocked the add, so the caller always
                ' gets the computed entry.
                ReturnArray(0) = spi
            End If

            ' The port fee mirrors the standard fee, but it uses the PortPay action and the port
            ' amount from spays(1).
            If Array.IndexOf(AddOptions, AddSubscrFeeOptionsInfo.PortFee) > -1 Then
                Dim spi As New User.BillingInfo.ScheduledPayingInfo(NewFeeDate, spay2, Usr, CInt(GetRandomString(7, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})),
                User.BillingInfo.ScheduledPayingServiceInitializer.Tariff,
                MyTariff.GUID, 0, User.BillingInfo.ScheduledPayingServiceAction.PortPay, False, False, Usr.Billing.PersonalFeeAlgoritm > 0, False, False)
                If Not IsNothing(spi) Then
                    If RealAdd Then
                        If MyParams.Initialized Then spi.PlannedPaySize =
                            ProcessNewFee(spi, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2,
                                          0, False, False, 0, True, False, 0, False, False, False)

                        For i As Integer = Usr.Billing.ScheduledPaying.Count - 1 To 0 Step -1
                            Dim csp As User.BillingInfo.ScheduledPayingInfo = Usr.Billing.ScheduledPaying(i)
                            If Not IsNothing(csp) Then
                                If csp.IsSystemPayment Then
                                    If csp.SystemPayInitializer = User.BillingInfo.ScheduledPayingServiceInitializer.Tariff And
                                csp.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.PortPay Then
                                        ' The existing port fee is rechecked with the PortFee
                                        ' option, the counterpart of the standard-fee check above.
                                        CheckTariffFeeExist(Usr, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2,
                                                            False, False, Nothing, {AddSubscrFeeOptionsInfo.PortFee}, False, False)
                                        GoTo PortFeeAdded
                                    End If
                                End If
                            End If
                        Next

                        Usr.Billing.ScheduledPaying.Add(spi)
PortFeeAdded:
                    End If
                End If
                ReturnArray(1) = spi
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try

        ' A slot is Nothing when its option was not requested, or when an exception was raised
        ' before that slot was filled.
        Return ReturnArray
    End Function

    ''' <summary>
    ''' Builds the description of a service charge from the payment type, the discount kind and the
    ''' scheduled payment. With OnlyReturnComment it returns the plain text. Otherwise it writes the
    ''' charge through WriteServiceSQL with the escaped text and returns an empty string.
    ''' </summary>
    Friend Function WriteServiceMoneyAction(ByVal Act As Settings.CustomServiceInfo.ServicePaymentType,
                                            ByVal Discount As MoneyWriteDiscountInfo, ByVal Usr As User,
                                            ByVal MyService As Settings.CustomServiceInfo,
                                            ByVal PaySize As Single, ByVal CurScheduledPay As User.BillingInfo.ScheduledPayingInfo,
                                            Optional ByVal AddSeconds As Integer = 0,
                                            Optional ByVal OnlyReturnComment As Boolean = False,
                                            Optional ByVal AddComment As String = "") As String
        Try
            Dim strText As String = ""
            ' Index into the Strings table: 182 for ProcessFee and 1450 for Recalculate. Any other
            ' action keeps 182.
            Dim formatIndex As Integer = 182

            Dim MyPrevService As Settings.CustomServiceInfo = Nothing
            ' The previous service is looked up only when PrevGUID is set. Its name is used only
            ' in the Recalculate text.
            If CurScheduledPay.PrevGUID <> 0 Then MyPrevService = FindServiceIndexFromGUID(CurScheduledPay.PrevGUID)

            Select Case CurScheduledPay.SystemPayAction
                Case User.BillingInfo.ScheduledPayingServiceAction.ProcessFee
                    formatIndex = 182
                Case User.BillingInfo.ScheduledPayingServiceAction.Recalculate
                    formatIndex = 1450
            End Select

            ' A WithFee service on a daily-billed tariff is described like a daily service.
            If Act = Settings.CustomServiceInfo.ServicePaymentType.WithFee AndAlso
                (Usr.Billing.Tarif.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.Everyday Or
                 Usr.Billing.Tarif.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.DevideByDaysAtMonth) Then
                Act = Settings.CustomServiceInfo.ServicePaymentType.Everyday
            End If

            Select Case Act
                Case Settings.CustomServiceInfo.ServicePaymentType.Everyday,
                        Settings.CustomServiceInfo.ServicePaymentType.DevideByDaysAtMonth
                    Dim DayShift As Integer = 0
                    ' DayShift2 shifts the printed date by whole days. It adds 1 for PreFee
                    ' services and subtracts 1 when the fee time is below 40000 seconds. Charges
                    ' from entry or manual disable take no shift. For example, PreFee with
                    ' FeeDivSecs 3600 gives 0, and post-fee with 3600 gives -1.
                    If Usr.Billing.FeeDivSecs < 40000 Then DayShift = -1

                    Dim DayShift2 As Integer = CInt(If(MyService.PayTime = Settings.PayTimeInfo.PreFee, 1, 0)) + DayShift
                    If CurScheduledPay.FromEnter Or CurScheduledPay.FromManualDisable Then DayShift2 = 0
                    Select Case Discount
                        Case MoneyWriteDiscountInfo.NoDiscount
                            'сюда ничего не добавляем, ибо за уже расчитаное добавляется дополнительные услуги - перерасчеты, аккаунт может из за этого комплеитно уйти в минус...
                            If PaySize <> 0 Then
                                Dim comment As String = ""
                                If CurScheduledPay.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.ProcessFee Then
                                    ' The printed date is PayDate shifted by DayShift2. The time
                                    ' text " 0:00:00" is then removed, which matches only culture
                                    ' formats that render midnight that way.
                                    Dim month As String = If(Not MyParams.PrintPaymentMonth, Strings(384), CurScheduledPay.PayDate.AddDays(DayShift2).Date.ToString.Replace(" 0:00:00", ""))


                                    ' The returned text is unescaped. The written text below
                                    ' passes the format and the payment's own comment through
                                    ' EscapeString instead.
                                    If OnlyReturnComment Then Return String.Format(Strings(formatIndex), month) &
                                        If(CurScheduledPay.Comment.Trim.Length > 0, " (" & CurScheduledPay.Comment & ")", "")
                                    comment = String.Format(EscapeString(Strings(formatIndex)), month) &
                                            If(CurScheduledPay.Comment.Trim.Length > 0, " (" & EscapeString(CurScheduledPay.Comment) & ")", "")
                                End If

                                ' For actions other than ProcessFee the comment stays empty, but
                                ' the charge is still written.
                                If Not OnlyReturnComment Then WriteServiceSQL(Usr, MyService, PaySize,
                                                                              CurScheduledPay,
                                                                              comment, AddSeconds, AddComment)
                            End If
                        ' BenefitTime writes even a zero PaySize. It appends Strings(1428),
                        ' formatted with an empty argument, after the period text.
                        Case MoneyWriteDiscountInfo.BenefitTime
                            Dim month As String = If(Not MyParams.PrintPaymentMonth, Strings(384), CurScheduledPay.PayDate.AddDays(DayShift2).Date.ToString.Replace(" 0:00:00", ""))

                            If OnlyReturnComment Then Return String.Format(Strings(formatIndex), month) &
                                " " & String.Format(Strings(1428), "") &
                                If(CurScheduledPay.Comment.Trim.Length > 0, " (" & CurScheduledPay.Comment & ")", "")
                            Dim comment As String = String.Format(EscapeString(Strings(formatIndex)), month) &
                                " " & String.Format(Strings(1428), "") &
                                        If(CurScheduledPay.Comment.Trim.Length > 0, " (" & EscapeString(CurScheduledPay.Comment) & ")", "")
                            If Not OnlyReturnComment Then WriteServiceSQL(Usr, MyService, PaySize,
                                                                          CurScheduledPay,
                                                                          comment, AddSeconds,
                                                                          AddComment)
                    End Select

                Case Settings.CustomServiceInfo.ServicePaymentType.AtSelectedDay,
                    Settings.CustomServiceInfo.ServicePaymentType.FromCreationDate,
                    Settings.CustomServiceInfo.ServicePaymentType.Everymonth,
                    Settings.CustomServiceInfo.ServicePaymentType.OneTime,
                    Settings.CustomServiceInfo.ServicePaymentType.WithFee
                    ' Monthly-type services shift by months rather than days: 1 for PreFee, 0
                    ' otherwise or when the charge comes from entry.
                    Dim DayShift As Integer = If(MyService.PayTime = Settings.PayTimeInfo.PreFee, 1, 0)
                    If CurScheduledPay.FromEnter Then DayShift = 0
                    Dim comment As String = ""

                    Dim tm As Date = CurScheduledPay.PayDate.AddMonths(DayShift)
                    ' The period being charged runs from prevFPayDate to tm, which drives the
                    ' month label built below.
                    Dim prevFPayDate As Date = GetPrevServiceFeeDateFromDate(Usr, MyService, tm, True)


                    ' For a charge made on entry, the period is rebuilt around the tariff. With a
                    ' PreFee tariff it runs forward from tm to the next tariff fee date. Otherwise
                    ' it collapses to the single previous fee date.
                    If CurScheduledPay.FromEnter Then
                        If Usr.Billing.Tarif.PayTime = Settings.PayTimeInfo.PreFee Then
                            prevFPayDate = tm
                            tm = GetNextTariffFeeDateFromDate(Usr, Usr.Billing.Tarif, prevFPayDate)
                        Else
                            tm = prevFPayDate
                        End If
                    End If

                    Dim payMonth As String = ""
                    ' A period that spans two months is labelled by its month names. Years are
                    ' added only when either end falls outside the current year.
                    If tm.Month <> prevFPayDate.Month Then
                        ' A period from the 1st of one month to the 1st of the next covers exactly
                        ' one month, so only the first month's name is used.
                        If tm.Day = 1 And prevFPayDate.Day = 1 Then
                            payMonth = GetMonthName(prevFPayDate.Month)
                        Else
                            ' A longer span reads "start - end". For example, the 15th of one
                            ' month to the 15th of the next gives both month names joined by " -
                            ' ".
                            If (tm - prevFPayDate).TotalDays > 1 Then
                                If prevFPayDate.Year <> Today.Year Or tm.Year <> Today.Year Then
                                    payMonth = GetMonthName(prevFPayDate.Month) & " " & prevFPayDate.Year &
                                        " - " & GetMonthName(tm.Month) & " " & tm.Year
                                Else
                                    payMonth = GetMonthName(prevFPayDate.Month) & " - " & GetMonthName(tm.Month)
                                End If
                            Else
                                ' A span of one day or less across a month boundary puts tm's
                                ' month first, joined by a plain hyphen.
                                If prevFPayDate.Year <> Today.Year Or tm.Year <> Today.Year Then
                                    payMonth = GetMonthName(tm.Month) & " " & tm.Year &
                                        "-" & GetMonthName(prevFPayDate.Month) & " " & prevFPayDate.Year
                                Else
                                    payMonth = GetMonthName(tm.Month) & "-" & GetMonthName(prevFPayDate.Month)
                                End If
                            End If
                        End If
                    Else
                        ' Within a single month only the month name is shown, with the year added
                        ' when it is not the current year.
                        payMonth = GetMonthName(prevFPayDate.Month)
                        If tm.Year <> Today.Year Then payMonth &= " " & tm.Year
                    End If


                    Select Case Discount
                        Case MoneyWriteDiscountInfo.NoDiscount
                            If PaySize <> 0 Then
                                If CurScheduledPay.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.ProcessFee Then
                                    ' Without PrintPaymentMonth the period label is replaced by
                                    ' the fixed Strings(1453) text.
                                    Dim mn As String = If(MyParams.PrintPaymentMonth, payMonth, Strings(1453))
                                    If OnlyReturnComment Then Return String.Format(Strings(formatIndex), mn) &
                                        If(CurScheduledPay.Comment.Trim.Length > 0, " (" & CurScheduledPay.Comment & ")", "")
                                    comment = String.Format(EscapeString(Strings(formatIndex)), mn) &
                                        If(CurScheduledPay.Comment.Trim.Length > 0, " (" & EscapeString(CurScheduledPay.Comment) & ")", "")
                                ElseIf CurScheduledPay.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.Recalculate Then
                                    ' A Recalculate entry is described by the previous service's
                                    ' name, or by an empty name when there is none.
                                    Dim mn As String = ""
                                    If Not IsNothing(MyPrevService) Then mn = MyPrevService.Name
                                    If OnlyReturnComment Then Return String.Format(Strings(formatIndex), mn) &
                                        If(CurScheduledPay.Comment.Trim.Length > 0, " (" & CurScheduledPay.Comment & ")", "")

                                    comment = String.Format(EscapeString(Strings(formatIndex)), EscapeString(mn)) &
                                        If(CurScheduledPay.Comment.Trim.Length > 0, " (" & EscapeString(CurScheduledPay.Comment) & ")", "")
                                End If


                                If Not OnlyReturnComment Then WriteServiceSQL(Usr, MyService, PaySize, CurScheduledPay,
                                                                              comment, AddSeconds, AddComment)
                            End If
                        ' The BenefitTime text mirrors the NoDiscount ProcessFee text with the
                        ' Strings(1428) suffix. Unlike NoDiscount, it is built without checking
                        ' PaySize or the action.
                        Case MoneyWriteDiscountInfo.BenefitTime
                            Dim mn As String = If(MyParams.PrintPaymentMonth, payMonth, Strings(1453))
                            If OnlyReturnComment Then Return String.Format(Strings(formatIndex), mn) &
                                " " & String.Format(Strings(1428), "") &
                                If(CurScheduledPay.Comment.Trim.Length > 0, " (" & CurScheduledPay.Comment & ")", "")

                            comment = String.Format(EscapeString(Strings(formatIndex)), mn) &
                                " " & String.Format(Strings(1428), "") &
                                    If(CurScheduledPay.Comment.Trim.Length > 0, " (" & EscapeString(CurScheduledPay.Comment) & ")", "")

                            If Not OnlyReturnComment Then WriteServiceSQL(Usr, MyService, PaySize, CurScheduledPay,
                                                                          comment, AddSeconds, AddComment)
                    End Select
                Case Else
                    ' Unlisted payment types are still charged, under a fixed "Unknown payment"
                    ' comment with no additional comment.
                    If Not OnlyReturnComment Then WriteServiceSQL(Usr, MyService, PaySize, CurScheduledPay, "Unknown payment", AddSeconds, "") Else Return "Unknown payment"
            End Select
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
        ' Reached after every write and after an exception. It is also reached in return-only mode
        ' when no text was built, such as a zero PaySize under NoDiscount.
        Return ""
    End Function
End Class
End Namespace
