' The core names that the server's client record (its reader CreateUserFromString and its writer
' GetUSRString, linked from 003) uses on the console.
Partial Module Core
    ''' <summary>
    ''' Format version of the records being read: the server's version, set by the connector when
    ''' the server gives it (MY_VER in ACCEPT).
    ''' </summary>
    Friend Ver As Integer
    ''' <summary>
    ''' Days of the balance statistics a client keeps.
    ''' </summary>
    Friend MAX_STAT_DAYS As Integer = 62

    ''' <summary>
    ''' Dates kept as whole days since 1 January 2018.
    ''' </summary>
    Friend Function DaysToUNIXtime2018(MyData As Date) As Integer
        Return CInt(Math.Floor((MyData.Date - #01/01/2018#).TotalDays))
    End Function

    Friend Function DaysFromUNIXtime2018(Days As Integer) As Date
        Return #01/01/2018#.AddDays(Days)
    End Function

    ''' <summary>
    ''' Splits a full name kept in one field into {last name, first name, patronymic}: the first
    ''' word, the second, and the rest. Missing parts are "".
    ''' </summary>
    Friend Function ParseFIO(FIO As String) As String()
        Dim Parts As String() = If(FIO, "").Split({" "c}, 3, StringSplitOptions.RemoveEmptyEntries)
        Dim Ret As String() = {"", "", ""}
        For i As Integer = 0 To Parts.Length - 1
            Ret(i) = Parts(i).Trim
        Next
        Return Ret
    End Function

    ''' <summary>
    ''' True while the client's friendly access runs: started less than its period (minutes)
    ''' ago.
    ''' </summary>
    Friend Function IsFriendlyAccess(Usr As User) As Boolean
        If IsNothing(Usr) Then Return False
        With Usr.Billing
            If .LastFriendlyAccess = 0 Or .FriendlyAccessPrevPeriod <= 0 Then Return False
            Return (Now - .FriendlyAccessLastStarted).TotalMinutes < .FriendlyAccessPrevPeriod
        End With
    End Function

    ''' <summary>
    ''' The record reader's form of TimeBill, without the access grid: the rows' access stays in
    ''' their text (TimeBillingData).
    ''' </summary>
    Friend Sub TimeBill(TimeBillingData As String(), ByRef TopRx24h As Single(,), ByRef TopTx24h As Single(,), ByRef Priority24h As Single(,), ByRef Comment24h As String(,), ByRef Useds As Boolean(,), Optional PriceMode As Boolean = False, Optional KeepPriority As Boolean = False)
        Dim Access(,) As Boolean = Nothing
        TimeBill(TimeBillingData, TopRx24h, TopTx24h, Priority24h, Comment24h, Useds, Access, PriceMode, KeepPriority)
    End Sub
End Module
