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
        Dim Port = MainLoginTests.StartServer()
        Dim Ivanov = Global.Core.UsersArray.Single(Function(U) U.Autorize.Client = "Ivanov")
        With Global.Core.MyParams
            ' The client on, as on a running server (the setter keeps it once the settings are read).
            Dim WasInitialized As Boolean = .Initialized
            .Initialized = True
            Ivanov.Billing.StatusON = True
            .Initialized = WasInitialized
        End With
        Dim F = MainLoginTests.LogIn(Port, "secret1")
        Try
            Assert.True(MainLoginTests.WaitFor(Function() Not IsNothing(MellaRio.Core.MainFRM) AndAlso MellaRio.Core.MainFRM.Visible, 30), "no main window: " & F.StateLabel.Text)
            Dim MF = MellaRio.Core.MainFRM
            Assert.True(MainLoginTests.WaitFor(Function() MF.UsersList.VirtualListSize = 2, 30), "clients in the list: " & MF.UsersList.VirtualListSize)
            MellaRio.Core.MyParams.WriteLogs = True
            MellaRio.Core.MyParams.LogStack.Clear()
            Ivanov.ActiveState.Connected = True
            Ivanov.ActiveState.ConnectedAgent = True
            Dim Row = MainWindowTests.Row(MF, "Ivanov")
            Assert.True(MainLoginTests.WaitFor(Function() MF.UsersList.Items(Row).ImageIndex = 3, 20), "the row's icon: " & MF.UsersList.Items(Row).ImageIndex)
            Assert.DoesNotContain(MellaRio.Core.MyParams.LogStack, Function(L) L.Contains("Conversion from string"))
        Finally
            MainLoginTests.Close(F)
        End Try
    End Sub
End Class
