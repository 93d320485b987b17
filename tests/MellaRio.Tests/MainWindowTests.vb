Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The remote console's main window logged on to the server (MainLoginTests' server and login):
''' each job through the window's own handler, its effect checked on the server's clients and in
''' the console's list; the dialogs the handlers open are answered as the operator would.
''' </summary>
Public Class MainWindowTests

    ''' <summary>
    ''' The server of MainLoginTests with a turbo and a promised payment on the tariff "Home"
    ''' (Ivanov's), the console logged on to it; Body gets the main window once it lists both
    ''' clients, and the row of Ivanov selected.
    ''' </summary>
    Friend Shared Sub WithWindow(Body As Action(Of MellaRio.MainForm))
        Dim Port As Integer = MainLoginTests.StartServer()
        With Global.Core.MyParams
            Dim Turbo As New Global.ZentaLia.Settings.TurboInfo With {.GUID = 71000000000002, .Name = "Turbo"}
            Dim Promise As New Global.ZentaLia.Settings.DelayedFeeInfo With {.GUID = 71000000000003, .Name = "Promise", .DelayedFeeAddMoney = 50}
            .Turbos.Add(Turbo)
            .DelayedPays.Add(Promise)
            Dim Home = .Tarifs.Single(Function(X) X.Name = "Home")
            Home.LinkedTurbo = Turbo.GUID
            Home.TurboEnabled = True
            Home.LinkedDelayedPay = Promise.GUID
            Home.DelayedFeeEnabled = True
            ' The clients on, as on a running server (a turbo starts only for a client on; the
            ' setter keeps the state only once the settings are read).
            Dim WasInitialized As Boolean = .Initialized
            .Initialized = True
            For Each U In Global.Core.UsersArray
                U.Billing.StatusON = True
            Next
            .Initialized = WasInitialized
        End With
        Dim Login = MainLoginTests.LogIn(Port, "secret1")
        Try
            Assert.True(MainLoginTests.WaitFor(Function() Not IsNothing(MellaRio.Core.MainFRM) AndAlso MellaRio.Core.MainFRM.Visible, 30), "no main window: " & Login.StateLabel.Text)
            Dim F = MellaRio.Core.MainFRM
            Assert.True(MainLoginTests.WaitFor(Function() F.UsersList.VirtualListSize = 2, 30), "clients in the list: " & F.UsersList.VirtualListSize)
            F.UsersList.SelectedIndices.Add(Row(F, "Ivanov"))
            Body(F)
        Finally
            StopAnswers()
            For Each W As Form In Application.OpenForms.Cast(Of Form).ToList
                If W IsNot Login AndAlso W IsNot MellaRio.Core.MainFRM Then W.Dispose()
            Next
            MainLoginTests.Close(Login)
        End Try
    End Sub

    Friend Shared Function Row(F As MellaRio.MainForm, Name As String) As Integer
        Return Enumerable.Range(0, F.UsersList.VirtualListSize).First(Function(i) F.UsersList.Items(i).Text = Name)
    End Function

    ''' <summary>
    ''' The server's record of the client.
    ''' </summary>
    Private Shared Function OnServer(Name As String) As Global.ZentaLia.User
        Return Global.Core.UsersArray.Single(Function(U) U.Autorize.Client = Name)
    End Function

    ''' <summary>
    ''' The console's record of the client.
    ''' </summary>
    Private Shared Function InConsole(Name As String) As MellaRio.User
        Return MellaRio.Core.UsersArray.Single(Function(U) U.Autorize.Client = Name)
    End Function

    <Fact>
    Public Sub PaymentFromTheMenuChangesTheBalanceInTheServerAndInTheList()
        WithWindow(Sub(F)
                       Answer(Of MellaRio.ZentaLia.MoneyOrDays)(Sub(M)
                                                                   M.MoneyBox.Checked = True
                                                                   M.AddBall.Text = "100"
                                                                   M.Button1.PerformClick()
                                                               End Sub)
                       F.AddCashMenu.PerformClick()
                       Assert.True(MainLoginTests.WaitFor(Function() OnServer("Ivanov").Billing.Money = 100, 20), "the server's balance: " & OnServer("Ivanov").Billing.Money)
                       Dim Balance As Integer = F.UsersList.Columns.Cast(Of ColumnHeader).First(Function(C) CLng(C.Tag) = 4).Index
                       Assert.True(MainLoginTests.WaitFor(Function() F.UsersList.Items(Row(F, "Ivanov")).SubItems(Balance).Text.StartsWith("100"), 20), "the list's balance: " & F.UsersList.Items(Row(F, "Ivanov")).SubItems(Balance).Text)
                   End Sub)
    End Sub

    <Fact>
    Public Sub ClientCardOpensForTheSelectedClient()
        WithWindow(Sub(F)
                       F.EditClientMenu.PerformClick()
                       Assert.True(MainLoginTests.WaitFor(Function() Application.OpenForms.OfType(Of MellaRio.AddUsr).Any, 20))
                       Assert.Equal("Ivanov", Application.OpenForms.OfType(Of MellaRio.AddUsr).First.NameText.Text)
                   End Sub)
    End Sub

    <Fact>
    Public Sub TurboAndPromisedPaymentStartAndStopOnTheServer()
        WithWindow(Sub(F)
                       F.StartTurboMenu.PerformClick()
                       Assert.True(MainLoginTests.WaitFor(Function() Global.Core.IsTurbo(OnServer("Ivanov")), 20), "turbo did not start")
                       F.ToolStripMenuItem20.PerformClick()
                       Assert.True(MainLoginTests.WaitFor(Function() Not Global.Core.IsTurbo(OnServer("Ivanov")), 20), "turbo did not stop")
                       ' The console offers a promised payment once the server's state record says it
                       ' may start.
                       Assert.True(MainLoginTests.WaitFor(Function() InConsole("Ivanov").ActiveState.TurboAndPromisePay(2) = "True", 20), "the console was not told a promised payment may start")
                       F.StartPromisedPaymentMenu.PerformClick()
                       Assert.True(MainLoginTests.WaitFor(Function() Global.Core.IsPromisedPay(OnServer("Ivanov")), 20), "the promised payment did not start")
                       F.ToolStripMenuItem75.PerformClick()
                       Assert.True(MainLoginTests.WaitFor(Function() Not Global.Core.IsPromisedPay(OnServer("Ivanov")), 20), "the promised payment did not stop")
                   End Sub)
    End Sub

    <Fact>
    Public Sub ClientIsLockedAndUnlockedOnTheServer()
        WithWindow(Sub(F)
                       F.ОстановитьАбонентаToolStripMenuItem.PerformClick()
                       Assert.True(MainLoginTests.WaitFor(Function() Not OnServer("Ivanov").Autorize.Enabled, 20), "not locked")
                       Assert.True(MainLoginTests.WaitFor(Function() Not InConsole("Ivanov").Autorize.Enabled, 20), "the console's client")
                       F.ЗапуститьАбонентаToolStripMenuItem.PerformClick()
                       Assert.True(MainLoginTests.WaitFor(Function() OnServer("Ivanov").Autorize.Enabled, 20), "not unlocked")
                   End Sub)
    End Sub

    <Fact>
    Public Sub ClientGoesToTheArchiveAndTheRemovedClientsWindowOpens()
        WithWindow(Sub(F)
                       F.MoveToArciveMenu.PerformClick()
                       Assert.True(MainLoginTests.WaitFor(Function() OnServer("Ivanov").Billing.Tarif.Archive, 20), "not in the archive")
                       F.УдалённыйКлиентыToolStripMenuItem.PerformClick()
                       Assert.True(MainLoginTests.WaitFor(Function() Application.OpenForms.OfType(Of MellaRio.ZentaLia.RemovedClients).Any, 20))
                   End Sub)
    End Sub

    <Fact>
    Public Sub MessageGoesToTheClientsAgentOnTheServer()
        WithWindow(Sub(F)
                       Answer(Of MellaRio.ZentaLia.MsgToAgent)(Sub(M)
                                                                  M.MsgRich.Text = "hello"
                                                                  M.OKButton.PerformClick()
                                                              End Sub)
                       F.SendAgentMessageMenu.PerformClick()
                       Assert.True(MainLoginTests.WaitFor(Function() OnServer("Ivanov").ActiveState.MSGtoSend.Count = 1, 20), "no message on the server")
                       Assert.Contains("hello", OnServer("Ivanov").ActiveState.MSGtoSend(0))
                   End Sub)
    End Sub

    ''' <summary>
    ''' The menu items and buttons that open a window: the payments, the tariffs and groups, the
    ''' tickets, the stock, the SMS settings and log, the network activity and the settings.
    ''' </summary>
    <Theory>
    <InlineData("PaymentsMenu", "MoneyBilling")>
    <InlineData("ГруппыToolStripMenuItem1", "GRPForm")>
    <InlineData("TicketsMenu", "UsrMessages")>
    <InlineData("StockMenu", "SkladMain")>
    <InlineData("SendSMSmenuTop", "SMSConfig")>
    <InlineData("ЭToolStripMenuItem", "SMSstat")>
    <InlineData("NetActivity", "Activity")>
    <InlineData("ToolStripButton1_777", "MyConfig_new")>
    Public Sub MenuOpensItsWindow(Item As String, Window As String)
        WithWindow(Sub(F)
                       ' Questions the windows ask on opening are closed.
                       Answer(Of Form)(Sub(M) M.Close(), "MessageBoxForm")
                       Dim C As Object = GetType(MellaRio.MainForm).GetProperty(Item, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public).GetValue(F)
                       If TypeOf C Is ToolStripSplitButton Then CType(C, ToolStripSplitButton).PerformButtonClick() Else CType(C, ToolStripItem).PerformClick()
                       Assert.True(MainLoginTests.WaitFor(Function() Application.OpenForms.Cast(Of Form).Any(Function(W) W.GetType.Name = Window), 20), Window & " did not open")
                   End Sub)
    End Sub

    <Fact>
    Public Sub ListIsExportedToATextFile()
        ' No row selected: the handler exports them all, in the columns of the text export window.
        Dim Text As String = ExportedText(Sub(FileName) WithWindow(Sub(F)
                                                                       F.UsersList.SelectedIndices.Clear()
                                                                       Answer(Of MellaRio.ZentaLia.TXTDataExportParams)(Sub(P) P.OKButton.PerformClick())
                                                                       AnswerSaveDialog(FileName)
                                                                       F.ВыгрузкаВТекстовыйФайлToolStripMenuItem.PerformClick()
                                                                   End Sub))
        Assert.Contains("Ivanov", Text)
        Assert.Contains("Petrov", Text)
    End Sub

    ''' <summary>
    ''' The column picker of the list's header: the status column ticked, then a click on the list
    ''' closes the picker; the column shows and the server keeps it as the cashier's layout, which
    ''' it sends the console at the next logon.
    ''' </summary>
    <Fact>
    Public Sub TickedColumnShowsAndTheServerKeepsIt()
        WithWindow(Sub(F)
                       Answer(Of MellaRio.ZentaLia.MenuForm)(Sub(M)
                                                                M.Items.Single(Function(I) CLng(I.Tag) = 54).Checked = True
                                                                GetType(Control).GetMethod("OnMouseDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(F.UsersList, {New MouseEventArgs(MouseButtons.Left, 1, 20, 60, 0)})
                                                            End Sub)
                       F.ShowColumnSelector()
                       Assert.Contains(F.UsersList.Columns.Cast(Of ColumnHeader), Function(C) CLng(C.Tag) = 54)
                       Dim Admin = Global.Core.MyParams.CashiersList.Single(Function(C) C.CashierLogin = "Admin")
                       Assert.True(MainLoginTests.WaitFor(Function() Admin.InitialColumnsParams.StartsWith("54||") Or Admin.InitialColumnsParams.Contains("||54||"), 20), Admin.InitialColumnsParams)
                   End Sub)
    End Sub

    ''' <summary>
    ''' The top strip's lost payments button lists the rows of `unknown_payments` (read from the
    ''' database the server names), newest first.
    ''' </summary>
    <Fact>
    Public Sub LostPaymentsButtonListsTheUnidentifiedPayments()
        ClientCardTests.EnsureTables("unknown_payments")
        Using C As New MySqlConnector.MySqlConnection("Server=127.0.0.1;Port=3306;Database=billing;User ID=billing;Password=billing")
            C.Open()
            Call New MySqlConnector.MySqlCommand("DELETE FROM `unknown_payments`; INSERT INTO `unknown_payments` (`moneytime`, `cash`, `pay_type`, `comment`) VALUES (1797330000, 150, 3, 'acc 100500'), (1797411900, 275.5, 3, 'acc 777');", C).ExecuteNonQuery()
        End Using
        WithWindow(Sub(F)
                       With MellaRio.Core.MyParams
                           .MySQLSrv = "127.0.0.1" : .MySQL_Port = 3306 : .MySQL_DB_Name = "billing" : .MySQL_Login = "billing" : .MySQL_Pass = "billing"
                       End With
                       F.LostPayments_777.PerformClick()
                       Assert.True(MainLoginTests.WaitFor(Function() Application.OpenForms.OfType(Of MellaRio.UnknownPayments).Any(Function(W) W.PaymentsList.Items.Count = 2), 20))
                       Dim Row As ListViewItem = Application.OpenForms.OfType(Of MellaRio.UnknownPayments).First.PaymentsList.Items(0)
                       Assert.Equal({CStr(#12/16/2026 09:05:00#), "acc 777"}, {Row.Text, Row.SubItems(3).Text})
                   End Sub)
    End Sub

    ''' <summary>
    ''' "Copy client info" on the server's new install settings copies the client's name, login
    ''' and address.
    ''' </summary>
    <Fact>
    Public Sub CopyClientInfoCopiesNameLoginAndAddress()
        WithWindow(Sub(F)
                       InConsole("Ivanov").PersonalInfo.Address = "Lenina 1"
                       F.CopyClinetInfo.PerformClick()
                       Assert.True(MainLoginTests.WaitFor(Function() Clipboard.GetText.Trim = "Ivanov;ivanov;Lenina 1", 20), Clipboard.GetText)
                   End Sub)
    End Sub

    ''' <summary>
    ''' The filter panel with two conditions (in turbo, on a promised payment) while Ivanov is in
    ''' turbo: AND keeps the clients with both (none), OR those with either (Ivanov), OR with NOT
    ''' the others (Petrov).
    ''' </summary>
    <Fact>
    Public Sub FilterPanelConditionsNarrowTheList()
        WithWindow(Sub(F)
                       F.StartTurboMenu.PerformClick()
                       Assert.True(MainLoginTests.WaitFor(Function() MellaRio.Core.IsTurbo(InConsole("Ivanov")), 20), "the console did not learn of the turbo")
                       F.SetFilterData(TurboAndPromiseConditions())
                       Assert.Equal(0, RowsAfter(F.CondAnd, AddressOf F.FillUsersList, F.UsersList))
                       Assert.Equal(1, RowsAfter(F.CondOr, AddressOf F.FillUsersList, F.UsersList))
                       Assert.Equal(1, RowsAfter(F.NotEq, AddressOf F.FillUsersList, F.UsersList))
                       Assert.Equal("Petrov", F.UsersList.Items(0).Text)
                   End Sub)
    End Sub
End Class
