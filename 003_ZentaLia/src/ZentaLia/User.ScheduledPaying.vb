' Extends User's BillingInfo and AutorizeSettings partial classes with properties whose setters
' react to changes, plus nested data holders and enums that describe scheduled charges. Several
' setters run their side effects only once MyParams.Initialized is True, so values loaded before
' that point are simply stored. A balance change re-checks every IP/MAC entry of the owning user
' against each MTik object, and the Telegram setters recompute the SMS service payment for the
' parent user. ScheduledPayingInfo describes one planned charge and has one constructor for manual
' entries and one for system payments. AutorizeSettings derives the account count from its IP/MAC
' list.
Imports Newtonsoft.Json
Imports MySql.Data.MySqlClient

Namespace ZentaLia
Partial Class User
    Implements ICloneable

    Partial Class BillingInfo
        Implements ICloneable

        Friend Property DelayedPayPrevSize As Single
            Get
                Return _DelayedPayPrevSize
            End Get
            Set(ByVal value As Single)
                _DelayedPayPrevSize = value
            End Set
        End Property

        Friend Property LanFromBallance As String
            Get
                Return _LanFromBallance
            End Get
            Set(ByVal value As String)
                ' Side effects run only after initialization and only when the string really
                ' differs, so loading stored data or reassigning the same value triggers no
                ' checks.
                If MyParams.Initialized = True AndAlso Not (_LanFromBallance = value) Then
                    Try
                        ' Clearing the balance writes the current call stack to the log, so the
                        ' log shows which caller reset it.
                        If value.Length = 0 Then WriteToLog("[DBG] Balance reset at: " & GetStackTrace, False)
                        ' The new value is stored before the loops, so any read of LanFromBallance
                        ' during the checks already returns it.
                        _LanFromBallance = value
                        ' Every pairing of an MTik object with one of the parent user's IP/MAC
                        ' entries gets one check. With 2 objects and 3 entries that makes 6 calls.
                        ' Both lists are walked from the end.
                        For i As Integer = MyParams.MTikObjects.Count - 1 To 0 Step -1
                            With MyParams.MTikObjects.Item(i)
                                For z As Integer = Parent.Autorize.IP_MAC.Count - 1 To 0 Step -1
                                    With Parent.Autorize.IP_MAC.Item(z)
                                        .CheckLanBallanceLimIndexAndID(MyParams.MTikObjects.Item(i), False)
                                    End With
                                Next
                            End With
                        Next
                    Catch ex As Exception
                        ' A failed check is logged and swallowed, and the assignment below still
                        ' runs.
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                End If
                ' This runs on every path, so the value is stored even before initialization, when
                ' unchanged, or after a failed check.
                _LanFromBallance = value
            End Set
        End Property
        Friend Property NextTarif As Long
            Get
                Return _NextTarif
            End Get
            Set(ByVal value As Long)
                _NextTarif = value
            End Set
        End Property

        Friend Property NextTarifChangeDate As DateTime
            Get
                ' While NextTariffAtPayTime is set, the stored date is ignored and the parent
                ' user's real next fee date is returned. The setter still writes the field, which
                ' is only read back once the flag is cleared.
                If NextTariffAtPayTime Then Return BG_Fee.GetRealNextFeeDate(Parent) Else Return _NextTarifChangeDate
            End Get
            Set(ByVal value As DateTime)
                _NextTarifChangeDate = value
            End Set
        End Property
        Friend Property TelegramUserID As Long
            Get
                Return _TelegramUserID
            End Get
            Set(ByVal value As Long)
                ' The SMS service payment is recomputed only on a real change after
                ' initialization; passing the current ID does nothing.
                If Not value = _TelegramUserID Then
                    _TelegramUserID = value
                    If MyParams.Initialized = True Then UpdateSMSservicePayment(New List(Of User) From {Parent})
                End If
            End Set
        End Property
        Friend Property TelegramGoodUser As Boolean
            Get
                Return _TelegramGoodUser
            End Get
            Set(ByVal value As Boolean)
                ' Follows the same rule as TelegramUserID: recomputation happens only on a real
                ' change after initialization.
                If Not value = _TelegramGoodUser Then
                    _TelegramGoodUser = value
                    If MyParams.Initialized = True Then UpdateSMSservicePayment(New List(Of User) From {Parent})
                End If
            End Set
        End Property
        Friend Property SendToTelegram As Boolean
            Get
                Return _SendToTelegram
            End Get
            Set(ByVal value As Boolean)
                Try
                    ' Each False assignment after initialization queues deletion of the
                    ' telegram_users row keyed by the parent's ShortGUID2, even if the flag was
                    ' already False. Resetting TelegramUserID to -1 goes through that property,
                    ' which can itself recompute the SMS payment before the recomputation below.
                    If value = False And MyParams.Initialized = True Then
                        AddToSQLStack("DELETE FROM `telegram_users` WHERE `shortguid2` = " & CStr(Parent.Autorize.ShortGUID2) & ";", False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
                        Me.TelegramUserID = -1
                    End If
                    If Not value = _SendToTelegram Then
                        _SendToTelegram = value
                        If MyParams.Initialized = True Then UpdateSMSservicePayment(New List(Of User) From {Parent})
                    End If
                Catch ex As Exception
                    ' If queuing the deletion throws, the remaining steps are skipped and
                    ' _SendToTelegram keeps its old value.
                    ErrorToLog(ex, "", False, False, False)
                End Try
            End Set
        End Property

        Friend Property FixedMAC As Boolean
            Get
                ' The stored flag can only be raised, never lowered. For example, FixedMAC_ False
                ' with a tariff that has MakeStaticMACOnly returns True. The setter changes only
                ' FixedMAC_.
                Dim RetBool As Boolean = FixedMAC_
                Try
                    ' An empty tariff name skips both the tariff and the group test. If this line
                    ' throws, the stored flag is returned and the TIUser test is not reached.
                    If Tarif.Name.Length > 0 Then
                        If Tarif.MakeStaticMACOnly Or Group.UseClientID Then RetBool = True
                    End If
                    ' A TIUser always reads True, whatever the stored flag or the tariff.
                    If TIUser Then Return True
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
                Return RetBool
            End Get
            Set(value As Boolean)
                FixedMAC_ = value
            End Set
        End Property

        Friend Property SMSFirstSend_ByDays As Boolean
            Get
                Return _SMSFirstSend_ByDays
            End Get
            Set(value As Boolean)
                _SMSFirstSend_ByDays = value
            End Set
        End Property

        Partial Friend Class ScheduledPayingInfo
            Implements ICloneable

            ''' <summary>
            ''' With DateTime.MaxValue as the default, an entry whose date is never set lies after
            ''' every real date.
            ''' </summary>
            Private _PayDate As DateTime = DateTime.MaxValue
            Friend PaySize As Single = 0
            Private _PlannedPaySize As Single = 0
            Friend Comment As String = ""
            Friend PeriodType As ScheduledPayingPeriod = ScheduledPayingPeriod.Once
            Friend Tag As Object = Nothing
            Friend IsSystemPayment As Boolean = False
            Friend SystemPayInitializer As ScheduledPayingServiceInitializer = ScheduledPayingServiceInitializer.Tariff
            Private _DstGUID As Long = 0
            Friend PrevGUID As Long = 0
            Friend SystemPayAction As ScheduledPayingServiceAction = ScheduledPayingServiceAction.ProcessFee
            Friend ThisIsPersonalFee As Boolean = False
            Friend Part As Boolean = False
            Friend Changed As Boolean = False
            Friend Locked As Boolean = False
            Friend DoProcessCurDate As Boolean = True 'В эту дату выполнять просессинг
            Friend Property RevercePartFeeLogic As Boolean = False
            Friend FromEnter As Boolean = False
            Friend Property FromCreate As Boolean = False
            Friend InvertZero As Boolean = False
            Friend FixedSumm As Boolean = False
            Friend FromChangeTariff As Boolean = False
            Friend UsePersonalPaymentK As Boolean = False
            Friend PersonalPaymentK As Single = 1
            Private _GUID As Integer = 0
            Friend FromManualDisable As Boolean = False

            ''' <summary>
            ''' A shallow copy: Parent and Tag are shared between the original and the clone.
            ''' </summary>
            Public Function Clone() As Object Implements ICloneable.Clone
                Return MemberwiseClone()
            End Function

            Public Property PayDate As DateTime
                Get
                    Return _PayDate
                End Get
                Set(ByVal value As DateTime)
                    Try
                        If (Me.PayDate - value).TotalSeconds > 0 Then 'Проверяем только если новая дата меньше существующей
                            If Me.SystemPayInitializer = ScheduledPayingServiceInitializer.PromisedPayment Or Me.SystemPayInitializer = ScheduledPayingServiceInitializer.PromisedPaymentFee Then
                            End If
                        End If
                    Catch ex As Exception

                    End Try
                    _PayDate = value
                End Set
            End Property

            Friend Property PlannedPaySize As Single
                Get
                    Return _PlannedPaySize
                End Get
                Set(ByVal value As Single)
                    _PlannedPaySize = value
                End Set
            End Property

            Friend Property Parent As User

            Friend Property DstGUID As Long
                Get
                    Return _DstGUID
                End Get
                Set(value As Long)
                    ' For service payments, Tag is set to the service index looked up from the new
                    ' GUID. This requires SystemPayInitializer to be set before DstGUID.
                    If Me.SystemPayInitializer = ScheduledPayingServiceInitializer.Service Then Tag = FindServiceIndexFromGUID(value)
                    _DstGUID = value
                End Set
            End Property

            Public Property GUID As Integer
                Get
                    Return _GUID
                End Get
                Set(value As Integer)
                    ' Values outside 10000 to 9999999 are replaced by a random string of seven
                    ' decimal digits parsed with CInt. Leading zeros are dropped, so the result
                    ' can be anywhere from 0 to 9999999.
                    If value < 10000 Or value > 9999999 Then
                        _GUID = CInt(GetRandomString(7, {CStr(0), CStr(1), CStr(2), CStr(3), CStr(4), CStr(5), CStr(6), CStr(7), CStr(8), CStr(9)}))
                    Else
                        _GUID = value
                    End If
                End Set
            End Property

            ''' <summary>
            ''' Builds a manual entry. IsSystemPayment stays False and SystemPayInitializer keeps
            ''' its Tariff default, while PayDate and GUID pass through their property setters.
            ''' </summary>
            Public Sub New(ByVal _PayDate As DateTime, ByVal _PaySize As Single, ByVal _Comment As String, ByVal _Parent As User, ByVal _GUID As Integer, ByVal _PeriodType As ScheduledPayingPeriod)
                Me.PayDate = _PayDate
                Me.PaySize = _PaySize
                Me.Comment = _Comment
                Me.Parent = _Parent
                Me.GUID = _GUID
                Me.PeriodType = _PeriodType
            End Sub

            Public Sub New(ByVal _PayDate As DateTime, ByVal _PaySize As Single, ByVal _Parent As User, ByVal _GUID As Integer, ByVal _SystemPayInitializer As ScheduledPayingServiceInitializer, ByVal _DstGUID As Long, ByVal _PrevGUID As Long, ByVal _SystemPayAction As ScheduledPayingServiceAction, ByVal _Part As Boolean, ByVal _Changed As Boolean, ByVal _ThisIsPersonalFee As Boolean, ByVal _Locked As Boolean, Optional ByVal _FromManualDisable As Boolean = False)
                ' Marks the entry as a system payment, which the manual constructor never does.
                Me.IsSystemPayment = True
                Me.PayDate = _PayDate
                Me.PaySize = _PaySize
                Me.Parent = _Parent
                Me.GUID = _GUID
                ' The initializer is assigned before DstGUID, so the DstGUID setter can already
                ' fill Tag for Service entries.
                Me.SystemPayInitializer = _SystemPayInitializer
                Me.DstGUID = _DstGUID
                Me.SystemPayAction = _SystemPayAction
                Me.Part = _Part
                Me.Changed = _Changed
                Me.ThisIsPersonalFee = _ThisIsPersonalFee
                Me.Locked = _Locked
                Me.FromManualDisable = _FromManualDisable
            End Sub
        End Class

        ''' <summary>
        ''' Holds a personal fee override for one service, matched by DstGUID, together with its
        ''' algorithm and planned disable settings.
        ''' </summary>
        Friend Class ServicesPersonalFee
            Friend DstGUID As Long = 0
            Friend PersonalFee As Single = 0
            Friend PersonalFeeAlgoritm As CurServiceInfo.PersonalFeeAlgoritmType = CurServiceInfo.PersonalFeeAlgoritmType.AsInService
            Friend PersonalFeePlaneDisable As Boolean
            ''' <summary>
            ''' The default of one month from today is computed at construction, but the constructor
            ''' always overwrites it with its argument.
            ''' </summary>
            Friend PersonalFeeDisableTime As Date = Today.AddMonths(1)
            Public Sub New(ByVal DstGUID_ As Long, ByVal PersonalFee_ As Single, ByVal PersonalFeeAlgoritm_ As CurServiceInfo.PersonalFeeAlgoritmType, ByVal PersonalFeePlaneDisable_ As Boolean, ByVal PersonalFeeDisableTime_ As DateTime)
                Me.DstGUID = DstGUID_
                PersonalFee = PersonalFee_
                PersonalFeeAlgoritm = PersonalFeeAlgoritm_
                PersonalFeePlaneDisable = PersonalFeePlaneDisable_
                PersonalFeeDisableTime = PersonalFeeDisableTime_
            End Sub
        End Class

        ''' <summary>
        ''' Pairs received and transmitted counters with the TikGUID they belong to. The -1 defaults
        ''' are always replaced by the constructor.
        ''' </summary>
        Friend Class TrafficAndTiks
            Friend TikGUID As Long = 0
            Friend Rx As Decimal = -1
            Friend Tx As Decimal = -1
            Public Sub New(ByVal Rx_ As Decimal, ByVal Tx_ As Decimal, ByVal TikGUID_ As Long)
                Me.TikGUID = TikGUID_
                Me.Rx = Rx_
                Me.Tx = Tx_
            End Sub
        End Class

        ''' <summary>
        ''' Plain holder for an ID and a URL string.
        ''' </summary>
        Friend Class ProstoPlaylistInfo
            Friend ID As String = ""
            Friend URL As String = ""
            Public Sub New(ByVal ID_ As String, ByVal URL_ As String)
                ID = ID_
                URL = URL_
            End Sub
        End Class

        ''' <summary>
        ''' Plain holder for an ID, a login and a password string.
        ''' </summary>
        Friend Class ProstoUserInfo
            Friend ID As String = ""
            Friend Login As String = ""
            Friend Password As String = ""
            Public Sub New(ByVal ID_ As String, ByVal Login_ As String, ByVal Password_ As String)
                ID = ID_
                Login = Login_
                Password = Password_
            End Sub
        End Class

        ''' <summary>
        ''' Links an integer IP value to its pool GUID and the GUID of a parent IP object. All
        ''' fields default to -1 and are set by the constructor.
        ''' </summary>
        Friend Class IPandPoolInfo
            Friend IP_INT As Integer = -1
            Friend PoolGUID As Long = -1
            Friend ParentIPobj As Long = -1
            Public Sub New(ByVal IP_INT_ As Integer, ByVal PoolGUID_ As Long, ByVal ParentIPobj_ As Long)
                IP_INT = IP_INT_
                PoolGUID = PoolGUID_
                ParentIPobj = ParentIPobj_
            End Sub
        End Class

        ''' <summary>
        ''' Repeat schedule of a planned charge: a single time, every day or every month.
        ''' </summary>
        Friend Enum ScheduledPayingPeriod
            Once
            Dayly
            Monthly
        End Enum

        ''' <summary>
        ''' Tells the processing code what kind of action a system payment performs.
        ''' </summary>
        Friend Enum ScheduledPayingServiceAction
            ProcessFee
            PortPay
            Recalculate
            RecalculatePort
            DelayedFee
            Turbo
            Reservation
        End Enum

        ''' <summary>
        ''' Records which source created a system payment. Service entries get special handling in
        ''' the DstGUID setter.
        ''' </summary>
        Friend Enum ScheduledPayingServiceInitializer
            Tariff
            Service
            PromisedPayment
            PromisedPaymentFee
            TurboFee
            Reservation
        End Enum

        Friend Enum PersonalFeeOrCreditAlgoritmType
            AsInTariff
            PercentOf
            Absolute
            Discount
        End Enum

        ''' <summary>
        ''' Money and StatusON are written straight to their underscore fields rather than through
        ''' any property, and NoChangeMoneyAction is set to True.
        ''' </summary>
        Public Sub New(ByVal FeeDate_ As DateTime, ByVal PrevConnectionEstablishedAt_ As DateTime, ByVal ConnectionEstablishedAt_ As DateTime, _
                       ByVal PrevTraffic_ As Decimal, ByVal Money_ As Single, ByVal StatusON_ As Boolean, _
                       ByVal TopRx_ As Long, ByVal TopTx_ As Long, _
                       ByVal Priority_ As Integer, ByVal UseTimeBilling_ As Boolean, _
                       ByVal BurstProz_ As Integer, ByVal BurstTime_ As Integer, _
                       ByVal LastCashAdd_ As DateTime, ByVal CreationDate_ As DateTime, ByVal Parent_ As User)
            Parent = Parent_
            ' Group and Tarif start as NullGroup and NullTarif, so code such as the FixedMAC
            ' getter can read them before real values are assigned.
            Group = NullGroup
            PrevConnectionEstablishedAt = PrevConnectionEstablishedAt_
            ConnectionEstablishedAt = ConnectionEstablishedAt_
            NoChangeMonthPay = False
            NoChangeMoneyAction = True
            _Money = Money_
            NoChangeMonthPay = False
            _StatusON = StatusON_
            TopRx = TopRx_
            TopTx = TopTx_
            Priority = Priority_
            Tarif = NullTarif
            UseTimeBilling = UseTimeBilling_
            BurstProz = BurstProz_
            BurstTime = BurstTime_
            FeeDate = FeeDate_
            LastCashAdd = LastCashAdd_
            CreationDate = CreationDate_
        End Sub

        ''' <summary>
        ''' A shallow copy: Parent, Group and Tarif references are shared with the clone.
        ''' </summary>
        Public Function Clone() As Object Implements ICloneable.Clone
            Return MemberwiseClone()
        End Function
    End Class

    Partial Class AutorizeSettings
        Implements ICloneable

        Friend PrevOut As Integer
        Friend Accs As Integer
        Friend ClientIntHash As Integer
        Friend ClientUPIntHash As Integer
        Friend _Client As String
        Friend ClientUP As String
        Friend _ShortGUID As Long
        Private _ShortGUID2 As Integer
        Friend NoAction As Boolean
        Friend LoginHash As String
        Friend LoginIntHash As Integer
        Friend LoginUPIntHash As Integer
        Friend PassHash As String
        Friend _Login As String
        Friend LoginUP As String

        Private _Pass As String

        ''' <summary>
        ''' Each instance creates its own list, but Clone copies only the reference, so the original
        ''' and the clone edit the same IP/MAC list.
        ''' </summary>
        Friend IP_MAC As New List(Of Settings.IP_MAC_Info)
        Friend _StartDate As DateTime
        Friend _Date1 As String
        Friend _StopDate As DateTime
        Friend _Date2 As String
        Friend LastDaysAddInitiator As Long
        Friend ChangeEnabledParentGUID As Long
        Friend EnabledComment As String = ""
        Friend _Enabled As Boolean
        Friend PrevIP As String
        Private _HotSpot As Boolean
        Private _DialIn As Boolean
        Private _DialInName As String

        Friend Interface_UP As String
        Private _InterfaseName As String
        Friend Parent As User
        Friend IgnoreARP_IP As Boolean

        ''' <summary>
        ''' MemberwiseClone also shares Parent and IP_MAC with the copy.
        ''' </summary>
        Friend Function Clone() As Object
            Return Me.MemberwiseClone
        End Function

        ''' <summary>
        ''' The interface method forwards to the Friend Clone, so both calls return the same kind of
        ''' shallow copy.
        ''' </summary>
        Private Function ICloneable_Clone() As Object Implements ICloneable.Clone
            Return Clone()
        End Function

        Friend ReadOnly Property AccsMAX As Integer
            Get
                ' Finds the highest Acc_index, stores it in Accs and returns one more. For indexes
                ' 0, 2 and 1, Accs becomes 2 and the result is 3; an empty list gives Accs 0 and a
                ' result of 1. Reading the property therefore changes Accs.
                Dim AccsR As Integer = 0
                Try
                    For I = Me.IP_MAC.Count - 1 To 0 Step -1
                        If Me.IP_MAC.Item(I).Acc_index > AccsR Then AccsR = Me.IP_MAC.Item(I).Acc_index
                    Next
                    Me.Accs = AccsR
                Catch ex As Exception
                    ' If the scan throws, Accs keeps its previous value, and that value plus one
                    ' is returned.
                    ErrorToLog(ex, "", False, False, False)
                End Try
                Return (Me.Accs + 1)
            End Get
        End Property

    End Class

End Class
End Namespace
