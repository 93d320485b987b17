Imports Xunit
Imports ZentaLia

''' <summary>
''' One cycle of the server's core: the fee monitor (BG_Fee) takes a client's tariff fee from its
''' balance and books it in the moneys queue.
''' </summary>
<Collection("Core state")>
Public Class FeeCycleTests

    ''' <summary>
    ''' Each test starts from the settings and lists the core starts from.
    ''' </summary>
    Public Sub New()
        Core.CreateParams(False)
    End Sub

    Private Shared Function QueuedMoneyRows() As Integer
        Return Core.MyParams.SQL_Delayed_Requests0.Where(Function(R) R.SQLtext.Contains("INSERT INTO `moneys`")).Count
    End Function

    ''' <summary>
    ''' A new client with 100 on the tariff T, added as the API adds one (New User, SetTarif, InitUser).
    ''' </summary>
    Private Shared Function ClientOn(T As Settings.TarifInfo) As User
        Core.MyParams.Tarifs.Add(T)
        Dim U As New User(False)
        U.Autorize.Enabled = True
        U.Billing.Money = 100
        U.Billing.SetTarif(T.Name)
        Core.UsersArray.Add(U)
        Core.InitUser(U)
        Return U
    End Function

    ''' <summary>
    ''' A new client added as the API adds one (New User, SetTarif, InitUser) on a prepaid tariff
    ''' with a daily fee of 10 pays the first day on entering it. With its last fee date set back
    ''' a day (SetLastFeeDate, as the console does), one fee is due: the monitor's pass takes it
    ''' and schedules the next for tomorrow; a second pass takes nothing. No database: the
    ''' moneys row stays in the SQL queue.
    ''' </summary>
    <Fact>
    Public Sub FeeMonitorTakesTheDailyFeeOnceADay()
        Dim PrevFee As FeeMonitor = Core.BG_Fee
        Try
            Core.BG_Fee = New FeeMonitor
            Dim T As New Settings.TarifInfo("Daily 10", 0, "10", Settings.TarifInfo.TariffPaymentType.Everyday, False, 0, False, 0)
            T.GUID = 0
            Dim U As User = ClientOn(T)
            Assert.Same(T, U.Billing.Tarif)
            Assert.Equal(90.0F, U.Billing.Money)
            Core.SetLastFeeDate(U, Today.AddDays(-1), False, Core.InitiatorType.NoLog, 0, True, Nothing)
            Dim Rows As Integer = QueuedMoneyRows()

            Core.BG_Fee.ProcessFee()
            Assert.Equal(80.0F, U.Billing.Money)
            Assert.Equal(Rows + 1, QueuedMoneyRows())
            Assert.True(U.Billing.ScheduledPaying.Exists(Function(S) S.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.ProcessFee AndAlso S.PayDate = Today.AddDays(1)))

            Core.BG_Fee.ProcessFee()
            Assert.Equal(80.0F, U.Billing.Money)
            Assert.Equal(Rows + 1, QueuedMoneyRows())
        Finally
            Core.BG_Fee = PrevFee
        End Try
    End Sub

    ''' <summary>
    ''' A client entering a prepaid daily tariff before its own fee time pays for the period that
    ''' ends at that time: the next fee is due at the coming fee time (today's), and the monitor's
    ''' pass before it takes nothing more. The schedule was moved on to tomorrow's fee time.
    ''' </summary>
    <Fact>
    Public Sub NextFeeIsDueAtTheTariffsComingFeeTime()
        Dim PrevFee As FeeMonitor = Core.BG_Fee
        Try
            Core.BG_Fee = New FeeMonitor
            Dim At As Date = Now.AddMinutes(3)
            At = At.Date.AddHours(At.Hour).AddMinutes(At.Minute)
            Dim T As New Settings.TarifInfo("Day10", 0, "10", Settings.TarifInfo.TariffPaymentType.Everyday, False, 0, False, 0) With {.GUID = 0, .PayTime = Settings.PayTimeInfo.PreFee, .UseTarifFeeTime = True}
            T.FeeTime = At.ToString("HH:mm")
            Dim U As User = ClientOn(T)
            Assert.Equal(90.0F, U.Billing.Money)

            Core.BG_Fee.ProcessFee()
            Assert.Equal(90.0F, U.Billing.Money)
            Assert.Equal({At}, U.Billing.ScheduledPaying.Where(Function(S) S.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.ProcessFee).Select(Function(S) S.PayDate).ToArray)
        Finally
            Core.BG_Fee = PrevFee
        End Try
    End Sub

End Class
