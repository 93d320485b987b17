' Works out fee period boundaries for tariffs and custom services, and counts how many
' negative-balance or positive-balance days fall inside such a period. Most date functions place a
' fee at midnight plus the user's FeeDivSecs offset, and compare the input's time of day with that
' moment to decide whether that day's fee has already passed. The counting functions first derive
' the previous fee date, then the next fee date from it, and count the entries of the supplied day
' lists (or the user's own Billing lists) that lie between the two. Every function catches
' exceptions, logs them through Core_Base.ErrorToLog and returns a fallback (0, False, or a fee
' moment one day away) instead of throwing.
Namespace ZentaLia
Partial Friend Class FeeMonitor
    ''' <summary>
    ''' Counts negative-balance days in the service period that contains LastFeeDate. Days also
    ''' listed as positive are left out. For month-based payment types the count can be raised to
    ''' the number of days between the period start and EdgeDate.
    ''' </summary>
    Friend Function GetDaysWithNegativeBallanceOnService(ByVal Usr As User, ByVal Service As Settings.CustomServiceInfo, ByVal LastFeeDate As Date, ByVal DaysInLastMonthWithNegativeBallance2 As List(Of Date), ByVal DaysInLastMonthWithPositiveBallance2 As List(Of Date), Optional ByVal FromCreate As Boolean = False, Optional ByVal EdgeDate As Date = Nothing) As Integer
        Try
            Dim RetVal As Integer = 0
            LastFeeDate = LastFeeDate.Date
            Dim PrevFeeDate As Date = GetPrevServiceFeeDateFromDate(Usr, Service, LastFeeDate)
            ' ForceNextDate is True, so a WithFee service takes the tariff's next fee date
            ' directly and never enters the scheduling loop in GetNextServiceFeeDateFromDate.
            Dim NextFeeDate As Date = GetNextServiceFeeDateFromDate(Usr, Service, PrevFeeDate, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, True).Date
            PrevFeeDate = PrevFeeDate.Date
            Dim MaxDay As Date = PrevFeeDate.Date
            ' The window is inclusive at both ends, running from midnight of the previous fee day
            ' to midnight of the next fee day.
            For i As Integer = DaysInLastMonthWithNegativeBallance2.Count - 1 To 0 Step -1
                If ((DaysInLastMonthWithNegativeBallance2.Item(i) - PrevFeeDate).TotalDays >= 0 And FromCreate = False _
                    Or (DaysInLastMonthWithNegativeBallance2.Item(i) - PrevFeeDate).TotalDays >= 0 And FromCreate = True) _
                    And (NextFeeDate - DaysInLastMonthWithNegativeBallance2.Item(i)).TotalDays >= 0 Then
                    If (DaysInLastMonthWithNegativeBallance2.Item(i) - MaxDay).TotalSeconds >= 1 Then MaxDay = DaysInLastMonthWithNegativeBallance2.Item(i)
                    ' EdgeDate defaults to Nothing, which is Date.MinValue, so without an edge
                    ' every day passes this test; with an edge, only days strictly after it are
                    ' counted.
                    If (DaysInLastMonthWithNegativeBallance2.Item(i) - EdgeDate).TotalSeconds > 0 Then
                        ' IndexOf uses exact Date equality, so a day is excluded only if the
                        ' positive list holds the very same value, time included.
                        If DaysInLastMonthWithPositiveBallance2.IndexOf(DaysInLastMonthWithNegativeBallance2.Item(i)) < 0 Then RetVal += 1
                    End If
                End If
            Next
            ' This floor applies only to month-based payment types; Everyday, DevideByDaysAtMonth
            ' and OneTime services keep the plain count.
            If Service.PayAfterDay2 = Settings.CustomServiceInfo.ServicePaymentType.AtSelectedDay Or Service.PayAfterDay2 = Settings.CustomServiceInfo.ServicePaymentType.Everymonth Or Service.PayAfterDay2 = Settings.CustomServiceInfo.ServicePaymentType.FromCreationDate Or Service.PayAfterDay2 = Settings.CustomServiceInfo.ServicePaymentType.WithFee Then
                If (EdgeDate - PrevFeeDate).TotalSeconds >= 1 Then
                    ' This reduces to the whole days from PrevFeeDate to EdgeDate, rounded to an
                    ' Integer. Example: Prev Mar 1, Next Apr 1 (31 days), Edge Mar 11 gives 31 -
                    ' 21 = 10.
                    Dim ActualDays As Integer = (NextFeeDate - PrevFeeDate).TotalDays - (NextFeeDate - EdgeDate).TotalDays
                    ' When the edge lands exactly on the next fee date, the full period would be
                    ' counted. It is cut by one, so Prev Mar 1, Next Apr 1, Edge Apr 1 gives 30,
                    ' not 31.
                    If ActualDays = (NextFeeDate - PrevFeeDate).TotalDays Then ActualDays -= 1
                    If ActualDays <> 0 And ActualDays > RetVal Then RetVal = ActualDays
                End If
            End If
            Return RetVal
        Catch ex As Exception
            Core_Base.ErrorToLog(ex, "", False, False, False)
        End Try
        Return 0
    End Function
    ''' <summary>
    ''' Reports whether the tariff period ending at NextFeeDate counts as in the negative. With no
    ''' positive days recorded at all, the answer is True. Any positive day in the period gives
    ''' False, even if negative days exist. Otherwise the answer is True only if a negative day
    ''' falls in the period.
    ''' </summary>
    Friend Function GetMinusOnPrevPay(ByVal Usr As User, ByVal NextFeeDate As Date) As Boolean
        Try
            Dim PrevFeeDate As Date = GetPrevTariffFeeDateFromDate(Usr, Usr.Billing.Tarif, NextFeeDate, False, False).Date
            If Usr.Billing.DaysInLastMonthWithPositiveBallance2.Count = 0 Then Return True
            For i As Integer = Usr.Billing.DaysInLastMonthWithPositiveBallance2.Count - 1 To 0 Step -1
                ' The period is half-open, [PrevFeeDate midnight, NextFeeDate). NextFeeDate keeps
                ' its time of day here.
                If (Usr.Billing.DaysInLastMonthWithPositiveBallance2.Item(i) - PrevFeeDate).TotalDays >= 0 And (NextFeeDate - Usr.Billing.DaysInLastMonthWithPositiveBallance2.Item(i)).TotalDays > 0 Then Return False
            Next
            For i As Integer = Usr.Billing.DaysInLastMonthWithNegativeBallance2.Count - 1 To 0 Step -1
                If (Usr.Billing.DaysInLastMonthWithNegativeBallance2.Item(i) - PrevFeeDate).TotalDays >= 0 And (NextFeeDate - Usr.Billing.DaysInLastMonthWithNegativeBallance2.Item(i)).TotalDays > 0 Then Return True
            Next
        Catch ex As Exception
            Core_Base.ErrorToLog(ex, "", False, False, False)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Counts the positive-balance days in the service period that contains LastFeeDate. Duplicates
    ''' in the list are each counted.
    ''' </summary>
    Friend Function GetDaysWithPositiveBallanceOnService(ByVal Usr As User, ByVal Service As Settings.CustomServiceInfo, ByVal LastFeeDate As Date, ByVal DaysInLastMonthWithNegativeBallance2 As List(Of Date), ByVal DaysInLastMonthWithPositiveBallance2 As List(Of Date)) As Integer
        Try
            Dim RetVal As Integer = 0
            ' The previous fee date is derived from the untruncated LastFeeDate, so its time
            ' relative to the fee moment can change which period is chosen.
            Dim PrevFeeDate As Date = GetPrevServiceFeeDateFromDate(Usr, Service, LastFeeDate)
            Dim NextFeeDate As Date = GetNextServiceFeeDateFromDate(Usr, Service, PrevFeeDate, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, True).Date
            LastFeeDate = LastFeeDate.Date
            PrevFeeDate = PrevFeeDate.Date
            For i As Integer = DaysInLastMonthWithPositiveBallance2.Count - 1 To 0 Step -1
                ' Unlike the negative count, the upper bound is exclusive, so a positive day on
                ' the next fee day itself is not counted.
                If (DaysInLastMonthWithPositiveBallance2.Item(i) - PrevFeeDate).TotalDays >= 0 And (NextFeeDate - DaysInLastMonthWithPositiveBallance2.Item(i)).TotalDays > 0 Then RetVal += 1
            Next
            Return RetVal
        Catch ex As Exception
            Core_Base.ErrorToLog(ex, "", False, False, False)
        End Try
        Return 0
    End Function
    ''' <summary>
    ''' Counts negative-balance days in a tariff period. With OnlyReturnFeeSize it first walks
    ''' forward to the period that contains now. A Recalculate schedule can move the start to the
    ''' last write-off. WithoutCheckPositiveDays switches off the positive-day, duplicate and
    ''' end-day filters.
    ''' </summary>
    Friend Function GetDaysWithNegativeBallanceOnTariff(ByVal Usr As User, ByVal Tariff As Settings.TarifInfo, ByVal LastFeeDate As Date, ByVal WithoutCheckPositiveDays As Boolean, ByVal DaysInLastMonthWithNegativeBallance2 As List(Of Date), ByVal DaysInLastMonthWithPositiveBallance2 As List(Of Date), ByVal FromCreate As Boolean, ByVal CurScheduledPay As User.BillingInfo.ScheduledPayingInfo, ByVal OnlyReturnFeeSize As Boolean) As Integer
        Try
            Dim RetVal As Integer = 0
            LastFeeDate = LastFeeDate
            Dim PrevFeeDate As Date, NextFeeDate As Date
            ' Without OnlyReturnFeeSize the loop runs once and uses the period around LastFeeDate.
            Do : PrevFeeDate = GetPrevTariffFeeDateFromDate(Usr, Tariff, LastFeeDate, False, False)
                NextFeeDate = GetNextTariffFeeDateFromDate(Usr, Tariff, PrevFeeDate) : If Not OnlyReturnFeeSize Then Exit Do
                ' Stops for a FreeLen tariff whose PeriodLen is below 1, which would otherwise not
                ' advance.
                If Not (Not Tariff.DayOrMonth2 = Settings.TarifInfo.TariffPaymentPerion.FreeLen Or Tariff.PeriodLen >= 1) Then Exit Do
                ' Stops once NextFeeDate is now or later, that is, when the period containing now
                ' has been reached.
                If ((Now - PrevFeeDate).TotalDays > 0 And (Now - NextFeeDate).TotalDays > 0) = False Then Exit Do
                LastFeeDate = GetNextTariffFeeDateFromDate(Usr, Tariff, LastFeeDate)
            Loop
            Dim AddDays As Integer = 0
            ' For a Recalculate schedule whose last write-off lies in the past and at least a day
            ' after the period start, counting starts from the write-off day instead. The
            ' FeeDivSecs added here is then dropped by the truncation below.
            If CurScheduledPay.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.Recalculate AndAlso (Now - Usr.Billing.LastFeeWriteOff).TotalSeconds > 0 _
                And (Usr.Billing.LastFeeWriteOff - PrevFeeDate).TotalDays >= 1 Then
                If AddDays < 0 Then AddDays = 0
                PrevFeeDate = Usr.Billing.LastFeeWriteOff.Date.AddSeconds(Usr.Billing.FeeDivSecs)
            End If
            PrevFeeDate = PrevFeeDate.Date
            ' ProcessCurDate runs on the user before counting, only when the schedule requests it.
            If CurScheduledPay.DoProcessCurDate Then Core_Base.ProcessCurDate(Usr)
            If OnlyReturnFeeSize Then FromCreate = True
            Dim DaysInLastMonthWithNegativeBallance2_ As New List(Of Date)
            For i As Integer = DaysInLastMonthWithNegativeBallance2.Count - 1 To 0 Step -1
                If ((DaysInLastMonthWithNegativeBallance2.Item(i) - PrevFeeDate).TotalDays >= 0 And FromCreate = False _
                    Or (DaysInLastMonthWithNegativeBallance2.Item(i) - PrevFeeDate).TotalDays >= 0 And FromCreate = True) _
                            And (NextFeeDate - DaysInLastMonthWithNegativeBallance2.Item(i)).TotalDays >= 0 Then
                    ' Without the filters, every entry in the window is counted, including repeats
                    ' and an entry equal to NextFeeDate.
                    If Not WithoutCheckPositiveDays Then
                        If DaysInLastMonthWithPositiveBallance2.IndexOf(DaysInLastMonthWithNegativeBallance2.Item(i)) < 0 Then
                            ' The local list keeps a day that appears several times in the input
                            ' from being counted more than once.
                            If DaysInLastMonthWithNegativeBallance2_.IndexOf(DaysInLastMonthWithNegativeBallance2.Item(i)) < 0 Then
                                ' NextFeeDate is not truncated in this method, so only an entry
                                ' exactly equal to the next fee moment is skipped.
                                If (NextFeeDate - DaysInLastMonthWithNegativeBallance2.Item(i)).TotalDays <> 0 Then
                                    DaysInLastMonthWithNegativeBallance2_.Add(DaysInLastMonthWithNegativeBallance2.Item(i))
                                    RetVal += 1
                                End If
                            End If
                        End If
                    Else
                        RetVal += 1
                    End If
                End If
            Next
            Return RetVal + AddDays
        Catch ex As Exception
            Core_Base.ErrorToLog(ex, "", False, False, False)
        End Try
        Return 0
    End Function
    ''' <summary>
    ''' Counts the user's own positive-balance days in the half-open tariff period [previous fee
    ''' date, NextFeeDate), using the user's current tariff.
    ''' </summary>
    Friend Function GetDaysWithPositiveBallanceOnTariff(ByVal Usr As User, ByVal NextFeeDate As Date) As Integer
        Try
            Dim RetVal As Integer = 0
            Dim PrevFeeDate As Date = GetPrevTariffFeeDateFromDate(Usr, Usr.Billing.Tarif, NextFeeDate, False, False)
            For i As Integer = Usr.Billing.DaysInLastMonthWithPositiveBallance2.Count - 1 To 0 Step -1
                If (Usr.Billing.DaysInLastMonthWithPositiveBallance2.Item(i) - PrevFeeDate).TotalDays >= 0 And (NextFeeDate - Usr.Billing.DaysInLastMonthWithPositiveBallance2.Item(i)).TotalDays > 0 Then RetVal += 1
            Next
            Return RetVal
        Catch ex As Exception
            Core_Base.ErrorToLog(ex, "", False, False, False)
        End Try
        Return 0
    End Function
    ''' <summary>
    ''' Counts positive-balance days in a tariff period. For Recalculate and RecalculatePort
    ''' schedules the period starts at the date stored in the schedule's Tag; otherwise it is
    ''' derived from LastFeeDate and capped at now.
    ''' </summary>
    Friend Function GetDaysWithPositiveBallanceOnTariff(ByVal Usr As User, ByVal Tariff As Settings.TarifInfo, ByVal LastFeeDate As Date, ByVal DaysInLastMonthWithNegativeBallance2 As List(Of Date), ByVal DaysInLastMonthWithPositiveBallance2 As List(Of Date), ByVal CurScheduledPay As User.BillingInfo.ScheduledPayingInfo) As Integer
        Try
            Dim RetVal As Integer = 0
            LastFeeDate = LastFeeDate.Date
            Dim PrevFeeDate As Date = Now, NextFeeDate As Date = Now
            If CurScheduledPay.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.Recalculate Or CurScheduledPay.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.RecalculatePort Then
                ' The Tag must hold a value CDate can convert; otherwise the exception is logged
                ' and 0 is returned.
                PrevFeeDate = CDate(CurScheduledPay.Tag)
                NextFeeDate = GetNextTariffFeeDateFromDate(Usr, Tariff, PrevFeeDate).Date
            Else
                PrevFeeDate = GetPrevTariffFeeDateFromDate(Usr, Tariff, LastFeeDate, False, False)
                NextFeeDate = GetNextTariffFeeDateFromDate(Usr, Tariff, PrevFeeDate).Date
                ' Capping at now keeps positive days that lie in the future out of the count.
                If (NextFeeDate - Now).TotalSeconds > 0 Then NextFeeDate = Now
            End If
            Dim DaysInLastMonthWithNegativeBallance2_ As New List(Of Date)
            PrevFeeDate = PrevFeeDate.Date
            ' Only plain Recalculate moves the start to the last write-off. Here the start keeps
            ' its FeeDivSecs offset, and the end is recomputed from it without truncation.
            If CurScheduledPay.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.Recalculate Then
                If (Now - Usr.Billing.LastFeeWriteOff).TotalSeconds > 0 And (Usr.Billing.LastFeeWriteOff - PrevFeeDate).TotalDays >= 1 Then
                    PrevFeeDate = Usr.Billing.LastFeeWriteOff.Date.AddSeconds(Usr.Billing.FeeDivSecs)
                    NextFeeDate = GetNextTariffFeeDateFromDate(Usr, Tariff, PrevFeeDate)
                End If
            End If
            ' The range is half-open, [PrevFeeDate, NextFeeDate).
            For i As Integer = DaysInLastMonthWithPositiveBallance2.Count - 1 To 0 Step -1
                If (DaysInLastMonthWithPositiveBallance2.Item(i) - PrevFeeDate).TotalDays >= 0 And (NextFeeDate - DaysInLastMonthWithPositiveBallance2.Item(i)).TotalDays > 0 Then RetVal += 1
            Next
            Return RetVal
        Catch ex As Exception
            Core_Base.ErrorToLog(ex, "", False, False, False)
        End Try
        Return 0
    End Function
    ''' <summary>
    ''' Returns the first fee moment after LastFeeDate for a service, based on its payment type.
    ''' Types with no case, and any failure, yield tomorrow's fee moment.
    ''' </summary>
    Friend Function GetNextServiceFeeDateFromDate(ByVal Usr As User, ByVal MyService As Settings.CustomServiceInfo, ByVal LastFeeDate As Date, ByVal DaysInLastMonthWithNegativeBallance2 As List(Of Date), ByVal DaysInLastMonthWithPositiveBallance2 As List(Of Date), Optional ByVal ForceNextDate As Boolean = False, Optional ByVal TIND As Settings.TarifInfo = Nothing) As Date
        Try
            Dim BackupLastFeeDate As Date = LastFeeDate
            ' A year of 1 means an unset Date, and it is treated as now.
            If LastFeeDate.Year = 1 Then LastFeeDate = Now
            ' DiffSecs is negative when LastFeeDate is before that day's fee moment (midnight +
            ' FeeDivSecs). Example: FeeDivSecs 3600, LastFeeDate 00:30 gives -1800.
            Dim DiffSecs As Integer = (LastFeeDate - LastFeeDate.Date.AddSeconds(Usr.Billing.FeeDivSecs)).TotalSeconds
            Select Case MyService.PayAfterDay2
                ' Before today's fee moment the result is today's fee moment; otherwise it is
                ' tomorrow's. Example: fee at 01:00, Mar 5 00:30 gives Mar 5 01:00; Mar 5 02:00
                ' gives Mar 6 01:00.
                Case Settings.CustomServiceInfo.ServicePaymentType.Everyday, Settings.CustomServiceInfo.ServicePaymentType.DevideByDaysAtMonth
                    Dim m As Integer = If(DiffSecs < 0, 0, 1)
                    Dim NextFeeDate As Date = LastFeeDate.Date.AddDays(m).AddSeconds(Usr.Billing.FeeDivSecs)
                    ' Keeps the result from ever equalling the date that was passed in.
                    If NextFeeDate = BackupLastFeeDate Then NextFeeDate = NextFeeDate.AddDays(1)
                    Return NextFeeDate
                Case Settings.CustomServiceInfo.ServicePaymentType.AtSelectedDay
                    Dim ServiceTarifFeeD As Integer = MyService.ServiceFeeDate, MoveMonths As Integer = 0, MaxFeeDays As Integer = Date.DaysInMonth(LastFeeDate.Year, LastFeeDate.Month)
                    ' The month stays the same when the fee day is still ahead. The exception is a
                    ' fee day beyond the month's length while we are already on its last day: e.g.
                    ' fee day 31 on Feb 28 moves to Mar 31, while Feb 10 gives Feb 28.
                    If LastFeeDate.Day < ServiceTarifFeeD AndAlso Not (ServiceTarifFeeD > MaxFeeDays And LastFeeDate.Day = MaxFeeDays) Then
                        MoveMonths = 0
                    ElseIf LastFeeDate.Day = ServiceTarifFeeD Then
                        MoveMonths = If(DiffSecs < 0, 0, 1)
                    Else
                        MoveMonths = 1
                    End If
                    Dim NewMonth As Date = LastFeeDate.AddMonths(MoveMonths)
                    ' The fee day is clamped to the target month's length, so fee day 31 becomes
                    ' 30 in April.
                    If ServiceTarifFeeD > Date.DaysInMonth(NewMonth.Year, NewMonth.Month) Then ServiceTarifFeeD = Date.DaysInMonth(NewMonth.Year, NewMonth.Month)
                    ' This builds the first of the target month, then adds fee day - 1 days and
                    ' the FeeDivSecs offset.
                    Dim ne As Date = NewMonth.Date.AddDays(-NewMonth.Day + 1).AddDays(ServiceTarifFeeD - 1).AddSeconds(Usr.Billing.FeeDivSecs)
                    Return ne
                ' Uses the same month rule as AtSelectedDay, with the user's creation day as the
                ' fee day.
                Case Settings.CustomServiceInfo.ServicePaymentType.FromCreationDate
                    Dim ServiceTarifFeeD As Integer = Usr.Billing.CreationDate.Day, MoveMonths As Integer = 0, MaxFeeDays As Integer = Date.DaysInMonth(LastFeeDate.Year, LastFeeDate.Month)
                    If LastFeeDate.Day < ServiceTarifFeeD AndAlso Not (ServiceTarifFeeD > MaxFeeDays And LastFeeDate.Day = MaxFeeDays) Then
                        MoveMonths = 0
                    ElseIf LastFeeDate.Day = ServiceTarifFeeD Then
                        MoveMonths = If(DiffSecs < 0, 0, 1)
                    Else
                        MoveMonths = 1
                    End If
                    Dim NewMonth As Date = LastFeeDate.AddMonths(MoveMonths)
                    If ServiceTarifFeeD > Date.DaysInMonth(NewMonth.Year, NewMonth.Month) Then ServiceTarifFeeD = Date.DaysInMonth(NewMonth.Year, NewMonth.Month)
                    Return NewMonth.Date.AddDays(-NewMonth.Day + 1).AddDays(ServiceTarifFeeD - 1).Date.AddSeconds(Usr.Billing.FeeDivSecs)
                ' The time of day is dropped; the next fee is PeriodLen days later for FreeLen,
                ' otherwise one calendar month later.
                Case Settings.CustomServiceInfo.ServicePaymentType.Everymonth
                    Dim ne As Date
                    If MyService.DayOrMonth2 = Settings.CustomServiceInfo.ServicePaymentPerion.FreeLen Then
                        ne = LastFeeDate.Date.AddDays(MyService.PeriodLen)
                    Else
                        ne = LastFeeDate.Date.AddMonths(1)
                    End If
                    Return ne.AddSeconds(Usr.Billing.FeeDivSecs)
                ' Follows the tariff schedule. Starting at the user's FeeTime fee moment, each
                ' tariff period is tried until the first scheduled payment's date differs from
                ' both the candidate and LastFeeDate.
                Case Settings.CustomServiceInfo.ServicePaymentType.WithFee
                    If ForceNextDate = False Then
                        If IsNothing(TIND) Then TIND = Usr.Billing.Tarif
                        Dim NextFeeDate As Date = Usr.Billing.FeeTime.Date.AddSeconds(Usr.Billing.FeeDivSecs)
                        Dim UF_ As User.BillingInfo.ScheduledPayingInfo()
                        ' The returned array must have at least one element, because index 0 is
                        ' read without a check.
                        Do : UF_ = AddNextTariffSubscrFee(Usr, TIND, NextFeeDate, {AddSubscrFeeOptionsInfo.StandartFee, AddSubscrFeeOptionsInfo.PortFee}, False, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2)
                            If NextFeeDate = UF_(0).PayDate Or LastFeeDate = UF_(0).PayDate Then Else Exit Do
                            NextFeeDate = GetNextTariffFeeDateFromDate(Usr, TIND, NextFeeDate)
                        Loop
                        Return UF_(0).PayDate
                    Else
                        ' The forced path always uses the user's current tariff and ignores TIND.
                        Return GetNextTariffFeeDateFromDate(Usr, Usr.Billing.Tarif, LastFeeDate)
                    End If
                ' AfterNdays gives the fee moment GetoutAfterPeriod days after LastFeeDate; any
                ' other one-time type returns the service's ShutdownTime unchanged.
                Case Settings.CustomServiceInfo.ServicePaymentType.OneTime
                    If MyService.OnetimePaymentType = Settings.CustomServiceInfo.ServiceOneTimePaymentType.AfterNdays Then
                        Return LastFeeDate.Date.AddDays(MyService.GetoutAfterPeriod).AddSeconds(Usr.Billing.FeeDivSecs)
                    Else
                        Return MyService.ShutdownTime
                    End If
            End Select
        Catch ex As Exception
            Core_Base.ErrorToLog(ex, "", False, False, False)
        End Try
        Return Today.AddDays(1).AddSeconds(Usr.Billing.FeeDivSecs)
    End Function
    ''' <summary>
    ''' Returns the fee moment at or before LastFeeDate for a service, or one month earlier when
    ''' AlwaysPrevMonth is set. Types with no case, and any failure, yield yesterday's fee moment.
    ''' </summary>
    Friend Function GetPrevServiceFeeDateFromDate(ByVal Usr As User, ByVal MyService As Settings.CustomServiceInfo, ByVal LastFeeDate As Date, Optional ByVal AlwaysPrevMonth As Boolean = False) As Date
        Try
            ' An unset date (Date.MinValue) is treated as now.
            If LastFeeDate = Nothing Then LastFeeDate = Now
            Dim DiffSecs As Integer = (LastFeeDate - LastFeeDate.Date.AddSeconds(Usr.Billing.FeeDivSecs)).TotalSeconds
            LastFeeDate = LastFeeDate.Date
            Select Case MyService.PayAfterDay2
                Case Settings.CustomServiceInfo.ServicePaymentType.Everyday, Settings.CustomServiceInfo.ServicePaymentType.DevideByDaysAtMonth
                    Dim m As Integer = If(DiffSecs > 0, 0, 1)
                    Dim NextFeeDate As Date = LastFeeDate.AddDays(-m).AddSeconds(Usr.Billing.FeeDivSecs)
                    ' The check compares against midnight of the input day, so the result always
                    ' ends at least one second before it. Example: fee at 01:00, Mar 5 02:00 first
                    ' gives Mar 5 01:00 and is then moved back to Mar 4 01:00.
                    If (LastFeeDate - NextFeeDate).TotalSeconds < 1 Then NextFeeDate = NextFeeDate.AddDays(-1)
                    Return NextFeeDate
                Case Settings.CustomServiceInfo.ServicePaymentType.AtSelectedDay
                    ' Before the fee day, the previous month is used. On the fee day, the current
                    ' month is used only once the fee moment has passed. After the fee day, the
                    ' current month is used. Example: fee day 15, Mar 20 gives Mar 15 and Mar 10
                    ' gives Feb 15.
                    Dim ServiceTarifFeeD As Integer = MyService.ServiceFeeDate, MoveMonths As Integer = 0
                    If LastFeeDate.Day < ServiceTarifFeeD Then
                        MoveMonths = 1
                    ElseIf LastFeeDate.Day = ServiceTarifFeeD Then
                        MoveMonths = If(DiffSecs > 0, 0, 1)
                    Else
                        MoveMonths = 0
                    End If
                    Dim NewMonth As Date = LastFeeDate.AddMonths(-MoveMonths)
                    ' This overrides the choice above: a fee day later than the input day, or
                    ' AlwaysPrevMonth, always selects the preceding month.
                    If ServiceTarifFeeD > LastFeeDate.Day Or AlwaysPrevMonth = True Then
                        NewMonth = LastFeeDate.AddMonths(-1)
                    End If
                    If ServiceTarifFeeD > Date.DaysInMonth(NewMonth.Year, NewMonth.Month) Then ServiceTarifFeeD = Date.DaysInMonth(NewMonth.Year, NewMonth.Month)
                    Dim ne As Date = NewMonth.AddDays(-NewMonth.Day + 1).AddDays(ServiceTarifFeeD - 1).AddSeconds(Usr.Billing.FeeDivSecs)
                    Return ne
                ' Uses the same logic as AtSelectedDay, with the user's creation day as the fee
                ' day.
                Case Settings.CustomServiceInfo.ServicePaymentType.FromCreationDate
                    Dim ServiceTarifFeeD As Integer = Usr.Billing.CreationDate.Day, MoveMonths As Integer = 0
                    If LastFeeDate.Day < ServiceTarifFeeD Then
                        MoveMonths = 1
                    ElseIf LastFeeDate.Day = ServiceTarifFeeD Then
                        MoveMonths = If(DiffSecs > 0, 0, 1)
                    Else
                        MoveMonths = 0
                    End If
                    Dim NewMonth As Date = LastFeeDate.AddMonths(-MoveMonths)
                    If ServiceTarifFeeD > LastFeeDate.Day Or AlwaysPrevMonth = True Then
                        NewMonth = LastFeeDate.AddMonths(-1)
                    End If
                    If ServiceTarifFeeD > Date.DaysInMonth(NewMonth.Year, NewMonth.Month) Then ServiceTarifFeeD = Date.DaysInMonth(NewMonth.Year, NewMonth.Month)
                    Return NewMonth.AddDays(-NewMonth.Day + 1).AddDays(ServiceTarifFeeD - 1).AddSeconds(Usr.Billing.FeeDivSecs)
                ' Steps back PeriodLen days for FreeLen, otherwise one calendar month, from the
                ' input's midnight.
                Case Settings.CustomServiceInfo.ServicePaymentType.Everymonth
                    Dim ne As Date
                    If MyService.DayOrMonth2 = Settings.CustomServiceInfo.ServicePaymentPerion.FreeLen Then
                        ne = LastFeeDate.AddDays(-MyService.PeriodLen)
                    Else
                        ne = LastFeeDate.AddMonths(-1)
                    End If
                    Return ne.AddSeconds(Usr.Billing.FeeDivSecs)
                ' Delegates to the user's current tariff, using the truncated date.
                Case Settings.CustomServiceInfo.ServicePaymentType.WithFee
                    Return GetPrevTariffFeeDateFromDate(Usr, Usr.Billing.Tarif, LastFeeDate, False, False)
                ' A one-time service always reports today's fee moment, whatever date was passed.
                Case Settings.CustomServiceInfo.ServicePaymentType.OneTime
                    Return Today.AddSeconds(Usr.Billing.FeeDivSecs)
            End Select
        Catch ex As Exception
            Core_Base.ErrorToLog(ex, "", False, False, False)
        End Try
        Return Today.AddDays(-1).AddSeconds(Usr.Billing.FeeDivSecs)
    End Function
    ''' <summary>
    ''' Returns the first tariff fee moment after LastFeeDate. Daily types step by day.
    ''' Selected-day, creation-day and personal-day schedules share the month logic below.
    ''' Everymonth without a personal day steps by period.
    ''' </summary>
    Friend Function GetNextTariffFeeDateFromDate(ByVal Usr As User, ByVal MyTariff As Settings.TarifInfo, ByVal LastFeeDate As Date) As Date
        Try
            Dim BackupLastFeeDate As Date = LastFeeDate
            If LastFeeDate.Year = 1 Then LastFeeDate = Now
            Dim DiffSecs As Integer = (LastFeeDate - LastFeeDate.Date.AddSeconds(Usr.Billing.FeeDivSecs)).TotalSeconds, ServiceTarifFeeD As Integer
            Select Case MyTariff.DayOrMonthCost
                Case Settings.TarifInfo.TariffPaymentType.Everyday, Settings.TarifInfo.TariffPaymentType.DevideByDaysAtMonth
                    LastFeeDate = LastFeeDate.Date
                    Dim m As Integer = If(DiffSecs < 0, 0, 1)
                    Dim NextFeeDate As Date = LastFeeDate.AddDays(m).AddSeconds(Usr.Billing.FeeDivSecs)
                    If NextFeeDate = BackupLastFeeDate Then NextFeeDate = NextFeeDate.AddDays(1)
                    Return NextFeeDate
                Case Settings.TarifInfo.TariffPaymentType.AtSelectedDay, Settings.TarifInfo.TariffPaymentType.FromCreationDate
                    ' An unset fee day of 0 is written back into the tariff object as 1.
                    If MyTariff.TarifFeeDate = 0 Then MyTariff.TarifFeeDate = 1
                    ServiceTarifFeeD = If(MyTariff.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.AtSelectedDay, MyTariff.TarifFeeDate, Usr.Billing.CreationDate.Day)
                Case Settings.TarifInfo.TariffPaymentType.Everymonth
                    ' A personal fee day of 1 to 31 sends Everymonth tariffs to the shared month
                    ' logic below, where that day becomes the fee day.
                    If Usr.Billing.PersonalFeeDayOfMonth > 0 And Usr.Billing.PersonalFeeDayOfMonth <= 31 Then
                    Else
                        ' The time of day is kept only for a FreeLen tariff whose PeriodLen is
                        ' below 1.
                        If Not (MyTariff.DayOrMonth2 = Settings.TarifInfo.TariffPaymentPerion.FreeLen) Or MyTariff.PeriodLen >= 1 Then LastFeeDate = LastFeeDate.Date
                        Dim ne As Date
                        If MyTariff.DayOrMonth2 = Settings.TarifInfo.TariffPaymentPerion.FreeLen Then
                            ne = LastFeeDate.AddDays(MyTariff.PeriodLen).AddSeconds(Usr.Billing.FeeDivSecs)
                        Else
                            ne = LastFeeDate.AddMonths(1)
                        End If
                        ne = ne.AddSeconds(Usr.Billing.FeeDivSecs)
                        Return ne
                    End If
                Case Else
                    ' Unhandled payment types leave the Try and return tomorrow's fee moment.
                    Exit Try
            End Select
            LastFeeDate = LastFeeDate.Date
            Dim IsPersonPayDay As Boolean = False
            ' A valid personal fee day overrides the tariff's or creation day for every
            ' month-based type.
            If Usr.Billing.PersonalFeeDayOfMonth > 0 And Usr.Billing.PersonalFeeDayOfMonth <= 31 Then
                ServiceTarifFeeD = Usr.Billing.PersonalFeeDayOfMonth
                IsPersonPayDay = True
            End If
            Dim MoveMonths As Integer = 0, MaxFeeDays As Integer = Date.DaysInMonth(LastFeeDate.Year, LastFeeDate.Month)
            ' Uses the same month choice as the service version: the same month while the fee day
            ' is ahead, and the next month past it or when clamped at month end.
            If LastFeeDate.Day < ServiceTarifFeeD AndAlso Not (ServiceTarifFeeD > MaxFeeDays And LastFeeDate.Day = MaxFeeDays) Then
                MoveMonths = 0
            ElseIf LastFeeDate.Day = ServiceTarifFeeD Then
                MoveMonths = If(DiffSecs < 0, 0, 1)
            Else
                MoveMonths = 1
            End If
            Dim NewMonth As Date = LastFeeDate.AddMonths(MoveMonths)
            If ServiceTarifFeeD > Date.DaysInMonth(NewMonth.Year, NewMonth.Month) Then ServiceTarifFeeD = Date.DaysInMonth(NewMonth.Year, NewMonth.Month)
            Dim ResultDate As Date = Nothing
            ResultDate = NewMonth.AddDays(-NewMonth.Day + 1).AddDays(ServiceTarifFeeD - 1).AddSeconds(Usr.Billing.FeeDivSecs)
            If IsPersonPayDay = True Then
                ' With a personal fee day, a result more than 0.1 day before that day's change
                ' date moves one month later, so no fee falls before the change.
                If (Usr.Billing.PersonalFeeDayOfMonthChangeDate - ResultDate).TotalDays > 0.1 Then ResultDate = ResultDate.AddMonths(1)
            Else
                ' A result on the same calendar day as the input moves a month on. Example: fee
                ' day 10, fee at 01:00, Mar 10 00:30 first gives Mar 10 01:00, then Apr 10 01:00.
                If LastFeeDate.Date = ResultDate.Date AndAlso (MyTariff.PeriodLen >= 1 Or Not MyTariff.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.Everymonth) Then ResultDate = ResultDate.AddMonths(1)
            End If
            Return ResultDate
        Catch ex As Exception
            Core_Base.ErrorToLog(ex, "", False, False, False)
        End Try
        Return Today.AddDays(1).AddSeconds(Usr.Billing.FeeDivSecs)
    End Function
End Class
End Namespace
