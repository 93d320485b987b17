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

    ''' <summary>
    ''' A client whose day traffic limit is on and month limit off on the server has them so in
    ''' the console: the full state record's day flag is the day limits', not the month's.
    ''' </summary>
    <Fact>
    Public Sub DayLimitOnAndMonthLimitOffReachTheConsoleSo()
        MainWindowTests.WithWindow(Sub(F)
                                       Dim Ivanov = Global.Core.UsersArray.Single(Function(U) U.Autorize.Client = "Ivanov")
                                       Ivanov.MonthTrafLimits.TrafLimActive = False
                                       Ivanov.DayTrafLimits.TrafLimActive = True
                                       Ivanov.Billing.Money = 123.45D
                                       Dim Mine = MellaRio.Core.UsersArray.Single(Function(U) U.Autorize.Client = "Ivanov")
                                       Assert.True(MainLoginTests.WaitFor(Function() Mine.Billing.Money = 123.45D, 20), "the record was not read")
                                       Assert.True(Mine.DayTrafLimits.TrafLimActive, "the day limit's flag")
                                       Assert.False(Mine.MonthTrafLimits.TrafLimActive, "the month limit's flag")
                                   End Sub)
    End Sub

    ''' <summary>
    ''' A statuses message that comes cut short leaves the console's client statuses as they were.
    ''' </summary>
    <Fact>
    Public Sub StatusesStayWhenAStatusesMessageComesCutShort()
        MellaRio.Core.CreateParams()
        Dim Debtor As New MellaRio.ZentaLia.Settings.UsersStatusesInfo(71000000000021, "Debtor", 0)
        MellaRio.Core.MyParams.UsersStatuses.Add(Debtor)
        Dim SBG As New MellaRio.ServiceConnector("127.0.0.1", 1, "kassa", "pass1", GetType(MellaRio.ServiceConnector_Core))
        MellaRio.ServiceConnector_Core.Service_STATUSES_LIST(SBG, {"STATUSES_LIST", "<Statuses><StatusItem GUID=""71000000000021"""})
        Assert.Equal({Debtor}, MellaRio.Core.MyParams.UsersStatuses)
    End Sub
End Class
