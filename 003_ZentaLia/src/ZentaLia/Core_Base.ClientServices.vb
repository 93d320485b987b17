' Client services: turbo, promised payment, reservation, friendly access, archive and block
' tariff, enabling and disabling services.
Partial Module Core

    ''' <summary>
    ''' What a client may start now and what runs, read by index:
    ''' 0 turbo may start, 1 turbo runs, 2 promised payment may start, 3 promised payment runs,
    ''' 4 turbo length (minutes), 5 the turbo pause since the last turbo has passed, 6 turbo end (a date:
    ''' Date.MinValue while none runs; the agent's balance reads it as one),
    ''' 7 promised payment end, 8 promised payment cost, 9 turbo Tx percent, 10 turbo Rx percent,
    ''' 11 turbo cost (the agent's balance carries 8 and 11 as the two costs), 12 reservation may
    ''' start, 13 reservation runs, 14 friendly access runs, 15 friendly access may start,
    ''' 16 promised payment sum, 17 turbo name;
    ''' 18 to 21 are empty. IamAdmin lets a cashier start what the one-per-month rules hold back;
    ''' IgnoreDisableInTarif ignores a switched-off option of the tariff.
    ''' </summary>
    Friend Function GetTurboAndPromisePay(USR As User, Optional IamAdmin As Boolean = False, Optional IgnoreDisableInTarif As Boolean = False, Optional NoLoop As Boolean = False) As String()
        Dim R() As String = {False, False, False, False, 0, False, Date.MinValue, "", "", "", "", "", False, False, False, False, 0, 0, "", "", "", ""}
        Try
            If IsNothing(USR) Then Return R
            With USR.Billing
                Dim Funds As Decimal = CDec(.Money) + CDec(.MyCredit)
                'Turbo
                Dim Trb As Settings.TurboInfo = .Tarif.Turbo
                Dim TurboOn As Boolean = IsTurbo(USR)
                Dim PausePassed As Boolean = .TurboStartIn = Nothing OrElse (Now - .TurboStartIn).TotalMinutes >= .TurboLen + Trb.TurboPause
                R(0) = (.Tarif.TurboEnabled Or IgnoreDisableInTarif) And Trb.Enabled And Not TurboOn And .StatusON And (PausePassed Or IamAdmin) And Funds >= CDec(Trb.TurboCost)
                R(1) = TurboOn
                R(4) = CInt(Trb.TurboLen)
                R(5) = PausePassed
                If TurboOn Then R(6) = .TurboStartIn.AddMinutes(.TurboLen).ToString
                R(17) = Trb.Name
                R(11) = Trb.TurboCost
                R(10) = Trb.TurboProzRx
                R(9) = Trb.TurboProzTx
                'Promised payment
                Dim DF As Settings.DelayedFeeInfo = .Tarif.DelayedFee
                Dim PromiseOn As Boolean = IsPromisedPay(USR)
                Dim UsedThisMonth As Boolean = .DelayedPayPrevStart <> Nothing AndAlso .DelayedPayPrevStart.Month = Now.Month AndAlso .DelayedPayPrevStart.Year = Now.Year
                R(2) = (.Tarif.DelayedFeeEnabled Or IgnoreDisableInTarif) And DF.Enabled And Not PromiseOn And Not .UserWithoutDelayedFee And (Not (DF.DelayedFeeOnlyOneInMonth And UsedThisMonth) Or IamAdmin)
                R(3) = PromiseOn
                If PromiseOn Then R(7) = .DelayedPayStartIn.AddMinutes(.DelayedFeeLen).ToString
                R(16) = Math.Round(If(DF.CashFromDays, GetAutoPromisePaySum(USR, 0, False, 0, .BlockedWithNoMoney), CDec(DF.DelayedFeeAddMoney)), 2, MidpointRounding.AwayFromZero)
                R(8) = DF.DelayedFeeCost
                'Reservation
                Dim Rsv As Settings.ReservingInfo = .Tarif.Reserving
                Dim ReservOn As Boolean = IsReserving(USR)
                Dim StartsThisYear As Integer = 0
                If Not IsNothing(.ReservStartsPerYear) Then StartsThisYear = .ReservStartsPerYear.FindAll(Function(D) (Now - D).TotalDays < 365).Count
                R(12) = (.Tarif.ReservingEnabled Or IgnoreDisableInTarif) And Rsv.Enabled And Not ReservOn And (.StatusON Or Rsv.StartIfBlocked) And (StartsThisYear < Rsv.MaxStartsPerYear Or IamAdmin) And Funds >= CDec(Rsv.ReservingCost)
                R(13) = ReservOn
                'Friendly access
                Dim FA As Settings.CustomServiceInfo = .Tarif.FriendlyAccess
                Dim FriendlyOn As Boolean = IsFriendlyAccess(USR)
                Dim StartsThisMonth As Integer = 0
                If Not IsNothing(.FriendlyAccessStartLog) Then StartsThisMonth = .FriendlyAccessStartLog.FindAll(Function(D) D.Month = Now.Month And D.Year = Now.Year).Count
                R(14) = FriendlyOn
                R(15) = (.Tarif.UseFriendlyAccess Or IgnoreDisableInTarif) And FA.GUID > 9999 And Not FriendlyOn And Not .StatusON And (StartsThisMonth < FA.FriendlyMaxStartCount Or IamAdmin)
            End With
            If Not NoLoop Then USR.Billing.TurboAndPromisePay = R
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return R
    End Function

    ''' <summary>
    ''' Starts a turbo (the tariff's, or TurboGUID's) for the client and takes its cost.
    ''' Forced skips the check that the turbo may start now.
    ''' </summary>
    Friend Function StartTurbo(Usr As User, Optional uid As Object = "*", Optional TurboGUID As Long = 0, Optional InitiatorGUID As Long = 0, Optional Initiator As InitiatorType = InitiatorType.Cashier, Optional Forced As Boolean = False) As Boolean
        Try
            Dim Trb As Settings.TurboInfo = If(TurboGUID > 0, FindTurboFromGUID(TurboGUID), Usr.Billing.Tarif.Turbo)
            If IsNothing(Trb) Then Return False
            If IsTurbo(Usr) Then Return False
            If Not Forced AndAlso Not CBool(GetTurboAndPromisePay(Usr, Initiator <> InitiatorType.Client)(0)) Then Return False
            If Trb.TurboCost <> 0 Then AddCash(Usr, -CDec(Trb.TurboCost), False, False, Trb.Name, False, Nothing, True)
            Usr.Billing.TurboGUID = Trb.GUID
            Usr.Billing.TurboLen = CInt(Trb.TurboLen)
            Usr.Billing.TurboStartIn = Now
            Usr.Billing.NeedToUpdateSpeedLimits = True
            WriteActionLog(InitiatorAction.ClientEdited, Initiator, InitiatorGUID, Usr.Autorize.ShortGUID, Trb.GUID, Usr.Autorize.Client, Trb.Name, "1")
            WaitNewCash(Usr)
            Return True
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Ends the client's turbo.
    ''' </summary>
    Friend Function StopTurbo(Usr As User, Optional InitiatorGUID As Long = 0, Optional Initiator As InitiatorType = InitiatorType.Cashier, Optional Forced As Boolean = False) As Boolean
        Try
            If Not IsTurbo(Usr) And Not Forced Then Return False
            Dim TrbGUID = Usr.Billing.TurboGUID
            Usr.Billing.TurboStartIn = Nothing
            Usr.Billing.TurboGUID = 0
            Usr.Billing.NeedToUpdateSpeedLimits = True
            WriteActionLog(InitiatorAction.ClientEdited, Initiator, InitiatorGUID, Usr.Autorize.ShortGUID, TrbGUID, Usr.Autorize.Client, "", "0")
            WaitNewCash(Usr)
            Return True
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' The sum an automatic promised payment adds: the client's day cost times the promised
    ''' payment's length in days (or Days when given), at least what the balance is short, capped
    ''' by MaxAutoSumm when that is set.
    ''' </summary>
    Friend Function GetAutoPromisePaySum(Usr As User, Optional Days As Single = 0, Optional WithBalance As Boolean = False, Optional MinSumm As Decimal = 0, Optional Blocked As Boolean = False) As Decimal
        Try
            Dim DF As Settings.DelayedFeeInfo = Usr.Billing.Tarif.DelayedFee
            If Days <= 0 Then Days = CSng(DF.DelayedFeeLen2(Usr) / 1440)
            Dim Summ As Decimal = CDec(GetDayCost(Usr)) * CDec(Math.Max(1, Math.Ceiling(Days)))
            Dim Lack As Decimal = -(CDec(Usr.Billing.Money) + CDec(Usr.Billing.MyCredit))
            If (WithBalance Or Blocked) And Lack > Summ Then Summ = Lack
            If Summ < MinSumm Then Summ = MinSumm
            If DF.MaxAutoSumm > 0 And Summ > CDec(DF.MaxAutoSumm) Then Summ = CDec(DF.MaxAutoSumm)
            Return Math.Round(Summ, 2, MidpointRounding.AwayFromZero)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Starts a promised payment (the tariff's, or DelayedPayGUID's): its sum is added to the
    ''' balance and its cost taken. AddMoney, when above 0, is the sum (an automatic credit of the
    ''' fee monitor). Forced skips the check that it may start now.
    ''' </summary>
    Friend Function StartPromisePay(Usr As User, Optional uid As Object = "*", Optional Forced As Boolean = False, Optional DelayedPayGUID As Long = 0, Optional IsAuto As Boolean = False, Optional Quiet As Boolean = False, Optional InitiatorGUID As Long = 0, Optional Initiator As InitiatorType = InitiatorType.Cashier, Optional AddMoney As Decimal = 0, Optional FromFee As Boolean = False) As Boolean
        Try
            Dim DF As Settings.DelayedFeeInfo = If(DelayedPayGUID > 0, FindDelayedPayFromGUID(DelayedPayGUID), Usr.Billing.Tarif.DelayedFee)
            If IsNothing(DF) Then Return False
            If IsPromisedPay(Usr) Then Return False
            If Not Forced AndAlso Not IsAuto AndAlso Not CBool(GetTurboAndPromisePay(Usr, Initiator <> InitiatorType.Client)(2)) Then Return False
            Dim Summ As Decimal = If(AddMoney > 0, AddMoney, If(DF.CashFromDays, GetAutoPromisePaySum(Usr, 0, False, 0, Usr.Billing.BlockedWithNoMoney), CDec(DF.DelayedFeeAddMoney)))
            Usr.Billing.ThisIsStartDelayedFee = True
            Usr.Billing.DelayedFeeGUID = DF.GUID
            Usr.Billing.DelayedPayStartIn = Now
            Usr.Billing.DelayedPayPrevStart = Now
            Usr.Billing.DelayedFeeLen = CInt(DF.DelayedFeeLen2(Usr))
            Usr.Billing.DelayedPayPrevSize = CSng(Summ)
            Usr.Billing.PayedAfterDelayedFee = 0
            If Summ <> 0 Then AddCash(Usr, Summ, False, False, DF.Name, False, Nothing, Quiet)
            If DF.DelayedFeeCost <> 0 Then AddCash(Usr, -CDec(DF.DelayedFeeCost), False, False, DF.Name, False, Nothing, True)
            Usr.Billing.ThisIsStartDelayedFee = False
            WriteActionLog(If(IsAuto, InitiatorAction.ClientAutoPromisedPay, InitiatorAction.ClientEdited), Initiator, InitiatorGUID, Usr.Autorize.ShortGUID, DF.GUID, Usr.Autorize.Client, CStr(Summ), "1")
            ProcessUserState(Usr)
            Return True
        Catch ex As Exception
            Usr.Billing.ThisIsStartDelayedFee = False
            ErrorToLog(ex)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Ends the client's promised payment; with GetBack the sum it added is taken back from the
    ''' balance.
    ''' </summary>
    Friend Sub StopPromisePay(Usr As User, GetBack As Boolean, Optional Forced As Boolean = False, Optional InitiatorGUID As Long = 0, Optional Initiator As InitiatorType = InitiatorType.Cashier, Optional Quiet As Boolean = False)
        Try
            If Not IsPromisedPay(Usr) And Not Forced Then Exit Sub
            Dim DFGUID = Usr.Billing.DelayedFeeGUID
            If GetBack And Usr.Billing.DelayedPayPrevSize <> 0 And Not Usr.Billing.NoReturnMoneyWithCancelDelayedFee Then
                AddCash(Usr, -CDec(Usr.Billing.DelayedPayPrevSize), False, False, Usr.Billing.Tarif.DelayedFee.Name, False, Nothing, Quiet)
            End If
            Usr.Billing.DelayedPayStartIn = Nothing
            Usr.Billing.DelayedFeeGUID = 0
            Usr.Billing.LastDelayedFeeTime = Now
            WriteActionLog(InitiatorAction.ClientEdited, Initiator, InitiatorGUID, Usr.Autorize.ShortGUID, DFGUID, Usr.Autorize.Client, "", "0")
            ProcessUserState(Usr)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' After a balance change: a client with automatic promised payment whose funds went below
    ''' zero gets one.
    ''' </summary>
    Friend Sub CheckAutoPromisedPay(Usr As User)
        Try
            If Not Usr.Billing.AutoPromisePay Or Not MyParams.AllowAutoCredit Then Exit Sub
            If IsPromisedPay(Usr) Then Exit Sub
            If CDec(Usr.Billing.Money) + CDec(Usr.Billing.MyCredit) >= 0 Then Exit Sub
            StartPromisePay(Usr, "*", False, 0, True, False, 0, InitiatorType.Auto, 0, False)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Puts the client on a reservation (the tariff's, or ReservingGUID's) and takes its cost.
    ''' </summary>
    Friend Function StartReservation(Usr As User, Optional ReservingGUID As Long = 0, Optional InitiatorGUID As Long = 0, Optional Initiator As InitiatorType = InitiatorType.Cashier) As Boolean
        Try
            Dim Rsv As Settings.ReservingInfo = If(ReservingGUID > 0, FindReservationFromGUID(ReservingGUID), Usr.Billing.Tarif.Reserving)
            If IsNothing(Rsv) Then Return False
            If IsReserving(Usr) Then Return False
            If Initiator <> InitiatorType.Auto AndAlso Not CBool(GetTurboAndPromisePay(Usr, Initiator <> InitiatorType.Client)(12)) Then Return False
            If Rsv.ReservingCost <> 0 Then AddCash(Usr, -CDec(Rsv.ReservingCost), False, False, Rsv.Name, False, Nothing, True)
            Usr.Billing.ReservingParentGUID = Rsv.GUID
            Usr.Billing.ReservationStart = Now
            Usr.Billing.ReservationChangeTime = Now
            If IsNothing(Usr.Billing.ReservStartsPerYear) Then Usr.Billing.ReservStartsPerYear = New List(Of Date)
            Usr.Billing.ReservStartsPerYear.Add(Now)
            WriteActionLog(InitiatorAction.ReservationStart, Initiator, InitiatorGUID, Usr.Autorize.ShortGUID, Rsv.GUID, Usr.Autorize.Client, Rsv.Name, "")
            ProcessUserState(Usr)
            WaitNewCash(Usr)
            Return True
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Ends the client's reservation.
    ''' </summary>
    Friend Function StopReservation(Usr As User, Optional InitiatorGUID As Long = 0, Optional Initiator As InitiatorType = InitiatorType.Cashier) As Boolean
        Try
            If Not IsReserving(Usr) Then Return False
            Dim RsvGUID = Usr.Billing.ReservingParentGUID
            Usr.Billing.ReservingParentGUID = 0
            Usr.Billing.ReservationChangeTime = Now
            WriteActionLog(InitiatorAction.ReservationStop, Initiator, InitiatorGUID, Usr.Autorize.ShortGUID, RsvGUID, Usr.Autorize.Client, "", "")
            ProcessUserState(Usr)
            WaitNewCash(Usr)
            Return True
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' True while the client's friendly access runs: started less than its period (minutes)
    ''' ago.
    ''' </summary>
    Friend Function IsFriendlyAccess(Usr As User) As Boolean
        If IsNothing(Usr) Then Return False
        Return Usr.Billing.IsFriendlyAccess
    End Function

    ''' <summary>
    ''' Starts the tariff's friendly access for a stopped client.
    ''' </summary>
    Friend Function StartFriendlyAccess(Usr As User, Optional CheckAllowed As Boolean = True, Optional InitiatorGUID As Long = 0, Optional Initiator As InitiatorType = InitiatorType.Cashier) As Boolean
        Try
            Dim FA As Settings.CustomServiceInfo = Usr.Billing.Tarif.FriendlyAccess
            If CheckAllowed AndAlso Not CBool(GetTurboAndPromisePay(Usr, False)(15)) Then Return False
            Usr.Billing.FriendlyAccessLastStarted = Now
            Usr.Billing.FriendlyAccessPrevPeriod = FA.FriendlyPeriod
            Usr.Billing.LastFriendlyAccess = FA.GUID
            If IsNothing(Usr.Billing.FriendlyAccessStartLog) Then Usr.Billing.FriendlyAccessStartLog = New List(Of Date)
            Usr.Billing.FriendlyAccessStartLog.Add(Now)
            Usr.Billing.NeedToUpdateSpeedLimits = True
            WriteActionLog(InitiatorAction.ClientServiceEnableOrDisable, Initiator, InitiatorGUID, Usr.Autorize.ShortGUID, FA.GUID, Usr.Autorize.Client, "1", FA.Name)
            ProcessUserState(Usr)
            Return True
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Ends the client's friendly access (Auto: its period ran out).
    ''' </summary>
    Friend Function StopFriendlyAccess(Usr As User, Optional UpdateState As Boolean = True, Optional InitiatorGUID As Long = 0, Optional Initiator As InitiatorType = InitiatorType.Cashier, Optional Auto As Boolean = False) As Boolean
        Try
            Dim FAGUID = Usr.Billing.LastFriendlyAccess
            If Not Auto Then Usr.Billing.FriendlyAccessPrevPeriod = 0
            Usr.Billing.NeedToUpdateSpeedLimits = True
            WriteActionLog(InitiatorAction.ClientServiceEnableOrDisable, Initiator, InitiatorGUID, Usr.Autorize.ShortGUID, FAGUID, Usr.Autorize.Client, "0", "")
            If UpdateState Then ProcessUserState(Usr)
            Return True
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Adds the archive tariff at the end of the tariff list when there is none.
    ''' </summary>
    Friend Sub AddArchive()
        Try
            If Not IsNothing(FindIndexCore.FindArchiveIndex()) Then Exit Sub
            Dim Arch As New Settings.TarifInfo(Strings(170), 0, "0", Settings.TarifInfo.TariffPaymentType.Everyday, False, 0, False, 0D)
            Arch.Archive = True
            Arch.GUID = 0
            MyParams.Tarifs.Add(Arch)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the archive tariff last in the tariff list.
    ''' </summary>
    Friend Sub CheckArchivePos()
        Try
            Dim Arch = FindIndexCore.FindArchiveIndex()
            If IsNothing(Arch) Then Exit Sub
            Dim a As Integer = MyParams.Tarifs.IndexOf(Arch)
            If a > -1 And a <> MyParams.Tarifs.Count - 1 Then
                MyParams.Tarifs.RemoveAt(a)
                MyParams.Tarifs.Add(Arch)
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Moves the client to the archive tariff (no fee for the change).
    ''' </summary>
    Friend Sub MoveToArchive(Usr As User, Initiator As InitiatorType, Optional InitiatorGUID As Long = 0)
        Try
            Dim Arch = FindIndexCore.FindArchiveIndex()
            If IsNothing(Arch) Then AddArchive() : Arch = FindIndexCore.FindArchiveIndex()
            If IsNothing(Arch) OrElse Usr.Billing.Tarif.Archive Then Exit Sub
            Usr.Billing.NextTarif = 0
            Usr.Billing.SetTarif(Arch.Name, True)
            WriteActionLog(InitiatorAction.ClientRemove, Initiator, InitiatorGUID, Usr.Autorize.ShortGUID, Arch.GUID, Usr.Autorize.Client, "", "")
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns an archived client to the tariff it had before (NoCost: without the change fee).
    ''' </summary>
    Friend Sub RemoveFromArchive(Usr As User, Optional NoCost As Boolean = False, Optional Initiator As InitiatorType = InitiatorType.Cashier, Optional InitiatorGUID As Long = 0)
        Try
            If Not Usr.Billing.Tarif.Archive Or Usr.Billing.NoRemoveFromArchive Then Exit Sub
            Dim Prev = Usr.Billing.PrevTarif
            If IsNothing(Prev) OrElse Prev.Archive Then Exit Sub
            Usr.Billing.SetTarif(Prev.Name, NoCost)
            WriteActionLog(InitiatorAction.ClientRestored, Initiator, InitiatorGUID, Usr.Autorize.ShortGUID, Prev.GUID, Usr.Autorize.Client, "", "")
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns a client moved to the block tariff to the tariff it had before.
    ''' </summary>
    Friend Sub RemoveFromBlockTarif(Usr As User, Optional Initiator As InitiatorType = InitiatorType.Cashier, Optional InitiatorGUID As Long = 0)
        Try
            If Not Usr.Billing.MovedOnBlockTarif Then Exit Sub
            Dim Prev = Usr.Billing.PrevTarif
            Usr.Billing.MovedOnBlockTarif = False
            If IsNothing(Prev) OrElse Prev.GUID = NullTarif.GUID Then Exit Sub
            Usr.Billing.SetTarif(Prev.Name, True)
            WriteActionLog(InitiatorAction.ClientEdited, Initiator, InitiatorGUID, Usr.Autorize.ShortGUID, Prev.GUID, Usr.Autorize.Client, "", "")
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Gives a client a service: adds its handler (if it has none), takes the enable payment
    ''' (not with NoPay) and queues the provider's enable for TV services. Quantity above 0 sets
    ''' the pay multiplier. A service the client already has only gets the provider's enable.
    ''' </summary>
    Friend Sub ProcessServiceEnable(SVC As Settings.CustomServiceInfo, Usr As User, Optional NoPay As Boolean = False, Optional Forced As Boolean = True, Optional Initiator As InitiatorType = InitiatorType.Cashier, Optional InitiatorGUID As Long = 0, Optional ForceScripts As Boolean = False, Optional Quantity As Decimal = 0, Optional NoWaitCash As Boolean = False, Optional StartCost As Single = 0, Optional FromTariff As Settings.TarifInfo = Nothing)
        Try
            If IsNothing(SVC) Or IsNothing(Usr) Then Exit Sub
            Dim Handler As CurServiceInfo = FindIndexCore.FindServiceHandlerFromGUID(Usr, SVC.GUID)
            If IsNothing(Handler) Then
                Handler = New CurServiceInfo(Usr, SVC.GUID, Now, CStr(True), 0, Now, "", Date.MaxValue)
                If Quantity > 0 Then Handler.PayMultiplier = CSng(Quantity)
                Usr.Billing.CurServices.Add(Handler)
                If Not NoPay Then
                    Dim PaySize As Decimal = 0
                    Dim PartFee As Boolean = False
                    GetServicePayOnEnableSumm(SVC, Usr, PaySize, PartFee)
                    PaySize += CDec(If(StartCost > 0, StartCost, SVC.StartCost))
                    If PaySize <> 0 Then AddCash(Usr, -PaySize, False, False, SVC.Name, False, Nothing, True)
                End If
                ' Its next fee is planned, as the configuration read plans it for a client's services.
                BG_Fee.CheckServiceFeeExist(Usr, SVC, New List(Of Date)(Usr.Billing.DaysInLastMonthWithNegativeBallance2), New List(Of Date)(Usr.Billing.DaysInLastMonthWithPositiveBallance2))
                ' Kept at once, as a new client is: the start fee's row is already written.
                UpdateUserInDB(Usr, False, Nothing, False, True)
                WriteActionLog(InitiatorAction.ClientServiceEnableOrDisable, Initiator, InitiatorGUID, Usr.Autorize.ShortGUID, SVC.GUID, Usr.Autorize.Client, "1", SVC.Name)
            End If
            Handler.BlockedWithNoMoney = False
            If SVC.ServiceType <> Settings.CustomServiceInfo.ServiceTypeInfo.Standart Then
                SyncLock MyParams.WorkOfServices
                    MyParams.WorkOfServices.Add(New WorkWithServicesInfo(Usr, SVC, Handler, ForceScripts, False))
                End SyncLock
            End If
            If Not NoWaitCash Then WaitNewCash(Usr)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Takes a service from a client: its handler is removed and, for TV services, the
    ''' provider's disable is queued.
    ''' </summary>
    Friend Sub ProcessServiceDisable(SVC As Settings.CustomServiceInfo, Usr As User, Optional ForceScripts As Boolean = False, Optional WithLog As Boolean = True, Optional Initiator As InitiatorType = InitiatorType.Cashier, Optional InitiatorGUID As Long = 0, Optional NoReturnMoney As Boolean = False, Optional Quiet As Boolean = False, Optional NoWaitCash As Boolean = False, Optional NoWaitCash2 As Boolean = False)
        Try
            If IsNothing(SVC) Or IsNothing(Usr) Then Exit Sub
            Dim Handler As CurServiceInfo = Nothing
            For i = Usr.Billing.CurServices.Count - 1 To 0 Step -1
                If Usr.Billing.CurServices(i).DstGUID = SVC.GUID Then
                    Handler = Usr.Billing.CurServices(i)
                    Usr.Billing.CurServices.RemoveAt(i)
                End If
            Next
            If IsNothing(Handler) Then Exit Sub
            If SVC.ServiceType <> Settings.CustomServiceInfo.ServiceTypeInfo.Standart Then
                Handler.BlockedWithNoMoney = True
                SyncLock MyParams.WorkOfServices
                    MyParams.WorkOfServices.Add(New WorkWithServicesInfo(Usr, SVC, Handler, ForceScripts, True))
                End SyncLock
            End If
            If WithLog Then WriteActionLog(InitiatorAction.ClientServiceEnableOrDisable, Initiator, InitiatorGUID, Usr.Autorize.ShortGUID, SVC.GUID, Usr.Autorize.Client, "0", SVC.Name)
            If Not (NoWaitCash Or NoWaitCash2) Then WaitNewCash(Usr)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Gives a new client the services every new client gets and the services of its tariff
    ''' that start with it.
    ''' </summary>
    Friend Sub AddInitServicesForClient(Usr As User)
        Try
            AddSMSServiceForClient(Usr)
            If IsNothing(Usr.Billing.Tarif.EnterTariffServicesListGUIDs) Then Exit Sub
            For Each SrvGUID In Usr.Billing.Tarif.EnterTariffServicesListGUIDs
                Dim Srv = FindIndexCore.FindServiceIndexFromGUID(SrvGUID)
                If Not IsNothing(Srv) Then ProcessServiceEnable(Srv, Usr, False, True, InitiatorType.Auto, 0)
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

End Module
