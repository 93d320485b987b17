Imports System.Windows.Forms
Imports Xunit
Imports ZentaLia
Imports ZentaLia.Tests.ConsoleWindows

''' <summary>
''' Routers and devices from the console: a router added in the settings window's router list and
''' the router sync run against the RouterOS API stand-in (stubs/RouterOS), the NetFlow settings,
''' telnet and SSH devices.
''' </summary>
<Collection("Core state")>
Public Class ConsoleRoutersTests

    Public Sub New()
        Core.CreateParams(False)
        Core.SLC = New SaveLoadCore
    End Sub

    ''' <summary>
    ''' The router taken out again, its thread and listener stopped.
    ''' </summary>
    Private Shared Sub RemoveRouter(C As Settings.Connection)
        If IsNothing(C) Then Exit Sub
        C.Enabled = False
        Core.MyParams.ConnectParams.Remove(C)
        Core.ReFillMikroTiks(C.GUID, Core.TikActionInfo.Remove)
    End Sub

    ''' <summary>
    ''' The router on Port (login billing, password tik-secret) added through the settings window's
    ''' router list; on the window thread.
    ''' </summary>
    Private Shared Function AddRouterInSettings(Port As Integer) As Settings.Connection
        Dim F = SettingsWindow(MainWindow())
        Assert.True(Dialog(Of AddTik)(Sub() F.ToolStripButton4.PerformClick(),
                                      Sub(W)
                                          W.MTSrvText.Text = "127.0.0.1"
                                          W.MTSrvPort.Text = CStr(Port)
                                          W.MTSrvLogin.Text = "billing"
                                          W.MTSrvPass.Text = "tik-secret"
                                          W.OKButton.PerformClick()
                                      End Sub))
        Return Assert.Single(Core.MyParams.ConnectParams)
    End Function

    <Fact>
    Public Sub RouterAddedInTheSettingsIsSynced()
        Dim Api As New RouterOSApi("billing", "tik-secret")
        Dim Port As Integer = Api.Start()
        Dim T As New Settings.TarifInfo With {.Name = "home", .GUID = 7524100011}
        Core.MyParams.Tarifs.Add(T)
        Core.MyParams.Tarifs.Add(New Settings.TarifInfo With {.Name = "archive", .GUID = 7524100012})
        Dim U As New User
        U.Autorize.Login = "tik24"
        U.Autorize.Enabled = True
        U.Billing.Tarif = T
        U.Billing.Group = Core.NullGroup
        U.Billing.Money = 100
        U.Autorize.IP_MAC.Clear()
        U.Autorize.IP_MAC.Add(New Settings.IP_MAC_Info("10.24.0.7", "", Core.ConvertIPtoINT("10.24.0.7"), "", 0, U))
        Core.UsersArray.Add(U)
        Core.MyParams.Initialized = True
        Dim C As Settings.Connection = Nothing
        Try
            OnWindowThread(Sub()
                               Dim F = SettingsWindow(MainWindow())
                               Assert.True(Dialog(Of AddTik)(Sub() F.ToolStripButton4.PerformClick(),
                                                             Sub(W)
                                                                 W.MTSrvText.Text = "127.0.0.1"
                                                                 W.MTSrvPort.Text = CStr(Port)
                                                                 W.MTSrvLogin.Text = "billing"
                                                                 W.MTSrvPass.Text = "tik-secret"
                                                                 W.TarifsList.Items(0).Checked = True
                                                                 W.OKButton.PerformClick()
                                                             End Sub))
                               C = Assert.Single(Core.MyParams.ConnectParams)
                               Assert.True(PumpUntil(Function() Api.Items("/ip/firewall/nat").Count >= 4, 60), "the router sync made no NAT rules")
                               Assert.True(PumpUntil(Function() Api.Items("/ip/firewall/address-list").Exists(Function(I) I("list").EndsWith("_Tarif_home")), 60), "the client is in no address list")
                           End Sub)
            ' Logged in with the router's login, the sync read the router and made the billing's
            ' queue types and NAT rules on it.
            Assert.Contains("/system/resource/print", Api.Sentences)
            Assert.Contains(Api.Items("/queue/type"), Function(I) I.ContainsKey("name") AndAlso I("name") = "MikroBILL_PCQ")
            Assert.Contains(Api.Items("/ip/firewall/nat"), Function(I) I("comment") = "MikroBILL Users NAT" And I("action") = "masquerade")
            ' The client of the router's tariff: his address in the router's lists (the server's own lists
            ' beside them), his PPP account.
            Assert.All(Api.Items("/ip/firewall/address-list").Where(Function(I) I("list").StartsWith("MikroBILL_")), Sub(I) Assert.Equal("10.24.0.7", I("address")))
            Dim Secret = Assert.Single(Api.Items("/ppp/secret"))
            Assert.Equal("tik24", Secret("name"))
            Assert.Equal("10.24.0.7", Secret("remote-address"))
        Finally
            RemoveRouter(C)
            Api.Stop()
            Core.UsersArray.Remove(U)
        End Try
    End Sub

    ''' <summary>
    ''' Another router linked to the archive tariff, the last one, which the router window does
    ''' not list: the window of a new router lists the other tariffs.
    ''' </summary>
    <Fact>
    Public Sub RouterWindowListsTheTariffsWhenAnotherRouterHasTheArchiveTariff()
        Core.MyParams.Tarifs.Add(New Settings.TarifInfo With {.Name = "home", .GUID = 7524100021})
        Core.MyParams.Tarifs.Add(New Settings.TarifInfo With {.Name = "archive", .GUID = 7524100022})
        Dim Other = RouterTests.Router(7524100023)
        Other.LinkedTarifs.Add(7524100022)
        Core.MyParams.ConnectParams.Add(Other)
        Dim Rows As String() = Nothing
        Try
            OnWindowThread(Sub()
                               Dim F = SettingsWindow(MainWindow())
                               Dialog(Of AddTik)(Sub() F.ToolStripButton4.PerformClick(),
                                                 Sub(W)
                                                     Rows = W.TarifsList.Items.Cast(Of ListViewItem).Select(Function(I) I.Text).ToArray
                                                     W.CButton.PerformClick()
                                                 End Sub)
                           End Sub)
        Finally
            Core.MyParams.ConnectParams.Remove(Other)
        End Try
        Assert.Equal({"home"}, Rows)
    End Sub

    ''' <summary>
    ''' A router of version 7 whose WAN interface carries 1001 kbit/s each way: the cake queue
    ''' types the sync adds carry a whole number as their bandwidth, as a router takes it.
    ''' </summary>
    <Fact>
    Public Sub CakeQueueTypesAreAddedWithAWholeBandwidth()
        Dim Api As New RouterOSApi("billing", "tik-secret")
        Api.Items("/system/resource")(0)("version") = "7.12 (stable)"
        Api.Item("/interface", "name", "ether1", "type", "ether", "disabled", "false")
        Dim Port As Integer = Api.Start()
        Core.MyParams.Kbit_SizeExt = False
        Core.MyParams.Initialized = True
        Dim C As Settings.Connection = Nothing
        Dim Cakes As Func(Of List(Of Dictionary(Of String, String))) = Function()
                                                                            SyncLock Api.Menus
                                                                                Return Api.Items("/queue/type").Where(Function(I) I.ContainsKey("name") AndAlso I("name").StartsWith("MikroBILL_CAKE_")).ToList
                                                                            End SyncLock
                                                                        End Function
        Try
            OnWindowThread(Sub()
                               C = AddRouterInSettings(Port)
                               Assert.True(PumpUntil(Function() C.InterfaceBallance.Exists(Function(I) I IsNot Nothing AndAlso I.InterfaceName = "ether1") And Cakes().Count = 2, 60), "the router sync made no cake queue types")
                               Dim Wan = C.InterfaceBallance.Single(Function(I) I IsNot Nothing AndAlso I.InterfaceName = "ether1")
                               Wan.IsWAN = True
                               Wan.TopRx = 1001
                               Wan.TopTx = 1001
                               SyncLock Api.Menus
                                   Api.Items("/queue/type").RemoveAll(Function(I) I.ContainsKey("name") AndAlso I("name").StartsWith("MikroBILL_CAKE_"))
                               End SyncLock
                               Dim Tik = Core.MyParams.MTikObjects.Single
                               Assert.True(PumpUntil(Function()
                                                         If Not Tik.MT_Sync.SyncStarted Then Tik.NeedToSync = True
                                                         Return Cakes().Count = 2
                                                     End Function, 60), "the cake queue types were not added again")
                           End Sub, 150)
            Assert.All(Cakes(), Sub(I) Assert.Matches("^[0-9]+$", I("cake-bandwidth")))
        Finally
            RemoveRouter(C)
            Api.Stop()
        End Try
    End Sub

    ''' <summary>
    ''' Queue trees on and out-balance off, with a WAN interface: the sync makes the queue chains
    ''' in the router's mangle rules and no balance mark rule for the interface.
    ''' </summary>
    <Fact>
    Public Sub NoBalanceRuleIsMadeWithOutBalanceOff()
        Dim Api As New RouterOSApi("billing", "tik-secret")
        Api.Item("/interface", "name", "ether1", "type", "ether", "disabled", "false")
        Dim Port As Integer = Api.Start()
        Core.MyParams.Initialized = True
        Dim C As Settings.Connection = Nothing
        Dim Mangle As Func(Of String()) = Function()
                                              SyncLock Api.Menus
                                                  Return Api.Items("/ip/firewall/mangle").Where(Function(I) I.ContainsKey("comment")).Select(Function(I) I("comment")).ToArray
                                              End SyncLock
                                          End Function
        Try
            OnWindowThread(Sub()
                               C = AddRouterInSettings(Port)
                               Assert.True(PumpUntil(Function() C.InterfaceBallance.Exists(Function(I) I IsNot Nothing AndAlso I.InterfaceName = "ether1"), 60), "the router's interface was not read")
                               C.InterfaceBallance.Single(Function(I) I IsNot Nothing AndAlso I.InterfaceName = "ether1").IsWAN = True
                               C.UseQueueTree = True
                               Dim Tik = Core.MyParams.MTikObjects.Single
                               Assert.True(PumpUntil(Function()
                                                         If Not Tik.MT_Sync.SyncStarted Then Tik.NeedToSync = True
                                                         Return Mangle().Contains("MikroBILL_UP_DROP")
                                                     End Function, 60), "the sync made no queue chains")
                           End Sub, 150)
            Assert.DoesNotContain(Mangle(), Function(M) M.StartsWith("MikroBILL_LanBallance"))
        Finally
            RemoveRouter(C)
            Api.Stop()
        End Try
    End Sub

    ''' <summary>
    ''' The NetFlow settings go back through OK; a router added with NetFlow as the source of its
    ''' clients' traffic gets a listener on its flow port, and a NetFlow v5 packet sent there is
    ''' counted for the client whose address it carries.
    ''' </summary>
    <Fact>
    Public Sub NetFlowPacketToTheRoutersFlowPortIsCounted()
        Dim T As New Settings.TarifInfo With {.Name = "home", .GUID = 7524100001}
        Core.MyParams.Tarifs.Add(T)
        Core.MyParams.Tarifs.Add(New Settings.TarifInfo With {.Name = "archive", .GUID = 7524100002})
        Dim U As New User
        U.Billing.Tarif = T
        Dim IP As New Settings.IP_MAC_Info("10.24.0.5", "", Core.ConvertIPtoINT("10.24.0.5"), "", 0, U)
        U.Autorize.IP_MAC.Clear()
        U.Autorize.IP_MAC.Add(IP)
        Core.UsersArray.Add(U)
        Core.MyParams.FlowPort = FreePort()
        Dim C As Settings.Connection = Nothing
        Try
            OnWindowThread(Sub()
                               Dim F = SettingsWindow(MainWindow())
                               Dialog(Of NetFlowConfig)(Sub() Press(F.FlowButton),
                                                        Sub(W)
                                                            W.CleanStatTime.Text = "45"
                                                            W.Button1.PerformClick()
                                                        End Sub)
                               Dialog(Of AddTik)(Sub() F.ToolStripButton4.PerformClick(),
                                                 Sub(W)
                                                     W.MTSrvText.Text = "127.0.0.1"
                                                     W.MTSrvPort.Text = CStr(FreePort())
                                                     W.TrafficAndSpeedOption2.Checked = True
                                                     W.UseNetFlow.Checked = True
                                                     W.TarifsList.Items(0).Checked = True
                                                     W.OKButton.PerformClick()
                                                 End Sub)
                               C = Assert.Single(Core.MyParams.ConnectParams)
                           End Sub)
            Assert.Equal(45, CInt(Core.MyParams.CleanStatTime))
            Assert.Equal(Core.MyParams.FlowPort, C.FlowPort)
            Assert.Contains(T.GUID, C.LinkedTarifs)
            Assert.Single(Core.FlowListeners.States)

            ' One v5 flow of 1500 bytes from the client's address.
            Dim Packet(24 + 48 - 1) As Byte
            Packet(1) = 5
            Packet(3) = 1
            Array.Copy({CByte(10), CByte(24), CByte(0), CByte(5)}, 0, Packet, 24, 4)
            Array.Copy({CByte(198), CByte(51), CByte(100), CByte(9)}, 0, Packet, 28, 4)
            Array.Copy({CByte(0), CByte(0), CByte(5), CByte(220)}, 0, Packet, 44, 4)
            Packet(24 + 38) = 6
            Using Sender As New Net.Sockets.UdpClient
                Sender.Send(Packet, Packet.Length, "127.0.0.1", C.FlowPort)
            End Using
            Assert.True(PumpUntil(Function() IP.FlowTrafficTx = 1500, 10), "the flow was not counted")
            Assert.True((Now - Core.LastFlowRecieved).TotalSeconds < 30)
        Finally
            RemoveRouter(C)
            Core.UsersArray.Remove(U)
        End Try
    End Sub

    ''' <summary>
    ''' A telnet device (Debian's telnetd on 127.0.0.1, through socat, with the local account
    ''' tikdev) added from a tariff's device list: the device window's connection test logs in
    ''' and says so, OK lists the device. A wrong password is reported by the test.
    ''' </summary>
    <Fact>
    Public Sub TelnetDeviceIsTestedAndListedFromTheTariffWindow()
        Dim Port As Integer = FreePort()
        Dim Telnetd As Process = Process.Start(New ProcessStartInfo("socat", "TCP-LISTEN:" & Port & ",bind=127.0.0.1,reuseaddr,fork EXEC:/usr/sbin/telnetd") With {.UseShellExecute = False})
        Dim Good As String = Nothing, Bad As String = Nothing
        Try
            Threading.Thread.Sleep(500)
            OnWindowThread(Sub()
                               Dim M = MainWindow()
                               M.ГруппыToolStripMenuItem.PerformClick()
                               Dim G = Opened(Of GRPForm)()
                               Dialog(Of ADD_Tarif)(Sub() G.ToolStripButton1.PerformClick(),
                                                    Sub(T)
                                                        Dialog(Of TelnetsForm)(Sub() Press(T.PersButton),
                                                                               Sub(L)
                                                                                   Dialog(Of AddTelnet)(Sub() L.ToolStripButton1.PerformClick(),
                                                                                                        Sub(W)
                                                                                                            W.NameText.Text = "switch-1"
                                                                                                            W.IPText.Text = "127.0.0.1"
                                                                                                            W.PortText.Text = CStr(Port)
                                                                                                            W.LoginText.Text = "tikdev"
                                                                                                            W.PassText.Text = "wrong"
                                                                                                            Bad = MessageShown(Sub() W.Button3.PerformClick())
                                                                                                            W.PassText.Text = "tikdev1"
                                                                                                            Good = MessageShown(Sub() W.Button3.PerformClick())
                                                                                                            W.OnOff.Checked = True
                                                                                                            W.OKButton.PerformClick()
                                                                                                        End Sub)
                                                                                   Assert.Equal(1, L.TelnetsList.VirtualListSize)
                                                                                   L.Close()
                                                                               End Sub)
                                                        T.CButton.PerformClick()
                                                    End Sub)
                           End Sub)
        Finally
            Telnetd.Kill()
        End Try
        Assert.Equal("Strings(286)", Good)
        Assert.NotEqual("Strings(286)", Bad)
        Dim D = Assert.Single(Core.MyParams.MyTelnetConnections)
        Assert.Equal("127.0.0.1", D.IP)
        Assert.Equal(Port, D.Port)
        Assert.Equal("tikdev", D.Login)
    End Sub

    ''' <summary>
    ''' A telnet device's worker logs in for its queued command and, on its next pass with the
    ''' session still open, runs the next command and still reports the device connected.
    ''' </summary>
    <Fact>
    Public Sub TelnetDeviceStaysConnectedOnTheWorkersNextPass()
        Dim Port As Integer = FreePort()
        Dim Telnetd As Process = Process.Start(New ProcessStartInfo("socat", "TCP-LISTEN:" & Port & ",bind=127.0.0.1,reuseaddr,fork EXEC:/usr/sbin/telnetd") With {.UseShellExecute = False})
        Try
            Threading.Thread.Sleep(500)
            Dim D As New Settings.TelnetConnectionInfo("127.0.0.1", Port, "tikdev", "tikdev1", 1, "", True, "switch-1", False, False, 10)
            Core.MyParams.MyTelnetConnections.Add(D)
            Dim W As New TelnetWorker(D)
            W.ActionStack.Add("echo one")
            W.ReinitConnections()
            Assert.True(D.Connected)
            Assert.Empty(W.ActionStack)
            W.ActionStack.Add("echo two")
            W.ReinitConnections()
            Assert.Empty(W.ActionStack)
            Assert.True(D.Connected)
            W.MyTelnet.Close()
        Finally
            Telnetd.Kill()
        End Try
    End Sub

    ''' <summary>
    ''' An SSH device (Debian's sshd on 127.0.0.1, the local account tikdev) driven by a script run
    ''' in the script window: the connection opened with the device's login, a command run on it and
    ''' the first line it answered written to a file.
    ''' </summary>
    <Fact>
    Public Sub ScriptRunsACommandOnAnSSHDevice()
        Dim Port As Integer = FreePort()
        Dim Answered As String = IO.Path.Combine(IO.Path.GetTempPath(), "ssh-device-" & Now.Ticks & ".txt")
        Dim Sshd As Process = StartSshd(Port)
        Try
            OnWindowThread(Sub()
                               Dim G = ListsWindow(MainWindow())
                               Dialog(Of AddScript)(Sub() G.ToolStripButton17.PerformClick(),
                                                    Sub(W)
                                                        W.NameText.Text = "device"
                                                        W.ScriptText.Text = "VAR s = CreateSSHConnection(""127.0.0.1"", " & Port & ", ""tikdev"", ""tikdev1"")" & vbLf &
                                                                            "VAR r = SSHSendSync(s, ""whoami"")" & vbLf &
                                                                            "WriteToFile(""" & Answered & """, r)"
                                                        W.RunScript.PerformClick()
                                                        Assert.True(PumpUntil(Function() W.RunScript.Enabled, 60), "the script did not end")
                                                        Assert.True(W.UsrLbl.Visible, "the script ended with an error")
                                                    End Sub)
                           End Sub)
            Assert.Equal("tikdev", IO.File.ReadAllText(Answered).Trim)
        Finally
            Sshd.Kill()
            IO.File.Delete(Answered)
        End Try
    End Sub

    ''' <summary>
    ''' Debian's sshd on 127.0.0.1 and Port as installed: the SSH device of the tests.
    ''' </summary>
    Private Shared Function StartSshd(Port As Integer) As Process
        IO.Directory.CreateDirectory("/run/sshd")
        Dim Sshd As Process = Process.Start(New ProcessStartInfo("/usr/sbin/sshd", "-D -e -p " & Port & " -o ListenAddress=127.0.0.1 -o PidFile=none") With {.UseShellExecute = False})
        Threading.Thread.Sleep(500)
        Return Sshd
    End Function

    ''' <summary>
    ''' A trigger made in the triggers window with commands for an SSH device (the account tikdev of
    ''' Debian's sshd on 127.0.0.1, an SSH device as the configuration marks it): its event has the
    ''' device's worker run them on the device over SSH.
    ''' </summary>
    <Fact>
    Public Sub TriggerRunsItsCommandsOnAnSSHDevice()
        Dim Port As Integer = FreePort()
        Dim Answered As String = IO.Path.Combine(IO.Path.GetTempPath(), "ssh-trigger-" & Now.Ticks & ".txt")
        Dim Device As New Settings.TelnetConnectionInfo("127.0.0.1", Port, "tikdev", "tikdev1", 7524100021, "", True, "ssh-1", True, True, 10)
        Core.MyParams.MyTelnetConnections.Add(Device)
        Dim Sshd As Process = StartSshd(Port)
        Try
            OnWindowThread(Sub()
                               Dim G = ListsWindow(MainWindow())
                               Dialog(Of TriggersFRM)(Sub() G.ToolStripButton30.PerformClick(),
                                                      Sub(W)
                                                          Dialog(Of AddTrigger)(Sub() W.ToolStripButton1.PerformClick(),
                                                                                Sub(A)
                                                                                    A.NameText.Text = "tariff to device"
                                                                                    A.TypeText.SelectedIndex = 12
                                                                                    A.TriggerEnabled2.Checked = True
                                                                                    A.UseTelnet.Checked = True
                                                                                    A.TelnetConnectionsList2.SelectedIndex = 2
                                                                                    A.TelnetCommands2.Text = "whoami > " & Answered
                                                                                    Press(A.OKButton)
                                                                                End Sub)
                                                          W.OKButton.PerformClick()
                                                      End Sub)
                           End Sub)
            Dim T = Assert.Single(Core.MyParams.Triggers)
            Assert.Equal(Device.GUID, T.TelnetGUID)
            Core.Trigger_TariffEdited(New Settings.TarifInfo)
            Assert.True(PumpUntil(Function() IO.File.Exists(Answered) AndAlso IO.File.ReadAllText(Answered).Length > 0, 30), "the device ran nothing")
            Assert.Equal("tikdev", IO.File.ReadAllText(Answered).Trim)
        Finally
            ' The device taken out again: its worker leaves an SSH session open.
            Core.MyParams.MyTelnetConnections.Remove(Device)
            If Not IsNothing(Device.TelnetBG.MySSH) Then Device.TelnetBG.MySSH.Dispose()
            Sshd.Kill()
            IO.File.Delete(Answered)
        End Try
    End Sub

    ''' <summary>
    ''' The router window's options come back through their OK as they were shown: a router with
    ''' the billing's firewall rules keeps them.
    ''' </summary>
    <Fact>
    Public Sub RouterOptionsKeepTheFirewallThroughOK()
        Dim Kept As Boolean = False
        OnWindowThread(Sub()
                           Dim F = SettingsWindow(MainWindow())
                           Dialog(Of AddTik)(Sub() F.ToolStripButton4.PerformClick(),
                                             Sub(W)
                                                 Assert.True(W.UseFirewall)
                                                 Dialog(Of MikroBILL_Controlled)(Sub() W.Button9.PerformClick(), Sub(O) O.Button1.PerformClick())
                                                 Kept = W.UseFirewall
                                                 W.CButton.PerformClick()
                                             End Sub)
                       End Sub)
        Assert.True(Kept)
    End Sub
End Class
