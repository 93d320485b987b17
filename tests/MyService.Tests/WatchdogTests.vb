Imports System.Reflection
Imports Xunit

''' <summary>
''' One tick of the watchdog (Timer2.OnTimedEvent) against stand-in programs under %windir%, found through
''' their /proc command lines as the service finds them under Mono.
''' </summary>
Public Class WatchdogTests
    Implements IDisposable

    ' Mono reads the registry folder once per process.
    Private Shared ReadOnly RegistryFolder As String = IO.Path.Combine(IO.Path.GetTempPath(), "MyService.Tests.registry")
    Private Const Key As String = "HKEY_LOCAL_MACHINE\SOFTWARE\EldaTor"

    Private ReadOnly Root As String = IO.Path.Combine(IO.Path.GetTempPath(), "MyService.Tests." & Guid.NewGuid().ToString("N"))
    Private ReadOnly WinDir As String = IO.Path.Combine(Root, "windows")
    Private ReadOnly Log As String = IO.Path.Combine(Root, "stubs.log")
    Private ReadOnly Watchdog As New MyService.Timer2

    Public Sub New()
        ' The tick kills every core after the first one it finds, so it must see none but these.
        Assert.Empty(Pids("ELDATOR.EXE"))
        Assert.Empty(Pids("ELDATOR_CORE.EXE"))
        IO.Directory.CreateDirectory(WinDir)
        Dim Stub As String = GetType(WatchdogTests).Assembly.GetCustomAttributes(Of AssemblyMetadataAttribute)().First(Function(a) a.Key = "BillingProcess").Value
        IO.File.Copy(Stub, IO.Path.Combine(WinDir, "EldaTor.exe"))
        IO.File.Copy(Stub, IO.Path.Combine(WinDir, "EldaTor_core.exe"))
        ' The core is started in the working directory "%windir%\", which Mono takes literally: a link of that name.
        Process.Start(New ProcessStartInfo("ln", "-s windows 'windows\'") With {.WorkingDirectory = Root, .UseShellExecute = False}).WaitForExit(10000)
        Environment.SetEnvironmentVariable("windir", WinDir)
        Environment.SetEnvironmentVariable("STUBS_LOG", Log)
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", RegistryFolder)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each Id As Integer In Pids(Root.ToUpper)
            ' Waited for, so the next test's check sees none of them.
            Try
                Using P As Process = Process.GetProcessById(Id)
                    P.Kill()
                    P.WaitForExit(10000)
                End Using
            Catch
            End Try
        Next
        ' Under MONO_IOMAP the link's name maps onto the folder, so only rm can remove it.
        Process.Start(New ProcessStartInfo("rm", "-rf '" & Root & "'") With {.UseShellExecute = False}).WaitForExit(10000)
    End Sub

    ''' <summary>Processes whose command line holds the text (upper case).</summary>
    Private Shared Function Pids(ByVal Text As String) As List(Of Integer)
        Dim Found As New List(Of Integer)
        For Each Dir As String In IO.Directory.GetDirectories("/proc")
            Dim Id As Integer
            If Integer.TryParse(IO.Path.GetFileName(Dir), Id) AndAlso Id <> Process.GetCurrentProcess().Id Then
                Try
                    If IO.File.ReadAllText(Dir & "/cmdline").ToUpper.Contains(Text) Then Found.Add(Id)
                Catch
                End Try
            End If
        Next
        Return Found
    End Function

    Private Function Logged() As String()
        If Not IO.File.Exists(Log) Then Return New String() {}
        Return IO.File.ReadAllLines(Log)
    End Function

    Private Shared Function WaitFor(ByVal Condition As Func(Of Boolean)) As Boolean
        Dim Until As Date = Now.AddSeconds(15)
        While Not Condition()
            If Now > Until Then Return False
            Threading.Thread.Sleep(100)
        End While
        Return True
    End Function

    Private Function Start(ByVal Name As String) As Process
        Dim Count As Integer = Logged().Length
        Dim p As Process = Process.Start(New ProcessStartInfo(IO.Path.Combine(WinDir, Name)) With {.UseShellExecute = False})
        Assert.True(WaitFor(Function() Logged().Length > Count))
        Return p
    End Function

    <Fact>
    Public Sub StartsTheCoreWhenNeitherRuns()
        Watchdog.OnTimedEvent(Nothing, Nothing)

        Assert.True(WaitFor(Function() Logged().Contains("EldaTor_core.exe /svc")))
        Dim Tick As Date = Watchdog.DateFromBinary(Microsoft.Win32.Registry.GetValue(Key, "BillSvcTickTime", 0))
        Assert.InRange(Tick, Now.AddMinutes(-1), Now.AddMinutes(1))
    End Sub

    <Fact>
    Public Sub LeavesConsoleAndCoreWhenBothRun()
        Dim Console As Process = Start("EldaTor.exe")
        Dim Core As Process = Start("EldaTor_core.exe")

        Watchdog.OnTimedEvent(Nothing, Nothing)

        Assert.NotEqual("0", CStr(Microsoft.Win32.Registry.GetValue(Key, "BillConsoleStartTime", 0)))
        Threading.Thread.Sleep(1000)
        Assert.False(Console.HasExited Or Core.HasExited)
        Assert.DoesNotContain("EldaTor_core.exe /svc", Logged())
    End Sub

    <Fact>
    Public Sub KillsASecondCore()
        Dim First As Process = Start("EldaTor_core.exe")
        Dim Second As Process = Start("EldaTor_core.exe")

        Watchdog.OnTimedEvent(Nothing, Nothing)

        Assert.True(WaitFor(Function() First.HasExited Or Second.HasExited))
        Threading.Thread.Sleep(500)
        Assert.False(First.HasExited And Second.HasExited)
    End Sub

    <Fact>
    Public Sub DatesRoundTripInWholeSeconds()
        For Each d As Date In {New Date(2024, 5, 17, 13, 45, 30), Date.MinValue, Date.MaxValue}
            Assert.Equal(d, Watchdog.DateFromBinary(Watchdog.DateToBinary(d)))
        Next
        Assert.Equal(90L, Watchdog.DateToBinary(New Date(1, 1, 1, 0, 1, 30)))
    End Sub

End Class
