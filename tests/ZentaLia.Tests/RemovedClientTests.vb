Imports Xunit
Imports ZentaLia

''' <summary>
''' A client removed and restored (User.BillingInfo.RemovedDate): the tariff's and the group's
''' lists of clients follow it.
''' </summary>
<Collection("Core state")>
Public Class RemovedClientTests

    Public Sub New()
        Core.CreateParams(False)
    End Sub

    ''' <summary>
    ''' Removing a client takes it off its tariff's and group's lists; restoring it (RemovedDate
    ''' back to Date.MaxValue, as the console's restore does) puts it back, once.
    ''' </summary>
    <Fact>
    Public Sub ARestoredClientIsBackInItsTariffAndGroup()
        Dim T As New Settings.TarifInfo With {.Name = "home", .GUID = 7524100031}
        Dim G As New Settings.GroupInfo("North", 7524100032, "", 0, 0)
        Core.MyParams.Tarifs.Add(T)
        Core.MyParams.Groups.Add(G)
        Dim U As New User(False)
        U.Billing.Tarif = T
        U.Billing.Group = G
        Assert.Same(U, Assert.Single(T.UsersFromTarif))
        Assert.Same(U, Assert.Single(G.UsersFromGroup))

        U.Billing.RemovedDate = Now
        Assert.Empty(T.UsersFromTarif)
        Assert.Empty(G.UsersFromGroup)

        U.Billing.RemovedDate = Date.MaxValue
        U.Billing.RemovedDate = Date.MaxValue
        Assert.Same(U, Assert.Single(T.UsersFromTarif))
        Assert.Same(U, Assert.Single(G.UsersFromGroup))
    End Sub

    ''' <summary>
    ''' A removed client restored through the API while an active client has his name (with another
    ''' login) is refused and stays removed.
    ''' </summary>
    <Fact>
    Public Sub RestoreOfAClientWhoseNameIsTakenIsRefused()
        Dim Active As New User(False)
        Active.Autorize.Client = "Petrov"
        Active.Autorize.Login = "petrov1"
        Core.UsersArray.Add(Active)
        Dim Removed As New User(False)
        Removed.Autorize.Client = "Petrov"
        Removed.Autorize.Login = "petrov2"
        Core.RemovedUsers.Add(Removed)
        Dim Cashier As New Settings.CashierInfo("cashier75241", "pass", String.Join("||", Enumerable.Repeat("True", 120)), New List(Of String), "", 75241, "", "", New List(Of ULong), New List(Of ULong), 0, 0, Nothing)
        Core.MyParams.CashiersList.Add(Cashier)
        Dim T = RestartTests.ApiTerminal(Cashier)

        Dim SBG As New ServiceBG
        SBG.ProcessCommand2({"RESTORE_REMOVED_USER", "9", CStr(Removed.Autorize.ShortGUID)}, T)
        Assert.Contains("WAITER_BAD" & ChrW(1) & "9" & ChrW(1) & "Client with name 'Petrov' already exist!", T.CMD_Stack.Select(Function(C) C.CMD))
        Assert.DoesNotContain(Removed, Core.UsersArray)
        Assert.Contains(Removed, Core.RemovedUsers)
    End Sub

End Class
