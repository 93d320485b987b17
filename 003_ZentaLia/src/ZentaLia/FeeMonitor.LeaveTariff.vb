' Settles a user's charges for the previous tariff when they leave it, turning part or all of the
' current billing period into one-off scheduled payments. The period bounds come from the previous
' tariff's fee dates and the current bill date. The tariff's payment type and pay time then choose
' a branch. Prepaid periodic tariffs refund the unused share once, guarded by
' Usr.Billing.MinusOnPrevPay. Other periodic tariffs charge the elapsed share, and post-paid
' tariffs charge the full amount. Each branch builds a fee payment and a port payment and passes
' them to ProcessNewFee as kinds 1 and 2.
Imports System.Math
Imports ZentaLia.Class1
Imports ZentaLia.MyFeeDB
Imports ZentaLia.Settings
Imports Renci

Namespace ZentaLia
Partial Class FeeMonitor
  ''' <summary>
  ''' Both day lists and NoWaitCash are forwarded to every ProcessNewFee call. The positive-balance
  ''' list also decides which days count in a part-pay charge.
  ''' </summary>
  Public Sub LeaveTariffAction(ByVal Usr As User, ByVal MyNewTariff As TarifInfo, ByVal MyPrevTariff As TarifInfo, ByVal DaysInLastMonthWithNegativeBallance2 As List(Of DateTime), ByVal DaysInLastMonthWithPositiveBallance2 As List(Of DateTime), ByVal FromCreate As Boolean, Optional ByVal NoWaitCash As Boolean = False)
    Try
      ' Work continues only if the previous tariff is prepaid or recalculates after a tariff
      ' change.
      If Not MyPrevTariff.AfterChangeTarifUseRecalculate AndAlso MyPrevTariff.PayTime <> PayTimeInfo.PreFee Then Exit Sub
      Dim NextFeeDateForUserInPrevTariff As Date = GetNextTariffFeeDateFromDate(Usr, MyPrevTariff, Usr.Billing.FeeTime).Date
      Dim PrevFeeDateForUserInPrevTariff As Date = GetPrevTariffFeeDateFromDate(Usr, MyPrevTariff, NextFeeDateForUserInPrevTariff, False, False).Date
      Dim PaysCount As Integer = 0

      ProcessCurDate(Usr)
      Dim CurDate As Date = GetCurBillDate(Usr)
      ' If the next fee date is already before the current bill date, there is no open period to
      ' settle.
      If (NextFeeDateForUserInPrevTariff - CurDate).TotalDays < 0 Then Exit Sub

      ' Only these three payment types have a period to split. Any other type is handled only when
      ' it is post-paid.
      If MyPrevTariff.DayOrMonthCost = TarifInfo.TariffPaymentType.AtSelectedDay Or MyPrevTariff.DayOrMonthCost = TarifInfo.TariffPaymentType.Everymonth Or MyPrevTariff.DayOrMonthCost = TarifInfo.TariffPaymentType.FromCreationDate Then

        If MyPrevTariff.PayTime = PayTimeInfo.PreFee Then
          ' The flag is set after the refund below, so a second call does not refund the same
          ' period twice.
          If Usr.Billing.MinusOnPrevPay = False Then
            Dim Count As Integer = (NextFeeDateForUserInPrevTariff - PrevFeeDateForUserInPrevTariff).TotalDays
            Dim count2 As Integer = (CurDate - PrevFeeDateForUserInPrevTariff).TotalDays
            ' The current day is excluded, leaving the days still ahead. Example: a 30-day period
            ' with 10 days elapsed gives 30 - 10 - 1 = 19.
            PaysCount = Count - count2 - 1

            ' Being past the period end leaves nothing to refund.
            If PaysCount < 0 Then Exit Sub

            ' Continuing the example, 19 / 30 ≈ 0.633, so a fee of 300 becomes 190 after TrimDigit
            ' to two decimals.
            Dim PartOfMonth As Single = PaysCount / Count
            Dim FeeAndPortSize() As Decimal = GetPersonalFeeSize(Usr, MyPrevTariff, DateTime.MinValue, False)

            Dim PrevFeeSumm As Single = TrimDigit(FeeAndPortSize(0) * PartOfMonth, 2)
            Dim PrevPortSumm As Single = TrimDigit(FeeAndPortSize(1) * PartOfMonth, 2)

            WaitNewCash(Usr)

            ' The refund is capped at the size of the last fee actually charged, when one is
            ' recorded.
            If Usr.Billing.LastFeeSize <> 0 AndAlso PrevFeeSumm > Math.Abs(Usr.Billing.LastFeeSize) Then PrevFeeSumm = Usr.Billing.LastFeeSize
            If Usr.Billing.LastFeeSize2 <> 0 AndAlso PrevPortSumm > Math.Abs(Usr.Billing.LastFeeSize2) Then PrevPortSumm = Usr.Billing.LastFeeSize2

            ' The cap above can copy a negative stored fee, so both sums are forced positive to
            ' act as credits.
            If PrevFeeSumm < 0 Then PrevFeeSumm = Math.Abs(PrevFeeSumm)
            If PrevPortSumm < 0 Then PrevPortSumm = Math.Abs(PrevPortSumm)


            'NotAddBlock

            Dim NewFee As New User.BillingInfo.ScheduledPayingInfo(Today.AddSeconds(Usr.Billing.FeeDivSecs), PrevFeeSumm, Usr, GetRandomString(7, "0", "1", "2", "3", "4", "5", "6", "7", "8", "9"), User.BillingInfo.ScheduledPayingServiceInitializer.Tariff, MyNewTariff.GUID, MyPrevTariff.GUID, User.BillingInfo.ScheduledPayingServiceAction.Recalculate, False, False, If(Usr.Billing.PersonalFeeAlgoritm > User.BillingInfo.PersonalFeeOrCreditAlgoritmType.AsInTariff, True, False), False, False)
            ' Both refunds are dated today plus Usr.Billing.FeeDivSecs and carry a seven-digit
            ' random identifier. They also record the new and previous tariff GUIDs and use the
            ' Recalculate and RecalculatePort actions.
            Dim NewFee2 As New User.BillingInfo.ScheduledPayingInfo(Today.AddSeconds(Usr.Billing.FeeDivSecs), PrevPortSumm, Usr, GetRandomString(7, "0", "1", "2", "3", "4", "5", "6", "7", "8", "9"), User.BillingInfo.ScheduledPayingServiceInitializer.Tariff, MyNewTariff.GUID, MyPrevTariff.GUID, User.BillingInfo.ScheduledPayingServiceAction.RecalculatePort, False, False, If(Usr.Billing.PersonalFeeAlgoritm > User.BillingInfo.PersonalFeeOrCreditAlgoritmType.AsInTariff, True, False), False, False)
            NewFee.PrevGUID = MyPrevTariff.GUID
            NewFee2.PrevGUID = MyPrevTariff.GUID
            ' The sums here are already final, so FixedSumm marks them as fixed.
            NewFee.FixedSumm = True
            NewFee2.FixedSumm = True
            ProcessNewFee(NewFee, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, 1, True, True, 0, False, False, 0, NoWaitCash, False, False)
            ProcessNewFee(NewFee2, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, 2, True, True, 0, False, False, 0, NoWaitCash, False, False)
            Usr.Billing.MinusOnPrevPay = True
          End If
        Else

          Dim Count As Integer = (NextFeeDateForUserInPrevTariff - PrevFeeDateForUserInPrevTariff).TotalDays
          ' Here PaysCount starts as the number of days already elapsed in the period.
          PaysCount = (CurDate - PrevFeeDateForUserInPrevTariff).TotalDays
          ' Without PartPay, the whole period's fee is charged.
          Dim PartOfMonth As Single = 1

          If MyPrevTariff.PartPay Then

            'Bug47939
            Dim tmpDate2 As Date = PrevFeeDateForUserInPrevTariff
            ' Each day from the previous fee date up to the current bill date that is missing from
            ' the positive-balance list is dropped from the count. The body runs at least once.
            ' Example: 10 elapsed days with 3 missing gives 7, so the share is 7/30.
            Do While True
              If DaysInLastMonthWithPositiveBallance2.IndexOf(tmpDate2) < 0 Then
                PaysCount -= 1
              End If
              tmpDate2 = tmpDate2.AddDays(1)
              If (CurDate - tmpDate2).TotalSeconds <= 0 Then Exit Do
            Loop

            ' Clamping keeps a day missing outside the elapsed range from producing a negative
            ' charge.
            If PaysCount < 0 Then PaysCount = 0

            PartOfMonth = PaysCount / Count
          End If

          Dim FeeAndPortSize() As Decimal = GetPersonalFeeSize(Usr, MyPrevTariff, DateTime.MinValue, False)

          ' Negated because this branch charges the user rather than refunding.
          Dim PrevFeeSumm As Single = -TrimDigit(FeeAndPortSize(0) * PartOfMonth, 2)
          Dim PrevPortSumm As Single = -TrimDigit(FeeAndPortSize(1) * PartOfMonth, 2)

          'NotAddBlock
          Dim NewFee As New User.BillingInfo.ScheduledPayingInfo(Now, PrevFeeSumm, Usr, GetRandomString(7, "0", "1", "2", "3", "4", "5", "6", "7", "8", "9"), User.BillingInfo.ScheduledPayingServiceInitializer.Tariff, MyPrevTariff.GUID, 0, User.BillingInfo.ScheduledPayingServiceAction.ProcessFee, False, False, If(Usr.Billing.PersonalFeeAlgoritm > User.BillingInfo.PersonalFeeOrCreditAlgoritmType.AsInTariff, True, False), False, False)
          ' Unlike the refund, these payments are dated Now. They reference only the previous
          ' tariff and use the ordinary ProcessFee and PortPay actions.
          Dim NewFee2 As New User.BillingInfo.ScheduledPayingInfo(Now, PrevPortSumm, Usr, GetRandomString(7, "0", "1", "2", "3", "4", "5", "6", "7", "8", "9"), User.BillingInfo.ScheduledPayingServiceInitializer.Tariff, MyPrevTariff.GUID, 0, User.BillingInfo.ScheduledPayingServiceAction.PortPay, False, False, If(Usr.Billing.PersonalFeeAlgoritm > User.BillingInfo.PersonalFeeOrCreditAlgoritmType.AsInTariff, True, False), False, False)
          NewFee.FixedSumm = True
          NewFee2.FixedSumm = True

          ProcessNewFee(NewFee, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, 1, True, True, 0, False, False, 0, NoWaitCash, False, False)
          ProcessNewFee(NewFee2, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, 2, True, True, 0, False, False, 0, NoWaitCash, False, False)
        End If

      ElseIf MyPrevTariff.PayTime = PayTimeInfo.PostFee Then


        Dim FeeAndPortSize() As Decimal = GetPersonalFeeSize(Usr, MyPrevTariff, DateTime.MinValue, False)
        ' The full fee is charged, rounded to two decimals with midpoints away from zero. Example:
        ' 12.345 becomes -12.35.
        Dim PrevFeeSumm As Single = Round(-FeeAndPortSize(0), 2, MidpointRounding.AwayFromZero)
        Dim PrevPortSumm As Single = Round(-FeeAndPortSize(1), 2, MidpointRounding.AwayFromZero)

        ' As in the prepaid refund, WaitNewCash is called before the payments are built.
        WaitNewCash(Usr)
        Dim NewFee As New User.BillingInfo.ScheduledPayingInfo(Now, PrevFeeSumm, Usr, GetRandomString(7, "0", "1", "2", "3", "4", "5", "6", "7", "8", "9"), User.BillingInfo.ScheduledPayingServiceInitializer.Tariff, MyPrevTariff.GUID, 0, User.BillingInfo.ScheduledPayingServiceAction.ProcessFee, False, False, If(Usr.Billing.PersonalFeeAlgoritm > User.BillingInfo.PersonalFeeOrCreditAlgoritmType.AsInTariff, True, False), False, False)
        Dim NewFee2 As New User.BillingInfo.ScheduledPayingInfo(Now, PrevPortSumm, Usr, GetRandomString(7, "0", "1", "2", "3", "4", "5", "6", "7", "8", "9"), User.BillingInfo.ScheduledPayingServiceInitializer.Tariff, MyPrevTariff.GUID, 0, User.BillingInfo.ScheduledPayingServiceAction.PortPay, False, False, If(Usr.Billing.PersonalFeeAlgoritm > User.BillingInfo.PersonalFeeOrCreditAlgoritmType.AsInTariff, True, False), False, False)
        NewFee.FixedSumm = True
        NewFee2.FixedSumm = True

        ProcessNewFee(NewFee, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, 1, True, True, 0, False, False, 0, NoWaitCash, False, False)

        'kredit s novogo tarifa
        Usr.Billing.PaysCountInCurTariff = 0
        ' The reset sits between the fee and port payments, so only the port payment is processed
        ' with zeroed counters.
        Usr.Billing.PaysCountInCurTariff2 = 0


        ProcessNewFee(NewFee2, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, 2, True, True, 0, False, False, 0, NoWaitCash, False, False)

      End If
    Catch ex As Exception
      ' Any failure is logged and swallowed. Payments already processed before the failure stay in
      ' place.
      ErrorToLog(ex, "", False, False, False)
    End Try
  End Sub

End Class
End Namespace
