' Rebuilds one router connection's settings from a saved text record whose fields are separated by
' Chr(3) and read by fixed position. GetMikrotikFromString2 parses each field into a local, looks
' up an already loaded connection by the record's ID through FindIndexCore.FindTikIndexFromGUID2,
' and either builds a new Settings.Connection or overwrites the found one. It then sets the
' remaining properties on whichever object it got. Ver must be set before the call, because it
' decides whether legacy NetFlow values are also copied into the shared MyParams. Any parse or
' lookup failure is logged and yields Nothing.
Imports MellaRio.MessagesCore
Imports MellaRio.Templates
Imports MellaRio.User
Imports Newtonsoft.Json

Namespace ZentaLia
Partial Class SaveLoadCore2
    ''' <summary>
    ''' Compared against 103 further down: below 103, and with no connections yet in
    ''' MyParams.ConnectParams, the parsed NetFlowStatMode and CleanStatTime are copied into
    ''' MyParams.
    ''' </summary>
    Friend Ver As Integer
    ''' <summary>
    ''' Returns the new or updated connection, or Nothing on any failure, so callers must check for
    ''' Nothing. Besides its result it can change an already loaded connection and MyParams.
    ''' </summary>
    Friend Function GetMikrotikFromString2(MikroTikString As String) As Settings.Connection
        Try

            ' These defaults are all overwritten by parsed fields, except CleanStatTime, which
            ' keeps 3, and TimeTarifID inside the interface loop, which stays 0.
            Dim ID As Long = 0
            Dim Name As String = ""
            Dim IP As String = ""
            Dim Enabled As Boolean = True
            Dim Port As Integer = 8728
            Dim Login As String = "admin"
            Dim Pass As String = ""
            Dim Comment As String = ""
            Dim ApiVer As Integer = 1
            Dim NoBill As New List(Of String)
            Dim InterfaceList As New List(Of String)
            Dim DHCP_Server As New List(Of String)
            Dim PPPprofile As New List(Of String)
            Dim AutoSelectCreditBlockt As Long
            Dim GetTrafficAndSpeedFr As Integer
            Dim UseSimpleQueues As Boolean = True
            Dim UsePCQforSimpleQueues = False
            Dim SimpleQueuesWithOnlyConnectedUsers As Boolean = True
            Dim ProcessPPP As Boolean = True
            Dim ServerIP As New List(Of String)
            Dim NoSendOthersLimitsDown As Boolean = False
            Dim NoCreateNetFlowTarget As Boolean = False
            Dim CreateNATrules As Boolean = True
            Dim UseHotSpotRedirect As Boolean = False
            Dim HotSpotIP As String = ""
            Dim FlowPort As Integer = 0
            Dim OnlyStaticPortNetFlow As Boolean = False
            Dim Address_Lists_CreateFor_Tarifs As Boolean = True
            Dim Address_Lists_CreateFor_Tarifs_OFF As Boolean = True
            Dim Address_Lists_CreateFor_Tarifs_Credit As Boolean = True
            Dim Address_Lists_CreateFor_Groups As Boolean = True
            Dim Address_Lists_CreateFor_Services As Boolean = True
            Dim Address_Lists_CreateFor_Turbo As Boolean = True
            Dim Address_Lists_CreateFor_OFFClients As Boolean = True
            Dim Address_Lists_CreateFor_DelayedFee As Boolean = True
            Dim AlwaysDynamicAdrLists As Boolean = False
            Dim CheckAliveOnBallance As Boolean = False
            Dim AfterPayGetOutFromBlockTariff As Boolean = False
            Dim UseQueueTree As Boolean = False
            Dim ProcessPPP2 As Boolean = True
            Dim OtherNAT As Boolean = False
            Dim OtherMangle As Boolean = False
            Dim CreatePPPserv As Boolean = False
            Dim WriteMACtoHotSpot As Boolean = True
            Dim PoolsInMikroTik As Boolean = True
            Dim ProcessRoutes As Boolean = True
            Dim ProcessMangle As Boolean = True
            Dim OtherFirewall As Boolean = False
            Dim RemoveArchivePPP As Boolean = True
            Dim LocationInfo As String = ""
            Dim ConnectionType As Long = 0
            Dim SpeedLimitsAtDHCP As Boolean = False
            Dim UseFirewall As Boolean = False
            Dim ReadIPFromDHCP As Boolean = True
            Dim ReadARPFromList As Boolean = True
            Dim LinkedTarifs As New List(Of Long)
            Dim LinkedTarifs_s As New List(Of String)

            Dim InterfaceBallance As New List(Of InterfaceBallanceInfo)
            Dim RADIUS_Port As Long = 0
            Dim RADIUS_Secret As String = ""
            Dim NAS_Addr_For_RADIUS As String = ""
            Dim UseFreeRADIUS As Boolean = False
            Dim ReadHotspot As Boolean = False
            Dim UseNetFlow As Boolean = False
            Dim NetFlow10Mode As Boolean = False
            Dim NetFlowStatMode As Integer = 0
            Dim CleanStatTime As Integer = 3
            Dim NetFlowInterface As New List(Of String)
            Dim ReadOnlineFromRADIUS As Boolean = False
            Dim UseOutBalance As Boolean = False
            Dim CheckInterval As Integer = 120
            Dim NotificationToMaster As Long = 0
            Dim AlertWhenWANdown As Boolean = False
            Dim PingHosts As String = "8.8.8.8, 8.8.4.4"
            Dim PingPacketSize As Integer = 1024
            Dim MaxPing As Integer = 1500
            Dim ProcessUserManager As Boolean = True
            Dim ProcessQueueTypes As Boolean = True
            Dim UserManagerCustomers As New List(Of String)
            Dim UserManagerProfiles As New List(Of String)
            Dim NoWriteGetway As Boolean = False
            Dim RadiusDisconnectInfo As Settings.Connection.RadiusDisconnectInfo = Settings.Connection.RadiusDisconnectInfo.Def

            ' Fields are positional, from index 0 (ID) to index 86 (ProcessQueueTypes). A record
            ' with fewer than 87 parts throws IndexOutOfRangeException and the function returns
            ' Nothing. Indexes 9, 65, 66, 71, 75 and 76 are never read.
            Dim SplitAr = MikroTikString.Split(Chr(3))
            ' Each assignment implicitly converts the field text to the local's type. Text that
            ' does not convert, such as a non-numeric ID or a Boolean field that is not valid
            ' Boolean text, throws and ends in the Catch.
            ID = SplitAr(0)
            Name = SplitAr(1)
            Enabled = SplitAr(2)
            IP = SplitAr(3)
            Port = SplitAr(4)
            Login = SplitAr(5)
            Comment = SplitAr(6)
            Pass = SplitAr(7)
            ApiVer = SplitAr(8)
            ' Strings.Split on an empty field returns one empty string, so these lists then hold a
            ' single "" entry instead of being empty. For example, "eth1**eth2" gives two entries.
            NoBill.AddRange(Split(SplitAr(10), "**"))
            InterfaceList.AddRange(Split(SplitAr(11), "**"))
            DHCP_Server.AddRange(Split(SplitAr(12), "**"))
            LinkedTarifs_s.AddRange(Split(SplitAr(13), "**"))
            PPPprofile.AddRange(Split(SplitAr(14), "**"))
            ServerIP.AddRange(Split(SplitAr(15), "**"))
            ' Field 16 ends up in BlockTarifGUID after the If below.
            AutoSelectCreditBlockt = SplitAr(16)
            GetTrafficAndSpeedFr = SplitAr(17)
            UseSimpleQueues = SplitAr(18)
            UsePCQforSimpleQueues = SplitAr(19)
            SimpleQueuesWithOnlyConnectedUsers = SplitAr(20)
            ProcessPPP = SplitAr(21)
            ProcessPPP2 = SplitAr(22)
            NoSendOthersLimitsDown = SplitAr(23)
            CreateNATrules = SplitAr(24)
            OtherNAT = SplitAr(25)
            OtherMangle = SplitAr(26)
            OtherFirewall = SplitAr(27)
            ProcessRoutes = SplitAr(28)
            ProcessMangle = SplitAr(29)
            CreatePPPserv = SplitAr(30)
            WriteMACtoHotSpot = SplitAr(31)
            RemoveArchivePPP = SplitAr(32)
            PoolsInMikroTik = SplitAr(33)
            ' Field 36 is kept as raw text and not split into separate hosts here.
            MaxPing = SplitAr(34)
            PingPacketSize = SplitAr(35)
            PingHosts = SplitAr(36)
            CheckInterval = SplitAr(37)
            UseFirewall = SplitAr(38)
            ReadIPFromDHCP = SplitAr(39)
            ReadARPFromList = SplitAr(40)
            AlwaysDynamicAdrLists = SplitAr(41)
            ReadHotspot = SplitAr(42)
            HotSpotIP = SplitAr(43)
            UseHotSpotRedirect = SplitAr(44)
            ProcessUserManager = SplitAr(45)
            ' User Manager lists use "|+|" as their separator instead of "**".
            UserManagerCustomers.AddRange(Split(SplitAr(46), "|+|"))
            UserManagerProfiles.AddRange(Split(SplitAr(47), "|+|"))
            AfterPayGetOutFromBlockTariff = SplitAr(48)
            UseNetFlow = SplitAr(49)
            NetFlowStatMode = SplitAr(50)
            OnlyStaticPortNetFlow = SplitAr(51)
            NoCreateNetFlowTarget = SplitAr(52)
            ' NetFlow interfaces are separated by semicolons, and empty pieces are dropped, so
            ' "ether1;;ether2;" yields only ether1 and ether2.
            For Each SingleInterface In SplitAr(53).Split(";"c)
                If SingleInterface.Length > 0 Then NetFlowInterface.Add(SingleInterface)
            Next
            NoWriteGetway = SplitAr(54)
            UseQueueTree = SplitAr(55)
            FlowPort = SplitAr(56)
            Address_Lists_CreateFor_Tarifs = SplitAr(57)
            Address_Lists_CreateFor_Tarifs_OFF = SplitAr(58)
            Address_Lists_CreateFor_Tarifs_Credit = SplitAr(59)
            Address_Lists_CreateFor_Groups = SplitAr(60)
            Address_Lists_CreateFor_Services = SplitAr(61)
            Address_Lists_CreateFor_Turbo = SplitAr(62)
            Address_Lists_CreateFor_DelayedFee = SplitAr(63)
            Address_Lists_CreateFor_OFFClients = SplitAr(64)
            UseOutBalance = SplitAr(67)
            ' Only numeric entries of field 68 are kept. They become ObjectsForBallancing, which
            ' is separate from the linked tariffs taken from field 13.
            For Each SingleLT In Split(SplitAr(68), "**")
                If IsNumeric(SingleLT) Then LinkedTarifs.Add(SingleLT)
            Next
            CheckAliveOnBallance = SplitAr(69)

            For Each it In Split(SplitAr(70), "/*\")
                Dim itAr = it.Split(Chr(4))
                ' Entries of zero or one character, such as the empty piece after a trailing
                ' separator, are skipped. A longer entry with fewer than 11 sub-fields throws,
                ' which fails the whole record.
                If it.Length > 1 Then
                    Dim ifName As String = ""
                    Dim TimeTarifID As Long = 0
                    Dim TopRx As Long = 0
                    Dim TopTx As Long = 0
                    Dim ReadFrom As Boolean = False
                    Dim ReadTo As Boolean = False
                    Dim ToStat As String = ""
                    Dim IsDynamic As Boolean = False
                    Dim BlockTariff As Long = 0
                    Dim BTName As String = ""
                    Dim BTPriority As Integer = 0

                    ' Sub-field 4 is not read, and TimeTarifID passes 0 for every entry.
                    ifName = itAr(0)
                    BlockTariff = itAr(1)
                    BTName = itAr(2)
                    BTPriority = itAr(3)
                    TopRx = itAr(5)
                    TopTx = itAr(6)
                    ReadFrom = itAr(7)
                    ReadTo = itAr(8)
                    IsDynamic = itAr(9)
                    ToStat = itAr(10)
                    ' The time-billing object starts with empty arrays plus the "/\"-separated
                    ' text of sub-field 10. TimeBill is then called with that object's own
                    ' members.
                    Dim TimeTarifInfo As New TimeBillingInfo(New Single(-1, -1) {}, New Single(-1, -1) {}, New Single(-1, -1) {}, Microsoft.VisualBasic.Strings.Split(ToStat, "/\"), New Boolean(-1, -1) {})
                    TimeBill(TimeTarifInfo.TimeBillingData, TimeTarifInfo.TopRx24h, TimeTarifInfo.TopTx24h, TimeTarifInfo.Priority24h, TimeTarifInfo.Comment24h, TimeTarifInfo.Useds, TimeTarifInfo.Access, False, False)
                    ' An entry with an empty interface name is parsed but not added to the list.
                    If ifName.Length > 0 Then InterfaceBallance.Add(New InterfaceBallanceInfo(ifName, TopRx, TopTx, TimeTarifID, ReadFrom, ReadTo, TimeTarifInfo, IsDynamic, BlockTariff, BTName, BTPriority))
                End If
            Next

            ' Index 71 is skipped, and so are 75 and 76 below.
            AlertWhenWANdown = SplitAr(72)
            NotificationToMaster = SplitAr(73)
            LocationInfo = SplitAr(74)
            ConnectionType = SplitAr(77)
            SpeedLimitsAtDHCP = SplitAr(78)
            UseFreeRADIUS = SplitAr(79)
            RADIUS_Port = SplitAr(80)
            ReadOnlineFromRADIUS = SplitAr(81)
            RADIUS_Secret = SplitAr(82)
            NAS_Addr_For_RADIUS = SplitAr(83)
            ' Field 84 is converted implicitly from its text to the RadiusDisconnectInfo type.
            RadiusDisconnectInfo = SplitAr(84)
            NetFlow10Mode = SplitAr(85)
            ProcessQueueTypes = SplitAr(86)
            ' Sorts the field 13 entries. Only entries longer than five characters are kept;
            ' numeric ones go to l1 as IDs and the rest go to l2. For example,
            ' "12345678**guid-text**42" sends 12345678 to l1 and guid-text to l2, and drops 42
            ' because it has only two characters.
            Dim LinkedTarifs_l1 As New List(Of Long)
            Dim LinkedTarifs_l2 As New List(Of String)
            For Each SingleLT In LinkedTarifs_s
                If SingleLT.Length > 5 Then
                    If IsNumeric(SingleLT) Then LinkedTarifs_l1.Add(SingleLT) Else LinkedTarifs_l2.Add(SingleLT)
                End If
            Next

            ' When a connection with this ID is found, its properties are overwritten one by one
            ' instead of constructing a new object.
            Dim FoundTik = FindIndexCore.FindTikIndexFromGUID2(ID, -1)
            If IsNothing(FoundTik) Then
                ' The constructor receives only the core settings. Everything else is assigned
                ' after the If, on both paths.
                FoundTik = New Settings.Connection(IP, Port, Login, Pass, LinkedTarifs_l1, Enabled, UseSimpleQueues, SimpleQueuesWithOnlyConnectedUsers, ProcessPPP, NoSendOthersLimitsDown, CreateNATrules, UseFirewall, ReadIPFromDHCP, ReadARPFromList, OtherNAT, ID, Comment, FlowPort, Address_Lists_CreateFor_Tarifs, Address_Lists_CreateFor_Groups, Address_Lists_CreateFor_Services, Address_Lists_CreateFor_Turbo, Address_Lists_CreateFor_DelayedFee, Address_Lists_CreateFor_OFFClients, UseQueueTree, Address_Lists_CreateFor_Tarifs_OFF, Address_Lists_CreateFor_Tarifs_Credit, ProcessPPP2, OtherMangle, CreatePPPserv, PoolsInMikroTik, ProcessRoutes, ProcessMangle, OtherFirewall, InterfaceBallance, RemoveArchivePPP, HotSpotIP, ProcessUserManager, ProcessQueueTypes)
            Else
                ' These assignments mirror the constructor arguments, so any value added to the
                ' constructor call needs a matching assignment here to reach existing connections.
                FoundTik.IP = IP
                FoundTik.Port = Port
                FoundTik.Login = Login
                FoundTik.Pass = Pass
                FoundTik.LinkedTarifs = LinkedTarifs_l1
                FoundTik.Enabled = Enabled
                FoundTik.UseSimpleQueues = UseSimpleQueues
                FoundTik.SimpleQueuesWithOnlyConnectedUsers = SimpleQueuesWithOnlyConnectedUsers
                FoundTik.ProcessPPP = ProcessPPP
                FoundTik.NoSendOthersLimitsDown = NoSendOthersLimitsDown
                FoundTik.CreateNATrules = CreateNATrules
                FoundTik.UseFirewall = UseFirewall
                FoundTik.ReadIPFromDHCP = ReadIPFromDHCP
                FoundTik.ReadARPFromList = ReadARPFromList
                FoundTik.OtherNAT = OtherNAT
                FoundTik.Comment = Comment
                FoundTik.FlowPort = FlowPort
                FoundTik.Address_Lists_CreateFor_Tarifs = Address_Lists_CreateFor_Tarifs
                FoundTik.Address_Lists_CreateFor_Groups = Address_Lists_CreateFor_Groups
                FoundTik.Address_Lists_CreateFor_Services = Address_Lists_CreateFor_Services
                FoundTik.Address_Lists_CreateFor_Turbo = Address_Lists_CreateFor_Turbo
                FoundTik.Address_Lists_CreateFor_DelayedFee = Address_Lists_CreateFor_DelayedFee
                FoundTik.Address_Lists_CreateFor_OFFClients = Address_Lists_CreateFor_OFFClients
                FoundTik.UseQueueTree = UseQueueTree
                FoundTik.Address_Lists_CreateFor_Tarifs_OFF = Address_Lists_CreateFor_Tarifs_OFF
                FoundTik.Address_Lists_CreateFor_Tarifs_Credit = Address_Lists_CreateFor_Tarifs_Credit
                FoundTik.ProcessPPP2 = ProcessPPP2
                FoundTik.OtherMangle = OtherMangle
                FoundTik.CreatePPPserv = CreatePPPserv
                FoundTik.PoolsInMikroTik = PoolsInMikroTik
                FoundTik.ProcessRoutes = ProcessRoutes
                FoundTik.ProcessMangle = ProcessMangle
                FoundTik.OtherFirewall = OtherFirewall
                FoundTik.InterfaceBallance = InterfaceBallance
                FoundTik.RemoveArchivePPP = RemoveArchivePPP
                FoundTik.HotSpotIP = HotSpotIP
                FoundTik.ProcessUserManager = ProcessUserManager
                FoundTik.ProcessQueueTypes = ProcessQueueTypes
            End If
            ' From here on, properties are set the same way for new and existing connections.
            FoundTik.ConnectionName = Name
            FoundTik.ApiVer = ApiVer
            FoundTik.GetTrafficAndSpeedFrom = GetTrafficAndSpeedFr
            FoundTik.InterfacesList = InterfaceList
            FoundTik.NoBillSimpleQueue = NoBill
            FoundTik.DHCP_Servers = DHCP_Server
            FoundTik.PPPprofiles = PPPprofile
            If Not IsNumeric(AutoSelectCreditBlockt) Then AutoSelectCreditBlockt = 0
            FoundTik.UseOutBalance = UseOutBalance
            FoundTik.AlertWhenWANdown = AlertWhenWANdown
            FoundTik.NotificationToMaster = NotificationToMaster
            FoundTik.AlwaysDynamicAdrLists = AlwaysDynamicAdrLists
            FoundTik.CheckAliveOnBallance = CheckAliveOnBallance
            ' ObjectsForBallancing gets the numeric IDs from field 68, while LinkedTarifs received
            ' the long numeric entries from field 13.
            FoundTik.ObjectsForBallancing = LinkedTarifs
            FoundTik.AfterPayGetOutFromBlockTariff = AfterPayGetOutFromBlockTariff
            FoundTik.PingPacketSize = PingPacketSize
            FoundTik.PingHosts = PingHosts
            FoundTik.MaxPing = MaxPing
            FoundTik.CheckInterval = CheckInterval
            FoundTik.UserManagerCustomers = UserManagerCustomers
            FoundTik.UserManagerProfiles = UserManagerProfiles
            FoundTik.NetFlowInterface = NetFlowInterface
            FoundTik.UseHotSpotRedirect = UseHotSpotRedirect
            FoundTik.WriteMACtoHotSpot = WriteMACtoHotSpot
            FoundTik.LocationInfo = LocationInfo
            FoundTik.ConnectionType = ConnectionType
            FoundTik.SpeedLimitsAtDHCP = SpeedLimitsAtDHCP
            FoundTik.BlockTarifGUID = AutoSelectCreditBlockt
            ' LinkedTarifs_old is replaced only when field 13 held non-numeric entries; otherwise
            ' an existing connection keeps its previous value.
            If LinkedTarifs_l2.Count > 0 Then FoundTik.LinkedTarifs_old = LinkedTarifs_l2
            FoundTik.UseNetFlow = UseNetFlow
            FoundTik.NetFlow10Mode = NetFlow10Mode
            ' The connection's NetFlowStatMode is always set to 2. The parsed field 50 value only
            ' reaches MyParams through the block below.
            FoundTik.NetFlowStatMode = 2
            ' CleanStatTime is never read from the record, so this assigns the default 3.
            FoundTik.CleanStatTime = CleanStatTime
            FoundTik.NoCreateNetFlowTarget = NoCreateNetFlowTarget
            FoundTik.NoWriteGetway = NoWriteGetway
            ' Copies the parsed values into MyParams only when no connections are registered there
            ' yet and Ver is below 103. For example, Ver 102 with an empty ConnectParams copies
            ' them, while Ver 103 never does.
            If MyParams.ConnectParams.Count = 0 Then
                If Ver < 103 Then
                    MyParams.CleanStatTime = CleanStatTime
                    MyParams.NetFlowStatMode = NetFlowStatMode
                End If
            End If

            FoundTik.ServerIPList = ServerIP
            FoundTik.ReadHotspot = ReadHotspot
            FoundTik.UsePCQforSimpleQueues = UsePCQforSimpleQueues

            FoundTik.OnlyStaticPortNetFlow = OnlyStaticPortNetFlow
            FoundTik.UseFreeRADIUS = UseFreeRADIUS
            FoundTik.RADIUS_Port = RADIUS_Port
            FoundTik.RADIUS_Secret = RADIUS_Secret
            FoundTik.NAS_Addr_For_RADIUS = NAS_Addr_For_RADIUS
            FoundTik.ReadOnlineFromRADIUS = ReadOnlineFromRADIUS
            FoundTik.RadiusDisconnectOption = RadiusDisconnectInfo

            Return FoundTik
        Catch ex As Exception
            ' Any failure, including a short record or an unconvertible field, is logged and
            ' reported to the caller as Nothing rather than rethrown.
            ErrorToLog(ex, "", False, False)
            Return Nothing
        End Try
    End Function


End Class
End Namespace
