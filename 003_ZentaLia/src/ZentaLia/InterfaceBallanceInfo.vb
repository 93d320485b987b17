' Holds per-interface settings and live counters for one router connection: receive and transmit
' ceilings, optional per-hour ceilings, traffic totals and speeds, and an up/down state. The TopRx
' and TopTx setters keep _MaxLoad equal to the larger of the two ceilings. Changing Alive writes a
' log line and can queue an SMS, so Parent must be set before Alive is changed.
Namespace ZentaLia
Friend Class InterfaceBallanceInfo
    Public Property InterfaceName As String
    Get
        Return _InterfaceName
    End Get
        Set(value As String)
            _InterfaceName = value
            InterfaceNameUP = value.ToUpper
        End Set
    End Property
    Private _InterfaceName As String = ""
    Friend InterfaceNameUP As String = ""
    Friend IsWAN As Boolean
    Friend GUID As Long = 0
    Friend GatewayIP As String = ""
    Friend GatewayOption As Integer = 0
    Public UseTimeBilling As Boolean
    Friend Property IsVisible As Boolean
    Get
        Return _IsVisible
    End Get
        Set(value As Boolean)
            ' IsVisible2 is latched: once IsVisible is set True, assigning False later does not
            ' clear it.
            If value = True Then IsVisible2 = True
                _IsVisible = value
        End Set
    End Property
    ''' <summary>
    ''' This default is built from six empty arrays, and the constructor replaces it.
    ''' </summary>
    Public TimeBilling As New User.TimeBillingInfo({}, {}, {}, {}, {}, {})
    Private _IsVisible As Boolean
    Friend IsVisible2 As Boolean = True
    Friend ReadOnly Property CurTopRx As Long
    Get
        If UseTimeBilling Then
            ' Now.Hour, from 0 to 23, indexes TimeBilling's per-hour arrays. For example, at 14:30
            ' with Useds(14) True, the result is TopRx24h(14); with Useds(14) False, it is the
            ' base _TopRx.
            Dim curHours As Byte = Now.Hour
            Return If(Not TimeBilling.Useds(curHours), _TopRx, TimeBilling.TopRx24h(curHours))
        Else
            Return _TopRx
        End If
    End Get
    End Property
    Friend ReadOnly Property CurTopTx As Long
    Get
        If UseTimeBilling Then
            Dim curHours As Byte = Now.Hour
            ' This makes the same hour-based choice as CurTopRx, but for the transmit ceiling.
            Return If(Not TimeBilling.Useds(curHours), _TopTx, TimeBilling.TopTx24h(curHours))
        Else
                Return _TopTx
            End If
    End Get
    End Property
    Friend _TopRx As Long = 0
    Friend _TopTx As Long = 0
    Friend AllTrafIn As Decimal
    Friend AllTrafOut As Decimal
    Friend AllTrafIn2 As Decimal
    Friend AllTrafOut2 As Decimal
    Friend SpeedIn As Decimal
    Friend SpeedOut As Decimal
    Friend SpeedIn2 As Decimal
    Friend SpeedOut2 As Decimal
    Private _Tarif As Long = 0
    Friend _MaxLoad As Long = 0
    Public _Alive As Boolean = True
    Friend Property TopRx As Long
    Get
        Return _TopRx
    End Get
    Set(value As Long)
        _TopRx = value
        ' The new TopRx is compared with the current TopTx. For example, with TopRx 5 and TopTx 8,
        ' _MaxLoad becomes 8.
        _MaxLoad = If(TopRx > TopTx, TopRx, TopTx)
    End Set
    End Property
    Friend Property TopTx As Long
    Get
        Return _TopTx
    End Get
    Set(value As Long)
        _TopTx = value
        _MaxLoad = If(TopRx > TopTx, TopRx, TopTx)
    End Set
    End Property

    Friend Parent As Settings.Connection
    Friend ReadOnly Property MaxLoad As Long
    Get
        ' When both ceilings are 0, MaxLoad reads as 1000000, so callers never receive zero.
        Return If(_MaxLoad = 0, 1000000, _MaxLoad)
    End Get
    End Property
    Public Property Alive As Boolean
        Get
            Return _Alive
        End Get
        Set(value As Boolean)
            Try
                ' Logging and notification happen only on an actual change; assigning the same
                ' value just stores it again.
                If Not _Alive = value Then
                    Dim msg As String = "[" & Parent.IP & "] " & String.Format(Strings(773), InterfaceName) & " " & If(value = True, Strings(774), Strings(775)) & "."
                    WriteToLog(msg)
                    Dim MasterInfo_ As Settings.MasterInfo = FindMasterFromGUID(Parent.NotificationToMaster)
                    If Not IsNothing(MasterInfo_) Then
                        ' The message is only added to MyParams.SMS_Stack here. The recipient
                        ' comes from the master found through Parent.NotificationToMaster.
                        MyParams.SMS_Stack.Add(New Settings.SMS_SEND_INFO(0, msg, FindClientLinkedToMasterGUID(MasterInfo_.GUID), 0, MasterInfo_.Tel, True, Now, True, -1, MyParams.SMS_To_Master_OnlyToMessangers, False, False))
                    End If
                End If
                ' If building the message, logging or queuing throws, the catch skips this line,
                ' so _Alive keeps its old value.
                _Alive = value
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
        End Set
    End Property
    Public Sub New(InterfaceName_ As String, TopRx_ As Long, TopTx_ As Long, TarifGUID_ As Long, IsWAN_ As Boolean, IsVisible_ As Boolean, TimeBilling_ As User.TimeBillingInfo, UseTimeBilling_ As Boolean, GUID_ As Long, GatewayIP_ As String, GatewayOption_ As Integer, Parent_ As Settings.Connection)
        MyBase.New()
        InterfaceName = InterfaceName_
        TopRx = TopRx_
        ' TopRx is set before TopTx, so once both setters have run, _MaxLoad reflects both values.
        TopTx = TopTx_
        IsWAN = IsWAN_
        IsVisible = IsVisible_
        TimeBilling = TimeBilling_
        UseTimeBilling = UseTimeBilling_
        GUID = GUID_
        ' GUIDs below 9999, including 0 and negative values, are replaced by a 15-digit random
        ' number.
        If GUID < 9999 Then
            GUID = GetRandomString(15, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
        End If
        GatewayIP = GatewayIP_
        GatewayOption = GatewayOption_
        Parent = Parent_
    End Sub

End Class
End Namespace
