' Settles a user's old tariff when the user leaves it. It builds a pair of scheduled pays, one
' from each of the two fee values, and hands each to ProcessNewFee. It first bounds the current
' paid period from Usr.Billing.FeeTime and leaves early when the old tariff skips recalculation or
' the period is already over. Periodic prepaid tariffs get a one-time refund of the unused share,
' guarded by Usr.Billing.MinusOnPrevPay; other periodic tariffs are charged for the days used, and
' non-periodic post-paid tariffs for the full fee.
Namespace ZentaLia
Partial Class FeeMonitor
    ''' <summary>
    ''' The two date lists feed the PartPay day count below and are passed on to every ProcessNewFee
    ''' call, as is NoWaitCash.
    ''' </summary>
    Sub LeaveTariffAction(Usr As User, MyNewTariff As Settings.TarifInfo, MyPrevTariff As Settings.TarifInfo, DaysInLastMonthWithNegativeBallance2 As List(Of Date), DaysInLastMonthWithPositiveBallance2 As List(Of Date), FromCreate As Boolean, Optional NoWaitCash As Boolean = False)
        Try
            ' An old tariff that does not ask for recalculation and has any nonzero PayTime gets
            ' no charge or refund; with a zero PayTime it still goes on.
            If MyPrevTariff.AfterChangeTarifUseRecalculate = False Then
                If CBool(MyPrevTariff.PayTime) Then
                    Exit Sub
                End If
            End If

            ' The next fee date comes from the user's FeeTime, and the previous one is derived
            ' back from it, so the two bound the period now being paid for. Both are cut to
            ' midnight.
            Dim NextFeeDate As Date = GetNextTariffFeeDateFromDate(Usr, MyPrevTariff, Usr.Billing.FeeTime, False).Date
            Dim PrevFeeDate As Date = GetPrevTariffFeeDateFromDate(Usr, MyPrevTariff, NextFeeDate, False, False).Date
            Dim UsrLiveDays As Integer = 0

            ProcessCurDate(Usr)

            Dim CurBillDate = Core_Base.GetCurBillDate(Usr)
            ' A next fee date earlier than the billing date means the period has ended and there
            ' is nothing left to settle.
            If (NextFeeDate - CurBillDate).TotalDays < 0 Then Exit Sub
            If MyPrevTariff.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.AtSelectedDay Or MyPrevTariff.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.Everymonth Or MyPrevTariff.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.FromCreationDate Then
                If MyPrevTariff.PayTime = Settings.PayTimeInfo.PreFee Then
                    'смена нечетного тарифа на текущий уже проведен раньше
                    If Not Usr.Billing.MinusOnPrevPay Then
                        ' Example: PrevFeeDate 1 March, NextFeeDate 31 March and CurBillDate 11
                        ' March give 30 total days and 10 lived. UsrLiveDays is then 30 − 10 − 1 =
                        ' 19 unused days, so the current day counts as used.
                        Dim TotalDaysInMonth As Integer = (NextFeeDate - PrevFeeDate).TotalDays 'сколько дней в мес. за который уже оплачено
                        Dim LiveDaysInThisPeriod As Integer = (CurBillDate - PrevFeeDate).TotalDays  'сколько юзер прожил дней в оплаченном промежл
                        UsrLiveDays = TotalDaysInMonth - LiveDaysInThisPeriod - 1
                        If UsrLiveDays < 0 Then Exit Sub
                        ' With the numbers above the multiplier is 19/30 ≈ 0.633, so a fee of 300
                        ' becomes about 190 after trimming to two decimals.
                        Dim TariffDayCostMultiplier As Single = UsrLiveDays / TotalDaysInMonth
                        Dim MyFees() As Single = GetPersonalFeeSize(Usr, MyPrevTariff)
                        Dim ForPayDownload As Single = TrimDigit(MyFees(0) * TariffDayCostMultiplier, 2)
                        Dim ForPayUpload As Single = TrimDigit(MyFees(1) * TariffDayCostMultiplier, 2)
                        ' WaitNewCash runs before the LastFeeSize values below are read.
                        WaitNewCash(Usr)
                        ' Each refund is capped by the size of the matching last fee, and a stored
                        ' size of 0 means no cap. A capped value may come out negative, which the
                        ' sign flips that follow turn positive, so refunds are never below zero.
                        If Usr.Billing.LastFeeSize <> 0 Then
                            If ForPayDownload > Math.Abs(Usr.Billing.LastFeeSize) Then ForPayDownload = Usr.Billing.LastFeeSize
                        End If
                        If Usr.Billing.LastFeeSize2 <> 0 Then
                            If ForPayUpload > Math.Abs(Usr.Billing.LastFeeSize2) Then ForPayUpload = Usr.Billing.LastFeeSize2
                        End If
                        If ForPayDownload < 0 Then ForPayDownload = Math.Abs(ForPayDownload)
                        If ForPayUpload < 0 Then ForPayUpload = Math.Abs(ForPayUpload)
                        ' Refund pays are dated FeeDivSecs seconds after today's midnight. They
                        ' carry both the new and the old tariff GUID and use the Recalculate and
                        ' RecalculatePort actions.
                        Dim NewScheduledPay As New User.BillingInfo.ScheduledPayingInfo(Today.AddSeconds(Usr.Billing.FeeDivSecs), ForPayDownload, Usr, GetRandomString(7, "0", "1", "2", "3", "4", "5", "6", "7", "8", "9"), User.BillingInfo.ScheduledPayingServiceInitializer.Tariff, MyNewTariff.GUID, MyPrevTariff.GUID, User.BillingInfo.ScheduledPayingServiceAction.Recalculate, , , (Usr.Billing.PersonalFeeAlgoritm > 0))
                        Dim NewScheduledPay2 As New User.BillingInfo.ScheduledPayingInfo(Today.AddSeconds(Usr.Billing.FeeDivSecs), ForPayUpload, Usr, GetRandomString(7, "0", "1", "2", "3", "4", "5", "6", "7", "8", "9"), User.BillingInfo.ScheduledPayingServiceInitializer.Tariff, MyNewTariff.GUID, MyPrevTariff.GUID, User.BillingInfo.ScheduledPayingServiceAction.RecalculatePort, , , (Usr.Billing.PersonalFeeAlgoritm > 0))
                        NewScheduledPay.PrevGUID = MyPrevTariff.GUID
                        NewScheduledPay2.PrevGUID = MyPrevTariff.GUID
                        NewScheduledPay.FixedSumm = True
                        NewScheduledPay2.FixedSumm = True
                        Dim OutVal2 As Single = 0
                        ' The first pay goes with 1 and the second with 2, and OutVal2 is set back
                        ' to 0 before the second call so both calls start from the same value.
                        ProcessNewFee(NewScheduledPay,
                                      DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, 1, True, True, 0, False, False, OutVal2, NoWaitCash)
                        OutVal2 = 0
                        ProcessNewFee(NewScheduledPay2,
                                      DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, 2, True, True, 0, False, False, OutVal2, NoWaitCash)
                        ' The flag is checked at the top of this branch, so a later call made
                        ' while it stays set skips the refund instead of returning the unused days
                        ' twice.
                        Usr.Billing.MinusOnPrevPay = True
                    End If
                    ' Prepaid tariffs stop here whether or not a refund was made.
                    Exit Sub
                Else
                ' For non-prepaid periodic tariffs the used days are charged. The multiplier stays
                ' 1, the full fee, unless the tariff has PartPay.
                Dim TotalDaysInMonth As Integer = (NextFeeDate - PrevFeeDate).TotalDays 'сколько дней в мес. за который уже оплачено
                UsrLiveDays = (CurBillDate - PrevFeeDate).TotalDays 'сколько юзер прожил дней в оплаченном промежл

                Dim TariffDayCostMultiplier As Single = 1
                If MyPrevTariff.PartPay = True Then
                    ' The loop walks each day from PrevFeeDate up to the day before CurBillDate
                    ' and drops one day for each date missing from the positive-balance list.
                    ' IndexOf needs an exact Date match, and the checked days are midnight values.
                    ' Example: for 1–11 March with 7 of the 10 days found, UsrLiveDays is 7 and
                    ' the multiplier is 7/30. The loop runs at least once, so equal dates can give
                    ' −1, which is clamped to 0.
                    Dim CurrentDayForCheck As Date = PrevFeeDate
                    Do
                        If DaysInLastMonthWithPositiveBallance2.IndexOf(CurrentDayForCheck) < 0 Then
                            UsrLiveDays -= 1
                        End If
                        CurrentDayForCheck = CurrentDayForCheck.AddDays(1)
                    Loop While (CurBillDate - CurrentDayForCheck).TotalSeconds > 0
                    If UsrLiveDays < 0 Then UsrLiveDays = 0
                    TariffDayCostMultiplier = UsrLiveDays / TotalDaysInMonth
                End If

                Dim MyFees() As Single = GetPersonalFeeSize(Usr, MyPrevTariff)
                Dim ForPayDownload As Single
                Dim ForPayUpload As Single
                ' These amounts are negated, making them charges rather than the positive refunds
                ' of the prepaid branch. They are dated Now and carry only the old tariff GUID,
                ' under the ProcessFee and PortPay actions.
                ForPayDownload = -TrimDigit(MyFees(0) * TariffDayCostMultiplier, 2)
                ForPayUpload = -TrimDigit(MyFees(1) * TariffDayCostMultiplier, 2)
                Dim NewScheduledPay As New User.BillingInfo.ScheduledPayingInfo(Now, ForPayDownload, Usr, GetRandomString(7, "0", "1", "2", "3", "4", "5", "6", "7", "8", "9"), User.BillingInfo.ScheduledPayingServiceInitializer.Tariff, MyPrevTariff.GUID, , User.BillingInfo.ScheduledPayingServiceAction.ProcessFee, , , (Usr.Billing.PersonalFeeAlgoritm > 0))
                Dim NewScheduledPay2 As New User.BillingInfo.ScheduledPayingInfo(Now, ForPayUpload, Usr, GetRandomString(7, "0", "1", "2", "3", "4", "5", "6", "7", "8", "9"), User.BillingInfo.ScheduledPayingServiceInitializer.Tariff, MyPrevTariff.GUID, , User.BillingInfo.ScheduledPayingServiceAction.PortPay, , , (Usr.Billing.PersonalFeeAlgoritm > 0))
                NewScheduledPay.FixedSumm = True
                NewScheduledPay2.FixedSumm = True
                Dim OutVal2 As Single = 0
                ProcessNewFee(NewScheduledPay,
                              DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, 1, True, True, 0, False, False, OutVal2, NoWaitCash)
                OutVal2 = 0
                ProcessNewFee(NewScheduledPay2,
                              DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, 2, True, True, 0, False, False, OutVal2, NoWaitCash)
                End If
            Else
                ' Among non-periodic types only PostFee tariffs are charged: the full fee, rounded
                ' half away from zero to two decimals. Any other PayTime charges nothing.
                If MyPrevTariff.PayTime = Settings.PayTimeInfo.PostFee Then
                    Dim MyFees() As Single
                    MyFees = GetPersonalFeeSize(Usr, MyPrevTariff)
                    Dim ForPayDownload As Single = Math.Round(-MyFees(0), 2, MidpointRounding.AwayFromZero)
                    Dim ForPayUpload As Single = Math.Round(-MyFees(1), 2, MidpointRounding.AwayFromZero)

                    WaitNewCash(Usr)

                    Dim NewScheduledPay As New User.BillingInfo.ScheduledPayingInfo(Now, ForPayDownload, Usr, GetRandomString(7, "0", "1", "2", "3", "4", "5", "6", "7", "8", "9"), User.BillingInfo.ScheduledPayingServiceInitializer.Tariff, MyPrevTariff.GUID, , User.BillingInfo.ScheduledPayingServiceAction.ProcessFee, , , (Usr.Billing.PersonalFeeAlgoritm > 0))
                    Dim NewScheduledPay2 As New User.BillingInfo.ScheduledPayingInfo(Now, ForPayUpload, Usr, GetRandomString(7, "0", "1", "2", "3", "4", "5", "6", "7", "8", "9"), User.BillingInfo.ScheduledPayingServiceInitializer.Tariff, MyPrevTariff.GUID, , User.BillingInfo.ScheduledPayingServiceAction.PortPay, , , (Usr.Billing.PersonalFeeAlgoritm > 0))
                    NewScheduledPay.FixedSumm = True
                    NewScheduledPay2.FixedSumm = True
                    Dim OutVal2 As Single = 0
                    ProcessNewFee(NewScheduledPay,
                                  DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, 1, True, True, 0, False, False, OutVal2, NoWaitCash)
                    ' These counters are cleared after the first pay is processed but before the
                    ' second, so only the second ProcessNewFee sees them at zero.
                    Usr.Billing.PaysCountInCurTariff = 0
                    Usr.Billing.PaysCountInCurTariff2 = 0
                    OutVal2 = 0
                    ProcessNewFee(NewScheduledPay2,
                                  DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, 2, True, True, 0, False, False, OutVal2, NoWaitCash)
                End If
            End If

        Catch ex As Exception
            ' The exception is logged and not rethrown. Steps already done stay in place, for
            ' example a processed first pay while MinusOnPrevPay is still unset.
            ErrorToLog(ex)
        End Try
    End Sub
End Class
End Namespace
