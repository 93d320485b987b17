Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' A cashier added in a console's cashier window (the settings window's cash desk button,
''' Kassirs, AddKassir) — the server's own console or the remote one — logs in from the remote
''' console with what he was given.
''' </summary>
Public Class CashierAddedInTheServersConsoleTests

    ''' <summary>
    ''' The server of MainLoginTests (group North: Ivanov, Petrov) with a second group, South, and
    ''' its client Sidorov; the administrator is logged on from the remote console. In the cashier
    ''' window that InKassirs opens an OK with no login is refused (Strings(248)), keeps the cashier
    ''' window open and adds no one;
    ''' "kassa2" with group South then sees only Sidorov from the remote console, logged in after
    ''' the administrator's logout there. Switched off in the same window (his group kept), his
    ''' logon is refused as switched off.
    ''' </summary>
    Private Shared Sub CashierLogsInWithHisGroup(InKassirs As Action(Of Action(Of Form)))
        Dim Port = MainLoginTests.StartServer()
        Dim Admin = Global.Core.MyParams.CashiersList(0)
        Dim T As New Global.ZentaLia.Settings.ConnectedTerminalInfo(Nothing, Admin.GUID) With {.HandShake = True, .GoodLogin = True, .ParentCashierGUID = Admin.GUID, .ConnectionType = Global.ZentaLia.Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine}
        Dim API As New Global.ZentaLia.ServiceBG
        API.ProcessCommand2({"ADD_GROUP", "6", "South"}, T)
        Dim South = Global.Core.MyParams.Groups.Single(Function(X) X.Name = "South")
        API.ProcessCommand2({"ADD_USER", "7", "Sidorov", "sidorov", "pass3", "10.0.0.3", "00:11:22:33:44:03", CStr(Global.Core.MyParams.Tarifs.Single(Function(X) X.Name = "Home").GUID), CStr(South.GUID)}, T)
        Global.Core.SLC3 = New Global.ZentaLia.SaveLoadCore3
        Global.Core.InitStrings()

        Dim F = AdminLogIn(Port)
        Dim Refused As String = Nothing, AfterRefusal As Integer, StayedOpen As Boolean
        InKassirs(Sub(K)
                      WindowAnswers.Answer(Of Form)(
                          Sub(A)
                              WindowAnswers.Answer(Of Form)(Sub(M)
                                                                Refused = CStr(M.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(M))
                                                                M.Close()
                                                            End Sub, "MessageBoxForm")
                              Find(Of Button)(A, "Button1").PerformClick()
                              StayedOpen = A.Visible
                              Find(Of Button)(A, "Button2").PerformClick()
                          End Sub, "AddKassir")
                      Find(Of Button)(K, "AddButton").PerformClick()
                      AfterRefusal = Global.Core.MyParams.CashiersList.Count
                      WindowAnswers.Answer(Of Form)(
                          Sub(A)
                              Find(Of TextBox)(A, "ChaiserLogin").Text = "kassa2"
                              Find(Of TextBox)(A, "ChaiserPassword").Text = "kpass2"
                              Find(Of TextBox)(A, "ChaiserFIO").Text = "Кассир Второй"
                              Find(Of ListView)(A, "GroupsList").Items.Cast(Of ListViewItem).Single(Function(I) I.Text = "South").Checked = True
                              Find(Of Button)(A, "Button1").PerformClick()
                          End Sub, "AddKassir")
                      Find(Of Button)(K, "AddButton").PerformClick()
                  End Sub)
        Assert.Equal(Global.Core.Strings(248), Refused)
        Assert.True(StayedOpen, "the refused cashier window closed")
        Assert.Equal(1, AfterRefusal)
        Assert.True(MainLoginTests.WaitFor(Function() Global.Core.MyParams.CashiersList.Exists(Function(C) C.CashierLogin = "kassa2"), 10), "no kassa2 on the server")
        Dim Kassa2 = Global.Core.MyParams.CashiersList.Single(Function(C) C.CashierLogin = "kassa2")
        Assert.Equal({South.GUID}, Kassa2.LinkedObjects.ToArray)

        ' The administrator logs out (the console's lock); kassa2 logs in next.
        MellaRio.Core.MainFRM.Logout()
        MainLoginTests.Close(F)
        F = MainLoginTests.LogIn(Port, "kpass2", "kassa2")
        Try
            Assert.True(MainLoginTests.WaitFor(Function() Not IsNothing(MellaRio.Core.MainFRM) AndAlso MellaRio.Core.MainFRM.Visible, 30), "no main window: " & F.StateLabel.Text)
            Dim MF = MellaRio.Core.MainFRM
            Assert.True(MainLoginTests.WaitFor(Function() MF.UsersList.VirtualListSize > 0, 30), "no clients in the list")
            Assert.Equal({"Sidorov"}, Enumerable.Range(0, MF.UsersList.VirtualListSize).Select(Function(i) MF.UsersList.Items(i).Text).ToArray)
            Assert.Equal("Кассир Второй", MellaRio.Core.MyCashier.CashierFIO)
        Finally
            MainLoginTests.Close(F)
        End Try

        ' Switched off by a double click in the cashiers' list and OK.
        F = AdminLogIn(Port)
        InKassirs(Sub(K)
                      WindowAnswers.Answer(Of Form)(
                          Sub(A)
                              Find(Of CheckBox)(A, "OnOff").Checked = False
                              Find(Of Button)(A, "Button1").PerformClick()
                          End Sub, "AddKassir")
                      Dim List = Find(Of ListView)(K, "CashiersList")
                      List.Items.Cast(Of ListViewItem).Single(Function(I) I.Text = "kassa2").Selected = True
                      GetType(Control).GetMethod("OnDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(List, {EventArgs.Empty})
                  End Sub)
        Assert.True(MainLoginTests.WaitFor(Function() Not Global.Core.MyParams.CashiersList.Single(Function(C) C.CashierLogin = "kassa2").Enabled, 10), "kassa2 is still switched on")
        Kassa2 = Global.Core.MyParams.CashiersList.Single(Function(C) C.CashierLogin = "kassa2")
        Assert.Equal({South.GUID}, Kassa2.LinkedObjects.ToArray)
        MainLoginTests.Close(F)
        F = MainLoginTests.LogIn(Port, "kpass2", "kassa2")
        Try
            Assert.Null(MellaRio.Core.MainFRM)
            Assert.Equal({"BAD_LOGIN", "1"}, MellaRio.Core.SVC_Connector.LoginResult)
        Finally
            MainLoginTests.Close(F)
        End Try
    End Sub

    ''' <summary>
    ''' The control of this name in the window (the cashier windows of the two consoles have the
    ''' same names).
    ''' </summary>
    Private Shared Function Find(Of T As Control)(Window As Form, Name As String) As T
        Return CType(Window.Controls.Find(Name, True).First, T)
    End Function

    ''' <summary>
    ''' The administrator logged on from the remote console, its main window open.
    ''' </summary>
    Private Shared Function AdminLogIn(Port As Integer) As MellaRio.MainLogin
        Dim F = MainLoginTests.LogIn(Port, "secret1")
        Assert.True(MainLoginTests.WaitFor(Function() Not IsNothing(MellaRio.Core.MainFRM) AndAlso MellaRio.Core.MainFRM.Visible, 30), "no main window for the administrator")
        Return F
    End Function

    ''' <summary>
    ''' Shows Cfg with the tab of its cash desk button in front; that button opens Kassirs, where
    ''' Act runs and which is then closed.
    ''' </summary>
    Private Shared Sub InKassirs(Cfg As Form, Button As Button, Act As Action(Of Form))
        Cfg.Show()
        Dim Page As Control = Button
        Do Until IsNothing(Page)
            If TypeOf Page Is TabPage Then CType(Page.Parent, TabControl).SelectedTab = CType(Page, TabPage)
            Page = Page.Parent
        Loop
        Application.DoEvents()
        WindowAnswers.Answer(Of Form)(Sub(K)
                                          Act(K)
                                          K.Close()
                                      End Sub, "Kassirs")
        Button.PerformClick()
    End Sub

    <Fact>
    Public Sub CashierAddedInTheServersConsoleLogsInWithHisGroup()
        CashierLogsInWithHisGroup(Sub(Act)
                                      Using Cfg As New Global.ZentaLia.MyConfig
                                          Cfg.Show()
                                          Assert.True(MainLoginTests.WaitFor(Function() Cfg.Button1.Enabled, 15), "the settings window was not filled")
                                          InKassirs(Cfg, Cfg.Button12, Act)
                                      End Using
                                  End Sub)
    End Sub

    ''' <summary>
    ''' The same from the remote console's settings window: its cashier window lists the cashiers
    ''' the server sent, adds with ADD_CASHIER and edits through EditCashierFromLVI.
    ''' </summary>
    <Fact>
    Public Sub CashierAddedInTheRemoteConsoleLogsInWithHisGroup()
        CashierLogsInWithHisGroup(Sub(Act)
                                      Using Cfg As New MellaRio.MyConfig_new
                                          InKassirs(Cfg, Cfg.KashiersButton, Act)
                                      End Using
                                  End Sub)
    End Sub
End Class
