' Switches a user's billing tariff and keeps the dependent state in step. SetTarif resolves the
' requested name to a real tariff, the archive tariff or the null tariff. It then fires triggers
' and notifications, reassigns IPs and queues MikroTik sync, and finally runs a shared tail that
' charges the change cost, logs it to the moneys table and applies the leave and enter fee
' actions. RefIPAfterArchive and RefreshUsrIPs move this user's addresses away from clashes and
' queue address-list updates on linked routers. SetTarif reads NoRemoveFromArchive,
' NoPayWithSetTarif, AdminsTarifChanged and ChangeTariffInitiator and clears them on the way out.
Imports MikroBILL.Settings
Imports MikroTikSDNc.MikroTik

Namespace ZentaLia
Partial Class User
    Implements ICloneable

    Partial Friend Class BillingInfo
        Implements ICloneable

        ''' <param name="NoCost">Не начислять стоимость на лицевой счет при смене, предыдущего тарифа на текущий</param>
        ''' <param name="NoRecalculate">пересчет платы за услуги при смене тарифа</param>
        ''' <param name="ForcedPay">obsolete</param>
        ''' <param name="NoPreFee">не проводить затем тарификацию нового тарифного плана</param>
        ''' <param name="NotInitedUser">изменение было при инициализации пользователя. Не производить перерасчет руками, т.к. проведится автоматически в процедуре инициализации User</param>
        ''' <param name="FromCreate">изменение было после создания пользователя в админке при вызове процедуры CreateUser</param>
        Friend Function SetTarif(ByVal TarifName As String,
                                 Optional NoCost As Boolean = False,
                                 Optional AddTwoSeconds As Boolean = False,
                                 Optional NoChangeIP As Boolean = False,
                                 Optional NoRecalculate As Boolean = False,
                                 Optional ForcedPay As Boolean = False,
                                 Optional NoPreFee As Boolean = False,
                                 Optional NotInitedUser As Boolean = False,
                                 Optional FromCreate As Boolean = False,
                                 Optional UpdateInRemote As Boolean = True,
                                 Optional NoWaitCash As Boolean = False,
                                 Optional NoCost2 As Boolean = False) As Boolean
            ' Returns True only when the tariff name held at the end differs from the one on
            ' entry. Asking for the name already in effect returns False at once, with nothing
            ' changed. An empty name, or a name that matches neither a tariff nor the archive
            ' label Strings(170), moves the user to NullTarif. PrevTarifX keeps PrevTarif as it
            ' was on entry, for the return-from-archive test in the fee step.
            Dim CurrTime As Date = Now
            Dim OldTariffName = ""
            OldTariffName = Tarif.Name
            If OldTariffName = TarifName Then Return False
            Dim TarifChanged As Boolean = False
            Dim PrevTarifX = PrevTarif
            ' Stays True for the whole call and is cleared after the outer Try, so it is reset
            ' even when an exception is logged there.
            NoRemoveFromArchive = True
            Try
                ' NoPayWithSetTarif suppresses the change-cost charge in the shared tail. It is
                ' cleared near the end of the outer Try, together with AdminsTarifChanged.
                If NoCost Then
                    NoPayWithSetTarif = True
                End If
                Dim IsCurTurbo = IsTurbo(Parent, 0)
                ' The names are already known to differ here, so this records the outgoing tariff
                ' as previous unless it is the null tariff. An archived user is passed to
                ' CleanUserAndAdd first.
                If Tarif.Name <> TarifName And Tarif.GUID <> NullTarif.GUID Then
                    _PrevTarifGUID = Tarif.GUID
                    If Tarif.Archive Then CleanUserAndAdd(Parent, True)
                End If
                Dim PrevTarifDate As DateTime = Nothing
                Dim NewTarif2 As TarifInfo = Nothing
                ' An empty name skips the lookup entirely and drops to the null-tariff path below.
                If TarifName.Length > 0 Then
                    NewTarif2 = FindTarifIndex(TarifName, False, Nothing)
                    If IsNothing(NewTarif2) = False Then
                        ' This date is taken for the new tariff before anything changes. It feeds
                        ' the return-from-archive exemption in the fee step.
                        PrevTarifDate = BG_Fee.GetPrevTariffFeeDateFromDate(Parent, NewTarif2, Now, False, False)
                        ' A different name with the same GUID skips every change action but still
                        ' runs the shared tail. TarifChanged stays False there, and the change
                        ' cost is still applied unless suppressed.
                        If Not NewTarif2.GUID = Tarif.GUID Then
                            CheckDiscountChange(Tarif.GUID, NewTarif2.GUID, Group.GUID)
                            TarifChanged = True
                            PaysCountInCurTariff = 0
                            PaysCountInCurTariff2 = 0
                            ' Skat membership is removed under the old tariff's DPI name and added
                            ' again after Tarif is reassigned below.
                            If MyParams.SkatSyncEnabled Then
                                RemoveUserFromSkat(Parent, Tarif.SKAT_DPI_Name)
                            End If
                            ' When the target tariff has fewer than two users, every MikroTik
                            ' object with a sync helper gets queue-tree and address-list actions
                            ' queued and is marked for sync.
                            If NewTarif2.UsersFromTarif.Count < 2 Then
                                For MTInd = MyParams.MTikObjects.Count - 1 To 0 Step -1
                                    Dim MyMTOBj = MyParams.MTikObjects(MTInd)
                                    If IsNothing(MyMTOBj.MT_Sync) = False Then
                                        MyMTOBj.MT_Sync.OnlyActionList.AddRange({SyncStates.SyncActions.OnlyQueueTree, SyncStates.SyncActions.OnlyAdrList})
                                        MyMTOBj.NeedToSync = True
                                    End If
                                Next
                            End If

                            ' IPs are reassigned for a RefreshIP tariff only outside user
                            ' creation, and only when the caller allowed IP changes. RefreshUsrIPs
                            ' runs while Tarif still holds the old tariff.
                            If NewTarif2.RefreshIP And FromCreate = False Then
                                If NoChangeIP = False Then
                                    RefreshUsrIPs(NewTarif2)
                                End If
                            End If
                            ' Automation phase 0 runs before the switch. Phase 1 runs with
                            ' NewTarif2 after the fee step.
                            StartAutomatization(NewTarif2, 0, NoWaitCash)

                            ' Tarif is still the outgoing tariff here. This branch therefore means
                            ' leaving the archive, and the else branch means entering an archived
                            ' tariff by its name.
                            If Tarif.Archive Then
                                StartTrigger(Parent, TriggerTypeInfo.ReturnFromArchive, "", False)
                                If MyParams.SMS_ToArchive Then
                                    Dim CurrTimeSMS As Date
                                    ' With sending allowed in sleep time the current time is used,
                                    ' otherwise the next allowed SMS time. Either way the message
                                    ' is scheduled 22 seconds later.
                                    If MyParams.SMSInformer.SendInSleepTime Then
                                        CurrTimeSMS = Now
                                    Else
                                        CurrTimeSMS = GetNextSMStime()
                                    End If
                                    Dim SMS_Stack_New = New SMS_SEND_INFO(0, MyParams.SMSInformer.SMS_FromArchiveText(UserWEBlanguage), Parent, 0, 0, True, CurrTimeSMS.AddSeconds(22), MyParams.SMSInformer.SendInSleepTime, -1, MyParams.SMSOnlyToMessangers, False, False)
                                    Dim CurrSMS As SMS_SEND_INFO = SMS_Stack_New
                                    MyParams.SMS_Stack.Add(CurrSMS)
                                    ' The email copy goes out only when UseEmail is set.
                                    If UseEmail Then SendHTMLtemplate(Parent, MyParams.SMSInformer.SMS_FromArchiveText3(UserWEBlanguage))
                                End If
                            Else
                                If Tarif.Archive = False And NewTarif2.Archive Then
                                    StartTrigger(Parent, TriggerTypeInfo.MovedToArchive, "", False)
                                End If
                            End If

                            ' Every check above reads the old tariff and everything below reads
                            ' the new one. Moving this assignment would invert the archive tests.
                            Tarif = NewTarif2
                            If MyParams.SkatSyncEnabled Then
                                UpdateUserInSkat(Parent)
                            End If
                            ' Cleared while holding its lock, so no other holder of that lock sees
                            ' it half-cleared.
                            SyncLock _LanFromBallance
                                _LanFromBallance.Clear()
                            End SyncLock
                            ' For a user flagged as moved onto a block tariff, the first linked
                            ' connection whose block tariff differs from the new one clears the
                            ' flag. It also resets FeeDate to one period back plus the fee-time
                            ' offset. Example: an Everyday tariff with FeeDivSecs 3600 stores
                            ' yesterday at 01:00, and the FeeDate getter then reads back yesterday
                            ' at midnight.
                            If MovedOnBlockTarif Then
                                For inde = MyParams.ConnectParams.Count - 1 To 0 Step -1
                                    If LinkedToTik3(MyParams.ConnectParams(inde), False) Then
                                        If MyParams.ConnectParams(inde).BlockTarifGUID <> Tarif.GUID Then
                                            MovedOnBlockTarif = False
                                            Dim NewFeeTime_ As Date
                                            ' Daily and divide-by-days tariffs step back one day,
                                            ' and any DayOrMonthCost above 1 steps back one month.
                                            ' If neither test matches, the default Date value is
                                            ' kept.
                                            If Tarif.DayOrMonthCost = TarifInfo.TariffPaymentType.Everyday Or Tarif.DayOrMonthCost = TarifInfo.TariffPaymentType.DevideByDaysAtMonth Then NewFeeTime_ = Today.AddDays(-1)
                                            If Tarif.DayOrMonthCost > 1 Then NewFeeTime_ = Today.AddMonths(-1)
                                            FeeDate = NewFeeTime_.AddSeconds(FeeDivSecs(Nothing))
                                            LastFeeDateChanged = True
                                            Exit For
                                        End If
                                    End If
                                Next
                            End If
                            ' Traffic is reset automatically only when the new tariff asks for it.
                            If NewTarif2.ResetTrafficAfterSetTarif Then
                                ResetUserTraffic(Parent, ResetTrafficInfo.AllTraffic, InitiatorType.Auto, 0, True)
                            End If
                            ' After the switch these refresh, in this order: user-side tariff
                            ' data, router activity, recommendations, turbo and promise-pay state,
                            ' the remote copy and the balance UI.
                            UpdateUserSideUserTariff(Parent)
                            Parent.ActiveState.RemoveLastActivityTik(-1)
                            NeedToUpdateRecomendations = True
                            GetTurboAndPromisePay(Parent, False, False, False)
                            UpdateUserInREMOTE(Parent, Nothing, -1)
                            Parent.UpdateBalanceInterface()
                        End If
                        ' Skips the null-tariff path. Execution continues at label 10 even when
                        ' the GUID was unchanged.
                        GoTo 10
                    Else
                        ' Reached when a non-empty name matched no tariff. The user leaves Skat
                        ' before the archive check.
                        If MyParams.SkatSyncEnabled Then
                            RemoveUserFromSkat(Parent, Tarif.SKAT_DPI_Name)
                        End If
                        ' Only the localized archive label selects the archive tariff. Any other
                        ' unknown name falls through to the null tariff.
                        If TarifName = Strings(170) Then 'в архиве
                            NewTarif2 = FindIndexCore.FindArchiveIndex()
                            If Not IsNothing(NewTarif2) Then
                                If Tarif.GUID <> NewTarif2.GUID Then
                                    TarifChanged = True
                                    StartAutomatization(NewTarif2, 0, False)

                                    ' Unlike the named-tariff path, user-side data is updated here
                                    ' before Tarif is reassigned.
                                    UpdateUserSideUserTariff(Parent)

                                    If Not Tarif.GUID = NullTarif.GUID Then _PrevTarifGUID = Tarif.GUID
                                    Tarif = NewTarif2
                                    ' Entering the archive stamps both CurrTarifActivated and
                                    ' ArchivedDate. ArchivedDate is later compared with the fee
                                    ' date when the user returns.
                                    ArchivedDate = Now
                                    CurrTarifActivated = Now
                                    ' Every IP/MAC binding is disposed, with FreeArchiveIP passed
                                    ' as the last argument. The backward walk stays valid if
                                    ' Dispose removes the entry from the list.
                                    For IPMACind = Parent.Autorize.IP_MAC.Count - 1 To 0 Step -1
                                        Dim CurrIPMAC = Parent.Autorize.IP_MAC(IPMACind)
                                        CurrIPMAC.Dispose(0, False, False, MyParams.FreeArchiveIP)
                                    Next
                                    If MyParams.SMS_ToArchive Then
                                        Dim CurrTimeSMS As Date
                                        If MyParams.SMSInformer.SendInSleepTime Then
                                            CurrTimeSMS = Now
                                        Else
                                            CurrTimeSMS = GetNextSMStime()
                                        End If
                                        Dim SMS_Stack_New = New SMS_SEND_INFO(0, MyParams.SMSInformer.SMS_ToArchiveText(UserWEBlanguage), Parent, 0, 0, True, CurrTimeSMS.AddSeconds(22), MyParams.SMSInformer.SendInSleepTime, -1, MyParams.SMSOnlyToMessangers, False, False)
                                        Dim CurrSMS As SMS_SEND_INFO = SMS_Stack_New
                                        MyParams.SMS_Stack.Add(CurrSMS)
                                        ' The email template is sent here without the UseEmail
                                        ' check used on the return-from-archive path.
                                        SendHTMLtemplate(Parent, MyParams.SMSInformer.SMS_ToArchiveText3(UserWEBlanguage))
                                    End If
                                    StartTrigger(Parent, TriggerTypeInfo.MovedToArchive, "", False)
                                End If
                            End If
                            ' Also reached when the archive tariff is missing or already current.
                            ' The shared tail then runs with the tariff unchanged.
                            GoTo 10
                        End If
                    End If
                End If
                ' Null-tariff path. RefIPAfterArchive runs while Tarif is still the old tariff,
                ' because it acts only when that tariff is archived.
                RefIPAfterArchive()
                If Not Tarif.GUID = NullTarif.GUID Then _PrevTarifGUID = Tarif.GUID
                ' Same sync scheduling as above, keyed on the null tariff's user count.
                If NullTarif.UsersFromTarif.Count < 2 Then
                    For MTInd = MyParams.MTikObjects.Count - 1 To 0 Step -1
                        Dim MyMTOBj = MyParams.MTikObjects(MTInd)
                        If IsNothing(MyMTOBj.MT_Sync) = False Then
                            MyMTOBj.MT_Sync.OnlyActionList.AddRange({SyncStates.SyncActions.OnlyQueueTree, SyncStates.SyncActions.OnlyAdrList})
                            MyMTOBj.NeedToSync = True
                        End If
                    Next
                End If
                ' On this path NewTarif2 is Nothing when the name was empty or unmatched, and
                ' TarifChanged stays False. The personal-fee resets further down are therefore
                ' skipped.
                Tarif = NullTarif
10:

                ' During user initialization the address lists are left alone. Otherwise each
                ' binding's lists are refreshed for the tariff now held.
                If NotInitedUser = False Then
                    For inde = Parent.Autorize.IP_MAC.Count - 1 To 0 Step -1
                        Dim CrIPMAC = Parent.Autorize.IP_MAC(inde)
                        CrIPMAC.RefreshAddressLists(True, False, False, False)
                    Next
                End If
                SendMoneyOfDay(Parent)

                Dim CurrChangeTarifPayCost2 = "0"
                ' The cost charged is ChangeTarifCost of the tariff just entered. Example: a cost
                ' of 50 lowers Money by 50 and records -50, formatted with the invariant culture.
                ' When the charge is suppressed, 0 is recorded.
                If NoPayWithSetTarif = False Then
                    LastChangeMoneyComment = Strings(952) & " '" & OldTariffName & "' --> '" & Tarif.Name & "'" & If(AdminsTarifChanged, " " & Strings(953) & " ", "") & "'"
                    Money -= Tarif.ChangeTarifCost
                    CurrChangeTarifPayCost2 = (-Tarif.ChangeTarifCost).ToString(Global.System.Globalization.CultureInfo.InvariantCulture)
                End If

                WaitNewCash(Parent)
                ' A moneys row is queued on every call that reaches the tail, free changes
                ' included. It carries action id 13 and the initiator as read before the reset
                ' below. The balance is rounded away from zero to two places with a dot separator,
                ' so 12.345 becomes 12.35.
                AddToSQLStack("INSERT INTO `moneys` (`user_name`,`moneytime`,`cash`,`cash_name`,`value1`,`actball`,`client_login`,`actionid`,`actionsubid`,`corrected`,`basevalue`,`actionsubsubid`,`moneytype`) VALUES ('" & Parent.Autorize.MoneyAccountOrShortGUID & "','" & DateToUNIXtime2(Now) & "', '" & CurrChangeTarifPayCost2 & "','" & MyParams.CurrencyName & "','" & EscapeString(Strings(952)) & " \'" & EscapeString(OldTariffName) & "\' --> \'" & EscapeString(Tarif.Name) & "\'" & If(AdminsTarifChanged, " " & EscapeString(Strings(953)) & " ", "") & "','" & Math.Round(CDec(Money), 2, MidpointRounding.AwayFromZero).ToString.Replace(",", ".") & "','" & EscapeString(Parent.Autorize.ShortGUID) & "',13, '" & ChangeTariffInitiator & "', '0', '" & CurrChangeTarifPayCost2 & "','',0);", True, "-1", PaymentTypeID.BusinessRU, Nothing, False)
                ' One-shot value: the next tariff change starts from initiator 0 unless a caller
                ' sets it again.
                ChangeTariffInitiator = 0
                NeedToUpdateSpeedLimits = True
                ' Fee errors are logged here so the cleanup after this block still runs.
                Try
                    ' With TarifChanged set, personal fee and credit overrides flagged for reset
                    ' fall back to the tariff's settings. Flagged per-service fees fall back to
                    ' the service's own settings.
                    If TarifChanged Then
                        If PersonalFeeDisableAtTariffChanged Then
                            PersonalFeeAlgoritm = PersonalFeeOrCreditAlgoritmType.AsInTariff
                        End If
                        If PersonalCreditDisableAtTariffChanged Then
                            PersonalCreditAlgoritm = PersonalFeeOrCreditAlgoritmType.AsInTariff
                        End If

                        For Cserind = CurServices.Count - 1 To 0 Step -1
                            Dim CurrCustServ = CurServices(Cserind)
                            If CurrCustServ.PersonalFeeDisableAtTariffChanged Then
                                CurrCustServ.PersonalFeeAlgoritm = CurServiceInfo.PersonalFeeAlgoritmType.AsInService
                            End If
                        Next

                    End If

                    ' The pre-fee is skipped when all of these hold: the new tariff has
                    ' NoPayOnLowerTariff, both tariffs share a billing class (DayOrMonthCost at
                    ' most 1 for both, or above 1 for both), the previous tariff does not
                    ' recalculate, and the new per-day cost is lower. Example: both divide-by-days
                    ' with PortPay 0, previous 300 and new 240 in a 30-day month, give 10.00
                    ' against 8.00, so NoPreFee becomes True.
                    If Tarif.NoPayOnLowerTariff Then
                        If ((Tarif.DayOrMonthCost <= 1 And PrevTarif.DayOrMonthCost <= 1) Or (Tarif.DayOrMonthCost > 1 And PrevTarif.DayOrMonthCost > 1)) And PrevTarif.AfterChangeTarifUseRecalculate = False Then
                            Dim NewTarifCost = Tarif.DayCost + Tarif.PortPay
                            Dim PrevTarifCost = PrevTarif.DayCost + PrevTarif.PortPay
                            ' Divide-by-days prices become a per-day figure using the current
                            ' month's length and are trimmed to two digits with TrimDigit, so both
                            ' sides compare per day.
                            If Tarif.DayOrMonthCost = TarifInfo.TariffPaymentType.DevideByDaysAtMonth Then
                                Dim DaysInMonth = Date.DaysInMonth(Today.Year, Today.Month)
                                NewTarifCost = TrimDigit(NewTarifCost / DaysInMonth, 2)
                            End If
                            If PrevTarif.DayOrMonthCost = TarifInfo.TariffPaymentType.DevideByDaysAtMonth Then
                                Dim DaysInMonth = Date.DaysInMonth(Today.Year, Today.Month)
                                PrevTarifCost = TrimDigit(PrevTarifCost / DaysInMonth, 2)
                            End If
                            If NewTarifCost < PrevTarifCost Then
                                NoPreFee = True
                            End If
                        End If
                    End If

                    ' NoCost2 forces the same skip whatever the prices.
                    If NoCost2 Then
                        NoPreFee = True
                    End If

                    If NoPreFee = False Then


                        ' The outgoing tariff gets its leave action only if it is neither archived
                        ' nor the null tariff, and recalculation was not disabled. A pre-fee
                        ' tariff also needs AfterChangeTarifUseRecalculate, while a post-fee
                        ' tariff always qualifies.
                        If PrevTarif.Archive = False And PrevTarif.GUID <> NullTarif.GUID And NoRecalculate = False Then
                            If PrevTarif.AfterChangeTarifUseRecalculate And PrevTarif.PayTime = PayTimeInfo.PreFee Then
                                BG_Fee.LeaveTariffAction(Parent, Tarif, PrevTarif, Parent.Billing.DaysInLastMonthWithNegativeBallance2, Parent.Billing.DaysInLastMonthWithPositiveBallance2, FromCreate, NoWaitCash)
                            ElseIf PrevTarif.PayTime = PayTimeInfo.PostFee Then
                                BG_Fee.LeaveTariffAction(Parent, Tarif, PrevTarif, Parent.Billing.DaysInLastMonthWithNegativeBallance2, Parent.Billing.DaysInLastMonthWithPositiveBallance2, FromCreate, NoWaitCash)
                            End If
                        End If

                        If TarifChanged Then
                            'Удаляем все запланированные системные списания при изменении тарифа
                            For I = Parent.Billing.ScheduledPaying.Count - 1 To 0 Step -1
                                ' Tariff-initiated system scheduled payments only have Changed
                                ' cleared. Nothing is removed from the list in this loop.
                                Dim CurrSchedulePay = Parent.Billing.ScheduledPaying(I)
                                If IsNothing(CurrSchedulePay) = False Then
                                    If CurrSchedulePay.IsSystemPayment Then
                                        If CurrSchedulePay.SystemPayInitializer = ScheduledPayingServiceInitializer.Tariff Then
                                            CurrSchedulePay.Changed = False
                                        End If
                                    End If
                                End If
                            Next

                        End If


                        ' The enter action is skipped only when all of these hold: PrevTarif is
                        ' archived, PrevTarifX (captured on entry) has the new tariff's GUID,
                        ' ArchivedDate is at or after that tariff's previous fee date, and the
                        ' user is not blocked for lack of money.
                        If (PrevTarif.Archive = True And PrevTarifX.GUID = Tarif.GUID) AndAlso ((ArchivedDate - PrevTarifDate).TotalSeconds >= 0 And BlockedWithNoMoney = False) Then
                            'не взимаем оплату при переезде из архива в этот же тариф, если не выполнены определенные условия
                        Else
                            BG_Fee.EnterTariffAction(Parent, Tarif, PrevTarif, Parent.Billing.DaysInLastMonthWithNegativeBallance2, Parent.Billing.DaysInLastMonthWithPositiveBallance2, FromCreate, False, True, NoWaitCash, False)

                        End If

                        ' CheckTariffFeeExist returns two slots of existing scheduled tariff fees.
                        ' For a pre-fee tariff not entered from a blocker tariff, both are removed
                        ' and the check is repeated with its last flag set to True.
                        Dim ExistScheduledTariffPay = BG_Fee.CheckTariffFeeExist(Parent, Parent.Billing.DaysInLastMonthWithNegativeBallance2, Parent.Billing.DaysInLastMonthWithPositiveBallance2, False, False, Date.MinValue, Nothing, False, False, Nothing, False, False)
                        Dim PrevTarifBlocker = False
                        If IsNothing(PrevTarif) = False Then
                            PrevTarifBlocker = PrevTarif.ThisIsBlocker
                        End If

                        If Tarif.PayTime = PayTimeInfo.PreFee And PrevTarifBlocker = False Then
                            If IsNothing(ExistScheduledTariffPay(0)) = False Then ScheduledPaying.Remove(ExistScheduledTariffPay(0))
                            If IsNothing(ExistScheduledTariffPay(1)) = False Then ScheduledPaying.Remove(ExistScheduledTariffPay(1))
                            ExistScheduledTariffPay = BG_Fee.CheckTariffFeeExist(Parent, Parent.Billing.DaysInLastMonthWithNegativeBallance2, Parent.Billing.DaysInLastMonthWithPositiveBallance2, False, False, Date.MinValue, Nothing, False, False, Nothing, False, True)
                        End If

                    Else
                        'Удаляем все запланированные системные списания при изменении тарифа
                        For I = Parent.Billing.ScheduledPaying.Count - 1 To 0 Step -1
                            ' With the pre-fee skipped, tariff-initiated system scheduled payments
                            ' are still flagged this way, whether or not the tariff changed.
                            Dim CurrSchedulePay = Parent.Billing.ScheduledPaying(I)
                            If IsNothing(CurrSchedulePay) = False Then
                                If CurrSchedulePay.IsSystemPayment Then
                                    If CurrSchedulePay.SystemPayInitializer = ScheduledPayingServiceInitializer.Tariff Then
                                        CurrSchedulePay.Changed = False
                                    End If
                                End If
                            End If
                        Next
                    End If
                    ' Phase 1 automation follows the fee step. Status and speed limits are then
                    ' recomputed from the tariff now held.
                    StartAutomatization(NewTarif2, 1, False)
                    GetUserStatusON_NEW(Parent, Now, True, False, False)
                    BG_Worker.ProcessUserSPDlim(Parent, False)
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
                ' Emptied on every call that reaches this point, even if the fee step failed.
                DaysInLastMonthWithCurTariff.Clear()
                ' The remote update here is optional, unlike the unconditional one on the
                ' named-tariff path.
                If UpdateInRemote Then
                    UpdateUserInREMOTE(Parent, Nothing, -1)
                End If
                AdminsTarifChanged = False
                NoPayWithSetTarif = False
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
            NoRemoveFromArchive = False
            ' Compares the name held now with the one on entry. An exception before the
            ' assignment, or a same-GUID match, therefore returns False.
            Return Not OldTariffName = Tarif.Name
        End Function

        ''' <summary>
        ''' Acts only while the current tariff is archived and this user has at least one non-zero
        ''' integer IP. For every other user, only the first MikroTik connection that user is linked
        ''' to is checked. Each of that user's IPs found in this user's list triggers RefreshUsrIPs
        ''' for this user, using the tariff found by _PrevTarifGUID.
        ''' </summary>
        Public Sub RefIPAfterArchive()
            Try
                If Tarif.Archive = True Then
                    Dim IPs = New List(Of Integer)

                    For I = Parent.Autorize.IP_MAC.Count - 1 To 0 Step -1
                        If Parent.Autorize.IP_MAC.Item(I).IP_INT <> 0 Then
                            IPs.Add(Parent.Autorize.IP_MAC(I).IP_INT)
                        End If
                    Next

                    If IPs.Count = 0 Then Return

                    ' When called from SetTarif, _PrevTarifGUID was set at the start of that
                    ' method to the current tariff, unless that was the null tariff. An unknown
                    ' GUID ends the method without action.
                    Dim CurrTarif = FindTarifIndexFromGUID(_PrevTarifGUID)
                    If IsNothing(CurrTarif) = False Then
                        ' A copy of UsersArray is walked, so changes to that array during the scan
                        ' don't affect the loop.
                        Dim AllUsers As New List(Of User)
                        AllUsers.AddRange(UsersArray)
                        For INde2 = AllUsers.Count - 1 To 0 Step -1
                            Dim CurrUsER = AllUsers.Item(INde2)
                            ' Users are matched by ShortGUID, so this user is never compared with
                            ' itself.
                            If CurrUsER.Autorize.ShortGUID = Parent.Autorize.ShortGUID Then
                                Continue For
                            End If
                            For I = MyParams.MTikObjects.Count - 1 To 0 Step -1
                                Dim CurrMTIC = MyParams.MTikObjects(I)
                                Dim CurrConn = CurrMTIC.MyConnection
                                If IsNothing(CurrConn) = False Then
                                    If CurrUsER.Billing.LinkedToTik3(CurrConn, True) Then
                                        For INDe = CurrUsER.Autorize.IP_MAC.Count - 1 To 0 Step -1
                                            ' IPs is built once, so each clash found calls
                                            ' RefreshUsrIPs, possibly several times in one pass.
                                            If IPs.IndexOf(CurrUsER.Autorize.IP_MAC.Item(INDe).IP_INT) > -1 Then
                                                RefreshUsrIPs(CurrTarif)
                                            End If
                                        Next

                                        Exit For
                                    End If
                                End If
                            Next
                        Next
                        AllUsers.Clear()
                        AllUsers = Nothing
                    End If

                End If
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
        End Sub

        ''' <summary>
        ''' Picks a pool, with dial-in users taking the second pool GUID, and builds the set of
        ''' routers to search. It then gives each IP/MAC binding the first free address there and
        ''' queues address-list updates on the linked routers.
        ''' </summary>
        Friend Sub RefreshUsrIPs(TIND As TarifInfo)
            Try
                Dim GetIPPool2 As Long = 0I
                GetIPPool2 = If(Parent.Autorize.DialIn, TIND.LinkedPoolGUID2, TIND.LinkedPoolGUID)
                If Group.Name.Length > 0 Then
                    Dim GetIPPool22 = If(Parent.Autorize.DialIn, Group.LinkedPoolGUID2, Group.LinkedPoolGUID)
                    ' The group's pool overrides the tariff's only when the group has a name and a
                    ' positive pool GUID. A value of 0 keeps the tariff's pool.
                    If GetIPPool22 > 0I Then GetIPPool2 = GetIPPool22
                End If

                Dim NeedConns As New List(Of Settings.Connection)

                For CSerind = MyParams.ConnectParams.Count - 1 To 0 Step -1
                    Dim CurrConnection = MyParams.ConnectParams(CSerind)
                    ' Connections are chosen by the user's current Tarif, not by TIND. During
                    ' SetTarif's IP refresh this is still the outgoing tariff.
                    If CurrConnection.LinkedTarifs.IndexOf(Tarif.GUID) > -1 Then
                        NeedConns.Add(CurrConnection)
                    End If
                Next
                ' Explicit group routers replace the tariff-based list entirely, and GUIDs that
                ' resolve to no connection are dropped.
                If Group.LinkedTiks.Count > 0 Then
                    NeedConns.Clear()
                    For Each GUID In Group.LinkedTiks
                        Dim TikConnection = FindTikIndexFromGUID2(GUID)
                        If IsNothing(TikConnection) = False Then
                            NeedConns.Add(TikConnection)
                        End If
                    Next
                End If

                'ищем пересечения с сервисами
                For CSerind = CurServices.Count - 1 To 0 Step -1
                    ' Service routers are appended after the group override, so they always
                    ' survive it and may duplicate entries already in the list.
                    Dim CurrCPE = CurServices.Item(CSerind)
                    Dim CurrCustServ = CurrCPE.DstService
                    If IsNothing(CurrCustServ) = False Then NeedConns.AddRange(CurrCustServ.LinkedToTiks)
                Next
                For INd = Parent.Autorize.IP_MAC.Count - 1 To 0 Step -1
                    Dim CurrIP_MAC As IP_MAC_Info = Parent.Autorize.IP_MAC(INd)
                    ' A pool with no free address yields Nothing, which becomes an empty string.
                    ' That value differs from RealIP and is then assigned and sent to routers like
                    ' any other.
                    Dim CurrIP = GetFirstFreeIP2(, GetIPPool2, 0, NeedConns, , , , , )
                    If IsNothing(CurrIP) Then CurrIP = ""
                    If CurrIP <> CurrIP_MAC.RealIP Then
                        ' SetPool runs with False on the current RealIP before the change and with
                        ' True after it. The second call sees RealIP as it stands after the IP
                        ' assignment.
                        SetPool(CurrIP_MAC.RealIP, False, GetIPPool2)
                        Dim IsDiffIP = CurrIP_MAC.IP <> CurrIP
                        ' Triggers fire only when the visible IP changes. The pre-edit hook runs
                        ' before the assignment, and the NetIdent and Edited actions are queued
                        ' after it.
                        If IsDiffIP Then
                            preClientEditedNetIdent_Trigger(Parent)
                            CurrIP_MAC.IP = CurrIP
                            MyParams.TriggerActions.Add(New TriggerActionInfo(Parent, TriggerAction.NetIdent))
                            MyParams.TriggerActions.Add(New TriggerActionInfo(Parent, TriggerAction.Edited, False, False, False))
                        End If

                        SetPool(CurrIP_MAC.RealIP, True, GetIPPool2)

                        'если изменили ip, то удаляем его из листа адресов на биллинге, иначе клиент будет частенько отваливаться
                        For inde2 As Integer = MyParams.MTikObjects.Count - 1 To 0 Step -1
                            ' For each router this user is linked to, every known on, off and
                            ' white address-list entry is repointed to the new address. Each API
                            ' set command is queued in DelayedActions rather than sent at once,
                            ' and entries with an empty ID are skipped.
                            Dim CurrobjMt = MyParams.MTikObjects(inde2)
                            Dim CurrConnect As Connection = CurrobjMt.MyConnection
                            If IsNothing(CurrConnect) = False Then
                                If LinkedToTik3(CurrConnect) Then
                                    Dim GetListID As String = ""
                                    GetListID = CurrIP_MAC.GetOnUsersAdrListID(CurrConnect.GUID)
                                    If GetListID.Length > 0 Then
                                        Dim MyCmd3 As New SendCommand(ComInvoke.API_Command("/ip/firewall/address-list/set") & ReturnWithLen("=numbers=" & GetListID) & ReturnWithLen("=address=" & CurrIP))
                                        CurrobjMt.DelayedActions.Add(MyCmd3)
                                    End If

                                    GetListID = CurrIP_MAC.GetOffUsersAdrListID(CurrConnect.GUID)
                                    If GetListID.Length > 0 Then
                                        Dim MyCmd3 As New SendCommand(ComInvoke.API_Command("/ip/firewall/address-list/set") & ReturnWithLen("=numbers=" & GetListID) & ReturnWithLen("=address=" & CurrIP))
                                        CurrobjMt.DelayedActions.Add(MyCmd3)
                                    End If

                                    GetListID = CurrIP_MAC.GetWhiteUsersAdrListID(CurrConnect.GUID)
                                    If GetListID.Length > 0 Then
                                        Dim MyCmd3 As New SendCommand(ComInvoke.API_Command("/ip/firewall/address-list/set") & ReturnWithLen("=numbers=" & GetListID) & ReturnWithLen("=address=" & CurrIP))
                                        CurrobjMt.DelayedActions.Add(MyCmd3)
                                    End If

                                End If
                            End If

                        Next

                    End If

                Next
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Counts MikroTik objects whose connection this user is linked to and whose session is
        ''' logged in. An exception returns the count reached so far.
        ''' </summary>
        Friend ReadOnly Property NTiksLinked As Integer
            Get
                Dim CurrRes = 0
                Try
                    For INDE = MyParams.MTikObjects.Count - 1 To 0 Step -1
                        Dim CurrObj = MyParams.MTikObjects(INDE)
                        Dim CurrConn = CurrObj.MyConnection
                        If IsNothing(CurrConn) = False Then
                            If LinkedToTik3(CurrConn, False) Then
                                If CurrObj.MTik.LogedIn Then
                                    CurrRes += 1
                                End If
                            End If
                        End If
                    Next

                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
                Return CurrRes
            End Get
        End Property

        ''' <summary>
        ''' Before MyParams.Initialized, changes are stored without side effects. Afterwards a real
        ''' change also flags recommendations for refresh and stamps PersonalCreditChangedDate. The
        ''' value is stored either way.
        ''' </summary>
        Friend Property PersonalCredit As Decimal
            Get
                Return _PersonalCredit
            End Get
            Set(value As Decimal)
                If _PersonalCredit <> value Then
                    If MyParams.Initialized Then
                        NeedToUpdateRecomendations = True
                        PersonalCreditChangedDate = Now
                    End If
                End If
                _PersonalCredit = value
            End Set
        End Property

        ''' <summary>
        ''' Same change tracking as PersonalCredit, without the date stamp. SetTarif resets this to
        ''' AsInTariff when the credit override is flagged to drop on a tariff change.
        ''' </summary>
        Friend Property PersonalCreditAlgoritm As PersonalFeeOrCreditAlgoritmType
            Get
                Return _PersonalCreditAlgoritm
            End Get
            Set(value As PersonalFeeOrCreditAlgoritmType)
                If Not _PersonalCreditAlgoritm = value Then
                    If MyParams.Initialized Then NeedToUpdateRecomendations = True
                End If
                _PersonalCreditAlgoritm = value
            End Set
        End Property

        ''' <summary>
        ''' Flags recommendations only on a real change made after initialization.
        ''' </summary>
        Friend Property PersonalCreditPlaneDisable As Boolean
            Get
                Return _PersonalCreditPlaneDisable
            End Get
            Set(value As Boolean)
                If Not _PersonalCreditPlaneDisable = value Then
                    If MyParams.Initialized Then NeedToUpdateRecomendations = True
                End If
                _PersonalCreditPlaneDisable = value
            End Set
        End Property

        Friend Property PersonalCreditDisableTime As Date
            Get
                Return _PersonalCreditDisableTime
            End Get
            Set(value As Date)
                If _PersonalCreditDisableTime <> value Then
                    If MyParams.Initialized Then NeedToUpdateRecomendations = True
                End If
                _PersonalCreditDisableTime = value
            End Set
        End Property

        ''' <summary>
        ''' The getter drops the time of day while the setter keeps it. A value set to yesterday
        ''' 01:00 reads back as yesterday 00:00, with the full value still in _FeeDate.
        ''' </summary>
        Friend Property FeeDate As Date
            Get
                Return _FeeDate.Date
            End Get
            Set(value As Date)
                _FeeDate = value
            End Set
        End Property

        Friend Property FeeTime As Date
            Get
                Return _FeeTime
            End Get
            Set(value As Date)
                _FeeTime = value
            End Set
        End Property

        ''' <summary>
        ''' Returns the offset in seconds that is added to a midnight date to place a fee, for
        ''' DstTariff or, by default, the current tariff. AsPrevPayment takes the minute of day from
        ''' PaymentMinutes: 2000 gives 2000 Mod 1440 = 560, and 560 times 60 is 33600 seconds.
        ''' Unlisted modes and errors fall back to the global MyParams.FeeDivSecs.
        ''' </summary>
        Friend Function FeeDivSecs(Optional DstTariff As TarifInfo = Nothing) As Integer
            Try

                If IsNothing(DstTariff) Then
                    DstTariff = Tarif
                End If

                Select Case DstTariff.TarifFeeTime
                    Case TarifInfo.TarifFeeTimeType.ModeDefault
                        Return MyParams.FeeDivSecs
                    Case TarifInfo.TarifFeeTimeType.AsPrevPayment
                        Return (PaymentMinutes Mod 1440) * 60
                    Case TarifInfo.TarifFeeTimeType.SelectTime
                        Return DstTariff.FeeDivSecs
                End Select
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
            Return MyParams.FeeDivSecs
        End Function

    End Class

End Class
End Namespace
