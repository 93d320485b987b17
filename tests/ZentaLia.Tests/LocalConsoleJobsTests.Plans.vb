Imports System.Drawing
Imports System.Windows.Forms
Imports Xunit
Imports ZentaLia

Partial Public Class LocalConsoleJobsTests

    ''' <summary>
    ''' Turbo, promised payment and periodic service (the lists window's services tab, its add
    ''' button): on each type's page every field lies inside the window, inside its panel above its
    ''' script box, and the panel above Cancel and OK; the values typed there make the plan or the
    ''' service.
    ''' </summary>
    <Fact>
    Public Sub PlansAndAPaidServiceAreMadeWithEveryFieldShown()
        WithMainWindow(
            Sub(F)
                F.EckeubToolStripMenuItem.PerformClick()
                Dim Lists = Opened(Of GRPForm)()
                For Each Kind In {0, 1, 3}
                    Answer(Of AddTurboOrCredit)(
                        Sub(A)
                            A.TypeText.SelectedIndex = Kind
                            If Kind = 3 Then A.PayAfterDay.SelectedIndex = 1 : A.DayOrMonth2.SelectedIndex = 0
                            Dim Typed = {({A.TurboLen, A.TurboCost, A.TurboProz, A.TurboPause, A.TurboProzTx}, A.UseScript4, {"120", "15", "200", "5", "150"}),
                                         ({A.DelayedFeeCost, A.DelayedFeeLen, A.FastReturn_NoFee_Size, A.CashFromDaysMin, A.DelayedFeeAddMoney, A.DelayedFeeAddDays}, A.UseScript3, {"10", "5", "2", "100", "300", "3"}),
                                         Nothing,
                                         ({A.StartCost, A.PaySize, A.ServiceFeeDate, A.FeeAfterNpays, A.PaysLimit, A.ChangeServiceTerms, A.Comment2}, A.UseScript, {"50", "30", "16", "0", "0", "0", "Antenna"})}(Kind)
                            Dim InForm = Function(C As Control) A.RectangleToClient(C.Parent.RectangleToScreen(C.Bounds))
                            Dim Panel As Control = {A.TurboPanel, A.DelayedPayPanel, Nothing, A.ServicePanel}(Kind)
                            For i = 0 To Typed.Item1.Length - 1
                                Dim Box = InForm(Typed.Item1(i))
                                Assert.True(A.ClientRectangle.Contains(Box) And InForm(Panel).Contains(Box) And Box.Bottom <= InForm(Typed.Item2).Top, Typed.Item1(i).Name & " " & Box.ToString & " outside " & InForm(Panel).ToString)
                                Typed.Item1(i).Text = Typed.Item3(i)
                            Next
                            Assert.True(InForm(Panel).Bottom <= InForm(A.OKButton).Top And A.ClientRectangle.Contains(InForm(A.OKButton)) And Not InForm(Panel).IntersectsWith(InForm(A.NameText)), "the panel covers OK or the name")
                            A.NameText.Text = "Plan" & Kind
                            A.OKButton.PerformClick()
                        End Sub)
                    Lists.ToolStripButton20.PerformClick()
                Next
            End Sub)
        Dim T = Core.MyParams.Turbos.Single(Function(X) X.Name = "Plan0")
        Assert.Equal({120.0F, 15.0F, 200.0F, 150.0F}, {T.TurboLen, T.TurboCost, T.TurboProzRx, T.TurboProzTx})
        Dim D = Core.MyParams.DelayedPays.Single(Function(X) X.Name = "Plan1")
        Assert.Equal({300.0F, 5.0F, 10.0F}, {D.DelayedFeeAddMoney, D.DelayedFeeLen, D.DelayedFeeCost})
        Dim S = Core.MyParams.ClientServices.Single(Function(X) X.Name = "Plan3")
        Assert.Equal({50.0F, 30.0F, 16.0F}, {S.StartCost, S.PaySize, CSng(S.ServiceFeeDate)})
        Assert.False(S.PayAfterDay)
    End Sub

    ''' <summary>
    ''' A periodic service enabled for client1 as the client menu's services list enables it: its
    ''' fee is planned a month on.
    ''' </summary>
    <Fact>
    Public Sub APeriodicServiceEnabledForAClientHasItsFeePlanned()
        AddClients()
        Dim U As User = Core.UsersArray(0)
        Dim S As New Settings.CustomServiceInfo("Antenna", 30, False, 0, 0, True, 50, False, 0, "", "", False, False, 0, 0, New List(Of Long), False)
        Core.MyParams.ClientServices.Add(S)
        Core.ProcessServiceEnable(S.GUID, U, 1)
        Dim Fee = U.Billing.ScheduledPaying.Single(Function(P) P.DstGUID = S.GUID)
        Assert.Equal(-30.0F, Fee.PaySize)
        Assert.Equal(Today.AddMonths(1), Fee.PayDate.Date)
    End Sub

    ''' <summary>
    ''' A periodic service made with the window's defaults (its name, start fee and fee typed, the
    ''' rest as the window gives it) is made.
    ''' </summary>
    <Fact>
    Public Sub PeriodicServiceIsMadeWithTheWindowsDefaults()
        WithMainWindow(
            Sub(F)
                F.EckeubToolStripMenuItem.PerformClick()
                Dim Lists = Opened(Of GRPForm)()
                Answer(Of Form)(Sub(M) M.Close(), "MessageBoxForm")
                Answer(Of AddTurboOrCredit)(
                    Sub(A)
                        A.TypeText.SelectedIndex = 3
                        A.NameText.Text = "ServiceIP"
                        A.StartCost.Text = "50"
                        A.PaySize.Text = "30"
                        A.OKButton.PerformClick()
                    End Sub)
                Lists.ToolStripButton20.PerformClick()
            End Sub)
        Dim S = Core.MyParams.ClientServices.Single(Function(X) X.Name = "ServiceIP")
        Assert.Equal({50.0F, 30.0F, 0.0F}, {S.StartCost, S.PaySize, CSng(S.FeeAfterNpays)})
    End Sub

End Class
