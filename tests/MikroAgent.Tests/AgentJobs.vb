Imports System.IO
Imports System.Threading
Imports DotRas
Imports MikroAgent
Imports Xunit

''' <summary>Each job of the agent, run as the program joins it, against the agent-server stand-in on 127.0.0.1.</summary>
Public Class AgentJobs
    Implements IClassFixture(Of AgentFixture)

    Private ReadOnly F As AgentFixture
    Private ReadOnly Demo As AgentServer.AgentServer.Subscriber

    Public Sub New(ByVal Fixture As AgentFixture)
        F = Fixture
        Demo = F.Server.Subscribers.Find(Function(S) S.Login = "demo")
    End Sub

    Private Function UI(Of T)(ByVal Read As Func(Of T)) As T
        Return CType(Mform.Invoke(Read), T)
    End Function

    Private Sub UI(ByVal Action As Action)
        Mform.Invoke(Action)
    End Sub

    ''' <summary>Waits (at most the given time) for a window of the type to be open.</summary>
    Private Function OpenWindow(Of T As Form)(Optional ByVal Milliseconds As Integer = 10000) As T
        Dim Found As T = Nothing
        AgentFixture.WaitFor(Function()
                                 Found = UI(Function() Application.OpenForms.OfType(Of T).FirstOrDefault(Function(W) W.Visible))
                                 Return Not IsNothing(Found)
                             End Function, Milliseconds)
        Assert.True(Found IsNot Nothing, GetType(T).Name & " did not open")
        Return Found
    End Function

    ''' <summary>Logs the agent in again with the given login and password, as the connect button does.</summary>
    Private Sub Relogin(ByVal Login As String, ByVal Password As String)
        SrvLogin = Login
        SrvPass = Password
        UI(Sub()
               Agent.Send("logout", False)
               Agent.TerminateConnection(Nothing)
           End Sub)
    End Sub

    <Fact>
    Public Sub LogsInAndShowsTheBalance()
        Assert.True(AgentFixture.WaitFor(Function() LoginState, 10000))
        Assert.True(AgentFixture.WaitFor(Function() UI(Function() Mform.BallanceVal.Visible AndAlso Mform.BallanceVal.Text.StartsWith(Math.Round(CSng(Demo.Money), 2) & " ")), 5000),
                    "balance shown: " & UI(Function() Mform.BallanceVal.Text))
        Assert.True(AgentFixture.WaitFor(Function() UI(Function() Mform.SrvInfoLBL.Text) = "[127.0.0.1] Подключено", 5000))
    End Sub

    <Fact>
    Public Sub MyDatesPopUpAboveTheWindow()
        Assert.True(AgentFixture.WaitFor(Function() BallanceDays.Length > 0, 5000))
        UI(Sub() Mform.ToolStripMenuItem4.PerformClick())
        Dim Dates = OpenWindow(Of MikroERRfrm)()
        Assert.Equal("Strings(793): 2099-01-31", UI(Function() Dates.MsgLabel.Text))
        Assert.True(UI(Function() Dates.Bottom < Mform.Top))
        UI(Sub() Dates.Hide())
    End Sub

    <Fact>
    Public Sub MessageAndRtfMessagePopUp()
        LastPingTime = Now.AddMinutes(-1)
        Dim Box = OpenWindow(Of MikroScriptMSG)()
        LastPingTime = Now.AddHours(1)
        Assert.Equal("Плановые работы в сети", UI(Function() Box.LblMsg.Text))
        UI(Sub() Box.OKButton.PerformClick())
        Dim Viewer = OpenWindow(Of MikroRTFmsg)()
        Assert.Contains("Payment 500 received", UI(Function() Viewer.RTFBox.Text))
        UI(Sub() Viewer.Close())
        ' The menu's "my messages" shows the earlier ones again.
        UI(Sub() Mform.ПолученныеСообщенияToolStripMenuItem.PerformClick())
        Viewer = OpenWindow(Of MikroRTFmsg)()
        Assert.Contains("Payment 500 received", UI(Function() Viewer.RTFBox.Text))
        UI(Sub() Viewer.Close())
    End Sub

    <Fact>
    Public Sub CardActivationSendsTheCardAndShowsTheAnswer()
        Dim Before As Decimal = Demo.Money
        Mform.BeginInvoke(Sub() Mform.ToolStripMenuItem3.PerformClick())
        Dim Cards = OpenWindow(Of MikroCards)()
        UI(Sub()
               Cards.CardLogin.Text = "1001"
               Cards.CardPass.Text = "5555"
               Cards.OKButton.PerformClick()
           End Sub)
        Dim Answer = OpenWindow(Of MikroScriptMSG)()
        Assert.Equal("Strings(810)", UI(Function() Answer.LblMsg.Text))
        UI(Sub() Answer.OKButton.PerformClick())
        Assert.Equal(Before + 100, Demo.Money)
        Assert.True(AgentFixture.WaitFor(Function() Ballance = CSng(Before + 100), 5000), "balance " & Ballance)
    End Sub

    <Fact>
    Public Sub TurboAndPromisedPaymentAreOrdered()
        Assert.True(AgentFixture.WaitFor(Function() TurboVisible And PromisePayVisible, 5000))
        Dim Before As Decimal = Demo.Money

        Mform.BeginInvoke(Sub() Mform.TurboBTN.PerformClick())
        Dim Ask = OpenWindow(Of MikroScriptMSG)()
        Assert.Contains("Стоимость услуги: 50", UI(Function() Ask.LblMsg.Text))
        UI(Sub() Ask.OKButton.PerformClick())
        Assert.True(AgentFixture.WaitFor(Function() Not TurboVisible, 5000))
        Assert.Equal(Before - 50, Demo.Money)

        Mform.BeginInvoke(Sub() Mform.PromisePayBTN.PerformClick())
        Ask = OpenWindow(Of MikroScriptMSG)()
        Assert.Contains("Стоимость услуги: 10", UI(Function() Ask.LblMsg.Text))
        UI(Sub() Ask.OKButton.PerformClick())
        Assert.True(AgentFixture.WaitFor(Function() Not PromisePayVisible, 5000))
        Assert.Equal(Before - 60, Demo.Money)
        Assert.True(AgentFixture.WaitFor(Function() Ballance = CSng(Before - 60), 5000), "balance " & Ballance)
    End Sub

    <Fact>
    Public Sub HelpRequestBecomesATicket()
        Mform.BeginInvoke(Sub() Mform.СлужбаПоддержкиToolStripMenuItem.PerformClick())
        Dim Help = OpenWindow(Of MikroHelpMe)()
        UI(Sub()
               Help.HelpText.Text = "Нет связи с 10:00"
               Help.OKButton.PerformClick()
           End Sub)
        Dim Answer = OpenWindow(Of MikroScriptMSG)()
        Assert.Equal("Strings(1042)", UI(Function() Answer.LblMsg.Text))
        UI(Sub() Answer.OKButton.PerformClick())
        Assert.Contains("|demo|Нет связи с 10:00", File.ReadAllText(F.Server.TicketsFile))
    End Sub

    <Fact>
    Public Sub SettingsAreSavedToAndReadFromTheRegistry()
        UI(Sub() Mform.ShowConfig())
        Dim Config = OpenWindow(Of MikroConfigForm)()
        Assert.Equal("demo", UI(Function() Config.Login.Text))
        UI(Sub()
               Config.OnTopCheck.Checked = True
               Config.Button1.PerformClick()
           End Sub)
        Assert.True(FRMsTopMost)
        SaveCFG()
        Dim Stored() As String = Split(Microsoft.Win32.Registry.GetValue("HKEY_CURRENT_USER\Software\MikroAgent", "Config", ""), "||")
        Assert.Equal("127.0.0.1", Stored(0))
        Assert.NotEqual("demo123", Stored(2))

        FRMsTopMost = False
        ReadCFG()
        Assert.True(FRMsTopMost)
        Assert.Equal("demo", SrvLogin)
        Assert.Equal("demo123", SrvPass)
        FRMsTopMost = False
        SaveCFG()
    End Sub

    ''' <summary>The login and password typed in the settings window stay there when the window is minimized and restored.</summary>
    <Fact>
    Public Sub TypedSettingsStayThroughAMinimizeAndRestore()
        UI(Sub() Mform.ShowConfig())
        Dim Config = OpenWindow(Of MikroConfigForm)()
        Try
            UI(Sub()
                   Config.Login.Text = "other"
                   Config.PassText.Text = "other123"
                   Config.WindowState = FormWindowState.Minimized
                   Application.DoEvents()
                   Config.WindowState = FormWindowState.Normal
                   Application.DoEvents()
               End Sub)
            Assert.Equal("other", UI(Function() Config.Login.Text))
            Assert.Equal("other123", UI(Function() Config.PassText.Text))
        Finally
            UI(Sub() Config.Close())
        End Try
        Assert.Equal("demo", SrvLogin)
    End Sub

    <Fact>
    Public Sub ChangedAddressIsTakenOnlyWhenTheQuestionIsAnsweredYes()
        Dim OldIP As String = SrvIP, OldLogin As String = SrvLogin, OldGoodIP As String = GlobalGoodIP
        GlobalGoodIP = "127.0.0.1"
        Try
            UI(Sub() Mform.ShowConfig())
            Dim Config = OpenWindow(Of MikroConfigForm)()
            For Each Reply As String In {"No", "Yes"}
                UI(Sub()
                       Config.SrvText.Text = "127.0.0.2"
                       Config.Login.Text = "other"
                   End Sub)
                Dim Click = Mform.BeginInvoke(Sub() Config.Button1.PerformClick())
                Dim Box As Form = Nothing
                Assert.True(AgentFixture.WaitFor(Function()
                                                     Box = UI(Function() Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(W) W.Visible And W.GetType.Name = "MessageBoxForm"))
                                                     Return Not IsNothing(Box)
                                                 End Function, 5000), "no question")
                UI(Sub() Box.Controls.OfType(Of Button).First(Function(B) B.Text = Reply).PerformClick())
                Mform.EndInvoke(Click)
                Assert.Equal(If(Reply = "No", OldIP, "127.0.0.2"), UI(Function() SrvIP))
                Assert.Equal(If(Reply = "No", OldLogin, "other"), SrvLogin)
                Assert.Equal(Reply = "No", UI(Function() Config.Visible))
            Next
        Finally
            SrvIP = OldIP
            SrvLogin = OldLogin
            GlobalGoodIP = OldGoodIP
        End Try
    End Sub

    <Fact>
    Public Sub ServerIsFoundOverUdp()
        ReadedIP = ""
        Dim Reader As New MikroUDP_Receiver
        Dim Search As New Thread(AddressOf Reader.Go)
        Search.Start()
        Assert.True(Search.Join(8000))
        Assert.Equal("127.0.0.1", ReadedIP)
    End Sub

    <Fact>
    Public Sub PppConfigCreatesAndDialsTheEntry()
        Dim Book As String = RasPhoneBook.GetPhoneBookPath()
        If File.Exists(Book) Then File.Delete(Book)
        For Each Old In RasConnection.GetActiveConnections()
            Old.HangUp()
        Next
        Try
            Relogin("pppuser", "ppp123")
            Assert.True(AgentFixture.WaitFor(Function() RasConnection.GetActiveConnections().Any(Function(C) C.EntryName = "Internet"), 15000), "no dial")
            Dim Entries As New RasPhoneBook
            Entries.Open()
            Dim Entry = Entries.Entries.Single(Function(E) E.Name = "Internet")
            Assert.Equal(RasEntryType.Vpn, Entry.EntryType)
            Assert.Equal("127.0.0.1", Entry.PhoneNumber)
            Assert.Equal("pppuser", Entry.UserName)
            DisconnectPPP()
            Assert.Empty(RasConnection.GetActiveConnections())
        Finally
            Relogin("demo", "demo123")
            Assert.True(AgentFixture.WaitFor(Function() LoginState And Not MePPP, 15000))
        End Try
    End Sub

    <Fact>
    Public Sub WrongPasswordShowsTheBadLoginState()
        FirstStarted = False
        ConfigChanged = True
        Relogin("demo", "wrong")
        Dim Box = OpenWindow(Of MikroScriptMSG)(15000)
        Try
            Assert.Equal("Неправильный логин или пароль!", UI(Function() Box.LblMsg.Text))
            Assert.False(LoginState)
            Assert.True(AgentFixture.WaitFor(Function() UI(Function() Mform.SrvInfoLBL.Text) = "[127.0.0.1] Отключено", 5000))
        Finally
            SrvPass = "demo123"
            UI(Sub() Box.OKButton.PerformClick())
        End Try
        Assert.True(AgentFixture.WaitFor(Function() LoginState, 15000))
    End Sub

    <Fact>
    Public Sub ShortServerMessagesAreSkipped()
        Dim Link As New MikroBG_Data_Transfer
        Dim Soh As String = Chr(1)
        Link.ProcessCommand({"ACCEPT" & Soh & "12" & Soh & "7", "ballance" & Soh & "7", "ballance" & Soh & "42||||руб.||0 дн.||False"})
        Assert.False(Link.HahdShake)
        Assert.Equal(42.0!, Ballance)
    End Sub
End Class
