Imports System.Windows.Forms
Imports Xunit
Imports ZentaLia
Imports ZentaLia.Tests.ConsoleWindows24

''' <summary>
''' The subscribers' agent from the console: its options and its look (address, pictures) from
''' the settings window.
''' </summary>
<Collection("Core state")>
Public Class ConsoleAgentsRTests

    Public Sub New()
        Core.CreateParams(False)
        Core.SLC = New SaveLoadCore
    End Sub

    ''' <summary>
    ''' The agent's options, then its server address: OK of the look window writes the branded agent
    ''' (web/MikroAgent.exe beside the program, with the address in its trailer).
    ''' </summary>
    <Fact>
    Public Sub AgentOptionsAndAddressGoBackThroughOK()
        Dim Dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "agent-r-" & Now.Ticks) & IO.Path.DirectorySeparatorChar
        IO.Directory.CreateDirectory(Dir)
        IO.File.WriteAllText(Dir & "MikroAgent.exe", "MZ agent")
        Dim PrevPath As String = Core.ExecutablePath
        Core.ExecutablePath = Dir
        Try
            OnWindowThread(Sub()
                           Core.MyParams.UseAgent = False
                           Core.MyParams.AgentResources = New String() {"", "", "", "", "", "", ""}
                           Dim F = SettingsWindow(MainWindow())
                           Assert.True(Dialog(Of MikroBILL_AgentParams)(Sub() Press(F.AgentParams),
                                                                       Sub(W)
                                                                           Assert.False(W.AgentCheck.Checked)
                                                                           W.AgentCheck.Checked = True
                                                                           W.ShowBallanceDays.Checked = True
                                                                           Assert.True(Dialog(Of AgentConfig)(Sub() W.Button3.PerformClick(),
                                                                                                              Sub(A)
                                                                                                                  A.IpText.Text = "127.0.0.1"
                                                                                                                  A.Button4.PerformClick()
                                                                                                              End Sub))
                                                                           W.Button1.PerformClick()
                                                                       End Sub))
                           Assert.True(Core.MyParams.UseAgent)
                           Assert.True(Core.MyParams.AgentDateBallance)
                           Assert.Equal("127.0.0.1", Core.MyParams.AgentGoodIP)
                       End Sub)
            Dim Branded As String = IO.File.ReadAllText(Dir & "web" & IO.Path.DirectorySeparatorChar & "MikroAgent.exe", Text.Encoding.GetEncoding(28591))
            Assert.StartsWith("MZ agent[ImgRegion]", Branded)
            Assert.EndsWith("[NextIMGRegion]127.0.0.1[NextIMGRegion]False", Branded)
        Finally
            Core.ExecutablePath = PrevPath
            IO.Directory.Delete(Dir, True)
        End Try
    End Sub

End Class
