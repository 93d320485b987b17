Imports System.Reflection
Imports Xunit

Public Class RemovalTests

    ''' <summary>
    ''' Form1's "Удалить" button with all three boxes checked (run by Driver in its own process):
    ''' net stop / sc delete for each service (the net/sc stand-ins on PATH note them), kills
    ''' MikroBILL_core, deletes the data folder, reports success and ends the program.
    ''' </summary>
    <Fact>
    Public Sub RemovesServicesCoreAndDataFolder()
        Dim Root As String = IO.Path.Combine(IO.Path.GetTempPath(), "Uninstall.Tests." & Guid.NewGuid().ToString("N"))
        Dim Data As String = IO.Path.Combine(Root, "MikroBILL")
        Dim Log As String = IO.Path.Combine(Root, "stubs.log")
        IO.Directory.CreateDirectory(Data)
        IO.File.WriteAllText(IO.Path.Combine(Data, "base.dat"), "data")
        ' Under Mono every managed process is named mono-sgen, so a native program carries the core's name.
        IO.File.Copy("/bin/sleep", IO.Path.Combine(Root, "MikroBILL_core"))
        Dim Core As Process = Process.Start(New ProcessStartInfo(IO.Path.Combine(Root, "MikroBILL_core"), "60") With {.UseShellExecute = False})
        Dim Commands As String = GetType(RemovalTests).Assembly.GetCustomAttributes(Of AssemblyMetadataAttribute)().First(Function(a) a.Key = "ServiceCommands").Value

        Dim Run As New ProcessStartInfo(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Uninstall.Tests.exe")) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Run.EnvironmentVariables("PATH") = Commands & IO.Path.PathSeparator & Environment.GetEnvironmentVariable("PATH")
        Run.EnvironmentVariables("allusersprofile") = Root
        Run.EnvironmentVariables("STUBS_LOG") = Log
        Dim Uninstall As Process = Process.Start(Run)
        Dim Output As Threading.Tasks.Task(Of String) = Uninstall.StandardOutput.ReadToEndAsync()
        Dim Ended As Boolean = Uninstall.WaitForExit(60000)
        If Not Ended Then Uninstall.Kill()
        Dim Killed As Boolean = Core.WaitForExit(5000)
        If Not Killed Then Core.Kill()

        Assert.True(Ended)
        Assert.Equal(0, Uninstall.ExitCode)
        Assert.Equal({"net stop Apache2.2", "sc delete Apache2.2", "net stop Apache", "sc delete Apache",
                      "net stop MySQL", "sc delete MySQL", "net stop MikroBILL", "sc delete MikroBILL"}, IO.File.ReadAllLines(Log))
        Assert.True(Killed)
        Assert.False(IO.Directory.Exists(Data))
        ' The question comes before the bar starts; the success message comes with the bar full.
        Assert.True(Output.Wait(10000))
        Assert.Equal({"box 0", "box 9"}, Output.Result.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries))
        IO.Directory.Delete(Root, True)
    End Sub

End Class
