' Keeps a customer's balance and runs everything that follows a change to it. Reading returns
' either the locally stored amount or the amount of a linked money account. Setting it, once the
' core parameters are initialized, compares the new value with the old one and then, in order:
' updates tariff flags and payment statistics, queues matching triggers, handles automatic closing
' of promised payments, prepares notifications, stores the value and writes it to SQL, and
' recomputes status. Collected SMS messages are queued only after the balance and status have been
' updated. Several one-shot flags are reset at the end so they affect a single assignment.
Namespace ZentaLia
Partial Class User
    Implements ICloneable
    Friend Partial Class BillingInfo
        Implements ICloneable

        ''' <summary>
        ''' A negative MoneyAccount means the balance lives in MoneyAccountObj, and both getter and
        ''' setter use that object instead of _Money when it exists.
        ''' </summary>
        Friend Property Money As Single
            Get
                ' When the balance is delegated but no account object is present, the getter
                ' reports 0 rather than the local field.
                If MoneyAccount < 0 Then
                    If Not IsNothing(MoneyAccountObj) Then
                        Return CSng(MoneyAccountObj.Money)
                    Else
                        Return 0
                    End If
                End If
                Return _Money
            End Get
            Set(value As Single)
                ' These are declared outside the Try so the storage block after the initialized
                ' section can still read oldMoney. When the core is not initialized, oldMoney
                ' keeps its default of 0.
                Dim oldMoney As Single
                Dim moneyDiff As Decimal
                Dim roundedDiff As Decimal
                Try
                    Dim usr As User = Parent
                    Dim smsList As New List(Of Settings.SMS_SEND_INFO)
                    ' Set once fee payments are pulled forward by this change. It decides whether
                    ' #CASH# is filled in and is copied onto each queued SMS.
                    Dim afterDelayedPay As Boolean = False

                    If Core_Base.MyParams.Initialized Then
                        ' Money still returns the old balance here, because the new value is
                        ' written only in the storage block further down.
                        oldMoney = Money
                        ' Exit Try jumps to the end of the outer Try, so an unchanged balance
                        ' skips storage, triggers and notifications. Only the final flag resets
                        ' run.
                        If value = oldMoney Then Exit Try

                        ' Reaching or passing the negative credit limit raises
                        ' AfterBlockMonthPaymentNeeded when the tariff asks for it. Otherwise,
                        ' with recalculation enabled, the flag is cleared only if the new balance
                        ' still covers a month of cost.
                        If value <= -MyCredit Then
                            If Tarif.AfterBlockMonthPaymentNeeded Then AfterBlockMonthPaymentNeeded = True
                        ElseIf Tarif.AfterChangeTarifUseRecalculate AndAlso AfterBlockMonthPaymentNeeded Then
                            Dim negDays As New List(Of Date)
                            Dim posDays As New List(Of Date)
                            negDays.AddRange(usr.Billing.DaysInLastMonthWithNegativeBallance2)
                            posDays.AddRange(usr.Billing.DaysInLastMonthWithPositiveBallance2)
                            Dim dayCost As Single = -Core_Base.GetDayCost(usr, False, False, False)
                            ' For daily and divided-by-days tariffs the day cost is scaled to the
                            ' current month. For example, a dayCost of -10 in a 30-day month
                            ' becomes -300.
                            If usr.Billing.Tarif.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.Everyday Or usr.Billing.Tarif.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.DevideByDaysAtMonth Then dayCost *= Date.DaysInMonth(Now.Year, Now.Month)
                            ' Continuing the example, a value of 250 and a credit of 100 give
                            ' restMoney = 250 + 100 - 300 = 50. That is above zero, so the
                            ' month-payment requirement is lifted.
                            Dim restMoney As Decimal = Math.Round(CDec(value) + CDec(usr.Billing.MyCredit) + CDec(dayCost), 2, MidpointRounding.AwayFromZero)
                            If restMoney > 0 Then AfterBlockMonthPaymentNeeded = False
                        End If

                        NeedToUpdateRecomendations = True
                        ' LastBallanceChanged moves only for changes that still show as at least
                        ' one cent after rounding.
                        If Math.Abs(Math.Round(CDbl(value - oldMoney), 2)) >= 0.01 Then LastBallanceChanged = Now
                        moneyDiff = CDec(value - oldMoney)
                        ' Sub-cent differences are not reported. LastChangeMoneyComment is cleared
                        ' right after, so a comment applies to a single balance change only.
                        If Math.Round(moneyDiff, 2, MidpointRounding.AwayFromZero) <> 0 Then Core_Base.UpdateUserSideMoney(Parent, CSng(moneyDiff), LastChangeMoneyComment)
                        LastChangeMoneyComment = ""

                        ' Each trigger is handled in its own Try, so a bad trigger is logged
                        ' without stopping the rest.
                        For i As Integer = Core_Base.MyParams.Triggers.Count - 1 To 0 Step -1
                            Try
                                Dim trig As Settings.TriggerInfo = Core_Base.MyParams.Triggers(i)
                                ' The limit is stored as text. The decimal separator is normalized
                                ' before the numeric check and conversion, and triggers with a
                                ' non-numeric limit skip the threshold checks only.
                                If IsNumeric(trig.TrafLimit.Replace(Core_Base.BadDecimalSeparator, Core_Base.GoodDecimalSeparator)) Then
                                    Dim limit As Single = CSng(trig.TrafLimit.Replace(Core_Base.BadDecimalSeparator, Core_Base.GoodDecimalSeparator))
                                    If trig.TriggerType = 1 And trig.Enabled Then
                                        ' Type 1 fires on a downward crossing, when old >= limit >
                                        ' new. With limit 100, going from 150 to 90 fires, while
                                        ' going from 150 to 100 does not.
                                        If limit > value And oldMoney >= limit Then
                                            ' A trigger applies when its linked objects contain
                                            ' the fixed catch-all number, the customer's tariff
                                            ' GUID or the customer's group GUID.
                                            If trig.LinkedObjects.IndexOf(12211221122112) > -1 Or trig.LinkedObjects.IndexOf(usr.Billing.Tarif.GUID) > -1 Or trig.LinkedObjects.IndexOf(usr.Billing.Group.GUID) > -1 Then
                                                Dim stackItem As New Settings.TriggerStackInfo(Core_Base.MyParams.Triggers(i).GUID, usr, Settings.ScritStackObjectType.Other, 0, Nothing, Nothing)
                                                If Not IsNothing(stackItem) Then
                                                    ' TriggerStack is shared with other threads, so each
                                                    ' addition is made under a lock on the list itself.
                                                    SyncLock Core_Base.MyParams.TriggerStack
                                                        Core_Base.MyParams.TriggerStack.Add(stackItem)
                                                    End SyncLock
                                                End If
                                            End If
                                        End If
                                    End If
                                    If trig.TriggerType = 14 And trig.Enabled Then
                                        ' Type 14 mirrors type 1 for upward crossings, when old <=
                                        ' limit < new. For example, limit 0 with a move from -5 to
                                        ' 20 fires.
                                        If limit < value And oldMoney <= limit Then
                                            If trig.LinkedObjects.IndexOf(12211221122112) > -1 Or trig.LinkedObjects.IndexOf(usr.Billing.Tarif.GUID) > -1 Or trig.LinkedObjects.IndexOf(usr.Billing.Group.GUID) > -1 Then
                                                Dim stackItem As New Settings.TriggerStackInfo(trig.GUID, usr, Settings.ScritStackObjectType.Other, 0, Nothing, Nothing)
                                                If Not IsNothing(stackItem) Then
                                                    SyncLock Core_Base.MyParams.TriggerStack
                                                        Core_Base.MyParams.TriggerStack.Add(stackItem)
                                                    End SyncLock
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                                ' Type 15 ignores the limit and fires on any change. It passes the
                                ' difference rounded to two places, which is value minus the
                                ' still-unchanged old balance.
                                If trig.TriggerType = 15 And trig.Enabled Then
                                    If trig.LinkedObjects.IndexOf(12211221122112) > -1 Or trig.LinkedObjects.IndexOf(usr.Billing.Tarif.GUID) > -1 Or trig.LinkedObjects.IndexOf(usr.Billing.Group.GUID) > -1 Then
                                        Dim stackItem As New Settings.TriggerStackInfo(trig.GUID, usr, Settings.ScritStackObjectType.Other, 0, Math.Round(CDbl(value - Money), 2, MidpointRounding.AwayFromZero), Nothing)
                                        If Not IsNothing(stackItem) Then
                                            SyncLock Core_Base.MyParams.TriggerStack
                                                Core_Base.MyParams.TriggerStack.Add(stackItem)
                                            End SyncLock
                                        End If
                                    End If
                                End If
                            Catch ex As Exception
                                Core_Base.ErrorToLog(ex, "", False, False, False)
                            End Try
                        Next

                        PrevMoney = oldMoney
                        ' Money still returns the old amount here, so this is the change rounded
                        ' away from zero to cents. For example, going from 100 to 150.456 gives
                        ' 50.46.
                        roundedDiff = CDec(Math.Round(CDbl(value - Money), 2, MidpointRounding.AwayFromZero))

                        If Core_Base.MyParams.Initialized Then
                            ' NoChangeMonthPay keeps this one change out of the monthly
                            ' statistics. Increases add to PaysInCurMonth, and zero or negative
                            ' changes add their absolute size to SpentMoney, so a change of -30
                            ' adds 30.
                            If Not NoChangeMonthPay Then
                                If roundedDiff > 0 Then
                                    PaysInCurMonth += roundedDiff
                                Else
                                    SpentMoney -= roundedDiff
                                End If
                            End If
                        End If
                        ' Any real top-up clears the four SMS reminder-sent flags, so low-balance
                        ' reminders can be sent again later.
                        If CDbl(roundedDiff) >= 0.005 Then
                            SMSFirstSend_ByDays = False
                            SMSSecondSend_ByDays = False
                            SMSFirstSend_ByMoney = False
                            SMSSecondSend_ByMoney = False
                        End If
                        ' The flag is consumed whether or not it was used, so it affects only this
                        ' assignment.
                        NoChangeMonthPay = False
                        If roundedDiff > 0 Then PayAfterPromisedPayment += CSng(roundedDiff)
                        ' Once top-ups since the promised payment reach its previous size, and
                        ' DelayedFeeClosedAt is still at or above 99999, DelayedFeeClosedAt
                        ' records the days elapsed since DelayedPayStartIn.
                        If Math.Round(CDbl(PayAfterPromisedPayment), 2, MidpointRounding.AwayFromZero) >= Math.Round(CDbl(DelayedPayPrevSize), 2, MidpointRounding.AwayFromZero) And DelayedFeeClosedAt >= 99999 Then
                            DelayedFeeClosedAt = CSng((Now - DelayedPayStartIn).TotalDays)
                        End If

                        ' Ordinary changes go through promised-payment closing and the top-up
                        ' notice. A change flagged as starting a delayed fee sends only the
                        ' delayed-fee notice in the Else branch.
                        If Not ThisIsStartDelayedFee Then
                            Try
                                If Core_Base.IsPromisedPay(usr, 0, False, False) Then
                                    ' The customer's own delayed-fee setting wins, and the
                                    ' tariff's setting is used when the GUID finds none.
                                    Dim fee As Settings.DelayedFeeInfo = FindIndexCore.FindDelayedPayFromGUID(usr.Billing.DelayedFeeGUID)
                                    If IsNothing(fee) Then fee = usr.Billing.Tarif.DelayedFee
                                    If fee.AutoFinish And value > _Money Then
                                        If Not IsNothing(Core_Base.BG_Fee) Then
                                            Dim finishFee As Boolean = False
                                            If Not IsNothing(fee) Then
                                                Try
                                                    Dim negDays As New List(Of Date)
                                                    Dim posDays As New List(Of Date)
                                                    negDays.AddRange(usr.Billing.DaysInLastMonthWithNegativeBallance2)
                                                    posDays.AddRange(usr.Billing.DaysInLastMonthWithPositiveBallance2)
                                                    ' CheckPromisedFee returns the planned fee entries.
                                                    ' Index 0 and index 1 are the only ones read here,
                                                    ' each checked for length and Nothing before use.
                                                    Dim plannedFees As ScheduledPayingInfo() = Core_Base.BG_Fee.CheckPromisedFee(usr, negDays, posDays, False)
                                                    If fee.FastReturn_NoFee Then
                                                        ' Inside the fast-return window, counted in days
                                                        ' since RealDelayedPayPrevStart, the second fee is
                                                        ' waived: it is dated now with zero size and marked
                                                        ' Changed. That happens when the balance plus the
                                                        ' first fee stays above the credit limit.
                                                        If (Now - usr.Billing.RealDelayedPayPrevStart).TotalDays <= fee.FastReturn_NoFee_Size Then
                                                            If plannedFees.Length > 1 AndAlso Not IsNothing(plannedFees(1)) AndAlso plannedFees.Length > 0 AndAlso Not IsNothing(plannedFees(0)) AndAlso Math.Round(CDbl(value + plannedFees(0).PaySize), 2, MidpointRounding.AwayFromZero) > -MyCredit Then
                                                                afterDelayedPay = True
                                                                plannedFees(1).PayDate = Now
                                                                plannedFees(1).PaySize = 0
                                                                plannedFees(1).PlannedPaySize = 0
                                                                plannedFees(1).Changed = True
                                                                finishFee = True
                                                                ' Exit Try leaves only the inner Try, skipping the
                                                                ' general fee sum below while keeping finishFee set.
                                                                Exit Try
                                                            End If
                                                        Else
                                                            If plannedFees.Length > 0 AndAlso Not IsNothing(plannedFees(0)) AndAlso Math.Round(CDbl(value + plannedFees(0).PaySize), 2, MidpointRounding.AwayFromZero) > -MyCredit Then
                                                                finishFee = True
                                                                Exit Try
                                                            End If
                                                        End If
                                                    End If
                                                    Dim feeToPay As Single = 0
                                                    If plannedFees.Length > 0 Then
                                                        If Not IsNothing(plannedFees(0)) Then feeToPay = plannedFees(0).PaySize
                                                        If plannedFees.Length > 1 AndAlso Not IsNothing(plannedFees(1)) Then
                                                            ' The second fee counts only outside the fast-return
                                                            ' window or when fast return is off. For example,
                                                            ' value 50 with fees of -20 and -40 gives -10, which
                                                            ' does not finish the fee.
                                                            If (Now - usr.Billing.RealDelayedPayPrevStart).TotalDays > fee.FastReturn_NoFee_Size Or Not fee.FastReturn_NoFee Then feeToPay += plannedFees(1).PaySize
                                                        End If
                                                        If Math.Round(CDbl(value + feeToPay), 2, MidpointRounding.AwayFromZero) > 0 And StatusON Then finishFee = True
                                                    End If
                                                Catch ex As Exception
                                                    Core_Base.ErrorToLog(ex, "", False, False, False)
                                                End Try
                                            End If
                                            ' The fee is also closed when the new balance, reduced
                                            ' by the previous delayed-pay size, stays above the
                                            ' credit limit.
                                            If finishFee OrElse Math.Round(CDbl(value - usr.Billing.DelayedPayPrevSize), 2, MidpointRounding.AwayFromZero) > -MyCredit Then
                                                If Math.Round(CDbl(value), 2, MidpointRounding.AwayFromZero) > -usr.Billing.MyCredit Then
                                                    Dim negDays As New List(Of Date)
                                                    Dim posDays As New List(Of Date)
                                                    negDays.AddRange(usr.Billing.DaysInLastMonthWithNegativeBallance2)
                                                    posDays.AddRange(usr.Billing.DaysInLastMonthWithPositiveBallance2)
                                                    ' Fees are fetched again so this pass works on fresh
                                                    ' entries, independent of any changes made in the
                                                    ' check above.
                                                    Dim plannedFees As ScheduledPayingInfo() = Core_Base.BG_Fee.CheckPromisedFee(usr, negDays, posDays, False)
                                                    Dim feeSum As Single = 0
                                                    If plannedFees.Length > 0 AndAlso Not IsNothing(plannedFees(0)) Then feeSum += plannedFees(0).PaySize
                                                    If plannedFees.Length > 1 AndAlso Not IsNothing(plannedFees(1)) Then
                                                        If fee.FastReturn_NoFee Then
                                                            If (Now - usr.Billing.RealDelayedPayPrevStart).TotalDays <= fee.FastReturn_NoFee_Size Then
                                                                plannedFees(1).PaySize = 0
                                                                plannedFees(1).PlannedPaySize = 0
                                                            End If
                                                        End If
                                                        feeSum += plannedFees(1).PaySize
                                                    End If
                                                    ' When the balance covers the summed fees within the
                                                    ' credit, the remaining fees are dated now and
                                                    ' marked Changed. BG_Fee.ShortCycle is also set.
                                                    If feeSum + value > -MyCredit Then
                                                        If plannedFees.Length > 0 AndAlso Not IsNothing(plannedFees(0)) Then
                                                            afterDelayedPay = True
                                                            afterDelayedPay += plannedFees(0).PaySize
                                                            plannedFees(0).PayDate = Now
                                                            plannedFees(0).Changed = True
                                                        End If
                                                        If plannedFees.Length > 1 AndAlso Not IsNothing(plannedFees(1)) Then
                                                            afterDelayedPay = True
                                                            afterDelayedPay += plannedFees(1).PaySize
                                                            plannedFees(1).PayDate = Now
                                                            plannedFees(1).Changed = True
                                                        End If
                                                        Core_Base.BG_Fee.ShortCycle = True
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If

                                ' LastCashAdd moves only for changes of at least 0.05.
                                ' NoChangeAddCashDate suppresses it once and is cleared only when
                                ' this threshold is met.
                                If CDbl(roundedDiff) >= 0.05 Then
                                    If Not NoChangeAddCashDate Then LastCashAdd = Now
                                    NoChangeAddCashDate = False
                                End If
                                ' The top-up notice needs the informer and add-cash notices
                                ' enabled, a change at or above MinSMSsumm after rounding both to
                                ' cents, and a tariff that is not archived.
                                If Core_Base.MyParams.SMSInformer.UseSMSInformer And Core_Base.MyParams.SMSInformer.UseSMSInformerWithAddCash And CDbl(Math.Round(roundedDiff, 2, MidpointRounding.AwayFromZero)) >= Math.Round(CDbl(Core_Base.MyParams.SMSInformer.MinSMSsumm), 2, MidpointRounding.AwayFromZero) And Not usr.Billing.Tarif.Archive Then
                                    Dim msgText As String = ""
                                    ' The second template is chosen for customers reachable on
                                    ' Telegram: the feature is on, the ID is set, and the user is
                                    ' marked good and willing.
                                    If Core_Base.MyParams.UseTelegramMessages And usr.Billing.TelegramUserID > -1 And usr.Billing.TelegramGoodUser And usr.Billing.SendToTelegram Then
                                        msgText = Core_Base.MyParams.SMSInformer.SMSInformerAddCashText2(usr.Billing.UserWEBlanguage).Replace("#CASH+#", Core_Base.GetFormatedMoney(CSng(roundedDiff)))
                                    Else
                                        msgText = Core_Base.MyParams.SMSInformer.SMSInformerAddCashText(usr.Billing.UserWEBlanguage).Replace("#CASH+#", Core_Base.GetFormatedMoney(CSng(roundedDiff)))
                                    End If
                                    ' #CASH+# is always the change. #CASH# becomes the new balance
                                    ' only when no fees were pulled forward, because after that
                                    ' the stored value is not the final balance.
                                    If Not afterDelayedPay Then msgText = msgText.Replace("#CASH#", Core_Base.GetFormatedMoney(value))
                                    If roundedDiff > 0 Then
                                        ' The receipt link is appended only to increases and
                                        ' cleared at the end of this block, so each receipt is
                                        ' sent once.
                                        If LastReceiptURL.Length > 0 Then msgText = msgText & Core_Base.NewLineConst & Core_Base.MyParams.InitPRO_SMSafterPayText.Replace("#RECEIPT#", LastReceiptURL)
                                    End If
                                    If UseSMS And Not NoSendSMSAfterChangeBallance Then
                                        ' Without sleep-time sending, the message waits for the
                                        ' next allowed SMS time. Either way it is delayed a
                                        ' further 22 seconds.
                                        Dim sendTime As Date = If(Core_Base.MyParams.SMSInformer.SendInSleepTime, Now, Core_Base.GetNextSMStime())
                                        Dim sms As New Settings.SMS_SEND_INFO(0, msgText, usr, 0, "0", True, sendTime.AddSeconds(22), Core_Base.MyParams.SMSInformer.SendInSleepTime, -1, Core_Base.MyParams.SMSOnlyToMessangers, False, False)
                                        sms.AfterDelayedPay = afterDelayedPay
                                        smsList.Add(sms)
                                    End If
                                    ' The email template is sent independently of UseSMS and
                                    ' NoSendSMSAfterChangeBallance.
                                    If Core_Base.IsInEmailService(usr) Then Core_Base.SendHTMLtemplate(usr, Core_Base.MyParams.SMSInformer.SMSInformerAddCashText3)
                                End If
                                If roundedDiff > 0 Then LastReceiptURL = ""
                            Catch ex As Exception
                                Core_Base.ErrorToLog(ex, "", False, False, False)
                            End Try
                        Else
                            Try
                                ' The delayed-fee notice is sent only for changes of at least one
                                ' whole currency unit.
                                If Core_Base.MyParams.SMSInformer.UseSMSInformer And Core_Base.MyParams.SMSInformer.UseDelayedFeeSMS And CDbl(roundedDiff) >= 1 Then
                                    Dim msgText As String = ""
                                    If Core_Base.MyParams.UseTelegramMessages And usr.Billing.TelegramUserID > -1 And usr.Billing.TelegramGoodUser And usr.Billing.SendToTelegram Then
                                        msgText = Core_Base.MyParams.SMSInformer.DelayedFeeSMSText2(usr.Billing.UserWEBlanguage).Replace("#CASH+#", Core_Base.GetFormatedMoney(CSng(roundedDiff)))
                                    Else
                                        msgText = Core_Base.MyParams.SMSInformer.DelayedFeeSMSText(usr.Billing.UserWEBlanguage).Replace("#CASH+#", Core_Base.GetFormatedMoney(CSng(roundedDiff)))
                                    End If
                                    If Not afterDelayedPay Then msgText = msgText.Replace("#CASH#", Core_Base.GetFormatedMoney(value))
                                    If UseSMS And Not NoSendSMSAfterChangeBallance Then
                                        Dim sendTime As Date = If(Core_Base.MyParams.SMSInformer.SendInSleepTime, Now, Core_Base.GetNextSMStime())
                                        Dim sms As New Settings.SMS_SEND_INFO(0, msgText, Parent, 0, "0", True, sendTime.AddSeconds(22), Core_Base.MyParams.SMSInformer.SendInSleepTime, -1, Core_Base.MyParams.SMSOnlyToMessangers, False, False)
                                        sms.AfterDelayedPay = afterDelayedPay
                                        smsList.Add(sms)
                                    End If
                                    If Core_Base.IsInEmailService(usr) Then Core_Base.SendHTMLtemplate(usr, Core_Base.MyParams.SMSInformer.DelayedFeeSMSText3)
                                End If
                            Catch ex As Exception
                                Core_Base.ErrorToLog(ex, "", False, False, False)
                            End Try
                        End If
                    End If

                    Try
                        Dim startMoney As Single = oldMoney
                        ' The new value goes to the linked account when there is one. Otherwise it
                        ' goes to _Money, and the stat row's displayed balance is queued for SQL
                        ' once initialized.
                        If MoneyAccount < 0 AndAlso Not IsNothing(MoneyAccountObj) Then
                            MoneyAccountObj.Money = CDec(value)
                        Else
                            _Money = value
                            If Core_Base.MyParams.Initialized Then Core_Base.AddToSQLStack("UPDATE `stat` SET `ballance` = '" & Core_Base.GetDBusrBal(usr) & " " & Core_Base.EscapeString(Core_Base.MyParams.CurrencyName) & "' WHERE `shortguid`='" & Core_Base.EscapeString(CStr(Parent.Autorize.ShortGUID)) & "';", False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
                        End If

                        ' VB's And binds tighter than Or, so the Archived reason counts only when
                        ' the current tariff is not archived. The check runs only when the balance
                        ' rose.
                        If startMoney < value And (BlockReason = Core_Base.BlockReasonInfo.NoMoneyToFee Or BlockReason = Core_Base.BlockReasonInfo.NoMoneyToFeeAndBalance Or BlockReason = Core_Base.BlockReasonInfo.Balance Or BlockReason = Core_Base.BlockReasonInfo.Archived And Not Tarif.Archive) Then
                            If usr.Billing.Tarif.PlanedStartAtFirst And value >= -usr.Billing.MyCredit Then
                                Dim nextFeeDate As Date = Core_Base.BG_Fee.GetNextTariffFeeDateFromDate(Parent, usr.Billing.Tarif, Now)
                                ' When the next fee date is within PlanedStartAtFirstSize days,
                                ' there are no days with a positive balance on the tariff yet, and
                                ' the date lies after StartDate, Date1 is moved to that fee date.
                                If (nextFeeDate - Now).TotalDays <= usr.Billing.Tarif.PlanedStartAtFirstSize Then
                                    Dim positiveDays As Integer = Core_Base.BG_Fee.GetDaysWithPositiveBallanceOnTariff(Parent, nextFeeDate)
                                    If (nextFeeDate - usr.Autorize.StartDate).TotalDays > 0 And positiveDays = 0 Then usr.Autorize.Date1 = CStr(nextFeeDate)
                                End If
                            End If
                        End If

                        Dim addBalanceTrigger As Boolean = True
                        ' The scan and the addition sit in one lock, so two concurrent setters
                        ' cannot both queue the balance trigger for the same user.
                        SyncLock Core_Base.MyParams.TriggerStack
                        Try
                            ' Money now returns the new value. The balance trigger, with the fixed
                            ' ID 123456789, is queued only when the balance did not fall and no
                            ' such entry is already pending for this user.
                            If startMoney <= Money Then
                                For j As Integer = Core_Base.MyParams.TriggerStack.Count - 1 To 0 Step -1
                                    Dim stackItem As Settings.TriggerStackInfo = Core_Base.MyParams.TriggerStack(j)
                                    If Not IsNothing(stackItem) AndAlso Not IsNothing(stackItem.Usr) AndAlso stackItem.Usr.Autorize.ShortGUID = Parent.Autorize.ShortGUID AndAlso stackItem.TriggerGUID = 123456789 Then
                                        addBalanceTrigger = False
                                        Exit Try
                                    End If
                                Next
                            Else
                                addBalanceTrigger = False
                            End If
                        Catch ex As Exception
                        End Try
                        If addBalanceTrigger Then
                            Dim balanceTrigger As New Settings.TriggerStackInfo(123456789, usr, Settings.ScritStackObjectType.Other, 0, Nothing, Nothing)
                            If Not IsNothing(balanceTrigger) Then Core_Base.MyParams.TriggerStack.Add(balanceTrigger)
                        End If
                        End SyncLock

                        If Not NoUpdateInRemote Then
                            ' Web and remote copies are refreshed only for changes of at least one
                            ' whole unit, unless NoUpdateInRemote suppresses them.
                            If Math.Abs(startMoney - value) >= 1 Then
                                Core_Base.UpdateUserInWEB(usr)
                                Core_Base.UpdateUserInREMOTE(usr, Nothing, -1)
                            End If
                        End If
                        If startMoney < value Then CheckUnblockAfterChangeBalance = False
                        ' Crossing the credit limit downward offers an automatic promised payment.
                        ' With a credit of 100, going from -50 to -120 gives 50 > 0 and -20 <= 0,
                        ' so it fires.
                        If startMoney + MyCredit > 0 And value + MyCredit <= 0 Then Core_Base.CheckAutoPromisedPay(usr)
                        ' Exit Property leaves the setter at once. The status update, SMS queueing
                        ' and the final flag resets below are skipped when not initialized.
                        If Not Core_Base.MyParams.Initialized Then Exit Property
                        If Tarif.Archive Then
                            ' Auto-removal from the archive needs a rise of at least 0.1 and a new
                            ' balance above the credit limit that is higher than the starting one.
                            If Core_Base.MyParams.AutoGetOutFromArchive And CDbl(moneyDiff) >= 0.1 And Not NoRemoveFromArchive Then
                                If Math.Round(CDbl(value), 2, MidpointRounding.AwayFromZero) > -MyCredit And startMoney < Math.Round(CDbl(value), 2, MidpointRounding.AwayFromZero) Then Core_Base.RemoveFromArchive(Parent, False, Core_Base.InitiatorType.Auto, 0)
                            End If
                        End If
                        If Not NoChangeMoneyAction And Math.Round(roundedDiff, 2, MidpointRounding.AwayFromZero) > 0 Then Core_Base.LastMoneyChange = Now
                    Catch ex As Exception
                        Core_Base.ErrorToLog(ex, "", False, False, False)
                    End Try

                    NoChangeMoneyAction = False
                    ' GetUserStatusON_NEW returns two flags: index 0 becomes StatusON2 and index 1
                    ' becomes StatusON.
                    Dim statusArr As Boolean() = Core_Base.GetUserStatusON_NEW(usr, Now, True, False, False)
                    usr.Billing.StatusON2 = statusArr(0)
                    usr.Billing.StatusON = statusArr(1)
                    ' For installations with more than 30000 users, a change made with
                    ' NoUpdateInRemote only marks recommendations for later instead of running
                    ' ProcessStopDate now.
                    If Core_Base.UsersArray.Count > 30000 And NoUpdateInRemote Then
                        usr.Billing.NeedToUpdateRecomendations = True
                    Else
                        Core_Base.ProcessStopDate(Parent, Now)
                    End If
                    ' Messages are queued only here, after storage and status, so anything sending
                    ' them sees the updated customer.
                    Core_Base.MyParams.SMS_Stack.AddRange(smsList)
                    ' The flag is saved with the client: written at once where it is cleared, so the next
                    ' start takes the balance from the moneys rows again.
                    If Core_Base.MyParams.Initialized And Core_Base.MyParams.DB_To_Money_initialized2 And NoReadDBmoneyOnStartup Then
                        NoReadDBmoneyOnStartup = False
                        Core_Base.UpdateUserInDB(usr, False, Nothing, False, True)
                    End If
                    NeedToUpdateRecomendations = True
                    NeedToUpdateSpeedLimits = True
                    ' On the downward crossing of the credit limit, customers not already blocked
                    ' for lack of money get WaitNewCash and a zero-cash row in moneys, recording
                    ' the current balance.
                    If Money <= -MyCredit And oldMoney > -MyCredit Then
                        If Not usr.Billing.BlockedWithNoMoney Then
                            Core_Base.WaitNewCash(usr)
                            Core_Base.AddToSQLStack("INSERT INTO `moneys` (`user_name`,`moneytime`,`cash`,`cash_name`,`value1`,`actball`,`client_login`,`actionid`,`actionsubid`,`corrected`,`basevalue`,`actionsubsubid`,`moneytype`) VALUES ('" & CStr(Parent.Autorize.MoneyAccountOrShortGUID) & "','" & CStr(Core_Base.DateToUNIXtime2(Now)) & "', '0','" & Core_Base.EscapeString(Core_Base.MyParams.CurrencyName) & "','" & Core_Base.EscapeString(Core_Base.Strings(1425)) & "','" & Math.Round(CDec(Money), 2, MidpointRounding.AwayFromZero).ToString().Replace(",", ".") & "','" & Core_Base.EscapeString(CStr(Parent.Autorize.ShortGUID)) & "',10,'0', 0, '" & 0 & "', '98', 0);", True, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
                        End If
                    End If
                Catch ex As Exception
                    Core_Base.ErrorToLog(ex, "", False, False, False)
                End Try
                ' These resets also run after the early Exit Try and after any logged exception,
                ' so the one-shot flags never leak into the next assignment.
                LastChangeMoneyComment = ""
                NoSendSMSAfterChangeBallance = False
                NoUpdateInRemote = False
            End Set
        End Property
    End Class
End Class
End Namespace
