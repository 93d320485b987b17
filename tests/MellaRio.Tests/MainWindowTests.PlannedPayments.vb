Imports System.Windows.Forms
Imports Xunit
Imports MellaRio.ZentaLia

Partial Public Class MainWindowTests

    ''' <summary>
    ''' The main window's planned payments window over the selected client (Ivanov) and closed:
    ''' its changes reach the server's client.
    ''' </summary>
    Private Shared Sub InPlannedPayments(F As MellaRio.MainForm, Work As Action(Of ScheduledPaying))
        F.PlanedPayments.PerformClick()
        Assert.True(MainLoginTests.WaitFor(Function() Application.OpenForms.OfType(Of ScheduledPaying).Any(Function(W) W.Visible), 20), "no planned payments window")
        Dim Plan = Application.OpenForms.OfType(Of ScheduledPaying).Last(Function(W) W.Visible)
        Work(Plan)
        Plan.Close()
    End Sub

    ''' <summary>
    ''' Scheduled payments from the main window: one added for the selected client (a day picked
    ''' in the calendar at 09:00, sum 40), its sum changed, then removed, each time in the planned
    ''' payments window, and each change held by the server's client once the window closes.
    ''' </summary>
    <Fact>
    Public Sub PlannedPaymentsOfTheSelectedClientReachTheServer()
        WithWindow(Sub(F)
                       Dim Own = Function() OnServer("Ivanov").Billing.ScheduledPaying.Where(Function(P) P.Comment = "deposit").ToArray
                       Dim Row = Function(Plan As ScheduledPaying) Enumerable.Range(0, Plan.PaysList.VirtualListSize).Single(Function(i) Plan.PaysList.Items(i).SubItems(3).Text = "deposit")
                       InPlannedPayments(F, Sub(Plan)
                                                Answer(Of CelendarFRM)(Sub(C)
                                                                           Dim A = Application.OpenForms.OfType(Of AddScheduledPay).Last
                                                                           C.MonthCalendar1.SetDate(Today.AddDays(10))
                                                                           C.HH.Text = "09"
                                                                           C.MM.Text = "00"
                                                                           C.OKButton.PerformClick()
                                                                           A.BeginInvoke(Sub()
                                                                                             A.Summ.Text = "40"
                                                                                             A.Comment.Text = "deposit"
                                                                                             A.OKButton.PerformClick()
                                                                                         End Sub)
                                                                       End Sub)
                                                Plan.ToolStripButton1.PerformClick()
                                            End Sub)
                       Assert.True(MainLoginTests.WaitFor(Function() Own().Length = 1, 20), "the payment did not reach the server")
                       Assert.Equal(40.0F, Own()(0).PaySize)
                       Assert.Equal(Today.AddDays(10).AddHours(9), Own()(0).PayDate)

                       InPlannedPayments(F, Sub(Plan)
                                                Plan.PaysList.SelectedIndices.Add(Row(Plan))
                                                Answer(Of AddScheduledPay)(Sub(A)
                                                                               A.Summ.Text = "55"
                                                                               A.OKButton.PerformClick()
                                                                           End Sub)
                                                Plan.ToolStripButton2.PerformClick()
                                            End Sub)
                       Assert.True(MainLoginTests.WaitFor(Function() Own()(0).PaySize = 55, 20), "the server's sum: " & Own()(0).PaySize)

                       InPlannedPayments(F, Sub(Plan)
                                                Plan.PaysList.SelectedIndices.Add(Row(Plan))
                                                Answer(Of Form)(Sub(W) W.DialogResult = DialogResult.OK, "MessageBoxForm")
                                                Plan.ToolStripButton3.PerformClick()
                                            End Sub)
                       Assert.True(MainLoginTests.WaitFor(Function() Own().Length = 0, 20), "the payment stays on the server")
                   End Sub)
    End Sub
End Class
