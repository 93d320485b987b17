Imports System.Windows.Forms
Imports Xunit
Imports ZentaLia

''' <summary>
''' The flows of a new install: NetFlow packets of a router's client written by the server's flow
''' writer, then shown and filtered in the activity window.
''' </summary>
<Collection("Core state")>
Public Class NetFlowActivityTests

    ''' <summary>
    ''' Needs the local MariaDB (README). A new install (its settings as the first start leaves
    ''' them), a router sending NetFlow and its client Flowov 10.0.0.21; a v5 packet of two flows
    ''' (1.5 MB to 8.8.8.8, 0.7 MB from 1.1.1.1) sent to the router's flow port is written by the
    ''' flow writer into today's table; the activity window lists both with their addresses and
    ''' sizes (the empty end box 100 wide), and the IP filter's box (100 wide) with 8.8.8.8 typed, then Enter, keeps that flow alone.
    ''' </summary>
    <Fact>
    Public Sub NewInstallWritesTheFlowsTheActivityWindowShowsAndFilters()
        Dim Saved As String = StartTests.PutConfigAside()
        Dim Writer As Threading.Thread = Nothing
        Try
            Dim Port = NewInstallWithFlowClient("Flows", "Flowov", "10.0.0.21")
            Writer = New Threading.Thread(AddressOf Core.BG_Worker.FlowWriterObj.Go) With {.IsBackground = True}
            Writer.Start()

            SendFlows("10.0.0.21", Port)
            ' Both flows wait for the writer's minute (FlowCollectorTime minutes); the minute is
            ' taken as passed.
            Dim Flowov = Core.UsersArray.Single(Function(U) U.Autorize.Client = "Flowov")
            Dim IP = Flowov.Autorize.IP_MAC(0)
            Assert.True(ConsoleWindows.PumpUntil(Function() IP.LastMinuteFlow2.Count = 2, 10), "the flows were not collected")
            Flowov.ActiveState.LastFlowMinuteStart = Now.AddMinutes(-1)
            Core.BG_Worker.FlowWriterObj.LastWriteMinuteFlow = Now.AddMinutes(-1)
            Dim Table As String = "trafflow2_" & Today.ToString("yyyy-MM-dd")
            Assert.True(ConsoleWindows.PumpUntil(Function() New SQL("", , , , True, , , , True, , 0).ReadSQLQuery("SELECT COUNT(*) FROM `" & Table & "`", False)?(0)(0) = 2, 20), "the flows were not written")

            ConsoleWindows.OnWindowThread(
                Sub()
                    Dim F As New Activity With {.AllClients = True}
                    ' From yesterday's last hour: a range past midnight reads both days' tables.
                    F.DataText1.Text = CStr(Today.AddHours(-1))
                    F.Show()
                    F.TabControl1.SelectedIndex = 1
                    Assert.Equal(100, F.DataText2.Bounds.Width)
                    Assert.True(ConsoleWindows.PumpUntil(Function() F.FlowList.VirtualListSize = 2), "the flows page shows " & F.FlowList.VirtualListSize & " flows")
                    Dim Shown = Enumerable.Range(0, 2).Select(Function(i) String.Join(" ", F.FlowList.Items(i).SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(S) S.Text))).ToList
                    Assert.True(Shown.Exists(Function(S) S.Contains("8.8.8.8:443") And S.Contains("1 500 000")) And Shown.Exists(Function(S) S.Contains("1.1.1.1:443") And S.Contains("700 000")), String.Join(" | ", Shown))
                    F.FilterButton.PerformClick()
                    Application.DoEvents()
                    Assert.Equal(100, F.IPText.Bounds.Width)
                    F.IPText.Text = "8.8.8.8"
                    GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(F.IPText.Control, {New KeyEventArgs(Keys.Enter)})
                    Assert.True(ConsoleWindows.PumpUntil(Function() F.FlowList.VirtualListSize = 1, 5), "the IP filter left " & F.FlowList.VirtualListSize & " flows")
                    Assert.Contains("8.8.8.8:443", F.FlowList.Items(0).SubItems(3).Text)
                End Sub)
        Finally
            If Not IsNothing(Writer) Then Writer.Abort()
            EndFlowClient(Saved)
        End Try
    End Sub

    ''' <summary>
    ''' A new install (RestartTests.NewInstall) with a tariff, its client at IP and a router
    ''' (switched off: no connection is tried) sending NetFlow for the tariff, listened to; returns
    ''' the router's flow port.
    ''' </summary>
    Private Shared Function NewInstallWithFlowClient(Tariff As String, Client As String, IP As String) As Integer
        RestartTests.NewInstall()
        Dim SBG As New ServiceBG
        Dim T = RestartTests.ApiTerminal(Core.MyParams.CashiersList.Single(Function(C) C.CashierLogin = "Admin"))
        SBG.ProcessCommand2({"ADD_TARIFF", "1", Tariff, "0", "0", "10240", "10240", "0", "0", "1", "10", "0", "0", "1"}, T)
        Dim Home = Core.MyParams.Tarifs.Single(Function(X) X.Name = Tariff)
        SBG.ProcessCommand2({"ADD_USER", "2", Client, Client.ToLower, "pass1", IP, "00:11:22:33:44:" & IP.Substring(IP.LastIndexOf(".") + 1), CStr(Home.GUID), "0"}, T)
        SBG.ProcessCommand2({"ADD_MIKROTIK", "<MikroTikItem GUID=""353535"" IP=""127.0.0.1"" Port=""8728"" Login=""admin"" Enabled=""False"" UseNetFlow=""True"" GetTrafficAndSpeedFrom=""2"" LinkedTarifs=""" & Home.GUID & """ />"}, T)
        Core.CheckFlowThreads()
        Return Core.MyParams.ConnectParams.Single(Function(C) C.GUID = 353535).FlowPort
    End Function

    ''' <summary>
    ''' The end of NewInstallWithFlowClient's core: its flow listeners closed, its router gone.
    ''' </summary>
    Private Shared Sub EndFlowClient(Saved As String)
        Core.FlowListeners.States.ForEach(Sub(S) S.UDP.Close())
        Core.FlowListeners.States.Clear()
        Core.MyParams.ConnectParams.RemoveAll(Function(C) C.GUID = 353535)
        RestartTests.EndNewInstall(Saved)
    End Sub

    ''' <summary>
    ''' A NetFlow v5 packet of two flows of the client at ClientIP (1.5 MB to 8.8.8.8, 0.7 MB from
    ''' 1.1.1.1) sent to a router's flow port.
    ''' </summary>
    Private Shared Sub SendFlows(ClientIP As String, Port As Integer)
        Dim Packet(24 + 2 * 48 - 1) As Byte
        Packet(1) = 5
        Packet(3) = 2
        For Each Flow In {(24, ClientIP, "8.8.8.8", 1500000, 50000, 443), (72, "1.1.1.1", ClientIP, 700000, 443, 50001)}
            Array.Copy(Net.IPAddress.Parse(Flow.Item2).GetAddressBytes, 0, Packet, Flow.Item1, 4)
            Array.Copy(Net.IPAddress.Parse(Flow.Item3).GetAddressBytes, 0, Packet, Flow.Item1 + 4, 4)
            Array.Copy(BitConverter.GetBytes(Net.IPAddress.HostToNetworkOrder(Flow.Item4)), 0, Packet, Flow.Item1 + 20, 4)
            Array.Copy({CByte(Flow.Item5 \ 256), CByte(Flow.Item5 Mod 256), CByte(Flow.Item6 \ 256), CByte(Flow.Item6 Mod 256)}, 0, Packet, Flow.Item1 + 32, 4)
            Packet(Flow.Item1 + 38) = 6
        Next
        Using Sender As New Net.Sockets.UdpClient
            Sender.Send(Packet, Packet.Length, "127.0.0.1", Port)
        End Using
    End Sub

    ''' <summary>
    ''' Needs the local MariaDB (README). A new install's client Trafov 10.0.0.22 on a tariff
    ''' with traffic prices (2 in, 3 out a MB), charged for a NetFlow packet of his router: after
    ''' the save and a restart (a fresh read and the SQL worker's first balance read) his balance
    ''' is the one before, and the same packet sent again adds its charge to it.
    ''' </summary>
    <Fact>
    Public Sub TrafficChargeIsKeptOverARestart()
        Dim Saved As String = StartTests.PutConfigAside()
        Try
            Dim Port = NewInstallWithFlowClient("TrafT", "Trafov", "10.0.0.22")
            Dim TrafT = Core.MyParams.Tarifs.Single(Function(X) X.Name = "TrafT")
            TrafT.TrafficCost = 2 : TrafT.TrafficCostOut = 3
            ' Both flows charged: the balance at Expected (to the cent).
            Dim Charge = Sub(Expected As Double)
                             Core.CheckFlowThreads()
                             Dim Trafov = Core.UsersArray.Single(Function(U) U.Autorize.Client = "Trafov")
                             SendFlows("10.0.0.22", Port)
                             Assert.True(ConsoleWindows.PumpUntil(Function() Math.Round(Trafov.Billing.Money, 2) = Expected, 10), "the balance is " & Trafov.Billing.Money)
                         End Sub
            Charge(-5.63)
            Dim First = Core.UsersArray.Single(Function(U) U.Autorize.Client = "Trafov").Billing.Money
            Core.SLC.SaveCFG(True)

            Core.FlowListeners.States.ForEach(Sub(S) S.UDP.Close())
            Core.FlowListeners.States.Clear()
            RestartTests.StopServer()
            Core.CreateParams(True)
            Core.SLC.ReadCFG()
            RestartTests.FirstBalanceRead()
            Assert.Equal(First, Core.UsersArray.Single(Function(U) U.Autorize.Client = "Trafov").Billing.Money)
            Charge(-11.25)
        Finally
            EndFlowClient(Saved)
        End Try
    End Sub

    ''' <summary>
    ''' Needs the local MariaDB (README). The two flows of a new install's client Orderov
    ''' 10.0.0.23, sent in one packet, are collected in key order, as the flow search needs.
    ''' </summary>
    <Fact>
    Public Sub CollectedFlowsStayInKeyOrder()
        Dim Saved As String = StartTests.PutConfigAside()
        Try
            Dim Port = NewInstallWithFlowClient("Order", "Orderov", "10.0.0.23")
            SendFlows("10.0.0.23", Port)
            Dim IP = Core.UsersArray.Single(Function(U) U.Autorize.Client = "Orderov").Autorize.IP_MAC(0)
            Assert.True(ConsoleWindows.PumpUntil(Function() IP.LastMinuteFlow2.Count = 2, 10), "the flows were not collected")
            Assert.True(IP.LastMinuteFlow2(0).FlowUNIQ < IP.LastMinuteFlow2(1).FlowUNIQ, IP.LastMinuteFlow2(0).FlowUNIQ & " before " & IP.LastMinuteFlow2(1).FlowUNIQ)
        Finally
            EndFlowClient(Saved)
        End Try
    End Sub

End Class
