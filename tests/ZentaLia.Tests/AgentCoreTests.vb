Imports System.IO
Imports System.Reflection
Imports MySqlConnector
Imports Xunit
Imports ZentaLia

''' <summary>
''' 002's agent against this server's own core (App.exe /svc). The core's agent side (UseAgent) answers
''' the agents' search by broadcast, so the core runs in a network namespace that holds only loopback (unshare -n) and
''' reaches the database through MariaDB's socket. The cores have a database and a config folder of their own: the other
''' test projects' servers use "billing" and /var/EldaTor meanwhile.
''' </summary>
<Collection("Core state")>
Public Class AgentCoreTests

    Friend Const DatabaseName As String = "billing_core"

    ''' <summary>MariaDB's socket: the one the mysql client is pointed at, else Debian's.</summary>
    Friend Shared ReadOnly Property DatabaseSocket As String
        Get
            Return If(Environment.GetEnvironmentVariable("MYSQL_UNIX_PORT"), "/run/mysqld/mysqld.sock")
        End Get
    End Property

    ''' <summary>
    ''' A core on an empty database of its own, set up as RestartTests does, with UseAgent on: the tariff "Home" with
    ''' its turbo and promised payment, the client client1 (login1/pass1, switched on, paid 150.5, a message for his agent
    ''' waiting) and the card 1001/5555 worth 100. Its config, for a core that reaches the database through the socket
    ''' and takes consoles on 7400, goes to the folder Conf; the config folder is given back at once.
    ''' </summary>
    Private Shared Sub PrepareCore(Conf As String)
        Dim Create As String = "DROP DATABASE IF EXISTS {0}; CREATE DATABASE {0} CHARACTER SET utf8 COLLATE utf8_general_ci; " &
                               "GRANT ALL ON {0}.* TO 'billing'@'localhost', 'billing'@'127.0.0.1';"
        Using P As Process = Process.Start(New ProcessStartInfo("mysql", "-uroot --socket=" & DatabaseSocket & " -e """ & String.Format(Create, DatabaseName) & """") With {.UseShellExecute = False})
            P.WaitForExit()
        End Using
        Dim Saved As String = StartTests.PutConfigAside()
        ' The core starts once in a process and keeps its clients' database connection (RestartTests starts it on
        ' "billing" too): this start is a first one again.
        Dim Started As FieldInfo = GetType(Core).GetField("CoreStarted", BindingFlags.NonPublic Or BindingFlags.Static)
        Started.SetValue(Nothing, False)
        GetType(Core).GetField("UsersDB", BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, Nothing)
        Core.SILENT_INSTALL_DICT = New Dictionary(Of Object, Object) From {
            {"db_ip", "127.0.0.1"}, {"db_port", "3306"}, {"db_name", DatabaseName}, {"db_login", "billing"},
            {"db_pass", "billing"}, {"admin_login", "Admin"}, {"admin_pass", "secret1"}}
        Core.NO_START_BG = True
        Try
            Core.StartCore(True)
            Dim T = RestartTests.ApiTerminal(Core.MyParams.CashiersList.Single(Function(C) C.CashierLogin = "Admin"))
            Dim SBG As New ServiceBG
            SBG.ProcessCommand2({"ADD_TARIFF", "1", "Home", "0", "0", "10240", "10240", "0", "0", "1", "10", "0", "0", "1"}, T)
            ' The tariff's turbo (cost 20) and promised payment (300 added, cost 5): the services' lists take them, the
            ' lists window sets the promised payment's sum and cost and links both to the tariff.
            SBG.ProcessCommand2({"ADD_SERVICE", "4", "3", "Турбо"}, T)
            SBG.ProcessCommand2({"SET_TURBO_DATA", "5", CStr(Core.MyParams.Turbos.Single.GUID), "14", "20"}, T)
            SBG.ProcessCommand2({"ADD_SERVICE", "6", "5", "Обещанный"}, T)
            Dim Promised = Core.MyParams.DelayedPays.Single
            Promised.DelayedFeeAddMoney = 300
            Promised.DelayedFeeCost = 5
            With Core.MyParams.Tarifs.Single(Function(X) X.Name = "Home")
                .LinkedTurbo = Core.MyParams.Turbos.Single.GUID
                .TurboEnabled = True
                .LinkedDelayedPay = Promised.GUID
                .DelayedFeeEnabled = True
            End With
            SBG.ProcessCommand2({"ADD_GROUP", "2", "North"}, T)
            SBG.ProcessCommand2({"ADD_USER", "3", "client1", "login1", "pass1", "10.0.0.1", "00:11:22:33:44:01",
                                 CStr(Core.MyParams.Tarifs.Single(Function(X) X.Name = "Home").GUID), CStr(Core.MyParams.Groups.Single.GUID)}, T)
            Dim Client = Core.UsersArray.Single
            Core.AddCash(Client, 150.5D, False, False, "")
            SBG.ProcessCommand2({"SET_USERS_STATE", "7", "True", CStr(Client.Autorize.ShortGUID)}, T)
            ' His agent was there before: the read drops the messages of an agent unseen for 60 days.
            Client.Billing.AgentLastConnectionTime = Now
            Core.SendMessageToAgent(Client, "{\rtf1\ansi\deff0{\fonttbl{\f0 Arial;}}\f0\fs20 Payment {\b 500} received\par}")
            Core.MyParams.UseAgent = True
            Core.SLC.SaveCFG(True)
            SQL("INSERT INTO `cards` (`cardlogin`,`cardpassword`,`cardpar`,`createdate`,`moneytype`,`activator`,`params`,`cardno`,`cardpar2`,`isenabled`) VALUES ('1001','5555',100,NOW(),'0','','',1,0,1)")
            Directory.CreateDirectory(Conf)
            Dim Doc As New Xml.XmlDocument
            Doc.Load(Path.Combine(StartTests.ConfDir, "MikroBILL.xml"))
            Dim Main = Doc.SelectSingleNode("/MikroBill_config/Program").Attributes("MainSettings")
            Dim Values() As String = Split(Main.Value, "||")
            Values(Array.IndexOf(Settings.MainSettingsNames, "MySQLSrv")) = DatabaseSocket
            Values(Array.IndexOf(Settings.MainSettingsNames, "MikroREMOTE_Port")) = "7400"
            Main.Value = Join(Values, "||")
            Doc.Save(Path.Combine(Conf, "MikroBILL.xml"))
        Finally
            RestartTests.StopServer()
            Started.SetValue(Nothing, False)
            Core.NO_START_BG = False
            Core.SILENT_INSTALL_DICT = Nothing
            StartTests.RestoreConfig(Saved)
        End Try
    End Sub

    Friend Shared Function SQL(Query As String) As Object
        Using C As New MySqlConnection("Server=127.0.0.1;Port=3306;Database=" & DatabaseName & ";User ID=billing;Password=billing")
            C.Open()
            Using Cmd As New MySqlCommand(Query, C)
                Return Cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Runs the script with bash in a network namespace of loopback only, with a /var of its own that holds the config
    ''' folder Conf as /var/EldaTor; returns what it printed.
    ''' </summary>
    Friend Shared Function InLoopbackNamespace(Conf As String, Script As String, Seconds As Integer) As String
        Dim Run As New ProcessStartInfo("unshare", "-m -n bash -c ""ip link set lo up; mount -t tmpfs tmpfs /var; mkdir /var/tmp; cp -r " & Conf &
                                        " /var/EldaTor; " & Script.Replace("""", "\""") & """") With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory}
        Using P As Process = Process.Start(Run)
            Dim Output = P.StandardOutput.ReadToEndAsync()
            If Not P.WaitForExit(Seconds * 1000) Then P.Kill()
            Return If(Output.Wait(5000), Output.Result, "")
        End Using
    End Function

    ''' <summary>
    ''' Needs the local MariaDB (README) and root (unshare). The agent logs in as client1 and shows his balance, activates
    ''' the card (the server adds its value), orders the turbo and the promised payment at the costs it shows, shows the
    ''' message waiting for him, sends a help request (a ticket) and is refused with a wrong password (AgentCoreDriver in
    ''' MikroAgent.Tests plays the user).
    ''' </summary>
    <Fact>
    Public Sub AgentWorksAgainstTheCore()
        Dim Home As String = Path.Combine(Path.GetTempPath(), "AgentCoreTests_" & Process.GetCurrentProcess().Id)
        Try
            PrepareCore(Path.Combine(Home, "conf"))
            Dim Values As String = Path.Combine(Home, ".mono", "registry", "CurrentUser", "software", "mikroagent", "values.xml")
            Directory.CreateDirectory(Path.GetDirectoryName(Values))
            File.WriteAllText(Values, "<values><value name=""Config"" type=""string"">127.0.0.1||login1||pass1||0||Internet||Internet||1||0</value></values>")
            Dim Agent As String = GetType(AgentCoreTests).Assembly.GetCustomAttributes(Of AssemblyMetadataAttribute)().First(Function(a) a.Key = "MikroAgentTests").Value
            Dim Shown As String = InLoopbackNamespace(Path.Combine(Home, "conf"), "mono App.exe /svc </dev/null >/dev/null 2>&1 & CORE=$!; HOME=" & Home &
                                                      " MIKROAGENT_JOBS=1001:5555 mono " & Agent & " 2>/dev/null; kill $CORE", 400)

            Dim Lines() As String = Shown.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
            Assert.True(Lines.Length = 12, Shown)
            ' The new core reads the money paid before the restart.
            Dim Balance As Decimal = 150.5D
            Assert.Equal({"login True", "balance " & Balance, "answer Strings(810)", "balance " & (Balance + 100), "turbo 20", "balance " & (Balance + 80),
                          "promised payment 5", "balance " & (Balance + 375), "message Payment 500 received",
                          "answer Strings(1042)", "answer Неправильный логин или пароль!", "login False"}, Lines)
            ' The balance the agent shows is the one the server keeps; the turbo's cost was taken, the promised payment's sum
            ' given less its cost.
            Assert.Equal(Balance + 100, CDec(SQL("SELECT `actball` FROM `moneys` WHERE `actionid` = 2")))
            Assert.Equal(-20D, CDec(SQL("SELECT SUM(`cash`) FROM `moneys` WHERE `value1` = 'Турбо'")))
            Assert.Equal(295D, CDec(SQL("SELECT SUM(`cash`) FROM `moneys` WHERE `value1` = 'Обещанный'")))
            Assert.Equal("login1", SQL("SELECT `activator` FROM `cards` WHERE `cardlogin` = '1001'"))
            Assert.Equal(1L, CLng(SQL("SELECT COUNT(*) FROM `tickets`")))
        Finally
            Try
                Directory.Delete(Home, True)
            Catch
            End Try
        End Try
    End Sub

End Class
