' Rebuilds one router connection's settings from an XML element, where each attribute overrides a
' hard-coded default, and then either creates a new Settings.Connection or rewrites the one
' already registered under the element's GUID. All attributes are parsed into locals first. The
' connection is then resolved, and only after that are the locals pushed onto it, partly under a
' lock on the connection object. Several steps read the loader's global state in MyParams: whether
' initial loading has finished and how many connections are already registered. The version
' numbers CFG_VER and Ver decide naming, resync and the migration of older per-router flags from
' global settings. Any failure is logged and yields Nothing instead of a connection.
Imports System.Xml
Imports InvoicesValueTypes
Imports Renci.SshNet

Namespace ZentaLia
Partial Class SaveLoadCore2

#Region "Settings"

    ''' <summary>
    ''' Returns the connection described by MikroTik_Node, reusing the registered instance with the
    ''' same GUID so that references held elsewhere keep pointing at it. CFG_VER defaults to 999, so
    ''' callers that omit it skip every version-based migration step below.
    ''' </summary>
    Friend Function GetMikrotikFromXML(MikroTik_Node As XmlNode, Optional IsImport As Boolean = False, Optional CFG_VER As Integer = 999) As Settings.Connection

        ' Any exception from here on, including a failed conversion of attribute text, lands in
        ' the outer Catch, which logs it and returns Nothing, so callers must check the result.
        Try

            ' Each local starts at the value used when its attribute is missing from the element;
            ' absent attributes never raise, they just keep these defaults.
            Dim GUID As Long = 0
            Dim ConnectionName As String = ""
            Dim IP As String = ""
            Dim Port As Integer = 8728
            Dim Login As String = "admin"
            Dim Pass As String = ""
            Dim Comment As String = ""
            Dim Enabled As Boolean = True
            Dim ApiVer As Integer = 1
            Dim FlowPort As Integer = 0
            Dim LocationInfo As String = ""
            Dim UseSimpleQueues As Boolean = True
            Dim UsePCQforSimpleQueues As Boolean = False
            Dim SimpleQueuesWithOnlyConnectedUsers As Boolean = True
            Dim ProcessPPP As Boolean = True
            Dim ProcessPPP2 As Boolean = True
            Dim RemoveArchivePPP As Boolean = True
            Dim NoSendOthersLimitsDown As Boolean = False
            Dim CreateNATrules As Boolean = True
            Dim OtherNAT As Boolean = False
            Dim OtherMangle As Boolean = False
            Dim OtherFirewall As Boolean = False
            Dim ProcessRoutes As Boolean = True
            Dim ProcessMangle As Boolean = True
            Dim CreatePPPserv As Boolean = False
            Dim WriteMACtoHotSpot As Boolean = True
            Dim PoolsInMikroTik As Boolean = True
            Dim ReadHotspot As Boolean = False
            Dim HotSpotIP As String = ""
            Dim UseHotSpotRedirect As Boolean = False
            Dim PingPacketSize As Integer = 1024
            ' PingHosts is kept as one comma-separated string and is stored on the connection
            ' unchanged.
            Dim PingHosts As String = "8.8.8.8, 8.8.4.4"
            Dim MaxPing As Integer = 1500
            Dim PingCheckInterval As Integer = 120
            Dim UseOthersFirewall As Boolean = False
            Dim ReadIPFromDHCP As Boolean = True
            Dim ReadARPFromList As Boolean = True
            Dim AfterPayGetOutFromBlockTariff As Boolean = False
            Dim AlertWhenWANdown As Boolean = False
            Dim NotificationToMaster As Long = 0
            Dim UseNetFlow As Boolean = False
            Dim NetFlowStatMode As Integer = 0
            Dim NoCreateNetFlowTarget As Boolean = False
            Dim NetFlowInterface As String = ""
            Dim OnlyStaticPortNetFlow As Boolean = False
            Dim NoWriteGetway As Boolean = False
            Dim UseQueueTree As Boolean = False
            Dim UseOutBalance As Boolean = False
            Dim CheckAliveOnBallance As Boolean = False
            Dim AlwaysDynamicAdrLists As Boolean = False
            Dim Address_Lists_CreateFor_Tarifs As Boolean = True
            Dim Address_Lists_CreateFor_Tarifs_Credit As Boolean = True
            Dim Address_Lists_CreateFor_Tarifs_OFF As Boolean = True
            Dim Address_Lists_CreateFor_Groups As Boolean = True
            Dim Address_Lists_CreateFor_Services As Boolean = True
            Dim Address_Lists_CreateFor_Turbo As Boolean = True
            Dim Address_Lists_CreateFor_DelayedFee As Boolean = True
            Dim Address_Lists_CreateFor_OFFClients As Boolean = True
            Dim SlowMode As Boolean = False
            Dim CycleIntervals As New List(Of Single)

            ' Attribute text is converted implicitly to the local's type, so Enabled="False"
            ' becomes False and Port="8729" becomes 8729. Text such as Port="abc" throws and
            ' aborts the whole load through the outer Catch.
            If Not IsNothing(MikroTik_Node.Attributes("GUID")) Then GUID = MikroTik_Node.Attributes("GUID").Value
            If Not IsNothing(MikroTik_Node.Attributes("ConnectionName")) Then ConnectionName = MikroTik_Node.Attributes("ConnectionName").Value
            If Not IsNothing(MikroTik_Node.Attributes("IP")) Then IP = MikroTik_Node.Attributes("IP").Value
            If Not IsNothing(MikroTik_Node.Attributes("Port")) Then Port = MikroTik_Node.Attributes("Port").Value
            If Not IsNothing(MikroTik_Node.Attributes("Login")) Then Login = MikroTik_Node.Attributes("Login").Value
            ' The stored password is passed through Crp.Decrypt, and the connection receives the
            ' result of that call rather than the raw attribute text.
            If Not IsNothing(MikroTik_Node.Attributes("Pass")) Then Pass = Crp.Decrypt(MikroTik_Node.Attributes("Pass").Value, False)
            If Not IsNothing(MikroTik_Node.Attributes("Comment")) Then Comment = MikroTik_Node.Attributes("Comment").Value
            If Not IsNothing(MikroTik_Node.Attributes("Enabled")) Then Enabled = MikroTik_Node.Attributes("Enabled").Value

            If Not IsNothing(MikroTik_Node.Attributes("ApiVer")) Then ApiVer = MikroTik_Node.Attributes("ApiVer").Value


            Dim InterfacesList As New List(Of String)
            Dim NoBillSimpleQueue As New List(Of String)
            Dim DHCP_Servers As New List(Of String)
            Dim DHCP_Servers_UP As New List(Of String)
            Dim PPPprofiles As New List(Of String)
            Dim LinkedTarifs_ As New List(Of String)
            Dim BlockTarifGUID As Long = 0

            ' Multi-valued attributes are joined with "**". Split on an empty string returns one
            ' empty element, so a present but empty attribute produces a one-element list holding
            ' "".
            If Not IsNothing(MikroTik_Node.Attributes("InterfacesList")) Then InterfacesList.AddRange(Split(MikroTik_Node.Attributes("InterfacesList").Value, "**"))
            If Not IsNothing(MikroTik_Node.Attributes("NoBillSimpleQueue")) Then NoBillSimpleQueue.AddRange(Split(MikroTik_Node.Attributes("NoBillSimpleQueue").Value, "**"))
            If Not IsNothing(MikroTik_Node.Attributes("DHCP_Servers")) Then DHCP_Servers.AddRange(Split(MikroTik_Node.Attributes("DHCP_Servers").Value, "**"))
            If Not IsNothing(MikroTik_Node.Attributes("PPPprofiles")) Then PPPprofiles.AddRange(Split(MikroTik_Node.Attributes("PPPprofiles").Value, "**"))
            If Not IsNothing(MikroTik_Node.Attributes("LinkedTarifs")) Then LinkedTarifs_.AddRange(Split(MikroTik_Node.Attributes("LinkedTarifs").Value, "**"))
            ' CLng makes a non-numeric BlockTarifGUID throw into the outer Catch instead of
            ' falling back to 0.
            If Not IsNothing(MikroTik_Node.Attributes("BlockTarifGUID")) Then BlockTarifGUID = CLng(MikroTik_Node.Attributes("BlockTarifGUID").Value)
            Dim GetTrafficAndSpeedFrom As Integer = 0
            Dim UserManagerCustomers As New List(Of String)
            Dim UserManagerProfiles As New List(Of String)
            Dim ProcessUserManager As Boolean = True
            If Not IsNothing(MikroTik_Node.Attributes("GetTrafficAndSpeedFrom")) Then GetTrafficAndSpeedFrom = MikroTik_Node.Attributes("GetTrafficAndSpeedFrom").Value
            If Not IsNothing(MikroTik_Node.Attributes("FlowPort")) Then FlowPort = MikroTik_Node.Attributes("FlowPort").Value
            If Not IsNothing(MikroTik_Node.Attributes("OnlyStaticPortNetFlow")) Then OnlyStaticPortNetFlow = MikroTik_Node.Attributes("OnlyStaticPortNetFlow").Value
            If Not IsNothing(MikroTik_Node.Attributes("ProcessUserManager")) Then ProcessUserManager = MikroTik_Node.Attributes("ProcessUserManager").Value
            ' UserManager lists use "|+|" as separator instead of "**", so their entries can
            ' contain "*" characters without being cut apart.
            If Not IsNothing(MikroTik_Node.Attributes("UserManagerCustomers")) Then UserManagerCustomers.AddRange(Split(MikroTik_Node.Attributes("UserManagerCustomers").Value, "|+|"))
            If Not IsNothing(MikroTik_Node.Attributes("UserManagerProfiles")) Then UserManagerProfiles.AddRange(Split(MikroTik_Node.Attributes("UserManagerProfiles").Value, "|+|"))
            If Not IsNothing(MikroTik_Node.Attributes("LocationInfo")) Then LocationInfo = MikroTik_Node.Attributes("LocationInfo").Value
            If Not IsNothing(MikroTik_Node.Attributes("UseSimpleQueues")) Then UseSimpleQueues = MikroTik_Node.Attributes("UseSimpleQueues").Value
            If Not IsNothing(MikroTik_Node.Attributes("UsePCQforSimpleQueues")) Then UsePCQforSimpleQueues = MikroTik_Node.Attributes("UsePCQforSimpleQueues").Value
            If Not IsNothing(MikroTik_Node.Attributes("SimpleQueuesWithOnlyConnectedUsers")) Then SimpleQueuesWithOnlyConnectedUsers = MikroTik_Node.Attributes("SimpleQueuesWithOnlyConnectedUsers").Value
            If Not IsNothing(MikroTik_Node.Attributes("ProcessPPP")) Then ProcessPPP = MikroTik_Node.Attributes("ProcessPPP").Value
            If Not IsNothing(MikroTik_Node.Attributes("ProcessPPP2")) Then ProcessPPP2 = MikroTik_Node.Attributes("ProcessPPP2").Value
            If Not IsNothing(MikroTik_Node.Attributes("RemoveArchivePPP")) Then RemoveArchivePPP = MikroTik_Node.Attributes("RemoveArchivePPP").Value
            If Not IsNothing(MikroTik_Node.Attributes("NoSendOthersLimitsDown")) Then NoSendOthersLimitsDown = MikroTik_Node.Attributes("NoSendOthersLimitsDown").Value
            If Not IsNothing(MikroTik_Node.Attributes("CreateNATrules")) Then CreateNATrules = MikroTik_Node.Attributes("CreateNATrules").Value
            If Not IsNothing(MikroTik_Node.Attributes("OtherNAT")) Then OtherNAT = MikroTik_Node.Attributes("OtherNAT").Value
            If Not IsNothing(MikroTik_Node.Attributes("OtherMangle")) Then OtherMangle = MikroTik_Node.Attributes("OtherMangle").Value
            If Not IsNothing(MikroTik_Node.Attributes("OtherFirewall")) Then OtherFirewall = MikroTik_Node.Attributes("OtherFirewall").Value
            If Not IsNothing(MikroTik_Node.Attributes("ProcessRoutes")) Then ProcessRoutes = MikroTik_Node.Attributes("ProcessRoutes").Value
            If Not IsNothing(MikroTik_Node.Attributes("ProcessMangle")) Then ProcessMangle = MikroTik_Node.Attributes("ProcessMangle").Value
            If Not IsNothing(MikroTik_Node.Attributes("CreatePPPserv")) Then CreatePPPserv = MikroTik_Node.Attributes("CreatePPPserv").Value
            If Not IsNothing(MikroTik_Node.Attributes("WriteMACtoHotSpot")) Then WriteMACtoHotSpot = MikroTik_Node.Attributes("WriteMACtoHotSpot").Value
            If Not IsNothing(MikroTik_Node.Attributes("PoolsInMikroTik")) Then PoolsInMikroTik = MikroTik_Node.Attributes("PoolsInMikroTik").Value
            If Not IsNothing(MikroTik_Node.Attributes("ReadHotspot")) Then ReadHotspot = MikroTik_Node.Attributes("ReadHotspot").Value
            If Not IsNothing(MikroTik_Node.Attributes("HotSpotIP")) Then HotSpotIP = MikroTik_Node.Attributes("HotSpotIP").Value
            If Not IsNothing(MikroTik_Node.Attributes("UseHotSpotRedirect")) Then UseHotSpotRedirect = MikroTik_Node.Attributes("UseHotSpotRedirect").Value
            If Not IsNothing(MikroTik_Node.Attributes("PingPacketSize")) Then PingPacketSize = MikroTik_Node.Attributes("PingPacketSize").Value
            If Not IsNothing(MikroTik_Node.Attributes("PingHosts")) Then PingHosts = MikroTik_Node.Attributes("PingHosts").Value
            If Not IsNothing(MikroTik_Node.Attributes("MaxPing")) Then MaxPing = MikroTik_Node.Attributes("MaxPing").Value
            If Not IsNothing(MikroTik_Node.Attributes("PingCheckInterval")) Then PingCheckInterval = MikroTik_Node.Attributes("PingCheckInterval").Value
            If Not IsNothing(MikroTik_Node.Attributes("UseOthersFirewall")) Then UseOthersFirewall = MikroTik_Node.Attributes("UseOthersFirewall").Value
            If Not IsNothing(MikroTik_Node.Attributes("ReadIPFromDHCP")) Then ReadIPFromDHCP = MikroTik_Node.Attributes("ReadIPFromDHCP").Value
            If Not IsNothing(MikroTik_Node.Attributes("ReadARPFromList")) Then ReadARPFromList = MikroTik_Node.Attributes("ReadARPFromList").Value
            If Not IsNothing(MikroTik_Node.Attributes("AfterPayGetOutFromBlockTariff")) Then AfterPayGetOutFromBlockTariff = MikroTik_Node.Attributes("AfterPayGetOutFromBlockTariff").Value
            If Not IsNothing(MikroTik_Node.Attributes("AlertWhenWANdown")) Then AlertWhenWANdown = MikroTik_Node.Attributes("AlertWhenWANdown").Value
            If Not IsNothing(MikroTik_Node.Attributes("NotificationToMaster")) Then NotificationToMaster = MikroTik_Node.Attributes("NotificationToMaster").Value
            If Not IsNothing(MikroTik_Node.Attributes("UseNetFlow")) Then UseNetFlow = MikroTik_Node.Attributes("UseNetFlow").Value

            If Not IsNothing(MikroTik_Node.Attributes("NetFlowStatMode")) Then NetFlowStatMode = MikroTik_Node.Attributes("NetFlowStatMode").Value
            If Not IsNothing(MikroTik_Node.Attributes("NoCreateNetFlowTarget")) Then NoCreateNetFlowTarget = MikroTik_Node.Attributes("NoCreateNetFlowTarget").Value

            Dim TmpInterfaces As New List(Of String)
            ' The NetFlow interface attribute is a ";"-separated list, and empty pieces are
            ' skipped, so "ether1;;ether2" yields two entries.
            If Not IsNothing(MikroTik_Node.Attributes("NetFlowInterface")) Then
                NetFlowInterface = MikroTik_Node.Attributes("NetFlowInterface").Value
                Dim NetFlowInterface_ As String() = MikroTik_Node.Attributes("NetFlowInterface").Value.Split(";")
                For Each NFI As String In NetFlowInterface_
                    If NFI.Length > 0 Then TmpInterfaces.Add(NFI)
                Next
            End If
            ' With no usable entry (the attribute is absent or only something like ";"), the list
            ' falls back to the single value "all", so the connection's NetFlowInterface list is
            ' never empty.
            If TmpInterfaces.Count = 0 Then TmpInterfaces.Add("all")

            If Not IsNothing(MikroTik_Node.Attributes("NoWriteGetway")) Then NoWriteGetway = MikroTik_Node.Attributes("NoWriteGetway").Value
            If Not IsNothing(MikroTik_Node.Attributes("UseQueueTree")) Then UseQueueTree = MikroTik_Node.Attributes("UseQueueTree").Value

            If Not IsNothing(MikroTik_Node.Attributes("UseOutBalance")) Then UseOutBalance = MikroTik_Node.Attributes("UseOutBalance").Value

            Dim ObjectsForBallancing_ As New List(Of Long)
            ' Only numeric pieces are kept, so blank or stray entries are dropped silently:
            ' "5**x**12" gives [5, 12].
            If Not IsNothing(MikroTik_Node.Attributes("ObjectsForBallancing")) Then
                Dim Array_ = Split(MikroTik_Node.Attributes("ObjectsForBallancing").Value, "**")
                For Each OG_ID In Array_
                    If IsNumeric(OG_ID) Then ObjectsForBallancing_.Add(OG_ID)
                Next
            End If

            If Not IsNothing(MikroTik_Node.Attributes("CheckAliveOnBallance")) Then CheckAliveOnBallance = MikroTik_Node.Attributes("CheckAliveOnBallance").Value
            If Not IsNothing(MikroTik_Node.Attributes("AlwaysDynamicAdrLists")) Then AlwaysDynamicAdrLists = MikroTik_Node.Attributes("AlwaysDynamicAdrLists").Value
            If Not IsNothing(MikroTik_Node.Attributes("Address_Lists_CreateFor_Tarifs")) Then Address_Lists_CreateFor_Tarifs = MikroTik_Node.Attributes("Address_Lists_CreateFor_Tarifs").Value
            If Not IsNothing(MikroTik_Node.Attributes("Address_Lists_CreateFor_Tarifs_OFF")) Then Address_Lists_CreateFor_Tarifs_OFF = MikroTik_Node.Attributes("Address_Lists_CreateFor_Tarifs_OFF").Value
            If Not IsNothing(MikroTik_Node.Attributes("Address_Lists_CreateFor_Tarifs_Credit")) Then Address_Lists_CreateFor_Tarifs_Credit = MikroTik_Node.Attributes("Address_Lists_CreateFor_Tarifs_Credit").Value
            If Not IsNothing(MikroTik_Node.Attributes("Address_Lists_CreateFor_Groups")) Then Address_Lists_CreateFor_Groups = MikroTik_Node.Attributes("Address_Lists_CreateFor_Groups").Value
            If Not IsNothing(MikroTik_Node.Attributes("Address_Lists_CreateFor_Services")) Then Address_Lists_CreateFor_Services = MikroTik_Node.Attributes("Address_Lists_CreateFor_Services").Value
            If Not IsNothing(MikroTik_Node.Attributes("Address_Lists_CreateFor_Turbo")) Then Address_Lists_CreateFor_Turbo = MikroTik_Node.Attributes("Address_Lists_CreateFor_Turbo").Value
            If Not IsNothing(MikroTik_Node.Attributes("Address_Lists_CreateFor_DelayedFee")) Then Address_Lists_CreateFor_DelayedFee = MikroTik_Node.Attributes("Address_Lists_CreateFor_DelayedFee").Value
            If Not IsNothing(MikroTik_Node.Attributes("Address_Lists_CreateFor_OFFClients")) Then Address_Lists_CreateFor_OFFClients = MikroTik_Node.Attributes("Address_Lists_CreateFor_OFFClients").Value
            If Not IsNothing(MikroTik_Node.Attributes("SlowMode")) Then SlowMode = MikroTik_Node.Attributes("SlowMode").Value

            ' Cycle intervals use a single "*" separator and pass an IsNumeric check before CSng,
            ' so "1.5*x*3" gives [1.5, 3]. Both calls follow the current culture's decimal
            ' separator.
            If Not IsNothing(MikroTik_Node.Attributes("CycleIntervals")) Then
                Dim Array_ = MikroTik_Node.Attributes("CycleIntervals").Value.Split("*")
                For Each OG_ID In Array_
                    If IsNumeric(OG_ID) Then CycleIntervals.Add(CSng(OG_ID))
                Next
            End If

            ' ByIntervals is handed to the connection while still empty. It receives its items
            ' only after the connection exists, because GetInterfaceFromXML takes that connection
            ' as an argument.
            Dim ByIntervals As New List(Of InterfaceBallanceInfo)

            Dim LinkedTarifs_List As New List(Of Long)
            Dim LinkedTarifs_old As New List(Of String)
            ' Linked tariff entries of five characters or fewer are discarded. Longer numeric ones
            ' become Long ids, and anything else goes to the legacy list: "12345" is dropped,
            ' "1000042" becomes 1000042, "tarifA1" goes to LinkedTarifs_old.
            For Each lt As String In LinkedTarifs_
                If lt.Length > 5 Then
                    If IsNumeric(lt) Then
                        LinkedTarifs_List.Add(lt)
                    Else
                        LinkedTarifs_old.Add(lt)
                    End If
                End If
            Next

            ' The lookup by GUID decides between the create and update branches below. A missing
            ' GUID attribute leaves GUID at 0 for the lookup.
            Dim tmpMikroTik As Settings.Connection = FindTikIndexFromGUID2(GUID)

            ' A FlowPort below 1 means not configured. The existing connection's port is kept if
            ' it has one, otherwise GetFirstFreeFlowPort supplies one. For example, with the
            ' attribute absent and an existing port of 2056 the result is 2056, while a new
            ' connection gets the first free port.
            If FlowPort < 1 Then
                If Not IsNothing(tmpMikroTik) Then
                    FlowPort = tmpMikroTik.FlowPort
                End If
                If FlowPort < 1 Then
                    FlowPort = GetFirstFreeFlowPort()
                End If
            End If

            ' A new connection gets most settings through the constructor. ApiVer and
            ' WriteMACtoHotSpot are not constructor arguments, so they are set right after it.
            If IsNothing(tmpMikroTik) Then
                tmpMikroTik = New Settings.Connection(IP, Port, Login, Pass,
                                                    LinkedTarifs_List, Enabled, UseSimpleQueues, SimpleQueuesWithOnlyConnectedUsers,
                                                    ProcessPPP, NoSendOthersLimitsDown, CreateNATrules, UseOthersFirewall, ReadIPFromDHCP, ReadARPFromList, OtherNAT, GUID, Comment, FlowPort,
                                                    Address_Lists_CreateFor_Tarifs, Address_Lists_CreateFor_Groups, Address_Lists_CreateFor_Services,
                                                    Address_Lists_CreateFor_Turbo, Address_Lists_CreateFor_DelayedFee, Address_Lists_CreateFor_OFFClients,
                                                    UseQueueTree, Address_Lists_CreateFor_Tarifs_OFF, Address_Lists_CreateFor_Tarifs_Credit, ProcessPPP2,
                                                    OtherMangle,
                                                    CreatePPPserv, PoolsInMikroTik, ProcessRoutes, ProcessMangle, OtherFirewall, ByIntervals, RemoveArchivePPP, HotSpotIP, ProcessUserManager)
                tmpMikroTik.ApiVer = ApiVer
                tmpMikroTik.WriteMACtoHotSpot = WriteMACtoHotSpot
            Else
                ' The existing instance is updated in place while holding a lock on itself, so
                ' other code that locks the same connection does not see a half-applied mix of old
                ' and new values. Assignments after End SyncLock run without that lock.
                SyncLock tmpMikroTik
                    tmpMikroTik.IP = IP
                    tmpMikroTik.Port = Port
                    tmpMikroTik.Login = Login
                    tmpMikroTik.Pass = Pass
                    ' Each list-valued setting is replaced by the freshly parsed list instead of
                    ' being merged, so entries removed from the XML disappear from the connection.
                    tmpMikroTik.LinkedTarifs.Clear()
                    tmpMikroTik.LinkedTarifs.Clear()
                    tmpMikroTik.LinkedTarifs = LinkedTarifs_List
                    tmpMikroTik.Enabled = Enabled
                    tmpMikroTik.UseSimpleQueues = UseSimpleQueues
                    tmpMikroTik.SimpleQueuesWithOnlyConnectedUsers = SimpleQueuesWithOnlyConnectedUsers
                    tmpMikroTik.ProcessPPP = ProcessPPP
                    tmpMikroTik.NoSendOthersLimitsDown = NoSendOthersLimitsDown
                    tmpMikroTik.CreateNATrules = CreateNATrules
                    tmpMikroTik.UseFirewall = UseOthersFirewall
                    tmpMikroTik.ReadIPFromDHCP = ReadIPFromDHCP
                    tmpMikroTik.ReadARPFromList = ReadARPFromList
                    tmpMikroTik.OtherNAT = OtherNAT
                    tmpMikroTik.Comment = Comment
                    tmpMikroTik.FlowPort = FlowPort
                    tmpMikroTik.Address_Lists_CreateFor_Tarifs = Address_Lists_CreateFor_Tarifs
                    tmpMikroTik.Address_Lists_CreateFor_Groups = Address_Lists_CreateFor_Groups
                    tmpMikroTik.Address_Lists_CreateFor_Services = Address_Lists_CreateFor_Services
                    tmpMikroTik.Address_Lists_CreateFor_Turbo = Address_Lists_CreateFor_Turbo
                    tmpMikroTik.Address_Lists_CreateFor_DelayedFee = Address_Lists_CreateFor_DelayedFee
                    tmpMikroTik.Address_Lists_CreateFor_OFFClients = Address_Lists_CreateFor_OFFClients
                    tmpMikroTik.UseQueueTree = UseQueueTree
                    tmpMikroTik.Address_Lists_CreateFor_Tarifs_OFF = Address_Lists_CreateFor_Tarifs_OFF
                    tmpMikroTik.Address_Lists_CreateFor_Tarifs_Credit = Address_Lists_CreateFor_Tarifs_Credit
                    tmpMikroTik.ProcessPPP2 = ProcessPPP2
                    tmpMikroTik.OtherMangle = OtherMangle
                    tmpMikroTik.CreatePPPserv = CreatePPPserv
                    tmpMikroTik.PoolsInMikroTik = PoolsInMikroTik
                    tmpMikroTik.ProcessRoutes = ProcessRoutes
                    tmpMikroTik.ProcessMangle = ProcessMangle
                    tmpMikroTik.OtherFirewall = OtherFirewall
                    ' InterfaceBallance is replaced with ByIntervals, which has no items at this
                    ' point; the BallanceItem children are added to it further down.
                    tmpMikroTik.InterfaceBallance.Clear()
                    tmpMikroTik.InterfaceBallance = ByIntervals
                    tmpMikroTik.RemoveArchivePPP = RemoveArchivePPP
                    tmpMikroTik.HotSpotIP = HotSpotIP
                    tmpMikroTik.ProcessUserManager = ProcessUserManager
                    tmpMikroTik.ApiVer = ApiVer
                    tmpMikroTik.WriteMACtoHotSpot = WriteMACtoHotSpot
                End SyncLock
            End If

            ' Slow mode and cycle intervals are applied only while initial loading is in progress.
            ' Once MyParams.Initialized is set, a reload leaves these two settings as they were on
            ' an existing connection.
            If Not MyParams.Initialized Then
                Dim sumtimers As Integer = 0
                ' With ten or more connections already registered and slow mode requested, the
                ' SlowMode values of the registered connections are summed with Int, starting from
                ' the last one. As soon as the running total exceeds 20, this connection's slow
                ' mode is switched off and the scan stops.
                If MyParams.ConnectParams.Count >= 10 And SlowMode = True Then
                    For ind_ As Integer = MyParams.ConnectParams.Count - 1 To 0 Step -1
                        Dim tmpMT As Settings.Connection = MyParams.ConnectParams.Item(ind_)
                        sumtimers += Int(tmpMT.SlowMode)
                        If sumtimers > 20 Then
                            SlowMode = False
                            Exit For
                        End If
                    Next
                End If
                tmpMikroTik._SlowMode = SlowMode
                tmpMikroTik.CycleIntervals = CycleIntervals

            End If


            Dim InterfaceNodes As XmlNodeList
            ' Each BallanceItem child is parsed against the resolved connection, and items for
            ' which GetInterfaceFromXML returns Nothing are skipped.
            InterfaceNodes = MikroTik_Node.SelectNodes("InterfacesBallance/BallanceItem")
            If Not IsNothing(InterfaceNodes) Then
                For Each Contact_Node As XmlNode In InterfaceNodes
                    Dim tmpC = GetInterfaceFromXML(Contact_Node, tmpMikroTik, False)
                    If Not IsNothing(tmpC) Then ByIntervals.Add(tmpC)
                Next
            End If

            If CFG_VER < 57 Or ConnectionName.Length = 0 Then ConnectionName = (tmpMikroTik.IP & ":" & tmpMikroTik.Port).Replace(":8728", "")
            tmpMikroTik.ConnectionName = ConnectionName

            tmpMikroTik.GetTrafficAndSpeedFrom = GetTrafficAndSpeedFrom

            tmpMikroTik.InterfacesList.Clear()
            tmpMikroTik.InterfacesList = InterfacesList
            tmpMikroTik.NoBillSimpleQueue = NoBillSimpleQueue
            tmpMikroTik.DHCP_Servers.Clear()
            tmpMikroTik.DHCP_Servers = DHCP_Servers

            ' DHCP_Servers_UP holds an upper-cased copy of each DHCP server name in the same order
            ' and is rebuilt on every load.
            For Each DHCP As String In DHCP_Servers
                DHCP_Servers_UP.Add(DHCP.ToUpper)
            Next
            tmpMikroTik.DHCP_Servers_UP.Clear()
            tmpMikroTik.DHCP_Servers_UP = DHCP_Servers_UP
            tmpMikroTik.PPPprofiles.Clear()
            tmpMikroTik.PPPprofiles = PPPprofiles
            tmpMikroTik.UserManagerCustomers = UserManagerCustomers
            tmpMikroTik.UserManagerProfiles = UserManagerProfiles

            Try
                If Not IsNumeric(BlockTarifGUID) Then
                    If Not IsNothing(SLC.OldTiksToTarifs) Then SLC.OldTiksToTarifs.Add({CStr(BlockTarifGUID)})
                    BlockTarifGUID = 0
                End If
            Catch ex As Exception
            End Try

            ' A non-positive ping check interval falls back to 120, so 0 becomes 120, the same
            ' value used when the attribute is absent.
            If PingCheckInterval < 1 Then PingCheckInterval = 120

            tmpMikroTik.UseHotSpotRedirect = UseHotSpotRedirect
            tmpMikroTik.UseOutBalance = UseOutBalance
            tmpMikroTik.AlwaysDynamicAdrLists = AlwaysDynamicAdrLists
            tmpMikroTik.CheckAliveOnBallance = CheckAliveOnBallance
            tmpMikroTik.ObjectsForBallancing.Clear()
            tmpMikroTik.ObjectsForBallancing = ObjectsForBallancing_
            tmpMikroTik.AfterPayGetOutFromBlockTariff = AfterPayGetOutFromBlockTariff

            tmpMikroTik.PingPacketSize = PingPacketSize
            tmpMikroTik.PingHosts = PingHosts
            tmpMikroTik.MaxPing = MaxPing
            tmpMikroTik.CheckInterval = PingCheckInterval
            tmpMikroTik.NetFlowInterface = TmpInterfaces
            tmpMikroTik.LocationInfo = LocationInfo
            tmpMikroTik.AlertWhenWANdown = AlertWhenWANdown
            tmpMikroTik.NotificationToMaster = NotificationToMaster
            tmpMikroTik.BlockTarifGUID = BlockTarifGUID
            ' The legacy list is assigned only when non-numeric entries were found, so an existing
            ' LinkedTarifs_old survives a load that contains none.
            If LinkedTarifs_old.Count > 0 Then tmpMikroTik.LinkedTarifs_old = LinkedTarifs_old

            ' Configs older than version 58 mark the connection as needing synchronisation.
            If CFG_VER < 58 Then tmpMikroTik.NeedToSync = True

            ' During initial loading, a single connection with UseOutBalance turns the global flag
            ' on. This code never clears it, so it stays on even if later connections do not use
            ' balancing.
            If MyParams.Initialized = False AndAlso UseOutBalance = True Then MyParams.GlobalUseLanBalance = True

            Try
                ' When Ver is below 40, the nine per-connection flags just loaded are overwritten
                ' with their global MyParams counterparts. An exception here is swallowed and
                ' leaves whatever was already assigned.
                If Ver < 40 Then
                    tmpMikroTik.UseSimpleQueues = MyParams.UseSimpleQueues
                    tmpMikroTik.SimpleQueuesWithOnlyConnectedUsers = MyParams.SimpleQueuesWithOnlyConnectedUsers
                    tmpMikroTik.ProcessPPP = MyParams.ProcessPPP
                    tmpMikroTik.NoSendOthersLimitsDown = MyParams.NoSendOthersLimitsDown
                    tmpMikroTik.CreateNATrules = MyParams.BillParams.CreateNATrules
                    tmpMikroTik.OtherNAT = MyParams.OthrerNAT
                    tmpMikroTik.UseFirewall = MyParams.UseOthersFirewall
                    tmpMikroTik.ReadIPFromDHCP = MyParams.ReadIPFromDHCP
                    tmpMikroTik.ReadARPFromList = MyParams.ReadARPFromList
                End If
            Catch ex As Exception
            End Try

            tmpMikroTik.UseNetFlow = UseNetFlow
            ' The per-connection NetFlow mode is set to 2 whatever the attribute holds; the parsed
            ' NetFlowStatMode reaches only the global setting in the step below.
            tmpMikroTik.NetFlowStatMode = 2
            tmpMikroTik.NoCreateNetFlowTarget = NoCreateNetFlowTarget
            tmpMikroTik.NoWriteGetway = NoWriteGetway
            tmpMikroTik.ReadHotspot = ReadHotspot
            tmpMikroTik.UsePCQforSimpleQueues = UsePCQforSimpleQueues
            tmpMikroTik.OnlyStaticPortNetFlow = OnlyStaticPortNetFlow


            Try
                ' This element's NetFlowStatMode becomes the global MyParams.NetFlowStatMode only
                ' while no connection is registered yet and Ver is below 103.
                If MyParams.ConnectParams.Count = 0 Then
                    If Ver < 103 Then MyParams.NetFlowStatMode = NetFlowStatMode
                End If
            Catch ex As Exception
            End Try

            RefDBoj()

            Return tmpMikroTik
        Catch ex As Exception
            ' No partial connection is returned after an error. However, in the update branch an
            ' existing instance may already carry part of the new values when the exception is
            ' raised.
            ErrorToLog(ex, "", False, False, False)
            Return Nothing
        End Try

    End Function

#End Region

End Class
End Namespace
