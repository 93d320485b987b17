Imports System.Windows.Forms
Imports Xunit
Imports ZentaLia

Partial Public Class LocalConsoleJobsTests

    ''' <summary>
    ''' Masters: the masters' window of the tickets window of the main window; two masters
    ''' added, the second with a client account kept for him; the first one's phone changed, a name
    ''' another master has shown bad and not taken; the second removed with his client.
    ''' </summary>
    <Fact>
    Public Sub MastersAreAddedEditedAndRemovedFromTheTicketsWindow()
        WithMainWindow(
            Sub(F)
                F.TicketsMenu.PerformClick()
                Dim Tickets = Opened(Of UsrMessages)()
                Dim Done As Boolean = False
                Answer(Of Masters)(Sub(M)
                                       For Each Name In {"Ivanov", "Petrov"}
                                           Answer(Of AddMaster)(Sub(A)
                                                                    A.FIO.Text = Name
                                                                    A.Tel.Text = "+7999000000" & Name.Length
                                                                    A.CreateLinkedUser.Checked = Name = "Petrov"
                                                                    A.OKButton.PerformClick()
                                                                End Sub)
                                           M.ToolStripButton4.PerformClick()
                                       Next
                                       Assert.Equal({"Ivanov", "Petrov"}, Core.MyParams.TicketsMasters.Select(Function(X) X.FIO).ToArray)
                                       Assert.Equal(2, M.MastersList.VirtualListSize)
                                       Dim Linked = FindIndexCore.FindClientLinkedToMasterGUID(Core.MyParams.TicketsMasters(1).GUID)
                                       Assert.Contains(Linked, Core.UsersArray)
                                       Assert.EndsWith("Petrov", Linked.Autorize.Client)

                                       Dim Row = Function(Name As String) Enumerable.Range(0, 2).Single(Function(i) M.MastersList.Items(i).Text = Name)
                                       M.MastersList.SelectedIndices.Add(Row("Ivanov"))
                                       Dim Taken As Drawing.Color
                                       Answer(Of AddMaster)(Sub(A)
                                                                A.FIO.Text = "Petrov"
                                                                Taken = A.FIO.ForeColor
                                                                A.FIO.Text = "Ivanov"
                                                                A.Tel.Text = "+79991112233"
                                                                A.OKButton.PerformClick()
                                                            End Sub)
                                       M.ToolStripMenuItem11.PerformClick()
                                       Assert.Equal(Core.Bad_Data_Color, Taken)
                                       Assert.Equal("+79991112233", Core.MyParams.TicketsMasters(0).Tel)

                                       M.MastersList.SelectedIndices.Clear()
                                       M.MastersList.SelectedIndices.Add(Row("Petrov"))
                                       ConfirmMessage()
                                       M.ToolStripMenuItem10.PerformClick()
                                       Assert.Equal({"Ivanov"}, Core.MyParams.TicketsMasters.Select(Function(X) X.FIO).ToArray)
                                       Assert.DoesNotContain(Linked, Core.UsersArray)
                                       Done = True
                                       M.Button1.PerformClick()
                                   End Sub)
                Tickets.MastersBTN.PerformClick()
                Assert.True(Done)
            End Sub)
    End Sub

End Class
