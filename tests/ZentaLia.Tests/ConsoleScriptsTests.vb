Imports System.Windows.Forms
Imports Xunit
Imports ZentaLia
Imports ZentaLia.Tests.ConsoleWindows

''' <summary>
''' Scripts and triggers from the console's lists window (main window → scripts): a script written
''' and run in the script window and given a schedule, which the scripts monitor then runs; a
''' trigger made in the triggers window, which its event starts.
''' </summary>
<Collection("Core state")>
Public Class ConsoleScriptsTests

    Public Sub New()
        Core.CreateParams(False)
        Core.SLC = New SaveLoadCore
    End Sub

    Private Shared Sub Mouse(Target As Object, Handler As String, X As Integer, Buttons As MouseButtons)
        Target.GetType.GetMethod(Handler, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Target, {Target, New MouseEventArgs(Buttons, 1, X, 5, 0)})
    End Sub

    ''' <summary>
    ''' The script runs in its window without error, gets the current day and hour marked in its
    ''' schedule with a 1-minute period, and is saved; the monitor's pass runs it once and not
    ''' again within the period.
    ''' </summary>
    <Fact>
    Public Sub ScriptWrittenRunAndScheduled()
        ' The hours and days marked in the schedule: those of now and of the monitor's passes below.
        Dim At As Date = Now
        Dim Hours = {At.Hour, At.AddMinutes(3).Hour}.Distinct.ToList
        Dim Days = {At.Day, At.AddMinutes(3).Day}.Distinct.ToList
        OnWindowThread(Sub()
                           Dim G = ListsWindow(MainWindow())
                           Assert.True(Dialog(Of AddScript)(Sub() G.ToolStripButton17.PerformClick(),
                                                            Sub(W)
                                                                ' A script without a name is not saved: the window says so and stays.
                                                                Assert.Equal("Strings(264)", MessageShown(Sub() W.Button3.PerformClick()))
                                                                Assert.True(W.Visible)
                                                                W.NameText.Text = "nightly"
                                                                W.ScriptText.Text = "VAR n = 2" & vbLf & "n = n * 21"
                                                                W.RunScript.PerformClick()
                                                                Assert.True(PumpUntil(Function() W.RunScript.Enabled), "the script did not end")
                                                                ' The mark of a run without errors.
                                                                Assert.True(W.UsrLbl.Visible, "the script ended with an error")
                                                                Assert.True(Dialog(Of ScriptSheduler)(Sub() W.ShedulerScripter.PerformClick(),
                                                                                                      Sub(S)
                                                                                                          S.OnOff.Checked = True
                                                                                                          S.IntervalText.Text = "1"
                                                                                                          For Each H In Hours
                                                                                                              Mouse(S, "TimeGrid_MouseDown", H * 24 + 5, MouseButtons.Left)
                                                                                                              Mouse(S, "TimeGrid_MouseMove", 0, MouseButtons.None)
                                                                                                          Next
                                                                                                          For Each D In Days
                                                                                                              Mouse(S, "TimeGrid2_MouseDown", (D - 1) * 24 + 5, MouseButtons.Left)
                                                                                                              Mouse(S, "TimeGrid2_MouseMove", 0, MouseButtons.None)
                                                                                                          Next
                                                                                                          S.Button1.PerformClick()
                                                                                                      End Sub))
                                                                W.Button3.PerformClick()
                                                            End Sub))
                           Assert.True(1 = G.ScriptsList.VirtualListSize, "the script is not listed")
                       End Sub)
        Dim SI = Assert.Single(Core.MyParams.ScriptsList)
        Assert.Equal("nightly", SI.Name)
        Assert.True(SI.Sheduler.Enabled)
        Assert.Equal(1, SI.Sheduler.Period)
        Assert.Equal(Hours, Enumerable.Range(0, 24).Where(Function(H) SI.Sheduler.Hours(H)).ToList)
        Assert.Equal(Days, Enumerable.Range(1, 31).Where(Function(D) SI.Sheduler.Days(D - 1)).ToList)

        ' Listed, the script counts as run now: the monitor runs it once its period has passed.
        Dim Listed As Date = SI.LastRun
        Core.Script_BG.ProcessScripts(Listed.AddSeconds(30))
        Assert.Equal(0L, SI.RunsCount)
        Core.Script_BG.ProcessScripts(Listed.AddSeconds(90))
        Assert.Equal(1L, SI.RunsCount)
        Assert.Equal(Listed.AddSeconds(90), SI.LastRun)
        Core.Script_BG.ProcessScripts(Listed.AddSeconds(120))
        Assert.Equal(1L, SI.RunsCount)
    End Sub

    ''' <summary>
    ''' A stored script's schedule, an hour clicked in its grid, OK refused for the empty period
    ''' and then cancelled: the script's hours stay as they were.
    ''' </summary>
    <Fact>
    Public Sub CancelledScheduleLeavesTheScriptsHours()
        Core.MyParams.ScriptsList.Add(New ScriptInfo("hourly", "VAR h = 1", 60, Date.MinValue, 0, False, 7524000002, New Boolean(30) {}, New Boolean(23) {}))
        OnWindowThread(Sub()
                           Dim G = ListsWindow(MainWindow())
                           FormEventsTests.Activate(G)
                           G.ScriptsList.SelectedIndices.Add(0)
                           Assert.True(Dialog(Of AddScript)(Sub() G.ToolStripMenuItem14.PerformClick(),
                                                            Sub(W)
                                                                Assert.True(Dialog(Of ScriptSheduler)(Sub() W.ShedulerScripter.PerformClick(),
                                                                                                      Sub(S)
                                                                                                          Mouse(S, "TimeGrid_MouseDown", 5 * 24 + 5, MouseButtons.Left)
                                                                                                          S.IntervalText.Text = ""
                                                                                                          Assert.Equal("Strings(491)", MessageShown(Sub() S.Button1.PerformClick()))
                                                                                                          S.Button2.PerformClick()
                                                                                                      End Sub))
                                                                W.CButton.PerformClick()
                                                            End Sub))
                       End Sub)
        Assert.False(Core.MyParams.ScriptsList.Single.Sheduler.Hours(5))
    End Sub

    ''' <summary>
    ''' A trigger on a tariff's edit, made in the triggers window with a script; the tariff's edit
    ''' queues the script and the monitor runs it.
    ''' </summary>
    <Fact>
    Public Sub TriggerMadeInItsWindowStartsItsScriptOnTheEvent()
        Dim SI As New ScriptInfo("on tariff", "VAR t = 1", 1, Date.MinValue, 0, False, 7524000001, New Boolean(30) {}, New Boolean(23) {})
        Core.MyParams.ScriptsList.Add(SI)
        OnWindowThread(Sub()
                           Dim G = ListsWindow(MainWindow())
                           Assert.True(Dialog(Of TriggersFRM)(Sub() G.ToolStripButton30.PerformClick(),
                                                              Sub(W)
                                                                  Assert.True(Dialog(Of AddTrigger)(Sub() W.ToolStripButton1.PerformClick(),
                                                                                                    Sub(A)
                                                                                                        A.NameText.Text = "tariff changed"
                                                                                                        A.TypeText.SelectedIndex = 12
                                                                                                        A.TriggerEnabled.Checked = True
                                                                                                        A.UseScript.Checked = True
                                                                                                        A.ScriptsList.SelectedIndex = 0
                                                                                                        Press(A.OKButton)
                                                                                                    End Sub))
                                                                  Assert.True(1 = W.TriggersList.VirtualListSize, "the trigger is not listed")
                                                                  W.OKButton.PerformClick()
                                                              End Sub))
                       End Sub)
        Dim T = Assert.Single(Core.MyParams.Triggers)
        Assert.Equal(Core.TriggerTypeInfo.TariffEdited, CType(T.TriggerType, Core.TriggerTypeInfo))
        Assert.Equal(SI.GUID, T.ScriptGUID)

        Core.Trigger_TariffEdited(New Settings.TarifInfo)
        Assert.Single(Core.MyParams.ScriptsStack)
        Core.Script_BG.ProcessScripts(Now)
        Assert.Empty(Core.MyParams.ScriptsStack)
        Assert.Equal(1L, SI.RunsCount)
    End Sub

End Class
