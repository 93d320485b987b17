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

End Class
