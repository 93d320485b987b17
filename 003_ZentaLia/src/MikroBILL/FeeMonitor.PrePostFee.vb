' Maintains a user's scheduled billing entries for turbo, promised-payment, tariff and service
' charges, and decides whether each charge goes ahead. CheckTurboFee and CheckPromisedFee first
' reduce the system-initiated entries in Usr.Billing.ScheduledPaying to one per kind. They then
' create or refresh those entries, pricing new ones through ProcessNewFee when Core_Base.MyParams
' is initialized. CheckPrePostFeeOnService and CheckPrePostFeeOnTariff take one scheduled charge
' and compare money plus credit against it. Using the prepaid or postpaid setting, they block,
' skip, or charge for the share of the period that the balance was positive. The tariff check may
' start an automatic promised payment to cover a shortfall, and calls MoveToBlockTarif to switch
' the user onto a block tariff; every method logs exceptions through ErrorToLog and falls back to
' a fixed result.
Namespace ZentaLia
Partial Class FeeMonitor

    ''' <summary>
    ''' Keeps at most one TurboFee entry in the schedule and, for a turbo whose PayTime is PostFee,
    ''' creates or refreshes it to charge the turbo cost on the next tariff fee date. Returns that
    ''' entry, or Nothing on error or when none exists. With SummPayments an unchanged entry
    ''' accumulates the new charge instead of being replaced, e.g. an entry of -100 with a turbo
    ''' cost of 100 becomes -200.
    ''' </summary>
    Friend Function CheckTurboFee(Usr As User, DaysInLastMonthWithNegativeBallance2 As List(Of Date), DaysInLastMonthWithPositiveBallance2 As List(Of Date), Optional ByVal SummPayments As Boolean = False) As User.BillingInfo.ScheduledPayingInfo
        Try
            Dim VPNPay As User.BillingInfo.ScheduledPayingInfo = Nothing
            ' Walking backwards lets Remove run inside the loop without shifting indices still to
            ' be visited; the TurboFee entry nearest the end of the list is kept and earlier
            ' duplicates are dropped.
            For n = Usr.Billing.ScheduledPaying.Count - 1 To 0 Step -1
                Dim CurTurboPay As User.BillingInfo.ScheduledPayingInfo = Usr.Billing.ScheduledPaying.Item(n)
                If Not IsNothing(CurTurboPay) Then
                    If CurTurboPay.SystemPayInitializer = User.BillingInfo.ScheduledPayingServiceInitializer.TurboFee Then
                        If IsNothing(VPNPay) Then
                            VPNPay = CurTurboPay
                        Else

                            Usr.Billing.ScheduledPaying.Remove(CurTurboPay)
                        End If
                    End If
                End If
            Next
            ' Without an active turbo, or for a turbo that is not PostFee, the deduplicated entry,
            ' if any, is returned untouched.
            If IsTurbo(Usr, 0) Then
                Dim CurTurbo As Settings.TurboInfo = FindIndexCore.FindTurboFromGUID(Usr.Billing.TurboGUID)
                If Not IsNothing(CurTurbo) Then
                    If CurTurbo.PayTime = Settings.PayTimeInfo.PostFee Then
                        ' Charges are stored as negative amounts; the entry gets a seven-character
                        ' identifier from GetRandomString over the digits 0-9 and points back to
                        ' the turbo through its GUID.
                        Dim NewTurbBoPay As New User.BillingInfo.ScheduledPayingInfo(GetNextTariffFeeDateFromDate(Usr, Usr.Billing.Tarif, Now), -CurTurbo.TurboCost, Usr, GetRandomString(7, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9}), User.BillingInfo.ScheduledPayingServiceInitializer.TurboFee, CurTurbo.GUID, 0, User.BillingInfo.ScheduledPayingServiceAction.Turbo, False, True, False, False, False)
                        If IsNothing(VPNPay) Then
                            If Not IsNothing(NewTurbBoPay) Then
                                ' PlannedPaySize is only computed once the core parameters are
                                ' initialized; otherwise it keeps its initial value.
                                If Core_Base.MyParams.Initialized Then NewTurbBoPay.PlannedPaySize = ProcessNewFee(NewTurbBoPay, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, 0, False, False, 0, True, False, 0, False, False, False)
                                Usr.Billing.ScheduledPaying.Add(NewTurbBoPay)
                                VPNPay = NewTurbBoPay
                            End If
                        Else
                            ' An entry flagged Changed keeps its date and amount and only has its
                            ' planned size aligned to the stored PaySize, so edits made to it
                            ' survive this refresh.
                            If Not VPNPay.Changed Then
                                VPNPay.PayDate = NewTurbBoPay.PayDate
                                VPNPay.PaySize = If(SummPayments, VPNPay.PaySize + NewTurbBoPay.PaySize, NewTurbBoPay.PaySize)
                                If Core_Base.MyParams.Initialized Then VPNPay.PlannedPaySize = ProcessNewFee(VPNPay, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, 0, False, False, 0, True, False, 0, False, False, False)
                            Else
                                VPNPay.PlannedPaySize = VPNPay.PaySize
                            End If
                        End If
                    End If
                End If
            End If
            Return VPNPay
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Keeps at most one PromisedPayment entry and one PromisedPaymentFee entry and, while a
    ''' promised payment is active, schedules the return of the borrowed amount and the optional fee
    ''' for it. Returns a two-element array {repayment, fee}; either slot may be Nothing, and after
    ''' an exception both are.
    ''' </summary>
    Friend Function CheckPromisedFee(Usr As User, DaysInLastMonthWithNegativeBallance2 As List(Of Date), DaysInLastMonthWithPositiveBallance2 As List(Of Date), Optional ByVal FromInitFee As Boolean = False) As User.BillingInfo.ScheduledPayingInfo()
        Try
            Dim PromisedPay As User.BillingInfo.ScheduledPayingInfo = Nothing
            Dim PromisedPayFEE As User.BillingInfo.ScheduledPayingInfo = Nothing
            ' Same backward deduplication as CheckTurboFee, done separately for the repayment kind
            ' and the fee kind.
            For n = Usr.Billing.ScheduledPaying.Count - 1 To 0 Step -1
                Dim CurPromisedPay As User.BillingInfo.ScheduledPayingInfo = Usr.Billing.ScheduledPaying.Item(n)
                If Not IsNothing(CurPromisedPay) Then
                    If CurPromisedPay.SystemPayInitializer = User.BillingInfo.ScheduledPayingServiceInitializer.PromisedPayment Then
                        If IsNothing(PromisedPay) Then
                            PromisedPay = CurPromisedPay
                        Else

                            Usr.Billing.ScheduledPaying.Remove(CurPromisedPay)
                        End If
                    ElseIf CurPromisedPay.SystemPayInitializer = User.BillingInfo.ScheduledPayingServiceInitializer.PromisedPaymentFee Then
                        If IsNothing(PromisedPayFEE) Then
                            PromisedPayFEE = CurPromisedPay
                        Else

                            Usr.Billing.ScheduledPaying.Remove(CurPromisedPay)
                        End If
                    End If
                End If
            Next
            'Создание Плаежной комиссии
            If IsPromisedPay(Usr, 0, FromInitFee, False) Then
                ' Date.MinValue in DelayedPayStartIn means no start time is recorded, so nothing
                ' is scheduled.
                If Date.Compare(Usr.Billing.DelayedPayStartIn, Date.MinValue) <> 0 Then
                    Dim CurPromisedPay As Settings.DelayedFeeInfo = FindIndexCore.FindDelayedPayFromGUID(Usr.Billing.DelayedFeeGUID)
                    If Not IsNothing(CurPromisedPay) Then
                        ' The repayment falls due DelayedFeeLen2 minutes after the promised
                        ' payment started and withdraws DelayedPayPrevSize; e.g. a start at 10:00
                        ' with a length of 4320 minutes is due at 10:00 three days later.
                        Dim NewDate As Date = Usr.Billing.DelayedPayStartIn.AddMinutes(CurPromisedPay.DelayedFeeLen2(Usr, False, False))
                        Dim NewPromisedPay As New User.BillingInfo.ScheduledPayingInfo(NewDate, -Usr.Billing.DelayedPayPrevSize, Usr, GetRandomString(7, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9}), User.BillingInfo.ScheduledPayingServiceInitializer.PromisedPayment, CurPromisedPay.GUID, 0, User.BillingInfo.ScheduledPayingServiceAction.DelayedFee, False, False, False, False, False)
                        If IsNothing(PromisedPay) Then
                            If Not IsNothing(NewPromisedPay) Then
                                If Core_Base.MyParams.Initialized Then NewPromisedPay.PlannedPaySize = ProcessNewFee(NewPromisedPay, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, 0, False, False, 0, True, False, 0, False, False, False)
                                Usr.Billing.ScheduledPaying.Add(NewPromisedPay)
                                PromisedPay = NewPromisedPay
                            End If
                        Else
                            ' Unlike the turbo entry, an existing repayment only gets its date and
                            ' size copied; its PlannedPaySize is not recomputed here.
                            If Not PromisedPay.Changed Then
                                PromisedPay.PayDate = NewPromisedPay.PayDate
                                PromisedPay.PaySize = NewPromisedPay.PaySize
                            End If
                        End If
                        'Платежная комиссия без абонплаты!
                        If CurPromisedPay.FastReturn_NoFee Then
                            ' The fee is dated FastReturn_NoFee_Size days after the start and is
                            ' only scheduled while that date is still in the future.
                            Dim FastReturn_NoFeeDate As Date = Usr.Billing.DelayedPayStartIn.AddDays(CurPromisedPay.FastReturn_NoFee_Size)
                            If (FastReturn_NoFeeDate - Now).TotalSeconds > 0 Then
                                ' The fee is the delayed-fee cost as a charge, dropped to zero
                                ' when more than FastReturn_NoFee_Size days have passed since
                                ' RealDelayedPayPrevStart; e.g. with a size of 3 and a real start
                                ' 4 days ago the entry is created with amount 0.
                                Dim DelayedPayAbonPayment As Single = -CurPromisedPay.DelayedFeeCost
                                If CurPromisedPay.FastReturn_NoFee Then
                                    If (Now - Usr.Billing.RealDelayedPayPrevStart).TotalDays > CurPromisedPay.FastReturn_NoFee_Size Then
                                        DelayedPayAbonPayment = 0
                                    End If
                                End If
                                Dim NewPromisedPayFEE As New User.BillingInfo.ScheduledPayingInfo(FastReturn_NoFeeDate, DelayedPayAbonPayment, Usr, GetRandomString(7, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9}), User.BillingInfo.ScheduledPayingServiceInitializer.PromisedPaymentFee, CurPromisedPay.GUID, 0, User.BillingInfo.ScheduledPayingServiceAction.DelayedFee, False, False, False, False, False)
                                If IsNothing(PromisedPayFEE) Then
                                    If Not IsNothing(NewPromisedPayFEE) Then
                                        If Core_Base.MyParams.Initialized Then NewPromisedPayFEE.PlannedPaySize = ProcessNewFee(NewPromisedPayFEE, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, 0, False, False, 0, True, False, 0, False, False, False)
                                        Usr.Billing.ScheduledPaying.Add(NewPromisedPayFEE)
                                        PromisedPayFEE = NewPromisedPayFEE
                                    End If
                                Else
                                    If Not PromisedPayFEE.Changed Then
                                        PromisedPayFEE.PayDate = NewPromisedPayFEE.PayDate
                                        PromisedPayFEE.PaySize = NewPromisedPayFEE.PaySize
                                    End If
                                End If
                            End If
                        Else
                            ' Without the no-fee option any existing fee entry is taken out of the
                            ' schedule.
                            If Not IsNothing(PromisedPayFEE) Then
                                Usr.Billing.ScheduledPaying.Remove(PromisedPayFEE)
                            End If
                        End If
                    End If
                End If
            End If

            Return {PromisedPay, PromisedPayFEE}
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
        ' An upper bound of 1 gives two empty slots, so callers that index 0 and 1 still work
        ' after an error.
        Return New User.BillingInfo.ScheduledPayingInfo(1) {}
    End Function


    ''' <summary>
    ''' Moves a user whose tariff has UseBlockTariff onto the tariff returned by
    ''' FindBlockTarifFromUser. In report mode (OnlyReturnFeeSize) nothing changes and True means a
    ''' move would happen. In normal mode the move is applied and False is returned, as it also is
    ''' when no move is needed or an error occurs.
    ''' </summary>
    Friend Function MoveToBlockTarif(Usr As User, OnlyReturnFeeSize As Boolean) As Boolean
        Try
            'Клиент на блокировоном тарифе
            If Usr.Billing.Tarif.UseBlockTariff Then
                Dim NetTarif As Settings.TarifInfo = FindIndexCore.FindBlockTarifFromUser(Usr)
                If Not IsNothing(NetTarif) Then
                    ' A user already on the block tariff needs no move.
                    If Usr.Billing.Tarif.GUID <> NetTarif.GUID Then
                        If Not OnlyReturnFeeSize Then
                            Usr.Billing.MovedOnBlockTarif = True
                            ' Initiator 2 records the source of the change, and NextTarif is set
                            ' to 0 both before and after SetTarif, so it ends at 0 whatever
                            ' SetTarif does with it.
                            Usr.Billing.ChangeTariffInitiator = 2
                            Usr.Billing.NextTarif = 0
                            Usr.Billing.SetTarif(NetTarif.Name, True, False, False, True, False, False, False, False, True, False, False)
                            Usr.Billing.NextTarif = 0
                            Return False
                        End If
                        Return True
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Decides whether a scheduled charge for an additional service goes ahead: True applies it,
    ''' False skips it. Only ProcessFee and Recalculate actions are examined; other actions, and
    ''' exceptions, yield True. With OnlyReturnFeeSize the handler and user flags are left untouched
    ''' and the result only reports the decision.
    ''' </summary>
    Friend Function CheckPrePostFeeOnService(Usr As User, Service As Settings.CustomServiceInfo, SVC_Handler As CurServiceInfo, CurScheduledPay As User.BillingInfo.ScheduledPayingInfo, OnlyReturnFeeSize As Boolean, DaysInLastMonthWithNegativeBallance2 As List(Of Date), DaysInLastMonthWithPositiveBallance2 As List(Of Date), Optional WithForcedPay As Boolean = False) As Boolean
        Try
            If CurScheduledPay.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.ProcessFee Or CurScheduledPay.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.Recalculate Then 'Если услуга должна списать деньги
                ' A service set to charge while the client is stopped is charged unless the user's
                ' tariff is archived.
                If Service.PayIfClientStoped And Not Usr.Billing.Tarif.Archive Then Return True
                ' Charges are negative, so the balance after the charge is money plus credit plus
                ' PaySize rounded to cents; e.g. money 50, credit 0 and a charge of -60 give -10,
                ' which is insufficient, as is exactly 0.
                If Math.Round(CDec(Usr.Billing.Money) + CDec(Usr.Billing.MyCredit) + CDec(CurScheduledPay.PaySize), 2, MidpointRounding.AwayFromZero) <= 0 Then 'И денег недостаточно
                    If Service.PayTime = Settings.PayTimeInfo.PreFee Then 'Если настроено списание до оплаты
                        If Not OnlyReturnFeeSize Then
                            If CurScheduledPay.PaySize = 0 Then Usr.Billing.NoMessageAboutBlock = True
                            ' A charge of at least one cent, or a service that blocks together
                            ' with the client, blocks the service handler unless the payment is
                            ' forced.
                            If (CurScheduledPay.PaySize <= -0.01 Or Service.BlockWithClient) And Not WithForcedPay Then
                                SVC_Handler.BlockedWithNoMoney = True 'То блокируем
                            End If
                        End If
                        Return False 'То пропускаем услугу
                    Else 'если настроено списание после оплаты
                        ' The previous block state is read before it is updated. The first
                        ' shortfall therefore still charges the elapsed postpaid period and only
                        ' blocks afterwards, while a service already blocked is skipped.
                        Dim SVC_BlockedWithNoMoney As Boolean = SVC_Handler.BlockedWithNoMoney
                        If Not OnlyReturnFeeSize Then
                            If CurScheduledPay.PaySize = 0 Then Usr.Billing.NoMessageAboutBlock = True
                            If CurScheduledPay.PaySize <= -0.01 Or Service.BlockWithClient Then
                                SVC_Handler.BlockedWithNoMoney = True
                            End If
                        End If
                        Return Not SVC_BlockedWithNoMoney
                    End If
                Else 'Денег достаточно
                    If Service.PayTime = Settings.PayTimeInfo.PreFee Then 'Если списание до оплаты, то проверяем активность в день списания
                        ' Element 0 of GetUserStatusON_NEW is taken as whether the user is active
                        ' on the payment date.
                        Dim UserIsOn2 As Boolean = GetUserStatusON_NEW(Usr, CurScheduledPay.PayDate, False, False, False)(0)
                        If Not UserIsOn2 Then 'И не активен то
                            If Not OnlyReturnFeeSize Then
                                If CurScheduledPay.PaySize <= -0.01 Or Service.BlockWithClient Then
                                    SVC_Handler.BlockedWithNoMoney = True
                                End If
                            End If
                            Return False 'Пропускаем услугу
                        End If
                    Else 'если списание после оплаты
                        Dim PayDays As Single = 0
                        Dim FeeDate = CurScheduledPay.PayDate 'Находим дату возможного следующего плаежа
                        ' The month whose length divides the charge is the month before the
                        ' payment date when PayTime is 0, otherwise the payment month itself.
                        FeeDate = FeeDate.AddMonths(If(Service.PayTime = 0, -1, 0))
                        'Высчитываем число дней в текущем месяце
                        Dim DaysInCurMonth As Integer = Date.DaysInMonth(FeeDate.Year, FeeDate.Month)
                        ' The divisor becomes 1 for daily and divided-by-days billing and
                        ' PeriodLen for monthly billing with a free-length period. When the
                        ' service is billed with the subscription fee, the divisor follows the
                        ' tariff's own settings.
                        If Service.PayAfterDay2 = Settings.CustomServiceInfo.ServicePaymentType.Everyday Or Service.PayAfterDay2 = Settings.CustomServiceInfo.ServicePaymentType.DevideByDaysAtMonth Then
                            DaysInCurMonth = 1
                        ElseIf Service.PayAfterDay2 = Settings.CustomServiceInfo.ServicePaymentType.Everymonth And Service.DayOrMonth2 = Settings.CustomServiceInfo.ServicePaymentPerion.FreeLen Then
                            DaysInCurMonth = Service.PeriodLen
                        ElseIf Service.PayAfterDay2 = Settings.CustomServiceInfo.ServicePaymentType.WithFee Then 'Если с абоном платой, то берем данные из тарифа
                            If Usr.Billing.Tarif.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.Everyday Or Usr.Billing.Tarif.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.DevideByDaysAtMonth Then
                                DaysInCurMonth = 1
                            ElseIf Usr.Billing.Tarif.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.Everymonth And Usr.Billing.Tarif.DayOrMonth2 = Settings.TarifInfo.TariffPaymentPerion.FreeLen Then
                                DaysInCurMonth = CInt(Usr.Billing.Tarif.PeriodLen)
                            End If
                        End If
                        If Not OnlyReturnFeeSize Then
                            ' In normal mode the paid share is one minus the fraction of
                            ' negative-balance days, and it is counted only if there was at least
                            ' one positive day; e.g. 30 days with 28 negative gives 1 - 28/30 =
                            ' 0.067.
                            Dim UseOnDays As Integer = GetDaysWithNegativeBallanceOnService(Usr, Service, CurScheduledPay.PayDate, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, DaysInCurMonth = 1, Date.MinValue)
                            Dim WorkDaysV2 As Integer = GetDaysWithPositiveBallanceOnService(Usr, Service, CurScheduledPay.PayDate, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2) 'Находим кол-во дней, когда была положительная баланс на услуге
                            If WorkDaysV2 > 0 Then
                                PayDays = CSng(1 - UseOnDays / DaysInCurMonth)
                            End If
                        Else
                            ' In report mode the share is positive days divided by the divisor
                            ' instead.
                            Dim WorkDaysV2 As Integer = GetDaysWithPositiveBallanceOnService(Usr, Service, CurScheduledPay.PayDate, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2) 'Находим кол-во дней, когда была положительная баланс на услуге
                            PayDays = CSng(WorkDaysV2 / DaysInCurMonth)
                        End If


                        ' The share is rounded to two decimals before the 0.033 threshold, so 29
                        ' negative days out of 30 (0.0333, rounded to 0.03) counts as unpaid while
                        ' 28 (0.07) does not; a share left at 0 also lands here.
                        If Math.Round(PayDays, 2) <= 0.033 Then 'Если услуга была оплачена 1 день и менее
                            'То если клиент активен или услуга платит, даже когда клиент блокирован, то пропускаем услугу, иначе не пропускаем
                            Return GetUserStatusON_NEW(Usr, CurScheduledPay.PayDate, False, False, False)(0) Or Service.PayIfClientStoped
                        Else
                            Return True 'Иначе, не пропускаем услугу
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Decides whether a scheduled tariff charge goes ahead, returning True to apply it and False
    ''' to skip it. Along the way it may start an automatic promised payment, block the user for
    ''' lack of money or move them to the block tariff. PaySize, not CurScheduledPay.PaySize, is
    ''' tested against the balance. FeeProcessed is set to False only when a prepaid charge blocks
    ''' the user. NoReturnTrueOnZeroPayment makes several skip paths return PayIfstoped, or False
    ''' for non-charging actions, instead of True; exceptions are logged and give True.
    ''' </summary>
    Friend Function CheckPrePostFeeOnTariff(Usr As User, Tariff As Settings.TarifInfo, CurScheduledPay As User.BillingInfo.ScheduledPayingInfo, OnlyReturnFeeSize As Boolean, DaysInLastMonthWithNegativeBallance2 As List(Of Date), DaysInLastMonthWithPositiveBallance2 As List(Of Date), PaySize As Single, Optional NoReturnTrueOnZeroPayment As Boolean = False, Optional ByRef FeeProcessed As Boolean = True, Optional ByVal NoLoop As Boolean = False) As Boolean
        Try
            If CurScheduledPay.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.ProcessFee Or CurScheduledPay.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.Recalculate Then 'Если услуга должна списать деньги
                ' Charges on an archived tariff are skipped.
                If Not Tariff.Archive Then
                    Dim UseUsPromisePay As Boolean = False
                    Dim CurBallance As Decimal = Math.Round(CDec(Usr.Billing.Money) + CDec(Usr.Billing.MyCredit) + CDec(PaySize), 2, MidpointRounding.AwayFromZero)
                    If CurBallance <= 0 Then 'И денег недостаточно
                        ' Auto credit is withheld when PayAfterPromisedPayment is more than 0.013
                        ' below the rounded DelayedPayPrevSize2.
                        Dim FeeIsDecreased5 As Boolean = Usr.Billing.PayAfterPromisedPayment + 0.013 < Math.Round(Usr.Billing.DelayedPayPrevSize2, 2, MidpointRounding.AwayFromZero)
                        If Usr.Billing.AutoPromisePay And Not UseUsPromisePay And Core_Base.MyParams.AllowAutoCredit And Not FeeIsDecreased5 Then
                            ' Refreshes both status flags from GetUserStatusON_NEW at the current
                            ' time: element 0 goes to StatusON2 and element 1 to StatusON.
                            Dim UserStatus() As Boolean = GetUserStatusON_NEW(Usr, Now, True, NoLoop, False)
                            Dim StausOn2 As Boolean = UserStatus(0)
                            Usr.Billing.StatusON2 = StausOn2
                            Dim StausOn As Boolean = UserStatus(1)
                            Usr.Billing.StatusON = StausOn
                            ' Defaults used when no state is fetched; in NoLoop mode a non-empty
                            ' cached Usr.Billing.TurboAndPromisePay replaces the call to
                            ' GetTurboAndPromisePay, and element 7 is never read.
                            Dim TurboAndPromisePay() As String = {False, False, False, False, 0, False, Now, "", "", "", "", "", False}
                            If NoLoop = False Then
                                TurboAndPromisePay = GetTurboAndPromisePay(Usr, False, False, True)
                            Else
                                If Usr.Billing.TurboAndPromisePay.Length > 0 Then TurboAndPromisePay = Usr.Billing.TurboAndPromisePay
                            End If
                            Dim IsPromisePayActive As Boolean = CBool(TurboAndPromisePay(0)) 'Есть ли активная обещанный платеж
                            Dim IsPromisePayActive2 As Boolean = CBool(TurboAndPromisePay(1)) 'Есть ли влкючение кредита(деньги под автокредит)
                            Dim IsPromisePayActive3 As Boolean = CBool(TurboAndPromisePay(2)) 'Есть ли обещанный платеж, когда кредита нет
                            Dim IsPromisePayActive5 As Boolean = CBool(TurboAndPromisePay(3)) 'есть ли влкючение кредита(деньги под автокредит)

                            Dim PromisePayStatus2 As Integer = CInt(TurboAndPromisePay(4)) '0-не стартовали,1-стартовали,2-уже начали использовать платежи,3-закончили и написали что использовали
                            Dim PromisePaySilentStart As Boolean = CBool(TurboAndPromisePay(5)) 'Кредит включен незаметно,
                            Dim PromisePayStartDateTime As Date = If(IsDate(TurboAndPromisePay(6)), TurboAndPromisePay(6), Date.MinValue) 'Когда взята последняя сумма под автокредит
                            Dim LastRecomendedCredit As String = TurboAndPromisePay(8) 'рекомендуемая сумма под автокредит
                            Dim LastRecomendedCredit2 As String = TurboAndPromisePay(9) 'рекомендуемая сумма под автокредит после блокировки
                            Dim LastRecomendedCredit5 As String = TurboAndPromisePay(10) 'рекомендуемая сумма под автокредит после блокировки
                            Dim LastRecomendedCredit3 As String = TurboAndPromisePay(11) 'рекомендуемая сумма под автокредит после блокировки
                            Dim nOLimit As Boolean = CBool(TurboAndPromisePay(12)) 'Безлимитный кредит
                            If Not OnlyReturnFeeSize Then 'И мы можем установить автокредит
                                ' An automatic promised payment is started only if the credit was
                                ' not started silently and a promised payment is available while
                                ' no credit exists.
                                If Not PromisePaySilentStart And IsPromisePayActive3 Then
                                    UseUsPromisePay = True
                                    Dim TrueFee As Single = PaySize
                                    ' For daily tariffs the charge is scaled to the
                                    ' promised-payment length in days, since DelayedFeeLen2 is in
                                    ' minutes; e.g. -10 per day with 4320 minutes gives -30.
                                    If Tariff.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.Everyday Or Tariff.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.DevideByDaysAtMonth Then
                                        If Not IsNothing(Usr.Billing.Tarif.DelayedFee) Then TrueFee = TrueFee * (Usr.Billing.Tarif.DelayedFee.DelayedFeeLen2(Usr, False, False) / 1440)
                                    End If

                                    Dim FeeSVC As Single = 0
                                    For n = Usr.Billing.ScheduledPaying.Count - 1 To 0 Step -1
                                        Dim CurPay As User.BillingInfo.ScheduledPayingInfo = Usr.Billing.ScheduledPaying.Item(n)
                                        If IsNothing(CurPay) = False Then

                                            ' Each system-initiated entry due within 10 minutes of
                                            ' this charge is added, preferring its planned size.
                                            ' Entries further away count only if they are service
                                            ' charges whose handler is already blocked for lack of
                                            ' money.
                                            If Math.Abs((CurPay.PayDate - CurScheduledPay.PayDate).TotalMinutes) < 10 Then 'Но мы видим платеж без учета разницы
                                                If CurPay.SystemPayInitializer <> 0 Then
                                                    TrueFee += If(CurPay.PlannedPaySize <> 0, CurPay.PlannedPaySize, CurPay.PaySize)
                                                End If
                                            Else
                                                If CurPay.SystemPayInitializer = User.BillingInfo.ScheduledPayingServiceInitializer.Service Then
                                                    Dim CurService As CurServiceInfo = FindIndexCore.FindServiceHandlerFromGUID(Usr, CurPay.DstGUID)
                                                    If Not IsNothing(CurService) Then
                                                        If CurService.BlockedWithNoMoney Then
                                                            TrueFee += CurPay.PaySize
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    Next
                                    Dim TrueFee2 As Single = TrueFee
                                    ' Adding money plus credit, less one cent, turns the total
                                    ' charge into the shortfall; e.g. charges of -30 with money 10
                                    ' give -20.01, and StartPromisePay receives the sign-flipped
                                    ' 20.01.
                                    TrueFee += Usr.Billing.Money + Usr.Billing.MyCredit - 0.01
                                    Dim DelFee As Settings.DelayedFeeInfo = Usr.Billing.Tarif.DelayedFee
                                    If Not IsNothing(DelFee) Then
                                        ' When the delayed fee mirrors the tariff cost, the credit
                                        ' is capped at the charges themselves, so with money -5
                                        ' the shortfall of -35.01 is lifted back to -30. Money
                                        ' below CashFromDaysMin sets the amount to 0.
                                        If DelFee.AsTarifCost Then
                                            If TrueFee < TrueFee2 Then TrueFee = TrueFee2
                                            If Usr.Billing.Money < DelFee.CashFromDaysMin Then TrueFee = 0
                                        End If
                                    End If
                                    StartPromisePay(Usr, "*", False, 0, True, False, 0, InitiatorType.Auto, -TrueFee, True)
                                End If
                            End If
                        End If
                        ' Report mode stops here with True, before any blocking or tariff move.
                        If OnlyReturnFeeSize Then
                            Return True
                        Else
                            ' With OnlyReturnFeeSize False at this point, MoveToBlockTarif applies
                            ' any move and returns False, so the prepaid and postpaid checks below
                            ' still run.
                            If Not MoveToBlockTarif(Usr, OnlyReturnFeeSize) Then
                                If Tariff.PayTime = Settings.PayTimeInfo.PreFee Then 'Если настроено списание до оплаты
                                    If Not OnlyReturnFeeSize Then
                                        If Usr.Billing.PayIfstoped = False Then
                                            ' A user who just received an automatic promised
                                            ' payment is charged; otherwise they are blocked for
                                            ' lack of money, FeeProcessed is cleared and the
                                            ' charge is skipped.
                                            If Not UseUsPromisePay Then
                                                If CurScheduledPay.PaySize = 0 Then Usr.Billing.NoMessageAboutBlock = True
                                                Usr.Billing.BlockedWithNoMoney = True 'То блокируем
                                                FeeProcessed = False
                                            Else
                                                Return True
                                            End If
                                            Return False 'То пропускаем услугу
                                        End If
                                    Else
                                        If Usr.Billing.BlockedWithNoMoney Then
                                            Return True
                                        End If
                                    End If
                                    ' Users who pay while stopped reach this point and are
                                    ' charged.
                                    If NoReturnTrueOnZeroPayment Then
                                        Return Usr.Billing.PayIfstoped
                                    Else
                                        Return True
                                    End If
                                Else 'если настроено списание после оплаты
                                    Dim PayDays As Single = 0
                                    Dim FeeDate = CurScheduledPay.PayDate 'Находим дату возможного следующего плаежа
                                    FeeDate = FeeDate.AddMonths(If(Tariff.PayTime = 0, -1, 0))
                                    'Высчитываем число дней в текущем месяце
                                    Dim DaysInCurMonth As Integer = Date.DaysInMonth(FeeDate.Year, FeeDate.Month)
                                    If Tariff.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.Everyday Or Tariff.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.DevideByDaysAtMonth Then
                                        DaysInCurMonth = 1
                                    ElseIf Tariff.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.Everymonth And Tariff.DayOrMonth2 = Settings.TarifInfo.TariffPaymentPerion.FreeLen Then
                                        DaysInCurMonth = CInt(Tariff.PeriodLen)
                                    End If
                                    If Not OnlyReturnFeeSize Then
                                        ' Same share computation as for services, except that
                                        ' negative days are counted with the flag set when the
                                        ' entry came from creation or billing is daily, and both
                                        ' counts also receive the scheduled entry.
                                        Dim UseOnDays As Integer = GetDaysWithNegativeBallanceOnTariff(Usr, Tariff, CurScheduledPay.PayDate, True, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, CurScheduledPay.FromCreate Or DaysInCurMonth = 1, CurScheduledPay, OnlyReturnFeeSize)
                                        Dim WorkDaysV2 As Integer = GetDaysWithPositiveBallanceOnTariff(Usr, Tariff, CurScheduledPay.PayDate, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, CurScheduledPay) 'Находим кол-во дней, когда была положительная баланс на тарифе
                                        If WorkDaysV2 > 0 Then
                                            PayDays = CSng(1 - UseOnDays / DaysInCurMonth)
                                        End If
                                    Else
                                        Dim WorkDaysV2 As Integer = GetDaysWithPositiveBallanceOnTariff(Usr, Tariff, CurScheduledPay.PayDate, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, CurScheduledPay) 'Находим кол-во дней, когда была положительная баланс на тарифе
                                        PayDays = CSng(WorkDaysV2 / DaysInCurMonth)
                                    End If

                                    ' Below the threshold the charge goes ahead by default; with
                                    ' NoReturnTrueOnZeroPayment it goes ahead only for an active
                                    ' user or one who pays while stopped.
                                    If Math.Round(PayDays, 2) <= 0.033 Then 'Если тариф был оплачен 1 день и менее
                                        If NoReturnTrueOnZeroPayment Then
                                            'Если клиент активен или тариф платит, даже когда клиент блокирован, то пропускаем услугу, иначе не пропускаем
                                            Return GetUserStatusON_NEW(Usr, CurScheduledPay.PayDate, False, False, False)(0) Or Usr.Billing.PayIfstoped
                                        Else
                                            Return True
                                        End If
                                    Else
                                        Return True 'Иначе, не пропускаем услугу
                                    End If
                                End If
                            End If
                        End If
                    Else 'Денег достаточно
                        If Not OnlyReturnFeeSize Then
                            If Tariff.PayTime = Settings.PayTimeInfo.PreFee Then
                                ' An authorization window that is open now, between StartDate and
                                ' StopDate, clears the no-money block.
                                If Usr.Autorize.Enabled And (Now - Usr.Autorize.StartDate).TotalSeconds > 0 And (Now - Usr.Autorize.StopDate).TotalSeconds < 0 Then
                                    Usr.Billing.BlockedWithNoMoney = False
                                ElseIf Math.Abs(TrimDigit(CurScheduledPay.PaySize, 2)) >= 0.007 Then
                                    If Not Usr.Billing.PayIfstoped Then Usr.Billing._BlockedWithNoMoney = True
                                    Return Usr.Billing.PayIfstoped
                                End If
                            End If
                        End If
                        ' A user inactive on the payment date is skipped only when
                        ' NoReturnTrueOnZeroPayment is set and the user does not pay while
                        ' stopped.
                        If Not GetUserStatusON_NEW(Usr, CurScheduledPay.PayDate, False, False, False)(0) Then
                            If NoReturnTrueOnZeroPayment Then
                                Return Usr.Billing.PayIfstoped
                            Else
                                Return True
                            End If
                        End If
                    End If
                Else
                    Return False
                End If
            Else
                ' Non-charging actions other than PortPay go ahead unless
                ' NoReturnTrueOnZeroPayment is set.
                If CurScheduledPay.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.PortPay Then
                    Return True
                Else
                    If NoReturnTrueOnZeroPayment Then
                        Return False
                    Else
                        Return True
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return True
    End Function

End Class
End Namespace
