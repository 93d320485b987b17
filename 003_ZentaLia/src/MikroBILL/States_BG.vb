' Runs the billing's background loop. GO polls every five seconds and, at an interval that grows
' with the number of users, runs the per-user status pass, forwards queued router actions,
' re-evaluates automatic group membership and retries failed receipts. CheckONStatuses works over
' a snapshot of UsersArray taken by GO and runs several passes over it in a fixed order: traffic
' resets and on/off status, then archiving, credit logging and return from block tariffs, then
' turbo recalculation, then router export strings. The timestamps held as fields throttle each
' sub-task between calls. DoDiagnose runs on its own thread roughly once a day.
Imports System.Threading

Namespace ZentaLia
''' <summary>
''' Holds only the throttling timestamps and the FirstRun flag. Everything else it reads and writes
''' lives in shared state such as UsersArray, MyParams and the router thread lists, so its passes
''' see and change the same objects other threads use.
''' </summary>
Class States_BG
    ''' <summary>
    ''' Time of the last full tick in GO.
    ''' </summary>
    Dim LastMyTickTime As Date = Now
    ''' <summary>
    ''' MinValue makes the first AutoAddToGroup call run at once; afterwards it limits the method to
    ''' once per 60 seconds.
    ''' </summary>
    Dim PrevAddToGroups As Date = Date.MinValue
    ''' <summary>
    ''' True until the first CheckONStatuses call gets past its entry gate; it is copied into each
    ''' user's ChangeStateNoCreateAction during that call.
    ''' </summary>
    Dim FirstRun As Boolean = True
    ''' <summary>
    ''' Starting 0.996 days in the past means the first diagnose starts once more than a day has
    ''' passed, about 0.004 days (roughly 5.8 minutes) after this object is created, and then about
    ''' daily.
    ''' </summary>
    Friend LastDiagnose As Date = Date.Now.AddDays(-0.996)
    ''' <summary>
    ''' Starting at Now delays the first lost-receipt retry scan by 45 seconds.
    ''' </summary>
    Friend LastCheckLostReceipts As Date = Now
    ''' <summary>
    ''' Starting at Now means the duplicate-router check first runs an hour after creation.
    ''' </summary>
    Friend LastCheckDoubleMT As Date = Now
    Friend LastUpdateMoneyAccRecomendations As Date = Now
    ''' <summary>
    ''' MinValue makes the first CheckONStatuses call treat a router connection as open, so it
    ''' builds export strings for every user.
    ''' </summary>
    Friend LastUpdateMikro As Date = Date.MinValue
    ''' <summary>
    ''' MinValue forces the first-days recalculation on the first call.
    ''' </summary>
    Friend LastCheckDaysInLastMonthWithNegativeBallance As Date = Date.MinValue
    ''' <summary>
    ''' Starting at Now delays the first purge of removed users by ten minutes.
    ''' </summary>
    Dim LastCheckDeleted As Date = Now
    '###########################################################################################################################################################################################
    Friend Sub GO()
        ' Endless loop, meant to run on its own thread. It wakes every five seconds and runs the
        ' passes only when MyParams is initialized and the tick interval chosen from the user
        ' count has elapsed. Any exception is logged and the loop goes on.
        Do
            Try
                Dim UsrCount As Integer = 0
                UsrCount = UsersArray.Count
                ' A clock moved backwards gives a negative span; resetting here lets the next
                ' interval count from the new time instead of waiting for the old one.
                If (Now - LastMyTickTime).TotalSeconds < 0 Then LastMyTickTime = Now
                ' Seconds between passes, stepped by user count: up to 99 users 3, 100–332 5,
                ' 333–998 9, up to 4999 15, up to 24999 25, up to 44999 45, up to 999999 60.
                ' Counts above 999999 match no case and keep 3. Because the loop sleeps five
                ' seconds, passes fall on multiples of five: with 500 users (9 s) they run about
                ' every 10 seconds.
                Dim newSpeed As Integer = 3
                Select Case True
                    Case UsrCount > 99 And UsrCount < 333
                        newSpeed = 5
                    Case UsrCount >= 333 And UsrCount < 999
                        newSpeed = 9
                    Case UsrCount >= 999 And UsrCount < 5000
                        newSpeed = 15
                    Case UsrCount >= 5000 And UsrCount < 25000
                        newSpeed = 25
                    Case UsrCount >= 25000 And UsrCount < 45000
                        newSpeed = 45
                    Case UsrCount >= 45000 And UsrCount <= 999999
                        newSpeed = 60
                End Select
                If (Now - LastMyTickTime).TotalSeconds >= newSpeed And MyParams.Initialized Then
                    LastMyTickTime = Now
                    Dim time As Date = Now
                    ' The user list is copied so the status and groups passes work on a fixed set
                    ' even if UsersArray changes meanwhile.
                    Dim tmp_UsersArray As New List(Of User)
                    tmp_UsersArray.AddRange(UsersArray)
                    Dim tmp_speed As Single = CSng((Now - time).TotalSeconds)
                    time = Now
                    ' Each call below throttles itself with its own timestamp or entry check, so a
                    ' single tick does not necessarily do work in every sub-task.
                    CheckONStatuses(tmp_UsersArray)
                    SyncActionStack()
                    tmp_speed = CSng((Now - time).TotalSeconds)
                    time = Now
                    AutoAddToGroup(tmp_UsersArray)
                    CheckLostReceipts()
                    ' The diagnose runs on a separate lowest-priority thread so its walk over all
                    ' users does not hold up this loop. LastDiagnose is set before the thread
                    ' starts, so the next tick cannot start a second one.
                    If (Now - LastDiagnose).TotalDays > 1 Then
                        LastDiagnose = Now
                        Dim trd As New Thread(AddressOf DoDiagnose)
                        ' A failure to set the priority or name is ignored; the thread is still
                        ' started.
                        Try
                            trd.Priority = ThreadPriority.Lowest
                            trd.Name = "Diagnose"
                        Catch ex As Exception
                        End Try
                        trd.Start()
                    End If
                    tmp_UsersArray.Clear() : tmp_UsersArray = Nothing
                    tmp_speed = CSng((Now - time).TotalSeconds)
                    Dim t As String = ""
                    ' Under the Enhance activation algorithm, NoProblem is cleared once the
                    ' current time falls before StartDate or after StopDate; nothing here sets it
                    ' back to True.
                    If MyParams.Activation.Alg = Activation.AlgInfo.Enhance Then
                        If MyParams.Activation.NoProblem Then
                            If (Now - MyParams.Activation.StartDate).TotalSeconds < 0 Or (Now - MyParams.Activation.StopDate).TotalSeconds > 0 Then
                                MyParams.Activation.NoProblem = False
                            End If
                        End If
                    End If
                End If
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            ' Fixed five-second pause after every iteration, whether or not the passes ran or
            ' threw.
            Thread.Sleep(5000)
        Loop
    End Sub
    ''' <summary>
    ''' Walks UsersArray from the end and calls CleanUserAndAdd with True for each user whose tariff
    ''' is not an archive tariff. It returns at once when OUT_OF_MEMORY_ERROR is set. The 1 ms sleep
    ''' on each index divisible by 100 yields the CPU during long walks; an index that belongs to an
    ''' archived user does not trigger it.
    ''' </summary>
    Friend Sub DoDiagnose()
        Try
            If OUT_OF_MEMORY_ERROR Then Exit Sub
            Dim time As Date = Now
            For i11 As Integer = UsersArray.Count - 1 To 0 Step -1
                Dim usr As User = UsersArray.Item(i11)
                If Not usr.Billing.Tarif.Archive Then
                    CleanUserAndAdd(usr, True)
                    If i11 Mod 100 = 0 Then Thread.Sleep(1)
                End If
            Next
            Dim tmp_speed As Single = CSng((Now - time).TotalSeconds)
            Dim t As String = ""
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    '###########################################################################################################################################################################################
    Friend Sub CheckLostReceipts()
        ' Retries receipts held in MyParams.LostReceipts, at most once per 45 seconds. An entry is
        ' dropped when its NextTry is Date.MaxValue, when its type is none of the three providers
        ' handled here, or once a due retry returns something other than "-1". A "-1" keeps the
        ' entry for a later scan. Walking from the end keeps the indexes valid while entries are
        ' removed.
        Try
            If (Now - LastCheckLostReceipts).TotalSeconds > 45 Then
                LastCheckLostReceipts = Now
                For i43 As Integer = MyParams.LostReceipts.Count - 1 To 0 Step -1
                    Dim LR As Settings.LostReceiptInfo = MyParams.LostReceipts.Item(i43)
                    Dim nt As Date = LR.NextTry
                    If nt = Date.MaxValue Then GoTo DeleteLostReceipt
                    ' Only entries whose NextTry has passed are retried, and FailCount grows by
                    ' one per attempt.
                    If (Now - nt).TotalSeconds > 0 Then
                        LR.FailCount += 1
                        Dim answ As String = ""
                        Select Case LR.ReceiptType
                            Case Settings.PaymentTypeID.BusinessRU
                                answ = CStr(CreateBusinessRUreceipt(LR.Usr, LR.PaymentAcc, LR.PaySize, LR.Cashier, LR.IsOnline, True))
                            Case Settings.PaymentTypeID.KITonline
                                ' This provider's result is not captured, so answ stays "" and the
                                ' entry is removed after this single attempt.
                                CreateKITonlineReceipt(LR.Usr, LR.PaymentAcc, LR.PaySize, LR.Cashier, LR.IsOnline, True)
                            Case Settings.PaymentTypeID.InitPRO
                                answ = CreateInitPROreceipt(LR.Usr, LR.PaymentAcc, LR.PaySize, LR.Cashier, LR.IsOnline, True)
                                Try
                                    If answ <> "-1" Then
                                        ' The receipt SMS goes out at most once per lost receipt,
                                        ' guarded by SMSsended. It is sent only when the SMS
                                        ' informer and its after-payment option are both on.
                                        If MyParams.SMSInformer.UseSMSInformer And MyParams.SMSInformer.UseSMSInformerWithAddCash And Not LR.SMSsended Then
                                            LR.SMSsended = True
                                            Dim SMStextCompleated As String = ""
                                            With LR.Usr
                                                ' The text is the InitPRO after-payment template
                                                ' with #RECEIPT# replaced by the user's last receipt
                                                ' URL; when there is no URL the text stays empty.
                                                If .Billing.LastReceiptURL.Length > 0 Then SMStextCompleated &= MyParams.InitPRO_SMSafterPayText.Replace("#RECEIPT#", .Billing.LastReceiptURL)
                                                If .Billing.UseSMS And Not .Billing.NoSendSMSAfterChangeBallance Then
                                                    ' With SendInSleepTime on, the message is timed from
                                                    ' now, otherwise from GetNextSMStime; either way it
                                                    ' is scheduled 22 seconds after that time.
                                                    Dim SMS_SENDTime As Date = If(MyParams.SMSInformer.SendInSleepTime, Now, GetNextSMStime())
                                                    Dim SMS_ = New Settings.SMS_SEND_INFO(0, SMStextCompleated, LR.Usr, 0, CStr(0), True, SMS_SENDTime.AddSeconds(22), MyParams.SMSInformer.SendInSleepTime, -1, False, False, False)
                                                    MyParams.SMS_Stack.Add(SMS_)
                                                End If
                                            End With
                                        End If
                                    End If
                                Catch ex As Exception
                                    ErrorToLog(ex)
                                End Try
                            Case Else
                                GoTo DeleteLostReceipt
                        End Select
                        ' Reached for all three providers; any answer other than "-1" counts as
                        ' handled.
                        If answ <> "-1" Then GoTo DeleteLostReceipt
                    End If
                    ' Entries that were due but failed, and entries not yet due, skip the removal
                    ' below.
                    Continue For
DeleteLostReceipt:
                    MyParams.LostReceipts.Remove(LR)
                Next
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Moves users into groups by IP address, at most once per 60 seconds. Only groups with AutoAdd
    ''' set and AddOnlyOnCreate cleared take part, and only ranges whose StartIP and StopIP strings
    ''' are longer than six characters; the numeric bounds IP1 and IP2 are what get compared. Users
    ''' already in the group and addresses whose IP_LONG is 0 are skipped. An error for one user is
    ''' logged and the scan goes on.
    ''' </summary>
    Friend Sub AutoAddToGroup(ByVal tmp_UsersArray As List(Of User))
        Try
            If (Now - PrevAddToGroups).TotalSeconds < 60 Then Exit Sub
            PrevAddToGroups = Now
            Dim time As Date = Now
            For Each gr As Settings.GroupInfo In MyParams.Groups
                If gr.AutoAdd Then
                    For Each r As IPRange In gr.AutoAddRanges
                        If Not gr.AddOnlyOnCreate Then
                            If r.StartIP.Length > 6 And r.StopIP.Length > 6 Then
                                For i11 As Integer = tmp_UsersArray.Count - 1 To 0 Step -1
                                    Dim usr As User = tmp_UsersArray.Item(i11)
                                    Try
                                        If usr.Billing.Group.GUID <> gr.GUID Then
                                            For i2 As Integer = usr.Autorize.IP_MAC.Count - 1 To 0 Step -1
                                                Dim start1 As Long = r.IP1
                                                Dim stop1 As Long = r.IP2
                                                If usr.Autorize.IP_MAC.Item(i2).IP_LONG <> 0 Then
                                                    Dim ipv4 As Long = usr.Autorize.IP_MAC.Item(i2).IP_LONG
                                                    ' Addresses within the bounds, inclusive, match.
                                                    ' Because groups are scanned in order and a match
                                                    ' overwrites the group, the last matching group in
                                                    ' MyParams.Groups wins.
                                                    If ipv4 >= start1 And ipv4 <= stop1 Then
                                                        usr.Billing.Group = gr
                                                    End If
                                                End If
                                            Next
                                        End If
                                    Catch ex As Exception
                                        ErrorToLog(ex, , True)
                                    End Try
                                Next
                            End If
                        End If
                    Next
                End If
            Next
            Dim tmp_speed As Single = CSng((Now - time).TotalSeconds)
        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try
    End Sub
    ''' <summary>
    ''' Main per-user pass over the snapshot from GO. Shared prechecks come first: duplicate
    ''' routers, uninitialized connections, block tariffs per connection, whether exports are needed
    ''' and whether the first-days recalculation is due. Then four loops run over all users in
    ''' reverse order. The NeedToUpdateRecomendations flag is raised in the first loop, steers the
    ''' second and third, and is cleared in the fourth, so the loops must keep this order.
    ''' </summary>
    Friend Sub CheckONStatuses(ByVal tmp_UsersArray As List(Of User))
        Try
            ' Does nothing until MyParams is initialized. While DB_To_Money_initialized2 is False
            ' it also waits out the first five minutes after BILLstartTime. Leaving here also
            ' leaves FirstRun set.
            If Not MyParams.Initialized OrElse (Not MyParams.DB_To_Money_initialized2 AndAlso (Now - BILLstartTime).TotalMinutes <= 5) Then Exit Sub
            Try
                ' Switched on when more than 30000 users are loaded.
                NEW_SCRIPTS_ENGINE = UsersArray.Count > 30000
                '#############################################################################################################################################
                If (Now - LastCheckDoubleMT).TotalMinutes > 60 Then
                    LastCheckDoubleMT = Now
                    Dim tmp_Routers As New List(Of Long)
                    For i11 As Integer = MT_ThreadController.Count - 1 To 0 Step -1
                        Dim MTThObj As MT_ControllerObject = MT_ThreadController.Item(i11)
                        For i12 As Integer = MTThObj.MT_Base_Obj.MT_Objs.Count - 1 To 0 Step -1
                            Dim MTObj As MikroTikObjects = MTThObj.MT_Base_Obj.MT_Objs.Item(i12)
                            Dim con_id As Long = MTObj.Mikro.Parent.MyConnection.GUID
                            If tmp_Routers.IndexOf(con_id) < 0 Then
                                tmp_Routers.Add(con_id)
                            Else
                                WriteToLog("[dbg] DoubleRouter")
                                For i13 As Integer = MT_ThreadController.Count - 1 To 0 Step -1
                                    With MT_ThreadController.Item(i13)
                                        With .MT_Base_Obj
                                            .MT_Objs.Clear()
                                            .StopThisThread = True
                                        End With
                                        Try
                                            ' Interrupt failures are ignored so the remaining
                                            ' controllers are still removed.
                                            .MT_Base_Thread.Interrupt()
                                        Catch ex As Exception
                                        End Try
                                        MT_ThreadController.RemoveAt(i13)
                                    End With
                                Next
                                CheckMT_Threads()
                                Exit For
                            End If
                        Next
                    Next
                End If
                '#############################################################################################################################################
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            Try
                Dim BadTiks As New List(Of String)
                ' Collects the GUIDs of connections that are not Inited into a local list first,
                ' so the shared BadTiks list is locked only for the swap.
                For i11 As Integer = MyParams.ConnectParams.Count - 1 To 0 Step -1
                    Dim REMOTE_CLIENT As Settings.Connection = MyParams.ConnectParams.Item(i11)
                    If Not REMOTE_CLIENT.Inited Then
                        BadTiks.Add(CStr(REMOTE_CLIENT.GUID))
                    End If
                Next
                SyncLock MyParams.BadTiks
                    MyParams.BadTiks.Clear() : MyParams.BadTiks.AddRange(BadTiks)
                End SyncLock
                ' Exit Try leaves only this block; the rest of the method runs regardless.
                If MyParams.BadTiks.Count > 0 Then Exit Try
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            MyParams.NOW_BG_WORKING = Not MyParams.DB_To_Money_initialized
            '#############################################################################################################################################
            Dim TarifsPerTik(MyParams.ConnectParams.Count - 1) As Settings.TarifInfo
            For i11 As Integer = MyParams.ConnectParams.Count - 1 To 0 Step -1
                TarifsPerTik(i11) = FindIndexCore.FindBlockTarif(i11)
            Next
            '#############################################################################################################################################
            Dim ServerWithOpenConnection As Boolean = False
            Try
                ' A connected terminal of type MikroREMOTE means the router-facing export strings
                ' are in use and must be rebuilt this pass.
                If Not IsNothing(ServiceBG_Core.SVCc) Then
                    For i11 As Integer = ServiceBG_Core.ConnectedTerminals.Count - 1 To 0 Step -1
                        Dim CT As Settings.ConnectedTerminalInfo = ServiceBG_Core.ConnectedTerminals.Item(i11)
                        If CT.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.MikroREMOTE Then
                            ServerWithOpenConnection = True : Exit For
                        End If
                    Next
                End If
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            ' Even without such a terminal, exports are rebuilt at least every five minutes.
            If (Now - LastUpdateMikro).TotalMinutes > 5 Then ServerWithOpenConnection = True
            '#############################################################################################################################################
            Dim deb As Date = Now
            Dim tmp_FirstDays As Boolean = False
            ' Minutes between first-days recalculations, stepped by user count: 3 up to 1000
            ' users, 5 up to 5000, 10 up to 20000, 15 up to 50000 and 20 above. Math.Abs below
            ' also fires when the clock has moved back by more than that.
            Dim FDtmp As Integer = 3
            If UsersArray.Count > 1000 And UsersArray.Count <= 5000 Then
                FDtmp = 5
            ElseIf UsersArray.Count > 5000 And UsersArray.Count <= 20000 Then
                FDtmp = 10
            ElseIf UsersArray.Count > 20000 And UsersArray.Count <= 50000 Then
                FDtmp = 15
            ElseIf UsersArray.Count > 50000 Then
                FDtmp = 20
            End If
            If Math.Abs((Now - LastCheckDaysInLastMonthWithNegativeBallance).TotalMinutes) > FDtmp Then
                Dim LastCheckWasInWeekEnd As Boolean = LastCheckDaysInLastMonthWithNegativeBallance.DayOfWeek = DayOfWeek.Sunday Or LastCheckDaysInLastMonthWithNegativeBallance.DayOfWeek = DayOfWeek.Saturday
                ' If the previous check fell on a Saturday or Sunday, today is Monday to Saturday
                ' and it is within the first five days of the year, every router object is flagged
                ' NeedToSync.
                If LastCheckWasInWeekEnd And Now.DayOfWeek > DayOfWeek.Sunday And Now.DayOfYear < 6 Then
                    Try
                        For i11 As Integer = MyParams.MTikObjects.Count - 1 To 0 Step -1
                            Dim MObj As MikroTikObjects = MyParams.MTikObjects.Item(i11)
                            MObj.NeedToSync = True
                        Next
                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try
                End If
                ' tmp_FirstDays makes the third loop recompute planned system payments and refresh
                ' BadTiks during this call.
                LastCheckDaysInLastMonthWithNegativeBallance = Now : tmp_FirstDays = True
            End If
            '#############################################################################################################################################
            Try
                ' ServicesWithLinkToTik becomes True if any client service is linked to at least
                ' one router connection; the GoTo skips the False assignment.
                For i11 As Integer = MyParams.ClientServices.Count - 1 To 0 Step -1
                    Dim s As Settings.CustomServiceInfo = MyParams.ClientServices.Item(i11)
                    If s.LinkedToTiks.Count > 0 Then
                        ServicesWithLinkToTik = True : GoTo ServicesWithLinkToTikOK
                    End If
                Next
                ServicesWithLinkToTik = False
ServicesWithLinkToTikOK:
            Catch ex As Exception
                ErrorToLog(ex, , True)
            End Try
            '#############################################################################################################################################
            Try
                ' ThisIsBlocker is rebuilt from scratch on each call. It is cleared on all tariffs
                ' and then set on the tariffs named by any connection whose BlockTarifGUID is
                ' above 10000, so a tariff no longer used as a block tariff loses the mark.
                For i11 As Integer = MyParams.Tarifs.Count - 1 To 0 Step -1
                    Dim T As Settings.TarifInfo = MyParams.Tarifs.Item(i11)
                    T.ThisIsBlocker = False
                Next
                For i11 As Integer = MyParams.ConnectParams.Count - 1 To 0 Step -1
                    Dim C As Settings.Connection = MyParams.ConnectParams.Item(i11)
                    If C.BlockTarifGUID > 10000 Then
                        Dim tarif As Settings.TarifInfo = FindIndexCore.FindTarifIndexFromGUID(C.BlockTarifGUID)
                        If Not IsNothing(tarif) Then tarif.ThisIsBlocker = True
                    End If
                Next
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            '#############################################################################################################################################
            Dim time As Date = Now
            Dim NeedReStopToTraffControl As New List(Of String)
            Dim RecheckSuspended As Boolean = False
            Dim LoginIsOnAgent As Boolean = False
            For i11 As Integer = tmp_UsersArray.Count - 1 To 0 Step -1
                Try
                    Dim usr As User = tmp_UsersArray.Item(i11)
                    ' Once this loop has run longer than 30 seconds, network actions are suspended
                    ' through TemporaryStopNetworkAction for the rest of it and released after the
                    ' loop.
                    If (Now - time).TotalSeconds > 30 Then TemporaryStopNetworkAction = True : RecheckSuspended = True
                    If usr.ActiveState.ConnectedAgent Then LoginIsOnAgent = True
                    ' Once PrevProcessedDate plus FeeDivSecs2 seconds has passed, the next
                    ' processing point moves to tomorrow plus FeeDivSecs seconds. The user is then
                    ' flagged for recalculation in the later loops.
                    If (Now - usr.Billing.PrevProcessedDate.AddSeconds(usr.Billing.FeeDivSecs2)).TotalSeconds > 0 Then
                        usr.Billing.PrevProcessedDate = Date.Today.AddDays(1).AddSeconds(usr.Billing.FeeDivSecs)
                        usr.Billing.NeedToUpdateRecomendations = True
                    End If
                    ' A scheduled payment due within the next minute, or already overdue, sends
                    ' the user straight to the status check and skips the traffic resets for this
                    ' pass.
                    For i13 As Integer = usr.Billing.ScheduledPaying.Count - 1 To 0 Step -1
                        Dim sp As User.BillingInfo.ScheduledPayingInfo = usr.Billing.ScheduledPaying.Item(i13)
                        If Not IsNothing(sp) Then
                            If (Now - sp.PayDate.AddMinutes(-1)).TotalSeconds > 0 Then GoTo CheckOnUnblock
                        End If
                    Next
                    Dim DaysCountOnThisMonth As Integer = 30
                    ' Length of the month that contains CurMonthStart, used as the monthly period.
                    ' The 0.007-day margin below is about ten minutes.
                    DaysCountOnThisMonth = DateTime.DaysInMonth(usr.MonthTrafLimits.CurMonthStart.Year, usr.MonthTrafLimits.CurMonthStart.Month)
                    If usr.Billing.Tarif.GUID = NullTarif.GUID Then
                        ' Users on NullTarif reset day traffic after 1.007 days and month traffic
                        ' after the month length plus 0.007 days, both measured from midnight of
                        ' the stored start. Example: a CurMonthStart in a 28-day February resets
                        ' once 28.007 days have passed.
                        If (Now - usr.DayTrafLimits.CurDayStart.Date).TotalDays > 1 + 0.007 Then ResetUserTraffic(usr, ResetTrafficInfo.DayTraffic, InitiatorType.Auto)
                        If (Now - usr.MonthTrafLimits.CurMonthStart.Date).TotalDays > DaysCountOnThisMonth + 0.007 Then ResetUserTraffic(usr, ResetTrafficInfo.MonthTraffic, InitiatorType.Auto)
                    Else
                        If (Now - usr.DayTrafLimits.CurDayStart.Date).TotalDays > 1 + 0.007 Then ResetUserTraffic(usr, ResetTrafficInfo.DayTraffic, InitiatorType.Auto)
                        ' For AtSelectedDay and FromCreationDate tariffs, the month is measured
                        ' from the exact CurMonthStart time rather than from its midnight.
                        If usr.Billing.Tarif.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.AtSelectedDay Or usr.Billing.Tarif.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.FromCreationDate Then
                            If (Now - usr.MonthTrafLimits.CurMonthStart).TotalDays > DaysCountOnThisMonth + 0.007 Then ResetUserTraffic(usr, ResetTrafficInfo.MonthTraffic, InitiatorType.Auto)
                        ElseIf usr.Billing.Tarif.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.Everymonth Then
                            ' Everymonth tariffs use the calendar month length when DayOrMonth2 is
                            ' 0, and otherwise the tariff's PeriodLen in days.
                            Dim DaysCount As Single = CSng(If(usr.Billing.Tarif.DayOrMonth2 = 0, DaysCountOnThisMonth, usr.Billing.Tarif.PeriodLen) + 0.007)
                            If (Now - usr.MonthTrafLimits.CurMonthStart).TotalDays > DaysCount Then ResetUserTraffic(usr, ResetTrafficInfo.MonthTraffic, InitiatorType.Auto)
                        End If
                    End If
' Every user lands here, whether through a due payment or after the resets; Ind is set to the
' user's position in the snapshot.
CheckOnUnblock:     usr.Ind = i11
                    ' Users waiting for an unblock check keep their previous status.
                    ' GetUserStatusON_NEW returns two flags: element 0 goes to StatusON2 and
                    ' element 1 to StatusON.
                    If Not usr.Billing.WaitingCheckUnblock Then
                        Dim l_StateOn() As Boolean = GetUserStatusON_NEW(usr, Now, True)
                        usr.Billing.ChangeStateNoCreateAction = FirstRun
                        usr.Billing.StatusON2 = l_StateOn(0)
                        usr.Billing.StatusON = l_StateOn(1)
                        If MyParams.NeedToProcessUserDates Then ProcessCurDate(usr)
                        ' StopedByDates is True when now is before the account's StartDate or
                        ' after its StopDate.
                        usr.Billing.StopedByDates = (Now - usr.Autorize.StartDate).TotalSeconds < 0 Or (Now - usr.Autorize.StopDate).TotalSeconds > 0
                    End If
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
            Next
            UsersOnAgentFinded = LoginIsOnAgent
            If RecheckSuspended Then TemporaryStopNetworkAction = False
            ' The date processing requested through NeedToProcessUserDates has been applied to
            ' each user checked above, so the request is cleared.
            MyParams.NeedToProcessUserDates = False
            '#############################################################################################################################################
            time = Now
            For i11 As Integer = tmp_UsersArray.Count - 1 To 0 Step -1
                Try
                    Dim usr As User = tmp_UsersArray.Item(i11)
                    ' Archiving is considered only for flagged users. ToArchiveAfter must be
                    ' positive, and ObjectsToArchive must list the user's tariff GUID, the group
                    ' GUID or the fixed constant. Master users and users already on an archive
                    ' tariff are left alone.
                    If usr.Billing.NeedToUpdateRecomendations Then
                        If MyParams.ToArchiveAfter > 0 Then
                            Try
                                If MyParams.ObjectsToArchive.IndexOf(usr.Billing.Tarif.GUID) > -1 Or
                                MyParams.ObjectsToArchive.IndexOf(usr.Billing.Group.GUID) > -1 Or
                                MyParams.ObjectsToArchive.IndexOf(12211221122112L) > -1 Then
                                    If Not usr.Billing.Tarif.Archive And Not usr.Billing.IsMaster Then
                                        ' Idle age is measured from StopedDate for switched-off
                                        ' users and from LastActiveTime2 for active ones.
                                        ' CreationDate replaces it when CreationDate is later than
                                        ' LastActiveTime2, and MinValue counts as now, which gives
                                        ' zero days.
                                        Dim date_for_check As Date = Now
                                        If Not usr.Billing.StatusON Then
                                            date_for_check = usr.Billing.StopedDate
                                        Else
                                            date_for_check = usr.Billing.LastActiveTime2
                                        End If
                                        If (usr.Billing.CreationDate - usr.Billing.LastActiveTime2).TotalSeconds > 0 Then
                                            date_for_check = usr.Billing.CreationDate
                                        End If

                                        If date_for_check = Date.MinValue Then date_for_check = Now
                                        Dim f As Integer = CInt((Now - date_for_check).TotalDays)
                                        ' Example: with ToArchiveAfter 30 and a stop 31 days ago,
                                        ' f is 31 and the user is archived. With
                                        ' ToArchiveIfNegativeBallance on, users whose balance is
                                        ' above BlockMoneySize are kept.
                                        If f > MyParams.ToArchiveAfter Then
                                            If Math.Round(CDec(usr.Billing.Money), 2) > Math.Round(CDec(MyParams.BlockMoneySize), 2) And MyParams.ToArchiveIfNegativeBallance Then
                                            Else
                                                MoveToArchive(usr, InitiatorType.Auto)
                                                WriteToLog(String.Format(Strings(905), usr.Autorize.Client, f))
                                            End If
                                        End If
                                    End If
                                End If
                            Catch ex As Exception
                                ErrorToLog(ex, , True)
                            End Try
                        End If
                        ' During the first 120 seconds after start, PrevMyCredit just follows
                        ' MyCredit, so credit values loaded at start are not logged as changes.
                        If (Now - BILLstartTime).TotalSeconds > 120 Then
                            ' Matching the UnusedPrevPayValue marker means there is no baseline
                            ' yet; the current credit becomes the baseline without logging.
                            If usr.Billing.PrevMyCredit = UnusedPrevPayValue Then
                                usr.Billing.PrevMyCredit = usr.Billing.MyCredit
                            Else
                                ' A change at two decimals writes a moneys row with action id 97.
                                ' The row holds the new credit with a dot decimal separator and
                                ' the current balance, and is credited to the cashier in
                                ' SetCreditCashierGUID, which is then reset. A switched-off user
                                ' is queued for an unblock check.
                                If TrimDigit(usr.Billing.MyCredit, 2) <> TrimDigit(usr.Billing.PrevMyCredit, 2) Then
                                    Dim Act As String = ""
                                    Act = Math.Round(usr.Billing.MyCredit, 2).ToString.Replace(",", ".")
                                    AddToSQLStack("INSERT INTO `moneys` (`user_name`,`moneytime`,`cash`,`cash_name`,`value1`,`actball`,`client_login`,`actionid`,`actionsubid`,`corrected`,`basevalue`,`actionsubsubid`,`moneytype`) VALUES ('" &
                                    usr.Autorize.MoneyAccountOrShortGUID & "','" & DateToUNIXtime2(Now) & "', '0','" & EscapeString(MyParams.CurrencyName) & "','" & EscapeString(String.Format(Strings(1194), Act)) & " " &
                                    EscapeString(MyParams.CurrencyName) & "','" & Math.Round(usr.Billing.Money, 2).ToString.Replace(",", ".") & "','" & EscapeString(usr.Autorize.ShortGUID) & "',97, '" & usr.Billing.SetCreditCashierGUID & "', 0, '0','',0);", True)
                                    usr.Billing.PrevMyCredit = usr.Billing.MyCredit
                                    usr.Billing.SetCreditCashierGUID = 0
                                    If Not usr.Billing.StatusON Then AddCheckUnblock(usr)
                                    usr.Billing.PersonalCreditChangedDate = Now
                                End If
                            End If
                        Else
                            usr.Billing.PrevMyCredit = usr.Billing.MyCredit
                        End If
                        ' TI users skip the block-tariff return while TISyncDirection is off, but
                        ' they still reach ProcessCurDate.
                        If usr.Billing.TIUser And Not MyParams.BillParams.TISyncDirection Then GoTo BlockSkip
' Label target: after the previous tariff is restored, the scan restarts. The user is then no
' longer on that block tariff. The scan stops at Exit For at the first connection from the top
' with AfterPayGetOutFromBlockTariff whose block tariff the user is on.
RestartblockTarif:      For i13 As Integer = MyParams.ConnectParams.Count - 1 To 0 Step -1
                            Dim C As Settings.Connection = MyParams.ConnectParams.Item(i13)
                            ' Only connections set to release users from their block tariff after
                            ' payment are considered. The user must also be linked to that
                            ' connection and currently be on its block tariff from TarifsPerTik.
                            If C.AfterPayGetOutFromBlockTariff Then
                                Dim T As Settings.TarifInfo = TarifsPerTik(i13)
                                If Not IsNothing(T) Then
                                    If usr.Billing.LinkedToTik3(C) Then
                                        If usr.Billing.Tarif.GUID = T.GUID Then
                                            ' The tariff to return to is the one in
                                            ' _PrevTarifGUID. Nothing changes when it is not
                                            ' found, when it equals the current tariff, or while
                                            ' UnblockProcessed is not set.
                                            Dim puttarif As Settings.TarifInfo = FindIndexCore.FindTarifIndexFromGUID(usr.Billing._PrevTarifGUID)
                                            If Not IsNothing(puttarif) Then
                                                Dim FeeNext As Single = GetPersonalFeeSize(usr, puttarif, Now)(0)
                                                If puttarif.GUID <> usr.Billing.Tarif.GUID And
                                                    usr.Billing.UnblockProcessed Then
                                                    ' A return is tried only if a cash add, a personal
                                                    ' fee change or a credit change happened after the
                                                    ' last attempt, so the same balance is not retried
                                                    ' on every pass.
                                                    If (usr.Billing.LastCheckReturnFromBlockTariff - usr.Billing.LastCashAdd).TotalSeconds < 0 Or
                                                    (usr.Billing.LastCheckReturnFromBlockTariff - usr.Billing.LastPersonalFeeChanged).TotalSeconds < 0 Or
                                                    (usr.Billing.LastCheckReturnFromBlockTariff - usr.Billing.PersonalCreditChangedDate).TotalSeconds < 0 Then
                                                        If puttarif.PartPay Then
                                                            Dim nextfee As Date = BG_Fee.GetNextTariffFeeDateFromDate(usr, puttarif, Now)
                                                            Dim DiaInTheMonth As Integer = DateTime.DaysInMonth(Now.Year, Now.Month)
                                                            ' Partial-pay tariffs charge only the share of the
                                                            ' month that is left. That share is the number of
                                                            ' days from today, shifted by MyCredit seconds, to
                                                            ' the next fee date, rounded up and divided by the
                                                            ' days in the current month. Example: 15 days left
                                                            ' in a 30-day month with a fee of 600 gives 600 ×
                                                            ' 0.5 = 300.
                                                            Dim LeftDaysNextMonth As Single = CSng(Math.Ceiling((nextfee - Date.Today.AddSeconds(CDbl(usr.Billing.MyCredit))).TotalDays) / DiaInTheMonth)
                                                            FeeNext = TrimDigit((CSng(FeeNext * LeftDaysNextMonth)), 2)
                                                        End If
                                                        usr.Billing.LastCheckReturnFromBlockTariff = Now
                                                        ' The return happens when the balance minus the fee
                                                        ' exceeds minus the credit, both rounded to two
                                                        ' places. Example: money 100, fee 300 and credit 250
                                                        ' give -200 > -250, so the previous tariff is set.
                                                        If Math.Round(CDec(usr.Billing.Money - FeeNext), 2) > Math.Round(CDec(-usr.Billing.MyCredit), 2) Then
                                                            usr.Billing.ChangeTariffInitiator = TarifInitiatorType.OnUnblockPayPeriodEnd
                                                            usr.Billing.SetTarif(puttarif.Name)
                                                            GoTo RestartblockTarif
                                                        End If
                                                    End If
                                                End If
                                            End If
                                            Exit For
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    End If
' Runs for every user in this loop, whether flagged or not.
BlockSkip:          ProcessCurDate(usr)
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
            Next
            '#############################################################################################################################################
            time = Now
            Dim NeedResend As Boolean = False
            For i11 As Integer = tmp_UsersArray.Count - 1 To 0 Step -1
                Try
                    Dim usr As User = tmp_UsersArray.Item(i11)
                    Dim TurboEnabled As Boolean = False
                    ' A tariff with turbo, other than NullTurbo, forces a recalculation once
                    ' TurboPause minutes have passed since the last one. RecheckAfterTurbo then
                    ' blocks further forced recalculations while it stays True.
                    If usr.Billing.Tarif.TurboEnabled AndAlso Not usr.Billing.RecheckAfterTurbo Then
                        Dim turboInf As Settings.TurboInfo = usr.Billing.Tarif.Turbo
                        If turboInf.GUID <> MyParams.NullTurbo.GUID Then
                            TurboEnabled = (Now - usr.Billing.LastUpdateRecomendation).TotalMinutes >= turboInf.TurboPause
                            usr.Billing.RecheckAfterTurbo = TurboEnabled
                        End If
                    End If
                    If usr.Billing.NeedToUpdateRecomendations Or TurboEnabled Then
                        usr.Billing.LastUpdateRecomendation = Now
                        ' A LastRefDate more than a second in the future is cleared to MinValue
                        ' before the recalculation.
                        If (usr.LastRefDate - Now).TotalSeconds > 1 Then usr.LastRefDate = Date.MinValue
                        GetTurboAndPromisePay(usr, True)
                        ProcessStopDate(usr, Now)
                        ' Any recalculation makes the money-account totals below refresh during
                        ' this call.
                        NeedResend = True
                    End If
                    For i13 As Integer = usr.Billing.ScheduledPaying.Count - 1 To 0 Step -1
                        Dim sp As User.BillingInfo.ScheduledPayingInfo = usr.Billing.ScheduledPaying.Item(i13)
                        If Not IsNothing(sp) Then
                            ' True when the payment date is less than 600 seconds ahead or lies
                            ' behind now. Example: a payment due in 5 minutes, or 20 minutes ago,
                            ' skips; one due in an hour does not. Skipped users, and users with a
                            ' fee written off within ten minutes either side, miss the first-days
                            ' work, and LastNoTimeToBackup is stamped.
                            If Math.Abs((Now - sp.PayDate).TotalSeconds) < 600 Or (Now - sp.PayDate).TotalSeconds > 600 Then
                                LastNoTimeToBackup = Now : GoTo BadState_Skip
                            End If
                        End If
                    Next
                    If Math.Abs((Now - usr.Billing.LastFeeWriteOff).TotalSeconds) < 600 Then GoTo BadState_Skip
                    If tmp_FirstDays Then
                        For i13 As Integer = usr.Billing.ScheduledPaying.Count - 1 To 0 Step -1
                            Dim sp As User.BillingInfo.ScheduledPayingInfo = usr.Billing.ScheduledPaying.Item(i13)
                            If Not IsNothing(sp) AndAlso sp.IsSystemPayment Then
                                Dim tmp_inv3 As New List(Of Date)
                                Dim tmp_inv2 As New List(Of Date)
                                tmp_inv3.AddRange(usr.Billing.DaysInLastMonthWithNegativeBallance2)
                                tmp_inv2.AddRange(usr.Billing.DaysInLastMonthWithPositiveBallance2)
                                ' For system-generated scheduled payments, PlannedPaySize is
                                ' recomputed by BG_Fee.ProcessNewFee from copies of the user's
                                ' negative- and positive-balance day lists and rounded to two
                                ' places.
                                sp.PlannedPaySize = TrimDigit(BG_Fee.ProcessNewFee(sp, tmp_inv3, tmp_inv2, 0, False, False, 0, True, False, 0), 2)
                                Dim ttt As String = ""
                            End If
                        Next
                        ' BadTiks is rebuilt from the current connection states here too, once for
                        ' each user that reaches this point.
                        Dim tmp_BadConnections As New List(Of String)
                        For i113 As Integer = MyParams.ConnectParams.Count - 1 To 0 Step -1
                            Dim C As Settings.Connection = MyParams.ConnectParams.Item(i113)
                            If Not C.Inited Then
                                tmp_BadConnections.Add(CStr(C.GUID))
                            End If
                        Next
                        SyncLock MyParams.BadTiks
                            MyParams.BadTiks.Clear()
                            MyParams.BadTiks.AddRange(tmp_BadConnections)
                        End SyncLock
                    End If
                    '#############################################################################################################################################
BadState_Skip:
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
            Next
            '#############################################################################################################################################
            time = Now
            For i11 As Integer = tmp_UsersArray.Count - 1 To 0 Step -1
                Try
                    Dim usr As User = tmp_UsersArray.Item(i11)
                    ' Runs once per user while the user is switched on. When more than twice
                    ' RefreshTime has passed since SecondStopActionDate, SecondStopAction is set.
                    ' RefreshTime is in milliseconds, so 5000 gives 10 seconds. Then, for each
                    ' router object whose connection the user is linked to, OnUsrAdrListID and
                    ' OffUsrAdrListID actions are queued for every IP/MAC entry with a non-empty
                    ' list ID on that connection.
                    If Not usr.Billing.SecondStopAction And usr.Billing.StatusON Then
                        If (Now - usr.Billing.SecondStopActionDate).TotalSeconds > MyParams.RefreshTime / 1000 * 2 Then
                            usr.Billing.SecondStopAction = True
                            For i13 As Integer = MyParams.MTikObjects.Count - 1 To 0 Step -1
                                Dim MTObj As MikroTikObjects = MyParams.MTikObjects.Item(i13)
                                Dim MC As Settings.Connection = MTObj.MyConnection
                                If Not IsNothing(MC) Then
                                    If usr.Billing.LinkedToTik3(MC) Then
                                        For i14 As Integer = usr.Autorize.IP_MAC.Count - 1 To 0 Step -1
                                            Dim Ipm As Settings.IP_MAC_Info = usr.Autorize.IP_MAC.Item(i14)
                                            Dim id1 As String
                                            id1 = Ipm.GetOnUsersAdrListID(MC.GUID)
                                            If id1.Length > 0 Then
                                                Dim tmp_act As New DelayedAction2(Nothing, Ipm, DelayedAction2.DelayedActionID.OnUsrAdrListID)
                                                AddToActionStack(tmp_act, MTObj)
                                            End If
                                            id1 = Ipm.GetOffUsersAdrListID(MC.GUID)
                                            If id1.Length > 0 Then
                                                Dim tmp_act As New DelayedAction2(Nothing, Ipm, DelayedAction2.DelayedActionID.OffUsrAdrListID)
                                                AddToActionStack(tmp_act, MTObj)
                                            End If
                                        Next
                                    End If
                                End If
                            Next
                        End If
                    End If
                    '#############################################################################################################################################
                    If ServerWithOpenConnection Then
                        ' The API record first: it computes the turbo/promise field the
                        ' console's record takes from the cache.
                        usr.ActiveState.MikroExport2 = SLC2.GetUsersStates(usr, i11)
                        usr.ActiveState.MikroExport = SLC2.GetUsersStates(usr, i11, True)
                        usr.ActiveState.MikroExport3 = SLC2.GetUsersStates3(usr, i11)
                        ' Stamped for each exported user, which restarts the five-minute window
                        ' checked before the loops.
                        LastUpdateMikro = Now
                    Else
                        ' The cached turbo/promise array is emptied when no export is built.
                        usr.Billing.PrevGetTurboAndPromisePay = Array.Empty(Of String)
                    End If
                    ' Clearing the flag here, after the last loop, ends this user's recalculation;
                    ' a flag raised later waits for the next call.
                    usr.Billing.NeedToUpdateRecomendations = False
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
            Next
            ' Entries are sent to the SQL stack in chunks of MAX_QUERY_SIZE \ 5 + 1 lines joined
            ' with NewLineConst. Example: with tmpq 2 and five entries, the first chunk holds
            ' entries 0–2 and the second holds 3–4. Setting i to the last index taken lets Next
            ' move on to the first entry not yet sent.
            If NeedReStopToTraffControl.Count > 0 Then
                Dim sb As New Text.StringBuilder
                Dim copied As Integer = 0
                Dim tmpq As Integer = MyParams.MAX_QUERY_SIZE \ 5
                For i As Integer = 0 To NeedReStopToTraffControl.Count - 1
                    Dim tmpi As Integer = 0
                    For icp As Integer = 0 To tmpq
                        tmpi = i + icp
                        If tmpi >= NeedReStopToTraffControl.Count Then i = tmpi : Exit For
                        sb.Append(NeedReStopToTraffControl.Item(tmpi) & NewLineConst)
                    Next
                    AddToSQLStack(sb.ToString, False)
                    sb.Length = 0
                    i = tmpi : copied = i
                Next
                sb.Length = 0 : sb = Nothing
            End If
            ' Records in MyParams that a first-days recalculation has completed.
            If tmp_FirstDays Then MyParams.FirstDaysProcessed = True
            '#############################################################################################################################################
            If (Now - LastUpdateMoneyAccRecomendations).TotalSeconds > 60 Or NeedResend Then
                For i13 As Integer = MyParams.MoneyAccounts.Count - 1 To 0 Step -1
                    Dim MoneyAcc As Settings.MoneyAccountInfo = MyParams.MoneyAccounts.Item(i13)
                    MoneyAcc.tmpRecomendedPay = 0
                    For i14 As Integer = UsersArray.Count - 1 To 0 Step -1
                        Dim usr As User = UsersArray.Item(i14)
                        If usr.Billing.MoneyAccount = MoneyAcc.GUID Then
                            MoneyAcc.tmpRecomendedPay += usr.Billing.RecomendedPay
                        End If
                    Next
                    MoneyAcc.RecomendedPay = TrimDigit(MoneyAcc.tmpRecomendedPay, 2)
                Next
                LastUpdateMoneyAccRecomendations = Now
            End If
            ' A LastCheckDeleted in the future, from a clock moved back, is pulled back to now so
            ' the ten-minute interval can still be reached.
            If (LastCheckDeleted - Now).TotalSeconds > 0 Then LastCheckDeleted = Now
            If (Now - LastCheckDeleted).TotalMinutes > 10 Then
                LastCheckDeleted = Now
                ' Users removed more than 30 days ago are deleted from users_list, logged as
                ' permanently deleted and dropped from RemovedUsers. A RemovedDate in the future
                ' is reset to now, which restarts the 30 days.
                For i13 As Integer = RemovedUsers.Count - 1 To 0 Step -1
                    Dim usri As User = RemovedUsers.Item(i13)
                    If (Now - usri.Billing.RemovedDate).TotalSeconds < 0 Then usri.Billing.RemovedDate = Now
                    If (Now - usri.Billing.RemovedDate).TotalDays > 30 Then
                        AddToSQLStack("DELETE from `users_list` WHERE `shortguid`=" & usri.Autorize.ShortGUID & ";", True)
                        WriteActionLog(InitiatorAction.ClientPermanentlyDeleted, InitiatorType.Auto, 0, usri.Autorize.ShortGUID, 0, usri.Autorize.Client)
                        RemovedUsers.Remove(usri)
                    End If
                Next
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        ' Reached after the main Try completes or fails, but not through the gate's Exit Sub, so
        ' FirstRun stays True until a call gets past the gate.
        FirstRun = False : GlobalFirstRun = False
    End Sub
    '###########################################################################################################################################################################################
    Friend Sub SyncActionStack()
        ' Moves queued actions from the global ActionStack to each router object: every entry
        ' except the REFRESH_IP_CASH= marker is appended to every router object's own stack. Only
        ' the number of entries copied is removed from the front, so entries added at the end
        ' after the copy wait for the next tick. If the marker was present, one router object gets
        ' it: the first logged-in one found scanning from the end. Example: entries A, marker and
        ' B with two routers give each router A and B, and one router also gets the marker.
        Try
            If MyParams.ActionStack.Count > 0 Then
                Dim tmp As Boolean = False
                Dim tmpstak_delay2 As New List(Of String)
                tmpstak_delay2.AddRange(MyParams.ActionStack)
                For i13 As Integer = MyParams.MTikObjects.Count - 1 To 0 Step -1
                    Dim MTik_ As MikroTikObjects = MyParams.MTikObjects.Item(i13)
                    For i14 As Integer = 0 To tmpstak_delay2.Count - 1
                        If tmpstak_delay2.Item(i14) <> "REFRESH_IP_CASH=" Then
                            MTik_.ActionStack.Add(tmpstak_delay2.Item(i14))
                        Else
                            tmp = True
                        End If
                    Next
                Next
                MyParams.ActionStack.RemoveRange(0, tmpstak_delay2.Count)
                If tmp Then
                    For i13 As Integer = MyParams.MTikObjects.Count - 1 To 0 Step -1
                        Dim MTik_ As MikroTikObjects = MyParams.MTikObjects.Item(i13)
                        If MTik_.MTik.LogedIn Then
                            MTik_.ActionStack.Add("REFRESH_IP_CASH=") : Exit For
                        End If
                    Next
                End If
                tmpstak_delay2.Clear() : tmpstak_delay2 = Nothing
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
End Class
End Namespace
