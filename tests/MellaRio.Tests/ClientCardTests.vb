Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports System.Windows.Forms
Imports MySqlConnector
Imports Xunit

''' <summary>
''' The client card (AddUsr) and the client group window (AddUserGroup) of the console, driven
''' through their own handlers, against the server's terminal dispatcher (003's ServiceBG) on a
''' loopback socket: the console logs on as its login form does and opens its main window.
''' </summary>
Public Class ClientCardTests

    ''' <summary>
    ''' A server as a start leaves it (its record format, fee worker and database) that
    ''' knows the cashier "kassa" (every right), the tariffs "Home" and "Office" and the group "Flat",
    ''' which the cashier may use; it serves one terminal.
    ''' </summary>
    Private Shared Function StartServer() As Integer
        Global.Core.CreateParams(False)
        Global.Core.SLC = New Global.ZentaLia.SaveLoadCore
        Global.Core.SLC2 = New Global.ZentaLia.SaveLoadCore2
        Global.Core.SLC3 = New Global.ZentaLia.SaveLoadCore3
        Global.Core.Ver = 999
        Global.Core.BG_Fee = New Global.ZentaLia.FeeMonitor
        With Global.Core.MyParams
            .UseMySQL = True
            .MySQLSrv = "127.0.0.1" : .MySQL_Port = 3306 : .MySQL_DB_Name = "billing" : .MySQL_Login = "billing" : .MySQL_Pass = "billing"
        End With
        Dim Rights = String.Join("||", Enumerable.Repeat("True", 100))
        Dim Cashier As New Global.ZentaLia.Settings.CashierInfo("kassa", "pass1", Rights, New List(Of String), "", 557, "", "", New List(Of ULong), New List(Of ULong), 0, 0, Nothing)
        Global.Core.MyParams.CashiersList.Add(Cashier)
        For Each Name In {"Home", "Office"}
            Dim T As New Global.ZentaLia.Settings.TarifInfo(Name, 0, "300", Global.ZentaLia.Settings.TarifInfo.TariffPaymentType.Everymonth, False, 0, False, 0) With {.GUID = 0}
            Global.Core.MyParams.Tarifs.Add(T)
            Cashier.CashierGroups.Add(CStr(T.GUID))
        Next
        Dim G As New Global.ZentaLia.Settings.GroupInfo("Flat", 0, "", 0, 0)
        Global.Core.MyParams.Groups.Add(G)
        Cashier.CashierGroups.Add(CStr(G.GUID))
        Cashier.ProcessCashierGroups()
        Dim L As New TcpListener(IPAddress.Loopback, 0)
        L.Start()
        Dim Srv As New Thread(Sub()
                                  Dim T As New Global.ZentaLia.Settings.ConnectedTerminalInfo(L.AcceptTcpClient(), 79) With {.ConnectTime = Now}
                                  L.Stop()
                                  ' the terminals the server's pushes (CheckResend) go to
                                  SyncLock Global.ZentaLia.ServiceBG_Core.ConnectedTerminals
                                      Global.ZentaLia.ServiceBG_Core.ConnectedTerminals.Clear()
                                      Global.ZentaLia.ServiceBG_Core.ConnectedTerminals.Add(T)
                                  End SyncLock
                                  Dim SBG As New Global.ZentaLia.ServiceBG With {.DSTterminal = T}
                                  SBG.GoTCPTransport2()
                              End Sub) With {.IsBackground = True}
        Srv.Start()
        Return CType(L.LocalEndpoint, IPEndPoint).Port
    End Function

    Private Const DB As String = "server=127.0.0.1;Port=3306;DATABASE=billing;user=billing;PASSWORD=billing"

    ''' <summary>
    ''' The tables a test reads and writes (the card's and the server's unless named: addresses, payments, tickets),
    ''' made from the schema files beside the program when the database lacks them.
    ''' </summary>
    Friend Shared Sub EnsureTables(ParamArray Tables As String())
        Using Con As New MySqlConnection(DB)
            Con.Open()
            For Each Table In If(Tables.Length > 0, Tables, {"toponyms", "moneys", "tickets"})
                Dim Schema = IO.File.ReadAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "sql", If(Table = "moneys", "base_tables.sql", "tables_from_code.sql")))
                Dim Start = Schema.IndexOf("CREATE TABLE IF NOT EXISTS `" & Table & "`")
                Call New MySqlCommand(Schema.Substring(Start, Schema.IndexOf(";", Start) - Start), Con).ExecuteNonQuery()
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Pumps the window messages until Done holds or Seconds have passed.
    ''' </summary>
    Private Shared Function WaitFor(Done As Func(Of Boolean), Optional Seconds As Integer = 30) As Boolean
        Dim Till = Now.AddSeconds(Seconds)
        Do Until Done()
            If Now > Till Then Return False
            Application.DoEvents()
            Thread.Sleep(10)
        Loop
        Return True
    End Function

    ''' <summary>
    ''' The console logged on as its login form logs on: the connector, then the main window once
    ''' the server's cashier list names the cashier, with the server's tariffs and groups.
    ''' </summary>
    Private Shared Sub Logon()
        EnsureTables()
        Dim Port = StartServer()
        MellaRio.Core.CreateParams()
        MellaRio.Core.InitStrings()
        MellaRio.Core.MainFRM = Nothing
        MellaRio.Core.MainLoginForm = New MellaRio.MainLogin
        Dim Handle = MellaRio.Core.MainLoginForm.Handle
        MellaRio.Core.Service_Login = "kassa"
        MellaRio.Core.SVC_Connector = New MellaRio.ServiceConnector("127.0.0.1", Port, "kassa", "pass1", GetType(MellaRio.ServiceConnector_Core))
        MellaRio.Core.SVC_Connector.Connect()
        ' The database the console reads its tickets, payments and payment systems from; a saved
        ' card is not filled with new credentials for the next client.
        With MellaRio.Core.MyParams
            .MySQLSrv = "127.0.0.1" : .MySQL_Port = 3306 : .MySQL_DB_Name = "billing" : .MySQL_Login = "billing" : .MySQL_Pass = "billing"
            .BillParams.GenCrendals = False
            .BillParams.GenCrendalsIP = False
        End With
        Assert.True(WaitFor(Function() Not IsNothing(MellaRio.Core.MainFRM) AndAlso MellaRio.Core.MyParams.Tarifs.Exists(Function(T) T.Name = "Office") AndAlso MellaRio.Core.MyParams.Groups.Count = 1))
    End Sub

    Private Shared Sub Logoff()
        MellaRio.Core.SVC_Connector.Disposed = True
        MellaRio.Core.SVC_Connector.Close()
        MellaRio.Core.MainFRM.Dispose()
        MellaRio.Core.MainFRM = Nothing
        MellaRio.Core.MainLoginForm.Dispose()
        MellaRio.Core.MainLoginForm = Nothing
        MellaRio.Core.MyCashier = Nothing
    End Sub

    Private Shared Function ServerClient(Login As String) As Global.ZentaLia.User
        SyncLock Global.Core.UsersArray
            Return Global.Core.UsersArray.Find(Function(U) U.Autorize.Login = Login)
        End SyncLock
    End Function

    ''' <summary>
    ''' A new client's card, filled and saved (OK); it stays open for the next client.
    ''' </summary>
    Private Shared Function AddThroughCard(Name As String, Login As String) As MellaRio.AddUsr
        Dim Card As New MellaRio.AddUsr With {.Tag = 0}
        Card.Show()
        Application.DoEvents()
        Card.NameText.Text = Name
        Card.LoginText.Text = Login
        Card.PassText.Text = "pw123"
        Card.TarifsBOX.Text = "Home"
        Card.GroupsBOX.Text = "Flat"
        Card.IpText.Text = "10.1.1.5"
        Card.MobTel.Text = "+79001234567"
        Card.DOG.Text = "1001"
        Card.OkButtonMain.PerformClick()
        Return Card
    End Function

    ''' <summary>
    ''' A client added through the card (the card closed after), as the server holds it.
    ''' </summary>
    Private Shared Function AddedClient(Name As String, Login As String) As Global.ZentaLia.User
        AddThroughCard(Name, Login).Dispose()
        Assert.True(WaitFor(Function() Not IsNothing(ServerClient(Login))))
        Return ServerClient(Login)
    End Function

    ''' <summary>
    ''' The card the main window opens for the console's client of this login (edit mode).
    ''' </summary>
    Private Shared Function OpenCard(Login As String) As MellaRio.AddUsr
        MellaRio.Core.MainFRM.EditUSR({MellaRio.Core.UsersArray.FindIndex(Function(U) U.Autorize.Login = Login)})
        Dim Card = Application.OpenForms.OfType(Of MellaRio.AddUsr).Single(Function(F) F.Tag = 1)
        Application.DoEvents()
        Return Card
    End Function

    <Fact>
    Public Sub NewClientSavedThroughTheCardReachesTheServer()
        Logon()
        Try
            Dim Card = AddThroughCard("Ivan Petrov", "ivan")
            Assert.True(WaitFor(Function() Not IsNothing(ServerClient("ivan"))))
            Dim U = ServerClient("ivan")
            Assert.Equal("Ivan Petrov", U.Autorize.Client)
            Assert.Equal("pw123", U.Autorize.Pass)
            Assert.Equal("Home", U.Billing.Tarif.Name)
            Assert.Equal("Flat", U.Billing.Group.Name)
            Assert.Equal("10.1.1.5", U.Autorize.IP_MAC(0).IP)
            ' the new client is on: his state's change writes him to the web cabinet, whose
            ' export keeps the number's digits alone
            Assert.Equal("79001234567", U.PersonalInfo.MobileTel)
            Assert.True(U.Autorize.Enabled, "the new client is switched off")
            Assert.Contains(MellaRio.Core.UsersArray, Function(C) C.Autorize.ShortGUID = U.Autorize.ShortGUID)
            ' the main window's list shows the new client
            Assert.True(WaitFor(Function() Not IsNothing(MellaRio.Core.MainFRM.UsersIndixes) AndAlso MellaRio.Core.MainFRM.UsersIndixes.Exists(Function(i) MellaRio.Core.UsersArray(i).Autorize.Login = "ivan")))
            ' the card goes on with the next client's proposed name
            Assert.NotEqual("Ivan Petrov", Card.NameText.Text)
            Card.Dispose()
        Finally
            Logoff()
        End Try
    End Sub

    <Fact>
    Public Sub ClientEditedThroughTheCardIsSavedOnTheServer()
        Logon()
        Try
            AddedClient("Anna Orlova", "anna")
            Dim Card = OpenCard("anna")
            Assert.Equal("anna", Card.LoginText.Text)
            Assert.Equal("Home", Card.TarifsBOX.Text)
            Card.ADR.Text = "Lenina 5"
            Card.TarifsBOX.Text = "Office"
            Card.PrimText.Text = "Pays on time"
            Card.OkButtonMain.PerformClick()
            Dim U = ServerClient("anna")
            Assert.True(WaitFor(Function() U.Billing.Tarif.Name = "Office"))
            Assert.Equal("Lenina 5", U.PersonalInfo.Address)
            Assert.Equal("Pays on time", U.PersonalInfo.Comments)
            Assert.Equal("Flat", U.Billing.Group.Name)
        Finally
            Logoff()
        End Try
    End Sub

    ''' <summary>
    ''' With addresses given out to new clients, an address typed in the card stays when the
    ''' tariff is chosen after it, and the server's client has it.
    ''' </summary>
    <Fact>
    Public Sub TypedAddressStaysWhenTheTariffIsChosen()
        Logon()
        Try
            MellaRio.Core.MyParams.BillParams.GenCrendalsIP = True
            Using Card As New MellaRio.AddUsr With {.Tag = 0}
                Card.Show()
                Card.NameText.Text = "Test Four"
                Card.LoginText.Text = "client4"
                GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Card.IpText, {New KeyEventArgs(Keys.D4)})
                Card.IpText.Text = "10.0.0.14"
                Card.TarifsBOX.Text = "Office"
                Card.GroupsBOX.Text = "Flat"
                Assert.Equal("10.0.0.14", Card.IpText.Text)
                Card.OkButtonMain.PerformClick()
            End Using
            Assert.True(WaitFor(Function() Not IsNothing(ServerClient("client4"))))
            Assert.Equal("10.0.0.14", ServerClient("client4").Autorize.IP_MAC(0).IP)
        Finally
            Logoff()
        End Try
    End Sub

    ''' <summary>
    ''' A new client of the card has the group chosen in it in the server's row of `users_list`
    ''' at once, before any edit or save (a start of the server reads its clients from there).
    ''' </summary>
    <Fact>
    Public Sub NewClientsGroupIsInTheServersRowAtOnce()
        EnsureTables("users_list")
        Logon()
        Try
            Dim U = AddedClient("Test Five", "client5")
            Dim Row = Function()
                          Using Con As New MySqlConnection(DB)
                              Con.Open()
                              Using Cmd As New MySqlCommand("SELECT `billing` FROM `users_list` WHERE `shortguid` = @g", Con)
                                  Cmd.Parameters.AddWithValue("@g", U.Autorize.ShortGUID)
                                  Return CStr(If(Cmd.ExecuteScalar(), ""))
                              End Using
                          End Using
                      End Function
            Assert.True(WaitFor(Function() Row().Contains("||" & U.Billing.Group.GUID & "||"), 10))
        Finally
            Logoff()
        End Try
    End Sub

    ''' <summary>
    ''' Cancel closes a card with changes and sends nothing: the server's client is as it was.
    ''' </summary>
    <Fact>
    Public Sub CancelClosesTheCardAndSendsNothing()
        Logon()
        Try
            Dim U = AddedClient("Test Three", "client3")
            Dim Card = OpenCard("client3")
            Card.NameText.Text = "Test Three X"
            Card.GroupsBOX.Text = ""
            Card.Button2.PerformClick()
            Assert.True(Card.IsDisposed)
            Thread.Sleep(1000)
            Application.DoEvents()
            Assert.Equal("Test Three", U.Autorize.Client)
            Assert.Equal("Flat", U.Billing.Group.Name)
        Finally
            Logoff()
        End Try
    End Sub

    ''' <summary>
    ''' With neither a name nor a login the card says so and saves nothing; a login another client
    ''' has is marked bad and refused.
    ''' </summary>
    <Fact>
    Public Sub EmptyOrUsedLoginIsRefused()
        Logon()
        Try
            AddedClient("Oleg Sidorov", "oleg")
            Dim Count As Integer = Global.Core.UsersArray.Count

            Dim Card As New MellaRio.AddUsr With {.Tag = 0}
            Card.Show()
            Card.TarifsBOX.Text = "Home"
            Card.OkButtonMain.PerformClick()
            Assert.True(Card.BreakCreation)

            Card.NameText.Text = "Olga Sidorova"
            Card.LoginText.Text = "oleg"
            Assert.Equal(MellaRio.Core.Bad_Data_Color, Card.LoginText.ForeColor)
            Card.OkButtonMain.PerformClick()
            Assert.True(Card.BreakCreation)

            Thread.Sleep(1000)
            Assert.Equal(Count, Global.Core.UsersArray.Count)
            Assert.Null(ServerClient("Olga Sidorova"))
            Card.Dispose()
        Finally
            Logoff()
        End Try
    End Sub

    ''' <summary>
    ''' The payments and tickets tabs read the client's rows from the database when first shown.
    ''' </summary>
    <Fact>
    Public Sub PaymentsAndTicketsTabsShowTheClientsRows()
        Logon()
        Try
            Dim GUID As Long = AddedClient("Pavel Lebedev", "pavel").Autorize.ShortGUID
            Using Con As New MySqlConnection(DB)
                Con.Open()
                Dim Cmd As New MySqlCommand("INSERT INTO `moneys` (`user_name`,`moneytime`,`cash`,`cash_name`,`value1`,`actball`,`client_login`,`actionid`,`actionsubid`,`corrected`,`basevalue`,`actionsubsubid`,`moneytype`) VALUES (@u, @t, 250, '', '', 250, 'pavel', 1, '557', 0, 250, 'cash', 0);" &
                                            "INSERT INTO `tickets` (`user_name`,`tickettime`,`tickettext`,`ticketstatus`,`tickettype`,`ticketcomment`,`ticketmaster`,`ticketreaded`,`user_login`,`ticketcreator`,`ticketcomment2`,`working_address`,`filename`) VALUES (@u, NOW(), 'No link', 0, 0, 'call first', '0', 0, 'pavel', '557', '', '', '');", Con)
                Cmd.Parameters.AddWithValue("@u", GUID)
                Cmd.Parameters.AddWithValue("@t", MellaRio.Core.DateToUNIXtime2(Now))
                Cmd.ExecuteNonQuery()
            End Using
            Dim Card = OpenCard("pavel")
            Card.PersonalTabControl.SelectedTab = Card.TabPage3
            Assert.True(WaitFor(Function() Card.MoneyList.VirtualListSize = 1))
            Assert.Equal("250.00", Card.MoneyList.Items(0).SubItems(3).Text.Replace(",", "."))
            Card.PersonalTabControl.SelectedTab = Card.TabPage5
            Assert.True(WaitFor(Function() Card.TicketsList.VirtualListSize = 1))
            Assert.Equal("No link", Card.TicketsList.Items(0).SubItems(3).Text)
            Assert.Equal("call first", Card.TicketsList.Items(0).SubItems(4).Text)
            Card.Dispose()
        Finally
            Logoff()
        End Try
    End Sub

    ''' <summary>
    ''' Two tickets of the tickets tab edited together: the comment written for all reaches both,
    ''' and the new text (a quote and a backslash in it, kept as typed) goes above each one's own.
    ''' </summary>
    <Fact>
    Public Sub TicketsEditedTogetherInTheCardAreAllChanged()
        Logon()
        Try
            Dim GUID As Long = AddedClient("Oleg Sokolov", "oleg").Autorize.ShortGUID
            Using Con As New MySqlConnection(DB)
                Con.Open()
                Dim Cmd As New MySqlCommand("INSERT INTO `tickets` (`user_name`,`tickettime`,`tickettext`,`ticketstatus`,`tickettype`,`ticketcomment`,`ticketmaster`,`ticketreaded`,`user_login`,`ticketcreator`,`ticketcomment2`,`working_address`,`filename`) VALUES (@u, NOW(), 'One', 0, 0, '', '0', 0, 'oleg', '557', '', '', ''), (@u, NOW(), 'Two', 0, 0, '', '0', 0, 'oleg', '557', '', '', '');", Con)
                Cmd.Parameters.AddWithValue("@u", GUID)
                Cmd.ExecuteNonQuery()
            End Using
            Dim Card = OpenCard("oleg")
            Card.PersonalTabControl.SelectedTab = Card.TabPage5
            Assert.True(WaitFor(Function() Card.TicketsList.VirtualListSize = 2))
            Card.TicketsList.SelectedIndices.Add(0)
            Card.TicketsList.SelectedIndices.Add(1)
            WindowAnswers.Answer(Of MellaRio.TicketEdit)(Sub(E)
                                                             E.Button2.PerformClick()
                                                             E.Comment2.Text = "both done"
                                                             E.TicketText.Text = "O'Brien \ test"
                                                             E.SaveButton.PerformClick()
                                                         End Sub)
            MellaRio.Core.Addusr_ToolStripButton36_Click(Card)
            Using Con As New MySqlConnection(DB)
                Con.Open()
                Dim Cmd As New MySqlCommand("SELECT COUNT(*) FROM `tickets` WHERE `user_login` = 'oleg' AND `ticketcomment2` = 'both done';", Con)
                Assert.Equal(2L, CLng(Cmd.ExecuteScalar()))
                Dim Texts As New MySqlCommand("SELECT `tickettext` FROM `tickets` WHERE `user_name` = @u ORDER BY `id`;", Con)
                Texts.Parameters.AddWithValue("@u", GUID)
                Using R = Texts.ExecuteReader()
                    For Each Old In {"One", "Two"}
                        Assert.True(R.Read())
                        Assert.EndsWith(vbNewLine & "O'Brien \ test" & vbNewLine & vbNewLine & Old, R.GetString(0))
                    Next
                End Using
            End Using
            Card.Dispose()
        Finally
            Logoff()
        End Try
    End Sub

    ''' <summary>
    ''' A group added in the group window reaches the server; shown again (as the server sends it
    ''' back) and edited, it is changed there.
    ''' </summary>
    <Fact>
    Public Sub GroupAddedAndEditedInTheGroupWindowReachesTheServer()
        Logon()
        Try
            Using W As New MellaRio.AddUserGroup
                W.FillFromGroup(Nothing)
                W.Show()
                W.NameText.Text = "Villa"
                W.ContractPreffix.Text = "V-"
                W.OkButtonMain.PerformClick()
                Assert.Equal(DialogResult.OK, W.DialogResult)
            End Using
            Assert.True(WaitFor(Function() Global.Core.MyParams.Groups.Exists(Function(G) G.Name = "Villa")))
            Dim ServerGroup = Global.Core.MyParams.Groups.Find(Function(G) G.Name = "Villa")
            Assert.Equal("V-", ServerGroup.ContractPreffix)

            MellaRio.Core.SVC_Connector.Send("GET_GROUPS")
            Assert.True(WaitFor(Function() MellaRio.Core.MyParams.Groups.Exists(Function(G) G.Name = "Villa")))
            Using W As New MellaRio.AddUserGroup
                W.FillFromGroup(MellaRio.Core.MyParams.Groups.Find(Function(G) G.Name = "Villa"))
                W.Show()
                Assert.Equal("V-", W.ContractPreffix.Text)
                W.NameText.Text = "Villa 2"
                W.Information.Text = "gated"
                W.OkButtonMain.PerformClick()
            End Using
            Assert.True(WaitFor(Function() ServerGroup.Name = "Villa 2"))
            Assert.Equal("gated", ServerGroup.Information)
            Assert.Equal(2, Global.Core.MyParams.Groups.Count)
        Finally
            Logoff()
        End Try
    End Sub

    <Fact>
    Public Sub GroupAddedInTheGroupWindowIsOfferedByTheNextCard()
        Logon()
        Try
            Using W As New MellaRio.AddUserGroup
                W.FillFromGroup(Nothing)
                W.Show()
                W.NameText.Text = "Tower"
                W.OkButtonMain.PerformClick()
            End Using
            Assert.True(WaitFor(Function() Global.Core.MyParams.Groups.Exists(Function(G) G.Name = "Tower")))
            ' the server's transport loop pushes the cashiers to the consoles; the console asks
            ' for the groups
            Global.ZentaLia.ServiceBG_Core.SVCc.CheckResend()
            MellaRio.Core.SVC_Connector.Send("GET_GROUPS")
            Assert.True(WaitFor(Function() MellaRio.Core.MyParams.Groups.Exists(Function(G) G.Name = "Tower")))
            Dim GroupGUID = MellaRio.Core.MyParams.Groups.Find(Function(G) G.Name = "Tower").GUID
            Assert.True(WaitFor(Function() MellaRio.Core.MyCashier.LinkedObjects.Contains(GroupGUID)))
            Using Card As New MellaRio.AddUsr With {.Tag = 0}
                Card.Show()
                Assert.Contains("Tower", Card.GroupsBOX.Items.Cast(Of String))
            End Using
        Finally
            Logoff()
        End Try
    End Sub

End Class
