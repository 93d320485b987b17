' Holds part of the billing record nested in User: switching a client on or off, plus speed,
' burst, priority, WAN, tariff and reservation properties. Setting StatusON to a new value after
' start-up logs the action and updates RADIUS and the UserSide command stack. It then queues
' router changes for every linked, logged-in connection, fires a start or stop trigger and queues
' SMS or email notices. The speed-related setters share one path: once the application is
' initialized and the value really changes, they call ChangeSpeedLimit, which queues a speed-limit
' update per linked router. The Tarif setter keeps each tariff's UsersFromTarif list in step with
' the client's assignment.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Net.Mail



Namespace ZentaLia
Partial Class User
    Implements ICloneable

#Region "ActsParams"

#End Region

#Region "UserProp"

    Partial Friend Class BillingInfo
        Implements ICloneable


        ''' <summary>
        ''' Настоящий статус пользователя ON/OFF
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Property StatusON As Boolean
            Get
                Return _StatusON
            End Get
            Set(ByVal value As Boolean)
                ' MTstatusON is written as 1 for on and 0 for off on every set, before the change
                ' check, so it follows the last assigned value even when the state is unchanged.
                MTstatusON = Math.Abs(If(value = True, 1, 0))
                ' Captured before the main Try so the ProcessCurDate block at the end still knows
                ' whether the state differed, even if the main block throws part-way.
                Dim curValue As Boolean = _StatusON <> value

                ' Any exception in the main body is logged by the matching Catch, and the
                ' remaining steps of that body are skipped for this set; the separate
                ' ProcessCurDate Try below still runs.
                Try
                    If _StatusON <> value Then

                        ' Logging, RADIUS and UserSide updates and storing the new backing value
                        ' all happen only once MyParams.Initialized is set; during loading none of
                        ' this block runs.
                        If MyParams.Initialized Then
                            WriteActionLog(InitiatorAction.ClientBlockedOrStarted, InitiatorType.Auto, 0, Parent.Autorize.ShortGUID, Int(value), Parent.Autorize.Client, "", "")
                            ' Each real state change restarts the second-stop bookkeeping: the
                            ' date becomes now and the flag is cleared.
                            SecondStopActionDate = Now
                            SecondStopAction = False

                            ' The backing field is updated here, before the router and
                            ' notification work below, so code reading StatusON from this point
                            ' sees the new state.
                            _StatusON = value
                            ' Tariffs that require a month payment after blocking mark the client
                            ' as owing it when switched off, and clear that mark when switched
                            ' back on.
                            If value = False Then
                                If Tarif.AfterBlockMonthPaymentNeeded = True Then
                                    AfterBlockMonthPaymentNeeded = True
                                End If
                            Else
                                If Tarif.AfterBlockMonthPaymentNeeded = True Then
                                    AfterBlockMonthPaymentNeeded = False
                                End If
                                ' For post-paid tariffs, a start that follows a stop within one
                                ' hour after FeeTime re-checks the tariff fee. Example: FeeTime
                                ' 10:00 and StopedDate 10:40 give 0.67 hours, so the check runs;
                                ' StopedDate 09:50 gives a negative value and it is skipped.
                                If Tarif.PayTime = Settings.PayTimeInfo.PostFee Then
                                    With Parent
                                        Dim hDiif As Single = (StopedDate - FeeTime).TotalHours
                                        If hDiif >= 0 And hDiif < 1 Then
                                            ' Passes both the port fee and the standard fee
                                            ' options, and a date of today shifted by FeeDivSecs
                                            ' seconds.
                                            BG_Fee.CheckTariffFeeExist(Parent, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, False, False, Today.AddSeconds(FeeDivSecs(Nothing)), New FeeMonitor.AddSubscrFeeOptionsInfo() {FeeMonitor.AddSubscrFeeOptionsInfo.PortFee, FeeMonitor.AddSubscrFeeOptionsInfo.StandartFee}, True, True, Nothing, False, False)
                                        End If
                                    End With
                                End If
                            End If

                            ' Pushes the new on/off state to RADIUS before any router-side actions
                            ' are queued.
                            UpdateUserStateInRADIUS(Parent)
                            If Not IsNothing(Parent.Billing) Then
                                Try
                                    ' Only clients with a UserSide ID (above -1) get a
                                    ' state_change command: state_id 2 when switching on, 0 when
                                    ' switching off. A failure here is logged and does not stop
                                    ' the rest of the setter.
                                    If Parent.Billing.UserSideID > -1 Then
                                        Dim newcmd As Settings.UserSideCommandInfo = New Settings.UserSideCommandInfo(Settings.UserSideCommandInfo.CommandTypeInfo.Change, Parent, "&cat=customer&subcat=state_change&usercode=" & Parent.Billing.UserSideID & "&state_id=" & If(value = True, "2", "0"))
                                        If Not IsNothing(newcmd) Then
                                            MyParams.UserSide_Stack_Commands.Add(newcmd)
                                        End If
                                    End If
                                Catch ex As Exception
                                    ErrorToLog(ex, "", True, False, False)
                                End Try
                            End If
                        End If

                        '----------------------------------------------- параметры пользователя
                        If Not ChangeStateNoCreateAction Then
                            ' When ChangeStateNoCreateAction is set, this block is skipped
                            ' entirely: no router actions, no personal fee reset and no trigger.
                            ' It also requires the user to have a valid index (above -1).
                            Dim uind As Integer = Parent.Ind
                            If uind > -1 Then

                                With Parent
                                    ' On a normal start, but not when the start comes from a
                                    ' delayed fee, all four SMS reminder flags are cleared so the
                                    ' day-based and money-based warnings can be sent again.
                                    If value = True And ThisIsStartDelayedFee = False Then
                                        .Billing.SMSFirstSend_ByDays = False
                                        .Billing.SMSSecondSend_ByDays = False
                                        .Billing.SMSFirstSend_ByMoney = False
                                        .Billing.SMSSecondSend_ByMoney = False
                                    End If
                                End With


                                ' Set to ClientStoped below and switched to ClientStarted on the
                                ' start branch, then passed to StartTrigger.
                                Dim uTrigger As TriggerTypeInfo

                                ' Walks the router objects from the last to the first. Actions are
                                ' queued only for connections that exist, are enabled, are logged
                                ' in, have finished their first state sync and are linked to this
                                ' user via LinkedToTik3.
                                For mti As Int32 = MyParams.MTikObjects.Count - 1 To 0 Step -1
                                    Dim curMti As MikroTikObjects = MyParams.MTikObjects(mti)
                                    Dim curConn As Settings.Connection = curMti.MyConnection
                                    If Not IsNothing(curConn) Then
                                        If curConn.Enabled Then
                                            If curMti.MTik.LogedIn Then
                                                If curConn.FirstSyncStatesEnded Then
                                                    If Parent.Billing.LinkedToTik3(curConn, False) Then

                                                        '-------------------------------------------------- параметры интерфейса
                                                        If Group.ChangePortStatus Then
                                                            ' Builds a raw API sentence from ReturnWithLen
                                                            ' words, ending in a null character, that enables or
                                                            ' disables the user's interface by name. It is added
                                                            ' straight to the router's DelayedActions list
                                                            ' rather than going through AddToActionStack.
                                                            Dim sbI As System.Text.StringBuilder = New System.Text.StringBuilder()
                                                            sbI.Append(ReturnWithLen("/interface/" & If(value = True, "enable", "disable")))
                                                            sbI.Append(ReturnWithLen("=numbers=" & Parent.Autorize.InterfaseName) & vbNullChar)

                                                            curMti.DelayedActions.Add(sbI)
                                                        End If

                                                        ' Blocking a hotspot user also drops their active
                                                        ' hotspot session, if one is known, and the cookie
                                                        ' used for page generation.
                                                        If Not value Then
                                                            '-------------------------------------------------- параметры пользователя в активных
                                                            If Parent.Autorize.HotSpot Then
                                                                Dim NewAction_ As DelayedAction2
                                                                ' An empty ID means no active session is known on
                                                                ' this connection, so no remove command is built.
                                                                Dim hotSpotId As String = Parent.ActiveState.GetHotSpotActiveUserID(curConn.GUID)
                                                                If hotSpotId.Length > 0 Then
                                                                    Dim sbH As System.Text.StringBuilder = New System.Text.StringBuilder()
                                                                    sbH.Append(ReturnWithLen("/ip/hotspot/active/remove"))
                                                                    sbH.Append(ReturnWithLen("=.id=" & hotSpotId) & vbNullChar)
                                                                    NewAction_ = New DelayedAction2(sbH, Parent.Autorize.IP_MAC(0), DelayedAction2.DelayedActionID.NoAction, Nothing, DelayedAction2.ActionType.Remove, True, "")
                                                                    AddToActionStack(NewAction_, curMti)
                                                                    ' The stored active ID for this connection is
                                                                    ' cleared right after the remove is queued, so a
                                                                    ' later block does not queue the same removal again.
                                                                    Parent.ActiveState.SetHotSpotActiveUserID("", curConn.GUID)
                                                                End If

                                                                '--------------------------------------------------- параметры пользователя для генерации страниц
                                                                NewAction_ = New DelayedAction2(Nothing, Parent.Autorize.IP_MAC(0), DelayedAction2.DelayedActionID.HotSpotCookieID, Nothing, DelayedAction2.ActionType.Remove, True, "")
                                                                AddToActionStack(NewAction_, curMti)
                                                            End If

                                                        End If

                                                        '---------------------------------------------------- параметры пользователя для IP_MACS
                                                        For cmi As Int32 = Parent.Autorize.IP_MAC.Count - 1 To 0 Step -1
                                                            Dim curCMac As Settings.IP_MAC_Info = Parent.Autorize.IP_MAC(cmi)
                                                            If Not curCMac.IsCorrectIP Then Continue For
                                                            If cmi = 0 Then
                                                                '---------------------------------------------------- параметры пользователя для генерации страниц
                                                                If Parent.Autorize.HotSpot Then
                                                                    Dim NewAction_ As DelayedAction2 = New DelayedAction2(Nothing, curCMac, DelayedAction2.DelayedActionID.HotSpotID, Nothing, DelayedAction2.ActionType.Change, False, "")
                                                                    AddToActionStack(NewAction_, curMti)
                                                                End If
                                                            End If
                                                            ' Dial-in users get ACL and PPP-secret changes only
                                                            ' where an ID for that object is already stored for
                                                            ' this connection; an empty ID means nothing is
                                                            ' changed on the router.
                                                            If Parent.Autorize.DialIn Then
                                                                If Group.WriteToACL Then
                                                                    Dim accessWirelessListID As String = curCMac.GetACLUserID(curConn.GUID)
                                                                    If accessWirelessListID.Length > 0 Then
                                                                        Dim NewAction_ As DelayedAction2 = New DelayedAction2(Nothing, curCMac, DelayedAction2.DelayedActionID.AccessWirelessListID, Nothing, DelayedAction2.ActionType.Change, False, "")
                                                                        AddToActionStack(NewAction_, curMti)
                                                                    End If
                                                                End If
                                                                If curConn.ProcessPPP Then
                                                                    Dim pPPusersID As String = curCMac.GetPPPUsersID(curConn.GUID)
                                                                    If pPPusersID.Length > 0 Then
                                                                        Dim NewAction_ As DelayedAction2 = New DelayedAction2(Nothing, curCMac, DelayedAction2.DelayedActionID.PPPsecretID, Nothing, DelayedAction2.ActionType.Change, False, "")
                                                                        AddToActionStack(NewAction_, curMti)

                                                                        '-------------------------------------------------- закрываем активные соединения PPPoE
                                                                        If value = False Then
                                                                            For cmi2 As Int32 = Parent.Autorize.IP_MAC.Count - 1 To 0 Step -1
                                                                                Dim pPPactiveID As String = curCMac.GetPPPActiveID(curConn.GUID)
                                                                                If pPPactiveID.Length > 0 Then
                                                                                    Parent.Billing.Connected = False
                                                                                    NewAction_ = New DelayedAction2(Nothing, curCMac, DelayedAction2.DelayedActionID.PPPactiveID, Nothing, DelayedAction2.ActionType.Remove, True, "")
                                                                                    AddToActionStack(NewAction_, curMti)
                                                                                End If
                                                                            Next

                                                                        End If
                                                                    End If
                                                                End If
                                                            End If

                                                            '-------------------------------------------------- устанавливаем параметры пользователя в userman
                                                            If Parent.Billing.Group.SyncToUserManager And Parent.Billing.Group.UserManagerChangeUserState Then
                                                                Dim NewAction_ As DelayedAction2 = New DelayedAction2(Nothing, curCMac, DelayedAction2.DelayedActionID.UserManager, Nothing, DelayedAction2.ActionType.Change, If(Priority = 0, False, True), "")
                                                                AddToActionStack(NewAction_, curMti)
                                                            End If


                                                            ' The on-users address list action is queued for
                                                            ' every entry; its sixth argument is True only when
                                                            ' an ID is already stored for this connection.
                                                            Dim onAddrListIDs As String = curCMac.GetOnUsersAdrListID(curConn.GUID)
                                                            Dim NewAction_1 As DelayedAction2 = New DelayedAction2(Nothing, curCMac, DelayedAction2.DelayedActionID.OnUsrAdrListID, Nothing, DelayedAction2.ActionType.Change, onAddrListIDs.Length > 0, "")
                                                            AddToActionStack(NewAction_1, curMti)

                                                            ' The off-users list action is queued only when the
                                                            ' connection creates lists for off clients, with the
                                                            ' same ID-present flag as the on-list action.
                                                            If curConn.Address_Lists_CreateFor_OFFClients Then
                                                                Dim offAddrListIDs As String = curCMac.GetOffUsersAdrListID(curConn.GUID)

                                                                Dim NewAction_2 As DelayedAction2 = New DelayedAction2(Nothing, curCMac, DelayedAction2.DelayedActionID.OffUsrAdrListID, Nothing, DelayedAction2.ActionType.Change, offAddrListIDs.Length > 0, "")
                                                                AddToActionStack(NewAction_2, curMti)
                                                            End If

                                                            If curConn.Address_Lists_CreateFor_Tarifs Then
                                                                Dim NewAction_ As DelayedAction2 = New DelayedAction2(Nothing, curCMac, DelayedAction2.DelayedActionID.TariffOnAdrListID, Nothing, DelayedAction2.ActionType.Change, False, "")
                                                                AddToActionStack(NewAction_, curMti)
                                                            End If

                                                            If curConn.Address_Lists_CreateFor_Tarifs_OFF Then
                                                                Dim NewAction_ As DelayedAction2 = New DelayedAction2(Nothing, curCMac, DelayedAction2.DelayedActionID.TariffOffAdrListID, Nothing, DelayedAction2.ActionType.Change, False, "")
                                                                AddToActionStack(NewAction_, curMti)
                                                            End If

                                                            ' On blocking, stored credit and turbo address-list
                                                            ' entries are removed. On starting, the client goes
                                                            ' into the credit list if Money is at or below
                                                            ' BlockMoneySize, otherwise into the turbo list if
                                                            ' IsTurbo says so. Example: with BlockMoneySize 0,
                                                            ' Money -50 selects credit and Money 100 goes on to
                                                            ' the turbo check.
                                                            If Not value Then
                                                                If curConn.Address_Lists_CreateFor_Tarifs_Credit Then
                                                                    Dim creditAdrListID As String = curCMac.GetCreditUsersTariffAdrListID(curConn.GUID)
                                                                    If creditAdrListID.Length > 0 Then
                                                                        Dim NewAction_ As DelayedAction2 = New DelayedAction2(Nothing, curCMac, DelayedAction2.DelayedActionID.CreditAdrListID, Nothing, DelayedAction2.ActionType.Remove, False, "")
                                                                        AddToActionStack(NewAction_, curMti)
                                                                    End If
                                                                End If

                                                                If curConn.Address_Lists_CreateFor_Turbo Then
                                                                    Dim turboUsersAdrListID As String = curCMac.GetTurboUsersAdrListID(curConn.GUID)
                                                                    If turboUsersAdrListID.Length > 0 Then
                                                                        Dim NewAction_ As DelayedAction2 = New DelayedAction2(Nothing, curCMac, DelayedAction2.DelayedActionID.TurboAdrListID, Nothing, DelayedAction2.ActionType.Remove, False, "")
                                                                        AddToActionStack(NewAction_, curMti)
                                                                    End If
                                                                End If
                                                            Else

                                                                If Money <= MyParams.BlockMoneySize Then
                                                                    If curConn.Address_Lists_CreateFor_Tarifs_Credit Then
                                                                        Dim NewAction_ As DelayedAction2 = New DelayedAction2(Nothing, curCMac, DelayedAction2.DelayedActionID.CreditAdrListID, Nothing, DelayedAction2.ActionType.Add, False, "")
                                                                        AddToActionStack(NewAction_, curMti)
                                                                    End If
                                                                Else
                                                                    If curConn.Address_Lists_CreateFor_Turbo Then
                                                                        If IsTurbo(Parent, 0) Then

                                                                            Dim NewAction_ As DelayedAction2 = New DelayedAction2(Nothing, curCMac, DelayedAction2.DelayedActionID.TurboAdrListID, Nothing, DelayedAction2.ActionType.Add, False, "")
                                                                            AddToActionStack(NewAction_, curMti)

                                                                        End If
                                                                    End If
                                                                End If
                                                            End If

                                                            ' Every processed entry ends with a speed-limit
                                                            ' change, so limits are re-applied on both start and
                                                            ' stop.
                                                            Dim NewAction_3 As DelayedAction2 = New DelayedAction2(Nothing, curCMac, DelayedAction2.DelayedActionID.SpdLimID, Nothing, DelayedAction2.ActionType.Change, False, "")
                                                            AddToActionStack(NewAction_3, curMti)
                                                        Next

                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                Next


                                uTrigger = TriggerTypeInfo.ClientStoped
                                If value Then
                                    ' Starting clears the after-block payment mark regardless of
                                    ' the tariff setting. An automatically changed personal fee is
                                    ' reset to 0 and to the tariff's algorithm on both branches.
                                    AfterBlockMonthPaymentNeeded = False
                                    With Parent
                                        If .Billing.PersonalFeeAutomaticChanged Then
                                            .Billing.PersonalFee = 0
                                            .Billing.PersonalFeeAlgoritm = User.BillingInfo.PersonalFeeOrCreditAlgoritmType.AsInTariff
                                        End If
                                    End With

                                    ' Hotspot users are flagged for a re-login when the settings
                                    ' send logged-on users to the hotspot.
                                    If Parent.Autorize.HotSpot And MyParams.WhenLogonGotoHotspot Then
                                        ReLoginPAPhotspot = True
                                    End If
                                    ' Services are walked from the end. A service with no
                                    ' DstService is removed from Parent.Billing.CurServices.
                                    ' Services that block with the client are re-processed, and
                                    ' post-paid services have BlockedWithNoMoney reset to 0.
                                    For csi As Int32 = CurServices.Count - 1 To 0 Step -1
                                        Dim curServ As CurServiceInfo = CurServices.Item(csi)
                                        Dim srvInfo As Settings.CustomServiceInfo = curServ.DstService
                                        If IsNothing(srvInfo) = False Then
                                            If srvInfo.BlockWithClient Then
                                                curServ.ProsessServiceStatus()
                                            End If
                                            If srvInfo.PayTime = Settings.PayTimeInfo.PostFee Then
                                                curServ.BlockedWithNoMoney = 0
                                            End If
                                        Else
                                            Parent.Billing.CurServices.RemoveAt(csi)
                                        End If
                                    Next
                                    ' StartDate and StartedDate2 both take the same start moment.
                                    StartDate = Now
                                    StartedDate2 = Now
                                    uTrigger = TriggerTypeInfo.ClientStarted
                                Else
                                    With Parent
                                        If .Billing.PersonalFeeAutomaticChanged Then
                                            .Billing.PersonalFee = 0
                                            .Billing.PersonalFeeAlgoritm = User.BillingInfo.PersonalFeeOrCreditAlgoritmType.AsInTariff
                                        End If
                                    End With
                                    ' Both stop dates are set before the services are processed,
                                    ' so anything reading them during that processing sees this
                                    ' stop.
                                    StopedDate = Now
                                    StopedDate2 = Now
                                    For csi As Int32 = CurServices.Count - 1 To 0 Step -1
                                        Dim curServ As CurServiceInfo = CurServices.Item(csi)
                                        Dim srvInfo As Settings.CustomServiceInfo = curServ.DstService
                                        If IsNothing(srvInfo) = False Then
                                            If srvInfo.BlockWithClient Then
                                                ' Unlike the start branch, a service already blocked
                                                ' for lack of money is not re-processed on stop.
                                                If Not curServ.BlockedWithNoMoney Then curServ.ProsessServiceStatus()
                                            End If
                                            If srvInfo.PayTime = Settings.PayTimeInfo.PostFee Then
                                                curServ.BlockedWithNoMoney = 0
                                            End If
                                        Else
                                            ' Here the orphaned service is removed by reference
                                            ' rather than by index.
                                            Parent.Billing.CurServices.Remove(curServ)
                                        End If
                                    Next

                                    ' A promised payment is ended automatically only if more than
                                    ' 4 seconds have passed since the last cash addition and its
                                    ' delayed fee is marked to end when the client stops.
                                    If (Now - LastCashAdd).TotalSeconds > 4 Then
                                        With Parent
                                            If IsPromisedPay(Parent, 0, False, False) Then
                                                Dim delFee As Settings.DelayedFeeInfo = FindIndexCore.FindDelayedPayFromGUID(.Billing.DelayedFeeGUID)
                                                If IsNothing(delFee) = False Then
                                                    If delFee.AutoEndIfClientStoped Then
                                                        StopPromisePay(Parent, False, True, 0, InitiatorType.Auto, False)
                                                    End If
                                                End If
                                            End If
                                        End With
                                    End If

                                End If
                                ' Fires ClientStarted or ClientStoped after all router actions for
                                ' this change have been queued.
                                StartTrigger(Parent, uTrigger, "", False)


                            End If

                        End If

                        '------------------------------------------- конец параметры пользователя

                        StartAutomatization2(Tarif, Int(StatusON), False)

                        ' Web updates are pushed only while fewer than 30000 users are loaded. The
                        ' recommendation and speed-limit recalculation flags are set on every
                        ' change.
                        If UsersArray.Count < 30000 Then UpdateUserInWEB(Parent)
                        NeedToUpdateRecomendations = True
                        NeedToUpdateSpeedLimits = True
                        If value Then
                            If MyParams.SMSInformer.UseStartClientSMS Then
                                ' The start message is sent only if the last delayed-pay start was
                                ' less than 60 seconds ago. The Telegram text variant is used when
                                ' Telegram is enabled and the user has a valid Telegram ID, is a
                                ' good user and accepts Telegram messages.
                                If (Now - Parent.Billing.DelayedPayPrevStart).TotalSeconds < 60 Then
                                    Dim sms2Send = ""
                                    If (MyParams.UseTelegramMessages And Parent.Billing.TelegramUserID > -1 And Parent.Billing.TelegramGoodUser And Parent.Billing.SendToTelegram) Then
                                        sms2Send = MyParams.SMSInformer.StartClientSMSText2(UserWEBlanguage)
                                    Else
                                        sms2Send = MyParams.SMSInformer.StartClientSMSText(UserWEBlanguage)
                                    End If
                                    If UseSMS Then
                                        ' When sending in sleep time is allowed the message is
                                        ' scheduled now, otherwise at GetNextSMStime(); either way
                                        ' 22 seconds are added.
                                        Dim dtSend As DateTime = If(MyParams.SMSInformer.SendInSleepTime, Now, GetNextSMStime())
                                        Dim newSMSStack4 As Settings.SMS_SEND_INFO = New Settings.SMS_SEND_INFO(0, sms2Send, Parent, 0, 0, True, dtSend.AddSeconds(22), MyParams.SMSInformer.SendInSleepTime, -1, MyParams.SMSOnlyToMessangers, False, False)
                                        MyParams.SMS_Stack.Add(newSMSStack4)
                                    End If
                                    ' Email users also get an HTML template built from the third
                                    ' text variant.
                                    If CBool(IsInEmailService(Parent)) Then SendHTMLtemplate(Parent, MyParams.SMSInformer.StartClientSMSText3(UserWEBlanguage))
                                End If
                            End If
                        Else
                            ' The stop notice follows the same text choice, SMS scheduling and
                            ' email path as the start notice, but with no 60-second condition.
                            If MyParams.SMSInformer.UseStopClientSMS Then
                                Dim sms2Send = ""

                                If (MyParams.UseTelegramMessages And Parent.Billing.TelegramUserID > -1 And Parent.Billing.TelegramGoodUser And Parent.Billing.SendToTelegram) Then
                                    sms2Send = MyParams.SMSInformer.StopClientSMSText2(UserWEBlanguage)
                                Else
                                    sms2Send = MyParams.SMSInformer.StopClientSMSText(UserWEBlanguage)
                                End If
                                If UseSMS Then
                                    Dim dtSend As DateTime = If(MyParams.SMSInformer.SendInSleepTime, Now, GetNextSMStime())
                                    Dim newSMSStack4 As Settings.SMS_SEND_INFO = New Settings.SMS_SEND_INFO(0, sms2Send, Parent, 0, 0, True, dtSend.AddSeconds(22), MyParams.SMSInformer.SendInSleepTime, -1, MyParams.SMSOnlyToMessangers, False, False)
                                    MyParams.SMS_Stack.Add(newSMSStack4)
                                End If
                                If CBool(IsInEmailService(Parent)) Then SendHTMLtemplate(Parent, MyParams.SMSInformer.StopClientSMSText3(UserWEBlanguage))
                            End If
                        End If
                    End If


                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try

                Try
                    ' ProcessCurDate runs only after initialization and only when the state
                    ' actually differed from the stored one, even if the main block above threw.
                    If MyParams.Initialized And curValue Then ProcessCurDate(Parent)
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try

            End Set
        End Property

        ''' <summary>
        ''' Only the reservation GUID is stored. Reading looks it up each time and falls back to
        ''' MyParams.NullReservation when nothing matches, so the getter never returns Nothing.
        ''' </summary>
        Friend Property Reserving As Settings.ReservingInfo
            Get
                Dim resv As Settings.ReservingInfo = FindIndexCore.FindReservationFromGUID(ReservingParentGUID)

                If IsNothing(resv) = False Then Return resv
                Return MyParams.NullReservation
            End Get
            Set(value As Settings.ReservingInfo)
                ' The assigned reservation must not be Nothing, since its GUID is read directly.
                ReservingParentGUID = value.GUID
            End Set
        End Property



#Region "PersonalFee"

        ''' <summary>
        ''' A real change of the fee day after start-up also records when it was changed; values set
        ''' while loading do not touch PersonalFeeDayOfMonthChangeDate.
        ''' </summary>
        Friend Property PersonalFeeDayOfMonth As Int32
            Get
                Return _PersonalFeeDayOfMonth
            End Get
            Set(value As Int32)
                If value <> _PersonalFeeDayOfMonth Then
                    If MyParams.Initialized Then
                        PersonalFeeDayOfMonthChangeDate = Now
                    End If
                    _PersonalFeeDayOfMonth = value
                End If
            End Set
        End Property
#End Region

        Friend Property TopRx As Int64
            Get
                Return _TopRx
            End Get
            Set(value As Int64)
                _TopRx = value
            End Set
        End Property

        Friend Property TopTx As Int64
            Get
                Return _TopTx
            End Get
            Set(value As Int64)
                _TopTx = value
            End Set
        End Property

        ''' <summary>
        ''' After initialization, a changed value triggers ChangeSpeedLimit. The field is assigned
        ''' in every case, so values set during loading are stored without queuing router actions.
        ''' </summary>
        Friend Property BurstProz As Int32
            Get
                Return _BurstProz
            End Get
            Set(value As Int32)
                If MyParams.Initialized Then
                    If _BurstProz <> value Then
                        _BurstProz = value
                        ChangeSpeedLimit()
                    End If
                End If
                _BurstProz = value
            End Set
        End Property

        ''' <summary>
        ''' Same rule as BurstProz: only a real change after initialization re-queues speed limits.
        ''' </summary>
        Friend Property BurstTime As Int32
            Get
                Return _BurstTime
            End Get
            Set(value As Int32)
                If MyParams.Initialized Then
                    If _BurstTime <> value Then
                        _BurstTime = value
                        ChangeSpeedLimit()
                    End If
                End If
                _BurstTime = value
            End Set
        End Property

        ''' <summary>
        ''' Speed-limit updates here need both initialization and the first limit calculation to be
        ''' done. The change is detected against the old value, and the new value is stored after
        ''' the ChangeSpeedLimit call.
        ''' </summary>
        Friend Property SetBurstProz As Int32
            Get
                Return _SetBurstProz
            End Get
            Set(value As Int32)
                If MyParams.Initialized And MyParams.FirstLimitsCalculated Then
                    If _SetBurstProz <> value Then
                        ChangeSpeedLimit()
                    End If
                End If

                _SetBurstProz = value
            End Set
        End Property

        ''' <summary>
        ''' Same conditions as SetBurstProz; the new value is stored after the optional
        ''' ChangeSpeedLimit call.
        ''' </summary>
        Friend Property SetBurstTime As Int32
            Get
                Return _SetBurstTime
            End Get
            Set(value As Int32)
                If MyParams.Initialized And MyParams.FirstLimitsCalculated Then
                    If _SetBurstTime <> value Then
                        ChangeSpeedLimit()
                    End If
                End If

                _SetBurstTime = value
            End Set
        End Property

        ''' <summary>
        ''' Needs initialization and the first limit calculation; a changed value is stored before
        ''' ChangeSpeedLimit runs, then stored again unconditionally.
        ''' </summary>
        Friend Property SetRx As Int64
            Get
                Return _SetRx
            End Get
            Set(value As Int64)
                If MyParams.Initialized And MyParams.FirstLimitsCalculated Then
                    If _SetRx <> value Then
                        _SetRx = value
                        ChangeSpeedLimit()
                    End If
                End If


                _SetRx = value
            End Set
        End Property

        ''' <summary>
        ''' Same pattern as SetRx for the transmit side.
        ''' </summary>
        Friend Property SetTx As Int64
            Get
                Return _SetTx
            End Get
            Set(value As Int64)
                If MyParams.Initialized And MyParams.FirstLimitsCalculated Then
                    If _SetTx <> value Then
                        _SetTx = value
                        ChangeSpeedLimit()
                    End If
                End If
                _SetTx = value
            End Set
        End Property

        ''' <summary>
        ''' Queues one speed-limit change per router linked to the user through LinkedToTik3 or
        ''' LinkedToTik4, always for the first IP_MAC entry. Nothing is done for users without a
        ''' short GUID (-1) or with NoEvents set. Errors, such as an empty IP_MAC list, are logged
        ''' by the Catch blocks and not rethrown.
        ''' </summary>
        Public Sub ChangeSpeedLimit()
            Try

                If Parent.Autorize.ShortGUID > -1 And Not Parent.NoEvents Then

                    Try
                        For mti As Int32 = MyParams.MTikObjects.Count - 1 To 0 Step -1
                            Dim curMti As MikroTikObjects = MyParams.MTikObjects(mti)
                            Dim curConn As Settings.Connection = curMti.MyConnection
                            If Not IsNothing(curConn) Then
                                If LinkedToTik3(curConn, False) Or LinkedToTik4(curConn, False) Then
                                    Dim NewAction_ As DelayedAction2 = New DelayedAction2(Nothing, Parent.Autorize.IP_MAC(0), DelayedAction2.DelayedActionID.SpdLimID, Nothing, DelayedAction2.ActionType.Change, False, "")
                                    AddToActionStack(NewAction_, curMti)
                                End If
                            End If
                        Next

                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try

                End If

            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try

        End Sub

        ''' <summary>
        ''' Priority follows the BurstProz rule. It also feeds the user-manager action flag in the
        ''' StatusON setter.
        ''' </summary>
        Friend Property Priority As Int32
            Get
                Return _Priority
            End Get
            Set(value As Int32)
                If MyParams.Initialized Then
                    If _Priority <> value Then
                        _Priority = value
                        ChangeSpeedLimit()
                    End If
                End If
                _Priority = value
            End Set
        End Property

        ''' <summary>
        ''' Платеж был привязан к тарифу только при абонентке (лимитов предоплаченного трафика нет)
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Property MinusOnPrevPay As Boolean

        ''' <summary>
        ''' A change is detected only after initialization; then the balance interface is updated
        ''' through UpdateBalanceInterface after the new value is stored. Errors are logged, not
        ''' rethrown.
        ''' </summary>
        Friend Property WAN_Interface As String
            Get
                Return _WAN_Interface
            End Get
            Set(value As String)
                Try
                    Dim WANChanged As Boolean = False
                    If MyParams.Initialized Then
                        WANChanged = _WAN_Interface <> value
                    End If
                    _WAN_Interface = value
                    If WANChanged Then JsonConversionExtensions.UpdateBalanceInterface(Parent)
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
            End Set
        End Property

        ''' <summary>
        ''' Resolves the outgoing interface by priority: an empty string if the user has no balance;
        ''' otherwise the user's own WAN, then the group's OutInterface2, then the tariff's.
        ''' Example: an empty WAN and group value with tariff "ether2" gives "ether2"; if all are
        ''' empty the result is "".
        ''' </summary>
        Friend ReadOnly Property Recomended_WAN As String
            Get
                Dim r_ As String = ""
                Try
                    With Parent.Billing
                        If .NoBalanceThisUser Then Return ""

                        If .WAN_Interface.Length > 0 Then
                            r_ = .WAN_Interface
                            Return r_
                        End If
                        If .Group.OutInterface2.Length > 0 Then
                            r_ = .Group.OutInterface2
                            Return r_
                        End If

                        If .Tarif.OutInterface2.Length > 0 Then
                            r_ = .Tarif.OutInterface2
                            Return r_
                        End If
                    End With
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
                Return r_
            End Get
        End Property

        ''' <summary>
        ''' Date.MaxValue in RemovedDate means not removed; any other date marks the client as
        ''' removed.
        ''' </summary>
        Friend ReadOnly Property IsRemoved As Boolean
            Get
                Return RemovedDate <> Date.MaxValue
            End Get
        End Property

        ''' <summary>
        ''' A tariff with an empty name is treated as no tariff and gives an empty interface; errors
        ''' also give "".
        ''' </summary>
        Friend ReadOnly Property OutInterface As String
            Get
                Try
                    If Tarif.Name.Length > 0 Then
                        Return Tarif.OutInterface
                    End If

                    Return ""
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                    Return ""
                End Try
            End Get
        End Property

        ''' <summary>
        ''' The group prefix wins only when the group is named and its prefix is non-empty.
        ''' Otherwise a named tariff supplies its prefix, which may itself be empty.
        ''' </summary>
        Friend ReadOnly Property MyContractPreffix As String
            Get
                Try
                    If Group.Name.Length > 0 And Group.ContractPreffix.Length > 0 Then
                        Return Group.ContractPreffix
                    End If

                    If Tarif.Name.Length > 0 Then
                        Return Tarif.ContractPreffix
                    End If

                    Return ""
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                    Return ""
                End Try
            End Get
        End Property

        ''' <summary>
        ''' The getter never returns Nothing: an unset tariff reads as NullTarif.
        ''' </summary>
        Friend Property Tarif As Settings.TarifInfo
            Get
                If IsNothing(_Tarif) Then Return NullTarif
                Return _Tarif
            End Get
            Set(ByVal value As Settings.TarifInfo)
                Try
                    Dim newTarif As Settings.TarifInfo
                    Dim tarifChanged As Boolean

                    ' If Parent.Billing is not set yet, the client counts as active. Removed
                    ' clients are never added to or removed from tariff user lists.
                    Dim isActiveClient As Boolean = True
                    If Not IsNothing(Parent.Billing) Then
                        isActiveClient = Parent.Billing.RemovedDate = Date.MaxValue
                    End If

                    ' When NoAddUsrToTarifArray is set, list maintenance and change-date
                    ' bookkeeping are both skipped; only the tariff itself is replaced.
                    If Not NoAddUsrToTarifArray Then
                        Try
                            If Not IsNothing(_Tarif) Then
                                If isActiveClient Then
                                    ' Errors while detaching from the old tariff's list are
                                    ' swallowed so the assignment still goes ahead.
                                    _Tarif.UsersFromTarif.Remove(Parent)
                                End If
                            End If
                        Catch
                        End Try
                    End If

                    ' Assigning Nothing stores NullTarif, keeping the getter's never-Nothing rule.
                    If IsNothing(value) Then
                        newTarif = NullTarif
                    Else
                        newTarif = value
                    End If

                    ' Compared through the getter before the field is replaced, so an unset old
                    ' tariff compares as NullTarif. Example: moving from NullTarif to a real
                    ' tariff counts as a change.
                    tarifChanged = Tarif.GUID <> newTarif.GUID
                    _Tarif = newTarif

                    If Not NoAddUsrToTarifArray Then
                        Try
                            If isActiveClient Then
                                ' Only named tariffs collect users, so clients on the null tariff
                                ' are not added to its list.
                                If _Tarif.Name.Length > 0 Then
                                    _Tarif.UsersFromTarif.Add(Parent)
                                End If
                            End If
                        Catch
                        End Try
                        ' Once initialized, a real tariff change flags recommendations for
                        ' recalculation and moves the previous change date into
                        ' PrevChangeTarifDate before stamping now.
                        If MyParams.Initialized Then
                            If tarifChanged Then
                                NeedToUpdateRecomendations = True
                                PrevChangeTarifDate = ChangeTarifDate
                                ChangeTarifDate = Now
                            End If
                        End If
                    End If

                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
            End Set
        End Property

    End Class

#End Region

End Class
End Namespace
