Imports System.Windows.Forms
Imports Xunit
Imports ZentaLia

Partial Public Class LocalConsoleJobsTests

    ''' <summary>
    ''' Server's ADD_USER from the API, on a tariff with a fee and no money (the block on the way
    ''' wrote his row early): the row in `users_list` is whole at once, so a start before any save
    ''' reads the client with his name, login, address and group.
    ''' </summary>
    <Fact>
    Public Sub ApiAddedClientsRowIsWholeAtOnce()
        Sql("DELETE FROM `users_list`")
        Dim T = RestartTests.ApiTerminal(Core.MyParams.CashiersList.First)
        Core.MyParams.Initialized = True
        Try
            Call New ServiceBG().ProcessCommand2({"ADD_USER", "1", "client1", "login1", "pass1", "10.0.0.1", "", CStr(Core.MyParams.Tarifs(0).GUID), CStr(Core.MyParams.Groups(0).GUID)}, T)
        Finally
            Core.MyParams.Initialized = False
        End Try
        Dim U = ReadFromDatabase().Single
        Assert.Equal({"client1", "login1", "10.0.0.1", "North"}, {U.Autorize.Client, U.Autorize.Login, U.Autorize.IP_MAC(0).IP, U.Billing.Group.Name})
    End Sub

    ''' <summary>
    ''' Server's REMOVE_USER (the API's and the consoles' removal): the removed client is a removed
    ''' one in `users_list` at once; a start before any save reads the other as the only client.
    ''' </summary>
    <Fact>
    Public Sub RemovedClientIsKeptRemoved()
        Sql("DELETE FROM `users_list`")
        Dim T = RestartTests.ApiTerminal(Core.MyParams.CashiersList.First)
        Dim SBG As New ServiceBG
        For Each N In {1, 2}
            SBG.ProcessCommand2({"ADD_USER", CStr(N), "client" & N, "login" & N, "pass" & N, "10.0.0." & N, "", CStr(Core.MyParams.Tarifs(0).GUID), "0"}, T)
        Next
        SBG.ProcessCommand2({"REMOVE_USER", "3", CStr(Core.UsersArray.Single(Function(U) U.Autorize.Client = "client2").Autorize.ShortGUID), ""}, T)
        Core.RemovedUsers.Clear()
        Assert.Equal("client1", ReadFromDatabase().Single.Autorize.Client)
        Assert.Equal("client2", Core.RemovedUsers.Single.Autorize.Client)
    End Sub

    ''' <summary>
    ''' Clients made in the card of the main window's add item, on a tariff with no fee (no end
    ''' date): each has a key of his own in `users_list`, in his tariff's `moneys` row (the SQL
    ''' worker's pass) and in `search_tags` (his web export row).
    ''' </summary>
    <Fact>
    Public Sub CardsNewClientsHaveTheirOwnKeyInEveryTable()
        Core.MyParams.Tarifs(0).DayCost = 0
        For Each Table In {"users_list", "moneys", "search_tags"}
            Sql("DELETE FROM `" & Table & "`")
        Next
        WithMainWindow(Sub(F) CardOfTwoNewClients(F).Close())
        Dim Keys = Core.UsersArray.Select(Function(U) CStr(U.Autorize.ShortGUID)).OrderBy(Function(K) K).ToList
        Assert.DoesNotContain("0", Keys)
        Assert.Equal(Keys, Column("SELECT `shortguid` FROM `users_list` ORDER BY `shortguid`").ToList)
        Dim DB As New SQL("", , , , True, , , , True, , 0)
        Call New SQL_BG2().Action2(DB)
        DB.ConnectionClose()
        Assert.NotEmpty(Column("SELECT `user_name` FROM `moneys`"))
        Assert.All(Column("SELECT `user_name` FROM `moneys`"), Sub(K) Assert.Contains(K, Keys))
        For Each U In Core.UsersArray
            Core.ProcessStopDate(U)
            Dim Rows As New List(Of String)
            Core.NW.MakeUserString2(U, Rows, True)
            Sql(Rows.Single)
        Next
        Assert.Equal(Keys, Column("SELECT `shortguid` FROM `search_tags` ORDER BY `shortguid`").ToList)
    End Sub

    ''' <summary>
    ''' A tariff edited in the tariff window from the lists window (OK) fires the tariff's edit
    ''' trigger: its script is queued for the tariff.
    ''' </summary>
    <Fact>
    Public Sub TariffEditedInTheTariffWindowFiresItsTrigger()
        Core.MyParams.ScriptsList.Add(New ScriptInfo("onTariff", "", 1, Date.MinValue, 0, True, 31001, New Boolean(30) {}, New Boolean(23) {}))
        Dim Trigger As New Settings.TriggerInfo(31002, "TariffEdited", Core.TriggerTypeInfo.TariffEdited, True, 0, "", 31001, "", True, 0, 0, 0, 0)
        Trigger.LinkedObjects.Add(Core.TRIGGER_ALL_OBJECTS)
        Core.MyParams.Triggers.Add(Trigger)
        Dim Home = Core.MyParams.Tarifs(0)
        WithMainWindow(
            Sub(F)
                F.ГруппыToolStripMenuItem.PerformClick()
                Dim Lists = Opened(Of GRPForm)()
                Lists.GRPForm_Activated(Lists, EventArgs.Empty)
                Lists.TarifsList.SelectedIndices.Add(0)
                Answer(Of ADD_Tarif)(Sub(W)
                                         W.DayCost.Text = "20"
                                         W.OKButton.PerformClick()
                                     End Sub)
                Lists.ИзменитьToolStripMenuItem.PerformClick()
            End Sub)
        Dim Queued = Assert.Single(Core.MyParams.ScriptsStack)
        Assert.Equal({31001L, Home.GUID}, {Queued.TriggerGUID, Queued.ObjGUID})
    End Sub

    ''' <summary>
    ''' Server's USERS_SET_CASH from the API with the sum written with the decimal separator this
    ''' culture does not use: the client's balance is set to that sum.
    ''' </summary>
    <Fact>
    Public Sub ApiBalanceWithTheOtherDecimalSeparatorIsSetToTheSum()
        Sql("DELETE FROM `users_list`")
        Dim T = RestartTests.ApiTerminal(Core.MyParams.CashiersList.First)
        Dim SBG As New ServiceBG
        SBG.ProcessCommand2({"ADD_USER", "1", "client1", "login1", "pass1", "10.0.0.1", "", CStr(Core.MyParams.Tarifs(0).GUID), "0"}, T)
        Dim U = Core.UsersArray.Single(Function(X) X.Autorize.Client = "client1")
        Dim Sum As String = If(Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator = ".", "12,50", "12.50")
        SBG.ProcessCommand2({"USERS_SET_CASH", "2", Sum, "api", CStr(U.Autorize.ShortGUID)}, T)
        Assert.True(MyConfigTests.PumpUntil(Function()
                                                SyncLock T.CMD_Stack
                                                    Return T.CMD_Stack.Exists(Function(C) Not IsNothing(C.CMD) AndAlso C.CMD.StartsWith("WAITER" & ChrW(1) & "2" & ChrW(1)))
                                                End SyncLock
                                            End Function), "the sum was not accepted")
        Assert.Equal(12.5F, U.Billing.Money)
    End Sub

    ''' <summary>
    ''' Server's SET_CLIENTS_LOGS_PARAMS with the speeds kept 12 months instead of 1 (the SQL
    ''' worker's pass): the speeds older than that leave `trafstat`, yesterday's stay.
    ''' </summary>
    <Fact>
    Public Sub NewSpeedLogIntervalDeletesOnlyTheOlderSpeeds()
        Sql("DELETE FROM `trafstat`")
        Sql("INSERT INTO `trafstat` (`user_name`, `in_traf`, `out_traf`, `traftime`) VALUES (1, 10, 20, '" & Today.AddDays(-1).ToString("yyyy-MM-dd HH:mm:ss") & "'), (2, 10, 20, '" & Today.AddMonths(-13).ToString("yyyy-MM-dd HH:mm:ss") & "')")
        Dim Admin = Core.MyParams.CashiersList.First
        Dim T As New Settings.ConnectedTerminalInfo(Nothing, Admin.GUID) With {.HandShake = True, .GoodLogin = True, .ParentCashierGUID = Admin.GUID, .ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.MikroREMOTE}
        With Core.MyParams
            .SaveSpeedsInterval = 1
            Call New ServiceBG().ProcessCommand2({"SET_CLIENTS_LOGS_PARAMS", "True", "False", "False", "False", "False", "False", "0", "12",
                                                  CStr(.SaveChangeOnOfflineStatusInterval), CStr(.SavePPP_IPsInterval), CStr(.SaveTrafOfDayInterval), CStr(.ActionsLogInterval), CStr(.UseCallerIDloginInterval)}, T)
            Assert.Equal(12, .SaveSpeedsInterval)
        End With
        Dim DB As New SQL("", , , , True, , , , True, , 0)
        Call New SQL_BG2().Action2(DB)
        DB.ConnectionClose()
        Assert.Equal({"1"}, Column("SELECT `user_name` FROM `trafstat`"))
    End Sub

End Class
