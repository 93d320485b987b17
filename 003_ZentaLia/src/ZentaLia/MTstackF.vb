' Turns MikroTik API reply lines into MTRI records. Each reply is split on "=", so item 0 holds
' the text before the first sign and the later items alternate key, value. Most parsers walk those
' pairs and fill the matching MTRI fields. The compact and positional variants instead read values
' from fixed positions when the item count matches the layout they expect. FindParams covers the
' widest key set by comparing precomputed hashes from MTRI_Hash, GetMTRI applies it to a whole
' list, and rate parsing reads the router version from the optional Parent; rate and limit strings
' are scaled by GetSpeedLimits, GetTrafficRate and GetTrafficRate2. Parse errors go to ErrorToLog,
' and the partly filled record is still returned.
Imports System.Threading

Namespace ZentaLia
Module MTstackF
    Friend TemporaryNoSyncStates As Boolean = False


    ''' <summary>
    ''' Parses each reply line with FindParams and keeps the input order, passing Parent along so
    ''' the rate key can check the router version. FindParams logs its own per-pair errors, so this
    ''' Catch only sees failures outside its pair loop, such as a Nothing line whose Split throws.
    ''' That stops the loop, and the records parsed before it are still returned. An empty or
    ''' Nothing DataList gives an empty list.
    ''' </summary>
    Friend Function GetMTRI(DataList As List(Of String), Optional Parent As MikroTikObjects = Nothing) As List(Of MTRI)
        Dim MTRIList As New List(Of MTRI)
        Try
            For Each ListItem In DataList
                MTRIList.Add(FindParams(ListItem, Parent))
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return MTRIList
    End Function

    Private AddressListsChache As New List(Of MTRI)
    ''' <summary>
    ''' Starts at Date.MinValue, which is earlier than any real timestamp, so it compares as older
    ''' than any time read from the clock.
    ''' </summary>
    Private LastRefAddressListsChache As Date = Date.MinValue
    Friend LastRefSpeed As Date = Now
    ''' <summary>
    ''' A single shared instance created when the module is first used, so each key hash is computed
    ''' once and then reused by every FindParams call.
    ''' </summary>
    Private MTRI_Hash As New MTRI_HashClass
    ''' <summary>
    ''' Holds String.GetHashCode of each API key name so that FindParams can switch on an integer
    ''' instead of comparing strings. String hashes are only guaranteed stable within one process,
    ''' so these values are valid only against hashes computed in the same run and must never be
    ''' stored. Matching is exact and case-sensitive, because "Mbps" and "MBPS" hash differently.
    ''' Two different strings that share a hash would be treated as the same key.
    ''' </summary>
    Friend Class MTRI_HashClass
        Friend Name As Integer = "name".GetHashCode
        Friend ID As Integer = ".id".GetHashCode
        Friend Disabled As Integer = "disabled".GetHashCode
        Friend Comment As Integer = "comment".GetHashCode
        Friend Password As Integer = "password".GetHashCode
        Friend Address As Integer = "address".GetHashCode
        Friend Src_Mac_Address As Integer = "src-mac-address".GetHashCode
        Friend Mac_Address As Integer = "mac-address".GetHashCode
        Friend InterfaceH As Integer = "interface".GetHashCode
        Friend Caller_id As Integer = "caller-id".GetHashCode
        Friend Uptime As Integer = "uptime".GetHashCode
        Friend ActiveAddress As Integer = "active-address".GetHashCode
        Friend Client_id As Integer = "client-id".GetHashCode
        Friend Server As Integer = "server".GetHashCode
        Friend HostName As Integer = "host-name".GetHashCode
        Friend Dynamic As Integer = "dynamic".GetHashCode
        Friend Rate As Integer = "rate".GetHashCode
        Friend Bytes As Integer = "bytes".GetHashCode
        Friend kbps As Integer = "kbps".GetHashCode
        Friend Mbps As Integer = "Mbps".GetHashCode
        Friend TotalQueue As Integer = "total-queue".GetHashCode
        Friend Queue As Integer = "queue".GetHashCode
        Friend Total_Max_Limit As Integer = "total-max-limit".GetHashCode
        Friend Total_Limit_At As Integer = "total-limit-at".GetHashCode
        Friend Max_Limit As Integer = "max-limit".GetHashCode
        Friend LimitAt As Integer = "limit-at".GetHashCode
        Friend Dst As Integer = "dst".GetHashCode
        Friend Priority As Integer = "priority".GetHashCode
        Friend Target_Addresses As Integer = "target-addresses".GetHashCode
        Friend Target As Integer = "target".GetHashCode
        Friend List As Integer = "list".GetHashCode
        Friend User As Integer = "user".GetHashCode
        Friend Action As Integer = "action".GetHashCode
        Friend Vendor As Integer = "vendor".GetHashCode
        Friend Chain As Integer = "chain".GetHashCode
        Friend Local_Address As Integer = "local-address".GetHashCode
        Friend Passthrough As Integer = "passthrough".GetHashCode
        Friend Parent As Integer = "parent".GetHashCode
        Friend Network As Integer = "network".GetHashCode
        Friend Src_Address As Integer = "src-address".GetHashCode
        Friend Dst_Address As Integer = "dst-address".GetHashCode
        Friend Remote_Address As Integer = "remote-address".GetHashCode
        Friend Dst_Address_List As Integer = "dst-address-list".GetHashCode
        Friend Src_Port As Integer = "src-port".GetHashCode
        Friend Kind As Integer = "kind".GetHashCode
        Friend Sfq_Perturb As Integer = "sfq-perturb".GetHashCode
        Friend Dst_Port As Integer = "dst-port".GetHashCode
        Friend To_Ports As Integer = "to-ports".GetHashCode
        Friend Src_Address_List As Integer = "src-address-list".GetHashCode
        Friend New_Routing_Mark As Integer = "new-routing-mark".GetHashCode
        ''' <summary>
        ''' Holds the hash of "routing-mark". FindParams matches it in the same Case as
        ''' New_Routing_Mark, so both keys fill Routing_Mark.
        ''' </summary>
        Friend Routing_Table As Integer = "routing-mark".GetHashCode
        Friend Protocol As Integer = "protocol".GetHashCode
        Friend Service As Integer = "service".GetHashCode
        Friend Tcp_State As Integer = "tcp-state".GetHashCode
        Friend Port As Integer = "port".GetHashCode
        Friend Time As Integer = "time".GetHashCode
        Friend Timeout As Integer = "timeout".GetHashCode
        Friend Size As Integer = "size".GetHashCode
        Friend Sent As Integer = "sent".GetHashCode
        Friend Received As Integer = "received".GetHashCode
        Friend Packet_Loss As Integer = "packet-loss".GetHashCode
        Friend DateH As Integer = "date".GetHashCode
        Friend Started As Integer = "started".GetHashCode
        Friend New_Packet_Mark As Integer = "new-packet-mark".GetHashCode
        Friend Packet_Mark As Integer = "packet-mark".GetHashCode
        Friend Pcq_Burst_Rate As Integer = "pcq-burst-rate".GetHashCode
        Friend Pcq_Burst_Threshold As Integer = "pcq-burst-threshold".GetHashCode
        Friend Pcq_Burst_Time As Integer = "pcq-burst-time".GetHashCode
        Friend Pcq_Rate As Integer = "pcq-rate".GetHashCode
        Friend Pcq_Classifier As Integer = "pcq-classifier".GetHashCode
        Friend GroupH As Integer = "group".GetHashCode
        Friend Policy As Integer = "policy".GetHashCode
        Friend Gateway As Integer = "gateway".GetHashCode
        Friend Gateway_Status As Integer = "gateway-status".GetHashCode
        Friend Cpu_Count As Integer = "cpu-count".GetHashCode
        Friend Customer As Integer = "customer".GetHashCode
        Friend Username As Integer = "username".GetHashCode
        Friend Pcq_Limit As Integer = "pcq-limit".GetHashCode
        Friend Pcq_Total_Limit As Integer = "pcq-total-limit".GetHashCode
        Friend TypeH As Integer = "type".GetHashCode
        Friend Service_Name As Integer = "service-name".GetHashCode
        Friend Bytes_In As Integer = "bytes-in".GetHashCode
        Friend Bytes_Out As Integer = "bytes-out".GetHashCode
        Friend Ranges As Integer = "ranges".GetHashCode
        Friend Rx_Bits_Per_Second As Integer = "rx-bits-per-second".GetHashCode
        Friend Tx_Bits_Per_Second As Integer = "tx-bits-per-second".GetHashCode
        Friend Version As Integer = "version".GetHashCode
        Friend Burst_Limit As Integer = "burst-limit".GetHashCode
        Friend Ret As Integer = "ret".GetHashCode
        Friend Limit_At As Integer = "limit-at".GetHashCode
        Friend Burst_Time As Integer = "burst-time".GetHashCode
        Friend Login As Integer = "login".GetHashCode
        Friend Ip_Address As Integer = "ip-address".GetHashCode
        Friend First_Name As Integer = "first-name".GetHashCode
        Friend Last_Name As Integer = "last-name".GetHashCode
        Friend Phone As Integer = "phone".GetHashCode
        Friend Email As Integer = "email".GetHashCode
        Friend Last_Logged_Out As Integer = "last-logged-out".GetHashCode
        Friend Software_Id As Integer = "software-id".GetHashCode
        Friend jan As Integer = "jan".GetHashCode
        Friend feb As Integer = "feb".GetHashCode
        Friend mar As Integer = "mar".GetHashCode
        Friend apr As Integer = "apr".GetHashCode
        Friend may As Integer = "may".GetHashCode
        Friend jun As Integer = "jun".GetHashCode
        Friend jul As Integer = "jul".GetHashCode
        Friend aug As Integer = "aug".GetHashCode
        Friend sep As Integer = "sep".GetHashCode
        Friend oct As Integer = "oct".GetHashCode
        Friend nov As Integer = "nov".GetHashCode
        Friend dec As Integer = "dec".GetHashCode
        Friend To_Addresses As Integer = "to-addresses".GetHashCode
        Friend Profile As Integer = "profile".GetHashCode
        Friend Parent_Proxy As Integer = "parent-proxy".GetHashCode
        Friend Redirect_To As Integer = "redirect-to".GetHashCode
        Friend Serial_Number As Integer = "serial-number".GetHashCode
        Friend Model As Integer = "model".GetHashCode
        Friend InInterface As Integer = "in-interface".GetHashCode
        Friend ConnectionMark As Integer = "connection-mark".GetHashCode
        Friend Contents As Integer = "contents".GetHashCode
        Friend ActualProfile As Integer = "actual-profile".GetHashCode
        Friend WriteSectSinceReboot As Integer = "write-sect-since-reboot".GetHashCode
        Friend CakeBandwidth As Integer = "cake-bandwidth".GetHashCode
    End Class
    ''' <summary>
    ''' Generic parser that walks the key/value pairs of one reply, fills whichever MTRI fields it
    ''' recognises and keeps the raw text in OrigString. Parent is only read by the rate key, to
    ''' choose the parsing rule by router version, and it may be Nothing. Each pair is parsed inside
    ''' its own Try, so one bad value is logged together with the whole reply and the remaining
    ''' pairs are still read.
    ''' </summary>
    Public Function FindParams(MTAnswer As String, Optional Parent As MikroTikObjects = Nothing) As MTRI
        Dim MTRI As New MTRI
        MTRI.OrigString = MTAnswer

        ' Splitting on every "=" cuts any value that itself contains "=", and the remainder is
        ' then read as the next key. Item 0 is whatever precedes the first "=" and is never
        ' inspected. Example: "=.id=*1=name=x" gives "", ".id", "*1", "name", "x".
        Dim dlist() As String = MTAnswer.Split("=")
        ' Each recognised key advances ii once to consume its value, and Next then moves on to the
        ' following key. An unrecognised key is not skipped past, so its value is tested as a key
        ' on the next pass; a value that equals a known key name is then parsed as that key. A key
        ' in last position makes dlist(ii) throw, which is logged and ends the loop.
        For ii = 1 To dlist.Length - 1
            Try
                ' The token's hash is compared with each Case from top to bottom, and the first
                ' match wins. Only keys listed below are read; every other key is ignored.
                Select Case (dlist(ii).GetHashCode)
                    ' Every Case follows the same pattern: move ii onto the value, then store or
                    ' convert it.
                    Case MTRI_Hash.ID
                        ii += 1
                        MTRI.ID = dlist(ii)
                    Case MTRI_Hash.Name
                        ii += 1
                        MTRI.Name = dlist(ii)
                    Case MTRI_Hash.List
                        ii += 1
                        ' listUP holds the same list name upper-cased with the current culture's
                        ' rules.
                        MTRI.list = dlist(ii)
                        MTRI.listUP = MTRI.list.ToUpper
                    Case MTRI_Hash.User
                        ii += 1
                        MTRI.User = dlist(ii)
                    Case MTRI_Hash.HostName
                        ii += 1
                        MTRI.HostName = dlist(ii)
                    Case MTRI_Hash.Action
                        ii += 1
                        MTRI.action = dlist(ii)
                    Case MTRI_Hash.Vendor
                        ii += 1
                        MTRI.Vendor = dlist(ii)
                    Case MTRI_Hash.Password
                        ii += 1
                        MTRI.Pass = dlist(ii)
                    Case MTRI_Hash.Caller_id
                        ii += 1
                        MTRI.CallerID = dlist(ii)
                    ' The remote address is kept raw in both IP and remote_address, and as the
                    ' ConvertIPtoINT result in remote_address2.
                    Case MTRI_Hash.Remote_Address
                        ii += 1
                        MTRI.IP = dlist(ii)
                        MTRI.remote_address = dlist(ii)
                        MTRI.remote_address2 = ConvertIPtoINT(MTRI.remote_address)
                    Case MTRI_Hash.Disabled
                        ii += 1
                        Dim DisabledBool As Boolean
                        ' Single quotes are trimmed first. Boolean.TryParse accepts only "true" or
                        ' "false" in any letter case, so "yes", empty or malformed text leaves
                        ' Disabled False instead of raising.
                        Boolean.TryParse(dlist(ii).Trim("'"), DisabledBool)
                        MTRI.Disabled = DisabledBool
                    Case MTRI_Hash.Comment
                        ii += 1
                        MTRI.Comment = dlist(ii)
                    Case MTRI_Hash.Chain
                        ii += 1
                        MTRI.Chain = dlist(ii)
                    ' One address value fills four fields: the raw text, the ConvertIPtoINT and
                    ' ConvertIPtoUINT results, and the items returned by GetIpList3. Address4 is
                    ' appended to, so a repeated address key adds its items after the earlier
                    ' ones.
                    Case MTRI_Hash.Address
                        ii += 1
                        MTRI.address = dlist(ii)
                        MTRI.address2 = ConvertIPtoINT(MTRI.address)
                        MTRI.address3 = ConvertIPtoUINT(MTRI.address)
                        MTRI.Address4.AddRange(GetIpList3(dlist(ii)))
                    Case MTRI_Hash.ActiveAddress
                        ii += 1
                        MTRI.active_address = dlist(ii)
                    Case MTRI_Hash.Local_Address
                        ii += 1
                        MTRI.local_address = dlist(ii)
                    Case MTRI_Hash.Passthrough
                        ii += 1
                        Dim Passthrough As Boolean = False
                        ' Only the exact lowercase words "yes" and "true" count as set; "Yes",
                        ' "no" or anything else stores False.
                        If dlist(ii) = "yes" Or dlist(ii) = "true" Then Passthrough = True
                        MTRI.Passthrough = Passthrough
                    Case MTRI_Hash.Parent
                        ii += 1
                        MTRI.Parent = dlist(ii)
                    Case MTRI_Hash.Network
                        ii += 1
                        MTRI.Network = dlist(ii)
                    Case MTRI_Hash.Src_Address
                        ii += 1
                        MTRI.src_address = dlist(ii)
                    Case MTRI_Hash.Dst_Address
                        ii += 1
                        MTRI.dst_address = dlist(ii)
                    Case MTRI_Hash.Src_Mac_Address
                        ii += 1
                        MTRI.MAC = dlist(ii)
                        ' src-mac-address reuses the hex conversion under GetMac after storing the
                        ' raw MAC text.
                        GoTo GetMac
                    Case MTRI_Hash.Mac_Address
                        ii += 1
                        MTRI.MAC = dlist(ii)
' Shared tail for mac-address, src-mac-address and service-name, which converts whatever MAC holds
' at this point.
GetMac:

                        Dim MACResult As Long = 0
                        ' Text of 12 or more characters is read as hex after the colons are
                        ' removed. For example, "00:00:00:00:01:0A" becomes "00000000010A" = 266,
                        ' and six bytes (48 bits) always fit in a Long. Shorter text gives 0.
                        ' Non-hex text makes Long.Parse throw; the error is logged and MAC2 and
                        ' MAC_address2 keep their earlier values.
                        If MTRI.MAC.Length > 11 Then MACResult = Long.Parse(MTRI.MAC.Replace(":", ""), System.Globalization.NumberStyles.HexNumber)
                        MTRI.MAC2 = MACResult
                        MTRI.MAC_address2 = MACResult
                    Case MTRI_Hash.Dst_Address_List
                        ii += 1
                        MTRI.dst_address_list = dlist(ii)
                    Case MTRI_Hash.InterfaceH
                        ii += 1
                        MTRI.InterfaceName = dlist(ii)
                    Case MTRI_Hash.Src_Port
                        ii += 1
                        MTRI.src_port = dlist(ii)

                    Case MTRI_Hash.Kind
                        ii += 1
                        MTRI.Kind = dlist(ii)
                    Case MTRI_Hash.Sfq_Perturb
                        ii += 1
                        MTRI.Perturb = dlist(ii)

                    Case MTRI_Hash.Dst_Port
                        ii += 1
                        MTRI.dst_port = dlist(ii)
                    Case MTRI_Hash.To_Ports
                        ii += 1
                        MTRI.to_ports = dlist(ii)
                    Case MTRI_Hash.Src_Address_List
                        ii += 1
                        MTRI.src_address_list = dlist(ii)
                    ' Both new-routing-mark and routing-mark write Routing_Mark, so whichever
                    ' appears later in the reply wins.
                    Case MTRI_Hash.New_Routing_Mark, MTRI_Hash.Routing_Table
                        ii += 1
                        MTRI.Routing_Mark = dlist(ii)
                    Case MTRI_Hash.Protocol
                        ii += 1
                        MTRI.Protocol = dlist(ii)
                    Case MTRI_Hash.Priority
                        ii += 1
                        ' Only the part before "/" is kept, so "8/8" stores 8. CInt throws on
                        ' non-numeric text; that is logged and Priority stays unchanged.
                        Dim pdlist As String() = dlist(ii).Split("/")
                        If pdlist.Length > 0 Then MTRI.Priority = CInt(pdlist(0))
                    Case MTRI_Hash.Service
                        ii += 1
                        MTRI.service = dlist(ii)
                    Case MTRI_Hash.Tcp_State
                        ii += 1
                        MTRI.TCP_State = dlist(ii)
                    Case MTRI_Hash.Port
                        ii += 1
                        MTRI.Port = dlist(ii)
                    Case MTRI_Hash.Time
                        ii += 1
                        MTRI.Time = dlist(ii)
                    Case MTRI_Hash.Timeout
                        ii += 1
                        MTRI.Timeout = dlist(ii)
                    Case MTRI_Hash.Size
                        ii += 1
                        MTRI.size = dlist(ii)
                    Case MTRI_Hash.Sent
                        ii += 1
                        MTRI.sent = dlist(ii)
                    Case MTRI_Hash.Server
                        ii += 1
                        MTRI.Server = dlist(ii)
                    Case MTRI_Hash.Received
                        ii += 1
                        MTRI.received = dlist(ii)
                    Case MTRI_Hash.Packet_Loss
                        ii += 1
                        MTRI.packet_loss = dlist(ii)
                    Case MTRI_Hash.DateH
                        ii += 1
                        MTRI.date = dlist(ii)
                    Case MTRI_Hash.Started
                        ii += 1
                        MTRI.started = dlist(ii)
                    Case MTRI_Hash.New_Packet_Mark
                        ii += 1
                        MTRI.NewPacketMark = dlist(ii)
                    Case MTRI_Hash.Packet_Mark
                        ii += 1
                        MTRI.PacketMark = dlist(ii)

                    Case MTRI_Hash.Pcq_Burst_Rate
                        ii += 1
                        ' Burst rate and threshold use GetTrafficRate2, which keeps a bare number
                        ' unscaled, unlike pcq-rate below.
                        MTRI.PCQ_Burst_Rate = GetTrafficRate2(dlist(ii))
                    Case MTRI_Hash.Pcq_Burst_Threshold
                        ii += 1
                        MTRI.PCQ_Burst_Threshold = GetTrafficRate2(dlist(ii))
                    Case MTRI_Hash.Pcq_Burst_Time
                        ii += 1
                        ' Only the first half of an "x/y" burst time is parsed.
                        Dim pdlist As String() = dlist(ii).Split("/")
                        MTRI.PCQ_Burst_Time = ParseMikroTikTimeString(pdlist(0))
                    Case MTRI_Hash.Pcq_Classifier
                        ii += 1
                        MTRI.PCQ_Classifier = dlist(ii)
                    Case MTRI_Hash.Pcq_Rate
                        ii += 1
                        ' pcq-rate uses GetTrafficRate, which scales a bare number by 0.001. Both
                        ' "64000" and "64k" therefore store 64 here, while the burst fields above
                        ' would store 64000 for "64000".
                        MTRI.PCQ_Rate = GetTrafficRate(dlist(ii))
                    Case MTRI_Hash.GroupH
                        ii += 1
                        MTRI.Group = dlist(ii)
                    Case MTRI_Hash.Policy
                        ii += 1
                        ' Policies are split on commas when any comma is present and on semicolons
                        ' otherwise, so "read,write" gives two items and "read" gives one. The
                        ' items are appended to Policy rather than replacing it.
                        If InStr(dlist(ii), ",") > 0 Then
                            MTRI.Policy.AddRange(dlist(ii).Split(","))
                        Else
                            MTRI.Policy.AddRange(dlist(ii).Split(";"))
                        End If

                    Case MTRI_Hash.Gateway
                        ii += 1
                        MTRI.Gateway = dlist(ii)
                    Case MTRI_Hash.Gateway_Status
                        ii += 1
                        ' VB Split with a multi-character delimiter cuts at the literal text "
                        ' reachable via  ", with two trailing spaces. For example, "<gw> reachable
                        ' via  ether1" sets Gateway to "<gw>" and GatewayInterface to "ether1".
                        ' Without that phrase the whole value becomes Gateway. This and the
                        ' gateway key both write Gateway, so the later one in the reply wins.
                        Dim sep As String() = Split(dlist(ii), " reachable via  ")
                        MTRI.Gateway = sep(0)
                        If sep.Length > 1 Then MTRI.GatewayInterface = sep(1)
                    Case MTRI_Hash.Cpu_Count
                        ii += 1
                        ' CInt throws on non-numeric text; that is logged and CpuCount stays
                        ' unchanged.
                        MTRI.CpuCount = CInt(dlist(ii))
                    Case MTRI_Hash.Customer
                        ii += 1
                        MTRI.Customer = dlist(ii)
                    Case MTRI_Hash.Username
                        ii += 1
                        MTRI.UserName = dlist(ii)
                    Case MTRI_Hash.Queue
                        ii += 1
                        MTRI.Queue = dlist(ii)
                    Case MTRI_Hash.TotalQueue
                        ii += 1
                        MTRI.TotalQueue = dlist(ii)
                    Case MTRI_Hash.Pcq_Limit
                        ii += 1
                        MTRI.PCQ_Limit = dlist(ii)
                    Case MTRI_Hash.Pcq_Total_Limit
                        ii += 1
                        MTRI.PCQ_Total_Limit = dlist(ii)

                    Case MTRI_Hash.TypeH
                        ii += 1
                        MTRI.Type = dlist(ii)
                    Case MTRI_Hash.Uptime
                        ii += 1
                        MTRI.Uptime = ParseMikroTikTimeString(dlist(ii))
                    Case MTRI_Hash.Service_Name
                        ii += 1
                        MTRI.Service_Name = dlist(ii)
                        ' After the service name is stored, control jumps to GetMac and recomputes
                        ' MAC2 and MAC_address2 from the MAC value already held. The result
                        ' therefore depends on whether a mac key came earlier in the same reply.
                        GoTo GetMac
                    Case MTRI_Hash.Bytes
                        ii += 1
                        ' Counters arrive as "out/in": the first half goes to BytesOUT and the
                        ' second to BytesIN. For example, "100/250" stores BytesOUT "100" and
                        ' BytesIN "250".
                        Dim BytesSplited = dlist(ii).Split("/")
                        ' With no "/", the array is grown to two items and the missing half is set
                        ' to 0, which is stored as "0" in BytesIN.
                        If BytesSplited.Length < 2 Then ReDim Preserve BytesSplited(1) : BytesSplited(1) = 0

                        ' A second half that is not numeric loses its last character when what
                        ' remains is numeric, so "250x" becomes "250". Otherwise it is stored as
                        ' it is.
                        If Not IsNumeric(BytesSplited(1)) Then
                            Dim newBytes As String = Mid(BytesSplited(1), 1, BytesSplited(1).Length - 1)
                            If IsNumeric(newBytes) Then BytesSplited(1) = newBytes
                        End If

                        MTRI.BytesIN = BytesSplited(1)
                        MTRI.BytesOUT = BytesSplited(0)
                    Case MTRI_Hash.Bytes_In
                        ii += 1
                        MTRI.BytesIN = dlist(ii)
                    Case MTRI_Hash.Bytes_Out
                        ii += 1
                        MTRI.BytesOUT = dlist(ii)
                    Case MTRI_Hash.Target_Addresses
' Reached both from target-addresses and from target, which jumps here without having advanced ii.
' This ii += 1 therefore consumes the value in either case.
Target_Addresses:
                        ii += 1
                        ' Each comma-separated item loses a trailing "/32", while other prefixes
                        ' are kept. Each item is then converted with ConvertIPtoINT into
                        ' target_addresses, which is re-sized to the same count. For example,
                        ' "a/32,b/24" yields target_addresses2 "a" and "b/24".
                        MTRI.target_addresses2 = dlist(ii).Split(",")
                        ReDim MTRI.target_addresses(MTRI.target_addresses2.Length - 1)
                        For i2 As Integer = 0 To MTRI.target_addresses2.Length - 1
                            If MTRI.target_addresses2(i2).Length > 3 Then If MTRI.target_addresses2(i2).Substring(MTRI.target_addresses2(i2).Length - 3) = "/32" Then MTRI.target_addresses2(i2) = MTRI.target_addresses2(i2).Remove(MTRI.target_addresses2(i2).Length - 3)
                            MTRI.target_addresses(i2) = ConvertIPtoINT(MTRI.target_addresses2(i2))
                        Next
                    Case MTRI_Hash.Target
                        ' The value is read without advancing ii so that the shared code under
                        ' Target_Addresses can advance and parse the same value. A target key thus
                        ' fills Target, target_addresses2 and target_addresses.
                        MTRI.Target = dlist(ii + 1)
                        GoTo Target_Addresses

                    Case MTRI_Hash.Ranges
                        ii += 1
                        MTRI.Ranges = dlist(ii)
                    Case MTRI_Hash.To_Addresses
                        ii += 1
                        MTRI.to_addresses = dlist(ii)
                    Case MTRI_Hash.Client_id
                        ii += 1
                        MTRI.ClientID = dlist(ii)
                    Case MTRI_Hash.Profile
                        ii += 1
                        MTRI.PPPprofile = dlist(ii)
                    Case MTRI_Hash.ActualProfile
                        ii += 1
                        MTRI.ActualProfile = dlist(ii)
                    Case MTRI_Hash.Parent_Proxy
                        ii += 1
                        MTRI.Parent_proxy = dlist(ii)
                    Case MTRI_Hash.Redirect_To
                        ii += 1
                        MTRI.Redirect_to = dlist(ii)
                    Case MTRI_Hash.Serial_Number
                        ii += 1
                        MTRI.serial_number = dlist(ii)
                    Case MTRI_Hash.Model
                        ii += 1
                        MTRI.model = dlist(ii)

                    Case MTRI_Hash.Rate
                        ii += 1
                        Dim Rate As String = dlist(ii)
                        ' The value is "rx/tx", and each half goes through the same one-pass
                        ' block. Do ... Loop While 0 = 1 runs exactly once, and Exit Do is used as
                        ' an early exit. A missing Parent, MTik or Ver leaves that half of Rate
                        ' unset.
                        Dim RateSplited As String() = Rate.Split("/")
                        Try
                            Do
                                If Not RateSplited.Length > 0 Then Exit Do
                                If IsNothing(Parent) Then Exit Do
                                If IsNothing(Parent.MTik) Then Exit Do
                                If IsNothing(Parent.MTik.Ver) Then Exit Do
                                ' Only versions whose Ver_INT is 501 through 617 take the
                                ' unit-suffix branch, and only when the half is longer than three
                                ' characters. Everything else is read as a plain number. VB And
                                ' evaluates all three tests before deciding.
                                If RateSplited(0).Length > 3 And Parent.MTik.Ver.Ver_INT > 500 And Parent.MTik.Ver.Ver_INT < 618 Then
                                    ' The last four characters pick the unit. "kbps" multiplies by
                                    ' Kbit_Size and "Mbps" by Kbit_Size squared, and the suffix is
                                    ' removed; for example, "512kbps" becomes 512 × Kbit_Size.
                                    Dim Mult As String = Right(RateSplited(0), 4)
                                    If IsNothing(Mult) Then Mult = ""
                                    Dim MultInt As Integer = 1
                                    Select Case Mult
                                        Case ("kbps")
                                            MultInt = MyParams.Kbit_Size
                                            Dim posit As Integer = RateSplited(0).Length - 4
                                            If posit < 0 Then posit = 0
                                            RateSplited(0) = Mid(RateSplited(0), 1, posit)
                                        Case ("Mbps")
                                            MultInt = MyParams.Kbit_Size * MyParams.Kbit_Size
                                            Dim posit As Integer = RateSplited(0).Length - 4
                                            If posit < 0 Then posit = 0
                                            RateSplited(0) = Mid(RateSplited(0), 1, posit)
                                        Case Else
                                            ' Any other text that ends in a non-digit has its last
                                            ' three characters dropped, and any remaining "bps",
                                            ' "b" or "k" is removed. For example, "800bps" becomes
                                            ' "800" with multiplier 1. Text that ends in a digit
                                            ' is kept as it is.
                                            If RateSplited(0).Length > 0 Then
                                                If IsNumeric(Right(RateSplited(0), 1)) Then
                                                Else
                                                    RateSplited(0) = Mid(RateSplited(0), 1, RateSplited(0).Length - 3)
                                                    RateSplited(0) = RateSplited(0).Replace("bps", "").Replace("b", "").Replace("k", "").Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                                End If
                                            End If

                                    End Select
                                    ' A string that was emptied counts as 0.
                                    If RateSplited(0).Length = 0 Then RateSplited(0) = "0"
                                    ' CLng rounds halves to even after the decimal separator is
                                    ' normalised. So "1.5Mbps" gives 2 × Kbit_Size × Kbit_Size,
                                    ' and "2.5kbps" gives 2 × Kbit_Size.
                                    MTRI.Rate.Rx = CLng(RateSplited(0).Replace(BadDecimalSeparator, GoodDecimalSeparator)) * MultInt
                                Else
                                    ' Outside that version range, the half is read as a Single and
                                    ' rounded to Long, so "1500" stays 1500 and "1.5" becomes 2. A
                                    ' unit suffix here makes CSng throw, and the surrounding Try
                                    ' logs it.
                                    MTRI.Rate.Rx = CLng(CSng(RateSplited(0).Replace(BadDecimalSeparator, GoodDecimalSeparator)))
                                End If
                            Loop While 0 = 1

                            ' Same steps for the second half, filling Rate.Tx. Rx has already been
                            ' stored, so an error here keeps Rx and leaves Tx unset.
                            Do
                                If Not RateSplited.Length > 1 Then Exit Do
                                If IsNothing(Parent) Then Exit Do
                                If IsNothing(Parent.MTik) Then Exit Do
                                If IsNothing(Parent.MTik.Ver) Then Exit Do
                                If RateSplited(1).Length > 3 And Parent.MTik.Ver.Ver_INT > 500 And Parent.MTik.Ver.Ver_INT < 618 Then
                                    Dim Mult As String = Right(RateSplited(1), 4)
                                    If IsNothing(Mult) Then Mult = ""
                                    Dim MultInt As Integer = 1
                                    Select Case Mult
                                        Case ("kbps")
                                            MultInt = MyParams.Kbit_Size
                                            Dim posit As Integer = RateSplited(1).Length - 4
                                            If posit < 0 Then posit = 0
                                            RateSplited(1) = Mid(RateSplited(1), 1, posit)
                                        Case ("Mbps")
                                            MultInt = MyParams.Kbit_Size * MyParams.Kbit_Size
                                            Dim posit As Integer = RateSplited(1).Length - 4
                                            If posit < 0 Then posit = 0
                                            RateSplited(1) = Mid(RateSplited(1), 1, posit)
                                        Case Else
                                            If RateSplited(1).Length > 0 Then
                                                If IsNumeric(Right(RateSplited(1), 1)) Then
                                                Else
                                                    RateSplited(1) = Mid(RateSplited(1), 1, RateSplited(1).Length - 3)
                                                    RateSplited(1) = RateSplited(1).Replace("bps", "").Replace("b", "").Replace("k", "").Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                                End If
                                            End If
                                    End Select
                                    If RateSplited(1).Length = 0 Then RateSplited(1) = "0"
                                    MTRI.Rate.Tx = CLng(RateSplited(1).Replace(BadDecimalSeparator, GoodDecimalSeparator)) * MultInt
                                Else
                                    MTRI.Rate.Tx = CLng(CSng(RateSplited(1).Replace(BadDecimalSeparator, GoodDecimalSeparator)))
                                End If
                            Loop While 0 = 1
                        Catch ex As Exception
                            ' Rate errors are logged here, with the third ErrorToLog argument set
                            ' to True, instead of reaching the per-pair handler that logs the
                            ' reply text.
                            ErrorToLog(ex, "", True)
                        End Try
                    Case MTRI_Hash.Rx_Bits_Per_Second
                        ii += 1
                        ' The fields cross over: rx-bits-per-second fills Rate.Tx and
                        ' tx-bits-per-second fills Rate.Rx. Integer division by Kbit_Size drops
                        ' the remainder; for example, with a Kbit_Size of 1000, "1999" stores 1.
                        MTRI.Rate.Tx = CLng(dlist(ii)) \ MyParams.Kbit_Size
                    Case MTRI_Hash.Tx_Bits_Per_Second
                        ii += 1
                        MTRI.Rate.Rx = CLng(dlist(ii)) \ MyParams.Kbit_Size
                    Case MTRI_Hash.Version
                        ii += 1
                        MTRI.Version = dlist(ii)
                    Case MTRI_Hash.Dynamic
                        ii += 1
                        ' Values longer than five characters are skipped, since "false" is the
                        ' longest accepted word. CBool still throws on short text such as "yes",
                        ' and that error is logged.
                        If Not dlist(ii).Length > 5 Then MTRI.Dynamic = CBool(dlist(ii))

                    Case MTRI_Hash.Total_Limit_At
                        ii += 1
                        MTRI.TotalLimitAt = dlist(ii)
                    Case MTRI_Hash.Total_Max_Limit
                        ii += 1
                        MTRI.TotalMaxLimit = dlist(ii)

                    Case MTRI_Hash.Burst_Limit
                        ii += 1
                        MTRI.Burst_Limit = dlist(ii)
                    Case MTRI_Hash.Ret
                        ii += 1
                        MTRI.Ret = dlist(ii)
                    Case MTRI_Hash.LimitAt
                        ii += 1
                        ' limit-at is parsed with DivFactor, so bare numbers are not scaled down.
                        ' Its first half goes to MaxTx and its second to MaxRx, the opposite order
                        ' from max-limit below.
                        Dim Lims As Long() = GetSpeedLimits(dlist(ii), True)
                        MTRI.LimitsAt.MaxRx = Lims(1)
                        MTRI.LimitsAt.MaxTx = Lims(0)
                    Case MTRI_Hash.Max_Limit
                        ii += 1
                        ' max-limit passes NoZero, so a half worth 1000000 is kept rather than
                        ' zeroed. Without DivFactor, bare numbers are scaled by 0.001, so
                        ' "10M/64000" gives MaxRx 10000 and MaxTx 64.
                        Dim Lims As Long() = GetSpeedLimits(dlist(ii), False, True)
                        MTRI.MaxLimits.MaxRx = Lims(0)
                        MTRI.MaxLimits.MaxTx = Lims(1)

                    Case MTRI_Hash.Burst_Time
                        ii += 1
                        Dim pd As String() = dlist(ii).Split("/")
                        ' Only the part before "/" is parsed as a time, and CInt rounds the result
                        ' to an Integer.
                        MTRI.burst_time = CInt(ParseMikroTikTimeString(pd(0)))
                    Case MTRI_Hash.Login
                        ii += 1
                        MTRI.Login = dlist(ii)
                    Case MTRI_Hash.Ip_Address
                        ii += 1
                        MTRI.IP_Address = dlist(ii)
                    Case MTRI_Hash.First_Name
                        ii += 1
                        MTRI.first_name = dlist(ii)
                    Case MTRI_Hash.Last_Name
                        ii += 1
                        MTRI.last_name = dlist(ii)
                    Case MTRI_Hash.Phone
                        ii += 1
                        MTRI.phone = dlist(ii)
                    Case MTRI_Hash.Email
                        ii += 1
                        MTRI.email = dlist(ii)
                    Case MTRI_Hash.Dst
                        ii += 1
                        MTRI.Dst = dlist(ii)
                    Case MTRI_Hash.Last_Logged_Out
                        ii += 1
                        ' Expects "mon/dd/yyyy hh:mm:ss" with a lowercase three-letter month.
                        ' LastLogged starts as Nothing, which for Date is its default value.
                        Dim LastLogged As Date = Nothing

                        Dim DateArr() As String
                        Dim TimeArr() As String

                        Dim tmparray() As String = dlist(ii).Split(" ")
                        ' ReDim Preserve keeps exactly two items, so any text after a second space
                        ' is dropped. A value without a space leaves the second item Nothing, and
                        ' the time Split then throws and is logged.
                        ReDim Preserve tmparray(1)
                        DateArr = tmparray(0).Split("/")
                        TimeArr = tmparray(1).Split(":")

                        Dim MonthInt As Integer = 0
                        ' Month names are matched case-sensitively. An unknown name such as "Jan"
                        ' leaves MonthInt 0, which New Date rejects; that error is logged and
                        ' Last_Logged_Out is not assigned.
                        Select Case DateArr(0)
                            Case ("jan")
                                MonthInt = 1
                            Case ("feb")
                                MonthInt = 2
                            Case ("mar")
                                MonthInt = 3
                            Case ("apr")
                                MonthInt = 4
                            Case ("may")
                                MonthInt = 5
                            Case ("jun")
                                MonthInt = 6
                            Case ("jul")
                                MonthInt = 7
                            Case ("aug")
                                MonthInt = 8
                            Case ("sep")
                                MonthInt = 9
                            Case ("oct")
                                MonthInt = 10
                            Case ("nov")
                                MonthInt = 11
                            Case ("dec")
                                MonthInt = 12
                        End Select
                        ' When the date or time lacks exactly three parts, the default Date value
                        ' is stored. Int floors each numeric part, so "mar/05/..." gives month 3
                        ' and day 5.
                        If DateArr.Length = 3 And TimeArr.Length = 3 Then LastLogged = New Date(Int(DateArr(2)), MonthInt, Int(DateArr(1)), Int(TimeArr(0)), Int(TimeArr(1)), Int(TimeArr(2)))

                        MTRI.Last_Logged_Out = LastLogged
                    Case MTRI_Hash.Software_Id
                        ii += 1
                        MTRI.SoftwareID = dlist(ii)

                    Case MTRI_Hash.InInterface
                        ii += 1
                        MTRI.InInterface = dlist(ii)
                    Case MTRI_Hash.ConnectionMark
                        ii += 1
                        MTRI.ConnectionMark = dlist(ii)
                    Case MTRI_Hash.Contents
                        ii += 1
                        MTRI.Contents = dlist(ii)
                    Case MTRI_Hash.WriteSectSinceReboot
                        ii += 1
                        MTRI.WriteSectSinceReboot = dlist(ii)
                    Case MTRI_Hash.CakeBandwidth
                        ii += 1
                        ' Cake bandwidth uses GetTrafficRate2, so a bare number is stored
                        ' unscaled.
                        MTRI.CakeBandwidth = GetTrafficRate2(dlist(ii))
                End Select
            Catch ex As Exception
                ' Err.GetException returns the exception being handled. The whole reply is logged
                ' so the failing pair can be found, and the loop goes on with the next index.
                ErrorToLog(Err.GetException, "Base string: " & MTAnswer)
            End Try
        Next
        Return MTRI
    End Function

    ''' <summary>
    ''' Simple-queue parser that compares plain strings over a smaller key set than FindParams.
    ''' Parent is needed here: the rate key reads Parent.MTik without first checking Parent, so with
    ''' Nothing that read throws and is logged, leaving Rate unset. max-limit is parsed without
    ''' NoZero, so a half equal to 1000000 is stored as 0, unlike in FindParams.
    ''' </summary>
    Public Function FindParams_SimpleQueue(MTAnswer As String, Optional Parent As MikroTikObjects = Nothing) As MTRI
        Dim MTRI As New MTRI
        MTRI.OrigString = MTAnswer

        Dim dlist() As String = MTAnswer.Split("=")
        For ii = 1 To dlist.Length - 1
            Try
                Select Case dlist(ii)
                    Case "name"
                        ii += 1
                        MTRI.Name = dlist(ii)
                    Case ".id"
                        ii += 1
                        MTRI.ID = dlist(ii)
                    Case "disabled"
                        ii += 1
                        Dim DisabledBool As Boolean
                        Boolean.TryParse(dlist(ii).Trim("'"), DisabledBool)
                        MTRI.Disabled = DisabledBool
                    Case "comment"
                        ii += 1
                        MTRI.Comment = dlist(ii)
                    Case "bytes" 'ParseBytes
                        ii += 1
                        Dim BytesSplited = dlist(ii).Split("/")
                        ' Same bytes rule as in FindParams: a missing second half becomes "0", and
                        ' a second half with one stray trailing character is trimmed when the rest
                        ' is numeric.
                        If BytesSplited.Length < 2 Then ReDim Preserve BytesSplited(1) : BytesSplited(1) = 0
                        Dim newBytes As String
                        If Not IsNumeric(BytesSplited(1)) Then
                            newBytes = Mid(BytesSplited(1), 1, BytesSplited(1).Length - 1)
                            If IsNumeric(newBytes) Then BytesSplited(1) = newBytes
                        End If
                        MTRI.BytesIN = BytesSplited(1)
                        MTRI.BytesOUT = BytesSplited(0)
                    Case "target"
                        ii += 1
                        MTRI.Target = dlist(ii)
                        ' target stores its value and then jumps past the ii += 1 of
                        ' target-addresses to TargetU. The same value then fills the target
                        ' arrays.
                        GoTo TargetU
                    Case "interface"
                        ii += 1
                        MTRI.InterfaceName = dlist(ii)
                    Case "target-addresses"
                        ii += 1
' Trailing "/32" is removed from each item before ConvertIPtoINT, as in FindParams.
TargetU:
                        MTRI.target_addresses2 = dlist(ii).Split(",")
                        ReDim MTRI.target_addresses(MTRI.target_addresses2.Length - 1)
                        For i2 As Integer = 0 To MTRI.target_addresses2.Length - 1
                            If MTRI.target_addresses2(i2).Length > 3 Then If MTRI.target_addresses2(i2).Substring(MTRI.target_addresses2(i2).Length - 3) = "/32" Then MTRI.target_addresses2(i2) = MTRI.target_addresses2(i2).Remove(MTRI.target_addresses2(i2).Length - 3)
                            MTRI.target_addresses(i2) = ConvertIPtoINT(MTRI.target_addresses2(i2))
                        Next

                    Case "priority"
                        ii += 1
                        Dim pdlist As String() = dlist(ii).Split("/")
                        If pdlist.Length > 0 Then MTRI.Priority = CInt(pdlist(0))
                    Case "dst"
                        ii += 1
                        MTRI.Dst = dlist(ii)
                    Case "limit-at"
                        ii += 1
                        Dim Lims As Long() = GetSpeedLimits(dlist(ii), True)
                        ' Same cross-over as FindParams: limit-at's first half goes to MaxTx,
                        ' while max-limit's first half goes to MaxRx.
                        MTRI.LimitsAt.MaxRx = Lims(1)
                        MTRI.LimitsAt.MaxTx = Lims(0)
                    Case "max-limit"
                        ii += 1
                        ' Default arguments mean bare numbers are scaled by 0.001, and results of
                        ' 1000000 become 0.
                        Dim Lims As Long() = GetSpeedLimits(dlist(ii))
                        MTRI.MaxLimits.MaxRx = Lims(0)
                        MTRI.MaxLimits.MaxTx = Lims(1)
                    Case "total-limit-at"
                        ii += 1
                        MTRI.TotalLimitAt = dlist(ii)
                    Case "total-max-limit"
                        ii += 1
                        MTRI.TotalMaxLimit = dlist(ii)
                    Case "queue"
                        ii += 1
                        MTRI.Queue = dlist(ii)
                    Case "parent"
                        ii += 1
                        MTRI.Parent = dlist(ii)
                    Case "total-queue"
                        ii += 1
                        MTRI.TotalQueue = dlist(ii)
                    Case "burst-time"
                        ii += 1
                        Dim pd As String() = dlist(ii).Split("/")
                        MTRI.burst_time = CInt(ParseMikroTikTimeString(pd(0)))
                    Case "rate"
                        ii += 1
                        Dim Rate As String = dlist(ii)
                        ' Same one-pass rate steps as in FindParams but without a local Try.
                        ' Errors therefore reach the per-pair handler and are logged with the
                        ' reply text; an Rx already stored is kept.
                        Dim RateSplited As String() = Rate.Split("/")
                        Do
                            If Not RateSplited.Length > 0 Then Exit Do
                            If IsNothing(Parent.MTik) Then Exit Do
                            If IsNothing(Parent.MTik.Ver) Then Exit Do
                            If RateSplited(0).Length > 3 And Parent.MTik.Ver.Ver_INT > 500 And Parent.MTik.Ver.Ver_INT < 618 Then
                                Dim Mult As String = Right(RateSplited(0), 4)
                                If IsNothing(Mult) Then Mult = ""
                                Dim MultInt As Integer = 1
                                Select Case Mult
                                    Case ("kbps")
                                        MultInt = MyParams.Kbit_Size
                                        Dim posit As Integer = RateSplited(0).Length - 4
                                        If posit < 0 Then posit = 0
                                        RateSplited(0) = Mid(RateSplited(0), 1, posit)
                                    Case ("Mbps")
                                        MultInt = MyParams.Kbit_Size * MyParams.Kbit_Size
                                        Dim posit As Integer = RateSplited(0).Length - 4
                                        If posit < 0 Then posit = 0
                                        RateSplited(0) = Mid(RateSplited(0), 1, posit)
                                    Case Else
                                        If RateSplited(0).Length > 0 Then
                                            If IsNumeric(Right(RateSplited(0), 1)) Then
                                            Else
                                                RateSplited(0) = Mid(RateSplited(0), 1, RateSplited(0).Length - 3)
                                                RateSplited(0) = RateSplited(0).Replace("bps", "").Replace("b", "").Replace("k", "").Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                            End If
                                        End If

                                End Select
                                If RateSplited(0).Length = 0 Then RateSplited(0) = "0"
                                MTRI.Rate.Rx = CLng(RateSplited(0).Replace(BadDecimalSeparator, GoodDecimalSeparator)) * MultInt

                            Else
                                MTRI.Rate.Rx = CLng(CSng(RateSplited(0).Replace(BadDecimalSeparator, GoodDecimalSeparator)))
                            End If
                        Loop While 0 = 1

                        Do
                            If Not RateSplited.Length > 1 Then Exit Do
                            If IsNothing(Parent.MTik) Then Exit Do
                            If IsNothing(Parent.MTik.Ver) Then Exit Do
                            If RateSplited(1).Length > 3 And Parent.MTik.Ver.Ver_INT > 500 And Parent.MTik.Ver.Ver_INT < 618 Then
                                Dim Mult As String = Right(RateSplited(1), 4)
                                If IsNothing(Mult) Then Mult = ""
                                Dim MultInt As Integer = 1
                                Select Case Mult
                                    Case ("kbps")
                                        MultInt = MyParams.Kbit_Size
                                        Dim posit As Integer = RateSplited(1).Length - 4
                                        If posit < 0 Then posit = 0
                                        RateSplited(1) = Mid(RateSplited(1), 1, posit)
                                    Case ("Mbps")
                                        MultInt = MyParams.Kbit_Size * MyParams.Kbit_Size
                                        Dim posit As Integer = RateSplited(1).Length - 4
                                        If posit < 0 Then posit = 0
                                        RateSplited(1) = Mid(RateSplited(1), 1, posit)
                                    Case Else
                                        If RateSplited(1).Length > 0 Then
                                            If IsNumeric(Right(RateSplited(1), 1)) Then
                                            Else
                                                RateSplited(1) = Mid(RateSplited(1), 1, RateSplited(1).Length - 3)
                                                RateSplited(1) = RateSplited(1).Replace("bps", "").Replace("b", "").Replace("k", "").Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                            End If
                                        End If
                                End Select
                                If RateSplited(1).Length = 0 Then RateSplited(1) = "0"
                                MTRI.Rate.Tx = CLng(RateSplited(1).Replace(BadDecimalSeparator, GoodDecimalSeparator)) * MultInt
                            Else
                                MTRI.Rate.Tx = CLng(CSng(RateSplited(1).Replace(BadDecimalSeparator, GoodDecimalSeparator)))
                            End If
                        Loop While 0 = 1
                End Select
            Catch ex As Exception
                ErrorToLog(Err.GetException, "Base string: " & MTAnswer)
            End Try
        Next
        Return MTRI
    End Function

    ''' <summary>
    ''' Fast parser for simple-queue replies that carry exactly .id, bytes, rate and comment.
    ''' OrigString is not filled. IsError is set to True by any caught error and never reset to
    ''' False, so a True passed in stays True. Parent must not be Nothing for the rate to be read.
    ''' </summary>
    Public Function FindParams_SimpleQueue_Compact(MTAnswer As String, Optional Parent As MikroTikObjects = Nothing, Optional ByRef IsError As Boolean = False) As MTRI
        Dim MTRI As New MTRI
        Dim dlist() As String = MTAnswer.Split("=")
        ' When the split yields 9 items, the values are read from positions 2, 4, 6 and 8 without
        ' checking the key names. For example, "=.id=*1=bytes=10/20=rate=0/0=comment=x" splits
        ' into 9 items. A comment containing "=" changes the count and sends the line to the key
        ' loop below.
        If dlist.Length = 9 Then
            Try
                ' Each positional field has its own Try, so one bad value leaves the others
                ' filled.
                MTRI.ID = dlist(2)
            Catch ex As Exception
                IsError = True
                ErrorToLog(ex, "Base string: " & MTAnswer)
            End Try
            Try
                ' Same "out/in" bytes rule as FindParams: position 4's first half is BytesOUT and
                ' its second half is BytesIN.
                Dim BytesSplited = dlist(4).Split("/")
                If BytesSplited.Length < 2 Then ReDim Preserve BytesSplited(1) : BytesSplited(1) = 0
                If Not IsNumeric(BytesSplited(1)) Then
                    Dim newBytes = Mid(BytesSplited(1), 1, BytesSplited(1).Length - 1)
                    If IsNumeric(newBytes) Then BytesSplited(1) = newBytes
                End If
                MTRI.BytesIN = BytesSplited(1)
                MTRI.BytesOUT = BytesSplited(0)
            Catch ex As Exception
                IsError = True
                ErrorToLog(ex, "Base string: " & MTAnswer)
            End Try
            Try
                ' Both rate halves share one Try. An error in the Rx half also skips Tx, and a
                ' Nothing Parent throws at Parent.MTik and sets IsError.
                Dim Rate As String = dlist(6)
                Dim RateSplited As String() = Rate.Split("/")
                Do
                    If Not RateSplited.Length > 0 Then Exit Do
                    If IsNothing(Parent.MTik) Then Exit Do
                    If IsNothing(Parent.MTik.Ver) Then Exit Do
                    If RateSplited(0).Length > 3 And Parent.MTik.Ver.Ver_INT > 500 And Parent.MTik.Ver.Ver_INT < 618 Then
                        Dim Mult As String = Right(RateSplited(0), 4)
                        If IsNothing(Mult) Then Mult = ""
                        Dim MultInt As Integer = 1
                        Select Case Mult
                            Case ("kbps")
                                MultInt = MyParams.Kbit_Size
                                Dim posit As Integer = RateSplited(0).Length - 4
                                If posit < 0 Then posit = 0
                                RateSplited(0) = Mid(RateSplited(0), 1, posit)
                            Case ("Mbps")
                                MultInt = MyParams.Kbit_Size * MyParams.Kbit_Size
                                Dim posit As Integer = RateSplited(0).Length - 4
                                If posit < 0 Then posit = 0
                                RateSplited(0) = Mid(RateSplited(0), 1, posit)
                            Case Else
                                If RateSplited(0).Length > 0 Then
                                    If IsNumeric(Right(RateSplited(0), 1)) Then
                                    Else
                                        RateSplited(0) = Mid(RateSplited(0), 1, RateSplited(0).Length - 3)
                                        RateSplited(0) = RateSplited(0).Replace("bps", "").Replace("b", "").Replace("k", "").Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                    End If
                                End If

                        End Select
                        If RateSplited(0).Length = 0 Then RateSplited(0) = "0"
                        MTRI.Rate.Rx = CLng(RateSplited(0).Replace(BadDecimalSeparator, GoodDecimalSeparator)) * MultInt

                    Else
                        MTRI.Rate.Rx = CLng(CSng(RateSplited(0).Replace(BadDecimalSeparator, GoodDecimalSeparator)))
                    End If
                Loop While 0 = 1

                Do
                    If Not RateSplited.Length > 1 Then Exit Do
                    If IsNothing(Parent.MTik) Then Exit Do
                    If IsNothing(Parent.MTik.Ver) Then Exit Do
                    If RateSplited(1).Length > 3 And Parent.MTik.Ver.Ver_INT > 500 And Parent.MTik.Ver.Ver_INT < 618 Then
                        Dim Mult As String = Right(RateSplited(1), 4)
                        If IsNothing(Mult) Then Mult = ""
                        Dim MultInt As Integer = 1
                        Select Case Mult
                            Case ("kbps")
                                MultInt = MyParams.Kbit_Size
                                Dim posit As Integer = RateSplited(1).Length - 4
                                If posit < 0 Then posit = 0
                                RateSplited(1) = Mid(RateSplited(1), 1, posit)
                            Case ("Mbps")
                                MultInt = MyParams.Kbit_Size * MyParams.Kbit_Size
                                Dim posit As Integer = RateSplited(1).Length - 4
                                If posit < 0 Then posit = 0
                                RateSplited(1) = Mid(RateSplited(1), 1, posit)
                            Case Else
                                If RateSplited(1).Length > 0 Then
                                    If IsNumeric(Right(RateSplited(1), 1)) Then
                                    Else
                                        RateSplited(1) = Mid(RateSplited(1), 1, RateSplited(1).Length - 3)
                                        RateSplited(1) = RateSplited(1).Replace("bps", "").Replace("b", "").Replace("k", "").Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                    End If
                                End If
                        End Select
                        If RateSplited(1).Length = 0 Then RateSplited(1) = "0"
                        MTRI.Rate.Tx = CLng(RateSplited(1).Replace(BadDecimalSeparator, GoodDecimalSeparator)) * MultInt
                    Else
                        MTRI.Rate.Tx = CLng(CSng(RateSplited(1).Replace(BadDecimalSeparator, GoodDecimalSeparator)))
                    End If
                Loop While 0 = 1

            Catch ex As Exception
                IsError = True
                ErrorToLog(ex, "Base string: " & MTAnswer)
            End Try
            Try
                ' The comment comes last, so it is the value at position 8.
                MTRI.Comment = dlist(8)
            Catch ex As Exception
                IsError = True
                ErrorToLog(ex, "Base string: " & MTAnswer)
            End Try

        Else

            ' Fallback for any other item count: the same four keys are matched by name, and any
            ' per-pair error sets IsError.
            For ii = 1 To dlist.Length - 1
                Try
                    Select Case dlist(ii)
                        Case ".id"
                            ii += 1
                            MTRI.ID = dlist(ii)
                        Case "bytes" 'ParseBytes
                            ii += 1
                            Dim BytesSplited = dlist(ii).Split("/")
                            If BytesSplited.Length < 2 Then ReDim Preserve BytesSplited(1) : BytesSplited(1) = 0
                            Dim newBytes As String
                            If Not IsNumeric(BytesSplited(1)) Then
                                newBytes = Mid(BytesSplited(1), 1, BytesSplited(1).Length - 1)
                                If IsNumeric(newBytes) Then BytesSplited(1) = newBytes
                            End If
                            MTRI.BytesIN = BytesSplited(1)
                            MTRI.BytesOUT = BytesSplited(0)

                        Case "rate"
                            ii += 1
                            Dim Rate As String = dlist(ii)
                            Dim RateSplited As String() = Rate.Split("/")
                            Do
                                If Not RateSplited.Length > 0 Then Exit Do
                                If IsNothing(Parent.MTik) Then Exit Do
                                If IsNothing(Parent.MTik.Ver) Then Exit Do
                                If RateSplited(0).Length > 3 And Parent.MTik.Ver.Ver_INT > 500 And Parent.MTik.Ver.Ver_INT < 618 Then
                                    Dim Mult As String = Right(RateSplited(0), 4)
                                    If IsNothing(Mult) Then Mult = ""
                                    Dim MultInt As Integer = 1
                                    Select Case Mult
                                        Case ("kbps")
                                            MultInt = MyParams.Kbit_Size
                                            Dim posit As Integer = RateSplited(0).Length - 4
                                            If posit < 0 Then posit = 0
                                            RateSplited(0) = Mid(RateSplited(0), 1, posit)
                                        Case ("Mbps")
                                            MultInt = MyParams.Kbit_Size * MyParams.Kbit_Size
                                            Dim posit As Integer = RateSplited(0).Length - 4
                                            If posit < 0 Then posit = 0
                                            RateSplited(0) = Mid(RateSplited(0), 1, posit)
                                        Case Else
                                            If RateSplited(0).Length > 0 Then
                                                If IsNumeric(Right(RateSplited(0), 1)) Then
                                                Else
                                                    RateSplited(0) = Mid(RateSplited(0), 1, RateSplited(0).Length - 3)
                                                    RateSplited(0) = RateSplited(0).Replace("bps", "").Replace("b", "").Replace("k", "").Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                                End If
                                            End If

                                    End Select
                                    If RateSplited(0).Length = 0 Then RateSplited(0) = "0"
                                    MTRI.Rate.Rx = CLng(RateSplited(0).Replace(BadDecimalSeparator, GoodDecimalSeparator)) * MultInt

                                Else
                                    MTRI.Rate.Rx = CLng(CSng(RateSplited(0).Replace(BadDecimalSeparator, GoodDecimalSeparator)))
                                End If
                            Loop While 0 = 1

                            Do
                                If Not RateSplited.Length > 1 Then Exit Do
                                If IsNothing(Parent.MTik) Then Exit Do
                                If IsNothing(Parent.MTik.Ver) Then Exit Do
                                If RateSplited(1).Length > 3 And Parent.MTik.Ver.Ver_INT > 500 And Parent.MTik.Ver.Ver_INT < 618 Then
                                    Dim Mult As String = Right(RateSplited(1), 4)
                                    If IsNothing(Mult) Then Mult = ""
                                    Dim MultInt As Integer = 1
                                    Select Case Mult
                                        Case ("kbps")
                                            MultInt = MyParams.Kbit_Size
                                            Dim posit As Integer = RateSplited(1).Length - 4
                                            If posit < 0 Then posit = 0
                                            RateSplited(1) = Mid(RateSplited(1), 1, posit)
                                        Case ("Mbps")
                                            MultInt = MyParams.Kbit_Size * MyParams.Kbit_Size
                                            Dim posit As Integer = RateSplited(1).Length - 4
                                            If posit < 0 Then posit = 0
                                            RateSplited(1) = Mid(RateSplited(1), 1, posit)
                                        Case Else
                                            If RateSplited(1).Length > 0 Then
                                                If IsNumeric(Right(RateSplited(1), 1)) Then
                                                Else
                                                    RateSplited(1) = Mid(RateSplited(1), 1, RateSplited(1).Length - 3)
                                                    RateSplited(1) = RateSplited(1).Replace("bps", "").Replace("b", "").Replace("k", "").Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                                End If
                                            End If
                                    End Select
                                    If RateSplited(1).Length = 0 Then RateSplited(1) = "0"
                                    MTRI.Rate.Tx = CLng(RateSplited(1).Replace(BadDecimalSeparator, GoodDecimalSeparator)) * MultInt
                                Else
                                    MTRI.Rate.Tx = CLng(CSng(RateSplited(1).Replace(BadDecimalSeparator, GoodDecimalSeparator)))
                                End If
                            Loop While 0 = 1

                        Case "comment"
                            ii += 1
                            MTRI.Comment = dlist(ii)


                    End Select
                Catch ex As Exception
                    IsError = True
                    ErrorToLog(ex)
                End Try
            Next
        End If
        Return MTRI
    End Function

    ''' <summary>
    ''' ARP parser for .id, address and mac-address only; Parent is not read and OrigString is not
    ''' filled.
    ''' </summary>
    Public Function FindParams_ARP_Compact(MTAnswer As String, Optional Parent As MikroTikObjects = Nothing) As MTRI
        Dim MTRI As New MTRI

        Dim dlist() As String = MTAnswer.Split("=")
        For ii = 1 To dlist.Length - 1
            Try
                Select Case dlist(ii)
                    Case ".id"
                        ii += 1
                        MTRI.ID = dlist(ii)
                    Case "address"
                        ii += 1
                        MTRI.address = dlist(ii)
                        MTRI.address2 = ConvertIPtoINT(MTRI.address)
                        MTRI.address3 = ConvertIPtoUINT(MTRI.address)
                        MTRI.Address4.AddRange(GetIpList3(dlist(ii)))
                    Case "mac-address"
                        ii += 1
                        MTRI.MAC = dlist(ii)
                        Dim MACResult As Long
                        ' Unlike FindParams, the MAC is read with Long.TryParse and no length
                        ' check. Short hex such as "1A" gives 26, and invalid text gives 0 without
                        ' an exception. A Nothing provider means the current culture's format
                        ' information is used.
                        Long.TryParse(MTRI.MAC.Replace(":", ""), System.Globalization.NumberStyles.HexNumber, Nothing, MACResult)
                        MTRI.MAC2 = MACResult
                        MTRI.MAC_address2 = MACResult
                End Select
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
        Next
        Return MTRI
    End Function
   
    ''' <summary>
    ''' Reads positions 2 and 4 without looking at key names, so "=name=host=data=value" gives Name
    ''' "host" and Data "value". Both reads share one Try: a reply of three or four items keeps Name
    ''' and loses only Data.
    ''' </summary>
    Public Function FindParams_DNS_Compact(MTAnswer As String, Optional Parent As MikroTikObjects = Nothing) As MTRI
        Dim MTRI As New MTRI
        Dim dlist() As String = MTAnswer.Split("=")
        Try
            MTRI.Name = dlist(2)
            MTRI.Data = dlist(4)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return MTRI
    End Function

    ''' <summary>
    ''' Full ARP parser that adds interface, dynamic and comment to the compact ARP keys. Here
    ''' dynamic goes through CBool with no length guard, so any non-boolean text throws and is
    ''' logged for that pair.
    ''' </summary>
    Public Function FindParams_ARP_Full(MTAnswer As String, Optional Parent As MikroTikObjects = Nothing) As MTRI
        Dim MTRI As New MTRI

        Dim dlist() As String = MTAnswer.Split("=")
        For ii = 1 To dlist.Length - 1
            Try
                Select Case dlist(ii)
                    Case ".id"
                        ii += 1
                        MTRI.ID = dlist(ii)
                    Case "address"
                        ii += 1
                        MTRI.address = dlist(ii)
                        MTRI.address2 = ConvertIPtoINT(MTRI.address)
                        MTRI.address3 = ConvertIPtoUINT(MTRI.address)
                        MTRI.Address4.AddRange(GetIpList3(dlist(ii)))
                    Case "mac-address"
                        ii += 1
                        MTRI.MAC = dlist(ii)
                        Dim MACResult As Long
                        ' Same TryParse rule as the compact ARP parser: no length check, and
                        ' invalid text gives 0.
                        Long.TryParse(MTRI.MAC.Replace(":", ""), System.Globalization.NumberStyles.HexNumber, Nothing, MACResult)
                        MTRI.MAC2 = MACResult
                        MTRI.MAC_address2 = MACResult
                    Case "interface"
                        ii += 1
                        MTRI.InterfaceName = dlist(ii)
                    Case ("dynamic")
                        ii += 1
                        MTRI.Dynamic = CBool(dlist(ii))
                    Case ("comment")
                        ii += 1
                        MTRI.Comment = dlist(ii)

                End Select
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
        Next
        Return MTRI
    End Function
    ''' <summary>
    ''' Active PPP session parser with a positional path and a key-name fallback. Only .id, name,
    ''' address, caller-id, uptime and comment are read, and OrigString is not filled.
    ''' </summary>
    Public Function FindParams_ActivePPP(MTAnswer As String, Optional Parent As MikroTikObjects = Nothing) As MTRI
        Dim MTRI As New MTRI

        Dim dlist() As String = MTAnswer.Split("=")
        ' With 11 or 13 items, values are taken by position: 2 .id, 4 name, 6 address, 8
        ' caller-id, 10 uptime and, for 13 items, 12 comment. Key names are not checked, and each
        ' field has its own Try, so one bad value leaves the others set.
        If dlist.Length = 11 Or dlist.Length = 13 Then
            Try
                MTRI.ID = dlist(2)
            Catch ex As Exception
                ErrorToLog(ex, "Base string: " & MTAnswer)
            End Try
            Try
                MTRI.Name = dlist(4)
            Catch ex As Exception
                ErrorToLog(ex, "Base string: " & MTAnswer)
            End Try
            Try
                MTRI.address = dlist(6)
                MTRI.address2 = ConvertIPtoINT(MTRI.address)
                MTRI.address3 = ConvertIPtoUINT(MTRI.address)
                MTRI.Address4.AddRange(GetIpList3(dlist(6)))
            Catch ex As Exception
                ErrorToLog(ex, "Base string: " & MTAnswer)
            End Try
            Try
                MTRI.CallerID = dlist(8)
            Catch ex As Exception
                ErrorToLog(ex, "Base string: " & MTAnswer)
            End Try
            Try
                ' The uptime text is converted by ParseMikroTikTimeString, the same as the uptime
                ' key in FindParams.
                MTRI.Uptime = ParseMikroTikTimeString(dlist(10))
            Catch ex As Exception
                ErrorToLog(ex, "Base string: " & MTAnswer)
            End Try
            Try
                If dlist.Length > 11 Then
                    MTRI.Comment = dlist(12)
                End If
            Catch ex As Exception
                ErrorToLog(ex, "Base string: " & MTAnswer)
            End Try
        Else

            ' Any other item count is parsed by key name over the same six keys.
            For ii = 1 To dlist.Length - 1
                Try
                    Select Case dlist(ii)
                        Case ".id"
                            ii += 1
                            MTRI.ID = dlist(ii)
                        Case "name"
                            ii += 1
                            MTRI.Name = dlist(ii)
                        Case "address"
                            ii += 1
                            MTRI.address = dlist(ii)
                            MTRI.address2 = ConvertIPtoINT(MTRI.address)
                            MTRI.address3 = ConvertIPtoUINT(MTRI.address)
                            MTRI.Address4.AddRange(GetIpList3(dlist(ii)))
                        Case "caller-id"
                            ii += 1
                            MTRI.CallerID = dlist(ii)
                        Case "comment"
                            ii += 1
                            MTRI.Comment = dlist(ii)
                        Case "uptime"
                            ii += 1
                            MTRI.Uptime = ParseMikroTikTimeString(dlist(ii))
                    End Select
                Catch ex As Exception
                    ErrorToLog(ex, "Base string: " & MTAnswer)
                End Try
            Next
        End If
        Return MTRI
    End Function

    ''' <summary>
    ''' DHCP lease parser. Its MAC rule matches FindParams: text of at least 12 characters is read
    ''' as hex, shorter text gives 0, and a failed parse is logged for that pair.
    ''' </summary>
    Public Function FindParams_DHCP(MTAnswer As String, Optional Parent As MikroTikObjects = Nothing) As MTRI
        Dim MTRI As New MTRI

        Dim dlist() As String = MTAnswer.Split("=")
        For ii = 1 To dlist.Length - 1
            Try
                Select Case dlist(ii)
                    Case ".id"
                        ii += 1
                        MTRI.ID = dlist(ii)
                    Case "address"
                        ii += 1
                        MTRI.address = dlist(ii)
                        MTRI.address2 = ConvertIPtoINT(MTRI.address)
                        MTRI.address3 = ConvertIPtoUINT(MTRI.address)
                        MTRI.Address4.AddRange(GetIpList3(dlist(ii)))
                    Case "mac-address"
                        ii += 1
                        MTRI.MAC = dlist(ii)
                        Dim MACResult As Long = 0
                        If MTRI.MAC.Length > 11 Then MACResult = Long.Parse(MTRI.MAC.Replace(":", ""), System.Globalization.NumberStyles.HexNumber)
                        MTRI.MAC2 = MACResult
                        MTRI.MAC_address2 = MACResult
                    Case "active-address"
                        ii += 1
                        MTRI.active_address = dlist(ii)
                    Case "client-id"
                        ii += 1
                        MTRI.ClientID = dlist(ii)
                    Case "server"
                        ii += 1
                        MTRI.Server = dlist(ii)
                    Case "host-name"
                        ii += 1
                        MTRI.HostName = dlist(ii)
                    Case "comment"
                        ii += 1
                        MTRI.Comment = dlist(ii)
                End Select
            Catch ex As Exception
                ErrorToLog(Err.GetException, "Base string: " & MTAnswer)
            End Try
        Next
        Return MTRI
    End Function
    ''' <summary>
    ''' Same keys and rules as FindParams_DHCP, plus dynamic with the same five-character guard that
    ''' FindParams uses.
    ''' </summary>
    Public Function FindParams_DHCP2(MTAnswer As String, Optional Parent As MikroTikObjects = Nothing) As MTRI
        Dim MTRI As New MTRI

        Dim dlist() As String = MTAnswer.Split("=")
        For ii = 1 To dlist.Length - 1
            Try
                Select Case dlist(ii)
                    Case ".id"
                        ii += 1
                        MTRI.ID = dlist(ii)
                    Case "address"
                        ii += 1
                        MTRI.address = dlist(ii)
                        MTRI.address2 = ConvertIPtoINT(MTRI.address)
                        MTRI.address3 = ConvertIPtoUINT(MTRI.address)
                        MTRI.Address4.AddRange(GetIpList3(dlist(ii)))
                    Case "mac-address"
                        ii += 1
                        MTRI.MAC = dlist(ii)
                        Dim MACResult As Long = 0
                        If MTRI.MAC.Length > 11 Then MACResult = Long.Parse(MTRI.MAC.Replace(":", ""), System.Globalization.NumberStyles.HexNumber)
                        MTRI.MAC2 = MACResult
                        MTRI.MAC_address2 = MACResult
                    Case "active-address"
                        ii += 1
                        MTRI.active_address = dlist(ii)
                    Case "client-id"
                        ii += 1
                        MTRI.ClientID = dlist(ii)
                    Case "server"
                        ii += 1
                        MTRI.Server = dlist(ii)
                    Case "host-name"
                        ii += 1
                        MTRI.HostName = dlist(ii)
                    Case "comment"
                        ii += 1
                        MTRI.Comment = dlist(ii)
                    Case "dynamic"
                        ii += 1
                        If Not dlist(ii).Length > 5 Then MTRI.Dynamic = CBool(dlist(ii))
                End Select
            Catch ex As Exception
                ErrorToLog(Err.GetException, "Base string: " & MTAnswer)
            End Try
        Next
        Return MTRI
    End Function
    ''' <summary>
    ''' Hotspot active-session parser. It keeps OrigString, takes bytes-in and bytes-out as they
    ''' are, and sends both MAC keys through the conversion at GetMac1.
    ''' </summary>
    Public Function FindParams_HotSpotActive(MTAnswer As String) As MTRI
        Dim MTRI As New MTRI
        MTRI.OrigString = MTAnswer
        Dim dlist() As String = MTAnswer.Split("=")
        For ii = 1 To dlist.Length - 1
            Try
                Select Case dlist(ii)
                    Case ".id"
                        ii += 1
                        MTRI.ID = dlist(ii)
                    Case "user"
                        ii += 1
                        MTRI.User = dlist(ii)
                    Case "address"
                        ii += 1
                        MTRI.address = dlist(ii)
                        MTRI.address2 = ConvertIPtoINT(MTRI.address)
                        MTRI.address3 = ConvertIPtoUINT(MTRI.address)
                        MTRI.Address4.AddRange(GetIpList3(dlist(ii)))
                    Case "mac-address"
                        ii += 1
                        MTRI.MAC = dlist(ii)
' src-mac-address jumps back here after storing MAC, so both MAC keys share the 12-character hex
' rule.
GetMac1:
                        Dim MacResult As Long = 0
                        If MTRI.MAC.Length > 11 Then MacResult = Long.Parse(MTRI.MAC.Replace(":", ""), System.Globalization.NumberStyles.HexNumber)
                        MTRI.MAC2 = MacResult
                        MTRI.MAC_address2 = MacResult
                    Case "src-mac-address"
                        ii += 1
                        MTRI.MAC = dlist(ii)
                        GoTo GetMac1
                    Case "comment"
                        ii += 1
                        MTRI.Comment = dlist(ii)
                    Case "bytes-in"
                        ii += 1
                        MTRI.BytesIN = dlist(ii)
                    Case "bytes-out"
                        ii += 1
                        MTRI.BytesOUT = dlist(ii)

                End Select
            Catch ex As Exception
                ErrorToLog(Err.GetException, "Base string: " & MTAnswer)
            End Try
        Next
        Return MTRI
    End Function

    ''' <summary>
    ''' Hotspot user parser with the same disabled and MAC rules as FindParams, restricted to the
    ''' keys listed here.
    ''' </summary>
    Public Function FindParams_HotSpot(MTAnswer As String) As MTRI
        Dim MTRI As New MTRI
        MTRI.OrigString = MTAnswer

        Dim dlist() As String = MTAnswer.Split("=")
        For ii = 1 To dlist.Length - 1
            Try
                Select Case dlist(ii)
                    Case "name"
                        ii += 1
                        MTRI.Name = dlist(ii)
                    Case ".id"
                        ii += 1
                        MTRI.ID = dlist(ii)
                    Case "disabled"
                        ii += 1
                        Dim DisabledBool As Boolean
                        Boolean.TryParse(dlist(ii).Trim("'"), DisabledBool)
                        MTRI.Disabled = DisabledBool
                    Case "comment"
                        ii += 1
                        MTRI.Comment = dlist(ii)
                    Case "user"
                        ii += 1
                        MTRI.User = dlist(ii)
                    Case "password"
                        ii += 1
                        MTRI.Pass = dlist(ii)
                    Case "address"
                        ii += 1
                        MTRI.address = dlist(ii)
                        MTRI.address2 = ConvertIPtoINT(MTRI.address)
                        MTRI.address3 = ConvertIPtoUINT(MTRI.address)
                        MTRI.Address4.AddRange(GetIpList3(dlist(ii)))
                    Case "src-mac-address"
                        ii += 1
                        MTRI.MAC = dlist(ii)
' mac-address jumps here after storing MAC, so both MAC keys share this conversion.
GetMac:

                        Dim MacResult As Long = 0
                        If MTRI.MAC.Length > 11 Then MacResult = Long.Parse(MTRI.MAC.Replace(":", ""), System.Globalization.NumberStyles.HexNumber)
                        MTRI.MAC2 = MacResult
                        MTRI.MAC_address2 = MacResult
                    Case "mac-address"
                        ii += 1
                        MTRI.MAC = dlist(ii)
                        GoTo GetMac
                    Case "interface"
                        ii += 1
                        MTRI.InterfaceName = dlist(ii)
                End Select
            Catch ex As Exception
                ErrorToLog(Err.GetException, "Base string: " & MTAnswer)
            End Try
        Next
        Return MTRI
    End Function

    ''' <summary>
    ''' Returns a record with only ID, taken from position 2, which is the value after the first key
    ''' whatever that key is. A shorter reply is logged and ID stays unset.
    ''' </summary>
    Public Function FindParams_ID(MTAnswer As String) As MTRI
        Dim MTRI As New MTRI
        Dim dlist() As String = MTAnswer.Split("=")
        Try
            MTRI.ID = dlist(2)
        Catch ex As Exception
            ErrorToLog(ex, "Base string: " & MTAnswer)
        End Try

        Return MTRI
    End Function
    ''' <summary>
    ''' Same position as FindParams_ID but for Ret. The length check means a short reply returns an
    ''' empty record without an exception.
    ''' </summary>
    Public Function FindParams_Ret(MTAnswer As String) As MTRI
        Dim MTRI As New MTRI
        Dim dlist() As String = MTAnswer.Split("=")
        Try
            If dlist.Length > 2 Then MTRI.Ret = dlist(2)
        Catch ex As Exception
            ErrorToLog(ex, "Base string: " & MTAnswer)
        End Try
        Return MTRI
    End Function

    Public Function FindParams_AddressList(MTAnswer As String) As MTRI
        Dim MTRI As New MTRI


        Dim dlist() As String = MTAnswer.Split("=")
        ' Replies of fewer than 10 items go to the generic FindParams, without a Parent. Longer
        ' ones are read by position: 2 .id, 4 address, 6 list, 8 disabled and 10 comment.
        If dlist.Length < 10 Then Return FindParams(MTAnswer)

        Try
            MTRI.ID = dlist(2)
        Catch ex As Exception
            ErrorToLog(ex, "Base string: " & MTAnswer)
        End Try
        Try
            MTRI.address = dlist(4)
            MTRI.address2 = ConvertIPtoINT(MTRI.address)
            MTRI.address3 = ConvertIPtoUINT(MTRI.address)
            MTRI.Address4.AddRange(GetIpList3(dlist(4)))
        Catch ex As Exception
            ErrorToLog(ex, "Base string: " & MTAnswer)
        End Try
        Try
            MTRI.list = dlist(6)
            MTRI.listUP = MTRI.list.ToUpper
        Catch ex As Exception
            ErrorToLog(ex, "Base string: " & MTAnswer)
        End Try
        Try
            Dim DisabledBool As Boolean
            ' Unlike FindParams, quotes are not trimmed before Boolean.TryParse, so a quoted value
            ' gives False.
            Boolean.TryParse(dlist(8), DisabledBool)
            MTRI.Disabled = DisabledBool
        Catch ex As Exception
            ErrorToLog(ex, "Base string: " & MTAnswer)
        End Try
        Try
            If dlist.Length > 9 Then MTRI.Comment = dlist(10)
        Catch ex As Exception
            ErrorToLog(ex, "Base string: " & MTAnswer)
        End Try
        Return MTRI
    End Function
    ''' <summary>
    ''' Positional DNS parser: .id at 2 and name at 4 always, address at 6 when present, and comment
    ''' at 8 when at least nine items exist. Address4 is not filled here.
    ''' </summary>
    Public Function FindParams_DNS(MTAnswer As String) As MTRI
        Dim MTRI As New MTRI

        Dim dlist() As String = MTAnswer.Split("=")
        Try
            MTRI.ID = dlist(2)
        Catch ex As Exception
            ErrorToLog(ex, "Base string: " & MTAnswer)
        End Try
        Try
            MTRI.Name = dlist(4)
        Catch ex As Exception
            ErrorToLog(ex, "Base string: " & MTAnswer)
        End Try
        Try
            If dlist.Length > 6 Then
                MTRI.address = dlist(6)
                MTRI.address2 = ConvertIPtoINT(MTRI.address)
                MTRI.address3 = ConvertIPtoUINT(MTRI.address)
            End If
        Catch ex As Exception
            ErrorToLog(ex, "Base string: " & MTAnswer)
        End Try
        Try
            If dlist.Length > 8 Then MTRI.Comment = dlist(8)
        Catch ex As Exception
            ErrorToLog(ex, "Base string: " & MTAnswer)
        End Try


        Return MTRI
    End Function
    ''' <summary>
    ''' Converts an "rx/tx" limit into two Longs in k-units. A lowercase k suffix multiplies by 1, M
    ''' by 1000 and G by 1000000. A bare number is multiplied by 0.001 unless DivFactor is True, in
    ''' which case it is taken as it is. For example, "10M/512k" gives 10000 and 512, and
    ''' "64000/64000" gives 64 and 64 without DivFactor. Errors are logged, and whatever halves were
    ''' computed are returned, with zeros otherwise.
    ''' </summary>
    Public Function GetSpeedLimits(Lim As String, Optional DivFactor As Boolean = False, Optional NoZero As Boolean = False) As Long()
        Dim Rates(1) As Long
        Try
            Dim Ratesa() As String = Lim.Split("/")
            ' ReDim Preserve makes sure a second item exists. A limit without "/" leaves RateTX
            ' Nothing, which becomes "" below and then 0.
            ReDim Preserve Ratesa(1)
            Dim RateRX As String = Ratesa(0)
            Dim RateTX As String = Ratesa(1)

            Dim MultRx As Single = 0.001
            Dim MultTX As Single = 0.001
            Do
                ' Right(...,1) yields the unit letter and returns "" for Nothing. Uppercase K or
                ' lowercase m are not matched and fall to the default.
                Select Case Right(Ratesa(0), 1)
                    Case "k"
                        MultRx = 1
                    Case "M"
                        MultRx = 1000
                    Case "G"
                        MultRx = 1000 * 1000
                    Case Else
                        If DivFactor Then MultRx = 1
                End Select
            Loop While 0 = 1
            Do
                Select Case Right(Ratesa(1), 1)
                    Case "k"
                        MultTX = 1
                    Case "M"
                        MultTX = 1000
                    Case "G"
                        MultTX = 1000 * 1000
                    Case Else
                        If DivFactor Then MultTX = 1
                End Select
            Loop While 0 = 1
            Dim LatestLetter As String = Right(RateRX, 1)
            ' The digits are held as the strings "0" to "9" so Array.IndexOf can compare them with
            ' the one-character string. Any other final character, such as a unit letter, is then
            ' stripped.
            Dim integers As String() = New String() {0, 1, 2, 3, 4, 5, 6, 7, 8, 9}
            If Array.IndexOf(integers, LatestLetter) = -1 Then
                If RateRX.Length > 0 Then RateRX = Mid(RateRX, 1, RateRX.Length - 1)
            End If

            If IsNothing(RateTX) Then RateTX = ""
            LatestLetter = Right(RateTX, 1)
            If Array.IndexOf(integers, LatestLetter) = -1 Then
                If RateTX.Length > 0 Then RateTX = Mid(RateTX, 1, RateTX.Length - 1)
            End If
            ' An empty half becomes 0 so the multiplication below has a number to work on.
            If RateRX.Length = 0 Then RateRX = 0
            If RateTX.Length = 0 Then RateTX = 0

            ' A string times a Single converts to Double and is rounded to Long on assignment. For
            ' example, "512" with multiplier 0.001 gives 0.512 and is stored as 1, while "400"
            ' gives 0.
            Rates(0) = RateRX * MultRx
            Rates(1) = RateTX * MultTX


            ' The 1000000 check is on the scaled value, so "1G" and "1000M" both become 0 unless
            ' NoZero is set.
            If Not NoZero Then
                If Rates(0) = 1000000 Then Rates(0) = 0
                If Rates(1) = 1000000 Then Rates(1) = 0
            End If

        Catch ex As Exception
            ErrorToLog(ex)

        End Try
        Return Rates
    End Function

    ''' <summary>
    ''' Converts one rate to k-units. K or k multiplies by 1, M or m by 1000, and anything else,
    ''' including a bare number, by 0.001; a non-numeric final character is removed. For example,
    ''' "2M" gives 2000, "512k" gives 512, "64000" gives 64, and "1G" gives 0 after 0.001 is
    ''' rounded. There is no Try, so text such as an empty string throws to the caller.
    ''' </summary>
    Friend Function GetTrafficRate(Traf As String) As Long
        Dim TrafInput As String = Traf
        Dim Mult As Single = 0.001
        Select Case Right(TrafInput, 1).ToUpper
            Case "K"
                Mult = 1
            Case "M"
                Mult = 1000
        End Select
        If Not IsNumeric(Right(TrafInput, 1)) Then TrafInput = TrafInput.Remove(TrafInput.Length - 1)
        Dim Res As Double = CDbl(TrafInput) * Mult
        Return Res
    End Function


    ''' <summary>
    ''' Same as GetTrafficRate, except that a bare number keeps multiplier 1. So "64000" gives
    ''' 64000, "64k" gives 64 and "2M" gives 2000. An unmatched letter such as G also leaves the
    ''' number unscaled, so "1G" gives 1.
    ''' </summary>
    Friend Function GetTrafficRate2(Traf As String) As Long
        Dim TrafInput As String = Traf
        Dim Mult As Single = 1
        Select Case Right(TrafInput, 1).ToUpper
            Case "K"
                Mult = 1
            Case "M"
                Mult = 1000
        End Select
        If Not IsNumeric(Right(TrafInput, 1)) Then TrafInput = TrafInput.Remove(TrafInput.Length - 1)

        Dim Res As Long = CDbl(TrafInput) * Mult
        Return Res
    End Function

End Module
End Namespace
