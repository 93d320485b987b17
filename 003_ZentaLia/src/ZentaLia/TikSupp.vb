' Defines MTRI, a record class whose many string, numeric and list fields hold the values of one
' parsed item, and HostToResolve, which pairs a resolved IPHostEntry with the host name it came
' from. MTRI caches several values on their first read: hash codes of Name, Comment, User, the
' uppercased list and the address, plus an uppercased Comment. Each cache keeps its value
' afterwards, so the source field should be set before the cached property is read. HostToResolve
' works the other way: its SrcHost setter computes the uppercase form and hash codes at assignment
' time.
Imports System.Net

Namespace ZentaLia

    ''' <summary>
    ''' Most fields start as "" rather than Nothing, so string methods such as GetHashCode and
    ''' ToUpper can be called on a fresh instance without a null check.
    ''' </summary>
    Friend Class MTRI
        Friend MTRI_Type As Core_Base.AdrListType = Core_Base.AdrListType.Def

        Friend OrigString As String = ""

        ''' <summary>
        ''' Backing field for NameIntHash. Zero means "not computed yet", so a name whose real hash
        ''' is 0 is simply recomputed on every read.
        ''' </summary>
        Friend _NameIntHash As Integer
        Friend Name As String = ""
        Friend CleanName As String = ""
        Friend HostName As String = ""
        Friend Pass As String = ""
        Friend IP As String = ""
        Friend Port As String = ""
        Friend Disabled As Boolean = False

        Friend _CommentIntHash As Integer
        Friend _UserIntHash As Integer
        Friend _CommentUP As String = Nothing
        Friend Routing_Mark As String = ""
        Friend _CommentEncodeProblem As Boolean = False
        Friend _CommentEncodeProblem2 As Boolean = False
        Private _Comment As String = ""

        Friend ID As String = ""

        Friend src_address As String = ""
        Friend dst_address As String = ""
        ''' <summary>
        ''' In VB, (0) declares a one-element array with index 0 only. The constructor fills that
        ''' single slot.
        ''' </summary>
        Friend target_addresses(0) As Integer
        Friend target_addresses2(0) As String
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
        Friend Property BytesIN As Decimal = 0.0
        Friend BytesOUT As Decimal = 0
        Friend Queue As String = ""
        Friend TotalQueue As String = "default-small"
        Friend Parent_proxy As String = ""

        Friend MAC As String = ""
        Friend MAC_address As String = ""
        Friend MAC2 As Long = 0
        Friend MAC_address2 As Long = 0

        Friend CakeBandwidth As Long = 1000000
        Friend PCQ_Limit As Long = 50
        Friend PCQ_Total_Limit As Long = 500

        Friend Ret As String = ""
        Friend Gateway As String = ""
        Friend GatewayInterface As String = ""

        Friend _ListUP_IntHash As Integer
        Friend list As String = ""
        Friend listUP As String = ""
        Friend Redirect_to As String = ""
        Friend _address_Hash_Int As ULong = 0
        Private _address As String = ""
        Friend address2 As Integer = 0
        Friend address3 As UInteger = 0
        Friend Address4 As New List(Of Long)
        Friend InInterface As String = ""
        Friend ConnectionMark As String = ""
        ''/system identity print
        Friend SoftwareID As String = ""
        Friend active_address As String = ""
        Friend dst_address_list As String = ""
        Friend src_address_list As String = ""
        Friend IP_Address As String = "" 'dhcp

        Friend to_addresses As String = ""
        Friend action As String = ""
        Friend src_port As String = ""
        Friend dst_port As String = ""
        Friend to_ports As String = ""

        Friend Version As String = ""
        Friend service As String = ""
        Friend Vendor As String = ""

        Friend local_address As String = ""
        Friend local_address2 As Integer = 0
        Friend remote_address As String = ""
        Friend remote_address2 As Integer = 0
        Friend PPPprofile As String = ""
        Friend ActualProfile As String = ""
        Friend Ranges As String = ""
        Friend Service_Name As String = ""
        Friend Group As String = "" '/user active print, ppp profile
        Friend ConnectLen As Long = 0
        Friend Rate As New SpeedRate '' /user queue, speed
        Friend Dynamic As Boolean
        Friend InterfaceName As String = ""
        ''' <summary>
        ''' The two declarations on this line create separate MaxLimitsInfo instances, so changing
        ''' MaxLimits never affects LimitsAt.
        ''' </summary>
        Friend MaxLimits As New MaxLimitsInfo, LimitsAt As New MaxLimitsInfo
        Friend TotalLimitAt As Long = 0
        Friend TotalMaxLimit As Long = 0
        Friend Priority As Integer = 8
        Friend burst_time As Integer = 1

        Friend [date] As String = ""
        Friend started As String = ""
        Friend Server As String = "all"

        Friend serial_number As String = ""
        Friend model As String = ""

        Friend Property Kind As String = ""
        Friend Perturb As String = ""
        Friend ClientID As String = ""
        ''' <summary>
        ''' Assigning Nothing to a DateTime gives DateTime.MinValue, not a null, so "never logged
        ''' out" reads as MinValue.
        ''' </summary>
        Friend Property Last_Logged_Out As DateTime = Nothing


        Friend NewPacketMark As String = ""
        Friend PacketMark As String = ""

        Friend Passthrough As Boolean = False
        Friend Parent As String = ""
        Friend Type As String = ""
        Friend User As String = ""

        Friend Policy As New List(Of String)
        Friend Dst As String = ""

        '---system users
        Friend first_name As String = ""
        Friend last_name As String = ""
        Friend phone As String = ""
        Friend email As String = ""


        Friend Time As String = ""
        ''' <summary>
        ''' These four fields have no As clause, so they are typed Object and start holding an empty
        ''' string.
        ''' </summary>
        Friend size = ""
        Friend sent = ""
        Friend received = ""
        Friend packet_loss = ""
        Friend Uptime As Long = 0

        Friend PCQ_Rate As Long = 0
        Friend Burst_Limit As String = ""
        Friend PCQ_Burst_Rate As Long = 0
        Friend PCQ_Burst_Threshold As Long = 0
        Friend PCQ_Burst_Time As Long = 0
        Friend PCQ_Classifier As String = ""

        Friend CpuCount As Integer = 1

        Friend Default_Route_Distance As Integer = 0
        Friend WriteSectSinceReboot As Long = 0
        Friend Customer As String = ""
        Friend UserName As String = ""
        Friend Login As String = ""

        ''' <summary>
        ''' The default string array element would otherwise be Nothing, so both one-slot arrays get
        ''' explicit starting values.
        ''' </summary>
        Public Sub New()
            target_addresses(0) = 0
            target_addresses2(0) = ""
        End Sub

#Region "Comment props"

        ''' <summary>
        ''' Hashed once from Name on first read; a later change to Name is not reflected unless
        ''' _NameIntHash is reset to 0.
        ''' </summary>
        Friend ReadOnly Property NameIntHash As Integer
            Get
                If _NameIntHash = 0 Then _NameIntHash = Name.GetHashCode()
                Return _NameIntHash
            End Get
        End Property

        ''' <summary>
        ''' Hashes the raw, case-sensitive comment through the backing field. It is cached the same
        ''' way as NameIntHash, with 0 as the "not computed" marker.
        ''' </summary>
        Friend ReadOnly Property CommentIntHash As Integer
            Get
                If _CommentIntHash = 0 Then _CommentIntHash = _Comment.GetHashCode()
                Return _CommentIntHash
            End Get
        End Property

        Friend ReadOnly Property UserIntHash As Integer
            Get
                If _UserIntHash = 0 Then _UserIntHash = User.GetHashCode()
                Return _UserIntHash
            End Get
        End Property

        ''' <summary>
        ''' Uses Nothing rather than "" as the "not computed" marker, since an empty comment
        ''' uppercases to "". For example, comment "vpn" is cached as "VPN" on the first read.
        ''' </summary>
        Friend ReadOnly Property CommentUP As String
            Get
                If IsNothing(_CommentUP) Then _CommentUP = _Comment.ToUpper()

                Return _CommentUP
            End Get
        End Property

        ''' <summary>
        ''' While _CommentEncodeProblem2 is False, this re-checks Comment for "???" on every read.
        ''' Once that flag is set True, the last stored result is returned unchanged.
        ''' </summary>
        Friend ReadOnly Property CommentEncodeProblem As Boolean
            Get
                If Not _CommentEncodeProblem2 Then _CommentEncodeProblem = Comment.Contains("???")

                Return _CommentEncodeProblem
            End Get
        End Property

        Friend Property Comment As String
            Get
                Return _Comment
            End Get
            Set(ByVal value As String)
                _Comment = value
            End Set
        End Property

#End Region

        ''' <summary>
        ''' Uppercases before hashing, so lists "vpn" and "VPN" get the same value. It is cached on
        ''' first read like the other hashes.
        ''' </summary>
        Friend ReadOnly Property ListUP_IntHash As Integer
            Get
                If _ListUP_IntHash = 0 Then _ListUP_IntHash = list.ToUpper.GetHashCode()
                Return _ListUP_IntHash
            End Get
        End Property

        ''' <summary>
        ''' Stores the 64-bit result of Core_Base.GetInt64HashCode for the current address. Zero
        ''' means "not computed", so set address before the first read.
        ''' </summary>
        Friend ReadOnly Property address_Hash_Int As ULong
            Get
                If _address_Hash_Int = 0 Then _address_Hash_Int = Core_Base.GetInt64HashCode(address)
                Return _address_Hash_Int
            End Get
        End Property

        Friend Property address As String
            Get
                Return _address
            End Get
            Set(ByVal value As String)
                _address = value
            End Set
        End Property

        ''' <summary>
        ''' Receive and transmit values kept as a pair. MaxLimitsInfo below does the same for
        ''' limits.
        ''' </summary>
        Friend Class SpeedRate
            Friend Rx As Long = 0
            Friend Tx As Long = 0
        End Class

        Friend Class MaxLimitsInfo
            Friend MaxRx As Long
            Friend MaxTx As Long
        End Class

    End Class

#Region "Hostname resolver"
    ''' <summary>
    ''' The host entry, LAN list name and source host are all supplied together through the
    ''' constructor.
    ''' </summary>
    Friend Class HostToResolve
        Public host As IPHostEntry

        Public SrcLanList As String = ""
        Public SrcHostUP_Int As Integer = 0
        Public SrcHost_Int As Integer = 0

        Public SrcHostUP As String = ""
        Private _SrcHost As String = ""
        ''' <summary>
        ''' The setter requires a non-Nothing value, because ToUpper on Nothing throws. Both integer
        ''' fields get the hash of the uppercased host, so "Srv1" and "SRV1" produce equal
        ''' SrcHost_Int and SrcHostUP_Int.
        ''' </summary>
        Public Property SrcHost As String
            Get
                Return _SrcHost
            End Get
            Set(ByVal value As String)
                SrcHostUP = value.ToUpper
                _SrcHost = value
                SrcHostUP_Int = SrcHostUP.GetHashCode()
                SrcHost_Int = SrcHostUP.GetHashCode()
            End Set
        End Property
        ''' <summary>
        ''' Assigns SrcHost through the property rather than the backing field, so the uppercase
        ''' form and both hashes are ready as soon as the object is constructed.
        ''' </summary>
        Sub New(ByVal host_ As IPHostEntry, ByVal SrcLanList_ As String, ByVal SrcHost_ As String)
            host = host_
            SrcLanList = SrcLanList_
            SrcHost = SrcHost_
        End Sub
    End Class
#End Region

End Namespace
