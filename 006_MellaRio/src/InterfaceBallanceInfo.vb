''' <summary>
''' Describes one router interface used for load balancing: its base receive and transmit limits,
''' traffic and speed counters, gateway settings, visibility and alive state. Setting TopRx or TopTx
''' refreshes the cached larger limit that MaxLoad reports. When UseTimeBilling is on, CurTopRx and
''' CurTopTx choose between the base limit and a per-hour limit from TimeBilling.
''' </summary>
Class InterfaceBallanceInfo
    Private _InterfaceName As String = ""
    Friend InterfaceNameUP As String = ""
    Friend IsWAN As Boolean
    Friend GUID As Long = 0
    Friend GatewayIP As String = ""
    Friend GatewayOption As Integer = 0
    Public UseTimeBilling As Boolean
    Public TimeBilling As New User.TimeBillingInfo(New Single(-1, -1) {}, New Single(-1, -1) {}, New Single(-1, -1) {}, {}, New Boolean(-1, -1) {})
    Private _IsVisible As Boolean
    Friend IsVisible2 As Boolean = True
    Friend Property IsVisible() As Boolean
        Get
            Return _IsVisible
        End Get
        Set(ByVal value As Boolean)
            ' Turning visibility on also raises IsVisible2, but turning it off leaves IsVisible2
            ' untouched.
            If value Then IsVisible2 = True
            _IsVisible = value
        End Set
    End Property
    Friend ReadOnly Property CurTopRx() As Long
        Get
            Try
                If UseTimeBilling = True Then
                    Dim h As Integer = Now.Hour
                    ' DayOfWeek counts Sunday as 0, so subtracting one and wrapping -1 to 6
                    ' numbers the days from Monday as 0 to Sunday as 6. For example, Tuesday at
                    ' 14:30 reads slot (1, 14).
                    Dim d As Integer = Now.DayOfWeek - 1
                    If d < 0 Then d = 6
                    ' A zero priority in that slot means no override, so the base _TopRx limit
                    ' applies.
                    Return If(TimeBilling.Priority24h(d, h) = 0, _TopRx, TimeBilling.TopRx24h(d, h))
                Else
                    Return _TopRx
                End If
            Catch ex As Exception
                ' Any failure, such as an index outside the TimeBilling tables, is logged, and the
                ' base limit is then returned below.
                Core.ErrorToLog(ex, "", False, False)
            End Try
            Return _TopRx
        End Get
    End Property
    Friend ReadOnly Property CurTopTx() As Long
        Get
            Try
                If UseTimeBilling = True Then
                    Dim h As Integer = Now.Hour
                    Dim d As Integer = Now.DayOfWeek - 1
                    If d < 0 Then d = 6
                    ' Uses the same day and hour slot and the same zero-priority fallback as
                    ' CurTopRx, applied to the transmit limits.
                    Return If(TimeBilling.Priority24h(d, h) = 0, _TopTx, TimeBilling.TopTx24h(d, h))
                Else
                    Return _TopTx
                End If
            Catch ex As Exception
                Core.ErrorToLog(ex, "", False, False)
            End Try
            Return _TopTx
        End Get
    End Property
    ''' <summary>
    ''' Writing these fields directly skips the _MaxLoad refresh that the TopRx and TopTx setters
    ''' perform.
    ''' </summary>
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
    Friend Property TopRx() As Long
        Get
            Return _TopRx
        End Get
        Set(ByVal value As Long)
            _TopRx = value
            ' _MaxLoad is the larger of the two limits: TopRx 5000 with TopTx 8000 gives 8000.
            _MaxLoad = If(TopRx > TopTx, TopRx, TopTx)
        End Set
    End Property
    Friend Property TopTx() As Long
        Get
            Return _TopTx
        End Get
        Set(ByVal value As Long)
            _TopTx = value
            _MaxLoad = If(TopRx > TopTx, TopRx, TopTx)
        End Set
    End Property
    Public Property InterfaceName As String
        Get
            Return _InterfaceName
        End Get
        Set(value As String)
            _InterfaceName = value
            InterfaceNameUP = value.ToUpper
        End Set
    End Property
    Friend ReadOnly Property MaxLoad() As Long
        Get
            ' A zero _MaxLoad, for example when both limits are 0, is reported as 1000000 rather
            ' than 0.
            Return If(_MaxLoad = 0, 1000000, _MaxLoad)
        End Get
    End Property
    Public Property Alive As Boolean
        Get
            Return _Alive
        End Get
        Set(value As Boolean)
            ' Only a real change of state is logged. The message is built from Core.Strings(773)
            ' with the interface name, followed by Core.Strings(774) when the interface becomes
            ' alive or Core.Strings(775) when it does not.
            If Not _Alive = value Then Core.WriteToLog(String.Format(Core.Strings(773), InterfaceName) & " " & If(value, Core.Strings(774), Core.Strings(775)) & ".")
            _Alive = value
        End Set
    End Property
    Public Sub New(ByVal InterfaceName_ As String, ByVal TopRx_ As Long, ByVal TopTx_ As Long, ByVal TarifGUID_ As Long, ByVal IsWAN_ As Boolean, ByVal IsVisible_ As Boolean, ByVal TimeBilling_ As User.TimeBillingInfo, ByVal UseTimeBilling_ As Boolean, ByVal GUID_ As Long, ByVal GatewayIP_ As String, GatewayOption_ As Integer)
        InterfaceName = InterfaceName_
        ' TopRx is set before TopTx, so _MaxLoad covers both limits only after the second setter
        ' has run.
        TopRx = TopRx_
        TopTx = TopTx_
        IsWAN = IsWAN_
        IsVisible = IsVisible_
        TimeBilling = TimeBilling_
        UseTimeBilling = UseTimeBilling_
        GUID = GUID_
        ' GUIDs below 9999 are replaced by a value from Core.GetRandomString asked for 15 digits.
        If GUID < 9999 Then GUID = Core.GetRandomString(15, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
        GatewayIP = GatewayIP_
        GatewayOption = GatewayOption_
    End Sub

    ''' <summary>
    ''' The form the server's interface reader (SaveLoadCore2.GetInterfaceFromXML) builds one
    ''' with: its router is the one whose list the caller puts it in.
    ''' </summary>
    Public Sub New(ByVal InterfaceName_ As String, ByVal TopRx_ As Long, ByVal TopTx_ As Long, ByVal TarifGUID_ As Long, ByVal IsWAN_ As Boolean, ByVal IsVisible_ As Boolean, ByVal TimeBilling_ As User.TimeBillingInfo, ByVal UseTimeBilling_ As Boolean, ByVal GUID_ As Long, ByVal GatewayIP_ As String, GatewayOption_ As Integer, ParentConnection As Settings.Connection)
        Me.New(InterfaceName_, TopRx_, TopTx_, TarifGUID_, IsWAN_, IsVisible_, TimeBilling_, UseTimeBilling_, GUID_, GatewayIP_, GatewayOption_)
    End Sub
End Class
