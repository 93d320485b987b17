' Rebuilds one group's settings object from a saved XML element. GetGroupFromXML reads each known
' attribute into a local that has a default, applies migrations keyed to Ver and to the CFG_VER
' parameter, then either updates the group already registered under the same GUID or constructs a
' new one, and copies the locals onto it. Composite attributes (RADIUS attributes, traffic limits,
' time billing, auto-add ranges, linked tiks) are split on "**", "||" or "/\" and rebuilt. Three
' change flags go back through the ByRef UpdParams array. SLC.OldGroupGuids and SLC.OldTiksGUIDs
' are shared lists: this method appends old/new group GUID pairs to the first and reads old/new
' tik pairs from the second.
Option Explicit On

Imports System.Xml

Namespace ZentaLia
Partial Class SaveLoadCore2
    ''' <summary>
    ''' Returns the group described by Groups_Node, or Nothing if any step throws. A group already
    ''' known by GUID is modified in place, so a caller holding that object sees the new values.
    ''' IsImport renames a group whose name clashes. CFG_VER gates format migrations and defaults to
    ''' 999, which skips all of them when omitted. UpdParams reports, per index, whether
    ''' NoDHCPandARPForPPP (0), the User Manager customer or profile (1), or UseClientID (2) differ
    ''' from what the group held before this call.
    ''' </summary>
    Public Function GetGroupFromXML(Groups_Node As XmlNode, Optional IsImport As Boolean = False, Optional CFG_VER As Integer = 999, Optional ByRef UpdParams() As Boolean = Nothing) As Settings.GroupInfo
        Try
            ' Resizes the array to exactly three elements while keeping any values the caller
            ' passed. When the caller passes nothing, this creates a fresh array of three False
            ' values, so the indexed writes further down cannot fail on a short array. It runs
            ' first so the array exists even if parsing later throws.
            ReDim Preserve UpdParams(2)

            Dim Name As String = "" 'обязательный
            ' GUID stays 0 when the attribute is absent, and the lookup by GUID below then runs
            ' with 0.
            Dim GUID As Long = 0 'обязательный
            Dim UseSMS As Boolean = True
            Dim UseEmail As Boolean = True
            Dim DefInterface As String = "" 'обязательный
            ' PoolGUID ends up in DefaultMaster, so -1 is what the group gets when the
            ' DefaultMaster attribute is missing.
            Dim PoolGUID As Long = -1 'обязательный
            Dim DHCP_Server As String = ""
            Dim LinkedPoolGUID As Long = 0
            Dim LinkedPoolGUID2 As Long = 0
            Dim AddOnlyOnCreate As Boolean = False
            Dim LinkedTiks As String = ""
            Dim AutoAdd As Boolean = False
            Dim AutoAddRanges As String = ""
            Dim OutInterface As String = ""
            Dim BlockWithoutAgent As Boolean = False
            Dim ContractPreffix As String = ""
            Dim PPPprofile As String = ""
            Dim PPPprofile2 As String = ""
            Dim LinkedLiqpay As Long = 0
            Dim LinkedYandex As Long = 0
            Dim LinkedPayeer As Long = 0
            Dim LinkedOnpay As Long = 0
            Dim LinkedVivaWallet As Long = 0
            Dim LinkedYaKassa As Long = 0
            Dim LinkedSberbank As Long = 0
            Dim LinkedProdamus As Long = 0
            Dim LinkedClickUZ As Long = 0
            Dim LinkediPayUA As Long = 0
            Dim LinkedTinkoff As Long = 0
            Dim LinkedQiwiBOX As String = ""
            Dim LinkedPayPlug As Long = 0
            Dim LinkedROBOKASSA As Long = 0
            Dim LinkedBusinessRU As Long = 0
            Dim LinkedInitPRO As Long = 0
            Dim LinkedPayMe As Long = 0
            Dim LinkedPayHUB As Long = 0
            Dim LinkedModulbank As Long = 0
            Dim OnlySMS As Boolean = False
            Dim NoWriteGetway As Boolean = False
            Dim ChangePortStatus As Boolean = False
            Dim InputTrafWithOutput As Boolean = False
            Dim GetUsersFirstMAC As Boolean = False
            Dim AbsoluteSpeed As Boolean = False
            Dim AbsoluteSpeedProz As Integer = 100
            Dim AbsoluteSpeedType As Integer = 0
            Dim TotalSpeed As Boolean = False
            Dim TotalSpeedProz As Integer = 70
            Dim PersonalWebAuth As Boolean = False
            Dim UseTelnet As Boolean = False
            Dim TelnetConnection As Long = 0
            Dim TelnetOnCommands As String = ""
            Dim TelnetOffCommands As String = ""
            Dim UseScript As Boolean = False
            Dim LinkedOnScriptGUID As Long = 0
            Dim LinkedOffScriptGUID As Long = 0
            Dim SQkind As String = "sfq"
            Dim UseInterfaceSpeedLimit As Boolean = False
            Dim WriteToACL As Boolean = False
            Dim Information As String = ""
            Dim TotalQueueType As String = "default-small"
            Dim LinkedArubaOnOFF As Boolean = False
            Dim UseClientID As Boolean = False
            Dim SyncToUserManager As Boolean = False
            Dim UserManagerCustomer As String = "admin"
            Dim UserManagerProfile As String = ""
            Dim UserManagerChangeUserState As Boolean = True
            Dim TopRx As Long = 0L
            Dim TopTx As Long = 0L
            Dim LimitsOnOFF As Boolean = False
            Dim UseTimeBilling As Boolean = False
            Dim UseGroupAccount As Boolean = False
            Dim Balance As Single = 0.0!
            Dim ParentSMSCard As Long = 0
            Dim ParentTelegramCard As Long = 0
            Dim NoDHCPandARPForPPP As Boolean = False
            Dim RADIUS_Attributes As New List(Of Settings.RADIUS_Attribute_Info)

            ' Attribute values are strings assigned straight to typed locals, so Visual Basic
            ' converts them implicitly. Boolean targets accept "True"/"False" in any case or a
            ' number (0 is False, anything else True), and numeric targets accept numeric text.
            ' Text that cannot convert throws, which ends the whole load in the outer Catch.
            If Not IsNothing(Groups_Node.Attributes.GetNamedItem("GroupName")) Then Name = Groups_Node.Attributes.GetNamedItem("GroupName").Value
            If Not IsNothing(Groups_Node.Attributes.GetNamedItem("GroupGUID")) Then GUID = Groups_Node.Attributes.GetNamedItem("GroupGUID").Value
            If Not IsNothing(Groups_Node.Attributes.GetNamedItem("ContractPreffix")) Then ContractPreffix = Groups_Node.Attributes.GetNamedItem("ContractPreffix").Value
            If Not IsNothing(Groups_Node.Attributes.GetNamedItem("DefInterface")) Then DefInterface = Groups_Node.Attributes.GetNamedItem("DefInterface").Value
            If Not IsNothing(Groups_Node.Attributes.GetNamedItem("DHCP_Server")) Then DHCP_Server = Groups_Node.Attributes.GetNamedItem("DHCP_Server").Value
            ' Unlike most attributes, the two pool links are checked with IsNumeric first, so a
            ' malformed value leaves the link at 0 instead of aborting the load.
            If Not IsNothing(Groups_Node.Attributes.GetNamedItem("LinkedPoolGUID")) Then
                If IsNumeric(Groups_Node.Attributes.GetNamedItem("LinkedPoolGUID").Value) Then LinkedPoolGUID = Groups_Node.Attributes.GetNamedItem("LinkedPoolGUID").Value
            End If
            If Not IsNothing(Groups_Node.Attributes.GetNamedItem("LinkedPoolGUID2")) Then
                If IsNumeric(Groups_Node.Attributes.GetNamedItem("LinkedPoolGUID2").Value) Then LinkedPoolGUID2 = Groups_Node.Attributes.GetNamedItem("LinkedPoolGUID2").Value
            End If
            If Not IsNothing(Groups_Node.Attributes.GetNamedItem("AutoAdd")) Then AutoAdd = Groups_Node.Attributes.GetNamedItem("AutoAdd").Value
            If Not IsNothing(Groups_Node.Attributes.GetNamedItem("AddOnlyOnCreate")) Then AddOnlyOnCreate = Groups_Node.Attributes.GetNamedItem("AddOnlyOnCreate").Value
            If Not IsNothing(Groups_Node.Attributes.GetNamedItem("LinkedTiks")) Then LinkedTiks = Groups_Node.Attributes.GetNamedItem("LinkedTiks").Value
            If Not IsNothing(Groups_Node.Attributes.GetNamedItem("WriteToACL")) Then WriteToACL = Groups_Node.Attributes.GetNamedItem("WriteToACL").Value
            If Not IsNothing(Groups_Node.Attributes.GetNamedItem("UseInterfaceSpeedLimit")) Then UseInterfaceSpeedLimit = Groups_Node.Attributes.GetNamedItem("UseInterfaceSpeedLimit").Value
            If Not IsNothing(Groups_Node.Attributes.GetNamedItem("UseClientID")) Then UseClientID = Groups_Node.Attributes.GetNamedItem("UseClientID").Value

            ' The collection indexer used from here on returns Nothing for a missing attribute,
            ' just as GetNamedItem does, so both lookup forms behave the same.
            If Not IsNothing(Groups_Node.Attributes("OutInterface")) Then OutInterface = Groups_Node.Attributes("OutInterface").Value

            Try
                ' This migration tests Ver, not the CFG_VER parameter. For older data, a true
                ' UseBallanceStaticInterface flag copies DefInterface into OutInterface, replacing
                ' whatever OutInterface held. Any conversion error inside is swallowed, leaving
                ' OutInterface as it was read above.
                If Ver < 122 Then
                    Dim UseCommonPAPch As Boolean = False
                    If Not IsNothing(Groups_Node.Attributes("UseBallanceStaticInterface")) Then UseCommonPAPch = Groups_Node.Attributes("UseBallanceStaticInterface").Value
                    If Not IsNothing(Groups_Node.Attributes("DefInterface")) Then DefInterface = Groups_Node.Attributes("DefInterface").Value
                    If UseCommonPAPch Then OutInterface = DefInterface
                End If
            Catch ex As Exception

            End Try

            If Not IsNothing(Groups_Node.Attributes.GetNamedItem("BlockWithoutAgent")) Then BlockWithoutAgent = Groups_Node.Attributes.GetNamedItem("BlockWithoutAgent").Value
            If Not IsNothing(Groups_Node.Attributes("AutoAddRanges")) Then AutoAddRanges = Groups_Node.Attributes("AutoAddRanges").Value
            ' UseSMS, UseEmail and UserManagerChangeUserState default to True, so only an explicit
            ' false value turns them off; UserManagerCustomer falls back to "admin" when absent.
            If Not IsNothing(Groups_Node.Attributes("UseSMS")) Then UseSMS = Groups_Node.Attributes("UseSMS").Value
            If Not IsNothing(Groups_Node.Attributes("UseEmail")) Then UseEmail = Groups_Node.Attributes("UseEmail").Value
            If Not IsNothing(Groups_Node.Attributes("PPPprofile")) Then PPPprofile = Groups_Node.Attributes("PPPprofile").Value
            If Not IsNothing(Groups_Node.Attributes("PPPprofile2")) Then PPPprofile2 = Groups_Node.Attributes("PPPprofile2").Value
            If Not IsNothing(Groups_Node.Attributes("NoWriteGetway")) Then NoWriteGetway = Groups_Node.Attributes("NoWriteGetway").Value
            If Not IsNothing(Groups_Node.Attributes("ChangePortStatus")) Then ChangePortStatus = Groups_Node.Attributes("ChangePortStatus").Value
            If Not IsNothing(Groups_Node.Attributes("InputTrafWithOutput")) Then InputTrafWithOutput = Groups_Node.Attributes("InputTrafWithOutput").Value
            If Not IsNothing(Groups_Node.Attributes("GetUsersFirstMAC")) Then GetUsersFirstMAC = Groups_Node.Attributes("GetUsersFirstMAC").Value
            If Not IsNothing(Groups_Node.Attributes("PersonalWebAuth")) Then PersonalWebAuth = Groups_Node.Attributes("PersonalWebAuth").Value
            If Not IsNothing(Groups_Node.Attributes("SyncToUserManager")) Then SyncToUserManager = Groups_Node.Attributes("SyncToUserManager").Value
            If Not IsNothing(Groups_Node.Attributes("UserManagerCustomer")) Then UserManagerCustomer = Groups_Node.Attributes("UserManagerCustomer").Value
            If Not IsNothing(Groups_Node.Attributes("UserManagerProfile")) Then UserManagerProfile = Groups_Node.Attributes("UserManagerProfile").Value
            If Not IsNothing(Groups_Node.Attributes("UserManagerChangeUserState")) Then UserManagerChangeUserState = Groups_Node.Attributes("UserManagerChangeUserState").Value
            If Not IsNothing(Groups_Node.Attributes("LinkedLiqpay")) Then LinkedLiqpay = Groups_Node.Attributes("LinkedLiqpay").Value
            If Not IsNothing(Groups_Node.Attributes("LinkedYandex")) Then LinkedYandex = Groups_Node.Attributes("LinkedYandex").Value
            If Not IsNothing(Groups_Node.Attributes("LinkedPayeer")) Then LinkedPayeer = Groups_Node.Attributes("LinkedPayeer").Value
            If Not IsNothing(Groups_Node.Attributes("LinkedOnpay")) Then LinkedOnpay = Groups_Node.Attributes("LinkedOnpay").Value
            If Not IsNothing(Groups_Node.Attributes("LinkedVivaWallet")) Then LinkedVivaWallet = Groups_Node.Attributes("LinkedVivaWallet").Value
            If Not IsNothing(Groups_Node.Attributes("LinkedYaKassa")) Then LinkedYaKassa = Groups_Node.Attributes("LinkedYaKassa").Value
            If Not IsNothing(Groups_Node.Attributes("LinkedSberbank")) Then LinkedSberbank = Groups_Node.Attributes("LinkedSberbank").Value
            If Not IsNothing(Groups_Node.Attributes("LinkedClickUZ")) Then LinkedClickUZ = Groups_Node.Attributes("LinkedClickUZ").Value
            If Not IsNothing(Groups_Node.Attributes("LinkediPayUA")) Then LinkediPayUA = Groups_Node.Attributes("LinkediPayUA").Value
            If Not IsNothing(Groups_Node.Attributes("LinkedTinkoff")) Then LinkedTinkoff = Groups_Node.Attributes("LinkedTinkoff").Value
            If Not IsNothing(Groups_Node.Attributes("LinkedQiwiBOX")) Then LinkedQiwiBOX = Groups_Node.Attributes("LinkedQiwiBOX").Value
            If Not IsNothing(Groups_Node.Attributes("LinkedPayPlug")) Then LinkedPayPlug = Groups_Node.Attributes("LinkedPayPlug").Value
            If Not IsNothing(Groups_Node.Attributes("LinkedROBOKASSA")) Then LinkedROBOKASSA = Groups_Node.Attributes("LinkedROBOKASSA").Value
            If Not IsNothing(Groups_Node.Attributes("LinkedProdamus")) Then LinkedProdamus = Groups_Node.Attributes("LinkedProdamus").Value
            If Not IsNothing(Groups_Node.Attributes("LinkedBusinessRU")) Then LinkedBusinessRU = Groups_Node.Attributes("LinkedBusinessRU").Value
            If Not IsNothing(Groups_Node.Attributes("LinkedInitPRO")) Then LinkedInitPRO = Groups_Node.Attributes("LinkedInitPRO").Value
            If Not IsNothing(Groups_Node.Attributes("LinkedPayMe")) Then LinkedPayMe = Groups_Node.Attributes("LinkedPayMe").Value
            If Not IsNothing(Groups_Node.Attributes("LinkedPayHUB")) Then LinkedPayHUB = Groups_Node.Attributes("LinkedPayHUB").Value
            If Not IsNothing(Groups_Node.Attributes("LinkedModulbank")) Then LinkedModulbank = Groups_Node.Attributes("LinkedModulbank").Value
            If Not IsNothing(Groups_Node.Attributes("OnlySMS")) Then OnlySMS = Groups_Node.Attributes("OnlySMS").Value
            ' Several attributes are stored under names that differ from the locals they feed:
            ' DefaultMaster fills PoolGUID, InfineteAdrList fills LinkedArubaOnOFF, UseLimits
            ' fills LimitsOnOFF and UseTimeLimits fills UseTimeBilling. Renaming a local does not
            ' change which XML name is read.
            If Not IsNothing(Groups_Node.Attributes("DefaultMaster")) Then PoolGUID = Groups_Node.Attributes("DefaultMaster").Value
            If Not IsNothing(Groups_Node.Attributes("InfineteAdrList")) Then LinkedArubaOnOFF = Groups_Node.Attributes("InfineteAdrList").Value
            If Not IsNothing(Groups_Node.Attributes("AbsoluteSpeed")) Then AbsoluteSpeed = Groups_Node.Attributes("AbsoluteSpeed").Value
            ' The separator swap lets a value saved with the other decimal separator parse.
            ' Because the target is an Integer, a fractional value that parses is rounded to the
            ' nearest integer, with halves going to even, so 70.5 becomes 70 and 71.5 becomes 72.
            ' TotalSpeedProz below is handled the same way.
            If Not IsNothing(Groups_Node.Attributes("AbsoluteSpeedProz")) Then AbsoluteSpeedProz = Groups_Node.Attributes("AbsoluteSpeedProz").Value.Replace(BadDecimalSeparator, GoodDecimalSeparator)
            If Not IsNothing(Groups_Node.Attributes("AbsoluteSpeedType")) Then AbsoluteSpeedType = Groups_Node.Attributes("AbsoluteSpeedType").Value
            If Not IsNothing(Groups_Node.Attributes("TotalSpeed")) Then TotalSpeed = Groups_Node.Attributes("TotalSpeed").Value
            If Not IsNothing(Groups_Node.Attributes("TotalSpeedProz")) Then TotalSpeedProz = Groups_Node.Attributes("TotalSpeedProz").Value.Replace(BadDecimalSeparator, GoodDecimalSeparator)
            If Not IsNothing(Groups_Node.Attributes("Information")) Then Information = Groups_Node.Attributes("Information").Value
            If Not IsNothing(Groups_Node.Attributes("UseTelnet")) Then UseTelnet = Groups_Node.Attributes("UseTelnet").Value
            If Not IsNothing(Groups_Node.Attributes("TelnetConnection")) Then TelnetConnection = Groups_Node.Attributes("TelnetConnection").Value
            If Not IsNothing(Groups_Node.Attributes("TelnetOnCommands")) Then TelnetOnCommands = Groups_Node.Attributes("TelnetOnCommands").Value
            If Not IsNothing(Groups_Node.Attributes("TelnetOffCommands")) Then TelnetOffCommands = Groups_Node.Attributes("TelnetOffCommands").Value
            If Not IsNothing(Groups_Node.Attributes("UseScript")) Then UseScript = Groups_Node.Attributes("UseScript").Value
            If Not IsNothing(Groups_Node.Attributes("LinkedOnScriptGUID")) Then LinkedOnScriptGUID = Groups_Node.Attributes("LinkedOnScriptGUID").Value
            If Not IsNothing(Groups_Node.Attributes("LinkedOffScriptGUID")) Then LinkedOffScriptGUID = Groups_Node.Attributes("LinkedOffScriptGUID").Value
            ' SQkind and TotalQueueType are taken as written here; they are migrated and checked
            ' against the allowed lists only after all attributes are read.
            If Not IsNothing(Groups_Node.Attributes("SQkind")) Then SQkind = Groups_Node.Attributes("SQkind").Value
            If Not IsNothing(Groups_Node.Attributes("TotalQueueType")) Then TotalQueueType = Groups_Node.Attributes("TotalQueueType").Value
            If Not IsNothing(Groups_Node.Attributes("TopRx")) Then TopRx = Groups_Node.Attributes("TopRx").Value
            If Not IsNothing(Groups_Node.Attributes("TopTx")) Then TopTx = Groups_Node.Attributes("TopTx").Value
            If Not IsNothing(Groups_Node.Attributes("UseLimits")) Then LimitsOnOFF = Groups_Node.Attributes("UseLimits").Value
            If Not IsNothing(Groups_Node.Attributes("UseTimeLimits")) Then UseTimeBilling = Groups_Node.Attributes("UseTimeLimits").Value
            If Not IsNothing(Groups_Node.Attributes("UseGroupAccount")) Then UseGroupAccount = Groups_Node.Attributes("UseGroupAccount").Value
            ' Balance is a Single, so, unlike the percentage fields, it keeps its fractional part
            ' after the separator swap.
            If Not IsNothing(Groups_Node.Attributes("Balance")) Then Balance = Groups_Node.Attributes("Balance").Value.Replace(BadDecimalSeparator, GoodDecimalSeparator)
            If Not IsNothing(Groups_Node.Attributes("ParentSMSCard")) Then ParentSMSCard = Groups_Node.Attributes("ParentSMSCard").Value
            If Not IsNothing(Groups_Node.Attributes("ParentTelegramCard")) Then ParentTelegramCard = Groups_Node.Attributes("ParentTelegramCard").Value
            If Not IsNothing(Groups_Node.Attributes("NoDHCPandARPForPPP")) Then NoDHCPandARPForPPP = Groups_Node.Attributes("NoDHCPandARPForPPP").Value

            ' Entries are separated by "**" and fields by "||". An entry is kept only when it has
            ' exactly three fields and a numeric first field, so "5||a||b**x||y" yields one
            ' attribute and silently drops the second. An empty value splits into one empty entry
            ' and yields an empty list.
            If Not IsNothing(Groups_Node.Attributes("RADIUS_Attributes")) Then
                Dim rAttribs As String() = Split(Groups_Node.Attributes("RADIUS_Attributes").Value, "**")
                For Each rAtr As String In rAttribs
                    Dim Params As String() = Split(rAtr, "||")
                    If Params.Length = 3 Then
                        If IsNumeric(Params(0)) Then
                            Dim NewItem As New Settings.RADIUS_Attribute_Info(Params(0), Params(1), Params(2))
                            If Not IsNothing(NewItem) Then RADIUS_Attributes.Add(NewItem)
                        End If
                    End If
                Next
            End If

            ' Both migrations here test Ver. Before 41, BlockWithoutAgent comes from the global
            ' MyParams value and overrides the attribute. Before 70, the stored GUID is replaced
            ' by a random 14-digit number, which always fits in a Long, and the old/new pair is
            ' appended to SLC.OldGroupGuids. The lookup below then uses the new GUID. Failures
            ' here are swallowed and keep the values read so far.
            Try
                If Ver < 41 Then BlockWithoutAgent = MyParams.BlockWithoutAgent
                If Ver < 70 Then
                    Dim OLDGUID As Long = GUID
                    GUID = GetRandomString(14, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
                    SLC.OldGroupGuids.Add({OLDGUID, GUID})
                End If
            Catch ex As Exception

            End Try

            ' Name is filled only when it is empty: a missing or empty GroupName gets a random
            ' 10-character name drawn from MyParams.EtalonChars.
            If Name.Length = 0 Then Name = GetRandomString(10, MyParams.EtalonChars)

            ' Renames two queue kinds for configurations older than 50. It runs before the
            ' validation below, so the renamed values are the ones checked there.
            If CFG_VER < 50 Then
                If SQkind = "mb-pfifo" Then SQkind = "sfq"
                If TotalQueueType = "MikroBILL_MQ-PFIFO" Then TotalQueueType = "MikroBILL_SFQ"
            End If

            ' Any queue kind not listed in MyParams falls back to a fixed entry: the first entry
            ' of GoodQueueTypes, but the second entry (index 1) of GoodTotalQueueTypes.
            If MyParams.GoodQueueTypes.IndexOf(SQkind) < 0 Then SQkind = MyParams.GoodQueueTypes(0)
            If MyParams.GoodTotalQueueTypes.IndexOf(TotalQueueType) < 0 Then TotalQueueType = MyParams.GoodTotalQueueTypes(1)

            ' FindGroupIndexFromGUID yields a GroupInfo object, not an index. When a group is
            ' found, only the four fields the constructor would take are set explicitly here.
            ' Every other field is overwritten further down, except the month limits, day limits
            ' and time-billing data, which keep their old values when their attributes are absent
            ' or too short.
            Dim CurGroup As Settings.GroupInfo = FindGroupIndexFromGUID(GUID)
            If IsNothing(CurGroup) Then
                CurGroup = New Settings.GroupInfo(Name, GUID, DefInterface, LinkedPoolGUID, LinkedPoolGUID2)
            Else
                CurGroup.Name = Name
                CurGroup.DefInterface = DefInterface
                CurGroup.LinkedPoolGUID = LinkedPoolGUID
                CurGroup.LinkedPoolGUID2 = LinkedPoolGUID2
            End If

            ' Assigning the local list replaces any attributes an existing group had, so a group
            ' saved without the attribute ends up with none.
            CurGroup.RADIUS_Attributes = RADIUS_Attributes
            CurGroup.ParentSMSCard = ParentSMSCard
            CurGroup.ParentTelegramCard = ParentTelegramCard
            CurGroup.UseGroupAccount = UseGroupAccount
            CurGroup.Balance = Balance
            ' The three flags are computed before the assignments that follow because they compare
            ' the group's current values with the parsed ones; moved after those assignments, they
            ' would always be False. For a newly constructed group they compare against whatever
            ' the constructor set.
            UpdParams(0) = CurGroup.NoDHCPandARPForPPP <> NoDHCPandARPForPPP
            UpdParams(1) = CurGroup.UserManagerProfile <> UserManagerProfile Or CurGroup.UserManagerCustomer <> UserManagerCustomer
            UpdParams(2) = CurGroup.UseClientID <> UseClientID
            CurGroup.NoDHCPandARPForPPP = NoDHCPandARPForPPP
            CurGroup.TopRx = TopRx
            CurGroup.TopTx = TopTx
            CurGroup.LimitsOnOFF = LimitsOnOFF
            CurGroup.UseTimeBilling = UseTimeBilling
            If Not IsNothing(Groups_Node.Attributes("MonthTrafLimits")) Then
                Dim MonthLimitsParams() As String = Split(Groups_Node.Attributes("MonthTrafLimits").Value, "||")
                If Not IsNothing(MonthLimitsParams) Then
                    ' Month limits are replaced only when the attribute has more than ten
                    ' "||"-separated fields; otherwise the group keeps its existing limits. The
                    ' fields are positional and are not in constructor order.
                    If MonthLimitsParams.Length > 10 Then
                        ' Field map: 0, 1 and 4 are decimal values and get the separator swap; 2,
                        ' 3, 5, 6 and 10 are passed as text; 7 is not read; 8 goes to
                        ' CurMonthStart and 9 to ResetTrafficOn1stDayInMonth. Eleven fields is the
                        ' minimum accepted, and any extra fields are ignored.
                        CurGroup.MonthTrafLimits = New User.MonthLimits(MonthLimitsParams(0).Replace(BadDecimalSeparator, GoodDecimalSeparator), Nothing, MonthLimitsParams(5), MonthLimitsParams(6), MonthLimitsParams(4).Replace(BadDecimalSeparator, GoodDecimalSeparator), MonthLimitsParams(2), MonthLimitsParams(3), MonthLimitsParams(1).Replace(BadDecimalSeparator, GoodDecimalSeparator), MonthLimitsParams(10), 0, 0)
                        CurGroup.MonthTrafLimits.CurMonthStart = MonthLimitsParams(8)
                        CurGroup.MonthTrafLimits.ResetTrafficOn1stDayInMonth = MonthLimitsParams(9)
                    End If
                End If
                MonthLimitsParams = Nothing
            End If
            If Not IsNothing(Groups_Node.Attributes("DayTrafLimits")) Then
                ' Day limits use the same positions as month limits for fields 0 to 6, take field
                ' 9 as the last constructor argument and leave fields 7 and 8 unread; no
                ' month-start or reset value is set for days.
                Dim DayLimitsParams() As String = Split(Groups_Node.Attributes("DayTrafLimits").Value, "||")
                If Not IsNothing(DayLimitsParams) Then
                    ' Day limits are replaced only when there are more than nine fields.
                    If DayLimitsParams.Length > 9 Then CurGroup.DayTrafLimits = New User.DayLimits(DayLimitsParams(0).Replace(BadDecimalSeparator, GoodDecimalSeparator), Nothing, DayLimitsParams(5), DayLimitsParams(6), DayLimitsParams(4).Replace(BadDecimalSeparator, GoodDecimalSeparator), DayLimitsParams(2), DayLimitsParams(3), DayLimitsParams(1).Replace(BadDecimalSeparator, GoodDecimalSeparator), DayLimitsParams(9), 0, 0)
                End If
                DayLimitsParams = Nothing
            End If
            ' The schedule is split on "/\" and stored only when the attribute exists. Otherwise
            ' an existing group keeps its earlier TimeBillingData, which is passed to TimeBill
            ' below again.
            Dim TimeBillingParams() As String = Nothing
            If Not IsNothing(Groups_Node.Attributes("TimeBillingData")) Then
                Dim TimeBillingData As String = Groups_Node.Attributes("TimeBillingData").Value
                TimeBillingParams = Split(TimeBillingData, "/\")
                If Not IsNothing(TimeBillingParams) Then CurGroup.TimeBilling.TimeBillingData = TimeBillingParams
            End If

            ' The 24 hourly speed arrays are rebuilt from the group-wide TopTx and TopRx assigned
            ' a few lines above, so this block must stay after those assignments. TimeBill then
            ' receives the schedule, these arrays already holding the group-wide value for every
            ' hour, the priority, comment and Useds arrays, and False, True as its last two
            ' arguments.
            ReDim CurGroup.TimeBilling.TopTx24h(23)
            ReDim CurGroup.TimeBilling.TopRx24h(23)
            For i As Integer = 0 To 23
                CurGroup.TimeBilling.TopTx24h(i) = CurGroup.TopTx
                CurGroup.TimeBilling.TopRx24h(i) = CurGroup.TopRx
            Next
            TimeBill(CurGroup.TimeBilling.TimeBillingData, CurGroup.TimeBilling.TopRx24h, CurGroup.TimeBilling.TopTx24h, CurGroup.TimeBilling.Priority24h, CurGroup.TimeBilling.Comment24h, CurGroup.TimeBilling.Useds, False, True)
            TimeBillingParams = Nothing

            CurGroup.DHCP_Server = DHCP_Server
            CurGroup.AutoAdd = AutoAdd
            CurGroup.ContractPreffix = ContractPreffix

            'Необходимо преобразовать строку в несколько адресов
            ' Читаем Диапазоны используемые для привязки на коммутаторах
            CurGroup.AutoAddRanges.Clear()
            ' The range list is always emptied first, so an absent or empty attribute leaves the
            ' group with no ranges. Entries are split on "**", and any entry of ten characters or
            ' fewer is skipped.
            If AutoAddRanges.Length > 0 Then
                Dim AllPar() As String = Split(AutoAddRanges, "**")
                For Each Par As String In AllPar
                    If Par.Length > 10 Then
                        ' Fields are split on "||". The first two go to IPRange, and an optional
                        ' numeric third field becomes the id, otherwise 0: "first||last||7" gives
                        ' id 7 and "first||last||x" gives id 0. An entry with no "||" has no
                        ' second field, so it throws and aborts the whole load.
                        Dim Par2 = Split(Par, "||")
                        Dim ParnId As Long = 0
                        If Par2.Length > 2 Then If IsNumeric(Par2(2)) Then ParnId = Par2(2)
                        Dim NewIPRand As New IPRange(Par2(0), Par2(1), ParnId)
                        If Not IsNothing(NewIPRand) Then
                            Dim AlreadyExists As Boolean = False
                            ' Only for configurations older than 49, a range is dropped when one
                            ' with the same GUID was already added earlier in this pass. Newer
                            ' data adds every entry, duplicates included.
                            If CFG_VER < 49 Then
                                For i As Integer = CurGroup.AutoAddRanges.Count - 1 To 0 Step -1
                                    If CurGroup.AutoAddRanges(i).GUID = ParnId Then
                                        AlreadyExists = True
                                        Exit For
                                    End If
                                Next
                            End If
                            If Not AlreadyExists Then CurGroup.AutoAddRanges.Add(NewIPRand)
                        End If
                    End If
                Next
            End If

            ' The parsed OutInterface lands in OutInterface2, including any value copied from
            ' DefInterface by the Ver < 122 migration.
            CurGroup.OutInterface2 = OutInterface

            CurGroup.AddOnlyOnCreate = AddOnlyOnCreate
            ' LinkedTiks is rebuilt from the "||"-separated attribute. Numeric ids are added once
            ' each. Any other entry is looked up as the first element of a pair in
            ' SLC.OldTiksGUIDs and replaced by the pair's second element; the first match wins, no
            ' duplicate check is made, and an entry with no match is dropped. An empty attribute
            ' splits into one empty string and leaves the list empty.
            Dim TrafListParams() As String = Split(LinkedTiks, "||")
            CurGroup.LinkedTiks.Clear()
            For Each tra As String In TrafListParams
                If tra.Length > 0 Then
                    If IsNumeric(tra) Then
                        If CurGroup.LinkedTiks.IndexOf(tra) < 0 Then CurGroup.LinkedTiks.Add(tra)
                    Else
                        For i As Integer = 0 To SLC.OldTiksGUIDs.Count - 1
                            If SLC.OldTiksGUIDs(i)(0) = tra Then
                                CurGroup.LinkedTiks.Add(SLC.OldTiksGUIDs(i)(1))
                                Exit For
                            End If
                        Next
                    End If
                End If
            Next

            CurGroup.PPPprofile = PPPprofile
            CurGroup.PPPprofile2 = PPPprofile2
            CurGroup.NoWriteGetway = NoWriteGetway
            CurGroup.ChangePortStatus = ChangePortStatus
            CurGroup.InputTrafWithOutput = InputTrafWithOutput
            CurGroup.BlockWithoutAgent = BlockWithoutAgent
            CurGroup.GetUsersFirstMAC = GetUsersFirstMAC

            CurGroup.LinkedLiqpay = LinkedLiqpay
            CurGroup.LinkedYandex = LinkedYandex
            CurGroup.LinkedPayeer = LinkedPayeer
            CurGroup.LinkedOnpay = LinkedOnpay
            CurGroup.LinkedVivaWallet = LinkedVivaWallet
            CurGroup.LinkedYaKassa = LinkedYaKassa
            CurGroup.LinkedSberbank = LinkedSberbank
            CurGroup.LinkedTinkoff = LinkedTinkoff
            CurGroup.LinkedClickUZ = LinkedClickUZ
            CurGroup.LinkediPayUA = LinkediPayUA
            CurGroup.LinkedQiwiBOX = LinkedQiwiBOX
            CurGroup.LinkedPayPlug = LinkedPayPlug
            CurGroup.LinkedROBOKASSA = LinkedROBOKASSA
            CurGroup.LinkedProdamus = LinkedProdamus
            CurGroup.LinkedBusinessRU = LinkedBusinessRU
            CurGroup.LinkedInitPRO = LinkedInitPRO
            CurGroup.LinkedPayMe = LinkedPayMe
            CurGroup.LinkedPayHUB = LinkedPayHUB
            CurGroup.LinkedModulbank = LinkedModulbank
            CurGroup.OnlySMS = OnlySMS
            CurGroup.WriteToACL = WriteToACL
            CurGroup.Information = Information

            CurGroup.UseTelnet = UseTelnet
            CurGroup.TelnetConnection = TelnetConnection
            CurGroup.TelnetOnCommands = TelnetOnCommands
            CurGroup.TelnetOffCommands = TelnetOffCommands

            CurGroup.UseScript = UseScript
            CurGroup.LinkedOnScriptGUID = LinkedOnScriptGUID
            CurGroup.LinkedOffScriptGUID = LinkedOffScriptGUID

            CurGroup.AbsoluteSpeed = AbsoluteSpeed
            CurGroup.AbsoluteSpeedProz = AbsoluteSpeedProz
            CurGroup.AbsoluteSpeedType = AbsoluteSpeedType

            CurGroup.TotalSpeed = TotalSpeed
            CurGroup.TotalSpeedProz = TotalSpeedProz

            CurGroup.PersonalWebAuth = PersonalWebAuth

            CurGroup.SQkind = SQkind
            CurGroup.UseInterfaceSpeedLimit = UseInterfaceSpeedLimit
            CurGroup.InfineteAdrList = LinkedArubaOnOFF
            CurGroup.TotalQueueType = TotalQueueType

            CurGroup.UseClientID = UseClientID

            CurGroup.SyncToUserManager = SyncToUserManager
            CurGroup.UserManagerCustomer = UserManagerCustomer
            CurGroup.UserManagerProfile = UserManagerProfile
            CurGroup.UserManagerChangeUserState = UserManagerChangeUserState

            CurGroup.DefaultMaster = PoolGUID

            ' Even after the validation above, an empty SQkind is forced to "sfq" here.
            If CurGroup.SQkind.Length = 0 Then CurGroup.SQkind = "sfq"

            ' On import, a name that already belongs to a loaded group gets "_Import_" and the
            ' current local time, to the second, appended.
            If IsImport Then
                Dim GroupWithSameName As Settings.GroupInfo = FindGroupIndex(CurGroup.Name)
                If Not IsNothing(GroupWithSameName) Then CurGroup.Name &= "_Import_" & Now.ToString("dd.MM.yyyy HH:mm:ss")
            End If

            ' Configurations older than 84, which includes all those older than 43, are marked
            ' NeedToSync. Speed limits are flagged for update on every load regardless of version.
            If CFG_VER < 43 Then CurGroup.NeedToSync = True
            RefDBoj()
            CurGroup.NeedToUpdateSpeedLimits = True
            If CFG_VER < 84 Then CurGroup.NeedToSync = True
            Return CurGroup

        Catch ex As Exception
            ' Any exception, such as text that cannot convert to a typed local, is logged and
            ' Nothing is returned. An existing group may already hold some of the new values, and
            ' UpdParams keeps whatever flags were set before the failure.
            ErrorToLog(ex, "", False, False, False)
            Return Nothing
        End Try
    End Function
End Class
End Namespace
