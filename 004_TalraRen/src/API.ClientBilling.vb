' Client billing state lives in nested objects: services, scheduled payments, interfaces, speed
' limits and time-based speed intervals. Each getter calls the owning client's CheckRefresh before
' it returns a cached field. Each setter or action first sends the change through
' Parent.API_Parent and touches local state only when that call reports success. Most billing
' actions then call RefreshMe only when AutoUpdate is on, but the speed-interval add and remove
' refresh every time. Every nested object holds the same Client reference, and that client's _GUID
' keys every server call.
Imports System.Net.Sockets
Imports TalraRen.API.MikroTik
Imports Ionic.Zip
Imports System.ComponentModel
Imports Microsoft.VisualBasic.FileIO
Imports System.Text.RegularExpressions
Imports System.Collections.ObjectModel
Partial Public Class API

    'УСЛУГИ
    Partial Public Class Client

        Partial Public Class BillingInfo
            Partial Public Class ConnectedServiceInfo
                ''' <summary>
                ''' Service identifier for this connection, passed with Parent._GUID in every setter
                ''' call and used to look up the Service object on each read.
                ''' </summary>
                Friend _DstGUID As Long
                ''' <summary>
                ''' Personal fee override fields are Friend rather than Private so that code
                ''' elsewhere in the assembly can fill them. Only PersonalFee and
                ''' PersonalFeeAlgoritm have public setters in this class.
                ''' </summary>
                Friend _PersonalFee As Single
                Friend _PersonalFeeAlgoritm As PersonalFeeAlgoritmType
                Friend _PersonalFeeAutoDisable As Boolean
                Friend _PersonalFeeAutoDisableDate As DateTime
                Friend _PersonalFeeDisableAtTariffChanged As Boolean
                Private _PaysCount As Long

                ''' <summary>
                ''' Owning client: supplies API_Parent for server calls, CheckRefresh for reads, and
                ''' its _GUID as the client key.
                ''' </summary>
                Private Parent As Client
                ''' <summary>
                ''' Resolved on every read through FindServiceIndexFromGUID rather than cached, and
                ''' unlike the other getters it does not call CheckRefresh first.
                ''' </summary>
                Public ReadOnly Property Service As Service
                    Get
                        Return Parent.API_Parent.FindServiceIndexFromGUID(Me._DstGUID)
                    End Get
                End Property
                ''' <summary>
                ''' Read-only: no setter exists, so the value changes only through the refresh that
                ''' CheckRefresh may trigger.
                ''' </summary>
                Public ReadOnly Property StartDate As DateTime
                    Get
                        Parent.CheckRefresh()
                        Return Me._StartDate
                    End Get
                End Property
                ''' <summary>
                ''' Setter pattern used throughout: call the server, and only on a True result run
                ''' CheckRefresh and then assign the field, so the requested value wins over
                ''' anything the refresh just loaded.
                ''' </summary>
                Public Property LastFeeDate As DateTime
                    Get
                        Parent.CheckRefresh()
                        Return Me._LastFeeDate
                    End Get
                    Set(value As DateTime)
                        ' Goes through the dedicated SetServiceLastFeeDate call rather than the
                        ' generic handler-data call used by the fee properties below.
                        Dim _Res As Boolean = Parent.API_Parent.SetServiceLastFeeDate(Parent._GUID, _DstGUID, value)
                        If _Res = True Then
                            Parent.CheckRefresh()
                            Me._LastFeeDate = value
                        End If
                    End Set
                End Property
                Public Property PersonalFee As Single
                    Get
                        Parent.CheckRefresh()
                        Return Me._PersonalFee
                    End Get
                    Set(value As Single)
                        ' A False result leaves the cached fee unchanged and raises no error, so a
                        ' caller cannot tell a rejected write from a no-op unless it reads the
                        ' value back.
                        Dim _Res As Boolean = Parent.API_Parent.SetServiceHandlerData(Parent._GUID, _DstGUID, ServiceHandlerDataInfo.PersonalFee, value)
                        If _Res = True Then
                            Parent.CheckRefresh()
                            Me._PersonalFee = value
                        End If
                    End Set
                End Property
                Public Property PersonalFeeAlgoritm As PersonalFeeAlgoritmType
                    Get
                        Parent.CheckRefresh()
                        Return Me._PersonalFeeAlgoritm
                    End Get
                    Set(value As PersonalFeeAlgoritmType)
                        ' Same path as PersonalFee but with the PersonalFeeAlgoritm selector, so
                        ' both settings are stored through one server entry point keyed by client
                        ' and service.
                        Dim _Res As Boolean = Parent.API_Parent.SetServiceHandlerData(Parent._GUID, _DstGUID, ServiceHandlerDataInfo.PersonalFeeAlgoritm, value)
                        If _Res = True Then
                            Parent.CheckRefresh()
                            Me._PersonalFeeAlgoritm = value
                        End If
                    End Set
                End Property
            End Class
            ''' <summary>
            ''' Turbo is optional, and Nothing is forwarded to the server as is. The server call's
            ''' result is returned whether or not the local turbo id is updated.
            ''' </summary>
            Public Function StartTurbo(Optional Turbo As Service = Nothing) As Boolean
                Dim _Res As Boolean = Parent.API_Parent.StartTurbo(Parent._GUID, Turbo)
                If _Res = True Then
                    If Not System.Object.ReferenceEquals(Turbo, Nothing) Then
                        ' _TurboGUID is recorded only for GUIDs above 10000. For example, a Turbo
                        ' with _GUID 10001 is stored, while one with 500 still starts on the
                        ' server but leaves the local field as it was.
                        If Turbo._GUID > 10000 Then
                            _TurboGUID = Turbo._GUID
                        End If
                    End If
                    ' RefreshMe with False reloads this client only when automatic updating is
                    ' enabled. Otherwise the cache keeps the locally patched values.
                    If Parent.API_Parent.AutoUpdate = True Then
                        Parent.API_Parent.RefreshMe(Parent, False)
                    End If
                End If
                Return _Res
            End Function
            ''' <summary>
            ''' Mirrors StartTurbo. The reservation id is stored locally only when an object is
            ''' passed and its _GUID exceeds 10000.
            ''' </summary>
            Public Function StartReservation(Optional Reservation As Service = Nothing) As Boolean
                Dim _Res As Boolean = Parent.API_Parent.StartReservation(Parent._GUID, Reservation)
                If _Res = True Then
                    If Not System.Object.ReferenceEquals(Reservation, Nothing) Then
                        ' With no Reservation argument, the server still receives Nothing and may
                        ' succeed, but _ReservingGUID is left untouched until the next refresh.
                        If Reservation._GUID > 10000 Then
                            _ReservingGUID = Reservation._GUID
                        End If
                    End If
                    If Parent.API_Parent.AutoUpdate = True Then
                        Parent.API_Parent.RefreshMe(Parent, False)
                    End If
                End If
                Return _Res
            End Function
            ''' <summary>
            ''' RefundPromisepayCost is forwarded unchanged. On success the cached promised-payment
            ''' id is reset to 0 before any refresh.
            ''' </summary>
            Public Function StopPromisedPayment(Optional RefundPromisepayCost As Boolean = False) As Boolean
                Dim _Res As Boolean = Parent.API_Parent.StopPromisedPayment(Parent._GUID, RefundPromisepayCost)
                If _Res = True Then
                    _PromisedPaymentGUID = 0
                    If Parent.API_Parent.AutoUpdate = True Then
                        Parent.API_Parent.RefreshMe(Parent, False)
                    End If
                End If
                Return _Res
            End Function
            ''' <summary>
            ''' On success, zeroes _TurboGUID locally whether or not AutoUpdate then reloads the
            ''' client.
            ''' </summary>
            Public Function StopTurbo() As Boolean
                Dim _Res As Boolean = Parent.API_Parent.StopTurbo(Parent._GUID)
                If _Res = True Then
                    _TurboGUID = 0
                    If Parent.API_Parent.AutoUpdate = True Then
                        Parent.API_Parent.RefreshMe(Parent, False)
                    End If
                End If
                Return _Res
            End Function
            ''' <summary>
            ''' On success, zeroes _ReservingGUID, the same pattern as StopTurbo.
            ''' </summary>
            Public Function StopReservation() As Boolean
                Dim _Res As Boolean = Parent.API_Parent.StopReservation(Parent._GUID)
                If _Res = True Then
                    _ReservingGUID = 0
                    If Parent.API_Parent.AutoUpdate = True Then
                        Parent.API_Parent.RefreshMe(Parent, False)
                    End If
                End If
                Return _Res
            End Function
            ''' <summary>
            ''' AsReadOnly wraps the live list, so later AddService or RemoveService changes show
            ''' through a collection a caller already holds.
            ''' </summary>
            Public ReadOnly Property Services As ReadOnlyCollection(Of ConnectedServiceInfo)
                Get
                    Parent.CheckRefresh()
                    Return Me._Services.AsReadOnly
                End Get
            End Property
            ''' <summary>
            ''' After the server accepts, adds a local entry built from the service's _GUID and
            ''' Name, Now for both date arguments, 0 and the parent client. The connection is
            ''' therefore visible at once even when AutoUpdate is off.
            ''' </summary>
            Public Function AddService(ByVal Service As Service) As Boolean
                Dim _Res As Boolean = Parent.API_Parent.AddService(Parent._GUID, Service)
                If _Res = True Then
                    ' Service must not be Nothing here, because its _GUID and Name are read after
                    ' the server call succeeds.
                    Me._Services.Add(New ConnectedServiceInfo(Service._GUID, Service.Name, Now, 0, Now, Parent))
                    If Parent.API_Parent.AutoUpdate = True Then
                        Parent.API_Parent.RefreshMe(Parent, False)
                    End If
                End If
                Return _Res
            End Function
            ''' <summary>
            ''' Friend: removal is reached through other types. List.Remove drops the first matching
            ''' entry and silently does nothing if the entry is no longer in the list, for example
            ''' after a refresh replaced it.
            ''' </summary>
            Friend Function RemoveService(ByVal Service As ConnectedServiceInfo) As Boolean
                Dim _Res As Boolean = Parent.API_Parent.RemoveService(Parent._GUID, Service)
                If _Res = True Then
                    Me._Services.Remove(Service)
                    If Parent.API_Parent.AutoUpdate = True Then
                        Parent.API_Parent.RefreshMe(Parent, False)
                    End If
                End If
                Return _Res
            End Function
            ''' <summary>
            ''' On success, marks the client's Status as temporary access directly, so the flag is
            ''' correct even when no refresh follows.
            ''' </summary>
            Public Function StartTemporaryAccess() As Boolean
                Dim _Res As Boolean = Parent.API_Parent.StartTemporaryAccess(Parent._GUID)
                If _Res = True Then
                    Parent.Status._IsTemporaryAccess = True
                    If Parent.API_Parent.AutoUpdate = True Then
                        Parent.API_Parent.RefreshMe(Parent, False)
                    End If
                End If
                Return _Res
            End Function
            ''' <summary>
            ''' Clears the same Status flag that StartTemporaryAccess sets, again only after the
            ''' server accepts.
            ''' </summary>
            Public Function StopTemporaryAccess() As Boolean
                Dim _Res As Boolean = Parent.API_Parent.StopTemporaryAccess(Parent._GUID)
                If _Res = True Then
                    Parent.Status._IsTemporaryAccess = False
                    If Parent.API_Parent.AutoUpdate = True Then
                        Parent.API_Parent.RefreshMe(Parent, False)
                    End If
                End If
                Return _Res
            End Function
            ''' <summary>
            ''' Read-only view over the live scheduled-payment list, so it reflects later local
            ''' additions and removals.
            ''' </summary>
            Public ReadOnly Property ScheduledPaying As ReadOnlyCollection(Of ScheduledPayingInfo)
                Get
                    Parent.CheckRefresh()
                    Return _ScheduledPaying.AsReadOnly
                End Get
            End Property
            ''' <summary>
            ''' Builds the payment object locally with a 6-character value from GetRandomString over
            ''' the digits 0 to 9. It then sends the object to the server, which returns a Long
            ''' instead of a Boolean.
            ''' </summary>
            Public Function AddScheduledPaying(ByVal PayDate As DateTime, ByVal PaySize As Single, ByVal Comment As String, ByVal PeriodType As ScheduledPayingPeriodType) As Boolean
                ' The local variable shadows the field of the same name, which is why the list
                ' append further down must go through Me.
                Dim _ScheduledPaying As New ScheduledPayingInfo(PayDate, PaySize, Comment, Parent, GetRandomString(6, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9}), PeriodType)
                Dim _Res As Long = Parent.API_Parent.AddScheduledPay(Parent._GUID, _ScheduledPaying)
                ' Results above 1000 are taken as the new record's GUID and anything else means
                ' failure. For example, 1001 is accepted and stored, while 1000, 0 or a negative
                ' value returns False and nothing is added.
                If _Res > 1000 Then
                    _ScheduledPaying._GUID = _Res
                    ' Append happens before the optional refresh, so the new entry is visible
                    ' locally even when AutoUpdate is off.
                    Me._ScheduledPaying.Add(_ScheduledPaying)
                    If Parent.API_Parent.AutoUpdate = True Then
                        Parent.API_Parent.RefreshMe(Parent, False)
                    End If
                    Return True
                Else
                    Return False
                End If
            End Function
            ''' <summary>
            ''' Declared without an As clause, so it returns Object holding the Boolean result.
            ''' Removal is by reference and does nothing locally if the entry is already gone.
            ''' </summary>
            Friend Function RemoveScheduledPaying(ByVal ScheduledPaying As ScheduledPayingInfo)
                Dim _Res As Boolean = Parent.API_Parent.RemoveScheduledPay(Parent._GUID, ScheduledPaying)
                If _Res = True Then
                    Me._ScheduledPaying.Remove(ScheduledPaying)
                    If Parent.API_Parent.AutoUpdate = True Then
                        Parent.API_Parent.RefreshMe(Parent, False)
                    End If
                End If
                Return _Res
            End Function
            ''' <summary>
            ''' Setter sends value._GUID, so assigning Nothing throws NullReferenceException before
            ''' any server call.
            ''' </summary>
            Public Property DefaultInterface As LANInterface
                Get
                    Parent.CheckRefresh()
                    Return Me._DefaultInterface
                End Get
                Set(value As LANInterface)
                    ' Uses the OutInterface selector of SetBillingData. The cached interface is
                    ' replaced only after a True result.
                    Dim _Res As Boolean = Parent.API_Parent.SetBillingData(Parent._GUID, BillingSetDataInfo.OutInterface, value._GUID)
                    If _Res = True Then
                        Parent.CheckRefresh()
                        Me._DefaultInterface = value
                    End If
                End Set
            End Property
            ''' <summary>
            ''' Same pattern as DefaultInterface but with the WAN_Interface selector. Nothing again
            ''' fails on reading value._GUID.
            ''' </summary>
            Public Property WAN_Interface As LANInterface
                Get
                    Parent.CheckRefresh()
                    Return Me._WAN_Interface
                End Get
                Set(value As LANInterface)
                    Dim _Res As Boolean = Parent.API_Parent.SetBillingData(Parent._GUID, BillingSetDataInfo.WAN_Interface, value._GUID)
                    If _Res = True Then
                        Parent.CheckRefresh()
                        Me._WAN_Interface = value
                    End If
                End Set
            End Property
            ''' <summary>
            ''' Stores each argument as given. The Services_ and ScheduledPaying_ lists are kept by
            ''' reference, so AddService and AddScheduledPaying mutate the very lists the caller
            ''' passed in.
            ''' </summary>
            Friend Sub New(ByVal LastCashAdd_ As DateTime, ByVal CreationDate_ As DateTime, ByVal Tariff_ As Tariff, ByVal Money_ As Single, ByVal RemovedDate_ As DateTime, ByVal SpentMoney_ As Single, ByVal PromisePaymentPrevSize_ As Single, ByVal NextTariff_ As Tariff, ByVal NextTariffChangeDate_ As DateTime, ByVal Services_ As List(Of Client.BillingInfo.ConnectedServiceInfo), ByVal ArchivedDate_ As DateTime, ByVal Group_ As Group, ByVal PersonalCredit_ As Single, ByVal PersonalCreditAlgoritm_ As PersonalCreditAlgoritmType, ByVal PersonalFee_ As Single, ByVal PersonalFeeAlgoritm_ As PersonalFeeAlgoritmType, ByVal StopedDate_ As DateTime, ByVal TurboGUID_ As Long, ByVal PromisedPaymentGUID_ As Long, ByVal ReservingGUID_ As Long, ByVal Parent_ As Client, ByVal DaysToStop_ As Integer, ByVal ScheduledPaying_ As List(Of Client.BillingInfo.ScheduledPayingInfo), ByVal LastFeeDate_ As DateTime, ByVal BallancingInterface_ As Dictionary(Of API.MikroTik, String), ByVal SpeedLimits_ As Client.BillingInfo.SpeedLimitsInfo, ByVal AutoPromisePayment_ As Boolean, ByVal StartDate_ As DateTime, ByVal StopDate_ As DateTime, ByVal LastFeeDate2_ As DateTime, ByVal DefaultInterface_ As String, ByVal StartedDate_ As DateTime, ByVal CurrTarifActivated_ As DateTime)
                Me._LastCashAdd = LastCashAdd_
                Me._CreationDate = CreationDate_
                Me._ArchivedDate = ArchivedDate_
                Me._StopedDate = StopedDate_
                Me._Tariff = Tariff_
                Me._Group = Group_
                Me._NextTariff = NextTariff_
                Me._NextTariffChangeDate = NextTariffChangeDate_
                Me._Money = Money_
                Me._SpentMoney = SpentMoney_
                Me._RemovedDate = RemovedDate_
                Me._PromisePaymentPrevSize = PromisePaymentPrevSize_
                Me._Services = Services_
                Me._TurboGUID = TurboGUID_
                Me._PromisedPaymentGUID = PromisedPaymentGUID_
                Me._ReservingGUID = ReservingGUID_
                ' Parent must be set here before any property is read, since every getter calls
                ' Parent.CheckRefresh.
                Me.Parent = Parent_
                Me._DaysToStop = DaysToStop_
                Me._ScheduledPaying = ScheduledPaying_
                Me._LastFeeDate = LastFeeDate_
                Me._LastFeeDate2 = LastFeeDate2_
                Me._PersonalCredit = PersonalCredit_
                Me._PersonalCreditAlgoritm = PersonalCreditAlgoritm_
                Me._PersonalFee = PersonalFee_
                Me._PersonalFeeAlgoritm = PersonalFeeAlgoritm_
                Me.SpeedLimits = SpeedLimits_
                Me._AutoPromisePayment = AutoPromisePayment_
                Me._StartDate = StartDate_
                Me._StopDate = StopDate_
                Me._BallancingInterface = BallancingInterface_
                ' The default interface arrives as a name and is resolved to an interface object
                ' through Parent_.API_Parent at construction time, while every later write sends
                ' the interface's _GUID.
                Me._DefaultInterface = Parent_.API_Parent.FindInterfaceIndexFromName(DefaultInterface_)
                Me._StartedDate = StartedDate_
                Me._CurrTariffActivated = CurrTarifActivated_
            End Sub
            ''' <summary>
            ''' Per-client speed settings. Every setter calls SetSpeedLimits with one
            ''' SpeedLimitsInfoParams selector and assigns the field only after a True result.
            ''' </summary>
            Public Class SpeedLimitsInfo
                Friend _Priority As Integer
                Friend _GuaranteedSpeed As Single
                Friend _UseGuaranteedSpeed As Boolean
                Friend _GuaranteedSpeedAlgoritm As GuaranteedSpeedAlgoritmType
                Friend _InputSpeedLimit As Long
                Friend _OutputSpeedLimit As Long
                Friend _Burst As Integer
                Friend _BurstLength As Integer
                Friend _UsePersonalSpeedLimits As Boolean
                Friend _UseTimeVaryingSpeedLimits As Boolean
                ''' <summary>
                ''' The initial empty list is replaced by the list passed to the constructor, so
                ''' after construction it refers to the caller's list.
                ''' </summary>
                Friend _SpeedAndTimeIntervals As New List(Of SpeedAndTimeInterval)
                Friend _Parent As Client
                Public Property Priority As Integer
                    Get
                        _Parent.CheckRefresh()
                        Return Me._Priority
                    End Get
                    Set(value As Integer)
                        ' Priority goes through the same SetSpeedLimits call as every other speed
                        ' field, distinguished only by the selector.
                        Dim _Res As Boolean = _Parent.API_Parent.SetSpeedLimits(_Parent._GUID, SpeedLimitsInfoParams.Priority, value)
                        If _Res = True Then
                            _Parent.CheckRefresh()
                            Me._Priority = value
                        End If
                    End Set
                End Property
                Public Property GuaranteedSpeed As Single
                    Get
                        _Parent.CheckRefresh()
                        Return Me._GuaranteedSpeed
                    End Get
                    Set(value As Single)
                        Dim _Res As Boolean = _Parent.API_Parent.SetSpeedLimits(_Parent._GUID, SpeedLimitsInfoParams.GuaranteedSpeed, value)
                        If _Res = True Then
                            _Parent.CheckRefresh()
                            Me._GuaranteedSpeed = value
                        End If
                    End Set
                End Property
                Public Property UseGuaranteedSpeed As Boolean
                    Get
                        _Parent.CheckRefresh()
                        Return Me._UseGuaranteedSpeed
                    End Get
                    Set(value As Boolean)
                        Dim _Res As Boolean = _Parent.API_Parent.SetSpeedLimits(_Parent._GUID, SpeedLimitsInfoParams.UseGuaranteedSpeed, value)
                        If _Res = True Then
                            _Parent.CheckRefresh()
                            Me._UseGuaranteedSpeed = value
                        End If
                    End Set
                End Property
                Public Property GuaranteedSpeedAlgoritm As GuaranteedSpeedAlgoritmType
                    Get
                        _Parent.CheckRefresh()
                        Return Me._GuaranteedSpeedAlgoritm
                    End Get
                    Set(value As GuaranteedSpeedAlgoritmType)
                        ' The algorithm enum is converted with CInt before sending, while the
                        ' other setters pass their values unconverted.
                        Dim _Res As Boolean = _Parent.API_Parent.SetSpeedLimits(_Parent._GUID, SpeedLimitsInfoParams.GuaranteedSpeedAlgoritm, CInt(value))
                        If _Res = True Then
                            _Parent.CheckRefresh()
                            Me._GuaranteedSpeedAlgoritm = value
                        End If
                    End Set
                End Property
                Public Property InputSpeedLimit As Long
                    Get
                        _Parent.CheckRefresh()
                        Return Me._InputSpeedLimit
                    End Get
                    Set(value As Long)
                        ' Limits are Long values, sent as is. No range check happens on this side,
                        ' so any validation is left to the server call.
                        Dim _Res As Boolean = _Parent.API_Parent.SetSpeedLimits(_Parent._GUID, SpeedLimitsInfoParams.InputSpeedLimit, value)
                        If _Res = True Then
                            _Parent.CheckRefresh()
                            Me._InputSpeedLimit = value
                        End If
                    End Set
                End Property
                Public Property OutputSpeedLimit As Long
                    Get
                        _Parent.CheckRefresh()
                        Return Me._OutputSpeedLimit
                    End Get
                    Set(value As Long)
                        Dim _Res As Boolean = _Parent.API_Parent.SetSpeedLimits(_Parent._GUID, SpeedLimitsInfoParams.OutputSpeedLimit, value)
                        If _Res = True Then
                            _Parent.CheckRefresh()
                            Me._OutputSpeedLimit = value
                        End If
                    End Set
                End Property
                Public Property Burst As Integer
                    Get
                        _Parent.CheckRefresh()
                        Return Me._Burst
                    End Get
                    Set(value As Integer)
                        ' Burst and BurstLength are separate server writes, so changing both takes
                        ' two calls, and the first can succeed while the second fails.
                        Dim _Res As Boolean = _Parent.API_Parent.SetSpeedLimits(_Parent._GUID, SpeedLimitsInfoParams.Burst, value)
                        If _Res = True Then
                            _Parent.CheckRefresh()
                            Me._Burst = value
                        End If
                    End Set
                End Property
                Public Property BurstLength As Integer
                    Get
                        _Parent.CheckRefresh()
                        Return Me._BurstLength
                    End Get
                    Set(value As Integer)
                        Dim _Res As Boolean = _Parent.API_Parent.SetSpeedLimits(_Parent._GUID, SpeedLimitsInfoParams.BurstLength, value)
                        If _Res = True Then
                            _Parent.CheckRefresh()
                            Me._BurstLength = value
                        End If
                    End Set
                End Property
                Public Property UsePersonalSpeedLimits As Boolean
                    Get
                        _Parent.CheckRefresh()
                        Return Me._UsePersonalSpeedLimits
                    End Get
                    Set(value As Boolean)
                        ' Toggles whether the personal limits apply. The numeric limit fields stay
                        ' cached whatever this flag is.
                        Dim _Res As Boolean = _Parent.API_Parent.SetSpeedLimits(_Parent._GUID, SpeedLimitsInfoParams.UsePersonalSpeedLimits, value)
                        If _Res = True Then
                            _Parent.CheckRefresh()
                            Me._UsePersonalSpeedLimits = value
                        End If
                    End Set
                End Property
                Public Property UseTimeVaryingSpeedLimits As Boolean
                    Get
                        _Parent.CheckRefresh()
                        Return Me._UseTimeVaryingSpeedLimits
                    End Get
                    Set(value As Boolean)
                        ' The selector used here is UseTimeVaryingSpeed, a different name from the
                        ' property's.
                        Dim _Res As Boolean = _Parent.API_Parent.SetSpeedLimits(_Parent._GUID, SpeedLimitsInfoParams.UseTimeVaryingSpeed, value)
                        If _Res = True Then
                            _Parent.CheckRefresh()
                            Me._UseTimeVaryingSpeedLimits = value
                        End If
                    End Set
                End Property
                ''' <summary>
                ''' Read-only view over the live interval list. It is refreshed by RefreshMe after
                ''' interval additions and removals, not edited locally.
                ''' </summary>
                Public ReadOnly Property SpeedAndTimeIntervals As ReadOnlyCollection(Of SpeedAndTimeInterval)
                    Get
                        _Parent.CheckRefresh()
                        Return Me._SpeedAndTimeIntervals.AsReadOnly
                    End Get
                End Property
                ''' <summary>
                ''' Unlike the billing actions, this does not add a local object. It passes Nothing
                ''' as the interval and always calls RefreshMe on success, ignoring AutoUpdate, so
                ''' the new interval and its server GUID appear only after that reload.
                ''' </summary>
                Public Function AddSpeedAndTimeInterval(ByVal StartHour_ As Integer, ByVal EndHour_ As Integer, ByVal InputSpeedLimit_ As Long, ByVal OutputSpeedLimit_ As Long, ByVal Priority_ As Integer, ByVal Comment_ As String, ByVal Access_ As Boolean, ByVal DayOfWeek_ As DayOfWeekType) As Boolean
                    ' Array order is fixed: start hour, end hour, input limit, output limit,
                    ' priority, comment, access, day of week. Reordering it would send values into
                    ' the wrong fields.
                    Dim _Res As Boolean = _Parent.API_Parent.SetSpeedAndTimeInterval(_Parent._GUID, Nothing, SpeedAndTimeIntervalType.AddInterval, New Object() {StartHour_, EndHour_, InputSpeedLimit_, OutputSpeedLimit_, Priority_, Comment_, Access_, DayOfWeek_})
                    If _Res = True Then
                        _Parent.API_Parent.RefreshMe(_Parent, False)
                    End If
                    Return _Res
                End Function
                ''' <summary>
                ''' Friend entry used by SpeedAndTimeInterval.Remove. It sends the interval with
                ''' RemoveInterval and Nothing as data, then always refreshes instead of editing the
                ''' list.
                ''' </summary>
                Friend Function RemoveSpeedAndTimeInterval(ByVal SpeedAndTimeInterval As SpeedAndTimeInterval) As Boolean
                    Dim _Res As Boolean = _Parent.API_Parent.SetSpeedAndTimeInterval(_Parent._GUID, SpeedAndTimeInterval, SpeedAndTimeIntervalType.RemoveInterval, Nothing)
                    If _Res = True Then
                        _Parent.API_Parent.RefreshMe(_Parent, False)
                    End If
                    Return _Res
                End Function
                ''' <summary>
                ''' Keeps the passed interval list by reference and the parent client used for all
                ''' later server calls.
                ''' </summary>
                Friend Sub New(ByVal Parent_ As Client, ByVal InputSpeedLimit_ As Long, ByVal OutputSpeedLimit_ As Long, ByVal Burst_ As Integer, ByVal BurstLength_ As Integer, ByVal UsePersonalSpeedLimits_ As Boolean, ByVal SpeedAndTimeInterval_ As List(Of SpeedAndTimeInterval), ByVal UseTimeVaryingSpeedLimits_ As Boolean, ByVal Priority_ As Integer, ByVal UseGuaranteedSpeed_ As Boolean, ByVal GuaranteedSpeed_ As Single, ByVal GuaranteedSpeedAlgoritm_ As GuaranteedSpeedAlgoritmType)
                    Me._InputSpeedLimit = InputSpeedLimit_
                    Me._OutputSpeedLimit = OutputSpeedLimit_
                    Me._Burst = Burst_
                    Me._BurstLength = BurstLength_
                    Me._UsePersonalSpeedLimits = UsePersonalSpeedLimits_
                    Me._Parent = Parent_
                    Me._SpeedAndTimeIntervals = SpeedAndTimeInterval_
                    Me._UseTimeVaryingSpeedLimits = UseTimeVaryingSpeedLimits_
                    Me._Priority = Priority_
                    Me._UseGuaranteedSpeed = UseGuaranteedSpeed_
                    Me._GuaranteedSpeed = GuaranteedSpeed_
                    Me._GuaranteedSpeedAlgoritm = GuaranteedSpeedAlgoritm_
                End Sub
                ''' <summary>
                ''' One time-window speed rule. Each setter passes Me with a
                ''' SpeedAndTimeIntervalType selector, so the server can identify the interval being
                ''' changed.
                ''' </summary>
                Public Class SpeedAndTimeInterval
                    ''' <summary>
                    ''' Defaults to 0 until a constructor supplies the server id. The GUID getter
                    ''' returns it directly, without CheckRefresh.
                    ''' </summary>
                    Friend _GUID As Long = 0
                    Friend _StartHour As Integer = 0
                    Friend _EndHour As Integer = 0
                    Friend _InputSpeedLimit As Long
                    Friend _OutputSpeedLimit As Long
                    Friend _Priority As Integer
                    Friend _Comment As String = ""
                    Friend _Access As Boolean = True
                    Friend _DayOfWeek As DayOfWeekType
                    Friend _Parent As Client
                    Public ReadOnly Property GUID As Long
                        Get
                            Return Me._GUID
                        End Get
                    End Property
                    Public Property StartHour As Integer
                        Get
                            _Parent.CheckRefresh()
                            Return Me._StartHour
                        End Get
                        Set(value As Integer)
                            ' A failed call leaves the cached start hour as it was. No check
                            ' against EndHour is made here.
                            Dim _Res As Boolean = _Parent.API_Parent.SetSpeedAndTimeInterval(_Parent._GUID, Me, SpeedAndTimeIntervalType.StartHour, value)
                            If _Res = True Then
                                _Parent.CheckRefresh()
                                Me._StartHour = value
                            End If
                        End Set
                    End Property
                    Public Property EndHour As Integer
                        Get
                            _Parent.CheckRefresh()
                            Return Me._EndHour
                        End Get
                        Set(value As Integer)
                            Dim _Res As Boolean = _Parent.API_Parent.SetSpeedAndTimeInterval(_Parent._GUID, Me, SpeedAndTimeIntervalType.EndHour, value)
                            If _Res = True Then
                                _Parent.CheckRefresh()
                                Me._EndHour = value
                            End If
                        End Set
                    End Property
                    Public Property InputSpeedLimit As Long
                        Get
                            _Parent.CheckRefresh()
                            Return Me._InputSpeedLimit
                        End Get
                        Set(value As Long)
                            Dim _Res As Boolean = _Parent.API_Parent.SetSpeedAndTimeInterval(_Parent._GUID, Me, SpeedAndTimeIntervalType.InputSpeedLimit, value)
                            If _Res = True Then
                                _Parent.CheckRefresh()
                                Me._InputSpeedLimit = value
                            End If
                        End Set
                    End Property
                    Public Property OutputSpeedLimit As Long
                        Get
                            _Parent.CheckRefresh()
                            Return Me._OutputSpeedLimit
                        End Get
                        Set(value As Long)
                            Dim _Res As Boolean = _Parent.API_Parent.SetSpeedAndTimeInterval(_Parent._GUID, Me, SpeedAndTimeIntervalType.OutputSpeedLimit, value)
                            If _Res = True Then
                                _Parent.CheckRefresh()
                                Me._OutputSpeedLimit = value
                            End If
                        End Set
                    End Property
                    Public Property Priority As Integer
                        Get
                            _Parent.CheckRefresh()
                            Return Me._Priority
                        End Get
                        Set(value As Integer)
                            Dim _Res As Boolean = _Parent.API_Parent.SetSpeedAndTimeInterval(_Parent._GUID, Me, SpeedAndTimeIntervalType.Priority, value)
                            If _Res = True Then
                                _Parent.CheckRefresh()
                                Me._Priority = value
                            End If
                        End Set
                    End Property
                    Public Property Comment As String
                        Get
                            _Parent.CheckRefresh()
                            Return Me._Comment
                        End Get
                        Set(value As String)
                            ' The comment text is sent as is. An empty string is a valid value,
                            ' and the field's default before construction is empty.
                            Dim _Res As Boolean = _Parent.API_Parent.SetSpeedAndTimeInterval(_Parent._GUID, Me, SpeedAndTimeIntervalType.Comment, value)
                            If _Res = True Then
                                _Parent.CheckRefresh()
                                Me._Comment = value
                            End If
                        End Set
                    End Property
                    Public Property Access As Boolean
                        Get
                            _Parent.CheckRefresh()
                            Return Me._Access
                        End Get
                        Set(value As Boolean)
                            ' Access is stored per interval and defaults to True when no
                            ' constructor value overrides it.
                            Dim _Res As Boolean = _Parent.API_Parent.SetSpeedAndTimeInterval(_Parent._GUID, Me, SpeedAndTimeIntervalType.Access, value)
                            If _Res = True Then
                                _Parent.CheckRefresh()
                                Me._Access = value
                            End If
                        End Set
                    End Property
                    Public Property DayOfWeek As DayOfWeekType
                        Get
                            _Parent.CheckRefresh()
                            Return Me._DayOfWeek
                        End Get
                        Set(value As DayOfWeekType)
                            Dim _Res As Boolean = _Parent.API_Parent.SetSpeedAndTimeInterval(_Parent._GUID, Me, SpeedAndTimeIntervalType.DayOfWeek, value)
                            If _Res = True Then
                                _Parent.CheckRefresh()
                                Me._DayOfWeek = value
                            End If
                        End Set
                    End Property
                    ''' <summary>
                    ''' Removal is routed through the parent client's current Billing.SpeedLimits
                    ''' object, so it works only while the interval's _Parent points to that client.
                    ''' </summary>
                    Public Function Remove() As Boolean
                        Return _Parent.Billing.SpeedLimits.RemoveSpeedAndTimeInterval(Me)
                    End Function
                    ''' <summary>
                    ''' Field order differs from the parameter order, but each field gets its
                    ''' matching argument. GUID_ must be the server's id for later setters to target
                    ''' the right interval.
                    ''' </summary>
                    Friend Sub New(ByVal Parent_ As Client, ByVal GUID_ As Long, ByVal StartHour_ As Integer, ByVal EndHour_ As Integer, ByVal InputSpeedLimit_ As Long, ByVal OutputSpeedLimit_ As Long, ByVal Priority_ As Integer, ByVal Comment_ As String, ByVal Access_ As Boolean, ByVal DayOfWeek_ As DayOfWeekType)
                        Me._Parent = Parent_
                        Me._GUID = GUID_
                        Me._InputSpeedLimit = InputSpeedLimit_
                        Me._OutputSpeedLimit = OutputSpeedLimit_
                        Me._Priority = Priority_
                        Me._Comment = Comment_
                        Me._StartHour = StartHour_
                        Me._EndHour = EndHour_
                        Me._Access = Access_
                        Me._DayOfWeek = DayOfWeek_
                    End Sub
                End Class
            End Class
        End Class

    End Class

End Class
