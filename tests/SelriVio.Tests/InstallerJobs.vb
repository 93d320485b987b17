Imports System.IO
Imports Xunit

''' <summary>
''' The installer's jobs, each run as its own process (the jobs end the process with End or Environment.Exit).
''' </summary>
Public Class InstallerJobs

    <Fact>
    Public Sub NetInstall_RunsTheRuntimeInstallerThenStartsTheProgram()
        Using R As New InstallerRun
            ' The service-command stand-in notes how it was called, so copies of it stand for the runtime installer
            ' and for Run64.exe beside inst/ (Mono turns the "\" of "inst\..\Run64.exe" into "/" when it starts a file).
            Dim Recorder As String = Path.Combine(InstallerRun.TestDir, "ServiceCommands.exe")
            File.Copy(Recorder, Path.Combine(R.Inst, "windowsdesktop-runtime-6.0.36-win-x64.exe"))
            File.Copy(Recorder, Path.Combine(R.Root, "Run64.exe"))
            Assert.Equal(0, R.Run("/NET_INSTALL", 60))
            ' Run64.exe is started and not waited for: its line comes once it has run.
            Dim Deadline As Date = Now.AddSeconds(30)
            Do While R.ServiceCommands().Length < 2 AndAlso Now < Deadline : Threading.Thread.Sleep(100) : Loop
            Assert.Equal({"windowsdesktop-runtime-6.0.36-win-x64.exe /install /quiet /norestart", "inst\..\Run64.exe"}, R.ServiceCommands())
        End Using
    End Sub

    <Fact>
    Public Sub UpdateRun_StopsTheServiceCopiesTheWebFilesAndRestartsTheServicesAfterTheCountdown()
        Using R As New InstallerRun
            R.WriteConfig()
            Dim Started As Date = Now
            Assert.Equal(-1, R.Run(InstallerRun.Quote(R.ConfigFile), 60))
            ' The countdown runs 8 one-second ticks before the services are started.
            Assert.True((Now - Started).TotalSeconds >= 8)
            Assert.Equal({"NET STOP EldaTor", "NET START MikroBILL", "NET START Apache2.2", "NET START MySQL", "NET START MySQL5"}, R.ServiceCommands())
            Assert.True(File.Exists(Path.Combine(R.Www, "index.php")))
            Assert.Contains("$kassa_ver_int = " & InstallerRun.MagicUnix, File.ReadAllText(Path.Combine(R.Www, "version.php")))
            ' The marker for the HTTPS set-up at the next start of the core.
            Assert.Contains(Path.Combine(R.Root, "all\MikroBILL\REINIT_HTTPS"), Directory.GetFiles(R.Root))
        End Using
    End Sub

    ''' <summary>
    ''' Runs as the account "selrivio" (group root, made by .ci/run): as root the program counts as the system
    ''' account and skips the online check.
    ''' </summary>
    <Fact>
    Public Sub LicenceCheck_RefusedKeyEndsTheRunBeforeTheUpdate()
        Using R As New InstallerRun
            Assert.True(File.ReadAllLines("/etc/passwd").Any(Function(l) l.StartsWith("selrivio:")),
                        "the account selrivio is missing: useradd --system -M -g root selrivio")
            R.WriteConfig()
            R.WriteLicensedConfig("ab12+cd34-ef56")
            R.StartLicenseServer()
            ' The refusal box counts down 10 s and then closes itself.
            Assert.Equal(9, R.Run(InstallerRun.Quote(R.ConfigFile), 90, "selrivio"))
            Assert.Contains("check_lic id=AB12+CD34-EF56 filedate=" & InstallerRun.MagicUnix & " -> 0", File.ReadAllText(R.LicenseLog))
            Assert.Empty(R.ServiceCommands())
            Assert.False(File.Exists(Path.Combine(R.Www, "index.php")))
        End Using
    End Sub

    <Fact>
    Public Sub WebFilesOfAnotherVersion_EndTheRunBeforeTheUpdate()
        Using R As New InstallerRun
            R.WriteConfig()
            R.WriteWebVersion(InstallerRun.MagicUnix + 86400 * 30)
            Assert.Equal(9, R.RunWithRobot(InstallerRun.Quote(R.ConfigFile), "CustomMSG=OK", 60))
            Assert.Contains("Strings(1461)", R.InstallerLog())
            Assert.Empty(R.ServiceCommands())
        End Using
    End Sub

    <Fact>
    Public Sub FirstStart_DecliningTheLicenceEndsWithMinusOne_AcceptingInstalls()
        Using R As New InstallerRun
            R.WriteConfig(New Dictionary(Of String, String) From {{"ThisIsFirstStart", "-1"}})
            Assert.Equal(-1, R.RunWithRobot(InstallerRun.Quote(R.ConfigFile), "LNG=RU;LicenseDialog=Cancel;CustomMSG=OK", 60))
            Assert.Empty(R.ServiceCommands())
            Assert.False(File.Exists(Path.Combine(R.Www, "index.php")))

            ' The build's English flag in the program's folder, as the README's first start lays it: the install goes on in English.
            Directory.CreateDirectory(Path.Combine(R.Prog, "en"))
            File.Copy(Path.Combine(InstallerRun.Built, "en", "EN.png"), Path.Combine(R.Prog, "en", "EN.png"))
            Assert.Equal(-1, R.RunWithRobot(InstallerRun.Quote(R.ConfigFile), "LNG=EN;LicenseDialog=OK", 60))
            Assert.DoesNotContain("Culture", R.InstallerLog())
            Assert.True(File.Exists(Path.Combine(R.Www, "index.php")))
            Assert.Equal({"NET START MikroBILL", "NET START Apache2.2", "NET START MySQL", "NET START MySQL5"}, R.ServiceCommands())
        End Using
    End Sub
End Class
