' Holds the billing state of one subscriber (balance, fees, tariff and group, promised payment,
' turbo, reservations, external TV accounts and per-router speed settings) as the nested
' User.BillingInfo. Most members are plain fields, but several setters have side effects.
' Connected queues speed-limit actions for each linked router, records an online/offline row
' through AddToSQLStack and fires a trigger. StopedByDates queues a trigger entry, and the
' personal fee setters flag recommendations for update. Those side effects mostly run only once
' MyParams.Initialized is true, so values loaded during startup are stored without them. The
' Parent back-reference to the owning User supplies Autorize and ActiveState, which the derived
' properties and service summaries read.
Option Strict Off
Imports MySql.Data.MySqlClient
Imports System.Net.Mail
Imports System.Web.Script.Serialization
Imports System.Text
Imports OpenPop.Pop3
Imports OpenPop.Mime
Imports OpenPop.Common.Logging
Imports System.Security.Cryptography
Imports System.Diagnostics.Eventing
Imports ZentaLia.Core_Base
Imports ZentaLia
Imports Newtonsoft.Json
Imports System.Data.SqlTypes
Namespace ZentaLia
    Partial Class User
        Implements ICloneable
        Partial Friend Class BillingInfo
            Implements ICloneable
            Friend CheckUnblockAfterChangeBalance As Boolean
            Friend PrevOut As Integer
            Friend ScheduledPaying As New List(Of ScheduledPayingInfo)
            ''' <summary>
            ''' True when the tariff charges while the user is stopped and enough days have passed.
            ''' ByOrder counts calendar time since StopedDate2. The other mode counts recent
            ''' negative-balance days. When the tariff has PayIfStoped off, the result is always
            ''' False.
            ''' </summary>
            Friend ReadOnly Property PayIfstoped As Boolean
                Get
                    If Tarif.PayIfStoped Then
                        If Tarif.PayIfStopedType = TarifInfo.DaysToFullPayType.ByOrder Then
                            ' Fractional days are compared directly. For example, with
                            ' PayIfstopedDays = 10 and StopedDate2 10.5 days ago, 10.5 >= 10 gives
                            ' True; at 9.9 days it gives False.
                            Return (DateAndTime.Now - StopedDate2).TotalDays >= Tarif.PayIfstopedDays
                        Else
                            Dim reald As Integer = 0
                            ' Walks the list from its newest end and stops at the first entry
                            ' older than 365 days, so the count is correct only while
                            ' DaysInLastMonthWithNegativeBallance2 is kept in ascending date
                            ' order.
                            For i = DaysInLastMonthWithNegativeBallance2.Count - 1 To 0 Step -1
                                If (DateAndTime.Now - DaysInLastMonthWithNegativeBallance2(i)).TotalDays <= 365 Then
                                    reald += 1
                                Else
                                    Exit For
                                End If
                            Next
                            ' A count equal to MAX_STAT_DAYS or one less is treated as a full
                            ' list, and whole days since StopedDate2 are used instead. CInt rounds
                            ' to the nearest integer.
                            If reald = MAX_STAT_DAYS Or reald = MAX_STAT_DAYS - 1 Then reald = CInt((DateAndTime.Now - StopedDate2).TotalDays)
                            ' With PayIfstopedDays = 30 and 12 qualifying entries, 12 >= 30 gives
                            ' False.
                            Return reald >= Tarif.PayIfstopedDays
                        End If

                    Else
                        Return False
                    End If
                End Get
            End Property
            Friend tmp_SmotreshkaFindedServices As List(Of Int64)
            Friend RecheckAfterTurbo As Boolean
            Friend LastUpdateRecomendation As Date
            ''' <summary>
            ''' Set to True by the PersonalFee and PersonalFeeAlgoritm setters when their value
            ''' changes after initialization.
            ''' </summary>
            Dim _NeedToUpdateRecomendations As Boolean
            Friend Property NeedToUpdateRecomendations As Boolean
                Set(value As Boolean)
                    _NeedToUpdateRecomendations = value
                End Set
                Get
                    Return _NeedToUpdateRecomendations
                End Get
            End Property
            Dim _NeedToUpdateSpeedLimits As Boolean
            Friend Property NeedToUpdateSpeedLimits As Boolean
                Set(value As Boolean)
                    _NeedToUpdateSpeedLimits = value
                End Set
                Get
                    Return _NeedToUpdateSpeedLimits
                End Get
            End Property
            Friend LastReceiptURL As String
            Friend Property LastActiveTime2 As DateTime
            Friend LastSpeedChanged As Date
            Friend Connected_ As Boolean
            ''' <summary>
            ''' Online state of the subscriber. The setter applies side effects only when the value
            ''' actually changes. The tail that resets rates and stamps times runs on every
            ''' assignment.
            ''' </summary>
            Friend Property Connected As Boolean
                Get
                    Return Connected_
                End Get
                Set(value As Boolean)
                    ' Connected_ is assigned last inside the Try. If any step throws, the error is
                    ' logged and the stored state stays as it was, so the next assignment of the
                    ' same value retries the side effects.
                    Try
                        If Connected_ <> value Then
                            ' Leaving the online state always clears ConnectedAfterStart, even
                            ' before initialization.
                            If Not value Then ConnectedAfterStart = False
                            If MyParams.Initialized Then
                                If value Then
                                    If Parent.Billing.Group.InfineteAdrList And Parent.Billing.Group.OutInterface2.Length = 0 And Parent.Billing.Tarif.OutInterface2.Length = 0 And Not Parent.Billing.Group.InfineteAdrList Then Parent.Billing.LanFromBallance = ""
                                End If
                                ' Scans MyParams.MTikObjects from the end. Entries without a
                                ' connection are skipped, and only connections for which
                                ' LinkedToTik3(con, False) is true are touched.
                                For l = MyParams.MTikObjects.Count - 1 To 0 Step -1
                                    Dim tik = MyParams.MTikObjects(l)
                                    Dim con = tik.MyConnection
                                    If Not IsNothing(con) Then
                                        If Parent.Billing.LinkedToTik3(con, False) Then
                                            ' Per-router actions apply only when the connection
                                            ' keeps simple queues for connected users only.
                                            If con.SimpleQueuesWithOnlyConnectedUsers Then
                                                ' And binds tighter than Or, so this reads DialIn Or
                                                ' (UseNetFlow And GetTrafficAndSpeedFrom = 2).
                                                If Parent.Autorize.DialIn Or con.UseNetFlow And con.GetTrafficAndSpeedFrom = 2 Then
                                                    For k = Parent.Autorize.IP_MAC.Count - 1 To 0 Step -1
                                                        Dim ipm = Parent.Autorize.IP_MAC(k)
                                                        ' The id is looked up by connection GUID, so it is
                                                        ' the same for every address in the loop. Every
                                                        ' IP_MAC entry therefore gets the same decision.
                                                        Dim spdID As String = Parent.ActiveState.GetSPDLimID(con.GUID)
                                                        ' On connect, a SpdLimID change is queued when no id
                                                        ' is recorded for this connection. On disconnect,
                                                        ' one is queued when an id exists, so each
                                                        ' transition queues work only where the router state
                                                        ' and the recorded id disagree.
                                                        If value Then
                                                            If spdID.Length = 0 Then
                                                                Dim act = New DelayedAction2(Nothing, ipm, DelayedAction2.DelayedActionID.SpdLimID, Nothing, DelayedAction2.ActionType.Change, False, "")
                                                                AddToActionStack(act, tik)
                                                            End If
                                                        ElseIf spdID.Length > 0 Then
                                                            Dim act = New DelayedAction2(Nothing, ipm, DelayedAction2.DelayedActionID.SpdLimID, Nothing, DelayedAction2.ActionType.Change, False, "")
                                                            AddToActionStack(act, tik)
                                                        End If
                                                    Next
                                                End If
                                            End If
                                            ' After a connect, the router is asked to check the
                                            ' MAC reading, once per linked router, after the queue
                                            ' actions for its addresses.
                                            If value Then Parent.ActiveState.CheckReadMAC(tik, False)
                                        End If
                                    End If
                                Next
                                ' Runs on every real change once initialized, after all routers
                                ' have been visited.
                                SendMoneyOfDay(Parent)
                                If Not value Then
                                    If Parent.Billing.Tarif.Name.Length > 0 Then
                                        ' On disconnect, balance-driven group address lists are
                                        ' cleared, both current and previous. This applies only to
                                        ' a named tariff with GroupOnBallance whose group does not
                                        ' use the infinite address list.
                                        If Parent.Billing.Tarif.GroupOnBallance And Not Parent.Billing.Group.InfineteAdrList Then
                                            Parent.Billing.LanFromBallance = ""
                                            Parent.Billing.PrevLanFromBallance = ""
                                        End If
                                    End If
                                End If
                                If MyParams.SaveChangeOnOfflineStatus Then
                                    Dim secs As Integer = 0
                                    ' A row is written on every connect. On disconnect, a row is
                                    ' written only for users that are not DialIn.
                                    If Not (Parent.Autorize.DialIn AndAlso Not value) Then
                                        If Not value Then
                                            ' Session length is measured from LastConnected, which
                                            ' still holds the connect time at this point. For
                                            ' example, a connect at 10:00:00 and a disconnect at
                                            ' 10:05:30 gives 330. A LastConnected in the year 2000
                                            ' leaves secs at 0, and on connect it is always 0.
                                            If LastConnected.Year <> 2000 Then secs = CInt((Now - LastConnected).TotalSeconds)
                                        End If
                                        ' The row holds ShortGUID, the current time, 1 or 0 for
                                        ' the new state, the login and the seconds. Only the login
                                        ' passes through EscapeString; the other values are
                                        ' produced here.
                                        AddToSQLStack("INSERT INTO `onoffline` VALUES ('" & Parent.Autorize.ShortGUID & "','" & Now.ToString("yyyy-MM-dd HH:mm:ss") & "', '" & If(value, 1, 0) & "','" & EscapeString(Parent.Autorize.Login) & "', " & secs & ");", False, "-1", PaymentTypeID.BusinessRU, Nothing, False)
                                    End If
                                End If
                            End If
                            If MyParams.Initialized Then
                                ' The new state picks trigger type 11 or 12 for StartTrigger,
                                ' after the SQL row has been queued.
                                Dim trig As Integer = If(value, 11, 12)
                                StartTrigger(Parent, CType(trig, TriggerTypeInfo), "", False)
                            End If
                        End If
                        ' Executes for every assignment, not only changes. Setting False again
                        ' re-zeros the current rates and refreshes LastDisconnected.
                        If Not value Then
                            Parent.ActiveState.CurRx = 0
                            Parent.ActiveState.CurTx = 0
                            If MyParams.Initialized Then
                                Try
                                    If Not IsNothing(Parent) Then LastDisconnected = Now
                                Catch ex As Exception
                                End Try
                            End If
                            ' Clears the record of which router last reported activity, so the
                            ' next activity report sets it afresh.
                            Parent.ActiveState._LastActivityFromTikGUID = 0
                        Else
                            If MyParams.Initialized Then
                                Try
                                    ' LastConnected is stamped only after initialization. The
                                    ' offline row computed above relies on it on the next
                                    ' disconnect.
                                    If Not IsNothing(Parent) Then LastConnected = Now
                                Catch ex As Exception
                                End Try
                            End If
                        End If
                        Connected_ = value
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                End Set
            End Property
            Friend PrevGetTurboAndPromisePay() As String = {}
            Friend NoBalanceThisUser As Boolean
            Friend PaymentMinutes As Integer
            Friend ServicesWithPersonalFee As New List(Of ServicesPersonalFee)
            ''' <summary>
            ''' This field and the two before it hold a snapshot taken by the
            ''' PersonalFeeAutomaticChanged setter when that flag turns True.
            ''' </summary>
            Friend prevPersonalFeePlaneDisable As Boolean
            Friend prevPersonalFee As Single
            Friend prevPersonalFeeAlgoritm As PersonalFeeOrCreditAlgoritmType
            Friend PersonalFeeWithServices As Boolean
            ''' <summary>
            ''' Stamped by the PersonalFee and PersonalFeeAlgoritm setters on a real change after
            ''' initialization.
            ''' </summary>
            Friend LastPersonalFeeChanged As Date
            Dim _PersonalFee As Single
            Dim _PersonalFeeAlgoritm As PersonalFeeOrCreditAlgoritmType
            Friend Property PersonalFee As Single
                Get
                    Return _PersonalFee
                End Get
                Set(value As Single)
                    ' Only a different value after initialization marks recommendations for update
                    ' and stamps the time. The value itself is always stored, so loading at
                    ' startup changes nothing else.
                    If _PersonalFee <> value Then
                        If MyParams.Initialized Then
                            NeedToUpdateRecomendations = True
                            LastPersonalFeeChanged = Now
                        End If
                    End If
                    _PersonalFee = value
                End Set
            End Property
            Friend Property PersonalFeeAlgoritm As PersonalFeeOrCreditAlgoritmType
                Get
                    Return _PersonalFeeAlgoritm
                End Get
                Set(value As PersonalFeeOrCreditAlgoritmType)
                    ' Follows the same rule as PersonalFee: recommendations are flagged only on a
                    ' real change once MyParams.Initialized is set.
                    If _PersonalFeeAlgoritm <> value Then
                        If MyParams.Initialized Then
                            NeedToUpdateRecomendations = True
                            LastPersonalFeeChanged = Now
                        End If
                    End If
                    _PersonalFeeAlgoritm = value
                End Set
            End Property
            Friend PersonalFeeDisableAtTariffChanged As Boolean
            Friend LastChangeTime As Date
            Friend ReLoginPAPhotspot As Boolean
            Friend OmegaTVplaylistURL As String


            Friend PersonalFeePlaneDisable As Boolean
            Friend PersonalFeeDisableTime As Date
            Private _StopedDate As Date
            Friend Property StopedDate As DateTime
                Set(value As DateTime)
                    _StopedDate = value
                End Set
                Get
                    Return _StopedDate
                End Get
            End Property
            Dim _StartDate As Date
            Friend Property StartDate As DateTime
                Set(value As DateTime)
                    _StartDate = value
                End Set
                Get
                    Return _StartDate
                End Get
            End Property
            Private _StopedDate2 As Date
            ''' <summary>
            ''' Start of the stop period that PayIfstoped measures from in both counting modes.
            ''' </summary>
            Friend Property StopedDate2 As DateTime
                Set(value As DateTime)
                    _StopedDate2 = value
                End Set
                Get
                    Return _StopedDate2
                End Get
            End Property
            Dim _StartedDate2 As Date
            Friend Property StartedDate2 As DateTime
                Set(value As DateTime)
                    _StartedDate2 = value
                End Set
                Get
                    Return _StartedDate2
                End Get
            End Property
            ''' <summary>
            ''' Stamped when Connected turns True after initialization. It is the start point for
            ''' the seconds written to the offline row.
            ''' </summary>
            Friend LastConnected As Date
            ''' <summary>
            ''' Stamped when Connected is set False after initialization.
            ''' </summary>
            Friend LastDisconnected As Date
            Friend UsePersonalSpeed As Boolean
            Friend UsePersonalGuarantieedSpeed As Boolean
            Friend PersonalGuarantieedSpeed As Single
            Friend PersonalGuarantieedType As Integer
            Friend FirstSMSConnect As Boolean
            Friend NeedToPayAndNoMoney As Boolean
            Friend StartMeAt1St As Boolean
            Friend StartMeAt1StDate As Date
            Friend WebAuthStarted As Date
            Friend UserWithoutDelayedFee As Boolean
            Friend UserWithoutAutoWebEnter As Boolean
            Friend RecomendedPay As Single
            Friend AdrCoords As String
            Friend SetCreditCashierGUID As Int64
            Friend EarlyActivatedServices As New List(Of Int64)
            Friend UserSideID As Int64
            Friend ReservStartsPerYear As New List(Of DateTime)
            Friend ZajzevUploaded As Boolean
            Friend _StopedByDates As Boolean
            ''' <summary>
            ''' Setting this queues a trigger entry for the user only on a change from True to False
            ''' after initialization. The new value is stored in every case, including when the
            ''' queueing fails.
            ''' </summary>
            Friend Property StopedByDates As Boolean
                Get
                    Return _StopedByDates
                End Get
                Set(value As Boolean)
                    Try
                        ' Parsed as (_StopedByDates = value) = False, so the body runs only when
                        ' the new value differs from the stored one.
                        If _StopedByDates = value = False Then
                            ' Any other change (False to True, or before initialization) reaches
                            ' Exit Try and stores the value without queueing.
                            If value = False And _StopedByDates = True And MyParams.Initialized Then
                                For i = MyParams.TriggerStack.Count - 1 To 0 Step -1
                                    Dim ji = MyParams.TriggerStack(i)
                                    If Not IsNothing(ji) Then
                                        If Not IsNothing(ji.Usr) Then
                                            ' An entry with GUID 123456789 already queued for the
                                            ' same ShortGUID ends the Try, so at most one such
                                            ' entry is added per user.
                                            If ji.Usr.Autorize.ShortGUID = Parent.Autorize.ShortGUID Then
                                                If ji.TriggerGUID = 123456789 Then Exit Try
                                            End If
                                        End If
                                    End If
                                Next
                            Else
                                Exit Try
                            End If

                            ' Created only after the scan found no matching entry. The entry
                            ' carries the owning User as Parent.
                            Dim it = New TriggerStackInfo(123456789, Parent, ScritStackObjectType.Other, 0, Nothing, Nothing)
                            If Not IsNothing(it) Then MyParams.TriggerStack.Add(it)

                        End If
                    Catch ex As Exception
                        ErrorToLog(ex, "", True, False, False)
                    End Try
                    _StopedByDates = value
                End Set
            End Property
            Friend RunStatusTriggerAfterCreate As Boolean
            Friend _PersonalFeeAutomaticChanged As Boolean
            ''' <summary>
            ''' Only a change to True snapshots the current fee, algorithm and planned-disable flag
            ''' into the prev fields. Setting True again keeps the first snapshot, and setting False
            ''' leaves the snapshot untouched.
            ''' </summary>
            Public Property PersonalFeeAutomaticChanged As Boolean
                Get
                    Return _PersonalFeeAutomaticChanged
                End Get
                Set(value As Boolean)
                    If _PersonalFeeAutomaticChanged <> value And value = True Then

                        prevPersonalFee = PersonalFee
                        prevPersonalFeeAlgoritm = PersonalFeeAlgoritm
                        prevPersonalFeePlaneDisable = PersonalFeePlaneDisable
                    End If
                    _PersonalFeeAutomaticChanged = value
                End Set
            End Property
            Private _MasterGUID As Int64
            Friend Property MasterGUID As Int64
                Get
                    Return _MasterGUID
                End Get
                Set(value As Int64)
                    _MasterGUID = value
                End Set
            End Property
            Friend ReadOnly Property IsMaster As Boolean
                Get
                    ' A strict threshold: 10000 gives False and 10001 gives True.
                    Return MasterGUID > 10000
                End Get
            End Property
            Friend ReadOnly Property IsCredit As Boolean
                Get
                    ' Credit means switched on with a balance at or below MyParams.BlockMoneySize.
                    ' For example, with BlockMoneySize = -50, Money = -50 gives True and Money =
                    ' -49 gives False.
                    If StatusON Then
                        Dim blockSize As Single = MyParams.BlockMoneySize
                        If Money <= blockSize Then Return True
                    End If
                    Return False
                End Get
            End Property
            ''' <summary>
            ''' Starts at Date.MaxValue, so until set it compares as later than any real date.
            ''' </summary>
            Friend _RemovedDate As Date = Date.MaxValue
            Friend AgentLastConnectionTime As Date
            Friend PrevMyCredit As Single
            Friend UserMikrotikTraffic As New List(Of TrafficAndTiks)
            Friend DelayedFeeLen As Integer
            Friend _TurboLen As Integer
            Friend _DelayedFeeGUID As Int64
            Friend DelayedTurboPay As Single
            Friend TurboGUID As Int64
            Friend PrevTraffic2 As Decimal
            Friend PrevTrafficOut2 As Decimal
            ''' <summary>
            ''' Sums incoming traffic over all of the user's IP_MAC entries. An empty list gives 0.
            ''' On an exception the error is logged and the partial sum reached so far is returned.
            ''' </summary>
            Friend ReadOnly Property Traffic As Decimal
                Get
                    Dim res As Decimal
                    Try
                        For Each ipm In Parent.Autorize.IP_MAC
                            res += ipm.Traffic
                        Next
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                    Return res
                End Get
            End Property
            ''' <summary>
            ''' Same summing as Traffic, using each entry's TrafficOut.
            ''' </summary>
            Friend ReadOnly Property TrafficOut As Decimal
                Get
                    Dim res As Decimal
                    Try
                        For Each ipm In Parent.Autorize.IP_MAC
                            res += ipm.TrafficOut
                        Next
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                    Return res
                End Get
            End Property
            Friend PayedAfterDelayedFee As Single
            Friend PrevConnectionEstablishedAt As Date
            Friend ConnectionEstablishedAt As Date
            Friend NoReturnMoneyWithCancelDelayedFee As Boolean
            Friend DelayedFeeAdminsReset As Boolean
            Friend LastProcessSubscriptionFee As DateTime
            Friend DelayedFeeClosedAt As Single
            Friend DelayedFeeAlreadyPayed As Boolean
            Friend FriendlyAccessPrevState As Boolean
            Friend FriendlyAccessLastStarted As DateTime
            Friend FriendlyAccessPrevPeriod As Integer
            Friend LastFriendlyAccess As Int64
            Friend FriendlyAccessStartLog As New List(Of DateTime)

            ''' <summary>
            ''' The tariff's friendly access is running: started within its period.
            ''' </summary>
            Friend ReadOnly Property IsFriendlyAccess As Boolean
                Get
                    ' A zero LastFriendlyAccess or a non-positive period means no friendly access,
                    ' whatever the start time.
                    If LastFriendlyAccess = 0 Or FriendlyAccessPrevPeriod <= 0 Then Return False
                    ' For example, with a 60-minute period, a start 59.5 minutes ago gives True,
                    ' and exactly 60 minutes gives False.
                    Return (Now - FriendlyAccessLastStarted).TotalMinutes < FriendlyAccessPrevPeriod
                End Get
            End Property

            ''' <summary>
            ''' The client is left out of the assistant chat (the console's client menu).
            ''' </summary>
            Friend UserWithoutAIchat As Boolean
            Friend NoWaitCash As Boolean
            Friend NoMessageAboutBlock As Boolean

            Friend _BlockedWithNoMoney As Boolean

            Friend LastFeeSize As Single
            Friend LastFeeSize2 As Single

            Friend SmotreshkaUserID_INT As Integer
            Dim _SmotreshkaUserID As String = ""
            Friend SmotreshkaLogin As String
            Friend SmotreshkaPass As String

            Friend OmegaTVUserID As Integer
            Friend OmegaTVStatusON As Boolean
            Friend OmegaTVactivationCode As String
            Friend OmegaTVlastRetrActivationCode As DateTime

            Friend IPTVPORTAL_UserID As Integer
            Friend IPTVPORTAL_UserLogin As String
            Friend IPTVPORTAL_UserPassword As String


            Friend TV24hUserID As Integer
            Friend TV24hStatusON As Boolean
            Friend TV24hLogin As String

            Friend TrinitY_UserID As Integer
            Friend Sweet_UserID As Integer
            Friend _Wink_UserName As String = ""

            Friend Wink_OTTcode As String

            Friend ProstoTV_UserID As Integer
            Friend ProstoTV_UserPassword As String
            Friend ProstoPlaylist As New List(Of ProstoPlaylistInfo)
            Friend ProstoUsers As New List(Of ProstoUserInfo)


            Friend MegogoTV_UserID As Integer
            Friend MegogoLogin As String
            Friend MegogoPassword As String

            Friend _PrevGroupGUID As Int64
            Friend _Group As GroupInfo
            Friend PrevMoney As Single
            Friend _PrevTarifGUID As Int64
            Dim _PrevTarif As TarifInfo

            Friend OfertaAccepted As Boolean
            Friend SecondStopAction As Boolean
            Friend SecondStopActionDate As DateTime

            Friend NowProcessPayments As Boolean
            Friend AdminsTarifChanged As Boolean
            Friend PayWithAdminsChangeTarif As Boolean
            Friend PayWithAdminsChangeTarif2 As Boolean
            Friend NoChangeMonthPay As Boolean
            Friend NoSendSMSAfterChangeBallance As Boolean
            Friend BlockedAfterPay As Boolean
            Friend BlockedAfterPay2 As Boolean
            Friend ThisIsStartDelayedFee As Boolean
            Friend LastPromisePayEnded As DateTime
            Friend LastFeeDateChanged As Boolean
            Friend _LastFeeProcessed As Date
            Friend PayAfterPromisedPayment As Single
            Friend NoChangeAddCashDate As Boolean
            Friend LastFeeWriteOff As DateTime
            Friend LastFeeWriteOff2 As DateTime
            Friend DelayedFeeBlockReason As DelayedFeeBlockReasonInfo
            Friend DenyWEBaccess As Boolean
            Friend PlannedMoney1 As Single
            Friend PlannedMoney2 As Single
            Friend PlannedPrevMoney2 As Single
            Friend FindedPlannedMoney1 As Boolean
            Friend FindedPlannedMoney2 As Boolean
            Friend FindedPlannedPrevMoney2 As Boolean
            Friend FindedPlannedSetFeeDate As Boolean
            Friend PlannedSetFeeDate As DateTime
            Friend PlannedSetFeeDateTariff As Int64

            Friend PlannedMinusOnPrevPay As Boolean
            Friend FindedChangeCerdit As Boolean
            Friend FindedPlannedBlockedWithNoMoney As Boolean
            Friend PlannedBlockedWithNoMoney As Boolean
            Friend BlockReason As BlockReasonInfo = BlockReasonInfo.NoBlock
            Friend NoUpdateInRemote As Boolean
            Friend LastBallanceChanged As DateTime
            Friend LastMoneyAccountChanger As Int64
            Friend MoneyAccountObj As MoneyAccountInfo
            Friend _MoneyAccount As Int64
            Friend AfterBlockMonthPaymentNeeded As Boolean
            Friend _Money As Single
            Friend NewLinkedtoTik As List(Of Int64)
            Friend LastReadActivity As DateTime
            Friend NowRecalcCash As Boolean
            Friend TurboAndPromisePay() As String
            Friend HotSpotIP As String
            Friend NoRemoveFromArchive As Boolean
            Friend NoChangeMoneyAction As Boolean

            Friend MoneyPrevSMSsend As Decimal
            Friend SpentMoney As Decimal
            Friend SpentMoneyByTrafficAtDay As Decimal
            Friend ChangeStateNoCreateAction As Boolean
            Private _StatusON As Boolean
            Friend StatusON2 As Boolean

            Friend PrevProcessedDate As DateTime
            Friend LastCashActionWrite As DateTime
            Friend ReservingParentGUID As Int64
            Friend NextReservationGUID As Int64
            Private _PersonalFeeDayOfMonth As Integer
            Friend PersonalFeeDayOfMonthChangeDate As DateTime

            '=========mikrotik users=======
            Friend MTstatusON As Integer
            Friend _TopRx As Int64
            Friend _TopTx As Int64
            Friend _BurstProz As Integer
            Friend _BurstTime As Integer

            Friend _SetBurstProz As Integer
            Friend _SetBurstTime As Integer
            Friend _SetRx As Int64
            Friend _SetTx As Int64
            Friend _Priority As Integer
            Friend ProcessSetRx As Int64
            Friend ProcessSetTx As Int64

            '========================

            Friend TimeBilling As New TimeBillingInfo(New Single() {}, New Single() {}, New Single() {}, New String() {}, New String() {}, New Boolean() {})
            Friend CurServices As New List(Of CurServiceInfo)
            Friend _MinusOnPrevPay As Boolean
            Friend PayDateChangedAfterMinus As Boolean
            Friend MinusOnTarifGUID As Int64

            Friend ArchivedDate As DateTime
            Friend ReservationStart As DateTime
            Friend ReservationNextState As Integer
            Friend ReservationChangeTime As DateTime


            Friend PrevDelayedFeeCost As Single
            Friend ChangeTariffInitiator As Int64
            Friend WAN_Interface As String
            Dim _Tarif As TarifInfo
            Friend OnlySMS As Boolean
            Friend NoReadDBmoneyOnStartup As Boolean
            Friend MovedOnBlockTarif As Boolean


            Friend NoPayWithSetTarif As Boolean
            Friend PrevChangeTarifDate As Date
            Friend ChangeTarifDate As Date
            Friend LastCheckReturnFromBlockTariff As Date

            Friend LocalTriggersStack As List(Of TriggerStackInfo)
            Friend LocalScriptsStack As List(Of TriggerStackInfo)
            Friend IPandPool As New List(Of IPandPoolInfo)
            Friend PersonalCreditChangedDate As Date
            Friend _PersonalCredit As Single
            Private _PersonalCreditAlgoritm As PersonalFeeOrCreditAlgoritmType
            Dim _PersonalCreditPlaneDisable As Boolean
            Dim _PersonalCreditDisableTime As Date
            Friend PersonalCreditDisableAtTariffChanged As Boolean
            Friend UseTimeBilling As Boolean
            Friend LastPortPayDate As Date
            Friend _FeeDate As Date
            Private _FeeTime As Date
            Friend PaysCountInCurTariff As Integer
            Friend PaysCountInCurTariff2 As Integer

            Friend TIUser As Boolean
            Friend NeedToReSetLimits As Boolean
            Friend TurboStartIn As Date
            Friend PrevTurboState As Boolean
            Friend TIStatusON As Boolean
            Friend LastDelayedFeeTime As Date
            Friend _DelayedPayStartIn As Date
            Friend DelayedPayPrevStart As Date
            Friend RealDelayedPayPrevStart As Date
            Friend _DelayedPayPrevSize As Single
            Friend DelayedPayPrevSize2 As Single
            Friend DelayedPayPrevSizeDays As Integer
            Friend PayMoneysAfterDelayedFee As Decimal
            Friend PayDaysAfterDelayedFee As Single
            Private _LanFromBallance As String
            Friend PrevLanFromBallance As String
            Friend CurrTarifActivated As Date
            Private _NextTarif As Int64
            Private _NextTarifChangeDate As Date
            Friend NextTariffAtPayTime As Boolean
            Friend LastCashAdd As Date
            Friend LastPayInCurMonth As Date
            Friend DaysInLastMonthWithNegativeBallance As Integer
            Friend DaysInLastMonthWithNetActivity As New List(Of DateTime)
            ''' <summary>
            ''' PayIfstoped reads this list from its end and expects dates in ascending order.
            ''' </summary>
            Friend DaysInLastMonthWithNegativeBallance2 As New List(Of DateTime)
            Friend DaysInLastMonthWithPositiveBallance2 As New List(Of DateTime)
            Friend DaysInLastMonthWithCurTariff As New List(Of DateTime)
            Friend CurrMonthOnNegativeBallance As Date
            Friend DaysInLastMonthWithReservation As Integer
            Friend CurrMonthOnReservation As Date
            Friend PaysInCurMonth As Decimal
            Friend PaysInPrevMonth As Decimal
            Dim _TelegramUserID As Int64
            Dim _TelegramGoodUser As Boolean
            Dim _SendToTelegram As Boolean

            Private FixedMAC_ As Boolean

            Friend DropStaticMAC As Boolean
            Friend DropDynamicMAC As Boolean
            Friend DropDynamicARP As Boolean
            Friend DropStaticARP As Boolean

            Friend _SMSFirstSend_ByDays As Boolean
            Friend SMSSecondSend_ByDays As Boolean
            Friend SMSFirstSend_ByMoney As Boolean
            Friend SMSSecondSend_ByMoney As Boolean
            Friend LastSMSSendAction As Date
            Friend LastSMSWillBeSended As Date
            Friend NoSendSMMore As Boolean
            Friend AutoPromisePay As Boolean
            Friend CreationDate As Date
            ''' <summary>
            ''' Back-reference to the owning User. Connected, StopedByDates, Traffic, TrafficOut and
            ''' the service summaries dereference it, so it must be set before they are used.
            ''' </summary>
            Friend Parent As User
            Friend NoAddUsrToTarifArray As Boolean
            ''' <summary>
            ''' Cleared whenever Connected is set to False.
            ''' </summary>
            Friend ConnectedAfterStart As Boolean

            ''' <summary>
            ''' Builds a comma-separated list of names: current services first, then the
            ''' reservation, promised payment and turbo when each is active. Any lookup that finds
            ''' nothing is skipped.
            ''' </summary>
            Friend Function GetEnabledServices() As String
                Dim sb As New StringBuilder
                Try
                    For i = 0 To CurServices.Count - 1
                        Dim srv = CurServices(i).DstService
                        If Not IsNothing(srv) Then sb.Append(srv.Name & ", ")
                    Next
                    ' Each extra name is looked up by the stored GUID only after the matching Is
                    ' check passes, so a stale GUID is ignored while that state is inactive.
                    If IsReserving(Parent, 0) Then
                        Dim rsv = FindIndexCore.FindReservationFromGUID(ReservingParentGUID)
                        If Not IsNothing(rsv) Then sb.Append(rsv.Name & ", ")
                    End If
                    If IsPromisedPay(Parent, 0, False, False) Then
                        Dim df = FindIndexCore.FindDelayedPayFromGUID(DelayedFeeGUID)
                        If Not IsNothing(df) Then sb.Append(df.Name & ", ")
                    End If
                    If IsTurbo(Parent, 0) Then
                        Dim tb = FindIndexCore.FindTurboFromGUID(TurboGUID)
                        If Not IsNothing(tb) Then sb.Append(tb.Name & ", ")
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
                ' Trailing whitespace is trimmed before the comma, so "A, B, " becomes "A, B".
                ' With nothing active the result is an empty string. After an exception, the names
                ' collected so far are returned.
                Return sb.ToString.TrimEnd().TrimEnd(","c)
            End Function

            ''' <summary>
            ''' Lists only the current services, each as "Name - dd.MM.yyyy HH:mm" of its
            ''' LastFeeDate, separated by commas. It uses the same trailing trim and partial result
            ''' on error as GetEnabledServices.
            ''' </summary>
            Friend Function GetEnabledServicesWithPay() As String
                Dim sb As New StringBuilder
                Try
                    For i = 0 To CurServices.Count - 1
                        Dim srv = CurServices(i).DstService
                        If Not IsNothing(srv) Then sb.Append(srv.Name & " - " & CurServices(i).LastFeeDate.ToString("dd.MM.yyyy HH:mm") & ", ")
                    Next
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
                Return sb.ToString.TrimEnd().TrimEnd(","c)
            End Function

            ''' <summary>
            ''' True as soon as any current service with a destination has type SMSservice. The scan
            ''' runs from the end and returns at the first match. On an error it logs and returns
            ''' False.
            ''' </summary>
            Friend ReadOnly Property UseSMS As Boolean
                Get
                    Try
                        For i = CurServices.Count - 1 To 0 Step -1
                            Dim srv = CurServices(i).DstService
                            If Not IsNothing(srv) Then
                                If srv.ServiceType = CustomServiceInfo.ServiceTypeInfo.SMSservice Then Return True
                            End If
                        Next
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                    Return False
                End Get
            End Property
        End Class
    End Class
End Namespace
