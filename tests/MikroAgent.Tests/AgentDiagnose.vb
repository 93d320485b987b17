Imports System.IO
Imports Xunit

Public Class AgentDiagnose
    ''' <summary>
    ''' MikroAgent.exe /DIAGNOSE without administrator rights (as the account nobody, in a session of its own): the repair
    ''' hands over to a copy started with /DIAGNOSE (runas) and the start ends. Mono starts that copy without rights, so
    ''' it hands over in its turn; the session is ended afterwards.
    ''' </summary>
    <Fact>
    Public Sub DiagnoseWithoutRightsHandsOverAndEnds()
        Dim Dir As String = Path.Combine(Path.GetTempPath(), "MikroAgentDiagnose_" & Process.GetCurrentProcess().Id)
        Directory.CreateDirectory(Path.Combine(Dir, "home"))
        For Each F In Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory)
            File.Copy(F, Path.Combine(Dir, Path.GetFileName(F)), True)
        Next
        Process.Start(New ProcessStartInfo("chmod", "-R a+rwX " & Dir) With {.UseShellExecute = False}).WaitForExit()
        Dim Run As New ProcessStartInfo("setsid", "setpriv --reuid=nobody --regid=nogroup --clear-groups mono " & Path.Combine(Dir, "MikroAgent.exe") & " /DIAGNOSE") With {.UseShellExecute = False}
        Run.EnvironmentVariables("HOME") = Path.Combine(Dir, "home")
        Dim Start As Process = Process.Start(Run)
        Dim Ended, HandedOver As Boolean
        Dim Until As Date = Now.AddSeconds(20)
        Do
            Ended = Start.HasExited
            HandedOver = HandedOver OrElse Directory.GetDirectories("/proc").Any(Function(P) IsCopyOf(P, Start.Id))
            Threading.Thread.Sleep(20)
        Loop Until (Ended And HandedOver) Or Now > Until
        Process.Start(New ProcessStartInfo("kill", "-KILL -- -" & Start.Id) With {.UseShellExecute = False}).WaitForExit()
        Assert.True(Ended, "the start goes on after handing over")
        Assert.True(HandedOver, "no copy started with /DIAGNOSE")
        Directory.Delete(Dir, True)
    End Sub

    ''' <summary>Another process of the start's session (its id is the session's process group) started with /DIAGNOSE.</summary>
    Private Shared Function IsCopyOf(ByVal ProcDir As String, ByVal Group As Integer) As Boolean
        Try
            If Path.GetFileName(ProcDir) = CStr(Group) Then Return False
            Dim Stat As String = File.ReadAllText(Path.Combine(ProcDir, "stat"))
            Return Stat.Substring(Stat.LastIndexOf(")"c) + 2).Split(" "c)(2) = CStr(Group) AndAlso File.ReadAllText(Path.Combine(ProcDir, "cmdline")).Contains("/DIAGNOSE")
        Catch ex As Exception
            Return False
        End Try
    End Function
End Class
