Imports System.IO
Imports System.Windows.Forms
Imports Xunit
Imports ZentaLia
Imports ZentaLia.Tests.ConsoleWindows

''' <summary>
''' The blocked-sites register from the console's settings window (RegisterBadHosts): the register
''' taken from the operator's SOAP service (the stand-in stubs/OperatorRequest on 127.0.0.1) with
''' the operator's details and a signed request, and read into the server's address list and deny
''' rule "BadHosts".
''' </summary>
<Collection("Core state")>
Public Class ConsoleBadHostsTests
    Implements IDisposable

    Private ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "badhosts-u-" & Now.Ticks)
    Private ReadOnly PrevConfPath As String = Core.ConfPath
    Private ReadOnly PrevExePath As String = Core.ExecutablePath

    Public Sub New()
        Core.CreateParams(False)
        Core.SLC = New SaveLoadCore
        Core.BG_Worker = New BG_Class
        Directory.CreateDirectory(Path.Combine(Dir, "BadHosts", "Static"))
        Core.ConfPath = Dir
        Core.ExecutablePath = Dir & Path.DirectorySeparatorChar
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Core.ConfPath = PrevConfPath
        Core.ExecutablePath = PrevExePath
        Try : Directory.Delete(Dir, True) : Catch : End Try
    End Sub

    <Fact>
    Public Sub RegisterIsTakenFromTheOperatorAndReadIntoTheLists()
        ' The operator's request, signed beforehand (the Static folder takes the place of the
        ' signing with OpenSSL).
        File.WriteAllText(Path.Combine(Dir, "BadHosts", "Static", "request.xml"), "<request><inn>7701000000</inn></request>", Text.Encoding.GetEncoding(1251))
        File.WriteAllBytes(Path.Combine(Dir, "BadHosts", "Static", "request.xml.sign"), {48, 130, 1, 1})
        Dim Service As New OperatorRequestService
        Service.Entries.Add(New KeyValuePair(Of String, String)("casino.example", "192.0.2.10"))
        Service.Entries.Add(New KeyValuePair(Of String, String)("", "192.0.2.77"))
        Core.MyParams.BadHostsServiceURL = Service.Start(FreePort())
        Try
            Dim Said As String = Nothing
            OnWindowThread(Sub()
                               Dim F = SettingsWindow(MainWindow())
                               Dialog(Of RegisterBadHosts)(Sub() Press(F.Button20),
                                                           Sub(W)
                                                               W.ImportBadHostsRegistry.Checked = True
                                                               W.AutoBadHosts.Checked = True
                                                               W.BadHost_Operator.Text = "ООО Связь"
                                                               W.BadHost_INN.Text = "7701000000"
                                                               Said = MessageShown(Sub() W.Button3.PerformClick())
                                                               W.Button1.PerformClick()
                                                           End Sub)
                           End Sub)
            Assert.Equal("Strings(958)", Said)
            Assert.True(Core.MyParams.ImportBadHosts)
            Assert.Equal("ООО Связь", Core.MyParams.BadHost_Operator)

            ' The request goes out, the register comes back and is unpacked in the config folder.
            Dim Dump As String = Path.Combine(Dir, "BadHosts", "dump.xml")
            Assert.True(WaitFor(Function() File.Exists(Dump) And Not Core.NowReadNewBadHosts, 60), "no register came")
            Assert.Contains("<inn>7701000000</inn>", Assert.Single(Service.Requests))
            Assert.False(Core.MyParams.BadHostError)

            ' The background loop's next pass reads it into the lists.
            Core.BG_Worker.ReadBadHosts()
            Dim Lan As Settings.LanListInfo = Nothing
            Assert.True(WaitFor(Function()
                                    Dim i As Integer = FindIndexCore.FindLanIndex("BadHosts")
                                    If i > -1 Then Lan = Core.MyParams.LansList(i)
                                    Return Not IsNothing(Lan) AndAlso Not Core.NowBadHostReading AndAlso Lan.LanText.Length > 0
                                End Function, 30), "the register was not read")
            Assert.Equal({"192.0.2.10", "192.0.2.77", "casino.example"}, Lan.LanText.Split(ChrW(10)))
            Assert.True(FindIndexCore.FindDenyIndex("BadHosts") > -1)
        Finally
            Service.Stop()
        End Try
    End Sub

    Private Shared Function WaitFor(Done As Func(Of Boolean), Seconds As Integer) As Boolean
        Dim Deadline As Date = Now.AddSeconds(Seconds)
        Do Until Done()
            If Now > Deadline Then Return False
            Threading.Thread.Sleep(100)
        Loop
        Return True
    End Function

End Class
