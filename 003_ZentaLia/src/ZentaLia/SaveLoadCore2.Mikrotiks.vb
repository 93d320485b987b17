' Reads one router connection's settings from an XML element's attributes into a
' Settings.Connection, either building a new object or overwriting an already loaded one with the
' same GUID. Every attribute is optional: a missing one keeps the default declared at the top of
' the function. Parsed values are first collected in locals, then copied onto the connection. Part
' of that copy runs under a lock and the rest outside it. The last steps apply config-version
' adjustments and copy some values from the global MyParams object: older settings files get names
' rebuilt, a forced resync and shared defaults. Any exception is logged, and the function then
' returns Nothing instead of a partial connection.
Imports System.Collections.Concurrent
Imports System.Collections.ObjectModel
Imports System.Runtime.CompilerServices
Imports System.Security.Cryptography
Imports System.Web.Script.Serialization
Imports System.Windows.Forms
Imports System.Xml
Imports ZentaLia.Core_Base
Imports MySql.Data.MySqlClient
Imports Newtonsoft.Json
Imports Renci.SshNet
Imports Renci.SshNet.Common


Namespace ZentaLia
Partial Class SaveLoadCore2

#Region "LOAD TIKS"

    ''' <summary>
    ''' Returns the loaded or updated connection, or Nothing if any step throws. CFG_VER defaults to
    ''' 999, so calls without it skip the rebuilt-name and NeedToSync steps, which run only below 57
    ''' and 58. The ConnectionName rebuild also runs whenever the stored name is empty.
    ''' </summary>
    Friend Function GetMikrotikFromXML(MikroTik_Node As XmlNode, Optional ByVal IsImport As Boolean = False, Optional ByVal CFG_VER As Integer = 999) As Settings.Connection 'Утилиты
        ' These locals are the defaults used when an attribute is absent, so an element with only
        ' a GUID still yields a full connection. Port 8728 here matches the suffix stripped from
        ' the generated connection name further down.
        Dim IP = ""
        Dim Port = 8728

        Dim Login = "admin"
        Dim Pass As String = ""
        Dim Name As String = ""
        Dim ConnectionName = ""
        Dim InterfacesList As New List(Of String)
        Dim NoBillSimpleQueue As New List(Of String)
        Dim LinkedTarifs As New List(Of String)
        ' A GUID of 0 is what FindTikIndexFromGUID2 receives when the element has no GUID
        ' attribute.
        Dim GUID As Long = 0
        Dim Enabled = True
        Dim DHCP_Servers As New List(Of String)
        Dim DHCP_Servers_UP As New List(Of String)
        Dim PPPprofiles As New List(Of String)
        Dim ObjectsForBallancing As New List(Of Long)
        Dim BlockTarifGUID As Long = 0
        Dim GetTrafficAndSpeedFrom As Integer = 0
        Dim ApiVer As Integer = 1
        Dim UseHotSpotRedirect As Boolean = False
        Dim UseSimpleQueues = True
        Dim UsePCQforSimpleQueues As Boolean = False
        Dim SimpleQueuesWithOnlyConnectedUsers = True
        Dim ProcessPPP = True
        Dim ProcessPPP2 = True
        Dim NoSendOthersLimitsDown = False
        Dim CreateNATrules = True
        Dim OtherNAT = False
        Dim OtherMangle = False
        Dim OtherFirewall = False
        Dim ProcessRoutes = True
        Dim ProcessMangle = True
        Dim CreatePPPserv = False
        Dim PoolsInMikroTik = True
        Dim WriteMACtoHotSpot As Boolean = True
        Dim ReadHotspot As Boolean = False
        Dim LocationInfo = ""
        Dim UseOthersFirewall As Boolean = False
        Dim ReadIPFromDHCP As Boolean = True
        Dim ReadARPFromList As Boolean = True
        Dim OnlyStaticPortNetFlow As Boolean = False
        Dim UseNetFlow As Boolean = False
        Dim NetFlowStatMode As Integer = 0
        Dim NoCreateNetFlowTarget As Boolean = False
        ' Filled from a semicolon list; if it stays empty after parsing, the single entry "all" is
        ' added.
        Dim NetFlowInterface As New List(Of String)
        Dim NetFlowInterfaceSTR As String = ""
        Dim NoWriteGetway As Boolean = False
        Dim UseQueueTree As Boolean = False
        Dim UseOutBalance As Boolean = False
        Dim CheckAliveOnBallance As Boolean = False
        Dim AlwaysDynamicAdrLists As Boolean = False
        Dim AfterPayGetOutFromBlockTariff As Boolean = False
        Dim RemoveArchivePPP As Boolean = True
        Dim HotSpotIP As String = ""
        Dim ProcessUserManager As Boolean = True
        Dim UserManagerCustomers As New List(Of String)
        Dim UserManagerProfiles As New List(Of String)
        Dim PingPacketSize As Integer = 1024
        Dim MaxPing As Integer = 1500
        Dim CheckInterval As Integer = 120
        Dim PingHosts As String = "8.8.8.8, 8.8.4.4"
        Dim NotificationToMaster As Long = 0
        Dim AlertWhenWANdown As Boolean = False
        Dim SlowMode As Boolean = False
        ' Only numeric pieces of the "*"-separated attribute reach this list, and it is copied to
        ' the connection only on the first load.
        Dim CycleIntervals As New List(Of Single)
        Dim Address_Lists_CreateFor_Tarifs As Boolean = True
        Dim Address_Lists_CreateFor_Tarifs_OFF As Boolean = True
        Dim Address_Lists_CreateFor_Tarifs_Credit As Boolean = True
        Dim Address_Lists_CreateFor_Groups As Boolean = True
        Dim Address_Lists_CreateFor_Services As Boolean = True
        Dim Address_Lists_CreateFor_Turbo As Boolean = True
        Dim Address_Lists_CreateFor_DelayedFee As Boolean = True
        Dim Address_Lists_CreateFor_OFFClients As Boolean = True

        Try

            ' Each attribute value is a string assigned to a typed local through implicit
            ' conversion. A value that cannot convert, such as "abc" for GUID or "yes" for
            ' Enabled, throws and sends control to the outer Catch, so one bad attribute makes the
            ' whole connection fail to load.
            If Not IsNothing(MikroTik_Node.Attributes("GUID")) Then GUID = MikroTik_Node.Attributes("GUID").Value
            If Not IsNothing(MikroTik_Node.Attributes("ConnectionName")) Then ConnectionName = MikroTik_Node.Attributes("ConnectionName").Value
            If Not IsNothing(MikroTik_Node.Attributes("IP")) Then IP = MikroTik_Node.Attributes("IP").Value
            If Not IsNothing(MikroTik_Node.Attributes("Port")) Then Port = MikroTik_Node.Attributes("Port").Value
            If Not IsNothing(MikroTik_Node.Attributes("Login")) Then Login = MikroTik_Node.Attributes("Login").Value
            ' The stored password is passed through Crp.Decrypt before use; the plain result is
            ' what the connection receives.
            If Not IsNothing(MikroTik_Node.Attributes("Pass")) Then Pass = Crp.Decrypt(MikroTik_Node.Attributes("Pass").Value, False)
            If Not IsNothing(MikroTik_Node.Attributes("Comment")) Then Name = MikroTik_Node.Attributes("Comment").Value
            If Not IsNothing(MikroTik_Node.Attributes("Enabled")) Then Enabled = MikroTik_Node.Attributes("Enabled").Value
            If Not IsNothing(MikroTik_Node.Attributes("ApiVer")) Then ApiVer = MikroTik_Node.Attributes("ApiVer").Value
            ' VB Split on "**" keeps empty pieces, so an attribute that is present but empty adds
            ' one empty string rather than nothing. Unlike the tariff and balancing lists, these
            ' lists are not filtered afterwards.
            If Not IsNothing(MikroTik_Node.Attributes("InterfacesList")) Then InterfacesList.AddRange(Split(MikroTik_Node.Attributes("InterfacesList").Value, "**"))
            If Not IsNothing(MikroTik_Node.Attributes("NoBillSimpleQueue")) Then NoBillSimpleQueue.AddRange(Split(MikroTik_Node.Attributes("NoBillSimpleQueue").Value, "**"))
            If Not IsNothing(MikroTik_Node.Attributes("DHCP_Servers")) Then DHCP_Servers.AddRange(Split(MikroTik_Node.Attributes("DHCP_Servers").Value, "**"))
            If Not IsNothing(MikroTik_Node.Attributes("PPPprofiles")) Then PPPprofiles.AddRange(Split(MikroTik_Node.Attributes("PPPprofiles").Value, "**"))
            If Not IsNothing(MikroTik_Node.Attributes("LinkedTarifs")) Then LinkedTarifs.AddRange(Split(MikroTik_Node.Attributes("LinkedTarifs").Value, "**"))
            If Not IsNothing(MikroTik_Node.Attributes("BlockTarifGUID")) Then BlockTarifGUID = MikroTik_Node.Attributes("BlockTarifGUID").Value
            If Not IsNothing(MikroTik_Node.Attributes("GetTrafficAndSpeedFrom")) Then GetTrafficAndSpeedFrom = MikroTik_Node.Attributes("GetTrafficAndSpeedFrom").Value
            ' FlowPort stays 0 when the attribute is missing; values below 1 are treated as unset
            ' in the port selection after the lookup.
            Dim FlowPort = 0
            If Not IsNothing(MikroTik_Node.Attributes("FlowPort")) Then FlowPort = MikroTik_Node.Attributes("FlowPort").Value
            If Not IsNothing(MikroTik_Node.Attributes("OnlyStaticPortNetFlow")) Then OnlyStaticPortNetFlow = MikroTik_Node.Attributes("OnlyStaticPortNetFlow").Value
            If Not IsNothing(MikroTik_Node.Attributes("ProcessUserManager")) Then ProcessUserManager = MikroTik_Node.Attributes("ProcessUserManager").Value
            ' User manager lists use "|+|" as the separator instead of "**", so their items may
            ' contain asterisks.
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
            ' The attribute is named PingCheckInterval, but it fills CheckInterval, which is later
            ' forced to 120 if below 1.
            If Not IsNothing(MikroTik_Node.Attributes("PingCheckInterval")) Then CheckInterval = MikroTik_Node.Attributes("PingCheckInterval").Value

            If Not IsNothing(MikroTik_Node.Attributes("UseOthersFirewall")) Then UseOthersFirewall = MikroTik_Node.Attributes("UseOthersFirewall").Value
            If Not IsNothing(MikroTik_Node.Attributes("ReadIPFromDHCP")) Then ReadIPFromDHCP = MikroTik_Node.Attributes("ReadIPFromDHCP").Value
            If Not IsNothing(MikroTik_Node.Attributes("ReadARPFromList")) Then ReadARPFromList = MikroTik_Node.Attributes("ReadARPFromList").Value
            If Not IsNothing(MikroTik_Node.Attributes("AfterPayGetOutFromBlockTariff")) Then AfterPayGetOutFromBlockTariff = MikroTik_Node.Attributes("AfterPayGetOutFromBlockTariff").Value
            If Not IsNothing(MikroTik_Node.Attributes("AlertWhenWANdown")) Then AlertWhenWANdown = MikroTik_Node.Attributes("AlertWhenWANdown").Value
            If Not IsNothing(MikroTik_Node.Attributes("NotificationToMaster")) Then NotificationToMaster = MikroTik_Node.Attributes("NotificationToMaster").Value
            If Not IsNothing(MikroTik_Node.Attributes("UseNetFlow")) Then UseNetFlow = MikroTik_Node.Attributes("UseNetFlow").Value
            If Not IsNothing(MikroTik_Node.Attributes("NetFlowStatMode")) Then NetFlowStatMode = MikroTik_Node.Attributes("NetFlowStatMode").Value
            If Not IsNothing(MikroTik_Node.Attributes("NoCreateNetFlowTarget")) Then NoCreateNetFlowTarget = MikroTik_Node.Attributes("NoCreateNetFlowTarget").Value
            If Not IsNothing(MikroTik_Node.Attributes("NetFlowInterface")) Then
                NetFlowInterfaceSTR = MikroTik_Node.Attributes("NetFlowInterface").Value
                ' Empty pieces are skipped, so "ether1;;ether2;" yields two interfaces.
                For Each s In MikroTik_Node.Attributes("NetFlowInterface").Value.Split(";")
                    If s.Length > 0 Then NetFlowInterface.Add(s)
                Next
            End If

            ' An absent, empty or separator-only attribute all end up as the single entry "all".
            If NetFlowInterface.Count = 0 Then NetFlowInterface.Add("all")

            If Not IsNothing(MikroTik_Node.Attributes("NoWriteGetway")) Then NoWriteGetway = MikroTik_Node.Attributes("NoWriteGetway").Value
            If Not IsNothing(MikroTik_Node.Attributes("UseQueueTree")) Then UseQueueTree = MikroTik_Node.Attributes("UseQueueTree").Value
            If Not IsNothing(MikroTik_Node.Attributes("UseOutBalance")) Then UseOutBalance = MikroTik_Node.Attributes("UseOutBalance").Value
            If Not IsNothing(MikroTik_Node.Attributes("ObjectsForBallancing")) Then
                ' Non-numeric pieces, including the empty string left by an empty attribute, are
                ' dropped; each numeric piece is converted to Long when added.
                For Each s In Split(MikroTik_Node.Attributes("ObjectsForBallancing").Value, "**")
                    If IsNumeric(s) Then ObjectsForBallancing.Add(s)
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
            If Not IsNothing(MikroTik_Node.Attributes("CycleIntervals")) Then
                ' Intervals are split on a single "*", not "**"; a value like "1.5*x*3" yields 1.5
                ' and 3 after the numeric check.
                For Each s In MikroTik_Node.Attributes("CycleIntervals").Value.Split("*")
                    If IsNumeric(s) Then CycleIntervals.Add(s)
                Next
            End If


            ' This list is handed to the connection while still empty. It is filled only after the
            ' connection exists, because GetInterfaceFromXML needs that connection as an argument.
            Dim InterArr As New List(Of InterfaceBallanceInfo)

            Dim TarifsArr As New List(Of Long)
            Dim TarifsArr_old As New List(Of String)

            ' Linked tariff entries of five characters or fewer are dropped. Longer numeric ones
            ' become Long GUIDs, and longer non-numeric ones go to TarifsArr_old. For example
            ' "1234567" becomes a GUID, "tariff-basic" goes to the old list, and "42" is ignored.
            For Each Item In LinkedTarifs
                If Item.Length > 5 Then
                    If IsNumeric(Item) Then
                        TarifsArr.Add(Item)
                    Else
                        TarifsArr_old.Add(Item)
                    End If
                End If
            Next


            ' If a connection with this GUID is already loaded, it is updated in place instead of
            ' being replaced. Code that already holds that object therefore sees the new settings.
            Dim Tik = FindIndexCore.FindTikIndexFromGUID2(GUID)

            'Test All Port
            If FlowPort < 1 Then
                ' A missing or non-positive port first falls back to the existing connection's
                ' port, so a reload keeps its port. Only if that is also below 1 is a fresh one
                ' taken from GetFirstFreeFlowPort.
                If Not IsNothing(Tik) Then FlowPort = Tik.FlowPort
                If FlowPort < 1 Then FlowPort = GetFirstFreeFlowPort()
            End If


            If IsNothing(Tik) Then

                ' New connections take most settings through the constructor. TarifsArr carries
                ' only the numeric GUIDs; the non-numeric entries are attached later and only when
                ' there are any.
                Tik = New Settings.Connection(IP, Port, Login, Pass,
                                              TarifsArr, Enabled, UseSimpleQueues,
                                              SimpleQueuesWithOnlyConnectedUsers, ProcessPPP,
                                              NoSendOthersLimitsDown, CreateNATrules, UseOthersFirewall,
                                              ReadIPFromDHCP, ReadARPFromList, OtherNAT, GUID, Name,
                                              FlowPort, Address_Lists_CreateFor_Tarifs, Address_Lists_CreateFor_Groups,
                                              Address_Lists_CreateFor_Services, Address_Lists_CreateFor_Turbo,
                                              Address_Lists_CreateFor_DelayedFee, Address_Lists_CreateFor_OFFClients, UseQueueTree, Address_Lists_CreateFor_Tarifs_OFF,
                                              Address_Lists_CreateFor_Tarifs_Credit, ProcessPPP2, OtherMangle, CreatePPPserv, PoolsInMikroTik, ProcessRoutes, ProcessMangle, OtherFirewall,
                                              InterArr, RemoveArchivePPP, HotSpotIP, ProcessUserManager)
                ' ApiVer and WriteMACtoHotSpot are not constructor arguments, so both branches set
                ' them explicitly.
                Tik.ApiVer = ApiVer
                Tik.WriteMACtoHotSpot = WriteMACtoHotSpot
            Else
                ' The existing object is locked while its core settings are overwritten. Code that
                ' also locks on it sees all of this block's assignments or none of them.
                ' Everything after End SyncLock is written without the lock.
                SyncLock Tik
                    Tik.IP = IP
                    Tik.Port = Port
                    Tik.Login = Login
                    Tik.Pass = Pass
                    Tik.LinkedTarifs.Clear()

                    Tik.LinkedTarifs.Clear()
                    Tik.LinkedTarifs = TarifsArr

                    Tik.Enabled = Enabled
                    Tik.UseSimpleQueues = UseSimpleQueues
                    Tik.SimpleQueuesWithOnlyConnectedUsers = SimpleQueuesWithOnlyConnectedUsers
                    Tik.ProcessPPP = ProcessPPP
                    Tik.NoSendOthersLimitsDown = NoSendOthersLimitsDown
                    Tik.CreateNATrules = CreateNATrules
                    ' UseOthersFirewall is stored in the connection's UseFirewall property;
                    ' OtherFirewall is a separate flag set below.
                    Tik.UseFirewall = UseOthersFirewall
                    Tik.ReadIPFromDHCP = ReadIPFromDHCP
                    Tik.ReadARPFromList = ReadARPFromList
                    Tik.OtherNAT = OtherNAT
                    Tik.Comment = Name
                    Tik.FlowPort = FlowPort
                    Tik.Address_Lists_CreateFor_Tarifs = Address_Lists_CreateFor_Tarifs
                    Tik.Address_Lists_CreateFor_Groups = Address_Lists_CreateFor_Groups
                    Tik.Address_Lists_CreateFor_Services = Address_Lists_CreateFor_Services

                    Tik.Address_Lists_CreateFor_Turbo = Address_Lists_CreateFor_Turbo
                    Tik.Address_Lists_CreateFor_DelayedFee = Address_Lists_CreateFor_DelayedFee
                    Tik.Address_Lists_CreateFor_OFFClients = Address_Lists_CreateFor_OFFClients
                    Tik.UseQueueTree = UseQueueTree
                    Tik.Address_Lists_CreateFor_Tarifs_OFF = Address_Lists_CreateFor_Tarifs_OFF
                    Tik.Address_Lists_CreateFor_Tarifs_Credit = Address_Lists_CreateFor_Tarifs_Credit
                    Tik.ProcessPPP2 = ProcessPPP2
                    Tik.OtherMangle = OtherMangle
                    Tik.CreatePPPserv = CreatePPPserv
                    Tik.PoolsInMikroTik = PoolsInMikroTik

                    Tik.ProcessRoutes = ProcessRoutes
                    Tik.ProcessMangle = ProcessMangle
                    Tik.OtherFirewall = OtherFirewall

                    Tik.InterfaceBallance.Clear()
                    Tik.InterfaceBallance = InterArr


                    Tik.RemoveArchivePPP = RemoveArchivePPP
                    Tik.HotSpotIP = HotSpotIP
                    Tik.ProcessUserManager = ProcessUserManager

                    Tik.ApiVer = ApiVer
                    Tik.WriteMACtoHotSpot = WriteMACtoHotSpot
                End SyncLock
            End If

            'SAVE VARs ONLY FROM OLD CFG
            If Not MyParams.Initialized Then
                ' Only on the first load, and only for a slow-mode connection when at least ten
                ' connections are already registered: walks the stored connections from the last
                ' to the first, summing Int of each one's SlowMode. If the running total passes
                ' 20, slow mode is switched off for this one and the walk stops.
                If MyParams.ConnectParams.Count >= 10 And SlowMode Then
                    'BUG 20200603
                    '[9.03.2020 12:43:34] Error: Index -2147483648 является недопустимым.
                    '   в System.Collections.ObjectModel.Collection`1.get_Item(Int32 index)

                    Dim modeint As Integer = 0
                    For chcm = MyParams.ConnectParams.Count - 1 To 0 Step -1
                        Dim csl = MyParams.ConnectParams.Item(chcm)
                        modeint += Int(csl.SlowMode)
                        If modeint > 20 Then
                            SlowMode = False
                            Exit For
                        End If
                    Next
                End If
                ' Slow mode and cycle intervals are applied only before MyParams is initialized. A
                ' later reload of the same GUID leaves the values already on the connection
                ' unchanged.
                Tik._SlowMode = SlowMode
                Tik.CycleIntervals = CycleIntervals
            End If
            ' Balance items are child elements rather than attributes. Items that
            ' GetInterfaceFromXML returns as Nothing are skipped and do not stop the load.
            Dim BallanceNodes As XmlNodeList = MikroTik_Node.SelectNodes("InterfacesBallance/BallanceItem")
            If Not IsNothing(BallanceNodes) Then
                For Each BallanceNode As XmlNode In BallanceNodes
                    Dim tbi = GetInterfaceFromXML(BallanceNode, Tik, False)
                    If Not IsNothing(tbi) Then
                        InterArr.Add(tbi)
                    End If
                Next
            End If
            If CFG_VER < 57 Or ConnectionName.Length = 0 Then
                ConnectionName = (Tik.IP & ":" & Tik.Port).Replace(":8728", "")
            End If
            Tik.ConnectionName = ConnectionName
            Tik.GetTrafficAndSpeedFrom = GetTrafficAndSpeedFrom
            Tik.InterfacesList.Clear()
            Tik.InterfacesList = InterfacesList
            Tik.NoBillSimpleQueue = NoBillSimpleQueue
            Tik.DHCP_Servers.Clear()
            Tik.DHCP_Servers = DHCP_Servers
            ' Uppercase copies of the DHCP server names are kept beside the originals in
            ' DHCP_Servers_UP.
            For Each item In DHCP_Servers
                DHCP_Servers_UP.Add(item.ToUpper)
            Next
            Tik.DHCP_Servers_UP.Clear()
            Tik.DHCP_Servers_UP = DHCP_Servers_UP
            Tik.PPPprofiles.Clear()
            Tik.PPPprofiles = PPPprofiles
            Tik.UserManagerCustomers = UserManagerCustomers
            Tik.UserManagerProfiles = UserManagerProfiles
            Try
                If Not IsNumeric(BlockTarifGUID) Then
                    If Not IsNothing(SLC.OldTiksToTarifs) Then SLC.OldTiksToTarifs.Add(New String() {BlockTarifGUID})
                    BlockTarifGUID = 0
                End If
            Catch ex As Exception

            End Try

            ' A zero or negative check interval, including one that came from the XML, is replaced
            ' by the 120 default.
            If CheckInterval < 1 Then CheckInterval = 120
            Tik.UseHotSpotRedirect = UseHotSpotRedirect
            Tik.UseOutBalance = UseOutBalance
            Tik.AlwaysDynamicAdrLists = AlwaysDynamicAdrLists
            Tik.CheckAliveOnBallance = CheckAliveOnBallance
            Tik.ObjectsForBallancing.Clear()
            Tik.ObjectsForBallancing = ObjectsForBallancing
            Tik.AfterPayGetOutFromBlockTariff = AfterPayGetOutFromBlockTariff
            Tik.PingPacketSize = PingPacketSize
            Tik.PingHosts = PingHosts
            Tik.MaxPing = MaxPing
            Tik.CheckInterval = CheckInterval
            Tik.NetFlowInterface = NetFlowInterface
            Tik.LocationInfo = LocationInfo
            Tik.AlertWhenWANdown = AlertWhenWANdown
            Tik.NotificationToMaster = NotificationToMaster
            Tik.BlockTarifGUID = BlockTarifGUID
            ' The old-style tariff list is assigned only when it has entries, so an empty result
            ' leaves whatever the connection already had.
            If TarifsArr_old.Count > 0 Then Tik.LinkedTarifs_old = TarifsArr_old
            ' Connections from configs older than version 58 are marked NeedToSync.
            If CFG_VER < 58 Then Tik.NeedToSync = True
            ' On the first load, one connection with outgoing balancing is enough to turn on
            ' MyParams.GlobalUseLanBalance; this line never turns it off.
            If Not MyParams.Initialized Then If UseOutBalance Then MyParams.GlobalUseLanBalance = True


            Try
                ' When Ver is below 40, the per-connection queue, PPP, NAT, firewall, DHCP and ARP
                ' flags just read are overwritten with the global values from MyParams. Any error
                ' here is swallowed, so the remaining steps still run.
                If Ver < 40 Then
                    Tik.UseSimpleQueues = MyParams.UseSimpleQueues
                    Tik.SimpleQueuesWithOnlyConnectedUsers = MyParams.SimpleQueuesWithOnlyConnectedUsers
                    Tik.ProcessPPP = MyParams.ProcessPPP
                    Tik.NoSendOthersLimitsDown = MyParams.NoSendOthersLimitsDown
                    Tik.CreateNATrules = MyParams.BillParams.CreateNATrules
                    Tik.OtherNAT = MyParams.OthrerNAT
                    Tik.UseFirewall = MyParams.UseOthersFirewall
                    Tik.ReadIPFromDHCP = MyParams.ReadIPFromDHCP
                    Tik.ReadARPFromList = MyParams.ReadARPFromList
                End If
            Catch ex As Exception

            End Try

            Tik.UseNetFlow = UseNetFlow
            ' The connection always gets mode 2, whatever the attribute held. The parsed value is
            ' used only to seed MyParams.NetFlowStatMode, and only when no connections are
            ' registered yet and Ver is below 103.
            Tik.NetFlowStatMode = 2
            Tik.NoCreateNetFlowTarget = NoCreateNetFlowTarget
            Tik.NoWriteGetway = NoWriteGetway
            Tik.ReadHotspot = ReadHotspot
            Tik.UsePCQforSimpleQueues = UsePCQforSimpleQueues
            Tik.OnlyStaticPortNetFlow = OnlyStaticPortNetFlow
            Try
                If MyParams.ConnectParams.Count = 0 Then
                    If Ver < 103 Then MyParams.NetFlowStatMode = NetFlowStatMode
                End If
            Catch ex As Exception

            End Try

            RefDBoj()

            Return Tik
        Catch ex As Exception
            ' The error is logged and Nothing is returned, so callers must check the result before
            ' using it.
            ErrorToLog(ex, "", False, False, False)
            Return Nothing
        End Try
    End Function

#End Region



End Class
End Namespace
