Imports Xunit
Imports ZentaLia

''' <summary>
''' A client's balance and services changed through the consoles' commands are the same after a
''' restart of the server (RestartTests' new install on the local MariaDB).
''' </summary>
<Collection("Core state")>
Public Class KeptOverARestartTests

    ''' <summary>
    ''' A new install with a tariff without fees and its client Name, added by an API terminal of
    ''' the wizard's administrator.
    ''' </summary>
    Private Shared Function NewInstallWithClient(Name As String) As User
        RestartTests.NewInstall()
        Dim SBG As New ServiceBG
        Dim T = RestartTests.ApiTerminal(Core.MyParams.CashiersList.Single(Function(C) C.CashierLogin = "Admin"))
        SBG.ProcessCommand2({"ADD_TARIFF", "1", "Free", "0", "0", "10240", "10240", "0", "0", "1", "10", "0", "0", "1"}, T)
        SBG.ProcessCommand2({"ADD_USER", "2", Name, Name.ToLower, "pass1", "10.0.0.31", "", CStr(Core.MyParams.Tarifs.Single(Function(X) X.Name = "Free").GUID), "0"}, T)
        Return Core.UsersArray.Single(Function(U) U.Autorize.Client = Name)
    End Function

    ''' <summary>
    ''' A console of the wizard's administrator (006's main window logged on).
    ''' </summary>
    Private Shared Function ConsoleTerminal() As Settings.ConnectedTerminalInfo
        Dim Admin = Core.MyParams.CashiersList.Single(Function(C) C.CashierLogin = "Admin")
        Return New Settings.ConnectedTerminalInfo(Nothing, Admin.GUID) With {.HandShake = True, .GoodLogin = True, .ParentCashierGUID = Admin.GUID, .ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.MikroREMOTE}
    End Function

    ''' <summary>
    ''' The server stopped and started again: a fresh read of the configuration and the database,
    ''' and the SQL worker's first balance read; the client Name as read.
    ''' </summary>
    Private Shared Function Restarted(Name As String) As User
        RestartTests.StopServer()
        Core.CreateParams(True)
        Core.SLC.ReadCFG()
        RestartTests.FirstBalanceRead()
        Return Core.UsersArray.Single(Function(U) U.Autorize.Client = Name)
    End Function

    ''' <summary>
    ''' A new install whose client Name paid 50, corrected to 55 from 006's payments window
    ''' (CORRECT_PAYMENT with the recalculation), the row dated When.
    ''' </summary>
    Private Shared Function WithCorrectedPayment(Name As String, [When] As Date) As User
        Dim U = NewInstallWithClient(Name)
        Core.AddCash(U, 50D, False, False, "")
        RestartTests.FirstBalanceRead()
        Dim Row As String = LocalConsoleJobsTests.Column("SELECT `uid` FROM `moneys` WHERE `cash` = 50").Single
        Call New ServiceBG().ProcessCommand2({"CORRECT_PAYMENT", "3", Row, CStr(U.Autorize.ShortGUID), "55", "1", "", CStr(Core.DateToBinary([When])), "0"}, ConsoleTerminal())
        Return U
    End Function

    ''' <summary>
    ''' Sidorov's payment of 50 corrected to 55 from 006's payments window (CORRECT_PAYMENT with
    ''' the recalculation), and the server ended (killed) before its next save: his balance 50 → 55
    ''' is 55 after the start.
    ''' </summary>
    <Fact>
    Public Sub CorrectedPaymentsBalanceIsKeptOverARestartBeforeASave()
        Dim Saved As String = StartTests.PutConfigAside()
        Try
            Dim Sidorov = WithCorrectedPayment("Sidorov", Now)
            Assert.Equal(55.0F, Sidorov.Billing.Money)
            Assert.Equal(55.0F, Restarted("Sidorov").Billing.Money)
        Finally
            RestartTests.EndNewInstall(Saved)
        End Try
    End Sub

    ''' <summary>
    ''' Kozlov's payment of 50 corrected to 55 from 006's payments window (dated a minute before),
    ''' then a payment of 5, and the server ended (killed) before its next save: 60 after the start
    ''' and after a second one.
    ''' </summary>
    <Fact>
    Public Sub PaymentAfterACorrectionIsKeptOverRestartsBeforeASave()
        Dim Saved As String = StartTests.PutConfigAside()
        Try
            Dim Kozlov = WithCorrectedPayment("Kozlov", Now.AddMinutes(-1))
            Core.AddCash(Kozlov, 5D, False, False, "")
            ' The SQL worker's passes in the seconds before the end write its moneys row.
            RestartTests.FirstBalanceRead()
            Assert.Equal(60.0F, Restarted("Kozlov").Billing.Money)
            Assert.Equal(60.0F, Restarted("Kozlov").Billing.Money)
        Finally
            RestartTests.EndNewInstall(Saved)
        End Try
    End Sub

    ''' <summary>
    ''' ServiceIP (start fee 50, 30 a month), saved with the configuration, linked to Servov from
    ''' 006's client menu (START_SERVICE), and the server ended before its next save: after the
    ''' start he has it with its next fee planned a month on, and what the link took (the start fee
    ''' and the first month) taken once.
    ''' </summary>
    <Fact>
    Public Sub ServiceLinkedFromTheClientMenuIsKeptOverARestartBeforeASave()
        Dim Saved As String = StartTests.PutConfigAside()
        Try
            Dim Servov = NewInstallWithClient("Servov")
            Dim S As New Settings.CustomServiceInfo("ServiceIP", 30, False, 0, 0, True, 50, False, 0, "", "", False, False, 0, 0, New List(Of Long), False)
            Core.MyParams.ClientServices.Add(S)
            Core.SLC.SaveCFG(True)
            Dim T = ConsoleTerminal()
            Call New ServiceBG().ProcessCommand2({"START_SERVICE", "424242424242424", CStr(S.GUID), CStr(Servov.Autorize.ShortGUID), "1"}, T)
            Assert.True(MyConfigTests.PumpUntil(Function()
                                                       SyncLock T.CMD_Stack
                                                           Return T.CMD_Stack.Exists(Function(C) Not IsNothing(C.CMD) AndAlso C.CMD.StartsWith("WAITER" & Chr(1) & "424242424242424"))
                                                       End SyncLock
                                                   End Function, 10), "no answer")
            ' The start fee and the first month, paid ahead.
            Assert.Equal(-80.0F, Servov.Billing.Money)
            ' The SQL worker's passes in the seconds before the end write its moneys row.
            RestartTests.FirstBalanceRead()

            Servov = Restarted("Servov")
            Assert.Contains(S.GUID, Servov.Billing.CurServices.Select(Function(H) H.DstGUID))
            Assert.Equal(Today.AddMonths(1), Servov.Billing.ScheduledPaying.Single(Function(P) P.DstGUID = S.GUID).PayDate.Date)
            Assert.Equal(-80.0F, Servov.Billing.Money)
        Finally
            RestartTests.EndNewInstall(Saved)
        End Try
    End Sub

    ''' <summary>
    ''' Frendov's friendly access started yesterday, and the configuration saved: after a restart
    ''' that start is still in his log, so it counts towards the month's starts.
    ''' </summary>
    <Fact>
    Public Sub FriendlyAccessStartIsKeptOverARestart()
        Dim Saved As String = StartTests.PutConfigAside()
        Try
            Dim Frendov = NewInstallWithClient("Frendov")
            Frendov.Billing.FriendlyAccessStartLog.Add(Now.AddDays(-1))
            Core.SLC.SaveCFG(True)
            Assert.Equal(Today.AddDays(-1), Restarted("Frendov").Billing.FriendlyAccessStartLog.Single.Date)
        Finally
            RestartTests.EndNewInstall(Saved)
        End Try
    End Sub

End Class
