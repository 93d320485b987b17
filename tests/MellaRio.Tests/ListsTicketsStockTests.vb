Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The lists window (GRPForm), the tickets window (UsrMessages) and the stock window (SkladMain)
''' of the console logged on to the server's dispatcher (as TariffPaymentWindowsTests logs on), and
''' the stock window of the server's own console (003_ZentaLia links SkladMain), each driven through
''' its own buttons and menus. Tickets and stock are in the local database (`billing`, see the
''' README).
''' </summary>
Public Class ListsTicketsStockTests

    ''' <summary>
    ''' The seeded stock type ("Кабель", one text field "Название") and its field.
    ''' </summary>
    Private Const StockTypeID As Long = 919000001, StockFieldID As Long = 919000002

    ''' <summary>
    ''' The server's lists beyond TariffPaymentWindowsTests': a second tariff, a LAN list, a trigger,
    ''' an SMS card, a client on the tariff "Home" of group "North" (added as the server's API adds
    ''' them for the cashier), and the database both consoles read.
    ''' </summary>
    Private Shared Sub ServerLists()
        With Global.Core.MyParams
            .Tarifs.Add(New Global.ZentaLia.Settings.TarifInfo("Офисный", 0, 500, 0, False, 0, False, 0) With {.GUID = 71000000000011})
            .LansList.Add(New Global.ZentaLia.Settings.LanListInfo("Офис-сеть", "10.1.0.0/24", False, 0, 0, 0, 0, 71000000000012, New List(Of Long), 0, 0, 0, 0, 0, 0))
            .Triggers.Add(New Global.ZentaLia.Settings.TriggerInfo(71000000000013, "Ночной", 0, True, 0, "", 0, "0", True, 0, 0, 0, 0))
            .SMSCards.Add(New Global.ZentaLia.SMSCardsInfo("Карта-1", "login", 0, 0, "pass", 0, "", "", 71000000000014, True, -1, False, New List(Of Global.ZentaLia.SMSCardsInfo.HTTP_Header_Info), "", ""))
            .MySQLSrv = "127.0.0.1" : .MySQL_Port = 3306 : .MySQL_DB_Name = "billing" : .MySQL_Login = "billing" : .MySQL_Pass = "billing"
        End With
        Global.Core.BG_Fee = New Global.ZentaLia.FeeMonitor
        Dim Kassa As Long = Global.Core.MyParams.CashiersList(0).GUID
        Dim T As New Global.ZentaLia.Settings.ConnectedTerminalInfo(Nothing, Kassa) With {.HandShake = True, .GoodLogin = True, .ParentCashierGUID = Kassa, .ConnectionType = Global.ZentaLia.Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine}
        Dim API As New Global.ZentaLia.ServiceBG
        API.ProcessCommand2({"ADD_TARIFF", "1", "Home", "0", "0", "10240", "10240", "0", "0", "1", "10", "0", "0", "1"}, T)
        API.ProcessCommand2({"ADD_GROUP", "2", "North"}, T)
        Dim Home = Global.Core.MyParams.Tarifs.Single(Function(X) X.Name = "Home")
        Dim North = Global.Core.MyParams.Groups.Single(Function(X) X.Name = "North")
        API.ProcessCommand2({"ADD_USER", "3", "Ivanov", "ivanov", "pass1", "10.0.0.1", "00:11:22:33:44:01", CStr(Home.GUID), CStr(North.GUID)}, T)
    End Sub

    ''' <summary>
    ''' Runs Body logged on (TariffPaymentWindowsTests.LoggedOn, with ServerLists on the server) as
    ''' the cashier "kassa", the console's MyCashier as the login form's logon makes it (this
    ''' harness has no login form, so no main window opens), and with the console's connection to
    ''' the database, the server's settings given to it. MyCashier is cleared after.
    ''' </summary>
    Private Shared Sub LoggedOnWithDatabase(Body As Action(Of MellaRio.ZentaLia.SQL))
        ClientCardTests.EnsureTables("tickets", "stock", "stock_types", "fields")
        TariffPaymentWindowsTests.LoggedOn(
            Sub(C)
                Dim Kassa As MellaRio.ZentaLia.Settings.CashierInfo = Nothing
                Assert.True(TariffPaymentWindowsTests.WaitFor(Function()
                                                                  SyncLock MellaRio.Core.MyParams.CashiersList
                                                                      Kassa = MellaRio.Core.MyParams.CashiersList.Find(Function(K) K.CashierLogin = "kassa")
                                                                  End SyncLock
                                                                  Return Not IsNothing(Kassa)
                                                              End Function), "the console has no cashier")
                MellaRio.Core.MainLoginForm = Nothing
                MellaRio.Core.MyCashier = Kassa
                With MellaRio.Core.MyParams
                    .MySQLSrv = "127.0.0.1" : .MySQL_Port = 3306 : .MySQL_DB_Name = "billing" : .MySQL_Login = "billing" : .MySQL_Pass = "billing"
                End With
                Dim Db = MellaRio.Core.GetNewSQLConnection(False, Nothing, False, False)
                Try
                    Body(Db)
                Finally
                    Db.ConnectionClose()
                    MellaRio.Core.MyCashier = Nothing
                End Try
            End Sub, AddressOf ServerLists)
    End Sub

    ''' <summary>
    ''' Runs Open (which shows dialogs) and answers each modal window that comes up with Reply, on
    ''' the window thread; Reply returns False for a window it leaves alone. What Reply throws
    ''' fails the test; returns how many windows Reply answered.
    ''' </summary>
    Private Shared Function Answering(Open As Action, Reply As Func(Of Form, Boolean)) As Integer
        Dim Count As Integer = 0
        Dim Failure As Exception = Nothing
        Dim Seen As New HashSet(Of Form)
        Dim Tm As New Timer With {.Interval = 100}
        AddHandler Tm.Tick, Sub()
                                For Each F In Application.OpenForms.Cast(Of Form).ToList
                                    If Not F.Visible OrElse Not F.Modal OrElse Seen.Contains(F) Then Continue For
                                    Seen.Add(F)
                                    Try
                                        If Reply(F) Then Count += 1
                                    Catch ex As Exception
                                        Failure = ex
                                        F.Close()
                                    End Try
                                Next
                            End Sub
        Tm.Start()
        Open()
        Tm.Dispose()
        If Not IsNothing(Failure) Then Throw New Exception("dialog", Failure)
        Return Count
    End Function

    ''' <summary>
    ''' Presses a control as a click does (a label has no PerformClick).
    ''' </summary>
    Private Shared Sub Click(C As Control)
        GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(C, {EventArgs.Empty})
    End Sub

    ''' <summary>
    ''' The texts of a virtual list's rows.
    ''' </summary>
    Private Shared Function Rows(L As ListView) As String()
        Return Enumerable.Range(0, L.VirtualListSize).Select(Function(i) L.Items(i).Text).ToArray
    End Function

    ''' <summary>
    ''' The lists window shows the server's tariffs (and the console's archive tariff), LAN lists,
    ''' triggers and (asked for when their tab opens) SMS cards; the tariffs' search box narrows
    ''' the list; the tariff's context menu opens it in the tariff window.
    ''' </summary>
    <Fact>
    Public Sub ListsWindowShowsTheServersListsAndOpensATariff()
        TariffPaymentWindowsTests.LoggedOn(
            Sub(C)
                Using F As New MellaRio.GRPForm
                    F.Show()
                    Assert.True(TariffPaymentWindowsTests.WaitFor(Function() F.TarifsList.VirtualListSize = 4 AndAlso F.LansList.VirtualListSize = 1 AndAlso F.TriggersList.VirtualListSize = 1), "lists: " & String.Join(",", Rows(F.TarifsList)) & "/" & F.LansList.VirtualListSize & "/" & F.TriggersList.VirtualListSize)
                    Assert.Equal({"Home", "Базовый", "Офисный", MellaRio.Core.Strings(170)}.OrderBy(Function(S) S), Rows(F.TarifsList).OrderBy(Function(S) S))
                    Assert.Equal("Офис-сеть", F.LansList.Items(0).Text)
                    Assert.Equal("Ночной", F.TriggersList.Items(0).Text)
                    F.TabControl1.SelectedIndex = 4
                    Assert.True(TariffPaymentWindowsTests.WaitFor(Function() F.CardsList.VirtualListSize = 1), "no SMS cards")
                    Assert.Equal("Карта-1", F.CardsList.Items(0).Text)

                    F.TabControl1.SelectedIndex = 1
                    F.SearchBOX2.Text = "офис"
                    Assert.Equal({"Офисный"}, Rows(F.TarifsList))

                    F.TarifsList.SelectedIndices.Add(0)
                    Dim Opened As String = Nothing
                    Answering(Sub() F.ИзменитьToolStripMenuItem.PerformClick(),
                              Function(D)
                                  If TypeOf D IsNot MellaRio.ADD_Tarif Then Return False
                                  Opened = CType(D, MellaRio.ADD_Tarif).NameText.Text
                                  D.Close()
                                  Return True
                              End Function)
                    Assert.Equal("Офисный", Opened)
                End Using
            End Sub, AddressOf ServerLists)
    End Sub

    ''' <summary>
    ''' A client service of the server, chosen on the services tab: its edit button shows it in the
    ''' extra-service window, whose OK changes it on the server.
    ''' </summary>
    <Fact>
    Public Sub ServiceIsEditedFromTheServicesTab()
        TariffPaymentWindowsTests.LoggedOn(
            Sub(C)
                Assert.True(TariffPaymentWindowsTests.WaitFor(Function() MellaRio.Core.MyParams.ClientServices.Exists(Function(S) S.Name = "Антенна")), "the console has no service")
                Using F As New MellaRio.GRPForm
                    F.Show()
                    F.TabControl1.SelectedIndex = 2
                    Assert.True(TariffPaymentWindowsTests.WaitFor(Function() Rows(F.ServicesList).Contains("Антенна")), "services: " & String.Join(",", Rows(F.ServicesList)))
                    F.ServicesList.SelectedIndices.Add(Array.IndexOf(Rows(F.ServicesList), "Антенна"))
                    Dim Shown As String = Nothing
                    Answering(Sub() F.ToolStripButton41.PerformClick(),
                              Function(D)
                                  If TypeOf D IsNot MellaRio.AddTurboOrCredit Then Return False
                                  Dim A = CType(D, MellaRio.AddTurboOrCredit)
                                  Shown = A.NameText.Text & "/" & A.PaySize.Text
                                  A.PaySize.Text = "75"
                                  A.OkButtonMain.PerformClick()
                                  Return True
                              End Function)
                    Assert.Equal("Антенна/50", Shown)
                    Assert.True(TariffPaymentWindowsTests.WaitFor(Function() Global.Core.MyParams.ClientServices.Single(Function(S) S.Name = "Антенна").PaySize = 75), "the server's service is unchanged")
                End Using
            End Sub,
            Sub()
                ServerLists()
                Global.Core.MyParams.ClientServices.Add(New Global.ZentaLia.Settings.CustomServiceInfo("Антенна", 50, False, 71000000000015, 0, True, 0, False, 0, "", "", False, False, 0, 0, New List(Of Long), False))
            End Sub)
    End Sub

    ''' <summary>
    ''' A ticket made for a client through the window's new-ticket button is listed with the
    ''' client's name; its edit window writes a comment; the close menu closes it; the period
    ''' menu shows a two-year-old ticket for all time but not for the day or the year.
    ''' </summary>
    <Fact>
    Public Sub TicketIsCreatedEditedClosedAndFilteredByPeriod()
        LoggedOnWithDatabase(
            Sub(Db)
                Assert.True(TariffPaymentWindowsTests.WaitFor(Function() MellaRio.Core.UsersArray.Exists(Function(U) U.Autorize.Client = "Ivanov")), "the console has no client")
                Dim Mark As String = "Тест-" & Now.Ticks
                Db.ExecuteSQL("INSERT INTO `tickets` (`user_name`,`tickettime`,`tickettext`,`tickettype`,`ticketcomment`,`ticketmaster`,`user_login`,`ticketcreator`,`ticketcomment2`,`working_address`,`filename`) VALUES (0,'" & Now.AddYears(-2).ToString("yyyy-MM-dd HH:mm:ss") & "','" & Mark & " старая',0,'','','','','','','');")
                Using F As New MellaRio.UsrMessages
                    F.Show()
                    Dim Mine = Function() Enumerable.Range(0, F.MsgsList.VirtualListSize).Select(Function(i) F.MsgsList.Items(i)).Where(Function(R) R.SubItems.Count > 6 AndAlso If(TryCast(R.SubItems(6).Tag, String), "").StartsWith(Mark)).ToList

                    Answering(Sub() F.ToolStripButton5.PerformClick(),
                              Function(D)
                                  If TypeOf D IsNot MellaRio.ZentaLia.AddTicketFRM Then Return False
                                  Dim A = CType(D, MellaRio.ZentaLia.AddTicketFRM)
                                  A.ClientsBOX.Text = "Ivanov"
                                  A.prichina.Text = Mark & " новая"
                                  A.Button1.PerformClick()
                                  Return True
                              End Function)
                    F.ЗаСуткиToolStripMenuItem.PerformClick()
                    Dim Day = Mine()
                    Assert.True(Day.Count = 1, "the day's tickets: " & Day.Count)
                    Assert.Equal("Ivanov", Day(0).SubItems(2).Text)
                    Dim ID As Long = CLng(Day(0).Tag)

                    F.MsgsList.SelectedIndices.Add(Day(0).Index)
                    Answering(Sub() F.РедактироватьToolStripMenuItem.PerformClick(),
                              Function(D)
                                  If TypeOf D IsNot MellaRio.TicketEdit Then Return False
                                  Dim E = CType(D, MellaRio.TicketEdit)
                                  E.Comment2.Text = "кабель заменён"
                                  E.SaveButton.PerformClick()
                                  Return True
                              End Function)
                    Assert.Equal("кабель заменён", CStr(Db.ReadSQLQuery("SELECT `ticketcomment2` FROM `tickets` WHERE `id` = " & ID & ";")(0)(0)))

                    F.MsgsList.SelectedIndices.Clear()
                    F.MsgsList.SelectedIndices.Add(Mine()(0).Index)
                    F.ЗакрытьToolStripMenuItem.PerformClick()
                    Assert.True(CInt(Db.ReadSQLQuery("SELECT `ticketstatus` FROM `tickets` WHERE `id` = " & ID & ";")(0)(0)) = 1, "the ticket is still open")

                    F.ЗаВсёВремяToolStripMenuItem.PerformClick()
                    Assert.True(Mine().Count = 2, "all time: " & Mine().Count)
                    F.ЗаГодToolStripMenuItem.PerformClick()
                    Assert.True(Mine().Count = 1, "the year: " & Mine().Count)
                End Using
                Db.ExecuteSQL("DELETE FROM `tickets` WHERE `tickettext` LIKE '" & Mark & "%';")
            End Sub)
    End Sub

    ''' <summary>
    ''' A new ticket whose reason holds a quote and a backslash keeps the reason as typed.
    ''' </summary>
    <Fact>
    Public Sub NewTicketKeepsAQuoteAndABackslashOfItsReason()
        LoggedOnWithDatabase(
            Sub(Db)
                Assert.True(TariffPaymentWindowsTests.WaitFor(Function() MellaRio.Core.UsersArray.Exists(Function(U) U.Autorize.Client = "Ivanov")), "the console has no client")
                Dim Prefix As String = "Quote-" & Now.Ticks
                Dim Mark As String = Prefix & " O'Brien \ test"
                Using F As New MellaRio.UsrMessages
                    F.Show()
                    Answering(Sub() F.ToolStripButton5.PerformClick(),
                              Function(D)
                                  If TypeOf D IsNot MellaRio.ZentaLia.AddTicketFRM Then Return False
                                  Dim A = CType(D, MellaRio.ZentaLia.AddTicketFRM)
                                  A.ClientsBOX.Text = "Ivanov"
                                  A.prichina.Text = Mark
                                  A.Button1.PerformClick()
                                  Return True
                              End Function)
                End Using
                Dim Rows = Db.ReadSQLQueryParams("SELECT `tickettext` FROM `tickets` WHERE `tickettext` LIKE @p0;", False, Prefix & "%")
                Db.ExecuteSQLparams("DELETE FROM `tickets` WHERE `tickettext` LIKE @p0;", False, Prefix & "%")
                Assert.Equal(1, Rows.Count)
                Assert.Equal(Mark, CStr(Rows(0)(0)))
            End Sub)
    End Sub

    ''' <summary>
    ''' A new ticket mailed to the two addresses of the settings (an SMTP sink on loopback): both
    ''' mails carry the same text.
    ''' </summary>
    <Fact>
    Public Sub NewTicketMailsTheSameTextToEachAddress()
        Dim Sink As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        Sink.Start()
        Dim Bodies As New Concurrent.ConcurrentQueue(Of String)
        Dim SinkThread As New Threading.Thread(
            Sub()
                For n = 1 To 2
                    Using Cl = Sink.AcceptTcpClient(), S = Cl.GetStream(), R As New IO.StreamReader(S), W As New IO.StreamWriter(S) With {.AutoFlush = True, .NewLine = vbCrLf}
                        Dim Data As New Text.StringBuilder, InData As Boolean
                        W.WriteLine("220 sink")
                        Do
                            Dim L = R.ReadLine()
                            If IsNothing(L) OrElse L.StartsWith("QUIT") Then Exit Do
                            If InData And L <> "." Then Data.Append(L & vbLf) : Continue Do
                            W.WriteLine(If(L.StartsWith("DATA"), "354 go", "250 ok"))
                            InData = L.StartsWith("DATA")
                        Loop
                        W.WriteLine("221 bye")
                        Dim Text = Data.ToString
                        Bodies.Enqueue(Text.Substring(Text.IndexOf(vbLf & vbLf)))
                    End Using
                Next
            End Sub) With {.IsBackground = True}
        SinkThread.Start()
        LoggedOnWithDatabase(
            Sub(Db)
                Assert.True(TariffPaymentWindowsTests.WaitFor(Function() MellaRio.Core.UsersArray.Exists(Function(U) U.Autorize.Client = "Ivanov")), "the console has no client")
                With MellaRio.Core.MyParams
                    .TicketsToEmail = True
                    .EmailsToTickets = "one@example.org,two@example.org"
                    .MailInfo.SrvAdr = "127.0.0.1" : .MailInfo.SrvPort = CStr(CType(Sink.LocalEndpoint, Net.IPEndPoint).Port) : .MailInfo.SrvAcc = "tickets@example.org"
                End With
                Dim Mark As String = "Mail-" & Now.Ticks
                Assert.NotEqual("-1", MellaRio.Core.CreateTicket("Ivanov", Mark, MellaRio.Core.Strings(812), Nothing, "", "", Nothing, "", False, Nothing, False, Nothing, True))
                Assert.True(SinkThread.Join(30000), "mails: " & Bodies.Count)
                Db.ExecuteSQL("DELETE FROM `tickets` WHERE `tickettext` = '" & Mark & "';")
            End Sub)
        Sink.Stop()
        Assert.Equal(Bodies.First, Bodies.Last)
    End Sub

    ''' <summary>
    ''' The seeded stock type and one item of it ("Витая пара"), no other stock.
    ''' </summary>
    Private Shared Sub SeedStock(Db As MellaRio.ZentaLia.SQL)
        UnseedStock(Db)
        Db.ExecuteSQL("INSERT INTO `fields` (`id`,`field_name`,`field_type`,`data_array`,`main`,`pos`) VALUES (" & StockFieldID & ",'Название',0,'',0,0);")
        Db.ExecuteSQL("INSERT INTO `stock_types` (`id`,`name`,`comment`,`fields`,`pos`,`countable`,`measure`,`icon`) VALUES (" & StockTypeID & ",'Кабель','','" & StockFieldID & "',0,0,'м','');")
        Db.ExecuteSQL("INSERT INTO `stock` (`parent`,`creator`,`data`,`create_date`,`linked_to`,`balance`,`base_balance`) VALUES (" & StockTypeID & ",555,'{""" & StockFieldID & """:""Витая пара""}',0,'',3,3);")
    End Sub

    Private Shared Sub UnseedStock(Db As MellaRio.ZentaLia.SQL)
        Db.ExecuteSQL("DELETE FROM `stock` WHERE `parent` = " & StockTypeID & ";")
        Db.ExecuteSQL("DELETE FROM `stock_types` WHERE `id` = " & StockTypeID & ";")
        Db.ExecuteSQL("DELETE FROM `fields` WHERE `id` = " & StockFieldID & ";")
    End Sub

    ''' <summary>
    ''' A stock window (either console's SkladMain) driven through its controls by their names:
    ''' the two consoles' window classes are two types of the one code.
    ''' </summary>
    Private Class StockWindow
        Private ReadOnly F As Form

        Friend Sub New(F As Form)
            Me.F = F
        End Sub

        Private Shared Function Find(Of T As Control)(Owner As Control, Name As String) As T
            Return CType(Owner.Controls.Find(Name, True).Single, T)
        End Function

        ''' <summary>
        ''' A button or box of the window's tool strips.
        ''' </summary>
        Private Function Tool(Name As String) As ToolStripItem
            Return AllControls(F).OfType(Of ToolStrip).SelectMany(Function(S) S.Items.Find(Name, True)).First
        End Function

        Private Shared Function AllControls(C As Control) As IEnumerable(Of Control)
            Return C.Controls.Cast(Of Control).SelectMany(Function(X) {X}.Concat(AllControls(X)))
        End Function

        Private Function List() As ListView
            Return Find(Of ListView)(F, "StockList2")
        End Function

        ''' <summary>
        ''' The add button, answered: the seeded type searched for in the type picker, the item's name
        ''' and count typed in the item window.
        ''' </summary>
        Friend Sub Add(Name As String)
            Dim Answered = Answering(Sub() Tool("ToolStripButton1").PerformClick(),
                      Function(D)
                          Select Case D.GetType.Name
                              Case "SkladTypeMenu"
                                  Find(Of TextBox)(D, "SearchText").Text = "кабель"
                                  Click(Find(Of Label)(D, "Label2"))
                              Case "Prihod"
                                  Find(Of ListView)(D, "FieldsList").SelectedIndices.Add(0)
                                  Find(Of TextBox)(D, "ValueBox").Text = Name
                                  Find(Of TextBox)(D, "Pcount").Text = "5"
                                  Find(Of Button)(D, "OkButtonMain").PerformClick()
                              Case Else
                                  Return False
                          End Select
                          Return True
                      End Function)
            Assert.True(Answered = 2, "windows answered: " & Answered)
        End Sub

        Friend Sub Search(Text As String)
            Tool("SearchBOX2").Text = Text
        End Sub

        ''' <summary>
        ''' The parameters column (the items' field values) of the rows listed.
        ''' </summary>
        Friend Function Listed() As String()
            Dim Col As Integer = List.Columns.Cast(Of ColumnHeader).Single(Function(H) CStr(H.GetType.GetProperty("AspectName").GetValue(H)) = "ParamsData").Index
            Return List.Items.Cast(Of ListViewItem).Select(Function(I) I.SubItems(Col).Text).ToArray
        End Function

        ''' <summary>
        ''' Selects the first row and presses the remove button, its question answered yes.
        ''' </summary>
        Friend Sub RemoveFirst()
            List.Items(0).Selected = True
            Answering(Sub() Tool("ToolStripButton3").PerformClick(),
                      Function(D)
                          If D Is F OrElse IsNothing(D.AcceptButton) Then Return False
                          D.AcceptButton.PerformClick()
                          Return True
                      End Function)
        End Sub

        ''' <summary>
        ''' Selects the first row and presses the edit button, the count typed in the item window.
        ''' </summary>
        Friend Sub EditFirst(Count As String)
            List.Items(0).Selected = True
            Dim Answered = Answering(Sub() Tool("ToolStripButton2").PerformClick(),
                      Function(D)
                          If D.GetType.Name <> "Prihod" Then Return False
                          Find(Of TextBox)(D, "Pcount").Text = Count
                          Find(Of Button)(D, "OkButtonMain").PerformClick()
                          Return True
                      End Function)
            Assert.True(Answered = 1, "windows answered: " & Answered)
        End Sub
    End Class

    ''' <summary>
    ''' An item added through the window is in the database and the list; the search finds it
    ''' alone; removed, it leaves both.
    ''' </summary>
    Private Shared Sub AddFindRemove(F As Form, Db As MellaRio.ZentaLia.SQL)
        SeedStock(Db)
        Try
            F.Show()
            Dim W As New StockWindow(F)
            Dim Mark As String = "UTP-" & Now.Ticks
            Dim Count = Function() CInt(Db.ReadSQLQuery("SELECT COUNT(*) FROM `stock` WHERE `parent` = " & StockTypeID & " AND `data` LIKE '%" & Mark & "%';")(0)(0))
            Assert.Equal({"Название: Витая пара"}, W.Listed())
            W.Add(Mark)
            Assert.Equal(1, Count())
            Assert.Equal({"Название: " & Mark, "Название: Витая пара"}, W.Listed().OrderBy(Function(S) S).ToArray)
            W.Search(Mark.ToLower)
            Assert.Equal({"Название: " & Mark}, W.Listed())
            W.RemoveFirst()
            Assert.Equal(0, Count())
            Assert.Empty(W.Listed())
            W.Search("")
            Assert.Equal({"Название: Витая пара"}, W.Listed())
        Finally
            F.Dispose()
            UnseedStock(Db)
        End Try
    End Sub

    ''' <summary>
    ''' The stock window of the remote console.
    ''' </summary>
    <Fact>
    Public Sub StockItemIsAddedFoundAndRemoved()
        LoggedOnWithDatabase(Sub(Db) AddFindRemove(New MellaRio.SkladMain, Db))
    End Sub

    ''' <summary>
    ''' The stock window of the server's own console (003_ZentaLia links SkladMain; its server
    ''' commands run in process).
    ''' </summary>
    <Fact>
    Public Sub StockItemIsAddedFoundAndRemovedInTheServersConsole()
        LoggedOnWithDatabase(Sub(Db)
                                 Global.Core.InitStrings()
                                 AddFindRemove(New Global.SkladMain, Db)
                             End Sub)
    End Sub

    ''' <summary>
    ''' The seeded cable's count (3 m) edited in the stock window to half a metre, typed with the
    ''' other decimal separator, is half a metre in the database.
    ''' </summary>
    <Fact>
    Public Sub StockItemsCountTypedWithTheOtherSeparatorIsSaved()
        LoggedOnWithDatabase(Sub(Db)
                                 SeedStock(Db)
                                 Dim F As New MellaRio.SkladMain
                                 Try
                                     F.Show()
                                     Call New StockWindow(F).EditFirst("0" & MellaRio.Core.BadDecimalSeparator & "5")
                                     Assert.Equal(0.5D, CDec(Db.ReadSQLQuery("SELECT `balance` FROM `stock` WHERE `parent` = " & StockTypeID & ";")(0)(0)))
                                 Finally
                                     F.Dispose()
                                     UnseedStock(Db)
                                 End Try
                             End Sub)
    End Sub

    ''' <summary>
    ''' An SMS card of the HTTP type opened from the lists window's SMS cards page (the list read
    ''' once) and OK'd with a new name is saved under it as an HTTP card with its gateway's
    ''' address, in the console and on the server.
    ''' </summary>
    <Fact>
    Public Sub HttpSmsCardOpenedAndOkdKeepsItsTypeAndAddress()
        Const Url As String = "http://127.0.0.1:8793/send?to=#TEL#&text=#MSG#"
        TariffPaymentWindowsTests.LoggedOn(
            Sub(C)
                Using F As New MellaRio.GRPForm
                    F.Show()
                    F.TabControl1.SelectedIndex = 4
                    Assert.True(TariffPaymentWindowsTests.WaitFor(Function() F.CardsList.VirtualListSize = 1), "no SMS cards")
                    F.CardsList.SelectedIndices.Add(0)
                    Assert.Equal(1, Answering(Sub() F.ToolStripMenuItem1.PerformClick(),
                                              Function(W)
                                                  If Not TypeOf W Is MellaRio.ZentaLia.AddSMSCard Then Return False
                                                  DirectCast(W, MellaRio.ZentaLia.AddSMSCard).NameText.Text = "Шлюз-2"
                                                  DirectCast(W, MellaRio.ZentaLia.AddSMSCard).Button1.PerformClick()
                                                  Return True
                                              End Function))
                    Dim Card = MellaRio.Core.MyParams.SMSCards.Single(Function(X) X.CardName = "Шлюз-2")
                    Assert.Equal(MellaRio.Core.SMScard.customapi, Card.CardType)
                    Assert.Equal(Url, Card.ID)
                    Assert.True(TariffPaymentWindowsTests.WaitFor(Function() Global.Core.MyParams.SMSCards.Exists(Function(X) X.GUID = 71000000000015 AndAlso X.CardName = "Шлюз-2" AndAlso X.CardType = Global.Core.SMScard.customapi AndAlso X.ID = Url)), "the server did not save the card")
                End Using
            End Sub, Sub() Global.Core.MyParams.SMSCards.Add(New Global.ZentaLia.SMSCardsInfo("Шлюз", Url, 0, Global.Core.SMScard.customapi, "", 0, "", "", 71000000000015, False, -1, False, New List(Of Global.ZentaLia.SMSCardsInfo.HTTP_Header_Info), "", "")))
    End Sub

    ''' <summary>
    ''' The lists window opened straight onto its SMS page, as the main window's SMS cards item
    ''' opens it (ShowLists(4)), lists the server's card with no change of tab.
    ''' </summary>
    <Fact>
    Public Sub ListsWindowOpenedOnItsSmsPageListsTheCards()
        TariffPaymentWindowsTests.LoggedOn(
            Sub(C)
                Using F As New MellaRio.GRPForm
                    F.TabControl1.SelectedIndex = 4
                    F.Show()
                    Assert.True(TariffPaymentWindowsTests.WaitFor(Function() F.CardsList.VirtualListSize = 1), "no SMS cards")
                End Using
            End Sub, AddressOf ServerLists)
    End Sub

End Class
