Imports System.Windows.Forms
Imports Xunit
Imports ZentaLia

''' <summary>
''' The local console's main window: each job through the window's own handler (the menu item's
''' or button's click), on clients of this process's server; the windows the handlers ask are
''' answered as the operator would.
''' </summary>
<Collection("Core state")>
Public Class MainWindowTests

    Private ReadOnly Clients As New List(Of User)

    ''' <summary>
    ''' The core of LocalConsoleJobsTests (its settings and lists on the local database, the
    ''' administrator the local console works as, the tariff "Home"), the client list's columns,
    ''' and three clients on "Home" with its turbo and promised payment.
    ''' </summary>
    Public Sub New()
        Dim LocalCore As New LocalConsoleJobsTests()
        Dim T As Settings.TarifInfo = Core.MyParams.Tarifs.Single(Function(X) X.Name = "Home")
        Dim Turbo As New Settings.TurboInfo With {.GUID = 0}
        Core.MyParams.Turbos.Add(Turbo)
        T.LinkedTurbo = Turbo.GUID
        T.TurboEnabled = True
        Dim Promise As New Settings.DelayedFeeInfo With {.GUID = 0, .DelayedFeeAddMoney = 50}
        Core.MyParams.DelayedPays.Add(Promise)
        T.LinkedDelayedPay = Promise.GUID
        T.DelayedFeeEnabled = True
        For Each Name In {"client1", "client2", "client3"}
            Dim U As New User(False)
            U.Autorize.Client = Name
            U.Autorize.Login = Name
            U.Autorize.Enabled = True
            U.Billing.SetTarif(T.Name)
            ' The state of a running server's client: the setter keeps it only once the settings
            ' are read.
            Core.MyParams.Initialized = True
            U.Billing.StatusON = True
            Core.MyParams.Initialized = False
            Core.UsersArray.Add(U)
            Clients.Add(U)
        Next
    End Sub

    ''' <summary>
    ''' The main window (LocalConsoleJobsTests.WithMainWindow: no job logs an error), shown with
    ''' its list filled and the rows Selected chosen; Body runs on the window's thread.
    ''' </summary>
    Private Shared Sub WithWindow(Selected As Integer(), Body As Action(Of MainForm))
        LocalConsoleJobsTests.WithMainWindow(Sub(F)
                                                 F.ProcessColumns()
                                                 F.FillUsersList()
                                                 For Each i In Selected
                                                     F.UsersList.SelectedIndices.Add(i)
                                                 Next
                                                 Body(F)
                                             End Sub)
    End Sub

    <Fact>
    Public Sub PaymentFromTheMenuChangesTheBalanceInTheServerAndInTheList()
        WithWindow({0}, Sub(F)
                            Answer(Of MoneyOrDays)(Sub(M)
                                                       M.MoneyBox.Checked = True
                                                       M.AddBall.Text = "100"
                                                       M.Button1.PerformClick()
                                                   End Sub)
                            F.AddCashMenu.PerformClick()
                            Assert.Equal(100.0F, Clients(0).Billing.Money)
                            Dim Balance As Integer = F.UsersList.Columns.Cast(Of ColumnHeader).First(Function(C) CLng(C.Tag) = 4).Index
                            Assert.StartsWith("100", F.UsersList.Items(0).SubItems(Balance).Text)
                        End Sub)
    End Sub

    <Fact>
    Public Sub ClientCardOpensForTheSelectedClient()
        WithWindow({1}, Sub(F)
                            F.EditClientMenu.PerformClick()
                            Assert.True(MyConfigTests.PumpUntil(Function() Application.OpenForms.OfType(Of AddUsr).Any))
                            Assert.Equal("client2", Application.OpenForms.OfType(Of AddUsr).First.NameText.Text)
                        End Sub)
    End Sub

    <Fact>
    Public Sub TurboAndPromisedPaymentStartAndStopFromTheMenu()
        WithWindow({0}, Sub(F)
                            F.StartTurboMenu.PerformClick()
                            Assert.True(Core.IsTurbo(Clients(0)))
                            F.ToolStripMenuItem20.PerformClick()
                            Assert.False(Core.IsTurbo(Clients(0)))
                            F.StartPromisedPaymentMenu.PerformClick()
                            Assert.True(Core.IsPromisedPay(Clients(0)))
                            F.ToolStripMenuItem75.PerformClick()
                            Assert.False(Core.IsPromisedPay(Clients(0)))
                        End Sub)
    End Sub

    <Fact>
    Public Sub ClientIsLockedAndUnlockedFromTheMenu()
        WithWindow({2}, Sub(F)
                            F.ОстановитьАбонентаToolStripMenuItem.PerformClick()
                            Assert.False(Clients(2).Autorize.Enabled)
                            F.ЗапуститьАбонентаToolStripMenuItem.PerformClick()
                            Assert.True(Clients(2).Autorize.Enabled)
                        End Sub)
    End Sub

    <Fact>
    Public Sub ClientGoesToTheArchiveAndTheRemovedClientsWindowOpens()
        WithWindow({0}, Sub(F)
                            F.MoveToArciveMenu.PerformClick()
                            Assert.True(MyConfigTests.PumpUntil(Function() Clients(0).Billing.Tarif.Archive))
                            F.УдалённыйКлиентыToolStripMenuItem.PerformClick()
                            Assert.True(Application.OpenForms.OfType(Of RemovedClients).Any)
                        End Sub)
    End Sub

    <Fact>
    Public Sub MessageGoesToTheClientsAgent()
        WithWindow({1}, Sub(F)
                            Answer(Of MsgToAgent)(Sub(M)
                                                      M.MsgRich.Text = "hello"
                                                      M.OKButton.PerformClick()
                                                  End Sub)
                            F.SendAgentMessageMenu.PerformClick()
                            Assert.True(MyConfigTests.PumpUntil(Function() Clients(1).ActiveState.MSGtoSend.Count = 1))
                            Assert.Contains("hello", Clients(1).ActiveState.MSGtoSend(0))
                        End Sub)
    End Sub

    ''' <summary>
    ''' The agent message window starts on Times New Roman as the system draws it (Debian's
    ''' fonts-liberation: Liberation Serif), not on the first font of its list (a symbol font).
    ''' </summary>
    <Fact>
    Public Sub MessageWindowStartsOnTheSystemsTimesNewRoman()
        WithWindow({1}, Sub(F)
                            Dim Font As String = Nothing
                            Answer(Of MsgToAgent)(Sub(M)
                                                      Font = M.FontsBOX.Text
                                                      M.Close()
                                                  End Sub)
                            F.SendAgentMessageMenu.PerformClick()
                            Assert.True(MyConfigTests.PumpUntil(Function() Font IsNot Nothing))
                            Assert.Equal("Liberation Serif", Font)
                        End Sub)
    End Sub

    ''' <summary>
    ''' The menu items and buttons that open a window: the payments, the tariffs and groups, the
    ''' tickets, the stock, the SMS settings and log, the network activity and the settings.
    ''' </summary>
    <Theory>
    <InlineData("PaymentsMenu", GetType(MoneyBilling))>
    <InlineData("ГруппыToolStripMenuItem1", GetType(GRPForm))>
    <InlineData("TicketsMenu", GetType(UsrMessages))>
    <InlineData("StockMenu", GetType(SkladMain))>
    <InlineData("SendSMSmenuTop", GetType(SMSConfig))>
    <InlineData("ЭToolStripMenuItem", GetType(SMSstat))>
    <InlineData("NetActivity", GetType(Activity))>
    <InlineData("ToolStripButton1_777", GetType(MyConfig))>
    Public Sub MenuOpensItsWindow(Item As String, Window As Type)
        WithWindow({0}, Sub(F)
                            Dim C As Object = GetType(MainForm).GetProperty(Item, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(F)
                            If TypeOf C Is ToolStripSplitButton Then CType(C, ToolStripSplitButton).PerformButtonClick() Else CType(C, ToolStripItem).PerformClick()
                            Assert.True(MyConfigTests.PumpUntil(Function() Application.OpenForms.Cast(Of Form).Any(Function(W) Window.IsInstanceOfType(W))))
                        End Sub)
    End Sub

    ''' <summary>
    ''' The export to a text file asks its columns first (the text export window, OK on a new
    ''' install's: name, login, address).
    ''' </summary>
    <Fact>
    Public Sub ListIsExportedToATextFile()
        Dim Text As String = ExportedText(Sub(FileName) WithWindow({}, Sub(F)
                                                                           Answer(Of TXTDataExportParams)(Sub(P) P.OKButton.PerformClick())
                                                                           AnswerSaveDialog(FileName)
                                                                           F.ВыгрузкаВТекстовыйФайлToolStripMenuItem.PerformClick()
                                                                       End Sub))
        Assert.Contains("client1", Text)
        Assert.Contains("client3", Text)
    End Sub

    ''' <summary>
    ''' The column picker of the list's header: the status column ticked, then a click on the list
    ''' closes the picker; the column shows, and the next main window (a restart) shows it from the
    ''' cashier's layout.
    ''' </summary>
    <Fact>
    Public Sub TickedColumnShowsAndStaysForTheNextWindow()
        Dim HasStatus As Func(Of MainForm, Boolean) = Function(F) F.UsersList.Columns.Cast(Of ColumnHeader).Any(Function(C) CLng(C.Tag) = 54)
        WithWindow({}, Sub(F)
                           Answer(Of MenuForm)(Sub(M)
                                                   M.Items.Single(Function(I) CLng(I.Tag) = 54).Checked = True
                                                   GetType(Control).GetMethod("OnMouseDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(F.UsersList, {New MouseEventArgs(MouseButtons.Left, 1, 20, 60, 0)})
                                               End Sub)
                           F.ShowColumnSelector()
                           Assert.True(HasStatus(F))
                       End Sub)
        Core.MyParams.Columns.Single(Function(C) C.ColumnID = 54).ShowColumn = False
        WithWindow({}, Sub(F) Assert.True(HasStatus(F)))
    End Sub

    ''' <summary>
    ''' The top strip's lost payments button lists the rows of `unknown_payments`, newest first.
    ''' </summary>
    <Fact>
    Public Sub LostPaymentsButtonListsTheUnidentifiedPayments()
        Core.GetNewSQLConnection().ExecuteSQL("DELETE FROM `unknown_payments`; INSERT INTO `unknown_payments` (`moneytime`, `cash`, `pay_type`, `comment`) VALUES (1797330000, 150, 3, 'acc 100500'), (1797411900, 275.5, 3, 'acc 777');")
        WithWindow({}, Sub(F)
                           F.LostPayments_777.PerformClick()
                           Assert.True(MyConfigTests.PumpUntil(Function() Application.OpenForms.OfType(Of UnknownPayments).Any(Function(W) W.PaymentsList.Items.Count = 2)))
                           Dim Row As ListViewItem = Application.OpenForms.OfType(Of UnknownPayments).First.PaymentsList.Items(0)
                           Assert.Equal({CStr(#12/16/2026 09:05:00#), "acc 777"}, {Row.Text, Row.SubItems(3).Text})
                       End Sub)
    End Sub

    ''' <summary>
    ''' "Copy client info" on a new install's settings copies the client's name, login and address.
    ''' </summary>
    <Fact>
    Public Sub CopyClientInfoCopiesNameLoginAndAddress()
        Clients(0).PersonalInfo.Address = "Lenina 1"
        WithWindow({0}, Sub(F)
                            F.CopyClinetInfo.PerformClick()
                            Assert.True(MyConfigTests.PumpUntil(Function() Clipboard.GetText.Trim = "client1;client1;Lenina 1"), Clipboard.GetText)
                        End Sub)
    End Sub

    ''' <summary>
    ''' The filter panel with two conditions (in turbo, on a promised payment): AND keeps the
    ''' clients that have both (none), OR those with either (two), OR with NOT the others (one).
    ''' </summary>
    <Fact>
    Public Sub FilterPanelConditionsNarrowTheList()
        Core.StartTurbo(Clients(0))
        Core.StartPromisePay(Clients(1))
        WithWindow({}, Sub(F)
                           F.SetFilterData(TurboAndPromiseConditions())
                           Assert.Equal(0, RowsAfter(F.CondAnd, AddressOf F.FillUsersList, F.UsersList))
                           Assert.Equal(2, RowsAfter(F.CondOr, AddressOf F.FillUsersList, F.UsersList))
                           Assert.Equal(1, RowsAfter(F.NotEq, AddressOf F.FillUsersList, F.UsersList))
                           Assert.Equal("client3", F.UsersList.Items(0).Text)
                       End Sub)
    End Sub

End Class
