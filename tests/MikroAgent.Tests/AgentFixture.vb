Imports System.IO
Imports System.Threading
Imports MikroAgent

''' <summary>
''' The agent as the program starts it (MikroCore.Main on its own UI thread), logged in as "demo" to the agent-server
''' stand-in on 127.0.0.1. The settings in the registry are put back afterwards.
''' </summary>
Public Class AgentFixture
    Implements IDisposable

    Public ReadOnly Server As AgentServer.AgentServer
    Public ReadOnly DataDir As String = Path.Combine(Path.GetTempPath(), "MikroAgentTests_" & Process.GetCurrentProcess().Id)
    Private ReadOnly SavedConfig As Object = Microsoft.Win32.Registry.GetValue("HKEY_CURRENT_USER\Software\MikroAgent", "Config", Nothing)
    Private ReadOnly UIThread As Thread

    Public Sub New()
        ' The server search asks this machine only.
        Environment.SetEnvironmentVariable("MIKROAGENT_ASK", "127.0.0.1")
        Directory.CreateDirectory(DataDir)
        File.WriteAllLines(Path.Combine(DataDir, "agents.txt"), {
            "server|127.0.0.1||руб.",
            "user|demo|demo123|150.5|2099-01-31|50|10|||",
            "user|pppuser|ppp123|20|2099-01-10|0|0|pptp|127.0.0.1|Internet",
            "card|1001|5555|100",
            "msg|demo|Плановые работы в сети",
            "rtf|demo|{\rtf1\ansi\deff0{\fonttbl{\f0 Arial;}}\f0\fs20 Payment {\b 500} received\par}"})
        Server = New AgentServer.AgentServer(Path.Combine(DataDir, "agents.txt"), "127.0.0.1")
        Server.Start()

        Dim Started As New ManualResetEvent(False)
        UIThread = New Thread(Sub()
                                  SrvIP = "127.0.0.1"
                                  SrvLogin = "demo"
                                  SrvPass = "demo123"
                                  SaveCFG()
                                  AddHandler Mform.Shown, Sub() Started.Set()
                                  MikroCore.Main()
                              End Sub)
        UIThread.SetApartmentState(ApartmentState.STA)
        UIThread.IsBackground = True
        UIThread.Start()
        If Not Started.WaitOne(20000) Then Throw New TimeoutException("the main form did not open")
        LoggedIn()
    End Sub

    ''' <summary>
    ''' Kept out of the constructor: a method that names MikroCore's fields runs its initializer (which makes the main
    ''' form and its timers) on the thread that compiles it, and that must be the UI thread.
    ''' </summary>
    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Private Sub LoggedIn()
        ' Pings (which carry the waiting messages) only when a test asks for one.
        LastPingTime = Now.AddHours(1)
        If Not WaitFor(Function() LoginState, 20000) Then Throw New TimeoutException("no login to the stand-in server")
    End Sub

    Public Shared Function WaitFor(ByVal Condition As Func(Of Boolean), ByVal Milliseconds As Integer) As Boolean
        Dim Until As Date = Now.AddMilliseconds(Milliseconds)
        Do
            If Condition() Then Return True
            Thread.Sleep(50)
        Loop While Now < Until
        Return Condition()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            Mform.Invoke(Sub()
                             For Each Dialog As Form In Application.OpenForms.Cast(Of Form).ToList
                                 If Not Dialog Is Mform Then Dialog.Close()
                             Next
                         End Sub)
        Catch ex As Exception
        End Try
        Server.Stop()
        If IsNothing(SavedConfig) Then
            Using Key = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\MikroAgent", True)
                If Not IsNothing(Key) Then Key.DeleteValue("Config", False)
            End Using
        Else
            Microsoft.Win32.Registry.SetValue("HKEY_CURRENT_USER\Software\MikroAgent", "Config", SavedConfig)
        End If
        Try
            Directory.Delete(DataDir, True)
        Catch ex As Exception
        End Try
    End Sub
End Class
