Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit
Imports ZentaLia
Imports ZentaLia.Tests.ConsoleWindows

''' <summary>
''' The subscribers' agent from the console: its options and its look (address, pictures) from
''' the settings window.
''' </summary>
<Collection("Core state")>
Public Class ConsoleAgentsTests

    Public Sub New()
        Core.CreateParams(False)
        Core.SLC = New SaveLoadCore
    End Sub

    ''' <summary>
    ''' The agent's options, then its server address: OK of the look window writes the branded agent
    ''' (web/MikroAgent.exe beside the program, with the address in its trailer).
    ''' </summary>
    <Fact>
    Public Sub AgentOptionsAndAddressGoBackThroughOK()
        Dim Dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "agent-r-" & Now.Ticks) & IO.Path.DirectorySeparatorChar
        IO.Directory.CreateDirectory(Dir)
        IO.File.WriteAllText(Dir & "MikroAgent.exe", "MZ agent")
        Dim PrevPath As String = Core.ExecutablePath
        Core.ExecutablePath = Dir
        Try
            OnWindowThread(Sub()
                           Core.MyParams.UseAgent = False
                           Core.MyParams.AgentResources = New String() {"", "", "", "", "", "", ""}
                           Dim F = SettingsWindow(MainWindow())
                           Assert.True(Dialog(Of MikroBILL_AgentParams)(Sub() Press(F.AgentParams),
                                                                       Sub(W)
                                                                           Assert.False(W.AgentCheck.Checked)
                                                                           W.AgentCheck.Checked = True
                                                                           W.ShowBallanceDays.Checked = True
                                                                           Assert.True(Dialog(Of AgentConfig)(Sub() W.Button3.PerformClick(),
                                                                                                              Sub(A)
                                                                                                                  A.IpText.Text = "127.0.0.1"
                                                                                                                  A.Button4.PerformClick()
                                                                                                              End Sub))
                                                                           W.Button1.PerformClick()
                                                                       End Sub))
                           Assert.True(Core.MyParams.UseAgent)
                           Assert.True(Core.MyParams.AgentDateBallance)
                           Assert.Equal("127.0.0.1", Core.MyParams.AgentGoodIP)
                       End Sub)
            Dim Branded As String = IO.File.ReadAllText(Dir & "web" & IO.Path.DirectorySeparatorChar & "MikroAgent.exe", Text.Encoding.GetEncoding(28591))
            Assert.StartsWith("MZ agent[ImgRegion]", Branded)
            Assert.EndsWith("[NextIMGRegion]127.0.0.1[NextIMGRegion]False", Branded)
        Finally
            Core.ExecutablePath = PrevPath
            IO.Directory.Delete(Dir, True)
        End Try
    End Sub

    ''' <summary>
    ''' A message written in the message window that the main window's list menu opens for the chosen client; 002's
    ''' agent (MikroAgent.Tests.exe), logged in as that client to this server's agents' listener, shows it. The tests
    ''' run in a network namespace of loopback only (README): the listener answers the agents' broadcast.
    ''' </summary>
    <Fact>
    Public Sub MessageFromTheMainWindowIsShownByTheClientsAgent()
        Core.AddAdminCashier()
        Core.MyParams.CreateColumnsList()
        Core.MyParams.UseAgent = True
        Dim U As New User
        U.Autorize.Login = "agent24"
        U.Autorize.Pass = "pass24"
        U.Autorize.Enabled = True
        U.Billing.Tarif = Core.NullTarif
        U.Billing.Group = Core.NullGroup
        Core.UsersArray.Add(U)
        ' The agents' listener and its transport, as the server's start runs them.
        Core.Agent = New AgentBG
        Dim Connector As New Threading.Thread(AddressOf Core.Agent.GoConector) With {.IsBackground = True}
        Dim Transport As New Threading.Thread(AddressOf Core.Agent.GoTCPTransport) With {.IsBackground = True}
        Connector.Start()
        Transport.Start()
        Dim Home As String = IO.Path.Combine(IO.Path.GetTempPath(), "agent-msg-r-" & Now.Ticks)
        Try
            OnWindowThread(Sub()
                               Dim M = MainWindow()
                               M.ProcessColumns()
                               M.FillUsersList()
                               M.UsersList.SelectedIndices.Add(0)
                               M.SendAgentMessageMenu.PerformClick()
                               Dim W = Opened(Of MsgToAgent)()
                               Assert.NotNull(W)
                               W.MsgRich.Text = "Works from 2:00"
                               W.OKButton.PerformClick()
                           End Sub)
            Assert.Single(U.ActiveState.MSGtoSend)

            Dim Values As String = IO.Path.Combine(Home, ".mono", "registry", "CurrentUser", "software", "mikroagent", "values.xml")
            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(Values))
            IO.File.WriteAllText(Values, "<values><value name=""Config"" type=""string"">127.0.0.1||agent24||pass24||0||Internet||Internet||1||0</value></values>")
            Dim Exe As String = GetType(ConsoleAgentsTests).Assembly.GetCustomAttributes(Of AssemblyMetadataAttribute)().First(Function(a) a.Key = "MikroAgentTests").Value
            Dim Start As New ProcessStartInfo("mono", """" & Exe & """") With {.UseShellExecute = False, .RedirectStandardOutput = True}
            Start.EnvironmentVariables("HOME") = Home
            Start.EnvironmentVariables("MIKROAGENT_JOBS") = "message"
            Using P As Process = Process.Start(Start)
                Dim Output = P.StandardOutput.ReadToEndAsync()
                ' The server hands the waiting messages to the agents once a minute: the next pass comes once the
                ' agent is in. The listener adds to the list on its own thread: a copy is looked through.
                If PumpUntil(Function() Core.Agent.ConnectedClients.ToArray().Any(Function(C) C IsNot Nothing AndAlso C.Usr Is U), 60) Then Core.Agent.LastCheckAgentMessages = Now.AddMinutes(-2)
                If Not P.WaitForExit(120000) Then P.Kill()
                Assert.Equal({"login True", "message Works from 2:00"}, Output.Result.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries))
            End Using
        Finally
            Core.Agent.NeedToRestart2 = True
            Core.UsersArray.Remove(U)
            Try : IO.Directory.Delete(Home, True) : Catch : End Try
        End Try
    End Sub

End Class
