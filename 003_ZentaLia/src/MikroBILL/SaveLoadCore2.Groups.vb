' Builds or refreshes one group's settings object from the attributes of a single XML node, for
' both normal loading and import. Each setting starts from a local default and is overwritten only
' when its attribute is present. Version checks on the member Ver and on the CFG_VER argument then
' migrate old values before everything is copied onto a GroupInfo. The GroupInfo is first looked
' up by GUID through FindIndexCore, so reloading a known group edits that instance in place rather
' than adding a second one. The shared SLC tables link this loader to others: old-to-new group
' GUID pairs are added to SLC.OldGroupGuids, and non-numeric router links are resolved only
' against pairs already present in SLC.OldTiksGUIDs. Any exception in the main body is logged and
' turns into a Nothing result.
Imports MikroBILL.Settings

Namespace ZentaLia
Partial Class SaveLoadCore2
    ''' <summary>
    ''' CFG_VER defaults to 999, which is above every threshold tested below, so callers that omit
    ''' it get no CFG_VER migrations. UpdParams reports to the caller which of three settings
    ''' changed compared with the group's previous state. Slot 0 is NoDHCPandARPForPPP, slot 1 is
    ''' the UserManager profile or customer, and slot 2 is UseClientID.
    ''' </summary>
    Public Function GetGroupFromXML(Groups_Node As Xml.XmlNode, Optional IsImport As Boolean = False, Optional CFG_VER As Integer = 999, Optional ByRef UpdParams() As Boolean = Nothing) As GroupInfo
        Try
            ' This runs before anything can fail, so the caller always gets an array with slots 0
            ' to 2, even when it passed Nothing or a shorter array. Values already in those slots
            ' are kept until the comparisons further down overwrite them.
            ReDim Preserve UpdParams(2)

            Dim i_GroupName = "", i_GroupGUID As Long = 0
            Dim i_DefInterface As String = "", i_LinkedPoolGUID As Long = 0
            Dim i_DHCP_Server As String = ""
            Dim i_LinkedPoolGUID2 As Long = 0
            Dim i_AddOnlyOnCreate As Boolean = False
            Dim i_LinkedTiks As String = ""
            Dim i_AutoAdd As Boolean = False
            Dim i_OutInterface As String = ""
            Dim i_BlockWithoutAgent As Boolean = False
            Dim i_AutoAddRanges As String = ""
            Dim i_ContractPreffix As String = ""
            Dim i_ContractBegin As String = ""
            Dim i_ContractEnd As String = ""
            ' Unlike most flags here, SMS and e-mail use default to on when their attributes are
            ' absent, and DefaultMaster defaults to -1 instead of 0.
            Dim i_UseSMS As Boolean = True
            Dim i_UseEmail As Boolean = True
            Dim DefaultMaster As Long = -1
            Dim i_PPPprofile As String = "", i_PPPprofile2 As String = ""
            Dim i_LinkedLiqpay As Long = 0, i_LinkedYandex As Long = 0, i_LinkedPayeer As Long = 0, i_LinkedOnpay As Long = 0
            Dim i_LinkedVivaWallet As Long = 0, i_LinkedYaKassa As Long = 0, i_LinkedSberbank As Long = 0, i_LinkedTinkoff As Long = 0, i_LinkedClickUZ As Long = 0
            Dim i_LinkediPayUA As Long = 0, i_LinkedQiwiBOX As String = ""
            Dim i_LinkedPayPlug As Long = 0, i_LinkedROBOKASSA As Long = 0, i_LinkedInitPRO As Long = 0, i_LinkedKITonline As Long = 0, i_LinkedPayMe As Long = 0, i_LinkedPayHUB As Long = 0, i_LinkedProdamus As Long = 0, i_LinkedBusinessRU As Long = 0
            Dim i_LinkedModulbank As Long = 0, i_LinkedRNKB As Long = 0, i_LinkedPSB As Long = 0, i_LinkedAlphabank As Long = 0, i_LinkedPayAnyWay As Long = 0, i_LinkedPayKeeper As Long = 0
            Dim i_OnlySMS As Boolean = False
            Dim i_NoWriteGetway As Boolean = False, i_ChangePortStatus As Boolean = False, i_InputTrafWithOutput As Boolean = False
            Dim i_GetUsersFirstMAC As Boolean = False

            ' When the matching attributes are missing, the absolute-speed percentage defaults to
            ' 100 and the total-speed percentage defaults to 70.
            Dim AbsoluteSpeed As Boolean = False, AbsoluteSpeedProz As Integer = 100, AbsoluteSpeedType As Integer = 0, TotalSpeed As Boolean = False, TotalSpeedProz As Integer = 70
            Dim PersonalWebAuth As Boolean = False
            Dim UseInterfaceSpeedLimit As Boolean = False
            Dim SQtype As String = "sfq"
            Dim InfineteAdrList As Boolean = False
            Dim WriteToACL As Boolean = False

            Dim Information As String = ""
            Dim TotalQueueType As String = "default-small"
            Dim UseClientID = False
            Dim SyncToUserManager As Boolean = False, UserManagerCustomer As String = "admin", UserManagerProfile As String = "", UserManagerChangeUserState As Boolean = True

            Dim i_UseTelnet As Boolean = False, i_TelnetConnection As Long = 0, i_TelnetOnCommands As String = "", i_TelnetOffCommands As String = ""
            Dim i_UseScript As Boolean = False, i_LinkedOnScriptGUID As Long = 0, i_LinkedOffScriptGUID As Long = 0

            Dim i_TopRx As Long = 0, i_TopTx As Long = 0, i_UseLimits As Boolean = False, i_UseTimeLimits As Boolean = False

            Dim i_SetInterfaceIP As Boolean = False

            Dim i_UseGroupAccount As Boolean = False, i_Balance As Single = 0.0!
            Dim i_ParentSMSCard As Long = 0

            Dim NoDHCPandARPForPPP As Boolean = False

            Dim i_ParentTelegramCard As Long = 0

            ' The list is built fresh on every call and later replaces the group's list as a
            ' whole. A node without RADIUS_Attributes therefore leaves the group with an empty
            ' list.
            Dim RADIUS_Attributes As New List(Of Settings.RADIUS_Attribute_Info)

            If Not IsNothing(Groups_Node.Attributes.GetNamedItem("GroupName")) Then i_GroupName = Groups_Node.Attributes.GetNamedItem("GroupName").Value
            ' The GUID text is converted implicitly to Long, so a non-numeric value throws and the
            ' whole call returns Nothing. The two pool GUIDs below are guarded by IsNumeric and
            ' just stay 0 on bad text.
            If Not IsNothing(Groups_Node.Attributes.GetNamedItem("GroupGUID")) Then i_GroupGUID = Groups_Node.Attributes.GetNamedItem("GroupGUID").Value
            If Not IsNothing(Groups_Node.Attributes.GetNamedItem("ContractPreffix")) Then i_ContractPreffix = Groups_Node.Attributes.GetNamedItem("ContractPreffix").Value
            If Not IsNothing(Groups_Node.Attributes.GetNamedItem("DefInterface")) Then i_DefInterface = Groups_Node.Attributes.GetNamedItem("DefInterface").Value
            If Not IsNothing(Groups_Node.Attributes.GetNamedItem("DHCP_Server")) Then i_DHCP_Server = Groups_Node.Attributes.GetNamedItem("DHCP_Server").Value
            If Not IsNothing(Groups_Node.Attributes.GetNamedItem("LinkedPoolGUID")) Then If IsNumeric(Groups_Node.Attributes.GetNamedItem("LinkedPoolGUID").Value) Then i_LinkedPoolGUID = Groups_Node.Attributes.GetNamedItem("LinkedPoolGUID").Value
            If Not IsNothing(Groups_Node.Attributes.GetNamedItem("LinkedPoolGUID2")) Then If IsNumeric(Groups_Node.Attributes.GetNamedItem("LinkedPoolGUID2").Value) Then i_LinkedPoolGUID2 = Groups_Node.Attributes.GetNamedItem("LinkedPoolGUID2").Value
            ' Boolean attributes rely on VB's implicit string conversion. Text such as True, False
            ' or a number loads, and any other text throws into the outer handler, which discards
            ' the group.
            If Not IsNothing(Groups_Node.Attributes.GetNamedItem("AutoAdd")) Then i_AutoAdd = Groups_Node.Attributes.GetNamedItem("AutoAdd").Value
            If Not IsNothing(Groups_Node.Attributes.GetNamedItem("AddOnlyOnCreate")) Then i_AddOnlyOnCreate = Groups_Node.Attributes.GetNamedItem("AddOnlyOnCreate").Value
            If Not IsNothing(Groups_Node.Attributes.GetNamedItem("LinkedTiks")) Then i_LinkedTiks = Groups_Node.Attributes.GetNamedItem("LinkedTiks").Value
            If Not IsNothing(Groups_Node.Attributes.GetNamedItem("WriteToACL")) Then WriteToACL = Groups_Node.Attributes.GetNamedItem("WriteToACL").Value
            If Not IsNothing(Groups_Node.Attributes.GetNamedItem("UseInterfaceSpeedLimit")) Then UseInterfaceSpeedLimit = Groups_Node.Attributes.GetNamedItem("UseInterfaceSpeedLimit").Value
            If Not IsNothing(Groups_Node.Attributes.GetNamedItem("UseClientID")) Then UseClientID = Groups_Node.Attributes.GetNamedItem("UseClientID").Value

            ' The indexer and GetNamedItem both yield Nothing for a missing attribute, so the two
            ' lookup styles in this method behave the same.
            If Not IsNothing(Groups_Node.Attributes("OutInterface")) Then i_OutInterface = Groups_Node.Attributes("OutInterface").Value

            Try
                ' This gate uses the member Ver, not the CFG_VER parameter. For such configs, a
                ' set UseBallanceStaticInterface flag makes the outgoing interface a copy of
                ' DefInterface. The inner Try means a bad legacy value only skips this step and
                ' does not abort the load.
                If Ver < 122 Then
                    Dim UseBallanceStaticInterface As Boolean = False
                    If Not IsNothing(Groups_Node.Attributes("UseBallanceStaticInterface")) Then UseBallanceStaticInterface = Groups_Node.Attributes("UseBallanceStaticInterface").Value
                    If Not IsNothing(Groups_Node.Attributes("DefInterface")) Then i_DefInterface = Groups_Node.Attributes("DefInterface").Value
                    If UseBallanceStaticInterface Then i_OutInterface = i_DefInterface
                End If
            Catch ex As Exception
            End Try

            If Not IsNothing(Groups_Node.Attributes.GetNamedItem("BlockWithoutAgent")) Then i_BlockWithoutAgent = Groups_Node.Attributes.GetNamedItem("BlockWithoutAgent").Value
            If Not IsNothing(Groups_Node.Attributes("AutoAddRanges")) Then i_AutoAddRanges = Groups_Node.Attributes("AutoAddRanges").Value
            If Not IsNothing(Groups_Node.Attributes("UseSMS")) Then i_UseSMS = Groups_Node.Attributes("UseSMS").Value
            If Not IsNothing(Groups_Node.Attributes("UseEmail")) Then i_UseEmail = Groups_Node.Attributes("UseEmail").Value
            If Not IsNothing(Groups_Node.Attributes("PPPprofile")) Then i_PPPprofile = Groups_Node.Attributes("PPPprofile").Value
            If Not IsNothing(Groups_Node.Attributes("PPPprofile2")) Then i_PPPprofile2 = Groups_Node.Attributes("PPPprofile2").Value

            If Not IsNothing(Groups_Node.Attributes("NoWriteGetway")) Then i_NoWriteGetway = Groups_Node.Attributes("NoWriteGetway").Value
            If Not IsNothing(Groups_Node.Attributes("ChangePortStatus")) Then i_ChangePortStatus = Groups_Node.Attributes("ChangePortStatus").Value

            If Not IsNothing(Groups_Node.Attributes("InputTrafWithOutput")) Then i_InputTrafWithOutput = Groups_Node.Attributes("InputTrafWithOutput").Value

            If Not IsNothing(Groups_Node.Attributes("GetUsersFirstMAC")) Then i_GetUsersFirstMAC = Groups_Node.Attributes("GetUsersFirstMAC").Value

            If Not IsNothing(Groups_Node.Attributes("PersonalWebAuth")) Then PersonalWebAuth = Groups_Node.Attributes("PersonalWebAuth").Value

            If Not IsNothing(Groups_Node.Attributes("SyncToUserManager")) Then SyncToUserManager = Groups_Node.Attributes("SyncToUserManager").Value
            If Not IsNothing(Groups_Node.Attributes("UserManagerCustomer")) Then UserManagerCustomer = Groups_Node.Attributes("UserManagerCustomer").Value
            If Not IsNothing(Groups_Node.Attributes("UserManagerProfile")) Then UserManagerProfile = Groups_Node.Attributes("UserManagerProfile").Value
            If Not IsNothing(Groups_Node.Attributes("UserManagerChangeUserState")) Then UserManagerChangeUserState = Groups_Node.Attributes("UserManagerChangeUserState").Value

            If Not IsNothing(Groups_Node.Attributes("LinkedLiqpay")) Then i_LinkedLiqpay = Groups_Node.Attributes("LinkedLiqpay").Value
            If Not IsNothing(Groups_Node.Attributes("LinkedYandex")) Then i_LinkedYandex = Groups_Node.Attributes("LinkedYandex").Value
            If Not IsNothing(Groups_Node.Attributes("LinkedPayeer")) Then i_LinkedPayeer = Groups_Node.Attributes("LinkedPayeer").Value
            If Not IsNothing(Groups_Node.Attributes("LinkedOnpay")) Then i_LinkedOnpay = Groups_Node.Attributes("LinkedOnpay").Value
            If Not IsNothing(Groups_Node.Attributes("LinkedVivaWallet")) Then i_LinkedVivaWallet = Groups_Node.Attributes("LinkedVivaWallet").Value
            If Not IsNothing(Groups_Node.Attributes("LinkedYaKassa")) Then i_LinkedYaKassa = Groups_Node.Attributes("LinkedYaKassa").Value
            If Not IsNothing(Groups_Node.Attributes("LinkedSberbank")) Then i_LinkedSberbank = Groups_Node.Attributes("LinkedSberbank").Value
            If Not IsNothing(Groups_Node.Attributes("LinkedClickUZ")) Then i_LinkedClickUZ = Groups_Node.Attributes("LinkedClickUZ").Value
            If Not IsNothing(Groups_Node.Attributes("LinkediPayUA")) Then i_LinkediPayUA = Groups_Node.Attributes("LinkediPayUA").Value
            If Not IsNothing(Groups_Node.Attributes("LinkedTinkoff")) Then i_LinkedTinkoff = Groups_Node.Attributes("LinkedTinkoff").Value
            If Not IsNothing(Groups_Node.Attributes("LinkedQiwiBOX")) Then i_LinkedQiwiBOX = Groups_Node.Attributes("LinkedQiwiBOX").Value
            If Not IsNothing(Groups_Node.Attributes("LinkedPayPlug")) Then i_LinkedPayPlug = Groups_Node.Attributes("LinkedPayPlug").Value
            If Not IsNothing(Groups_Node.Attributes("LinkedROBOKASSA")) Then i_LinkedROBOKASSA = Groups_Node.Attributes("LinkedROBOKASSA").Value
            If Not IsNothing(Groups_Node.Attributes("LinkedProdamus")) Then i_LinkedProdamus = Groups_Node.Attributes("LinkedProdamus").Value
            If Not IsNothing(Groups_Node.Attributes("LinkedBusinessRU")) Then i_LinkedBusinessRU = Groups_Node.Attributes("LinkedBusinessRU").Value
            If Not IsNothing(Groups_Node.Attributes("LinkedInitPRO")) Then i_LinkedInitPRO = Groups_Node.Attributes("LinkedInitPRO").Value
            If Not IsNothing(Groups_Node.Attributes("LinkedKITonline")) Then i_LinkedKITonline = Groups_Node.Attributes("LinkedKITonline").Value
            If Not IsNothing(Groups_Node.Attributes("LinkedPayMe")) Then i_LinkedPayMe = Groups_Node.Attributes("LinkedPayMe").Value
            If Not IsNothing(Groups_Node.Attributes("LinkedPayHUB")) Then i_LinkedPayHUB = Groups_Node.Attributes("LinkedPayHUB").Value

            If Not IsNothing(Groups_Node.Attributes("LinkedModulbank")) Then i_LinkedModulbank = Groups_Node.Attributes("LinkedModulbank").Value
            If Not IsNothing(Groups_Node.Attributes("LinkedRNKB")) Then i_LinkedRNKB = Groups_Node.Attributes("LinkedRNKB").Value
            If Not IsNothing(Groups_Node.Attributes("LinkedPSB")) Then i_LinkedPSB = Groups_Node.Attributes("LinkedPSB").Value
            If Not IsNothing(Groups_Node.Attributes("LinkedAlphabank")) Then i_LinkedAlphabank = Groups_Node.Attributes("LinkedAlphabank").Value
            If Not IsNothing(Groups_Node.Attributes("LinkedPayAnyWay")) Then i_LinkedPayAnyWay = Groups_Node.Attributes("LinkedPayAnyWay").Value
            If Not IsNothing(Groups_Node.Attributes("LinkedPayKeeper")) Then i_LinkedPayKeeper = Groups_Node.Attributes("LinkedPayKeeper").Value

            If Not IsNothing(Groups_Node.Attributes("OnlySMS")) Then i_OnlySMS = Groups_Node.Attributes("OnlySMS").Value
            If Not IsNothing(Groups_Node.Attributes("DefaultMaster")) Then DefaultMaster = Groups_Node.Attributes("DefaultMaster").Value

            If Not IsNothing(Groups_Node.Attributes("InfineteAdrList")) Then InfineteAdrList = Groups_Node.Attributes("InfineteAdrList").Value
            If Not IsNothing(Groups_Node.Attributes("AbsoluteSpeed")) Then AbsoluteSpeed = Groups_Node.Attributes("AbsoluteSpeed").Value
            ' The percentage goes through a separator swap and then implicit conversion to
            ' Integer, so a fractional value is rounded to a whole number.
            If Not IsNothing(Groups_Node.Attributes("AbsoluteSpeedProz")) Then AbsoluteSpeedProz = Groups_Node.Attributes("AbsoluteSpeedProz").Value.Replace(BadDecimalSeparator, GoodDecimalSeparator)
            If Not IsNothing(Groups_Node.Attributes("AbsoluteSpeedType")) Then AbsoluteSpeedType = Groups_Node.Attributes("AbsoluteSpeedType").Value
            If Not IsNothing(Groups_Node.Attributes("TotalSpeed")) Then TotalSpeed = Groups_Node.Attributes("TotalSpeed").Value
            If Not IsNothing(Groups_Node.Attributes("TotalSpeedProz")) Then TotalSpeedProz = Groups_Node.Attributes("TotalSpeedProz").Value.Replace(BadDecimalSeparator, GoodDecimalSeparator)

            If Not IsNothing(Groups_Node.Attributes("Information")) Then Information = Groups_Node.Attributes("Information").Value

            If Not IsNothing(Groups_Node.Attributes("UseTelnet")) Then i_UseTelnet = Groups_Node.Attributes("UseTelnet").Value
            If Not IsNothing(Groups_Node.Attributes("TelnetConnection")) Then i_TelnetConnection = Groups_Node.Attributes("TelnetConnection").Value
            If Not IsNothing(Groups_Node.Attributes("TelnetOnCommands")) Then i_TelnetOnCommands = Groups_Node.Attributes("TelnetOnCommands").Value
            If Not IsNothing(Groups_Node.Attributes("TelnetOffCommands")) Then i_TelnetOffCommands = Groups_Node.Attributes("TelnetOffCommands").Value
            If Not IsNothing(Groups_Node.Attributes("UseScript")) Then i_UseScript = Groups_Node.Attributes("UseScript").Value
            If Not IsNothing(Groups_Node.Attributes("LinkedOnScriptGUID")) Then i_LinkedOnScriptGUID = Groups_Node.Attributes("LinkedOnScriptGUID").Value
            If Not IsNothing(Groups_Node.Attributes("LinkedOffScriptGUID")) Then i_LinkedOffScriptGUID = Groups_Node.Attributes("LinkedOffScriptGUID").Value

            If Not IsNothing(Groups_Node.Attributes("SetInterfaceIP")) Then i_SetInterfaceIP = Groups_Node.Attributes("SetInterfaceIP").Value

            If Not IsNothing(Groups_Node.Attributes("SQkind")) Then SQtype = Groups_Node.Attributes("SQkind").Value
            If Not IsNothing(Groups_Node.Attributes("TotalQueueType")) Then TotalQueueType = Groups_Node.Attributes("TotalQueueType").Value

            If Not IsNothing(Groups_Node.Attributes("TopRx")) Then i_TopRx = Groups_Node.Attributes("TopRx").Value
            If Not IsNothing(Groups_Node.Attributes("TopTx")) Then i_TopTx = Groups_Node.Attributes("TopTx").Value
            If Not IsNothing(Groups_Node.Attributes("UseLimits")) Then i_UseLimits = Groups_Node.Attributes("UseLimits").Value
            If Not IsNothing(Groups_Node.Attributes("UseTimeLimits")) Then i_UseTimeLimits = Groups_Node.Attributes("UseTimeLimits").Value

            If Not IsNothing(Groups_Node.Attributes("UseGroupAccount")) Then i_UseGroupAccount = Groups_Node.Attributes("UseGroupAccount").Value
            ' The same separator swap happens before the text is stored as a Single balance.
            If Not IsNothing(Groups_Node.Attributes("Balance")) Then i_Balance = Groups_Node.Attributes("Balance").Value.Replace(BadDecimalSeparator, GoodDecimalSeparator)
            If Not IsNothing(Groups_Node.Attributes("ParentSMSCard")) Then i_ParentSMSCard = Groups_Node.Attributes("ParentSMSCard").Value
            If Not IsNothing(Groups_Node.Attributes("ParentTelegramCard")) Then i_ParentTelegramCard = Groups_Node.Attributes("ParentTelegramCard").Value

            If Not IsNothing(Groups_Node.Attributes("NoDHCPandARPForPPP")) Then NoDHCPandARPForPPP = Groups_Node.Attributes("NoDHCPandARPForPPP").Value
            If Not IsNothing(Groups_Node.Attributes("RADIUS_Attributes")) Then
                ' Records are separated by "**" and fields inside a record by "||". Example:
                ' "5||a||b**x||y" yields one attribute (5, a, b), and the second record is skipped
                ' because it has only two fields. A record whose first field is not numeric is
                ' also dropped silently.
                Dim arr_Attr_To_Add() As String = Split(Groups_Node.Attributes("RADIUS_Attributes").Value, "**")
                For Each item As String In arr_Attr_To_Add
                    Dim StrAttr() As String = Split(item, "||")
                    If StrAttr.Length = 3 Then
                        If IsNumeric(StrAttr(0)) Then
                            Dim newAtr As New Settings.RADIUS_Attribute_Info(CInt(StrAttr(0)), StrAttr(1), StrAttr(2))
                            If Not IsNothing(newAtr) Then
                                RADIUS_Attributes.Add(newAtr)
                            End If
                        End If
                    End If
                Next

            End If
            Try
                ' For configs before version 41, the global MyParams value replaces whatever
                ' BlockWithoutAgent the node carried.
                If Ver < 41 Then i_BlockWithoutAgent = MyParams.BlockWithoutAgent
                If Ver < 70 Then
                    ' Configs before version 70 get a new random 14-digit GUID, which still fits
                    ' in a Long. The old and new pair is stored so other loaders can remap
                    ' references. The lookup below uses the new GUID. If anything here throws, the
                    ' GUID read from the XML is kept.
                    Dim tmp_OldGroupGUID As Long = i_GroupGUID
                    i_GroupGUID = GetRandomString(14, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
                    SLC.OldGroupGuids.Add({tmp_OldGroupGUID, i_GroupGUID})
                End If
            Catch ex As Exception
            End Try

            ' An empty name is replaced with a random 10-character name, so a group is never
            ' created or updated with a blank name.
            If i_GroupName.Length = 0 Then i_GroupName = GetRandomString(10, MyParams.EtalonChars)
            ' Configs before version 50 use two older queue type names, and these are mapped to
            ' their SFQ counterparts before validation.
            If CFG_VER < 50 Then
                If SQtype = "mb-pfifo" Then SQtype = "sfq"
                If TotalQueueType = "MikroBILL_MQ-PFIFO" Then TotalQueueType = "MikroBILL_SFQ"
            End If

            ' Any queue type not in the allowed lists is replaced. The per-user type falls back to
            ' entry 0 of its list, but the total type falls back to entry 1, not entry 0.
            If MyParams.GoodQueueTypes.IndexOf(SQtype) < 0 Then SQtype = MyParams.GoodQueueTypes(0)
            If MyParams.GoodTotalQueueTypes.IndexOf(TotalQueueType) < 0 Then TotalQueueType = MyParams.GoodTotalQueueTypes(1)

            ' Загружаем группы 
            Dim CurGroupInfo As GroupInfo = FindIndexCore.FindGroupIndexFromGUID(i_GroupGUID)
            ' A new group gets only name, GUID, interface and the two pool GUIDs from the
            ' constructor. An existing group has just those four values overwritten here. Every
            ' setting after this point is applied the same way in both branches.
            If IsNothing(CurGroupInfo) Then
                CurGroupInfo = New GroupInfo(i_GroupName, i_GroupGUID, i_DefInterface, i_LinkedPoolGUID, i_LinkedPoolGUID2) ' СОХРАНЯЕМ СТАРЫЙ GUID
            Else ' Обновляем параметры
                CurGroupInfo.Name = i_GroupName
                CurGroupInfo.DefInterface = i_DefInterface
                CurGroupInfo.LinkedPoolGUID = i_LinkedPoolGUID
                CurGroupInfo.LinkedPoolGUID2 = i_LinkedPoolGUID2
            End If

            ' This replaces the whole list; the previous group list is not merged with the new
            ' one.
            CurGroupInfo.RADIUS_Attributes = RADIUS_Attributes

            CurGroupInfo.ParentSMSCard = i_ParentSMSCard
            CurGroupInfo.ParentTelegramCard = i_ParentTelegramCard
            CurGroupInfo.UseGroupAccount = i_UseGroupAccount
            CurGroupInfo.Balance = i_Balance

            ' All three flags are computed before the new values are written, at this line and at
            ' the UserManager and UseClientID assignments further down. Each one therefore
            ' compares the old state with the incoming one. For a newly created group, the
            ' comparison is against the constructor's defaults. Example: if the old profile is ""
            ' and the XML gives "p1", then slot 1 becomes True.
            UpdParams(0) = Not (CurGroupInfo.NoDHCPandARPForPPP = NoDHCPandARPForPPP)

            UpdParams(1) = CurGroupInfo.UserManagerProfile <> UserManagerProfile Or CurGroupInfo.UserManagerCustomer <> UserManagerCustomer
            UpdParams(2) = (CurGroupInfo.UseClientID <> UseClientID)

            CurGroupInfo.NoDHCPandARPForPPP = NoDHCPandARPForPPP
            CurGroupInfo.TopRx = i_TopRx : CurGroupInfo.TopTx = i_TopTx : CurGroupInfo.LimitsOnOFF = i_UseLimits : CurGroupInfo.UseTimeBilling = i_UseTimeLimits
            ' If the attribute is absent, an existing group keeps its earlier monthly limits. Any
            ' field that fails its CDec, CLng, CSng or CBool conversion aborts the whole load.
            If Not IsNothing(Groups_Node.Attributes("MonthTrafLimits")) Then
                Dim ArrStr() As String = Split(Groups_Node.Attributes("MonthTrafLimits").Value, "||")
                If Not IsNothing(ArrStr) Then
                    If ArrStr.Length > 10 Then
                        ' Fields are positional and passed in a different order from how they are
                        ' stored: field 0, then 5, 6, 4, 2, 3, 1 and 10. Fields 8 and 9 are set
                        ' afterwards, and field 7 is not read. A record with 10 or fewer fields
                        ' leaves the previous limits untouched.
                        CurGroupInfo.MonthTrafLimits = New User.MonthLimits(CDec(ArrStr(0).Replace(BadDecimalSeparator, GoodDecimalSeparator)), Nothing, CLng(ArrStr(5)), CLng(ArrStr(6)), CSng(ArrStr(4).Replace(BadDecimalSeparator, GoodDecimalSeparator)), CLng(ArrStr(2)), CLng(ArrStr(3)), CSng(ArrStr(1).Replace(BadDecimalSeparator, GoodDecimalSeparator)), CBool(ArrStr(10)), 0, 0)
                        CurGroupInfo.MonthTrafLimits.CurMonthStart = ArrStr(8)
                        CurGroupInfo.MonthTrafLimits.ResetTrafficOn1stDayInMonth = ArrStr(9)
                    End If
                End If
                ArrStr = Nothing
            End If
            If Not IsNothing(Groups_Node.Attributes("DayTrafLimits")) Then
                Dim ArrStr() As String = Split(Groups_Node.Attributes("DayTrafLimits").Value, "||")
                If Not IsNothing(ArrStr) Then
                    ' At least ten fields are needed here. The positional mapping matches the
                    ' monthly record, except that the flag comes from field 9 and fields 7 and 8
                    ' are not read. A shorter record keeps the previous daily limits.
                    If ArrStr.Length > 9 Then
                        CurGroupInfo.DayTrafLimits = New User.DayLimits(CDec(ArrStr(0).Replace(BadDecimalSeparator, GoodDecimalSeparator)), Nothing, CLng(ArrStr(5)), CLng(ArrStr(6)), CSng(ArrStr(4).Replace(BadDecimalSeparator, GoodDecimalSeparator)), CLng(ArrStr(2)), CLng(ArrStr(3)), CSng(ArrStr(1).Replace(BadDecimalSeparator, GoodDecimalSeparator)), CBool(ArrStr(9)), 0, 0)
                    End If
                End If
                ArrStr = Nothing
            End If


            Dim TimeBillingData As String
            Dim arr_TB_Users() As String
            ' Schedule entries are separated by "/\". When the attribute is missing, an existing
            ' group keeps its earlier TimeBillingData, and that data is still passed to TimeBill
            ' below.
            If Not IsNothing(Groups_Node.Attributes("TimeBillingData")) Then
                TimeBillingData = Groups_Node.Attributes("TimeBillingData").Value
                arr_TB_Users = Split(TimeBillingData, "/\")
                If Not IsNothing(arr_TB_Users) Then CurGroupInfo.TimeBilling.TimeBillingData = arr_TB_Users
            End If

            ' Обновляем или задаем по умолчанию!
            CurGroupInfo.TimeBilling.TopTx24h = New Single(6, 23) {}
            ' Both per-hour tables are recreated on every load, which discards earlier contents.
            ' They are indexed as (day 0..6, hour 0..23), giving 7 × 24 = 168 cells each.
            CurGroupInfo.TimeBilling.TopRx24h = New Single(6, 23) {}
            ' Every cell starts at the group-wide TopTx and TopRx. The tables that TimeBill
            ' receives are therefore never empty, even when no schedule data exists.
            For i1 = 0 To 23 ' Часы
                For i2 = 0 To 6 ' Дни недели
                    CurGroupInfo.TimeBilling.TopTx24h(i2, i1) = CurGroupInfo.TopTx
                    CurGroupInfo.TimeBilling.TopRx24h(i2, i1) = CurGroupInfo.TopRx
                Next i2
            Next i1
            ' TimeBill must run after the flat fill above and after TimeBillingData has been set.
            ' It receives the schedule text together with the tables by reference.
            TimeBill(CurGroupInfo.TimeBilling.TimeBillingData, CurGroupInfo.TimeBilling.TopRx24h, CurGroupInfo.TimeBilling.TopTx24h, CurGroupInfo.TimeBilling.Priority24h, CurGroupInfo.TimeBilling.Comment24h, CurGroupInfo.TimeBilling.Useds, CurGroupInfo.TimeBilling.Access, False, True, False)
            arr_TB_Users = Nothing

            CurGroupInfo.DHCP_Server = i_DHCP_Server : CurGroupInfo.AutoAdd = i_AutoAdd : CurGroupInfo.ContractPreffix = i_ContractPreffix
            ' The range list is cleared and rebuilt from the node. An empty AutoAddRanges
            ' attribute therefore leaves the group with no ranges.
            CurGroupInfo.AutoAddRanges.Clear()
            If i_AutoAddRanges.Length > 0 Then
                Dim arr_i_AutoAddRanges() As String = Split(i_AutoAddRanges, "**")
                For Each item As String In arr_i_AutoAddRanges
                    If item.Length > 10 Then
                        ' 0-st - BeginIP
                        ' 1-st - EndIP
                        ' 2-st - Guid (optional)
                        Dim StrRange() As String = Split(item, "||")
                        Dim ItemGUID As Long = 0
                        If StrRange.Length > 2 Then
                            If IsNumeric(StrRange(2)) Then
                                ItemGUID = StrRange(2)
                            End If
                        End If
                        ' An item without "||" has no element 1, so reading StrRange(1) throws and
                        ' the outer handler returns Nothing for the whole group.
                        Dim curRange As New IPRange(StrRange(0), StrRange(1), ItemGUID)
                        If Not IsNothing(curRange) Then
                            ' For configs before version 49, a range whose GUID matches one
                            ' already added from this node is skipped. Example: two ranges with no
                            ' GUID both get GUID 0, so only the first one is kept.
                            If CFG_VER < 49 Then ' Контролируем отсутсвующий диапазон
                                For i = CurGroupInfo.AutoAddRanges.Count - 1 To 0 Step -1
                                    If CurGroupInfo.AutoAddRanges(i).GUID = ItemGUID Then GoTo SkipRange ' выходим отменяя добавление диапазона в группу
                                Next
                            End If
                        End If
                        CurGroupInfo.AutoAddRanges.Add(curRange)
SkipRange:
                    End If
                Next
            End If
            CurGroupInfo.OutInterface2 = i_OutInterface : CurGroupInfo.AddOnlyOnCreate = i_AddOnlyOnCreate
            ' Router links are separated by "||". An empty attribute splits into a single empty
            ' item, which the length check skips.
            Dim arr_LinkedTiks() As String = Split(i_LinkedTiks, "||")
            CurGroupInfo.LinkedTiks.Clear()
            For Each item As String In arr_LinkedTiks
                If item.Length > 0 Then
                    If IsNumeric(item) Then
                        ' Numeric links are added once each, so duplicates in the attribute
                        ' collapse to a single entry.
                        If CurGroupInfo.LinkedTiks.IndexOf(CLng(item)) < 0 Then
                            CurGroupInfo.LinkedTiks.Add(CLng(item))
                        End If
                    Else ' нечисловое значение - ищем из старых GUIDs
                        ' A non-numeric link is treated as an old identifier. The first matching
                        ' pair in SLC.OldTiksGUIDs supplies the new value, and this path adds it
                        ' without checking for duplicates. If no pair matches, the link is
                        ' dropped.
                        For i As Integer = 0 To SLC.OldTiksGUIDs.Count - 1
                            If SLC.OldTiksGUIDs(i)(0) = item Then
                                CurGroupInfo.LinkedTiks.Add(SLC.OldTiksGUIDs(i)(1))
                                Exit For
                            End If
                        Next
                    End If
                End If
            Next
            CurGroupInfo.PPPprofile = i_PPPprofile : CurGroupInfo.PPPprofile2 = i_PPPprofile2 : CurGroupInfo.NoWriteGetway = i_NoWriteGetway : CurGroupInfo.ChangePortStatus = i_ChangePortStatus : CurGroupInfo.InputTrafWithOutput = i_InputTrafWithOutput
            ' This is either the attribute value or, for configs before version 41, the value
            ' taken from MyParams.
            CurGroupInfo.BlockWithoutAgent = i_BlockWithoutAgent

            CurGroupInfo.GetUsersFirstMAC = i_GetUsersFirstMAC
            CurGroupInfo.LinkedLiqpay = i_LinkedLiqpay : CurGroupInfo.LinkedYandex = i_LinkedYandex : CurGroupInfo.LinkedPayeer = i_LinkedPayeer : CurGroupInfo.LinkedOnpay = i_LinkedOnpay
            CurGroupInfo.LinkedVivaWallet = i_LinkedVivaWallet : CurGroupInfo.LinkedYaKassa = i_LinkedYaKassa : CurGroupInfo.LinkedSberbank = i_LinkedSberbank : CurGroupInfo.LinkedTinkoff = i_LinkedTinkoff
            CurGroupInfo.LinkedClickUZ = i_LinkedClickUZ : CurGroupInfo.LinkediPayUA = i_LinkediPayUA : CurGroupInfo.LinkedQiwiBOX = i_LinkedQiwiBOX : CurGroupInfo.LinkedPayPlug = i_LinkedPayPlug

            CurGroupInfo.LinkedROBOKASSA = i_LinkedROBOKASSA 'robokassa
            CurGroupInfo.LinkedProdamus = i_LinkedProdamus 'prodamus
            CurGroupInfo.LinkedBusinessRU = i_LinkedBusinessRU 'businessru
            CurGroupInfo.LinkedInitPRO = i_LinkedInitPRO 'initpro
            CurGroupInfo.LinkedKITonline = i_LinkedKITonline 'kitonline
            CurGroupInfo.LinkedPayMe = i_LinkedPayMe 'payme
            CurGroupInfo.LinkedPayHUB = i_LinkedPayHUB 'payhub
            CurGroupInfo.LinkedModulbank = i_LinkedModulbank 'modulbank
            CurGroupInfo.LinkedRNKB = i_LinkedRNKB 'rnkb.ru
            CurGroupInfo.LinkedPSB = i_LinkedPSB 'raspberry
            CurGroupInfo.LinkedAlphabank = i_LinkedAlphabank 'alphapay
            CurGroupInfo.LinkedPayAnyWay = i_LinkedPayAnyWay 'MONETAPORT PayAnyWay
            CurGroupInfo.LinkedPayKeeper = i_LinkedPayKeeper 'MONETAPORT PayKeeper


            CurGroupInfo.OnlySMS = i_OnlySMS
            CurGroupInfo.SetInterfaceIP = i_SetInterfaceIP
            CurGroupInfo.WriteToACL = WriteToACL
            CurGroupInfo.Information = Information

            CurGroupInfo.UseTelnet = i_UseTelnet
            CurGroupInfo.TelnetConnection = i_TelnetConnection
            CurGroupInfo.TelnetOnCommands = i_TelnetOnCommands
            CurGroupInfo.TelnetOffCommands = i_TelnetOffCommands
            CurGroupInfo.UseScript = i_UseScript
            CurGroupInfo.LinkedOnScriptGUID = i_LinkedOnScriptGUID
            CurGroupInfo.LinkedOffScriptGUID = i_LinkedOffScriptGUID

            CurGroupInfo.AbsoluteSpeed = AbsoluteSpeed
            CurGroupInfo.AbsoluteSpeedProz = AbsoluteSpeedProz
            CurGroupInfo.AbsoluteSpeedType = AbsoluteSpeedType
            CurGroupInfo.TotalSpeed = TotalSpeed
            CurGroupInfo.TotalSpeedProz = TotalSpeedProz
            CurGroupInfo.PersonalWebAuth = PersonalWebAuth
            CurGroupInfo.SQkind = SQtype
            CurGroupInfo.UseInterfaceSpeedLimit = UseInterfaceSpeedLimit
            CurGroupInfo.InfineteAdrList = InfineteAdrList
            CurGroupInfo.TotalQueueType = TotalQueueType
            CurGroupInfo.UseClientID = UseClientID


            CurGroupInfo.SyncToUserManager = SyncToUserManager
            CurGroupInfo.UserManagerCustomer = UserManagerCustomer
            CurGroupInfo.UserManagerProfile = UserManagerProfile
            CurGroupInfo.UserManagerChangeUserState = UserManagerChangeUserState

            CurGroupInfo.DefaultMaster = DefaultMaster

            If CurGroupInfo.SQkind.Length = 0 Then CurGroupInfo.SQkind = "sfq"

            ' On import, a name that already belongs to another group gets "_Import_" plus the
            ' current time in dd.MM.yyyy HH:mm:ss form. This keeps the imported group
            ' distinguishable from the existing one.
            If IsImport = True Then
                Dim fp = FindIndexCore.FindGroupIndex(CurGroupInfo.Name)
                If Not IsNothing(fp) Then CurGroupInfo.Name &= "_Import_" & Now.ToString("dd.MM.yyyy HH:mm:ss")
            End If
            ' Together with the version-84 check below, this marks every config older than version
            ' 84 for a sync. The version-43 test is covered by that later condition.
            If CFG_VER < 43 Then CurGroupInfo.NeedToSync = True

            RefDBoj()
            ' This flag is set on every successful load, whatever the node contained.
            CurGroupInfo.NeedToUpdateSpeedLimits = True
            If CFG_VER < 84 Then CurGroupInfo.NeedToSync = True

            Return CurGroupInfo
        Catch ex As Exception
            ' Any failure from a conversion, a split index or a lookup ends here. The caller gets
            ' Nothing, but an existing group may already have had some of its fields overwritten
            ' before the error.
            ErrorToLog(ex, "", False, False, False)
            Return Nothing
        End Try
    End Function
End Class
End Namespace
