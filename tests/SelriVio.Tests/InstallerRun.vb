Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Xml

''' <summary>
''' A folder for one run of the installer: inst/ (a copy of SelriVio.exe), prog/ (the billing program's folder with
''' web/), conf/ (its config folder), www/ (the web folder an update copies to) and Update.xml, written in the shape of
''' 003's WriteUpdateParamsXML. The service-command stand-in is on PATH and notes the commands in services.log.
''' The program builds its paths with "\"; Linux takes that as a plain character of a file name, so the files the
''' program looks up that way are made under those names (e.g. "conf\EldaTor.xml" beside conf/). MONO_IOMAP is
''' left out of the runs: Mono 6.8 maps "\" when it opens a file but not in File.Exists, which would split the two.
''' </summary>
Public Class InstallerRun
    Implements IDisposable

    Public Shared ReadOnly RepoRoot As String = FindRepoRoot()
    Public Shared ReadOnly Built As String = Path.Combine(RepoRoot, "005_SelriVio", "src", "bin", Configuration(), "net48")
    Public ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "SelriVioTests_" & Guid.NewGuid().ToString("N").Substring(0, 10))
    Public ReadOnly Inst As String = Path.Combine(Root, "inst")
    Public ReadOnly Prog As String = Path.Combine(Root, "prog")
    Public ReadOnly Conf As String = Path.Combine(Root, "conf")
    Public ReadOnly Www As String = Path.Combine(Root, "www")
    Public ReadOnly ServicesLog As String = Path.Combine(Root, "services.log")
    Public ReadOnly LicenseLog As String = Path.Combine(Root, "license.log")
    Public ReadOnly ConfigFile As String = Path.Combine(Root, "Update.xml")
    ''' <summary>2026-01-01 00:00 as the build date of the program (Magic_Date).</summary>
    Public Const MagicUnix As Long = 1767225600
    Private LicenseServer As Process

    Public Sub New()
        For Each d In {Inst, Prog, Path.Combine(Prog, "web"), Conf}
            Directory.CreateDirectory(d)
        Next
        For Each f In Directory.GetFiles(Built).Where(Function(n) Not n.EndsWith(".log"))
            File.Copy(f, Path.Combine(Inst, Path.GetFileName(f)))
        Next
        File.WriteAllText(Path.Combine(Prog, "web", "index.php"), "<?php" & vbLf)
        WriteWebVersion(MagicUnix)
        Literal(Path.Combine(Prog, "web\index.php"), "<?php" & vbLf)
        Literal(Path.Combine(Prog, "MikroREMOTE\MikroREMOTE.exe"), "")
        Native("mkdir", Quote(Path.Combine(Root, "all\MikroBILL")))
    End Sub

    ''' <summary>
    ''' A file whose name holds "\" as it stands (made by cp, which no MONO_IOMAP of this test run can touch).
    ''' </summary>
    Public Sub Literal(Name As String, Content As String)
        Dim Tmp As String = Path.Combine(Root, "literal.tmp")
        File.WriteAllText(Tmp, Content)
        Native("cp", Quote(Tmp) & " " & Quote(Name))
        File.Delete(Tmp)
    End Sub

    Public Shared Sub Native(Cmd As String, Args As String)
        Using P As Process = Process.Start(New ProcessStartInfo(Cmd, Args) With {.UseShellExecute = False})
            If Not P.WaitForExit(10000) OrElse P.ExitCode <> 0 Then Throw New IOException(Cmd & " " & Args & " failed")
        End Using
    End Sub

    Public Sub WriteWebVersion(Unix As Long)
        File.WriteAllText(Path.Combine(Prog, "web", "version.php"), "<?php" & vbLf & "$kassa_ver_int = " & Unix & ";" & vbLf)
    End Sub

    ''' <summary>
    ''' The licence part of the config: more than 10 clients in EldaTor.xml and a key in AutorizedID.lic.
    ''' </summary>
    Public Sub WriteLicensedConfig(Key As String)
        Literal(Path.Combine(Root, "conf\EldaTor.xml"),
                "<EldaTor_config>" & vbLf & "<Config Clients=""50"" />" & vbLf & "<Program Version=""2.0.10"" />" & vbLf & "</EldaTor_config>" & vbLf)
        File.WriteAllText(Path.Combine(Conf, "AutorizedID.lic"), Key & vbCrLf)
    End Sub

    ''' <summary>
    ''' Update.xml with the attributes and the order of 003's WriteUpdateParamsXML, plus WEBFolder; Changes replaces
    ''' values by name.
    ''' </summary>
    Public Sub WriteConfig(Optional Changes As Dictionary(Of String, String) = Nothing)
        Dim A As New List(Of KeyValuePair(Of String, String)) From {
            Pair("Language", "ru"), Pair("QUIET_START", "0"), Pair("CustomConfDir", "0"), Pair("ConfPath", Conf),
            Pair("ConfFile", Path.Combine(Conf, "EldaTor.xml")), Pair("WEBFolder", Www), Pair("ExecutablePath", Prog & "/"),
            Pair("CurBadRemote", "0"), Pair("ThisIsFirstStart", "0"), Pair("WEB_CapPort", "8080"), Pair("WEB_CapPort2", "8081"),
            Pair("NO_SAVE_ON_THIS_EXIT", "0"), Pair("INSTAL_SVC_ONLY", "0"),
            Pair("Magic_Date", CLng((New Date(1970, 1, 1).AddSeconds(MagicUnix) - Date.MinValue).TotalSeconds).ToString()),
            Pair("AutoUpdateWEB", "-1"), Pair("ConfigPathType", "0"), Pair("WEB_FTP_Login", ""), Pair("WEB_FTP_Pass", ""),
            Pair("WEB_FTP_PassiveMode", "-1"), Pair("SFTP_Path", ""), Pair("InitDBSchema", "")}
        Using W As New XmlTextWriter(ConfigFile, New UTF8Encoding(False))
            W.Formatting = Formatting.Indented
            W.WriteStartDocument()
            W.WriteStartElement("SelriVioConfig")
            For Each KV In A
                Dim V As String = KV.Value
                If Changes IsNot Nothing AndAlso Changes.ContainsKey(KV.Key) Then V = Changes(KV.Key)
                W.WriteAttributeString(KV.Key, V)
            Next
            W.WriteEndElement()
            W.WriteEndDocument()
        End Using
    End Sub

    Private Shared Function Pair(K As String, V As String) As KeyValuePair(Of String, String)
        Return New KeyValuePair(Of String, String)(K, V)
    End Function

    ''' <summary>
    ''' Starts the licence-server stand-in on a free port of 127.0.0.1 and points the installer's LicenseServer
    ''' setting (inst/SelriVio.exe.config) at it.
    ''' </summary>
    Public Sub StartLicenseServer()
        Dim L As New TcpListener(IPAddress.Loopback, 0)
        L.Start()
        Dim Port As Integer = CType(L.LocalEndpoint, IPEndPoint).Port
        L.Stop()
        Dim Prefix As String = "http://127.0.0.1:" & Port & "/"
        Dim Cfg As String = Path.Combine(Inst, "SelriVio.exe.config")
        File.WriteAllText(Cfg, File.ReadAllText(Cfg).Replace("https://validate.vendor.example/", Prefix))
        Dim P As New ProcessStartInfo("mono", Quote(Path.Combine(TestDir, "LicenseServer.exe")) & " " & Prefix & " " & Quote(LicenseLog))
        P.UseShellExecute = False
        P.RedirectStandardOutput = True
        LicenseServer = Process.Start(P)
        Dim Ready = LicenseServer.StandardOutput.ReadLineAsync()
        If Not Ready.Wait(20000) Then Throw New TimeoutException("the licence-server stand-in did not start")
    End Sub

    ''' <summary>
    ''' Runs inst/SelriVio.exe with Args and returns its exit code. A run still going after Seconds is killed and
    ''' reported as a timeout. AsUser runs it under that account (group root) with an X display of its own.
    ''' </summary>
    Public Function Run(Args As String, Seconds As Integer, Optional AsUser As String = "") As Integer
        Return Start(Quote(Path.Combine(Inst, "SelriVio.exe")) & " " & Args, Seconds, AsUser, "")
    End Function

    ''' <summary>
    ''' Runs the installer's start form through Robot.Main with a scripted user (see Robot).
    ''' </summary>
    Public Function RunWithRobot(Args As String, Script As String, Seconds As Integer) As Integer
        Return Start(Quote(Path.Combine(TestDir, "SelriVio.Tests.exe")) & " " & Args, Seconds, "", Script)
    End Function

    Private Function Start(MonoArgs As String, Seconds As Integer, AsUser As String, Script As String) As Integer
        ' Without administrator rights (root, or group root under Mono) the installer starts itself again elevated.
        If AsUser.Length = 0 And Environment.UserName <> "root" Then Throw New InvalidOperationException("the installer runs need root")
        Dim P As ProcessStartInfo
        If AsUser.Length > 0 Then
            Native("chmod", "-R a+rwX " & Quote(Root))
            P = New ProcessStartInfo("setpriv", "--reuid=" & AsUser & " --regid=root --init-groups xvfb-run -a mono " & MonoArgs)
            P.EnvironmentVariables("HOME") = Root
        Else
            P = New ProcessStartInfo("mono", MonoArgs)
        End If
        P.UseShellExecute = False
        P.WorkingDirectory = Root
        P.EnvironmentVariables("PATH") = Path.Combine(RepoRoot, "stubs", "ServiceCommands", "bin", Configuration(), "net48") & ":" & Environment.GetEnvironmentVariable("PATH")
        P.EnvironmentVariables("STUBS_LOG") = ServicesLog
        ' Environ("allusersprofile") asks for that name as written; Linux names are case-sensitive.
        P.EnvironmentVariables("allusersprofile") = Path.Combine(Root, "all")
        P.EnvironmentVariables("SELRIVIO_ROBOT") = Script
        P.EnvironmentVariables.Remove("MONO_IOMAP")
        Using Proc As Process = Process.Start(P)
            If Not Proc.WaitForExit(Seconds * 1000) Then
                ' Its children too (xvfb-run starts Xvfb and mono).
                Process.Start(New ProcessStartInfo("pkill", "-KILL -P " & Proc.Id) With {.UseShellExecute = False}).WaitForExit(5000)
                Proc.Kill()
                Throw New TimeoutException("the installer was still running after " & Seconds & " s")
            End If
            Dim Code As Integer = Proc.ExitCode
            Return If(Code > 127, Code - 256, Code)
        End Using
    End Function

    Public Function ServiceCommands() As String()
        If Not File.Exists(ServicesLog) Then Return {}
        Return File.ReadAllLines(ServicesLog).Where(Function(l) l.Length > 0).ToArray()
    End Function

    Public Function InstallerLog() As String
        Dim F As String = Path.Combine(Conf, "SelriVio.log")
        Return If(File.Exists(F), File.ReadAllText(F), "")
    End Function

    Public Shared Function Quote(S As String) As String
        Return """" & S & """"
    End Function

    Public Shared ReadOnly Property TestDir As String
        Get
            Return Path.GetDirectoryName(New Uri(GetType(InstallerRun).Assembly.CodeBase).LocalPath)
        End Get
    End Property

    ''' <summary>
    ''' Debug or Release, as this test build.
    ''' </summary>
    Public Shared Function Configuration() As String
        Return New DirectoryInfo(TestDir).Parent.Name
    End Function

    Private Shared Function FindRepoRoot() As String
        Dim D As New DirectoryInfo(TestDir)
        While D IsNot Nothing AndAlso Not File.Exists(Path.Combine(D.FullName, "Suite.sln"))
            D = D.Parent
        End While
        Return D.FullName
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            If LicenseServer IsNot Nothing AndAlso Not LicenseServer.HasExited Then LicenseServer.Kill()
        Catch
        End Try
        Try
            Directory.Delete(Root, True)
        Catch
        End Try
    End Sub
End Class
