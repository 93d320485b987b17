Imports System.Text

Namespace ZentaLia
''' <summary>
''' One parsed router record. Which fields are filled depends on MTRI_Type and the kind of entry
''' read.
''' </summary>
Class MTRI
    Friend MTRI_Type As Core_Base.AdrListType = Core_Base.AdrListType.Def
    Friend OrigString As String = ""
    Friend _NameIntHash As Integer
    Friend ReadOnly Property NameIntHash As Integer
        Get
            ' The value 0 marks the hash as not yet computed, so a name whose hash really is 0 is
            ' rehashed on every read. The cache is never reset, so Name must be final before the
            ' first read. String hashes in .NET 6 change between process runs and must not be
            ' persisted.
            If _NameIntHash = 0 Then _NameIntHash = Name.GetHashCode
            Return _NameIntHash
        End Get
    End Property
    Friend _CommentIntHash As Integer
    Friend ReadOnly Property CommentIntHash As Integer
        Get
            ' The Comment setter does not clear this cache, so a changed comment keeps its old
            ' hash.
            If _CommentIntHash = 0 Then _CommentIntHash = _Comment.GetHashCode
            Return _CommentIntHash
        End Get
    End Property
    Friend _UserIntHash As Integer
    Friend ReadOnly Property UserIntHash As Integer
        Get
            ' The hash is taken from User and cached the same way as the other hashes.
            If _UserIntHash = 0 Then _UserIntHash = Me.User.GetHashCode
            Return _UserIntHash
        End Get
    End Property
    Friend Name As String = ""
    Friend CleanName As String = ""
    Friend HostName As String = ""      'Только для DialerTikVPN
    Friend Pass As String = ""          'Только для DialerTikVPN
    Friend IP As String = ""            'Только для DialerTikVPN
    Friend Port As String = ""          'Только для DialerTikVPN
    Friend Disabled As Boolean = False
    Friend _CommentUP As String = Nothing
    Friend ReadOnly Property CommentUP As String
        Get
            ' The value Nothing marks the cache as unset. Like the hashes, it is not refreshed
            ' when Comment changes.
            If IsNothing(_CommentUP) Then _CommentUP = _Comment.ToUpper
            Return _CommentUP
        End Get
    End Property
    Friend Routing_Mark As String = ""
    Friend _CommentEncodeProblem As Boolean = False
    Friend _CommentEncodeProblem2 As Boolean = False
    Friend ReadOnly Property CommentEncodeProblem As Boolean
        Get
            ' While _CommentEncodeProblem2 is False, the check reruns on every read and follows
            ' the current Comment.
            If Not _CommentEncodeProblem2 Then _CommentEncodeProblem = Comment.Contains("???")
            Return _CommentEncodeProblem
        End Get
    End Property
    Friend Property Comment As String
        Get
            Return _Comment
        End Get
        Set(value As String)
            _Comment = value
        End Set
    End Property
    Private _Comment As String = ""            'Комментарий
    Friend ID As String = ""                'Значение ID (*xxx)
    Friend src_address As String = ""       'Только для DialerTikVPN
    Friend dst_address As String = ""       'Только для DialerTikVPN
    ''' <summary>
    ''' Both arrays start with one element, so index 0 can be read even before parsing.
    ''' </summary>
    Friend target_addresses As Integer() = New Integer(0) {0}        'Число как приведённый IP адрес в списке цели
    Friend target_addresses2 As String() = New String(0) {""}         'Адрес цели, необходимо парсить
    Friend Network As String = ""
    Friend Protocol As String = ""
    Friend TCP_State As String = ""
    Friend Timeout As String = ""
    Friend CallerID As String = ""
    Friend Target As String = ""
    Friend Tag As String = ""
    Friend Chain As String = ""
    Friend Contents As String = ""
    Friend Data As String = ""
    Friend Table As String = ""
    Friend Property BytesIN As Decimal = 0              'Только для ведения учёта трафика по DialerTikVPN на клиенте (net28)
    Friend BytesOUT As Decimal = 0              'Только для ведения учёта трафика по DialerTikVPN на клиенте (net28)
    Friend Queue As String = ""
    Friend TotalQueue As String = "default-small"
    Friend Parent_proxy As String = ""     'Parent proxy
    Friend MAC As String = ""
    Friend MAC_address As String = ""       'MAC-адрес IP2MAC
    Friend MAC2 As Long = 0                 'MAC-адрес IP2MAC Int64
    Friend MAC_address2 As Long = 0                 'MAC-адрес IP2MAC Int64
    Friend CakeBandwidth As Long = 1000000     'Полоса для CAKE для разделения If Mode = "manual" фильтрацией по приоритету на NAT Chain 
    Friend PCQ_Limit As Long = 50     'PCQ-limit In КБ
    Friend PCQ_Total_Limit As Long = 500  'PCQ-total-limit In КБ
    Friend Ret As String = ""
    Friend Gateway As String = ""            'Value Of the gateway, указанный related с интерфейсом (не только в 6 версии ROS)
    Friend GatewayInterface As String = ""   'Gateway интерфейса, типа "10.54.84.1%ETHER-UPLINK1" In формате 6.12 RouterOS
    Friend list As String = ""
    Friend _ListUP_IntHash As Integer
    Friend ReadOnly Property ListUP_IntHash As Integer
        Get
            ' The list name is upper-cased before hashing, so list names that differ only in case
            ' hash the same.
            If _ListUP_IntHash = 0 Then _ListUP_IntHash = list.ToUpper.GetHashCode
            Return _ListUP_IntHash
        End Get
    End Property
    Friend listUP As String = ""
    Friend Redirect_to As String = ""
    Friend _address_Hash_Int As UInt64 = 0
    Friend ReadOnly Property address_Hash_Int As UInt64
        Get
            ' The value 0 again means not computed. This 64-bit hash also ignores later changes to
            ' address.
            If _address_Hash_Int = 0 Then _address_Hash_Int = Core_Base.GetInt64HashCode(address)
            Return _address_Hash_Int
        End Get
    End Property
    Private _address As String = ""
    Friend Property address As String
        Get
            Return _address
        End Get
        Set(value As String)
            _address = value
        End Set
    End Property
    Friend address2 As Integer = 0             'Значение IP адреса приведённое, а не строковое как обычно
    Friend address3 As UInteger = 0            'Значение IP адреса приведённое, а не строковое как обычно
    Friend Address4 As New List(Of Int64)      'Значения IP адресов из списка IP/Pool приведённые к Int64
    Friend InInterface As String = ""

    Friend ConnectionMark As String = ""        'Маркет конекшина для Mangle
    Friend SoftwareID As String = ""            'ID для ручного разлогина
    Friend active_address As String = ""        'Активный IP ((J_041537_0218) для DHCP Lease
    Friend dst_address_list As String = ""      'Name списка Destination для Mangle
    Friend src_address_list As String = ""      'Name списка Source для Mangle
    Friend IP_Address As String = ""            'Static IP из таблицы DHCP
    Friend to_addresses As String = ""          'To addresses, connected with NAT
    Friend action As String = ""            'Action In NAT правиле
    Friend src_port As String = ""              'Порты источника в Mangle
    Friend dst_port As String = ""              'Порты приёмника в Mangle
    Friend to_ports As String = ""              'Порты для NAT To
    Friend Version As String = ""               'Версия скрипта
    Friend service As String = ""               'Service In firewall
    Friend Vendor As String = ""                'Vendor
    Friend local_address As String = ""         'Local address for PPPoE Server
    Friend local_address2 As Integer = 0                'Local address for PPPoE Server
    Friend remote_address As String = ""        'Remote address for PPPoE Server
    Friend remote_address2 As Integer = 0                'Remote address for PPPoE Server (IP)
    Friend PPPprofile As String = ""            'Profile for PPP/Hotspot
    Friend ActualProfile As String = ""         'ActualProfile In ActiveUsers (для Hotspot)
    Friend Ranges As String = ""                'IP/Pool
    Friend Service_Name As String = ""          'Service Name In PPPoE Server
    Friend Group As String = ""                 'Group/Subnet/Address-List download
    Friend ConnectLen As Long = 0               'To encoding

    'Limit-At и Max-Limit
    Friend Rate As New SpeedRate
    ''' <summary>
    ''' Rx and Tx are both 0 until a limit is parsed.
    ''' </summary>
    Friend Class SpeedRate
        Friend Rx As Long = 0
        Friend Tx As Long = 0
    End Class

    Friend Dynamic As Boolean
    Friend InterfaceName As String = ""         'InterfaceName для interface-related, in случае dynamic-queue = "", а тут надо просто сохранить name интерфейса

    Friend MaxLimits As New MaxLimitsInfo
    Friend LimitsAt As New MaxLimitsInfo
    Friend Class MaxLimitsInfo
        Friend MaxRx As Long
        Friend MaxTx As Long
    End Class
    Friend TotalLimitAt As Long = 0
    Friend TotalMaxLimit As Long = 0
    Friend Priority As Integer = 8             'Priority Option

    Friend burst_time As Long = 1
    Friend [date] As String = ""
    Friend started As String = ""             'Datetime
    Friend Server As String = "all"             'Сервер Hotspot или PPPoE server
    Friend serial_number As String = ""
    Friend model As String = ""
    Friend Property Kind As String = ""
    Friend Perturb As String = ""               'Для Vento
    Friend ClientID As String = ""               'Client ID (DHCP Lease)
    Friend Property Last_Logged_Out As Date = Nothing
    Friend NewPacketMark As String = ""         'Новая метка пакетов
    Friend PacketMark As String = ""            'Стандартная метка пакетов
    Friend Passthrough As Boolean = False       'Чекбокс Passthrough для fasttrack на 6.49
    Friend Parent As String = ""                'Parent
    Friend Type As String = ""                  'Type
    Friend User As String = ""                  'User

    Friend Policy As New List(Of String)        'Policy
    Friend Dst As String = ""                 'Destination
    Friend first_name As String = ""            'First Name
    Friend last_name As String = ""               'Last Name
    Friend phone As String = ""                 'Phone
    Friend email As String = ""                 'email
    Friend Time As String = ""
    Friend size As String = ""                'size
    Friend sent As String = ""                'sent
    Friend received As String = ""            'received
    Friend packet_loss As String = ""            'packet-loss
    Friend Uptime As Long = 0                    'Uptime
    Friend PCQ_Rate As Long = 0                  'PCQ-rate - Скорость PCQ
    Friend Burst_Limit As String = ""            'Burst-limit
    Friend PCQ_Burst_Rate As Long = 0            'Burst-rate
    Friend PCQ_Burst_Threshold As Long = 0            'Burst-threshold
    Friend PCQ_Burst_Time As Long = 0                 'Burst-time
    Friend PCQ_Classifier As String = ""              'PCQ-classifier
    Friend CpuCount As Integer = 1
    Friend Default_Route_Distance As Integer = 0

    Friend WriteSectSinceReboot As Long = 0
    Friend Customer As String = ""
    Friend UserName As String = ""
    Friend Login As String = ""

    ''' <summary>
    ''' All fields keep their declared defaults until parsing fills them.
    ''' </summary>
    Public Sub New()
    End Sub

End Class
End Namespace
