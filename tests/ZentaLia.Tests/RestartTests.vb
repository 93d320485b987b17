Imports System.IO
Imports MySqlConnector
Imports Xunit
Imports ZentaLia

''' <summary>
''' What the server holds survives a restart: the headless core started in process on a new
''' database is given tariffs, a group and clients through its own add path, saves, and a fresh
''' read of the same config and database finds them all.
''' </summary>
<Collection("Core state")>
Public Class RestartTests

    ''' <summary>
    ''' Drops every table of the local database "billing", so the first start creates them again.
    ''' </summary>
    Friend Shared Sub EmptyDatabase()
        Using C As New MySqlConnection("Server=127.0.0.1;Port=3306;Database=billing;User ID=billing;Password=billing")
            C.Open()
            Dim Tables As New List(Of String)
            Using Cmd As New MySqlCommand("SELECT table_name FROM information_schema.tables WHERE table_schema = 'billing'", C)
                Using R = Cmd.ExecuteReader
                    While R.Read
                        Tables.Add(R.GetString(0))
                    End While
                End Using
            End Using
            For Each T In Tables
                Using Cmd As New MySqlCommand("DROP TABLE `" & T & "`", C)
                    Cmd.ExecuteNonQuery()
                End Using
            Next
        End Using
    End Sub

    ''' <summary>
    ''' An API terminal logged on as the cashier: what the server answers stays in its CMD_Stack.
    ''' </summary>
    Friend Shared Function ApiTerminal(Cashier As Settings.CashierInfo) As Settings.ConnectedTerminalInfo
        Return New Settings.ConnectedTerminalInfo(Nothing, Cashier.GUID) With {.HandShake = True, .GoodLogin = True, .ParentCashierGUID = Cashier.GUID, .ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine}
    End Function

    ''' <summary>
    ''' Stops the console/API server the configuration's read started (its listener, transport and
    ''' client-state threads), as the end of the process would.
    ''' </summary>
    Friend Shared Sub StopServer()
        If IsNothing(ServiceBG_Core.SVCc) Then Exit Sub
        ServiceBG_Core.SVCc.NeedToRestart = True
        ServiceBG_Core.SVCc.NeedToRestart2 = True
        Core.SVC_Connector_Thread.Join(10000)
        Core.SVC_Connector_Thread2.Join(10000)
        Core.SVC_States_Thread_Obj.BreakStatesThread = True
        Core.SVC_States_Thread.Join(10000)
    End Sub

    ''' <summary>
    ''' The first start of the core on an empty database (the wizard's answers given as a silent
    ''' install; its background workers left off).
    ''' </summary>
    Friend Shared Sub NewInstall()
        EmptyDatabase()
        ' A start run by an earlier test leaves the core marked started.
        GetType(Core).GetField("CoreStarted", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).SetValue(Nothing, False)
        Core.SILENT_INSTALL_DICT = New Dictionary(Of Object, Object) From {
            {"db_ip", "127.0.0.1"}, {"db_port", "3306"}, {"db_name", "billing"}, {"db_login", "billing"},
            {"db_pass", "billing"}, {"admin_login", "Admin"}, {"admin_pass", "secret1"}}
        Core.NO_START_BG = True
        Core.StartCore(True)
    End Sub

    ''' <summary>
    ''' The end of NewInstall's core: its server stopped, the config folder put aside brought back.
    ''' </summary>
    Friend Shared Sub EndNewInstall(Saved As String)
        StopServer()
        Core.NO_START_BG = False
        Core.SILENT_INSTALL_DICT = Nothing
        StartTests.RestoreConfig(Saved)
    End Sub

    ''' <summary>
    ''' The core's first balance read: a pass of its SQL worker (the queue, then the balances).
    ''' </summary>
    Friend Shared Sub FirstBalanceRead()
        Dim Worker As New SQL_BG2
        Dim DB As New SQL("", , , , True, , , , True, , 0)
        Worker.Action2(DB)
        GetType(SQL_BG2).GetMethod("Action", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Worker, {DB})
        DB.ConnectionClose()
    End Sub

    ''' <summary>
    ''' Needs the local MariaDB (README). A first start of the core on an empty database (the
    ''' wizard's answers given as a silent install; its background workers left off), then two
    ''' tariffs, a group and three clients added by an API terminal of the wizard's administrator,
    ''' the server's save, and a fresh read of the config and the database: every client is
    ''' there with its tariff and group.
    ''' </summary>
    <Fact>
    Public Sub TariffsGroupAndClientsAddedAreThereAfterARestart()
        Dim Saved As String = StartTests.PutConfigAside()
        Try
            NewInstall()

            Dim Admin = Core.MyParams.CashiersList.Single(Function(C) C.CashierLogin = "Admin")
            Dim SBG As New ServiceBG
            Dim T = ApiTerminal(Admin)
            SBG.ProcessCommand2({"ADD_TARIFF", "1", "Home", "0", "0", "10240", "10240", "0", "0", "1", "10", "0", "0", "1"}, T)
            SBG.ProcessCommand2({"ADD_TARIFF", "2", "Office", "0", "0", "20480", "20480", "0", "0", "1", "20", "0", "0", "1"}, T)
            SBG.ProcessCommand2({"ADD_GROUP", "3", "North"}, T)
            Dim Home = Core.MyParams.Tarifs.Single(Function(X) X.Name = "Home")
            Dim Office = Core.MyParams.Tarifs.Single(Function(X) X.Name = "Office")
            Dim North = Core.MyParams.Groups.Single(Function(X) X.Name = "North")
            SBG.ProcessCommand2({"ADD_USER", "4", "client1", "login1", "pass1", "10.0.0.1", "00:11:22:33:44:01", CStr(Home.GUID), CStr(North.GUID)}, T)
            SBG.ProcessCommand2({"ADD_USER", "5", "client2", "login2", "pass2", "10.0.0.2", "00:11:22:33:44:02", CStr(Home.GUID), CStr(North.GUID)}, T)
            SBG.ProcessCommand2({"ADD_USER", "6", "client3", "login3", "pass3", "10.0.0.3", "00:11:22:33:44:03", CStr(Office.GUID), CStr(North.GUID)}, T)
            Assert.Equal(3, Core.UsersArray.Count)
            ' A payment to client1, and a router as the routers window sends it (switched off: no connection is tried).
            Core.AddCash(Core.UsersArray.Single(Function(U) U.Autorize.Client = "client1"), 150.5D, False, False, "")
            SBG.ProcessCommand2({"ADD_MIKROTIK", "<MikroTikItem GUID=""424242"" Comment=""Core router"" IP=""127.0.0.1"" Port=""8728"" Login=""admin"" Enabled=""False"" />"}, T)
            ' The SMS settings as the settings window sends them (an alert text, the send hours,
            ' the minimum sum, a prefix, one text for all languages off, a start text), and a
            ' cashier group edited.
            Dim SMS = Split("SET_SMS_PARAMS" & ChrW(1) & Core.SMSParamsText(), ChrW(1))
            SMS(8) = "Pay soon" & vbCrLf & "%SUMM%" & SMS(8).Substring(SMS(8).IndexOf("/|\")) : SMS(14) = "9" : SMS(15) = "21" : SMS(32) = CStr(2.5) : SMS(29) = "+7" : SMS(68) = "0"
            SMS(61) = "Welcome" & SMS(61).Substring(SMS(61).IndexOf("/|\"))
            SBG.ProcessCommand2(SMS, T)
            Dim CGroup As New Settings.CashierGroupInfo With {.GUID = 4242, .Name = "Operators", .Comment = "night shift", .UseAPI_Engine = True}
            CGroup.LinkedObjects.Add(Home.GUID)
            SBG.ProcessCommand2({"EDIT_CASHIER_GROUP", Core.SLC3.GetCashierGroupXMLstring(CGroup).Trim}, T)
            ' A statement of the SQL queue with values waits in the configuration.
            Core.SendMoneyOfDay(Core.UsersArray(0))
            Core.SLC.SaveCFG(True)

            ' The save keeps the clients in the database (users_list), not in the file: the read
            ' after the restart takes them from there.
            Dim Conf As New Xml.XmlDocument
            Conf.Load(Path.Combine(StartTests.ConfDir, "MikroBILL.xml"))
            Assert.Equal(0, Conf.SelectNodes("/MikroBill_config/Users/UserItem").Count)
            ' A tariff and a group added after that save, just before the stop.
            SBG.ProcessCommand2({"ADD_TARIFF", "8", "Late", "0", "0", "10240", "10240", "0", "0", "1", "10", "0", "0", "1"}, T)
            SBG.ProcessCommand2({"ADD_GROUP", "9", "South"}, T)

            ' The key of the database's encrypted objects, made at the first start.
            Dim ObjectsKey As String = Core.MyParams.DB_Key
            Assert.Equal(16, Convert.FromBase64String(ObjectsKey).Length)

            StopServer()
            Core.CreateParams(True)
            Core.SLC.ReadCFG()
            Assert.Equal(ObjectsKey, Core.MyParams.DB_Key)
            Assert.Equal({"Home", "Office", "Late"}, Core.MyParams.Tarifs.Select(Function(X) X.Name).Where(Function(N) N = "Home" Or N = "Office" Or N = "Late").ToArray)
            Assert.Equal({"Core router 127.0.0.1:8728"}, Core.MyParams.ConnectParams.Select(Function(C) C.Comment & " " & C.IP & ":" & C.Port).ToArray)
            Assert.Equal({"North", "South"}, Core.MyParams.Groups.Select(Function(X) X.Name).ToArray)
            Dim Clients = Core.UsersArray.OrderBy(Function(U) U.Autorize.Client).ToList
            Assert.Equal({"client1", "client2", "client3"}, Clients.Select(Function(U) U.Autorize.Client).ToArray)
            Assert.Equal({"Home", "Home", "Office"}, Clients.Select(Function(U) U.Billing.Tarif.Name).ToArray)
            Assert.Equal({"North", "North", "North"}, Clients.Select(Function(U) U.Billing.Group.Name).ToArray)
            Assert.Equal({"10.0.0.1", "10.0.0.2", "10.0.0.3"}, Clients.Select(Function(U) U.Autorize.IP_MAC(0).IP).ToArray)
            ' Its values come back with their types (the day a date, as the column takes it).
            Dim Queued = Core.MyParams.SQL_Delayed_Requests0.Where(Function(R) R.SQLtext.Contains("`moneyofday`")).ToList
            Assert.NotEmpty(Queued)
            Assert.All(Queued, Sub(R) Assert.Equal(CObj(Today), R.Values(1)))
            ' The core's first balance read (a pass of its SQL worker: the queue, then the balances) takes each
            ' client's balance from his latest moneys row.
            FirstBalanceRead()
            Assert.Equal({150.5F, 0F, 0F}, Clients.Select(Function(U) U.Billing.Money).ToArray)
            With Core.MyParams.SMSInformer
                Assert.Equal("Pay soon" & vbCrLf & "%SUMM%", .SMSInformerTextCash(0))
                Assert.Equal({9, 21, 2.5F}, {.SendStartHour, .SendStopHour, .MinSMSsumm})
                Assert.Equal({"Welcome", False}, {.StartClientSMSText(0), .AllLanguagesOneText})
            End With
            Assert.Equal("+7", Core.MyParams.SMS_Tel_RemovePrefix)
            Dim KeptGroup = Core.MyParams.CashierGroups.Single
            Assert.Equal({"4242", "Operators", "night shift", "True"}, {CStr(KeptGroup.GUID), KeptGroup.Name, KeptGroup.Comment, CStr(KeptGroup.UseAPI_Engine)})
            Assert.Equal({Home.GUID}, KeptGroup.LinkedObjects)

            ' The administrator's client list (GET_USERS) holds them: his tariffs reach him through
            ' his groups.
            Dim T2 = ApiTerminal(Core.MyParams.CashiersList.Single(Function(C) C.CashierLogin = "Admin"))
            SBG.ProcessCommand2({"GET_USERS", "7"}, T2)
            Dim Answer As String = Nothing
            Dim Till = Now.AddSeconds(10)
            Do While IsNothing(Answer) And Now < Till
                Threading.Thread.Sleep(50)
                SyncLock T2.CMD_Stack
                    Answer = T2.CMD_Stack.Select(Function(C) C.CMD).FirstOrDefault(Function(C) Not IsNothing(C) AndAlso C.StartsWith("WAITER" & ChrW(1) & "7" & ChrW(1)))
                End SyncLock
            Loop
            Assert.NotNull(Answer)
            Assert.All({"client1", "client2", "client3"}, Sub(Name) Assert.Contains(Name, Answer))

            ' A console's logon gets the server's settings, plugins, SMS settings and the clients
            ' open in other consoles.
            Dim Console = New Settings.ConnectedTerminalInfo(Nothing, T2.ParentCashierGUID) With {.HandShake = True, .ParentCashierGUID = T2.ParentCashierGUID, .ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.MikroREMOTE}
            SBG.SendInit(Console, True, Console.ParentCashier)
            Dim Sent As List(Of String)
            SyncLock Console.CMD_Stack
                Sent = Console.CMD_Stack.Select(Function(C) Split(C.CMD, ChrW(1))(0)).ToList
            End SyncLock
            Assert.All({"SET_PARAMS", "GOOD_LOGIN", "PLUGINS_LIST", "SMS_PARAMS", "SET_TEMP_USERS"}, Sub(Verb) Assert.Contains(Verb, Sent))
        Finally
            EndNewInstall(Saved)
        End Try
    End Sub

    ''' <summary>
    ''' A client added through the API after a save that kept the clients in the file too (the
    ''' three-hourly copy, the first save of a start) is there after a restart made before the next
    ''' save: the start reads the clients from the database, where the add was written at once.
    ''' </summary>
    <Fact>
    Public Sub ClientAddedAfterASaveOfTheClientsInTheFileIsThereAfterARestart()
        Dim Saved As String = StartTests.PutConfigAside()
        Try
            NewInstall()
            Dim SBG As New ServiceBG
            Dim T = ApiTerminal(Core.MyParams.CashiersList.Single(Function(C) C.CashierLogin = "Admin"))
            SBG.ProcessCommand2({"ADD_USER", "1", "client1", "login1", "pass1", "10.0.0.1", "", CStr(Core.MyParams.Tarifs(0).GUID), "0"}, T)
            Core.MyParams.LastUsersBackup = Date.MinValue
            Core.SLC.SaveCFG(True)
            SBG.ProcessCommand2({"ADD_USER", "2", "client2", "login2", "pass2", "10.0.0.2", "", CStr(Core.MyParams.Tarifs(0).GUID), "0"}, T)
            StopServer()
            Core.CreateParams(True)
            Core.SLC.ReadCFG()
            Assert.Equal({"client1", "client2"}, Core.UsersArray.Select(Function(U) U.Autorize.Client).OrderBy(Function(N) N).ToArray)
        Finally
            EndNewInstall(Saved)
        End Try
    End Sub

    ''' <summary>
    ''' The three-hourly full backup made by a save that would put the clients in the database
    ''' alone (the file's own three-hourly copy of them was made since) holds the clients, as
    ''' does the configuration file it copies.
    ''' </summary>
    <Fact>
    Public Sub ThreeHourlyFullBackupHoldsTheClients()
        Dim Saved As String = StartTests.PutConfigAside()
        Try
            NewInstall()
            Dim U As New User
            U.Autorize.Login = "backup3h"
            Core.UsersArray.Add(U)
            Core.MyParams.LastUsersBackup = Now
            Core.ForcedUsersBackUpDate = Now.AddHours(-4)
            Core.SLC.SaveCFG(True)
            Dim Backup As String = Directory.GetFiles(Path.Combine(Core.ConfPath, "Backup"), "*_Time_*").OrderBy(Function(F) File.GetLastWriteTime(F)).Last
            For Each F In {Core.MyParams.ConfFile, Backup}
                Dim Doc As New Xml.XmlDocument
                Doc.Load(F)
                Assert.Equal(1, Doc.SelectNodes("//Users/UserItem").Count)
            Next
        Finally
            EndNewInstall(Saved)
        End Try
    End Sub

    ''' <summary>
    ''' A read of the configuration while the console/API server runs (a restore's) leaves one
    ''' server: the running one ends and a new one serves the port; a later restart (an import's)
    ''' reaches that one and moves it to the port set since.
    ''' </summary>
    <Fact>
    Public Sub AReadWithTheServerRunningLeavesOneServerThatARestartMoves()
        Dim Saved As String = StartTests.PutConfigAside()
        Try
            NewInstall()
            Dim Port As Integer = StartTests.FreePort()
            Core.MyParams.MikroREMOTE_Port = Port
            Core.SLC.SaveCFG(True)
            Dim First As Threading.Thread = Core.SVC_Connector_Thread
            Core.SLC.ReadCFG()
            Assert.True(First.Join(5000), "the running server did not end")
            Assert.True(MyConfigTests.PumpUntil(Function() Listens(Port)), "the port is not served")
            Core.MyParams.MikroREMOTE_Port = StartTests.FreePort()
            Core.RestartMikroREMOTEserver()
            Assert.True(MyConfigTests.PumpUntil(Function() Listens(Core.MyParams.MikroREMOTE_Port)), "the new port is not served")
            Assert.False(Listens(Port), "the old port is still served")
        Finally
            EndNewInstall(Saved)
        End Try
    End Sub

    Private Shared Function Listens(Port As Integer) As Boolean
        Try
            Using C As New Net.Sockets.TcpClient("127.0.0.1", Port)
                Return True
            End Using
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' A new install's export of the web's work parameters (the database sync's pass) ends: its
    ''' list of proposed free logins is made of logins of the install's length.
    ''' </summary>
    <Fact>
    Public Sub NewInstallsWorkparamsExportEnds()
        Dim Saved As String = StartTests.PutConfigAside()
        Try
            NewInstall()
            Dim DB As New SQL("", , , , True, , , , True, , 0)
            Dim Export = Threading.Tasks.Task.Run(Sub() Core.NW.ExportWorkparams2(DB))
            Assert.True(Export.Wait(30000), "the export did not end")
            DB.ConnectionClose()
        Finally
            EndNewInstall(Saved)
        End Try
    End Sub

End Class
