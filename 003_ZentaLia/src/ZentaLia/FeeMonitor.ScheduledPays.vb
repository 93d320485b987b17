' Applies every scheduled payment that is more than 10 seconds overdue, first to the shared money
' accounts in MyParams and then to each user's billing. For users, the method also updates tariffs
' and expires personal fee and credit overrides, then reorders a copy of the schedule so dependent
' service fees run in a set order. Each due system payment goes to ProcessNewFee, and each plain
' top-up credits the balance and queues a row in `moneys`. The sweep repeats up to five times
' while user payments keep firing. When no user payment fired, at most once an hour it tries to
' unblock users whose balance now covers a day's cost.
Namespace ZentaLia
Partial Class FeeMonitor

    Friend Sub ProccessScheduledPays()
        Try
            Dim returnb As Boolean
            Dim ts As Date = Now
            ' The pass counter only grows; nothing reads it. consequently_fails counts passes in
            ' which a user payment fired and caps the Do loop at five passes.
            Dim epoh As Integer = 0
            Dim consequently_fails As Integer = 0
            Do
                ' Only the user section sets dosleep, so overdue money-account payments alone
                ' never cause another pass.
                Dim dosleep As Boolean = False
                Dim ret_moneyacc As Boolean = False
                ' Accounts and their schedules are walked from the end so that removing a one-off
                ' entry does not shift entries not yet visited.
                For i1 As Integer = MyParams.MoneyAccounts.Count - 1 To 0 Step -1
                    ' Each account has its own Try, so an exception on one account is logged and
                    ' the next account is still processed.
                    Try
                        Dim acc = MyParams.MoneyAccounts(i1)
                        For i2 As Integer = acc.ScheduledPaying.Count - 1 To 0 Step -1
                            Dim item__ = acc.ScheduledPaying(i2)
                            If IsNothing(item__) = False Then
                                ' An entry is due only once it is more than 10 seconds past
                                ' PayDate; an entry at exactly PayDate + 10 s waits for a later
                                ' call.
                                If (Now - item__.PayDate).TotalSeconds > 10 Then
                                    Dim income As String = ""
                                    Dim _value As Single = item__.PaySize
                                    ' The sum is computed in Decimal and rounded to 2 places away
                                    ' from zero, so 1 + 0.125 becomes 1.13 rather than carrying
                                    ' Single noise.
                                    acc.Money = System.Math.Round(CDec(_value) + acc.Money, 2, MidpointRounding.AwayFromZero)
                                    ' The comma is swapped for a point so the SQL literal is valid
                                    ' when the current culture uses a decimal comma, e.g. "12,5"
                                    ' becomes "12.5".
                                    income = _value.ToString.Replace(",", ".")
                                    ' The account GUID goes into user_name, client_login is '0'
                                    ' and actionid is 25; the post-payment balance is written to
                                    ' actball.
                                    AddToSQLStack("INSERT INTO `moneys` (`user_name`,`moneytime`,`cash`,`cash_name`,`value1`,`actball`,`client_login`,`actionid`,`actionsubid`,`corrected`,`basevalue`,`actionsubsubid`,`moneytype`) VALUES " &
"('" & CStr(acc.GUID) & "','" & DateToUNIXtime2(Now) & "', '" & income & "','" & MyParams.CurrencyName & "','" & EscapeString(item__.Comment) & "','" & Math.Round(acc.Money, 2, MidpointRounding.AwayFromZero).ToString.Replace(",", ".") & "','" & 0 & "',25, '0', 0, '" & income & "','',0);",
                                                  True, "-1", PaymentTypeID.BusinessRU, Nothing, False)
                                    ' One-off entries leave the live list, while recurring entries
                                    ' stay and have their PayDate pushed forward, so they fire
                                    ' again only after the new date.
                                    Select Case item__.PeriodType
                                        Case User.BillingInfo.ScheduledPayingPeriod.Once
                                            acc.ScheduledPaying.Remove(item__)
                                        Case User.BillingInfo.ScheduledPayingPeriod.Dayly
                                            item__.PayDate = item__.PayDate.AddDays(1)
                                        Case User.BillingInfo.ScheduledPayingPeriod.Monthly
                                            ' The step uses the length of the current month, not
                                            ' the month of PayDate: a payment processed during a
                                            ' 30-day month moves forward exactly 30 days.
                                            Dim daysinmonth As Integer = Date.DaysInMonth(Now.Year, Now.Month)
                                            item__.PayDate = item__.PayDate.AddDays(daysinmonth)
                                    End Select
                                    ret_moneyacc = True
                                End If
                            End If
                        Next
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                Next
                ''''rabota s akauntami
                If ret_moneyacc Then ret_moneyacc = True
                ''''Rabota s usercami
                Dim usercopy = New List(Of User)
                usercopy.AddRange(UsersArray)
                For ii = usercopy.Count - 1 To 0 Step -1
                    Dim objUser = usercopy(ii)
                    Dim unused As Boolean = False
                    Try
                        ' Pre-paid tariffs are switched before any scheduled payment is applied;
                        ' post-paid ones are switched after, at v1.
                        If objUser.Billing.Tarif.PayTime = PayTimeInfo.PreFee Then
                            Dim _PrevDays As New List(Of Date), _NextDays As New List(Of Date)
                            ' The day lists are copied into fresh lists before being handed on, so
                            ' the callee receives its own List instances.
                            _PrevDays.AddRange(objUser.Billing.DaysInLastMonthWithNegativeBallance2)
                            _NextDays.AddRange(objUser.Billing.DaysInLastMonthWithPositiveBallance2)
                            ChangeTarifNow(objUser, _PrevDays, _NextDays)
                        End If

                        ' sps is a snapshot of the schedule. It is reordered below, while removals
                        ' act on the live ScheduledPaying list.
                        Dim sps = New List(Of User.BillingInfo.ScheduledPayingInfo)
                        sps.AddRange(objUser.Billing.ScheduledPaying)
                        Try
                            ' If any scheduled entry falls on or before PersonalFeeDisableTime
                            ' while a planned disable is set, the fee-override expiry below is
                            ' skipped for this pass.
                            For ixi = sps.Count - 1 To 0 Step -1
                                Dim item = sps(ixi)
                                If IsNothing(item) = False Then
                                    If ((item.PayDate - objUser.Billing.PersonalFeeDisableTime).TotalSeconds <= 0) = True And objUser.Billing.PersonalFeePlaneDisable Then
                                        GoTo skipFeeCheck
                                    End If
                                End If
                            Next
                        Catch ex As Exception
                            ErrorToLog(ex, "", True, False, False)
                        End Try
                        ' A personal fee algorithm above zero reverts to AsInTariff once its
                        ' planned disable time has passed.
                        If objUser.Billing.PersonalFeeAlgoritm > 0 Then
                            If objUser.Billing.PersonalFeePlaneDisable Then
                                If (objUser.Billing.PersonalFeeDisableTime - Now).TotalSeconds < 0 Then
                                    objUser.Billing.PersonalFeeAlgoritm = User.BillingInfo.PersonalFeeOrCreditAlgoritmType.AsInTariff
                                End If
                            End If
                        End If
skipFeeCheck:

                        Try
                            ' This mirrors the fee check above for the personal credit override
                            ' and its disable time.
                            For ixi = sps.Count - 1 To 0 Step -1
                                Dim item = sps(ixi)
                                If IsNothing(item) = False Then
                                    If ((item.PayDate - objUser.Billing.PersonalCreditDisableTime).TotalSeconds <= 0) = True And objUser.Billing.PersonalCreditPlaneDisable Then
                                        GoTo skipCreditCheck
                                    End If
                                End If
                            Next
                        Catch ex As Exception
                            ErrorToLog(ex, "", True, False, False)
                        End Try
                        If objUser.Billing.PersonalCreditAlgoritm > 0 Then
                            If objUser.Billing.PersonalCreditPlaneDisable Then
                                If (objUser.Billing.PersonalCreditDisableTime - Now).TotalSeconds < 0 Then
                                    objUser.Billing.PersonalCreditAlgoritm = User.BillingInfo.PersonalFeeOrCreditAlgoritmType.AsInTariff
                                End If
                            End If
                        End If
skipCreditCheck:
                        Dim isNeed_cycle = False
                        ' Scans the live list only to decide whether anything is due; a user with
                        ' nothing due skips reordering and payment and goes straight to v1.
                        For ixi = objUser.Billing.ScheduledPaying.Count - 1 To 0 Step -1
                            Dim item = objUser.Billing.ScheduledPaying(ixi)
                            If IsNothing(item) = False Then
                                If (Now - item.PayDate).TotalSeconds > 10 Then
                                    isNeed_cycle = True
                                    Exit For
                                End If
                            End If
                        Next

                        If isNeed_cycle = False Then GoTo v1
                        ' This is the highest index in the live list at this moment. The payment
                        ' loop below walks sps from here down, and ProcessNewFee receives the
                        ' distance from this top index.
                        Dim scheduledPaysCount = objUser.Billing.ScheduledPaying.Count - 1
                        Dim retbirv As Boolean = False
                        Dim retbirvDel As Boolean = False
                        ''extracting residents___________________A corrected processing try move to end
                        For i11 = sps.Count - 1 To 0 Step -1
                            Dim item2 = sps(i11)
                            If IsNothing(item2) = False Then
                                If item2.IsSystemPayment Then
                                    If item2.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.PortPay Then
                                        If i11 <> sps.Count - 1 Then
                                            Dim itemcp = sps(i11)
                                            sps.RemoveAt(i11)
                                            sps.Add(itemcp)
                                        End If
                                    Else
                                        If item2.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.ProcessFee And item2.SystemPayInitializer = User.BillingInfo.ScheduledPayingServiceInitializer.Tariff Then
                                            If i11 <> sps.Count - 2 Then
                                                Dim itemcp = sps(i11)
                                                sps.RemoveAt(i11)
                                                ' Index taken on the shortened list, so the item
                                                ' lands second-to-last again. With 5 entries:
                                                ' removing one leaves 4, inserting at 3 gives index
                                                ' 3 of 5. Clamped to 0 so a one-entry list still
                                                ' accepts it.
                                                Dim leftidx As Integer = sps.Count - 1
                                                If leftidx < 0 Then leftidx = 0
                                                sps.Insert(leftidx, itemcp)
                                            End If
                                        End If
                                    End If
                                End If
                            End If

                        Next
                        ' count becomes the index of the first Service-initiated entry, or stays 0
                        ' when there is none. Reordered service fees are inserted at that
                        ' position.
                        Dim count = 0
                        For fi = 0 To sps.Count - 1
                            If IsNothing(sps(fi)) = False Then
                                If sps(fi).SystemPayInitializer = User.BillingInfo.ScheduledPayingServiceInitializer.Service Then
                                    count = fi
                                    Exit For
                                End If
                            End If
                        Next
                        Try
                            ' For each service fee, the loop looks up the target service by
                            ' DstGUID. If the entry for its RootService sits earlier in sps, the
                            ' fee is moved to position count. Any RootService2 entries found later
                            ' in sps are also pulled to count, so related services are grouped.
                            For i11 = 0 To sps.Count - 2
                                Dim item2 = sps(i11)
                                If IsNothing(item2) = False Then
                                    If item2.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.ProcessFee And item2.SystemPayInitializer = User.BillingInfo.ScheduledPayingServiceInitializer.Service Then
                                        Dim srvdst = FindIndexCore.FindServiceIndexFromGUID(item2.DstGUID)
                                        If IsNothing(srvdst) = False Then
                                            Dim targetidx = FindIndexCore.FindServiceIndexInScheduledPayListFromGUID(sps, srvdst.RootService)
                                            If targetidx > -1 And targetidx < i11 Then
                                                Dim itm = sps(i11)
                                                sps.RemoveAt(i11)
                                                sps.Insert(count, itm)
                                            End If
                                            For c2 = 0 To srvdst.RootService2.Count - 1
                                                targetidx = FindIndexCore.FindServiceIndexInScheduledPayListFromGUID(sps, srvdst.RootService2(c2))
                                                If targetidx > -1 And targetidx > i11 Then
                                                    Dim itm = sps(targetidx)
                                                    sps.RemoveAt(targetidx)
                                                    sps.Insert(count, itm)
                                                End If
                                            Next
                                        End If
                                    End If
                                End If
                            Next
                            ' Fees of services flagged BlockWithClient are then moved to the very
                            ' front, giving them the last turn in the backward payment walk.
                            For i11 = 0 To sps.Count - 1
                                Dim item2 = sps(i11)
                                If IsNothing(item2) = False Then
                                    If item2.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.ProcessFee And item2.SystemPayInitializer = User.BillingInfo.ScheduledPayingServiceInitializer.Service Then
                                        Dim srvitem = FindIndexCore.FindServiceIndexFromGUID(item2.DstGUID)
                                        If IsNothing(srvitem) = False Then
                                            If srvitem.BlockWithClient = True Then
                                                Dim itm = sps(i11)
                                                sps.RemoveAt(i11)
                                                sps.Insert(0, itm)
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                        Catch ex As Exception
                            ErrorToLog(ex, "", False, False, False)
                        End Try

                        Dim isNeedReCheck As Boolean = False
                        ' The walk runs backward over the reordered copy, so the entry at the
                        ' highest index is paid first.
                        For i = scheduledPaysCount To 0 Step -1
                            Dim item = sps(i)
                            If IsNothing(item) = False Then
                                If (Now - item.PayDate).TotalSeconds > 10 Then
                                    unused = True
                                    ' NoUpdateInRemote stays set until the end of this user's
                                    ' turn, where it is cleared in its own Try.
                                    objUser.Billing.NoUpdateInRemote = True
                                    ' NowProcessPayments is set only around system payments and
                                    ' cleared again after ProcessNewFee returns or fails.
                                    If item.IsSystemPayment Then objUser.Billing.NowProcessPayments = True
                                    ProcessUserState(objUser)
                                    retbirv = True
                                    ' One paid entry for any user sets both retbirv (which later
                                    ' sets ShortCycle) and dosleep (which triggers another pass).
                                    dosleep = True
                                    Select Case True
                                        Case item.IsSystemPayment
                                            Try
                                                ' The system entry is removed from the live list
                                                ' before ProcessNewFee runs. If the fee call throws,
                                                ' the entry stays removed and the error is logged.
                                                objUser.Billing.ScheduledPaying.Remove(item)
                                                Dim uprev = New List(Of Date), unext = New List(Of Date)
                                                uprev.AddRange(objUser.Billing.DaysInLastMonthWithNegativeBallance2)
                                                unext.AddRange(objUser.Billing.DaysInLastMonthWithPositiveBallance2)
                                                ProcessNewFee(item, uprev, unext, scheduledPaysCount - i, False, True, 0, False, False, 0, False, False, False)
                                            Catch ex As Exception
                                                ErrorToLog(ex, "", True, False, False)
                                            End Try
                                            objUser.Billing.NowProcessPayments = False
                                        Case Else
                                            ' For a top-up, WaitNewCash and SendMoneyOfDay run
                                            ' before the balance changes, and
                                            ' LastChangeMoneyComment takes the entry's comment.
                                            WaitNewCash(objUser)
                                            Dim c_name As String = ""
                                            Dim ssize = item.PaySize
                                            SendMoneyOfDay(objUser)
                                            objUser.Billing.LastChangeMoneyComment = item.Comment
                                            ' The same Decimal rounding as for accounts is
                                            ' applied, and the result is narrowed back to Single
                                            ' for Money.
                                            objUser.Billing.Money = CSng(System.Math.Round(CDec(ssize) + CDec(objUser.Billing.Money), 2, MidpointRounding.AwayFromZero))
                                            c_name = ssize.ToString.Replace(",", ".")

                                            ' The row is keyed by the user's
                                            ' money-account-or-short GUID, with the short GUID as
                                            ' client_login and the current tariff GUID in
                                            ' actionsubid. The rounded new balance goes into
                                            ' actball.
                                            AddToSQLStack("INSERT INTO `moneys` (`user_name`,`moneytime`,`cash`,`cash_name`,`value1`,`actball`,`client_login`,`actionid`,`actionsubid`,`corrected`,`basevalue`,`actionsubsubid`,`moneytype`) VALUES " &
"('" & CStr(objUser.Autorize.MoneyAccountOrShortGUID) & "','" & DateToUNIXtime2(Now) & "', '" & c_name & "','" & MyParams.CurrencyName & "','" & EscapeString(item.Comment) & "','" & Math.Round(CDec(objUser.Billing.Money), 2, MidpointRounding.AwayFromZero).ToString.Replace(",", ".") & "','" & EscapeString(CStr(objUser.Autorize.ShortGUID)) & "',25, '" & CStr(objUser.Billing.Tarif.GUID) & "', 0, '" & c_name & "','',0);",
                                                  True, "-1", PaymentTypeID.BusinessRU, Nothing, False)
                                            ' The rescheduling rules match the money-account loop:
                                            ' one-off entries are removed, daily entries move one
                                            ' day, and monthly entries move by the current month's
                                            ' length.
                                            Select Case item.PeriodType
                                                Case User.BillingInfo.ScheduledPayingPeriod.Once
                                                    objUser.Billing.ScheduledPaying.Remove(item)
                                                Case User.BillingInfo.ScheduledPayingPeriod.Dayly
                                                    item.PayDate = item.PayDate.AddDays(1)
                                                Case User.BillingInfo.ScheduledPayingPeriod.Monthly
                                                    Dim daysinmonth As Integer = Date.DaysInMonth(Now.Year, Now.Month)
                                                    item.PayDate = item.PayDate.AddDays(daysinmonth)
                                            End Select
                                            returnb = True
                                    End Select
                                End If
                            Else
                                ' When the snapshot holds Nothing at this index, the live list at
                                ' the same index is checked too, and a Nothing entry there is
                                ' deleted.
                                item = objUser.Billing.ScheduledPaying(i)
                                If IsNothing(item) Then
                                    retbirvDel = True
                                    objUser.Billing.ScheduledPaying.RemoveAt(i)
                                End If
                            End If
                        Next
                        ' After empty entries are purged, the tariff, promised and turbo fee
                        ' checks and the stop date are re-run for the user.
                        If retbirvDel Then
                            Dim _PrevDays As New List(Of Date), _NextDays As New List(Of Date)
                            _PrevDays.AddRange(objUser.Billing.DaysInLastMonthWithNegativeBallance2)
                            _NextDays.AddRange(objUser.Billing.DaysInLastMonthWithPositiveBallance2)
                            BG_Fee.CheckTariffFeeExist(objUser, _PrevDays, _NextDays, False, False, Date.MinValue, Nothing, False, False)
                            BG_Fee.CheckPromisedFee(objUser, _PrevDays, _NextDays, False)
                            BG_Fee.CheckTurboFee(objUser, _PrevDays, _NextDays, False)
                            ProcessStopDate(objUser, Now)
                        End If
v1:
                        ' Post-paid tariffs are switched here, after payments, for both paid and
                        ' skipped users.
                        If objUser.Billing.Tarif.PayTime = PayTimeInfo.PostFee Then
                            'process tariffication
                            Dim _PrevDays As New List(Of Date), _NextDays As New List(Of Date)
                            _PrevDays.AddRange(objUser.Billing.DaysInLastMonthWithNegativeBallance2)
                            _NextDays.AddRange(objUser.Billing.DaysInLastMonthWithPositiveBallance2)
                            ChangeTarifNow(objUser, _PrevDays, _NextDays)
                        End If
                        ' ShortCycle is only ever set to True in this method, so any user payment
                        ' in any pass suppresses the hourly unblock scan below.
                        If retbirv Then ShortCycle = True
                    Catch ex As Exception
                        ErrorToLog(ex, "", True, False, False)
                    End Try
                    Try
                        ' This runs after the main Try, so the flag is cleared even when
                        ' processing this user threw.
                        objUser.Billing.NoUpdateInRemote = False
                    Catch ex As Exception
                        ErrorToLog(ex, "", True, False, False)
                    End Try
                Next
                usercopy.Clear()
                usercopy = Nothing
                epoh += 1
                If dosleep Then
                    consequently_fails += 1
                    ' Another pass runs only when a user payment fired, so at most five passes
                    ' occur. Due daily entries that are many days behind advance one day per pass.
                    If consequently_fails < 5 Then Continue Do
                End If
                Exit Do
            Loop
            If ShortCycle = False Then
                ' The scan runs when more than 59 minutes have passed since it last ran, and the
                ' timestamp is updated before scanning.
                If (Now - LastCheckUnblock).TotalMinutes > 59 Then
                    LastCheckUnblock = Now
                    For i = UsersArray.Count - 1 To 0 Step -1
                        Dim us = UsersArray(i)
                        ' Only blocks caused by balance or missing money for fees are considered;
                        ' blocks with other reasons are left alone.
                        If us.Billing.BlockReason = BlockReasonInfo.Balance Or us.Billing.BlockReason = BlockReasonInfo.NoMoneyToFee Or us.Billing.BlockReason = BlockReasonInfo.NoMoneyToFeeAndBalance Then
                            ' The day cost is negated, so with money 5, credit 10 and a day cost
                            ' of 12, the test is 5 + 10 − 12 = 3 > 0, and CheckUnblock is called.
                            Dim death As Single = -GetDayCost(us, False, False, False)

                            If us.Billing.Money + us.Billing.MyCredit + death > 0 Then

                                Dim _PrevDays As New List(Of Date), _NextDays As New List(Of Date)
                                _PrevDays.AddRange(us.Billing.DaysInLastMonthWithNegativeBallance2)
                                _NextDays.AddRange(us.Billing.DaysInLastMonthWithPositiveBallance2)
                                Core_Base.CheckUnblock(us, _PrevDays, _NextDays)
                            End If
                        End If
                    Next
                End If
            End If
            ' The elapsed time since the start of the method is computed into a local that nothing
            ' reads.
            Dim tmrver As Single = CSng((Now - ts).TotalSeconds)
            Dim tt As String
            tt = ""
        Catch ex As Exception
            ' Any error outside the per-account and per-user handlers ends the whole run; it is
            ' logged and not rethrown.
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub
End Class
End Namespace
