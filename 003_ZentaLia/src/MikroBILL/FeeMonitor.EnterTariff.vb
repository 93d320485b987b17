' Sets up a user's billing when they enter a tariff, whether new or changed. Existing scheduled
' tariff charges are looked up first, and the charge amounts are taken from them or recomputed.
' The method then branches on the tariff's cost type (selected day, every month or other) and on
' whether it charges before or after the period. Before-period tariffs create and process a pair
' of scheduled charges, a fee and a port payment. After-period tariffs only reset the fee dates.
' At the end the replaced scheduled entries are removed and the scheduled charges are checked
' again.
Namespace ZentaLia
Partial Class FeeMonitor

    ''' <summary>
    ''' The two date lists belong to the caller and are changed in place in several branches, so the
    ''' caller sees the added, removed or replaced days. Any exception is logged and swallowed, and
    ''' changes already made to Usr stay in place.
    ''' </summary>
    Public Sub EnterTariffAction(Usr As User, MyNewTariff As Settings.TarifInfo, MyPrevTariff As Settings.TarifInfo, DaysInLastMonthWithNegativeBallance2 As List(Of Date), DaysInLastMonthWithPositiveBallance2 As List(Of Date), FromCreate As Boolean, Optional NoPortPay As Boolean = False, Optional FromChangeTariff As Boolean = False, Optional NoWaitCash As Boolean = False, Optional FromUnblock As Boolean = False)
        Try
            ' Becomes 1 when a port payment exists. It is then added to the 2 and 3 passed to
            ' ProcessNewFee, shifting both values by one.
            Dim waitNextRedirectCheck = 0
            ' Index 0 holds the fee amount and index 1 holds the port payment amount, both with
            ' the sign flipped relative to ScheduledPayingInfo.PaySize.
            Dim PaySize(1) As Single
            Dim ExistScheduledPaying() As User.BillingInfo.ScheduledPayingInfo = BG_Fee.CheckTariffFeeExist(Usr, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, False, False, Nothing, Nothing, False, False, Nothing, FromUnblock, False)
            Dim ExistScheduledPayingCount = 0

            ' Slot 0 of the lookup is treated as the fee entry and slot 1 as the port entry.
            ' Either slot may be missing or Nothing, so each is counted separately.
            If ExistScheduledPaying.Length > 0 Then
                If Not IsNothing(ExistScheduledPaying(0)) Then
                    PaySize(0) = -ExistScheduledPaying(0).PaySize
                    ExistScheduledPayingCount += 1
                End If
            End If
            If ExistScheduledPaying.Length > 1 Then
                If Not IsNothing(ExistScheduledPaying(1)) Then
                    PaySize(1) = -ExistScheduledPaying(1).PaySize
                    ExistScheduledPayingCount += 1
                End If
            End If

            ' Existing amounts are kept only when both scheduled entries were found and the tariff
            ' has not changed. Otherwise the whole array is replaced by GetPersonalFeeSize for the
            ' new tariff. Kept amounts survive unchanged because they are negated here and negated
            ' back when the new entries are built.
            If Not (ExistScheduledPayingCount >= 2 And MyPrevTariff.GUID = MyNewTariff.GUID) Then PaySize = GetPersonalFeeSize(Usr, MyNewTariff, Nothing, False, False, False)
            If PaySize(1) <> 0 Then waitNextRedirectCheck = 1

            Dim RemoveOldScheduled1 = False
            Dim RemoveOldScheduled2 = False
            ' A real tariff change to a non-archived tariff clears the blocked-for-no-money flag.
            ' Re-entering the same tariff leaves the flag as it was.
            If MyPrevTariff.GUID <> MyNewTariff.GUID And Not MyNewTariff.Archive Then Usr.Billing.BlockedWithNoMoney = False
            If MyNewTariff.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.AtSelectedDay Then
                If MyNewTariff.PayTime = Settings.PayTimeInfo.PreFee Then
' Every-month before-period tariffs with a personal fee day of 0 to 31 also jump here, so they are
' billed like selected-day tariffs.
L00060:
                    Dim PaySizeIn = PaySize(0)
                    Dim PayPortSize = PaySize(1)
                    Dim PrevDate As Date = BG_Fee.GetPrevTariffFeeDateFromDate(Usr, MyNewTariff, Now, False, False)
                    WaitNewCash(Usr)
                    ' The fee entry is dated now and its amount is rounded to 2 decimals. Halfway
                    ' values round away from zero rather than to even. The entry's id is 7 random
                    ' decimal digits.
                    Dim p1 As New User.BillingInfo.ScheduledPayingInfo(Now, Math.Round(-PaySizeIn, 2, MidpointRounding.AwayFromZero), Usr, GetRandomString(7, {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9"}), User.BillingInfo.ScheduledPayingServiceInitializer.Tariff, MyNewTariff.GUID, Nothing, User.BillingInfo.ScheduledPayingServiceAction.ProcessFee, False, False, Usr.Billing.PersonalFeeAlgoritm > 0, False, False)
                    Dim pPort As New User.BillingInfo.ScheduledPayingInfo(Now, Math.Round(-PayPortSize, 2, MidpointRounding.AwayFromZero), Usr, GetRandomString(7, {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9"}), User.BillingInfo.ScheduledPayingServiceInitializer.Tariff, MyNewTariff.GUID, Nothing, User.BillingInfo.ScheduledPayingServiceAction.PortPay, False, False, Usr.Billing.PersonalFeeAlgoritm > 0, False, False)
                    p1.FromChangeTariff = FromChangeTariff
                    pPort.FromChangeTariff = FromChangeTariff
                    p1.FromEnter = True
                    pPort.FromEnter = True
                    If FromCreate Then
                        p1.FromCreate = True
                        pPort.FromCreate = True
                    End If
                    ' When the user is new or the tariff bills partially, every day from the
                    ' previous fee date up to yesterday is marked negative and removed from the
                    ' positive list. For example, a previous fee date on the 10th with today the
                    ' 13th marks the 10th, 11th and 12th. Today is excluded because the loop stops
                    ' when the difference reaches 0.
                    If FromCreate Or MyNewTariff.PartPay Or MyNewTariff.PartPayAfterBlock Then
                        Dim CalcDate As Date = PrevDate.Date
                        Dim CurDate As Date = Today
                        ' If at least a full month has passed since the previous fee date (counted
                        ' by that date's month length), the lists are left untouched.
                        If (CurDate - CalcDate).TotalDays >= DateTime.DaysInMonth(PrevDate.Year, PrevDate.Month) Then
                            'Do Nothing
                        Else
                            While (CurDate - CalcDate).TotalDays > 0
                                If DaysInLastMonthWithNegativeBallance2.IndexOf(CalcDate) < 0 Then DaysInLastMonthWithNegativeBallance2.Add(CalcDate)
                                DaysInLastMonthWithPositiveBallance2.Remove(CalcDate)
                                CalcDate = CalcDate.AddDays(1)
                            End While
                        End If
                    End If
                    ' An active user does not count today as a negative-balance day.
                    If Usr.Billing.StatusON Then DaysInLastMonthWithNegativeBallance2.Remove(Today)
                    p1.DoProcessCurDate = False
                    pPort.DoProcessCurDate = False
                    ' The charge is prorated on the first payment in a tariff unless full payment
                    ' is required, and also for tariffs that bill partially after a block. The
                    ' factor is the unused share of the current period.
                    If (Not MyNewTariff.AlwaysFullPay And Usr.Billing.PaysCountInCurTariff = 0) Or (MyNewTariff.PartPayAfterBlock And (Usr.Billing.PaysCountInCurTariff > 0 Or Not MyNewTariff.AlwaysFullPay)) Then
                        Dim NextDate = BG_Fee.GetNextTariffFeeDateFromDate(Usr, MyNewTariff, PrevDate, False)
                        Dim FullLen As Integer = (NextDate - PrevDate).TotalDays
                        Dim UsedLen As Integer = Math.Floor((Now - PrevDate).TotalDays)
                        ' Example: a 30-day period with 10 whole days used gives (30-10)/30 ≈
                        ' 0.667. The conversions to Integer round the day counts. A zero-length
                        ' period divides by a Double, which yields infinity or NaN rather than an
                        ' exception, and fails the range test below.
                        Dim CurPaymentK As Single = CSng((FullLen - UsedLen) / CDbl(FullLen))
                        ' The factor is applied only when it lies strictly between 0 and 1.
                        ' Entering on the fee day gives 1, and entering past the next fee date
                        ' gives 0 or less, so both cases use the unscaled amount.
                        If CurPaymentK > 0 And CurPaymentK < 1 Then
                            p1.UsePersonalPaymentK = True
                            p1.PersonalPaymentK = CurPaymentK
                            pPort.UsePersonalPaymentK = True
                            pPort.PersonalPaymentK = CurPaymentK
                        End If
                    End If
                    ' The port payment is processed before the fee. NoPortPay skips it and leaves
                    ' the old port entry in place.
                    If Not NoPortPay Then
                        BG_Fee.ProcessNewFee(pPort, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, 3 + waitNextRedirectCheck, True, False, Nothing, False, False, Nothing, NoWaitCash, False, False, False, NoPortPay)
                        RemoveOldScheduled2 = True
                    End If
                    ' Setting the removal flags only after ProcessNewFee returns means that if
                    ' processing throws, the old scheduled entries are kept.
                    BG_Fee.ProcessNewFee(p1, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, 2 + waitNextRedirectCheck, True, False, Nothing, False, False, Nothing, NoWaitCash, False, False, False, NoPortPay)
                    RemoveOldScheduled1 = True
                Else
                    ' For after-period tariffs on a selected day, the negative list is rebuilt to
                    ' cover every day from the previous fee date through today inclusive. The
                    ' positive list is left alone.
                    Dim PrevDate As Date = BG_Fee.GetPrevTariffFeeDateFromDate(Usr, MyNewTariff, Now, False, False)
                    DaysInLastMonthWithNegativeBallance2.Clear()
                    Dim CalcDate As Date = PrevDate.Date
                    Dim CurDate As Date = Today
                    While (CurDate - CalcDate).TotalDays >= 0
                        If DaysInLastMonthWithNegativeBallance2.IndexOf(CalcDate) < 0 Then DaysInLastMonthWithNegativeBallance2.Add(CalcDate)
                        CalcDate = CalcDate.AddDays(1)
                    End While
                    If Usr.Billing.StatusON Then DaysInLastMonthWithNegativeBallance2.Remove(Today)
                    Dim ExistScheduledPayingPostFee() As User.BillingInfo.ScheduledPayingInfo = BG_Fee.CheckTariffFeeExist(Usr, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, False, False, Nothing, Nothing, False, False, Nothing, False, False)
                    ' FeeDate and FeeTime restart at this moment, and clearing PrevProcessFee
                    ' drops any remembered previous processing.
                    Usr.Billing.FeeDate = Now
                    Usr.Billing.FeeTime = Now
                    PrevProcessFee = Nothing
                End If

            ElseIf MyNewTariff.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.Everymonth Then

                If MyNewTariff.PayTime = Settings.PayTimeInfo.PreFee Then

                    If Usr.Billing.PersonalFeeDayOfMonth > -1 And Usr.Billing.PersonalFeeDayOfMonth <= 31 Then
                        GoTo L00060
                    End If

                    ' This path is reached only when no personal fee day in 0 to 31 is set.
                    Dim PaySizeIn = PaySize(0)
                    Dim PayPortSize = PaySize(1)

                    PaySizeIn = TrimDigit(-PaySizeIn, 2)
                    PayPortSize = TrimDigit(-PayPortSize, 2)
                    WaitNewCash(Usr)

                    ' The period start is the last fee date shifted by the user's FeeDivSecs
                    ' offset. The check below uses FeeTime instead when the user's current tariff
                    ' has a free-length period shorter than one day.
                    Dim PrevDate As Date = Usr.Billing.FeeDate.AddSeconds(Usr.Billing.FeeDivSecs(Nothing))

                    If Usr.Billing.Tarif.DayOrMonth2 = Settings.TarifInfo.TariffPaymentPerion.FreeLen And Usr.Billing.Tarif.PeriodLen < 1 And Usr.Billing.Tarif.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.Everymonth Then
                        PrevDate = Usr.Billing.FeeTime
                    End If

                    Dim PaymentPeriodeInDays As Integer = MyNewTariff.PeriodLen
                    ' Date-to-date periods take their length from the month of FeeDate, for
                    ' example 28 days for a February fee date.
                    If MyNewTariff.DayOrMonth2 = Settings.TarifInfo.TariffPaymentPerion.DateToDate Then PaymentPeriodeInDays = DateTime.DaysInMonth(Usr.Billing.FeeDate.Year, Usr.Billing.FeeDate.Month)

                    ' A year before 2000 is treated as an unset fee date, and billing starts from
                    ' now.
                    If PrevDate.Year < 2000 Then PrevDate = Now

                    ' If more than one whole period has passed, the start is recalculated from the
                    ' tariff schedule, plus one second. This is skipped for free-length periods
                    ' under one day.
                    If (Now - PrevDate).TotalDays > PaymentPeriodeInDays And (MyNewTariff.DayOrMonth2 <> Settings.TarifInfo.TariffPaymentPerion.FreeLen Or MyNewTariff.PeriodLen >= 1) Then
                        PrevDate = GetPrevTariffFeeDateFromDate(Usr, MyNewTariff, Now, False, False).AddSeconds(1)
                    End If


                    Dim NextFeeDate = GetNextTariffFeeDateFromDate(Usr, MyNewTariff, PrevDate, False)
                    ' If the next fee date is already past, the start moves forward to it. This
                    ' happens once only, so it advances by at most one period.
                    If (Now - NextFeeDate).TotalSeconds > 0 Then PrevDate = NextFeeDate

                    Dim p1 As New User.BillingInfo.ScheduledPayingInfo(PrevDate, PaySizeIn, Usr, GetRandomString(7, {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9"}), User.BillingInfo.ScheduledPayingServiceInitializer.Tariff, MyNewTariff.GUID, Nothing, User.BillingInfo.ScheduledPayingServiceAction.ProcessFee, False, False, Usr.Billing.PersonalFeeAlgoritm > 0, False, False)
                    Dim pPort As New User.BillingInfo.ScheduledPayingInfo(PrevDate, PayPortSize, Usr, GetRandomString(7, {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9"}), User.BillingInfo.ScheduledPayingServiceInitializer.Tariff, MyNewTariff.GUID, Nothing, User.BillingInfo.ScheduledPayingServiceAction.PortPay, False, False, Usr.Billing.PersonalFeeAlgoritm > 0, False, False)

                    ' Every branch sets the payment factor to 1. The exception is the after-N-days
                    ' part-pay branch: when fewer than PartPayAfterDays days have passed, the
                    ' entries keep whatever factor they were constructed with.
                    If MyNewTariff.PartPay Then
                        If MyNewTariff.PartPayType = Settings.TarifInfo.PartPayTypeInfo.AfterNdays Then
                            If (Now - PrevDate).TotalDays >= MyNewTariff.PartPayAfterDays Then
                                Dim CurK As Single = 1
                                p1.UsePersonalPaymentK = True
                                p1.PersonalPaymentK = CurK
                                pPort.UsePersonalPaymentK = True
                                pPort.PersonalPaymentK = CurK
                            End If
                        Else
                            Dim CurK As Single = 1
                            p1.UsePersonalPaymentK = True
                            p1.PersonalPaymentK = CurK
                            pPort.UsePersonalPaymentK = True
                            pPort.PersonalPaymentK = CurK
                        End If
                    Else
                        Dim CurK As Single = 1
                        p1.UsePersonalPaymentK = True
                        p1.PersonalPaymentK = CurK
                        pPort.UsePersonalPaymentK = True
                        pPort.PersonalPaymentK = CurK
                    End If

                    p1.FromEnter = True
                    pPort.FromEnter = True

                    ' Both caller lists are replaced with copies of the user's stored day lists,
                    ' discarding what the caller passed in.
                    DaysInLastMonthWithNegativeBallance2.Clear()
                    DaysInLastMonthWithPositiveBallance2.Clear()
                    DaysInLastMonthWithNegativeBallance2.AddRange(Usr.Billing.DaysInLastMonthWithNegativeBallance2)
                    DaysInLastMonthWithPositiveBallance2.AddRange(Usr.Billing.DaysInLastMonthWithPositiveBallance2)

                    p1.DoProcessCurDate = False
                    pPort.DoProcessCurDate = False
                    If Not NoPortPay Then
                        ProcessNewFee(pPort, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, 3 + waitNextRedirectCheck, True, False, Nothing, False, False, Nothing, NoWaitCash, False, False, False, NoPortPay)
                        RemoveOldScheduled2 = True
                    End If
                    ' Only this fee call forwards FromUnblock to ProcessNewFee.
                    ProcessNewFee(p1, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, 2 + waitNextRedirectCheck, True, False, Nothing, False, False, Nothing, NoWaitCash, False, FromUnblock, False, NoPortPay)
                    RemoveOldScheduled1 = True

                Else
                    Dim ExistScheduledPayingPostFee() As User.BillingInfo.ScheduledPayingInfo = BG_Fee.CheckTariffFeeExist(Usr, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, False, False, Nothing, Nothing, False, False, Nothing, False, False)
                    ' The existing entries are rescheduled from a day-aligned fee time: today at
                    ' midnight plus FeeDivSecs. The fee dates are then overwritten with the
                    ' current moment.
                    Usr.Billing.FeeDate = Today.AddSeconds(Usr.Billing.FeeDivSecs(Nothing))
                    Usr.Billing.FeeTime = Today.AddSeconds(Usr.Billing.FeeDivSecs(Nothing))
                    ' Each existing entry gets the next fee date after that aligned time as its
                    ' pay date.
                    If ExistScheduledPayingPostFee.Length > 0 Then
                        If Not IsNothing(ExistScheduledPayingPostFee(0)) Then
                            ExistScheduledPayingPostFee(0).PayDate = GetNextTariffFeeDateFromDate(Usr, MyNewTariff, Usr.Billing.FeeTime, False)
                        End If
                    End If
                    If ExistScheduledPayingPostFee.Length > 1 Then
                        If Not IsNothing(ExistScheduledPayingPostFee(1)) Then
                            ExistScheduledPayingPostFee(1).PayDate = GetNextTariffFeeDateFromDate(Usr, MyNewTariff, Usr.Billing.FeeTime, False)
                        End If
                    End If
                    Usr.Billing.FeeDate = Now
                    Usr.Billing.FeeTime = Now
                    PrevProcessFee = Nothing
                End If
            Else
                If MyNewTariff.PayTime = Settings.PayTimeInfo.PreFee Then
                    Dim PaySizeIn = PaySize(0)
                    Dim PayPortSize = PaySize(1)
                    PaySizeIn = TrimDigit(-PaySizeIn, 2)
                    PayPortSize = TrimDigit(-PayPortSize, 2)
                    WaitNewCash(Usr)
                    ' Tariffs of other cost types are charged at the current moment, with no
                    ' proration and no changes to the date lists.
                    Dim p1 As New User.BillingInfo.ScheduledPayingInfo(Now, PaySizeIn, Usr, GetRandomString(7, {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9"}), User.BillingInfo.ScheduledPayingServiceInitializer.Tariff, MyNewTariff.GUID, Nothing, User.BillingInfo.ScheduledPayingServiceAction.ProcessFee, False, False, Usr.Billing.PersonalFeeAlgoritm > 0, False, False)
                    Dim pPort As New User.BillingInfo.ScheduledPayingInfo(Now, PayPortSize, Usr, GetRandomString(7, {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9"}), User.BillingInfo.ScheduledPayingServiceInitializer.Tariff, MyNewTariff.GUID, Nothing, User.BillingInfo.ScheduledPayingServiceAction.PortPay, False, False, Usr.Billing.PersonalFeeAlgoritm > 0, False, False)
                    p1.FromEnter = True
                    pPort.FromEnter = True
                    p1.DoProcessCurDate = False
                    pPort.DoProcessCurDate = False
                    If Not NoPortPay Then
                        ' This path passes -1 instead of Nothing as the seventh argument of
                        ' ProcessNewFee.
                        ProcessNewFee(pPort, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, 3 + waitNextRedirectCheck, True, False, -1, False, False, Nothing, NoWaitCash, False, False, False, NoPortPay)
                        RemoveOldScheduled2 = True
                    End If
                    ProcessNewFee(p1, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, 2 + waitNextRedirectCheck, True, False, -1, False, False, Nothing, NoWaitCash, False, False, False, NoPortPay)
                    RemoveOldScheduled1 = True
                Else
                    Dim ExistScheduledPayingPostFee() As User.BillingInfo.ScheduledPayingInfo = BG_Fee.CheckTariffFeeExist(Usr, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, False, False, Nothing, Nothing, False, False, Nothing, False, False)
                    Usr.Billing.FeeDate = Now
                    Usr.Billing.FeeTime = Now
                    PrevProcessFee = Nothing
                End If
            End If
            Try
                ' Each removal has its own Try, so a failure on one does not stop the other. With
                ' an empty lookup result, indexing slot 0 or 1 throws and is silently ignored.
                If RemoveOldScheduled1 Then Usr.Billing.ScheduledPaying.Remove(ExistScheduledPaying(0))
            Catch ex As Exception
            End Try
            Try
                If RemoveOldScheduled2 Then Usr.Billing.ScheduledPaying.Remove(ExistScheduledPaying(1))
            Catch ex As Exception

            End Try
            Try
                ' After any replacement, the scheduled charges are checked again with a time one
                ' minute ahead and the final flag set.
                If RemoveOldScheduled1 Or RemoveOldScheduled2 Then BG_Fee.CheckTariffFeeExist(Usr, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, False, False, Now.AddMinutes(1), Nothing, False, False, Nothing, False, True)
            Catch ex As Exception
            End Try
        Catch ex As Exception
            ' Errors from anywhere in the method end up here and are logged. Nothing is rethrown
            ' to the caller.
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
End Class
End Namespace
