Namespace ZentaLia
Partial Class User
    Implements ICloneable
    Partial Friend Class BillingInfo
        Implements ICloneable
        Friend CheckUnblockAfterChangeBalance As Boolean

        Friend PrevOut As Integer
        Friend ScheduledPaying As List(Of ScheduledPayingInfo)
        Friend tmp_SmotreshkaFindedServices As List(Of Long)
        Friend AfterUnblockActions As Boolean
        Friend UnblockProcessed As Boolean
        Friend RecheckAfterTurbo As Boolean
        Friend LastUpdateRecomendation As Date
        Private _NeedToUpdateRecomendations As Boolean ' планируетеся обновление
        Friend Property NeedToUpdateRecomendations As Boolean
            Get
                Return _NeedToUpdateRecomendations
            End Get
            Set(value As Boolean)
                _NeedToUpdateRecomendations = value
            End Set
        End Property
        Private _NeedToUpdateSpeedLimits As Boolean ' планируетеся обновление
        Friend Property NeedToUpdateSpeedLimits As Boolean
            Get
                Return _NeedToUpdateSpeedLimits
            End Get
            Set(value As Boolean)
                _NeedToUpdateSpeedLimits = value
            End Set
        End Property
        Friend LastReceiptURL As String
        Friend Property LastActiveTime2 As Date
        Friend LastSpeedChanged As Date
        Friend Connected_ As Boolean
        Friend PrevGetTurboAndPromisePay() As String
        Friend NoBalanceThisUser As Boolean

        Friend PaymentMinutes As Integer

        Friend ServicesWithPersonalFee As List(Of ServicesPersonalFee)
        Friend prevPersonalFeePlaneDisable As Boolean
        Friend prevPersonalFee As Single
        Friend prevPersonalFeeAlgoritm As PersonalFeeOrCreditAlgoritmType
        Friend PersonalFeeWithServices As Boolean
        Friend LastPersonalFeeChanged As Date
        Private _PersonalFee As Single
        ''' <summary>
        ''' Абон. плата
        ''' </summary>
        Friend Property PersonalFee As Single
            Get
                Return _PersonalFee
            End Get
            Set(value As Single)
                ' The change is flagged only when the value differs and the core is initialized.
                ' Values assigned before that leave NeedToUpdateRecomendations and
                ' LastPersonalFeeChanged as they were.
                If _PersonalFee <> value Then
                    If Core_Base.MyParams.Initialized Then
                        NeedToUpdateRecomendations = True
                        LastPersonalFeeChanged = Now()
                    End If
                End If
                _PersonalFee = value
            End Set
        End Property
        Private _PersonalFeeAlgoritm As PersonalFeeOrCreditAlgoritmType
        ''' <summary>
        ''' Способ вычисления стомисти доп платы
        ''' </summary>
        ''' <value>0 - как в тарифе. 1 - фикс в месяц, 2 - фикс в день</value>
        Friend Property PersonalFeeAlgoritm As PersonalFeeOrCreditAlgoritmType
            Get
                Return _PersonalFeeAlgoritm
            End Get
            Set(value As PersonalFeeOrCreditAlgoritmType)
                Try
                    If _PersonalFeeAlgoritm <> value Then
                        If Core_Base.MyParams.Initialized Then
                            ' Switching to AsInTariff removes the personal-fee mark from
                            ' tariff-initiated scheduled payments. Payments from other
                            ' initializers keep it, and null entries are skipped.
                            If value = PersonalFeeOrCreditAlgoritmType.AsInTariff Then
                                For index As Integer = ScheduledPaying.Count - 1 To 0 Step -1
                                    Dim DSTIfo = ScheduledPaying(index)
                                    If Not IsNothing(DSTIfo) Then
                                        If DSTIfo.SystemPayInitializer = ScheduledPayingServiceInitializer.Tariff Then
                                            DSTIfo.ThisIsPersonalFee = False
                                        End If
                                    End If
                                Next

                            End If
                            NeedToUpdateRecomendations = True
                            LastPersonalFeeChanged = Now()
                        End If
                    End If
                Catch ex As Exception
                    Core_Base.ErrorToLog(ex)
                End Try
                ' This is assigned outside the Try, so the new algorithm is stored even if the
                ' cleanup above fails.
                _PersonalFeeAlgoritm = value
            End Set
        End Property
        ''' <summary>
        ''' При изменении тарифа отменять пересчет абон платы при следующем платеже
        ''' </summary>
        Friend PersonalFeeDisableAtTariffChanged As Boolean
        Friend LastChangeTime As Date
        Friend ReLoginPAPhotspot As Boolean
        Friend OmegaTVplaylistURL As String
        Friend PersonalFeePlaneDisable As Boolean
        Friend PersonalFeeDisableTime As Date
        Private _StopedDate As Date
        Friend Property StopedDate As Date
            Get
                Return _StopedDate
            End Get
            Set(value As Date)
                _StopedDate = value
            End Set
        End Property
        Private _StartDate As Date
        Friend Property StartDate As Date
            Get
                Return _StartDate
            End Get
            Set(value As Date)
                _StartDate = value
            End Set
        End Property
        Private _StopedDate2 As Date
        Friend Property StopedDate2 As Date
            Get
                Return _StopedDate2
            End Get
            Set(value As Date)
                _StopedDate2 = value
            End Set
        End Property
        Private _StartedDate2 As Date
        Friend Property StartedDate2 As Date
            Get
                Return _StartedDate2
            End Get
            Set(value As Date)
                _StartedDate2 = value
            End Set
        End Property
        Friend NoTickets As Boolean

        Friend LastConnected As Date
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

        Friend SetCreditCashierGUID As Long
        Friend EarlyActivatedServices As List(Of Long)
        Friend UserSideID As Long
        Friend ReservStartsPerYear As List(Of Date)
        Friend ZajzevUploaded As Boolean
        ''' <summary>
        ''' Writing this field directly skips the unblock check that the property queues.
        ''' </summary>
        Friend _StopedByDates As Boolean ' пользователь заблокирован временем. При изменении необходимо сгенерировать ActionOnBlock/unblock
        ''' <summary>
        ''' Пользователь заблокирован временем. При изменении необходимо сгенерировать ActionOnBlock/unblock
        ''' </summary>
        Friend Property StopedByDates As Boolean
            Get
                Return _StopedByDates
            End Get
            Set(value As Boolean)
                Try
                    If _StopedByDates <> value Then
                        ' Only the true-to-false transition queues an unblock check for the owning
                        ' user. Blocking by dates queues nothing here.
                        If Not value = True And _StopedByDates = True Then
                            If Core_Base.MyParams.Initialized Then Core_Base.AddCheckUnblock(Parent)
                        End If
                    End If
                Catch ex As Exception
                    Core_Base.ErrorToLog(ex, , True)
                End Try
                ' The value is stored even if queuing fails; the failure only goes to the log.
                _StopedByDates = value
            End Set
        End Property
        Friend RunStatusTriggerAfterCreate As Boolean
        ''' <summary>
        ''' Writing this field directly skips the copy of the previous fee and algorithm.
        ''' </summary>
        Friend _PersonalFeeAutomaticChanged As Boolean
        Public Property PersonalFeeAutomaticChanged As Boolean
            Get
                Return _PersonalFeeAutomaticChanged
            End Get
            Set(value As Boolean)
                ' Only the false-to-true transition copies the current fee and algorithm into
                ' prevPersonalFee and prevPersonalFeeAlgoritm. Later True assignments keep the
                ' first copy until the flag is cleared.
                If _PersonalFeeAutomaticChanged <> value And value = True Then
                    prevPersonalFee = PersonalFee
                    prevPersonalFeeAlgoritm = PersonalFeeAlgoritm
                    PersonalFeePlaneDisable = PersonalFeePlaneDisable
                End If
                _PersonalFeeAutomaticChanged = value
            End Set
        End Property

#Region "CRM"
        Private _MasterGUID As Long 'Группы затычки для CRM
        ''' <summary>
        ''' ID мастер абона. Имеет смысл если главный абон>10000. Мастер абон. Группы для защуки абонов или агентов
        ''' </summary>
        Friend Property MasterGUID As Long
            Get
                Return _MasterGUID
            End Get
            Set(value As Long)
                _MasterGUID = value
            End Set
        End Property
        Friend ReadOnly Property IsMaster As Boolean
            Get
                ' Example: 10000 is not a master, 10001 is.
                Return MasterGUID > 10000
            End Get
        End Property
        Friend ReadOnly Property IsCredit As Boolean
            Get
                ' A user whose status is off is never in credit. Money equal to BlockMoneySize
                ' already counts: with BlockMoneySize 0 and Money 0 the result is True.
                If StatusON Then
                    Dim CMB = Core_Base.MyParams.BlockMoneySize
                    If Money <= CMB Then
                        Return True
                    End If
                End If
                Return False
            End Get
        End Property
#End Region

        Friend _RemovedDate As Date
        Friend AgentLastConnectionTime As Date 'Время обработки мной агентов
        Friend PrevMyCredit As Single
        ''' <summary>
        ''' Трафик суммарный
        ''' </summary>
        Friend ReadOnly Property Traffic As Decimal
            Get
                ' This sums all IP_MAC entries of the owning user. If enumeration throws, the
                ' error is logged and the partial sum collected so far is returned.
                Dim UT As Decimal = 0
                Try
                    For Each DST As IP_MAC_Info In Parent.Autorize.IP_MAC
                        UT += DST.Traffic
                    Next
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
                Return UT
            End Get
        End Property
        ''' <summary>
        ''' Трафик суммарный исходящий
        ''' </summary>
        Friend ReadOnly Property TrafficOut As Decimal
            Get
                ' Same rule as Traffic, applied to outgoing traffic.
                Dim UT As Decimal = 0
                Try
                    For Each DST As IP_MAC_Info In Parent.Autorize.IP_MAC
                        UT += DST.TrafficOut
                    Next
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
                Return UT
            End Get
        End Property
        Friend UserMikrotikTraffic As List(Of TrafficAndTiks)
        Friend DelayedFeeLen As Single
        Friend _TurboLen As Integer
        Friend _DelayedFeeGUID As Long
        ''' <summary>
        ''' Whether a stopped subscriber must still pay under the tariff's PayIfStoped rule. This
        ''' returns False when the tariff has no such rule or on any error.
        ''' </summary>
        Friend Function PayIfstoped(Optional DstDate As Date = Nothing) As Boolean
            Try
                ' Date's Nothing is Date.MinValue, so passing that value explicitly also means
                ' now.
                If DstDate = Nothing Then DstDate = Now()
                If Tarif.PayIfStoped Then
                    Dim DayThrow As Single
                    If Tarif.PayIfStopedType = TarifInfo.DaysToFullPayType.ByOrder Then
                        ' ByOrder counts the whole stop length from StopedDate2, and a threshold
                        ' of 0 always pays. Example: stopped 30.5 days ago with a threshold of 30
                        ' gives True.
                        DayThrow = (DstDate - StopedDate2).TotalDays
                        Return DayThrow >= Tarif.PayIfstopedDays Or Tarif.PayIfstopedDays = 0
                    Else
                        Dim StayDay As Integer = 0
                        ' This counts negative-balance dates from the end of the list while they
                        ' are within 365 days of DstDate. It stops at the first older date, so the
                        ' list must be in ascending order for the count to be right.
                        For index As Integer = DaysInLastMonthWithNegativeBallance2.Count - 1 To 0 Step -1
                            If (DstDate - DaysInLastMonthWithNegativeBallance2(index)).TotalDays <= 365 Then
                                StayDay += 1
                            Else
                                Exit For
                            End If
                        Next
                        ' A count at MAX_STAT_DAYS or one below means the list may be full, so the
                        ' stop length from StopedDate2 is used instead. Assigning the Double to
                        ' Integer rounds to nearest with ties to even: 10.5 days gives 10 and 11.5
                        ' gives 12.
                        If StayDay = MAX_STAT_DAYS Or StayDay = MAX_STAT_DAYS - 1 Then
                            StayDay = (DstDate - StopedDate2).TotalDays
                        End If
                        Return StayDay >= Tarif.PayIfstopedDays
                    End If
                Else
                    Return False
                End If
            Catch ex As Exception
                Core_Base.ErrorToLog(ex)
            End Try
            Return False
        End Function

        ''' <summary>
        ''' Router, logging and trigger side effects run only when the value actually changes; the
        ''' reset block after them runs on every assignment.
        ''' </summary>
        Friend Property Connected As Boolean
            Get
                Return Connected_
            End Get
            Set(value As Boolean)
                Try
                    If Connected_ <> value Then
                        ' A disconnect clears ConnectedAfterStart even when the core is not
                        ' initialized.
                        If Not value Then ConnectedAfterStart = False
                        ' Before initialization no router actions, money report, log row or
                        ' trigger are produced, so such assignments only change the flag and the
                        ' reset fields below.
                        If Core_Base.MyParams.Initialized Then
                            ' Routers are walked from the end. Only those this user is linked to
                            ' (LinkedToTik3) are touched.
                            For index As Integer = Core_Base.MyParams.MTikObjects.Count - 1 To 0 Step -1
                                Dim MTik As MikroTikObjects = Core_Base.MyParams.MTikObjects(index)
                                Dim Conn As Settings.Connection = MTik.MyConnection
                                If Not IsNothing(Conn) Then
                                    If Parent.Billing.LinkedToTik3(Conn, False) Then
                                        If Conn.SimpleQueuesWithOnlyConnectedUsers Then
                                            ' And binds tighter than Or here. Dial-in users always
                                            ' qualify; others qualify only when the connection
                                            ' uses NetFlow and GetTrafficAndSpeedFrom equals 2.
                                            If Parent.Autorize.DialIn Or Conn.UseNetFlow And Conn.GetTrafficAndSpeedFrom = 2 Then
                                                For index2 As Integer = Parent.Autorize.IP_MAC.Count - 1 To 0 Step -1
                                                    Dim DST As Settings.IP_MAC_Info = Parent.Autorize.IP_MAC(index2)
                                                    ' The rule ID depends only on the connection GUID,
                                                    ' so every IP_MAC entry of this user sees the same
                                                    ' value.
                                                    Dim SpdLimID As String = Parent.ActiveState.GetSPDLimID(Conn.GUID)
                                                    ' A Change action is queued per IP_MAC entry only
                                                    ' when the rule state disagrees with the new state:
                                                    ' connecting without a rule, or disconnecting while
                                                    ' one exists. Repeated calls in the same state queue
                                                    ' nothing.
                                                    If value Then
                                                        If SpdLimID.Length = 0 Then
                                                            Dim DA As New Core_Base.DelayedAction2(Nothing, DST, Core_Base.DelayedAction2.DelayedActionID.SpdLimID, Nothing, Core_Base.DelayedAction2.ActionType.Change, False, "")
                                                            Core_Base.AddToActionStack(DA, MTik)
                                                        End If
                                                    ElseIf SpdLimID.Length > 0 Then
                                                        Dim DA As New Core_Base.DelayedAction2(Nothing, DST, Core_Base.DelayedAction2.DelayedActionID.SpdLimID, Nothing, Core_Base.DelayedAction2.ActionType.Change, False, "")
                                                        Core_Base.AddToActionStack(DA, MTik)
                                                    End If
                                                Next
                                            End If
                                        End If
                                        ' This applies to every linked router, regardless of the
                                        ' queue mode checked above.
                                        If value Then
                                            Parent.ActiveState.CheckReadMAC(MTik, False)
                                        Else
                                            ' On disconnect, balance-based address lists are
                                            ' re-added only when the tariff has a name, groups on
                                            ' balance, and the group's list is not
                                            ' InfineteAdrList.
                                            If Parent.Billing.Tarif.Name.Length > 0 Then
                                                If Parent.Billing.Tarif.GroupOnBallance And Not Parent.Billing.Group.InfineteAdrList Then
                                                    Parent.Billing.AddLanFromBallance(Conn.GUID, "")
                                                    Parent.Billing.AddPrevLanFromBallance(Conn.GUID, "")
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                            Core_Base.SendMoneyOfDay(Parent)
                            If Core_Base.MyParams.SaveChangeOnOfflineStatus Then
                                Dim OnlineSeconds As Integer = 0
                                ' Dial-in users get no row on disconnect. Everyone else gets a row
                                ' for both connect and disconnect.
                                If Not (Parent.Autorize.DialIn AndAlso Not value) Then
                                    If Not value Then
                                        ' LastConnected is read here, before the code below
                                        ' overwrites it. A connect row logs 0 seconds. A
                                        ' disconnect also logs 0 when LastConnected falls in year
                                        ' 2000. Example: connected at 10:00:00 and disconnected at
                                        ' 10:15:30 gives 930.
                                        If LastConnected.Year <> 2000 Then OnlineSeconds = CInt((Now() - LastConnected).TotalSeconds)
                                    End If
                                    ' Only the login is escaped; the GUID, the timestamp and the
                                    ' numbers are produced by the code itself.
                                    Core_Base.AddToSQLStack("INSERT INTO `onoffline` VALUES ('" & CStr(Parent.Autorize.ShortGUID) & "','" & Now().ToString("yyyy-MM-dd HH:mm:ss") & "', '" & CStr(If(value, 1, 0)) & "','" & Core_Base.EscapeString(Parent.Autorize.Login) & "', " & CStr(OnlineSeconds) & ");", False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
                                End If
                            End If
                        End If
                        ' Connect and disconnect triggers fire only on a real change and only
                        ' after initialization.
                        If Core_Base.MyParams.Initialized Then
                            Dim TriggerType As Core_Base.TriggerTypeInfo = If(value, Core_Base.TriggerTypeInfo.UserConnected, Core_Base.TriggerTypeInfo.UserDisconnected)
                            Core_Base.StartTrigger(Parent, TriggerType, "", False)
                        End If
                    End If
                    ' This block runs even when the value did not change. Each False zeroes
                    ' current Rx/Tx and clears the last activity router. Each True moves
                    ' LastConnected forward when initialized, so the next disconnect counts
                    ' seconds from the latest True.
                    If Not value Then
                        Parent.ActiveState.CurRx = 0
                        Parent.ActiveState.CurTx = 0
                        If Core_Base.MyParams.Initialized Then
                            Try
                                If Not IsNothing(Parent) Then LastDisconnected = Now()
                            Catch ex As Exception
                            End Try
                        End If
                        Parent.ActiveState.RemoveLastActivityTik(-1)
                    Else
                        If Core_Base.MyParams.Initialized Then
                            Try
                                If Not IsNothing(Parent) Then LastConnected = Now()
                            Catch ex As Exception
                            End Try
                        End If
                    End If
                    ' Connected_ is stored last and inside the Try. If any step above throws, the
                    ' old value stays and the next assignment repeats the side effects.
                    Connected_ = value
                Catch ex As Exception
                    Core_Base.ErrorToLog(ex)
                End Try
            End Set
        End Property

        Friend DelayedTurboPay As Single
        Friend TurboGUID As Long
        Friend PrevTraffic2, PrevTrafficOut2 As Decimal ' Предыдущий трафик во время списания - для отладки
        Friend PayedAfterDelayedFee As Single ' Сколько заплатил клиент после начала ДА
        Friend PrevConnectionEstablishedAt, ConnectionEstablishedAt As Date ' Время последнего подключения. Используется для проверки изменения трафика и обновления IP_Mac ноисх/вход
        Friend NoReturnMoneyWithCancelDelayedFee As Boolean
        Friend DelayedFeeAdminsReset As Boolean

        Friend LastProcessSubscriptionFee As Date ' Дата последнего платежа
        Friend DelayedFeeClosedAt As Single
        Friend DelayedFeeAlreadyPayed As Boolean
        Friend FriendlyAccessPrevState As Boolean
        Friend FriendlyAccessLastStarted As Date

        Friend FriendlyAccessPrevPeriod As Int32

        Friend LastFriendlyAccess As Long ' Для хранения GUID посл тарифа при дружеском доступе

        Friend FriendlyAccessStartLog As List(Of Date)
#Region "ScriptingServices"
        Friend NoWaitCash As Boolean      'Нет возможности обещать аванс в виду отстутствия денег
        ''' <summary>
        ''' Сообщать или нет о обешании аванса и блокировке
        ''' </summary>
        Friend NoMessageAboutBlock As Boolean
        Friend _BlockedWithNoMoney As Boolean
#End Region

        Friend LastFeeSize As Single
        Friend LastFeeSize2 As Single
        Friend SmotreshkaUserID_INT As Integer
        Private _SmotreshkaUserID As String
        Friend SmotreshkaLogin As String
        Friend SmotreshkaPass As String
        Friend OmegaTVUserID As Integer
        Friend OmegaTVStatusON As Boolean
        Friend OmegaTVactivationCode As String
        Friend OmegaTVlastRetrActivationCode As Date
        Private _IPTVPORTAL_UserID As Integer
        Friend IPTVPORTAL_UserLogin As String
        Friend IPTVPORTAL_UserPassword As String
        Friend TV24hUserID As Integer
        Friend TV24hStatusON As Boolean
        Friend TV24hLogin As String
        Friend TrinitY_UserID As Integer
        Friend Sweet_UserID As Integer
        Friend _Wink_UserName As String
        Friend Wink_OTTcode As String
        Friend ProstoTV_UserID As Integer
        Friend ProstoTV_UserPassword As String
        Friend ProstoPlaylist As List(Of ProstoPlaylistInfo)
        Friend ProstoUsers As List(Of ProstoUserInfo)
        Friend MegogoTV_UserID As Integer
        Friend MegogoLogin As String
        Friend MegogoPassword As String
        Friend _PrevGroupGUID As Long
        Friend _Group As Settings.GroupInfo
        Friend PrevMoney As Single
        Friend _PrevTarifGUID As Long
        Private _PrevTarif As Settings.TarifInfo
        Friend OfertaAccepted As Boolean
        Friend SecondStopAction As Boolean
        Friend SecondStopActionDate As Date
        Friend NowProcessPayments As Boolean
        Friend AdminsTarifChanged As Boolean
        Friend PayWithAdminsChangeTarif As Boolean
        Friend PayWithAdminsChangeTarif2 As Boolean
        Friend NoChangeMonthPay As Boolean
        Friend NoSendSMSAfterChangeBallance As Boolean
        Friend BlockedAfterPay As Boolean
        Friend BlockedAfterPay2 As Boolean
        Friend ThisIsStartDelayedFee As Boolean
        Friend LastPromisePayEnded As Date
        Friend LastFeeDateChanged As Boolean
        Friend LocalPayForceDate As Date
        Friend _LastFeeProcessed As Date
        Friend PayAfterPromisedPayment As Single
        Friend NoChangeAddCashDate As Boolean
        Friend LastFeeWriteOff As Date
        Friend LastFeeWriteOff2 As Date
        Friend DelayedFeeBlockReason As Core_Base.DelayedFeeBlockReasonInfo
        Friend DenyWEBaccess As Boolean
        Friend PlannedMoney1 As Single
        Friend PlannedMoney2 As Single
        Friend PlannedPrevMoney2 As Single
        Friend FindedPlannedMoney1 As Boolean
        Friend FindedPlannedMoney2 As Boolean
        Friend FindedPlannedPrevMoney2 As Boolean
        Friend FindedPlannedSetFeeDate As Boolean
        Friend PlannedSetFeeDate As Date
        Friend PlannedSetFeeDateTariff As Long
        Friend PlannedMinusOnPrevPay As Boolean
        Friend PlannedLastMoneyDate As Date
        Friend FindedChangeCerdit As Boolean
        Friend FindedPlannedBlockedWithNoMoney As Boolean
        Friend PlannedBlockedWithNoMoney As Boolean
        Friend BlockReason As Core_Base.BlockReasonInfo
        Friend NoUpdateInRemote As Boolean
        Friend LastBallanceChanged As Date
        Friend ReadOnly UnblockLock As Object
        Friend WaitingCheckUnblock As Boolean
        Private ReadOnly MoneyLock As Object
        Friend UserWEBlanguage As UserWEBlanguageInfo
        Friend Locked As Boolean
        Friend NewLinkedtoTik As List(Of Long)
        Friend LastReadActivity As Date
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
        Friend PrevProcessedDate As Date
        Friend LastCashActionWrite As Date
        Friend ReservingParentGUID As Long
        Friend NextReservationGUID As Long
        Private _PersonalFeeDayOfMonth As Integer
        Friend PersonalFeeDayOfMonthChangeDate As Date
        Friend MTstatusON As Integer
        Friend _TopRx As Long
        Friend _TopTx As Long
        Friend _BurstProz As Integer
        Friend _BurstTime As Integer
        Friend _SetBurstProz As Integer
        Friend _SetBurstTime As Integer
        Friend _SetRx As Long
        Friend _SetTx As Long
        Friend _Priority As Integer
        Friend ProcessSetRx As Long
        Friend ProcessSetTx As Long
        Friend TimeBilling As User.TimeBillingInfo

#Region "Current State"
        Friend CurServices As List(Of CurServiceInfo)
        Friend PrevDalayedFeeOnBlockedState As Boolean
#Region "Trigger"
#End Region
#End Region

        Friend PayDateChangedAfterMinus As Boolean
        Friend MinusOnTarifGUID As Long ' После снятия отрицательного баланса с абона - сохранить тариф
        Friend ArchivedDate As Date
#Region "Reserving"
        Friend ReservationStart As Date
        Friend ReservationNextState As Integer

        Friend ReservationChangeTime As Date
#End Region
        Friend PrevDelayedFeeCost As Single
        Friend ChangeTariffInitiator As Long '  0 - агент; 1 - крон; 2 - админ ; 3 - тех поддержка; 4 - Списание ДА; 5 - При старте

        Private _WAN_Interface As String
        Private _Tarif As Settings.TarifInfo
        Friend OnlySMS As Boolean
        Friend NoReadDBmoneyOnStartup As Boolean
        Friend MovedOnBlockTarif As Boolean
        Friend NoPayWithSetTarif As Boolean
        Friend PrevChangeTarifDate As Date
        Friend ChangeTarifDate As Date
        Friend LastCheckReturnFromBlockTariff As Date
        Friend LocalTriggersStack As List(Of Settings.TriggerStackInfo)
        Friend LocalScriptsStack As List(Of Settings.TriggerStackInfo)
        Friend IPandPool As List(Of IPandPoolInfo)
        Friend PersonalCreditChangedDate As Date
        Friend _PersonalCredit As Decimal
        Private _PersonalCreditAlgoritm As PersonalFeeOrCreditAlgoritmType
        Private _PersonalCreditPlaneDisable As Boolean
        Private _PersonalCreditDisableTime As Date
        Friend PersonalCreditDisableAtTariffChanged As Boolean
        Friend UseTimeBilling As Boolean
        Friend LastPortPayDate As Date
        Friend _FeeDate As Date
        Private _FeeTime As Date
        Friend PaysCountInCurTariff As Integer
        Friend PaysCountInCurTariff2 As Integer

#Region "SaveInfoPack"
        Friend TIUser As Boolean
        Friend NeedToReSetLimits As Boolean
#End Region

#Region "TurboInfo"
        Private _TurboStartIn As Date
        Friend PrevTurboState As Boolean
        Friend TIStatusON As Boolean
#End Region

#Region "DelayedFee"
        Friend LastDelayedFeeTime As Date
        Friend _DelayedPayStartIn As Date
        Friend DelayedPayPrevStart As Date
        Friend RealDelayedPayPrevStart As Date
        Friend _DelayedPayPrevSize As Single
        Friend DelayedPayPrevSize2 As Single
        Friend DelayedPayPrevSizeDays As Integer
        Friend PayMoneysAfterDelayedFee As Decimal
        Friend PayDaysAfterDelayedFee As Single
#End Region

        Friend _PrevLanFromBallance As List(Of LansAndTiks)
        Friend CurrTarifActivated As Date
        Private _NextTarif As Long
        Private _NextTarifChangeDate As Date
        Friend NextTariffAtPayTime As Boolean
        Private _LastCashAdd As Date
        Private _LastCashChange As Date
        Friend LastPayInCurMonth As Date
        Friend DaysInLastMonthWithNegativeBallance As Integer
        Friend DaysInLastMonthWithNetActivity As List(Of Date)
        Friend DaysInLastMonthWithNegativeBallance2 As List(Of Date)
        Friend DaysInLastMonthWithPositiveBallance2 As List(Of Date)
        Friend DaysInLastMonthWithCurTariff As List(Of Date)
        Friend CurrMonthOnNegativeBallance As Date
        Friend DaysInLastMonthWithReservation As Integer
        Friend CurrMonthOnReservation As Date
        Friend PaysInCurMonth As Decimal
        Friend PaysInPrevMonth As Decimal
        Private _TelegramUserID As Long
        Private _TelegramGoodUser As Boolean
        Private _SendToTelegram As Boolean

#Region " МАС ограничения и обнаружения"
        Private FixedMAC_ As Boolean
        Friend DropStaticMAC As Boolean
        Friend DropDynamicMAC As Boolean
        Friend DropDynamicARP As Boolean
        Friend DropStaticARP As Boolean

        Friend _SMSFirstSend_ByDays As Boolean ' СМС о том, что деньги заканчиваются
        Private _SMSSecondSend_ByDays As Boolean ' СМС о том, что деньги закончились

        Private _SMSFirstSend_ByMoney As Boolean ' СМС о том, что деньги заканчиваются
        Private _SMSSecondSend_ByMoney As Boolean ' СМС о том, что деньги закончились

        Friend LastSendSMSByMoney As Date
        Friend LastSMSSendAction As Date    'Значение использовать только для отладки
        Friend LastSMSWillBeSended As Date    'Значение использовать только для отладки

#End Region

        Friend NoSendSMMore As Boolean
        Friend AutoPromisePay As Boolean
        Friend CreationDate As Date
        Friend NoAddUsrToTarifArray As Boolean
        Friend ConnectedAfterStart As Boolean


        ''' <summary>
        ''' Comma-separated names: current custom services first, then the reservation, promised
        ''' payment and turbo when each is active and found by GUID. Entries whose object is missing
        ''' are left out.
        ''' </summary>
        Friend Function GetEnabledServices() As String
            Dim SB As New System.Text.StringBuilder
            Try
                For index As Integer = 0 To CurServices.Count - 1
                    Dim DstService As Settings.CustomServiceInfo = CurServices(index).DstService
                    If Not IsNothing(DstService) Then SB.Append(DstService.Name & ", ")
                Next
                If Core_Base.IsReserving(Parent, 0) Then
                    Dim Reservation As Settings.ReservingInfo = FindIndexCore.FindReservationFromGUID(ReservingParentGUID)
                    If Not IsNothing(Reservation) Then SB.Append(Reservation.Name & ", ")
                End If
                If Core_Base.IsPromisedPay(Parent, 0, False, False) Then
                    Dim DelayedFeeObj As Settings.DelayedFeeInfo = FindIndexCore.FindDelayedPayFromGUID(DelayedFeeGUID)
                    If Not IsNothing(DelayedFeeObj) Then SB.Append(DelayedFeeObj.Name & ", ")
                End If
                If Core_Base.IsTurbo(Parent, 0) Then
                    Dim TurboObj As Settings.TurboInfo = FindIndexCore.FindTurboFromGUID(TurboGUID)
                    If Not IsNothing(TurboObj) Then SB.Append(TurboObj.Name & ", ")
                End If
            Catch ex As Exception
                Core_Base.ErrorToLog(ex)
            End Try
            ' This removes the trailing ", ": "TV, Turbo, " becomes "TV, Turbo", and nothing
            ' enabled gives an empty string. After an error the names collected so far are
            ' returned.
            Return SB.ToString().TrimEnd().TrimEnd(","c)
        End Function

    End Class


End Class
End Namespace
