Imports Xunit

''' <summary>
''' The group list: the server's GROUPS_LIST (003's ServiceBG.GetGroups with
''' SaveLoadCore3.GetGroupString2) taken in by the console's handler
''' (ServiceConnector_Core.Service_GROUPS_LIST with SaveLoadCore2.GetGroupFromString2).
''' </summary>
Public Class GroupRecordTests

    <Fact>
    Public Sub ConsoleTakesTheServersGroups()
        Global.Core.CreateParams(False)
        Global.Core.SLC = New Global.ZentaLia.SaveLoadCore
        Global.Core.SLC3 = New Global.ZentaLia.SaveLoadCore3
        MellaRio.Core.CreateParams()
        Global.Core.MyParams.CashiersList.Add(New Global.ZentaLia.Settings.CashierInfo("kassa", "pass1", "", New List(Of String), "", 74956, "", "", New List(Of ULong), New List(Of ULong), 0, 0, Nothing))
        Dim G As New Global.ZentaLia.Settings.GroupInfo("Office", 12345678901234, "ether3", 0, 0)
        G.DHCP_Server = ""
        G.Balance = 12.5
        G.TopRx = 2048
        G.LinkedTiks = New List(Of Long) From {55555, 66666}
        G.AutoAddRanges = New List(Of Global.ZentaLia.IPRange) From {New Global.ZentaLia.IPRange("10.0.0.1", "10.0.0.50", 777)}
        G.RADIUS_Attributes = New List(Of Global.ZentaLia.Settings.RADIUS_Attribute_Info) From {New Global.ZentaLia.Settings.RADIUS_Attribute_Info(4321, "Framed-Pool", "office")}
        G.MonthTrafLimits = New Global.ZentaLia.User.MonthLimits(100, Nothing, 1, 2, 3, 4, 5, 6, True, 0, 0)
        G.DayTrafLimits = New Global.ZentaLia.User.DayLimits(10, Nothing, 1, 2, 3, 4, 5, 6, False, 0, 0)
        G.TimeBilling = New Global.ZentaLia.User.TimeBillingInfo({}, {}, {}, {}, {}, {})
        G.DefaultMaster = 9876
        Global.Core.MyParams.Groups.Add(G)

        Dim T As New Global.ZentaLia.Settings.ConnectedTerminalInfo(Nothing, 74956) With {.HandShake = True, .GoodLogin = True, .ParentCashierGUID = 74956}
        Call New Global.ZentaLia.ServiceBG().GetGroups(T, {"GET_GROUPS"})
        Dim Sent As String = T.CMD_Stack.Select(Function(X) X.CMD).First(Function(X) X.StartsWith("GROUPS_LIST" & ChrW(1)))

        Dim SBG As New MellaRio.ServiceConnector("127.0.0.1", 1, "kassa", "pass1", GetType(MellaRio.ServiceConnector_Core))
        MellaRio.ServiceConnector_Core.Service_GROUPS_LIST(SBG, Sent.Split(ChrW(1)))

        Dim C As MellaRio.ZentaLia.Settings.GroupInfo = MellaRio.Core.MyParams.Groups.Single(Function(X) X.GUID = 12345678901234)
        Assert.Equal("Office", C.Name)
        Assert.Equal("ether3", C.DefInterface)
        Assert.Equal(12.5F, C.Balance)
        Assert.Equal(2048L, C.TopRx)
        Assert.Equal({55555L, 66666L}, C.LinkedTiks.ToArray)
        Assert.Equal("10.0.0.50", C.AutoAddRanges.Single.StopIP)
        Assert.Equal("office", C.RADIUS_Attributes.Single.Value)
        Assert.Equal(100D, C.MonthTrafLimits.MaxMonthTraffic)
        Assert.True(C.MonthTrafLimits.BlockOnZero)
        Assert.Equal(10D, C.DayTrafLimits.MaxDayTraffic)
        Assert.Equal(9876L, C.DefaultMaster)
    End Sub
End Class
