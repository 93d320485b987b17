Imports System.Collections.ObjectModel

Namespace ZentaLia
Partial Class User
    Implements ICloneable
    Friend Partial Class BillingInfo
        Implements ICloneable
        ''' <summary>
        ''' The result is a count of seconds. It follows the tariff's fee-time mode, and any error
        ''' or unmatched mode falls back to the global value.
        ''' </summary>
        Friend ReadOnly Property FeeDivSecs2 As Integer
            Get
                Try
                    Select Case Tarif.TarifFeeTime
                        Case Settings.TarifInfo.TarifFeeTimeType.ModeDefault
                            Return Core_Base.MyParams.FeeDivSecs2
                        Case Settings.TarifInfo.TarifFeeTimeType.AsPrevPayment
                            ' This counts back from a full day, e.g. PaymentMinutes = 90 gives
                            ' 86400 - 5400 = 81000.
                            Return 86400 - PaymentMinutes * 60
                        Case Settings.TarifInfo.TarifFeeTimeType.SelectTime
                            Return Tarif.FeeDivSecs2
                    End Select
                Catch ex As Exception
                    Core_Base.ErrorToLog(ex, "", False, False, False)
                End Try
                Return Core_Base.MyParams.FeeDivSecs2
            End Get
        End Property
        Friend Property TurboStartIn As Date
            Get
                Return _TurboStartIn
            End Get
            Set(value As Date)
                ' Assigning the current value again does nothing, so StopTurbo is not called a
                ' second time.
                If value <> _TurboStartIn Then
                    If value = Date.MinValue Then
                        ' The field is cleared before StopTurbo runs, so StopTurbo already sees
                        ' the cleared start date.
                        _TurboStartIn = value
                        Core_Base.StopTurbo(Parent, 0, Core_Base.InitiatorType.Auto, True)
                    End If
                    _TurboStartIn = value
                End If
            End Set
        End Property
        Friend Property DelayedPayStartIn As Date
            Get
                Return _DelayedPayStartIn
            End Get
            Set(value As Date)
                _DelayedPayStartIn = value
            End Set
        End Property
        Friend Property DelayedPayPrevSize As Single
            Get
                Return _DelayedPayPrevSize
            End Get
            Set(value As Single)
                _DelayedPayPrevSize = value
            End Set
        End Property
        ''' <summary>
        ''' Holds at most one entry per ParentTik. Callers change it only through
        ''' AddLanFromBallance.
        ''' </summary>
        Friend Property _LanFromBallance As List(Of User.BillingInfo.LansAndTiks) = New List(Of User.BillingInfo.LansAndTiks)
        Friend ReadOnly Property LanFromBallance As ReadOnlyCollection(Of User.BillingInfo.LansAndTiks)
            Get
                SyncLock _LanFromBallance
                    ' AsReadOnly wraps the live list rather than copying it, so later changes show
                    ' through the returned collection.
                    Return _LanFromBallance.AsReadOnly()
                End SyncLock
            End Get
        End Property
        ''' <summary>
        ''' This upserts by router GUID, and an empty interface name removes that router's entry. A
        ''' Nothing interface throws on Length, and the error is logged.
        ''' </summary>
        Friend Sub AddLanFromBallance(GUID As Long, Dstinterface As String)
            Try
                SyncLock _LanFromBallance
                    ' Walks backwards so RemoveAt cannot shift entries that are still unvisited.
                    For i As Integer = _LanFromBallance.Count - 1 To 0 Step -1
                        If _LanFromBallance(i).ParentTik = GUID Then
                            If Dstinterface.Length > 0 Then
                                _LanFromBallance(i).DstInterface = Dstinterface
                            Else
                                _LanFromBallance.RemoveAt(i)
                            End If
                            Return
                        End If
                    Next
                    If Dstinterface.Length > 0 Then _LanFromBallance.Add(New User.BillingInfo.LansAndTiks(GUID, Dstinterface))
                End SyncLock
            Catch ex As Exception
                Core_Base.ErrorToLog(ex, "", False, False, False)
            End Try
        End Sub
        ''' <summary>
        ''' Returns "" when the router has no entry or when the lookup fails.
        ''' </summary>
        Friend Function GetLanFromBallance(GUID As Long) As String
            Try
                SyncLock _LanFromBallance
                    For i As Integer = _LanFromBallance.Count - 1 To 0 Step -1
                        If _LanFromBallance(i).ParentTik = GUID Then Return _LanFromBallance(i).DstInterface
                    Next
                End SyncLock
            Catch ex As Exception
                Core_Base.ErrorToLog(ex, "", False, False, False)
            End Try
            Return ""
        End Function
        Friend ReadOnly Property PrevLanFromBallance As ReadOnlyCollection(Of User.BillingInfo.LansAndTiks)
            Get
                SyncLock _PrevLanFromBallance
                    Return _PrevLanFromBallance.AsReadOnly()
                End SyncLock
            End Get
        End Property
        ''' <summary>
        ''' Works the same as AddLanFromBallance, but on the previous-interface list.
        ''' </summary>
        Friend Sub AddPrevLanFromBallance(GUID As Long, Dstinterface As String)
            Try
                SyncLock _PrevLanFromBallance
                    For i As Integer = _PrevLanFromBallance.Count - 1 To 0 Step -1
                        If _PrevLanFromBallance(i).ParentTik = GUID Then
                            If Dstinterface.Length > 0 Then
                                _PrevLanFromBallance(i).DstInterface = Dstinterface
                            Else
                                _PrevLanFromBallance.RemoveAt(i)
                            End If
                            Return
                        End If
                    Next
                    If Dstinterface.Length > 0 Then _PrevLanFromBallance.Add(New User.BillingInfo.LansAndTiks(GUID, Dstinterface))
                End SyncLock
            Catch ex As Exception
                Core_Base.ErrorToLog(ex, "", False, False, False)
            End Try
        End Sub
        Friend Function GetPrevLanFromBallance(GUID As Long) As String
            Try
                SyncLock _PrevLanFromBallance
                    For i As Integer = _PrevLanFromBallance.Count - 1 To 0 Step -1
                        If _PrevLanFromBallance(i).ParentTik = GUID Then Return _PrevLanFromBallance(i).DstInterface
                    Next
                End SyncLock
            Catch ex As Exception
                Core_Base.ErrorToLog(ex, "", False, False, False)
            End Try
            Return ""
        End Function
        Friend Property NextTarif As Long
            Get
                Return _NextTarif
            End Get
            Set(value As Long)
                _NextTarif = value
            End Set
        End Property
        Friend Property NextTarifChangeDate As Date
            Get
                ' When the change is tied to payment time, the stored date is ignored and the next
                ' fee date is computed instead.
                If NextTariffAtPayTime Then
                    Return Core_Base.BG_Fee.GetRealNextFeeDate(Parent)
                Else
                    Return _NextTarifChangeDate
                End If
            End Get
            Set(value As Date)
                _NextTarifChangeDate = value
            End Set
        End Property
        Friend Property LastCashAdd As Date
            Get
                Return _LastCashAdd
            End Get
            Set(value As Date)
                _LastCashAdd = value
                ' A balance change clears the unblock flags so the unblock check runs again. This
                ' is skipped before initialization, so loading saved data keeps them.
                If Core_Base.MyParams.Initialized Then
                    AfterUnblockActions = False
                    UnblockProcessed = False
                    CheckUnblockAfterChangeBalance = False
                End If
            End Set
        End Property
        Friend Property LastCashChange As Date
            Get
                Return _LastCashChange
            End Get
            Set(value As Date)
                _LastCashChange = value
                If Core_Base.MyParams.Initialized Then
                    AfterUnblockActions = False
                    UnblockProcessed = False
                    CheckUnblockAfterChangeBalance = False
                End If
            End Set
        End Property
        Friend Property TelegramUserID As Long
            Get
                Return _TelegramUserID
            End Get
            Set(value As Long)
                ' Only a real change pushes an update. Before initialization the value is just
                ' stored.
                If Not value = _TelegramUserID Then
                    _TelegramUserID = value
                    If Core_Base.MyParams.Initialized Then
                        Dim users As New List(Of User)
                        users.Add(Parent)
                        JsonConversionExtensions.UpdateSMSservicePayment(users)
                    End If
                End If
            End Set
        End Property
        Friend Property TelegramGoodUser As Boolean
            Get
                Return _TelegramGoodUser
            End Get
            Set(value As Boolean)
                If Not value = _TelegramGoodUser Then
                    _TelegramGoodUser = value
                    If Core_Base.MyParams.Initialized Then
                        Dim users As New List(Of User)
                        users.Add(Parent)
                        JsonConversionExtensions.UpdateSMSservicePayment(users)
                    End If
                End If
            End Set
        End Property
        Friend Property SendToTelegram As Boolean
            Get
                Return _SendToTelegram
            End Get
            Set(value As Boolean)
                Try
                    ' This runs on every False assignment, even when already False. It deletes the
                    ' row and sets TelegramUserID to -1, and that setter can push its own update.
                    If Not value And Core_Base.MyParams.Initialized Then
                        Core_Base.AddToSQLStack("DELETE FROM `telegram_users` WHERE `shortguid2` = " & CStr(Parent.Autorize.ShortGUID2) & ";", False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
                        TelegramUserID = -1
                    End If
                    If Not value = _SendToTelegram Then
                        _SendToTelegram = value
                        If Core_Base.MyParams.Initialized Then
                            Dim users As New List(Of User)
                            users.Add(Parent)
                            JsonConversionExtensions.UpdateSMSservicePayment(users)
                        End If
                    End If
                Catch ex As Exception
                    Core_Base.ErrorToLog(ex, "", False, False, False)
                End Try
            End Set
        End Property
        Friend Property FixedMAC As Boolean
            Get
                ' The result is True if the stored flag is set, the user is a TIUser, or a tariff
                ' with a non-empty name requires a static MAC or its group uses a client ID.
                ' Errors return what was gathered before the failure.
                Dim result As Boolean = FixedMAC_
                Try
                    If Tarif.Name.Length > 0 Then
                        If Tarif.MakeStaticMACOnly Or Group.UseClientID Then result = True
                    End If
                    If TIUser Then Return True
                Catch ex As Exception
                    Core_Base.ErrorToLog(ex, "", False, False, False)
                End Try
                Return result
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
                ' Setting any of these flags to True stamps LastSendSMSByMoney, including the
                ' by-days ones. Setting a flag to False leaves the stamp alone.
                If Core_Base.MyParams.Initialized Then
                    If value Then LastSendSMSByMoney = Now
                End If
                _SMSFirstSend_ByDays = value
            End Set
        End Property
        Friend Property SMSSecondSend_ByDays As Boolean
            Get
                Return _SMSSecondSend_ByDays
            End Get
            Set(value As Boolean)
                If Core_Base.MyParams.Initialized Then
                    If value Then LastSendSMSByMoney = Now
                End If
                _SMSSecondSend_ByDays = value
            End Set
        End Property
        Friend Property SMSFirstSend_ByMoney As Boolean
            Get
                Return _SMSFirstSend_ByMoney
            End Get
            Set(value As Boolean)
                If Core_Base.MyParams.Initialized Then
                    If value Then LastSendSMSByMoney = Now
                End If
                _SMSFirstSend_ByMoney = value
            End Set
        End Property
        ''' <summary>
        ''' The value is stored as Boolean through CBool. Nothing becomes False, and a value CBool
        ''' cannot convert throws here.
        ''' </summary>
        Friend Property SMSSecondSend_ByMoney As Object
            Get
                Return _SMSSecondSend_ByMoney
            End Get
            Set(value As Object)
                If Core_Base.MyParams.Initialized Then
                    If CBool(value) Then LastSendSMSByMoney = Now
                End If
                _SMSSecondSend_ByMoney = CBool(value)
            End Set
        End Property
        Friend Partial Class ScheduledPayingInfo
            Implements ICloneable
            ''' <summary>
            ''' This is a shallow copy, so Parent and Tag are shared with the original.
            ''' </summary>
            Function Clone() As Object Implements ICloneable.Clone
                Return MemberwiseClone()
            End Function
            Public Property PayDate As Date
            Friend Property PlannedPaySize As Single
            Friend Property Parent As User
            Friend Tag As Object
            Friend Property DstGUID As Long
                Get
                    Return _DstGUID
                End Get
                Set
                    ' Tag is only refreshed when SystemPayInitializer is already Service. Assign
                    ' SystemPayInitializer before DstGUID.
                    If SystemPayInitializer = User.BillingInfo.ScheduledPayingServiceInitializer.Service Then
                        Tag = FindServiceIndexFromGUID(Value)
                    End If
                    _DstGUID = Value
                End Set
            End Property
            Friend Property Changed As Boolean
            Friend Property RevercePartFeeLogic As Boolean
            Friend Property FromCreate As Boolean
            Public Property GUID As Integer
                Get
                    Return _GUID
                End Get
                Set
                    ' Values outside 10000 to 9999999, including the default 0, are replaced by a
                    ' random seven-character digit string parsed as Integer.
                    If Value < 10000 Or Value > 9999999 Then
                        _GUID = CInt(Core_Base.GetRandomString(7, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9}))
                    Else
                        _GUID = Value
                    End If

                End Set
            End Property
        End Class
        Public Sub New(FeeDate_ As Date, PrevConnectionEstablishedAt_ As Date, ConnectionEstablishedAt_ As Date, PrevTraffic_ As Decimal, Money_ As Single, StatusON_ As Boolean, TopRx_ As Long, TopTx_ As Long, Priority_ As Integer, UseTimeBilling_ As Boolean, BurstProz_ As Integer, BurstTime_ As Integer, LastCashAdd_ As Date, CreationDate_ As Date, Parent_ As User)
            Parent = Parent_
            PrevConnectionEstablishedAt = PrevConnectionEstablishedAt_
            ConnectionEstablishedAt = ConnectionEstablishedAt_
            NoChangeMonthPay = False
            ' _Money and _StatusON are set through their fields, so their property setters do not
            ' run during construction.
            NoChangeMoneyAction = True
            _Money = Money_
            NoChangeMonthPay = False
            _StatusON = StatusON_
            TopRx = TopRx_
            TopTx = TopTx_
            Priority = Priority_
            ' Starts with NullTarif until a real tariff is assigned.
            Tarif = NullTarif
            UseTimeBilling = UseTimeBilling_
            BurstProz = BurstProz_
            BurstTime = BurstTime_
            FeeDate = FeeDate_
            ' This goes through the property, which resets the unblock flags only once MyParams is
            ' initialized.
            LastCashAdd = LastCashAdd_
            CreationDate = CreationDate_
            ' True when now is before StartDate or after StopDate. It keeps its default when
            ' Autorize is Nothing.
            If Not IsNothing(Parent.Autorize) Then _StopedByDates = (Now - Parent.Autorize.StartDate).TotalSeconds < 0 Or (Now - Parent.Autorize.StopDate).TotalSeconds > 0
        End Sub
        Public Overloads Function Clone() As Object Implements ICloneable.Clone
            ' This is a shallow copy, so the interface lists and Parent are shared with the
            ' original.
            Return MemberwiseClone()
        End Function
    End Class
End Class
End Namespace
