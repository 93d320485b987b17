Imports System.Text

Partial Module Core

#Region "Router actions"
    ''' <summary>
    ''' One change queued for a router (MikroTikObjects.DelayedActions2). ProcessDelayedActions
    ''' builds the API sentence from Action (which record) and Action2 (add, change, remove,
    ''' disable) for the address IP; with NoAction it sends the ready sentence in CMD.
    ''' </summary>
    Friend Class DelayedAction2
        Friend Enum ActionType
            Add
            Change
            Remove
            Disable
        End Enum

        Friend Enum DelayedActionID
            NoAction
            ARPrecordID
            DHCPrecordID
            PPPsecretID
            PPPactiveID
            SpdLimID
            HotSpotID
            HotSpotCookieID
            UserManager
            AccessWirelessListID
            GetUserMAC
            InterfaceIP
            TurboAdrListID
            GroupAdrListID
            ServiceAdrList
            AllUsrAdrListID
            WhiteUsrAdrListID
            OnUsrAdrListID
            OffUsrAdrListID
            TariffOnAdrListID
            TariffOffAdrListID
            CreditAdrListID
            DelayedPayAdrListID
            BalanceAdrListID
        End Enum

        Private Shared LastGUID As Long = 0

        ''' <summary>
        ''' Number of this action in the order actions were made; the logs name an action by it.
        ''' </summary>
        Friend GUID As Long
        ''' <summary>
        ''' A ready API sentence (words made by ReturnWithLen, ended by a NUL), sent as it is.
        ''' </summary>
        Friend CMD As StringBuilder
        Friend IP As Settings.IP_MAC_Info
        Friend Action As DelayedActionID
        ''' <summary>
        ''' The client service of a ServiceAdrList action.
        ''' </summary>
        Friend SVC As Settings.CustomServiceInfo
        Friend Action2 As ActionType
        ''' <summary>
        ''' A priority action goes ahead of the queued ones.
        ''' </summary>
        Friend Priority As Boolean
        Friend Tag As String = ""

        Friend Sub New(CMD_ As StringBuilder, IP_ As Settings.IP_MAC_Info, Action_ As DelayedActionID, Optional SVC_ As Settings.CustomServiceInfo = Nothing, Optional Action2_ As ActionType = ActionType.Change, Optional Priority_ As Boolean = False, Optional Tag_ As String = "")
            GUID = Threading.Interlocked.Increment(LastGUID)
            CMD = CMD_
            IP = IP_
            Action = Action_
            SVC = SVC_
            Action2 = Action2_
            Priority = Priority_
            Tag = If(Tag_, "")
        End Sub
    End Class

    ''' <summary>
    ''' The ID a router gave a record (a DHCP lease, an ARP entry...), the router's GUID and the
    ''' record's position in its list (-1 when not known).
    ''' </summary>
    Friend Class IDsAndTiks
        Friend ID As String
        Friend TikName As Long
        Friend Index As Integer

        Friend Sub New(ID_ As String, TikName_ As Long, Optional Index_ As Integer = -1)
            ID = ID_
            TikName = TikName_
            Index = Index_
        End Sub
    End Class

    ''' <summary>
    ''' The ID a router gave an address-list entry, and the router's GUID.
    ''' </summary>
    Friend Class IDsAndTiks4
        Friend ID As String
        Friend TikName As Long

        Friend Sub New(ID_ As String, TikName_ As Long)
            ID = ID_
            TikName = TikName_
        End Sub
    End Class

    ''' <summary>
    ''' State of the router's connection attempts: the addresses to try, the one being tried, the
    ''' port and the address that answered last.
    ''' </summary>
    Friend Class MT_Connect_Info
        Friend LastPort As Integer
        Friend HostsToConnect As List(Of String)
        Friend LastAsyncIPindex As Integer
        Friend MT_Obj As MikroTikObjects
        Friend LastGoodIP As String = ""

        Friend Sub New(LastPort_ As Integer, HostsToConnect_ As List(Of String), LastAsyncIPindex_ As Integer, MT_Obj_ As MikroTikObjects)
            LastPort = LastPort_
            HostsToConnect = HostsToConnect_
            LastAsyncIPindex = LastAsyncIPindex_
            MT_Obj = MT_Obj_
        End Sub
    End Class
#End Region

#Region "Settings strings"
    ''' <summary>
    ''' A tariff or group as SaveLoadCore writes it: the general fields, the time billing, the day
    ''' and month traffic limits (each "||"-separated) and the linked LAN lists.
    ''' </summary>
    Friend Class GroupReturnInfo
        Friend General As String = ""
        Friend TimeBillingData As String = ""
        Friend DayTrafLimits As String = ""
        Friend MonthTrafLimits As String = ""
        Friend LinkedLanLists As List(Of LinkedListInfo)
    End Class
#End Region

#Region "Plugins and messages"
    ''' <summary>
    ''' A plugin found in a folder of the Plugins folder, read from its Plugin.cfg.
    ''' </summary>
    Friend Class Plugin
        Friend Enum PluginTypes
            Unknown
            PayPlugin
            WebPlugin
            KassaPlugin
        End Enum
        Friend Name As String
        Friend ID As Long
        Friend PluginIcon As Image
        Friend Comment As String
        Friend PHP_Command As String
        Friend PluginType As PluginTypes
        Friend Enabled As Boolean
        Friend Folder As String = ""

        Friend Sub New(Name_ As String, ID_ As Long, PluginIcon_ As Image, Comment_ As String, PHP_Command_ As String, PluginType_ As PluginTypes, Enabled_ As Boolean)
            Name = Name_
            ID = ID_
            PluginIcon = PluginIcon_
            Comment = Comment_
            PHP_Command = PHP_Command_
            PluginType = PluginType_
            Enabled = Enabled_
        End Sub
    End Class

    ''' <summary>
    ''' A message for the cashiers from the update server. BG_Class.CheckDirectMessages loads its
    ''' texts; SendDirectMessages shows it once to each cashier (ShownFor).
    ''' </summary>
    Friend Class DirectMesageInfo
        Friend ID As Long
        Friend UNIQ_to_read As String = ""
        Friend Loaded As Boolean
        Friend Title As String = ""
        Friend Message As String = ""
        Friend OK_URL As String = ""
        Friend Cancel_URL As String = ""
        Friend AddPersonalID As Boolean
        Friend OnlyForAdmins As Boolean
        Friend OK_Text As String = ""
        Friend Cancel_Text As String = ""
        Friend ShownFor As New List(Of Long)
    End Class
#End Region

#Region "Billing states"
    ''' <summary>
    ''' Why a client is blocked. The value goes to the consoles and the API in the user state, so
    ''' the numbers are the protocol's (004 BlockReasonType): NoBlock is -1.
    ''' </summary>
    Friend Enum BlockReasonInfo
        NoBlock = -1
        Balance = 0
        NoMoneyToFee = 1
        Dates = 2
        Disabled = 3
        BlockTariff = 4
        Reserved = 5
        Archived = 6
        NoMoneyToFeeAndBalance = 7
        Agent = 8
        NoOferta = 9
        AfterBlockMonthPaymentNeeded = 10
        DayTraffic = 11
        MonthTraffic = 12
        NoTariff = 13
        PassportExpired = 14
    End Enum

    ''' <summary>
    ''' Why a delayed fee (promised payment) may not start. Stored in the users table and sent to
    ''' the console, so the order is the console's (006 BillingCore.DelayedFeeBlockReasonInfo).
    ''' </summary>
    Friend Enum DelayedFeeBlockReasonInfo
        Allowed
        NotSetInTariff
        LowSumm
        LimitedByMonthCost
        MinBalance
        NoPayAftetrDelayedPay
        OneStartPerMonth
        ForbiddenToUser
        UserInReserv
        UserStopped
        NowInDelayedFee
        NowInFriendlyAccess
    End Enum
#End Region

End Module
