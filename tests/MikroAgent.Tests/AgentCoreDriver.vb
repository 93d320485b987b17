Imports System.Threading
Imports MikroAgent

''' <summary>
''' The agent's jobs against a server that runs beside it (003's core, in a network namespace of its own; ZentaLia.Tests'
''' AgentCoreTests starts both), played as the user would: each line it prints is what the agent shows. Run by ExitDriver
''' when MIKROAGENT_JOBS names a card "login:password"; the login and password are the agent's saved settings.
''' </summary>
Module AgentCoreDriver
    Sub Play(ByVal Card() As String)
        Report("login " & AgentFixture.WaitFor(Function() LoginState, 120000))
        AgentFixture.WaitFor(Function() UI(Function() Mform.BallanceVal.Visible), 10000)
        Report("balance " & Ballance)

        Mform.BeginInvoke(Sub() Mform.ToolStripMenuItem3.PerformClick())
        Dim Cards = Opened(Of MikroCards)()
        UI(Sub()
               Cards.CardLogin.Text = Card(0)
               Cards.CardPass.Text = Card(1)
               Cards.OKButton.PerformClick()
           End Sub)
        Answer()
        Dim Before As Single = Ballance
        AgentFixture.WaitFor(Function() Ballance <> Before, 10000)
        Report("balance " & Ballance)

        Report("turbo " & Order(Mform.TurboBTN, Function() TurboVisible))
        Report("balance " & Ballance)
        Report("promised payment " & Order(Mform.PromisePayBTN, Function() PromisePayVisible))
        Report("balance " & Ballance)

        Report("message " & AgentMessageDriver.MessageShown())

        Mform.BeginInvoke(Sub() Mform.СлужбаПоддержкиToolStripMenuItem.PerformClick())
        Dim Help = Opened(Of MikroHelpMe)()
        UI(Sub()
               Help.HelpText.Text = "Нет связи с 10:00"
               Help.OKButton.PerformClick()
           End Sub)
        Answer()

        FirstStarted = False
        ConfigChanged = True
        SrvPass = "wrong"
        UI(Sub()
               Agent.Send("logout", False)
               Agent.TerminateConnection(Nothing)
           End Sub)
        Answer()
        Report("login " & LoginState)
    End Sub

    Private Sub Report(ByVal Line As String)
        Console.WriteLine(Line)
    End Sub

    Private Function UI(Of T)(ByVal Read As Func(Of T)) As T
        Return CType(Mform.Invoke(Read), T)
    End Function

    Private Sub UI(ByVal Action As Action)
        Mform.Invoke(Action)
    End Sub

    Private Function Opened(Of T As Form)() As T
        Dim Found As T = Nothing
        AgentFixture.WaitFor(Function()
                                 Found = UI(Function() Application.OpenForms.OfType(Of T).FirstOrDefault(Function(W) W.Visible))
                                 Return Not IsNothing(Found)
                             End Function, 20000)
        Return Found
    End Function

    ''' <summary>
    ''' Orders the service the balance offers through its menu item and answers yes to the cost the agent asks about;
    ''' returns that cost once the server's balance (on the agent's ping) no longer offers the service.
    ''' </summary>
    Private Function Order(ByVal Item As ToolStripMenuItem, ByVal Offered As Func(Of Boolean)) As String
        If Not AgentFixture.WaitFor(Offered, 10000) Then Return "not offered"
        Mform.BeginInvoke(Sub() Item.PerformClick())
        Dim Ask = Opened(Of MikroScriptMSG)()
        If IsNothing(Ask) Then Return "not asked"
        Dim Cost As String = UI(Function() Ask.LblMsg.Text.Substring(Ask.LblMsg.Text.LastIndexOf(": ") + 2))
        UI(Sub() Ask.OKButton.PerformClick())
        AgentFixture.WaitFor(Function()
                                 LastPingTime = Now.AddMinutes(-1)
                                 Return Not Offered()
                             End Function, 20000)
        Return Cost
    End Function

    ''' <summary>Prints the text of the message box the server's answer opens and closes it.</summary>
    Private Sub Answer()
        Dim Box = Opened(Of MikroScriptMSG)()
        If IsNothing(Box) Then Report("answer none") : Exit Sub
        Report("answer " & UI(Function() Box.LblMsg.Text))
        UI(Sub() Box.OKButton.PerformClick())
        Thread.Sleep(300)
    End Sub
End Module
