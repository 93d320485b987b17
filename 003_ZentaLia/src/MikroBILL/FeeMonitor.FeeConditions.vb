' Fee-condition helpers for the fee monitor. Two writers format a charge and queue an INSERT into
' the `moneys` table through AddToSQLStack. Two predicates return whether a post-paid tariff fee
' stands, judged by activity or traffic. A fifth routine, for a pre-paid tariff, schedules
' proportional Recalculate pays for days with only a negative balance. Amounts are rounded to two
' decimals away from zero and printed with a dot separator before entering SQL. Each routine
' catches exceptions and logs them through ErrorToLog instead of propagating them.
Namespace ZentaLia
Partial Class FeeMonitor
    ''' <summary>
    ''' Queues a money row only when the scheduled size is non-zero, but resets DelayedTurboPay to 0
    ''' either way, so a zero turbo pay is dropped without a row; an exception before that line
    ''' leaves DelayedTurboPay untouched.
    ''' </summary>
    Friend Sub WriteTurboFeeSQL(Usr As User, CurScheduledPay As User.BillingInfo.ScheduledPayingInfo)
        Try
            Dim PayAmount As Single = CurScheduledPay.PaySize
            Dim Comment As String = GetTurboSQLComment(Usr, CurScheduledPay, True)
            Dim strPayAmount As String = ""
            If PayAmount <> 0 Then
                ' Rounding goes through Decimal to two places away from zero, e.g. 12.345 becomes
                ' 12.35, and a culture comma as in 12,35 is replaced so the SQL literal reads
                ' 12.35.
                strPayAmount = Math.Round(CDec(PayAmount), 2, MidpointRounding.AwayFromZero).ToString.Replace(",", ".")

                ' The amount fills both cash and basevalue, actball receives the user's current
                ' balance rounded the same way, and actionsubid carries the tariff GUID.
                AddToSQLStack("INSERT INTO `moneys` (`user_name`,`moneytime`,`cash`,`cash_name`,`value1`,`actball`," _
                     & "`client_login`,`actionid`,`actionsubid`,`corrected`,`basevalue`,`actionsubsubid`,`moneytype`) " _
                     & "VALUES ('" & EscapeString(Usr.Autorize.MoneyAccountOrShortGUID) & "','" & DateToUNIXtime2(Now) & "', '" & strPayAmount & "','" & EscapeString(MyParams.CurrencyName) & "','" & Comment & "','" & Math.Round(CDec(Usr.Billing.Money), 2, MidpointRounding.AwayFromZero).ToString.Replace(",", ".") & "','" & EscapeString(Usr.Autorize.ShortGUID) & "',14, '" & Usr.Billing.Tarif.GUID & "', 0, '" & strPayAmount & "','" & CStr(0) & "',0);", True, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
            End If

            Usr.Billing.DelayedTurboPay = 0
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Writes one service charge row built from PaySize and PayComment plus optional suffixes; it
    ''' can return without writing when the personal-fee test below applies.
    ''' </summary>
    Friend Sub WriteServiceSQL(Usr As User, MyService As Settings.CustomServiceInfo, PaySize As Single, CurScheduledPay As User.BillingInfo.ScheduledPayingInfo, PayComment As String, Optional AddSeconds As Integer = 0, Optional AddComment As String = "")
        Try
            Dim AddFeeStr As String = ""
            ' Only ProcessFee actions get the service name appended, its quotes backslash-escaped
            ' for the SQL literal, followed by AddComment; for other actions AddComment is not
            ' used.
            If CurScheduledPay.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.ProcessFee Then
                AddFeeStr = " (" & Core_Base.Strings(1427) & " \'" & EscapeString(MyService.Name) & "\')" & AddComment
            End If

            Dim strPaySize As String = ""
            strPaySize = Math.Round(CDec(PaySize), 2, MidpointRounding.AwayFromZero).ToString.Replace(",", ".")

            ' Defaults are action id 12 with the service GUID as actionsubid; among types 10 and
            ' above only Smotreshka switches these to 3 and the fixed subid 18.
            Dim paytypeid As Integer = 12
            Dim paycommentid As String = MyService.GUID

            If MyService.ServiceType >= 10 Then
                Select Case MyService.ServiceType
                    Case Settings.CustomServiceInfo.ServiceTypeInfo.Smotreshka
                        paytypeid = 3
                        paycommentid = CStr(18)
                End Select
            End If

            ' When no handler is found, the row is still written and ThisIsPersonalFee keeps
            ' whatever value CurScheduledPay already had.
            Dim ServCore As CurServiceInfo = FindIndexCore.FindServiceHandlerFromGUID(Usr, MyService.GUID)

            If Not IsNothing(ServCore) Then
                ' No row is written only when all four hold: StockMultiplier of at least 0.00001,
                ' a non-zero PaysLimit, the Absolute personal-fee algorithm, and a personal fee of
                ' zero.
                If ServCore.StockMultiplier >= 0.00001 Then
                    If MyService.PaysLimit <> 0 Then
                        If ServCore.PersonalFeeAlgoritm = CurServiceInfo.PersonalFeeAlgoritmType.Absolute Then
                            If ServCore.PersonalFee = 0 Then
                                Exit Sub
                            End If
                        End If
                    End If
                End If
                ' Any algorithm value above zero marks the pay as personal, which selects the
                ' Strings(183) marker in the comment below.
                CurScheduledPay.ThisIsPersonalFee = ServCore.PersonalFeeAlgoritm > 0
            End If

            ' The value1 text is PayComment, then the part marker when Part is set, then the
            ' personal/changed marker or a single space, then the service suffix.
            AddToSQLStack("INSERT INTO `moneys` (`user_name`,`moneytime`,`cash`,`cash_name`,`value1`,`actball`," _
                 & "`client_login`,`actionid`,`actionsubid`,`corrected`,`basevalue`,`actionsubsubid`,`moneytype`) " _
                 & "VALUES ('" & EscapeString(Usr.Autorize.MoneyAccountOrShortGUID) & "','" & DateToUNIXtime2(Now) & "', '" & strPaySize & "','" & EscapeString(MyParams.CurrencyName) & "','" & PayComment & If(CurScheduledPay.Part, Core_Base.Strings(180), "") & If(CurScheduledPay.ThisIsPersonalFee Or CurScheduledPay.Changed, " " & Core_Base.Strings(183), " ") & AddFeeStr & "','" & Math.Round(CDec(Usr.Billing.Money), 2, MidpointRounding.AwayFromZero).ToString.Replace(",", ".") & "','" & EscapeString(Usr.Autorize.ShortGUID) & "'," & paytypeid & ",'" & paycommentid & "', 0, '" & strPaySize & "', '0', 0);", True, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)

        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Defaults to True; it returns False only for a PayIfActive, post-paid tariff whose pay did
    ''' not come from creation and shows no activity since the previous fee date. PortPay actions
    ''' return True at once.
    ''' </summary>
    Friend Function CheckPayIfActive(Usr As User, Tariff As Settings.TarifInfo, CurScheduledPay As User.BillingInfo.ScheduledPayingInfo, OnlyReturnFeeSize As Boolean) As Boolean
        CheckPayIfActive = True

        Try
            If CurScheduledPay.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.PortPay Then
                Exit Function
            End If

            If Tariff.PayIfActive And Tariff.PayTime = Settings.PayTimeInfo.PostFee And Not CurScheduledPay.FromCreate Then
                Dim LastPay As Date = GetPrevTariffFeeDateFromDate(Usr, Tariff, CurScheduledPay.PayDate, False, False)
                ' Positive seconds mean the last active moment lies after the previous fee date,
                ' e.g. active on the 10th with the previous fee on the 1st gives True.
                CheckPayIfActive = (Usr.ActiveState.LastActiveTime - LastPay).TotalSeconds > 0

                If Not CheckPayIfActive Then
                    ' With no recorded active time, traffic decides instead: daily counters for
                    ' day-divided or everyday tariffs, monthly counters otherwise, and a value of
                    ' at least 1 in either direction restores True.
                    If Usr.ActiveState.LastActiveTime = Nothing Then
                        If Tariff.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.DevideByDaysAtMonth Or Tariff.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.Everyday Then
                            If Usr.DayTrafLimits.CurDayTraffic >= 1 Or Usr.DayTrafLimits.CurDayTrafficOut >= 1 Then
                                CheckPayIfActive = True
                            End If
                        Else
                            If Usr.MonthTrafLimits.CurMonthTraffic >= 1 Or Usr.MonthTrafLimits.CurMonthTrafficOut >= 1 Then
                                CheckPayIfActive = True
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            ' Any error yields True, so the fee is treated as payable.
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Returns False only for post-paid tariffs with a minimum of at least 0.01 whose period
    ''' traffic is below it in both directions; other payment types, pre-paid tariffs and exceptions
    ''' all leave the default True.
    ''' </summary>
    Friend Function CheckMinTraffic(Usr As User, Tariff As Settings.TarifInfo, OnlyReturnFeeSize As Boolean) As Boolean
        CheckMinTraffic = True

        Try
            Dim TrafSize As Single = Math.Round(Tariff.MinTrafficSize, 2, MidpointRounding.AwayFromZero)
            If TrafSize >= 0.01 And Tariff.PayTime = Settings.PayTimeInfo.PostFee Then
                Select Case Tariff.DayOrMonthCost
                    Case Settings.TarifInfo.TariffPaymentType.DevideByDaysAtMonth, Settings.TarifInfo.TariffPaymentType.Everyday
                        ' Counters are divided by Kbit_Size squared and rounded to two places,
                        ' then compared with the unrounded minimum; e.g. if Kbit_Size were 1024, a
                        ' counter of 5,242,880 gives 5.00, which meets a minimum of 5.
                        Dim CurTraf As Single = Math.Round(Usr.DayTrafLimits.CurDayTraffic / (MyParams.Kbit_Size * MyParams.Kbit_Size), 2, MidpointRounding.AwayFromZero)
                        Dim CurTrafOut As Single = Math.Round(Usr.DayTrafLimits.CurDayTrafficOut / (MyParams.Kbit_Size * MyParams.Kbit_Size), 2, MidpointRounding.AwayFromZero)
                        If CurTraf < Tariff.MinTrafficSize And CurTrafOut < Tariff.MinTrafficSize Then
                            Return False
                        End If
                    Case Settings.TarifInfo.TariffPaymentType.AtSelectedDay, Settings.TarifInfo.TariffPaymentType.Everymonth
                        Dim CurTraf As Single = Math.Round(Usr.MonthTrafLimits.CurMonthTraffic / (MyParams.Kbit_Size * MyParams.Kbit_Size), 2, MidpointRounding.AwayFromZero)
                        Dim CurTrafOut As Single = Math.Round(Usr.MonthTrafLimits.CurMonthTrafficOut / (MyParams.Kbit_Size * MyParams.Kbit_Size), 2, MidpointRounding.AwayFromZero)
                        If CurTraf < Tariff.MinTrafficSize And CurTrafOut < Tariff.MinTrafficSize Then
                            Return False
                        End If
                End Select
            End If

        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Function

    ''' <summary>
    ''' Schedules a main and a port Recalculate pay sized by the share of the current period spent
    ''' with only a negative balance; it is skipped while MinusOnPrevPay is set, and it sets that
    ''' flag itself after scheduling.
    ''' </summary>
    Public Sub LeaveTariffAction2(Usr As User,
                        MyTariff As Settings.TarifInfo,
                        ByVal DaysInLastMonthWithNegativeBallance2 As List(Of Date),
                        ByVal DaysInLastMonthWithPositiveBallance2 As List(Of Date))
        Try
            If Not MyTariff.AfterEndTarifUseRecalculate Or Not (MyTariff.PayTime = Settings.PayTimeInfo.PreFee) Or Usr.Billing.MinusOnPrevPay Then Exit Sub

            If MyTariff.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.AtSelectedDay _
                Or MyTariff.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.Everymonth _
                Or MyTariff.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.FromCreationDate Then
                ' The period is rebuilt from FeeTime as the next fee date and the fee date
                ' preceding it, both truncated to midnight.
                Dim NextFeeTime As Date = GetNextTariffFeeDateFromDate(Usr, MyTariff, Usr.Billing.FeeTime).Date
                Dim PrevFeeTime As Date = GetPrevTariffFeeDateFromDate(Usr, MyTariff, NextFeeTime, False, False).Date

                Dim FullDaysCount As Integer = (NextFeeTime - PrevFeeTime).TotalDays
                Dim CurDay As Date = PrevFeeTime
                ' Starting at -1 means the count ends one below the number of qualifying days;
                ' e.g. 11 negative-only days in a 30-day period give 10/30, about 0.333.
                Dim NotActive As Integer = -1
                ' Only days before today are visited, and only those on or after the last
                ' processed fee date; a day counts when it is in the negative list and absent from
                ' the positive one.
                Do Until Today <= CurDay
                    If CurDay >= Usr.Billing.LastFeeProcessed.Date Then
                        If DaysInLastMonthWithNegativeBallance2.IndexOf(CurDay) > -1 AndAlso DaysInLastMonthWithPositiveBallance2.IndexOf(CurDay) < 0 Then
                            NotActive += 1
                        End If
                    End If
                    CurDay = CurDay.AddDays(1)
                Loop
                Dim ComputeCoef As Single = NotActive / FullDaysCount

                ' A coefficient of 0 or less, or of 1 or more, schedules nothing and leaves
                ' MinusOnPrevPay unchanged; a zero-day period gives an infinite or NaN quotient,
                ' which also fails this test.
                If ComputeCoef > 0 And ComputeCoef < 1 Then
                    Dim FeeSizes() As Decimal = Core_Base.GetPersonalFeeSize(Usr, MyTariff, Nothing, False)

                    ' Fee sizes 0 and 1 are scaled separately and trimmed to two digits, e.g. 300
                    ' × 0.333 gives 99.9; the second feeds the port pay.
                    Dim PayDec As Single = Core_Base.TrimDigit(FeeSizes(0) * ComputeCoef, 2)
                    Dim PayDec2 As Single = Core_Base.TrimDigit(FeeSizes(1) * ComputeCoef, 2)

                    Core_Base.WaitNewCash(Usr)
                    ' An amount above the absolute last fee is replaced by LastFeeSize itself,
                    ' sign included; a last fee of zero leaves the amount uncapped.
                    If Usr.Billing.LastFeeSize <> 0 Then
                        If PayDec > Math.Abs(Usr.Billing.LastFeeSize) Then PayDec = Usr.Billing.LastFeeSize
                    End If
                    If Usr.Billing.LastFeeSize2 <> 0 Then
                        If PayDec2 > Math.Abs(Usr.Billing.LastFeeSize2) Then PayDec2 = Usr.Billing.LastFeeSize2
                    End If
                    ' Both pays are due today plus FeeDivSecs, take a random seven-digit numeric
                    ' id, which fits an Integer, and use the tariff GUID for both GUID arguments
                    ' and PrevGUID.
                    Dim NewScheduledPayX As New User.BillingInfo.ScheduledPayingInfo(Today.AddSeconds(Usr.Billing.FeeDivSecs(MyTariff)), PayDec, Usr, CInt(GetRandomString(7, New String() {CStr(0), CStr(1), CStr(2), CStr(3), CStr(4), CStr(5), CStr(6), CStr(7), CStr(8), CStr(9)})), User.BillingInfo.ScheduledPayingServiceInitializer.Tariff, MyTariff.GUID, MyTariff.GUID, User.BillingInfo.ScheduledPayingServiceAction.Recalculate, False, False, Usr.Billing.PersonalFeeAlgoritm > 0, False, False)
                    Dim NewScheduledPayX2 As New User.BillingInfo.ScheduledPayingInfo(Today.AddSeconds(Usr.Billing.FeeDivSecs(MyTariff)), PayDec2, Usr, CInt(GetRandomString(7, New String() {CStr(0), CStr(1), CStr(2), CStr(3), CStr(4), CStr(5), CStr(6), CStr(7), CStr(8), CStr(9)})), User.BillingInfo.ScheduledPayingServiceInitializer.Tariff, MyTariff.GUID, MyTariff.GUID, User.BillingInfo.ScheduledPayingServiceAction.RecalculatePort, False, False, Usr.Billing.PersonalFeeAlgoritm > 0, False, False)
                    NewScheduledPayX.PrevGUID = MyTariff.GUID
                    NewScheduledPayX2.PrevGUID = MyTariff.GUID
                    NewScheduledPayX.FixedSumm = True
                    NewScheduledPayX2.FixedSumm = True
                    ' The main pay is processed with argument 1 and the port pay with 2, both
                    ' receiving the same balance-day lists.
                    ProcessNewFee(NewScheduledPayX, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, 1, True, True, 0, False, False, 0, False, False, False)
                    ProcessNewFee(NewScheduledPayX2, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, 2, True, True, 0, False, False, 0, False, False, False)
                    ' Setting this flag makes the guard at the top exit on later calls.
                    Usr.Billing.MinusOnPrevPay = True
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
End Class
End Namespace
