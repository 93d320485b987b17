' Applies scheduled payments that have fallen due, first to the shared money accounts in
' MyParams.MoneyAccounts and then to each user in a snapshot of UsersArray. An ordinary entry adds
' its PaySize to the balance, queues a `moneys` INSERT through AddToSQLStack, and is then removed
' or moved forward by its period type. For each user a copy of the schedule is reordered, so
' system fees such as port pay, the tariff fee and service fees run in a set order; system entries
' then go to ProcessNewFee. If any user entry was applied, the whole pass is run again, up to five
' passes. Errors are logged per account or per user, and processing carries on with the next one.
Imports MySqlConnector

Namespace ZentaLia
Partial Class FeeMonitor

    'Обрабатываем запланированные платежи из объектов привязанных к счёту
    Friend Sub ProccessScheduledPays()
        Try
            Dim NowTariffChanged As Boolean
            ' Taken once before the loop label, so the elapsed time measured at the end covers
            ' every repeated pass.
            Dim NowStartTime As Date = Now
            Dim AllLoopedChar As Integer = 0
            Dim NowLoop As Integer = 0
            Dim NowNeedReProcess As Boolean
            ' Target of the repeat jump at the end; NowLoop counts completed passes, and
            ' NeedReProcess is cleared here on each pass.
            Label_Loop:
            Dim NeedReProcess As Boolean = False
            Dim NowWasProcessed As Boolean = False
            'Пробегаем по счетам на которых необходимо провести плановые платежи
            For MJi As Integer = MyParams.MoneyAccounts.Count - 1 To 0 Step -1
                Try
                    Dim ms = MyParams.MoneyAccounts(MJi)
                    ' Walks backwards so that removing a one-time entry does not shift the entries
                    ' still to be visited.
                    For NI As Integer = ms.ScheduledPaying.Count - 1 To 0 Step -1
                        Dim NowPayInstance = ms.ScheduledPaying(NI)
                        If IsNothing(NowPayInstance) = False Then
                            Dim NowDate As Date = Now
                            ' An account entry is applied only once it is more than 10 seconds
                            ' overdue; a later date, or one less than 10 seconds past, waits for a
                            ' later call.
                            If (NowDate - NowPayInstance.PayDate).TotalSeconds > 10 Then
                                Dim strMoneyChange = "", Summa As Single
                                Summa = NowPayInstance.PaySize
                                ' Rounds the sum in Decimal to 2 places, with halves away from
                                ' zero; for example, a balance of 200 and a PaySize of -150.5 give
                                ' 49.5.
                                ms.Money = Math.Round(CDec(Summa) + ms.Money, 2, MidpointRounding.AwayFromZero)

                                ' Forces a dot as the decimal separator, so a culture that prints
                                ' "12,5" still yields the SQL literal 12.5.
                                strMoneyChange = Summa.ToString.Replace(",", ".")
                                ' Logs the change with action id 25, the escaped comment as value1
                                ' and the balance after the change as actball; for a shared
                                ' account, the client login and the sub-id are both written as
                                ' "0".
                                AddToSQLStack("INSERT INTO `moneys` (`user_name`,`moneytime`,`cash`,`cash_name`,`value1`,`actball`,`client_login`,`actionid`,`actionsubid`,`corrected`,`basevalue`,`actionsubsubid`,`moneytype`) VALUES ('" & ms.GUID & "','" & DateToUNIXtime2(Now) & "', '" & strMoneyChange & "','" & MyParams.CurrencyName & "','" & EscapeString(NowPayInstance.Comment) & "','" & Math.Round(ms.Money, 2, MidpointRounding.AwayFromZero).ToString.Replace(",", ".") & "','" & CStr(0) & "',25, '" & "0" & "', 0, '" & strMoneyChange & "','',0);", True, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)

                                ' A daily entry moves one day from its own previous date, not from
                                ' now. A monthly entry moves by the day count of the current
                                ' month; for example, in a 28-day February, a PayDate of Feb 10
                                ' becomes Mar 10. An entry several periods behind moves by only
                                ' one period per pass.
                                Select Case NowPayInstance.PeriodType
                                    Case User.BillingInfo.ScheduledPayingPeriod.Once
                                        ms.ScheduledPaying.Remove(NowPayInstance)
                                    Case User.BillingInfo.ScheduledPayingPeriod.Dayly
                                        NowPayInstance.PayDate = NowPayInstance.PayDate.AddDays(1)
                                    Case User.BillingInfo.ScheduledPayingPeriod.Monthly
                                        Dim Amount = Date.DaysInMonth(Now.Year, Now.Month)
                                        NowPayInstance.PayDate = NowPayInstance.PayDate.AddDays(Amount)
                                End Select
                                NowWasProcessed = True
                            End If
                        End If
                    Next
                Catch ex As Exception
                    ' A failure inside one account skips that account's remaining entries for this
                    ' pass but leaves the other accounts untouched.
                    ErrorToLog(ex, "", False, False, False)
                End Try
            Next
            If NowWasProcessed = True Then NowWasProcessed = True
            Dim UsersA As New List(Of User)
            ' Works on a copy, so changes to UsersArray made while users are being processed do
            ' not disturb this loop.
            UsersA.AddRange(UsersArray)
            For i = UsersA.Count - 1 To 0 Step -1
                Dim NowUser = UsersA(i)
                Dim UserS As Boolean = False
                Try

                    'Проверяем стоит ли галочка "преплата"
                    If NowUser.Billing.Tarif.PayTime = Settings.PayTimeInfo.PreFee Then
                        Dim NegativeDays As New List(Of Date)
                        Dim PositiveDays As New List(Of Date)
                        NegativeDays.AddRange(NowUser.Billing.DaysInLastMonthWithNegativeBallance2)
                        PositiveDays.AddRange(NowUser.Billing.DaysInLastMonthWithPositiveBallance2)
                        ChangeTarifNow(NowUser, NegativeDays, PositiveDays)
                    End If

                    Dim Awght As New List(Of User.BillingInfo.ScheduledPayingInfo)
                    ' Awght is a copy of the user's schedule; it is reordered below, while
                    ' removals still act on the live list.
                    Awght.AddRange(NowUser.Billing.ScheduledPaying)

                    Try
                        For KI = Awght.Count - 1 To 0 Step -1
                            Dim nInfo = Awght(KI)
                            If IsNothing(nInfo) = False Then
                                ' While any entry is dated at or before the planned disable time
                                ' of the personal fee, the reset below is skipped, so the personal
                                ' algorithm stays in force until those entries have run.
                                If (nInfo.PayDate - NowUser.Billing.PersonalFeeDisableTime).TotalSeconds <= 0 And NowUser.Billing.PersonalFeePlaneDisable = True Then GoTo SkipFeeAlgoritm
                            End If
                        Next
                    Catch ex As Exception
                        ErrorToLog(ex, "", True, False, False)
                    End Try

                    If NowUser.Billing.PersonalFeeAlgoritm > 0 Then
                        If NowUser.Billing.PersonalFeePlaneDisable = True Then
                            ' Once the planned disable time has passed, the personal fee algorithm
                            ' falls back to AsInTariff.
                            If (NowUser.Billing.PersonalFeeDisableTime - Now).TotalSeconds < 0 Then NowUser.Billing.PersonalFeeAlgoritm = User.BillingInfo.PersonalFeeOrCreditAlgoritmType.AsInTariff
                        End If
                    End If
SkipFeeAlgoritm:

                    Try
                        For KI = Awght.Count - 1 To 0 Step -1
                            Dim nInfo = Awght(KI)
                            If IsNothing(nInfo) = False Then
                                ' Same rule as for the fee: an entry dated at or before the credit
                                ' disable time keeps the personal credit algorithm in place.
                                If (nInfo.PayDate - NowUser.Billing.PersonalCreditDisableTime).TotalSeconds <= 0 And NowUser.Billing.PersonalCreditPlaneDisable = True Then GoTo SkipCreditAlgoritm
                            End If
                        Next
                    Catch ex As Exception
                        ErrorToLog(ex, "", True, False, False)
                    End Try

                    If NowUser.Billing.PersonalCreditAlgoritm > 0 Then
                        If NowUser.Billing.PersonalCreditPlaneDisable = True Then
                            If (NowUser.Billing.PersonalCreditDisableTime - Now).TotalSeconds < 0 Then NowUser.Billing.PersonalCreditAlgoritm = User.BillingInfo.PersonalFeeOrCreditAlgoritmType.AsInTariff
                        End If
                    End If
SkipCreditAlgoritm:

                    ' Payment processing for this user starts only if some entry is more than 10
                    ' seconds overdue; otherwise control jumps to L2.
                    For MJi As Integer = NowUser.Billing.ScheduledPaying.Count - 1 To 0 Step -1
                        Dim NowPayInstance = NowUser.Billing.ScheduledPaying(MJi)
                        If IsNothing(NowPayInstance) = False Then
                            Dim NowDate As Date = Now
                            If (NowDate - NowPayInstance.PayDate).TotalSeconds > 10 Then
                                GoTo L1
                            End If
                        End If
                    Next
                    GoTo L2
L1:

                    'Пробегаем по счетам на которых необходимо провести плановые платежи
                    Dim i2 As Integer = NowUser.Billing.ScheduledPaying.Count - 1

                    NowTariffChanged = False
                    Dim RemovedFromSPaying As Boolean = False
                    ' The walk at the end goes from the last index down, so the entries at the end
                    ' are applied first. PortPay entries are moved to the last slot and tariff
                    ' ProcessFee entries to the second-to-last slot. For example, [TariffFee,
                    ' PortPay, X] becomes [X, TariffFee, PortPay], which is applied as PortPay,
                    ' then TariffFee, then X.
                    For KI = Awght.Count - 1 To 0 Step -1
                        Dim nInfo = Awght(KI)
                        If IsNothing(nInfo) = False Then
                            'Пустая инфо
                            If nInfo.IsSystemPayment = True Then
                                If nInfo.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.PortPay Then
                                    If KI <> Awght.Count - 1 Then
                                        Dim ninOneA = Awght(KI)
                                        Awght.RemoveAt(KI)
                                        Awght.Add(ninOneA)
                                    End If
                                ElseIf nInfo.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.ProcessFee And nInfo.SystemPayInitializer = User.BillingInfo.ScheduledPayingServiceInitializer.Tariff Then
                                    If KI <> Awght.Count - 2 Then
                                        Dim ninOneA = Awght(KI)
                                        Awght.RemoveAt(KI)
                                        Dim kmo As Integer = Awght.Count - 1
                                        If kmo < 0 Then kmo = 0
                                        ' After the removal, inserting at Count-1 puts the entry
                                        ' just before the current last element; on an empty list
                                        ' the index is clamped to 0.
                                        Awght.Insert(kmo, ninOneA)
                                    End If
                                End If
                            End If
                        End If
                    Next
                    ' Position of the first entry started by a service, or 0 if there is none;
                    ' service fees are moved here below.
                    Dim IndexOfFirstService As Integer = 0
                    For mk = 0 To Awght.Count - 1
                        If IsNothing(Awght(mk)) = False Then
                            If Awght(mk).SystemPayInitializer = User.BillingInfo.ScheduledPayingServiceInitializer.Service Then
                                IndexOfFirstService = mk
                                Exit For
                            End If
                        End If
                    Next
                    Try
                        ' Stops one short of the end, so the last slot, which the earlier
                        ' reordering gives to PortPay, is not examined. A result above -1 from the
                        ' index lookup counts as found.
                        For MJi As Integer = 0 To Awght.Count - 2

                            'Пустая инфо
                            Dim NowPayInstance = Awght(MJi)
                            If IsNothing(NowPayInstance) = False Then
                                If NowPayInstance.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.ProcessFee And NowPayInstance.SystemPayInitializer = User.BillingInfo.ScheduledPayingServiceInitializer.Service Then
                                    Dim serv = FindServiceIndexFromGUID(NowPayInstance.DstGUID)
                                    If IsNothing(serv) = False Then
                                        Dim rootServiceFee As Integer = FindServiceIndexInScheduledPayListFromGUID(Awght, serv.RootService)
                                        ' If the root service's fee sits at a lower index, this
                                        ' fee is moved to IndexOfFirstService; in the descending
                                        ' walk, a lower index means it is applied later.
                                        If rootServiceFee > -1 And rootServiceFee < MJi Then
                                            Dim NowPayInstance3 = Awght(MJi)
                                            Awght.RemoveAt(MJi)
                                            Awght.Insert(IndexOfFirstService, NowPayInstance3)
                                        End If
                                        For l = 0 To serv.RootService2.Count - 1
                                            rootServiceFee = FindServiceIndexInScheduledPayListFromGUID(Awght, serv.RootService2(l))
                                            ' Fees of the services listed in RootService2 that sit
                                            ' above this entry are moved to IndexOfFirstService as
                                            ' well.
                                            If rootServiceFee > -1 And rootServiceFee > MJi Then
                                                Dim NowPayInstance9 = Awght(rootServiceFee)
                                                Awght.RemoveAt(rootServiceFee)
                                                Awght.Insert(IndexOfFirstService, NowPayInstance9)
                                            End If
                                        Next
                                    End If
                                End If
                            End If
                        Next
                        For MJi As Integer = 0 To Awght.Count - 1

                            'Пустая инфо
                            Dim NowPayInstance = Awght(MJi)
                            If IsNothing(NowPayInstance) = False Then
                                If NowPayInstance.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.ProcessFee And NowPayInstance.SystemPayInitializer = User.BillingInfo.ScheduledPayingServiceInitializer.Service Then
                                    Dim serv = FindServiceIndexFromGUID(NowPayInstance.DstGUID)
                                    If IsNothing(serv) = False Then
                                        ' Fees of services marked BlockWithClient go to index 0,
                                        ' so they are applied last in the descending walk.
                                        If serv.BlockWithClient = True Then
                                            Dim NowPayInstance3 = Awght(MJi)
                                            Awght.RemoveAt(MJi)
                                            Awght.Insert(0, NowPayInstance3)
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                    Dim RemovedFromSPaying2 As Boolean = False
                    For MJi As Integer = i2 To 0 Step -1

                        'Пустая инфо
                        Dim NowPayInstance = Awght(MJi)
                        If IsNothing(NowPayInstance) = False Then
                            Dim NowDate As Date = Now
                            ' Once triggered, the walk applies every entry whose date is now or
                            ' earlier, not only those more than 10 seconds overdue.
                            If (NowDate - NowPayInstance.PayDate).TotalSeconds >= 0 Then
                                UserS = True
                                ' NoUpdateInRemote stays set for this user until the separate Try
                                ' at the end of the user's iteration clears it.
                                NowUser.Billing.NoUpdateInRemote = True
                                If NowPayInstance.IsSystemPayment = True Then
                                    NowUser.Billing.NowProcessPayments = True
                                End If
                                ProcessUserState(NowUser)
                                NowTariffChanged = True
                                ' Any applied entry requests another full pass, so entries that
                                ' are still overdue after being moved forward are caught up,
                                ' within the five-pass limit.
                                NeedReProcess = True

                                If NowPayInstance.IsSystemPayment = True Then

                                    Try
                                        ' A system entry is taken out of the live list before
                                        ' ProcessNewFee runs; it is not moved forward here.
                                        NowUser.Billing.ScheduledPaying.Remove(NowPayInstance)
                                        Dim DaysInLastMonthWithNegativeBalance2 As New List(Of Date)
                                        Dim DaysInLastMonthWithPositiveBalance2 As New List(Of Date)

                                        DaysInLastMonthWithNegativeBalance2.AddRange(NowUser.Billing.DaysInLastMonthWithNegativeBallance2)
                                        DaysInLastMonthWithPositiveBalance2.AddRange(NowUser.Billing.DaysInLastMonthWithPositiveBallance2)

                                        ' The fourth argument counts from the end of the walk; for
                                        ' example, with i2 = 3, MJi = 3 gives 0 and MJi = 2 gives
                                        ' 1.
                                        ProcessNewFee(NowPayInstance, DaysInLastMonthWithNegativeBalance2, DaysInLastMonthWithPositiveBalance2, i2 - MJi, False, True, 0, False, False, 0, False, False, False, False, False)

                                    Catch ex As Exception
                                        ErrorToLog(ex, "", True, False, False)
                                    End Try
                                    ' Cleared after the inner Try, so the flag is reset even when
                                    ' ProcessNewFee throws.
                                    NowUser.Billing.NowProcessPayments = False

                                Else
                                    WaitNewCash(NowUser)

                                    Dim strMoneyChange = "", Summa As Single
                                    Summa = NowPayInstance.PaySize
                                    SendMoneyOfDay(NowUser)
                                    NowUser.Billing.LastChangeMoneyComment = NowPayInstance.Comment
                                    ' Adds in Decimal, rounds to 2 places, and stores the result
                                    ' back as Single.
                                    NowUser.Billing.Money = CSng(Math.Round(CDec(Summa) + CDec(NowUser.Billing.Money), 2, MidpointRounding.AwayFromZero))

                                    strMoneyChange = Summa.ToString.Replace(",", ".")
                                    ' For a user, the row is keyed by MoneyAccountOrShortGUID,
                                    ' carries the escaped ShortGUID as the client login and the
                                    ' tariff GUID as actionsubid.
                                    AddToSQLStack("INSERT INTO `moneys` (`user_name`,`moneytime`,`cash`,`cash_name`,`value1`,`actball`,`client_login`,`actionid`,`actionsubid`,`corrected`,`basevalue`,`actionsubsubid`,`moneytype`) VALUES ('" & NowUser.Autorize.MoneyAccountOrShortGUID & "','" & DateToUNIXtime2(Now) & "', '" & strMoneyChange & "','" & MyParams.CurrencyName & "','" & EscapeString(NowPayInstance.Comment) & "','" & Math.Round(CDec(NowUser.Billing.Money), 2, MidpointRounding.AwayFromZero).ToString.Replace(",", ".") & "','" & EscapeString(NowUser.Autorize.ShortGUID) & "',25, '" & NowUser.Billing.Tarif.GUID & "', 0, '" & strMoneyChange & "','',0);", True, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)

                                    Select Case NowPayInstance.PeriodType
                                        Case User.BillingInfo.ScheduledPayingPeriod.Once
                                            NowUser.Billing.ScheduledPaying.Remove(NowPayInstance)
                                        Case User.BillingInfo.ScheduledPayingPeriod.Dayly
                                            NowPayInstance.PayDate = NowPayInstance.PayDate.AddDays(1)
                                        Case User.BillingInfo.ScheduledPayingPeriod.Monthly
                                            Dim Amount = Date.DaysInMonth(Now.Year, Now.Month)
                                            NowPayInstance.PayDate = NowPayInstance.PayDate.AddDays(Amount)
                                    End Select
                                    NowNeedReProcess = True
                                End If
                            End If
                        Else
                            ' A Nothing in the copy is checked against the live list at the same
                            ' index; only a Nothing there is removed, and that triggers the fee
                            ' re-checks below.
                            NowPayInstance = NowUser.Billing.ScheduledPaying(MJi)
                            If IsNothing(NowPayInstance) Then
                                RemovedFromSPaying = True
                                NowUser.Billing.ScheduledPaying.RemoveAt(MJi)
                            End If
                        End If
                    Next

                    If RemovedFromSPaying = True Then
                        Dim DaysInLastMonthWithNegativeBalance2 As New List(Of Date)
                        Dim DaysInLastMonthWithPositiveBalance2 As New List(Of Date)

                        DaysInLastMonthWithNegativeBalance2.AddRange(NowUser.Billing.DaysInLastMonthWithNegativeBallance2)
                        DaysInLastMonthWithPositiveBalance2.AddRange(NowUser.Billing.DaysInLastMonthWithPositiveBallance2)

                        ' After empty entries are removed, the tariff fee, promised fee and turbo
                        ' fee are re-checked against copies of the day lists, and then the stop
                        ' date is recalculated.
                        BG_Fee.CheckTariffFeeExist(NowUser, DaysInLastMonthWithNegativeBalance2, DaysInLastMonthWithPositiveBalance2, False, False, Date.MinValue, Nothing, False, False, Nothing, False, False)

                        BG_Fee.CheckPromisedFee(NowUser, DaysInLastMonthWithNegativeBalance2, DaysInLastMonthWithPositiveBalance2, False)

                        BG_Fee.CheckTurboFee(NowUser, DaysInLastMonthWithNegativeBalance2, DaysInLastMonthWithPositiveBalance2, False)
                        ProcessStopDate(NowUser, Now)

                    End If
L2:

                    'Проверяем стоит ли галочка "постоплата"
                    If NowUser.Billing.Tarif.PayTime = Settings.PayTimeInfo.PostFee Then
                        Dim NegativeDays As New List(Of Date)
                        Dim PositiveDays As New List(Of Date)
                        NegativeDays.AddRange(NowUser.Billing.DaysInLastMonthWithNegativeBallance2)
                        PositiveDays.AddRange(NowUser.Billing.DaysInLastMonthWithPositiveBallance2)
                        ChangeTarifNow(NowUser, NegativeDays, PositiveDays)
                    End If

                    ' Sets ShortCycle when payments were applied for this user.
                    If NowTariffChanged = True Then ShortCycle = True

                Catch ex As Exception
                    ErrorToLog(ex, "", True, False, False)
                End Try
                Try
                    ' Runs in its own Try, so the flag is cleared even after an error in the
                    ' user's processing.
                    NowUser.Billing.NoUpdateInRemote = False
                Catch ex As Exception
                    ErrorToLog(ex, "", True, False, False)
                End Try
            Next
            UsersA.Clear()
            UsersA = Nothing
            AllLoopedChar += 1
            If NeedReProcess = True Then
                NowLoop += 1
                ' After five passes with pending work, the method stops; anything still overdue
                ' waits for the next call.
                If NowLoop < 5 Then GoTo Label_Loop
            End If

            Dim NowStopTime As Date = Now

            ' Wall-clock seconds for the whole run, including all repeated passes.
            Dim NowExecTime As Single = CSng((NowStopTime - NowStartTime).TotalSeconds())
            Dim str As String = ""


        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub
End Class
End Namespace
