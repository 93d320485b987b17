Imports MikroAgent

''' <summary>
''' The agent logged in against a server beside it takes the message the server holds for its client (ZentaLia.Tests'
''' ConsoleAgentsTests sends it from the console's main window): it prints "login True" (or False), then "message" and
''' the text the message window shows. Run by ExitDriver when MIKROAGENT_JOBS is "message".
''' </summary>
Module AgentMessageDriver
    Sub Play()
        Console.WriteLine("login " & AgentFixture.WaitFor(Function() LoginState, 60000))
        Console.WriteLine("message " & MessageShown())
    End Sub

    ''' <summary>
    ''' The text of the message window once the server has handed a message over (the server hands a waiting message to
    ''' the agent's connection once a minute; the agent asks on each ping), "" when none came.
    ''' </summary>
    Friend Function MessageShown() As String
        Dim Viewer As MikroRTFmsg = Nothing
        AgentFixture.WaitFor(Function()
                                 LastPingTime = Now.AddMinutes(-1)
                                 Viewer = CType(Mform.Invoke(Function() Application.OpenForms.OfType(Of MikroRTFmsg).FirstOrDefault(Function(W) W.Visible)), MikroRTFmsg)
                                 Return Not IsNothing(Viewer)
                             End Function, 100000)
        Return If(IsNothing(Viewer), "", CStr(Mform.Invoke(Function() Viewer.RTFBox.Text.Trim)))
    End Function
End Module
