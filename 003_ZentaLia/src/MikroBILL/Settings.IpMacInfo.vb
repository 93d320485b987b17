' Holds the per-address record of a user (IP_MAC_Info) and small settings holders for mail, state
' credentials, cards, cashiers, deny rules and LAN lists. The IP_MAC_Info constructor turns an
' address string, with or without a mask, into text, numeric, octet, /24 and expanded-range forms,
' and keeps many lists of record IDs grouped by address-list category. Its nested Login_Pass_Info
' keeps hashes in step with login and password and, once MyParams is initialized, queues a
' NetIdent trigger for the owning user when either changes. CashierInfo, DenyListInfo and
' LanListInfo share one GUID rule that replaces any value below 10000 with a random 14-digit
' number. CashierInfo parses its permission text and group entries into lookup lists.
Namespace ZentaLia

Partial Class Settings

    Partial Class IP_MAC_Info
#Region "PPP содержательная часть"
        Friend FindedPPPid As List(Of IDsAndTiks5) = New List(Of IDsAndTiks5)

        Friend FindedToInterface As Boolean = False
        Friend InterfaceRecordIDs As List(Of IDsAndTiks) = New List(Of IDsAndTiks)


        Friend _IP As String = ""
        Friend Comment As String = ""
        Friend FirstMACwasObtained As Boolean = False

        ''' <summary>
        ''' Both times start at DateTime.MinValue, and both traffic counters start at zero.
        ''' </summary>
        Friend PrevFlowTimeRx As DateTime = DateTime.MinValue, PrevFlowTimeTx As DateTime = DateTime.MinValue
        Friend FlowTrafficRx As Long = 0L, FlowTrafficTx As Long = 0L

        Friend LastMinuteFlow2 As List(Of LastMinuteFlowInfo2) = New List(Of LastMinuteFlowInfo2)

        Friend _LastActiveTime As DateTime = DateTime.MinValue
        Friend _PPP_Uptime As DateTime = DateTime.MinValue
        Friend _CallerID As String = ""
        Private _PPP_IP As String = ""

        Friend _Connected As Boolean = False

        ''' <summary>
        ''' VB sizes this array by its upper bound, so it holds four bytes, indexes 0 to 3, filled
        ''' by the constructor from the dotted parts of the address.
        ''' </summary>
        Friend Octets(3) As Byte
        ''' <summary>
        ''' IP_LONG is set for every address; IP_HALF_LONG is set only for an address with no mask
        ''' and exactly four dotted parts, as the numeric form of its x.y.z.0 network.
        ''' </summary>
        Friend IP_LONG As Long = 0L, IP_HALF_LONG As Long = 0L

        Friend MAC_Upper As String = ""
        Friend _MAC As String = ""
        Friend MAC_INT As Long = 0L
        Friend ChangeMACmakeAction As Boolean = False

        Friend DHCPrecordIDs As List(Of IDsAndTiks) = New List(Of IDsAndTiks)
        Friend ARPrecordIDs As List(Of IDsAndTiks) = New List(Of IDsAndTiks)


        ''' <summary>
        ''' Each list below keeps the entries for one address-list category named by the field, and
        ''' every list starts empty.
        ''' </summary>
        Friend TarifOffUsersAdrListIDs As List(Of IDsAndTiks4) = New List(Of IDsAndTiks4)
        Friend TarifUsersAdrListIDs As List(Of IDsAndTiks4) = New List(Of IDsAndTiks4)
        Friend TurboUsersAdrListIDs As List(Of IDsAndTiks4) = New List(Of IDsAndTiks4)
        Friend LanBallanceLimIndexAndID As List(Of IDsAndTiks4) = New List(Of IDsAndTiks4)
        Friend DelayedPayAdrListIDs As List(Of IDsAndTiks4) = New List(Of IDsAndTiks4)
        Friend CreditUsersTariffAdrListIDs As List(Of IDsAndTiks4) = New List(Of IDsAndTiks4)
        Friend GroupUsersAdrListIDs As List(Of IDsAndTiks4) = New List(Of IDsAndTiks4)
        Friend OffUsersAdrListIDs As List(Of IDsAndTiks4) = New List(Of IDsAndTiks4)
        Friend OnUsersAdrListIDs As List(Of IDsAndTiks4) = New List(Of IDsAndTiks4)
        Friend WhiteUsersAdrListIDs As List(Of IDsAndTiks4) = New List(Of IDsAndTiks4)

        Friend AllUsersAdrListIDs As List(Of IDsAndTiks4) = New List(Of IDsAndTiks4)
        Friend ACLUserIndexAndID As List(Of IDsAndTiks4) = New List(Of IDsAndTiks4)
        Friend UserManagerIndexAndID As List(Of IDsAndTiks4) = New List(Of IDsAndTiks4)

        Friend PPPActiveID As List(Of IDsAndTiks4) = New List(Of IDsAndTiks4)
        Friend PPPUserID As List(Of IDsAndTiks4) = New List(Of IDsAndTiks4)

        ''' <summary>
        ''' Pairs a record ID with a numeric TikName and a service GUID; ServiceGUID defaults to -1,
        ''' but the constructor always overwrites it.
        ''' </summary>
        Class IDsAndTiks3
            Friend ID As String
            Friend TikName As Long = 0L
            Friend ServiceGUID As Long = -1
            Public Sub New(ID_ As String, TikName_ As Long, ServiceGUID_ As Long)
                ID = ID_
                TikName = TikName_
                ServiceGUID = ServiceGUID_
            End Sub
        End Class
        Friend ServicesAdrListIDs As List(Of IDsAndTiks3) = New List(Of IDsAndTiks3)

        ''' <summary>
        ''' Created with empty login and password, so the setters compute hashes without queuing a
        ''' trigger: the backing fields also start empty, and "" &lt;&gt; "" is false.
        ''' </summary>
        Friend AdditionalCrendential As Login_Pass_Info = New Login_Pass_Info("", "", Me) 'Дополнительные креды

        Class Login_Pass_Info
            Dim _Login As String = ""
            Friend Property Login() As String
                Get
                    Return _Login
                End Get
                Set(value As String)
                    ' A trigger is queued only after initialization, only when the value really
                    ' changes, and only while NoAction is False; setting NoAction first lets a
                    ' caller change the login silently.
                    If MyParams.Initialized = True Then
                        If _Login <> value And NoAction = False Then
                            ' Parent.Parent is the User that owns this address record, so the
                            ' NetIdent action targets that user; RefreshCrendentials(False) then
                            ' runs on the address record.
                            MyParams.TriggerActions.Add(New TriggerActionInfo(Parent.Parent, TriggerAction.NetIdent))
                            Parent.RefreshCrendentials(False)
                        End If
                    End If
                    ' The value is stored whether or not a trigger was queued, and the four
                    ' derived fields below are recomputed, so they always match the current login.
                    _Login = value
                    LoginHash = GenerateMD5(value)
                    LoginIntHash = value.GetHashCode
                    LoginUP = value.ToUpper
                    LoginUPIntHash = LoginUP.GetHashCode
                End Set
            End Property

            ''' <summary>
            ''' LoginHash and PassHash have no initializer; they get values because the constructor
            ''' passes both arguments through the setters.
            ''' </summary>
            Friend LoginUP As String = "", LoginHash As String, PassHash As String
            Friend LoginIntHash As Integer, LoginUPIntHash As Integer
            Friend Parent As Settings.IP_MAC_Info
            Friend NoAction As Boolean = False

            Dim _Pass As String = ""

            Friend Property Pass() As String
                Get
                    Return _Pass
                End Get
                Set(value As String)
                    If MyParams.Initialized = True Then
                        ' Same rule as for Login: after initialization, a changed password with
                        ' NoAction False queues a NetIdent trigger for the owning user and
                        ' refreshes the credentials.
                        If _Pass <> value And NoAction = False Then
                            MyParams.TriggerActions.Add(New TriggerActionInfo(Parent.Parent, TriggerAction.NetIdent))
                            Parent.RefreshCrendentials(False)
                        End If
                    End If
                    _Pass = value
                    PassHash = GenerateMD5(value)
                End Set
            End Property
            ''' <summary>
            ''' Login and Pass go through their setters, so the MD5 and hash fields are filled at
            ''' construction; Parent is assigned after them.
            ''' </summary>
            Public Sub New(Login_ As String, Pass_ As String, Parent_ As Settings.IP_MAC_Info)
                Login = Login_
                Pass = Pass_
                Parent = Parent_
            End Sub
        End Class
#End Region

        Friend _GUID As Long = 0L

        ''' <summary>
        ''' Filled only for an address with a valid mask; entry i of AdditionalIPs, AdditionalIPs2
        ''' and AdditionalIPs3 describes the same address as Long, text and Integer.
        ''' </summary>
        Friend AdditionalIPs As New List(Of Long)

        Friend AdditionalIPs2 As New List(Of String)
        Friend AdditionalIPs3 As New List(Of Integer)

        <CodeAnalysis.SuppressMessage("Style", "IDE0032:Используйте автоматическое свойство", Justification:="<Ожидание>")>
        Friend Property Acc_index As Integer = 0

        Public Sub New(IP_ As String, MAC_ As String, IP_INT_ As Integer, Comment_ As String, GUID_ As Long, _Parent As User)
            Parent = _Parent
            Try
                If IP_.EndsWith("/32") Then
                    IP_ = IP_.Substring(0, IP_.Length - 3)
                End If
            Catch ex As Exception
                ErrorToLog(ex, "", True, False, False)
            End Try
            _IP = IP_
            IP_LONG = ConvertIPtoINT2(IP_)

            ' MAC_INT is computed from the argument as passed, while _MAC and MAC_Upper hold the
            ' trimmed text.
            MAC_INT = MACtoLong(MAC_)
            _MAC = MAC_.Trim
            MAC_Upper = _MAC.ToUpper

            _IP_INT = IP_INT_
            Comment = Comment_
            GUID = GUID_

            Try
                If _IP.Length > 6 Then
                    Dim sp As String() = _IP.Split("/")
                    ' Text with two or more slashes keeps only _IP and IP_LONG; the other derived
                    ' fields are left at their defaults.
                    If sp.Length > 2 Then 'такой IP не обрабатываем !!!! адрес и маска указаные дважды
                        Debug.Print("")
                    Else

                        Dim nm As String() = _IP.Split(".")
                        If sp.Length = 2 Then 'проверим на маску

                            sp = nm(3).Split("/")
                            If sp.Length <> 2 Then GoTo L1

                            nm(3) = sp(0)

                            If IsNumeric(sp(1)) = False Then GoTo L1
                            ' A non-numeric mask or one outside 0..32 jumps to L1, which also
                            ' skips the octet parse below.
                            If sp(1) < 0 Or sp(1) > 32 Then GoTo L1

                            ' GetIpList expands the masked address into single addresses, and each
                            ' one is stored in all three AdditionalIPs lists.
                            For Each IP2 As String In GetIpList(_IP, "", False)
                                AdditionalIPs.Add(ConvertIPtoINT2(IP2))
                                AdditionalIPs2.Add(IP2)
                                AdditionalIPs3.Add(ConvertIPtoINT(IP2))
                            Next
                        Else
                            If nm.Length = 4 Then


                                IP_HALF = nm(0).ToString & "." & nm(1).ToString & "." & nm(2).ToString & ".0"

                                IP_HALF_LONG = ConvertIPtoINT2(IP_HALF)
                                IP_HALF2 = IP_HALF

                                IP_HALF = IP_HALF + "/24"

                            End If
                        End If

                        ' This runs on both paths; on the masked path nm(3) already lost its
                        ' "/mask" part, so all four parts can parse. TryParse writes 0 into the
                        ' octet it fails on, and the loop stops there, so later octets stay 0.
                        If nm.Length > 3 Then
                            For i = 0 To 3
                                If Byte.TryParse(nm(i), Octets(i)) = False Then Exit For
                            Next
                        End If
                    End If

                End If
' Jump target for rejected masks; it bypasses every step still left in the try block.
L1:
            Catch ex As Exception
                ErrorToLog(ex, "", True, False, False)
            End Try

        End Sub


    End Class

    ''' <summary>
    ''' Pairs an integer address with the address record it came from.
    ''' </summary>
    Friend Class IP_DATA
        Friend IP_INT As Integer
        Friend IPobj As IP_MAC_Info
        Public Sub New(IP_INT_ As Integer, IPobj_ As IP_MAC_Info)
            IP_INT = IP_INT_
            IPobj = IPobj_
        End Sub
    End Class

    ''' <summary>
    ''' Mail server settings; the port is kept as text, and the sender name has a fixed default.
    ''' </summary>
    Friend Class MailAcc
        Friend SrvAdr As String = ""
        Friend SrvAcc As String = ""
        Friend SrvPass As String = ""
        Friend SrvPort As String = ""
        Friend UseSSL As Boolean = False
        Friend SenderName As String = "MikroBILL"
        Friend MailUseNTLM As Boolean = False


        Friend Property Theme() As String = Strings(777)

    End Class

    ''' <summary>
    ''' Holds a separate login, password, address and theme, switched on by UseStateCrendals.
    ''' </summary>
    Friend Class StateCrendals_
        Friend UseStateCrendals As Boolean = False

        Friend StateLogin As String = "", StatePass As String = "", StateIP As String = "", Theme As String = ""
    End Class

    Friend Class CardsInfo
        Friend CardFltInd As Integer = 0 'Индекс фильтра При создании карточек
        Friend CardLoginLenghts As Integer = 8
        Friend CardPasswordLenghts As Integer = API_Engine_Version
        Friend CardsNum As Integer = 100
        Friend CardWidth As Integer = 200
        Friend CardHeight As Integer = 95
        Friend LastCardNumber As Long = 0L
    End Class

    ''' <summary>
    ''' One cashier account: identity, contacts, UI lists, an access grid and permissions parsed
    ''' from text.
    ''' </summary>
    Friend Class CashierInfo
        Friend CashierLogin As String = ""
        Friend CashierFIO As String = ""
        Friend CashierPassword As String = ""
        Friend CashierTel As String = ""
        Friend CashierEmail As String = ""
        Friend Comment As String = ""
        Friend Enabled As Boolean = True
        Friend UseMikroREMOTE As Boolean = True
        Friend UseAPI_Engine As Boolean = False
        Friend UsePHP_API As Boolean = False
        Friend InitialColumnsParams As String = ""
        Friend PersonalParams As String = ""

        Friend Created As DateTime = Now

        Friend AvailableFrom As String = ""
        Friend HideObjects As New List(Of ULong)
        Friend ToolPanel As New List(Of ULong)
        ''' <summary>
        ''' A 7 by 24 grid of flags, indexes 0..6 and 0..23, filled by the constructor.
        ''' </summary>
        Friend Access(6, 23) As Boolean
        Private MyPerm() As Boolean
        ''' <summary>
        ''' A name shorter than four characters counts as missing: "Ann" shows the login, and a
        ''' longer name is shown as is.
        ''' </summary>
        Friend ReadOnly Property PublicName() As String
            Get
                Dim Bn As String = "-"
                If CashierFIO.Length < 4 Then
                    Bn = CashierLogin
                Else
                    Bn = CashierFIO
                End If
                Return Bn
            End Get
        End Property

        Private _CashierPermissions As String = ""

        ''' <summary>
        ''' The raw text is kept as given, and piece i of its "||"-separated parts becomes
        ''' permission i. Example "True||||False" gives {True, False, False}: the empty middle piece
        ''' keeps the array default False.
        ''' </summary>
        Friend Property CashierPermissions As Object
            Get
                Return _CashierPermissions
            End Get

            Set(ByVal value As Object)
                _CashierPermissions = value
                Dim str As String() = Split(value, "||")
                ' ReDim replaces the whole array, so permissions from an earlier assignment never
                ' survive.
                ReDim MyPerm(str.Length - 1)
                For i = 0 To str.Length - 1
                    If str(i).Length > 0 Then
                        Try
                            ' VB converts the text piece to Boolean here; text that does not
                            ' convert leaves False in that slot and is logged.
                            MyPerm(i) = str(i)
                        Catch ex As Exception
                            Try
                                MyPerm(i) = False
                            Catch
                            End Try
                            ErrorToLog(ex, "", False, False, False)
                        End Try
                    End If
                Next
            End Set
        End Property

        Friend LastGuids As New List(Of Long)

        Private _CashierGroups As List(Of String)
        Friend Property CashierGroups As List(Of String)
            Get
                Return _CashierGroups
            End Get
            Set(value As List(Of String))
                _CashierGroups = value
            End Set
        End Property

        Friend LinkedObjects As New List(Of Long)
        Friend LinkedTarifsFromGroups As New List(Of Long)

        ''' <summary>
        ''' Each group entry has the form "object**tarif**tarif...": for example "15**3**7" adds 15
        ''' to LinkedObjects and 3 and 7 to LinkedTarifsFromGroups. The first part is taken only
        ''' when numeric. Both lists are cleared first, so repeated calls do not duplicate entries.
        ''' CashierGroups must be set before the call.
        ''' </summary>
        Friend Sub ProcessCashierGroups()
            LinkedObjects.Clear()
            LinkedTarifsFromGroups.Clear()
            For i = 0 To CashierGroups.Count - 1
                Dim GroupName() As String = Split(CashierGroups.Item(i), "**")
                If IsNumeric(GroupName(0)) Then
                    LinkedObjects.Add(GroupName(0))
                End If
                If GroupName.Length > 1 Then
                    For j = 1 To GroupName.Length - 1
                        LinkedTarifsFromGroups.Add(GroupName(j))
                    Next
                End If
            Next
        End Sub

        Friend _GUID As Long = 0L

        Friend Property GUID As Long
            Get
                Return _GUID
            End Get
            Set(value As Long)
                ' Any value below 10000, including 0 and negatives, is replaced by a random
                ' 14-digit string converted to Long, so a new cashier passed GUID 0 gets a fresh
                ' identifier.
                If value < 10000L Then _GUID = GetRandomString(14, "0", "1", "2", "3", "4", "5", "6", "7", "8", "9") Else _GUID = value
            End Set
        End Property

        Friend SQL_allstat_list_Data As Object, SQL_cashiers_list_Data As Object, SQL_cashiers_list_Data2 As Object

        Friend MasterGUID As Long = 0L

        Friend NetMasterGUID As Long = 0L

        ''' <summary>
        ''' A permission number past the parsed pieces returns False: with three pieces, permission
        ''' 5 is False.
        ''' </summary>
        Friend Function CheckPermission(Permission As CashierPermission) As Boolean
            If MyPerm.Length > Permission Then
                Return MyPerm(Permission)
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Permissions and groups go through their property setters, so MyPerm is built here, and
        ''' ProcessCashierGroups runs last because it reads CashierGroups.
        ''' </summary>
        Public Sub New(CashierLogin_ As String, CashierPassword_ As String, CashierPermissions_ As String, CashierGroups_ As List(Of String), _CashierFIO As String, GUID_ As Long, _CashierTel As String, _CashierEmail As String, _HideObjects As List(Of ULong), _ToolPanel As List(Of ULong), MasterGUID_ As Long, NetMasterGUID_ As Long, Access_(,) As Boolean)
            CashierLogin = CashierLogin_
            CashierPassword = CashierPassword_
            CashierPermissions = CashierPermissions_
            CashierGroups = CashierGroups_
            CashierFIO = _CashierFIO
            GUID = GUID_
            CashierEmail = _CashierEmail
            CashierTel = _CashierTel
            HideObjects = _HideObjects
            ToolPanel = _ToolPanel
            MasterGUID = MasterGUID_
            NetMasterGUID = NetMasterGUID_
            Try
                For j = 0 To 6
                    For i = 0 To 23
                        ' Input cells inside both bounds are copied, and all other cells become
                        ' True; a 7 by 12 input leaves columns 12..23 True, and Nothing makes the
                        ' whole grid True.
                        If IsNothing(Access_) = False AndAlso (Access_.GetLength(0) > j And Access_.GetLength(1) > i) Then
                            Access(j, i) = Access_(j, i)
                        Else
                            Access(j, i) = True
                        End If
                    Next
                Next
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
            ProcessCashierGroups()
        End Sub
    End Class

    ''' <summary>
    ''' One filter rule from an At side to a To side, each with a target type, plus ports, protocol,
    ''' allow flag, other action and linked router indexes.
    ''' </summary>
    Friend Class DenyListInfo
        Implements ICloneable
        Friend Name As String = ""
        Friend GlobalName As String = Nothing

        Enum TargetType
            AllAdr = -1
            AdrList = 0
            Tarif = 1
            Group = 2
            IPaddr = 3
            [Service] = 4
            [System] = 5
        End Enum

        Friend Property AtAddr As String = ""
        Friend AtType As TargetType = TargetType.AdrList
        Friend Property ToAddr As String = ""
        Friend ToType As TargetType = TargetType.AdrList

        Friend AtPorts As String = "", ToPorts As String = ""
        Friend AllowAction As Boolean = False
        Friend OtherAction As Integer = 0
        Dim _GUID As Long = 0L
        Friend Property GUID As Long
            Get
                Return _GUID
            End Get
            Set(value As Long)
                If value < 10000L Then _GUID = GetRandomString(14, "0", "1", "2", "3", "4", "5", "6", "7", "8", "9") Else _GUID = value
            End Set
        End Property
        Friend Enabled As Boolean = True
        Friend Proto As Integer = 0
        ''' <summary>
        ''' Twelve fixed GUID values map to reserved names and take precedence over GlobalName. Any
        ''' other GUID returns GlobalName when set, otherwise the GUID converted to text.
        ''' </summary>
        Friend ReadOnly Property GUID2 As String
            Get
                Select Case GUID
                    Case 77777777777
                        Return "Users"
                    Case 77773377777
                        Return "Users2"
                    Case 77777667777
                        Return "Blocked_Users"
                    Case 77777227777
                        Return "Blocked_Users2"
                    Case 77777887777
                        Return "Server"
                    Case 77777897777
                        Return "Server2"
                    Case 77777557777
                        Return "Block_Flood"
                    Case 77777447777
                        Return "Flood_Killer"
                    Case 77777117777
                        Return "WhiteList"
                    Case 77777007777
                        Return "WhiteList2"
                    Case 77777997777
                        Return "ResetHTTPS"
                    Case 66666116666
                        Return "BadHosts"
                    Case Else
                        If IsNothing(GlobalName) = False Then Return GlobalName
                        Return GUID
                End Select
            End Get
        End Property

        Friend LinkedToTik As List(Of Long)

        Friend SystemList As Boolean = False

        Public Sub New(AtAddr_ As String, AtType_ As TargetType, ToAddr_ As String, ToType_ As TargetType, AllowAction_ As Boolean, Enabled_ As Boolean, AtPorts_ As String, ToPorts_ As String, Guid_ As Long, Protocol_ As Integer, LinkedToTik_ As List(Of Long), Name_ As String, OtherAction_ As Integer, SystemList_ As Boolean)
            Name = Name_
            AtAddr = AtAddr_
            AtType = AtType_
            ToAddr = ToAddr_
            ToType = ToType_
            AtPorts = AtPorts_
            ToPorts = ToPorts_
            AllowAction = AllowAction_
            Enabled = Enabled_
            GUID = Guid_
            Proto = Protocol_
            OtherAction = OtherAction_
            LinkedToTik = LinkedToTik_
            SystemList = SystemList_
        End Sub

        ''' <summary>
        ''' MemberwiseClone is shallow, so the copy shares the same LinkedToTik list object.
        ''' </summary>
        Friend Function Clone() As Object Implements ICloneable.Clone
            Return MemberwiseClone()
        End Function
    End Class

    Partial Friend Class LanListInfo
        Friend NameUP As String = ""
        ''' <summary>
        ''' The name setter recomputes the upper-case copy and three flags; the comparisons are
        ''' case-sensitive, so "badhosts" sets none of them.
        ''' </summary>
        Friend Property Name As String
            Get
                Return _Name
            End Get
            Set(value As String)
                _Name = value
                NameUP = value.ToUpper
                IsBadHosts = (value = "BadHosts")
                IsWhiteHosts = (value = "WhiteHosts")
                IsADs_List = (value = "ADs_List")
            End Set
        End Property

        Friend Property LanText As String
            Get
                Return _LanText
            End Get
            Set(value As String)
                ' Nothing is ignored, and the previous text stays. Depth counts pieces split on
                ' line feeds: "a" + vbLf + "b" gives 2, and text that is only whitespace gives 0.
                If IsNothing(value) = False Then
                    _LanText = value
                    Depth = _LanText.Split(vbLf).Length
                    If _LanText.Trim.Length = 0 Then Depth = 0
                End If
            End Set
        End Property

        Friend IsBadHosts As Boolean, IsWhiteHosts As Boolean, IsADs_List As Boolean

        Friend UseTrafCost As Boolean = False
        Friend NoWriteFlow As Boolean = False
        ''' <summary>
        ''' The property holds a percentage and the Val field its fraction: setting 15 stores 15 and
        ''' 0.15. The next three pairs follow the same rule.
        ''' </summary>
        Friend TrafCostCorrectionRxVal As Single = 0.0F
        Dim _TrafCostCorrectionRx As Single = 0.0F
        Friend Property TrafCostCorrectionRx As Single
            Get
                Return _TrafCostCorrectionRx
            End Get
            Set(value As Single)
                _TrafCostCorrectionRx = value
                TrafCostCorrectionRxVal = value / 100.0F
            End Set
        End Property

        Friend TrafCostCorrectionTxVal As Single = 0.0F
        Dim _TrafCostCorrectionTx As Single = 0.0F
        Friend Property TrafCostCorrectionTx As Single
            Get
                Return _TrafCostCorrectionTx
            End Get
            Set(value As Single)
                _TrafCostCorrectionTx = value
                TrafCostCorrectionTxVal = value / 100.0F
            End Set
        End Property

        '-------------------------------------------
        Friend RxTrafCorrectionVal As Single = 0.0F
        Dim _RxTrafCorrection As Single = 0.0F
        Friend Property RxTrafCorrection As Single
            Get
                Return _RxTrafCorrection
            End Get
            Set(value As Single)
                _RxTrafCorrection = value
                RxTrafCorrectionVal = value / 100.0F
            End Set
        End Property

        Friend TxTrafCorrectionVal As Single = 0.0F
        Dim _TxTrafCorrection As Single = 0.0F
        Friend Property TxTrafCorrection As Single
            Get
                Return _TxTrafCorrection
            End Get
            Set(value As Single)
                _TxTrafCorrection = value
                TxTrafCorrectionVal = value / 100.0F
            End Set
        End Property
        '----------------------------------------------------------------

        Friend LinkedToTik As List(Of Long)

        Dim _GUID As Long = 0L
        Friend Property GUID As Long
            Get
                Return _GUID
            End Get
            Set(value As Long)
                If value < 10000L Then _GUID = GetRandomString(14, "0", "1", "2", "3", "4", "5", "6", "7", "8", "9") Else _GUID = value
            End Set
        End Property

        Friend IpRanges As List(Of IPRange)

        ''' <summary>
        ''' Drops every line that starts with any prefix in MyParams.BadStart, rebuilds the rest
        ''' with AppendLine, trims line breaks at both ends, and assigns through LanText so Depth is
        ''' recomputed. Errors are logged, and the text is then left as it was.
        ''' </summary>
        Sub ProcessBad()
            Try
                Dim TXetVRE As New System.Text.StringBuilder

                For Each suz As String In LanText.Split(vbNewLine)
                    For Each START As String In MyParams.BadStart
                        ' The jump skips AppendLine, so a matching line is left out; the first
                        ' matching prefix is enough.
                        If suz.StartsWith(START) Then GoTo lAlL
                    Next
                    TXetVRE.AppendLine(suz)
lAlL:

                Next
                LanText = TXetVRE.ToString.Trim(vbNewLine)



            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
        End Sub
    End Class

End Class
End Namespace
