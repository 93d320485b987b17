Imports Xunit
Imports ZentaLia

''' <summary>
''' Commands of the remote console that the server had no handler for, run through the server's
''' dispatcher as a logged-on console sends them.
''' </summary>
<Collection("Core state")>
Public Class ConsoleVerbsTests

    Private Const CH1 As Char = ChrW(1)

    Public Sub New()
        Core.CreateParams(False)
        Core.SLC = New SaveLoadCore
        Core.SLC2 = New SaveLoadCore2
        Core.SLC3 = New SaveLoadCore3
        Core.NW = New NewWeb
        ' The version of the loaded config: a group read at 0 would be given a new GUID as an old file's.
        Core.Ver = 999
    End Sub

    ''' <summary>
    ''' An administrator's console with no socket: what is sent to it stays in its CMD_Stack.
    ''' </summary>
    Private Shared Function Console() As Settings.ConnectedTerminalInfo
        Core.MyParams.CashiersList.Add(New Settings.CashierInfo("admin15", "pass", String.Join("||", Enumerable.Repeat("True", 120)), New List(Of String), "", 74915, "", "", New List(Of ULong), New List(Of ULong), 0, 0, Nothing))
        Return New Settings.ConnectedTerminalInfo(Nothing, 74915) With {.HandShake = True, .GoodLogin = True, .ParentCashierGUID = 74915, .ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.MikroREMOTE}
    End Function

    Private Shared Function Answer(T As Settings.ConnectedTerminalInfo, Tag As String) As String
        SyncLock T.CMD_Stack
            Return T.CMD_Stack.Select(Function(C) C.CMD).First(Function(C) C.StartsWith("WAITER" & CH1 & Tag & CH1)).Split(CH1)(2)
        End SyncLock
    End Function

    ''' <summary>
    ''' The group window's EDIT_GROUP reaches the add handler as an edit: the group of that GUID
    ''' takes the new name and no second group is added.
    ''' </summary>
    <Fact>
    Public Sub EditedGroupReplacesTheGroupOfItsGUID()
        Dim T = Console()
        Dim G As New Settings.GroupInfo("North", 12345678901234, "", 0, 0)
        Core.MyParams.Groups.Add(G)
        Dim Edited As New Settings.GroupInfo("South", 12345678901234, "", 0, 0)
        Call New ServiceBG().ProcessCommand2({"EDIT_GROUP", Core.SLC3.GetGroupXMLstring(Edited), "1"}, T)
        Assert.Equal("South", Core.MyParams.Groups.Single(Function(X) X.GUID = 12345678901234).Name)
    End Sub

    ''' <summary>
    ''' A group edit that changes the DHCP client ID setting: the DHCP record a client of the group
    ''' has on a router is queued for a change there.
    ''' </summary>
    <Fact>
    Public Sub GroupEditOfTheDhcpClientIdChangesTheClientsDhcpRecord()
        Dim PrevConn As New List(Of Settings.Connection)(Core.MyParams.ConnectParams)
        Dim PrevObjs As New List(Of MikroTikObjects)(Core.MyParams.MTikObjects)
        Try
            Core.MyParams.ConnectParams.Clear()
            Core.MyParams.MTikObjects.Clear()
            Core.MyParams.ConnectParams.Add(RouterTests.Router(7491500001L))
            Core.ReFillMikroTiks(0, Core.TikActionInfo.Edit)
            Dim Tik = Core.MyParams.MTikObjects(0)
            Dim G As New Settings.GroupInfo("North", 12345678901235, "", 0, 0)
            Core.MyParams.Groups.Add(G)
            Dim U As New User(False)
            U.Billing.Group = G
            Dim IP As New Settings.IP_MAC_Info("10.24.0.9", "00:11:22:33:44:55", Core.ConvertIPtoINT("10.24.0.9"), "", 0, U)
            U.Autorize.IP_MAC.Add(IP)
            IP.SetDHCPrecordID("*1", 7491500001L)
            Core.UsersArray.Add(U)
            Dim Edited As New Settings.GroupInfo("North", 12345678901235, "", 0, 0) With {.UseClientID = True}
            Call New ServiceBG().ProcessCommand2({"EDIT_GROUP", Core.SLC3.GetGroupXMLstring(Edited), "1"}, Console())
            SyncLock Tik.DelayedActions2
                Assert.Contains(Tik.DelayedActions2, Function(A) A.IP Is IP AndAlso A.Action = Core.DelayedAction2.DelayedActionID.DHCPrecordID)
            End SyncLock
        Finally
            Core.MyParams.ConnectParams.Clear()
            Core.MyParams.ConnectParams.AddRange(PrevConn)
            Core.MyParams.MTikObjects.Clear()
            Core.MyParams.MTikObjects.AddRange(PrevObjs)
        End Try
    End Sub

    ''' <summary>
    ''' An activation asked of the server is refused and leaves the licence as it was; an update
    ''' check answers "no newer version" without asking the update server.
    ''' </summary>
    <Fact>
    Public Sub ActivationIsRefusedAndTheLicenceStays()
        Dim T = Console()
        Core.MyParams.Activation.NoProblem = False
        Dim SBG As New ServiceBG
        SBG.ProcessCommand2({"ACTIVATE_ME", "501", "0", "login", "pass"}, T)
        SBG.ProcessCommand2({"CHECK_UPDATES", "502"}, T)
        Assert.Equal("1", Answer(T, "501"))
        Assert.False(Core.MyParams.Activation.NoProblem)
        Assert.Equal("3", Answer(T, "502"))
    End Sub
End Class
