' Enters a user onto a tariff by scheduling and immediately processing the tariff fee and the
' port-pay fee, or, for post-paid tariffs, by resetting the fee dates. The fee amounts come from
' the scheduled payings already on the user, or are recomputed when one is missing or the tariff
' has changed. Which branch runs depends on the new tariff's cost type (selected day, every month
' or other) and on whether it charges before or after the period. The two date lists are the
' caller's own List objects, so every Add, Remove, Clear and AddRange here changes what the caller
' sees afterwards. Once a fee has been processed, the scheduled payings found at the start are
' removed and the fee check runs again.
Imports ZentaLia.Settings.CardType
Imports ZentaLia.Settings.TarifInfo
Imports ZentaLia.User
Imports ZentaLia.User.BillingInfo
Imports ZentaLia.User.LinkageInfo
Imports ZentaLia.User.StatisticInfo
Imports System.Data.Odbc
Imports System.Management
Imports System.Net.Mail

Namespace ZentaLia
Partial Class FeeMonitor
#Region "Tarif action subs"
#Region "change tarif"
    ''' <summary>
    ''' Puts the user on MyNewTariff, with MyPrevTariff used only to detect a change of tariff;
    ''' NoPortPay skips the port-pay fee, and the From* flags are copied onto the payings or passed
    ''' to ProcessNewFee.
    ''' </summary>
    Public Sub EnterTariffAction(ByVal Usr As User, ByVal MyNewTariff As Settings.TarifInfo, ByVal MyPrevTariff As Settings.TarifInfo, ByVal DaysInLastMonthWithNegativeBallance2 As List(Of Date), ByVal DaysInLastMonthWithPositiveBallance2 As List(Of Date), ByVal FromCreate As Boolean, Optional ByVal NoPortPay As Boolean = False, Optional ByVal FromChangeTariff As Boolean = False, Optional ByVal NoWaitCash As Boolean = False, Optional ByVal FromUnblock As Boolean = False)
        Try

            ' Index 0 holds the main tariff fee and index 1 the port-pay fee, matching the
            ' ProcessFee and PortPay payings built below.
            Dim TotalNewFee(0 To 1) As Decimal
            ' Returns up to two existing scheduled payings in the same 0 and 1 order; a slot may
            ' be Nothing.
            Dim ExistScheduledPayings = Core_Base.BG_Fee.CheckTariffFeeExist(Usr, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, False, False, Nothing, Nothing, False, False)
            Dim Exist As Integer
            Exist = 0
            ' PaySize is stored negated here, and every branch negates it back before building a
            ' paying, so a PaySize of 12.5 becomes -12.5 and then 12.5 again.
            If ExistScheduledPayings.Length > 0 Then If Not IsNothing(ExistScheduledPayings(0)) Then TotalNewFee(0) = -ExistScheduledPayings(0).PaySize : Exist += 1
            If ExistScheduledPayings.Length > 1 Then If Not IsNothing(ExistScheduledPayings(1)) Then TotalNewFee(1) = -ExistScheduledPayings(1).PaySize : Exist += 1

            ' The stored sizes are reused only when both payings exist and the tariff is
            ' unchanged; otherwise both amounts come from GetPersonalFeeSize.
            If Exist < 2 Or MyPrevTariff.GUID <> MyNewTariff.GUID Then
                TotalNewFee = GetPersonalFeeSize(Usr, MyNewTariff, Nothing, False)
            End If

            Dim IsPhysical As Integer = 0
            ' A non-zero port-pay amount raises the type code passed to ProcessNewFee from 2/3 to
            ' 3/4.
            If TotalNewFee(1) <> 0 Then IsPhysical = 1

            ' These flags record which fee was actually processed, so that only the matching old
            ' paying is removed at the end.
            Dim WasProcess As Boolean = False
            Dim WasProcess2 As Boolean = False

            ' A real change to a tariff that is not archived lifts the no-money block before any
            ' fee is charged.
            If MyPrevTariff.GUID <> MyNewTariff.GUID And Not MyNewTariff.Archive Then
                Usr.Billing.BlockedWithNoMoney = False
            End If

            If MyNewTariff.DayOrMonthCost = TariffPaymentType.AtSelectedDay Then
                If MyNewTariff.PayTime = Settings.PayTimeInfo.PreFee Then
' The every-month pre-paid branch also jumps here when the user has a personal fee day of the
' month.
L0:
                    With TotalNewFee
                        ' Rounds to two decimals away from zero, so a fee of 10.125 becomes 10.13,
                        ' and stores the result in a Single.
                        Dim TotalNewFee0 As Single = Math.Round(-TotalNewFee(0), 2, MidpointRounding.AwayFromZero)
                        Dim TotalNewFee1 As Single = Math.Round(-TotalNewFee(1), 2, MidpointRounding.AwayFromZero)
                        Dim PayDate As Date
                        ' PayDate is the start of the current fee period of the new tariff; it
                        ' drives both the back-filled days and the proration below.
                        PayDate = Core_Base.BG_Fee.GetPrevTariffFeeDateFromDate(Usr, MyNewTariff, Now, False, False)
                        WaitNewCash(Usr)
                        ' Both payings are dated Now and differ only in amount and in action
                        ' (ProcessFee or PortPay).
                        Dim feetofee As New ScheduledPayingInfo(Now, TotalNewFee0, Usr, GetRandomString(7, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9), ScheduledPayingServiceInitializer.Tariff, MyNewTariff.GUID, 0, ScheduledPayingServiceAction.ProcessFee, False, False, Usr.Billing.PersonalFeeAlgoritm > 0, False, False)
                        Dim feetofeeL As New ScheduledPayingInfo(Now, TotalNewFee1, Usr, GetRandomString(7, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9), ScheduledPayingServiceInitializer.Tariff, MyNewTariff.GUID, 0, ScheduledPayingServiceAction.PortPay, False, False, Usr.Billing.PersonalFeeAlgoritm > 0, False, False)
                        feetofee.FromChangeTariff = FromChangeTariff
                        feetofeeL.FromChangeTariff = FromChangeTariff
                        feetofee.FromEnter = True
                        feetofeeL.FromEnter = True
                        If FromCreate Then
                            feetofee.FromCreate = True
                            feetofeeL.FromCreate = True
                        End If


                        ' When the user is created or the tariff allows part payment, every day
                        ' from PayDate up to yesterday is counted as a negative-balance day.
                        If FromCreate Or MyNewTariff.PartPay Or MyNewTariff.PartPayAfterBlock = True Then
                            Dim Date3 As Date = PayDate.Date
                            Dim Date4 As Date = Today
                            Dim DaysInCurMonth As Integer = Date.DaysInMonth(PayDate.Year, PayDate.Month)
                            ' The back-fill is skipped when PayDate lies a full month or more in
                            ' the past, judged by the length of PayDate's month.
                            If (Date4 - Date3).TotalDays < DaysInCurMonth Then
                                ' The loop condition is strict, so today is never added: with
                                ' PayDate on the 10th and today the 13th, the 10th, 11th and 12th
                                ' are marked.
                                While (Date4 - Date3).TotalDays > 0
                                    If DaysInLastMonthWithNegativeBallance2.IndexOf(Date3) < 0 Then DaysInLastMonthWithNegativeBallance2.Add(Date3)
                                    DaysInLastMonthWithPositiveBallance2.Remove(Date3)
                                    Date3 = Date3.AddDays(1)
                                End While
                            End If
                        End If

                        ' A user whose status is on is not charged as negative for today.
                        If Usr.Billing.StatusON Then DaysInLastMonthWithNegativeBallance2.Remove(Today)

                        feetofee.DoProcessCurDate = False
                        feetofeeL.DoProcessCurDate = False


                        ' Prorates the first payment in a tariff, or every payment when part
                        ' payment after a block is enabled.
                        If (MyNewTariff.AlwaysFullPay = False And Usr.Billing.PaysCountInCurTariff = 0) Or MyNewTariff.PartPayAfterBlock = True Then
                            Dim EndDate As Date
                            EndDate = Core_Base.BG_Fee.GetNextTariffFeeDateFromDate(Usr, MyNewTariff, PayDate)
                            Dim Days1 As Integer = CInt((EndDate - PayDate).TotalDays)
                            Dim Days2 As Integer = CInt(Math.Floor((Now - PayDate).TotalDays))
                            ' K is the share of the period still left, for example (30 - 10) / 30
                            ' ≈ 0.667 with a 30-day period and 10 full days gone. K = 1, K <= 0,
                            ' or a zero-length period (which divides to infinity or NaN) fails the
                            ' test, and the full fee is charged.
                            Dim K As Single = (Days1 - Days2) / Days1
                            If K > 0 And K < 1 Then
                                feetofee.UsePersonalPaymentK = True
                                feetofee.PersonalPaymentK = K
                                feetofeeL.UsePersonalPaymentK = True
                                feetofeeL.PersonalPaymentK = K
                            End If
                        End If

                        ' The port-pay fee is processed before the main fee; each call gets the
                        ' same mutated day lists.
                        If Not NoPortPay Then Core_Base.BG_Fee.ProcessNewFee(feetofeeL, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, 3 + IsPhysical, True, False, 0, False, False, 0, NoWaitCash, False, False) : WasProcess2 = True
                        Core_Base.BG_Fee.ProcessNewFee(feetofee, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, 2 + IsPhysical, True, False, 0, False, False, 0, NoWaitCash, False, False)
                        WasProcess = True
                    End With
                Else
                    Dim PayDate As Date
                    PayDate = Core_Base.BG_Fee.GetPrevTariffFeeDateFromDate(Usr, MyNewTariff, Now, False, False)

                    ' For a post-paid selected-day tariff, the negative-day list is rebuilt from
                    ' PayDate through today inclusive, since this loop uses >= 0.
                    DaysInLastMonthWithNegativeBallance2.Clear()
                    Dim Date3 As Date = PayDate.Date
                    Dim Date4 As Date = Today
                    While (Date4 - Date3).TotalDays >= 0
                        If DaysInLastMonthWithNegativeBallance2.IndexOf(Date3) < 0 Then DaysInLastMonthWithNegativeBallance2.Add(Date3)
                        Date3 = Date3.AddDays(1)
                    End While

                    If Usr.Billing.StatusON Then DaysInLastMonthWithNegativeBallance2.Remove(Today)

                    ' Runs the fee check again against the rebuilt day lists before the fee clock
                    ' is reset to now.
                    Dim ExistScheduledPayings2 = Core_Base.BG_Fee.CheckTariffFeeExist(Usr, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, False, False, Nothing, Nothing, False, False)
                    Usr.Billing.FeeDate = Now
                    Usr.Billing.FeeTime = Now
                    ' Clearing PrevProcessFee ends this path without processing any fee.
                    PrevProcessFee = Nothing
                End If

            Else



                If MyNewTariff.DayOrMonthCost = TariffPaymentType.Everymonth Then
                    If MyNewTariff.PayTime = Settings.PayTimeInfo.PreFee Then

                        ' Any personal fee day from 0 to 31 reuses the selected-day pre-paid logic
                        ' at L0, and -1 or less falls through.
                        If Usr.Billing.PersonalFeeDayOfMonth > -1 And Usr.Billing.PersonalFeeDayOfMonth <= 31 Then GoTo L0

                        With TotalNewFee
                            Dim TotalNewFee0 As Single = TrimDigit(-TotalNewFee(0), 2)
                            Dim TotalNewFee1 As Single = TrimDigit(-TotalNewFee(1), 2)
                            WaitNewCash(Usr)


                            Dim PayDate As Date

                            ' The period start is taken as the last fee date shifted by the user's
                            ' FeeDivSecs.
                            PayDate = Usr.Billing.FeeDate.AddSeconds(Usr.Billing.FeeDivSecs)

                            ' This test reads the user's current Tarif, not MyNewTariff: a
                            ' free-length every-month tariff shorter than one period uses FeeTime
                            ' instead.
                            If Usr.Billing.Tarif.DayOrMonth2 = TariffPaymentPerion.FreeLen And Usr.Billing.Tarif.PeriodLen < 1 And Usr.Billing.Tarif.DayOrMonthCost = TariffPaymentType.Everymonth Then
                                PayDate = Usr.Billing.FeeTime
                            End If

                            Dim CurTariffLen As Integer = MyNewTariff.PeriodLen
                            ' A date-to-date tariff measures its length in days of the month of
                            ' the last fee date, for example 28 for a February FeeDate.
                            If MyNewTariff.DayOrMonth2 = TariffPaymentPerion.DateToDate Then CurTariffLen = Date.DaysInMonth(Usr.Billing.FeeDate.Year, Usr.Billing.FeeDate.Month)

                            ' A year before 2000 is treated as an unset fee date, so the period
                            ' starts now.
                            If PayDate.Year < 2000 Then PayDate = Now

                            ' When the last fee is older than one tariff length, the period
                            ' restarts one second after the previous fee date; free-length tariffs
                            ' shorter than one period are exempt.
                            If (Now - PayDate).TotalDays > CurTariffLen And (MyNewTariff.DayOrMonth2 <> TariffPaymentPerion.FreeLen Or MyNewTariff.PeriodLen >= 1) Then
                                PayDate = GetPrevTariffFeeDateFromDate(Usr, MyNewTariff, Now, False, False).AddSeconds(1)
                            End If


                            ' If the next fee date after PayDate has already passed, the payings
                            ' are dated on it. This is a single step, so with PayDate on the 1st
                            ' and a monthly period, Now on the 5th of the next month gives the 1st
                            ' of that month.
                            Dim FeeDate As Date = GetNextTariffFeeDateFromDate(Usr, MyNewTariff, PayDate)
                            If (Now - FeeDate).TotalSeconds > 0 Then
                                PayDate = FeeDate
                            End If

                            Dim feetofee As New ScheduledPayingInfo(PayDate, TotalNewFee0, Usr, GetRandomString(7, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9), ScheduledPayingServiceInitializer.Tariff, MyNewTariff.GUID, 0, ScheduledPayingServiceAction.ProcessFee, False, False, Usr.Billing.PersonalFeeAlgoritm > 0, False, False)
                            Dim feetofeeL As New ScheduledPayingInfo(PayDate, TotalNewFee1, Usr, GetRandomString(7, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9), ScheduledPayingServiceInitializer.Tariff, MyNewTariff.GUID, 0, ScheduledPayingServiceAction.PortPay, False, False, Usr.Billing.PersonalFeeAlgoritm > 0, False, False)

                            ' K = 1 charges the full fee. The only case left without a factor is
                            ' after-N-days part payment before PartPayAfterDays have passed since
                            ' PayDate.
                            If MyNewTariff.PartPay Then
                                If MyNewTariff.PartPayType = Settings.TarifInfo.PartPayTypeInfo.AfterNdays Then
                                    If (Now - PayDate).TotalDays >= MyNewTariff.PartPayAfterDays Then
                                        Dim K As Single = 1
                                        feetofee.UsePersonalPaymentK = True
                                        feetofee.PersonalPaymentK = K
                                        feetofeeL.UsePersonalPaymentK = True
                                        feetofeeL.PersonalPaymentK = K
                                    End If
                                Else
                                    Dim K As Single = 1
                                    feetofee.UsePersonalPaymentK = True
                                    feetofee.PersonalPaymentK = K
                                    feetofeeL.UsePersonalPaymentK = True
                                    feetofeeL.PersonalPaymentK = K
                                End If
                            Else
                                Dim K As Single = 1
                                feetofee.UsePersonalPaymentK = True
                                feetofee.PersonalPaymentK = K
                                feetofeeL.UsePersonalPaymentK = True
                                feetofeeL.PersonalPaymentK = K
                            End If

                            feetofee.FromEnter = True
                            feetofeeL.FromEnter = True

                            ' Both day lists are replaced by copies of the user's stored lists,
                            ' not by the values passed in.
                            DaysInLastMonthWithNegativeBallance2.Clear()
                            DaysInLastMonthWithPositiveBallance2.Clear()
                            DaysInLastMonthWithNegativeBallance2.AddRange(Usr.Billing.DaysInLastMonthWithNegativeBallance2)
                            DaysInLastMonthWithPositiveBallance2.AddRange(Usr.Billing.DaysInLastMonthWithPositiveBallance2)

                            feetofee.DoProcessCurDate = False
                            feetofeeL.DoProcessCurDate = False

                            ' Only the main fee receives FromUnblock; the port-pay call always
                            ' passes False in that position.
                            If Not NoPortPay Then ProcessNewFee(feetofeeL, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, 3 + IsPhysical, True, False, 0, False, False, 0, NoWaitCash, False, False) : WasProcess2 = True
                            ProcessNewFee(feetofee, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, 2 + IsPhysical, True, False, 0, False, False, 0, NoWaitCash, False, FromUnblock)
                            WasProcess = True

                        End With
                    Else
                        Dim ExistScheduledPayings2 = Core_Base.BG_Fee.CheckTariffFeeExist(Usr, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, False, False, Nothing, Nothing, False, False)
                        ' The fee time is set to the start of today plus FeeDivSecs, so the moved
                        ' payings below are dated from today rather than from this moment.
                        Usr.Billing.FeeDate = Today.AddSeconds(Usr.Billing.FeeDivSecs)
                        Usr.Billing.FeeTime = Today.AddSeconds(Usr.Billing.FeeDivSecs)

                        If ExistScheduledPayings2.Length > 0 Then
                            If Not IsNothing(ExistScheduledPayings2(0)) Then
                                ' Each existing paying is moved to the next fee date of the new
                                ' tariff; the fee time is then overwritten with Now only after
                                ' these dates are computed.
                                ExistScheduledPayings2(0).PayDate = GetNextTariffFeeDateFromDate(Usr, MyNewTariff, Usr.Billing.FeeTime)
                            End If
                        End If

                        If ExistScheduledPayings2.Length > 1 Then
                            If Not IsNothing(ExistScheduledPayings2(1)) Then
                                ExistScheduledPayings2(1).PayDate = GetNextTariffFeeDateFromDate(Usr, MyNewTariff, Usr.Billing.FeeTime)
                            End If
                        End If

                        Usr.Billing.FeeDate = Now
                        Usr.Billing.FeeTime = Now
                        PrevProcessFee = Nothing

                    End If
                Else

                    ' Other cost types charge both fees at Now, with no proration and without the
                    ' FromCreate or FromChangeTariff marks.
                    If MyNewTariff.PayTime = Settings.PayTimeInfo.PreFee Then
                        With TotalNewFee
                            Dim TotalNewFee0 As Single = TrimDigit(-TotalNewFee(0), 2)
                            Dim TotalNewFee1 As Single = TrimDigit(-TotalNewFee(1), 2)
                            WaitNewCash(Usr)
                            Dim feetofee1 As New ScheduledPayingInfo(Now, TotalNewFee0, Usr, GetRandomString(7, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9), ScheduledPayingServiceInitializer.Tariff, MyNewTariff.GUID, 0, ScheduledPayingServiceAction.ProcessFee, False, False, Usr.Billing.PersonalFeeAlgoritm > 0, False, False)
                            Dim feetofee2 As New ScheduledPayingInfo(Now, TotalNewFee1, Usr, GetRandomString(7, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9), ScheduledPayingServiceInitializer.Tariff, MyNewTariff.GUID, 0, ScheduledPayingServiceAction.PortPay, False, False, Usr.Billing.PersonalFeeAlgoritm > 0, False, False)
                            feetofee1.FromEnter = True
                            feetofee2.FromEnter = True

                            feetofee1.DoProcessCurDate = False
                            feetofee2.DoProcessCurDate = False

                            ' These calls pass -1 where the other branches pass 0.
                            If Not NoPortPay Then ProcessNewFee(feetofee2, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, 3 + IsPhysical, True, False, -1, False, False, 0, NoWaitCash, False, False) : WasProcess2 = True
                            ProcessNewFee(feetofee1, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, 2 + IsPhysical, True, False, -1, False, False, 0, NoWaitCash, False, False)
                            WasProcess = True

                        End With

                    Else

                        ' The post-paid path for other cost types only runs the check again and
                        ' resets the fee clock.
                        Dim ExistScheduledPayings2 = Core_Base.BG_Fee.CheckTariffFeeExist(Usr, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, False, False, Nothing, Nothing, False, False)
                        Usr.Billing.FeeDate = Now
                        Usr.Billing.FeeTime = Now
                        PrevProcessFee = Nothing

                    End If
                End If
            End If

            Try
                ' Each removal has its own Try, so a missing index or a Nothing entry is ignored
                ' and does not block the next step.
                If WasProcess Then Usr.Billing.ScheduledPaying.Remove(ExistScheduledPayings(0))
            Catch ex As Exception

            End Try
            Try
                If WasProcess2 Then Usr.Billing.ScheduledPaying.Remove(ExistScheduledPayings(1))
            Catch ex As Exception

            End Try
            Try
                ' Runs the check again with a time one minute ahead, so the next scheduled payings
                ' are created for the new tariff.
                If WasProcess Or WasProcess2 Then Core_Base.BG_Fee.CheckTariffFeeExist(Usr, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, False, False, Now.AddMinutes(1), Nothing, False, False)
            Catch ex As Exception

            End Try

        Catch ex As Exception
            ' Any failure in the method is logged and not rethrown, so the caller gets no sign
            ' that a fee step was partly done.
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
#End Region
#End Region
End Class
End Namespace
