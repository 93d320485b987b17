Imports System.Net.Sockets
Imports Newtonsoft.Json

Namespace ZentaLia
Partial Friend Class User
    Implements ICloneable

    Partial Friend Class BillingInfo
        Implements ICloneable

        Friend Property Money As Single
            Get
                ' Reads the linked account's balance when MoneyAccount is negative. Returns 0 when
                ' that object is missing or on any exception.
                Try
                    SyncLock MoneyLock
                        If MoneyAccount >= 0 Then
                            Return _Money
                        Else
                            If Not IsNothing(MoneyAccountObj) Then
                                Return MoneyAccountObj.Money
                            Else
                                Return 0
                            End If
                        End If
                    End SyncLock
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
                Return 0
            End Get
            Set(ByVal value As Single)
                Dim TriggerStack As New List(Of TriggerStackInfo)
                Try
                    ' Before initialization the value is dropped rather than stored, and the
                    ' return skips the flag resets at the end, so NoUpdateInRemote and the other
                    ' one-shot flags stay set.
                    If Not MyParams.Initialized Then Exit Property
                    Dim changedWithMoneyAccount As Boolean = False
                    Dim moneywithmoneyaccount As Single = 0
                    Dim curUser As User = Me.Parent
                    Dim SMSStack As New List(Of SMS_SEND_INFO)
                    Dim Fee_Fast_Return As Boolean = False
                    Dim PrevUsrMoney As Single = 0
                    Dim MoneyAdd As Decimal
                    Dim AddCash As Decimal
                    ' The previous balance is read and the new one written under the same lock, so
                    ' every delta below is taken against the value this write replaced. With a
                    ' negative MoneyAccount and a linked object, the write goes to that object and
                    ' _Money stays unchanged.
                    SyncLock MoneyLock
                        moneywithmoneyaccount = _Money
                        If MoneyAccount < 0 Then
                            If Not IsNothing(MoneyAccountObj) Then
                                moneywithmoneyaccount = MoneyAccountObj.Money
                            End If
                        End If
                        If MoneyAccount < 0 AndAlso Not IsNothing(MoneyAccountObj) Then
                            moneywithmoneyaccount = MoneyAccountObj.Money
                            MoneyAccountObj.Money = value
                            changedWithMoneyAccount = True
                        Else
                            _Money = value
                        End If

                    End SyncLock
                    ' An equal value skips triggers, counters and notices. Unblock checks, status,
                    ' queuing and DB writes below still run.
                    If value <> moneywithmoneyaccount Then
                        ' A month-payment flag set after a block is cleared once the balance
                        ' covers a month of cost. With a day cost of 10 on a daily tariff in a
                        ' 30-day month, curcost is -300; a balance of 250 with credit 100 gives 50
                        ' > 0, so the flag is cleared.
                        If value > -MyCredit Then
                            If Tarif.AfterChangeTarifUseRecalculate Then
                                If AfterBlockMonthPaymentNeeded Then
                                    Dim Days1, Days2 As New List(Of Date)
                                    Days1.AddRange(curUser.Billing.DaysInLastMonthWithNegativeBallance2)
                                    Days2.AddRange(curUser.Billing.DaysInLastMonthWithPositiveBallance2)
                                    Dim curcost As Single = -GetDayCost(curUser)
                                    If curUser.Billing.Tarif.DayOrMonthCost = TarifInfo.TariffPaymentType.Everyday Or curUser.Billing.Tarif.DayOrMonthCost = TarifInfo.TariffPaymentType.DevideByDaysAtMonth Then
                                        curcost = curcost * DateTime.DaysInMonth(Now.Year, Now.Month)
                                    End If
                                    Dim balancefeed As Decimal = Math.Round(CDec(value) + CDec(curUser.Billing.MyCredit) + CDec(curcost), 2)
                                    If balancefeed > 0 Then
                                        If Not ThisIsStartDelayedFee And IsPromisedPay(Parent) = False Then
                                            AfterBlockMonthPaymentNeeded = False
                                        End If
                                    End If
                                End If
                            End If
                        End If
                        NeedToUpdateRecomendations = True
                        ' The timestamp moves only when the change rounds to at least one cent.
                        If Math.Abs(Math.Round(value - moneywithmoneyaccount, 2)) >= 0.01 Then LastBallanceChanged = Now
                        MoneyAdd = value - moneywithmoneyaccount
                        If Math.Round(CDec(MoneyAdd), 2) <> 0 Then
                            UpdateUserSideMoney(curUser, MoneyAdd, LastChangeMoneyComment)
                        End If
                        LastChangeMoneyComment = ""
                        ' Type 1 fires on a downward crossing (previous >= limit > new) and type
                        ' 14 on an upward one (previous <= limit < new). With limit 0, going from
                        ' 5 to -3 fires type 1 and going from -3 to 5 fires type 14. A trigger
                        ' applies only if its LinkedObjects holds 12211221122112, the tariff GUID
                        ' or the group GUID.
                        For MMM = MyParams.Triggers.Count - 1 To 0 Step -1
                            ' Each trigger has its own Try, so one bad entry does not stop the
                            ' rest.
                            Try
                                Dim trigger As TriggerInfo = MyParams.Triggers(MMM)
                                ' The limit is normalized to GoodDecimalSeparator before both the
                                ' numeric check and the conversion.
                                If IsNumeric(trigger.TrafLimit.Replace(BadDecimalSeparator, GoodDecimalSeparator)) Then
                                    Dim lim As Single = trigger.TrafLimit.Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                    If (trigger.TriggerType = 1) And (trigger.Enabled = True) Then
                                        If lim > value Then
                                            If moneywithmoneyaccount >= lim Then
                                                If (trigger.LinkedObjects.IndexOf(12211221122112) > -1) Or (trigger.LinkedObjects.IndexOf(curUser.Billing.Tarif.GUID) > -1) Or (trigger.LinkedObjects.IndexOf(curUser.Billing.Group.GUID) > -1) Then
                                                    Dim tStackInfo As New TriggerStackInfo(MyParams.Triggers(MMM).GUID, curUser, ScritStackObjectType.Other)
                                                    If Not IsNothing(tStackInfo) Then TriggerStack.Add(tStackInfo)
                                                End If
                                            End If
                                        End If
                                    End If
                                    If (trigger.TriggerType = 14) And (trigger.Enabled = True) Then
                                        If lim < value Then
                                            If moneywithmoneyaccount <= lim Then
                                                If (trigger.LinkedObjects.IndexOf(12211221122112) > -1) Or (trigger.LinkedObjects.IndexOf(curUser.Billing.Tarif.GUID) > -1) Or (trigger.LinkedObjects.IndexOf(curUser.Billing.Group.GUID) > -1) Then
                                                    Dim tStackInfo As New TriggerStackInfo(trigger.GUID, curUser, ScritStackObjectType.Other)
                                                    If Not IsNothing(tStackInfo) Then TriggerStack.Add(tStackInfo)
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                                ' Type 15 fires on every change, carries the delta rounded to
                                ' cents, and does not need a numeric limit.
                                If (trigger.TriggerType = 15) And (trigger.Enabled = True) Then
                                    If (trigger.LinkedObjects.IndexOf(12211221122112) > -1) Or (trigger.LinkedObjects.IndexOf(curUser.Billing.Tarif.GUID) > -1) Or (trigger.LinkedObjects.IndexOf(curUser.Billing.Group.GUID) > -1) Then
                                        Dim tStackInfo As New TriggerStackInfo(trigger.GUID, curUser, ScritStackObjectType.Other, 0, Math.Round(value - moneywithmoneyaccount, 2))
                                        If Not IsNothing(tStackInfo) Then TriggerStack.Add(tStackInfo)
                                    End If
                                End If
                            Catch ex As Exception
                                ErrorToLog(ex)
                            End Try
                        Next
                        PrevMoney = moneywithmoneyaccount
                        ' AddCash is the delta rounded to cents; positive means a payment.
                        AddCash = Math.Round(value - moneywithmoneyaccount, 2)
                        If MyParams.Initialized And Not ThisIsStartDelayedFee Then
                            ' Payments add to PaysInCurMonth, while zero or negative deltas add
                            ' their absolute value to SpentMoney. NoChangeMonthPay suppresses this
                            ' for one set only and is reset just below.
                            If NoChangeMonthPay = False Then
                                If AddCash > 0 Then
                                    PaysInCurMonth += AddCash
                                Else
                                    SpentMoney -= AddCash
                                End If
                            End If
                            If AddCash >= 0.01 Then
                                If Not NoChangeAddCashDate Then LastCashAdd = Now
                                NoChangeAddCashDate = False
                            End If
                            ' A payment of half a cent or more re-arms the day and money
                            ' reminders.
                            If AddCash >= 0.005 Then
                                SMSFirstSend_ByDays = False
                                SMSSecondSend_ByDays = False
                                SMSFirstSend_ByMoney = False
                                SMSSecondSend_ByMoney = False
                            End If
                        End If
                        NoChangeMonthPay = False
                        ' Payments accumulate against the promised size. DelayedFeeClosedAt takes
                        ' the days since DelayedPayStartIn only while it is still at 99999 or
                        ' above, so it is recorded once.
                        If AddCash > 0 Then PayAfterPromisedPayment += AddCash
                        If Math.Round(PayAfterPromisedPayment, 2) >= Math.Round(DelayedPayPrevSize, 2) Then
                            If DelayedFeeClosedAt >= 99999 Then
                                DelayedFeeClosedAt = (Now - DelayedPayStartIn).TotalDays
                            End If
                        End If

                        ' A change made while a delayed fee is starting sends the delayed-fee
                        ' notice instead of the payment notice and skips settlement.
                        If ThisIsStartDelayedFee = False Then
                            Try
                                If IsPromisedPay(curUser) Then
                                    ' Falls back to the tariff's delayed fee when the GUID lookup
                                    ' finds nothing.
                                    Dim curdp As DelayedFeeInfo = FindIndexCore.FindDelayedPayFromGUID(curUser.Billing.DelayedFeeGUID)
                                    If IsNothing(curdp) Then curdp = curUser.Billing.Tarif.DelayedFee
                                    If curdp.AutoFinish Then
                                        Dim delpay As Single = 0
                                        If Not IsNothing(BG_Fee) Then
                                            If Not IsNothing(curdp) Then
                                                Try
                                                    Dim Days1, Days2 As New List(Of Date)
                                                    Days1.AddRange(curUser.Billing.DaysInLastMonthWithNegativeBallance2)
                                                    Days2.AddRange(curUser.Billing.DaysInLastMonthWithPositiveBallance2)
                                                    Dim PromisedPayNeededNOW() As ScheduledPayingInfo = BG_Fee.CheckPromisedFee(curUser, Days1, Days2)
                                                    ' Fast return applies when the balance rose within
                                                    ' FastReturn_NoFee_Size days of
                                                    ' RealDelayedPayPrevStart. If the first entry plus
                                                    ' the new balance clears the credit, the second
                                                    ' entry is waived: its sizes become 0 and it is
                                                    ' dated now.
                                                    If curdp.FastReturn_NoFee = True And value > moneywithmoneyaccount Then
                                                        If (Now - curUser.Billing.RealDelayedPayPrevStart).TotalDays <= curdp.FastReturn_NoFee_Size Then
                                                            If PromisedPayNeededNOW.Length > 1 AndAlso Not IsNothing(PromisedPayNeededNOW(1)) Then
                                                                If PromisedPayNeededNOW.Length > 0 AndAlso Not IsNothing(PromisedPayNeededNOW(0)) Then
                                                                    If TrimDigit(value + PromisedPayNeededNOW(0).PaySize, 2) > -MyCredit Then
                                                                        Fee_Fast_Return = True
                                                                        PromisedPayNeededNOW(1).PayDate = Now
                                                                        PromisedPayNeededNOW(1).PaySize = 0
                                                                        PromisedPayNeededNOW(1).PlannedPaySize = 0
                                                                        PromisedPayNeededNOW(1).Changed = True
                                                                        ' Exit Try here, and at the next two exits, leaves
                                                                        ' only the inner Try, so the check that follows
                                                                        ' still runs.
                                                                        Exit Try
                                                                    End If
                                                                End If
                                                            End If
                                                        Else
                                                            If PromisedPayNeededNOW.Length > 0 AndAlso Not IsNothing(PromisedPayNeededNOW(0)) Then
                                                                If Math.Round(value + PromisedPayNeededNOW(0).PaySize, 2) > -MyCredit Then Exit Try
                                                            End If
                                                        End If
                                                    End If
                                                    Dim PromisedAllPaysSumm As Single = 0
                                                    If PromisedPayNeededNOW.Length > 0 Then
                                                        If Not IsNothing(PromisedPayNeededNOW(0)) Then
                                                            PromisedAllPaysSumm = PromisedPayNeededNOW(0).PaySize
                                                        End If
                                                        If PromisedPayNeededNOW.Length > 1 Then
                                                            If Not IsNothing(PromisedPayNeededNOW(1)) Then
                                                                If (Now - curUser.Billing.RealDelayedPayPrevStart).TotalDays > curdp.FastReturn_NoFee_Size Or curdp.FastReturn_NoFee = False Then
                                                                    PromisedAllPaysSumm += PromisedPayNeededNOW(1).PaySize
                                                                End If
                                                            End If
                                                        End If

                                                        ' The promised sum is not yet due while the balance
                                                        ' covers it and the user is on.
                                                        If Math.Round(value + PromisedAllPaysSumm, 2) > 0 And StatusON = True Then Exit Try
                                                    End If
                                                Catch ex As Exception
                                                    ErrorToLog(ex)
                                                End Try
                                            End If

                                            ' Already repaid, but the balance minus the promised
                                            ' size would still sit at or below the credit line, so
                                            ' nothing is settled.
                                            If Math.Round(curUser.Billing.DelayedPayPrevSize, 2) <= Math.Round(curUser.Billing.PayedAfterDelayedFee, 2) Then
                                                If Math.Round(value - curUser.Billing.DelayedPayPrevSize, 2) <= -MyCredit Then
                                                    ' This Exit Try leaves the outer Try, so it also
                                                    ' skips the settlement below, the payment notice and
                                                    ' the LastReceiptURL reset.
                                                    Exit Try
                                                End If
                                            End If
                                        End If
                                        ' Settlement needs the balance above -MyCredit and more
                                        ' than one minute since DelayedPayPrevStart.
                                        If Math.Round(value, 2) > -curUser.Billing.MyCredit And (Now - curUser.Billing.DelayedPayPrevStart).TotalMinutes > 1 Then
                                            Dim Days1, Days2 As New List(Of Date)
                                            Days1.AddRange(curUser.Billing.DaysInLastMonthWithNegativeBallance2)
                                            Days2.AddRange(curUser.Billing.DaysInLastMonthWithPositiveBallance2)
                                            Dim PromisedPayNeededNOW() As ScheduledPayingInfo = BG_Fee.CheckPromisedFee(curUser, Days1, Days2)
                                            Dim PromisedAllPaysSumm As Single = 0
                                            If PromisedPayNeededNOW.Length > 0 Then
                                                If Not IsNothing(PromisedPayNeededNOW(0)) Then
                                                    PromisedAllPaysSumm += PromisedPayNeededNOW(0).PaySize
                                                End If
                                            End If
                                            If PromisedPayNeededNOW.Length > 1 Then
                                                If Not IsNothing(PromisedPayNeededNOW(1)) Then
                                                    If curdp.FastReturn_NoFee = True Then
                                                        Dim min1 As Date = curUser.Billing.DelayedPayStartIn.AddDays(curdp.FastReturn_NoFee_Size)
                                                        If (Now - curUser.Billing.RealDelayedPayPrevStart).TotalDays <= curdp.FastReturn_NoFee_Size Then
                                                            PromisedPayNeededNOW(1).PaySize = 0
                                                            PromisedPayNeededNOW(1).PlannedPaySize = 0
                                                        End If
                                                    End If
                                                    PromisedAllPaysSumm += PromisedPayNeededNOW(1).PaySize
                                                End If
                                            End If
                                            ' When the balance plus the outstanding promised
                                            ' entries clears the credit, both entries are marked
                                            ' paid now.
                                            If PromisedAllPaysSumm + value > -MyCredit Then
                                                If PromisedPayNeededNOW.Length > 0 Then
                                                    If Not IsNothing(PromisedPayNeededNOW(0)) Then
                                                        Fee_Fast_Return = True
                                                        Fee_Fast_Return = Not (CInt(Fee_Fast_Return) + PromisedPayNeededNOW(0).PaySize = 0)
                                                        PromisedPayNeededNOW(0).PayDate = Now
                                                        PromisedPayNeededNOW(0).Changed = True
                                                    End If
                                                End If
                                                If PromisedPayNeededNOW.Length > 1 Then
                                                    If Not IsNothing(PromisedPayNeededNOW(1)) Then
                                                        Fee_Fast_Return = True
                                                        Fee_Fast_Return = Not (CInt(Fee_Fast_Return) + PromisedPayNeededNOW(1).PaySize = 0)
                                                        PromisedPayNeededNOW(1).PayDate = Now
                                                        PromisedPayNeededNOW(1).Changed = True
                                                    End If
                                                End If
                                                BG_Fee.ShortCycle = True
                                            End If
                                        End If
                                    End If
                                End If

                                If MyParams.SMSInformer.UseSMSInformer = True And MyParams.SMSInformer.UseSMSInformerWithAddCash = True Then
                                    ' A notice goes out only for payments of at least MinSMSsumm
                                    ' and not on an archive tariff. The Telegram text is chosen
                                    ' when messages are enabled and the user is linked and
                                    ' allowed.
                                    If CDec(Math.Round(AddCash, 2)) >= Math.Round(MyParams.SMSInformer.MinSMSsumm, 2) Then
                                        If curUser.Billing.Tarif.Archive = False Then
                                            Dim SMS_MESS As String = ""
                                            If MyParams.UseTelegramMessages And curUser.Billing.TelegramUserID > -1 And curUser.Billing.TelegramGoodUser = True And curUser.Billing.SendToTelegram = True Then
                                                SMS_MESS = MyParams.SMSInformer.SMSInformerAddCashText2(UserWEBlanguage).Replace("#CASH+#", GetFormatedMoney(AddCash))
                                            Else
                                                SMS_MESS = MyParams.SMSInformer.SMSInformerAddCashText(UserWEBlanguage).Replace("#CASH+#", GetFormatedMoney(AddCash))
                                            End If
                                            If Fee_Fast_Return = False Then
                                                SMS_MESS = SMS_MESS.Replace("#CASH#", GetFormatedMoney(value))
                                            End If

                                            If AddCash > 0 Then
                                                If LastReceiptURL.Length > 0 Then
                                                    SMS_MESS = SMS_MESS & NewLineConst & MyParams.InitPRO_SMSafterPayText.Replace("#RECEIPT#", LastReceiptURL)
                                                End If
                                            End If
                                            Dim NEXTSMSTIME As Date
                                            If UseSMS = True And NoSendSMSAfterChangeBallance = False Then
                                                ' The send time is now if sending in sleep time is
                                                ' allowed, otherwise the next allowed time, plus 22
                                                ' seconds in both cases.
                                                NEXTSMSTIME = If(MyParams.SMSInformer.SendInSleepTime = True, Now, GetNextSMStime())
                                                Dim newmess As SMS_SEND_INFO = New SMS_SEND_INFO(0, SMS_MESS, curUser, 0, 0, True, NEXTSMSTIME.AddSeconds(22), MyParams.SMSInformer.SendInSleepTime, -1, MyParams.SMSOnlyToMessangers)
                                                newmess.AfterDelayedPay = Fee_Fast_Return
                                                SMSStack.Add(newmess)
                                            End If
                                            ' E-mail does not depend on UseSMS or
                                            ' NoSendSMSAfterChangeBallance.
                                            If IsInEmailService(curUser) Then SendHTMLtemplate(curUser, MyParams.SMSInformer.SMSInformerAddCashText3(UserWEBlanguage))

                                        End If
                                    End If
                                End If

                                ' The receipt link is attached to one payment notice only.
                                If AddCash > 0 Then LastReceiptURL = ""
                            Catch ex As Exception
                                ErrorToLog(ex)
                            End Try
                        Else
                            Try
                                If MyParams.SMSInformer.UseSMSInformer = True And MyParams.SMSInformer.UseDelayedFeeSMS = True Then
                                    ' The delayed-fee notice needs at least 1 unit.
                                    If CDec(AddCash) >= 1.0 Then
                                        Dim SMS_MESS As String = ""
                                        If MyParams.UseTelegramMessages And curUser.Billing.TelegramUserID > -1 And curUser.Billing.TelegramGoodUser = True And curUser.Billing.SendToTelegram = True Then
                                            SMS_MESS = MyParams.SMSInformer.DelayedFeeSMSText2(UserWEBlanguage).Replace("#CASH+#", GetFormatedMoney(AddCash))
                                        Else
                                            SMS_MESS = MyParams.SMSInformer.DelayedFeeSMSText(UserWEBlanguage).Replace("#CASH+#", GetFormatedMoney(AddCash))
                                        End If
                                        If Fee_Fast_Return = False Then
                                            SMS_MESS = SMS_MESS.Replace("#CASH#", GetFormatedMoney(value))
                                        End If

                                        Dim NEXTSMSTIME As Date
                                        If UseSMS = True And NoSendSMSAfterChangeBallance = False Then
                                            NEXTSMSTIME = If(MyParams.SMSInformer.SendInSleepTime = True, Now, GetNextSMStime())
                                            Dim newmess As SMS_SEND_INFO = New SMS_SEND_INFO(0, SMS_MESS, curUser, 0, 0, True, NEXTSMSTIME.AddSeconds(22), MyParams.SMSInformer.SendInSleepTime, -1, MyParams.SMSOnlyToMessangers)
                                            newmess.AfterDelayedPay = Fee_Fast_Return
                                            SMSStack.Add(newmess)
                                        End If
                                        If IsInEmailService(curUser) Then SendHTMLtemplate(curUser, MyParams.SMSInformer.DelayedFeeSMSText3(UserWEBlanguage))

                                    End If
                                End If

                            Catch ex As Exception
                                ErrorToLog(ex)
                            End Try
                        End If
                    End If
                    Try
                        If moneywithmoneyaccount < value Then
                            ' When a money- or archive-blocked user's balance rises and the next
                            ' fee date is within PlanedStartAtFirstSize days, Date1 moves to that
                            ' date, but only if there are no positive days on the tariff and the
                            ' date is after StartDate. For a blocker tariff the date is taken from
                            ' PrevTarif.
                            If (BlockReason = BlockReasonInfo.NoMoneyToFee Or BlockReason = BlockReasonInfo.NoMoneyToFeeAndBalance Or BlockReason = BlockReasonInfo.Balance Or BlockReason = BlockReasonInfo.BlockTariff Or (BlockReason = BlockReasonInfo.Archived And Tarif.Archive = False)) Then
                                If curUser.Billing.Tarif.PlanedStartAtFirst = True And value >= -curUser.Billing.MyCredit Then
                                    Dim tar As TarifInfo
                                    tar = If(curUser.Billing.Tarif.ThisIsBlocker = True, curUser.Billing.PrevTarif, curUser.Billing.Tarif)
                                    Dim NewFeeDate = BG_Fee.GetNextTariffFeeDateFromDate(curUser, tar, Now, False)
                                    Dim ttt As Single = (NewFeeDate - Now).TotalDays
                                    If ttt <= curUser.Billing.Tarif.PlanedStartAtFirstSize Then
                                        Dim PosBallCount As Integer = BG_Fee.GetDaysWithPositiveBallanceOnTariff(curUser, NewFeeDate)
                                        If (NewFeeDate - curUser.Autorize.StartDate).TotalDays > 0 And PosBallCount = 0 Then
                                            curUser.Autorize.Date1 = NewFeeDate
                                        End If
                                    End If
                                End If
                            End If
                        End If

                        ' Unblock is checked for increases of half a cent or more.
                        If AddCash >= 0.005 Then
                            AddCheckUnblock(curUser)
                        End If
                        If NoUpdateInRemote = False Then
                            ' Web and remote copies are synced only for changes of at least 1
                            ' whole unit.
                            If Math.Abs(moneywithmoneyaccount - value) >= 1 Then
                                UpdateUserInWEB(curUser)
                                UpdateUserInREMOTE(curUser)
                            End If
                        End If
                        If moneywithmoneyaccount < value Then CheckUnblockAfterChangeBalance = False
                        ' A promised pay is attempted only when the balance crosses down through
                        ' the credit line. With credit 100, going from 20 to -100 triggers it,
                        ' while going from -100 to -150 does not.
                        If moneywithmoneyaccount + MyCredit > 0 And value + MyCredit <= 0 Then CheckAutoPromisedPay(curUser)

                        ' Returning here also skips queuing SMSStack, the status recompute, the
                        ' stat row update and the flag resets.
                        If Not MyParams.Initialized Then Exit Property
                        If Tarif.Archive = True Then
                            ' Leaving the archive needs a rise of at least 0.1 that ends above
                            ' -MyCredit.
                            If MyParams.AutoGetOutFromArchive = True And MoneyAdd >= 0.1 Then
                                If NoRemoveFromArchive = False Then
                                    If Math.Round(value, 2) > -MyCredit Then
                                        If moneywithmoneyaccount < Math.Round(value, 2) Then
                                            RemoveFromArchive(curUser, False, InitiatorType.Auto, 0)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                        If NoChangeMoneyAction = False Then If Math.Round(AddCash, 2) > 0 Then LastMoneyChange = Now
                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try
                    ' Cleared even when the block above threw.
                    NoChangeMoneyAction = False
                    ' Status is recomputed after blocks and archive changes, and before the queued
                    ' messages are released.
                    Dim cur1 As Boolean() = GetUserStatusON_NEW(curUser, Now, True, False, True)
                    curUser.Billing.StatusON2 = cur1(0)
                    curUser.Billing.StatusON = cur1(1)
                    ' Above 30000 users, with remote updates suppressed, the stop-date processing
                    ' is deferred through the recommendations flag.
                    If (UsersArray.Count > 30000 And NoUpdateInRemote = True) Then
                        curUser.Billing.NeedToUpdateRecomendations = True
                    Else
                        ProcessStopDate(curUser, Now)
                    End If
                    MyParams.SMS_Stack.AddRange(SMSStack)
                    ' Startup DB balance reads stop once money is loaded from the DB or five
                    ' minutes have passed since start.
                    If MyParams.Initialized = True And (MyParams.DB_To_Money_initialized2 = True Or (Now - BILLstartTime).TotalMinutes > 5) Then
                        NoReadDBmoneyOnStartup = False
                    End If
                    NeedToUpdateRecomendations = True
                    NeedToUpdateSpeedLimits = True
                    ' The zero-balance event is logged only on the change that crosses to or below
                    ' -MyCredit, and not when the user is already blocked for no money.
                    If value <= -MyCredit Then
                        If moneywithmoneyaccount > -MyCredit Then
                            If curUser.Billing.BlockedWithNoMoney = False Then
                                WaitNewCash(curUser)
                                AddToSQLStack("INSERT INTO `moneys` (`user_name`,`moneytime`,`cash`,`cash_name`,`value1`,`actball`,`client_login`,`actionid`,`actionsubid`,`corrected`,`basevalue`,`actionsubsubid`,`moneytype`) VALUES ('" & EscapeString(CStr(curUser.Autorize.MoneyAccountOrShortGUID)) & "','" & DateToUNIXtime2(Now) & "', '0','" & EscapeString(MyParams.CurrencyName) & "','" & EscapeString(Core_Base.Strings(1425)) & "','" & Math.Round(CDec(value), 2).ToString.Replace(",", ".") & "','" & EscapeString(CStr(curUser.Autorize.ShortGUID)) & "',10,'0', 0, '" & CInt(0) & "', '98', 0);", True)
                            End If
                        End If

                    End If
                    LastCashChange = Now
                    ' The stat row is written only when _Money itself was set, not the linked
                    ' account.
                    If Not changedWithMoneyAccount Then
                        If MyParams.Initialized Then AddToSQLStack("UPDATE `stat` SET `ballance` = '" & EscapeString(GetDBusrBal2(Parent, value)) & " " & EscapeString(MyParams.CurrencyName) & "' WHERE `shortguid`='" & EscapeString(CStr(Parent.Autorize.ShortGUID)) & "';", False)
                    End If
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
                Try
                    ' Triggers are queued in their own Try, so they are still queued when the main
                    ' body threw, unlike SMSStack.
                    If TriggerStack.Count > 0 Then MyParams.TriggerStack.AddRange(TriggerStack)
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
                ' One-shot flags are reset after every set, even after an exception, but not after
                ' the early returns.
                LastChangeMoneyComment = ""
                NoSendSMSAfterChangeBallance = False
                NoUpdateInRemote = False

            End Set
        End Property

        ''' <summary>
        ''' True when an interface name is set and either the group or any current service's target
        ''' service asks for the interface IP. Returns false on an empty name or an error.
        ''' </summary>
        Friend ReadOnly Property NeedToSetInterfaceIP As Boolean
            Get
                Try
                    If Parent.Autorize.InterfaseName.Length = 0 Then Return False
                    If Group.SetInterfaceIP Then Return True
                    For i = CurServices.Count - 1 To 0 Step -1
                        Dim servinf As CurServiceInfo = CurServices(i)
                        Dim CurService = servinf.DstService
                        If Not IsNothing(CurService) Then
                            If CurService.SetInterfaceIP Then Return True
                        End If
                    Next
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
                Return False
            End Get
        End Property

    End Class
End Class
End Namespace
