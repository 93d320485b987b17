' Turns a scheduled service or tariff charge into a readable payment comment and, unless only the
' comment is wanted, records the charge. WriteServiceMoneyAction and WriteTariffMoneyAction pick a
' string-table template from the scheduled action. They then build either a day-based label (one
' date shifted by pre/post-fee and a day corrector) or a month-based label (one month, or a range
' between the previous fee date and the pay date), and add discount wording and the schedule's own
' comment. With OnlyReturnComment set they return that text unescaped. Otherwise they build an
' EscapeString'd copy and hand it to WriteServiceSQL or WriteTariffSQL, and the tariff path then
' resets day or month traffic. WriteTariffSQL formats the amount and balance with a dot separator
' and queues an INSERT into the moneys table through AddToSQLStack.
Imports System.Net.Sockets

Namespace ZentaLia
Partial Class FeeMonitor

#Region "ServiceSQL"
    ''' <summary>
    ''' Builds the comment for one scheduled service charge. When OnlyReturnComment is True it
    ''' returns the plain text and writes nothing; otherwise it writes through WriteServiceSQL and
    ''' returns "". Failures are logged and also give "", so an empty result does not tell a caller
    ''' whether anything was written.
    ''' </summary>
    Friend Function WriteServiceMoneyAction(Act As Settings.CustomServiceInfo.ServicePaymentType, Discount As MoneyWriteDiscountInfo,
                                        Usr As User, MyService As Settings.CustomServiceInfo, PaySize As Single, CurScheduledPay As User.BillingInfo.ScheduledPayingInfo,
                                        Optional AddSeconds As Integer = 0, Optional OnlyReturnComment As Boolean = False, Optional AddComment As String = "") As String
        Try
            Dim TarifComment = ""
            ' String-table index for the comment template, chosen by the scheduled action; any
            ' action other than Recalculate keeps 182.
            Dim ServicePayString As Integer = 182
            Dim CurrentTarif As Settings.CustomServiceInfo = Nothing

            ' The previous service is looked up only when PrevGUID is set; it is used only to put
            ' the old service name into a Recalculate comment, and stays Nothing otherwise.
            If CurScheduledPay.PrevGUID <> 0 Then CurrentTarif = FindIndexCore.FindServiceIndexFromGUID(CurScheduledPay.PrevGUID)

            Select Case CurScheduledPay.SystemPayAction
                Case User.BillingInfo.ScheduledPayingServiceAction.ProcessFee
                    ServicePayString = 182
                Case User.BillingInfo.ScheduledPayingServiceAction.Recalculate
                    ServicePayString = 1450
            End Select

            ' Decides between a date-based label (daily styles) and a month-based label. WithFee
            ' follows the user's tariff: it counts as daily only when the tariff itself is
            ' Everyday or DevideByDaysAtMonth.
            Dim DailyPayment As Boolean = False
            Select Case Act
                Case Settings.CustomServiceInfo.ServicePaymentType.Everyday
                    DailyPayment = True
                Case Settings.CustomServiceInfo.ServicePaymentType.DevideByDaysAtMonth
                    DailyPayment = True
                Case Settings.CustomServiceInfo.ServicePaymentType.AtSelectedDay
                Case Settings.CustomServiceInfo.ServicePaymentType.FromCreationDate
                Case Settings.CustomServiceInfo.ServicePaymentType.Everymonth
                Case Settings.CustomServiceInfo.ServicePaymentType.WithFee
                    If Usr.Billing.Tarif.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.Everyday Or Usr.Billing.Tarif.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.DevideByDaysAtMonth Then
                        DailyPayment = True
                    End If
                Case Settings.CustomServiceInfo.ServicePaymentType.OneTime
                ' For an unrecognised payment type, the charge is still written, with a fixed
                ' "Unknown payment" comment, so the money movement is not lost.
                Case Else
                    If Not OnlyReturnComment Then
                        WriteServiceSQL(Usr, MyService, PaySize, CurScheduledPay, "Unknown payment", AddSeconds, "")
                    Else
                        Return "Unknown payment"
                    End If
                    Return ""
            End Select

            If DailyPayment Then
                Dim AddDays As Integer = 0
                ' When FeeDivSecs is under 40000 the printed date moves one day back. For example,
                ' PreFee with a value of 30000 gives 1 + (-1) = 0, so PayDate is printed as is,
                ' while post-fee gives -1, the day before.
                If Usr.Billing.FeeDivSecs(Nothing) < 40000 Then AddDays = -1

                Dim DaysCorrector As Integer = (If(MyService.PayTime = Settings.PayTimeInfo.PreFee, 1, 0) + AddDays)
                ' Charges that come from entry or from a manual disable always print PayDate
                ' itself, whatever the pay time or FeeDivSecs.
                If CurScheduledPay.FromEnter Or CurScheduledPay.FromManualDisable Then DaysCorrector = 0
                Dim PaymentTime As String

                Select Case Discount
                    Case MoneyWriteDiscountInfo.BenefitTime
                        ' Replace(" 0:00:00", "") strips the midnight time that Date.ToString adds
                        ' in cultures printing it that way; when PrintPaymentMonth is off, string
                        ' 384 is shown instead of a date.
                        PaymentTime = If(MyParams.PrintPaymentMonth, CurScheduledPay.PayDate.AddDays(DaysCorrector).Date.ToString.Replace(" 0:00:00", ""), Strings(384))

                        If OnlyReturnComment Then
                            ' The returned text is not escaped, because it is shown and not put
                            ' into SQL; the branch below builds the same text with EscapeString
                            ' for the database.
                            Return String.Format(Strings(ServicePayString), PaymentTime) & " " & String.Format(Strings(1428), "") & If(CurScheduledPay.Comment.Trim.Length > 0, " (" & CurScheduledPay.Comment & ")", "")
                        Else
                            TarifComment = String.Format(EscapeString(Strings(ServicePayString)), PaymentTime) & " " & String.Format(Strings(1428), "") & If(CurScheduledPay.Comment.Trim.Length > 0, " (" & EscapeString(CurScheduledPay.Comment) & ")", "")

                            If Not OnlyReturnComment Then WriteServiceSQL(Usr, MyService, PaySize, CurScheduledPay, TarifComment, AddSeconds, AddComment)
                        End If
                    ' Discount values other than BenefitTime and NoDiscount match no case here, so
                    ' nothing is written and "" is returned.
                    Case MoneyWriteDiscountInfo.NoDiscount
                        ' A zero-sized charge without a discount is neither written nor described,
                        ' even when only the comment is requested.
                        If PaySize <> 0 Then
                            Dim DetailedPaymentComment As String = ""

                            ' Only ProcessFee gets a dated comment in the daily branch; other
                            ' actions, such as Recalculate, are written with an empty comment.
                            If CurScheduledPay.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.ProcessFee Then
                                PaymentTime = If(MyParams.PrintPaymentMonth, CurScheduledPay.PayDate.AddDays(DaysCorrector).Date.ToString.Replace(" 0:00:00", ""), Strings(384))

                                If OnlyReturnComment Then
                                    Return String.Format(Strings(ServicePayString), PaymentTime) & If(CurScheduledPay.Comment.Trim.Length > 0, " (" & CurScheduledPay.Comment & ")", "")
                                Else
                                    DetailedPaymentComment = String.Format(EscapeString(Strings(ServicePayString)), PaymentTime) & If(CurScheduledPay.Comment.Trim.Length > 0, " (" & EscapeString(CurScheduledPay.Comment) & ")", "")
                                End If
                            End If
                            If Not OnlyReturnComment Then WriteServiceSQL(Usr, MyService, PaySize, CurScheduledPay, DetailedPaymentComment, AddSeconds, AddComment)
                        End If
                End Select
            Else
                ' Month-based branch: a pre-fee service labels the month after PayDate. Here only
                ' FromEnter cancels the shift; FromManualDisable does not, unlike the daily
                ' branch.
                Dim DaysCorrector As Integer = (If(MyService.PayTime = Settings.PayTimeInfo.PreFee, 1, 0))
                If CurScheduledPay.FromEnter Then DaysCorrector = 0

                Dim CurPayDate As String = ""
                Dim NowDate As Date = CurScheduledPay.PayDate.AddMonths(DaysCorrector)
                ' The label covers the span from the previous service fee date, found from
                ' NowDate, up to NowDate.
                Dim NowDateFee As Date = GetPrevServiceFeeDateFromDate(Usr, MyService, NowDate, True)
                ' On entry, a pre-fee tariff makes the span start at NowDate and run to the
                ' tariff's next fee date. Otherwise both ends collapse to the fee date, which
                ' yields a single-month label. The user's tariff, not the service, drives this.
                If CurScheduledPay.FromEnter Then
                    If Usr.Billing.Tarif.PayTime = Settings.PayTimeInfo.PreFee Then
                        NowDateFee = NowDate
                        NowDate = GetNextTariffFeeDateFromDate(Usr, Usr.Billing.Tarif, NowDateFee, False)
                    Else
                        NowDate = NowDateFee
                    End If
                End If
                ' AtSelectedDay services billed on day 1, and spans inside one month, always get a
                ' single month name. Spans that cross months get a range.
                If (Act = Settings.CustomServiceInfo.ServicePaymentType.AtSelectedDay And MyService.ServiceFeeDate = 1) = False And NowDate.Month <> NowDateFee.Month Then
                    ' Two dates both on day 1 name only the fee month. For example, Feb 1 to Mar 1
                    ' gives GetMonthName(2).
                    If NowDate.Day = 1 And NowDateFee.Day = 1 Then
                        CurPayDate &= GetMonthName(NowDateFee.Month)
                    ElseIf (NowDate - NowDateFee).TotalDays > 1 Then
                        ' VB reads this as (Year = Today.Year) = False, so it is True when the
                        ' year differs from the current one.
                        If NowDateFee.Year = Today.Year = False Or NowDate.Year = Today.Year = False Then
                            CurPayDate &= GetMonthName(NowDateFee.Month) + " " + NowDateFee.Year.ToString + " - " + GetMonthName(NowDate.Month) + " " + NowDate.Year.ToString
                        Else
                            CurPayDate &= GetMonthName(NowDateFee.Month) + " - " + GetMonthName(NowDate.Month)
                        End If
                    Else
                        ' When the pay date is not more than a day after the fee date, the order
                        ' is reversed (pay month first), joined by "-" with no spaces.
                        If NowDateFee.Year = Today.Year = False Or NowDate.Year = Today.Year = False Then
                            CurPayDate &= GetMonthName(NowDate.Month) + " " + NowDate.Year.ToString + "-" + GetMonthName(NowDateFee.Month) + " " + NowDateFee.Year.ToString
                        Else
                            CurPayDate &= GetMonthName(NowDate.Month) + "-" + GetMonthName(NowDateFee.Month)
                        End If
                    End If
                Else
                    ' A single month name; the year is added only when NowDate is outside the
                    ' current year.
                    CurPayDate &= GetMonthName(NowDateFee.Month)
                    If NowDate.Year <> Today.Year Then
                        CurPayDate &= " " + NowDate.Year.ToString
                    End If
                End If

                Select Case Discount
                    Case MoneyWriteDiscountInfo.BenefitTime
                        ' When PrintPaymentMonth is off, string 1453 replaces the month label.
                        Dim CurPayDate1 As String = If(MyParams.PrintPaymentMonth, CurPayDate, Strings(1453))
                        If OnlyReturnComment Then
                            Return String.Format(Strings(ServicePayString), CurPayDate1) & " " & String.Format(Strings(1428), "") & If(CurScheduledPay.Comment.Trim.Length > 0, " (" & CurScheduledPay.Comment & ")", "")
                        Else
                            TarifComment = String.Format(EscapeString(Strings(ServicePayString)), CurPayDate1) & " " & String.Format(Strings(1428), "") & If(CurScheduledPay.Comment.Trim.Length > 0, " (" & EscapeString(CurScheduledPay.Comment) & ")", "")

                            If Not OnlyReturnComment Then WriteServiceSQL(Usr, MyService, PaySize, CurScheduledPay, TarifComment, AddSeconds, AddComment)
                        End If
                    Case MoneyWriteDiscountInfo.NoDiscount
                        If PaySize <> 0 Then
                            Dim TarifComment1 As String = ""

                            If CurScheduledPay.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.ProcessFee Then
                                Dim CurPayDate1 As String = If(MyParams.PrintPaymentMonth, CurPayDate, Strings(1453))
                                If OnlyReturnComment Then
                                    Return String.Format(Strings(ServicePayString), CurPayDate1) & If(CurScheduledPay.Comment.Trim.Length > 0, " (" & CurScheduledPay.Comment & ")", "")
                                Else
                                    TarifComment1 = String.Format(EscapeString(Strings(ServicePayString)), CurPayDate1) & If(CurScheduledPay.Comment.Trim.Length > 0, " (" & EscapeString(CurScheduledPay.Comment) & ")", "")
                                End If
                            ElseIf CurScheduledPay.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.Recalculate Then
                                If OnlyReturnComment Then
                                    Return String.Format(Strings(ServicePayString), If(Not IsNothing(CurrentTarif), CurrentTarif.Name, "")) & If(CurScheduledPay.Comment.Trim.Length > 0, " (" & CurScheduledPay.Comment & ")", "")
                                Else
                                    TarifComment1 = String.Format(EscapeString(Strings(ServicePayString)), If(Not IsNothing(CurrentTarif), EscapeString(CurrentTarif.Name), "")) & If(CurScheduledPay.Comment.Trim.Length > 0, " (" & EscapeString(CurScheduledPay.Comment) & ")", "")
                                End If
                            End If
                            ' Actions other than ProcessFee and Recalculate still write the
                            ' charge, with an empty comment.
                            If Not OnlyReturnComment Then WriteServiceSQL(Usr, MyService, PaySize, CurScheduledPay, TarifComment1, AddSeconds, AddComment)
                        End If
                End Select
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
        Return ""
    End Function
#End Region

#Region "TarifSQL"
    ''' <summary>
    ''' Tariff counterpart of WriteServiceMoneyAction. It also handles ZeroTraffic and NoActive
    ''' discounts and port-pay actions, takes the day corrector from the caller, and resets traffic
    ''' after writing. When OnlyReturnComment is True it returns the text and writes nothing;
    ''' otherwise it returns "".
    ''' </summary>
    Friend Function WriteTariffMoneyAction(Act As Settings.TarifInfo.TariffPaymentType, Discount As MoneyWriteDiscountInfo,
                                           Usr As User, MyTariff As Settings.TarifInfo, PaySize As Single, CurScheduledPay As User.BillingInfo.ScheduledPayingInfo,
                                           Optional AddSeconds As Integer = 0, Optional DateCorrector As Integer = 0,
                                           Optional OnlyReturnComment As Boolean = False, Optional NoPortPay As Boolean = False) As String

        Try
            Dim TarifComment = ""
            Dim TarifPayString As Integer = 182
            Dim CurrentTarif As Settings.TarifInfo = Nothing

            ' The previous tariff is needed for Recalculate and RecalculatePort, whose templates
            ' take both the old and the new tariff name.
            If CurScheduledPay.PrevGUID <> 0 Then CurrentTarif = FindIndexCore.FindTarifIndexFromGUID(CurScheduledPay.PrevGUID)

            Select Case CurScheduledPay.SystemPayAction
                Case User.BillingInfo.ScheduledPayingServiceAction.ProcessFee
                    TarifPayString = 182
                Case User.BillingInfo.ScheduledPayingServiceAction.PortPay
                    TarifPayString = 179
                Case User.BillingInfo.ScheduledPayingServiceAction.Recalculate
                    TarifPayString = 176
                    ' With no previous tariff, NullTarif stands in, so the GUID compare below and
                    ' the later name lookup have an object to read.
                    If IsNothing(CurrentTarif) Then
                        CurrentTarif = NullTarif
                    End If
                    ' Recalculating within the same tariff uses template 1510 instead of 176; a
                    ' move from a different tariff keeps 176. The port variant does the same with
                    ' 1511 and 177.
                    If MyTariff.GUID = CurrentTarif.GUID Then
                        TarifPayString = 1510
                    End If
                Case User.BillingInfo.ScheduledPayingServiceAction.RecalculatePort
                    TarifPayString = 177
                    If IsNothing(CurrentTarif) Then
                        CurrentTarif = NullTarif
                    End If
                    If MyTariff.GUID = CurrentTarif.GUID Then
                        TarifPayString = 1511
                    End If
            End Select

            Select Case Act
                Case Settings.TarifInfo.TariffPaymentType.Everyday, Settings.TarifInfo.TariffPaymentType.DevideByDaysAtMonth
                    ' The caller's DateCorrector is kept unless FeeDivSecs is under 40000, which
                    ' forces -1. For example, PreFee with DateCorrector 0 prints PayDate+1 at
                    ' 50000 and PayDate at 30000.
                    If Usr.Billing.FeeDivSecs(Nothing) < 40000 Then DateCorrector = -1

                    Dim DaysCorrector As Integer = (If(MyTariff.PayTime = Settings.PayTimeInfo.PreFee, 1, 0) + DateCorrector)
                    ' Unlike the service path, only FromEnter zeroes the correction here.
                    If CurScheduledPay.FromEnter Then DaysCorrector = 0

                    Dim PaymentTime As String = ""
                    Select Case Discount
                        Case MoneyWriteDiscountInfo.BenefitTime
                            PaymentTime = If(MyParams.PrintPaymentMonth, CurScheduledPay.PayDate.AddDays(DaysCorrector).Date.ToString.Replace(" 0:00:00", ""), Strings(384))

                            If OnlyReturnComment Then
                                Return String.Format(Strings(TarifPayString), PaymentTime) & " " & String.Format(Strings(1428), "") & If(CurScheduledPay.Comment.Trim.Length > 0, " (" & CurScheduledPay.Comment & ")", "")
                            Else
                                TarifComment = String.Format(EscapeString(Strings(TarifPayString)), PaymentTime) & " " & String.Format(Strings(1428), "") & If(CurScheduledPay.Comment.Trim.Length > 0, " (" & EscapeString(CurScheduledPay.Comment) & ")", "")

                                WriteTariffSQL(Usr, MyTariff, PaySize, CurScheduledPay, TarifComment, AddSeconds)
                            End If
                        Case MoneyWriteDiscountInfo.ZeroTraffic
                            ' The minimum traffic size is rounded to two decimals, away from zero
                            ' (0.125 becomes 0.13), before it fills template 1423.
                            Dim MinTrafficCost As Single = Math.Round(MyTariff.MinTrafficSize, 2, MidpointRounding.AwayFromZero)

                            PaymentTime = If(MyParams.PrintPaymentMonth, CurScheduledPay.PayDate.AddDays(DaysCorrector).Date.ToString.Replace(" 0:00:00", ""), Strings(384))

                            If OnlyReturnComment Then
                                Return String.Format(Strings(TarifPayString), PaymentTime) & " " & String.Format(Strings(1423), MinTrafficCost) & If(CurScheduledPay.Comment.Trim.Length > 0, " (" & CurScheduledPay.Comment & ")", "")
                            Else
                                TarifComment = String.Format(EscapeString(Strings(TarifPayString)), PaymentTime) & " " & String.Format(Strings(1423), MinTrafficCost) & If(CurScheduledPay.Comment.Trim.Length > 0, " (" & EscapeString(CurScheduledPay.Comment) & ")", "")

                                WriteTariffSQL(Usr, MyTariff, PaySize, CurScheduledPay, TarifComment, AddSeconds)
                            End If
                        Case MoneyWriteDiscountInfo.NoActive
                            PaymentTime = If(MyParams.PrintPaymentMonth, CurScheduledPay.PayDate.AddDays(DaysCorrector).Date.ToString.Replace(" 0:00:00", ""), Strings(384))

                            If OnlyReturnComment Then
                                ' The NoActive phrase takes PayDate without the day correction,
                                ' while the leading date uses the corrected one, so the two dates
                                ' can differ by a day.
                                Return String.Format(Strings(TarifPayString), PaymentTime) & " " & String.Format(Strings(1424), CurScheduledPay.PayDate.Date.ToString.Replace(" 0:00:00", "")) & If(CurScheduledPay.Comment.Trim.Length > 0, " (" & CurScheduledPay.Comment & ")", "")
                            Else
                                ' The whole formatted 1424 phrase is escaped, date included. The
                                ' 1428 phrase in the other branches is left unescaped.
                                TarifComment = String.Format(EscapeString(Strings(TarifPayString)), PaymentTime) & " " & EscapeString(String.Format(Strings(1424), CurScheduledPay.PayDate.Date.ToString.Replace(" 0:00:00", ""))) & If(CurScheduledPay.Comment.Trim.Length > 0, " (" & EscapeString(CurScheduledPay.Comment) & ")", "")

                                WriteTariffSQL(Usr, MyTariff, PaySize, CurScheduledPay, TarifComment, AddSeconds)
                            End If
                        Case MoneyWriteDiscountInfo.NoDiscount
                            ' In the daily branch a zero PaySize writes nothing. The monthly
                            ' branch below also writes when a personal fee algorithm is set.
                            If PaySize <> 0 Then
                                Dim TarifComment1 As String = ""
                                Select Case CurScheduledPay.SystemPayAction
                                    Case User.BillingInfo.ScheduledPayingServiceAction.ProcessFee, User.BillingInfo.ScheduledPayingServiceAction.PortPay
                                        PaymentTime = If(MyParams.PrintPaymentMonth, CurScheduledPay.PayDate.AddDays(DaysCorrector).Date.ToString.Replace(" 0:00:00", ""), Strings(384))

                                        If OnlyReturnComment Then
                                            Return String.Format(Strings(TarifPayString), PaymentTime) & If(CurScheduledPay.Comment.Trim.Length > 0, " (" & CurScheduledPay.Comment & ")", "")
                                        Else
                                            TarifComment1 = String.Format(EscapeString(Strings(TarifPayString)), PaymentTime) & If(CurScheduledPay.Comment.Trim.Length > 0, " (" & EscapeString(CurScheduledPay.Comment) & ")", "")
                                        End If
                                    Case User.BillingInfo.ScheduledPayingServiceAction.Recalculate, User.BillingInfo.ScheduledPayingServiceAction.RecalculatePort
                                        If OnlyReturnComment Then
                                            ' Recalculate templates take two arguments: the
                                            ' previous tariff name (NullTarif's when none was
                                            ' found) and the new tariff name.
                                            Return String.Format(Strings(TarifPayString), CurrentTarif.Name, MyTariff.Name) & If(CurScheduledPay.Comment.Trim.Length > 0, " (" & CurScheduledPay.Comment & ")", "")
                                        Else
                                            TarifComment1 = String.Format(EscapeString(Strings(TarifPayString)), EscapeString(CurrentTarif.Name), EscapeString(MyTariff.Name)) & If(CurScheduledPay.Comment.Trim.Length > 0, " (" & EscapeString(CurScheduledPay.Comment) & ")", "")

                                            ' Part is cleared before the write, so WriteTariffSQL
                                            ' does not append string 180 to a recalculation row.
                                            CurScheduledPay.Part = False
                                        End If
                                End Select

                                If Not OnlyReturnComment Then WriteTariffSQL(Usr, MyTariff, PaySize, CurScheduledPay, TarifComment1, AddSeconds)
                            End If
                    End Select
                    ' After a real write, daily traffic is reset unless NoPortPay is set, or the
                    ' charge came from a tariff change to a tariff that does not reset traffic.
                    ' With OnlyReturnComment nothing is reset.
                    If Not OnlyReturnComment AndAlso ((Not CurScheduledPay.FromChangeTariff Or MyTariff.ResetTrafficAfterSetTarif) And Not NoPortPay) Then
                        ResetUserTraffic(Usr, ResetTrafficInfo.DayTraffic, InitiatorType.NoLog, 0, True)
                    End If

                Case Settings.TarifInfo.TariffPaymentType.AtSelectedDay, Settings.TarifInfo.TariffPaymentType.FromCreationDate, Settings.TarifInfo.TariffPaymentType.Everymonth
                    Dim DaysCorrector As Integer = (If(MyTariff.PayTime = Settings.PayTimeInfo.PreFee, 1, 0))
                    If CurScheduledPay.FromEnter Then DaysCorrector = 0

                    Dim CurPayDate As String = ""
                    ' For entry charges the span is measured from the current moment instead of
                    ' PayDate; the service path keeps PayDate.
                    Dim NowDate As Date = CurScheduledPay.PayDate.AddMonths(DaysCorrector)
                    If CurScheduledPay.FromEnter Then NowDate = Now
                    ' The tariff's previous fee date before NowDate becomes the start of the month
                    ' span.
                    Dim NowDateFee As Date = GetPrevTariffFeeDateFromDate(Usr, MyTariff, NowDate, True, False)

                    If CurScheduledPay.FromEnter Then
                        If Usr.Billing.Tarif.PayTime = Settings.PayTimeInfo.PreFee Then
                            NowDateFee = NowDate
                            NowDate = GetNextTariffFeeDateFromDate(Usr, Usr.Billing.Tarif, NowDateFee, False)
                        Else
                            NowDate = NowDateFee
                        End If
                    End If


                    ' Besides AtSelectedDay tariffs billed on day 1, a personal fee day of 1 also
                    ' forces a single-month label.
                    If ((Act = Settings.TarifInfo.TariffPaymentType.AtSelectedDay And MyTariff.TarifFeeDate = 1) Or Usr.Billing.PersonalFeeDayOfMonth = 1) = False And NowDate.Month <> NowDateFee.Month Then
                        If NowDate.Day = 1 And NowDateFee.Day = 1 Then
                            CurPayDate &= GetMonthName(NowDateFee.Month)
                        ElseIf (NowDate - NowDateFee).TotalDays >= 0.1 Then
                            If NowDateFee.Year = Today.Year = False Or NowDate.Year = Today.Year = False Then
                                CurPayDate &= GetMonthName(NowDateFee.Month) + " " + NowDateFee.Year.ToString + " - " + GetMonthName(NowDate.Month) + " " + NowDate.Year.ToString
                            Else
                                CurPayDate &= GetMonthName(NowDateFee.Month) + " - " + GetMonthName(NowDate.Month)
                            End If
                        Else
                            If NowDateFee.Year = Today.Year = False Or NowDate.Year = Today.Year = False Then
                                CurPayDate &= GetMonthName(NowDate.Month) + " " + NowDate.Year.ToString + "-" + GetMonthName(NowDateFee.Month) + " " + NowDateFee.Year.ToString
                            Else
                                CurPayDate &= GetMonthName(NowDate.Month) + "-" + GetMonthName(NowDateFee.Month)
                            End If
                        End If
                    Else
                        CurPayDate &= GetMonthName(NowDateFee.Month)
                        If NowDate.Year <> Today.Year Then
                            CurPayDate &= " " + NowDate.Year.ToString
                        End If
                    End If

                    Select Case Discount
                        Case MoneyWriteDiscountInfo.BenefitTime
                            Dim CurPayDate1 As String = If(MyParams.PrintPaymentMonth, CurPayDate, Strings(1453))

                            If OnlyReturnComment Then
                                Return String.Format(Strings(TarifPayString), CurPayDate1) & " " & String.Format(Strings(1428), "") & If(CurScheduledPay.Comment.Trim.Length > 0, " (" & CurScheduledPay.Comment & ")", "")
                            Else
                                TarifComment = String.Format(EscapeString(Strings(TarifPayString)), CurPayDate1) & " " & String.Format(Strings(1428), "") & If(CurScheduledPay.Comment.Trim.Length > 0, " (" & EscapeString(CurScheduledPay.Comment) & ")", "")

                                WriteTariffSQL(Usr, MyTariff, PaySize, CurScheduledPay, TarifComment, AddSeconds)
                            End If
                        Case MoneyWriteDiscountInfo.ZeroTraffic
                            Dim MinTrafficCost As Single = Math.Round(MyTariff.MinTrafficSize, 2, MidpointRounding.AwayFromZero)

                            Dim CurPayDate1 As String = If(MyParams.PrintPaymentMonth, CurPayDate, Strings(1453))

                            If OnlyReturnComment Then
                                Return String.Format(Strings(TarifPayString), CurPayDate1) & " " & String.Format(Strings(1423), MinTrafficCost) & If(CurScheduledPay.Comment.Trim.Length > 0, " (" & CurScheduledPay.Comment & ")", "")
                            Else
                                TarifComment = String.Format(EscapeString(Strings(TarifPayString)), CurPayDate1) & " " & String.Format(Strings(1423), MinTrafficCost) & If(CurScheduledPay.Comment.Trim.Length > 0, " (" & EscapeString(CurScheduledPay.Comment) & ")", "")

                                WriteTariffSQL(Usr, MyTariff, PaySize, CurScheduledPay, TarifComment, AddSeconds)
                            End If
                        Case MoneyWriteDiscountInfo.NoActive
                            Dim CurPayDate1 As String = If(MyParams.PrintPaymentMonth, CurPayDate, Strings(1453))

                            If OnlyReturnComment Then
                                ' For NoActive, the same month label fills both the leading
                                ' template and the 1424 phrase.
                                Return String.Format(Strings(TarifPayString), CurPayDate1) & " " & String.Format(Strings(1424), CurPayDate1) & If(CurScheduledPay.Comment.Trim.Length > 0, " (" & CurScheduledPay.Comment & ")", "")
                            Else
                                TarifComment = String.Format(EscapeString(Strings(TarifPayString)), CurPayDate1) & " " & EscapeString(String.Format(Strings(1424), CurPayDate1)) & If(CurScheduledPay.Comment.Trim.Length > 0, " (" & EscapeString(CurScheduledPay.Comment) & ")", "")

                                WriteTariffSQL(Usr, MyTariff, PaySize, CurScheduledPay, TarifComment, AddSeconds)
                            End If
                        Case MoneyWriteDiscountInfo.NoDiscount
                            ' A personal fee algorithm makes even a zero-sized charge get written,
                            ' so the period still shows in the money history.
                            If PaySize <> 0 Or CInt(Usr.Billing.PersonalFeeAlgoritm) <> 0 Then
                                Dim TarifComment1 As String = ""
                                Select Case CurScheduledPay.SystemPayAction
                                    Case User.BillingInfo.ScheduledPayingServiceAction.ProcessFee, User.BillingInfo.ScheduledPayingServiceAction.PortPay
                                        Dim CurPayDate1 As String = If(MyParams.PrintPaymentMonth, CurPayDate, Strings(1453))
                                        If OnlyReturnComment Then
                                            Return String.Format(Strings(TarifPayString), CurPayDate1) & If(CurScheduledPay.Comment.Trim.Length > 0, " (" & CurScheduledPay.Comment & ")", "")
                                        Else
                                            TarifComment1 = String.Format(EscapeString(Strings(TarifPayString)), CurPayDate1) & If(CurScheduledPay.Comment.Trim.Length > 0, " (" & EscapeString(CurScheduledPay.Comment) & ")", "")
                                        End If
                                    Case User.BillingInfo.ScheduledPayingServiceAction.Recalculate, User.BillingInfo.ScheduledPayingServiceAction.RecalculatePort
                                        If OnlyReturnComment Then
                                            Return String.Format(Strings(TarifPayString), CurrentTarif.Name, MyTariff.Name) & If(CurScheduledPay.Comment.Trim.Length > 0, " (" & CurScheduledPay.Comment & ")", "")
                                        Else
                                            TarifComment1 = String.Format(EscapeString(Strings(TarifPayString)), EscapeString(CurrentTarif.Name), EscapeString(MyTariff.Name)) & If(CurScheduledPay.Comment.Trim.Length > 0, " (" & EscapeString(CurScheduledPay.Comment) & ")", "")

                                            CurScheduledPay.Part = False
                                        End If
                                End Select

                                If Not OnlyReturnComment Then WriteTariffSQL(Usr, MyTariff, PaySize, CurScheduledPay, TarifComment1, AddSeconds)
                            End If
                    End Select
                    ' Same rule as the daily branch, but the month traffic counter is reset.
                    If Not OnlyReturnComment AndAlso ((Not CurScheduledPay.FromChangeTariff Or MyTariff.ResetTrafficAfterSetTarif) And Not NoPortPay) Then
                        ResetUserTraffic(Usr, ResetTrafficInfo.MonthTraffic, InitiatorType.NoLog, 0, True)
                    End If
                ' Any other tariff payment type is written with a fixed "Unknown payment" comment
                ' and no traffic reset, or that text is returned when only the comment is wanted.
                Case Else
                    If Not OnlyReturnComment Then
                        WriteTariffSQL(Usr, MyTariff, PaySize, CurScheduledPay, "Unknown payment", AddSeconds)
                    Else
                        Return "Unknown payment"
                    End If
            End Select
        Catch ex As Exception
            ' Errors are logged and the function falls through to return "", the same value as a
            ' successful write.
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Queues one moneys row for a tariff charge. PayComment goes into the SQL as it is, so callers
    ''' pass text that has already been through EscapeString, as WriteTariffMoneyAction does.
    ''' </summary>
    Friend Sub WriteTariffSQL(Usr As User, MyTariff As Settings.TarifInfo, PaySize As Single, CurScheduledPay As User.BillingInfo.ScheduledPayingInfo, PayComment As String, Optional AddSeconds As Integer = 0)

        Try
            Dim TarifDetails As String = ""
            ' Only fee and port-pay rows name the tariff; the \' sequences keep quotes around the
            ' name inside the single-quoted SQL literal.
            If (CurScheduledPay.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.ProcessFee Or CurScheduledPay.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.PortPay) Then
                TarifDetails = " (" & Strings(865) & " \'" & EscapeString(MyTariff.Name) & "\')"
            End If

            Dim StrPaySize As String = ""
            ' The amount is converted to Decimal, rounded to two places, and any comma is turned
            ' into a dot, so the SQL number does not depend on the culture's decimal separator.
            ' For example, 3.456 becomes "3.46" even where ToString would give "3,46".
            StrPaySize = Math.Round(New Decimal(PaySize), 2, MidpointRounding.AwayFromZero).ToString.Replace(",", ".")

            ' A personal fee, or a schedule marked Changed, adds string 183 to the stored comment.
            CurScheduledPay.ThisIsPersonalFee = (CInt(Usr.Billing.PersonalFeeAlgoritm) > 0)

            ' Runs before the row is built; the actball column then reads Usr.Billing.Money as it
            ' stands after this call.
            WaitNewCash(Usr)
            ' cash and basevalue both get the rounded amount; actionid is fixed at 10, and
            ' actionsubid carries the schedule's DstGUID. The comment is PayComment, then string
            ' 180 for partial charges, then string 183 or a space, then the tariff details.
            AddToSQLStack("INSERT INTO `moneys` (`user_name`,`moneytime`,`cash`,`cash_name`,`value1`,`actball`,`client_login`,`actionid`,`actionsubid`,`corrected`,`basevalue`,`actionsubsubid`,`moneytype`) VALUES ('" & Usr.Autorize.MoneyAccountOrShortGUID & "','" & DateToUNIXtime2(Now) & "', '" & StrPaySize & "','" & EscapeString(MyParams.CurrencyName) & "','" & PayComment & If(CurScheduledPay.Part, Strings(180), "") & If(CurScheduledPay.ThisIsPersonalFee Or CurScheduledPay.Changed, " " & Strings(183), " ") & TarifDetails & "','" & Math.Round(New Decimal(Usr.Billing.Money), 2, MidpointRounding.AwayFromZero).ToString.Replace(",", ".") & "','" & EscapeString(Usr.Autorize.ShortGUID) & "',10,'" & CurScheduledPay.DstGUID & "', 0, '" & StrPaySize & "', '0', 0);", True, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)

        Catch ex As Exception
            ' A failure here is only logged, so the charge row is not queued and the caller gets
            ' no signal.
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
#End Region

End Class
End Namespace
