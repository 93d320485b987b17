Imports System.Windows.Forms
Imports Xunit
Imports ZentaLia

Partial Public Class LocalConsoleJobsTests

    ''' <summary>
    ''' Answers the add window of the planned payments window: the calendar it opens first takes
    ''' the day (at 09:00), then the window takes the date text (when given), the sum, the comment
    ''' and the period (0 once, 1 daily, 2 monthly) and is confirmed.
    ''' </summary>
    Private Shared Sub AnswerNewPay(Day As Date, Sum As String, Comment As String, Period As Integer, Optional DateText As String = Nothing)
        Answer(Of CelendarFRM)(Sub(C)
                                   Dim A As AddScheduledPay = Application.OpenForms.OfType(Of AddScheduledPay).Last
                                   C.MonthCalendar1.SetDate(Day)
                                   C.HH.Text = "09"
                                   C.MM.Text = "00"
                                   C.OKButton.PerformClick()
                                   A.BeginInvoke(Sub()
                                                     If Not IsNothing(DateText) Then A.Data1.Text = DateText
                                                     A.Summ.Text = Sum
                                                     A.Comment.Text = Comment
                                                     A.RadioButton1.Checked = Period = 0
                                                     A.RadioButton2.Checked = Period = 1
                                                     A.RadioButton3.Checked = Period = 2
                                                     A.OKButton.PerformClick()
                                                 End Sub)
                               End Sub)
    End Sub

    ''' <summary>
    ''' Scheduled payments: the planned payments window of the main window for client1 chosen
    ''' in the list; two payments added in its add window (a day picked in the calendar, a sum, a
    ''' comment; a date typed wrong is refused once); the second one's sum and period changed;
    ''' the first, due yesterday, carried out by the fee monitor's pass (the client's balance and
    ''' a moneys row); the second removed.
    ''' </summary>
    <Fact>
    Public Sub ScheduledPaymentsAreAddedEditedCarriedOutAndRemoved()
        Sql("DELETE FROM `moneys`")
        AddClients()
        Dim U As User = Core.UsersArray(0)
        U.Billing.Money = 100
        ' The client's own payments, beside the tariff's fees the server plans for it.
        Dim Own = Function() U.Billing.ScheduledPaying.Where(Function(P) Not P.IsSystemPayment).ToArray
        Dim Fees As Integer = U.Billing.ScheduledPaying.Count
        WithMainWindow(
            Sub(F)
                F.ProcessColumns()
                F.FillUsersList()
                F.UsersList.SelectedIndices.Add(Enumerable.Range(0, 2).Single(Function(i) F.UsersList.Items(i).Text = "client1"))
                F.PlanedPayments.PerformClick()
                Dim Plan = Opened(Of ScheduledPaying)()

                Dim Refused = ConfirmMessage()
                AnswerNewPay(Today.AddDays(-1), "40", "deposit", 0, "31.02.2026")
                Plan.ToolStripButton1.PerformClick()
                Assert.Single(Refused)
                Assert.Empty(Own())
                AnswerNewPay(Today.AddDays(-1), "40", "deposit", 0)
                Plan.ToolStripButton1.PerformClick()
                AnswerNewPay(Today.AddDays(10), "25", "bonus", 2)
                Plan.ToolStripButton1.PerformClick()
                Assert.Equal({"deposit", "bonus"}, Own().Select(Function(P) P.Comment).ToArray)
                Assert.Equal(Today.AddDays(-1).AddHours(9), Own()(0).PayDate)
                Assert.Equal(40.0F, Own()(0).PaySize)
                Assert.Equal(User.BillingInfo.ScheduledPayingPeriod.Monthly, Own()(1).PeriodType)
                Assert.Equal(Fees + 2, Plan.PaysList.VirtualListSize)

                Dim Row = Function(Comment As String) Enumerable.Range(0, Plan.PaysList.VirtualListSize).Single(Function(i) Plan.PaysList.Items(i).SubItems(3).Text = Comment)
                Plan.PaysList.SelectedIndices.Add(Row("bonus"))
                Answer(Of AddScheduledPay)(Sub(A)
                                               A.Summ.Text = "30"
                                               A.RadioButton2.Checked = True
                                               A.OKButton.PerformClick()
                                           End Sub)
                Plan.ToolStripButton2.PerformClick()
                Dim Bonus = Own()(1)
                Assert.Equal(30.0F, Bonus.PaySize)
                Assert.Equal(User.BillingInfo.ScheduledPayingPeriod.Dayly, Bonus.PeriodType)
                Assert.Equal(Today.AddDays(10).AddHours(9), Bonus.PayDate)

                ' The server's fee monitor carries out what is due, and its moneys row reaches the
                ' database through the SQL queue.
                Core.BG_Fee.ProcessFee()
                Assert.Equal(140.0F, U.Billing.Money)
                Assert.Equal({Bonus}, Own())
                Dim Db As New SQL("", , , , True, , , , True, , 0)
                Core.BG_SQL_Worker.Action2(Db)
                Db.ConnectionClose()
                Assert.Equal({"40.00|deposit|140.00"}, Column("SELECT CONCAT(`cash`,'|',`value1`,'|',`actball`) FROM `moneys` WHERE `actionid`=25 AND `user_name`=" & U.Autorize.ShortGUID))

                FormEventsTests.Activate(Plan)
                Plan.PaysList.SelectedIndices.Clear()
                Plan.PaysList.SelectedIndices.Add(Row("bonus"))
                ConfirmMessage()
                Plan.ToolStripButton3.PerformClick()
                Assert.Empty(Own())
                Assert.Equal(Fees, Plan.PaysList.VirtualListSize)
            End Sub)
    End Sub

End Class
