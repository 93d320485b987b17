Imports System.IO
Imports System.Reflection
Imports MySqlConnector
Imports Xunit
Imports ZentaLia

''' <summary>
''' 002's agent against this server's own core (App.exe /svc). The core's agent side (UseAgent) answers the agents' search by
''' broadcast, so the core and the agent run in a network namespace that holds only loopback (unshare -n); the core reaches
''' the database through MariaDB's socket.
''' </summary>
<Collection("Core state")>
Public Class AgentCoreTests

    ''' <summary>MariaDB's socket: the one the mysql client is pointed at, else Debian's.</summary>
    Friend Shared ReadOnly Property DatabaseSocket As String
        Get
            Return If(Environment.GetEnvironmentVariable("MYSQL_UNIX_PORT"), "/run/mysqld/mysqld.sock")
        End Get
    End Property

    ''' <summary>
    ''' A core on an empty database, set up as RestartTests does, with UseAgent on (or off): the tariff "Home", the client
    ''' client1 (login1/pass1, a message for his agent waiting) and the card 1001/5555 worth 100;
    ''' then the config written for a core that reaches the database through its socket and takes consoles on 7400.
    ''' </summary>
    Private Shared Sub PrepareCore(Optional UseAgent As Boolean = True)
        RestartTests.EmptyDatabase()
        Core.SILENT_INSTALL_DICT = New Dictionary(Of Object, Object) From {
            {"db_ip", "127.0.0.1"}, {"db_port", "3306"}, {"db_name", "billing"}, {"db_login", "billing"},
            {"db_pass", "billing"}, {"admin_login", "Admin"}, {"admin_pass", "secret1"}}
        Core.NO_START_BG = True
        Try
            Core.StartCore(True)
            Dim T = RestartTests.ApiTerminal(Core.MyParams.CashiersList.Single(Function(C) C.CashierLogin = "Admin"))
            Dim SBG As New ServiceBG
            SBG.ProcessCommand2({"ADD_TARIFF", "1", "Home", "0", "0", "10240", "10240", "0", "0", "1", "10", "0", "0", "1"}, T)
            SBG.ProcessCommand2({"ADD_GROUP", "2", "North"}, T)
            SBG.ProcessCommand2({"ADD_USER", "3", "client1", "login1", "pass1", "10.0.0.1", "00:11:22:33:44:01",
                                 CStr(Core.MyParams.Tarifs.Single(Function(X) X.Name = "Home").GUID), CStr(Core.MyParams.Groups.Single.GUID)}, T)
            Dim Client = Core.UsersArray.Single
            ' His agent was there before: the read drops the messages of an agent unseen for 60 days.
            Client.Billing.AgentLastConnectionTime = Now
            Core.SendMessageToAgent(Client, "{\rtf1\ansi\deff0{\fonttbl{\f0 Arial;}}\f0\fs20 Payment {\b 500} received\par}")
            Core.MyParams.UseAgent = UseAgent
            Core.SLC.SaveCFG(True)
            SQL("INSERT INTO `cards` (`cardlogin`,`cardpassword`,`cardpar`,`createdate`,`moneytype`,`activator`,`params`,`cardno`,`cardpar2`,`isenabled`) VALUES ('1001','5555',100,NOW(),'0','','',1,0,1)")
        Finally
            RestartTests.StopServer()
            Core.NO_START_BG = False
            Core.SILENT_INSTALL_DICT = Nothing
        End Try
        Dim Conf As String = Path.Combine(StartSTests.ConfDir, "MikroBILL.xml")
        Dim Doc As New Xml.XmlDocument
        Doc.Load(Conf)
        Dim Main = Doc.SelectSingleNode("/MikroBill_config/Program").Attributes("MainSettings")
        Dim Values() As String = Split(Main.Value, "||")
        Values(Array.IndexOf(Settings.MainSettingsNames, "MySQLSrv")) = DatabaseSocket
        Values(Array.IndexOf(Settings.MainSettingsNames, "MikroREMOTE_Port")) = "7400"
        Main.Value = Join(Values, "||")
        Doc.Save(Conf)
    End Sub

    Friend Shared Function SQL(Query As String) As Object
        Using C As New MySqlConnection("Server=127.0.0.1;Port=3306;Database=billing;User ID=billing;Password=billing")
            C.Open()
            Using Cmd As New MySqlCommand(Query, C)
                Return Cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Runs the script with bash in a network namespace of loopback only (and the Other namespaces unshare is asked
    ''' for); returns what it printed.
    ''' </summary>
    Friend Shared Function InLoopbackNamespace(Script As String, Seconds As Integer, Optional Other As String = "") As String
        Dim Run As New ProcessStartInfo("unshare", Other & "-n bash -c ""ip link set lo up; " & Script.Replace("""", "\""") & """") With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory}
        Using P As Process = Process.Start(Run)
            Dim Output = P.StandardOutput.ReadToEndAsync()
            If Not P.WaitForExit(Seconds * 1000) Then P.Kill()
            Return If(Output.Wait(5000), Output.Result, "")
        End Using
    End Function

    ''' <summary>
    ''' Needs the local MariaDB (README) and root (unshare). The agent logs in as client1 and shows his balance, activates
    ''' the card (the server adds its value), shows the message waiting for him, sends a help request (a ticket) and is
    ''' refused with a wrong password (AgentCoreDriver in MikroAgent.Tests plays the user).
    ''' </summary>
    <Fact>
    Public Sub AgentWorksAgainstTheCore()
        Dim Saved As String = StartSTests.PutConfigAside()
        Dim Home As String = Path.Combine(Path.GetTempPath(), "AgentCoreTests_" & Process.GetCurrentProcess().Id)
        Try
            PrepareCore()
            Dim Values As String = Path.Combine(Home, ".mono", "registry", "CurrentUser", "software", "mikroagent", "values.xml")
            Directory.CreateDirectory(Path.GetDirectoryName(Values))
            File.WriteAllText(Values, "<values><value name=""Config"" type=""string"">127.0.0.1||login1||pass1||0||Internet||Internet||1||0</value></values>")
            Dim Agent As String = GetType(AgentCoreTests).Assembly.GetCustomAttributes(Of AssemblyMetadataAttribute)().First(Function(a) a.Key = "MikroAgentTests").Value
            Dim Shown As String = InLoopbackNamespace("mono App.exe /svc </dev/null >/dev/null 2>&1 & CORE=$!; HOME=" & Home & " MIKROAGENT_JOBS=1001:5555 mono " & Agent & " 2>/dev/null; kill $CORE", 400)

            Dim Lines() As String = Shown.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
            Assert.True(Lines.Length = 8, Shown)
            Dim Balance As Decimal = CDec(Lines(1).Substring(8))
            Assert.Equal({"login True", "balance " & Balance, "answer Strings(810)", "balance " & (Balance + 100), "message Payment 500 received",
                          "answer Strings(1042)", "answer Неправильный логин или пароль!", "login False"}, Lines)
            ' The balance the agent shows is the one the server keeps.
            Assert.Equal(Balance + 100, CDec(SQL("SELECT `actball` FROM `moneys` WHERE `actionid` = 2")))
            Assert.Equal("login1", SQL("SELECT `activator` FROM `cards` WHERE `cardlogin` = '1001'"))
            Assert.Equal(1L, CLng(SQL("SELECT COUNT(*) FROM `tickets`")))
        Finally
            StartSTests.RestoreConfig(Saved)
            Try
                Directory.Delete(Home, True)
            Catch
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Needs the local MariaDB (README) and root (unshare). 001's watchdog (MyService.exe /console), with a copy of App.exe
    ''' as %windir%\EldaTor_core.exe, starts this core (/svc), which takes consoles on its port; a second core started
    ''' beside it is killed. Watchdog and cores run in namespaces of their own (network: loopback only; processes: the
    ''' watchdog sees only them).
    ''' </summary>
    <Fact>
    Public Sub WatchdogStartsTheCore()
        Dim Saved As String = StartSTests.PutConfigAside()
        Dim Root As String = Path.Combine(Path.GetTempPath(), "WatchdogCoreTests_" & Process.GetCurrentProcess().Id)
        Dim Win As String = Path.Combine(Root, "windows")
        Try
            PrepareCore(False)
            Directory.CreateDirectory(Win)
            For Each F In Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory)
                File.Copy(F, Path.Combine(Win, Path.GetFileName(F).Replace("App.exe", "EldaTor_core.exe")), True)
            Next
            Dim Watchdog As String = GetType(AgentCoreTests).Assembly.GetCustomAttributes(Of AssemblyMetadataAttribute)().First(Function(a) a.Key = "MyService").Value
            Dim Shown As String = InLoopbackNamespace("export windir=" & Win & " MONO_REGISTRY_PATH=" & Root & "/registry; " &
                "mono " & Watchdog & " /console >/dev/null 2>&1 & " &
                "for i in $(seq 90); do sleep 1; ss -ltn | grep -q ':7400 ' && break; done; ss -ltn | grep -q ':7400 ' && echo listening; " &
                "mono $windir/EldaTor_core.exe /svc </dev/null >/dev/null 2>&1 & sleep 4; echo cores $(pgrep -c -f '^[^ ]*mono[^ ]* [^ ]*EldaTor_core.exe')",
                150, "-p -f --mount-proc -m ")
            Assert.Equal({"listening", "cores 1"}, Shown.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries))
        Finally
            StartSTests.RestoreConfig(Saved)
            Try
                Directory.Delete(Root, True)
            Catch
            End Try
        End Try
    End Sub

End Class
