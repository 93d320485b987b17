Imports System.Windows.Forms
Imports Xunit
Imports ZentaLia

Partial Public Class LocalConsoleJobsTests

    ''' <summary>
    ''' Personal fee and credit: for client1 chosen in the list, the main window's personal fee
    ''' and personal credit items open the personal value window; an amount of 3 as the fee and 20
    ''' as the credit reach the server's client, which then owes 3 a day instead of the tariff's
    ''' 10 (the fee monitor's pass) and may go down to the credit of 20.
    ''' </summary>
    <Fact>
    Public Sub PersonalFeeAndCreditAreSetFromTheMainWindowAndTaken()
        AddClients()
        Dim U As User = Core.UsersArray(0)
        U.Billing.Money = 100
        WithMainWindow(
            Sub(F)
                F.ProcessColumns()
                F.FillUsersList()
                F.UsersList.SelectedIndices.Add(Enumerable.Range(0, 2).Single(Function(i) F.UsersList.Items(i).Text = "client1"))
                For Each Item In {F.PersonalPaymentMenu, F.PersonalCreditMenu}
                    Dim Value As String = If(Item Is F.PersonalPaymentMenu, "3", "20")
                    Answer(Of PersonalFeeAndCredit)(Sub(P)
                                                        P.Absolute.Checked = True
                                                        P.ValueSize.Text = Value
                                                        P.Button1.PerformClick()
                                                    End Sub)
                    Item.PerformClick()
                Next
                Assert.True(MyConfigTests.PumpUntil(Function() U.Billing.PersonalFeeAlgoritm = User.BillingInfo.PersonalFeeOrCreditAlgoritmType.Absolute And
                                                               U.Billing.PersonalCreditAlgoritm = User.BillingInfo.PersonalFeeOrCreditAlgoritmType.Absolute))
            End Sub)
        Assert.Equal(3.0F, U.Billing.PersonalFee)
        Assert.Equal(20.0F, U.Billing.MyCredit)
        Assert.False(U.Billing.PersonalFeePlaneDisable)

        Core.SetLastFeeDate(U, Today.AddDays(-1), False, Core.InitiatorType.NoLog, 0, True, Nothing)
        Core.BG_Fee.ProcessFee()
        Assert.Equal(97.0F, U.Billing.Money)
    End Sub

End Class
