' Holds one named list's billing settings (rx and tx caps, whether time billing applies, its
' time-billing table and its day and month traffic limits), all set once by the constructor and
' read through Friend fields.
Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports MySqlConnector
Imports Newtonsoft.Json

Class LineBilling
    Private Name As List(Of String) = New List(Of String)
    Friend TopRx, TopTx As Long
    Friend UseTimeBilling As Boolean
    Friend ListName As String
    ''' <summary>
    ''' The empty arrays here are replaced at once, since field initializers run before the
    ''' constructor body.
    ''' </summary>
    Friend TimeBilling As User.TimeBillingInfo = New User.TimeBillingInfo(New Single(-1, -1) {}, New Single(-1, -1) {}, New Single(-1, -1) {}, New String(-1) {}, New Boolean(-1, -1) {})
    Friend DayTrafLimits As User.DayLimits = New User.DayLimits(0D, Nothing, 0, 0, 0.0F, 0, 0, 8.0F, False, 0, 0)
    Friend MonthTrafLimits As User.MonthLimits = New User.MonthLimits(0D, Nothing, 0, 0, 0.0F, 0, 0, 8.0F, False, 0, 0)

    ''' <summary>
    ''' Stores each argument as given, with no checks or copies.
    ''' </summary>
    Public Sub New(ListName_ As String, TopRx_ As Long, TopTx_ As Long, UseTimeBilling_ As Boolean, TimeBilling_ As User.TimeBillingInfo, DayTrafLimits_ As User.DayLimits, MonthTrafLimits_ As User.MonthLimits)

        ListName = ListName_
        TopRx = TopRx_
        TopTx = TopTx_

        UseTimeBilling = UseTimeBilling_
        TimeBilling = TimeBilling_
        DayTrafLimits = DayTrafLimits_
        MonthTrafLimits = MonthTrafLimits_
    End Sub
End Class
