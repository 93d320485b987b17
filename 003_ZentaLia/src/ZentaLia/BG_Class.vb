' Starts the program's background worker threads and then runs an endless housekeeping loop on the
' calling thread. GO first launches threads for database extraction, scripts, three SQL workers,
' SMS, flow writing, config saving, IP resolving, Go2, user states and fees, skipping those whose
' NO_ flag is set. The loop then writes and clears logs and recalculates limits. It also rechecks
' activation, runs integrity checks, moves buffered flow lines to the shared writer and replaces
' database and save threads that have ended. Timestamps and flags held in fields pace these jobs
' between passes and make one-time steps run once.
Imports ZentaLia.Core_Win
Imports ZentaLia.Core_Base
Imports System.ServiceProcess
Imports System.Management
Imports ZentaLia.BG_Class
Namespace ZentaLia
Partial Class BG_Class
    ''' <summary>
    ''' Starts at construction time, so the first activation recheck can happen only after an hour
    ''' has passed.
    ''' </summary>
    Private ReCheckLicenseTime As Date = Now
    Friend PrevCheckBadHosts As Date = Date.MinValue 'Время последней проверки BAD хостов
    Friend PrevCheckGoodHosts As Date = Date.MinValue 'Время последней проверки GOOD хостов
    Friend IgnoreBadHostsTime As Boolean = False 'Игнорировать таймер для проверки BAD хостов
    Friend IgnoreGoodHostsTime As Boolean = False ' Игнорировать таймер для проверки GOOD хостов
    ''' <summary>
    ''' Set an hour back, so an interval check against it of up to 60 minutes is already due on the
    ''' first pass.
    ''' </summary>
    Private LastCheckMoneyRates As Date = Now.AddMinutes(-60) 'Последнее время проверки курса валют
    Friend NoCalculateLimits As Boolean = False
    Friend CheckUserStates_BG As New States_BG
    ''' <summary>
    ''' Its Go runs on the Flow_Writer thread started in GO.
    ''' </summary>
    Friend FlowWriterObj As New FlowWriter

    Friend BG_Started As Date = Now
    Friend BG_ApacheInit As Boolean = False
    Friend LastChangeSecret As Date = Date.MinValue
    Friend CheckedHTTPS As Boolean = False
    ''' <summary>
    ''' MinValue makes the first loop pass treat the integrity check as overdue.
    ''' </summary>
    Friend LastWriteWEBconfig As Date = Date.MinValue
    ''' <summary>
    ''' Cleared after the first pass that builds the schema connection without throwing, so the
    ''' schema check is tried once.
    ''' </summary>
    Friend FirstSQLConnect As Boolean = True
    Private LastIntgrityFileName As String = ""
    Private tmpIntegrityCheckFiled As Boolean = False
    Friend LastCheckDirectMessages As Date = Date.MinValue
    Friend LastProcessSpeedFields As Date = Now
    Private LastRefAllIPs As Date = Date.MinValue
    Private LastChengeLogFileSize As Date = Date.MinValue
    Friend NeedProcessHostIP As Boolean = False ' Нужно ли переустанавливать IP адреса для проверки сервером
    Friend SendedErrs As New List(Of Integer)
    Friend ReadOnlyBadhostDump As Boolean = False
    Friend ReadOnlyGoodhostDump As Boolean = False
    Private LastCheckServices As Date = Date.MinValue
    Private PrevRefSpeedLims As Date = Date.MinValue


    ''' <summary>
    ''' Binds the Windows DNS client export DnsFlushResolverCache; the empty body is replaced by the
    ''' platform call.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("dnsapi.dll", EntryPoint:="DnsFlushResolverCache")>
    Private Shared Function DnsFlushResolverCache() As UInteger
    End Function

    ''' <summary>
    ''' Does not return in normal running: after starting the workers it loops forever, and only an
    ''' exception that escapes the per-step handlers ends it through the outer Catch.
    ''' </summary>
    Friend Sub GO()
        Try
            Try
                ' Either flag leaves every worker below unstarted and skips the loop.
                If NO_START_BG Then Exit Sub
                If QUIET_START Then Exit Sub
                SMS_Monitor = New SMSMonitor
                If Not NO_DB1 Then
                    ' Backdates the last extraction by DBsyncTime minutes less 35 seconds, so
                    ' against a DBsyncTime interval the first sync is due about 35 seconds after
                    ' start; with DBsyncTime 5 at 12:00:00 the stamp is 11:55:35.
                    PrevExtractToDB = Now.AddMinutes(-MyParams.DBsyncTime).AddSeconds(35)
                    DB_Thread = New Threading.Thread(AddressOf DB_Background.Go0)
                    DB_Thread.Name = "DBextracter_#0"
                    DB_Thread.Start()
                End If
                If Not NO_DB2 Then
                    ' Same value as above, repeated so it is set when only the second extractor is
                    ' enabled.
                    PrevExtractToDB = Now.AddMinutes(-MyParams.DBsyncTime).AddSeconds(35)
                    DB_Thread2 = New Threading.Thread(AddressOf DB_Background.Go2)
                    DB_Thread2.Name = "DBextracter_#1"
                    DB_Thread2.Start()
                End If
                If Not NO_SCRIPT Then
                    Dim ScriptExecuteThread = New Threading.Thread(AddressOf Script_BG.Go)
                    ScriptExecuteThread.Name = "Scripts_Monitor"
                    ScriptExecuteThread.Priority = Threading.ThreadPriority.Lowest
                    ScriptExecuteThread.Start()
                End If
                ' The three SQL worker threads each run a different entry point and are started
                ' regardless of any flag.
                Dim SQL_BG_Thread_2 = New Threading.Thread(AddressOf BG_SQL_Worker.ProcessSQL)
                SQL_BG_Thread_2.Name = "SQL_BG2"
                SQL_BG_Thread_2.Start()
                Dim SQL_BG_Thread_1 = New Threading.Thread(AddressOf BG_SQL_Worker.ProcessSQL1)
                SQL_BG_Thread_1.Name = "SQL_BG1"
                SQL_BG_Thread_1.Start()
                Dim SQL_BG_Thread_3 = New Threading.Thread(AddressOf BG_SQL_Worker.ProcessSQL2)
                SQL_BG_Thread_3.Name = "SQL_BG3"
                SQL_BG_Thread_3.Start()

                Dim SMS_Thread = New Threading.Thread(AddressOf SMS_Monitor.Go)
                SMS_Thread.Name = "SMS_Worker"
                ' Apartment state can only be set on a thread that has not started, which is why
                ' this precedes Start.
                Core_Win.WinSetApartmentState(SMS_Thread, Threading.ApartmentState.STA)
                SMS_Thread.Start()
                If Not NO_TRAFFIC_FLOW Then
                    Dim Writer_Thread = New Threading.Thread(AddressOf FlowWriterObj.Go)
                    Writer_Thread.Name = "Flow_Writer"
                    Writer_Thread.Priority = Threading.ThreadPriority.Lowest
                    Writer_Thread.Start()
                End If

                SaveBG_Thread = New Threading.Thread(AddressOf SaveCFGcore.GO2)
                SaveBG_Thread.Priority = Threading.ThreadPriority.Normal
                SaveBG_Thread.Name = "SaveBG_Thread"
                SaveBG_Thread.Start()

                Resolve_Thread = New Threading.Thread(AddressOf GoIP_Resolve)
                Resolve_Thread.Start()

                Dim BG_Thread2 = New Threading.Thread(AddressOf Go2)
                BG_Thread2.Name = "BG2"
                BG_Thread2.Start()

                Dim States_BG_Thread = New Threading.Thread(AddressOf CheckUserStates_BG.GO)
                States_BG_Thread.Name = "States_BG"
                States_BG_Thread.Priority = Threading.ThreadPriority.AboveNormal
                States_BG_Thread.Start()
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            Try
                If Not NO_TRAFFIC_FLOW Then
                    Fee_Thread = New Threading.Thread(AddressOf BG_Fee.Go)
                    Fee_Thread.Name = "Main_FeeMonitor"
                    Fee_Thread.Start()
                End If
            Catch ex As Exception
                ErrorToLog(ex, , True)
            End Try
            Dim LastUpdate As Date = Now
            ' Starting at 5 makes the first licensed pass run CalculateLimits and CheckMikrotiks
            ' at once; afterwards they run every fifth licensed pass (5 → reset to 0 → 1, 2, 3, 4,
            ' 5 → run).
            Dim LastCalculateLimit As Integer = 5
            Do
                Try
                    Dim Logs1period As Date = Now
                    WriteLogs()
                    Dim Logs1time As Date = Now : Dim leng = UsersArray.Count
                    ' Limits, log clearing and activation rechecks run only once the license has
                    ' been checked.
                    If MyParams.LicenseChehecked Then
                        If Not NO_CALCULATE_LIMITS Then
                            If LastCalculateLimit >= 5 Then
                                LastCalculateLimit = 0
                                CalculateLimits()
                                CheckMikrotiks()
                            End If
                        End If
                        Dim Elapsed1 As Single = (Now - Logs1time).TotalSeconds
                        LastCalculateLimit += 1
                        ClearLogs()
                        Dim Elapsed2 As Single = (Now - Logs1time).TotalSeconds

                        If MyParams.Initialized Then
                            If Not MyParams.Activation.NoProblem Then
                                ' Inside this branch NoProblem is false, so the timeout here is
                                ' always 60 minutes.
                                Dim NbgTimeout = If(MyParams.Activation.NoProblem, 24 * 60, 60)
                                If (Now - ReCheckLicenseTime).TotalMinutes > NbgTimeout Then
                                    ' Stamped before the thread starts, so a slow or failing
                                    ' recheck is not launched again until another hour has passed.
                                    ReCheckLicenseTime = Now
                                    Dim ReCheckLicenseObj As New ReCheckLicense
                                    Dim CheckLicence = New Threading.Thread(AddressOf ReCheckLicenseObj.Go)
                                    CheckLicence.Name = "CheckDevices"
                                    Core_Win.WinSetApartmentState(CheckLicence, Threading.ApartmentState.STA)
                                    CheckLicence.Start()
                                End If
                            End If
                        End If
                    End If
                    Dim WriteApacheInterval As Integer = 60
                    ' And binds tighter than Or, so this holds on 31 December and on 1 to 3
                    ' January, when integrity checks run every 10 minutes instead of 60.
                    If Date.Today.Day > 30 And Date.Today.Month = 12 Or Date.Today.Day <= 3 And Date.Today.Month = 1 Then
                        WriteApacheInterval = 10
                    End If
                    If (Now - LastWriteWEBconfig).TotalMinutes >= WriteApacheInterval Then
                        LastWriteWEBconfig = Now
                        IntegrityChecks()
                    End If
                    If MyParams.BillParams.SyncToTI Then
                        ' ThreadState is a flags value, so the Unstarted bit is tested; the
                        ' monitor is started once and never restarted here.
                        If (TIProc.ThreadState And Threading.ThreadState.Unstarted) <> 0 Then
                            TIProc.Name = "Traf_Insp_Monitor"
                            TIProc.Start()
                        End If
                    End If
                    Dim sleep As Integer = 5000
                    ' Time since Logs1time is compared with RefreshTime in milliseconds. A shorter
                    ' pass refreshes IPs and sleeps 5 s, while a longer one goes straight to the
                    ' next pass. With RefreshTime 10000, a 3 s pass sleeps and a 12 s pass does
                    ' not.
                    If (Now - Logs1time).TotalMilliseconds < MyParams.RefreshTime Then
                        GetAllIPs()
                        If (NextReinitTiksTime - Now).TotalSeconds < 0 Then
                            ' MaxValue disarms the timer, so the full router refill runs once
                            ' until NextReinitTiksTime is set again.
                            NextReinitTiksTime = Date.MaxValue
                            ReFillMikroTiks(0, TikActionInfo.Edit)
                        End If
                        WriteLogs()
                        If Not MyParams.StockInitialized Then
                            ReadStock(New SQL(""))
                        End If
                        Threading.Thread.Sleep(sleep)
                    End If
                    ' While actions are paused the loop holds here, still writing logs every
                    ' second.
                    While TemporaruStopActions
                        Threading.Thread.Sleep(1000)
                        WriteLogs()
                    End While
                Catch ex As Exception
                    ErrorToLog(ex, , True)
                End Try
                ' These calls sit outside the inner Try, so an exception from them reaches the
                ' outer Catch and ends the loop.
                CheckDecimalSeparator()
                CheckDirectMessages()
                ChangeSecret()
                ' A client who is off and paid a minute or two ago is checked for a start.
                ProcessUnblcok()
                Try
                    If FirstSQLConnect Then

                        ' The schema check runs on its own thread so the loop is not held up, and
                        ' the connection object is handed to that thread.
                        Dim SQLschem As New SQL("", False, MyParams.UseMySQL, False, True, False, MyParams.UseOhterMySQL_NetFlow, False, True)
                        If SQLschem.isConnected Then
                            Dim SQLThread = New Threading.Thread(Sub()
                                                                     CheckMySQLSchema(SQLschem)
                                                                 End Sub)
                            SQLThread.Start()
                        End If
                        ' Cleared whether or not the connection succeeded, so an unconnected first
                        ' attempt is not retried; only an exception before this line leaves the
                        ' flag set for the next pass.
                        FirstSQLConnect = False
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, , True)
                End Try
                ' A finished Thread object cannot be started again, so a stopped or aborted
                ' extractor is replaced by a new thread on the same entry point.
                If DB_Thread.ThreadState = Threading.ThreadState.Stopped Or DB_Thread.ThreadState = Threading.ThreadState.Aborted Then
                    DB_Thread = New Threading.Thread(AddressOf DB_Background.Go0)
                    DB_Thread.Start()
                End If
                If DB_Thread2.ThreadState = Threading.ThreadState.Stopped Or DB_Thread2.ThreadState = Threading.ThreadState.Aborted Then
                    DB_Thread2 = New Threading.Thread(AddressOf DB_Background.Go2)
                    DB_Thread2.Start()
                End If

                If Not BG_ApacheInit Then
                    If MyParams.ConfigPathType = Settings.ConfigPathTypeInfo.Direct Then
                        ' Apache is started once, at least a minute after BG_Started was set at
                        ' construction. The flag is set first, so a failing start is neither
                        ' reported nor retried.
                        If (Now - BG_Started).TotalMinutes > 1 Then
                            BG_ApacheInit = True
                            Try
                                Core_Win.WinShell("NET START Apache")
                            Catch ex As Exception
                            End Try
                        End If
                    End If
                End If
                ' When FlowCollectorTime is 0, each flow state whose stack was last handed off
                ' more than 20 seconds ago has its lines moved to the shared flow writer.
                If MyParams.FlowCollectorTime = 0 Then
                    Try
                        For i = FlowThreadController.Count - 1 To 0 Step -1
                            Dim it = FlowThreadController.Item(i)
                            For a = it.States.Count - 1 To 0 Step -1
                                Dim UDPstate = it.States.Item(a)
                                If (Now - UDPstate.MyFlowMonitorCore.LastWriteFastFlow).TotalSeconds > 20 Then
                                    SyncLock UDPstate.MyFlowMonitorCore.Flow_Stack
                                        ' The count is taken under the state's lock, so the copy
                                        ' and RemoveRange cover the same Fslen lines as long as
                                        ' writers to this stack take the same lock.
                                        Dim Fslen = UDPstate.MyFlowMonitorCore.Flow_Stack.Count
                                        If Fslen > 0 Then
                                            ' Stamped only when lines were moved, so an empty
                                            ' stack is looked at again on the next pass.
                                            UDPstate.MyFlowMonitorCore.LastWriteFastFlow = Now
                                            Dim tmpFlowFast(Fslen - 1) As String
                                            UDPstate.MyFlowMonitorCore.Flow_Stack.CopyTo(0, tmpFlowFast, 0, Fslen)
                                            ' Both locks are held while lines are added and
                                            ' removed, so none is lost or moved twice; the order
                                            ' is always state stack first, then writer stack.
                                            SyncLock BG_Worker.FlowWriterObj.Flow_Stack
                                                BG_Worker.FlowWriterObj.Flow_Stack.AddRange(tmpFlowFast)
                                                UDPstate.MyFlowMonitorCore.Flow_Stack.RemoveRange(0, Fslen)
                                            End SyncLock

                                        End If
                                    End SyncLock
                                End If
                            Next
                        Next
                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try
                End If
                ' Unlike the extractors, a save thread in the StopRequested state is also
                ' replaced, and the restart is logged.
                If SaveBG_Thread.ThreadState = Threading.ThreadState.Aborted Or SaveBG_Thread.ThreadState = Threading.ThreadState.Stopped Or SaveBG_Thread.ThreadState = Threading.ThreadState.StopRequested Then
                    WriteToLog("[dbg] Restart save thread!")
                    SaveBG_Thread = New Threading.Thread(AddressOf SaveCFGcore.GO2)
                    SaveBG_Thread.Priority = Threading.ThreadPriority.Normal
                    SaveBG_Thread.Name = "SaveBG_Thread"
                    SaveBG_Thread.Start()
                End If
            Loop
        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try
    End Sub
End Class
End Namespace
