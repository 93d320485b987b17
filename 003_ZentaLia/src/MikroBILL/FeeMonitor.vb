' Runs a background fee loop and applies tariff and reservation changes to users taken from the
' shared UsersArray. Go loops forever: it sleeps in short slices, updating LastFeeMonitorTick, and
' then calls ProcessFee once settings and stock are initialized and the pass is not inside the
' window before the daily fee moment. ProcessFee works on a copy of the user list. It checks
' reservations of PreFee users first, then runs scheduled payments, then checks PostFee users.
' GetFee pulls future fee dates back to today and rechecks fees, and ChangeTarifNow applies a
' pending tariff switch once it is due and affordable. ShortCycle and PrevProcessFee are shared
' between Go and ProcessFee.
Option Explicit On
Option Strict On
Imports Newtonsoft.Json
Imports MikroBILL.Settings
Imports MySqlConnector
Imports System.Threading

Namespace ZentaLia
Partial Friend Class FeeMonitor
    Friend Sub Go()
        If NO_PROCESS_FEE Then
            Return
        End If
        ' n is the sleep unit in ms per slice: 10 by default, 20 above 1000 users and 30 above
        ' 5000. With 178 slices of 10*n ms, a pass waits 17.8 s, 35.6 s or 53.4 s.
        Dim n As Integer = 10
        Dim Cnt As Integer = 0
        Cnt = UsersArray.Count
        Try
            If Cnt > 5000 Then
                n = 30
            ElseIf Cnt > 1000 Then
                n = 20
            End If
        Catch ex As Exception
        End Try
        ' DD is tomorrow's midnight plus FeeDivSecs, and dfov is ten minutes before that. With
        ' FeeDivSecs=300, DD is tomorrow 00:05 and dfov is today 23:55.
        Dim DD As Date = Today
        DD = DD.AddDays(1)
        DD = DD.AddSeconds(MyParams.FeeDivSecs)
        Dim dfov As Date = DD.AddMinutes(-10)
        Do
            Try
                For n1 As Integer = 0 To 177
                    ' The tick is refreshed on every slice, so it stays current during the long
                    ' sleep as well as after the work.
                    LastFeeMonitorTick = Now
                    ' ShortCycle ends the sleep early so ProcessFee runs sooner; ProcessFee clears
                    ' the flag.
                    If ShortCycle Then
                        Exit For
                    End If
                    Thread.Sleep(10 * n)
                Next
                ' Fees wait until the parameters are initialized and either the money sync has
                ' finished or the program has been running for more than five minutes.
                If MyParams.Initialized And
                    (MyParams.DB_To_Money_initialized2 Or (Now - BILLstartTime).TotalMinutes > 5) Then
                    ' Past dfov the pass skips fees and recomputes the marks from Today, so
                    ' skipping continues until the date changes. With FeeDivSecs=300, passes are
                    ' skipped from 23:55 to midnight. With FeeDivSecs=3600, dfov is 00:50 of the
                    ' next day and only one pass is skipped.
                    If ((Now - dfov).TotalSeconds > 0 And NO_SYNC_BALLANCE = False) Then
                        DD = Today
                        DD = DD.AddDays(1)
                        DD = DD.AddSeconds(MyParams.FeeDivSecs)
                        'next day and second
                        dfov = DD.AddMinutes(-10)
                        'next day and few min
                    Else
                        If MyParams.StockInitialized Then
                            ProcessFee()
                        End If
                    End If
                End If
                LastFeeMonitorTick = Now
            Catch ex As Exception
                ' Errors are logged and the loop keeps running.
                ErrorToLog(ex, "", False, False, False)
            End Try
        Loop
    End Sub
    ''' <summary>
    ''' Iterates a new list holding the users, so additions to or removals from UsersArray during
    ''' the pass do not disturb the loops.
    ''' </summary>
    Friend Sub ProcessFee()
        Try
            Dim t As New List(Of User)
            t.AddRange(UsersArray)
            If t.Count = 0 Then
                Return
            End If

            LastStartTime = Today
            Dim UserHashChanged As Boolean = False
            ' A PrevProcessFee in the future, for example after the clock is set back, is reset to
            ' Nothing. The elapsed time then becomes very large and the pass runs.
            If (Now - PrevProcessFee).TotalSeconds < 0 Then
                PrevProcessFee = Nothing
            End If

            Dim _SecCounter As Single
            _SecCounter = CSng((Now - PrevProcessFee).TotalSeconds)
            ' Any gap over 2 seconds, or a set ShortCycle, lets the pass run; the 45-second test
            ' adds nothing beyond that.
            If _SecCounter > 45 Or ShortCycle Or _SecCounter > 2 Then
                ShortCycle = False
                Dim k As Integer
                Dim Usr As User
                ' Order matters: PreFee reservations, then scheduled payments, then PostFee
                ' reservations.
                For k = t.Count - 1 To 0 Step -1
                    Usr = CType(t(k), User)
                    If Usr.Billing.Tarif.PayTime = PayTimeInfo.PreFee Then
                        CheckReservation(Usr)
                    End If
                Next

                ProccessScheduledPays()
                For k = t.Count - 1 To 0 Step -1
                    Usr = CType(t(k), User)
                    If Usr.Billing.Tarif.PayTime = PayTimeInfo.PostFee Then
                        CheckReservation(Usr)
                    End If
                Next

                ' The timestamp moves only when the pass actually ran.
                PrevProcessFee = Now
            End If
            t.Clear()
            t = Nothing
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub
    Friend Sub CheckReservation(ByVal Usr As User)
        Try
            ' A ReservingParentGUID above 9999 is treated as an active reservation. For example,
            ' one started 31 days ago with MaxReservingDays 30 is stopped with the Auto initiator.
            If Usr.Billing.ReservingParentGUID > 9999 Then
                If (Now - Usr.Billing.ReservationStart).TotalDays > Usr.Billing.Reserving.MaxReservingDays Then
                    StopReservation(Usr, 0L, InitiatorType.[Auto])
                End If
            End If
            ' ReservationNextState -1 means nothing is pending, 0 means a pending stop, and any
            ' other value means a pending start.
            If Not Usr.Billing.ReservationNextState = -1 Then
                If Usr.Billing.ReservationNextState = 0 Then
                    If Usr.Billing.ReservingParentGUID > 9999 Then
                        ' A start time in the future is clamped to Now.
                        If (Now - Usr.Billing.ReservationStart).TotalSeconds < 0 Then
                            Usr.Billing.ReservationStart = Now
                        End If
                        ' Once the change time has passed, the reservation is stopped and the
                        ' state is reset. ReservationChangeTime is set to MaxValue so the change
                        ' does not fire again.
                        If (Now - Usr.Billing.ReservationChangeTime).TotalSeconds > 0 Then
                            Dim NextFeeDate As Date = BG_Fee.GetNextTariffFeeDateFromDate(Usr, Usr.Billing.Tarif, Now, False)
                            StopReservation(Usr, 0L, InitiatorType.Client)
                            Usr.Billing.ReservingParentGUID = 0
                            Usr.Billing.ReservationNextState = -1
                            Usr.Billing.ReservationChangeTime = Date.MaxValue
                        End If
                    End If
                Else
                    ' A pending start is applied only when no reservation is active. If the tariff
                    ' has no reserving name or reserving is disabled, the pending start is
                    ' discarded instead.
                    If Usr.Billing.ReservingParentGUID = 0 Then
                        If Usr.Billing.Tarif.Reserving.Name.Length > 0 And Usr.Billing.Tarif.ReservingEnabled Then
                            If (Now - Usr.Billing.ReservationChangeTime).TotalSeconds > 0 Then
                                Dim R As ReservingInfo = Nothing
                                ' If the requested reservation cannot be found, nothing changes
                                ' and the check repeats on the next pass.
                                R = FindIndexCore.FindReservationFromGUID(Usr.Billing.NextReservationGUID)
                                If Not IsNothing(R) Then
                                    StartReservation(Usr, 0, 0, InitiatorType.Client)
                                End If
                            End If
                        Else
                            Usr.Billing.NextReservationGUID = 0
                            Usr.Billing.ReservationChangeTime = Date.MaxValue
                        End If
                    End If

                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' For each user whose FeeDate lies more than a day ahead, resets the fee date and time to
    ''' today and reruns the tariff and service fee checks. For example, a FeeDate three days away
    ''' is reset. Return Nothing makes the result False.
    ''' </summary>
    Friend Function GetFee() As Boolean
        Dim t As New List(Of User)
        t.AddRange(UsersArray)

        For i As Integer = t.Count - 1 To 0 Step -1
            ' The try is per user, so one failure does not stop the rest.
            Try
                Dim Usr As User = CType(t(i), User)
                If (Usr.Billing.FeeDate - Now).TotalDays > 1 Then
                    Usr.Billing.FeeDate = Today
                    Usr.Billing.FeeTime = Today
                    Dim DaysInLastMonthWithNegativeBallance2 As New List(Of Date) 'First day in Arr is last day in Mounth and Arr represent 30 last days
                    Dim DaysInLastMonthWithPositiveBallance2 As New List(Of Date) 'First day in Arr is last day in Mounth and Arr represent 30 last days
                    ' BG_Fee receives new lists filled from the user's balance-day lists, not the
                    ' user's own list objects.
                    DaysInLastMonthWithNegativeBallance2.AddRange(Usr.Billing.DaysInLastMonthWithNegativeBallance2)
                    DaysInLastMonthWithPositiveBallance2.AddRange(Usr.Billing.DaysInLastMonthWithPositiveBallance2)
                    BG_Fee.CheckTariffFeeExist(Usr, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, False, False, Date.MinValue, Nothing, False, False, Nothing, False, False)

                    ' Iterating backwards lets Remove drop service entries without a DstService
                    ' without skipping unvisited ones.
                    For j As Integer = Usr.Billing.CurServices.Count - 1 To 0 Step -1
                        Dim CSInf As CurServiceInfo = CType(Usr.Billing.CurServices(j), CurServiceInfo)
                        Dim DstSrv As CustomServiceInfo = CSInf.DstService
                        If IsNothing(DstSrv) Then
                            Usr.Billing.CurServices.Remove(CSInf)
                        Else
                            BG_Fee.CheckServiceFeeExist(Usr, DstSrv, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, False, False, Date.MinValue, Nothing)
                        End If
                    Next
                    ' i is the user's index within the copied list t.
                    UpdateUserInREMOTE(Usr, Nothing, i)
                End If
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
        Next
        t.Clear()
        t = Nothing
        Return Nothing
    End Function
    Friend Function ChangeTarifNow(ByVal Usr As User,
                                   ByVal DaysInLastMonthWithNegativeBallance2 As List(Of Date),
                                   ByVal DaysInLastMonthWithPositiveBallance2 As List(Of Date)) As Boolean
        Dim CanChangeTarif As Boolean = False
        Try
            ' An archived current tariff, or a NextTarif below 10000, means there is no switch,
            ' and the function returns False.
            If Usr.Billing.Tarif.Archive Or Usr.Billing.NextTarif < 10000 Then
                Return CanChangeTarif
            End If
            Dim NextTarif As TarifInfo = FindIndexCore.FindTarifIndexFromGUID(Usr.Billing.NextTarif)
            If IsNothing(NextTarif) Then
                Return Nothing
            End If
            Dim PayDate As Date = Nothing
            ' An unset change date clears NextTarif and sets the date to Now. The elapsed value
            ' computed next is then about 1/86400 of a day, and the NextTarif found above is still
            ' used.
            If Usr.Billing.NextTarifChangeDate = Nothing Then
                Usr.Billing.NextTarif = 0
                Usr.Billing.NextTarifChangeDate = Now
            End If
            ' This is the number of days since the change date, plus one second. The switch is due
            ' only between 0 and 9999 days. A date two days ago gives about 2.00001, which is due;
            ' a date tomorrow gives a negative value, so the switch waits.
            Dim NextTarifInDays As Single = CSng((Now.AddSeconds(1) - Usr.Billing.NextTarifChangeDate).TotalDays)
            If NextTarifInDays < 9999 And NextTarifInDays > 0 Then
                If MyParams.UserCanChangeTarif Or Usr.Billing.AdminsTarifChanged Then
                    If Not IsNothing(NextTarif) Then
                        ' The switch passes if the admin changed the tariff without requiring
                        ' payment, or if the cost is 0, or if the balance minus BlockMoneySize,
                        ' rounded to two places, exceeds ChangeTarifCost. For example, Money 150
                        ' and block 20 give 130, which exceeds a cost of 100.
                        If (Usr.Billing.PayWithAdminsChangeTarif = False And Usr.Billing.AdminsTarifChanged) OrElse
                            (CSng(Math.Round(Decimal.Subtract(CDec(Usr.Billing.Money), CDec(MyParams.BlockMoneySize)), 2, MidpointRounding.AwayFromZero)) > NextTarif.ChangeTarifCost Or
                            NextTarif.ChangeTarifCost = 0) Then
                            Dim curTarifName As String = ""
                            ' If the next tariff has the current tariff's name, nothing is changed
                            ' but True is still returned.
                            Select Case Usr.Billing.Tarif.Name
                                Case NextTarif.Name
                                Case Else
                                    ' Fees on the current tariff are checked before the switch.
                                    Dim FI() As User.BillingInfo.ScheduledPayingInfo = BG_Fee.CheckTariffFeeExist(Usr, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, False, False, Date.MinValue, Nothing, False, False, Nothing, False, False)
                                    Dim SkipES As Boolean = False
                                    If Usr.Billing.SetTarif(NextTarif.Name, Not Usr.Billing.PayWithAdminsChangeTarif, False, False, False, False, SkipES, False, False, True, False, Not Usr.Billing.PayWithAdminsChangeTarif2) Then
                                        ' A new PreFee tariff gets an immediate fee check, using
                                        ' fresh copies of the balance-day lists.
                                        If NextTarif.PayTime = PayTimeInfo.PreFee Then
                                            Dim _DaysInLastMonthWithNegativeBallance2 As New List(Of Date) 'First day in Arr is last day in Mounth and Arr represent 30 last days
                                            Dim _DaysInLastMonthWithPositiveBallance2 As New List(Of Date) 'First day in Arr is last day in Mounth and Arr represent 30 last days
                                            _DaysInLastMonthWithNegativeBallance2.AddRange(Usr.Billing.DaysInLastMonthWithNegativeBallance2)
                                            _DaysInLastMonthWithPositiveBallance2.AddRange(Usr.Billing.DaysInLastMonthWithPositiveBallance2)
                                            FI = BG_Fee.CheckTariffFeeExist(Usr, _DaysInLastMonthWithNegativeBallance2, _DaysInLastMonthWithPositiveBallance2, False, False, Date.MinValue, Nothing, False, False, Nothing, False, False)
                                        End If
                                        ' Pending fields are cleared only when SetTarif succeeds,
                                        ' so a failed switch stays pending; CanChangeTarif becomes
                                        ' True either way.
                                        Usr.Billing.AdminsTarifChanged = False
                                        Usr.Billing.NextTarif = 0
                                        Usr.Billing.PayWithAdminsChangeTarif = False
                                    End If
                            End Select
                            CanChangeTarif = True
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return CanChangeTarif
    End Function

End Class

End Namespace
