' Switches a billing account to another tariff and runs the side effects of the switch: archive
' triggers and messages, router sync flags, IP pool moves, a logged change fee, and the leave and
' enter fee actions. SetTarif takes one of three paths: a tariff found by name, the archive
' tariff, or the null tariff when the name is empty or unknown. The first two jump past the
' null-tariff block to a shared tail at the labels. RefIPAfterArchive and RefreshUsrIPs move the
' user's addresses into a tariff's pool and queue address-list edits for linked routers. The
' properties hold credit settings that flag recommendation updates only after settings are
' initialized, plus fee-time offsets that follow the tariff's fee-time mode.
Imports ZentaLia.Core_Base
Imports ZentaLia.Settings
Imports ZentaLia.WinboxCore
Namespace ZentaLia
Partial Friend Class User
#Region "Billing info"
    Partial Friend Class BillingInfo
        ''' <summary>
        ''' Returns True only when the tariff name differs after the call. Asking for the current
        ''' name returns False at once, before any flag is set, so nothing needs resetting. NoCost
        ''' skips the change fee. NoChangeIP and FromCreate suppress address reallocation. NoPreFee
        ''' and NoCost2 skip the leave and enter fee actions. NoRecalculate skips only the leave
        ''' action. NotInitedUser skips the address-list refresh. UpdateInRemote controls the final
        ''' remote update.
        ''' </summary>
        Friend Function SetTarif(TarifName As String, Optional NoCost As Boolean = False, Optional AddTwoSeconds As Boolean = False,
                               Optional NoChangeIP As Boolean = False, Optional NoRecalculate As Boolean = False,
                                Optional ForcedPay As Boolean = False, Optional NoPreFee As Boolean = False,
                                 Optional NotInitedUser As Boolean = False, Optional FromCreate As Boolean = False,
                                 Optional UpdateInRemote As Boolean = True, Optional NoWaitCash As Boolean = False, Optional NoCost2 As Boolean = False) As Boolean
            Dim dtNow = Now
            ' The old name is kept for the early exit, the money comment, the SQL row and the
            ' final comparison, because Tarif is reassigned below.
            Dim From As String = "" : From = Tarif.Name
            If From = TarifName Then Return False
            Dim DiscountChanged As Boolean = False
            ' Captures PrevTarif before _PrevTarifGUID is overwritten a few lines down. The check
            ' before EnterTariffAction compares this captured value with the tariff the user ends
            ' on.
            Dim NewTarifInfo = PrevTarif
            ' Stays True for the whole switch and is cleared after the outer Try, so code that
            ' reads it knows a tariff change is in progress.
            NoRemoveFromArchive = True
            Try
                ' NoPayWithSetTarif may also be set by the caller beforehand. It is checked before
                ' the change fee is charged and reset to False at the end.
                If NoCost Then NoPayWithSetTarif = True
                Dim CurUserTurbo As Boolean = IsTurbo(Parent, 0)
                ' Remembers the outgoing tariff as the previous one. The null tariff is never
                ' recorded, so switching away from it keeps the older previous tariff.
                If Not Tarif.Name = TarifName And Not Tarif.GUID = NullTarif.GUID Then _PrevTarifGUID = Tarif.GUID

                Dim ActiveFeeTimeSC As Date = Date.MinValue
                Dim TND As TarifInfo = Nothing
                ' An empty name leaves TND as Nothing and falls through to the null-tariff block
                ' after the If.
                If TarifName.Length = 0 Then

                Else
                    TND = FindTarifIndex(TarifName, False, Nothing)
                    If Not IsNothing(TND) Then
                        ' The previous fee date of the new tariff, as of now. The archive-return
                        ' check before EnterTariffAction compares it with ArchivedDate.
                        ActiveFeeTimeSC = BG_Fee.GetPrevTariffFeeDateFromDate(Parent, TND, Now, False, False)
                        ' Side effects run only when the GUID really changes. A different name
                        ' with the same GUID still jumps to the shared tail and is billed and
                        ' logged there.
                        If TND.GUID <> Tarif.GUID Then
                            CheckDiscountChange(Tarif.GUID, TND.GUID, Group.GUID)
                            DiscountChanged = True

                            ' Payment counters for the current tariff start again from zero on
                            ' every real tariff change.
                            PaysCountInCurTariff = 0
                            PaysCountInCurTariff2 = 0

                            If MyParams.SkatSyncEnabled Then RemoveUserFromSkat(Parent, Tarif.SKAT_DPI_Name)
                            ' When the target tariff has fewer than two users, every router sync
                            ' object with a sync state gets queue-tree and address-list actions
                            ' queued and is marked as needing sync.
                            If TND.UsersFromTarif.Count < 2 Then
                                Dim i As Integer
                                For i = MyParams.MTikObjects.Count - 1 To 0 Step -1
                                    Dim MTR = MyParams.MTikObjects(i)
                                    If Not IsNothing(MTR.MT_Sync) Then
                                        MTR.MT_Sync.OnlyActionList.AddRange({SyncStates.SyncActions.OnlyQueueTree, SyncStates.SyncActions.OnlyAdrList})
                                        MTR.NeedToSync = True
                                    End If
                                Next i
                            End If
                            ' Addresses are reallocated from the new tariff's pool only if the
                            ' tariff asks for it, the call does not come from user creation, and
                            ' NoChangeIP is not set.
                            If TND.RefreshIP And Not FromCreate Then If Not NoChangeIP Then RefreshUsrIPs(TND)

                            ' Runs automation for the new tariff with stage 0. The shared tail
                            ' runs it again with stage 1 after the billing steps.
                            StartAutomatization(TND, 0, NoWaitCash)

                            ' Tarif still holds the old tariff here, because it is only replaced
                            ' further down. This test therefore means the user is leaving the
                            ' archive.
                            If Tarif.Archive Then
                                StartTrigger(Parent,
                                             TriggerTypeInfo.ReturnFromArchive, "", False)


                                If MyParams.SMS_ToArchive Then
                                    ' When sending during sleep time is allowed, the message is
                                    ' timed from now. Otherwise it uses the next allowed sending
                                    ' time. Either way 22 seconds are added before it is queued.
                                    Dim NextSMStime As Date = If(MyParams.SMSInformer.SendInSleepTime, Now, GetNextSMStime())
                                    Dim SMS_info As New SMS_SEND_INFO(0, MyParams.SMSInformer.SMS_FromArchiveText(UserWEBlanguage), Parent, 0, 0, True, NextSMStime.AddSeconds(22), MyParams.SMSInformer.SendInSleepTime,
                                                                      -1,
                                                                      MyParams.SMSOnlyToMessangers, False, False)
                                    MyParams.SMS_Stack.Add(SMS_info)
                                    ' The e-mail uses the third archive-return template and goes
                                    ' out only if UseEmail is set.
                                    If UseEmail Then SendHTMLtemplate(Parent, MyParams.SMSInformer.SMS_FromArchiveText3)
                                End If
                            Else
                                ' The old tariff is not an archive tariff but the new one is, so
                                ' the move-to-archive trigger fires even though the name differs
                                ' from the archive name.
                                If Not Tarif.Archive And TND.Archive Then
                                    StartTrigger(Parent,
                                                 TriggerTypeInfo.MovedToArchive, "", False)

                                End If
                            End If
                            ' From here on, Tarif, FeeDivSecs and the later billing steps see the
                            ' new tariff.
                            Tarif = TND
                            If MyParams.SkatSyncEnabled Then UpdateUserInSkat(Parent)
                            ' LanFromBallance is switched to the new tariff's second out interface
                            ' only when PrevTarif has one, the group has none, and LanFromBallance
                            ' is already non-empty.
                            If PrevTarif.OutInterface2.Length > 0 Then
                                If Group.OutInterface2.Length = 0 Then
                                    If LanFromBallance.Length > 0 Then
                                        If Not LanFromBallance = Tarif.OutInterface2 Then LanFromBallance = Tarif.OutInterface2
                                    End If
                                End If
                            End If
                            ' A user parked on a block tariff is released at the first linked
                            ' connection, checked from the end of the list, whose block tariff
                            ' differs from the new tariff. FeeDate is then moved back so the fee
                            ' cycle restarts.
                            If MovedOnBlockTarif Then
                                Dim i As Integer
                                For i = MyParams.ConnectParams.Count - 1 To 0 Step -1
                                    If LinkedToTik3(MyParams.ConnectParams(i), False) Then
                                        If Not MyParams.ConnectParams(i).BlockTarifGUID = Tarif.GUID Then
                                            MovedOnBlockTarif = False

                                            Dim FeeTime2 As Date
                                            ' Daily and divided-by-days tariffs step back one day.
                                            ' A DayOrMonthCost above 1 steps back one month, and
                                            ' that branch wins if both apply. If neither applies,
                                            ' FeeTime2 keeps its default value.
                                            If Tarif.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.Everyday Or
                                                Tarif.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.DevideByDaysAtMonth Then
                                                FeeTime2 = Today.AddDays(-1)
                                            End If
                                            If Tarif.DayOrMonthCost > 1 Then
                                                FeeTime2 = Today.AddMonths(-1)
                                            End If
                                            ' FeeDivSecs now reads the new tariff. With 3600
                                            ' seconds and a daily tariff, the stored value is
                                            ' yesterday at 01:00. The FeeDate getter returns only
                                            ' the date part, so a read gives yesterday.
                                            FeeDate = FeeTime2.AddSeconds(FeeDivSecs)

                                            LastFeeDateChanged = True
                                            Exit For
                                        End If
                                    End If
                                Next i
                            End If
                            If TND.ResetTrafficAfterSetTarif Then ResetUserTraffic(Parent, ResetTrafficInfo.AllTraffic, InitiatorType.Auto, 0, True)
                            UpdateUserSideUserTariff(Parent)
                            ' Clears the GUID of the router that last reported activity, so
                            ' activity is not credited to a router tied to the old tariff.
                            Parent.ActiveState.LastActivityFromTikGUID = 0
                            NeedToUpdateRecomendations = True
                        End If
                        ' Skips the null-tariff block. This is reached whether or not the GUID
                        ' changed.
                        GoTo Exception2
                    Else
                        ' The name was not found, so the user leaves the current tariff and is
                        ' removed from SKAT before the archive or null-tariff assignment.
                        If MyParams.SkatSyncEnabled Then RemoveUserFromSkat(Parent, Tarif.SKAT_DPI_Name)
                        ' Only the name equal to Strings(170) goes to the archive path. Any other
                        ' unknown name falls through to the null tariff.
                        If TarifName = Strings(170) Then 'Архивный
                            TND = FindArchiveIndex()
                            If Not IsNothing(TND) Then
                                ' Moving to the archive only acts if the user is not already on
                                ' it. Either way, the code then jumps to the shared tail.
                                If Not Tarif.GUID = TND.GUID Then
                                    DiscountChanged = True
                                    StartAutomatization(TND, 0, False)
                                    UpdateUserSideUserTariff(Parent)
                                    ' The previous GUID is updated here, inside the archive
                                    ' branch, because the earlier update only runs for names that
                                    ' were found.
                                    If Not Tarif.GUID = NullTarif.GUID Then _PrevTarifGUID = Tarif.GUID
                                    Tarif = TND
                                    ' ArchivedDate is later compared with the new tariff's
                                    ' previous fee date, when the user returns from the archive to
                                    ' the tariff held at entry.
                                    ArchivedDate = Now
                                    CurrTarifActivated = Now
                                    Dim i As Integer
                                    For i = Parent.Autorize.IP_MAC.Count - 1 To 0 Step -1
                                        Dim ip_m = Parent.Autorize.IP_MAC(i)
                                        ' Every IP/MAC entry is disposed, walking backwards.
                                        ' MyParams.FreeArchiveIP is passed through to decide how
                                        ' the address is released.
                                        ip_m.Dispose(0, False, False, MyParams.FreeArchiveIP)
                                    Next i
                                    If MyParams.SMS_ToArchive Then
                                        Dim NextSMStime As Date = If(MyParams.SMSInformer.SendInSleepTime, Now, GetNextSMStime())
                                        Dim SMS_info As New SMS_SEND_INFO(0, MyParams.SMSInformer.SMS_ToArchiveText(UserWEBlanguage), Parent, 0, 0, True, NextSMStime.AddSeconds(22), MyParams.SMSInformer.SendInSleepTime,
                                                                      -1,
                                                                          MyParams.SMSOnlyToMessangers, False, False)
                                        MyParams.SMS_Stack.Add(SMS_info)
                                        If UseEmail Then SendHTMLtemplate(Parent, MyParams.SMSInformer.SMS_ToArchiveText3)
                                    End If
                                    StartTrigger(Parent,
                                                 TriggerTypeInfo.MovedToArchive, "", False)

                                End If
                            End If
                            ' Jumps over the null-tariff block even when no archive tariff was
                            ' found, so Tarif can stay unchanged while the tail still bills and
                            ' logs.
                            GoTo Exception1
                        End If
                    End If
                End If
                ' Runs while Tarif still holds the outgoing tariff. That lets an archived user's
                ' addresses be rechecked against the previous tariff's pool before the null tariff
                ' is set.
                RefIPAfterArchive()
                If Not Tarif.GUID = NullTarif.GUID Then _PrevTarifGUID = Tarif.GUID
                ' Uses the same rule as for named tariffs, but counted on the null tariff's users:
                ' routers get queue-tree and address-list sync when it has fewer than two.
                If NullTarif.UsersFromTarif.Count < 2 Then
                    Dim i As Integer
                    For i = MyParams.MTikObjects.Count - 1 To 0 Step -1
                        Dim MTR = MyParams.MTikObjects(i)
                        If Not IsNothing(MTR.MT_Sync) Then
                            MTR.MT_Sync.OnlyActionList.AddRange({SyncStates.SyncActions.OnlyQueueTree, SyncStates.SyncActions.OnlyAdrList})
                            MTR.NeedToSync = True
                        End If
                    Next i
                End If
                Tarif = NullTarif
' Both labels mark the shared tail. The named path enters at Exception2, the archive path at
' Exception1, and the null path falls into it.
Exception1:
Exception2:
                ' Each address's router address lists are refreshed for the new tariff, unless the
                ' user is not yet initialized.
                If Not NotInitedUser Then
                    Dim i As Integer
                    For i = Parent.Autorize.IP_MAC.Count - 1 To 0 Step -1
                        Dim ip_m = Parent.Autorize.IP_MAC(i)
                        ip_m.RefreshAddressLists(True, False, False, False)
                    Next i
                End If
                SendMoneyOfDay(Parent)

                ' PMNT$ is the amount written to the SQL row. It stays "0" when the change is
                ' free. With a ChangeTarifCost of 50, Money drops by 50 and PMNT$ becomes "-50" in
                ' invariant culture.
                Dim PMNT$ = "0"
                If Not NoPayWithSetTarif Then
                    ' The comment names the old tariff and Tarif.Name, which is already the new
                    ' tariff. The Strings(953) part is added only when the change was made by an
                    ' admin.
                    LastChangeMoneyComment = Strings(952) & " '" & From & "' --> '" & Tarif.Name & "'" & If(AdminsTarifChanged, " " & Strings(953) & " ", "") & "'"

                    ' The fee comes from the tariff being entered, not the one being left.
                    Money -= Tarif.ChangeTarifCost
                    PMNT$ = (-Tarif.ChangeTarifCost).ToString(Global.System.Globalization.CultureInfo.InvariantCulture)
                End If
                WaitNewCash(Parent)
                ' Logs the change with the balance after the fee. The balance is rounded to two
                ' decimals away from zero, and any comma becomes a dot, so 12.345 is stored as
                ' "12.35". ChangeTariffInitiator is written here and then cleared.
                AddToSQLStack("INSERT INTO `moneys` (`user_name`,`moneytime`,`cash`,`cash_name`,`value1`,`actball`,`client_login`,`actionid`,`actionsubid`,`corrected`,`basevalue`,`actionsubsubid`,`moneytype`) VALUES ('" & EscapeString(Parent.Autorize.MoneyAccountOrShortGUID) & "','" & DateToUNIXtime2(Now) & "', '" & PMNT$ & "','" & EscapeString(MyParams.CurrencyName) & "','" & EscapeString(Strings(952)) & " \'" & EscapeString(From) & "\' --> \'" & EscapeString(Tarif.Name) & "\'" & If(AdminsTarifChanged, " " & EscapeString(Strings(953)) & " ", "") & "','" & Math.Round(CDec(Money), 2, MidpointRounding.AwayFromZero).ToString.Replace(",", ".") & "','" & EscapeString(Parent.Autorize.ShortGUID) & "',13, '" & ChangeTariffInitiator & "', '0', '" & PMNT$ & "','',0);",
                             True, "-1", PaymentTypeID.BusinessRU, Nothing, False)
                ChangeTariffInitiator = 0
                NeedToUpdateSpeedLimits = True
                ' The inner Try keeps a billing failure from skipping the traffic-day reset, the
                ' remote update and the flag resets after it.
                Try

                    If DiscountChanged Then
                        ' Personal fee and credit modes go back to the tariff's own settings, but
                        ' only where the user opted into resetting on a tariff change. Each
                        ' current service is handled the same way.
                        If PersonalFeeDisableAtTariffChanged Then PersonalFeeAlgoritm = PersonalFeeOrCreditAlgoritmType.AsInTariff
                        If PersonalCreditDisableAtTariffChanged Then PersonalCreditAlgoritm = PersonalFeeOrCreditAlgoritmType.AsInTariff
                        Dim i As Integer
                        For i = CurServices.Count - 1 To 0 Step -1
                            Dim CSi = CurServices(i)
                            If CSi.PersonalFeeDisableAtTariffChanged Then
                                CSi.PersonalFeeAlgoritm = CurServiceInfo.PersonalFeeAlgoritmType.AsInService
                            End If
                        Next i
                    End If

                    ' The pre-fee is skipped for a cheaper tariff only when both tariffs bill the
                    ' same way (both at most 1 or both above 1) and the previous tariff does not
                    ' recalculate.
                    If Tarif.NoPayOnLowerTariff Then
                        If ((Tarif.DayOrMonthCost <= 1 And PrevTarif.DayOrMonthCost <= 1) Or (Tarif.DayOrMonthCost > 1 And PrevTarif.DayOrMonthCost > 1)) And Not PrevTarif.AfterChangeTarifUseRecalculate Then
                            Dim currCost! = Tarif.DayCost + Tarif.PortPay
                            Dim prevCost! = PrevTarif.DayCost + PrevTarif.PortPay
                            ' A divided-by-days tariff is compared per day. For example, 300 in a
                            ' 30-day month gives 10, which beats a previous daily cost of 12, so
                            ' NoPreFee becomes True.
                            If Tarif.DayOrMonthCost = TarifInfo.TariffPaymentType.DevideByDaysAtMonth Then
                                Dim DaysInMonth As Integer = DateTime.DaysInMonth(Today.Year, Today.Month)
                                currCost = TrimDigit(currCost / DaysInMonth, 2)
                            End If
                            If PrevTarif.DayOrMonthCost = TarifInfo.TariffPaymentType.DevideByDaysAtMonth Then
                                Dim DaysInMonth As Integer = DateTime.DaysInMonth(Today.Year, Today.Month)
                                prevCost = TrimDigit(prevCost / DaysInMonth, 2)
                            End If
                            If currCost < prevCost Then
                                NoPreFee = True
                            End If
                        End If
                    End If
                    If NoCost2 Then NoPreFee = True

                    If Not NoPreFee Then
                        ' The leave action needs a previous tariff that is neither archive nor
                        ' null. It then runs either when the previous tariff recalculates and pays
                        ' in advance, or when it pays afterwards.
                        If Not PrevTarif.Archive And Not PrevTarif.GUID = NullTarif.GUID Then
                            If Not NoRecalculate Then
                                If PrevTarif.AfterChangeTarifUseRecalculate And PrevTarif.PayTime = Settings.PayTimeInfo.PreFee Then
                                    BG_Fee.LeaveTariffAction(Parent, Tarif, PrevTarif, Parent.Billing.DaysInLastMonthWithNegativeBallance2, Parent.Billing.DaysInLastMonthWithPositiveBallance2, FromCreate, NoWaitCash)
                                Else
                                    If PrevTarif.PayTime = Settings.PayTimeInfo.PostFee Then
                                        BG_Fee.LeaveTariffAction(Parent, Tarif, PrevTarif, Parent.Billing.DaysInLastMonthWithNegativeBallance2, Parent.Billing.DaysInLastMonthWithPositiveBallance2, FromCreate, NoWaitCash)
                                    End If
                                End If
                            End If
                        End If
                        ' Tariff-initiated system payments are marked unchanged. The NoPreFee
                        ' branch does the same, without the DiscountChanged condition.
                        If DiscountChanged Then

                            Dim i As Integer
                            For i = Parent.Billing.ScheduledPaying.Count - 1 To 0 Step -1
                                Dim SCP = Parent.Billing.ScheduledPaying(i)
                                If Not IsNothing(SCP) Then
                                    If SCP.IsSystemPayment AndAlso SCP.SystemPayInitializer = BillingInfo.ScheduledPayingServiceInitializer.Tariff Then
                                        SCP.Changed = False
                                    End If
                                End If
                            Next i
                        End If

                        ' The enter action is skipped only when the user returns from the archive
                        ' to the tariff held at entry, the archive date is not before the new
                        ' tariff's previous fee date, and the user is not blocked for lack of
                        ' money.
                        If (PrevTarif.Archive And NewTarifInfo.GUID = Tarif.GUID) AndAlso ((ArchivedDate - ActiveFeeTimeSC).TotalSeconds >= 0 And Not BlockedWithNoMoney) Then

                        Else
                            BG_Fee.EnterTariffAction(Parent, Tarif, PrevTarif, Parent.Billing.DaysInLastMonthWithNegativeBallance2, Parent.Billing.DaysInLastMonthWithPositiveBallance2, FromCreate, False, True, NoWaitCash, False)
                        End If


                        ' CheckTariffFeeExist returns a pair of scheduled fee entries.
                        Dim FI() = BG_Fee.CheckTariffFeeExist(Parent, Parent.Billing.DaysInLastMonthWithNegativeBallance2, Parent.Billing.DaysInLastMonthWithPositiveBallance2, False, False, DateTime.MinValue, Nothing, False, False)
                        Dim ThisIsBlocker = False
                        If Not IsNothing(PrevTarif) Then ThisIsBlocker = PrevTarif.ThisIsBlocker
                        ' For pre-pay tariffs not entered from a blocker, both found entries are
                        ' removed from ScheduledPaying and the pair is looked up again.
                        If Tarif.PayTime = PayTimeInfo.PreFee And Not ThisIsBlocker Then
                            If Not IsNothing(FI(0)) Then ScheduledPaying.Remove(FI(0))
                            If Not IsNothing(FI(1)) Then ScheduledPaying.Remove(FI(1))
                            FI = BG_Fee.CheckTariffFeeExist(Parent, Parent.Billing.DaysInLastMonthWithNegativeBallance2, Parent.Billing.DaysInLastMonthWithPositiveBallance2, False, False, DateTime.MinValue, Nothing, False, False)
                        End If
                    Else
                        Dim i As Integer
                        For i = Parent.Billing.ScheduledPaying.Count - 1 To 0 Step -1
                            Dim SCP = Parent.Billing.ScheduledPaying(i)
                            If Not IsNothing(SCP) Then
                                If SCP.IsSystemPayment AndAlso SCP.SystemPayInitializer = BillingInfo.ScheduledPayingServiceInitializer.Tariff Then
                                    SCP.Changed = False
                                End If
                            End If
                        Next i
                    End If
                    ' Second automation stage, run after billing. TND is Nothing on the null path.
                    StartAutomatization(TND, 1, False)
                    GetUserStatusON_NEW(Parent, Now, True, False, False)
                    BG_Worker.ProcessUserSPDlim(Parent, False)
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
                ' The per-tariff day counters are cleared after every switch, including failed
                ' ones, because this line is outside the inner Try.
                DaysInLastMonthWithCurTariff.Clear()
                If UpdateInRemote Then UpdateUserInREMOTE(Parent, Nothing, -1)
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
            ' Reset outside the outer Try, so they run even when an error was logged.
            NoRemoveFromArchive = False
            AdminsTarifChanged = False
            NoPayWithSetTarif = False

            ' Compares names, so switching between two tariffs with the same name reports False.
            Return Not From = Tarif.Name
        End Function
        ''' <summary>
        ''' Applies only when the current tariff is an archive tariff. If another user on a linked
        ''' router holds any of this user's non-zero addresses, the addresses are reallocated from
        ''' the tariff stored in _PrevTarifGUID.
        ''' </summary>
        Public Sub RefIPAfterArchive()
            Try
                If Tarif.Archive Then
                    Dim IPS As New List(Of Integer)
                    For i = Parent.Autorize.IP_MAC.Count - 1 To 0 Step -1
                        ' Zero addresses are ignored. If none remain, there is nothing that could
                        ' collide.
                        If Not Parent.Autorize.IP_MAC(i).IP_INT = 0 Then IPS.Add(Parent.Autorize.IP_MAC(i).IP_INT)
                    Next i
                    If IPS.Count = 0 Then Exit Sub
                    Dim TIND = FindTarifIndexFromGUID(_PrevTarifGUID)
                    If Not IsNothing(TIND) Then
                        Dim TMP As New List(Of User)
                        ' Iterates over a copy of UsersArray, so changes to the shared array
                        ' during reallocation do not disturb the loop.
                        TMP.AddRange(UsersArray)
                        For i = TMP.Count - 1 To 0 Step -1
                            Dim U_ As User = TMP(i)
                            ' Skips the user itself, since its own addresses always match.
                            If U_.Autorize.ShortGUID = Parent.Autorize.ShortGUID Then Continue For
                            For j = MyParams.MTikObjects.Count - 1 To 0 Step -1
                                Dim MTO_ = MyParams.MTikObjects(j)
                                Dim CONN_ = MTO_.MyConnection
                                If Not IsNothing(CONN_) Then
                                    ' Only the first router this other user is linked to is
                                    ' checked. The Exit For below stops the router loop after it.
                                    If U_.Billing.LinkedToTik3(CONN_, True) Then
                                        For u1 = U_.Autorize.IP_MAC.Count - 1 To 0 Step -1
                                            If IPS.IndexOf(U_.Autorize.IP_MAC(u1).IP_INT) > -1 Then
                                                ' RefreshUsrIPs is called once for each matching
                                                ' address of the other user. After the first call
                                                ' this user's addresses have usually moved, so later
                                                ' calls find nothing to change.
                                                RefreshUsrIPs(TIND)
                                            End If
                                        Next u1
                                        Exit For
                                    End If
                                End If
                            Next j
                        Next i
                        TMP.Clear()
                        TMP = Nothing
                    End If
                End If
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
        End Sub
        Friend Sub RefreshUsrIPs(TIND As TarifInfo)
            Dim TID As Long = 0

            Try
                ' Dial-in users take the tariff's second pool, others the first. A group with a
                ' name and a positive pool of the same kind overrides the tariff's pool.
                TID = If(Parent.Autorize.DialIn, TIND.LinkedPoolGUID2, TIND.LinkedPoolGUID)
                If Group.Name.Length > 0 Then
                    Dim TID2 As Long = If(Parent.Autorize.DialIn, Group.LinkedPoolGUID2, Group.LinkedPoolGUID)
                    If TID2 > 0 Then
                        TID = TID2
                    End If
                End If
                Dim TIKS As New List(Of Connection)
                For i = MyParams.ConnectParams.Count - 1 To 0 Step -1
                    Dim conid = MyParams.ConnectParams(i)
                    ' Routers are picked by the GUID of the current Tarif, not of TIND. If the
                    ' group lists its own routers, those replace this list.
                    If conid.LinkedTarifs.IndexOf(Tarif.GUID) > -1 Then
                        TIKS.Add(conid)
                    End If
                Next i
                If Group.LinkedTiks.Count > 0 Then
                    TIKS.Clear()
                    TIKS.AddRange(Group.LinkedTiks)
                End If
                ' Routers linked to the user's current services are always added, even when the
                ' group routers replaced the tariff routers.
                For co = CurServices.Count - 1 To 0 Step -1
                    Dim CUS = CurServices(co)
                    Dim CS = CUS.DstService
                    If Not IsNothing(CS) Then
                        TIKS.AddRange(CS.LinkedToTiks)
                    End If
                Next co
                For i = Parent.Autorize.IP_MAC.Count - 1 To 0 Step -1
                    Dim ip = Parent.Autorize.IP_MAC(i)
                    ' When no free address is returned, NewIP is treated as "". An entry whose
                    ' real IP differs is then moved to the empty address.
                    Dim NewIP$ = GetFirstFreeIP(True, TID, 0, TIKS, Nothing, Nothing, Nothing, False, -1)
                    If IsNothing(NewIP) Then NewIP = ""
                    If Not NewIP = ip.RealIP Then
                        ' The old real address is released from the pool, the new one assigned,
                        ' and the pool marked again for the address now in RealIP.
                        SetPool(ip.RealIP, False, TID)
                        Dim NeedInvokeNet = Not ip.IP = NewIP
                        If NeedInvokeNet Then
                            ' Called while ip.IP still holds the old address. The network-identity
                            ' and edited actions are queued after the assignment.
                            preClientEditedNetIdent_Trigger(Parent)
                            ip.IP = NewIP
                            MyParams.TriggerActions.Add(New TriggerActionInfo(Parent, TriggerAction.NetIdent))
                            MyParams.TriggerActions.Add(New TriggerActionInfo(Parent, TriggerAction.Edited, False, False, False, False))
                        End If
                        SetPool(ip.RealIP, True, TID)
                        For j = MyParams.MTikObjects.Count - 1 To 0 Step -1
                            Dim MTR = MyParams.MTikObjects(j)
                            Dim Con = MTR.MyConnection
                            If Not IsNothing(Con) Then
                                If LinkedToTik3(Con, False) Then
                                    Dim U = ""
                                    ' Each of the on, off and white address-list entries this
                                    ' address holds on the router gets a queued set command with
                                    ' the new address. Entries with an empty ID are skipped.
                                    U = ip.GetOnUsersAdrListID(Con.GUID)
                                    If U.Length > 0 Then
                                        Dim Sb As New Text.StringBuilder
                                        Sb.Append(ReturnWithLen("/ip/firewall/address-list/set"))
                                        Sb.Append(ReturnWithLen("=numbers=" & U))
                                        ' The null character ends the RouterOS API sentence, which
                                        ' is closed by a zero-length word.
                                        Sb.Append(ReturnWithLen("=address=" & NewIP) & vbNullChar)
                                        ' Commands are queued on the router object, not sent right
                                        ' away.
                                        MTR.DelayedActions.Add(Sb)
                                    End If
                                    U = ip.GetOffUsersAdrListID(Con.GUID)
                                    If U.Length > 0 Then
                                        Dim Sb As New Text.StringBuilder
                                        Sb.Append(ReturnWithLen("/ip/firewall/address-list/set"))
                                        Sb.Append(ReturnWithLen("=numbers=" & U))
                                        Sb.Append(ReturnWithLen("=address=" & NewIP) & vbNullChar)
                                        MTR.DelayedActions.Add(Sb)
                                    End If
                                    U = ip.GetWhiteUsersAdrListID(Con.GUID)
                                    If U.Length > 0 Then
                                        Dim Sb As New Text.StringBuilder
                                        Sb.Append(ReturnWithLen("/ip/firewall/address-list/set"))
                                        Sb.Append(ReturnWithLen("=numbers=" & U))
                                        Sb.Append(ReturnWithLen("=address=" & NewIP) & vbNullChar)
                                        MTR.DelayedActions.Add(Sb)
                                    End If
                                End If
                            End If
                        Next j
                    End If
                Next i
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
        End Sub
        ''' <summary>
        ''' Counts routers the account is linked to whose API session is logged in. Routers with no
        ''' connection are skipped, and an error is logged with the partial count returned.
        ''' </summary>
        Friend ReadOnly Property NTiksLinked As Integer
            Get
                Dim Number As Integer = 0
                Try
                    Dim ii As Integer
                    For ii = MyParams.MTikObjects.Count - 1 To 0 Step -1
                        Dim Mtik = MyParams.MTikObjects(ii)
                        Dim Cn = Mtik.MyConnection
                        If Not IsNothing(Cn) Then
                            If LinkedToTik3(Cn, False) Then
                                If Mtik.MTik.LogedIn Then
                                    Number += 1
                                End If
                            End If
                        End If
                    Next ii
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
                Return Number
            End Get
        End Property
        Friend Property PersonalCredit As Single
            Get
                Return _PersonalCredit
            End Get
            Set
                ' Changes are only tracked after settings are initialized, so loading stored
                ' values does not flag recommendations or change PersonalCreditChangedDate. The
                ' value is stored in every case.
                If Not _PersonalCredit = Value Then
                    If MyParams.Initialized Then
                        NeedToUpdateRecomendations = True
                        PersonalCreditChangedDate = Now
                    End If
                End If
                _PersonalCredit = Value
            End Set
        End Property
        Friend Property PersonalCreditAlgoritm As PersonalFeeOrCreditAlgoritmType
            Get
                Return _PersonalCreditAlgoritm
            End Get
            Set
                ' Same rule as PersonalCredit: a changed value flags recommendations only after
                ' initialization, without recording a change date.
                If Not _PersonalCreditAlgoritm = Value Then
                    If MyParams.Initialized Then
                        NeedToUpdateRecomendations = True
                    End If
                End If
                _PersonalCreditAlgoritm = Value
            End Set
        End Property
        Friend Property PersonalCreditPlaneDisable As Boolean
            Get
                Return _PersonalCreditPlaneDisable
            End Get
            Set
                ' Same rule as PersonalCredit: a changed value flags recommendations only after
                ' initialization, without recording a change date.
                If Not _PersonalCreditPlaneDisable = Value Then
                    If MyParams.Initialized Then
                        NeedToUpdateRecomendations = True
                    End If
                End If
                _PersonalCreditPlaneDisable = Value
            End Set
        End Property
        Friend Property PersonalCreditDisableTime As Date
            Get
                Return _PersonalCreditDisableTime
            End Get
            Set
                ' Same rule as PersonalCredit: a changed value flags recommendations only after
                ' initialization, without recording a change date.
                If Not _PersonalCreditDisableTime = Value Then
                    If MyParams.Initialized Then
                        NeedToUpdateRecomendations = True
                    End If
                End If
                _PersonalCreditDisableTime = Value
            End Set
        End Property
        Friend Property FeeDate As Date
            Get
                ' Stores the full value but returns only the date part. The fee offset added when
                ' FeeDate is set is dropped on read.
                Return _FeeDate.Date
            End Get
            Set
                _FeeDate = Value
            End Set
        End Property
        Friend Property FeeTime As Date
            Get
                Return _FeeTime
            End Get
            Set
                _FeeTime = Value
            End Set
        End Property
        ''' <summary>
        ''' Offset in seconds into the fee day. Default mode uses the global value, previous-payment
        ''' mode uses PaymentMinutes × 60 (90 minutes gives 5400), and select mode uses the tariff's
        ''' own value. OtherTarif lets a caller ask about a different tariff.
        ''' </summary>
        Friend ReadOnly Property FeeDivSecs(Optional OtherTarif As TarifInfo = Nothing) As Integer
            Get
                Try
                    Dim Trf As TarifInfo = If(OtherTarif, Tarif)
                    Select Case Trf.TarifFeeTime
                        Case TarifInfo.TarifFeeTimeType.ModeDefault
                            Return MyParams.FeeDivSecs
                        Case TarifInfo.TarifFeeTimeType.AsPrevPayment
                            Return PaymentMinutes * 60
                        Case TarifInfo.TarifFeeTimeType.SelectTime
                            Return Trf.FeeDivSecs
                    End Select
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try

                ' Reached when the mode matches no case or an error was logged.
                Return MyParams.FeeDivSecs
            End Get
        End Property
        ''' <summary>
        ''' Counterpart of FeeDivSecs, but always for the current Tarif. In previous-payment mode it
        ''' is the rest of the day: 90 minutes gives 86400 − 5400 = 81000.
        ''' </summary>
        Friend ReadOnly Property FeeDivSecs2 As Integer
            Get
                Try
                    Select Case Tarif.TarifFeeTime
                        Case TarifInfo.TarifFeeTimeType.ModeDefault
                            Return MyParams.FeeDivSecs2
                        Case TarifInfo.TarifFeeTimeType.AsPrevPayment
                            Return 86400 - PaymentMinutes * 60
                        Case TarifInfo.TarifFeeTimeType.SelectTime
                            Return Tarif.FeeDivSecs2
                    End Select
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
                ' Reached when the mode matches no case or an error was logged.
                Return MyParams.FeeDivSecs2
            End Get
        End Property
        Friend Property DelayedPayStartIn As Date
            Get
                Return _DelayedPayStartIn
            End Get
            Set
                _DelayedPayStartIn = Value
            End Set
        End Property
    End Class
#End Region

End Class
End Namespace
