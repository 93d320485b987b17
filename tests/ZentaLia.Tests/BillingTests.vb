Imports Xunit
Imports ZentaLia

''' <summary>
''' Client billing: the hour schedule of time billing, the period of friendly access, the reset
''' of a client's traffic counters.
''' </summary>
<Collection("Core state")>
Public Class BillingTests

    ''' <summary>
    ''' Each test starts from the settings and lists the core starts from.
    ''' </summary>
    Public Sub New()
        Core.CreateParams(False)
    End Sub

    <Fact>
    Public Sub TimeBillFillsTheHoursOfItsRowsAndKeepsTheOthers()
        Dim Rx(23) As Single, Tx(23) As Single
        For h = 0 To 23
            Rx(h) = 100 : Tx(h) = 50
        Next
        Dim Prio() As Single = {}, Comment() As String = {}, Useds() As Boolean = {}
        Dim Rows() As String = {"08:00  --  12:00||500||300||3||day||101", "22:00  --  24:00||700||600||2||night||102"}

        Core.TimeBill(Rows, Rx, Tx, Prio, Comment, Useds)

        Assert.Equal(100.0F, Rx(7))
        Assert.Equal(500.0F, Rx(8))
        Assert.Equal(300.0F, Tx(11))
        Assert.Equal(100.0F, Rx(12))
        Assert.Equal(700.0F, Rx(23))
        Assert.Equal(3.0F, Prio(9))
        Assert.Equal(8.0F, Prio(12))
        Assert.Equal("night", Comment(22))
        Assert.True(Useds(8))
        Assert.False(Useds(12))
        Assert.Equal(24, Useds.Length)
    End Sub

    <Fact>
    Public Sub FriendlyAccessRunsOnlyForItsPeriodInMinutes()
        Dim U As New User
        U.Billing.LastFriendlyAccess = 12345678901234
        U.Billing.FriendlyAccessPrevPeriod = 10
        U.Billing.FriendlyAccessLastStarted = Now.AddMinutes(-5)
        Assert.True(Core.IsFriendlyAccess(U))
        U.Billing.FriendlyAccessLastStarted = Now.AddMinutes(-15)
        Assert.False(Core.IsFriendlyAccess(U))
        U.Billing.FriendlyAccessLastStarted = Now.AddMinutes(-5)
        U.Billing.FriendlyAccessPrevPeriod = 0
        Assert.False(Core.IsFriendlyAccess(U))
    End Sub

    <Fact>
    Public Sub DayResetZeroesTheDayCountersAndKeepsTheMonth()
        Dim U As New User
        Dim IP As New Settings.IP_MAC_Info("10.0.0.5", "", Core.ConvertIPtoINT("10.0.0.5"), "", 0, U)
        U.Autorize.IP_MAC.Add(IP)
        IP.CurDayTraffic = 500 : IP.CurDayTrafficOut = 400
        IP.CurMonthTraffic = 7000 : IP.CurMonthTrafficOut = 6000

        Core.ResetUserTraffic(U, Core.ResetTrafficInfo.DayTraffic, Core.InitiatorType.NoLog, 0, True)

        Assert.Equal(0.0, IP.CurDayTraffic)
        Assert.Equal(0.0, IP.CurDayTrafficOut)
        Assert.Equal(7000.0, IP.CurMonthTraffic)
        Assert.Equal(6000.0, IP.CurMonthTrafficOut)
    End Sub

    ''' <summary>
    ''' Two NetFlow v5 flows of a router's collector (1.5 MB from the client to 8.8.8.8, 0.7 MB
    ''' from 1.1.1.1 to the client) cost nothing on a tariff without traffic cost; on 2 per MB in
    ''' and 1 out, with 1.1.1.1 in a LAN list whose traffic cost is on at 50 %, they cost 1.5 +
    ''' 0.7 × 2 × 0.5.
    ''' </summary>
    <Fact>
    Public Sub NetFlowTrafficIsChargedAtTheTariffsCostForTheFarAddress()
        Dim T As New Settings.TarifInfo With {.Name = "home", .GUID = 7524100011}
        Core.MyParams.Tarifs.Add(T)
        Core.MyParams.LansList.Add(New Settings.LanListInfo("peering", "1.1.1.1", True, 50, 100, 100, 100, 0, New List(Of Long), 0, 0, 0, 0, 0, 0))
        Dim U As New User
        U.Billing.Tarif = T
        U.Billing.Money = 100
        U.Autorize.IP_MAC.Clear()
        U.Autorize.IP_MAC.Add(New Settings.IP_MAC_Info("10.24.0.5", "", Core.ConvertIPtoINT("10.24.0.5"), "", 0, U))
        Core.UsersArray.Add(U)
        Dim C As New Settings.Connection(0) With {.GetTrafficAndSpeedFrom = 2}
        C.LinkedTarifs.Add(T.GUID)
        Dim M As New FlowMonitor With {.Parent = New MikroTikObjects(C)}
        M.FillIPRange()
        Dim Packet(24 + 2 * 48 - 1) As Byte
        Packet(1) = 5
        Dim Flow = Sub(At As Integer, Ends As Byte(), Size As UInteger)
                       Array.Copy(Ends, 0, Packet, At, 8)
                       Array.Copy(BitConverter.GetBytes(Size).Reverse.ToArray, 0, Packet, At + 20, 4)
                       Packet(At + 38) = 6
                   End Sub
        Flow(24, {10, 24, 0, 5, 8, 8, 8, 8}, 1572864)
        Flow(72, {1, 1, 1, 1, 10, 24, 0, 5}, 734003)
        Try
            M.ProcessPacket(Packet.Clone)
            Assert.Equal(100.0F, U.Billing.Money)
            T.TrafficCost = 2 : T.TrafficCostOut = 1
            M.ProcessPacket(Packet.Clone)
            Assert.Equal(100 - 1.5 - 0.7, U.Billing.Money, 3)
        Finally
            Core.UsersArray.Remove(U)
        End Try
    End Sub

    ''' <summary>
    ''' A flow of 1.5 MB between two clients of the same router, on 2 per MB in and 1 out, costs
    ''' each of them his end: 1.5 for the sender, 3 for the receiver.
    ''' </summary>
    <Fact>
    Public Sub NetFlowBetweenTwoClientsOfARouterChargesBoth()
        Dim T As New Settings.TarifInfo With {.Name = "home", .GUID = 7524100012, .TrafficCost = 2, .TrafficCostOut = 1}
        Core.MyParams.Tarifs.Add(T)
        Dim Client = Function(IP As String) As User
                         Dim U As New User
                         U.Billing.Tarif = T
                         U.Billing.Money = 100
                         U.Autorize.IP_MAC.Clear()
                         U.Autorize.IP_MAC.Add(New Settings.IP_MAC_Info(IP, "", Core.ConvertIPtoINT(IP), "", 0, U))
                         Core.UsersArray.Add(U)
                         Return U
                     End Function
        Dim A As User = Client("10.24.0.5"), B As User = Client("10.24.0.6")
        Dim C As New Settings.Connection(0) With {.GetTrafficAndSpeedFrom = 2}
        C.LinkedTarifs.Add(T.GUID)
        Dim M As New FlowMonitor With {.Parent = New MikroTikObjects(C)}
        M.FillIPRange()
        Dim Packet(24 + 48 - 1) As Byte
        Packet(1) = 5
        Array.Copy(New Byte() {10, 24, 0, 5, 10, 24, 0, 6}, 0, Packet, 24, 8)
        Array.Copy(BitConverter.GetBytes(CUInt(1572864)).Reverse.ToArray, 0, Packet, 24 + 20, 4)
        Packet(24 + 38) = 6
        Try
            M.ProcessPacket(Packet)
            Assert.Equal(100 - 1.5, A.Billing.Money, 3)
            Assert.Equal(100 - 3.0, B.Billing.Money, 3)
        Finally
            Core.UsersArray.Remove(A)
            Core.UsersArray.Remove(B)
        End Try
    End Sub

End Class
