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

        ' The server hands a waiting message to the agent's connection once a minute; the agent asks on each ping.
        Dim Viewer As MikroRTFmsg = Nothing
        AgentFixture.WaitFor(Function()
                                 LastPingTime = Now.AddMinutes(-1)
                                 Viewer = UI(Function() Application.OpenForms.OfType(Of MikroRTFmsg).FirstOrDefault(Function(W) W.Visible))
                                 Return Not IsNothing(Viewer)
                             End Function, 100000)
        Report("message " & If(IsNothing(Viewer), "", UI(Function() Viewer.RTFBox.Text.Trim)))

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

    ''' <summary>Prints the text of the message box the server's answer opens and closes it.</summary>
    Private Sub Answer()
        Dim Box = Opened(Of MikroScriptMSG)()
        If IsNothing(Box) Then Report("answer none") : Exit Sub
        Report("answer " & UI(Function() Box.LblMsg.Text))
        UI(Sub() Box.OKButton.PerformClick())
        Thread.Sleep(300)
    End Sub
End Module
