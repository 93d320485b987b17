Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports System.Xml
Imports Xunit
Imports ZentaLia

''' <summary>
''' The start of the server: the headless core (App.exe /svc) on a new install, and the main
''' settings it keeps in MikroBILL.xml.
''' </summary>
<Collection("Core state")>
Public Class StartTests

    ''' <summary>
    ''' The config folder of the core outside Windows (Core_Unix.GetConfPath).
    ''' </summary>
    Friend Const ConfDir As String = "/var/EldaTor"

    ''' <summary>
    ''' Moves the config folder aside, so the core starts as on a new install; returns where it went
    ''' (Nothing when there was none).
    ''' </summary>
    Friend Shared Function PutConfigAside() As String
        If Not Directory.Exists(ConfDir) Then Return Nothing
        Dim Saved As String = ConfDir & ".saved-" & Now.Ticks
        Directory.Move(ConfDir, Saved)
        Return Saved
    End Function

    ''' <summary>
    ''' Removes the config folder the core wrote and brings back the one put aside.
    ''' </summary>
    Friend Shared Sub RestoreConfig(Saved As String)
        Try
            If Directory.Exists(ConfDir) Then Directory.Delete(ConfDir, True)
            If Not IsNothing(Saved) Then Directory.Move(Saved, ConfDir)
        Catch
        End Try
    End Sub

    Friend Shared Function StartCoreProcess() As Process
        Dim Exe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "App.exe")
        Dim PSI As New ProcessStartInfo
        If IsNothing(Type.GetType("Mono.Runtime")) Then
            PSI.FileName = Exe
            PSI.Arguments = "/svc"
        Else
            PSI.FileName = "mono"
            PSI.Arguments = """" & Exe & """ /svc"
        End If
        PSI.WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory
        PSI.UseShellExecute = False
        PSI.RedirectStandardInput = True
        PSI.RedirectStandardOutput = True
        PSI.RedirectStandardError = True
        Dim P As Process = Process.Start(PSI)
        AddHandler P.OutputDataReceived, Sub(s, e) Output(e.Data)
        AddHandler P.ErrorDataReceived, Sub(s, e) Output(e.Data)
        P.BeginOutputReadLine()
        P.BeginErrorReadLine()
        Return P
    End Function

    ''' <summary>
    ''' The last lines the core wrote, for the failure messages.
    ''' </summary>
    Private Shared ReadOnly CoreOutput As New Queue(Of String)

    Private Shared Sub Output(Line As String)
        If IsNothing(Line) Then Exit Sub
        SyncLock CoreOutput
            CoreOutput.Enqueue(Line)
            If CoreOutput.Count > 40 Then CoreOutput.Dequeue()
        End SyncLock
    End Sub

    Private Shared Function LastOutput() As String
        SyncLock CoreOutput
            Return String.Join(vbLf, CoreOutput)
        End SyncLock
    End Function

    Friend Shared Sub StopCoreProcess(P As Process)
        If IsNothing(P) Then Exit Sub
        Try
            If Not P.HasExited Then P.Kill()
            P.WaitForExit(10000)
        Catch
        End Try
        P.Dispose()
    End Sub

    Private Shared Function WaitFor(Condition As Func(Of Boolean), Seconds As Integer) As Boolean
        Dim Till = Now.AddSeconds(Seconds)
        Do
            Try
                If Condition() Then Return True
            Catch
            End Try
            Thread.Sleep(250)
        Loop While Now < Till
        Return False
    End Function

    Private Shared Function MainSettingsOf(File_ As String) As String()
        Dim Doc As New XmlDocument
        Doc.Load(File_)
        Return Split(Doc.SelectSingleNode("/MikroBill_config/Program").Attributes("MainSettings").Value, "||")
    End Function

    Friend Shared Function FreePort() As Integer
        Dim L As New TcpListener(IPAddress.Loopback, 0)
        L.Start()
        Dim Port As Integer = CType(L.LocalEndpoint, IPEndPoint).Port
        L.Stop()
        Return Port
    End Function

    ''' <summary>
    ''' Needs the local MariaDB with database, user and password "billing" (README). The first
    ''' start asks for the database and the administrator on the console, creates the tables and
    ''' writes MikroBILL.xml pointed at the database; the next start reads it and listens on the
    ''' console port set there. The core is stopped and its config folder removed afterwards.
    ''' </summary>
    <Fact>
    Public Sub HeadlessCoreFirstStartWritesItsConfigAndTheNextStartListens()
        Dim Saved As String = PutConfigAside()
        Dim P As Process = Nothing
        Try
            Dim Conf As String = Path.Combine(ConfDir, "MikroBILL.xml")
            P = StartCoreProcess()
            ' Written as plain bytes, so no byte order mark comes before the first answer.
            Dim Answers() As Byte = Text.Encoding.ASCII.GetBytes("127.0.0.1" & vbLf & "3306" & vbLf & "billing" & vbLf & "billing" & vbLf & "billing" & vbLf & "Admin" & vbLf & "secret1" & vbLf)
            P.StandardInput.BaseStream.Write(Answers, 0, Answers.Length)
            P.StandardInput.Close()
            Assert.True(WaitFor(Function() MainSettingsOf(Conf).Length = Settings.MainSettingsNames.Length, 90), "MikroBILL.xml was not written: " & LastOutput())
            Dim Values() As String = MainSettingsOf(Conf)
            Assert.Equal({"127.0.0.1", "3306", "billing", "billing", "billing"}, Values.Take(5).ToArray)
            StopCoreProcess(P)
            P = Nothing

            Dim Port As Integer = FreePort()
            Values(Array.IndexOf(Settings.MainSettingsNames, "MikroREMOTE_Port")) = CStr(Port)
            ' The internet check asks this machine.
            Values(Array.IndexOf(Settings.MainSettingsNames, "PingCheckURL")) = "http://127.0.0.1/generate_204"
            Values(Array.IndexOf(Settings.MainSettingsNames, "PingCheckHost")) = "127.0.0.1"
            Values(Array.IndexOf(Settings.MainSettingsNames, "PingCheckIP")) = "127.0.0.1"
            Dim Doc As New XmlDocument
            Doc.Load(Conf)
            Doc.SelectSingleNode("/MikroBill_config/Program").Attributes("MainSettings").Value = Join(Values, "||")
            Doc.Save(Conf)

            P = StartCoreProcess()
            P.StandardInput.Close()
            Assert.True(WaitFor(Function()
                                    Using C As New TcpClient
                                        C.Connect(IPAddress.Loopback, Port)
                                        Return C.Connected
                                    End Using
                                End Function, 90), "the console port does not listen: " & LastOutput())
            Assert.False(P.HasExited)
        Finally
            StopCoreProcess(P)
            RestoreConfig(Saved)
        End Try
    End Sub

    ''' <summary>
    ''' The main settings written by SaveLoadCore3.GetParamXMLstring come back through
    ''' SaveLoadCore2.GetParamsFromXML: text, numbers, flags and dates, in the ru-RU culture of
    ''' the server too.
    ''' </summary>
    <Fact>
    Public Sub MainSettingsComeBackFromTheConfig()
        Dim OldParams As Settings = Core.MyParams
        Dim OldCulture = Thread.CurrentThread.CurrentCulture
        Try
            Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("ru-RU")
            If IsNothing(Core.SLC) Then Core.SLC = New SaveLoadCore
            If IsNothing(Core.SLC2) Then Core.SLC2 = New SaveLoadCore2
            If IsNothing(Core.SLC3) Then Core.SLC3 = New SaveLoadCore3
            Core.MyParams = New Settings
            Core.MyParams.CreateLists()
            Core.MyParams.SMSInformer = New Settings.SMSInformerInfo
            With Core.MyParams
                .MySQLSrv = "127.0.0.1"
                .MySQL_Port = 3306
                .MySQL_DB_Name = "billing"
                .MySQL_Login = "billing"
                .MySQL_Pass = "a b;c"
                .MikroREMOTE_Port = 7400
                .UseAgent = True
                .WriteLogs = True
                .GlobalVAT = 12.5F
                .LastFlowClean = New Date(2026, 3, 4, 5, 6, 7)
            End With
            Dim Doc As New XmlDocument
            Doc.LoadXml(Core.SLC3.GetParamXMLstring(True))

            Core.MyParams = New Settings
            Core.MyParams.CreateLists()
            Core.MyParams.SMSInformer = New Settings.SMSInformerInfo
            Core.SLC2.GetParamsFromXML(Doc, False, 999)

            With Core.MyParams
                Assert.Equal("127.0.0.1", .MySQLSrv)
                Assert.Equal({"127.0.0.1"}, .MySQLSrv_ConnectionArray.ToArray)
                Assert.Equal(3306, .MySQL_Port)
                Assert.Equal("billing", .MySQL_DB_Name)
                Assert.Equal("billing", .MySQL_Login)
                Assert.Equal("a b;c", .MySQL_Pass)
                Assert.Equal(7400, .MikroREMOTE_Port)
                Assert.True(.UseAgent)
                Assert.True(.WriteLogs)
                Assert.False(.UsePHPapi)
                Assert.Equal(12.5F, .GlobalVAT)
                Assert.Equal(New Date(2026, 3, 4, 5, 6, 7), .LastFlowClean)
            End With
        Finally
            Thread.CurrentThread.CurrentCulture = OldCulture
            Core.MyParams = OldParams
        End Try
    End Sub

    ''' <summary>
    ''' A configuration from before version 94 whose tariff has friendly access with no service linked (0): reading
    ''' it and the tariffs after it makes one friendly-access service, and links the tariff to it.
    ''' </summary>
    <Fact>
    Public Sub OldConfigsFriendlyAccessTariffGetsOneService()
        Core.CreateParams(False)
        If IsNothing(Core.SLC) Then Core.SLC = New SaveLoadCore
        If IsNothing(Core.SLC2) Then Core.SLC2 = New SaveLoadCore2
        Dim Doc As New XmlDocument
        For Each Name In {"Friends", "Home", "Office"}
            Doc.LoadXml("<TarifItem TarifName=""" & Name & """ TrafficCost=""0"" TrafficCostOut=""0"" General=""0"" MonthTrafLimits=""0"" DayTrafLimits=""0"" UseFriendlyAccess=""" & Int(Name = "Friends") & """ LinkedFriendlyAccess=""0"" />")
            Core.MyParams.Tarifs.Add(Core.SLC2.GetTarifFromXML(Doc.DocumentElement, False, 93))
        Next
        Dim Service = Core.MyParams.ClientServices.Single(Function(S) S.ServiceType = Settings.CustomServiceInfo.ServiceTypeInfo.FriendlyAccess)
        Assert.Equal(Service.GUID, Core.MyParams.Tarifs.Single(Function(T) T.UseFriendlyAccess).LinkedFriendlyAccess)
    End Sub

End Class
