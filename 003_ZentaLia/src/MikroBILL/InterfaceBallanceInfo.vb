Namespace ZentaLia
''' <summary>
''' Holds one router interface's speed limits, hourly schedule, traffic counters and up/down state.
''' It also sends a notice when the link state changes.
''' </summary>
Class InterfaceBallanceInfo
    ''' <summary>
    ''' Имя интерфейса
    ''' </summary>
    Public Property InterfaceName As String
        Set(value As String)
            _InterfaceName = value
            ' Upper-case copy kept in step with the name for case-insensitive matching. Assigning
            ' Nothing throws here.
            InterfaceNameUP = value.ToUpper
        End Set
        Get
            Return _InterfaceName
        End Get
    End Property
    Private _InterfaceName As String = ""
    Friend InterfaceNameUP As String = ""
    ''' <summary>
    ''' Если тру, то интерфейс это WAN порт и трафик будем считать со стороны Tx, ибо WAN ресивит всё входящее, и таким образом и вха/исх трафик на абоненте инвертирован от обычного
    ''' </summary>
    Friend IsWAN As Boolean
    Friend Property TopRx As Long
        Set(value As Long)
            _TopRx = value
            ' Both setters recompute _MaxLoad, so it always holds the larger of the two limits
            ' whichever is set first.
            _MaxLoad = If(Me.TopRx > Me.TopTx, Me.TopRx, Me.TopTx)
        End Set
        Get
            Return _TopRx
        End Get
    End Property

    Friend Property TopTx As Long
        Set(value As Long)
            _TopTx = value
            _MaxLoad = If(Me.TopRx > Me.TopTx, Me.TopRx, Me.TopTx)
        End Set
        Get
            Return _TopTx
        End Get
    End Property

    ''' <summary>
    ''' Возвращает TopRx если не включён UseTimeBilling, иначе возвращает лимит для текущего времени
    ''' </summary>
    Friend ReadOnly Property CurTopRx As Long
        Get

            If Me.UseTimeBilling = True Then
                Dim closestHour = Now.Hour 'данные хранятся ровно с часами
                ' DayOfWeek counts Sunday as 0, so Sunday gives -1 and is moved to 6. Wednesday
                ' (3) gives row 2.
                Dim number = Now.DayOfWeek - 1 'номер дня недели, начинается с Пн =0 , Вс =6
                If number < 0 Then number = 6
                ' The table is indexed (day 0..6, hour 0..23), so UseTimeBilling needs a
                ' TimeBilling of at least 7x24. The default instance has empty arrays. An hour not
                ' marked in Useds falls back to the flat limit.
                Return If(Me.TimeBilling.Useds(number, closestHour) = False, Me._TopRx, Me.TimeBilling.TopRx24h(number, closestHour)) 'сведения берём из ближайшего часа, ниже часа которого сейчас настало 

            Else
                Return Me._TopRx
            End If
        End Get
    End Property
    ''' <summary>
    ''' Возвращает TopTx если не включён UseTimeBilling, иначе возвращает лимит для текущего времени
    ''' </summary>
    Friend ReadOnly Property CurTopTx As Long
        Get
            If Me.UseTimeBilling = True Then
                Dim closestHour = Now.Hour 'данные хранятся ровно с часами
                Dim number = Now.DayOfWeek - 1 'номер дня недели, начинается с Пн =0 , Вс =6
                If number < 0 Then number = 6
                ' Same lookup as CurTopRx, over the Tx tables.
                Return If(Me.TimeBilling.Useds(number, closestHour) = False, Me._TopTx, Me.TimeBilling.TopTx24h(number, closestHour)) 'сведения берём из ближайшего часа, ниже часа которого сейчас настало 

            Else
                Return Me._TopTx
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

    Friend ReadOnly Property MaxLoad As Long
        Get

            ' Zero means no limit was set, and 1000000 is returned instead, so MaxLoad never
            ' returns 0.
            Return If(_MaxLoad = 0, 1000000, _MaxLoad)
        End Get
    End Property


    ''' <summary>
    ''' Используется для определения 2 типов ошибки скоростного тарифа. Первый раз когда тариф занижается вследствии наличия флага, а второй, когда тариф оплачен и скорость вернулась в тарифную
    ''' </summary>
    Friend Property IsVisible As Boolean
        Set(value As Boolean)
            ' IsVisible2 is only ever raised here. Setting IsVisible to False leaves it as it was.
            If value = True Then Me.IsVisible2 = True
            _IsVisible = value
        End Set
        Get
            Return _IsVisible
        End Get
    End Property
    Private _IsVisible As Boolean
    Friend IsVisible2 As Boolean = True

    Friend GUID As Long = 0 'guid интерфейса в тарифном плане
    Friend GatewayIP As String = "" 'ip gateway для этого интерфейса в таблице арп или в миксе
    Friend GatewayOption As Integer = 0 'метод проверки онлайна
    Friend Address As String = "" 'локальный адрес панели

    Public UseTimeBilling As Boolean 'используется ли тарификация по времени для интерфейса
    ''' <summary>
    ''' Empty arrays only. Reading a slot through CurTopRx/CurTopTx fails until a sized instance is
    ''' assigned.
    ''' </summary>
    Public TimeBilling As New User.TimeBillingInfo(New Single(-1, -1) {}, New Single(-1, -1) {}, New Single(-1, -1) {}, New String(-1, -1) {}, New String() {}, New Boolean(-1, -1) {}, New Boolean(-1, -1) {})
    Friend LastBalancePriority As Single = 1 'присваиваивается при последнем расчете приоритета

    Public tmAlive As Boolean = True 'контроль переполнения 30 секунд
    Public _Alive As Boolean = True 'показывает исправность и доступность подключения

    Public Property Alive() As Boolean
        Set(value As Boolean)
            Try
                ' A notice is logged and queued only on a real change, so repeating the same value
                ' sends nothing.
                If Me._Alive <> value Then
                    Dim msg = "[" & Me.Parent.IP & "] " & String.Format(Core_Base.Strings(773), Me.InterfaceName) & " " & If(value = True, Core_Base.Strings(774), Core_Base.Strings(775)) & "."
                    WriteToLog(msg, False)
                    Dim findMas = FindMasterFromGUID(Me.Parent.NotificationToMaster)
                    ' The SMS goes out only when Parent.NotificationToMaster resolves to a master.
                    ' Otherwise the change is only logged.
                    If Not IsNothing(findMas) Then
                        Dim SMSInfo As New Settings.SMS_SEND_INFO(0, msg, FindClientLinkedToMasterGUID(findMas.GUID), 0, findMas.Tel, True, Now, True, -1, MyParams.SMS_To_Master_OnlyToMessangers, False, False)
                        MyParams.SMS_Stack.Add(SMSInfo)
                    End If
                End If
                Me._Alive = value
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try

        End Set
        Get
            Return Me._Alive
        End Get
    End Property



    Friend Parent As Settings.Connection

    Public Sub New(ByVal InterfaceName_ As String, ByVal TopRx_ As Long, ByVal TopTx_ As Long, ByVal TarifGUID_ As Long, ByVal IsWAN_ As Boolean, ByVal IsVisible_ As Boolean, ByVal TimeBilling_ As User.TimeBillingInfo, ByVal UseTimeBilling_ As Boolean, ByVal GUID_ As Long, ByVal GatewayIP_ As String, ByVal GatewayOption_ As Integer, ByVal Parent_ As Settings.Connection)
        Me.InterfaceName = InterfaceName_
        Me.TopRx = TopRx_
        Me.TopTx = TopTx_
        Me.IsWAN = IsWAN_
        Me.IsVisible = IsVisible_
        Me.TimeBilling = TimeBilling_
        Me.UseTimeBilling = UseTimeBilling_
        Me.GUID = GUID_
        ' A GUID below 9999 counts as unset and is replaced with a generated digit string,
        ' converted to Long.
        If Me.GUID < 9999 Then Me.GUID = GetRandomString(15, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9)
        Me.GatewayIP = GatewayIP_
        Me.GatewayOption = GatewayOption_
        Me.Parent = Parent_
    End Sub


End Class
End Namespace
