Imports System.Data.SqlClient
Imports MikroTikHardware
Imports System.Runtime.Serialization.Formatters.Binary
Imports Ionic.Zip
Imports System.Net.Sockets
Imports Renci.SshNet
Imports MikroTikRouterOS.Core
Imports Newtonsoft
Namespace ZentaLia
Partial Class FeeMonitor
    ''' <summary>
    ''' Builds the fee comment for one scheduled payment and, unless OnlyReturnComment is set,
    ''' writes it through WriteTariffSQL and may reset the user's day or month traffic. With
    ''' OnlyReturnComment it returns the unescaped comment. Otherwise it returns "", and a
    ''' NoDiscount call with a zero amount writes nothing. Each comment version is built twice: once
    ''' plain for display and once with the template and scheduled comment passed through
    ''' EscapeString for SQL.
    ''' </summary>
    Friend Function WriteTariffMoneyAction(ByVal Act As Settings.TarifInfo.TariffPaymentType, ByVal Discount As MoneyWriteDiscountInfo, ByVal Usr As User, ByVal MyTariff As Settings.TarifInfo, ByVal PaySize As Single, ByVal CurScheduledPay As User.BillingInfo.ScheduledPayingInfo, Optional ByVal AddSeconds As Integer = 0, Optional ByVal DateCorrector As Integer = 0, Optional ByVal OnlyReturnComment As Boolean = False) As String
        Try
            Dim ResultString As String = "" '128, 1414, 1418,"Пополнение счета ({1}) {2}"

            ' The template index starts at the plain-fee message and is replaced below according
            ' to SystemPayAction; any other action keeps this default.
            Dim FirstStringIDX As Integer = 182 '"Списание абонентской платы за {0}."

            Dim DestTarif As Settings.TarifInfo = Nothing

            ' A nonzero PrevGUID points to the tariff the user is leaving, and its name is used
            ' only by the Recalculate texts. A zero PrevGUID leaves DestTarif as Nothing.
            If CurScheduledPay.PrevGUID <> 0 Then DestTarif = FindIndexCore.FindTarifIndexFromGUID(CurScheduledPay.PrevGUID)        'Поиск абон. платы из Prev GUID запланированного события

            Select Case CurScheduledPay.SystemPayAction
                Case User.BillingInfo.ScheduledPayingServiceAction.ProcessFee
                    FirstStringIDX = 182
                Case User.BillingInfo.ScheduledPayingServiceAction.PortPay
                    FirstStringIDX = 179
                Case User.BillingInfo.ScheduledPayingServiceAction.Recalculate
                    FirstStringIDX = 176
                    ' NullTarif stands in when no previous tariff was found, so the GUID
                    ' comparison and the later DestTarif.Name calls have an object to read.
                    If IsNothing(DestTarif) Then DestTarif = NullTarif
                    ' A recalculation whose previous and current tariff share a GUID uses a
                    ' separate template instead of the "from X to Y" one.
                    If MyTariff.GUID = DestTarif.GUID Then FirstStringIDX = 1510
                Case User.BillingInfo.ScheduledPayingServiceAction.RecalculatePort
                    FirstStringIDX = 177
                    If IsNothing(DestTarif) Then DestTarif = NullTarif
                    If MyTariff.GUID = DestTarif.GUID Then FirstStringIDX = 1511
            End Select

            Select Case Act

                Case Settings.TarifInfo.TariffPaymentType.Everyday, Settings.TarifInfo.TariffPaymentType.DevideByDaysAtMonth

                    ' When FeeDivSecs is below 40000, this overrides any DateCorrector passed in
                    ' with -1.
                    If Usr.Billing.FeeDivSecs < 40000 Then DateCorrector = -1  'Для правильного позиционирования в отчете, используем предыдущую дату плюс один
                    ' The day offset applied to PayDate in the label. For example, a PreFee tariff
                    ' with FeeDivSecs of 30000 gives 1 + (-1) = 0, and a non-PreFee tariff with
                    ' the same FeeDivSecs gives -1.
                    Dim DateModifier As Integer = If(MyTariff.PayTime = Settings.PayTimeInfo.PreFee, 1, 0) + DateCorrector
                    ' Payments triggered on entry always label the PayDate itself, whatever the
                    ' tariff timing.
                    If CurScheduledPay.FromEnter Then DateModifier = 0

                    Select Case Discount

                        Case MoneyWriteDiscountInfo.BenefitTime
                            ' With PrintPaymentMonth off, a fixed text is shown instead of a date.
                            ' Otherwise the shifted date's ToString has its " 0:00:00" midnight
                            ' part removed, which only matches cultures that print midnight that
                            ' way.
                            Dim PayDateString As String = If(Not MyParams.PrintPaymentMonth, Strings.Item(384), CurScheduledPay.PayDate.AddDays(DateModifier).Date.ToString.Replace(" 0:00:00", "")) '"автоплатеж"

                            ' Uses the same text as the SQL branch below, but without escaping, so
                            ' it can be shown directly.
                            If OnlyReturnComment Then Return String.Format(Strings.Item(FirstStringIDX), PayDateString) & " " & String.Format(Strings.Item(1428), "") & If(CurScheduledPay.Comment.Trim.Length > 0, " (" & CurScheduledPay.Comment & ")", "")

                            Dim Sql As String = String.Format(EscapeString(Strings.Item(FirstStringIDX)), PayDateString) & " " & String.Format(Strings.Item(1428), "") & If(CurScheduledPay.Comment.Trim.Length > 0, " (" & EscapeString(CurScheduledPay.Comment) & ")", "") '"Абон. плата рассчитана по тарифу нулевого трафика."
                            If Not OnlyReturnComment Then WriteTariffSQL(Usr, MyTariff, PaySize, CurScheduledPay, Sql, AddSeconds)

                        Case MoneyWriteDiscountInfo.ZeroTraffic
                            ' Only the wording uses MinTrafficSize rounded to two places; the
                            ' amount written is still PaySize.
                            Dim PaySize2 As Single = Math.Round(MyTariff.MinTrafficSize, 2, MidpointRounding.AwayFromZero)
                            Dim PayDateString As String = If(Not MyParams.PrintPaymentMonth, Strings.Item(384), CurScheduledPay.PayDate.AddDays(DateModifier).Date.ToString.Replace(" 0:00:00", "")) '"автоплатеж"

                            If OnlyReturnComment Then Return String.Format(Strings.Item(FirstStringIDX), PayDateString) & " " & String.Format(Strings.Item(1423), PaySize2) & If(CurScheduledPay.Comment.Trim.Length > 0, " (" & CurScheduledPay.Comment & ")", "")

                            Dim Sql As String = String.Format(EscapeString(Strings.Item(FirstStringIDX)), PayDateString) & " " & String.Format(Strings.Item(1423), PaySize2) & If(CurScheduledPay.Comment.Trim.Length > 0, " (" & EscapeString(CurScheduledPay.Comment) & ")", "") '"Пакет трафика 0Mb."
                            If Not OnlyReturnComment Then WriteTariffSQL(Usr, MyTariff, PaySize, CurScheduledPay, Sql, AddSeconds)

                        Case MoneyWriteDiscountInfo.NoActive
                            Dim PayDateString As String = If(Not MyParams.PrintPaymentMonth, Strings.Item(384), CurScheduledPay.PayDate.AddDays(DateModifier).Date.ToString.Replace(" 0:00:00", "")) '"автоплатеж"

                            ' The inactivity note prints the unshifted PayDate, while the lead-in
                            ' text uses the shifted PayDateString.
                            If OnlyReturnComment Then Return String.Format(Strings.Item(FirstStringIDX), PayDateString) & " " & String.Format(Strings.Item(1424), CurScheduledPay.PayDate.Date.ToString.Replace(" 0:00:00", "")) & If(CurScheduledPay.Comment.Trim.Length > 0, " (" & CurScheduledPay.Comment & ")", "")

                            Dim Sql As String = String.Format(EscapeString(Strings.Item(FirstStringIDX)), PayDateString) & " " & EscapeString(String.Format(Strings.Item(1424), CurScheduledPay.PayDate.Date.ToString.Replace(" 0:00:00", ""))) & If(CurScheduledPay.Comment.Trim.Length > 0, " (" & EscapeString(CurScheduledPay.Comment) & ")", "") '"Пользователь неактивен."
                            If Not OnlyReturnComment Then WriteTariffSQL(Usr, MyTariff, PaySize, CurScheduledPay, Sql, AddSeconds)

                        Case MoneyWriteDiscountInfo.NoDiscount
                            ' In the daily branch a zero amount writes nothing at all, not even a
                            ' comment.
                            If PaySize <> 0 Then

                                Dim Comment As String = ""
                                Select Case CurScheduledPay.SystemPayAction
                                    Case User.BillingInfo.ScheduledPayingServiceAction.ProcessFee, User.BillingInfo.ScheduledPayingServiceAction.PortPay

                                        Dim PayDateString As String = If(Not MyParams.PrintPaymentMonth, Strings.Item(384), CurScheduledPay.PayDate.AddDays(DateModifier).Date.ToString.Replace(" 0:00:00", "")) '"автоплатеж"
                                        If OnlyReturnComment Then Return String.Format(Strings.Item(FirstStringIDX), PayDateString) & If(CurScheduledPay.Comment.Trim.Length > 0, " (" & CurScheduledPay.Comment & ")", "")

                                        Comment = String.Format(EscapeString(Strings.Item(FirstStringIDX)), PayDateString) & If(CurScheduledPay.Comment.Trim.Length > 0, " (" & EscapeString(CurScheduledPay.Comment) & ")", "") '"Пополнение счета (смена тарифа/инициализация {0})." "Абон. плата рассчитана по тарифу нулевого трафика."
                                    Case User.BillingInfo.ScheduledPayingServiceAction.Recalculate, User.BillingInfo.ScheduledPayingServiceAction.RecalculatePort
                                        If OnlyReturnComment Then Return String.Format(Strings.Item(FirstStringIDX), DestTarif.Name, MyTariff.Name) & If(CurScheduledPay.Comment.Trim.Length > 0, " (" & CurScheduledPay.Comment & ")", "")

                                        Comment = String.Format(EscapeString(Strings.Item(FirstStringIDX)), EscapeString(DestTarif.Name), EscapeString(MyTariff.Name)) & If(CurScheduledPay.Comment.Trim.Length > 0, " (" & EscapeString(CurScheduledPay.Comment) & ")", "") '"Пересчет е/з со смены тарифа с {0} на {1}."
                                        ' Clearing Part on the shared scheduled-pay object stops
                                        ' WriteTariffSQL from adding its partial-period suffix to
                                        ' a recalculation row.
                                        CurScheduledPay.Part = False
                                End Select
                                If Not OnlyReturnComment Then WriteTariffSQL(Usr, MyTariff, PaySize, CurScheduledPay, Comment, AddSeconds)
                            End If
                    End Select
                    ' Not binds tighter than Or, so the day traffic is reset unless this came from
                    ' a tariff change. It is still reset on a tariff change when the tariff has
                    ' ResetTrafficAfterSetTarif.
                    If Not OnlyReturnComment Then If Not CurScheduledPay.FromChangeTariff Or MyTariff.ResetTrafficAfterSetTarif Then ResetUserTraffic(Usr, ResetTrafficInfo.DayTraffic, InitiatorType.NoLog, 0, True)

                Case Settings.TarifInfo.TariffPaymentType.AtSelectedDay, Settings.TarifInfo.TariffPaymentType.FromCreationDate, Settings.TarifInfo.TariffPaymentType.Everymonth

                    ' For monthly types the PreFee offset is counted in months, not days, and
                    ' DateCorrector is not used.
                    Dim DateModifier As Integer = If(MyTariff.PayTime = Settings.PayTimeInfo.PreFee, 1, 0)
                    If CurScheduledPay.FromEnter Then DateModifier = 0
                    Dim DatePeriodString As String = ""
                    ' For a PreFee tariff, NextFeeDate is PayDate plus one month, and the previous
                    ' fee date is worked out back from it.
                    Dim NextFeeDate As Date = CurScheduledPay.PayDate.AddMonths(DateModifier)
                    Dim PrevFeeDate As Date = GetPrevTariffFeeDateFromDate(Usr, MyTariff, NextFeeDate, True, False)

                    ' An entry-triggered charge uses the user's current tariff (Usr.Billing.Tarif)
                    ' to decide direction, not MyTariff.
                    If CurScheduledPay.FromEnter Then
                        'Это срабатывание периода по предоплате, он срабатывает на дату следующей оплаты
                        If Usr.Billing.Tarif.PayTime = Settings.PayTimeInfo.PreFee Then
                            ' The charge starts at PayDate (the modifier is 0 here), so the period
                            ' runs forward from it to the following fee date.
                            PrevFeeDate = NextFeeDate
                            NextFeeDate = GetNextTariffFeeDateFromDate(Usr, Usr.Billing.Tarif, PrevFeeDate)
                        Else
                            ' Making both ends equal sends the label into the single-month branch
                            ' below.
                            NextFeeDate = PrevFeeDate
                        End If
                    End If

                    ' The label depends on whether the period crosses a month boundary and,
                    ' further down, on whether either end falls outside the current year.
                    If NextFeeDate.Month <> PrevFeeDate.Month Then
                        ' If both ends fall on day 1 of different months, only the earlier month
                        ' is named, because the period is that whole month.
                        If NextFeeDate.Day = 1 And PrevFeeDate.Day = 1 Then
                            DatePeriodString = GetMonthName(PrevFeeDate.Month)
                        Else
                            ' Next is at least 0.1 day after Prev when the period runs forward,
                            ' and the label prints "Prev - Next". Otherwise the dates are
                            ' reversed, and the label prints Next first, joined by "-" without
                            ' spaces.
                            If (NextFeeDate - PrevFeeDate).TotalDays >= 0.1 Then
                                ' If either end is outside the current year, both ends get their
                                ' year appended.
                                If PrevFeeDate.Year <> Today.Year Or NextFeeDate.Year <> Today.Year Then
                                    DatePeriodString = GetMonthName(PrevFeeDate.Month) & " " & PrevFeeDate.Year & " - " & GetMonthName(NextFeeDate.Month) & " " & NextFeeDate.Year
                                Else
                                    DatePeriodString = GetMonthName(PrevFeeDate.Month) & " - " & GetMonthName(NextFeeDate.Month)
                                End If
                            Else
                                If PrevFeeDate.Year <> Today.Year Or NextFeeDate.Year <> Today.Year Then
                                    DatePeriodString = GetMonthName(NextFeeDate.Month) & " " & NextFeeDate.Year & "-" & GetMonthName(PrevFeeDate.Month) & " " & PrevFeeDate.Year
                                Else
                                    DatePeriodString = GetMonthName(NextFeeDate.Month) & "-" & GetMonthName(PrevFeeDate.Month)
                                End If
                            End If
                        End If
                    Else
                        ' Both ends are in the same month, so one month name is shown, and the
                        ' year is added only when NextFeeDate is not in the current year.
                        DatePeriodString = GetMonthName(PrevFeeDate.Month)
                        If NextFeeDate.Year <> Today.Year Then DatePeriodString = DatePeriodString & " " & NextFeeDate.Year
                    End If

                    Select Case Discount

                        Case MoneyWriteDiscountInfo.BenefitTime
                            ' When PrintPaymentMonth is off, monthly tariffs use fixed text 1453,
                            ' while daily tariffs above use 384.
                            Dim PayDateString As String = If(MyParams.PrintPaymentMonth, DatePeriodString, Strings.Item(1453)) '"автоплатеж"
                            If OnlyReturnComment Then Return String.Format(Strings.Item(FirstStringIDX), PayDateString) & " " & String.Format(Strings.Item(1428), "") & If(CurScheduledPay.Comment.Trim.Length > 0, " (" & CurScheduledPay.Comment & ")", "")

                            Dim Sql As String = String.Format(EscapeString(Strings.Item(FirstStringIDX)), PayDateString) & " " & String.Format(Strings.Item(1428), "") & If(CurScheduledPay.Comment.Trim.Length > 0, " (" & EscapeString(CurScheduledPay.Comment) & ")", "") '"Абон. плата рассчитана по тарифу нулевого трафика."
                            If Not OnlyReturnComment Then WriteTariffSQL(Usr, MyTariff, PaySize, CurScheduledPay, Sql, AddSeconds)
                        Case MoneyWriteDiscountInfo.ZeroTraffic
                            Dim PaySize2 As Single = Math.Round(MyTariff.MinTrafficSize, 2, MidpointRounding.AwayFromZero)
                            Dim PayDateString As String = If(MyParams.PrintPaymentMonth, DatePeriodString, Strings.Item(1453)) '"автоплатеж"
                            If OnlyReturnComment Then Return String.Format(Strings.Item(FirstStringIDX), PayDateString) & " " & String.Format(Strings.Item(1423), PaySize2) & If(CurScheduledPay.Comment.Trim.Length > 0, " (" & CurScheduledPay.Comment & ")", "")

                            Dim Sql As String = String.Format(EscapeString(Strings.Item(FirstStringIDX)), PayDateString) & " " & String.Format(Strings.Item(1423), PaySize2) & If(CurScheduledPay.Comment.Trim.Length > 0, " (" & EscapeString(CurScheduledPay.Comment) & ")", "") '"Пакет трафика 0Mb."
                            If Not OnlyReturnComment Then WriteTariffSQL(Usr, MyTariff, PaySize, CurScheduledPay, Sql, AddSeconds)

                        Case MoneyWriteDiscountInfo.NoActive
                            Dim PayDateString As String = If(MyParams.PrintPaymentMonth, DatePeriodString, Strings.Item(1453)) '"автоплатеж"
                            ' Unlike the daily branch, the inactivity note here reuses the period
                            ' label, not a bare date.
                            If OnlyReturnComment Then Return String.Format(Strings.Item(FirstStringIDX), PayDateString) & " " & String.Format(Strings.Item(1424), PayDateString) & If(CurScheduledPay.Comment.Trim.Length > 0, " (" & CurScheduledPay.Comment & ")", "")

                            Dim Sql As String = String.Format(EscapeString(Strings.Item(FirstStringIDX)), PayDateString) & " " & EscapeString(String.Format(Strings.Item(1424), PayDateString)) & If(CurScheduledPay.Comment.Trim.Length > 0, " (" & EscapeString(CurScheduledPay.Comment) & ")", "") '"Пользователь неактивен."
                            If Not OnlyReturnComment Then WriteTariffSQL(Usr, MyTariff, PaySize, CurScheduledPay, Sql, AddSeconds)

                        Case MoneyWriteDiscountInfo.NoDiscount
                            ' A row is still written for a zero amount when the user has a
                            ' personal fee algorithm, so that charge stays visible in the history.
                            If PaySize <> 0 Or Usr.Billing.PersonalFeeAlgoritm <> 0 Then

                                Dim Comment As String = ""
                                Select Case CurScheduledPay.SystemPayAction
                                    Case User.BillingInfo.ScheduledPayingServiceAction.ProcessFee, User.BillingInfo.ScheduledPayingServiceAction.PortPay

                                        Dim PayDateString As String = If(MyParams.PrintPaymentMonth, DatePeriodString, Strings.Item(1453)) '"автоплатеж"
                                        If OnlyReturnComment Then Return String.Format(Strings.Item(FirstStringIDX), PayDateString) & If(CurScheduledPay.Comment.Trim.Length > 0, " (" & CurScheduledPay.Comment & ")", "")

                                        Comment = String.Format(EscapeString(Strings.Item(FirstStringIDX)), PayDateString) & If(CurScheduledPay.Comment.Trim.Length > 0, " (" & EscapeString(CurScheduledPay.Comment) & ")", "") '"Пополнение счета (смена тарифа/инициализация {0})." "Абон. плата рассчитана по тарифу нулевого трафика."
                                    Case User.BillingInfo.ScheduledPayingServiceAction.Recalculate, User.BillingInfo.ScheduledPayingServiceAction.RecalculatePort
                                        If OnlyReturnComment Then Return String.Format(Strings.Item(FirstStringIDX), DestTarif.Name, MyTariff.Name) & If(CurScheduledPay.Comment.Trim.Length > 0, " (" & CurScheduledPay.Comment & ")", "")

                                        Comment = String.Format(EscapeString(Strings.Item(FirstStringIDX)), EscapeString(DestTarif.Name), EscapeString(MyTariff.Name)) & If(CurScheduledPay.Comment.Trim.Length > 0, " (" & EscapeString(CurScheduledPay.Comment) & ")", "") '"Пересчет е/з со смены тарифа с {0} на {1}."
                                        CurScheduledPay.Part = False
                                End Select
                                If Not OnlyReturnComment Then WriteTariffSQL(Usr, MyTariff, PaySize, CurScheduledPay, Comment, AddSeconds)
                            End If
                    End Select
                    ' Same reset rule as the daily branch, but it resets month traffic.
                    If Not OnlyReturnComment Then If Not CurScheduledPay.FromChangeTariff Or MyTariff.ResetTrafficAfterSetTarif Then ResetUserTraffic(Usr, ResetTrafficInfo.MonthTraffic, InitiatorType.NoLog, 0, True)

                Case Else
                    ' Any other payment type still produces a row, or a returned comment, with the
                    ' fixed English text "Unknown payment".
                    If Not OnlyReturnComment Then WriteTariffSQL(Usr, MyTariff, PaySize, CurScheduledPay, "Unknown payment", AddSeconds) Else Return "Unknown payment"
            End Select

        Catch ex As Exception
            ' A failure at any step, including inside WriteTariffSQL or ResetUserTraffic, is only
            ' logged, and the function falls through to return "".
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Queues one `moneys` row for a tariff charge. PayComment must already be SQL-escaped by the
    ''' caller; WriteTariffMoneyAction does this. The row stores the current balance (actball), the
    ''' amount in both cash and basevalue, and DstGUID as actionsubid.
    ''' </summary>
    Friend Sub WriteTariffSQL(ByVal Usr As User, ByVal MyTariff As Settings.TarifInfo, ByVal PaySize As Single, ByVal CurScheduledPay As User.BillingInfo.ScheduledPayingInfo, ByVal PayComment As String, Optional ByVal AddSeconds As Integer = 0)
        Try
            Dim TarifiedForOn As String = "" '"(Тарифицировано по {0})."
            ' Only regular fee and port charges get the tariff name tag; recalculations already
            ' name both tariffs in their text.
            If CurScheduledPay.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.ProcessFee Or CurScheduledPay.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.PortPay Then
                TarifiedForOn = " (" & Strings.Item(865) & " \'" & EscapeString(MyTariff.Name) & "\')"
            End If
            Dim PaySize2 As String = ""
            ' The amount is converted to Decimal, rounded half away from zero to two places, and
            ' printed with a dot as separator. For example, 150.5 prints as "150,5" in a comma
            ' culture and becomes "150.5".
            PaySize2 = Math.Round(CDec(PaySize), 2, MidpointRounding.AwayFromZero).ToString.Replace(",", ".")

            ' This flag is stored on the caller's scheduled-pay object and is read back straight
            ' away in the comment suffix below.
            CurScheduledPay.ThisIsPersonalFee = Usr.Billing.PersonalFeeAlgoritm > 0
            WaitNewCash(Usr)
            ' The comment column is PayComment, plus string 180 when Part is set. After that comes
            ' string 183 when the fee is personal or Changed (otherwise just a space), then the
            ' tariff tag. The balance is rounded and dot-formatted the same way as the amount.
            AddToSQLStack("INSERT INTO `moneys` (`user_name`,`moneytime`,`cash`,`cash_name`,`value1`,`actball`,`client_login`,`actionid`,`actionsubid`,`corrected`,`basevalue`,`actionsubsubid`,`moneytype`) VALUES ('" & Usr.Autorize.MoneyAccountOrShortGUID & "','" & DateToUNIXtime2(Now) & "', '" & PaySize2 & "','" & EscapeString(MyParams.CurrencyName) & "','" & PayComment & If(CurScheduledPay.Part, Strings.Item(180), "") & If(CurScheduledPay.ThisIsPersonalFee Or CurScheduledPay.Changed, " " & Strings.Item(183), " ") & TarifiedForOn & "','" & Math.Round(CDec(Usr.Billing.Money), 2, MidpointRounding.AwayFromZero).ToString.Replace(",", ".") & "','" & EscapeString(Usr.Autorize.ShortGUID) & "',10,'" & CurScheduledPay.DstGUID & "', 0, '" & PaySize2 & "', '0', 0);", True, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Formats the delayed-fee comment and, when the delayed fee record exists, also runs
    ''' ProcessDelayedFeeActions for it. Each call therefore has that side effect, even when only
    ''' the text is wanted. A missing record gives an empty name in the text.
    ''' </summary>
    Friend Function GetPromisedPaymentSQL(ByVal Usr As User, ByVal CurScheduledPay As User.BillingInfo.ScheduledPayingInfo, ByVal EscString As Boolean) As String
        Try
            Dim PaymentList As Settings.DelayedFeeInfo = FindIndexCore.FindDelayedPayFromGUID(CurScheduledPay.DstGUID)
            Dim PayName As String = ""
            If Not IsNothing(PaymentList) Then
                PayName = PaymentList.Name
                ProcessDelayedFeeActions(Usr, PaymentList)
            End If
            ' With EscString set, the formatted template and the scheduled comment are escaped
            ' separately before being joined, so the result can go straight into SQL.
            If EscString Then Return EscapeString(String.Format(Strings.Item(922), PayName)) & If(CurScheduledPay.Comment.Trim.Length > 0, " (" & EscapeString(CurScheduledPay.Comment) & ")", "") '"Автоплатеж Отложенной оплаты: ""{0}""."
            Return String.Format(Strings.Item(922), PayName) & If(CurScheduledPay.Comment.Trim.Length > 0, " (" & CurScheduledPay.Comment & ")", "") '"Автоплатеж Отложенной оплаты: ""{0}""."
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return ""
    End Function
    ''' <summary>
    ''' Queues the delayed-fee payment row with action id 16 and the user's current tariff GUID as
    ''' actionsubid. Building the comment here triggers the delayed-fee actions, and unlike the fee
    ''' and reservation writers this one also writes zero amounts.
    ''' </summary>
    Friend Sub WritePromisedPaymentSQL(ByVal Usr As User, ByVal CurScheduledPay As User.BillingInfo.ScheduledPayingInfo)
        Try
            Dim Money As Single = CurScheduledPay.PaySize
            Dim Coments As String = GetPromisedPaymentSQL(Usr, CurScheduledPay, True)

            Dim Money2 As String = Math.Round(CDec(Money), 2, MidpointRounding.AwayFromZero).ToString.Replace(",", ".")
            ' Coments is already escaped, because it was requested with EscString True.
            AddToSQLStack("INSERT INTO `moneys` (`user_name`,`moneytime`,`cash`,`cash_name`,`value1`,`actball`,`client_login`,`actionid`,`actionsubid`,`corrected`,`basevalue`,`actionsubsubid`,`moneytype`) VALUES ('" & Usr.Autorize.MoneyAccountOrShortGUID & "','" & DateToUNIXtime2(Now) & "', '" & Money2 & "','" & EscapeString(MyParams.CurrencyName) & "','" & Coments & "','" & Math.Round(CDec(Usr.Billing.Money), 2, MidpointRounding.AwayFromZero).ToString.Replace(",", ".") & "','" & EscapeString(Usr.Autorize.ShortGUID) & "',16, '" & Usr.Billing.Tarif.GUID & "', 0, '" & Money2 & "','',0);", True, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Same text rules as GetPromisedPaymentSQL but with template 838, and without running any
    ''' delayed-fee actions.
    ''' </summary>
    Friend Function GertPromisedPaymentFeeSQLComment(ByVal Usr As User, ByVal CurScheduledPay As User.BillingInfo.ScheduledPayingInfo, ByVal EscString As Boolean) As String
        Try
            Dim PaymentList As Settings.DelayedFeeInfo = FindIndexCore.FindDelayedPayFromGUID(CurScheduledPay.DstGUID)
            Dim PayName As String = ""
            If Not IsNothing(PaymentList) Then PayName = PaymentList.Name
            If EscString Then Return EscapeString(String.Format(Strings.Item(838), PayName)) & If(CurScheduledPay.Comment.Trim.Length > 0, " (" & EscapeString(CurScheduledPay.Comment) & ")", "") '"Автоплатеж Отложенной оплаты: ""{0}""."
            Return String.Format(Strings.Item(838), PayName) & If(CurScheduledPay.Comment.Trim.Length > 0, " (" & CurScheduledPay.Comment & ")", "") '"Автоплатеж Отложенной оплаты: ""{0}""."
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return ""
    End Function
    ''' <summary>
    ''' Queues a delayed-fee charge row with action id 15; a zero PaySize skips the insert entirely.
    ''' </summary>
    Friend Sub WritePromisedPaymentFeeSQL(ByVal Usr As User, ByVal CurScheduledPay As User.BillingInfo.ScheduledPayingInfo)
        Try
            Dim Money As Single = CurScheduledPay.PaySize
            Dim Coments As String = GertPromisedPaymentFeeSQLComment(Usr, CurScheduledPay, True)
            Dim MoneyString As String = ""
            If Money <> 0 Then
                MoneyString = Math.Round(CDec(Money), 2, MidpointRounding.AwayFromZero).ToString.Replace(",", ".")
                AddToSQLStack("INSERT INTO `moneys` (`user_name`,`moneytime`,`cash`,`cash_name`,`value1`,`actball`,`client_login`,`actionid`,`actionsubid`,`corrected`,`basevalue`,`actionsubsubid`,`moneytype`) VALUES ('" & Usr.Autorize.MoneyAccountOrShortGUID & "','" & DateToUNIXtime2(Now) & "', '" & MoneyString & "','" & EscapeString(MyParams.CurrencyName) & "','" & Coments & "','" & Math.Round(CDec(Usr.Billing.Money), 2, MidpointRounding.AwayFromZero).ToString.Replace(",", ".") & "','" & EscapeString(Usr.Autorize.ShortGUID) & "',15, '" & Usr.Billing.Tarif.GUID & "', 0, '" & MoneyString & "','',0);", True, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Looks up the reservation by DstGUID and formats template 1255 with its name, or with an
    ''' empty name if none is found; the comment is escaped when EscString is set.
    ''' </summary>
    Friend Function GetReservSQLComment(ByVal Usr As User, ByVal CurScheduledPay As User.BillingInfo.ScheduledPayingInfo, ByVal EscString As Boolean) As String
        Try
            Dim ReservList As Settings.ReservingInfo = FindIndexCore.FindReservationFromGUID(CurScheduledPay.DstGUID)
            Dim ReservName As String = ""
            If Not IsNothing(ReservList) Then ReservName = ReservList.Name
            If EscString Then Return EscapeString(String.Format(Strings.Item(1255), ReservName)) & If(CurScheduledPay.Comment.Trim.Length > 0, " (" & EscapeString(CurScheduledPay.Comment) & ")", "") '"Списание с импровизированного счета бронирования ""{0}""."
            Return String.Format(Strings.Item(1255), ReservName) & If(CurScheduledPay.Comment.Trim.Length > 0, " (" & CurScheduledPay.Comment & ")", "") '"Списание с импровизированного счета бронирования ""{0}""."
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return ""
    End Function
    ''' <summary>
    ''' Queues a reservation charge with action id 18, skipping zero amounts; actionsubsubid is
    ''' written as the text "0", whereas the other rows write an empty string.
    ''' </summary>
    Friend Sub WriteReservFeeSQL(ByVal Usr As User, ByVal CurScheduledPay As User.BillingInfo.ScheduledPayingInfo)
        Try
            Dim Money As Single = CurScheduledPay.PaySize
            Dim Coments As String = GetReservSQLComment(Usr, CurScheduledPay, True)
            Dim Money2 As String = ""
            If Money <> 0 Then
                Money2 = Math.Round(CDec(Money), 2, MidpointRounding.AwayFromZero).ToString.Replace(",", ".")
                AddToSQLStack("INSERT INTO `moneys` (`user_name`,`moneytime`,`cash`,`cash_name`,`value1`,`actball`,`client_login`,`actionid`,`actionsubid`,`corrected`,`basevalue`,`actionsubsubid`,`moneytype`) VALUES ('" & Usr.Autorize.MoneyAccountOrShortGUID & "','" & DateToUNIXtime2(Now) & "', '" & Money2 & "','" & EscapeString(MyParams.CurrencyName) & "','" & Coments & "','" & Math.Round(CDec(Usr.Billing.Money), 2, MidpointRounding.AwayFromZero).ToString.Replace(",", ".") & "','" & EscapeString(Usr.Autorize.ShortGUID) & "',18, '" & Usr.Billing.Tarif.GUID & "', 0, '" & Money2 & "','" & 0 & "',0);", True, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Looks up the turbo entry by DstGUID and formats its name into template 838, the same entry
    ''' used for the delayed-fee charge comment, escaping when EscString is set.
    ''' </summary>
    Friend Function GetTurboSQLComment(ByVal Usr As User, ByVal CurScheduledPay As User.BillingInfo.ScheduledPayingInfo, ByVal EscString As Boolean) As String
        Try
            Dim ReservList As Settings.TurboInfo = FindIndexCore.FindTurboFromGUID(CurScheduledPay.DstGUID)
            Dim TurboName As String = ""
            If Not IsNothing(ReservList) Then TurboName = ReservList.Name
            If EscString Then Return EscapeString(String.Format(Strings.Item(838), TurboName)) & If(CurScheduledPay.Comment.Trim.Length > 0, " (" & EscapeString(CurScheduledPay.Comment) & ")", "") '"Автоплатеж Отложенной оплаты: ""{0}""."
            Return String.Format(Strings.Item(838), TurboName) & If(CurScheduledPay.Comment.Trim.Length > 0, " (" & CurScheduledPay.Comment & ")", "") '"Автоплатеж Отложенной оплаты: ""{0}""."
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return ""
    End Function

End Class
End Namespace
