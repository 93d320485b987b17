' Works out a user's receive and transmit speed caps and queue priority, and includes a small
' wrapper for running an external console process. ProcessUserSPDlim picks base values from the
' tariff or from the user's personal settings. It then applies, in order: blocked-access
' reduction, credit reduction, stepped cuts for monthly and daily traffic, turbo boost, TI
' overrides, friendly-access services and accident mode. Each stage works on the TopR/TopT left by
' the one before, and the results are written to Billing.ProcessSetRx, ProcessSetTx and Priority.
' ProcessConsole starts a child process with redirected streams and collects its standard output
' lines asynchronously. BG_FILL_DHCP.Go runs FillDHCPPool once.
Imports MikroBILL.Settings
Imports System.IO
Imports System.IO.Ports
Imports System.Threading

Namespace ZentaLia
Partial Class BG_Class
    ''' <summary>
    ''' Any exception is passed to ErrorToLog and swallowed, so the caller gets no signal of
    ''' failure. Fields already written earlier in the method keep their values, such as
    ''' NeedToUpdateSpeedLimits, the burst settings and ProcessSetRx/Tx.
    ''' </summary>
    Friend Sub ProcessUserSPDlim(Usr As User, Optional forced As Boolean = False)
        Try
            ' Gate for skipping work. While TurboStartIn is set and Now has passed it, the method
            ' runs on every call even with the flag false, so a running turbo keeps being applied.
            ' Once the turbo expires, TurboStartIn is cleared further down and the plain flag
            ' check applies again.
            If Usr.Billing.TurboStartIn <> Nothing Then
                If Now <= Usr.Billing.TurboStartIn Then
                    If Usr.Billing.NeedToUpdateSpeedLimits = False And forced = False Then Exit Sub
                End If
            Else
                If Usr.Billing.NeedToUpdateSpeedLimits = False And forced = False Then Exit Sub
            End If
            ' Archived tariffs are left alone unless the call is forced.
            If Usr.Billing.Tarif.Archive And forced = False Then Exit Sub
            ' The flag is cleared before any calculation, so it stays cleared even if an exception
            ' occurs later in this method.
            Usr.Billing.NeedToUpdateSpeedLimits = False
            Dim Hour As Integer = Now.Hour
            ' .NET numbers Sunday as 0; subtracting 1 and wrapping makes Monday 0 and Sunday 6.
            Dim DayOfWeek As Integer = Now.DayOfWeek - 1
            If DayOfWeek < 0 Then DayOfWeek = 6
            ' For a TI user under all four TI settings, the Set values are copied straight into
            ' ProcessSet. With TIver 2 the method stops there. With TIver 1 it jumps to SkipLims,
            ' where TopR/TopT are reloaded from Billing.TopRx/TopTx and Priority keeps its default
            ' of 8. Any other TIver continues through the normal calculation.
            If MyParams.BillParams.SyncToTI Then
                If MyParams.BillParams.TISyncDirection = False Then
                    If MyParams.TIConnectionInfo.TILims Then
                        If Usr.Billing.TIUser Then
                            Usr.Billing.ProcessSetRx = Usr.Billing.SetRx
                            Usr.Billing.ProcessSetTx = Usr.Billing.SetTx
                            Select Case MyParams.TIver
                                Case 1
                                    GoTo SkipLims
                                Case 2
                                    Exit Sub
                            End Select
                        End If
                    End If
                End If
            End If
            Dim TopR As Int64 = 0
            Dim TopT As Int64 = 0
            Dim Priority As Integer = 8
            Dim TrafLimActive As Int64 = 0
            ' Traffic counters are always read from the user's own groups. These two variables
            ' only choose where the thresholds and steps come from, and they are switched to the
            ' tariff's groups below when tariff limits apply.
            Dim MonthLimitsGroup = Usr.MonthTrafLimits
            Dim DayLimitsGroup = Usr.DayTrafLimits
            ' Re-anchors the day start to today plus the FeeDivSecs offset when the stored start
            ' is more than one day away in either direction. For example, an offset of 3600 gives
            ' today 01:00.
            If Math.Abs((Today.AddSeconds(Usr.Billing.FeeDivSecs(Nothing)) - DayLimitsGroup.CurDayStart).TotalDays) > 1 Then
                DayLimitsGroup.CurDayStart = Today.AddSeconds(Usr.Billing.FeeDivSecs(Nothing))
            End If
            ' Tariff values are used only when personal speed is off and the tariff has
            ' LimitsOnOFF set. Otherwise the code falls through to the personal block below, which
            ' also covers a non-personal user whose tariff limits are off.
            If Usr.Billing.UsePersonalSpeed = False Then
                If Usr.Billing.Tarif.LimitsOnOFF Then
                    ' The hourly tables are indexed by the current hour (0-23). An hour not marked
                    ' in Useds falls back to the tariff's flat TopRx/TopTx/Priority.
                    If Usr.Billing.Tarif.UseTimeBilling Then
                        TopR = Usr.Billing.Tarif.TimeBilling.TopRx24h(Hour)
                        TopT = Usr.Billing.Tarif.TimeBilling.TopTx24h(Hour)
                        Priority = Usr.Billing.Tarif.TimeBilling.Priority24h(Hour)
                        If Usr.Billing.Tarif.TimeBilling.Useds(Hour) = False Then
                            Priority = Usr.Billing.Tarif.Priority
                            TopR = Usr.Billing.Tarif.TopRx
                            TopT = Usr.Billing.Tarif.TopTx
                        End If
                        Usr.Billing.SetBurstProz = Usr.Billing.Tarif.BurstProz
                        Usr.Billing.SetBurstTime = Usr.Billing.Tarif.BurstTime
                    Else
                        TopR = Usr.Billing.Tarif.TopRx
                        TopT = Usr.Billing.Tarif.TopTx
                        Priority = Usr.Billing.Tarif.Priority
                        Usr.Billing.SetBurstProz = Usr.Billing.Tarif.BurstProz
                        Usr.Billing.SetBurstTime = Usr.Billing.Tarif.BurstTime
                    End If
                    MonthLimitsGroup = Usr.Billing.Tarif.MonthTrafLimits
                    DayLimitsGroup = Usr.Billing.Tarif.DayTrafLimits
                    GoTo SkipElse
                End If
            ElseIf Usr.Billing.UsePersonalSpeed Then
                MonthLimitsGroup = Usr.MonthTrafLimits
                DayLimitsGroup = Usr.DayTrafLimits
            End If
            Usr.Billing.SetBurstProz = Usr.Billing.BurstProz
            Usr.Billing.SetBurstTime = Usr.Billing.BurstTime
            ' In the personal hourly branch, an unmarked hour replaces only TopR/TopT, so Priority
            ' still comes from Priority24h for that hour.
            If Usr.Billing.UseTimeBilling Then
                TopR = Usr.Billing.TimeBilling.TopRx24h(Hour)
                TopT = Usr.Billing.TimeBilling.TopTx24h(Hour)
                Priority = Usr.Billing.TimeBilling.Priority24h(Hour)
                If Usr.Billing.TimeBilling.Useds(Hour) = False Then
                    TopR = Usr.Billing.TopRx
                    TopT = Usr.Billing.TopTx
                End If
            Else
                TopR = Usr.Billing.TopRx
                TopT = Usr.Billing.TopTx
                Priority = Usr.Billing.Priority
            End If
SkipElse:
            ' Priority is clamped to the range 1-8 before any stepping.
            If Priority <= 0 Then Priority = 1
            If Priority > 8 Then Priority = 8
            ' Applies only to a blocked user without friendly access. Type 0 scales by a percent,
            ' e.g. 10240 at 25 gives 2560. Any other type sets an absolute speed of the value
            ' times Kbit_Size. A result of 0 is raised to 1 in each case.
            If Usr.Billing.Tarif.AccessWhenBlocked Then
                If Usr.Billing.StatusON = False Then
                    If IsFriendlyAccess(Usr) = False Then
                        If Usr.Billing.Tarif.AccessWhenBlockedType = 0 Then
                            TopR *= (Usr.Billing.Tarif.AccessWhenBlockedSpeedPercent / 100)
                            If TopR = 0 Then TopR = 1
                            TopT *= (Usr.Billing.Tarif.AccessWhenBlockedSpeedPercent / 100)
                            If TopT = 0 Then TopT = 1
                        Else
                            TopR = (Usr.Billing.Tarif.AccessWhenBlockedSpeedPercent * MyParams.Kbit_Size)
                            If TopR = 0 Then TopR = 1
                            TopT = (Usr.Billing.Tarif.AccessWhenBlockedSpeedPercent * MyParams.Kbit_Size)
                            If TopT = 0 Then TopT = 1
                        End If
                    End If
                End If
            End If
            ' Applies when the balance is at or below BlockMoneySize. A multiplier of 0 becomes 1,
            ' so a zero percent or an empty tariff name leaves the speed unchanged under type 0. A
            ' non-zero type replaces both directions with CreditSpeedProz times Kbit_Size.
            Dim CreditSpeedMult As Single = 1
            If Usr.Billing.Money <= MyParams.BlockMoneySize Then
                If Usr.Billing.Tarif.Name.Length > 0 Then
                    If Usr.Billing.Tarif.CreditSpeedType = 0 Then
                        CreditSpeedMult = (Usr.Billing.Tarif.CreditSpeedProz / 100)
                    Else
                        CreditSpeedMult = (Usr.Billing.Tarif.CreditSpeedProz * MyParams.Kbit_Size)
                    End If
                End If
                If CreditSpeedMult = 0 Then CreditSpeedMult = 1
                If Usr.Billing.Tarif.CreditSpeedType = 0 Then
                    TopR *= CreditSpeedMult
                    TopT *= CreditSpeedMult
                    ' Here the multiplier is applied a second time: TopR 1000 at 50% gives TopR
                    ' 500 and ProcessSetRx 250. Both values are overwritten by the final
                    ' assignment at the end of the method.
                    Usr.Billing.ProcessSetRx = (TopR * CreditSpeedMult)
                    Usr.Billing.ProcessSetTx = (TopT * CreditSpeedMult)
                Else
                    Dim ProcessSpd As Int64 = (Usr.Billing.Tarif.CreditSpeedProz * MyParams.Kbit_Size)
                    TopR = ProcessSpd
                    TopT = ProcessSpd
                    Usr.Billing.ProcessSetRx = ProcessSpd
                    Usr.Billing.ProcessSetTx = ProcessSpd
                End If
            Else
                TopR *= 1
                TopT *= 1
                Usr.Billing.ProcessSetRx = TopR
                Usr.Billing.ProcessSetTx = TopT
            End If

            ' Records whether a cap existed before the traffic steps, so steps are subtracted only
            ' from a non-zero cap.
            Dim TopRActive As Boolean = False
            Dim TopTActive As Boolean = False
            If TopR > 0 Then TopRActive = True
            If TopT > 0 Then TopTActive = True
            Dim TrafLimitMonthActive As Boolean = False
            Dim TrafLimitDayActive As Boolean = False

            Dim TrafLimitMonthActiveDouble As Decimal = 0
            Dim TrafLimitDayActiveDouble As Decimal = 0

            Dim MDHModif As Decimal = 0

            Dim StepedRxActived As Boolean = False
            Dim StepedTxActived As Boolean = False

            ' Monthly inbound stage. Usage is compared in units of Kbit_Size squared bytes. The
            ' step count is usage integer-divided by the threshold plus bonus in bytes. For
            ' example, with Kbit_Size 1024, MaxMonthTraffic 100, no bonus and 250 units used, the
            ' count is 2 and TopR loses 2 times StepRx.
            If MonthLimitsGroup.MaxMonthTraffic >= 1 Then
                If MonthLimitsGroup.MaxMonthTraffic < (Usr.MonthTrafLimits.CurMonthTraffic / (MyParams.Kbit_Size * MyParams.Kbit_Size)) Then
                    If MonthLimitsGroup.MaxMonthTraffic = 0 Then MonthLimitsGroup.MaxMonthTraffic = 0.0000000001
                    TrafLimitMonthActiveDouble = (Usr.MonthTrafLimits.CurMonthTraffic \ ((MonthLimitsGroup.MaxMonthTraffic + (Usr.MonthTrafLimits.BonusMonthTrafRx / (MyParams.Kbit_Size * MyParams.Kbit_Size))) * (MyParams.Kbit_Size * MyParams.Kbit_Size)))
                    If TrafLimitMonthActiveDouble >= 1 Then
                        TrafLimitMonthActive = True
                    End If
                    If TopRActive Then
                        TopR -= (MonthLimitsGroup.StepRx * TrafLimitMonthActiveDouble)
                    End If
                    ' Falling below MinStepedRx clamps TopR to it, sets MinimumLimitRx, and also
                    ' forces TopT to the same minimum.
                    If TopR < MonthLimitsGroup.MinStepedRx Then
                        StepedRxActived = True
                        TopR = MonthLimitsGroup.MinStepedRx
                        Usr.MonthTrafLimits.MinimumLimitRx = True
                    Else
                        Usr.MonthTrafLimits.MinimumLimitRx = False
                    End If
                    If StepedRxActived Then
                        TopT = MonthLimitsGroup.MinStepedRx
                    End If
                End If
            End If

            ' Outbound mirror of the stage above, using CurMonthTrafficOut, BonusMonthTrafTx,
            ' StepTx and MinStepedTx. It runs after the inbound stage, so its clamp can overwrite
            ' the TopR set there.
            If MonthLimitsGroup.MaxMonthTraffic >= 1 Then
                If MonthLimitsGroup.MaxMonthTraffic < Usr.MonthTrafLimits.CurMonthTrafficOut / (MyParams.Kbit_Size * MyParams.Kbit_Size) Then
                    If MonthLimitsGroup.MaxMonthTraffic = 0 Then MonthLimitsGroup.MaxMonthTraffic = 0.0000000001
                    TrafLimitDayActiveDouble = (Usr.MonthTrafLimits.CurMonthTrafficOut \ ((MonthLimitsGroup.MaxMonthTraffic + (Usr.MonthTrafLimits.BonusMonthTrafTx / (MyParams.Kbit_Size * MyParams.Kbit_Size))) * (MyParams.Kbit_Size * MyParams.Kbit_Size)))
                    If TrafLimitDayActiveDouble >= 1 Then
                        TrafLimitMonthActive = True
                    End If
                    If TopTActive Then
                        TopT -= (MonthLimitsGroup.StepTx * TrafLimitDayActiveDouble)
                    End If
                    If TopT < MonthLimitsGroup.MinStepedTx Then
                        StepedTxActived = True
                        TopT = MonthLimitsGroup.MinStepedTx
                        Usr.MonthTrafLimits.MinimumLimitTx = True
                    Else
                        Usr.MonthTrafLimits.MinimumLimitTx = False
                    End If
                    If StepedTxActived Then
                        TopR = MonthLimitsGroup.MinStepedTx
                    End If
                End If
            End If
            ' Priority rises by StepPriority times the larger of the two step counts and is capped
            ' at MinStepedPriority. For example, 3 + 1×2 = 5, capped to 4 if the minimum is 4. A
            ' cap of 0 gives 0, which becomes 8 further down.
            MDHModif = If(TrafLimitMonthActiveDouble > TrafLimitDayActiveDouble, TrafLimitMonthActiveDouble, TrafLimitDayActiveDouble)
            Priority += (MonthLimitsGroup.StepPriority * CSng(MDHModif))
            If Priority > MonthLimitsGroup.MinStepedPriority Then Priority = MonthLimitsGroup.MinStepedPriority

            ' The daily stage runs after the monthly one, so both reductions stack. It reuses the
            ' monthly step-count variables. If a direction's day branch does not run, that
            ' direction's monthly count remains and feeds the day priority step.
            If DayLimitsGroup.MaxDayTraffic >= 1 Then
                If DayLimitsGroup.MaxDayTraffic < (Usr.DayTrafLimits.CurDayTraffic / (MyParams.Kbit_Size * MyParams.Kbit_Size)) Then
                    If DayLimitsGroup.MaxDayTraffic = 0 Then DayLimitsGroup.MaxDayTraffic = 0.0000000001
                    TrafLimitMonthActiveDouble = (Usr.DayTrafLimits.CurDayTraffic \ ((DayLimitsGroup.MaxDayTraffic + (Usr.DayTrafLimits.BonusDayTrafRx / (MyParams.Kbit_Size * MyParams.Kbit_Size))) * (MyParams.Kbit_Size * MyParams.Kbit_Size)))
                    If TrafLimitMonthActiveDouble >= 1 Then
                        TrafLimitMonthActive = True
                    End If
                    If TopRActive Then
                        TopR -= (DayLimitsGroup.StepRx * TrafLimitMonthActiveDouble)
                    End If
                    If TopR < DayLimitsGroup.MinStepedRx Then
                        StepedRxActived = True
                        TopR = DayLimitsGroup.MinStepedRx
                        Usr.DayTrafLimits.MinimumLimitRx = True
                    Else
                        Usr.DayTrafLimits.MinimumLimitRx = False
                    End If
                    If StepedRxActived Then
                        TopT = DayLimitsGroup.MinStepedRx
                    End If
                End If
            End If

            If DayLimitsGroup.MaxDayTraffic >= 1 Then
                If DayLimitsGroup.MaxDayTraffic < Usr.DayTrafLimits.CurDayTrafficOut / (MyParams.Kbit_Size * MyParams.Kbit_Size) Then
                    If DayLimitsGroup.MaxDayTraffic = 0 Then DayLimitsGroup.MaxDayTraffic = 0.0000000001
                    TrafLimitDayActiveDouble = (Usr.DayTrafLimits.CurDayTrafficOut \ ((DayLimitsGroup.MaxDayTraffic + (Usr.DayTrafLimits.BonusDayTrafTx / (MyParams.Kbit_Size * MyParams.Kbit_Size))) * (MyParams.Kbit_Size * MyParams.Kbit_Size)))
                    If TrafLimitDayActiveDouble >= 1 Then
                        TrafLimitMonthActive = True
                    End If
                    If TopTActive Then
                        TopT -= (DayLimitsGroup.StepTx * TrafLimitDayActiveDouble)
                    End If
                    If TopT < DayLimitsGroup.MinStepedTx Then
                        StepedTxActived = True
                        TopT = DayLimitsGroup.MinStepedTx
                        Usr.DayTrafLimits.MinimumLimitTx = True
                    Else
                        Usr.DayTrafLimits.MinimumLimitTx = False
                    End If
                    If StepedTxActived Then
                        TopT = DayLimitsGroup.MinStepedTx
                    End If
                End If
            End If
            MDHModif = If(TrafLimitMonthActiveDouble > TrafLimitDayActiveDouble, TrafLimitMonthActiveDouble, TrafLimitDayActiveDouble)

            Priority += (DayLimitsGroup.StepPriority * CSng(MDHModif))
            If Priority > DayLimitsGroup.MinStepedPriority Then Priority = DayLimitsGroup.MinStepedPriority
            ' Counts are zeroed so nothing carries into the turbo stage.
            TrafLimitMonthActiveDouble = 0
            TrafLimitDayActiveDouble = 0
            ' Turbo errors are logged separately so the remaining stages still run.
            Try
                ' Turbo applies only to users not restricted by blocked access and on non-archived
                ' tariffs. TI-managed users skip straight past it.
                If Usr.Billing.Tarif.AccessWhenBlocked = False Or (Usr.Billing.Tarif.AccessWhenBlocked = True And Usr.Billing.StatusON = True) Then
                    If Usr.Billing.Tarif.Archive = False Then
                        If MyParams.BillParams.SyncToTI And MyParams.BillParams.TISyncDirection = False And MyParams.TIConnectionInfo.TILims And Usr.Billing.TIUser Then
                            GoTo SkipTurbo
                        End If
                        If Usr.Billing.Tarif.Name.Length > 0 Then
                            ' Turbo is active while fewer than TurboLen minutes have passed since
                            ' TurboStartIn. Type 0 boosts by a percent, e.g. 50 gives ×1.5; other
                            ' types add the value times Kbit_Size. Expiry clears TurboStartIn,
                            ' which re-enables the flag gate at the top.
                            If (Now - Usr.Billing.TurboStartIn).TotalMinutes < Usr.Billing.TurboLen Then
                                With Usr.Billing.Tarif.Turbo
                                    If .TurboType = 0 Then
                                        TopR *= ((.TurboProzRx / 100) + 1)
                                        TopT *= ((.TurboProzTx / 100) + 1)
                                    Else
                                        TopR += (.TurboProzRx * MyParams.Kbit_Size)
                                        TopT += (.TurboProzTx * MyParams.Kbit_Size)
                                    End If
                                End With
                            Else
                                Usr.Billing.TurboStartIn = Nothing
                            End If
                        End If
                    End If
                End If
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
SkipTurbo:
            Usr.DayTrafLimits.TrafLimActive = TrafLimitMonthActive
            Usr.MonthTrafLimits.TrafLimActive = TrafLimitDayActive
SkipLims:
            ' For TI-managed users, the raw TopRx/TopTx replace everything computed above. This
            ' also covers the jump from TIver 1.
            If MyParams.BillParams.SyncToTI And MyParams.BillParams.TISyncDirection = False And MyParams.TIConnectionInfo.TILims And Usr.Billing.TIUser Then
                TopR = Usr.Billing.TopRx
                TopT = Usr.Billing.TopTx
            End If
            ' Turns a priority of 0 into 8.
            If Priority = 0 Then Priority = 8
            ' A speed of 1000000 or more is reset to 0.
            If TopR < 1000000 = False Then TopR = 0
            If TopT < 1000000 = False Then TopT = 0
            ' Every friendly-access service is applied, scanning from the end of the list. Percent
            ' entries compound, and absolute entries replace the speed, so among several absolute
            ' entries the one nearest the start of the list wins.
            For i = Usr.Billing.CurServices.Count - 1 To 0 Step -1
                Dim CurServiceItem As CurServiceInfo = Usr.Billing.CurServices(i)
                If IsNothing(CurServiceItem.DstService) = False Then
                    If CurServiceItem.DstService.ServiceType = CustomServiceInfo.ServiceTypeInfo.FriendlyAccess Then
                        If CurServiceItem.DstService.FriendlySpeedType = 0 Then
                            TopR *= (CurServiceItem.DstService.FriendlySpeed / 100)
                            TopT *= (CurServiceItem.DstService.FriendlySpeed / 100)
                        Else
                            TopR = (CurServiceItem.DstService.FriendlySpeed * MyParams.Kbit_Size)
                            TopT = (CurServiceItem.DstService.FriendlySpeed * MyParams.Kbit_Size)
                        End If
                    End If
                End If
            Next
            ' Accident reduction is applied at most once. It uses the first connection, scanning
            ' from the highest index, that is linked to the user and whose GUID is listed.
            ' Absolute mode sets both directions to AccidentSpeedValue divided by Kbit_Size, e.g.
            ' 1048576 / 1024 = 1024.
            If MyParams.UseAccidentMode Then
                If MyParams.UseAccidentSpeed Then
                    For i = MyParams.ConnectParams.Count - 1 To 0 Step -1
                        If Usr.Billing.LinkedToTik2(i, False) Then
                            If MyParams.AccidentLinkedGUIDs.IndexOf(MyParams.ConnectParams(i).GUID) > -1 Then
                                If MyParams.AccidentSpeedType = AccidentSpeedTypeInfo.PercentOfTariff Then
                                    TopR *= (MyParams.AccidentSpeedValue / 100)
                                    TopT *= (MyParams.AccidentSpeedValue / 100)
                                ElseIf MyParams.AccidentSpeedType = AccidentSpeedTypeInfo.Absolute Then
                                    TopR = (MyParams.AccidentSpeedValue / MyParams.Kbit_Size)
                                    TopT = TopR
                                End If
                                Exit For
                            End If
                        End If
                    Next
                End If
            End If
            ' These three assignments are the method's only final outputs; Priority overwrites the
            ' stored base value.
            Usr.Billing.ProcessSetRx = TopR
            Usr.Billing.ProcessSetTx = TopT
            Usr.Billing.Priority = Priority
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
#Region "II"
    ''' <summary>
    ''' Runs an external program hidden, with stdin, stdout and stderr redirected. Standard output
    ''' lines are gathered asynchronously as they arrive.
    ''' </summary>
    Public Class ProcessConsole
        Friend ScriptRet = Nothing
        Friend OutputData As New System.Text.StringBuilder
        Private ReadOnly _fileName As String
        Private ReadOnly _arguments As String
        Friend _process As Process
        ''' <summary>
        ''' Holds only the most recent non-empty output line, while OutputData keeps them all.
        ''' </summary>
        Friend _output = ""
        Private _error As String
        Private _input As StreamWriter

        Public Sub New(fileName As String, arguments As String)
            _fileName = fileName
            _arguments = arguments
        End Sub
        ''' <summary>
        ''' Order matters here. Handlers are attached before Start, and PriorityClass,
        ''' Begin*ReadLine and StandardInput need a started process. The input thread is started
        ''' without an argument, so InputThread receives Nothing and writes nothing.
        ''' </summary>
        Public Overridable Sub Start()
            Dim psi As New ProcessStartInfo(_fileName, _arguments) With {
                    .CreateNoWindow = True,
                    .UseShellExecute = False,
                    .RedirectStandardError = True,
                    .RedirectStandardOutput = True,
                    .RedirectStandardInput = True
                }
            _process = New Process() With {
                .StartInfo = psi
            }
            AddHandler _process.OutputDataReceived, AddressOf OutputDataReceivedEventHandler
            AddHandler _process.ErrorDataReceived, AddressOf ErrorDataReceivedEventHandler
            _process.Start()
            _process.PriorityClass = ProcessPriorityClass.High
            _process.BeginOutputReadLine()
            ' Standard error is drained and discarded so that its buffer cannot fill and stall the
            ' child process.
            _process.BeginErrorReadLine()
            _input = _process.StandardInput
            Dim IThread = New Thread(New ParameterizedThreadStart(AddressOf InputThread)) With {
                .IsBackground = True
            }
            IThread.Start()
        End Sub
        ''' <summary>
        ''' The parameterless overload also waits for the asynchronous output reads to finish, so
        ''' OutputData is complete once this returns.
        ''' </summary>
        Public Overridable Sub WaitForExit()
            _process.WaitForExit()
        End Sub

        ''' <summary>
        ''' Only valid after the process has exited; Process throws InvalidOperationException before
        ''' that.
        ''' </summary>
        Public Overridable ReadOnly Property ExitCode() As Integer
            Get
                Return _process.ExitCode
            End Get
        End Property
        ''' <summary>
        ''' Sends one line to the child's standard input; Nothing is ignored.
        ''' </summary>
        Public Sub InputThread(InpStr As String)
            If IsNothing(InpStr) = False Then _input.WriteLine(InpStr)
        End Sub
        ''' <summary>
        ''' Runs on a thread-pool thread for each line. Empty lines and the end-of-stream null are
        ''' skipped, so blank output lines are never recorded.
        ''' </summary>
        Protected Overridable Sub OutputDataReceivedEventHandler(sender As Object, e As DataReceivedEventArgs)
            If Not String.IsNullOrEmpty(e.Data) Then
                _output = e.Data
                OutputData.AppendLine(e.Data)
            End If
        End Sub

        Protected Overridable Sub ErrorDataReceivedEventHandler(ByVal sender As Object, e As DataReceivedEventArgs)
        End Sub
    End Class
#End Region
End Class
''' <summary>
''' Runs FillDHCPPool once and records the elapsed seconds in a local variable.
''' </summary>
Class BG_FILL_DHCP
    Public Sub Go()
        Dim dd As Date = Now
        FillDHCPPool()
        Dim df As Single = (Now - dd).TotalSeconds
    End Sub
End Class
End Namespace
