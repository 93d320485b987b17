' Recomputes speed limits and drives periodic background jobs from the shared MyParams state: log
' flushing and error reporting, loading the bad-host and good-host lists, refreshing money rates,
' re-resolving hosts, expiring user services and spotting duplicate device entries. The methods
' read and write shared MyParams fields and class-level timestamps and flags. Most of them compare
' the current time with a stored timestamp to run at most once per interval. Slow work runs on new
' named threads so the caller returns quickly. Nearly every method catches its own exceptions and
' passes them to ErrorToLog, so a failure in one job does not stop the others.
Imports System.Management
Imports ZentaLia.Settings
Imports System.Net
Imports System.Threading
Imports System.IO
Imports System.Text

Namespace ZentaLia
Partial Class BG_Class

#Region "Declarations"

    'TimeLimit 24h
#End Region


#Region "Procedures"


    ''' <summary>
    ''' Drains two queues in one pass: it appends queued log lines to a size-capped, rotating log
    ''' file, then sends queued error texts over HTTP. The two parts have separate Try blocks, so a
    ''' failure in writing the file does not stop error reporting.
    ''' </summary>
    Friend Sub WriteLogs()
        Try
            Try
                '***** LOG TO FILE *****
                If MyParams.LogStack.Count > 0 Then
                    Dim LogsLst As New List(Of String)
                    ' The queue is copied and emptied inside one lock, so other code that locks
                    ' LogStack waits for the swap. RemoveRange removes only as many entries as
                    ' were copied.
                    SyncLock MyParams.LogStack
                        LogsLst.AddRange(MyParams.LogStack)
                        MyParams.LogStack.RemoveRange(0, LogsLst.Count)
                    End SyncLock
                    ' When LogSuffix is empty it falls back to ConfPath, and that value is stored,
                    ' so later calls skip this step.
                    If MyParams.LogSuffix.Length = 0 Then MyParams.LogSuffix = ConfPath
                    Dim MainLogFileName = PreparePath(MyParams.LogSuffix + "\Log.txt")
                    ' The writer is opened once in append mode and kept open between calls.
                    ' AutoFlush pushes each line to disk as it is written.
                    If IsNothing(Main_Log_File) Then
                        Main_Log_File = New StreamWriter(MainLogFileName, True, New UTF8Encoding)
                        Main_Log_File.AutoFlush = True
                    End If
                    If Not IsNothing(Main_Log_File) Then
                        Dim mif As New FileInfo(MainLogFileName)
                        ' The running size starts at the file's current length and grows as lines
                        ' are written, so a rotation check needs no new FileInfo for each line.
                        Dim ls As Long = mif.Length
                        ' The limit is in megabytes: MaxLogFileSize 5 gives 5 × 1048576 = 5242880
                        ' bytes, and full logging raises it to 100 MB.
                        Dim MaxSize As Long = 1048576 * If(FULL_LOG, 100, MyParams.MaxLogFileSize)
                        For Each item In LogsLst
                            If Not IsNothing(item) Then
                                Main_Log_File.WriteLine(item)
                                ' This is an estimate: item.Length counts characters, and the 2
                                ' covers the line terminator. For example, a file at 1048570 with
                                ' a 1 MB limit and a 10-character line reaches 1048582, which
                                ' triggers rotation.
                                ls += item.Length + 2
                                ' Rotation closes the writer first so the file is no longer held
                                ' open, then renames it, then opens a new empty file under the
                                ' original name.
                                If ls >= MaxSize Then
                                    Try
                                        Main_Log_File.Flush()
                                        Main_Log_File.Close()
                                        Main_Log_File.Dispose()
                                        Main_Log_File = Nothing
                                    Catch ex As Exception
                                        ErrorToLog(ex, "", False, False, False)
                                    End Try
                                    Try
                                        ' Only one older copy is kept. The old file takes the full
                                        ' name plus "_old.txt", so Log.txt becomes
                                        ' Log.txt_old.txt, and any earlier copy is deleted before
                                        ' the move.
                                        If File.Exists(MainLogFileName & "_old.txt") Then Kill(MainLogFileName & "_old.txt")
                                        File.Move(MainLogFileName, MainLogFileName & "_old.txt")
                                    Catch ex As Exception
                                        ErrorToLog(ex, "", False, False, False)
                                    End Try
                                    Main_Log_File = New StreamWriter(MainLogFileName, True, New UTF8Encoding)
                                    Main_Log_File.AutoFlush = True
                                End If
                            End If
                        Next
                        Main_Log_File.Flush()
                    End If
                    LogsLst.Clear()
                    LogsLst = Nothing
                End If
            Catch ex As Exception
            End Try

            Try
                '***** SEND ERROR TO COMPANY *****
                If MyParams.ErrorsStack.Count > 0 And Not TMP_NoReport And MyParams.AnonymStat Then
                    Dim ErrsLst As New List(Of String)
                    ' The errors are moved out of the queue before sending, so entries that fail
                    ' to send or are skipped are not retried.
                    ErrsLst.AddRange(MyParams.ErrorsStack)
                    MyParams.ErrorsStack.RemoveRange(0, ErrsLst.Count)
                    Dim Client As New MyWebClient
                    Try
                        ' All three TLS versions are enabled on the process-wide
                        ' ServicePointManager before the HTTPS requests. A failure here is
                        ' ignored.
                        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls Or SecurityProtocolType.Tls11 Or SecurityProtocolType.Tls12
                    Catch ex As Exception
                    End Try
                    For i = 0 To ErrsLst.Count - 1
                        Dim Text As String = ""
                        ' The local offset from UTC in hours is subtracted from the file date's
                        ' Unix time. At +3 hours, 10800 seconds are subtracted before the value is
                        ' sent as ver.
                        Dim MatchOffSet As Single = (Date.Now - Date.UtcNow).TotalHours
                        Dim Ver As Long = DateToUNIXtime(MyParams.MyFileDate) - MatchOffSet * 3600
                        Dim Err As String = ErrsLst(i)
                        ' Identical error texts are sent only once. Their string hashes are
                        ' remembered in SendedErrs across calls.
                        Dim ErrHash As Integer = Err.GetHashCode
                        Dim Index As Integer = SendedErrs.IndexOf(ErrHash)
                        If Index >= 0 Then Continue For
                        ' The oldest hash is dropped once the list passes 512 entries, so the list
                        ' stays at no more than 513 entries.
                        If SendedErrs.Count > 512 Then SendedErrs.RemoveAt(0)
                        SendedErrs.Add(ErrHash)
                        ' The report is Base64-encoded, and '+' and '?' are percent-escaped so
                        ' they survive inside the query string.
                        Dim FullUrl = "https://bugs.example/addbug.php?ver=" & Ver & "&report=" & GenerateBASE64_2(Err).Replace("+", "%2B").Replace("?", "%3F")
                        Text = Client.DownloadMyString(FullUrl, 10000).Trim
                        ' A NO_REPORT reply turns reporting off for the rest of the run. Exit Sub
                        ' drops the errors still left in ErrsLst.
                        If Text = "NO_REPORT" Then
                            TMP_NoReport = True
                            Exit Sub
                        End If
                    Next
                    ErrsLst.Clear()
                    ErrsLst = Nothing
                End If
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
                ' Any exception during sending also turns reporting off, so later calls stop
                ' trying.
                TMP_NoReport = True
            End Try
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the bad-host list in one of two ways. The newer method starts a worker thread
    ''' (ProcessSIGN) when it is due, and returns. Otherwise the newer of two local dump.xml files
    ''' is loaded on a loader thread.
    ''' </summary>
    Protected Friend Sub ReadBadHosts()
        Try
            If Not MyParams.ImportBadHosts Then Exit Sub
            ' ReadOnlyBadhostDump is a one-shot request: it skips the newer method for this call
            ' and forces the local dump to load whatever its timestamp.
            If ReadOnlyBadhostDump Then
                ReadOnlyBadhostDump = False
                IgnoreBadHostsTime = True
            Else
                ' A last-dump date in the future, for example after the clock was moved back, is
                ' reset to MinValue so the 6-hour check below passes.
                If (MyParams.BadHost_LastDumpDate - Now).TotalSeconds > 0 Then
                    MyParams.BadHost_LastDumpDate = Date.MinValue
                End If
                If MyParams.NewBadHostsAlgoritm Then
                    ' The worker starts when more than 6 hours have passed since the last dump or
                    ' the ignore flag is set, and only if no read is already running. In every
                    ' other case the local dump file is loaded below.
                    If (Now - MyParams.BadHost_LastDumpDate).TotalHours > 6 Or BG_Worker.IgnoreBadHostsTime Then
                        If Not NowReadNewBadHosts Then
                            Dim MyReader As New ZentaLia.NewBadHost
                            Dim myThreadDelegate As New ThreadStart(AddressOf MyReader.ProcessSIGN)
                            Dim TH As New Thread(myThreadDelegate)
                            Try
                                TH.Name = "New_BadHosts_Worker"
                            Catch ex As Exception
                            End Try
                            TH.Start()
                            Exit Sub
                        End If
                    End If
                End If
            End If
            Dim HostsFile, confile As String
            HostsFile = PreparePath(ExecutablePath & "\BadHosts\dump.xml")
            confile = PreparePath(ConfPath & "\BadHosts\dump.xml")
            FullLog("BG_C - ReadBadHosts")
            ' If neither the application folder nor the config folder holds a dump, there is
            ' nothing to load.
            If Not File.Exists(confile) And Not File.Exists(HostsFile) Then Exit Sub
            ' For a missing file, FileInfo reports the earliest possible file time, so a
            ' config-folder copy always wins when the application-folder copy is absent.
            Dim fi As New FileInfo(HostsFile)
            If File.Exists(confile) Then
                Dim ccfi As New FileInfo(confile)
                If ccfi.LastWriteTime > fi.LastWriteTime Then
                    HostsFile = confile
                    fi = ccfi
                End If
            End If
            If Not IgnoreBadHostsTime Then
                ' When the file is no more than a minute newer than the last read, or nothing has
                ' been read yet, the load goes ahead only if no "BadHosts" LAN list exists. In
                ' that case the list is created and logged first. An existing list with an
                ' unchanged file ends the call.
                If (fi.LastWriteTime - MyParams.LastBadHostsReadTime).TotalMinutes <= 1 Or MyParams.LastBadHostsReadTime = Nothing Then
                    Dim Index As Integer = FindLanIndex("BadHosts")
                    If Index < 0 Then
                        Dim li As New LanListInfo("BadHosts", "", False, 0, 0, 0, 0, 0, New List(Of Long), 0, 0, 0, 0, 0, 0)
                        WriteActionLog(InitiatorAction.LanListAdd, InitiatorType.Auto, 0, li.GUID, 0, li.Name, "", "")
                        MyParams.LansList.Add(li)
                    Else
                        Exit Sub
                    End If
                End If
                ' The file time, not the current time, is stored, so the next comparison is
                ' against the same clock as the file.
                MyParams.LastBadHostsReadTime = fi.LastWriteTime
            End If
            ' The ignore flag is cleared before the loader starts, so a forced reload applies to
            ' one load only.
            IgnoreBadHostsTime = False
            Dim MyBH As New NewBadHost
            MyBH.BadHostFile = HostsFile
            Dim myThreadDelegate1 As New ThreadStart(AddressOf MyBH.LoadBadHostFile)
            Dim TH1 As New Thread(myThreadDelegate1)
            Try
                TH1.Name = "New_BadHosts_Loader"
            Catch ex As Exception
            End Try
            TH1.Start()
            FullLog("BG_C - ReadBadHosts END")
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Does the same as ReadBadHosts for the good-host list. It uses its own flags and timestamps,
    ''' GoodHosts\register.xml, and a "GoodHosts" LAN list.
    ''' </summary>
    Protected Friend Sub ReadGoodHosts()
        Try
            If Not MyParams.ImportGoodHosts Then Exit Sub
            If ReadOnlyGoodhostDump Then
                ReadOnlyGoodhostDump = False
                IgnoreGoodHostsTime = True
            Else
                If (MyParams.GoodHost_LastDumpDate - Now).TotalSeconds > 0 Then
                    MyParams.GoodHost_LastDumpDate = Date.MinValue
                End If
                If MyParams.NewGoodHostsAlgoritm Then
                    If (Now - MyParams.GoodHost_LastDumpDate).TotalHours > 6 Or BG_Worker.IgnoreGoodHostsTime Then
                        If Not NowReadNewGoodHosts Then
                            Dim MyReader As New ZentaLia.NewGoodHost
                            Dim myThreadDelegate As New ThreadStart(AddressOf MyReader.ProcessSIGN)
                            Dim TH As New Thread(myThreadDelegate)
                            Try
                                TH.Name = "New_GoodHosts_Worker"
                            Catch ex As Exception
                            End Try
                            TH.Start()
                            Exit Sub
                        End If
                    End If
                End If
            End If
            Dim HostsFile, confile As String
            HostsFile = PreparePath(ExecutablePath & "\GoodHosts\register.xml")
            confile = PreparePath(ConfPath & "\GoodHosts\register.xml")
            FullLog("BG_C - ReadGoodHosts")
            If Not File.Exists(confile) And Not File.Exists(HostsFile) Then Exit Sub
            Dim fi As New FileInfo(HostsFile)
            If File.Exists(confile) Then
                Dim ccfi As New FileInfo(confile)
                If ccfi.LastWriteTime > fi.LastWriteTime Then
                    HostsFile = confile
                    fi = ccfi
                End If
            End If
            If Not IgnoreGoodHostsTime Then
                ' As with bad hosts, a file that has not changed ends the call only when the
                ' "GoodHosts" LAN list already exists.
                If (fi.LastWriteTime - MyParams.LastGoodHostsReadTime).TotalMinutes <= 1 Or MyParams.LastGoodHostsReadTime = Nothing Then
                    Dim Index As Integer = FindLanIndex("GoodHosts")
                    If Index < 0 Then
                        Dim li As New LanListInfo("GoodHosts", "", False, 0, 0, 0, 0, 0, New List(Of Long), 0, 0, 0, 0, 0, 0)
                        WriteActionLog(InitiatorAction.LanListAdd, InitiatorType.Auto, 0, li.GUID, 0, li.Name, "", "")
                        MyParams.LansList.Add(li)
                    Else
                        Exit Sub
                    End If
                End If
                MyParams.LastGoodHostsReadTime = fi.LastWriteTime
            End If
            IgnoreGoodHostsTime = False
            Dim MyBH As New NewGoodHost
            MyBH.GoodHostFile = HostsFile
            Dim myThreadDelegate1 As New ThreadStart(AddressOf MyBH.LoadGoodHostFile)
            Dim TH1 As New Thread(myThreadDelegate1)
            Try
                TH1.Name = "New_GoodHosts_Loader"
            Catch ex As Exception
            End Try
            TH1.Start()
            FullLog("BG_C - ReadGoodHosts END")
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Refreshes money rates at most once an hour, and only while card payments are enabled. The
    ''' work runs on a separate STA thread.
    ''' </summary>
    <STAThread()> _
    Protected Friend Sub CheckMoneyRates()
        Try
            If (Date.Now - LastCheckMoneyRates).TotalMinutes > 60 And MyParams.EnablePayCreditCards Then
                ' The timestamp is set before the thread starts, so a slow or failing refresh is
                ' not restarted for another hour.
                LastCheckMoneyRates = Date.Now
                Dim MyM As New MoneyRates
                Dim myThreadDelegate As New ThreadStart(AddressOf MyM.CheckMoneyRates)
                Dim TH As New Thread(myThreadDelegate)
                ' The new thread's apartment state is set to STA through Core_Win before Start,
                ' because it cannot be changed after the thread begins.
                Core_Win.WinSetApartmentState(TH, ApartmentState.STA)
                Try
                    TH.Name = "CheckMoneyRates"
                Catch ex As Exception
                End Try
                TH.Start()
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Once every RefreshLanListsInterval minutes, it may flush the DNS cache and start a
    ''' background resolve of the host cache. Every path that does not start the resolver sets
    ''' FirstHostResolvingEnded, so nothing waiting on that flag is left blocked.
    ''' </summary>
    Protected Friend Sub CheckToResolveHosts()
        Try
            ' A last-refresh time in the future, for example after a clock change, is reset to
            ' now. This restarts the interval instead of waiting until the clock catches up.
            If (Date.Now - MyParams.LastRefHostIPs).TotalSeconds < 0 Then MyParams.LastRefHostIPs = Date.Now
            If (Date.Now - MyParams.LastRefHostIPs).TotalMinutes >= MyParams.RefreshLanListsInterval Then
                Dim LogedInNormally As Boolean = True
                ' Resolving goes ahead only when at least one logged-in device entry reports a
                ' version number below 636. Entries with no version are ignored.
                For i = MyParams.MTikObjects.Count - 1 To 0 Step -1
                    Dim Obj = MyParams.MTikObjects(i)
                    If Not IsNothing(Obj.MTik.Ver) AndAlso Obj.MTik.LogedIn AndAlso Obj.MTik.Ver.Ver_INT < 636 Then
                        LogedInNormally = False
                        Exit For
                    End If
                Next
                If Not LogedInNormally Then
                    ' The resolver cache is flushed, then a fixed public host is resolved as a
                    ' connectivity probe. A failed lookup throws, and the catch below still sets
                    ' the flag.
                    Dim DummyUint As UInteger = DnsFlushResolverCache()
                    Dim Entry As IPHostEntry = Dns.GetHostEntry("yandex.ru")
                    If Entry.AddressList.Length > 0 Then
                        ' The timestamp moves only when the probe returns addresses. After a
                        ' failed probe the next call tries again instead of waiting a full
                        ' interval.
                        MyParams.LastRefHostIPs = Date.Now
                        Dim TS As New HostResolver(Nothing, -1)
                        Dim myThreadDelegate As New ThreadStart(AddressOf TS.StartResolveHostCache)
                        Dim CommonCacheTH As New Thread(myThreadDelegate)
                        Core_Win.WinSetApartmentState(CommonCacheTH, ApartmentState.STA)
                        CommonCacheTH.Start()
                    Else
                        FirstHostResolvingEnded = True
                    End If
                Else
                    FirstHostResolvingEnded = True
                End If
            Else
                FirstHostResolvingEnded = True
            End If
        Catch ex As Exception
            FirstHostResolvingEnded = True
        End Try
    End Sub

    ''' <summary>
    ''' At most once a minute, disables user services whose end date has passed. For each service,
    ''' the end date is the earlier of StartDate plus GetoutAfterPeriod days and, when
    ''' DisableAfterPeriod is set, PlanedDisableDate.
    ''' </summary>
    Friend Sub CheckServices()
        Try
            If (Date.Now - LastCheckServices).TotalMinutes > 1 Then
                LastCheckServices = Date.Now
                Dim tmp_lst As New List(Of User)
                ' It works on a copy of UsersArray, so changes to the shared array during the scan
                ' do not disturb the loop. Each user has its own Try, so one bad user does not
                ' stop the rest.
                tmp_lst.AddRange(UsersArray)
                For i = tmp_lst.Count - 1 To 0 Step -1
                    Try
                        Dim Us As User = tmp_lst(i)
                        ' The loop runs backward, which keeps the indexes valid if disabling a
                        ' service removes it from CurServices.
                        For j = Us.Billing.CurServices.Count - 1 To 0 Step -1
                            Dim cs As CurServiceInfo = Us.Billing.CurServices(j)
                            ' PlanedState holds text, so this is a string comparison with "False".
                            If cs.PlanedState = "False" Then
                                Dim dsi As CustomServiceInfo = cs.DstService
                                If Not IsNothing(dsi) Then
                                    Dim DateGetOut As Date = Date.MaxValue
                                    Dim DatePlanedDisable As Date = Date.MaxValue
                                    If dsi.GetoutAfterPeriod > 0 Then
                                        DateGetOut = cs.StartDate.AddDays(dsi.GetoutAfterPeriod)
                                    End If
                                    If dsi.DisableAfterPeriod Then
                                        DatePlanedDisable = cs.PlanedDisableDate
                                    End If
                                    ' When both dates are set, the earlier one wins. For example,
                                    ' a start on day 1 with a 30-day period gives day 31, and a
                                    ' planned disable on day 10 moves the end to day 10.
                                    If DatePlanedDisable <> Date.MaxValue AndAlso (DateGetOut - DatePlanedDisable).TotalSeconds < 0 Then
                                        DateGetOut = DatePlanedDisable
                                    End If
                                    ' Once the current time passes the end date, the service is
                                    ' disabled with an automatic initiator, and a localized
                                    ' message naming the service and client is logged.
                                    If (Now - DateGetOut).TotalSeconds > 0 Then
                                        ProcessServiceDisable(dsi, Us, False, False, InitiatorType.Auto, 0, True, False, False, False)
                                        WriteToLog(String.Format(Strings(819), dsi.Name, Us.Autorize.Client), False)
                                    End If
                                End If
                            End If
                        Next
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                Next
                tmp_lst.Clear()
                tmp_lst = Nothing
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Looks for two device entries that appear to be the same unit under different parents. Such a
    ''' pair has the same positive version number, the same SoftID, and sector-write counts since
    ''' reboot within 1000 of each other. The first pair found, as two parent GUIDs, is stored in
    ''' MyParams.
    ''' </summary>
    Friend Sub CheckMikrotiks()
        Try
            ' The value stays Nothing when no pair is found, so each call clears a pair stored by
            ' an earlier call.
            Dim DoubledGUIDs As Object = Nothing
            For i = MyParams.MTikObjects.Count - 1 To 0 Step -1
                Dim MyO As MikroTikObjects = MyParams.MTikObjects(i)
                Dim My As MikroTik = MyO.MTik
                If Not IsNothing(My.Ver) Then
                    For j = MyParams.MTikObjects.Count - 1 To 0 Step -1
                        If i = j Then Continue For
                        Dim GP As MikroTikObjects = MyParams.MTikObjects(j)
                        Dim S As MikroTik = GP.MTik
                        If Not IsNothing(S.Ver) Then
                            ' Entries under the same ParentGUID are never reported as a pair.
                            If My.ParentGUID <> S.ParentGUID Then
                                If My.Ver.Ver_INT = S.Ver.Ver_INT And My.Ver.Ver_INT > 0 Then
                                    If My.SoftID = S.SoftID Then
                                        ' For example, write counts of 52000 and 52800 differ by
                                        ' 800, which is below 1000, so the pair is reported.
                                        ' Counts of 52000 and 53500 are not.
                                        If Math.Abs(My.SectorWritesSinceReboot - S.SectorWritesSinceReboot) < 1000 Then
                                            DoubledGUIDs = {My.ParentGUID, S.ParentGUID}
                                            ' GoTo leaves both loops after the first match, so at
                                            ' most one pair is stored.
                                            GoTo DoExit
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Next
                End If
            Next
DoExit:
            MyParams.DoubledMikroTiks = DoubledGUIDs
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Works out per-hour rx/tx speed limits in three passes: groups, then tariffs, then users.
    ''' Changed user limits are sent on through InsertUserToRADIUS. Setting NoCalculateLimits skips
    ''' the whole calculation.
    ''' </summary>
    Protected Friend Sub CalculateLimits()
        If NoCalculateLimits Then Exit Sub
        Dim hour As Integer = Now.Hour
        ' The hourly schedule applies when the current hour differs from the hour of the previous
        ' run. Only then are all groups and tariffs recalculated, not just the flagged ones.
        Dim isTimeBillingDo As Boolean = Not hour = PrevRefSpeedLims.Hour
        PrevRefSpeedLims = Now

        Try
            For i = 0 To MyParams.Groups.Count - 1
                Dim g As GroupInfo = MyParams.Groups(i)
                g.Ind = i
                ' A group is recalculated when flagged or when the hour changes. With limits off,
                ' r1 and r1tx stay 0, and zero is stored.
                If g.NeedToUpdateSpeedLimits Or isTimeBillingDo Then
                    Dim r1 As Long = 0
                    Dim r1tx As Long = 0
                    If g.LimitsOnOFF Then
                        If g.UseTimeBilling Then
                            ' Time billing uses the hourly maximums from the 24-hour table. When
                            ' that hour is marked unused, it falls back to the group's plain TopRx
                            ' and TopTx.
                            r1 = g.TimeBilling.TopRx24h(hour)
                            r1tx = g.TimeBilling.TopTx24h(hour)
                            If g.TimeBilling.Useds(hour) = False Then
                                r1 = g.TopRx
                                r1tx = g.TopTx
                            End If

                            Dim mtl As User.MonthLimits = g.MonthTrafLimits
                            Dim dtl As User.DayLimits = g.DayTrafLimits
                            Dim rx_left As Boolean = False
                            Dim tx_left As Boolean = False
                            If r1 > 0 Then
                                rx_left = True
                            End If
                            If r1tx > 0 Then
                                tx_left = True
                            End If
                            Dim dsx As Boolean = False
                            Dim msx As Boolean = False
                            Dim TotalBytesDay As Decimal = 0
                            Dim TotalBytesMonth As Decimal = 0
                            ' Day and month traffic are summed over all users in the group. The
                            ' lower limits from both checks below apply to the same r1 and r1tx,
                            ' one after the other.
                            For k = g.UsersFromGroup.Count - 1 To 0 Step -1
                                Dim U As User = g.UsersFromGroup(k)
                                TotalBytesDay += U.DayTrafLimits.CurDayTraffic
                                TotalBytesMonth += U.MonthTrafLimits.CurMonthTraffic
                            Next
                            ' Traffic limits are in megabytes, and the number of steps is how many
                            ' whole multiples of the limit were used. With a 100 MB day limit and
                            ' 250 MB used, sx = 2, so rx drops by 2 × StepRx.
                            If dtl.MaxDayTraffic < TotalBytesDay / 1048576 And dtl.MaxDayTraffic >= 1 Then
                                If dtl.MaxDayTraffic = Nothing Then
                                    dtl.MaxDayTraffic = 0.0000000001D
                                End If
                                Dim sx As Decimal = CLng(TotalBytesDay) \ (CLng(dtl.MaxDayTraffic) * 1048576)
                                If sx >= 1 Then
                                    dsx = True
                                End If
                                If rx_left Then
                                    r1 = CLng(r1 - (dtl.StepRx * sx))
                                End If
                                If tx_left Then
                                    r1tx = CLng(r1tx - (dtl.StepTx * sx))
                                End If
                                ' The reduced speed never goes below MinStepedRx/MinStepedTx.
                                ' MinimumLimitRx records whether the rx floor was reached.
                                If r1 < dtl.MinStepedRx Then
                                    r1 = dtl.MinStepedRx
                                    g.DayTrafLimits.MinimumLimitRx = True
                                Else
                                    g.DayTrafLimits.MinimumLimitRx = False
                                End If
                                If r1tx < dtl.MinStepedTx Then
                                    r1tx = dtl.MinStepedTx
                                End If
                            Else
                                g.DayTrafLimits.MinimumLimitRx = False
                                g.DayTrafLimits.MinimumLimitTx = False
                            End If
                            ' The month check repeats the day check on monthly totals and applies
                            ' its steps to the speeds already reduced by the day check.
                            If mtl.MaxMonthTraffic < TotalBytesMonth / 1048576 And mtl.MaxMonthTraffic >= 1 Then
                                If mtl.MaxMonthTraffic = Nothing Then
                                    mtl.MaxMonthTraffic = 0.0000000001D
                                End If
                                Dim sx As Decimal = CLng(TotalBytesMonth) \ (CLng(mtl.MaxMonthTraffic) * 1048576)
                                If sx >= 1 Then
                                    msx = True
                                End If
                                If rx_left Then
                                    r1 = CLng(r1 - (mtl.StepRx * sx))
                                End If
                                If tx_left Then
                                    r1tx = CLng(r1tx - (mtl.StepTx * sx))
                                End If
                                If r1 < mtl.MinStepedRx Then
                                    r1 = mtl.MinStepedRx
                                    g.MonthTrafLimits.MinimumLimitRx = True
                                Else
                                    g.MonthTrafLimits.MinimumLimitRx = False
                                End If
                                If r1tx < mtl.MinStepedTx Then
                                    r1tx = mtl.MinStepedTx
                                End If
                            Else
                                g.MonthTrafLimits.MinimumLimitRx = False
                                g.MonthTrafLimits.MinimumLimitTx = False
                            End If
                            ' TrafLimActive is true only when at least one full step was taken in
                            ' that period.
                            g.DayTrafLimits.TrafLimActive = dsx
                            g.MonthTrafLimits.TrafLimActive = msx
                        Else
                            r1 = g.TopRx
                            r1tx = g.TopTx
                        End If
                    End If
                    ' These values apply only to groups recalculated in this pass. Other groups
                    ' keep their earlier SetRx and SetTx.
                    g.SetRx = r1
                    g.SetTx = r1tx
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try

        Try
            For i = MyParams.Tarifs.Count - 1 To 0 Step -1
                Dim g As TarifInfo = MyParams.Tarifs(i)
                g.Ind = i
                If g.NeedToUpdateSpeedLimits Or isTimeBillingDo Then
                    ' Tariffs clear their update flag here and follow the same hourly rules as
                    ' groups, but without traffic steps.
                    g.NeedToUpdateSpeedLimits = False
                    Dim r1 As Long = 0
                    Dim r1tx As Long = 0
                    If g.LimitsOnOFF Then
                        If g.UseTimeBilling Then
                            r1 = g.TimeBilling.TopRx24h(hour)
                            r1tx = g.TimeBilling.TopTx24h(hour)
                            If g.TimeBilling.Useds(hour) = False Then
                                r1 = g.TopRx
                                r1tx = g.TopTx
                            End If
                        Else
                            r1 = g.TopRx
                            r1tx = g.TopTx
                        End If
                    End If
                    g.SetRx = r1
                    g.SetTx = r1tx
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Try
            ' Users are processed from a copy of UsersArray. ProcessUserSPDlim fills ProcessSetRx
            ' and ProcessSetTx, which are read below.
            Dim tmp_lst As New List(Of User)
            tmp_lst.AddRange(UsersArray)
            For i = tmp_lst.Count - 1 To 0 Step -1
                Dim u As User = tmp_lst(i)
                ProcessUserSPDlim(u, isTimeBillingDo)
                Dim FrndAcc As Boolean = IsFriendlyAccess(u)
                ' Friendly access is stopped only on a change from active to inactive. Storing the
                ' state afterward makes this happen once.
                If u.Billing.FriendlyAccessPrevState <> FrndAcc And Not FrndAcc Then
                    StopFriendlyAccess(u, True, 0, InitiatorType.Auto, True)
                End If
                u.Billing.FriendlyAccessPrevState = FrndAcc

                Dim urx As Long = u.Billing.ProcessSetRx
                Dim utx As Long = u.Billing.ProcessSetTx
                ' Values of 1000000 or more are replaced by 0 before they are compared and stored.
                If urx >= 1000000 Then urx = 0
                If utx >= 1000000 Then utx = 0
                ' The user is sent on through InsertUserToRADIUS only when rx or tx actually
                ' changed, which avoids a write for every user on every run.
                Dim Changed As Boolean = u.Billing.SetRx <> urx Or u.Billing.SetTx <> utx
                u.Billing.SetRx = urx
                u.Billing.SetTx = utx
                If Changed Then InsertUserToRADIUS(u)
            Next
            tmp_lst.Clear()
            tmp_lst = Nothing
            ' Accident mode with auto-disable turns itself off once AccidentModeEndTime has
            ' passed.
            If MyParams.UseAccidentMode Then
                If MyParams.AccidentUseAutoDisable Then
                    If (Now - MyParams.AccidentModeEndTime).TotalSeconds > 0 Then
                        MyParams.UseAccidentMode = False
                    End If
                End If
            End If
            ' This flag is set only after the user pass finishes without an exception.
            MyParams.FirstLimitsCalculated = True
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

#End Region

End Class
End Namespace
