' Periodic background upkeep for the host object. It refreshes the list of local IPv4 addresses,
' copies resolved host addresses into the LAN lists and each MikroTik's edit list, drains the
' shared log stack into a size-rotated log file, and sends new error reports. It also reloads the
' BadHosts and GoodHosts lists, and starts currency-rate checks and host re-resolution on worker
' threads. It expires customer services that are past their deadline and flags pairs of MikroTik
' entries that look like the same device. Most checks use a Date field as a throttle, so calling
' them often is cheap.
Imports System.IO
Imports System.Net
Imports System.Net.NetworkInformation
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Threading
Imports EldaTor.Core_Base

Namespace ZentaLia
Partial Class BG_Class
    ''' <summary>
    ''' When set, the next ReadBadHosts call skips the file-age and existing-list checks and always
    ''' starts a loader; it is cleared again right before the loader starts.
    ''' </summary>
    Friend IgnoreBadHostsTime As Boolean
    Friend IgnoreGoodHostsTime As Boolean

    ''' <summary>
    ''' Throttle stamps; the default Date value counts as "never", so the first call always runs.
    ''' </summary>
    Private LastCheckMoneyRates As Date
    Private LastRefAllIPs As Date

    ''' <summary>
    ''' Cleared at the start of ProcessHostIP; only that method touches it here.
    ''' </summary>
    Friend NeedProcessHostIP As Boolean
    ''' <summary>
    ''' Hash codes of error texts already sent, so that the same text is reported once; trimmed to
    ''' about 513 entries.
    ''' </summary>
    Friend SendedErrs As List(Of Integer)
    ''' <summary>
    ''' When set, the next Read call skips starting the download worker and loads from the dump file
    ''' on disk, ignoring the time checks.
    ''' </summary>
    Friend ReadOnlyBadhostDump As Boolean
    Friend ReadOnlyGoodhostDump As Boolean

    ''' <summary>
    ''' Rebuilds AllMyIPs at most once every five minutes, storing each address as an integer from
    ''' ConvertIPtoINT.
    ''' </summary>
    Friend Sub GetAllIPs()
        Try
            ' A stamp in the future (the clock was moved back) is reset to the default Date, so
            ' the five-minute test passes and the list is rebuilt now.
            If (LastRefAllIPs - Now).TotalSeconds > 0 Then LastRefAllIPs = Nothing
            If (Now - LastRefAllIPs).TotalMinutes > 5 Then
                LastRefAllIPs = Now
                AllMyIPs.Clear()
                For Each NIc As NetworkInterface In NetworkInterface.GetAllNetworkInterfaces()
                    Try
                        For Each Addr As UnicastIPAddressInformation In NIc.GetIPProperties().UnicastAddresses
                            ' Keeps IPv4 addresses only and drops any whose text starts with
                            ' "169." or "127."; a failing interface is skipped and the others are
                            ' still read.
                            If Addr.Address.AddressFamily = Sockets.AddressFamily.InterNetwork And Not Addr.Address.ToString.StartsWith("169.") And Not Addr.Address.ToString.StartsWith("127.") Then
                                AllMyIPs.Add(ConvertIPtoINT(Addr.Address.ToString))
                            End If
                        Next
                    Catch : End Try
                Next
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Runs in two passes. The first writes each resolved host's addresses into the matching LAN
    ''' range; the second brings every MikroTik's LansListToEdit in line with MyParams.LansList.
    ''' </summary>
    Friend Sub ProcessHostIP()
        Try
            NeedProcessHostIP = False
            For Each HostToResolve As HostToResolve In MyParams.HostIPCache
                Try
                    ' A cache entry whose LAN or host can no longer be found is skipped. Its error
                    ' is logged on its own, so the other entries are still applied.
                    Dim CurLanInd As Integer = FindLanIndex(HostToResolve.SrcLanList)
                    If CurLanInd > -1 Then
                        Dim CurHostInd As Integer = -1
                        CurHostInd = FindHostIndInLanList(MyParams.LansList(CurLanInd), HostToResolve.SrcHost)

                        If CurHostInd > -1 Then
                            MyParams.LansList(CurLanInd).IpRanges(CurHostInd).HostAddresses.Clear()
                            MyParams.LansList(CurLanInd).IpRanges(CurHostInd).HostAddresses2.Clear()
                            MyParams.LansList(CurLanInd).IpRanges(CurHostInd).HostAddresses3.Clear()
                            ' The three address lists are cleared and refilled in step, so for any
                            ' index they describe the same address: its text, a host-order
                            ' integer, and a raw-byte integer.
                            For Each HostAddress As IPAddress In HostToResolve.host.AddressList
                                MyParams.LansList(CurLanInd).IpRanges(CurHostInd).HostAddresses.Add(HostAddress.ToString)
                                Dim HAddr As Byte() = New Byte(3) {}
                                HAddr = IPAddress.Parse(HostAddress.ToString).GetAddressBytes()
                                Array.Reverse(HAddr)
                                MyParams.LansList(CurLanInd).IpRanges(CurHostInd).HostAddresses2.Add(BitConverter.ToInt32(HAddr, 0))
                                MyParams.LansList(CurLanInd).IpRanges(CurHostInd).HostAddresses3.Add(BitConverter.ToInt32(IPAddress.Parse(HostAddress.ToString).GetAddressBytes(), 0))
                            Next
                        End If
                    End If
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
            Next


            ' For each LAN, every MikroTik's edit list gets either its entry replaced (matched by
            ' the GUID in slot 3) or a new one added. The GoTo skips the add once a match is
            ' found.
            For LInd As Integer = MyParams.LansList.Count - 1 To 0 Step -1
                Try
                    For mtind As Integer = MyParams.MTikObjects.Count - 1 To 0 Step -1
                        For lts As Integer = MyParams.MTikObjects(mtind).Mikro.LansListToEdit.Count - 1 To 0 Step -1
                            If MyParams.MTikObjects(mtind).Mikro.LansListToEdit(lts)(3) = MyParams.LansList(LInd).GUID.ToString Then
                                MyParams.MTikObjects(mtind).Mikro.LansListToEdit(lts) = {MyParams.LansList(LInd).Name, MyParams.LansList(LInd).Name, MyParams.LansList(LInd).LanText, MyParams.LansList(LInd).GUID}
                                GoTo L4
                            End If
                        Next
                        MyParams.MTikObjects(mtind).Mikro.LansListToEdit.Add({MyParams.LansList(LInd).Name, MyParams.LansList(LInd).Name, MyParams.LansList(LInd).LanText, MyParams.LansList(LInd).GUID})
L4:
                    Next
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Runs in three steps: an optional wipe of the log files, a write of pending log lines with
    ''' size rotation, and an upload of new error reports. Each step has its own Try, so a failure
    ''' in one does not stop the next.
    ''' </summary>
    Friend Sub WriteLogs()
        Try
            Try
                ' The wipe only runs when a log writer is open. Both the current file and its
                ' "_old.txt" backup are deleted.
                If Core_Base.NeedToRemoveLogs Then
                    Core_Base.NeedToRemoveLogs = False
                    If Not IsNothing(Main_Log_File) Then
                        Try
                            Main_Log_File.Flush()
                            Main_Log_File.Close()
                            Main_Log_File.Dispose()
                            Main_Log_File = Nothing
                        Catch ex As Exception
                            ErrorToLog(ex)
                        End Try
                        Dim SPath As String = PreparePath(MyParams.LogSuffix & "\Log.txt")
                        Dim LPath As String = SPath & "_old.txt"
                        If IO.File.Exists(SPath) Then IO.File.Delete(SPath)
                        If IO.File.Exists(LPath) Then IO.File.Delete(LPath)
                    End If
                End If

                ' The count is taken inside the lock, so only the lines copied are removed. Lines
                ' pushed after the copy stay for the next call.
                If MyParams.LogStack.Count > 0 Then
                    Dim LogCache As New List(Of String)
                    SyncLock MyParams.LogStack
                        LogCache.AddRange(MyParams.LogStack)
                        MyParams.LogStack.RemoveRange(0, LogCache.Count)
                    End SyncLock
                    ' An empty log folder falls back to ConfPath. The folder is then kept in
                    ' MyParams for later calls.
                    If MyParams.LogSuffix.Length = 0 Then MyParams.LogSuffix = ConfPath
                    Dim SPath As String = PreparePath(MyParams.LogSuffix & "\Log.txt")

                    If IsNothing(Main_Log_File) Then
                        Main_Log_File = New StreamWriter(SPath, True, New UTF8Encoding)
                        Main_Log_File.AutoFlush = True
                    End If

                    If Not IsNothing(Main_Log_File) Then
                        Dim inf As New FileInfo(SPath)
                        Dim FZ As Long = inf.Length
                        ' The limit is in megabytes: FULL_LOG forces 100 MB, otherwise
                        ' MaxLogFileSize applies, e.g. 5 gives 5,242,880.
                        Dim MaxFZ As Long = 1048576 * If(Core_Base.FULL_LOG, 100, MyParams.MaxLogFileSize)

                        For Each LogWrite As String In LogCache
                            If Not IsNothing(LogWrite) Then
                                Main_Log_File.WriteLine(LogWrite)
                                ' The running size starts from the file's length on disk. Each
                                ' line then adds its character count plus two for the line break,
                                ' which is an estimate and not the exact count of UTF-8 bytes.
                                FZ += LogWrite.Length + 2
                                ' At the limit the writer is closed and Log.txt is renamed to
                                ' Log.txt_old.txt, replacing any earlier backup. A new Log.txt is
                                ' then opened and writing goes on.
                                If FZ >= MaxFZ Then

                                    Try
                                        Main_Log_File.Flush()
                                        Main_Log_File.Close()
                                        Main_Log_File.Dispose()
                                        Main_Log_File = Nothing
                                    Catch ex As Exception
                                        ErrorToLog(ex)
                                    End Try
                                    Try
                                        If IO.File.Exists(SPath & "_old.txt") Then Kill(SPath & "_old.txt")
                                        IO.File.Move(SPath, SPath & "_old.txt")
                                    Catch ex As Exception
                                        ErrorToLog(ex)
                                    End Try
                                    Main_Log_File = New StreamWriter(SPath, True, New UTF8Encoding)
                                    Main_Log_File.AutoFlush = True

                                End If
                            End If
                        Next
                        Main_Log_File.Flush()
                    End If
                    LogCache.Clear()
                    LogCache = Nothing
                End If
            Catch : End Try

            Try
                ' Reports are sent only while the server has not asked for silence (TMP_NoReport)
                ' and the user allows anonymous statistics.
                If MyParams.ErrorsStack.Count > 0 And Not TMP_NoReport And MyParams.AnonymStat Then
                    Dim ErrCache As New List(Of String)
                    ErrCache.AddRange(MyParams.ErrorsStack)
                    MyParams.ErrorsStack.RemoveRange(0, ErrCache.Count)
                    Dim lnk As String
                    Dim NewClient As New MyWebClient
                    Try
                        ' Sets the process-wide SecurityProtocol before the first request; if the
                        ' platform rejects the value, the current setting stays.
                        System.Net.ServicePointManager.SecurityProtocol = 3072 Or 768 Or 192
                    Catch : End Try
                    For EI As Integer = 0 To ErrCache.Count - 1
                        Dim tmpres As String = ""
                        ' The local offset from UTC in hours is turned into seconds and subtracted
                        ' from MyFileDate's Unix time. For example, with a +3 h offset, 10800
                        ' seconds are taken off.
                        Dim tmp_offset As Single = (Date.Now - Date.UtcNow).TotalHours
                        Dim utime As Long = DateToUNIXtime(MyParams.MyFileDate) - (tmp_offset * 3600)
                        Dim ErrToSend As String = ErrCache(EI)

                        Dim ErrHash As Integer = ErrToSend.GetHashCode()

                        ' Duplicates are found by string hash code. When more than 512 are stored,
                        ' the oldest hash is dropped first.
                        If SendedErrs.IndexOf(ErrHash) < 0 Then
                            If SendedErrs.Count > 512 Then SendedErrs.RemoveAt(0)
                            SendedErrs.Add(ErrHash)

                            ' The report is Base64-encoded by GenerateBASE64_2, and '+' and '?'
                            ' are escaped so they survive in the query string.
                            lnk = "https://validate.vendor.example/addbug.php?ver=" & utime & "&report=" & GenerateBASE64_2(ErrToSend).Replace("+", "%2B").Replace("?", "%3F")
                            tmpres = NewClient.DownloadMyString(lnk, 10000).Trim
                            ' "NO_REPORT" turns off reporting and ends the method. Errors still in
                            ' ErrCache are not sent, since they were already removed from
                            ' ErrorsStack.
                            If tmpres = "NO_REPORT" Then
                                TMP_NoReport = True
                                Exit Sub
                            End If
                        End If
                    Next
                    ErrCache.Clear()
                    ErrCache = Nothing
                End If
            Catch ex As Exception
                ErrorToLog(ex)
                ' Any failure while reporting also turns reporting off.
                TMP_NoReport = True
            End Try
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Either starts the background worker that handles a fresh BadHosts dump, or reloads the dump
    ''' file from disk on a loader thread when it has changed.
    ''' </summary>
    Protected Friend Sub ReadBadHosts()
        Try
            If Not MyParams.ImportBadHosts Then Exit Sub
            ' A one-shot request to load from disk: it skips the worker branch and, through
            ' IgnoreBadHostsTime, the file-age checks below.
            If ReadOnlyBadhostDump Then
                ReadOnlyBadhostDump = False
                IgnoreBadHostsTime = True
            Else
                ' A last-dump date in the future is reset to "never", so the six-hour test below
                ' passes.
                If (MyParams.BadHost_LastDumpDate - Now).TotalSeconds > 0 Then MyParams.BadHost_LastDumpDate = Nothing
                If MyParams.NewBadHostsAlgoritm Then
                    ' With the new algorithm, the worker starts once more than six hours have
                    ' passed since the last dump, or when the ignore flag is set, and only if one
                    ' is not already reading. Otherwise the code goes on to the file load, e.g.
                    ' when the last dump was two hours ago.
                    If (Now - MyParams.BadHost_LastDumpDate).TotalHours > 6 Or BG_Worker.IgnoreBadHostsTime Then
                        If Not Core_Base.NowReadNewBadHosts Then
                            Dim ContX As New NewBadHost
                            Dim tX As New Thread(AddressOf ContX.ProcessSIGN)
                            Try : tX.Name = "New_BadHosts_Worker" : Catch : End Try
                            tX.Start()
                            Exit Sub
                        End If
                    End If
                End If
            End If
            Dim file_old As String = PreparePath(ExecutablePath & "\BadHosts\dump.xml")
            Dim file_new As String = PreparePath(ConfPath & "\BadHosts\dump.xml")
            Core_Base.FullLog("BG_C - ReadBadHosts")
            ' A copy under ConfPath is preferred when it is newer than the one next to the
            ' executable. A missing file reports a very early LastWriteTime, so a lone ConfPath
            ' copy always wins.
            If Not IO.File.Exists(file_new) And Not IO.File.Exists(file_old) Then Exit Sub
            Dim inf_OLD As New IO.FileInfo(file_old)
            If IO.File.Exists(file_new) Then
                Dim inf_NEW As New IO.FileInfo(file_new)
                If inf_NEW.LastWriteTime > inf_OLD.LastWriteTime Then
                    file_old = file_new
                    inf_OLD = inf_NEW
                End If
            End If

            ' When IgnoreBadHostsTime is set, the age checks are skipped and LastBadHostsReadTime
            ' is left as it is.
            If IgnoreBadHostsTime Then
            Else
                ' If the file is no more than a minute newer than the last read, it is reloaded
                ' only when the BadHosts LAN is missing; the LAN is then created first. For
                ' example, a last read at 10:00 and a write at 10:00:30 with the LAN present means
                ' exit, but a write at 10:05 means reload.
                If (inf_OLD.LastWriteTime - MyParams.LastBadHostsReadTime).TotalMinutes <= 1 Or MyParams.LastBadHostsReadTime = Nothing Then

                    Dim LanInd As Integer = FindLanIndex("BadHosts")
                    If LanInd < 0 Then
                        Dim lan As New Settings.LanListInfo("BadHosts", "", False, 0, 0, 0, 0, 0, New List(Of Long), 0, 0, 0, 0, 0, 0)
                        WriteActionLog(InitiatorAction.LanListAdd, InitiatorType.Auto, 0, lan.GUID, 0, lan.Name, "", "")
                        MyParams.LansList.Add(lan)
                    Else
                        Exit Sub
                    End If
                End If
                ' The file time is stored, not the current time, so the next comparison measures
                ' changes to the file itself.
                MyParams.LastBadHostsReadTime = inf_OLD.LastWriteTime
            End If


            IgnoreBadHostsTime = False

            ' The actual parsing runs on a separate thread, so this method returns before the list
            ' is loaded.
            Dim NewWorker As New NewBadHost
            NewWorker.BadHostFile = file_old
            Dim t1 As New Thread(AddressOf NewWorker.LoadBadHostFile)
            Try : t1.Name = "New_BadHosts_Loader" : Catch : End Try
            t1.Start()

            Core_Base.FullLog("BG_C - ReadBadHosts END")
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Mirrors ReadBadHosts for the GoodHosts register file, with its own flags, six-hour dump
    ''' window and GoodHosts LAN.
    ''' </summary>
    Protected Friend Sub ReadGoodHosts()
        Try
            If Not MyParams.ImportGoodHosts Then Exit Sub
            If ReadOnlyGoodhostDump Then
                ReadOnlyGoodhostDump = False
                IgnoreGoodHostsTime = True
            Else
                If (MyParams.GoodHost_LastDumpDate - Now).TotalSeconds > 0 Then MyParams.GoodHost_LastDumpDate = Nothing
                If MyParams.NewGoodHostsAlgoritm Then
                    If (Now - MyParams.GoodHost_LastDumpDate).TotalHours > 6 Or BG_Worker.IgnoreGoodHostsTime Then
                        If Not Core_Base.NowReadNewGoodHosts Then
                            Dim ContX As New NewGoodHost
                            Dim tX As New Thread(AddressOf ContX.ProcessSIGN)
                            Try : tX.Name = "New_GoodHosts_Worker" : Catch : End Try
                            tX.Start()
                            Exit Sub
                        End If
                    End If
                End If
            End If
            Dim file_old As String = PreparePath(ExecutablePath & "\GoodHosts\register.xml")
            Dim file__new As String = PreparePath(ConfPath & "\GoodHosts\register.xml")
            Core_Base.FullLog("BG_C - ReadGoodHosts")
            If Not IO.File.Exists(file__new) And Not IO.File.Exists(file_old) Then Exit Sub
            Dim inf_OLD As New IO.FileInfo(file_old)
            If IO.File.Exists(file__new) Then
                Dim inf__NEW As New IO.FileInfo(file__new)
                If inf__NEW.LastWriteTime > inf_OLD.LastWriteTime Then
                    file_old = file__new
                    inf_OLD = inf__NEW
                End If
            End If

            If IgnoreGoodHostsTime Then
            Else
                ' Within one minute of the last read, the file is loaded only when the GoodHosts
                ' LAN has to be created. Otherwise the method exits.
                If (inf_OLD.LastWriteTime - MyParams.LastGoodHostsReadTime).TotalMinutes <= 1 Or MyParams.LastGoodHostsReadTime = Nothing Then
                    Dim LanInd As Integer = FindLanIndex("GoodHosts")
                    If LanInd < 0 Then
                        Dim lan As New Settings.LanListInfo("GoodHosts", "", False, 0, 0, 0, 0, 0, New List(Of Long), 0, 0, 0, 0, 0, 0)
                        WriteActionLog(InitiatorAction.LanListAdd, InitiatorType.Auto, 0, lan.GUID, 0, lan.Name, "", "")
                        MyParams.LansList.Add(lan)
                    Else
                        Exit Sub
                    End If
                End If
                MyParams.LastGoodHostsReadTime = inf_OLD.LastWriteTime
            End If

            IgnoreGoodHostsTime = False

            Dim NewWorker As New NewGoodHost
            NewWorker.GoodHostFile = file_old
            Dim t1 As New Thread(AddressOf NewWorker.LoadGoodHostFile)
            Try : t1.Name = "New_GoodHosts_Loader" : Catch : End Try
            t1.Start()

            Core_Base.FullLog("BG_C - ReadGoodHosts END")
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Starts a MoneyRates check on its own STA thread at most once an hour, and only when card
    ''' payments are enabled.
    ''' </summary>
    <STAThread()>
    Protected Friend Sub CheckMoneyRates()
        Try
            ' The stamp is updated before the thread starts, so a failed check is not retried for
            ' another hour.
            If (Now - LastCheckMoneyRates).TotalMinutes > 60 And MyParams.EnablePayCreditCards Then
                LastCheckMoneyRates = Now
                Dim rt As New MoneyRates
                Dim th As New Thread(AddressOf rt.CheckMoneyRates)
                WinSetApartmentState(th, ApartmentState.STA)
                Try : th.Name = "CheckMoneyRates" : Catch : End Try
                th.Start()
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Starts a full host re-resolution when the refresh interval has passed. In every other case
    ''' it marks the first resolving pass as ended.
    ''' </summary>
    Protected Friend Sub CheckToResolveHosts()
        Try
            ' A stamp in the future is moved to now, which delays the next refresh by one full
            ' interval.
            If (Now - MyParams.LastRefHostIPs).TotalSeconds < 0 Then MyParams.LastRefHostIPs = Now
            If (Now - MyParams.LastRefHostIPs).TotalMinutes >= MyParams.RefreshLanListsInterval Then
                Dim cn_tk As Boolean = True
                ' Resolution is started here only if at least one logged-in MikroTik reports
                ' Ver_INT below 636. If none is logged in, or all are at or above it, nothing is
                ' resolved.
                For mtind As Integer = MyParams.MTikObjects.Count - 1 To 0 Step -1
                    With MyParams.MTikObjects(mtind)
                        If Not IsNothing(.MTik.Ver) Then
                            If .MTik.LogedIn Then
                                If .MTik.Ver.Ver_INT < 636 Then cn_tk = False : Exit For
                            End If
                        End If
                    End With
                Next
                If Not cn_tk Then
                    Dim rz As UInt32 = DnsFlushResolverCache()
                    ' The DNS cache is flushed, then a fixed external name is resolved as a probe.
                    ' If it returns no address, the stamp is not updated, so the next call tries
                    ' again.
                    Dim hostEntry As IPHostEntry = Dns.GetHostEntry("yandex.ru")
                    If hostEntry.AddressList.Length > 0 Then
                        MyParams.LastRefHostIPs = Date.Now
                        ' The resolver runs on an STA thread. FirstHostResolvingEnded is not set
                        ' on this path.
                        Dim HR As New HostResolver(Nothing, -1)
                        Dim t2 As New Threading.ThreadStart(AddressOf HR.StartResolveHostCache)
                        Dim t As New Thread(t2)
                        WinSetApartmentState(t, ApartmentState.STA)
                        t.Start()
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

    Private LastCheckServices As Date
    ''' <summary>
    ''' At most once a minute, disables any user service that was set to end and whose deadline has
    ''' passed.
    ''' </summary>
    Friend Sub CheckServices()
        Try
            If (Now - LastCheckServices).TotalMinutes > 1 Then
                LastCheckServices = Now

                Dim UCopy As New List(Of User)
                ' Works on a copy of UsersArray, and walks lists backward so indices stay valid if
                ' entries are removed while disabling.
                UCopy.AddRange(UsersArray)
                For UCopyIND As Integer = UCopy.Count - 1 To 0 Step -1
                    Try
                        Dim U As User = UCopy(UCopyIND)
                        For CSInd As Integer = U.Billing.CurServices.Count - 1 To 0 Step -1
                            Dim CS = U.Billing.CurServices(CSInd)
                            ' PlanedState is a string; only services whose value is exactly
                            ' "False" are checked.
                            If CS.PlanedState = "False" Then
                                Dim CST As Settings.CustomServiceInfo = CS.DstService
                                If Not IsNothing(CST) Then
                                    Dim TestPeriodOut As Date = Date.MaxValue
                                    Dim SuspendApayDeb As Date = Date.MaxValue
                                    ' The deadline is the earlier of StartDate plus
                                    ' GetoutAfterPeriod days (when above zero) and
                                    ' PlanedDisableDate (when DisableAfterPeriod is set). For
                                    ' example, a start on day 0, a period of 7 and a planned
                                    ' disable on day 5 give day 5; with neither set, the service
                                    ' never expires here.
                                    If CST.GetoutAfterPeriod > 0 Then TestPeriodOut = CS.StartDate.AddDays(CST.GetoutAfterPeriod)
                                    If CST.DisableAfterPeriod Then SuspendApayDeb = CS.PlanedDisableDate
                                    If SuspendApayDeb <> Date.MaxValue AndAlso (TestPeriodOut - SuspendApayDeb).TotalSeconds < 0 Then TestPeriodOut = SuspendApayDeb
                                    ' Once now is past the deadline, the service is disabled as an
                                    ' automatic action, and a message with its name and the client
                                    ' is logged.
                                    If (Now - TestPeriodOut).TotalSeconds > 0 Then
                                        Core_Base.ProcessServiceDisable(CST, U, False, False, Core_Base.InitiatorType.Auto, 0, True, False, False, False)
                                        Core_Base.WriteToLog(String.Format(Core_Base.Strings(819), CST.Name, U.Autorize.Client), False)
                                    End If
                                End If
                            End If
                        Next
                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try
                Next
                UCopy.Clear()
                UCopy = Nothing
            End If
        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try
    End Sub

    ''' <summary>
    ''' Compares every pair of MikroTik entries and stores the ParentGUIDs of the first pair that
    ''' looks like one device. If no pair matches, it stores Nothing.
    ''' </summary>
    Friend Sub CheckMikrotiks()
        Try
            Dim gts As Object = Nothing
            For mt1 As Integer = MyParams.MTikObjects.Count - 1 To 0 Step -1
                With MyParams.MTikObjects(mt1)
                    Dim mt1_obj As MikroTik = .MTik
                    If Not IsNothing(mt1_obj.Ver) Then
                        For mt2 As Integer = MyParams.MTikObjects.Count - 1 To 0 Step -1
                            If mt1 <> mt2 Then
                                With MyParams.MTikObjects(mt2)
                                    Dim mt2_obj As MikroTik = .MTik
                                    If Not IsNothing(mt2_obj.Ver) Then
                                        ' A pair matches when the parents differ, both have the
                                        ' same Ver_INT above zero, the SoftID is the same, and the
                                        ' SectorWritesSinceReboot values differ by less than 1500.
                                        If mt1_obj.ParentGUID <> mt2_obj.ParentGUID Then
                                            If mt1_obj.Ver.Ver_INT = mt2_obj.Ver.Ver_INT And mt1_obj.Ver.Ver_INT > 0 Then
                                                If mt1_obj.SoftID = mt2_obj.SoftID Then
                                                    If Math.Abs(mt1_obj.SectorWritesSinceReboot - mt2_obj.SectorWritesSinceReboot) < 1500 Then
                                                        gts = {mt1_obj.ParentGUID, mt2_obj.ParentGUID}
                                                        GoTo Fnd
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End With
                            End If
                        Next
                    End If
                End With
            Next
Fnd:
            ' Reached both after a match and after a full scan, so the result of an earlier call
            ' is always overwritten.
            MyParams.DoubledMikroTiks = gts
        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try
    End Sub
End Class
End Namespace
