Imports System.Windows.Forms
Imports Xunit
Imports MellaRio.ZentaLia

Partial Public Class MainWindowTests

    ''' <summary>
    ''' A row of a virtual list whose text (or, with Column, that column's text) is Text.
    ''' </summary>
    Private Shared Function RowOf(L As ListView, Text As String, Optional Column As Integer = 0) As Integer
        Return Enumerable.Range(0, L.VirtualListSize).First(Function(i) L.Items(i).SubItems(Column).Text = Text)
    End Function

    ''' <summary>
    ''' Ivanov's payments of 150 and 50 today in the database: his payments window lists them with
    ''' their total and the cashier's under them; the 50 corrected to 60 there is 60 in moneys.
    ''' </summary>
    <Fact>
    Public Sub PaymentsWindowListsThePaymentsWithTotalsAndACorrectionReachesTheServer()
        ClientCardTests.EnsureTables("moneys")
        ActivitySmsTests.Exec("DELETE FROM `moneys`")
        WithWindow(Sub(F)
                       ActivitySmsTests.Databases()
                       Dim Ivanov = OnServer("Ivanov").Autorize.ShortGUID, Now_ As Long = CLng((Now - #1/1/1970#).TotalMilliseconds)
                       For Each Sum In {150, 50}
                           ActivitySmsTests.Exec("INSERT INTO `moneys` (`user_name`,`moneytime`,`cash`,`cash_name`,`value1`,`actball`,`client_login`,`actionid`,`actionsubid`,`basevalue`,`actionsubsubid`) VALUES (@p0, @p1, @p2, '', 'cash', 0, 'ivanov', 1, '74955', @p2, '')", Ivanov, Now_, Sum)
                       Next
                       F.PaymentsMenu.PerformClick()
                       Assert.True(MainLoginTests.WaitFor(Function() Application.OpenForms.OfType(Of MellaRio.MoneyBilling).Any(Function(W) W.BillingList.VirtualListSize > 0), 20), "no payments listed")
                       Dim M = Application.OpenForms.OfType(Of MellaRio.MoneyBilling).First
                       ' The two payments, then the header, the period's total and the cashier's.
                       Assert.Equal(5, M.BillingList.VirtualListSize)
                       Assert.Equal("200", M.BillingList.Items(3).SubItems(2).Text)
                       Assert.Equal("200", M.BillingList.Items(4).SubItems(2).Text)
                       M.BillingList.SelectedIndices.Add(RowOf(M.BillingList, "50", 2))
                       Answer(Of EditMoneyStat)(Sub(D)
                                                    D.Summ.Text = "60"
                                                    D.OKButton.PerformClick()
                                                End Sub)
                       M.ToolStripMenuItem1.PerformClick()
                       Assert.Equal(1L, ActivitySmsTests.Count("SELECT COUNT(*) FROM `moneys` WHERE `cash` = 60 AND `corrected` = 1"))
                       Assert.Equal("210", M.BillingList.Items(3).SubItems(2).Text)
                   End Sub)
    End Sub

    ''' <summary>
    ''' A payment of 250 added from Ivanov's payments window (the payments list's add-payment item,
    ''' confirmed for the window's one client) is Ivanov's in moneys.
    ''' </summary>
    <Fact>
    Public Sub PaymentAddedInThePaymentsWindowIsTheClients()
        ClientCardTests.EnsureTables("moneys")
        ActivitySmsTests.Exec("DELETE FROM `moneys`")
        WithWindow(Sub(F)
                       ActivitySmsTests.Databases()
                       F.UsersList.SelectedIndices.Add(Row(F, "Ivanov"))
                       F.PaymentsMenu.PerformClick()
                       Dim M = Application.OpenForms.OfType(Of MellaRio.MoneyBilling).Last
                       Answer(Of EditMoneyStat)(Sub(D)
                                                    D.Summ.Text = "250"
                                                    Answer(Of Form)(Sub(B) B.DialogResult = DialogResult.OK, "Form")
                                                    D.OKButton.PerformClick()
                                                End Sub)
                       M.ДобавитьПлатёжToolStripMenuItem.PerformClick()
                       Assert.Equal(1L, ActivitySmsTests.Count("SELECT COUNT(*) FROM `moneys` WHERE `cash` = 250 AND `user_name` = '" & OnServer("Ivanov").Autorize.ShortGUID & "'"))
                   End Sub)
    End Sub

    ''' <summary>
    ''' Ivanov removed from the list and restored in the removed clients window is the server's
    ''' client again and in the list.
    ''' </summary>
    <Fact>
    Public Sub RemovedClientRestoredInTheConsoleIsTheServersClientAgain()
        WithWindow(Sub(F)
                       Answer(Of Form)(Sub(M) M.DialogResult = DialogResult.OK, "MessageBoxForm")
                       F.RemoveClientMenu.PerformClick()
                       Assert.True(MainLoginTests.WaitFor(Function() Not Global.Core.UsersArray.Exists(Function(U) U.Autorize.Client = "Ivanov"), 20), "not removed on the server")
                       F.УдалённыйКлиентыToolStripMenuItem.PerformClick()
                       Dim R = Application.OpenForms.OfType(Of RemovedClients).Last
                       Assert.True(MainLoginTests.WaitFor(Function() R.UsersList.VirtualListSize > 0, 20), "removed in the console: " & String.Join(",", MellaRio.Core.MyParams.RemovedUsers.Select(Function(U) U.Autorize.Client)))
                       R.UsersList.SelectedIndices.Add(RowOf(R.UsersList, "Ivanov"))
                       Answer(Of Form)(Sub(M) M.DialogResult = DialogResult.OK, "MessageBoxForm")
                       R.ВосстановитьКлиентаToolStripMenuItem.PerformClick()
                       Assert.True(MainLoginTests.WaitFor(Function() Global.Core.UsersArray.Exists(Function(U) U.Autorize.Client = "Ivanov"), 20), "not restored on the server")
                       Assert.True(MainLoginTests.WaitFor(Function() F.UsersList.VirtualListSize = 2, 20), "the list shows " & F.UsersList.VirtualListSize)
                   End Sub)
    End Sub

    ''' <summary>
    ''' An SMS written in the SMS window to both chosen clients is in the server's SMS queue for
    ''' each of them.
    ''' </summary>
    <Fact>
    Public Sub SmsToTheChosenClientsIsInTheServersQueue()
        WithWindow(Sub(F)
                       F.UsersList.SelectedIndices.Add(Row(F, "Petrov"))
                       F.SendSMSmenu.PerformClick()
                       Dim S = Application.OpenForms.OfType(Of AddSMS).Last
                       S.MessageTextBox.Text = "Оплата до 5 числа"
                       ' A send time outside the sending hours is confirmed.
                       Answer(Of Form)(Sub(M) M.DialogResult = DialogResult.OK, "MessageBoxForm")
                       S.Button1.PerformClick()
                       Dim Queued = Function() Global.Core.MyParams.SMS_Stack.Where(Function(Q) Q.Text = "Оплата до 5 числа").Select(Function(Q) Q.Usr.Autorize.Client).OrderBy(Function(N) N).ToArray
                       Assert.True(MainLoginTests.WaitFor(Function() Queued().Length = 2, 20), "queued for: " & String.Join(",", Queued()))
                       Assert.Equal({"Ivanov", "Petrov"}, Queued())
                   End Sub)
    End Sub

    ''' <summary>
    ''' The news item opens the news window, which lists the server's news (the database's) and
    ''' hides one there for the server's clients.
    ''' </summary>
    <Fact>
    Public Sub NewsWindowListsTheServersNewsAndHidesOne()
        ClientCardTests.EnsureTables("news")
        ActivitySmsTests.Exec("DELETE FROM `news`")
        ActivitySmsTests.Exec("INSERT INTO `news` (`actiondate`,`newsheader`,`newstext`,`planetext`,`filename`,`linkedobjects`,`isvisible`) VALUES (NOW(), 'Новые тарифы', '', 'С января', 'a.html', '', 1)")
        WithWindow(Sub(F)
                       ActivitySmsTests.Databases()
                       F.NewsMenu.PerformClick()
                       Dim N = Application.OpenForms.OfType(Of News).Last
                       N.ToolStripButton1_Click(N, EventArgs.Empty)
                       Assert.Equal(1, N.NewsList.VirtualListSize)
                       Assert.Equal("Новые тарифы", N.NewsList.Items(0).SubItems(1).Text)
                       N.NewsList.SelectedIndices.Add(0)
                       Answer(Of Form)(Sub(M) M.DialogResult = DialogResult.OK, "MessageBoxForm")
                       N.СкрытьНовостьToolStripMenuItem.PerformClick()
                       Assert.Equal(0L, ActivitySmsTests.Count("SELECT COUNT(*) FROM `news` WHERE `isvisible` = 1"))
                   End Sub)
    End Sub

    ''' <summary>
    ''' A news item made in the news window (its new-item button, the editor's headline, OK, the list of
    ''' the tariffs and groups it is for closed) is in the server's news, shown, with that headline.
    ''' </summary>
    <Fact>
    Public Sub NewsItemMadeInTheEditorIsInTheServersNews()
        ClientCardTests.EnsureTables("news")
        ActivitySmsTests.Exec("DELETE FROM `news`")
        WithWindow(Sub(F)
                       ActivitySmsTests.Databases()
                       F.NewsMenu.PerformClick()
                       Dim N = Application.OpenForms.OfType(Of News).Last
                       Answer(Of Add_News)(Sub(A)
                                               A.NewsHeader.Text = "Праздничный график"
                                               Answer(Of MenuForm)(Sub(M) M.Hide())
                                               A.OKButton.PerformClick()
                                           End Sub)
                       N.ToolStripButton5.PerformClick()
                       Assert.Equal(1L, ActivitySmsTests.Count("SELECT COUNT(*) FROM `news` WHERE `isvisible` = 1 AND `newsheader` = 'Праздничный график'"))
                   End Sub)
    End Sub

    ''' <summary>
    ''' A service made in the lists window (its new-service button, the extra-service window's OK)
    ''' is listed on the services tab once the server has it, without a new logon.
    ''' </summary>
    <Fact>
    Public Sub ServiceMadeInTheListsWindowIsListedAtOnce()
        WithWindow(Sub(F)
                       F.ГруппыToolStripMenuItem1.PerformClick()
                       Dim G = Application.OpenForms.OfType(Of MellaRio.GRPForm).Last
                       G.TabControl1.SelectedIndex = 2
                       Answer(Of MellaRio.AddTurboOrCredit)(Sub(A)
                                                               A.NameText.Text = "Антенна"
                                                               A.PaySize.Text = "50"
                                                               A.OkButtonMain.PerformClick()
                                                           End Sub)
                       G.ToolStripButton40.PerformClick()
                       Assert.True(MainLoginTests.WaitFor(Function() Global.Core.MyParams.ClientServices.Exists(Function(S) S.Name = "Антенна"), 20), "the server has no service")
                       ' The server's transport loop (not started here) sends the consoles their
                       ' changed lists.
                       Call New Global.ZentaLia.ServiceBG().CheckResend()
                       Assert.True(MainLoginTests.WaitFor(Function() Enumerable.Range(0, G.ServicesList.VirtualListSize).Any(Function(i) G.ServicesList.Items(i).Text = "Антенна"), 20), "the service is not listed")
                   End Sub)
    End Sub

    ''' <summary>
    ''' The monthly payments report of the chosen client opens on its own thread and leaves no
    ''' database wait box behind.
    ''' </summary>
    <Fact>
    Public Sub MonthlyReportLeavesNoWaitBox()
        ClientCardTests.EnsureTables("moneys")
        WithWindow(Sub(F)
                       ActivitySmsTests.Databases()
                       F.ПомесячныйОтчётОФинансовыхПоступленияхToolStripMenuItem.PerformClick()
                       Assert.True(MainLoginTests.WaitFor(Function() Application.OpenForms.OfType(Of MoneyReport).Any(Function(W) W.Visible), 20), "no report")
                       Dim R = Application.OpenForms.OfType(Of MoneyReport).First
                       ' Longer than the box's delay before it shows (1.2 s).
                       Threading.Thread.Sleep(3000)
                       Dim Boxes = Application.OpenForms.OfType(Of MellaRio.GetingData).Where(Function(W) W.Visible).Count
                       R.Invoke(Sub() R.Close())
                       Assert.Equal(0, Boxes)
                   End Sub)
    End Sub
End Class
