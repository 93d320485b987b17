Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit
Imports ZentaLia
Imports ZentaLia.Tests.ConsoleWindows

''' <summary>
''' A new install's routers from the program's own start: the core's first start on an empty
''' database (App.exe /svc, the wizard's answers given as a silent install), the console's start
''' form Init opening the main window, the tariff "home" made in its lists window, and the
''' routers of the settings window's router list against the RouterOS API stand-in (stubs/RouterOS,
''' user billing, password tik-secret).
''' </summary>
<Collection("Core state")>
Public Class RouterStartTests

    Private Shared ReadOnly Started As FieldInfo = GetType(Core).GetField("CoreStarted", BindingFlags.NonPublic Or BindingFlags.Static)
    Private Shared ReadOnly FirstRun As FieldInfo = GetType(States_BG).GetField("FirstRun", BindingFlags.NonPublic Or BindingFlags.Instance)

    ''' <summary>
    ''' The core's first start, the console's start form and the tariff "home" made in the lists
    ''' window of its main window; then Body on that window thread with the main window, the
    ''' stand-in and its port.
    ''' </summary>
    Private Shared Sub FromTheStart(Body As Action(Of MainForm, RouterOSApi, Integer), Optional Limit As Integer = 150, Optional PaidAfterUse As Boolean = False)
        Dim Api As New RouterOSApi("billing", "tik-secret")
        Dim Port As Integer = Api.Start()
        Dim Saved As String = StartTests.PutConfigAside()
        RestartTests.EmptyDatabase()
        Started.SetValue(Nothing, False)
        GetType(Core).GetField("UsersDB", BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, Nothing)
        Core.SILENT_INSTALL_DICT = New Dictionary(Of Object, Object) From {
            {"db_ip", "127.0.0.1"}, {"db_port", "3306"}, {"db_name", "billing"}, {"db_login", "billing"},
            {"db_pass", "billing"}, {"admin_login", "Admin"}, {"admin_pass", "secret1"}}
        Core.NO_START_BG = True
        Try
            Core.StartCore(True)
            OnWindowThread(Sub()
                               Call New Init().Show()
                               Assert.True(PumpUntil(Function() Not IsNothing(Core.MainFRM) AndAlso Core.MainFRM.Visible), "the start opened no main window")
                               Core.MainFRM.ГруппыToolStripMenuItem.PerformClick()
                               Dim Lists = Opened(Of GRPForm)()
                               Dialog(Of ADD_Tarif)(Sub() Lists.ToolStripButton1.PerformClick(),
                                                    Sub(T)
                                                        T.NameText.Text = "home"
                                                        If PaidAfterUse Then T.PayTime.SelectedIndex = 0
                                                        T.OKButton.PerformClick()
                                                        T.CButton.PerformClick()
                                                    End Sub)
                               Lists.Close()
                               Body(Core.MainFRM, Api, Port)
                           End Sub, Limit)
        Finally
            For Each C In Core.MyParams.ConnectParams.ToList
                C.Enabled = False
                Core.MyParams.ConnectParams.Remove(C)
            Next
            Core.ReFillMikroTiks(0, Core.TikActionInfo.Remove)
            Api.Stop()
            RestartTests.StopServer()
            Started.SetValue(Nothing, False)
            Core.NO_START_BG = False
            Core.SILENT_INSTALL_DICT = Nothing
            StartTests.RestoreConfig(Saved)
        End Try
    End Sub

    ''' <summary>
    ''' The router window of the settings window's router list, worked by Work (a new router
    ''' when Existing is Nothing).
    ''' </summary>
    Private Shared Sub RouterWindow(M As MainForm, Work As Action(Of AddTik), Optional Existing As Settings.Connection = Nothing)
        Dim F = SettingsWindow(M)
        If IsNothing(Existing) Then
            Assert.True(Dialog(Of AddTik)(Sub() F.ToolStripButton4.PerformClick(), Work))
        Else
            F.TiksList.Items.Cast(Of ListViewItem).Single(Function(I) CLng(I.Tag) = Existing.GUID).Selected = True
            Assert.True(Dialog(Of AddTik)(Sub() F.ToolStripButton5.PerformClick(), Work))
        End If
        F.Close()
    End Sub

    Private Shared Sub Fill(W As AddTik, Port As Integer, Pass As String)
        W.MTSrvText.Text = "127.0.0.1"
        W.MTSrvPort.Text = CStr(Port)
        W.MTSrvLogin.Text = "billing"
        W.MTSrvPass.Text = Pass
    End Sub

    ''' <summary>
    ''' A client of the tariff "home" made in the card of the main window's add item (with
    ''' FirstName, a PPP client of any service with that first name).
    ''' </summary>
    Private Shared Sub NewClient(M As MainForm, Name As String, IP As String, Optional StopDate As Date = Nothing, Optional FirstName As String = "")
        M.AddClientMenu.PerformClick()
        Dim Card = Opened(Of AddUsr)()
        If StopDate <> Nothing Then Card.DataText2.Text = CStr(StopDate)
        If FirstName.Length > 0 Then
            Card.FIO1.Text = FirstName
            Card.DialIn_.SelectedIndex = 2
        End If
        Card.NameText.Text = Name
        Card.LoginText.Text = Name
        Card.PassText.Text = "pass-" & Name
        Card.TarifsBOX.Text = "home"
        Card.IpText.Text = IP
        Card.Button1.PerformClick()
        Card.Close()
    End Sub

    ''' <summary>
    ''' A router on the stand-in with "home" ticked, added in the settings window and set up.
    ''' </summary>
    Private Shared Sub AddRouter(M As MainForm, Api As RouterOSApi, Port As Integer)
        RouterWindow(M, Sub(W)
                            Fill(W, Port, "tik-secret")
                            W.TarifsList.Items.Cast(Of ListViewItem).Single(Function(I) I.Text = "home").Checked = True
                            W.OKButton.PerformClick()
                        End Sub)
        Assert.True(PumpUntil(Function() Api.Items("/ip/firewall/nat").Count >= 4, 40), "the router was not set up")
    End Sub

    Private Shared Function InAddressList(Api As RouterOSApi, IP As String) As Boolean
        SyncLock Api.Menus
            Return Api.Items("/ip/firewall/address-list").Exists(Function(I) I.ContainsKey("address") AndAlso I("address") = IP)
        End SyncLock
    End Function

    ''' <summary>
    ''' The router's test in its window: a wrong password is answered with the wrong-login message
    ''' within seconds, the right one with the success message.
    ''' </summary>
    <Fact>
    Public Sub WrongRouterPasswordIsAnswered()
        Dim Wrong As String = Nothing, Right As String = Nothing
        FromTheStart(Sub(M, Api, Port)
                         RouterWindow(M, Sub(W)
                                             Fill(W, Port, "bad")
                                             Dim T0 As Date = Now
                                             Wrong = MessageShown(Sub() W.Button2.PerformClick())
                                             Assert.True((Now - T0).TotalSeconds < 10, "the wrong password was answered late")
                                             W.MTSrvPass.Text = "tik-secret"
                                             Right = MessageShown(Sub() W.Button2.PerformClick())
                                             W.CButton.PerformClick()
                                         End Sub)
                     End Sub)
        Assert.StartsWith("Strings(611)" & vbNewLine & "Strings(917)", Wrong)
        Assert.Equal("Strings(286)", Right)
    End Sub

    ''' <summary>
    ''' A router added with "home" ticked is set up, and two clients of "home" made afterwards in
    ''' the card reach it: their addresses in its address lists. Further full passes add nothing
    ''' to the router: they read back what the earlier passes made.
    ''' </summary>
    <Fact>
    Public Sub ClientsMadeInTheCardReachTheRouter()
        FromTheStart(Sub(M, Api, Port)
                         AddRouter(M, Api, Port)
                         NewClient(M, "client7", "10.24.0.7")
                         NewClient(M, "client8", "10.24.0.8")
                         Assert.True(PumpUntil(Function() InAddressList(Api, "10.24.0.7") And InAddressList(Api, "10.24.0.8"), 40), "the clients did not reach the router")
                         FullPass(Api)
                         FullPass(Api)
                         Dim Before As String = Counts(Api)
                         FullPass(Api)
                         FullPass(Api)
                         Assert.Equal(Before, Counts(Api))
                     End Sub, 300)
    End Sub

    ''' <summary>
    ''' A client of "home" (paid after use) made in the card is switched on: the state pass keeps
    ''' him on at the router.
    ''' </summary>
    <Fact>
    Public Sub NewClientMadeInTheCardIsOn()
        Dim U As User = Nothing
        FromTheStart(Sub(M, Api, Port)
                         AddRouter(M, Api, Port)
                         NewClient(M, "client9", "10.24.0.9")
                         U = Core.UsersArray.Single(Function(X) X.Autorize.Client = "client9")
                         WithStatePass(Sub()
                                           Assert.True(PumpUntil(Function() IsOn(Api, "10.24.0.9"), 40), "the new client is not on at the router")
                                           Assert.False(PumpUntil(Function() Not IsOn(Api, "10.24.0.9"), 15), "the new client went off")
                                       End Sub)
                     End Sub, 300, True)
        Assert.True(U.Autorize.Enabled And U.Billing.StatusON)
    End Sub

    ''' <summary>
    ''' A client stopped from the client menu (the top strip's stop) goes off at the router within
    ''' a pass; started again he is on at once.
    ''' </summary>
    <Fact>
    Public Sub ClientStoppedFromTheMenuGoesOffAndStartedIsOnAtOnce()
        FromTheStart(Sub(M, Api, Port)
                         AddRouter(M, Api, Port)
                         NewClient(M, "client9", "10.24.0.9")
                         Dim U = Core.UsersArray.Single(Function(X) X.Autorize.Client = "client9")
                         M.FillUsersList()
                         M.UsersList.SelectedIndices.Add(0)
                         WithStatePass(Sub()
                                           ' Past the state pass's first run (from it to the next, a change makes no router
                                           ' action) and the client's first 5 s (a change in them runs no unblock check).
                                           Dim Pass = Core.BG_Worker.CheckUserStates_BG
                                           PumpUntil(Function() Not CBool(FirstRun.GetValue(Pass)) And Not U.Billing.ChangeStateNoCreateAction And (Now - U.Billing.CreationDate).TotalSeconds > 5, 30)
                                           M.StopBTN.PerformClick()
                                           Assert.True(PumpUntil(Function() Not IsOn(Api, "10.24.0.9") And Not U.Billing.StatusON, 30), "the stopped client is on")
                                           M.StartBTN.PerformClick()
                                           Assert.True(U.Billing.StatusON, "the started client is not on")
                                           Assert.True(PumpUntil(Function() IsOn(Api, "10.24.0.9"), 15), "the started client is off at the router")
                                       End Sub)
                     End Sub, 300, True)
    End Sub

    ''' <summary>
    ''' A client whose stop date (the card's second date) passes goes off at the router, with
    ''' nobody touching him.
    ''' </summary>
    <Fact>
    Public Sub ClientPastHisStopDateGoesOff()
        FromTheStart(Sub(M, Api, Port)
                         AddRouter(M, Api, Port)
                         NewClient(M, "client9", "10.24.0.9", Now.AddSeconds(20))
                         WithStatePass(Sub()
                                           Assert.True(PumpUntil(Function() IsOn(Api, "10.24.0.9"), 15), "the client is off before his stop date")
                                           Assert.True(PumpUntil(Function() Not IsOn(Api, "10.24.0.9"), 45), "the client is on past his stop date")
                                       End Sub)
                     End Sub, 300, True)
    End Sub

    ''' <summary>
    ''' Body with the core's state loop running (States_BG.GO, as the background start runs it:
    ''' its pass works out each client's state from his on/off flag, dates and balance).
    ''' </summary>
    Private Shared Sub WithStatePass(Body As Action)
        Dim StateLoop As New Threading.Thread(AddressOf Core.BG_Worker.CheckUserStates_BG.GO) With {.IsBackground = True}
        ' The pass waits for the database worker's first round (not started here).
        Core.MyParams.DB_To_Money_initialized2 = True
        StateLoop.Start()
        Try
            Body()
        Finally
            StateLoop.Abort()
            StateLoop.Join()
        End Try
    End Sub

    ''' <summary>
    ''' The client's address is on at the router: enabled in the on clients' list, disabled in
    ''' the off clients' list.
    ''' </summary>
    Private Shared Function IsOn(Api As RouterOSApi, IP As String) As Boolean
        SyncLock Api.Menus
            Dim Items = Api.Items("/ip/firewall/address-list").Where(Function(I) I.ContainsKey("address") AndAlso I("address") = IP).ToList
            Return Items.Exists(Function(I) I("list") = "MikroBill_Users" And I("disabled") = "false") And
                Items.Exists(Function(I) I("list") = "MikroBill_OFF_Users" And I("disabled") = "true")
        End SyncLock
    End Function

    ''' <summary>
    ''' A full pass of the router sync, asked for as a change of the router asks for it, waited for
    ''' until it has read the router's billing address lists and sent what it found missing.
    ''' </summary>
    Private Shared Sub FullPass(Api As RouterOSApi)
        Dim Reads As Func(Of Integer) = Function()
                                            SyncLock Api.Sentences
                                                Return Api.Sentences.Where(Function(S) S.Contains("?>list=MikroBILL ")).Count
                                            End SyncLock
                                        End Function
        Dim Before As Integer = Reads()
        Dim Tik = Core.MyParams.MTikObjects.Single
        Assert.True(PumpUntil(Function()
                                  If Not Tik.MT_Sync.SyncStarted Then Tik.NeedToSync = True
                                  Return Reads() > Before
                              End Function, 60), "no full pass")
        PumpUntil(Function() False, 10)
    End Sub

    ''' <summary>
    ''' The counts of the router's address-list items, filter and NAT rules and simple queues.
    ''' </summary>
    Private Shared Function Counts(Api As RouterOSApi) As String
        SyncLock Api.Menus
            Return String.Join(" ", {"/ip/firewall/address-list", "/ip/firewall/filter", "/ip/firewall/nat", "/queue/simple"}.Select(Function(L) Api.Items(L).Count))
        End SyncLock
    End Function

    ''' <summary>
    ''' After a restart (App.exe /svc on the configuration the console saved) the router is
    ''' logged in to and read again.
    ''' </summary>
    <Fact>
    Public Sub RouterIsAskedAgainAfterARestart()
        Dim P As Process = Nothing
        Try
            FromTheStart(Sub(M, Api, Port)
                             AddRouter(M, Api, Port)
                             ' The restarted server's internet check asks this machine.
                             Core.MyParams.PingCheckURL = "http://127.0.0.1/generate_204"
                             Core.MyParams.PingCheckHost = "127.0.0.1"
                             Core.MyParams.PingCheckIP = "127.0.0.1"
                             Core.SLC.SaveCFG(True)
                             Dim C = Core.MyParams.ConnectParams.Single
                             C.Enabled = False
                             Core.ReFillMikroTiks(C.GUID, Core.TikActionInfo.Edit)
                             RestartTests.StopServer()
                             SyncLock Api.Sentences
                                 Api.Sentences.Clear()
                             End SyncLock
                             P = StartTests.StartCoreProcess()
                             P.StandardInput.Close()
                             Assert.True(PumpUntil(Function()
                                                       SyncLock Api.Sentences
                                                           Return Api.Sentences.Contains("/ip/firewall/nat/print")
                                                       End SyncLock
                                                   End Function, 90), "the restarted server did not ask the router")
                         End Sub)
        Finally
            StartTests.StopCoreProcess(P)
        End Try
    End Sub

    ''' <summary>
    ''' The router's tariff, kept in the configuration, is ticked in the router's edit window
    ''' after the configuration is read again.
    ''' </summary>
    <Fact>
    Public Sub RouterTariffStaysTickedInItsEditWindow()
        Dim Ticked As Boolean = False
        FromTheStart(Sub(M, Api, Port)
                         AddRouter(M, Api, Port)
                         Core.SLC.SaveCFG(True)
                         RestartTests.StopServer()
                         Core.SLC.ReadCFG()
                         RouterWindow(M, Sub(W)
                                             Ticked = W.TarifsList.Items.Cast(Of ListViewItem).Single(Function(I) I.Text = "home").Checked
                                             W.CButton.PerformClick()
                                         End Sub, Core.MyParams.ConnectParams.Single)
                     End Sub)
        Assert.True(Ticked, "home is not ticked")
    End Sub

    ''' <summary>
    ''' A new install starts with the router commands a pass and the database sync interval the
    ''' settings window accepts.
    ''' </summary>
    <Fact>
    Public Sub NewInstallStartsWithIntervalsTheSettingsWindowAccepts()
        FromTheStart(Sub(M, Api, Port)
                         Dim F = SettingsWindow(M)
                         Assert.Equal("10", F.CMDsPerTick.Text)
                         Assert.NotEqual(Core.Bad_Data_Color, F.CMDsPerTick.ForeColor)
                         Assert.Equal("10", F.DSNt.Text)
                         Assert.NotEqual(Core.Bad_Data_Color, F.DSNt.ForeColor)
                         F.Close()
                     End Sub)
    End Sub

    ''' <summary>
    ''' A client of "home" added through the API (ADD_USER of an API terminal, as the library
    ''' sends it), who gets a PPP secret at the router.
    ''' </summary>
    Private Shared Sub ApiClient(Optional Name As String = "Kuznetsov Kuzma", Optional Login As String = "kuzm04", Optional IP As String = "10.24.0.14")
        Dim T = RestartTests.ApiTerminal(Core.MyParams.CashiersList.Single(Function(C) C.CashierLogin = "Admin"))
        Dim Home = Core.MyParams.Tarifs.Single(Function(X) X.Name = "home")
        Call New ServiceBG().ProcessCommand2({"ADD_USER", "1", Name, Login, "pass04", IP, "", CStr(Home.GUID), "0"}, T)
    End Sub

    Private Shared Function Secrets(Api As RouterOSApi) As Integer
        SyncLock Api.Menus
            Return Api.Items("/ppp/secret").Count
        End SyncLock
    End Function

    ''' <summary>
    ''' PPP secrets over two full passes: the API's client and a PPP client of the card with his
    ''' first name keep one each, set no more; a third client, removed (the server's REMOVE_USER,
    ''' which the client menu and the API send), loses his; a secret made by hand at the router,
    ''' without the program's marker, stays.
    ''' </summary>
    <Fact>
    Public Sub RemovedClientsSecretGoesAndTheOthersStayOverFullPasses()
        FromTheStart(Sub(M, Api, Port)
                         AddRouter(M, Api, Port)
                         ApiClient()
                         NewClient(M, "Petrov", "10.24.0.15", FirstName:="Petr")
                         ApiClient("Smirnov Semen", "smir06", "10.24.0.16")
                         Assert.True(PumpUntil(Function() Secrets(Api) = 3, 40), "the clients got no secrets")
                         Api.Item("/ppp/secret", "name", "office", "password", "office1", "comment", "office router", "dynamic", "false", "disabled", "false")
                         Dim Smirnov = Core.UsersArray.Single(Function(U) U.Autorize.Login = "smir06")
                         Call New ServiceBG().ProcessCommand2({"REMOVE_USER", "2", CStr(Smirnov.Autorize.ShortGUID), ""}, RestartTests.ApiTerminal(Core.MyParams.CashiersList.Single(Function(C) C.CashierLogin = "Admin")))
                         SyncLock Api.Sentences
                             Api.Sentences.Clear()
                         End SyncLock
                         FullPass(Api)
                         FullPass(Api)
                         Dim Kept As String()
                         SyncLock Api.Menus
                             Assert.Equal({"Petrov", "kuzm04", "office"}, Api.Items("/ppp/secret").Select(Function(I) I("name")).OrderBy(Function(N) N, StringComparer.Ordinal).ToArray)
                             Kept = Api.Items("/ppp/secret").Where(Function(I) I("name") <> "office").Select(Function(I) I(".id")).ToArray
                         End SyncLock
                         SyncLock Api.Sentences
                             Assert.Contains("/ppp/secret/print", Api.Sentences)
                             Assert.DoesNotContain(Api.Sentences, Function(S) Kept.Any(Function(Id) S.StartsWith("/ppp/secret/set =.id=" & Id & " ")) And S.Contains(" =comment="))
                         End SyncLock
                     End Sub, 300)
    End Sub

    ''' <summary>
    ''' The router work of the API's add (his ARP entry among it) logs no error.
    ''' </summary>
    <Fact>
    Public Sub ApiClientsRouterWorkLogsNoError()
        Dim Errors As String() = Nothing
        FromTheStart(Sub(M, Api, Port)
                         AddRouter(M, Api, Port)
                         SyncLock Core.MyParams.ErrorsStack
                             Core.MyParams.ErrorsStack.Clear()
                         End SyncLock
                         ApiClient()
                         Assert.True(PumpUntil(Function() Secrets(Api) = 1, 40), "the client got no secret")
                         PumpUntil(Function() False, 5)
                         SyncLock Core.MyParams.ErrorsStack
                             Errors = Core.MyParams.ErrorsStack.ToArray
                         End SyncLock
                     End Sub, 300)
        Assert.Empty(Errors)
    End Sub

End Class
