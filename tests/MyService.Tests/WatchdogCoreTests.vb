Imports System.Reflection
Imports Xunit

Partial Public Class WatchdogTests
    ''' <summary>
    ''' Needs the local MariaDB (README) and root (unshare). The watchdog (MyService.exe /console), with 003's build as
    ''' %windir% (App.exe as EldaTor_core.exe), starts 003's own core (/svc); the core's first start takes the database and
    ''' the administrator from the watchdog's input, which it inherits, and then takes consoles on its port; a second core
    ''' started beside it is killed. All of them run in namespaces of their own: network loopback only (the core may
    ''' broadcast), a /var of their own (the config folder), the watchdog seeing only them; they end with the script.
    ''' </summary>
    <Fact>
    Public Sub StartsTheRealCore()
        Dim Socket As String = If(Environment.GetEnvironmentVariable("MYSQL_UNIX_PORT"), "/run/mysqld/mysqld.sock")
        Dim Core As String = GetType(WatchdogTests).Assembly.GetCustomAttributes(Of AssemblyMetadataAttribute)().First(Function(a) a.Key = "Core").Value
        For Each F In IO.Directory.GetFiles(Core)
            IO.File.Copy(F, IO.Path.Combine(WinDir, IO.Path.GetFileName(F).Replace("App.exe", "EldaTor_core.exe")), True)
        Next
        Native("mysql", "-uroot --socket=" & Socket & " -e ""DROP DATABASE IF EXISTS billing_wd; CREATE DATABASE billing_wd CHARACTER SET utf8 COLLATE utf8_general_ci; " &
               "GRANT ALL ON billing_wd.* TO 'billing'@'localhost', 'billing'@'127.0.0.1';""")
        Dim Script As String = "ip link set lo up; mount -t tmpfs tmpfs /var; mkdir /var/tmp; export MONO_REGISTRY_PATH=" & Root & "/registry; " &
            "printf '" & Socket & "\n3306\nbilling_wd\nbilling\nbilling\nAdmin\nsecret1\n' | mono " & GetType(MyService.Timer2).Assembly.Location & " /console >/dev/null 2>&1 & " &
            "for i in $(seq 90); do sleep 1; [ -n ""$(ss -ltnH)"" ] && break; done; [ -n ""$(ss -ltnH)"" ] && echo listening; " &
            "mono $windir/EldaTor_core.exe /svc </dev/null >/dev/null 2>&1 & sleep 4; echo cores $(pgrep -c -f '^[^ ]*mono[^ ]* [^ ]*EldaTor_core.exe')"
        Dim Run As New ProcessStartInfo("unshare", "-n -m -p -f --mount-proc bash -c """ & Script.Replace("""", "\""") & """") With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using P As Process = Process.Start(Run)
            Dim Output = P.StandardOutput.ReadToEndAsync()
            If Not P.WaitForExit(150000) Then P.Kill()
            Assert.True(Output.Wait(5000))
            Assert.Equal({"listening", "cores 1"}, Output.Result.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries))
        End Using
    End Sub

    Private Shared Sub Native(ByVal Cmd As String, ByVal Args As String)
        Using P As Process = Process.Start(New ProcessStartInfo(Cmd, Args) With {.UseShellExecute = False})
            P.WaitForExit(30000)
        End Using
    End Sub
End Class
