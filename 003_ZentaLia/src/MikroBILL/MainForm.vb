' Runs the main window's background housekeeping on a timer. Each tick first checks for an exit
' request, then every 31st tick backs up the config, handles database schema errors, watches
' memory, disk space and the license, and queues alerts for connected remote terminals. After that
' it rebuilds per-user IP-to-pool links when AddIPandPool is flagged, and restarts a stalled Skat
' worker. The exit handler saves the config and closes device connections before StopMikroBILL.
' CheckHang restarts the POP3 reader thread when it has gone quiet.
Imports ZentaLia.ServiceBG_Core
Partial Class MainForm
    ''' <summary>
    ''' Time of the last full license hardware scan; the Ticker block compares against it for the
    ''' 7-minute and daily rescans.
    ''' </summary>
    Friend LastCheckLicense As Date = Now
    Dim PrevHDDfreeAlert1 As Single = 1000000000 '10^9 it's 1Gb afte this size we inform user
    ''' <summary>
    ''' Time of the last quick drive-count check, rate-limited to once a minute.
    ''' </summary>
    Dim LastCheckLicense2 As Date = Now
    ''' <summary>
    ''' Counts timer ticks; the heavy checks in Timer1_Tick run only when it passes 30.
    ''' </summary>
    Dim Ticker As Integer = 0
    ''' <summary>
    ''' Set when free system-disk space first drops low; cleared once space is back above 300.
    ''' </summary>
    Friend NeedToIndormAboutLowSapce As Boolean = False
    ''' <summary>
    ''' TerminalGUIDs already sent the low-disk alert, so each terminal gets it only once while the
    ''' flag stays set.
    ''' </summary>
    Friend InformAboutLowSpace As New List(Of Long)
    ''' <summary>
    ''' Free physical memory at the last alert; starts high so the first qualifying reading always
    ''' alerts.
    ''' </summary>
    Dim PrevMemAlert1 As Integer = 99999
    Dim PrevMemAlert2 As Integer = -1 'set to -1 to avoid first run cond
    Friend PrevMemUsage As Integer = 0
    Friend TimesToExit As Integer = 0
    ''' <summary>
    ''' Sets up the form, the shared window lists and the two background timers.
    ''' </summary>
    Friend Sub New()
        InitializeComponent()
        ' The client list's columns as the console's cashier left them.
        If Not IsNothing(MyCashier) Then ReadColumnsLayout(MyCashier.InitialColumnsParams)
        ' The lists of open windows that the other windows add themselves to and remove on closing.
        MoneysWindows = New List(Of MoneyBilling)
        SpeedsWindows = New List(Of Speed)
        TicketsWindows = New List(Of UsrMessages)
        StocksWindows = New List(Of SkladMain)
        CardsWindows = New List(Of CardsFRM)
        ' 4 is ThreadPriority.Highest; a failure to raise the priority is ignored.
        Try : Threading.Thread.CurrentThread.Priority = 4 : Catch ex As Exception : End Try
        Try
            ' System.Timers.Timer raises Elapsed on a thread-pool thread, so Timer1_Tick does not
            ' run on the UI thread. The timers are field initializers, so they already exist here
            ' even though they are declared below.
            AddHandler BG_RefTimer.Elapsed, AddressOf Timer1_Tick
            BG_RefTimer.AutoReset = True
            BG_RefTimer.Enabled = True

            ' Raises ActivationTimer_Tick every 3333 ms for as long as the form lives.
            AddHandler BG_ActivationTimer.Elapsed, AddressOf ActivationTimer_Tick
            BG_ActivationTimer.AutoReset = True
            BG_ActivationTimer.Enabled = True
        Catch ex As Exception : ErrorToLog(ex) : End Try
    End Sub

    Dim BG_RefTimer As New System.Timers.Timer(1111)
    Dim BG_ActivationTimer As New System.Timers.Timer(3333)
    Dim prev_DBG_FLOW_PACKETS As Long = 0

    ''' <summary>
    ''' Runs every 1111 ms; each section has its own Try so one failing check does not stop the
    ''' later ones.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs)
        Try
            Core_Unix.CheckSVCExit()
            Dim exitval As String = ""
            ' An exit is requested when the StopAndExit value is "true" or equals
            ' CustomConfDirName, both compared case-insensitively.
            exitval = Core_Unix.ReadBaseParam("StopAndExit", Nothing)
            If Not IsNothing(exitval) Then
                If exitval.ToLower = "true" Then
                    Core_Unix.ReadBaseParam("StopAndExit", Nothing)
                    ВыходToolStripMenuItem_Click(Me, Nothing)
                ElseIf exitval.ToLower = CustomConfDirName.ToLower Then
                    Core_Unix.ReadBaseParam("StopAndExit", Nothing)
                    ВыходToolStripMenuItem_Click(Me, Nothing)
                End If
            End If
            Ticker += 1
            ' Example: Ticker goes 1, 2 … 31, then resets, so this block runs about every 31 ×
            ' 1.111 ≈ 34 seconds.
            If Ticker > 30 Then
                Ticker = 0
                ' Setting LastSaveConfig to Date.MaxValue makes this difference negative, so the
                ' backup copy is made once per save until LastSaveConfig is assigned again.
                If (Now - LastSaveConfig).TotalSeconds > 500 Then
                    LastSaveConfig = Date.MaxValue
                    If ActualConfigPath.Length > 0 Then
                        Try
                            If System.IO.File.Exists(ActualConfigPath) Then FileCopy(ActualConfigPath, PreparePath(ConfPath & "\MikroBILL.backup"))
                        Catch ex As Exception : End Try
                    End If
                End If

                Dim NeededDBversion = 316
                ' Acts only when this flag is set, it has not already been acted on, and the
                ' service is not in service mode.
                If MyParams.DB_UnknownColumError = True And MyParams.DB_UnknownColumErrorShown = False And MyParams.ServiceMode = False Then
                    ' Within 5 minutes of the last update the flag is simply cleared. Otherwise it
                    ' is marked shown, cfgVersion is set and the web config is rewritten, which
                    ' also restarts the 5-minute window.
                    If (Now - MyParams.LastDBUpdateTime).TotalMinutes > 5 Then
                        ' Writing config during shutdown is skipped.
                        If ExitInitialized Then Return
                        MyParams.DB_UnknownColumErrorShown = True
                        MyParams.cfgVersion = NeededDBversion
                        WriteWEBConfig(True)
                        MyParams.LastDBUpdateTime = Now
                    Else
                        MyParams.DB_UnknownColumError = False
                    End If
                End If
                ' Working set divided by Kbit_Size squared; the alerts below treat these values as
                ' megabytes.
                MemUsage = CInt(Process.GetCurrentProcess.WorkingSet64 \ (MyParams.Kbit_Size * MyParams.Kbit_Size))
                If PrevMemUsage <> MemUsage And NO_ALERTS = False Then
                    Dim PhFreeMem As Integer = If(IsWin, Core_Unix.GetWinFreeMem(), Core_Unix.GetUnixFreeMem)
                    ' Alerts only at 512 or less, and only after a fall of more than 150 since the
                    ' last alert; readings of 1 or less are skipped. Example: from the initial
                    ' 99999, a reading of 500 alerts and stores 500, so the next alert needs 349
                    ' or less.
                    If PhFreeMem <= 512 And PrevMemAlert1 - PhFreeMem > 150 And PhFreeMem > 1 Then
                        PrevMemAlert1 = PhFreeMem
                        WriteToLog("Critical low physical free memory: " & PhFreeMem & " mb.")
                        If Not IsNothing(SVCc) Then

                            ' Remote-console terminals with a known cashier get an alert command
                            ' pushed onto their command stack; the fields are separated by the
                            ' character with code 1.
                            For x = ConnectedTerminals.Count - 1 To 0 Step -1
                                If ConnectedTerminals(x).ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.MikroREMOTE Then
                                    Dim Cash As CashierInfo = FindCashierIndexFromGUID(ConnectedTerminals(x).ParentCashierGUID)
                                    If Not IsNothing(Cash) Then
                                        Dim Cmd As New ConnectedTerminalInfo.ActionCommand("ALERT_BAD" & Char.ConvertFromUtf32(1) & "#STRINGS_1400#" & PhFreeMem & " #STRINGS_1401#" & Environment.NewLine & "#STRINGS_1778#", ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1, False)
                                        If Not IsNothing(Cmd) Then ConnectedTerminals(x).CMD_Stack.Add(Cmd)
                                    End If
                                End If
                            Next
                        End If
                    End If
                    If MemUsage >= 1024 And MemUsage - PrevMemAlert2 > 100 Then PrevMemAlert2 = MemUsage
                    PrevMemUsage = MemUsage
                End If
                Try
                    ' Ends as the value for the drive matching SysDisk, or stays 0 if no drive
                    ' matches.
                    Dim PrevFreeHDDSpace As Single = 0.0
                    For Each drive In System.IO.DriveInfo.GetDrives
                        If drive.Name.ToLower.TrimEnd(PathDelemiter) = SysDisk Then
                            PrevFreeHDDSpace = Math.Round(CSng(drive.TotalFreeSpace / (MyParams.Kbit_Size * MyParams.Kbit_Size)), 1)
                            ' Log writing is suspended while free space is at or below
                            ' MinSpaceForLogs and resumes when it recovers.
                            TMP_STOP_WRITE_LOGS = PrevFreeHDDSpace <= MyParams.MinSpaceForLogs
                            ' Same step-down rule as memory: a new low-space alert needs a further
                            ' drop of more than 50. Example: after alerting at 400, the next one
                            ' needs 349.9 or less.
                            If PrevFreeHDDSpace <= MyParams.MinSpaceForLogs And PrevHDDfreeAlert1 - PrevFreeHDDSpace > 50 Then
                                NeedToIndormAboutLowSapce = True
                                PrevHDDfreeAlert1 = PrevFreeHDDSpace
                                WriteToLog("Critical low free space on system drive: " & Math.Round(PrevFreeHDDSpace, 2) & " mb.", True)
                            End If
                            If NeedToIndormAboutLowSapce Then
                                ' Recovery: once free space exceeds 300, terminals get
                                ' HDD_FREE_SPACE_ALERT with flag 0 and the low-space state ends.
                                If PrevFreeHDDSpace > 300 Then
                                    If Not IsNothing(SVCc) Then
                                        For x = ConnectedTerminals.Count - 1 To 0 Step -1
                                            If ConnectedTerminals(x).ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.MikroREMOTE Then
                                                Dim Cash As CashierInfo = FindCashierIndexFromGUID(ConnectedTerminals(x).ParentCashierGUID)
                                                If Not IsNothing(Cash) Then
                                                    Dim Cmd As New ConnectedTerminalInfo.ActionCommand("HDD_FREE_SPACE_ALERT" & Char.ConvertFromUtf32(1) & "0" & Char.ConvertFromUtf32(1) & PrevFreeHDDSpace, ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1, False)
                                                    If Not IsNothing(Cmd) Then ConnectedTerminals(x).CMD_Stack.Add(Cmd)
                                                End If
                                            End If
                                        Next
                                    End If
                                    NeedToIndormAboutLowSapce = False
                                End If
                            End If
                        End If
                    Next
                    ' While low space persists, each remote terminal not yet in
                    ' InformAboutLowSpace gets a text alert plus HDD_FREE_SPACE_ALERT with flag 1.
                    ' Its GUID is then recorded; this method never removes GUIDs from the list.
                    If NeedToIndormAboutLowSapce Then
                        If Not IsNothing(SVCc) Then
                            For x = ConnectedTerminals.Count - 1 To 0 Step -1
                                If ConnectedTerminals(x).ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.MikroREMOTE Then
                                    Dim Cash As CashierInfo = FindCashierIndexFromGUID(ConnectedTerminals(x).ParentCashierGUID)
                                    If Not IsNothing(Cash) Then
                                        If Not InformAboutLowSpace.IndexOf(ConnectedTerminals(x).TerminalGUID) >= 0 Then
                                            Dim Cmd As New ConnectedTerminalInfo.ActionCommand("ALERT_BAD" & Char.ConvertFromUtf32(1) & "#STRINGS_1402#" & PrevFreeHDDSpace & " #STRINGS_1401#", ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1, False)
                                            If Not IsNothing(Cmd) Then ConnectedTerminals(x).CMD_Stack.Add(Cmd)
                                            Cmd = New ConnectedTerminalInfo.ActionCommand("HDD_FREE_SPACE_ALERT" & Char.ConvertFromUtf32(1) & "1" & Char.ConvertFromUtf32(1) & PrevFreeHDDSpace, ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1, False)
                                            If Not IsNothing(Cmd) Then ConnectedTerminals(x).CMD_Stack.Add(Cmd)
                                            InformAboutLowSpace.Add(ConnectedTerminals(x).TerminalGUID)
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    End If
                Catch ex As Exception : ErrorToLog(ex) : End Try

                Try
                    ' License checks run only with more than 10 users. An unactivated install
                    ' rescans hardware every 7 minutes, or sooner when the logical drive count
                    ' changes. An activated one rescans daily.
                    If MyParams.Initialized Then
                        If MyParams.Activation.NoProblem = False Then
                            If MyParams.LicenseChehecked Then
                                If (Now - LastCheckLicense2).TotalMinutes > 1 And UsersArray.Count > 10 Then
                                    LastCheckLicense2 = Now
                                    If DevEngine.PrevDisksCount <> Environment.GetLogicalDrives.Length Then GoTo FullLicChechRequired
                                End If
                                If (Now - LastCheckLicense).TotalMinutes > 7 And UsersArray.Count > 10 Then
FullLicChechRequired:
                                    LastCheckLicense = Now
                                    ' The hardware scan runs on its own STA thread; RemoteParams
                                    ' must be set before Start so the scan sees the current
                                    ' parameters.
                                    Dim t As New Threading.Thread(AddressOf DevEngine.GetAllHDDs)
                                    Core_Unix.WinSetApartmentState(t, Threading.ApartmentState.STA)
                                    DevEngine.RemoteParams = MyParams
                                    t.Start()
                                End If
                            End If
                        Else
                            If MyParams.LicenseChehecked Then
                                ' Because of the ElseIf, the expiry test runs only when no daily
                                ' rescan is due. A past EndLicDate drops activation and caps both
                                ' user limits at 10.
                                If (Now - LastCheckLicense).TotalDays >= 1 And UsersArray.Count > 10 Then
                                    GoTo FullLicChechRequired
                                ElseIf (EndLicDate - Now).TotalDays < 0 Then
                                    MyParams.Activation.NoProblem = False
                                    MyParams.Activation.ETALON_USR_LIM = 10
                                    MyParams.Activation.USR_LIM = 10
                                End If
                            End If
                        End If
                        If MyParams.Activation.NoProblem Then
                            If MyParams.LicenseChehecked Then
                                Dim M_Info_End_Date As Date = DaysFromUNIXtime(GLOBAL_M)
                                Dim days As Single = (M_Info_End_Date - Now).TotalDays
                                ' Warns when the paid period ends within the next 7 days. Example:
                                ' 3.6 days left sends "4", since CInt rounds.
                                If days > 0 And days <= 7 Then
                                    ' UpdatesLastDate records which end date was already
                                    ' announced, so each end date triggers one round of alerts.
                                    ' Only terminals whose cashier has Administration permission
                                    ' receive it.
                                    If Math.Abs((M_Info_End_Date - MyParams.UpdatesLastDate).TotalDays) >= 1 Then
                                        If Not IsNothing(SVCc) Then
                                            For x = ConnectedTerminals.Count - 1 To 0 Step -1
                                                Dim Cash As CashierInfo = FindCashierIndexFromGUID(ConnectedTerminals(x).ParentCashierGUID)
                                                If Not IsNothing(Cash) Then
                                                    If Cash.CheckPermission(CashierPermission.Administration) Then
                                                        Dim Cmd As New ConnectedTerminalInfo.ActionCommand("ALERT_SUBSCRIPTION" & Char.ConvertFromUtf32(1) & CInt(days), ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1, False)
                                                        If Not IsNothing(Cmd) Then ConnectedTerminals(x).CMD_Stack.Add(Cmd)
                                                        MyParams.UpdatesLastDate = M_Info_End_Date
                                                    End If
                                                End If
                                            Next
                                        End If
                                    End If
                                End If
                                Dim days_text As String = ""
                            End If
                        End If
                    End If
                Catch ex As Exception : ErrorToLog(ex, , True) : End Try
            End If
            ' Runs once per request, after pools are loaded, and clears the flag first so the next
            ' tick does not repeat it.
            If AddIPandPool = True AndAlso MyParams.Initialized And PoolReadEnded = True Then
                AddIPandPool = False
                For x As Integer = UsersArray.Count - 1 To 0 Step -1
                    Dim ThisUser As User = UsersArray(x)
                    For i As Integer = ThisUser.Autorize.IP_MAC.Count - 1 To 0 Step -1
                        Dim MatchIPobj As IP_MAC_Info = ThisUser.Autorize.IP_MAC(i)
                        If MatchIPobj.IsCorrectIP Then
                            ' The tariff's pool is the default, using LinkedPoolGUID2 for DialIn
                            ' users. A non-zero pool on the user's real group overrides it.
                            Dim GooodPoolGUID As Long = If(ThisUser.Autorize.DialIn, ThisUser.Billing.Tarif.LinkedPoolGUID2, ThisUser.Billing.Tarif.LinkedPoolGUID)
                            If ThisUser.Billing.Group.GUID <> NullGroup.GUID Then
                                Dim GppoolGUID As Long = If(ThisUser.Autorize.DialIn, ThisUser.Billing.Group.LinkedPoolGUID2, ThisUser.Billing.Group.LinkedPoolGUID)
                                If GppoolGUID <> Nothing Then GooodPoolGUID = GppoolGUID
                            End If
                            Dim Matchpool As DHCP = Nothing
                            ' A known pool GUID limits the IP lookup to that pool; otherwise any
                            ' pool containing the IP is accepted.
                            If GooodPoolGUID > 0 Then
                                Matchpool = FindPoolIndex2(MatchIPobj.IP_INT, GooodPoolGUID)
                            Else
                                Matchpool = FindPoolIndex(MatchIPobj.IP_INT)
                            End If
                            If Not IsNothing(Matchpool) Then
                                GooodPoolGUID = Matchpool.PoolGUID
                                For ix As Integer = ThisUser.Billing.IPandPool.Count - 1 To 0 Step -1
                                    Dim IPandPool As User.BillingInfo.IPandPoolInfo = ThisUser.Billing.IPandPool(ix)
                                    ' An existing link for the same pool and parent IP object only
                                    ' gets its IP refreshed. The GoTo then moves straight to the
                                    ' next user, so that user's remaining IP entries are not
                                    ' visited in this pass.
                                    If IPandPool.PoolGUID = GooodPoolGUID And IPandPool.ParentIPobj = MatchIPobj.GUID Then
                                        IPandPool.IP_INT = MatchIPobj.IP_INT
                                        GoTo NextUser
                                    End If
                                Next
                                ' With no matching link, a new one ties the IP to the pool and its
                                ' source IP object.
                                Dim IPandPool_NEW As New User.BillingInfo.IPandPoolInfo(MatchIPobj.IP_INT, GooodPoolGUID, MatchIPobj.GUID)
                                If Not IsNothing(IPandPool_NEW) Then ThisUser.Billing.IPandPool.Add(IPandPool_NEW)
                            End If
                        End If
                    Next
NextUser:
                Next
            End If
        Catch ex As Exception : ErrorToLog(ex, , True) : End Try
        Try
            If Not IsNothing(Skat) Then
                If MyParams.SkatSyncEnabled And MyParams.Activation.NoProblemSoft Then
                    ' A worker that has had no activity for over 60 seconds while commands are
                    ' queued is replaced. LastSkatActivity is reset first so the restart cannot
                    ' repeat within the next minute.
                    If (Now - Skat.LastSkatActivity).TotalSeconds > 60 And MyParams.Skat_Stack_Commands.Count > 0 Then
                        Skat.LastSkatActivity = Now
                        Try
                            ' Thread.Abort throws PlatformNotSupportedException on .NET Core and
                            ' later, so only that exception is swallowed and Interrupt follows.
                            Skat_Thread.Abort()
                        Catch exAbort As PlatformNotSupportedException
                        End Try
                        Skat_Thread.Interrupt()
                        Skat_Thread = Nothing
                        Skat_Thread = New Threading.Thread(AddressOf Skat.Go)
                        Core_Unix.WinSetApartmentState(Skat_Thread, Threading.ApartmentState.STA)
                        Skat_Thread.Start()
                    End If
                End If
            End If
        Catch ex As Exception : ErrorToLog(ex, , True) : End Try
    End Sub

#Disable Warning IDE1006 ' Стили именования
    ''' <summary>
    ''' Shared shutdown path for the menu item and for remote StopAndExit requests.
    ''' </summary>
    Private Sub ВыходToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ВыходToolStripMenuItem.Click
#Enable Warning IDE1006 ' Стили именования
        Try
            Dim SaveAndWait = False
            ' These flags are set before saving: ExitInitialized makes the timer skip config
            ' writes, and the BreakSync flags are raised ahead of the save.
            ExitAfterSave = True
            ExitInitialized = True 'ohh bummm
            BreakSyncOneTime3 = True
            BreakSyncOneTime2 = True
            BreakSyncOneTime = True
            CustomConfDir = False
            SLC.SaveCFG(True, True) 'we are really closing, so no background mode
            'it not mannered to not close connections
            For i = 0 To MyParams.MTikObjects.Count - 1
                ' Each device object holds three connections, and all three are closed before the
                ' program stops.
                MyParams.MTikObjects(i).MTik.Close()
                MyParams.MTikObjects(i).MTik2.Close()
                MyParams.MTikObjects(i).MTik4.Close()
            Next
            StopMikroBILL()
        Catch ex As Exception : ErrorToLog(ex, , True) : End Try
    End Sub
    ''' <summary>
    ''' Runs a liveness check: it updates the current traffic table name for today and fixes
    ''' timestamps that lie in the future.
    ''' </summary>
    Sub CheckHang()
        Try
            ' The table name changes at midnight, e.g. trafflow2_ followed by the date as
            ' yyyy-MM-dd.
            MyParams.CurTable = "trafflow2_" & Today.ToString("yyyy-MM-dd")
            ' A timestamp later than now, such as after the clock moves back, is reset so the
            ' elapsed-time checks work.
            If (LastDBactivity - Now).TotalSeconds > 0 Then LastDBactivity = Now
            If MyParams.UseEmailPayment Then
                If Not IsNothing(BG_Mailing) Then
                    If (BG_Mailing.LastEmailRead - Now).TotalSeconds > 0 Then BG_Mailing.LastEmailRead = Now
                    ' The reader is treated as hung after twice the read interval. Example: with
                    ' an interval of 10, it is restarted after more than 20 minutes of no reads.
                    If (Now - BG_Mailing.LastEmailRead).TotalMinutes > (MyParams.EmailPaymentReadInterval * 2) Then
                        POP3_Read_Thread.Interrupt()
                        POP3_Read_Thread = Nothing
                        POP3_Read_Thread = New Threading.Thread(AddressOf BG_Mailing.Go)
                        POP3_Read_Thread.Name = "POP3_Reader"
                        POP3_Read_Thread.Start()
                    End If
                End If
            End If

        Catch ex As Exception : ErrorToLog(ex) : End Try
    End Sub

End Class
