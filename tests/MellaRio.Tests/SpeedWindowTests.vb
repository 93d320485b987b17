Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The speed graph (003's Speed, which the remote console builds) opened from the main window's
''' top strip for the selected clients, logged on to the server of MainWindowTests.
''' </summary>
Public Class SpeedWindowTests

    ''' <summary>
    ''' A row for each selected client in the colour of his live curve; the curve of Ivanov takes
    ''' the speed the server's state records carry (bytes/s, drawn divided by 1024).
    ''' </summary>
    <Fact>
    Public Sub SpeedGraphListsTheSelectedClientsAndDrawsTheirSpeedsFromTheServer()
        MainWindowTests.WithWindow(Sub(F)
                                       F.UsersList.SelectedIndices.Add(MainWindowTests.Row(F, "Petrov"))
                                       Global.Core.UsersArray.Single(Function(U) U.Autorize.Client = "Ivanov").Autorize.IP_MAC(0).CurRx = 3 * 1024 * 1024
                                       F.SpeedGraphTop.PerformButtonClick()
                                       Assert.True(MainLoginTests.WaitFor(Function() Application.OpenForms.OfType(Of MellaRio.ZentaLia.Speed).Any(Function(W) W.Visible), 20), "no speed window")
                                       Dim S = Application.OpenForms.OfType(Of MellaRio.ZentaLia.Speed).First
                                       S.Refresh()
                                       Dim CurveOf = Function(Name As String) S.zg_Rx.GraphPane.CurveList.Single(Function(C) MellaRio.Core.UsersArray(CInt(C.Tag)).Autorize.Client = Name)
                                       Dim Rows = Enumerable.Range(0, S.UsrList2.VirtualListSize).Select(Function(i) S.UsrList2.Items(i)).ToList
                                       Assert.Equal({"Ivanov", "Petrov"}, Rows.Select(Function(R) R.Text).OrderBy(Function(N) N).ToArray)
                                       For Each R In Rows
                                           Assert.Equal(CurveOf(R.Text).Color, R.ForeColor)
                                       Next
                                       Dim Ivanov = CurveOf("Ivanov")
                                       Assert.True(MainLoginTests.WaitFor(Function() Ivanov.Points.Count > 0 AndAlso Ivanov.Points(Ivanov.Points.Count - 1).Y = 3072, 20), "Ivanov's curve: " & If(Ivanov.Points.Count > 0, Ivanov.Points(Ivanov.Points.Count - 1).Y, -1))
                                   End Sub)
    End Sub

    ''' <summary>
    ''' The hour view: a day picked in the calendar keeps the hour chosen on the slider (14:00), and
    ''' the graph's title shows that hour of the picked day.
    ''' </summary>
    <Fact>
    Public Sub DayPickedInTheHourViewKeepsTheChosenHour()
        MainWindowTests.WithWindow(Sub(F)
                                       ActivitySmsTests.Databases()
                                       ActivitySmsTests.Exec("CREATE TABLE IF NOT EXISTS `trafstat` (`user_name` bigint(20) DEFAULT NULL, `in_traf` decimal(20,0) DEFAULT NULL, `out_traf` decimal(20,0) DEFAULT NULL, `traftime` timestamp NULL DEFAULT NULL) ENGINE=InnoDB")
                                       MellaRio.Core.MyParams.SaveSpeeds = True
                                       F.SpeedGraphTop.PerformButtonClick()
                                       Assert.True(MainLoginTests.WaitFor(Function() Application.OpenForms.OfType(Of MellaRio.ZentaLia.Speed).Any(Function(W) W.Visible), 20), "no speed window")
                                       Dim S = Application.OpenForms.OfType(Of MellaRio.ZentaLia.Speed).First
                                       S.Mhour.Checked = True
                                       S.Mzoom.Value = 14
                                       Dim Day As New Date(Today.Year, Today.Month, 5)
                                       Answer(Of MellaRio.ZentaLia.CelendarFRM)(Sub(C)
                                                                                     C.MonthCalendar1.SetDate(Day)
                                                                                     C.OKButton.PerformClick()
                                                                                 End Sub)
                                       S.ChoiseTime.PerformClick()
                                       Assert.Equal(14, S.Mzoom.Value)
                                       Assert.Contains(Day.AddHours(14).ToString, S.zg_Rx.GraphPane.Title.Text)
                                   End Sub)
    End Sub

    ''' <summary>
    ''' With the speeds not kept, the hour view falls back to the live view, whose redraw holds no
    ''' database connection open.
    ''' </summary>
    <Fact>
    Public Sub HourViewWithoutKeptSpeedsLeavesNoConnectionOpen()
        MainWindowTests.WithWindow(Sub(F)
                                       ActivitySmsTests.Databases()
                                       MellaRio.Core.MyParams.SaveSpeeds = False
                                       F.SpeedGraphTop.PerformButtonClick()
                                       Assert.True(MainLoginTests.WaitFor(Function() Application.OpenForms.OfType(Of MellaRio.ZentaLia.Speed).Any(Function(W) W.Visible), 20), "no speed window")
                                       Dim S = Application.OpenForms.OfType(Of MellaRio.ZentaLia.Speed).First
                                       Answer(Of Form)(Sub(M) M.Close(), "MessageBoxForm")
                                       S.Mhour.Checked = True
                                       Assert.True(S.Mnow.Checked)
                                       Assert.False(S.SQLobj.isConnected)
                                   End Sub)
    End Sub
End Class
