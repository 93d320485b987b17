' Runs a background billing loop that periodically walks a snapshot of the global user list to
' apply due reservation changes and scheduled payments. It also provides helpers that recompute
' fees and apply a queued tariff change. Go loops forever, sleeping in short slices that
' ShortCycle can cut short, and calls ProcessFee once MyParams reports both initialization flags.
' ProcessFee checks reservations for prepaid-tariff users, then runs ProccessScheduledPays, then
' checks postpaid-tariff users, and finally stamps PrevProcessFee. GetFee and ChangeTarifNow pass
' BG_Fee.CheckTariffFeeExist lists copied from the user's balance-day history. The shared state is
' UsersArray, ShortCycle and LastFeeMonitorTick.
Imports System.Threading
Namespace ZentaLia
    Partial Friend Class FeeMonitor
        Friend PrevResetMonthTrafic As DateTime
        Friend PrevResetDayTrafic As DateTime
        ''' <summary>
        ''' Set only after a complete ProcessFee pass, and read to throttle back-to-back passes.
        ''' </summary>
        Friend PrevProcessFee As DateTime
        Friend LastCheckUnblock As DateTime
        Friend Sub Go()
            ' With NO_PROCESS_FEE set, the method returns at once and this thread never processes
            ' fees.
            If NO_PROCESS_FEE Then Exit Sub
            Dim SleepTime As Integer = 10
            Dim UsersArrayCount As Integer = 0
            UsersArrayCount = UsersArray.Count
            Try
                ' The sleep slice scales with user count: more than 5000 users gives 30, more than
                ' 1000 gives 20, otherwise 10. Each slice therefore sleeps 300, 200 or 100 ms.
                If UsersArrayCount > 5000 Then
                    SleepTime = 30
                ElseIf UsersArrayCount > 1000 Then
                    SleepTime = 20
                End If
            Catch ex As Exception
            End Try
            Do
                Try
                    Dim j As Integer = 0
                    ' j runs from 0 through 177, which is 178 slices. That makes about 17.8 s,
                    ' 35.6 s or 53.4 s between passes, plus the work itself. LastFeeMonitorTick is
                    ' refreshed every slice as a heartbeat, and ShortCycle ends the wait early.
                    Do
                        LastFeeMonitorTick = Now
                        If ShortCycle Then Exit Do
                        Thread.Sleep(10 * SleepTime)
                        j += 1
                    Loop While j <= 177
                    If (MyParams.Initialized And MyParams.DB_To_Money_initialized2) Then ProcessFee()
                    LastFeeMonitorTick = Now
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
            Loop
        End Sub
        Friend Sub ProcessFee()
            Try
                ' Iterates a copy, so changes to UsersArray's membership during the pass do not
                ' change which users are visited.
                Dim UsersArrayCUR As New List(Of User)
                UsersArrayCUR.AddRange(UsersArray)
                If (UsersArrayCUR.Count = 0) Then Exit Sub
                LastStartTime = Today
                Dim IsSessionFinished As Boolean = False
                Dim TimeDelta As Single
                ' If the clock went backwards, PrevProcessFee is reset to the minimum date and the
                ' throttle check is skipped, so the pass runs.
                If ((Now - PrevProcessFee).TotalSeconds < 0) Then
                    PrevProcessFee = Nothing
                Else
                    TimeDelta = (Now - PrevProcessFee).TotalSeconds
                    ' Because of the "TimeDelta <= 2" term, a pass is skipped only when the
                    ' previous one finished under 2 seconds ago and ShortCycle is clear. For
                    ' example, a delta of 1.5 jumps to ex without updating PrevProcessFee, while a
                    ' delta of 10 processes normally.
                    If (TimeDelta <= 45 And Not ShortCycle And TimeDelta <= 2) Then GoTo ex
                End If
                ' Clearing ShortCycle here consumes an early-pass request, but only when this pass
                ' is not skipped.
                ShortCycle = False

                ' Prepaid users are checked before scheduled payments run and postpaid users
                ' after, so the order of these three steps matters.
                For i As Integer = UsersArrayCUR.Count - 1 To 0 Step -1
                    Dim Usr As User = UsersArrayCUR(i)
                    If Usr.Billing.Tarif.PayTime = PayTimeInfo.PreFee Then
                        CheckReservation(Usr)
                    End If
                Next

                ProccessScheduledPays()

                For i As Integer = UsersArrayCUR.Count - 1 To 0 Step -1
                    Dim Usr As User = UsersArrayCUR(i)
                    If Usr.Billing.Tarif.PayTime = PayTimeInfo.PostFee Then
                        CheckReservation(Usr)
                    End If
                Next
                ' Skipped or failed passes leave PrevProcessFee unchanged.
                PrevProcessFee = Now

ex:
                UsersArrayCUR.Clear()
                UsersArrayCUR = Nothing
            Catch ex As Exception
                ErrorToLog(ex, "", True, False, False)
            End Try
        End Sub
        Friend Sub CheckReservation(Usr As User)
            Try
                ' A parent GUID above 9999 marks an active reservation. Started 10 days ago with
                ' MaxReservingDays of 7, it is stopped automatically.
                If (Usr.Billing.ReservingParentGUID > 9999) Then
                    If (Now - Usr.Billing.ReservationStart).TotalDays > Usr.Billing.Reserving.MaxReservingDays Then
                        StopReservation(Usr, 0, InitiatorType.Auto)
                    End If
                End If
                ' -1 means no pending change, 0 a pending end, and any other value a pending
                ' start.
                If (Usr.Billing.ReservationNextState <> -1) Then
                    If Usr.Billing.ReservationNextState = 0 Then
                        If Usr.Billing.ReservingParentGUID > 9999 Then
                            ' A start time in the future is clamped to now.
                            If (Now - Usr.Billing.ReservationStart).TotalSeconds < 0 Then
                                Usr.Billing.ReservationStart = Now
                            End If
                            ' Once the change time has passed, the reservation is stopped. The
                            ' pending state is then reset, and ReservationChangeTime is set to
                            ' MaxValue so this branch cannot fire again.
                            If (Now - Usr.Billing.ReservationChangeTime).TotalSeconds > 0 Then
                                Dim NextTarifFeeDate = BG_Fee.GetNextTariffFeeDateFromDate(Usr, Usr.Billing.Tarif, Now)
                                StopReservation(Usr, 0, InitiatorType.Client)
                                Usr.Billing.ReservingParentGUID = 0
                                Usr.Billing.ReservationNextState = -1
                                Usr.Billing.ReservationChangeTime = Date.MaxValue
                            End If
                        End If
                    Else
                        ' A new reservation is started only when none is active.
                        If (Usr.Billing.ReservingParentGUID = 0) Then
                            ' If the tariff has no reserving name or reserving is disabled, the
                            ' pending reservation is discarded instead.
                            If Usr.Billing.Tarif.Reserving.Name.Length > 0 And Usr.Billing.Tarif.ReservingEnabled Then
                                If (Now - Usr.Billing.ReservationChangeTime).TotalSeconds > 0 Then
                                    ' The start happens only if NextReservationGUID resolves to an
                                    ' existing reservation.
                                    Dim NextReserving = FindIndexCore.FindReservationFromGUID(Usr.Billing.NextReservationGUID)
                                    If Not IsNothing(NextReserving) Then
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
        Friend Function GetFee() As Boolean
            Dim UsersArrayCUR As New List(Of User)
            UsersArrayCUR.AddRange(UsersArray)
            For i As Integer = UsersArrayCUR.Count - 1 To 0 Step -1
                Try
                    Dim Usr As User = UsersArrayCUR(i)
                    ' Only users whose FeeDate lies more than one day ahead are handled. A FeeDate
                    ' three days ahead is pulled back to today's midnight and the fees are
                    ' recomputed.
                    If (Usr.Billing.FeeDate - Now()).TotalDays > 1 Then
                        Usr.Billing.FeeDate = Today
                        Usr.Billing.FeeTime = Today
                        Dim DaysInLastMonthWithNagativeBallance2 As New List(Of DateTime)
                        Dim DaysInLastMonthWithPositiveBallance2 As New List(Of DateTime)
                        ' The callee receives new lists rather than the user's own history lists.
                        DaysInLastMonthWithNagativeBallance2.AddRange(Usr.Billing.DaysInLastMonthWithNegativeBallance2)
                        DaysInLastMonthWithPositiveBallance2.AddRange(Usr.Billing.DaysInLastMonthWithPositiveBallance2)
                        BG_Fee.CheckTariffFeeExist(Usr, DaysInLastMonthWithNagativeBallance2, DaysInLastMonthWithPositiveBallance2, False, False, Date.MinValue, Nothing, False, False)
                        ' Iterating backwards keeps Remove from shifting unvisited items. Services
                        ' with no DstService are dropped.
                        For j As Integer = Usr.Billing.CurServices.Count - 1 To 0 Step -1
                            Dim CurServiceInfo As CurServiceInfo = Usr.Billing.CurServices.Item(j)
                            Dim DstService As CustomServiceInfo = CurServiceInfo.DstService
                            If IsNothing(DstService) Then
                                Usr.Billing.CurServices.Remove(CurServiceInfo)
                            Else
                                BG_Fee.CheckServiceFeeExist(Usr, DstService, DaysInLastMonthWithNagativeBallance2, DaysInLastMonthWithPositiveBallance2, False, False, Date.MinValue, Nothing)
                            End If
                        Next
                        ' i is the user's index in the snapshot, not necessarily in UsersArray.
                        UpdateUserInREMOTE(Usr, Nothing, i)
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try

            Next
            UsersArrayCUR.Clear()
            UsersArrayCUR = Nothing
        End Function
        Friend Function ChangeTarifNow(Usr As User, DaysInLastMonthWithNegativeBallance2 As List(Of DateTime), DaysInLastMonthWithPositiveBallance2 As List(Of DateTime)) As Boolean
            Dim Result As Boolean = False
            Try
                ' A NextTarif below 10000 means no change is queued. An archived current tariff
                ' also blocks the change.
                If (Usr.Billing.Tarif.Archive Or Usr.Billing.NextTarif < 10000) Then Return Result
                Dim NextTarif As TarifInfo = FindIndexCore.FindTarifIndexFromGUID(Usr.Billing.NextTarif)
                If IsNothing(NextTarif) Then
                    ' In a Boolean function, Nothing returns False.
                    Return Nothing
                End If
                Dim NextFeeDate As Date = Nothing
                ' An unset change date clears the queued tariff and dates the change to now.
                ' Processing still continues with the tariff already looked up.
                If Usr.Billing.NextTarifChangeDate = Nothing Then
                    Usr.Billing.NextTarif = 0
                    Usr.Billing.NextTarifChangeDate = Now
                End If
                ' Days since the scheduled change, plus one second. Scheduled yesterday gives
                ' about 1 and proceeds. Scheduled tomorrow gives about -1 and waits.
                Dim TimeDelta As Single = (Now.AddSeconds(1) - Usr.Billing.NextTarifChangeDate).TotalDays
                If TimeDelta < 9999 And TimeDelta > 0 Then
                    If MyParams.UserCanChangeTarif Or Usr.Billing.AdminsTarifChanged Then
                        If Not IsNothing(NextTarif) Then
                            ' The empty branch skips the cost check for admin changes marked as
                            ' non-paying.
                            If Not Usr.Billing.PayWithAdminsChangeTarif And Usr.Billing.AdminsTarifChanged Then
                            Else
                                ' The rounded balance minus BlockMoneySize must exceed
                                ' ChangeTarifCost, or the cost must be zero. With Money 150,
                                ' BlockMoneySize 0 and cost 100, it proceeds. With Money 80, it
                                ' jumps to ex and Result stays False.
                                If Not (CSng(Math.Round(CDec(Usr.Billing.Money) - CDec(MyParams.BlockMoneySize), 2, MidpointRounding.AwayFromZero)) > NextTarif.ChangeTarifCost Or NextTarif.ChangeTarifCost = 0) Then
                                    GoTo ex
                                End If
                            End If
                            Dim NextTarifName As String = ""
                            ' Despite its name, NextTarifName holds the current tariff's name.
                            NextTarifName = Usr.Billing.Tarif.Name
                            If NextTarifName <> NextTarif.Name Then
                                ' The current tariff's fee is settled before the switch.
                                Dim tmpScheduledPayingInfo() As User.BillingInfo.ScheduledPayingInfo = BG_Fee.CheckTariffFeeExist(Usr, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, False, False, Date.MinValue, Nothing, False, False)
                                Dim SetTarifFlag As Boolean = False
                                If Usr.Billing.SetTarif(NextTarif.Name, Not Usr.Billing.PayWithAdminsChangeTarif, False, False, False, False, SetTarifFlag, False, False, True, False, Not Usr.Billing.PayWithAdminsChangeTarif2) Then
                                    ' A prepaid new tariff is charged at once, using fresh history
                                    ' copies taken after SetTarif.
                                    If NextTarif.PayTime = PayTimeInfo.PreFee Then
                                        Dim DaysInLastMonthWithNagativeBallance3 As New List(Of DateTime)
                                        Dim DaysInLastMonthWithPositiveBallance3 As New List(Of DateTime)
                                        DaysInLastMonthWithNagativeBallance3.AddRange(Usr.Billing.DaysInLastMonthWithNegativeBallance2)
                                        DaysInLastMonthWithPositiveBallance3.AddRange(Usr.Billing.DaysInLastMonthWithPositiveBallance2)
                                        tmpScheduledPayingInfo = BG_Fee.CheckTariffFeeExist(Usr, DaysInLastMonthWithNagativeBallance3, DaysInLastMonthWithPositiveBallance3, False, False, Date.MinValue, Nothing, False, False)
                                    End If
                                    ' The queued-change fields are cleared only when SetTarif
                                    ' succeeds.
                                    Usr.Billing.AdminsTarifChanged = False
                                    Usr.Billing.NextTarif = 0
                                    Usr.Billing.PayWithAdminsChangeTarif = False
                                End If
                            End If
                            ' Result becomes True after passing the cost check, even when the
                            ' names match or SetTarif returns False.
                            Result = True
ex:
                        End If
                    End If
                End If
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
            Return Result
        End Function

    End Class
End Namespace
