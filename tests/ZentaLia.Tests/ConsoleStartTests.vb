Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit
Imports ZentaLia

''' <summary>
''' The local console as the program starts it: the start form Init starts the core on the
''' configuration of a first start (the local database "billing", emptied) and opens the main
''' window; each job is then done in the main window and the windows it opens.
''' </summary>
<Collection("Core state")>
Public Class ConsoleStartTests

    ''' <summary>
    ''' Body runs on the window thread with the main window Init opened.
    ''' </summary>
    Private Shared Sub WithStartedConsole(Body As Action(Of MainForm), Optional BeforeInit As Action = Nothing)
        Dim Saved As String = StartTests.PutConfigAside()
        Dim Started As FieldInfo = GetType(Core).GetField("CoreStarted", BindingFlags.NonPublic Or BindingFlags.Static)
        Try
            RestartTests.EmptyDatabase()
            Core.SILENT_INSTALL_DICT = New Dictionary(Of Object, Object) From {
                {"db_ip", "127.0.0.1"}, {"db_port", "3306"}, {"db_name", "billing"}, {"db_login", "billing"},
                {"db_pass", "billing"}, {"admin_login", "Admin"}, {"admin_pass", "secret1"}}
            Core.NO_START_BG = True
            Started.SetValue(Nothing, False)
            Core.StartCore(True)
            RestartTests.StopServer()
            Started.SetValue(Nothing, False)
            Core.SILENT_INSTALL_DICT = Nothing
            FormEventsTests.OnWindowThread(
                Sub()
                    Try
                        If Not IsNothing(BeforeInit) Then BeforeInit()
                        Call New Init().Show()
                        Body(Core.MainFRM)
                    Finally
                        StopAnswers()
                        For Each W As Form In Application.OpenForms.Cast(Of Form).ToList
                            W.Dispose()
                        Next
                        Core.MainFRM = Nothing
                    End Try
                End Sub)
        Finally
            RestartTests.StopServer()
            Started.SetValue(Nothing, False)
            Core.NO_START_BG = False
            StartTests.RestoreConfig(Saved)
        End Try
    End Sub

    ''' <summary>
    ''' A tariff linked to the console's cashier (as the lists window makes one) and clients on it.
    ''' </summary>
    Private Shared Function ClientsOn(TarifName As String, ParamArray Names As String()) As Settings.TarifInfo
        Dim T As New Settings.TarifInfo(TarifName, 0, "10", Settings.TarifInfo.TariffPaymentType.Everyday, False, 0, False, 0)
        Core.MyParams.Tarifs.Insert(0, T)
        Core.MyCashier.CashierGroups.Add(CStr(T.GUID))
        Core.MyCashier.ProcessCashierGroups()
        For Each Name In Names
            Dim U As New User(False)
            U.Autorize.Client = Name
            U.Autorize.Login = Name
            U.Billing.SetTarif(T.Name)
            Core.UsersArray.Add(U)
        Next
        Return T
    End Function

    ''' <summary>
    ''' The list once the window's timer has filled it again.
    ''' </summary>
    Private Shared Function Rows(F As MainForm, Count As Integer) As Boolean
        Return MyConfigTests.PumpUntil(Function() F.UsersList.VirtualListSize = Count, 5)
    End Function

    <Fact>
    Public Sub TariffAndGroupMadeInTheListsWindowShowTheirClients()
        WithStartedConsole(
            Sub(F)
                F.ГруппыToolStripMenuItem1.PerformClick()
                Dim Lists As GRPForm = Application.OpenForms.OfType(Of GRPForm).Single
                Answer(Of AddUserGroup)(Sub(G)
                                            G.NameText.Text = "Group2"
                                            G.OKButton.PerformClick()
                                        End Sub)
                Lists.ToolStripButton15.PerformClick()
                Answer(Of ADD_Tarif)(Sub(T)
                                         T.NameText.Text = "Tarif100"
                                         T.OKButton.PerformClick()
                                         T.CButton.PerformClick()
                                     End Sub)
                Lists.ДобавитьКарточкуToolStripMenuItem.PerformClick()
                Dim Ivanov As New User(False), Sidorov As New User(False)
                Ivanov.Autorize.Client = "Ivanov"
                Ivanov.Billing.SetTarif("Tarif100")
                Sidorov.Autorize.Client = "Sidorov"
                Sidorov.Billing.Group = Core.MyParams.Groups.Single(Function(G) G.Name = "Group2")
                Core.UsersArray.AddRange({Ivanov, Sidorov})
                F.FillUsersList()
                Assert.Equal(2, F.UsersList.VirtualListSize)
            End Sub)
    End Sub

    <Fact>
    Public Sub ClientMadeInTheCardShowsInTheListAtOnce()
        WithStartedConsole(
            Sub(F)
                ClientsOn("Tarif100")
                Assert.True(Rows(F, 0))
                F.AddClientMenu.PerformClick()
                Dim Card As AddUsr = Application.OpenForms.OfType(Of AddUsr).Single
                Card.NameText.Text = "Kuznetsov"
                Card.LoginText.Text = "kuznetsov"
                Card.TarifsBOX.Text = "Tarif100"
                Card.Button1.PerformClick()
                Assert.True(Rows(F, 1))
            End Sub)
    End Sub

    ''' <summary>
    ''' The console's own menu hangs on its tray icon, which shows.
    ''' </summary>
    <Fact>
    Public Sub TrayIconShowsWithTheConsolesMenu()
        WithStartedConsole(
            Sub(F)
                Assert.True(F.NotifyIcon1.Visible)
                Assert.NotNull(F.NotifyIcon1.Icon)
            End Sub)
    End Sub

    <Fact>
    Public Sub TextTypedInTheSearchBoxNarrowsTheList()
        WithStartedConsole(
            Sub(F)
                ClientsOn("Tarif100", "Ivanov", "Sidorov", "Kuznetsov")
                Assert.True(F.Filter_777.Width >= 100)
                Assert.True(Rows(F, 3))
                F.Filter_777.Text = "Sid"
                Assert.True(Rows(F, 1))
                Assert.Equal("Sidorov", F.UsersList.Items(0).Text)
            End Sub)
    End Sub

    ''' <summary>
    ''' The search boxes of the stock window and the message log keep their width (under Mono a
    ''' tool strip's text box was 1 pixel wide and could not be typed into).
    ''' </summary>
    <Fact>
    Public Sub StockAndMessageLogSearchBoxesCanBeTypedInto()
        WithStartedConsole(
            Sub(F)
                F.StockMenu.PerformClick()
                F.SendedMesagesMenu.PerformClick()
                Application.DoEvents()
                Assert.Equal(200, Application.OpenForms.OfType(Of SkladMain).Single.SearchBOX2.TextBox.Width)
                Assert.Equal(150, Application.OpenForms.OfType(Of SMSstat).Single.SearchText.TextBox.Width)
            End Sub)
    End Sub

    ''' <summary>
    ''' The filter panel's list (OR mode) offers the console's tariff; with nothing ticked it hides
    ''' no one.
    ''' </summary>
    <Fact>
    Public Sub FilterPanelOffersItsConditionsAndEmptyHidesNoOne()
        WithStartedConsole(
            Sub(F)
                ClientsOn("Tarif100", "Ivanov", "Sidorov")
                F.CondOr.PerformClick()
                Dim Items As List(Of ListViewItem) = F.GetFilterElements(False, New MenuForm)
                Assert.Contains("Tarif100", Items.Select(Function(I) I.Text))
                F.SetFilterData(Items)
                Assert.True(Rows(F, 2))
            End Sub)
    End Sub

    ''' <summary>
    ''' The window in front is the one that holds the focus (the filter panel's timer asks for it and
    ''' hides the panel otherwise: under Mono the user32 call failed and the panel hid itself at once);
    ''' a tariff ticked in the panel narrows the list.
    ''' </summary>
    <Fact>
    Public Sub FilterPanelStaysInFrontAndItsConditionNarrowsTheList()
        WithStartedConsole(
            Sub(F)
                ClientsOn("Tarif100", "Ivanov")
                ClientsOn("Tarif200", "Sidorov")
                Dim Panel As New MenuForm
                Panel.Items.AddRange(F.GetFilterElements(False, Panel))
                Panel.Show()
                Panel.MenuList.Focus()
                Assert.Equal(Panel.Handle, Core.GetForegroundWindow())
                Panel.Items.Single(Function(I) I.Text = "Tarif200").Checked = True
                F.SetFilterData(Panel.Items)
                Assert.True(Rows(F, 1))
                Assert.Equal("Sidorov", F.UsersList.Items(0).Text)
            End Sub)
    End Sub

    ''' <summary>
    ''' The filter panel opened by its tool button, a tariff ticked, then a mouse press outside it:
    ''' the panel hides and its tariff narrows the list (under Mono a click outside took no focus
    ''' from the panel, which stayed open behind the window, and the next opening laid a second
    ''' panel over it).
    ''' </summary>
    <Fact>
    Public Sub FilterPanelHidesOnAPressOutsideAndItsTariffNarrowsTheList()
        WithStartedConsole(
            Sub(F)
                ClientsOn("Tarif100", "Ivanov")
                ClientsOn("Tarif200", "Sidorov")
                ' Both shown first: the window manager has then settled the new window's focus, which
                ' it gave back to the main window after the panel opened when pressed at once.
                Assert.True(Rows(F, 2))
                Dim State As Reflection.FieldInfo = GetType(Form).Assembly.GetType("System.Windows.Forms.XplatUIX11").GetField("MouseState", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
                Dim Started As Date, HidByItself As Boolean = True
                Dim Tm As New Timer With {.Interval = 50}
                AddHandler Tm.Tick, Sub()
                                        Dim Panel As MenuForm = Application.OpenForms.OfType(Of MenuForm).FirstOrDefault(Function(M) M.Visible)
                                        If IsNothing(Panel) Then Exit Sub
                                        If Started = Nothing Then Started = Now
                                        Panel.Items.Single(Function(I) I.Text = "Tarif200").Checked = True
                                        Panel.MenuList.Focus()
                                        Panel.Location = New Drawing.Point(Cursor.Position.X + 10, Cursor.Position.Y + 10)
                                        State.SetValue(Nothing, MouseButtons.Left)
                                        If (Now - Started).TotalSeconds > 3 Then HidByItself = False : Panel.Visible = False
                                    End Sub
                Tm.Start()
                Try
                    F.ToolStripDropDownButton2_777.PerformClick()
                Finally
                    Tm.Dispose()
                    State.SetValue(Nothing, MouseButtons.None)
                End Try
                Assert.True(HidByItself)
                Assert.True(Rows(F, 1))
                Assert.Equal("Sidorov", F.UsersList.Items(0).Text)
            End Sub)
    End Sub

    ''' <summary>
    ''' The pointer moved to P (C's client coordinates), the left button pressed and released there,
    ''' as the display hands them to the control (its window messages).
    ''' </summary>
    Private Shared Sub Click(C As Control, P As Drawing.Point)
        Dim WndProc As MethodInfo = GetType(Control).GetMethod("WndProc", BindingFlags.NonPublic Or BindingFlags.Instance)
        For Each Msg In {&H200, &H201, &H202}
            WndProc.Invoke(C, {Message.Create(C.Handle, Msg, New IntPtr(If(Msg = &H201, 1, 0)), New IntPtr(P.Y << 16 Or P.X))})
        Next
    End Sub

    ''' <summary>
    ''' The filter panel opened by a click on its tool button: a click on Tarif200's box ticks it, a
    ''' click on its text unticks it, one more on the box ticks it again, and the closed panel
    ''' narrows the list to its client (under Mono the tool strip held the mouse while the panel
    ''' was open, so the panel's first click went to the tool strip; a click on a box raised no
    ''' MouseClick; a click on a text toggled the row selected before it).
    ''' </summary>
    <Fact>
    Public Sub FilterPanelsClickOnARowsBoxOrTextTicksThatRow()
        WithStartedConsole(
            Sub(F)
                ClientsOn("Tarif100", "Ivanov")
                ClientsOn("Tarif200", "Sidorov")
                Assert.True(Rows(F, 2))
                Dim Held As Boolean, Ticks As New List(Of Boolean)
                Dim Tm As New Timer With {.Interval = 50}
                AddHandler Tm.Tick, Sub()
                                        Dim Panel As MenuForm = Application.OpenForms.OfType(Of MenuForm).FirstOrDefault(Function(M) M.Visible)
                                        If IsNothing(Panel) Then Exit Sub
                                        Tm.Stop()
                                        Try
                                            Held = F.TopInformer.Capture
                                            ' The list's rows are drawn by its inner control, which takes the clicks.
                                            Dim Inner As Control = CType(GetType(ListView).GetField("item_control", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Panel.MenuList), Control)
                                            Dim Row As ListViewItem = Panel.MenuList.Items(Panel.Items.FindIndex(Function(I) I.Text = "Tarif200"))
                                            Dim Box As Drawing.Rectangle = CType(GetType(ListViewItem).GetProperty("CheckRectReal", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Row), Drawing.Rectangle)
                                            Dim Text As Drawing.Rectangle = Row.GetBounds(ItemBoundsPortion.Label)
                                            ' Mono's list takes the point of its events from the pointer.
                                            For Each At In {Box, Text, Box}
                                                Cursor.Position = Panel.MenuList.PointToScreen(New Drawing.Point(At.X + At.Width \ 2, At.Y + At.Height \ 2))
                                                Click(Inner, Inner.PointToClient(Cursor.Position))
                                                Ticks.Add(Panel.Items.Single(Function(I) I.Text = "Tarif200").Checked)
                                            Next
                                        Finally
                                            Panel.Visible = False
                                        End Try
                                    End Sub
                Tm.Start()
                Try
                    Dim Button As Drawing.Rectangle = F.ToolStripDropDownButton2_777.Bounds
                    Click(F.TopInformer, New Drawing.Point(Button.X + Button.Width \ 2, Button.Y + Button.Height \ 2))
                Finally
                    Tm.Dispose()
                End Try
                Assert.False(Held)
                Assert.Equal({True, False, True}, Ticks)
                Assert.True(Rows(F, 1))
                Assert.Equal("Sidorov", F.UsersList.Items(0).Text)
            End Sub)
    End Sub

    <Fact>
    Public Sub PaymentMadeThroughTheClientMenuIsInThePaymentsReport()
        WithStartedConsole(
            Sub(F)
                ClientsOn("Tarif100", "Ivanov")
                Assert.True(Rows(F, 1))
                F.UsersList.SelectedIndices.Add(0)
                Answer(Of MoneyOrDays)(Sub(M)
                                           M.MoneyBox.Checked = True
                                           M.AddBall.Text = "100"
                                           M.Button1.PerformClick()
                                       End Sub)
                F.AddCashMenu.PerformClick()
                ' The server's SQL worker writes the payment's moneys row.
                Dim Db As New SQL("", , , , True, , , , True, , 0)
                Core.BG_SQL_Worker.Action2(Db)
                Db.ConnectionClose()
                F.ПомесячныйОтчётОФинансовыхПоступленияхToolStripMenuItem.PerformClick()
                ' The report builds on a thread of its own as it opens: waited for without pumping this
                ' thread's messages (under Mono that can lock against the other thread's windows) until
                ' built whole (its charts last, then its chart button), and only then read and closed
                ' (read and closed midway, its build threw and left an error box open on its thread).
                Dim Report As MoneyReport = Nothing, Till As Date = Now.AddSeconds(20)
                Do Until (Report IsNot Nothing AndAlso Report.ResultList.VirtualListSize = 2 AndAlso Report.ToolStripButton2.Enabled) Or Now > Till
                    Threading.Thread.Sleep(10)
                    Report = Application.OpenForms.OfType(Of MoneyReport).FirstOrDefault
                Loop
                ' The client's row and the total's, this month's column first.
                Dim Row As ListViewItem = Report.ResultList.Items(0)
                ConsoleWindows.CloseOnItsThread(Report)
                Assert.Equal({"Ivanov", "100"}, {Row.Text, Row.SubItems(1).Text})
            End Sub)
    End Sub

    ''' <summary>
    ''' The console started as a new process starts it (no configuration saved in it yet): its
    ''' timer's checks every 31st tick (about 34 s) run to the end, the memory use taken (the
    ''' unsaved configuration's path was Nothing and stopped them with a NullReference).
    ''' </summary>
    <Fact>
    Public Sub TimersChecksRunBeforeTheConfigurationIsSaved()
        WithStartedConsole(Sub(F) Assert.True(MyConfigTests.PumpUntil(Function() F.PrevMemUsage <> 0, 45)),
                           Sub()
                               Core.ActualConfigPath = Nothing
                               Core.LastSaveConfig = Nothing
                           End Sub)
    End Sub

    ''' <summary>
    ''' Two scripts, the client menu's run-scripts item on a client: the list shows both rows whole
    ''' (no scroll bar) and stays where it opened, a click on the second row's box ticks it, and with
    ''' the list closed that script has run for the client and no modal window is left to hold the
    ''' main window (under Mono the list shown with ShowDialog hid itself and left the main window
    ''' taking no input; a window frame and the list's grid took the room of a short list's rows; a
    ''' list narrower than the smallest window laid itself out at the pointer without end).
    ''' </summary>
    <Fact>
    Public Sub RunScriptsItemShowsBothScriptsRunsTheTickedOneAndLeavesTheWindowUsable()
        Dim Out As String = IO.Path.Combine(IO.Path.GetTempPath(), "client-" & Guid.NewGuid.ToString("N") & ".txt")
        WithStartedConsole(
            Sub(F)
                ClientsOn("Tarif100", "Bov")
                Assert.True(Rows(F, 1))
                Core.MyParams.ScriptsList.Add(New ScriptInfo("files", "VAR n = 1", 1, Date.MinValue, 0, False, 7524000011, New Boolean(30) {}, New Boolean(23) {}))
                Core.MyParams.ScriptsList.Add(New ScriptInfo("login", "WriteToFile(""" & Out & """, CLIENTEXT)", 1, Date.MinValue, 0, False, 7524000012, New Boolean(30) {}, New Boolean(23) {}))
                F.UsersList.SelectedIndices.Add(0)
                Dim Scrolls As New List(Of Boolean), Ticked As Boolean, Moved As Boolean = True
                Dim Tm As New Timer With {.Interval = 50}
                AddHandler Tm.Tick, Sub()
                                        Dim Panel As MenuForm = Application.OpenForms.OfType(Of MenuForm).FirstOrDefault(Function(M) M.Visible)
                                        If IsNothing(Panel) Then Exit Sub
                                        Tm.Stop()
                                        Try
                                            MyConfigTests.PumpUntil(Function() False, 1)
                                            For Each Bar In {"h_scroll", "v_scroll"}
                                                Scrolls.Add(CType(GetType(ListView).GetField(Bar, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Panel.MenuList), Control).Visible)
                                            Next
                                            Dim Opened As Drawing.Point = Panel.Location
                                            Dim Inner As Control = CType(GetType(ListView).GetField("item_control", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Panel.MenuList), Control)
                                            Dim Box As Drawing.Rectangle = CType(GetType(ListViewItem).GetProperty("CheckRectReal", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Panel.MenuList.Items(1)), Drawing.Rectangle)
                                            Cursor.Position = Panel.MenuList.PointToScreen(New Drawing.Point(Box.X + Box.Width \ 2, Box.Y + Box.Height \ 2))
                                            Click(Inner, Inner.PointToClient(Cursor.Position))
                                            MyConfigTests.PumpUntil(Function() False, 1)
                                            Ticked = Panel.Items(1).Checked
                                            Moved = Panel.Location <> Opened
                                        Finally
                                            Panel.Visible = False
                                        End Try
                                    End Sub
                Tm.Start()
                Try
                    F.ВыполнитьСкриптДляАбонентовToolStripMenuItem.PerformClick()
                Finally
                    Tm.Dispose()
                End Try
                Assert.Equal({False, False}, Scrolls)
                Assert.False(Moved)
                Assert.True(Ticked)
                Assert.True(MyConfigTests.PumpUntil(Function() IO.File.Exists(Out) AndAlso New IO.FileInfo(Out).Length > 0, 10))
                Assert.Equal("Bov", IO.File.ReadAllText(Out))
                Dim Modal As Collections.Stack = GetType(Form).Assembly.GetType("System.Windows.Forms.XplatUIX11").GetField("ModalWindows", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
                Assert.Equal(0, Modal.Count)
            End Sub)
        IO.File.Delete(Out)
    End Sub

End Class
