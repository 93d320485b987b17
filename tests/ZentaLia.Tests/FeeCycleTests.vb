Imports Xunit
Imports ZentaLia

''' <summary>
''' One cycle of the server's core: the fee monitor (BG_Fee) takes a client's tariff fee from its
''' balance and books it in the moneys queue.
''' </summary>
<Collection("Core state")>
Public Class FeeCycleTests
    Implements IDisposable

    Private ReadOnly PrevFee As FeeMonitor = Core.BG_Fee

    ''' <summary>
    ''' Each test starts from the settings and lists the core starts from, read (Initialized), with a
    ''' fee monitor of its own.
    ''' </summary>
    Public Sub New()
        Core.CreateParams(False)
        Core.MyParams.Initialized = True
        Core.BG_Fee = New FeeMonitor
        Core.SLC2 = New SaveLoadCore2
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Core.BG_Fee = PrevFee
    End Sub

    Private Shared Function QueuedMoneyRows() As Integer
        Return Core.MyParams.SQL_Delayed_Requests0.Where(Function(R) R.SQLtext.Contains("INSERT INTO `moneys`")).Count
    End Function

    ''' <summary>
    ''' A new client with Money (100) on the tariff T, added as the API adds one (New User, SetTarif,
    ''' InitUser).
    ''' </summary>
    Private Shared Function ClientOn(T As Settings.TarifInfo, Optional Money As Single = 100) As User
        Core.MyParams.Tarifs.Add(T)
        Dim U As New User(False)
        U.Autorize.Enabled = True
        U.Billing.Money = Money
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
    End Sub

    ''' <summary>
    ''' A client entering a prepaid daily tariff before its own fee time pays for the period that
    ''' ends at that time: the next fee is due at the coming fee time (today's), and the monitor's
    ''' pass before it takes nothing more. The schedule was moved on to tomorrow's fee time.
    ''' </summary>
    <Fact>
    Public Sub NextFeeIsDueAtTheTariffsComingFeeTime()
        Dim At As Date = Now.AddMinutes(3)
        At = At.Date.AddHours(At.Hour).AddMinutes(At.Minute)
        Dim T As New Settings.TarifInfo("Day10", 0, "10", Settings.TarifInfo.TariffPaymentType.Everyday, False, 0, False, 0) With {.GUID = 0, .PayTime = Settings.PayTimeInfo.PreFee, .UseTarifFeeTime = True}
        T.FeeTime = At.ToString("HH:mm")
        Dim U As User = ClientOn(T)
        Assert.Equal(90.0F, U.Billing.Money)

        Core.BG_Fee.ProcessFee()
        Assert.Equal(90.0F, U.Billing.Money)
        Assert.Equal({At}, U.Billing.ScheduledPaying.Where(Function(S) S.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.ProcessFee).Select(Function(S) S.PayDate).ToArray)
    End Sub

    ''' <summary>
    ''' A client who paid the day's fee of a daily tariff after its fee time has his next fee at
    ''' tomorrow's fee time after a start too, which reads him without the tariff's fee schedule
    ''' (a save keeps no unchanged system payment) and makes it anew (InitFee with the file's
    ''' version, as CreateUserFromString does): the start takes nothing more. The schedule was
    ''' made from the last fee's date alone, so the day's fee time came again.
    ''' </summary>
    <Fact>
    Public Sub AStartAfterTheDaysFeeTakesNothingMore()
        Dim At As Date = Now.AddMinutes(-2)
        At = At.Date.AddHours(At.Hour).AddMinutes(At.Minute)
        Dim U As User = ClientOn(New Settings.TarifInfo("Day10", 0, "10", Settings.TarifInfo.TariffPaymentType.Everyday, False, 0, False, 0) With {.GUID = 0, .PayTime = Settings.PayTimeInfo.PreFee, .UseTarifFeeTime = True, .FeeTime = At.ToString("HH:mm")})
        U.Billing.ScheduledPaying.Clear()
        Core.InitFee(U, 98)

        Core.BG_Fee.ProcessFee()
        Assert.Equal(90.0F, U.Billing.Money)
        Assert.Equal({At.AddDays(1)}, U.Billing.ScheduledPaying.Where(Function(S) S.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.ProcessFee).Select(Function(S) S.PayDate).ToArray)
    End Sub

    ''' <summary>
    ''' A client blocked on entering a prepaid tariff he cannot pay is blocked for the fee, and a
    ''' payment that covers it starts him at the monitor's unblock check (which reads that reason).
    ''' </summary>
    <Fact>
    Public Sub ClientPaidEnoughIsStartedByTheUnblockCheck()
        Dim U As User = ClientOn(New Settings.TarifInfo("Day10", 0, "10", Settings.TarifInfo.TariffPaymentType.Everyday, False, 0, False, 0) With {.GUID = 0, .PayTime = Settings.PayTimeInfo.PreFee}, 0)
        Assert.False(U.Billing.StatusON)
        Assert.Equal(Core.BlockReasonInfo.NoMoneyToFee, U.Billing.BlockReason)
        Core.AddCash(U, 20, False, False, "")
        Assert.False(U.Billing.StatusON)

        Core.BG_Fee.ProcessFee()
        Assert.True(U.Billing.StatusON)
        Assert.Equal(Core.BlockReasonInfo.NoBlock, U.Billing.BlockReason)
    End Sub

    ''' <summary>
    ''' A client moved to a prepaid tariff whose fee his balance does not cover is blocked, and shows
    ''' off at once.
    ''' </summary>
    <Fact>
    Public Sub ClientBlockedByATariffChangeIsOffAtOnce()
        Dim U As User = ClientOn(New Settings.TarifInfo("Day10", 0, "10", Settings.TarifInfo.TariffPaymentType.Everyday, False, 0, False, 0) With {.GUID = 0, .PayTime = Settings.PayTimeInfo.PreFee})
        Core.MyParams.Tarifs.Add(New Settings.TarifInfo("Pre300", 0, "300", Settings.TarifInfo.TariffPaymentType.AtSelectedDay, False, 0, False, 0) With {.GUID = 1, .PayTime = Settings.PayTimeInfo.PreFee, .TarifFeeDate = Today.Day})
        Assert.True(U.Billing.StatusON)

        U.Billing.SetTarif("Pre300")
        Assert.True(U.Billing.BlockedWithNoMoney)
        Assert.False(U.Billing.StatusON)
    End Sub

    ''' <summary>
    ''' The consoles' state record of a client offers the turbo once a payment covers its cost: the
    ''' record's turbo and promised-payment flags are worked out again after a payment.
    ''' </summary>
    <Fact>
    Public Sub StateRecordOffersTheTurboAfterAPayment()
        Core.MyParams.Turbos.Add(New Settings.TurboInfo(424242424242, "Fast", 60, 200, 5, 0, 0, True, Settings.PayTimeInfo.PreFee, 200))
        Dim T As New Settings.TarifInfo("Month300", 0, "300", Settings.TarifInfo.TariffPaymentType.AtSelectedDay, False, 0, False, 0) With {.GUID = 0, .PayTime = Settings.PayTimeInfo.PostFee, .TarifFeeDate = Today.AddDays(1).Day, .LinkedTurbo = 424242424242, .TurboEnabled = True}
        Dim U As User = ClientOn(T, 0)
        Dim Offered = Function() As String
                          ' As the state pass makes them: the API record works the flags out, the
                          ' consoles' record carries them (field 96, turbo first).
                          Core.SLC2.GetUsersStates(U, 0)
                          Return Split(Split(Core.SLC2.GetUsersStates(U, 0, True), ChrW(3))(96), "*")(0)
                      End Function
        Assert.Equal("False", Offered())

        Core.AddCash(U, 50, False, False, "")
        Assert.Equal("True", Offered())
    End Sub

    ''' <summary>
    ''' The state pass works out again what a client on a tariff with a turbo may start: past the
    ''' turbo's pause it marks him for the recheck and rebuilds his offers.
    ''' </summary>
    <Fact>
    Public Sub StatePassRebuildsTheOffersOfAClientOnATurboTariff()
        Core.MyParams.Turbos.Add(New Settings.TurboInfo(434343434343, "Fast", 60, 200, 5, 0, 0, True, Settings.PayTimeInfo.PreFee, 200))
        Dim U As User = ClientOn(New Settings.TarifInfo("Day10", 0, "10", Settings.TarifInfo.TariffPaymentType.Everyday, False, 0, False, 0) With {.GUID = 0, .LinkedTurbo = 434343434343, .TurboEnabled = True})
        Core.MyParams.DB_To_Money_initialized2 = True
        U.Billing.LastUpdateRecomendation = Date.MinValue

        Call New States_BG().CheckONStatuses(New List(Of User) From {U})
        Assert.True(U.Billing.RecheckAfterTurbo)
        Assert.True(U.Billing.LastUpdateRecomendation > Now.AddMinutes(-1))
    End Sub

    ''' <summary>
    ''' A tariff paid on a selected day whose day is left unset (0) is paid on the 1st: the previous
    ''' fee date of 15 March is 1 March, as the next is 1 April.
    ''' </summary>
    <Fact>
    Public Sub UnsetFeeDayIsTheFirstForThePreviousFeeDate()
        Dim T As New Settings.TarifInfo("Month300", 0, "300", Settings.TarifInfo.TariffPaymentType.AtSelectedDay, False, 0, False, 0) With {.GUID = 0, .TarifFeeDate = 0}
        Dim U As New User(False)
        Dim From As New Date(2026, 3, 15, 12, 0, 0)
        Assert.Equal(New Date(2026, 3, 1), Core.BG_Fee.GetPrevTariffFeeDateFromDate(U, T, From).Date)
        Assert.Equal(New Date(2026, 4, 1), Core.BG_Fee.GetNextTariffFeeDateFromDate(U, T, From).Date)
    End Sub
End Class
