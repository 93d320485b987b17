Imports Xunit

''' <summary>
''' The state records 003's server sends a remote console (its full record leaves the last active
''' time out) read by the console's ProcessUsersStates into its client list.
''' </summary>
Public Class ClientStatesTests

    ''' <summary>
    ''' A client the server has online through his agent shows so in the console's list (the
    ''' agent's icon), and reading his record logs no conversion error.
    ''' </summary>
    <Fact>
    Public Sub ClientOnlineWithTheAgentShowsSoInTheList()
        MainWindowTests.WithWindow(Sub(F)
                                       MellaRio.Core.MyParams.WriteLogs = True
                                       MellaRio.Core.MyParams.LogStack.Clear()
                                       Dim Ivanov = Global.Core.UsersArray.Single(Function(U) U.Autorize.Client = "Ivanov")
                                       Ivanov.ActiveState.Connected = True
                                       Ivanov.ActiveState.ConnectedAgent = True
                                       Dim Row = MainWindowTests.Row(F, "Ivanov")
                                       Assert.True(MainLoginTests.WaitFor(Function() F.UsersList.Items(Row).ImageIndex = 3, 20), "the row's icon: " & F.UsersList.Items(Row).ImageIndex)
                                       Assert.DoesNotContain(MellaRio.Core.MyParams.LogStack, Function(L) L.Contains("Conversion from string"))
                                   End Sub)
    End Sub
End Class
