' Keeps a billing record's on/off status, tariff link, reservation link and speed-limit settings
' in step with the outside systems that mirror them. The StatusON setter is the main path: on a
' real change it logs the action, updates RADIUS, queues a state command for UserSide, and then,
' for each logged-in and synced router connection linked to the client, queues port, hotspot, ACL,
' PPP, address-list and speed-limit actions. After that it resets fees, services, dates and
' promised payments, fires triggers and flags the remote and web copies for refresh. The speed and
' priority setters share ChangeSpeedLimit, which queues only a speed-limit change for the client's
' first address.
Option Compare Binary
Option Explicit On
Option Strict On
Imports Renci.SshNet
Imports Ionic.Zip
Imports Newtonsoft.Json
Imports System.Text
Imports System.ServiceProcess
Imports System.Net.Mail
Imports OpenPop
Imports System.Runtime.InteropServices
Imports Renci.SshNet.Channels
Imports MySql.Data.MySqlClient
Imports System.Management
Namespace ZentaLia
Partial Class User

    Implements ICloneable
    Partial Friend Class BillingInfo
        Implements ICloneable

        ''' <summary>
        ''' Setting this property has wide side effects, so assign it only when the client is truly
        ''' being started or stopped. Assigning the current value still sets MTstatusON, but skips
        ''' everything else except the error guards.
        ''' </summary>
        Friend Property StatusON As Boolean
            Get
                Return _StatusON
            End Get
            Set(value As Boolean)
                ' Mirrors the flag as a number: True gives Abs(-1) = 1 and False gives Abs(0) = 0.
                MTstatusON = Math.Abs(If(value, -1, 0))
                ' Captured before _StatusON is touched, so the second Try block below can still
                ' tell whether a change happened, even if the main block throws.
                Dim state_changed As Boolean = value <> _StatusON
                ' Errors in the main block are logged without rethrowing. The second Try block
                ' runs either way.
                Try
                    If value <> _StatusON Then
                        If MyParams.Initialized Then
                            ' CLng(Int(value)) yields -1 for True and 0 for False, following the
                            ' usual VB Boolean conversion, so the log records start as -1 and stop
                            ' as 0.
                            WriteActionLog(InitiatorAction.ClientBlockedOrStarted, InitiatorType.Auto, 0, Parent.Autorize.ShortGUID, CLng(Int(value)), Parent.Autorize.Client, "", "")
                            SecondStopActionDate = Now
                            ' Not True is False, so the second stop action is cleared and its date
                            ' is stamped with now.
                            SecondStopAction = Not True
                            ' This is the only place the backing field is assigned, and it is
                            ' reached only when MyParams.Initialized is true. Before that, the
                            ' getter keeps returning the earlier value.
                            _StatusON = value
                            ' The state records kept for the consoles are made anew.
                            Parent.ActiveState.MikroExportHash = -1 : Parent.ActiveState.MikroExportHash3 = -1
                            UpdateUserStateInRADIUS(Parent)
                            If Not IsNothing(Parent.Billing) Then
                                Try
                                    ' A UserSideID of -1 or below means there is no UserSide link,
                                    ' so no command is queued. Otherwise the query asks for
                                    ' state_id 2 when starting and 0 when stopping. For example,
                                    ' UserSideID 15 being stopped gives
                                    ' "...usercode=15&state_id=0".
                                    If Parent.Billing.UserSideID > -1 Then
                                        Dim cmd_UserSide = New UserSideCommandInfo(UserSideCommandInfo.CommandTypeInfo.Change, Parent, "&cat=customer&subcat=state_change&usercode=" & CStr(Parent.Billing.UserSideID) & "&state_id=" & If(value, 2, 0))
                                        If Not IsNothing(cmd_UserSide) Then MyParams.UserSide_Stack_Commands.Add(cmd_UserSide)
                                    End If
                                Catch ex As Exception
                                    ' A failure to build the UserSide command is logged on its own
                                    ' and does not stop the router work below.
                                    ErrorToLog(ex, "", True, False, False)
                                End Try
                            End If
                        End If
                        ' ChangeStateNoCreateAction suppresses all router commands, fee and
                        ' service resets, date stamps and triggers. StartAutomatization2, the
                        ' remote and web updates and the two Need flags further down still run.
                        If Not ChangeStateNoCreateAction Then
                            Dim usr_index = Parent.Ind
                            ' A negative Ind means the client has no place in the user array, so
                            ' nothing per-router is queued for it.
                            If usr_index > -1 Then
                                With Parent
                                    ' On start, all four SMS flags (by days and by money, first
                                    ' and second) are cleared.
                                    If value Then
                                        .Billing.SMSFirstSend_ByDays = False
                                        .Billing.SMSSecondSend_ByDays = False
                                        .Billing.SMSFirstSend_ByMoney = False
                                        .Billing.SMSSecondSend_ByMoney = False
                                    End If

                                    ' Walks every router object backwards. Actions are only queued
                                    ' here and not sent. A connection is used only when it exists,
                                    ' is enabled, is logged in, has finished its first state sync
                                    ' and is linked to this client by LinkedToTik3.
                                    For k = MyParams.MTikObjects.Count - 1 To 0 Step -1
                                        Dim MTik = MyParams.MTikObjects(k)
                                        Dim MyConnection = MTik.MyConnection
                                        If Not IsNothing(MyConnection) Then
                                            If MyConnection.Enabled Then
                                                If MTik.MTik.LogedIn Then
                                                    If MyConnection.FirstSyncStatesEnded Then
                                                        If Parent.Billing.LinkedToTik3(MyConnection, False) Then
                                                            ' The port command goes straight into DelayedActions
                                                            ' rather than through AddToActionStack. For a stop
                                                            ' it becomes the word "/interface/disable" followed
                                                            ' by "=numbers=" plus the interface name, each
                                                            ' wrapped by ReturnWithLen, with a trailing null
                                                            ' char.
                                                            If Group.ChangePortStatus Then
                                                                Dim sb = New StringBuilder
                                                                sb.Append(ReturnWithLen("/interface/" & If(value, "enable", "disable")))
                                                                sb.Append(ReturnWithLen("=numbers=" & Parent.Autorize.InterfaseName) & vbNullChar)
                                                                MTik.DelayedActions.Add(sb)
                                                            End If
                                                            ' Only on stop for hotspot clients. If an active
                                                            ' hotspot session id is stored, its removal is
                                                            ' queued and the stored id is cleared so it is not
                                                            ' reused. The cookie removal is queued even when no
                                                            ' session id was stored.
                                                            If Not value Then
                                                                If Parent.Autorize.HotSpot Then
                                                                    Dim id1 = Parent.ActiveState.GetHotSpotActiveUserID(MyConnection.GUID)
                                                                    If id1.Length > 0 Then
                                                                        Dim sb = New StringBuilder
                                                                        sb.Append(ReturnWithLen("/ip/hotspot/active/remove"))
                                                                        sb.Append(ReturnWithLen("=.id=" & id1) & vbNullChar)
                                                                        Dim ActType = New DelayedAction2(sb, Parent.Autorize.IP_MAC(0), DelayedAction2.DelayedActionID.NoAction, Nothing, DelayedAction2.ActionType.Remove, True, "")
                                                                        AddToActionStack(ActType, MTik)
                                                                        Parent.ActiveState.SetHotSpotActiveUserID("", MyConnection.GUID)
                                                                    End If
                                                                    Dim ActType2 = New DelayedAction2(Nothing, Parent.Autorize.IP_MAC(0), DelayedAction2.DelayedActionID.HotSpotCookieID, Nothing, DelayedAction2.ActionType.Remove, True, "")
                                                                    AddToActionStack(ActType2, MTik)
                                                                End If
                                                            End If

                                                            ' Goes through the client's addresses from last to
                                                            ' first, and skips any entry whose IsCorrectIP is
                                                            ' false. The hotspot user change is queued once, for
                                                            ' index 0 only.
                                                            For i = Parent.Autorize.IP_MAC.Count - 1 To 0 Step -1
                                                                With Parent.Autorize.IP_MAC(i)
                                                                    If .IsCorrectIP Then
                                                                        If i = 0 Then
                                                                            If Parent.Autorize.HotSpot Then
                                                                                Dim ActType2 = New DelayedAction2(Nothing, Parent.Autorize.IP_MAC(0), DelayedAction2.DelayedActionID.HotSpotID, Nothing, DelayedAction2.ActionType.Change, False, "")
                                                                                AddToActionStack(ActType2, MTik)
                                                                            End If
                                                                        End If
                                                                        ' ACL and PPP actions apply only to dial-in clients.
                                                                        ' Each Change is queued only when the address
                                                                        ' already has an id recorded for this connection.
                                                                        If Parent.Autorize.DialIn Then
                                                                            If Group.WriteToACL Then
                                                                                Dim id1 = .GetACLUserID(MyConnection.GUID)
                                                                                If id1.Length > 0 Then
                                                                                    Dim ActType2 = New DelayedAction2(Nothing, Parent.Autorize.IP_MAC(i), DelayedAction2.DelayedActionID.AccessWirelessListID, Nothing, DelayedAction2.ActionType.Change, False, "")
                                                                                    AddToActionStack(ActType2, MTik)
                                                                                End If
                                                                            End If

                                                                            If (MyConnection.ProcessPPP) Then
                                                                                Dim id1 = Parent.Autorize.IP_MAC(i).GetPPPUsersID(MyConnection.GUID)
                                                                                If id1.Length > 0 Then
                                                                                    Dim ActType2 = New DelayedAction2(Nothing, Parent.Autorize.IP_MAC(i), DelayedAction2.DelayedActionID.PPPsecretID, Nothing, DelayedAction2.ActionType.Change, False, "")
                                                                                    AddToActionStack(ActType2, MTik)
                                                                                    ' On stop, each recorded active PPP session id leads
                                                                                    ' to a queued removal, and Connected is set to
                                                                                    ' False.
                                                                                    If Not value Then
                                                                                        For j = Parent.Autorize.IP_MAC.Count - 1 To 0 Step -1
                                                                                            Dim id2 = Parent.Autorize.IP_MAC(i).GetPPPActiveID(MyConnection.GUID)
                                                                                            If id2.Length > 0 Then
                                                                                                Parent.Billing.Connected = False
                                                                                                Dim ActType3 = New DelayedAction2(Nothing, Parent.Autorize.IP_MAC(i), DelayedAction2.DelayedActionID.PPPactiveID, Nothing, DelayedAction2.ActionType.Remove, True, "")
                                                                                                AddToActionStack(ActType3, MTik)
                                                                                            End If
                                                                                        Next
                                                                                    End If
                                                                                End If
                                                                            End If

                                                                        End If

                                                                        ' The last argument is True whenever Priority is
                                                                        ' non-zero.
                                                                        If Parent.Billing.Group.SyncToUserManager And
                                                                        Parent.Billing.Group.UserManagerChangeUserState Then
                                                                            Dim ActType2 = New DelayedAction2(Nothing, Parent.Autorize.IP_MAC(i), DelayedAction2.DelayedActionID.UserManager, Nothing, DelayedAction2.ActionType.Change, Not Priority = 0, "")
                                                                            AddToActionStack(ActType2, MTik)
                                                                        End If

                                                                        ' The on-users list change is always queued. Its
                                                                        ' flag is True only when an id for this connection
                                                                        ' already exists, for example an id "*1A" gives True
                                                                        ' and an empty id gives False.
                                                                        Dim id5 = .GetOnUsersAdrListID(MyConnection.GUID)
                                                                        Dim ActType1 = New DelayedAction2(Nothing, Parent.Autorize.IP_MAC(i), DelayedAction2.DelayedActionID.OnUsrAdrListID, Nothing, DelayedAction2.ActionType.Change, Not id5.Length = 0, "")
                                                                        AddToActionStack(ActType1, MTik)
                                                                        If MyConnection.Address_Lists_CreateFor_OFFClients Then
                                                                            Dim id6 = Parent.Autorize.IP_MAC(i).GetOffUsersAdrListID(MyConnection.GUID)
                                                                            Dim ActType5 = New DelayedAction2(Nothing, Parent.Autorize.IP_MAC(i), DelayedAction2.DelayedActionID.OffUsrAdrListID, Nothing, DelayedAction2.ActionType.Change, Not id6.Length = 0, "")
                                                                            AddToActionStack(ActType5, MTik)
                                                                        End If
                                                                        If MyConnection.Address_Lists_CreateFor_Tarifs Then
                                                                            Dim ActType5 = New DelayedAction2(Nothing, Parent.Autorize.IP_MAC(i), DelayedAction2.DelayedActionID.TariffOnAdrListID, Nothing, DelayedAction2.ActionType.Change, False, "")
                                                                            AddToActionStack(ActType5, MTik)
                                                                        End If
                                                                        If MyConnection.Address_Lists_CreateFor_Tarifs_OFF Then
                                                                            Dim ActType5 = New DelayedAction2(Nothing, Parent.Autorize.IP_MAC(i), DelayedAction2.DelayedActionID.TariffOffAdrListID, Nothing, DelayedAction2.ActionType.Change, False, "")
                                                                            AddToActionStack(ActType5, MTik)
                                                                        End If

                                                                        ' On stop, credit and turbo list entries are queued
                                                                        ' for removal, but only where an id is recorded.
                                                                        If Not value Then
                                                                            If MyConnection.Address_Lists_CreateFor_Tarifs_Credit Then
                                                                                Dim id6 = Parent.Autorize.IP_MAC(i).GetCreditUsersTariffAdrListID(MyConnection.GUID)
                                                                                If Not id6.Length = 0 Then
                                                                                    Dim ActType6 = New DelayedAction2(Nothing, Parent.Autorize.IP_MAC(i), DelayedAction2.DelayedActionID.CreditAdrListID, Nothing, DelayedAction2.ActionType.Remove, False, "")
                                                                                    AddToActionStack(ActType6, MTik)
                                                                                End If
                                                                            End If

                                                                            If MyConnection.Address_Lists_CreateFor_Turbo Then
                                                                                Dim id6 = Parent.Autorize.IP_MAC(i).GetTurboUsersAdrListID(MyConnection.GUID)
                                                                                If Not id6.Length = 0 Then
                                                                                    Dim ActType6 = New DelayedAction2(Nothing, Parent.Autorize.IP_MAC(i), DelayedAction2.DelayedActionID.TurboAdrListID, Nothing, DelayedAction2.ActionType.Remove, False, "")
                                                                                    AddToActionStack(ActType6, MTik)
                                                                                End If
                                                                            End If
                                                                        Else
                                                                            ' On start, a balance at or below BlockMoneySize
                                                                            ' puts the address in the credit list. For example,
                                                                            ' Money -50 with BlockMoneySize 0 adds a credit
                                                                            ' entry. A higher balance adds a turbo entry
                                                                            ' instead, and only when IsTurbo holds.
                                                                            If Money <= MyParams.BlockMoneySize Then
                                                                                If MyConnection.Address_Lists_CreateFor_Tarifs_Credit Then
                                                                                    Dim ActType6 = New DelayedAction2(Nothing, Parent.Autorize.IP_MAC(i), DelayedAction2.DelayedActionID.CreditAdrListID, Nothing, DelayedAction2.ActionType.Add, False, "")
                                                                                    AddToActionStack(ActType6, MTik)
                                                                                End If
                                                                            Else
                                                                                If MyConnection.Address_Lists_CreateFor_Turbo Then
                                                                                    If IsTurbo(Parent, 0) Then
                                                                                        Dim ActType6 = New DelayedAction2(Nothing, Parent.Autorize.IP_MAC(i), DelayedAction2.DelayedActionID.TurboAdrListID, Nothing, DelayedAction2.ActionType.Add, False, "")
                                                                                        AddToActionStack(ActType6, MTik)
                                                                                    End If
                                                                                End If
                                                                            End If
                                                                        End If

                                                                        ' Every correct address gets a speed-limit change on
                                                                        ' each connection used, whatever the new state.
                                                                        Dim ActType7 = New DelayedAction2(Nothing, Parent.Autorize.IP_MAC(i), DelayedAction2.DelayedActionID.SpdLimID, Nothing, DelayedAction2.ActionType.Change, False, "")
                                                                        AddToActionStack(ActType7, MTik)
                                                                    End If
                                                                End With
                                                            Next
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    Next

                                    ' Defaults to the stopped trigger, and is switched to the
                                    ' started trigger only in the start branch, so StartTrigger
                                    ' below always gets the matching type.
                                    Dim trigger_type = TriggerTypeInfo.ClientStoped
                                    If value Then
                                        AfterBlockMonthPaymentNeeded = False
                                        MinusOnPrevPay = False
                                        ' An automatically changed personal fee is put back to
                                        ' zero and to the tariff's algorithm. The stop branch does
                                        ' the same.
                                        If .Billing.PersonalFeeAutomaticChanged Then
                                            .Billing.PersonalFee = 0
                                            .Billing.PersonalFeeAlgoritm = PersonalFeeOrCreditAlgoritmType.AsInTariff
                                        End If
                                        ' With WhenLogonGotoHotspot set, a hotspot client being
                                        ' started is marked for a fresh hotspot login.
                                        If Parent.Autorize.HotSpot And MyParams.WhenLogonGotoHotspot Then ReLoginPAPhotspot = True
                                        ' Walking from the end keeps the indices valid while
                                        ' entries are removed. Services with no DstService are
                                        ' dropped, services marked BlockWithClient re-evaluate
                                        ' their status, and post-paid services lose their no-money
                                        ' block.
                                        For i = CurServices.Count - 1 To 0 Step -1
                                            Dim c_s = CurServices(i)
                                            Dim srv = c_s.DstService
                                            If Not IsNothing(srv) Then
                                                If srv.BlockWithClient Then c_s.ProsessServiceStatus()
                                                If srv.PayTime = PayTimeInfo.PostFee Then c_s.BlockedWithNoMoney = False
                                            Else
                                                Parent.Billing.CurServices.RemoveAt(i)
                                            End If
                                        Next
                                        StartDate = Now
                                        StartedDate2 = Now
                                        trigger_type = TriggerTypeInfo.ClientStarted
                                        ' Queues a trigger-stack entry for this client each time
                                        ' it is started.
                                        Dim trigstack = New TriggerStackInfo(123456789, Parent, ScritStackObjectType.Other, 0, Nothing, Nothing)
                                        If Not IsNothing(trigstack) Then MyParams.TriggerStack.Add(trigstack)
                                    Else
                                        If .Billing.PersonalFeeAutomaticChanged Then
                                            .Billing.PersonalFee = 0
                                            .Billing.PersonalFeeAlgoritm = PersonalFeeOrCreditAlgoritmType.AsInTariff
                                        End If
                                        StopedDate = Now
                                        StopedDate2 = Now
                                        ' Same service pass as in the start branch, here removing
                                        ' orphaned entries by reference.
                                        For i = CurServices.Count - 1 To 0 Step -1
                                            Dim c_s = CurServices(i)
                                            Dim srv = c_s.DstService
                                            If Not IsNothing(srv) Then
                                                If srv.BlockWithClient Then c_s.ProsessServiceStatus()
                                                If srv.PayTime = PayTimeInfo.PostFee Then c_s.BlockedWithNoMoney = False
                                            Else
                                                Parent.Billing.CurServices.Remove(c_s)
                                            End If
                                        Next
                                        ' Clears which router last reported activity, so the
                                        ' stopped client has no current source.
                                        Parent.ActiveState.LastActivityFromTikGUID = 0
                                        ' If a promised payment is running and its delayed-fee
                                        ' record asks to end when the client stops, it is ended
                                        ' automatically here. A missing record is ignored.
                                        If IsPromisedPay(Parent, 0, False, False) Then
                                            Dim delayedfee = FindIndexCore.FindDelayedPayFromGUID(Parent.Billing.DelayedFeeGUID)
                                            If Not IsNothing(delayedfee) Then
                                                If delayedfee.AutoEndIfClientStoped Then StopPromisePay(Parent, False, True, 0, InitiatorType.Auto)
                                            End If
                                        End If

                                    End If
                                    StartTrigger(Parent, trigger_type, "", False)
                                End With
                            End If
                        End If

                        ' Int of the Boolean passes -1 for on and 0 for off. StatusON is read
                        ' through the getter, so before initialization it still gives the earlier
                        ' value.
                        StartAutomatization2(Tarif, CInt(Int(StatusON)), False)

                        ' Remote and web copies are refreshed right away only while there are
                        ' fewer than 30000 users. At 30000 or more this step is skipped.
                        If UsersArray.Count < 30000 Then
                            UpdateUserInREMOTE(Parent, Nothing, -1)
                            UpdateUserInWEB(Parent)
                        End If
                        ' Recommendations and speed limits are marked for recalculation after
                        ' every real change, even when ChangeStateNoCreateAction is set.
                        NeedToUpdateRecomendations = True
                        NeedToUpdateSpeedLimits = True

                    End If

                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
                ' ProcessCurDate runs in its own guard, so it still happens when the main block
                ' failed part way. It needs initialization and a real change.
                Try
                    If MyParams.Initialized And state_changed Then
                        ProcessCurDate(Parent)
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
            End Set

        End Property

        Friend Property Reserving As ReservingInfo
            Get
                ' Only the GUID is stored. Each read looks the reservation up again and falls back
                ' to MyParams.NullReservation, so callers get an object rather than Nothing when
                ' no match is found.
                Dim reservation = FindIndexCore.FindReservationFromGUID(ReservingParentGUID)
                Return If(Not IsNothing(reservation), reservation, MyParams.NullReservation)
            End Get
            Set(value As ReservingInfo)
                ' Stores only the GUID of the given reservation. The getter resolves it later.
                ReservingParentGUID = value.GUID
            End Set
        End Property

        Friend Property PersonalFeeDayOfMonth As Integer
            Get
                Return _PersonalFeeDayOfMonth
            End Get
            Set(value As Integer)
                ' The change date is stamped only for a real change after initialization. Values
                ' loaded before that leave the date alone.
                If value <> _PersonalFeeDayOfMonth Then
                    If MyParams.Initialized Then PersonalFeeDayOfMonthChangeDate = Now
                    _PersonalFeeDayOfMonth = value
                End If
            End Set
        End Property

        Friend Property TopRx As Long
            Get
                Return _TopRx
            End Get
            Set(value As Long)
                _TopRx = value
            End Set
        End Property

        Friend Property TopTx As Long
            Get
                Return _TopTx
            End Get
            Set(value As Long)
                _TopTx = value
            End Set
        End Property

        Friend Property BurstProz As Integer
            Get
                Return _BurstProz
            End Get
            Set(value As Integer)
                ' After initialization, a changed value is stored and a speed-limit change is
                ' queued. The assignment after the If covers the uninitialized case and any equal
                ' value.
                If MyParams.Initialized Then
                    If _BurstProz <> value Then
                        _BurstProz = value
                        ChangeSpeedLimit()
                    End If
                End If
                _BurstProz = value
            End Set
        End Property

        Friend Property BurstTime As Integer
            Get
                Return _BurstTime
            End Get
            Set(value As Integer)
                ' Follows the same rule as BurstProz: a queued speed-limit change only after
                ' initialization and only on change.
                If MyParams.Initialized Then
                    If _BurstTime <> value Then
                        _BurstTime = value
                        ChangeSpeedLimit()
                    End If
                End If
                _BurstTime = value
            End Set
        End Property

        Friend Property SetBurstProz As Integer
            Get
                Return _SetBurstProz
            End Get
            Set(value As Integer)
                ' Needs both initialization and the first limit calculation before a change is
                ' queued. ChangeSpeedLimit only queues an action, and the field is assigned right
                ' after.
                If MyParams.Initialized And MyParams.FirstLimitsCalculated Then
                    If _SetBurstProz <> value Then ChangeSpeedLimit()
                End If
                _SetBurstProz = value
            End Set
        End Property

        Friend Property SetBurstTime As Integer
            Get
                Return _SetBurstTime
            End Get
            Set(value As Integer)
                ' Same gate as SetBurstProz: initialized and first limits calculated, with the
                ' field assigned after the queue call.
                If MyParams.Initialized And MyParams.FirstLimitsCalculated Then
                    If _SetBurstTime <> value Then ChangeSpeedLimit()
                End If
                _SetBurstTime = value
            End Set
        End Property

        Friend Property SetRx As Long
            Get
                Return _SetRx
            End Get
            Set(value As Long)
                ' Same gate as SetBurstProz, but the field is assigned before ChangeSpeedLimit is
                ' called.
                If MyParams.Initialized And MyParams.FirstLimitsCalculated Then
                    If _SetRx <> value Then
                        _SetRx = value
                        ChangeSpeedLimit()
                    End If
                End If
                _SetRx = value
            End Set
        End Property

        Friend Property SetTx As Long
            Get
                Return _SetTx
            End Get
            Set(value As Long)
                ' Mirrors SetRx for the transmit direction.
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
        ''' Queues a speed-limit Change for the client's first address on each router linked by
        ''' LinkedToTik3 or LinkedToTik4. Unlike the StatusON loop, it does not check whether the
        ''' connection is enabled, logged in or synced.
        ''' </summary>
        Public Sub ChangeSpeedLimit()
            Try
                ' A ShortGUID of -1 or below, or NoEvents set, means no action is queued at all.
                If Parent.Autorize.ShortGUID > -1 And Not Parent.NoEvents Then
                    ' The inner guard logs a failure in the router loop, and the outer guard logs
                    ' anything raised by the entry checks.
                    Try
                        For k = MyParams.MTikObjects.Count - 1 To 0 Step -1
                            Dim MTik = MyParams.MTikObjects(k)
                            Dim MyConnection = MTik.MyConnection
                            If Not IsNothing(MyConnection) Then
                                If LinkedToTik3(MyConnection, False) Or LinkedToTik4(MyConnection, False) Then
                                    ' Only IP_MAC(0) is used here, whereas StatusON queues
                                    ' speed-limit changes for every correct address.
                                    Dim ActType = New DelayedAction2(Nothing, Parent.Autorize.IP_MAC(0), DelayedAction2.DelayedActionID.SpdLimID, Nothing, DelayedAction2.ActionType.Change, False, "")
                                    AddToActionStack(ActType, MTik)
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

        Friend Property Priority As Integer
            Get
                Return _Priority
            End Get
            Set(value As Integer)
                ' Priority changes also reach the UserManager action in StatusON, whose flag
                ' depends on whether Priority is zero.
                If MyParams.Initialized Then
                    If _Priority <> value Then
                        _Priority = value
                        ChangeSpeedLimit()
                    End If
                End If
                _Priority = value
            End Set
        End Property

        Friend Property MinusOnPrevPay As Boolean
            Get
                Return _MinusOnPrevPay
            End Get
            Set(value As Boolean)
                _MinusOnPrevPay = value
            End Set
        End Property

        Friend ReadOnly Property Recomended_WAN() As String
            Get
                ' Picks the first non-empty value in this order: the group's OutInterface2, then
                ' the tariff's OutInterface2, then the client's own WAN_Interface. For example, an
                ' empty group value with a tariff value of "ether2" returns "ether2".
                Dim ret = ""
                Try
                    ' Clients with NoBalanceThisUser set always get an empty string.
                    If Parent.Billing.NoBalanceThisUser Then

                    Else
                        If Parent.Billing.Group.OutInterface2.Length > 0 Then
                            ret = Parent.Billing.Group.OutInterface2
                        Else
                            If Parent.Billing.Tarif.OutInterface2.Length > 0 Then
                                ret = Parent.Billing.Tarif.OutInterface2
                            Else
                                If Parent.Billing.WAN_Interface.Length > 0 Then ret = Parent.Billing.WAN_Interface
                            End If
                        End If
                    End If
                Catch ex As Exception
                    ' An error is logged, and whatever was chosen before it is returned.
                    ErrorToLog(ex, "", False, False, False)
                End Try
                Return ret
            End Get
        End Property

        Friend ReadOnly Property IsRemoved() As Boolean
            Get
                ' Date.MaxValue marks a record that was never removed, so any other date means
                ' removed.
                Return RemovedDate <> Date.MaxValue
            End Get
        End Property

        Friend ReadOnly Property OutInterface() As String
            Get
                Try
                    ' A tariff with an empty name yields an empty interface. Errors are logged and
                    ' also give an empty string.
                    If Tarif.Name.Length > 0 Then
                        Return Tarif.OutInterface
                    Else
                        Return ""
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
                Return ""
            End Get
        End Property

        Friend ReadOnly Property MyContractPreffix() As String
            Get
                Try
                    ' The group's prefix wins only when the group is named and its prefix is
                    ' non-empty. For example, a named group with an empty prefix falls through to
                    ' the tariff's prefix when the tariff is named, and otherwise to an empty
                    ' string.
                    If Group.Name.Length > 0 And Group.ContractPreffix.Length > 0 Then
                        Return Group.ContractPreffix
                    ElseIf Tarif.Name.Length > 0 Then
                        Return Tarif.ContractPreffix
                    Else
                        Return ""
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
                Return ""
            End Get
        End Property

        Friend Property Tarif As TarifInfo
            Get
                ' Never returns Nothing: an unset tariff reads as NullTarif.
                Return If(IsNothing(_Tarif), NullTarif, _Tarif)
            End Get
            Set(value As TarifInfo)
                Try
                    ' Defaults to True. When billing exists, it is True only while the record is
                    ' not removed, so removed clients are neither taken out of the old tariff's
                    ' user list nor added to the new one.
                    Dim remove_user_from_tarif_array As Boolean = True
                    If Not IsNothing(Parent.Billing) Then
                        remove_user_from_tarif_array = Parent.Billing.RemovedDate = Date.MaxValue
                    End If
                    ' NoAddUsrToTarifArray turns off all list maintenance and the change-date
                    ' stamping below. The tariff itself is still replaced.
                    If Not NoAddUsrToTarifArray Then
                        Try
                            ' Removal from the old tariff's list is done quietly. A failure here
                            ' is swallowed so the new tariff is still assigned.
                            If Not IsNothing(_Tarif) Then
                                If remove_user_from_tarif_array Then _Tarif.UsersFromTarif.Remove(Parent)
                            End If
                        Catch
                        End Try
                    End If

                    ' Assigning Nothing stores NullTarif, so _Tarif is non-Nothing from here on.
                    Dim tarfref As TarifInfo = If(IsNothing(value), NullTarif, value)
                    ' Compared by GUID through the getter, so assigning another object with the
                    ' same GUID does not count as a change.
                    Dim changed As Boolean = Tarif.GUID <> tarfref.GUID
                    _Tarif = tarfref

                    If Not NoAddUsrToTarifArray Then
                        Try
                            If remove_user_from_tarif_array Then
                                ' Only a named tariff gets the client added to its user list.
                                ' NullTarif or any other unnamed tariff is skipped.
                                If _Tarif.Name.Length > 0 Then _Tarif.UsersFromTarif.Add(Parent)
                            End If
                        Catch
                        End Try
                        ' On a real change after initialization, the previous change date is kept
                        ' in PrevChangeTarifDate before ChangeTarifDate is set to now, and
                        ' recommendations are marked for recalculation.
                        If MyParams.Initialized Then
                            If changed Then
                                NeedToUpdateRecomendations = True
                                PrevChangeTarifDate = ChangeTarifDate
                                ChangeTarifDate = Now
                            End If
                        End If
                    End If

                Catch ex As Exception
                    ' Any error in the setter is logged and not rethrown, so the caller cannot
                    ' tell whether the list updates completed.
                    ErrorToLog(ex, "", False, False, False)
                End Try
            End Set
        End Property

    End Class

End Class
End Namespace
