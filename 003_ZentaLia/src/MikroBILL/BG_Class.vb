Option Strict Off
Option Explicit On

Imports MySqlConnector
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Sockets
Imports System.ServiceProcess
Imports System.ServiceModel
Imports System.Net.Mail
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports System.IO.Ports
Imports System.Management
Imports Newtonsoft.Json
Imports System.Linq
Imports System.Runtime.InteropServices

Namespace ZentaLia
Partial Class BG_Class
    Private ReCheckLicenseTime As Date = Now
    Friend PrevCheckBadHosts As Date = Date.MinValue
    Friend PrevCheckGoodHosts As Date = Date.MinValue
    Friend IgnoreBadHostsTime As Boolean = False
    Friend IgnoreGoodHostsTime As Boolean = False
    Private LastCheckMoneyRates As Date = Now.AddMinutes(-60)
    Friend NoCalculateLimits As Boolean = False
    Friend CheckUserStates_BG As New States_BG
    Friend FlowWriterObj As New FlowWriter
    Friend BG_Started As Date = Now
    Friend BG_ApacheInit As Boolean = False
    Friend LastChangeSecret As Date = Date.MinValue
    Friend CheckedHTTPS As Boolean = False
    Friend LastWriteWEBconfig As Date = Date.MinValue
    Friend WaitRefreshToponyms As Date = Date.MinValue
    Dim PrevNewYearTime As Integer = -1
    Friend FirstSQLConnect As Boolean = True
    Friend LastCheckUnblock As Date = Now
    Dim LastIntgrityFileName As String = ""
    Dim tmpIntegrityCheckFiled As Boolean = False
    Dim LastCheckApacheVer As Date = Date.MinValue
    Friend LastCheckDirectMessages As Date = Date.MinValue
    Friend LastProcessSpeedFields As Date = Now
    Dim LastRefAllIPs As Date = Date.MinValue
    Dim LastChengeLogFileSize As Date = Date.MinValue
    Friend NeedProcessHostIP As Boolean = False
    Friend SendedErrs As New List(Of Integer)
    Friend ReadOnlyBadhostDump As Boolean = False
    Friend ReadOnlyGoodhostDump As Boolean = False
    Private LastCheckServices As Date = Date.MinValue
    Private PrevRefSpeedLims As Date = Date.MinValue

    <DllImport("dnsapi.dll", EntryPoint:="DnsFlushResolverCache")>
    Private Shared Function DnsFlushResolverCache() As UInteger

    End Function

    Friend Sub GO()
        Try
            Try
                If NO_START_BG Then Exit Sub
                If QUIET_START Then Exit Sub

                SMS_Monitor = New SMSMonitor
                If NO_DB1 = False Then
                    ' Поток 0 отправлятель данных в СУБД
                    ' Это отдельный поток который только на тот момент включает в работу SQL соединение
                    Dim PrevProcessExtract As Date = Now
                    ' The DB stamp is set back by DBsyncTime minutes and then moved 35 s forward.
                    ' With DBsyncTime = 10 it lies 9 min 25 s in the past.
                    PrevProcessExtract = PrevProcessExtract.AddMinutes(-MyParams.DBsyncTime)
                    PrevExtractToDB = PrevProcessExtract.AddSeconds(35)
                    DB_Thread = New Threading.Thread(AddressOf DB_Background.Go0)
                    DB_Thread.Name = "DBextracter_#0"
                    DB_Thread.Start()
                End If

                If NO_DB2 = False Then
                    Dim PrevProcessExtract As Date = Now
                    PrevProcessExtract = PrevProcessExtract.AddMinutes(-MyParams.DBsyncTime)
                    ' The same stamp is computed again here and overwrites the value set for
                    ' thread 0.
                    PrevExtractToDB = PrevProcessExtract.AddSeconds(35)
                    DB_Thread2 = New Threading.Thread(AddressOf DB_Background.Go2)
                    DB_Thread2.Name = "DBextracter_#1"
                    DB_Thread2.Start()
                    DB_Thread3 = New Threading.Thread(AddressOf DB_Background.Go3)
                    DB_Thread3.Name = "DBextracter_#2"
                    DB_Thread3.Start()
                End If

                If NO_SCRIPT = False Then
                    Dim tmpThread As New Threading.Thread(AddressOf Script_BG.Go) With {.Name = "Scripts_Monitor", .Priority = Threading.ThreadPriority.Lowest}
                    tmpThread.Start()
                End If


                Dim BG_SQL_Thread As New Threading.Thread(AddressOf BG_SQL_Worker.ProcessSQL)
                BG_SQL_Thread.Name = "SQL_BG2"
                BG_SQL_Thread.Start()

                Dim BG_SQL_Thread1 As New Threading.Thread(AddressOf BG_SQL_Worker.ProcessSQL1)
                BG_SQL_Thread1.Name = "SQL_BG1"
                BG_SQL_Thread1.Start()
                Dim BG_SQL_Thread2 As New Threading.Thread(AddressOf BG_SQL_Worker.ProcessSQL2)
                BG_SQL_Thread2.Name = "SQL_BG3"
                BG_SQL_Thread2.Start()
                Dim SMSTHread As New Threading.Thread(AddressOf SMS_Monitor.Go)
                SMSTHread.Name = "SMS_Worker"
                WinSetApartmentState(SMSTHread, Threading.ApartmentState.STA)
                SMSTHread.Start()

                If NO_TRAFFIC_FLOW = False Then
                    Dim FlowThread As New Threading.Thread(AddressOf FlowWriterObj.Go) With {.Name = "Flow_Writer", .Priority = Threading.ThreadPriority.Lowest}
                    FlowThread.Start()
                End If

                SaveBG_Thread = New Threading.Thread(AddressOf SaveCFGcore.GO2)
                SaveBG_Thread.Priority = Threading.ThreadPriority.Normal
                SaveBG_Thread.Name = "SaveBG_Thread"
                SaveBG_Thread.Start()

                Resolve_Thread = New Threading.Thread(AddressOf GoIP_Resolve)
                Resolve_Thread.Start()

                Dim BG_Thread2 As New Threading.Thread(AddressOf Go2)
                BG_Thread2.Name = "BG2"
                BG_Thread2.Start()

                Dim BG_Thread3 As New Threading.Thread(AddressOf CheckUserStates_BG.GO)
                BG_Thread3.Name = "States_BG"
                BG_Thread3.Priority = Threading.ThreadPriority.AboveNormal
                BG_Thread3.Start()

            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
            ' This Try is separate, so the fee thread still starts when starting an earlier thread
            ' threw.
            Try
                If NO_TRAFFIC_FLOW = False Then
                    Fee_Thread = New Threading.Thread(AddressOf BG_Fee.Go)
                    Fee_Thread.Name = "Main_FeeMonitor"
                    Fee_Thread.Start()
                End If
            Catch ex As Exception
                ErrorToLog(ex, "", True, False, False)
            End Try
            Dim PrevTimeT As Date = Now
            Dim NextCalculateCount As Integer = 5
            Dim PrevCheckDevices As Date = Date.MinValue
            Do
                Try
                    Dim NowTime_S1 = Now
                    WriteLogs()
                    Dim NowTime_S2 = Now


                    Dim TotalUserCount As Integer = UsersArray.Count
                    Dim TI_Sec As Single = 0
                    If MyParams.LicenseChehecked Then

                        If NO_CALCULATE_LIMITS = False Then
                            ' The counter starts at 5, so limits and routers are checked on the
                            ' first licensed pass and then on every fifth pass. It only advances
                            ' while the licence is checked.
                            If NextCalculateCount >= 5 Then
                                NextCalculateCount = 0
                                CalculateLimits()
                                CheckMikrotiks()
                            End If
                        End If
                        TI_Sec = (Now - NowTime_S2).TotalSeconds
                        NextCalculateCount += 1
                        ClearLogs()
                        TI_Sec = (Now - NowTime_S2).TotalSeconds

                        If MyParams.Initialized Then

                            If MyParams.Activation.NoProblem = False Then
                                ' Inside this branch NoProblem is False, so the interval is always
                                ' 60 minutes. ReCheckLicenseTime starts at Now, so the first
                                ' recheck comes an hour after start.
                                Dim MultiplierTime As Integer = If(MyParams.Activation.NoProblem, 1440, 60)
                                If (Now - ReCheckLicenseTime).TotalMinutes > MultiplierTime Then
                                    ReCheckLicenseTime = Now
                                    Dim tmpSyncClass As New ReCheckLicense
                                    Dim tmpThread As New Threading.Thread(AddressOf tmpSyncClass.Go) With {.Name = "CheckDevices"}
                                    WinSetApartmentState(tmpThread, Threading.ApartmentState.STA)
                                    tmpThread.Start()
                                End If
                            End If
                            ' Showcase mode forces HTTPS redirection and the web IP filter off on
                            ' every pass. Once an hour it also clears the test user's and admin
                            ' cashier's passwords. The test user is added if missing.
                            If SHOWCASE_MODE Then
                                Try
                                    MyParams.MoveToHTTPS = False
                                    MyParams.Use_WEB_IP_Filter = False
                                    ' PrevCheckDevices starts at MinValue, so the hourly showcase
                                    ' reset runs on the first pass.
                                    If (Now - PrevCheckDevices).TotalHours > 1 Then
                                        PrevCheckDevices = Now
                                        Dim testUser As User = FindUSRindex2("test", Nothing, False, -1, False)
                                        If Not IsNothing(testUser) Then
                                            testUser.Autorize.Client = "test"
                                            testUser.Autorize.Pass = ""
                                        Else
                                            testUser = New User(False)
                                            testUser.Autorize.Client = "test"
                                            testUser.Autorize.Login = "test"
                                            UsersArray.Add(testUser)
                                        End If


                                        Dim testCashier As Settings.CashierInfo = FindCashierIndexFromLogin("admin")
                                        If Not IsNothing(testCashier) Then
                                            testCashier.CashierPassword = ""
                                            testCashier.UseMikroREMOTE = True
                                            testCashier.AvailableFrom = ""
                                        End If
                                    End If
                                Catch ex As Exception
                                    ErrorToLog(ex, "", False, False, False)
                                End Try
                            End If

                        End If
                    End If
                    ' The web config and integrity check run every 60 minutes, or every 10 during
                    ' holiday time. LastWriteWEBconfig starts at MinValue, so they also run on the
                    ' first pass.
                    Dim findRomsk_MoveTime As Integer = 60
                    If IsNewYearTime(False) Then findRomsk_MoveTime = 10
                    If (Now - LastWriteWEBconfig).TotalMinutes >= findRomsk_MoveTime Then
                        LastWriteWEBconfig = Now
                        IntegrityChecks()
                        If MyParams.ConfigPathType = Settings.ConfigPathTypeInfo.Direct Then
                            ' The first pass never rewrites the config. After that, the web config
                            ' is rewritten only when the holiday state flips and full HTTP logs
                            ' are off. Both branches do the same rewrite.
                            If PrevNewYearTime <> Int(IsNewYearTime(False)) Then
                                If PrevNewYearTime <> -1 Then
                                    If IsNewYearTime(False) And MyParams.FullHTTPlogs = False Then
                                        GlobalHTTPS_RestartService = True
                                        ChangeHTTPconf(MyParams.WEB_CapPort, MyParams.WEB_CapPort, "", True)
                                    ElseIf (IsNewYearTime(False) = False) And MyParams.FullHTTPlogs = False Then
                                        GlobalHTTPS_RestartService = True
                                        ChangeHTTPconf(MyParams.WEB_CapPort, MyParams.WEB_CapPort, "", True)
                                    End If
                                End If
                                PrevNewYearTime = Int(IsNewYearTime(False))
                            End If
                        End If
                    End If

                    ProcessUnblcok()
                    If MyParams.BillParams.SyncToTI Then
                        ' The thread is started only when it is neither running nor sleeping.
                        If TIProc.ThreadState <> Threading.ThreadState.Running And Not TIProc.ThreadState = Threading.ThreadState.WaitSleepJoin Then
                            TIProc.Name = "Traf_Insp_Monitor"
                            TIProc.Start()
                        End If
                    End If
                    Dim MinSleepTime As Integer = 5000
                    Dim TotalTicks = (Now - NowTime_S2).TotalMilliseconds
                    ' Housekeeping and the 5 s pause run only when this pass took less than
                    ' RefreshTime ms. A slow pass loops again at once without sleeping.
                    If TotalTicks < MyParams.RefreshTime Then

                        GetAllIPs()


                        If ((NextReinitTiksTime - Now).TotalSeconds < 0) Then
                            ' Setting MaxValue before the call makes the reinit fire once for each
                            ' time scheduled.
                            NextReinitTiksTime = Date.MaxValue
                            ReFillMikroTiks(0, TikActionInfo.Edit)
                        End If

                        WriteLogs()
                        If Not MyParams.StockInitialized Then

                            If Now > WaitRefreshToponyms Then
                                Dim SQL_Worker3 As New SQL("", False, False, False, True, False, False, False, True, False, 0)
                                If SQL_Worker3.isConnected Then
                                    ReadStock(SQL_Worker3, False)
                                Else
                                    ' A failed connection puts off the next stock read by one
                                    ' minute. The first attempt runs at once because
                                    ' WaitRefreshToponyms starts at MinValue.
                                    WaitRefreshToponyms = Now.AddMinutes(1)
                                End If
                            End If

                        End If
                        Threading.Thread.Sleep(5000)
                    End If
                    ' While actions are stopped, the loop holds here and keeps writing logs every
                    ' second.
                    Do Until TemporaruStopActions = False
                        Threading.Thread.Sleep(1000)
                        WriteLogs()
                    Loop

                Catch ex As Exception
                    ErrorToLog(ex, "", True, False, False)
                End Try
                ' These calls sit outside the per-pass Try. An exception from here to the end of
                ' the loop leaves the Do loop and ends GO.
                CheckDecimalSeparator()
                CheckDirectMessages()
                ChangeSecret() 'проверяем истечение срока используемого пароля на входе
                Try
                    If FirstSQLConnect Then
                        Dim sqlm As New SQL("", False, MyParams.UseMySQL, False, True, False, MyParams.UseOhterMySQL_NetFlow, False, True, False, 0)
                        If sqlm.isConnected Then
                            Dim tmpTrhead As New Threading.Thread(Sub() MySQL_FW_UserRightFILL(sqlm))
                            tmpTrhead.Start()
                        End If
                        ' The flag is cleared even when the connection fails, so the user-rights
                        ' fill is tried only once per run.
                        FirstSQLConnect = False
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", True, False, False)
                End Try
                ' A stopped or aborted extractor is replaced by a new thread on the same entry
                ' point. A finished Thread object cannot be started again.
                If DB_Thread.ThreadState = Threading.ThreadState.Stopped Or DB_Thread.ThreadState = Threading.ThreadState.Aborted Then
                    DB_Thread = New Threading.Thread(AddressOf DB_Background.Go0)
                    DB_Thread.Start()
                End If
                If DB_Thread2.ThreadState = Threading.ThreadState.Stopped Or DB_Thread2.ThreadState = Threading.ThreadState.Aborted Then
                    DB_Thread2 = New Threading.Thread(AddressOf DB_Background.Go2)
                    DB_Thread2.Start()
                End If
                If DB_Thread3.ThreadState = Threading.ThreadState.Stopped Or DB_Thread3.ThreadState = Threading.ThreadState.Aborted Then
                    DB_Thread3 = New Threading.Thread(AddressOf DB_Background.Go3)
                    DB_Thread3.Start()
                End If

                If BG_ApacheInit = False Then
                    If MyParams.ConfigPathType = Settings.ConfigPathTypeInfo.Direct Then
                        If (Now - BG_Started).TotalMinutes > 1 Then
                            ' The flag is set before the start attempt, and errors are swallowed.
                            ' Apache is therefore asked to start once, no sooner than one minute
                            ' after BG_Started, and only for Direct config paths.
                            BG_ApacheInit = True
                            Try
                                WinShell("NET START Apache", AppWinStyle.Hide, False, -1)
                            Catch ex As Exception

                            End Try

                        End If
                    End If
                End If
                If MyParams.FlowCollectorTime = 0 Then
                    Try
                        For j = FlowThreadController.Count - 1 To 0 Step -1
                            Dim tmpMonitor = FlowThreadController(j)
                            For k = tmpMonitor.States.Count - 1 To 0 Step -1
                                Dim state = tmpMonitor.States(k)
                                ' Only when collection time is 0: a monitor's buffered flow lines
                                ' are handed to the writer once nothing has been flushed from it
                                ' for 20 s.
                                If (Now - state.MyFlowMonitorCore.LastWriteFastFlow).TotalSeconds > 20 Then
                                    ' Locks are taken in a fixed order: the monitor's own stack
                                    ' first, then the writer's stack. Any other code that holds
                                    ' both should keep this order, or the two threads can
                                    ' deadlock. Copying and removing inside both locks means no
                                    ' record is lost or written twice.
                                    SyncLock state.MyFlowMonitorCore.Flow_Stack
                                        Dim itemsCount = state.MyFlowMonitorCore.Flow_Stack.Count
                                        If itemsCount > 0 Then
                                            state.MyFlowMonitorCore.LastWriteFastFlow = Now
                                            ' The upper bound is itemsCount - 1, so 3 items give
                                            ' indexes 0 to 2.
                                            Dim newItems(itemsCount - 1) As String
                                            state.MyFlowMonitorCore.Flow_Stack.CopyTo(0, newItems, 0, itemsCount)
                                            SyncLock BG_Worker.FlowWriterObj.Flow_Stack
                                                BG_Worker.FlowWriterObj.Flow_Stack.AddRange(newItems)
                                                state.MyFlowMonitorCore.Flow_Stack.RemoveRange(0, itemsCount)
                                            End SyncLock
                                        End If
                                    End SyncLock
                                End If
                            Next
                        Next
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                End If
                ' StopRequested also counts as dead here, so a save thread that is being stopped
                ' gets replaced by a new one.
                If SaveBG_Thread.ThreadState = Threading.ThreadState.Aborted Or SaveBG_Thread.ThreadState = Threading.ThreadState.Stopped Or SaveBG_Thread.ThreadState = Threading.ThreadState.StopRequested Then
                    WriteToLog("[dbg] Restart save thread!", False)
                    SaveBG_Thread = New Threading.Thread(AddressOf SaveCFGcore.GO2)
                    SaveBG_Thread.Priority = Threading.ThreadPriority.Normal
                    SaveBG_Thread.Name = "SaveBG_Thread"
                    SaveBG_Thread.Start()
                End If
                If NeedToReinitHTTPS Then
                    DumpMikroRemote(True, False, True)
                    ' The flag is cleared after the dump, before toponyms are read and addresses
                    ' rebuilt.
                    NeedToReinitHTTPS = False
                    ReadToponyms(Nothing, False)
                    For k = UsersArray.Count - 1 To 0 Step -1
                        Dim tmpUser = UsersArray(k)
                        ' Only users with an empty address whose first address component is set
                        ' (above -1) get their address rebuilt from components.
                        If tmpUser.PersonalInfo.Address.Length = 0 And tmpUser.PersonalInfo.AddressComponents(0) > -1 Then
                            GetAddressFromComponents(tmpUser, True, True)
                        End If
                    Next
                End If
            Loop
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Queues an unblock check for switched-off users whose last payment was 1 to 2.5 minutes ago.
    ''' It scans at most about once a minute.
    ''' </summary>
    Public Sub ProcessUnblcok()
        Try
            If (Now - LastCheckUnblock).TotalMinutes > 1 Then
                For i = UsersArray.Count - 1 To 0 Step -1
                    Dim user = UsersArray(i)
                    If Not user.Billing.StatusON Then
                        Dim MinutesSUB = CSng((Now - user.Billing.LastCashAdd).TotalMinutes)
                        ' The window is 1.5 minutes wide, but the scan runs just over once a
                        ' minute, so one payment can be queued by two scans in a row. For example,
                        ' a payment seen at 70 s is seen again about 60 s later at 130 s, which is
                        ' still under 2.5 minutes.
                        If MinutesSUB > 1 And MinutesSUB < 2.5 Then
                            AddCheckUnblock(user)
                        End If
                    End If
                Next
                ' LastCheckUnblock starts at Now, so the first scan comes more than one minute
                ' after start.
                LastCheckUnblock = Now
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
End Class
End Namespace
