Imports System.IO
Imports System.Threading
Imports MikroAgent
Imports Xunit

Partial Public Class AgentJobs
    ''' <summary>
    ''' «Выход» while logged in (ExitDriver, in a process of its own: the agent ends the program with End) ends the agent
    ''' and writes its settings back, the password that was given plain now encrypted.
    ''' </summary>
    <Fact>
    Public Sub ExitEndsTheAgentAndSavesItsSettings()
        Dim Home As String = Path.Combine(F.DataDir, "home")
        Dim Values As String = Path.Combine(Home, ".mono", "registry", "CurrentUser", "software", "mikroagent", "values.xml")
        Directory.CreateDirectory(Path.GetDirectoryName(Values))
        File.WriteAllText(Values, "<values><value name=""Config"" type=""string"">127.0.0.1||demo||demo123||0||Internet||Internet||1||0</value></values>")
        Dim Run As New ProcessStartInfo(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "MikroAgent.Tests.exe")) With {.UseShellExecute = False}
        Run.EnvironmentVariables("HOME") = Home
        Dim Child As Process = Process.Start(Run)
        Dim Ended As Boolean = Child.WaitForExit(25000)
        If Not Ended Then Child.Kill()
        Assert.True(Ended, "the agent still runs after «Выход»")

        Dim Stored() As String = Split(XElement.Load(Values).Elements("value").Single(Function(V) V.@name = "Config").Value, "||")
        Assert.Equal({"127.0.0.1", "demo"}, Stored.Take(2))
        Assert.NotEqual("demo123", Stored(2))
        Assert.Equal("demo123", New Crypto().Decrypt(BASE64ToString(Stored(2)), False))
    End Sub
End Class

''' <summary>
''' The entry point of MikroAgent.Tests.exe: starts the agent as the program does and, once it is logged in (or has played
''' the jobs of AgentCoreDriver when MIKROAGENT_JOBS is set, or those of AgentMessageDriver when it is "message"), chooses «Выход» in its menu.
''' </summary>
Public Module ExitDriver
    <STAThread>
    Sub Main()
        Dim Jobs As String = Environment.GetEnvironmentVariable("MIKROAGENT_JOBS")
        AddHandler Mform.Shown, Sub()
                                    Dim Choose As New Thread(Sub()
                                                                 If String.IsNullOrEmpty(Jobs) Then
                                                                     AgentFixture.WaitFor(Function() LoginState, 20000)
                                                                 ElseIf Jobs = "message" Then
                                                                     AgentMessageDriver.Play()
                                                                 Else
                                                                     AgentCoreDriver.Play(Jobs.Split(":"c))
                                                                 End If
                                                                 Mform.Invoke(Sub() Mform.ВыходToolStripMenuItem.PerformClick())
                                                             End Sub) With {.IsBackground = True}
                                    Choose.Start()
                                End Sub
        MikroCore.Main()
    End Sub
End Module
