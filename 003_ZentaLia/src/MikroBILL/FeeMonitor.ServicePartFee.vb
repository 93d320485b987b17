' Works out what fraction of a service's scheduled charge to bill: 1 means the full fee, and less
' when the account had negative-balance days. It gets that day count from
' GetDaysWithNegativeBallanceOnService and divides it by the length of the billed month.
Imports Renci

Namespace ZentaLia
Partial Class FeeMonitor

    Friend Function CheckServicePartFee(Usr As User, MyService As CustomServiceInfo, CurScheduledPay As User.BillingInfo.ScheduledPayingInfo, DaysInLastMonthWithNegativeBallance2 As List(Of Date), DaysInLastMonthWithPositiveBallance2 As List(Of Date), SVC_Handler As CurServiceInfo) As Single
        Try
            'Проверки если в этот же месяц была сторнированая абонплата
            If CurScheduledPay.FixedSumm Then Return 1
            ' VB's And binds tighter than Or, so this passes for post-paid part fees, for any
            ' recalculation, and for pre-paid part fees only when FromEnter is set.
            If (MyService.PartFee And MyService.PayTime = PayTimeInfo.PostFee) Or CurScheduledPay.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.Recalculate Or (CurScheduledPay.FromEnter And MyService.PartFee And MyService.PayTime = PayTimeInfo.PreFee) Then
                If (MyService.PayAfterDay2 = CustomServiceInfo.ServicePaymentType.AtSelectedDay Or MyService.PayAfterDay2 = CustomServiceInfo.ServicePaymentType.Everymonth Or MyService.PayAfterDay2 = CustomServiceInfo.ServicePaymentType.WithFee _
                   And (Usr.Billing.Tarif.DayOrMonthCost = TarifInfo.TariffPaymentType.AtSelectedDay Or Usr.Billing.Tarif.DayOrMonthCost = TarifInfo.TariffPaymentType.Everymonth)) Then
                    Dim CalcDate As Date = SVC_Handler.StartDate
                    ' The boolean argument is True only for AtSelectedDay or DevideByDaysAtMonth
                    ' tariffs.
                    Dim DaysWithNegativeAccount = GetDaysWithNegativeBallanceOnService(Usr, MyService, CurScheduledPay.PayDate, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, Usr.Billing.Tarif.DayOrMonthCost = TarifInfo.TariffPaymentType.AtSelectedDay Or Usr.Billing.Tarif.DayOrMonthCost = TarifInfo.TariffPaymentType.DevideByDaysAtMonth, CalcDate)

                    Dim DateDiff = 0
                    If CurScheduledPay.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.Recalculate Then
                        ' A recalculation measures against the month before PayDate. For example,
                        ' 30 negative days out of 31 differ by 1, so the fee stays whole.
                        DateDiff = Date.DaysInMonth(CurScheduledPay.PayDate.AddMonths(-1).Year, CurScheduledPay.PayDate.AddMonths(-1).Month)
                        'Если разница в один день то считаем все дни единицей
                        If Math.Abs(DateDiff - DaysWithNegativeAccount) = 1 Then DaysWithNegativeAccount = 0
                    Else
                        ' Pre-paid fees use PayDate's own month, and post-paid fees use the month
                        ' before it.
                        If MyService.PayTime = PayTimeInfo.PreFee Then
                            DateDiff = Date.DaysInMonth(CurScheduledPay.PayDate.Year, CurScheduledPay.PayDate.Month)
                        Else
                            DateDiff = Date.DaysInMonth(CurScheduledPay.PayDate.AddMonths(-1).Year, CurScheduledPay.PayDate.AddMonths(-1).Month)
                        End If

                    End If
                    ' DaysInMonth is at least 28, so the divisor is never zero. For example, 6
                    ' negative days in a 30-day month gives 1 - 6/30 = 0.8.
                    Return 1 - (DaysWithNegativeAccount / DateDiff)
                End If
            End If
        Catch ex As Exception
            ' The error is only logged, then control falls through to charge the full fee.
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return 1
    End Function
End Class
End Namespace
