Imports System.Windows.Forms
Imports MySqlConnector
Imports Xunit
Imports ZentaLia

''' <summary>
''' The local console's jobs, each started from the main window (its menu item's or button's own
''' click) and carried on in the window it opens through that window's own handlers, on the local
''' database "billing" (README) and the clients, tariffs and groups of this process's server.
''' </summary>
<Collection("Core state")>
Partial Public Class LocalConsoleJobsTests

    Private Const Db As String = "Server=127.0.0.1;Port=3306;Database=billing;User ID=billing;Password=billing"

    ''' <summary>
    ''' The core's settings and lists pointed at the local database (its tables made where
    ''' missing), a tariff and a group, and the administrator the local console works as (who
    ''' sees the tariff's clients).
    ''' </summary>
    Public Sub New()
        Core.CreateParams(False)
        Core.RemovedUsers.Clear()
        Core.SLC = New SaveLoadCore
        Core.SLC2 = New SaveLoadCore2
        Core.SLC3 = New SaveLoadCore3
        Core.BG_Fee = New FeeMonitor
        Core.BG_SQL_Worker = New SQL_BG2
        Core.NW = New NewWeb
        Core.BG_Worker = New BG_Class
        With Core.MyParams
            .MySQLSrv = "127.0.0.1" : .MySQL_Port = 3306 : .MySQL_DB_Name = "billing" : .MySQL_Login = "billing" : .MySQL_Pass = "billing"
        End With
        Core.CheckMySQLSchema(Core.GetNewSQLConnection())
        Core.MyParams.Tarifs.Add(New Settings.TarifInfo("Home", 0, "10", Settings.TarifInfo.TariffPaymentType.Everyday, False, 0, False, 0))
        Core.MyParams.Groups.Add(New Settings.GroupInfo("North", 0, "", 0, 0))
        Core.AddAdminCashier()
        Core.ReadPlugins()
        Core.MyParams.CreateColumnsList()
    End Sub

    ''' <summary>
    ''' Runs a statement on the local database (test data, clean-up).
    ''' </summary>
    Private Shared Sub Sql(Text As String)
        Using C As New MySqlConnection(Db)
            C.Open()
            Using Cmd As New MySqlCommand(Text, C)
                Cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' The first column of a query's rows.
    ''' </summary>
    Friend Shared Function Column(Text As String) As List(Of String)
        Dim Rows As New List(Of String)
        Using C As New MySqlConnection(Db)
            C.Open()
            Using Cmd As New MySqlCommand(Text, C)
                Using R = Cmd.ExecuteReader
                    While R.Read
                        Rows.Add(Convert.ToString(R.GetValue(0)))
                    End While
                End Using
            End Using
        End Using
        Return Rows
    End Function

    ''' <summary>
    ''' The main window shown on its own thread; Body runs there. No job logs an error.
    ''' </summary>
    Friend Shared Sub WithMainWindow(Body As Action(Of MainForm))
        FormEventsTests.OnWindowThread(
            Sub()
                Dim F As New MainForm
                Core.MainFRM = F
                Try
                    F.Show()
                    Body(F)
                    Assert.True(Core.MyParams.ErrorsStack.Count = 0, String.Join(vbLf, Core.MyParams.ErrorsStack))
                Finally
                    For Each W As Form In Application.OpenForms.Cast(Of Form).ToList
                        W.Dispose()
                    Next
                    Core.MainFRM = Nothing
                End Try
            End Sub)
    End Sub

    ''' <summary>
    ''' The open window of type T (waited for while the messages run).
    ''' </summary>
    Private Shared Function Opened(Of T As Form)() As T
        Assert.True(MyConfigTests.PumpUntil(Function() Application.OpenForms.OfType(Of T).Any(Function(W) W.Visible)), GetType(T).Name & " did not open")
        Return Application.OpenForms.OfType(Of T).Last(Function(W) W.Visible)
    End Function

    ''' <summary>
    ''' Brings the tab pages that hold the control to the front, as the operator does before a click.
    ''' </summary>
    Private Shared Sub Reveal(C As Control)
        Do Until IsNothing(C.Parent)
            If TypeOf C Is TabPage Then CType(C.Parent, TabControl).SelectedTab = CType(C, TabPage)
            C = C.Parent
        Loop
    End Sub

    ''' <summary>
    ''' Presses OK on the next message box; returns the boxes seen.
    ''' </summary>
    Private Shared Function ConfirmMessage() As List(Of Form)
        Return Answer(Of Form)(Sub(W) W.DialogResult = DialogResult.OK, "MessageBoxForm")
    End Function

    ''' <summary>
    ''' Clients: two clients added in the card (AddUsr) the main window's add item opens (a
    ''' used login refused), listed; one found by the search box and renamed in its card; the
    ''' other removed through the remove item and restored in the removed clients' window.
    ''' </summary>
    <Fact>
    Public Sub ClientsAreAddedFoundEditedRemovedAndRestoredFromTheMainWindow()
        WithMainWindow(
            Sub(F)
                Dim Card = CardOfTwoNewClients(F)
                Assert.Equal({"client1", "client2"}, Core.UsersArray.Select(Function(U) U.Autorize.Client).ToArray)
                Assert.All(Core.UsersArray, Sub(U) Assert.Equal("Home", U.Billing.Tarif.Name))
                Assert.All(Core.UsersArray, Sub(U) Assert.Equal("North", U.Billing.Group.Name))
                Assert.Equal("10.0.0.2", Core.UsersArray(1).Autorize.IP_MAC(0).IP)

                ' A login that a client already has is refused with a message.
                Card.NameText.Text = "client3"
                Card.LoginText.Text = "login1"
                Card.PassText.Text = "pass3"
                Dim Boxes = ConfirmMessage()
                Card.Button1.PerformClick()
                Assert.Single(Boxes)
                Assert.Equal(Core.Bad_Data_Color, Card.LoginText.ForeColor)
                Assert.Equal(2, Core.UsersArray.Count)
                Card.Close()

                ' The list shows both; the search box finds the second, whose card gets a new name.
                F.ProcessColumns()
                F.FillUsersList()
                Assert.Equal(2, F.UsersList.VirtualListSize)
                F.Filter_777.Text = "client2"
                F.FillUsersList()
                Assert.Equal(1, F.UsersList.VirtualListSize)
                F.UsersList.SelectedIndices.Add(0)
                F.EditClientMenu.PerformClick()
                Card = Opened(Of AddUsr)()
                Assert.Equal("client2", Card.NameText.Text)
                Card.NameText.Text = "client2b"
                Card.Button1.PerformClick()
                Assert.Equal("client2b", Core.UsersArray(1).Autorize.Client)

                ' Removed from the list, then restored in the removed clients' window.
                F.Filter_777.Text = ""
                F.FillUsersList()
                F.UsersList.SelectedIndices.Clear()
                Dim Removed = Core.UsersArray(0)
                F.UsersList.SelectedIndices.Add(Enumerable.Range(0, 2).Single(Function(i) F.UsersList.Items(i).Text = "client1"))
                ConfirmMessage()
                F.RemoveClientMenu.PerformClick()
                Assert.DoesNotContain(Removed, Core.UsersArray)
                Assert.Contains(Removed, Core.MyParams.RemovedUsers)
                F.УдалённыйКлиентыToolStripMenuItem.PerformClick()
                Dim Bin = Opened(Of RemovedClients)()
                FormEventsTests.Activate(Bin)
                Assert.Equal(1, Bin.UsersList.VirtualListSize)
                Bin.UsersList.SelectedIndices.Add(0)
                ConfirmMessage()
                Bin.ВосстановитьКлиентаToolStripMenuItem.PerformClick()
                Assert.Contains(Removed, Core.UsersArray)
                Assert.Empty(Core.MyParams.RemovedUsers)

            End Sub)
    End Sub

    ''' <summary>
    ''' Groups, LANs and deny rules: the lists window of the main menu on its groups; two
    ''' groups added in the group window; a LAN in the LAN window; a deny rule from the LAN to a
    ''' tariff in the rule window, once refused while both ends are "all addresses".
    ''' </summary>
    <Fact>
    Public Sub GroupsLansAndDenyRulesAreAddedInTheListsWindow()
        WithMainWindow(
            Sub(F)
                F.ГруппыToolStripMenuItem1.PerformClick()
                Dim Lists = Opened(Of GRPForm)()
                Assert.Equal(0, Lists.TabControl1.SelectedIndex)
                For Each Name In {"South", "East"}
                    Answer(Of AddUserGroup)(Sub(G)
                                                G.NameText.Text = Name
                                                G.OKButton.PerformClick()
                                            End Sub)
                    Lists.ToolStripButton15.PerformClick()
                Next
                Assert.Equal({"North", "South", "East"}, Core.MyParams.Groups.Select(Function(G) G.Name).ToArray)
                Assert.Equal(3, Lists.GroupsList.VirtualListSize)

                Answer(Of LanFRM)(Sub(L)
                                      L.NameText.Text = "Office"
                                      L.LansList.Text = "192.168.5.0/24"
                                      L.OKButton.PerformClick()
                                      L.CButton.PerformClick()
                                  End Sub)
                Lists.ToolStripMenuItem6.PerformClick()
                Assert.Equal("Office", Core.MyParams.LansList.Single.Name)

                Dim Refused As List(Of Form) = Nothing
                Answer(Of DenyFRM)(Sub(D)
                                       Refused = ConfirmMessage()
                                       D.OKButton.PerformClick()
                                       D.NameText.Text = "No office to Home"
                                       D.AtAddr.SelectedItem = "Office"
                                       D.ToAddr.SelectedItem = "[Home]"
                                       D.OKButton.PerformClick()
                                   End Sub)
                Lists.ToolStripMenuItem9.PerformClick()
                Assert.Single(Refused)
                Dim Rule = Core.MyParams.DenyList.Single
                Assert.Equal("No office to Home", Rule.Name)
                Assert.Equal(Settings.DenyListInfo.TargetType.AdrList, Rule.AtType)
                Assert.Equal(Settings.DenyListInfo.TargetType.Tarif, Rule.ToType)
                Assert.Equal(CStr(Core.MyParams.Tarifs(0).GUID), CStr(Rule.ToAddr))
            End Sub)
    End Sub

    ''' <summary>
    ''' Cards: the cards window of the main window; a batch of three cards of 100 made in the
    ''' batch window (a bad count refused first) and listed; a selling point added in the selling
    ''' window and given to two of the cards; one used by an agent, the used and the unused listed.
    ''' </summary>
    <Fact>
    Public Sub CardsAreMadeListedAndGivenToASellingPoint()
        Sql("DELETE FROM `cards`")
        WithMainWindow(
            Sub(F)
                F.КартыОплатыToolStripMenuItem.PerformClick()
                Dim Cards = Opened(Of CardsFRM)()
                Dim Refused As List(Of Form) = Nothing
                Answer(Of CreateCards)(Sub(C)
                                           FormEventsTests.Activate(C)
                                           C.CardsN.Text = "x"
                                           Refused = ConfirmMessage()
                                           C.Button1.PerformClick()
                                           C.CardsN.Text = "3"
                                           C.ParN.Text = "100"
                                           C.Button1.PerformClick()
                                       End Sub)
                Cards.NewCard.PerformClick()
                Assert.Single(Refused)
                Assert.Equal({"100", "100", "100"}, Column("SELECT `cardpar` FROM `cards`"))
                Assert.True(MyConfigTests.PumpUntil(Function() Cards.CardsList.VirtualListSize = 3), "the list shows no 3 cards")

                Cards.ToolStripButton8.PerformClick()
                Dim Points = Opened(Of SellCards)()
                Answer(Of AddSellCard)(Sub(A)
                                           A.NameText.Text = "Kiosk"
                                           A.Button1.PerformClick()
                                       End Sub)
                Points.ToolStripButton15.PerformClick()
                Dim Kiosk = Core.MyParams.SellingPoints.Single
                Assert.Equal("Kiosk", Kiosk.Name)
                Points.Close()

                Cards.CardsList.SelectedIndices.Add(0)
                Cards.CardsList.SelectedIndices.Add(1)
                Answer(Of SelectSellingPoint)(Sub(S)
                                                  S.SellPointsBOX.Text = "Kiosk"
                                                  S.Button1.PerformClick()
                                              End Sub)
                Cards.ВыбратьПунктПродажиToolStripMenuItem.PerformClick()
                Assert.Equal(2, Column("SELECT `cardno` FROM `cards` WHERE `selling_point` = " & Kiosk.GUID).Count)

                ' A card used by a client's agent (the agent's card job writes it so), then the used and unused ones.
                Sql("UPDATE `cards` SET `cardpar` = '0', `activatedate` = NOW(), `activator` = 'login1' WHERE `cardno` = " & Column("SELECT MIN(`cardno`) FROM `cards`")(0))
                Cards.ИспользованныеToolStripMenuItem.PerformClick()
                Assert.True(MyConfigTests.PumpUntil(Function() Cards.CardsList.VirtualListSize = 1), "the used cards are not 1")
                Cards.НеиспользованныеToolStripMenuItem.PerformClick()
                Assert.True(MyConfigTests.PumpUntil(Function() Cards.CardsList.VirtualListSize = 2), "the unused cards are not 2")
            End Sub)
    End Sub

    ''' <summary>
    ''' Cards: two batches of three cards of 100 made in the cards window's batch window as it
    ''' opens (its pay type on the first, its enable tick on) come out of that pay type, enabled,
    ''' and listed; the cards window then closes with its list focused, and the main window stays.
    ''' </summary>
    <Fact>
    Public Sub CardBatchesAreListedAndTheCardsWindowCloses()
        Sql("DELETE FROM `cards`")
        WithMainWindow(
            Sub(F)
                F.КартыОплатыToolStripMenuItem.PerformClick()
                Dim Cards = Opened(Of CardsFRM)()
                For Each Batch In {1, 2}
                    Answer(Of CreateCards)(Sub(C)
                                               C.CardsN.Text = "3"
                                               C.ParN.Text = "100"
                                               C.Button1.PerformClick()
                                           End Sub)
                    Cards.NewCard.PerformClick()
                Next
                Assert.Equal(Enumerable.Repeat("0 1", 6), Column("SELECT CONCAT(`moneytype`, ' ', `isenabled`) FROM `cards`"))
                Assert.True(MyConfigTests.PumpUntil(Function() Cards.CardsList.VirtualListSize = 6), "the list shows no 6 cards")
                Cards.CardsList.Focus()
                Cards.Close()
                Assert.True(MyConfigTests.PumpUntil(Function() Cards.IsDisposed))
                Assert.True(F.Visible)
            End Sub)
    End Sub

    ''' <summary>
    ''' Cards: the cards window's text export of the selected card says the cards were saved when
    ''' the file is written, and that the writing failed when the file cannot be made (no such
    ''' file can be made in /proc).
    ''' </summary>
    <Fact>
    Public Sub CardsTextExportSaysWhetherTheFileWasWritten()
        Sql("DELETE FROM `cards`")
        WithMainWindow(
            Sub(F)
                F.КартыОплатыToolStripMenuItem.PerformClick()
                Dim Cards = Opened(Of CardsFRM)()
                Answer(Of CreateCards)(Sub(C)
                                           C.CardsN.Text = "1"
                                           C.ParN.Text = "100"
                                           C.Button1.PerformClick()
                                       End Sub)
                Cards.NewCard.PerformClick()
                Assert.True(MyConfigTests.PumpUntil(Function() Cards.CardsList.VirtualListSize = 1), "the list shows no card")
                Cards.CardsList.SelectedIndices.Add(0)
                Dim Said As String = Nothing
                Dim Text As String = ExportedText(Sub(Name) Said = ExportMessages(Sub() Cards.ToolStripMenuItem5.PerformClick(), Name))
                Assert.Equal("Strings(402) | Strings(403)", Said)
                Assert.Contains(Column("SELECT `cardlogin` FROM `cards`").Single, Text)
                Assert.Equal("Strings(402) | Strings(355)", ExportMessages(Sub() Cards.ToolStripMenuItem5.PerformClick(), "/proc/cards.txt"))
            End Sub)
    End Sub

    ''' <summary>
    ''' Payments: the payments window's text export to a file that cannot be made shows the
    ''' error alone, not that the payments were saved.
    ''' </summary>
    <Fact>
    Public Sub PaymentsTextExportToAFileThatCannotBeMadeShowsTheErrorAlone()
        AddClientsAndPayments(Now.AddMinutes(-4), 200)
        WithMainWindow(
            Sub(F)
                F.PaymentsMenu.PerformClick()
                Dim Pays = Opened(Of MoneyBilling)()
                Pays.ЗаМесяцToolStripMenuItem.PerformClick()
                Pays.BillingList.SelectedIndices.Add(Enumerable.Range(0, Pays.BillingList.VirtualListSize).First(Function(i) IsDate(Pays.BillingList.Items(i).Text)))
                Dim Said As String = ExportMessages(Sub() Pays.ToolStripMenuItem10.PerformClick(), "/proc/payments.txt")
                Assert.DoesNotContain("Strings(187)", Said)
                Assert.Contains("payments.txt", Said)
                Core.MyParams.ErrorsStack.Clear()
            End Sub)
    End Sub

    ''' <summary>
    ''' The message boxes an export started by Export shows (each answered OK), with FileName
    ''' given in its save dialog.
    ''' </summary>
    Private Shared Function ExportMessages(Export As Action, FileName As String) As String
        Answer(Of Form)(Sub(D)
                            D.Controls.OfType(Of ComboBox).First(Function(X) X.DropDownStyle = ComboBoxStyle.DropDown).Text = FileName
                            D.AcceptButton.PerformClick()
                        End Sub, "DialogForm")
        Return ConsoleWindows.MessageShown(Export, DialogResult.OK)
    End Function

    ''' <summary>
    ''' A local SMTP server (Debian's python3-aiosmtpd, .ci/run installs it) on a free port of
    ''' this machine that keeps each mail as a file in the new maildir Box (its "new" folder).
    ''' </summary>
    Private Shared Function StartSmtp(Box As String, ByRef Port As Integer) As Process
        Dim L As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        L.Start()
        Port = CType(L.LocalEndpoint, Net.IPEndPoint).Port
        L.Stop()
        If IO.Directory.Exists(Box) Then IO.Directory.Delete(Box, True)
        Dim P = Process.Start(New ProcessStartInfo("/usr/bin/python3", "-m aiosmtpd -n -l 127.0.0.1:" & Port & " -c aiosmtpd.handlers.Mailbox " & Box) With {.UseShellExecute = False})
        Dim PortCopy As Integer = Port
        Assert.True(MyConfigTests.PumpUntil(Function()
                                                 Try
                                                     Using C As New Net.Sockets.TcpClient("127.0.0.1", PortCopy)
                                                         Return True
                                                     End Using
                                                 Catch
                                                     Return False
                                                 End Try
                                             End Function), "the SMTP server did not start")
        Return P
    End Function

    ''' <summary>
    ''' The mails the SMTP server of StartSmtp kept in Box, once Count of them are there.
    ''' </summary>
    Private Shared Function Mails(Box As String, Count As Integer) As String()
        Dim Found As String() = {}
        MyConfigTests.PumpUntil(Function()
                                    Found = If(IO.Directory.Exists(Box & "/new"), IO.Directory.GetFiles(Box & "/new").Select(Function(N) IO.File.ReadAllText(N)).ToArray, {})
                                    Return Found.Length >= Count
                                End Function)
        Return Found
    End Function

    ''' <summary>
    ''' Mail: the mail settings of the lists window (its SMS cards page) pointed at a local SMTP
    ''' server; their test mail reaches the account.
    ''' </summary>
    <Fact>
    Public Sub MailSettingsSendTheirTestMailToTheLocalServer()
        Dim Box As String = "/tmp/zentalia-mail-" & Process.GetCurrentProcess.Id
        Dim Port As Integer
        Dim Smtp = StartSmtp(Box, Port)
        Try
            WithMainWindow(
                Sub(F)
                    Assert.Single(SendTestMail(F, Port))
                    Assert.Equal("127.0.0.1", Core.MyParams.MailInfo.SrvAdr)
                    Assert.Equal(CStr(Port), CStr(Core.MyParams.MailInfo.SrvPort))
                    Dim Got = Mails(Box, 1)
                    Assert.Single(Got)
                    Assert.Contains("To: billing@localhost", Got(0))
                End Sub)
        Finally
            Smtp.Kill()
            Smtp.WaitForExit()
        End Try
    End Sub

    ''' <summary>
    ''' Mail: the mail settings' test mail to a port where nothing listens says its failure in a
    ''' box.
    ''' </summary>
    <Fact>
    Public Sub MailSettingsTestMailSaysItsFailure()
        WithMainWindow(
            Sub(F) Assert.Single(SendTestMail(F, ConsoleWindows.FreePort)))
    End Sub

    ''' <summary>
    ''' The mail settings of the lists window (its SMS cards page) pointed at Port of this
    ''' machine, their test mail sent and the settings kept: the message boxes it showed.
    ''' </summary>
    Private Shared Function SendTestMail(F As MainForm, Port As Integer) As List(Of Form)
        F.SMSкартыToolStripMenuItem.PerformClick()
        Dim Lists = Opened(Of GRPForm)()
        Reveal(Lists.Button3)
        Dim Boxes As List(Of Form) = Nothing
        Answer(Of MailConfig)(Sub(M)
                                  M.smtpText.Text = "127.0.0.1"
                                  M.PortText.Text = CStr(Port)
                                  M.NameText.Text = "billing@localhost"
                                  M.SenderName.Text = "Billing"
                                  Boxes = ConfirmMessage()
                                  M.Button1.PerformClick()
                                  M.OKButton.PerformClick()
                              End Sub)
        Lists.Button3.PerformClick()
        Return Boxes
    End Function

    ''' <summary>
    ''' Two clients of the Home tariff, as the server holds them.
    ''' </summary>
    Private Shared Sub AddClients()
        For Each N In {1, 2}
            Dim U As New User(False)
            U.Autorize.Client = "client" & N
            U.Autorize.Login = "login" & N
            U.Autorize.Enabled = True
            U.Billing.SetTarif("Home")
            Core.UsersArray.Add(U)
        Next
    End Sub

    ''' <summary>
    ''' Tickets and a mail to a client: the tickets window of the main window; two tickets
    ''' made in its new-ticket window and listed; the first one's comment changed in its ticket
    ''' window and the ticket closed in the closing window, which mails the client through the
    ''' mail settings' SMTP server (the closing refused once while no way to tell him is ticked).
    ''' </summary>
    <Fact>
    Public Sub TicketsAreMadeEditedAndClosedWithAMailToTheClient()
        Sql("DELETE FROM `tickets`")
        AddClients()
        Core.UsersArray(0).PersonalInfo.Mail = "client1@localhost"
        Dim Box As String = "/tmp/zentalia-mail-" & Process.GetCurrentProcess.Id
        Dim Port As Integer
        Dim Smtp = StartSmtp(Box, Port)
        With Core.MyParams.MailInfo
            .SrvAdr = "127.0.0.1" : .SrvPort = Port : .SrvAcc = "billing@localhost"
        End With
        Try
            WithMainWindow(
                Sub(F)
                    F.TicketsMenu.PerformClick()
                    Dim Tickets = Opened(Of UsrMessages)()
                    For Each N In {1, 2}
                        Answer(Of AddTicketFRM)(Sub(A)
                                                    A.ClientsBOX.Text = "client" & N
                                                    A.prichina.Text = "No link " & N
                                                    A.Button1.PerformClick()
                                                End Sub)
                        Tickets.ToolStripButton5.PerformClick()
                    Next
                    Assert.Equal({"No link 1", "No link 2"}, Column("SELECT `tickettext` FROM `tickets` ORDER BY `id`"))
                    Assert.Equal(Core.UsersArray.Select(Function(U) CStr(U.Autorize.ShortGUID)), Column("SELECT `user_name` FROM `tickets` ORDER BY `id`"))
                    Assert.Equal(2, Tickets.MsgsList.VirtualListSize)

                    Dim First As Integer = Enumerable.Range(0, 2).Single(Function(i) Tickets.MsgsList.Items(i).SubItems(6).Tag = "No link 1")
                    Tickets.MsgsList.SelectedIndices.Add(First)
                    Dim Refused As List(Of Form) = Nothing
                    Answer(Of TicketEdit)(Sub(T)
                                              T.Comment.Text = "cable changed"
                                              Answer(Of CloseTicket)(Sub(C)
                                                                         C.CheckBox2.Checked = True
                                                                         C.Mail_Trigger.Checked = False
                                                                         C.SMS_Trigger.Checked = False
                                                                         C.Agent_Trigger.Checked = False
                                                                         Refused = ConfirmMessage()
                                                                         C.OKButton.PerformClick()
                                                                         C.Mail_Trigger.Checked = True
                                                                         C.SMStext.Text = "Your line works again"
                                                                         C.OKButton.PerformClick()
                                                                     End Sub)
                                              T.OKButton.PerformClick()
                                          End Sub)
                    Tickets.РедактироватьToolStripMenuItem.PerformClick()
                    Assert.Single(Refused)
                    Assert.Equal({"cable changed", ""}, Column("SELECT `ticketcomment` FROM `tickets` ORDER BY `id`"))
                    Assert.Equal({"1", "0"}, Column("SELECT `ticketstatus` FROM `tickets` ORDER BY `id`"))
                    Dim Got = Mails(Box, 1)
                    Assert.Single(Got)
                    Assert.Contains("To: client1@localhost", Got(0))
                    Assert.Contains("Your line works again", Got(0))
                End Sub)
        Finally
            Smtp.Kill()
            Smtp.WaitForExit()
        End Try
    End Sub

    ''' <summary>
    ''' Tickets: the tickets item of a client's menu in the main window lists that client's
    ''' tickets only, of the tickets of two clients.
    ''' </summary>
    <Fact>
    Public Sub TicketsOfAClientsMenuAreHisOnly()
        Sql("DELETE FROM `tickets`")
        AddClients()
        For Each U In Core.UsersArray
            Sql("INSERT INTO `tickets` (`user_name`, `tickettime`, `tickettext`, `tickettype`, `ticketcomment`, `ticketmaster`, `user_login`, `ticketcreator`, `ticketcomment2`, `working_address`, `filename`) VALUES (" & U.Autorize.ShortGUID & ", NOW(), 'No link', 0, '', '', '', '', '', '', '')")
        Next
        WithMainWindow(
            Sub(F)
                F.ProcessColumns()
                F.FillUsersList()
                F.UsersList.SelectedIndices.Add(1)
                F.TicketsMenu.PerformClick()
                Dim Tickets = Opened(Of UsrMessages)()
                Assert.True(MyConfigTests.PumpUntil(Function() Tickets.MsgsList.VirtualListSize > 0), "no tickets listed")
                Assert.Equal(1, Tickets.MsgsList.VirtualListSize)
                Assert.Equal(CInt(F.UsersList.Items(1).Tag), CInt(Tickets.MsgsList.Items(0).SubItems(8).Tag))
            End Sub)
    End Sub

    ''' <summary>
    ''' Payments: the payments window of the main window over all clients, on three payments
    ''' of two clients (two this month, one two years ago); the month and all-time periods; the
    ''' first payment corrected in the correction window; the window's monthly report opens.
    ''' </summary>
    <Fact>
    Public Sub PaymentsWindowFiltersByPeriodCorrectsAPaymentAndReports()
        Sql("DELETE FROM `moneys`")
        AddClients()
        Dim Rows = {(Core.UsersArray(0), Now.AddMinutes(-5), 100), (Core.UsersArray(1), Now.AddMinutes(-4), 200), (Core.UsersArray(1), Now.AddYears(-2), 300)}
        For Each R In Rows
            Sql("INSERT INTO `moneys` (`user_name`,`moneytime`,`cash`,`cash_name`,`value1`,`actball`,`client_login`,`actionid`,`actionsubid`,`corrected`,`basevalue`,`actionsubsubid`,`moneytype`) VALUES (" &
                R.Item1.Autorize.ShortGUID & "," & Core.DateToUNIXtime2(R.Item2) & "," & R.Item3 & ",'RUB','cash'," & R.Item3 & ",'" & R.Item1.Autorize.ShortGUID & "',1,'0',0," & R.Item3 & ",'',0)")
        Next
        WithMainWindow(
            Sub(F)
                F.PaymentsMenu.PerformClick()
                Dim Pays = Opened(Of MoneyBilling)()
                Dim Shown = Function() Enumerable.Range(0, Pays.BillingList.VirtualListSize).Select(Function(i) Pays.BillingList.Items(i)).Where(Function(I) I.SubItems.Count > 2 AndAlso IsDate(I.Text)).Select(Function(I) I.SubItems(1).Text & "=" & I.SubItems(2).Text).ToArray
                Pays.ЗаМесяцToolStripMenuItem.PerformClick()
                Assert.Equal({"client1=100", "client2=200"}, Shown())
                Pays.ЗаВсёВремяToolStripMenuItem.PerformClick()
                Assert.Equal({"client2=300", "client1=100", "client2=200"}, Shown())

                Pays.BillingList.SelectedIndices.Add(1)
                Answer(Of EditMoneyStat)(Sub(M)
                                             M.Summ.Text = "150"
                                             M.OKButton.PerformClick()
                                         End Sub)
                Pays.ToolStripMenuItem1.PerformClick()
                Assert.Equal({"300", "150", "200"}, Column("SELECT `cash` FROM `moneys` ORDER BY `moneytime`"))
                Assert.Equal({"client2=300", "client1=150", "client2=200"}, Shown())

                ' The report opens on a thread of its own: waited for without pumping this thread's
                ' messages, which under Mono can lock against the other thread's window creation.
                Pays.ToolStripButton4.PerformClick()
                Dim Till As Date = Now.AddSeconds(20)
                Do Until Application.OpenForms.OfType(Of MoneyReport).Any(Function(W) W.Visible) Or Now > Till
                    Threading.Thread.Sleep(10)
                Loop
                Dim Report As MoneyReport = Application.OpenForms.OfType(Of MoneyReport).Single
                Assert.True(Report.AllClients)
                ' It builds at once: waited for whole (its chart button last), so that it is done before
                ' it is closed and the next test resets the core.
                Do Until (Report.ResultList.VirtualListSize > 0 AndAlso Report.ToolStripButton2.Enabled) Or Now > Till
                    Threading.Thread.Sleep(10)
                Loop
                ' Its thread runs the window until it is closed.
                Assert.True(Report.Visible)
                ConsoleWindows.CloseOnItsThread(Report)
                Assert.False(Report.Visible)
            End Sub)
    End Sub

    ''' <summary>
    ''' The two clients and their cash payments: client1's of 100 five minutes ago, client2's of
    ''' Cash at that time.
    ''' </summary>
    Private Shared Sub AddClientsAndPayments(At As Date, Cash As Integer)
        Sql("DELETE FROM `moneys`")
        AddClients()
        For Each P In {(Core.UsersArray(0), Now.AddMinutes(-5), 100), (Core.UsersArray(1), At, Cash)}
            Sql("INSERT INTO `moneys` (`user_name`,`moneytime`,`cash`,`cash_name`,`value1`,`actball`,`client_login`,`actionid`,`actionsubid`,`corrected`,`basevalue`,`actionsubsubid`,`moneytype`) VALUES (" &
                P.Item1.Autorize.ShortGUID & "," & Core.DateToUNIXtime2(P.Item2) & "," & P.Item3 & ",'RUB','cash'," & P.Item3 & ",'" & P.Item1.Autorize.ShortGUID & "',1,'0',0," & P.Item3 & ",'',0)")
        Next
    End Sub

    ''' <summary>
    ''' The payments window's payment rows as client=sum.
    ''' </summary>
    Private Shared Function PaymentRows(Pays As MoneyBilling) As String()
        Return Enumerable.Range(0, Pays.BillingList.VirtualListSize).Select(Function(i) Pays.BillingList.Items(i)).Where(Function(I) I.SubItems.Count > 2 AndAlso IsDate(I.Text)).Select(Function(I) I.SubItems(1).Text & "=" & I.SubItems(2).Text).ToArray
    End Function

    ''' <summary>
    ''' Payments: the client menu's payments item on one client opens his window: his row in its
    ''' client list and his payment, not the other client's.
    ''' </summary>
    <Fact>
    Public Sub PaymentsWindowOfOneClientListsHimAlone()
        AddClientsAndPayments(Now.AddMinutes(-4), 100)
        WithMainWindow(
            Sub(F)
                F.ProcessColumns()
                F.FillUsersList()
                F.UsersList.SelectedIndices.Add(1)
                Dim Name As String = Core.UsersArray(CInt(F.UsersList.Items(1).Tag)).Autorize.Client
                F.PaymentsMenu.PerformClick()
                Dim Pays = Opened(Of MoneyBilling)()
                Assert.True(MyConfigTests.PumpUntil(Function() Pays.UsrList2.VirtualListSize > 0), "no client listed")
                Pays.ЗаМесяцToolStripMenuItem.PerformClick()
                Assert.Equal({Name}, Enumerable.Range(0, Pays.UsrList2.VirtualListSize).Select(Function(i) Pays.UsrList2.Items(i).Text).ToArray)
                Assert.Equal({Name & "=100"}, PaymentRows(Pays))
            End Sub)
    End Sub

    ''' <summary>
    ''' Payments: only replenishments, with the cards filter, keep the period: the month lists
    ''' this month's payment, not the one of two years ago.
    ''' </summary>
    <Fact>
    Public Sub OnlyReplenishmentsKeepThePeriod()
        AddClientsAndPayments(Now.AddYears(-2), 300)
        WithMainWindow(
            Sub(F)
                F.PaymentsMenu.PerformClick()
                Dim Pays = Opened(Of MoneyBilling)()
                GetType(MoneyBilling).GetField("OnlyReplenishment", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(Pays, True)
                Pays.ShowCards.Checked = True
                Pays.ЗаМесяцToolStripMenuItem.PerformClick()
                Assert.Equal({"client1=100"}, PaymentRows(Pays))
            End Sub)
    End Sub

    ''' <summary>
    ''' Reports: the connection log and the address log of the main menu for the two clients
    ''' selected in the list, on two rows of each that their sessions and addresses left in the
    ''' tables.
    ''' </summary>
    <Fact>
    Public Sub ConnectionAndAddressLogsShowTheirRows()
        Sql("DELETE FROM `onoffline`")
        Sql("DELETE FROM `users_ip`")
        AddClients()
        For Each U In Core.UsersArray
            Sql("INSERT INTO `onoffline` (`user_name`,`actiontime`,`value1`,`user_login`,`duration`) VALUES (" & U.Autorize.ShortGUID & ",'" & Now.AddHours(-1).ToString("yyyy-MM-dd HH:mm:ss") & "',1,'" & U.Autorize.Login & "',600)")
            Sql("INSERT INTO `users_ip` (`user_id`,`actiondate`,`ip`,`pool`) VALUES (" & U.Autorize.ShortGUID & "," & Core.DateToUNIXtime(Now.AddHours(-1)) & "," & Core.ConvertIPtoINT("10.0.0." & (Core.UsersArray.IndexOf(U) + 1)) & ",0)")
        Next
        WithBothClientsSelected(
            Sub(F)
                F.ЛогВыходаКлиентовОнлайнToolStripMenuItem.PerformClick()
                Dim Sessions = Opened(Of ConnectionLog)()
                Assert.True(MyConfigTests.PumpUntil(Function() Sessions.ConnectionList.VirtualListSize = 2), "the connection log shows no 2 rows")
                Assert.Equal({"client1", "client2"}, Enumerable.Range(0, 2).Select(Function(i) Sessions.ConnectionList.Items(i).SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(S) S.Text).First(Function(T) T.StartsWith("client"))).OrderBy(Function(T) T).ToArray)
                F.ЛогВыданныхКлиентуIPToolStripMenuItem.PerformClick()
                Dim Addresses = Opened(Of IPLog)()
                Assert.True(MyConfigTests.PumpUntil(Function() Addresses.IPList.VirtualListSize = 2), "the address log shows no 2 rows")
                Assert.Equal({"10.0.0.1", "10.0.0.2"}, Enumerable.Range(0, 2).Select(Function(i) Addresses.IPList.Items(i).SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(S) S.Text).First(Function(T) T.StartsWith("10.0.0."))).OrderBy(Function(T) T).ToArray)
            End Sub)
    End Sub

    ''' <summary>
    ''' Tariffs: the lists window of the main menu on its tariffs; two tariffs added in the
    ''' tariff window (a name too short refused), the first with a turbo, a promised payment and
    ''' day and month limits from its limit windows; then its fee changed in the same window.
    ''' </summary>
    <Fact>
    Public Sub TariffsAreAddedAndEditedInTheListsWindow()
        Core.MyParams.Turbos.Add(New Settings.TurboInfo With {.GUID = 11111111111, .Name = "Turbo"})
        Core.MyParams.DelayedPays.Add(New Settings.DelayedFeeInfo With {.GUID = 22222222222, .Name = "Promise"})
        WithMainWindow(
            Sub(F)
                F.ГруппыToolStripMenuItem.PerformClick()
                Dim Lists = Opened(Of GRPForm)()
                Assert.Equal(1, Lists.TabControl1.SelectedIndex)
                Dim Refused As List(Of Form) = Nothing
                Answer(Of ADD_Tarif)(
                    Sub(T)
                        T.NameText.Text = "F"
                        Refused = ConfirmMessage()
                        T.OKButton.PerformClick()
                        T.NameText.Text = "Fast"
                        T.DayCost.Text = "300"
                        T.TurbosBOX.SelectedIndex = 0
                        T.CreditsBOX.SelectedIndex = 0
                        Reveal(T.LimitsOnOFF)
                        T.LimitsOnOFF.Checked = True
                        Answer(Of DayPrior)(Sub(D)
                                                D.DayLimText.Text = "1000"
                                                D.Button1.PerformClick()
                                            End Sub)
                        T.Button6.PerformClick()
                        Answer(Of MonthLims)(Sub(M)
                                                 M.MonthLimText.Text = "30000"
                                                 M.Button1.PerformClick()
                                             End Sub)
                        T.Button5.PerformClick()
                        T.OKButton.PerformClick()
                        T.NameText.Text = "Slow"
                        T.DayCost.Text = "100"
                        T.OKButton.PerformClick()
                        T.CButton.PerformClick()
                    End Sub)
                Lists.ToolStripButton1.PerformClick()
                Assert.Single(Refused)
                Dim Fast = Core.MyParams.Tarifs.Single(Function(X) X.Name = "Fast")
                Assert.Equal(300.0F, Fast.DayCost)
                Assert.Equal(11111111111L, Fast.LinkedTurbo)
                Assert.Equal(22222222222L, Fast.LinkedDelayedPay)
                Assert.Equal(1000L, CLng(Fast.DayTrafLimits.MaxDayTraffic))
                Assert.Equal(30000L, CLng(Fast.MonthTrafLimits.MaxMonthTraffic))
                Assert.Contains(Core.MyParams.Tarifs, Function(X) X.Name = "Slow")

                ' The first tariff's window again, from its row: a new fee.
                Lists.TarifsList.SelectedIndices.Add(Core.MyParams.Tarifs.IndexOf(Fast))
                Answer(Of ADD_Tarif)(Sub(T)
                                         Assert.Equal("Fast", T.NameText.Text)
                                         T.DayCost.Text = "350"
                                         T.OKButton.PerformClick()
                                     End Sub)
                Lists.ИзменитьToolStripMenuItem.PerformClick()
                Assert.Equal(350.0F, Fast.DayCost)
            End Sub)
    End Sub

End Class
