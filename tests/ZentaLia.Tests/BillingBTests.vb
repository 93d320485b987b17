Imports Xunit
Imports ZentaLia

''' <summary>
''' Client billing: the hour schedule of time billing, the period of friendly access, the reset
''' of a client's traffic counters.
''' </summary>
<Collection("Core state")>
Public Class BillingBTests

    ''' <summary>
    ''' Each test starts from the settings and lists the core starts from.
    ''' </summary>
    Public Sub New()
        Core.CreateParams(False)
    End Sub

    <Fact>
    Public Sub TimeBillFillsTheHoursOfItsRowsAndKeepsTheOthers()
        Dim Rx(23) As Single, Tx(23) As Single
        For h = 0 To 23
            Rx(h) = 100 : Tx(h) = 50
        Next
        Dim Prio() As Single = {}, Comment() As String = {}, Useds() As Boolean = {}
        Dim Rows() As String = {"08:00  --  12:00||500||300||3||day||101", "22:00  --  24:00||700||600||2||night||102"}

        Core.TimeBill(Rows, Rx, Tx, Prio, Comment, Useds)

        Assert.Equal(100.0F, Rx(7))
        Assert.Equal(500.0F, Rx(8))
        Assert.Equal(300.0F, Tx(11))
        Assert.Equal(100.0F, Rx(12))
        Assert.Equal(700.0F, Rx(23))
        Assert.Equal(3.0F, Prio(9))
        Assert.Equal(8.0F, Prio(12))
        Assert.Equal("night", Comment(22))
        Assert.True(Useds(8))
        Assert.False(Useds(12))
        Assert.Equal(24, Useds.Length)
    End Sub

    <Fact>
    Public Sub FriendlyAccessRunsOnlyForItsPeriodInMinutes()
        Dim U As New User
        U.Billing.LastFriendlyAccess = 12345678901234
        U.Billing.FriendlyAccessPrevPeriod = 10
        U.Billing.FriendlyAccessLastStarted = Now.AddMinutes(-5)
        Assert.True(Core.IsFriendlyAccess(U))
        U.Billing.FriendlyAccessLastStarted = Now.AddMinutes(-15)
        Assert.False(Core.IsFriendlyAccess(U))
        U.Billing.FriendlyAccessLastStarted = Now.AddMinutes(-5)
        U.Billing.FriendlyAccessPrevPeriod = 0
        Assert.False(Core.IsFriendlyAccess(U))
    End Sub

    <Fact>
    Public Sub DayResetZeroesTheDayCountersAndKeepsTheMonth()
        Dim U As New User
        Dim IP As New Settings.IP_MAC_Info("10.0.0.5", "", Core.ConvertIPtoINT("10.0.0.5"), "", 0, U)
        U.Autorize.IP_MAC.Add(IP)
        IP.CurDayTraffic = 500 : IP.CurDayTrafficOut = 400
        IP.CurMonthTraffic = 7000 : IP.CurMonthTrafficOut = 6000

        Core.ResetUserTraffic(U, Core.ResetTrafficInfo.DayTraffic, Core.InitiatorType.NoLog, 0, True)

        Assert.Equal(0.0, IP.CurDayTraffic)
        Assert.Equal(0.0, IP.CurDayTrafficOut)
        Assert.Equal(7000.0, IP.CurMonthTraffic)
        Assert.Equal(6000.0, IP.CurMonthTrafficOut)
    End Sub

End Class
