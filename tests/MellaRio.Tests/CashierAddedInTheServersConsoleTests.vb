Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' A cashier added in the server's own console (settings window, cash desk button, Kassirs,
''' AddKassir) logs in from the remote console with what he was given.
''' </summary>
Public Class CashierAddedInTheServersConsoleTests

    ''' <summary>
    ''' The server of MainLoginTests (group North: Ivanov, Petrov) with a second group, South, and
    ''' its client Sidorov. In the settings window's cashiers an OK with no login is refused
    ''' (Strings(248)) and adds no one; "kassa2" with group South then sees only Sidorov from the
    ''' remote console, logged in after the administrator's logout there. Switched off in the same window (his group kept), his logon is refused as
    ''' switched off.
    ''' </summary>
    <Fact>
    Public Sub CashierAddedInTheServersConsoleLogsInWithHisGroup()
        Dim Port = MainLoginTests.StartServer()
        Dim Admin = Global.Core.MyParams.CashiersList(0)
        Dim T As New Global.ZentaLia.Settings.ConnectedTerminalInfo(Nothing, Admin.GUID) With {.HandShake = True, .GoodLogin = True, .ParentCashierGUID = Admin.GUID, .ConnectionType = Global.ZentaLia.Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine}
        Dim API As New Global.ZentaLia.ServiceBG
        API.ProcessCommand2({"ADD_GROUP", "6", "South"}, T)
        Dim South = Global.Core.MyParams.Groups.Single(Function(X) X.Name = "South")
        API.ProcessCommand2({"ADD_USER", "7", "Sidorov", "sidorov", "pass3", "10.0.0.3", "00:11:22:33:44:03", CStr(Global.Core.MyParams.Tarifs.Single(Function(X) X.Name = "Home").GUID), CStr(South.GUID)}, T)
        Global.Core.SLC3 = New Global.ZentaLia.SaveLoadCore3
        Global.Core.InitStrings()

        Dim Refused As String = Nothing, AfterRefusal As Integer
        InKassirs(Sub(K)
                      ' (Under Mono the refused window closes as cancelled: its DialogResult
                      ' setter runs the closing check before Close runs it again.)
                      WindowAnswers.Answer(Of Global.ZentaLia.AddKassir)(
                          Sub(A)
                              ' The box is read at once (in full runs something else closed it
                              ' within a tenth of a second).
                              Dim Watch As New Timer With {.Interval = 10}
                              AddHandler Watch.Tick, Sub()
                                                         Dim M = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(X) X.Visible AndAlso X.GetType.Name = "MessageBoxForm")
                                                         If IsNothing(M) Then Exit Sub
                                                         Watch.Stop()
                                                         Refused = CStr(M.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(M))
                                                         M.Close()
                                                     End Sub
                              Watch.Start()
                              A.Button1.PerformClick()
                              Watch.Dispose()
                              A.Button2.PerformClick()
                          End Sub)
                      K.AddButton.PerformClick()
                      AfterRefusal = Global.Core.MyParams.CashiersList.Count
                      WindowAnswers.Answer(Of Global.ZentaLia.AddKassir)(
                          Sub(A)
                              A.ChaiserLogin.Text = "kassa2"
                              A.ChaiserPassword.Text = "kpass2"
                              A.ChaiserFIO.Text = "Кассир Второй"
                              A.GroupsList.Items.Cast(Of ListViewItem).Single(Function(I) I.Text = "South").Checked = True
                              A.Button1.PerformClick()
                          End Sub)
                      K.AddButton.PerformClick()
                  End Sub)
        Assert.Equal(Global.Core.Strings(248), Refused)
        Assert.Equal(1, AfterRefusal)
        Dim Kassa2 = Global.Core.MyParams.CashiersList.Single(Function(C) C.CashierLogin = "kassa2")
        Assert.Equal({South.GUID}, Kassa2.LinkedObjects.ToArray)

        ' The administrator logs in first, then out (the console's lock); kassa2 logs in next.
        Dim F = MainLoginTests.LogIn(Port, "secret1")
        Assert.True(MainLoginTests.WaitFor(Function() Not IsNothing(MellaRio.Core.MainFRM) AndAlso MellaRio.Core.MainFRM.Visible, 30), "no main window for the administrator")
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
        InKassirs(Sub(K)
                      WindowAnswers.Answer(Of Global.ZentaLia.AddKassir)(
                          Sub(A)
                              A.OnOff.Checked = False
                              A.Button1.PerformClick()
                          End Sub)
                      K.CashiersList.Items.Cast(Of ListViewItem).Single(Function(I) I.Text = "kassa2").Selected = True
                      GetType(Control).GetMethod("OnDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(K.CashiersList, {EventArgs.Empty})
                  End Sub)
        Assert.False(Kassa2.Enabled)
        Assert.Equal({South.GUID}, Kassa2.LinkedObjects.ToArray)
        F = MainLoginTests.LogIn(Port, "kpass2", "kassa2")
        Try
            Assert.Null(MellaRio.Core.MainFRM)
            Assert.Equal({"BAD_LOGIN", "1"}, MellaRio.Core.SVC_Connector.LoginResult)
        Finally
            MainLoginTests.Close(F)
        End Try
    End Sub

    ''' <summary>
    ''' The server's settings window, shown and filled; its cash desk button (its tab brought to the
    ''' front) opens Kassirs, where Act runs and which is then closed.
    ''' </summary>
    Private Shared Sub InKassirs(Act As Action(Of Global.ZentaLia.Kassirs))
        Using Cfg As New Global.ZentaLia.MyConfig
            Cfg.Show()
            Assert.True(MainLoginTests.WaitFor(Function() Cfg.Button1.Enabled, 15), "the settings window was not filled")
            Dim Page As Control = Cfg.Button12
            Do Until IsNothing(Page)
                If TypeOf Page Is TabPage Then CType(Page.Parent, TabControl).SelectedTab = CType(Page, TabPage)
                Page = Page.Parent
            Loop
            Application.DoEvents()
            WindowAnswers.Answer(Of Global.ZentaLia.Kassirs)(Sub(K)
                                                                 Act(K)
                                                                 K.Close()
                                                             End Sub)
            Cfg.Button12.PerformClick()
        End Using
    End Sub
End Class
