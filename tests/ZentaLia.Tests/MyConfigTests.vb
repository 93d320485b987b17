Imports System.Windows.Forms
Imports Xunit
Imports ZentaLia

''' <summary>
''' The settings window as the console opens it: the settings on the screen and back through OK,
''' the routers' list and the marks the window keeps beside the settings.
''' </summary>
<Collection("Core state")>
Public Class MyConfigTests

    Public Sub New()
        Core.CreateParams(False)
        Core.SLC = New SaveLoadCore
    End Sub

    ''' <summary>
    ''' Runs Body on a window thread of its own and waits for it at most Seconds; what it throws
    ''' fails the test.
    ''' </summary>
    Friend Shared Sub OnWindowThread(Body As Action, Optional Seconds As Integer = 60)
        Dim Err As Exception = Nothing
        Dim T As New Threading.Thread(Sub()
                                          Try
                                              Body()
                                          Catch ex As Exception
                                              Err = ex
                                          End Try
                                      End Sub)
        T.SetApartmentState(Threading.ApartmentState.STA)
        T.IsBackground = True
        T.Start()
        Assert.True(T.Join(Seconds * 1000), "the settings window did not finish in time")
        If Not IsNothing(Err) Then Throw New Exception("settings window", Err)
    End Sub

    ''' <summary>
    ''' Lets the window's messages run until Done holds, for at most Seconds.
    ''' </summary>
    Friend Shared Function PumpUntil(Done As Func(Of Boolean), Optional Seconds As Integer = 15) As Boolean
        Dim Deadline As Date = Now.AddSeconds(Seconds)
        Do Until Done()
            If Now > Deadline Then Return False
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
        Return True
    End Function

    ''' <summary>
    ''' The window shown and filled (OK is enabled as the last step of the fill).
    ''' </summary>
    Private Shared Function ShownConfig() As MyConfig
        Dim F As New MyConfig
        F.Show()
        Assert.True(PumpUntil(Function() F.Button1.Enabled), "the settings window was not filled")
        Return F
    End Function

    ''' <summary>
    ''' A tick as the user makes it: the box turns, then the window's Click handler runs.
    ''' </summary>
    Private Shared Sub ClickBox(F As MyConfig, Box As CheckBox, Handler As String)
        Box.Checked = Not Box.Checked
        GetType(MyConfig).GetMethod(Handler, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(F, {Box, EventArgs.Empty})
    End Sub

    ''' <summary>
    ''' Works the router window that Open brings up: Fill gets it once it is on the screen, then OK
    ''' is clicked. A window still open after the time limit is cancelled, so the test never
    ''' waits on it.
    ''' </summary>
    Private Shared Function WorkRouterWindow(Open As Action, Fill As Action(Of AddTik)) As Boolean
        Dim Filled As Boolean = False
        Dim Deadline As Date = Now.AddSeconds(15)
        Dim T As New Timer With {.Interval = 100}
        AddHandler T.Tick, Sub()
                               Dim W As AddTik = Application.OpenForms.OfType(Of AddTik)().FirstOrDefault(Function(o) o.Visible)
                               If IsNothing(W) Then Return
                               If Filled Or Now > Deadline Then
                                   W.DialogResult = DialogResult.Cancel
                                   Return
                               End If
                               Fill(W)
                               Filled = True
                               W.OKButton.PerformClick()
                           End Sub
        T.Start()
        Open()
        T.Stop()
        T.Dispose()
        Return Filled
    End Function

    <Fact>
    Public Sub SettingsGoOnTheScreenAndBackThroughOK()
        OnWindowThread(Sub()
                           With Core.MyParams
                               .PaySite = "http://pay.example"
                               .FirstLogonPage = "contract.html"
                               .UseOnpay = True
                               .RefreshTime = 12000
                               .WEB_Language = "eng"
                               .SMS_RestoreWithoutLogin = True
                           End With
                           Dim F = ShownConfig()
                           Try
                               Assert.Equal("http://pay.example", F.PaySite.Text)
                               Assert.True(F.UseOnpay.Checked)
                               Assert.Equal(1, F.WEB_Language.SelectedIndex)
                               F.FirstLogonPage.Text = "offer.html"
                               F.Button1.PerformClick()
                               Assert.True(PumpUntil(Function() Not F.Visible), "OK did not close the window")
                               Assert.Equal(DialogResult.OK, F.DialogResult)
                               Assert.Equal("offer.html", Core.MyParams.FirstLogonPage)
                               Assert.Equal("http://pay.example", Core.MyParams.PaySite)
                               Assert.True(Core.MyParams.UseOnpay)
                               Assert.Equal(12000L, Core.MyParams.RefreshTime)
                               Assert.Equal("eng", Core.MyParams.WEB_Language)
                               ' The box shows the opposite of the stored flag, and OK turns it back.
                               Assert.True(Core.MyParams.SMS_RestoreWithoutLogin)
                           Finally
                               F.Dispose()
                           End Try
                       End Sub)
    End Sub

    <Fact>
    Public Sub RouterIsAddedEditedAndSwitchedOffFromTheList()
        OnWindowThread(Sub()
                           Core.MyParams.Tarifs.Clear()
                           Core.MyParams.Groups.Clear()
                           Dim F = ShownConfig()
                           Dim C As Settings.Connection = Nothing
                           Try
                               Dim FreePort As Integer = Core.GetFirstFreeFlowPort()
                               Assert.True(WorkRouterWindow(Sub() F.ToolStripButton4.PerformClick(),
                                                            Sub(W)
                                                                W.MTSrvText.Text = "127.0.0.1"
                                                                W.MTSrvPort.Text = "18728"
                                                                W.MTSrvLogin.Text = "admin"
                                                                W.MTSrvPass.Text = "secret"
                                                                W.CommentText.Text = "first"
                                                            End Sub), "the router window did not open")
                               Assert.Equal(1, Core.MyParams.ConnectParams.Count)
                               C = Core.MyParams.ConnectParams(0)
                               Assert.Equal("127.0.0.1", C.IP)
                               Assert.Equal(18728, C.Port)
                               Assert.Equal("admin", C.Login)
                               Assert.Equal("secret", C.Pass)
                               Assert.Equal("first", C.Comment)
                               Assert.Equal(FreePort, C.FlowPort)
                               Assert.True(C.NeedToSync)
                               Assert.Equal(1, F.TiksList.Items.Count)
                               Assert.Equal(C.GUID, CLng(F.TiksList.Items(0).Tag))

                               ' The window opens on the selected router with its values; OK writes the changes.
                               F.TiksList.Items(0).Selected = True
                               Dim Shown As String = ""
                               Assert.True(WorkRouterWindow(Sub() F.ToolStripButton5.PerformClick(),
                                                            Sub(W)
                                                                Shown = W.MTSrvText.Text & ":" & W.MTSrvPort.Text & " " & W.MTSrvLogin.Text & " " & W.CommentText.Text
                                                                W.MTSrvPort.Text = "18729"
                                                                W.CommentText.Text = "second"
                                                            End Sub), "the router window did not open")
                               Assert.Equal("127.0.0.1:18728 admin first", Shown)
                               Assert.Equal(1, Core.MyParams.ConnectParams.Count)
                               Assert.Same(C, Core.MyParams.ConnectParams(0))
                               Assert.Equal(18729, C.Port)
                               Assert.Equal("second", C.Comment)

                               ' The tick is the router's Enabled flag.
                               Core.NeedToResend_MikroTiks = False
                               F.TiksList.Items(0).Checked = False
                               Assert.False(C.Enabled)
                               Assert.True(Core.NeedToResend_MikroTiks)
                           Finally
                               F.Dispose()
                               If Not IsNothing(C) Then
                                   C.Enabled = False
                                   Core.MyParams.ConnectParams.Remove(C)
                                   Core.ReFillMikroTiks(C.GUID, Core.TikActionInfo.Remove)
                               End If
                           End Try
                       End Sub)
    End Sub

    <Fact>
    Public Sub AdminAlertMarkIsKeptForTheNextWindow()
        OnWindowThread(Sub()
                           ' The mark lives beside the program; the next window reads it back.
                           Dim F = ShownConfig()
                           Try
                               If F.AdminAlarm.Checked Then ClickBox(F, F.AdminAlarm, "AdminAlarm_Click")
                               ClickBox(F, F.AdminAlarm, "AdminAlarm_Click")
                           Finally
                               F.Dispose()
                           End Try
                           F = ShownConfig()
                           Try
                               Assert.True(F.AdminAlarm.Checked)
                               ClickBox(F, F.AdminAlarm, "AdminAlarm_Click")
                           Finally
                               F.Dispose()
                           End Try
                           F = ShownConfig()
                           Try
                               Assert.False(F.AdminAlarm.Checked)
                           Finally
                               F.Dispose()
                           End Try
                       End Sub)
    End Sub

    <Fact>
    Public Sub PaymentAlertLeavesWithItsPage()
        OnWindowThread(Sub()
                           Dim F = ShownConfig()
                           Try
                               F.TabControl1.SelectedIndex = 1
                               F.TabControl3.SelectedIndex = 3
                               ' The payment module is not activated (the licence stays in force), so the alert shows.
                               Assert.False(Core.MyParams.Activation.NoProblemPayEngine)
                               Assert.True(F.PayAlertPanel.Visible)
                               F.TabControl1.SelectedIndex = 0
                               Assert.False(F.PayAlertPanel.Visible)
                           Finally
                               F.Dispose()
                           End Try
                       End Sub)
    End Sub

End Class
