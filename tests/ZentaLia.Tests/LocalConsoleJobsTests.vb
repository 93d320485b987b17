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
Public Class LocalConsoleJobsTests

    Private Const Db As String = "Server=127.0.0.1;Port=3306;Database=billing;User ID=billing;Password=billing"

    ''' <summary>
    ''' The core's settings and lists pointed at the local database (its tables made where
    ''' missing), the administrator the local console works as, and a tariff and a group.
    ''' </summary>
    Public Sub New()
        Core.CreateParams(False)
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
        Core.AddAdminCashier()
        Core.ReadPlugins()
        Core.MyParams.CreateColumnsList()
        Core.MyParams.Tarifs.Add(New Settings.TarifInfo("Home", 0, "10", Settings.TarifInfo.TariffPaymentType.Everyday, False, 0, False, 0))
        Core.MyParams.Groups.Add(New Settings.GroupInfo("North", 0, "", 0, 0))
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
    Private Shared Function Column(Text As String) As List(Of String)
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
    ''' Clients (A, B): two clients added in the card (AddUsr) the main window's add item opens;
    ''' a used login refused.
    ''' </summary>
    <Fact>
    Public Sub ClientsAreAddedInTheCardOfTheMainWindow()
        WithMainWindow(
            Sub(F)
                F.AddClientMenu.PerformClick()
                Dim Card = Opened(Of AddUsr)()
                For Each N In {1, 2}
                    Card.NameText.Text = "client" & N
                    Card.LoginText.Text = "login" & N
                    Card.PassText.Text = "pass" & N
                    Card.TarifsBOX.Text = "Home"
                    Card.GroupsBOX.Text = "North"
                    Card.IpText.Text = "10.0.0." & N
                    Card.Button1.PerformClick()
                Next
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

            End Sub)
    End Sub

    ''' <summary>
    ''' Groups, LANs and deny rules (D): the lists window of the main menu on its groups; two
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
    ''' Tariffs (C): the lists window of the main menu on its tariffs; two tariffs added in the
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
                Assert.Equal(300.0F, CSng(Fast.DayCost))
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
                Assert.Equal(350.0F, CSng(Fast.DayCost))
            End Sub)
    End Sub

End Class
