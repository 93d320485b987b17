' Gathers the platform-dependent helpers of the program together with its synchronisation against
' the external TI server. Shell commands, memory probes, configuration paths, self-update and
' service installation branch on IsWin(): Windows work goes to cmd.exe or WinCore, while Unix work
' goes through /bin/bash and systemd, and DOCKER_MODE suppresses systemctl calls. TIBG_Class.Go
' loops forever. Each round it calls ConnectToTI to refresh the TI lists cached on BG_TI, then
' runs TIsync or TIsync2 depending on TISyncDirection. The module-level TI helpers branch on
' MyParams.TIver, which ConnectToTI sets, so they only make sense after a successful connect.
Imports System.IO
Imports System.Reflection
Imports System.Text
Imports System.Threading
Imports EldaTor

Namespace ZentaLia
Module Core_Unix
    ''' <summary>
    ''' Cache for GetBaseConfPath on Windows. Nothing means the %allusersprofile% lookup has not run
    ''' yet. Once filled, the value is reused for the rest of the process because nothing resets it.
    ''' </summary>
    Private _BaseConfPath As String = Nothing

    ''' <summary>
    ''' Registers the code-pages encoding provider so that legacy single-byte code pages become
    ''' available to Encoding.GetEncoding under .NET. A failure is only logged.
    ''' </summary>
    Friend Sub WinInit()
        Try
            Encoding.RegisterProvider(CodePagesEncodingProvider.Instance)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Reverse DNS is delegated to WinCore only on Windows. Every other platform gets an empty
    ''' string rather than an error, so callers must treat "" as no name found.
    ''' </summary>
    Friend Function ReverseIPLookup(ipAddress As String) As String
        If IsWin() Then
            Return WinCore.ReverseIPLookup(ipAddress)
        End If
        Return ""
    End Function

    ''' <summary>
    ''' On Unix only four command prefixes are translated, each into a systemctl call on the apache2
    ''' or mysql unit, and these calls are skipped in DOCKER_MODE. The function returns "" for those
    ''' commands and for every other one. On Windows the text runs under cmd.exe and its standard
    ''' output is returned.
    ''' </summary>
    Friend Function WinShell(CMD As String, Optional Style As AppWinStyle = AppWinStyle.Hide,
                             Optional Wait As Boolean = False, Optional Timeout As Integer = -1) As String
        Try
            If Not IsWin() Then
                ' Matching is by prefix and is case-sensitive. For example "NET START Apache2.4"
                ' restarts apache2, while "net start Apache" matches nothing and does nothing.
                If CMD.StartsWith("NET START Apache") Then
                    ' START maps to restart rather than start, so a unit that is already running
                    ' is cycled too.
                    If Not DOCKER_MODE Then UnixShell("systemctl restart apache2")
                ElseIf CMD.StartsWith("NET STOP Apache") Then
                    If Not DOCKER_MODE Then UnixShell("systemctl stop apache2")
                ElseIf CMD.StartsWith("NET START MySQL") Then
                    If Not DOCKER_MODE Then UnixShell("systemctl restart mysql")
                ElseIf CMD.StartsWith("NET STOP MySQL") Then
                    If Not DOCKER_MODE Then UnixShell("systemctl stop mysql")
                End If
            Else
                Dim RetValue As String = ""
                Dim startInfo As ProcessStartInfo = New ProcessStartInfo(CMD)
                startInfo.FileName = "cmd.exe"
                ' The command is wrapped as /C "..." with inner double quotes escaped as \". For
                ' example, echo "a" becomes /C "echo \"a\"".
                startInfo.Arguments = "/C " & Chr(34) & CMD.Replace("""", "\""") & Chr(34)
                startInfo.CreateNoWindow = True
                ' Output is decoded as UTF-8 and read to the end, so the call blocks until the
                ' child closes its standard output.
                startInfo.StandardOutputEncoding = New UTF8Encoding()
                startInfo.RedirectStandardOutput = True
                Using p As Process = Process.Start(startInfo)
                    RetValue = p.StandardOutput.ReadToEnd()
                    p.Close()
                End Using
                ' Trailing line-break characters are stripped so that a one-line result, such as
                ' an echoed environment variable, can be used directly as a path. Environ and
                ' GetBaseConfPath rely on this.
                Return RetValue.TrimEnd(vbCrLf).TrimEnd(vbLf).TrimEnd(vbCr)
            End If
        Catch ex As Exception
            ' Any failure, including a missing cmd.exe, is logged together with the offending
            ' command and then yields "" from the final Return.
            ErrorToLog(ex, Environment.NewLine & "Bad Command: " & CMD)
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Launches a self-update. On Windows it extracts the embedded Update resource to
    ''' UpdateFiles\Update\Update.exe under ConfPath and starts it with encrypted FTP credentials.
    ''' On Unix it writes an UPDATE_ME marker, saves the configuration, writes and starts a
    ''' download-and-relaunch script, then ends the process. Act 1 selects the beta channel, while 0
    ''' and 2 use stable. For any other Act, Windows launches nothing and Unix returns before
    ''' saving.
    ''' </summary>
    Friend Sub StartUpdate(Act As Integer, InitiatorGUID As Long)
        If IsWin() Then
            Try
                Dim Crptr As New Crypto()
                ' Login and password are joined with "||", encrypted with Crypto and
                ' Base64-encoded by GenerateBASE64_2, so the pair reaches the updater as one
                ' quoted /FTP_LOGIN= argument. cfg begins with a space so it can be appended
                ' directly after other switches.
                Dim cfg As String = MyParams.FTPLogin & "||" & MyParams.FTPPass
                cfg = " /FTP_LOGIN=" & Chr(34) & GenerateBASE64_2(Crptr.Encrypt(cfg)) & Chr(34)
                Crptr = Nothing
                ' The update is written to the action log as a cashier action for InitiatorGUID
                ' before any file work, so it is recorded even if the extraction below fails.
                Core_Base.WriteActionLog(InitiatorAction.UpdateEldaTor, InitiatorType.Cashier, InitiatorGUID, 0, 0, "")
                ' The FTP record is stored as a base parameter file in the form
                ' server||login||pass||||UseFTPconfig||LooserCode, with an empty field before
                ' UseFTPconfig. WEB_Path is stored as a separate parameter file.
                WriteBaseParam("CFG", MyParams.FTPSRV & "||" & MyParams.FTPLogin & "||" & MyParams.FTPPass & "||||" &
                           MyParams.UseFTPconfig & "||" & MyParams.LooserCode)
                WriteBaseParam("WEB_Path", MyParams.WEBFolder)
                Try
                    ' Any running Update process is killed and waited for, because its executable
                    ' is about to be replaced. A failure on one process is ignored so that the
                    ' remaining ones are still handled.
                    For Each p As Process In Process.GetProcessesByName("Update")
                        Try
                            p.Kill()
                            p.WaitForExit()
                        Catch ex As Exception
                        End Try
                    Next
                Catch ex As Exception
                End Try
                ' Replace collapses doubled backslashes, so a ConfPath that already ends in a
                ' backslash still yields a single separator before UpdateFiles.
                Dim TEMP_UpdatePath As String = (ConfPath & "\UpdateFiles\Update\Update.exe").Replace("\\", "\")
                Try
                    Try
                        ' The old executable is deleted first so that the binary-mode write below
                        ' starts from a new empty file rather than writing over a longer previous
                        ' binary in place.
                        If IO.File.Exists(TEMP_UpdatePath) Then Kill(TEMP_UpdatePath)
                    Catch ex As Exception
                    End Try
                    If Not IO.Directory.Exists(ConfPath & "\UpdateFiles\Update\") Then
                        Try
                            MkDir(ConfPath & "\UpdateFiles\Update\")
                        Catch ex As Exception
                        End Try
                    End If
                    ' File number 7 is a fixed legacy file handle. The Finally guarantees
                    ' FileClose even if FilePut throws. Any failure of the whole extraction is
                    ' swallowed, leaving the existence check in each Case to decide whether
                    ' anything is launched.
                    FileOpen(7, TEMP_UpdatePath, OpenMode.Binary)
                    Try
                        FilePut(7, My.Resources.Update)
                    Finally
                        FileClose(7)
                    End Try
                Catch ex As Exception
                End Try
                Dim UpPath As String = (ConfPath & "\UpdateFiles\Update\").Replace("\\", "\")
                ' Act chooses the launch. 0 runs the stable update and calls SaveCFG with its
                ' first flag True. 1 prepends /beta. 2 uses the stable arguments but saves like 1.
                ' Every case adds /NO_TERMINATE /forced plus /UPDATE_WEB or /NO_UPDATE_WEB,
                ' depending on AutoUpdateWEB.
                Select Case Act
                    Case 0
                        If IO.File.Exists(TEMP_UpdatePath) Then
                            Dim Proc As New Process
                            Dim PInfo As New ProcessStartInfo
                            PInfo.FileName = TEMP_UpdatePath
                            ' Example with AutoUpdateWEB True: the arguments read '
                            ' /FTP_LOGIN="..." /NO_TERMINATE /forced /UPDATE_WEB', and the working
                            ' directory is the updater folder.
                            PInfo.Arguments = cfg & " /NO_TERMINATE /forced " + If(MyParams.AutoUpdateWEB, "/UPDATE_WEB", "/NO_UPDATE_WEB")
                            PInfo.WorkingDirectory = UpPath
                            Proc.StartInfo = PInfo
                            Proc.Start()
                            ' ForceBackUP is raised on both sides of SaveCFG, which leaves it True
                            ' after the call whatever SaveCFG does with it meanwhile.
                            SaveCFGcore.ForceBackUP = True
                            SLC.SaveCFG(True, True, False, True, "")
                            SaveCFGcore.ForceBackUP = True
                        Else
                            WriteToLog("Update.exe not found!")
                        End If
                    Case 1
                        If IO.File.Exists(TEMP_UpdatePath) Then
                            Dim Proc As New Process
                            Dim PInfo As New ProcessStartInfo
                            PInfo.FileName = TEMP_UpdatePath
                            ' The beta switch comes first. Because cfg starts with a space, the
                            ' result reads ' /beta /FTP_LOGIN="..." /NO_TERMINATE /forced ...'.
                            PInfo.Arguments = " /beta" & cfg & " /NO_TERMINATE /forced " + If(MyParams.AutoUpdateWEB, "/UPDATE_WEB", "/NO_UPDATE_WEB")
                            PInfo.WorkingDirectory = UpPath
                            Proc.StartInfo = PInfo
                            Proc.Start()
                            SLC.SaveCFG(False, True, False, True, "")
                        Else
                            WriteToLog("Update.exe not found!")
                        End If
                    Case 2
                        If IO.File.Exists(TEMP_UpdatePath) Then
                            Dim Proc As New Process
                            Dim PInfo As New ProcessStartInfo
                            PInfo.FileName = TEMP_UpdatePath
                            PInfo.Arguments = cfg & " /NO_TERMINATE /forced " + If(MyParams.AutoUpdateWEB, "/UPDATE_WEB", "/NO_UPDATE_WEB")
                            PInfo.WorkingDirectory = UpPath
                            Proc.StartInfo = PInfo
                            Proc.Start()
                            SLC.SaveCFG(False, True, False, True, "")
                        Else
                            WriteToLog("Update.exe not found!")
                        End If
                End Select
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
        Else
            Try
                Core_Base.WriteActionLog(InitiatorAction.UpdateEldaTor, InitiatorType.Cashier, InitiatorGUID, 0, 0, "")
                ' On Unix, /tmp/EldaTor holds both the downloaded archive and the generated update
                ' script.
                If Not Directory.Exists("/tmp/EldaTor") Then Directory.CreateDirectory("/tmp/EldaTor")
                Dim UpVersion As String = "stable"
                ' The UPDATE_ME marker holds 0 for Act 0 and 1 for Acts 1 and 2. Act 1 also
                ' switches the download channel to beta. A failed marker write is logged but does
                ' not stop the update.
                Select Case Act
                    Case 0
                        Try
                            IO.File.WriteAllText(ConfPath & "/UPDATE_ME", "0", New UTF8Encoding())
                        Catch ex As Exception
                            ErrorToLog(ex)
                        End Try
                    Case 1
                        UpVersion = "beta"
                        Try
                            IO.File.WriteAllText(ConfPath & "/UPDATE_ME", "1", New UTF8Encoding())
                        Catch ex As Exception
                            ErrorToLog(ex)
                        End Try
                    Case 2
                        Try
                            IO.File.WriteAllText(ConfPath & "/UPDATE_ME", "1", New UTF8Encoding())
                        Catch ex As Exception
                            ErrorToLog(ex)
                        End Try
                    ' Any other Act returns before the configuration is saved or the process is
                    ' stopped, so an unknown value leaves the program running unchanged.
                    Case Else
                        Exit Sub
                End Select
                ' The configuration is saved with backup forced before the script is written,
                ' because this branch ends by exiting the process.
                SaveCFGcore.ForceBackUP = True
                SLC.SaveCFG(False, False, False, False, "")
                SaveCFGcore.ForceBackUP = True
                Dim ShortDotnetInit As String = GetDotnetInit()
                ' The script downloads the chosen channel's archive, unzips it over /tmp/EldaTor,
                ' waits 30 seconds, then starts the new build with the host chosen by
                ' GetDotnetInit. CRLF is converted to LF so bash does not see stray carriage
                ' returns at line ends.
                System.IO.File.WriteAllText("/tmp/EldaTor/EldaTor-Update.sh",
("wget -O /tmp/EldaTor/EldaTor_Unix.zip https://vendor.example/downloads/" & UpVersion & vbCrLf &
"unzip -o /tmp/EldaTor/EldaTor_Unix.zip -d /tmp/EldaTor" & vbCrLf &
"sleep 30" & vbCrLf &
ShortDotnetInit & " /tmp/EldaTor/EldaTor.dll").Replace(vbCrLf, vbLf), New UTF8Encoding())
                ' The script is made executable, then started without output redirection, so
                ' UnixShell returns immediately instead of reading the script's output.
                UnixShell("chmod +x /tmp/EldaTor/EldaTor-Update.sh")
                UnixShell("/tmp/EldaTor/EldaTor-Update.sh", False)
                ' Stopping the systemd unit and calling Environment.Exit(-1) ends this instance
                ' while the script sleeps; nothing after this point in any caller runs.
                UnixShell("systemctl stop EldaTor", False)
                Environment.Exit(-1)
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
        End If
    End Sub

    Friend Function GetRTFstring(MSG As String) As String
        Try
            Return MSG
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' ARP lookup goes through WinCore only on Windows. On other platforms, and after any
    ''' exception, the result is an empty string.
    ''' </summary>
    Friend Function GetMACfromARP(ipAddress As Object) As String
        Try
            If IsWin() Then
                Return WinCore.GetMACfromARP(ipAddress)
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Asks wmic for free and total physical memory in /Value form and returns the free amount in
    ''' megabytes, or 999 if anything fails.
    ''' </summary>
    Friend Function GetWinFreeMem() As Single
        Try
            'https://learn.microsoft.com/ru-ru/archive/blogs/ntdebugging/understand-the-available-bytes-performance-monitor-counter
            Dim RetValue As String = ""
            Dim startInfo As ProcessStartInfo = New ProcessStartInfo
            startInfo.FileName = "wmic"
            startInfo.Arguments = "OS get FreePhysicalMemory,TotalVisibleMemorySize /Value"
            startInfo.RedirectStandardOutput = True
            Using p As Process = Process.Start(startInfo)
                RetValue = p.StandardOutput.ReadToEnd()
            End Using
            ' The value after "=" on the first trimmed line is taken as FreePhysicalMemory in
            ' kilobytes and divided by 1024, then rounded. For example, FreePhysicalMemory=2097152
            ' gives 2048.
            Dim ReadItems As String() = RetValue.Trim().Split(vbLf)
            Dim Fst As String() = ReadItems(0).Split({"="}, StringSplitOptions.RemoveEmptyEntries)
            Dim NewVal = Math.Round(Double.Parse(Fst(1)) / 1024.0, 0)
            Return NewVal
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return 999
    End Function

    ''' <summary>
    ''' The apartment state is changed through WinCore only on Windows; on other platforms the call
    ''' does nothing.
    ''' </summary>
    Friend Sub WinSetApartmentState(CurThread As Thread, ApartmentState As ApartmentState)
        Try
            If IsWin() Then WinCore.WinSetApartmentState(CurThread, ApartmentState)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Runs CMD through /bin/bash -c with embedded double quotes escaped, so echo "hi" becomes -c
    ''' "echo \"hi\"". With RedirectOutput the call blocks until the command closes standard output
    ''' and returns that text. Without it the process is only started and "" comes back at once.
    ''' LogCommand writes the full bash argument line to the log first.
    ''' </summary>
    Friend Function UnixShell(CMD As String, Optional RedirectOutput As Boolean = True, Optional LogCommand As Boolean = False) As String
        Try
            Dim RetValue As String = ""
            Dim startInfo As ProcessStartInfo = New ProcessStartInfo(CMD)
            startInfo.FileName = "/bin/bash"
            startInfo.Arguments = "-c " & Chr(34) & CMD.Replace("""", "\""") & Chr(34)
            If LogCommand Then WriteToLog("[dbg] Shell Command: /bin/bash " & startInfo.Arguments)
            If RedirectOutput Then
                startInfo.RedirectStandardOutput = True
                Using p As Process = Process.Start(startInfo)
                    RetValue = p.StandardOutput.ReadToEnd()
                End Using
            End If
            Return RetValue
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return ""
    End Function

    Friend Function ToggleAllowUnsafeHeaderParsing(enable As Boolean) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Counts the users in the cached TI list for the active API version: UBound+1 for the version
    ''' 1 array (UBound 4 gives 5), or the XML node count for version 2. A missing list or any other
    ''' TIver yields 0, which makes TIsync2's loop run zero times.
    ''' </summary>
    Friend Function TIGetUsersCount() As Long
        Select Case MyParams.TIver
            Case 1
                If Not IsNothing(BG_TI.TI1UsrList) Then Return UBound(BG_TI.TI1UsrList) + 1
            Case 2
                If Not IsNothing(BG_TI.TI2UsersX) Then Return BG_TI.TI2UsersX.Count()
        End Select
        Return 0
    End Function

    ''' <summary>
    ''' Uses the same counting rule as TIGetUsersCount, applied to the cached group lists.
    ''' </summary>
    Friend Function TIGetGroupsCount() As Long
        Select Case MyParams.TIver
            Case 1
                If Not IsNothing(BG_TI.TI1GrpList) Then Return UBound(BG_TI.TI1GrpList) + 1
            Case 2
                If Not IsNothing(BG_TI.TI2GroupsX) Then Return BG_TI.TI2GroupsX.Count()
        End Select
        Return 0
    End Function

    ''' <summary>
    ''' Builds a TIUser from the cached TI data at position Ind. Nothing is returned when Ind lies
    ''' beyond the list or the checked list is missing. An exception, such as a missing required XML
    ''' attribute, yields a fresh TIUser instead. TIsync2 skips Nothing results and results whose
    ''' Name is Nothing.
    ''' </summary>
    Friend Function GetTIUser(SRV As Object, Ind As Long) As TIUser
        Dim RetValue As New TIUser
        Try
            Dim AutoR As Boolean = False
            Select Case MyParams.TIver
                Case 1
                    If Not IsNothing(BG_TI.TI1GrpList) Then
                        If UBound(BG_TI.TI1UsrList) >= Ind Then
                            RetValue.Name = BG_TI.TI1UsrList(Ind)(0)
                            ' The TIBytes selectors are sent to APIGetAttr for the user's GUID
                            ' (element 1 of the cached entry). The returned array is read by
                            ' position: 0 cash, 1 traffic, 2 authorisation flag, 3 and 7
                            ' addresses, 4 group, 5 status code, 6 MAC, 8 dial-in, 9 and 10
                            ' limits, 11 login, 12 password.
                            Dim TIBytes As Integer() = {48, 45, 44, 61, 8, 49, 4, 2, 75, 31, 32, 5, 6}
                            Dim TrafInspectorUsrList() As Object = SRV.APIGetAttr(3, BG_TI.TI1UsrList(Ind)(1), TIBytes)
                            RetValue.Cash = TrafInspectorUsrList(0)
                            RetValue.Traffic = TrafInspectorUsrList(1)
                            AutoR = TrafInspectorUsrList(2)
                            If TrafInspectorUsrList(3).ToString = "0.0.0.0" Then
                                If TrafInspectorUsrList(7).ToString <> "0.0.0.0" Then
                                    RetValue.IP = TrafInspectorUsrList(7)
                                Else
                                    RetValue.IP = ""
                                End If
                            Else
                                RetValue.IP = TrafInspectorUsrList(3)
                                AutoR = True
                            End If
                            RetValue.Group = TrafInspectorUsrList(4)
                            ' Status codes 0 and 5 count as switched on and every other code as
                            ' off. The version 2 branch applies the same rule to BlockReason.
                            Select Case CInt(TrafInspectorUsrList(5))
                                Case 0, 5
                                    RetValue.StatusON = True
                                Case Else
                                    RetValue.StatusON = False
                            End Select
                            RetValue.Autorized = AutoR
                            ' An all-zero MAC is blanked before dashes become colons, so
                            ' 00-1A-2B-3C-4D-5E is returned as 00:1A:2B:3C:4D:5E.
                            If TrafInspectorUsrList(6) = "000000000000" Then TrafInspectorUsrList(6) = ""
                            RetValue.MAC = TrafInspectorUsrList(6).ToString.Replace("-", ":")
                            RetValue.DialIn = TrafInspectorUsrList(8)
                            RetValue.LimRx = TrafInspectorUsrList(9)
                            RetValue.LimTx = TrafInspectorUsrList(10)
                            ' An empty login at position 11 falls back to the user name from the
                            ' cached list.
                            RetValue.Login = If(TrafInspectorUsrList(11).ToString.Length > 0, TrafInspectorUsrList(11),
                                                BG_TI.TI1UsrList(Ind)(0))
                            RetValue.Password = TrafInspectorUsrList(12)
                            Return RetValue
                        Else
                            Return Nothing
                        End If
                    Else
                        Return Nothing
                    End If
                Case 2
                    If Not IsNothing(BG_TI.TI2UsersX) Then
                        ' Version 2 reads attributes of the Ind-th node of TI2UsersX directly.
                        ' DisplayName, GUID, StatTariff/BillTraffic and BlockReason must exist,
                        ' and a missing one throws into the Catch. The other attributes default to
                        ' empty or zero when absent.
                        If BG_TI.TI2UsersX.Count > Ind Then
                            RetValue.Name = BG_TI.TI2UsersX.Item(Ind).Attributes.GetNamedItem("DisplayName").Value.ToString
                            RetValue.GUID = BG_TI.TI2UsersX.Item(Ind).Attributes.GetNamedItem("GUID").Value.ToString
                            If Not IsNothing(BG_TI.TI2UsersX.Item(Ind).Attributes.GetNamedItem("GroupDisplayName")) Then
                                RetValue.Group = BG_TI.TI2UsersX.Item(Ind).Attributes.GetNamedItem("GroupDisplayName").Value.ToString
                            Else
                                RetValue.Group = ""
                            End If
                            Dim StatTariff As Xml.XmlNode = BG_TI.TI2UsersX.Item(Ind).SelectSingleNode("StatTariff")
                            ' LogonIP takes precedence over UserIPAddr, and either one marks the
                            ' user as authorised. With neither present, the IP is empty and the
                            ' user is unauthorised.
                            If Not IsNothing(BG_TI.TI2UsersX.Item(Ind).Attributes.GetNamedItem("LogonIP")) Then
                                RetValue.IP = BG_TI.TI2UsersX.Item(Ind).Attributes.GetNamedItem("LogonIP").Value
                                AutoR = True
                            Else
                                If Not IsNothing(BG_TI.TI2UsersX.Item(Ind).Attributes.GetNamedItem("UserIPAddr")) Then
                                    RetValue.IP = BG_TI.TI2UsersX.Item(Ind).Attributes.GetNamedItem("UserIPAddr").Value
                                    AutoR = True
                                Else
                                    RetValue.IP = ""
                                    AutoR = False
                                End If
                            End If
                            ' Balance has BadDecimalSeparator swapped for GoodDecimalSeparator
                            ' before assignment, so the numeric conversion does not depend on the
                            ' decimal format the server used.
                            If Not IsNothing(BG_TI.TI2UsersX.Item(Ind).Attributes.GetNamedItem("Balance")) Then RetValue.Cash = BG_TI.TI2UsersX.Item(Ind).Attributes.GetNamedItem("Balance").Value.Replace(BadDecimalSeparator, GoodDecimalSeparator)
                            ' A positive balance uses the normal bandwidth limits; otherwise the
                            ' credit limits apply. If both credit limits are zero, the normal
                            ' limits are used only when both are positive. Example: balance -5,
                            ' credit limits 0/0, In 1024 and Out 512 gives LimRx 1024 and LimTx
                            ' 512. With Out 0, both limits stay 0.
                            If RetValue.Cash > 0 Then
                                If Not IsNothing(BG_TI.TI2UsersX.Item(Ind).Attributes.GetNamedItem("InBandwidth")) Then RetValue.LimRx = BG_TI.TI2UsersX.Item(Ind).Attributes.GetNamedItem("InBandwidth").Value.ToString
                                If Not IsNothing(BG_TI.TI2UsersX.Item(Ind).Attributes.GetNamedItem("OutBandwidth")) Then RetValue.LimTx = BG_TI.TI2UsersX.Item(Ind).Attributes.GetNamedItem("OutBandwidth").Value.ToString
                            Else
                                If Not IsNothing(BG_TI.TI2UsersX.Item(Ind).Attributes.GetNamedItem("InCreditBandwidth")) Then RetValue.LimRx = BG_TI.TI2UsersX.Item(Ind).Attributes.GetNamedItem("InCreditBandwidth").Value.ToString
                                If Not IsNothing(BG_TI.TI2UsersX.Item(Ind).Attributes.GetNamedItem("OutCreditBandwidth")) Then RetValue.LimTx = BG_TI.TI2UsersX.Item(Ind).Attributes.GetNamedItem("OutCreditBandwidth").Value.ToString
                                If RetValue.LimRx = 0 And RetValue.LimTx = 0 Then
                                    Dim TmpRx As Long = 0
                                    Dim TmpTx As Long = 0
                                    If Not IsNothing(BG_TI.TI2UsersX.Item(Ind).Attributes.GetNamedItem("InBandwidth")) Then TmpRx = BG_TI.TI2UsersX.Item(Ind).Attributes.GetNamedItem("InBandwidth").Value.ToString
                                    If Not IsNothing(BG_TI.TI2UsersX.Item(Ind).Attributes.GetNamedItem("OutBandwidth")) Then TmpTx = BG_TI.TI2UsersX.Item(Ind).Attributes.GetNamedItem("OutBandwidth").Value.ToString
                                    If TmpRx > 0 And TmpTx > 0 Then
                                        RetValue.LimRx = CInt(TmpRx)
                                        RetValue.LimTx = CInt(TmpTx)
                                    End If
                                End If
                            End If
                            If Not IsNothing(BG_TI.TI2UsersX.Item(Ind).Attributes.GetNamedItem("LogonName")) Then
                                RetValue.Login = BG_TI.TI2UsersX.Item(Ind).Attributes.GetNamedItem("LogonName").Value.ToString
                            Else
                                RetValue.Login = ""
                            End If
                            If Not IsNothing(BG_TI.TI2UsersX.Item(Ind).Attributes.GetNamedItem("Password")) Then
                                RetValue.Password = BG_TI.TI2UsersX.Item(Ind).Attributes.GetNamedItem("Password").Value.ToString
                            Else
                                RetValue.Password = ""
                            End If
                            RetValue.Traffic = StatTariff.Attributes.GetNamedItem("BillTraffic").Value.Replace(BadDecimalSeparator, GoodDecimalSeparator)
                            If Not IsNothing(BG_TI.TI2UsersX.Item(Ind).Attributes.GetNamedItem("UserMAC")) Then
                                RetValue.MAC = BG_TI.TI2UsersX.Item(Ind).Attributes.GetNamedItem("UserMAC").Value.ToString.Replace("-", ":")
                            Else
                                RetValue.MAC = ""
                            End If
                            ' This comparison runs after dashes have become colons, so it only
                            ' blanks an all-zero MAC that the server stored without separators.
                            If RetValue.MAC = "000000000000" Then RetValue.MAC = ""
                            If Not IsNothing(BG_TI.TI2UsersX.Item(Ind).Attributes.GetNamedItem("DialInClient")) Then
                                RetValue.DialIn = BG_TI.TI2UsersX.Item(Ind).Attributes.GetNamedItem("DialInClient").Value
                            Else
                                RetValue.DialIn = False
                            End If
                            ' A blocked status also clears the authorisation flag, so a blocked
                            ' user with a LogonIP is still reported as not authorised.
                            Select Case CInt(BG_TI.TI2UsersX.Item(Ind).Attributes.GetNamedItem("BlockReason").Value)
                                Case 0, 5
                                    RetValue.StatusON = True
                                Case Else
                                    RetValue.StatusON = False
                                    AutoR = False
                            End Select
                            RetValue.Autorized = AutoR
                            Return RetValue
                        Else
                            Return Nothing
                        End If
                    Else
                        Return Nothing
                    End If
            End Select
        Catch ex As Exception
            ' Errors are logged and produce a fresh TIUser rather than Nothing. A TIver other than
            ' 1 or 2 also ends at the final Return with a fresh TIUser.
            ErrorToLog(ex)
            Return New TIUser
        End Try
        Return New TIUser
    End Function

    ''' <summary>
    ''' TIver 1 selects the attribute API; every other value, including 2, goes to the XML variant.
    ''' A Cash of 0 means that the user's Billing.Money is sent instead.
    ''' </summary>
    Friend Function TISetCash(SRV As Object, ClientIND As Integer, Optional Cash As Single = 0) As Boolean
        Select Case MyParams.TIver
            Case 1
                Return TI1SetCash(SRV, ClientIND, Cash)
            Case Else
                Return TI2SetCash(SRV, ClientIND, Cash)
        End Select
    End Function

    ''' <summary>
    ''' Dispatches the same way as TISetCash: TIver 1 goes to the attribute API and any other value
    ''' to the XML variant.
    ''' </summary>
    Friend Function TIAddDays(SRV As Object, ClientIND As Integer, Days As Integer)
        Select Case MyParams.TIver
            Case 1
                Return TI1AddDays(SRV, ClientIND, Days)
            Case Else
                Return TI2AddDays(SRV, ClientIND, Days)
        End Select
    End Function

    ''' <summary>
    ''' Writes the user's Autorize.Date2 into TI attribute 12 of the user found by Autorize.Login
    ''' through FindTIUserIND. Any exception returns False without logging.
    ''' </summary>
    Friend Function TI1AddDays(SRV As Object, ClientIND As Integer, Days As Integer) As Boolean
        Try
            Dim TIBytes As Integer() = {12}
            Dim UserGUID As String = ""
            FindTIUserIND(UsersArray(ClientIND).Autorize.Login, UserGUID)
            Dim TrafInspectorUsrList() As Object = SRV.APIGetAttr(3, UserGUID, TIBytes)
            Dim DTS As Date() = {UsersArray(ClientIND).Autorize.Date2}
            Dim NBYTES As Integer() = {12}
            SRV.APISetAttr(3, UserGUID, NBYTES, DTS, True)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The TI user is located by Autorize.Client through ItemGUIDByName. An empty GUID returns
    ''' False without calling UpdateList. Otherwise a one-item UserList whose UserItem carries GUID
    ''' and Date2 is sent.
    ''' </summary>
    Friend Function TI2AddDays(SRV As Object, ClientIND As Integer, Days As Integer) As Boolean
        Try
            Dim UserGUID As String = ""
            UserGUID = SRV.ItemGUIDByName(3, UsersArray(ClientIND).Autorize.Client)
            If UserGUID.Length > 0 Then
                Dim UserData As New StringBuilder("")
                Dim writer As Xml.XmlWriter = Xml.XmlWriter.Create(UserData)
                writer.WriteStartDocument()
                writer.WriteStartElement("UserList")
                writer.WriteStartElement("UserItem")
                writer.WriteStartAttribute("GUID")
                writer.WriteValue(UserGUID)
                writer.WriteEndAttribute()
                writer.WriteStartAttribute("Date2")
                writer.WriteValue(CDate(UsersArray(ClientIND).Autorize.Date2))
                writer.WriteEndAttribute()
                writer.WriteEndElement()
                writer.WriteEndElement()
                writer.WriteEndDocument()
                ' Flush is required before the StringBuilder is read, because XmlWriter buffers
                ' its output and the document would otherwise be incomplete.
                writer.Flush()
                SRV.UpdateList(3, UserData.ToString)
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Applies the gap between the server's field 19 and the target amount to field 8, so the new
    ''' field 8 equals old field 8 plus (target minus field 19). Example: field 19 = 100, field 8 =
    ''' 80 and target 150 give TMP_CASH -50, and 130 is sent.
    ''' </summary>
    Friend Function TI1SetCash(SRV As Object, ClientIND As Integer, Optional Cash As Single = 0) As Boolean
        Try
            Dim USRDATA = SRV.APIGetUserState(UsersArray(ClientIND).Autorize.Client)
            Dim TMP_CASH As Single = USRDATA(19) - UsersArray(ClientIND).Billing.Money
            If Cash <> 0 Then TMP_CASH = USRDATA(19) - Cash
            ' The state argument is Abs(CInt(Enabled)) + 1. True converts to -1 in VB, so an
            ' enabled user sends 2 and a disabled one sends 1. TICreateUser uses the same
            ' encoding, and TISetUserParams uses it for BillState.
            SRV.APISetUserState(USRDATA(1), CSng(USRDATA(8) - TMP_CASH), Math.Abs(CInt(UsersArray(ClientIND).Autorize.Enabled)) + 1, "", "")
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sends a one-item UserList with GUID and Cash, using Billing.Money when Cash is 0. An unknown
    ''' client name gives an empty GUID and returns False.
    ''' </summary>
    Friend Function TI2SetCash(SRV As Object, ClientIND As Integer, Optional Cash As Single = 0) As Boolean
        Try
            Dim UserGUID As String = ""
            UserGUID = SRV.ItemGUIDByName(3, UsersArray(ClientIND).Autorize.Client)
            If UserGUID.Length > 0 Then
                Dim UserData As New StringBuilder("")
                Dim writer As Xml.XmlWriter = Xml.XmlWriter.Create(UserData)
                writer.WriteStartDocument()
                writer.WriteStartElement("UserList")
                writer.WriteStartElement("UserItem")
                writer.WriteStartAttribute("GUID")
                writer.WriteValue(UserGUID)
                writer.WriteEndAttribute()
                writer.WriteStartAttribute("Cash")
                If Cash = 0 Then
                    writer.WriteValue(UsersArray(ClientIND).Billing.Money)
                Else
                    writer.WriteValue(Cash)
                End If
                writer.WriteEndAttribute()
                writer.WriteEndElement()
                writer.WriteEndElement()
                writer.WriteEndDocument()
                writer.Flush()
                SRV.UpdateList(3, UserData.ToString)
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Dispatches to the lookup for the connected API version and returns -1 for any other TIver.
    ''' GUID is written only on a match.
    ''' </summary>
    Friend Function FindTIUserIND(MTUser As String, ByRef GUID As String) As Integer
        Select Case MyParams.TIver
            Case 1
                Return FindTI1UserIND(BG_TI.TI1UsrList, MTUser, GUID)
            Case 2
                Return FindTI2UserIND(MTUser, GUID)
        End Select
        Return -1
    End Function

    ''' <summary>
    ''' For version 1 the group's GUID is element 1 of the matched cached entry. A miss returns -1
    ''' and leaves GUID unchanged.
    ''' </summary>
    Friend Function FindTIGroupIND(MTGroup As String, ByRef GUID As String) As Integer
        Select Case MyParams.TIver
            Case 1
                Dim res = FindTI1GroupIND(BG_TI.TI1GrpList, MTGroup)
                If res >= 0 Then GUID = BG_TI.TI1GrpList(res)(1)
                Return res
            Case 2
                Return FindTI2GroupIND(MTGroup, GUID)
        End Select
        Return -1
    End Function

    ''' <summary>
    ''' Searches element 0 of each cached entry in order, ignoring case. It returns the entry's
    ''' position and copies element 1 into GUID. The function name is preset to -1, so a missing
    ''' list or no match returns -1.
    ''' </summary>
    Friend Function FindTI1UserIND(UserList As Object, MTUser As String, ByRef GUID As String) As Integer
        FindTI1UserIND = -1
        If Not IsNothing(UserList) Then
            MTUser = MTUser.ToUpper
            Dim x = 0
            For Each Item As Object In UserList
                If Item(0).ToString.ToUpper = MTUser Then
                    GUID = Item(1)
                    Return x
                End If
                x += 1
            Next
        End If
    End Function

    ''' <summary>
    ''' Uses the same case-insensitive search as FindTI1UserIND but returns no GUID; FindTIGroupIND
    ''' reads that from the list itself.
    ''' </summary>
    Friend Function FindTI1GroupIND(GroupList As Object, MTGroup As String) As Integer
        FindTI1GroupIND = -1
        If Not IsNothing(GroupList) Then
            MTGroup = MTGroup.ToUpper
            Dim x = 0
            For Each Item As Object In GroupList
                If Item(0).ToString.ToUpper = MTGroup Then
                    Return x
                End If
                x += 1
            Next
        End If
    End Function

    ''' <summary>
    ''' Searches CachedUsers by exact, case-sensitive Name, unlike the version 1 and group searches.
    ''' ReReadTIUsersAndTarifs fills CachedUsers in TI2UsersX order, so the returned position can be
    ''' passed straight to GetTIUser.
    ''' </summary>
    Friend Function FindTI2UserIND(MTUser As String, ByRef GUID As String) As Integer
        For x = 0 To BG_TI.CachedUsers.Count - 1
            If BG_TI.CachedUsers(x).Name = MTUser Then
                GUID = BG_TI.CachedUsers.Item(x).GUID
                Return x
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Matches each group's DisplayName ignoring case and returns the node position with its GUID,
    ''' or -1 when the list is missing or nothing matches. Every node needs a DisplayName attribute,
    ''' or the loop throws.
    ''' </summary>
    Friend Function FindTI2GroupIND(MTGroup As String, ByRef GUID As String) As Integer
        FindTI2GroupIND = -1
        Dim x As Integer = 0
        MTGroup = MTGroup.ToUpper
        If Not IsNothing(BG_TI.TI2GroupsX) Then
            For Each Item In BG_TI.TI2GroupsX
                Dim val As String = Item.Attributes.GetNamedItem("DisplayName").Value.ToString.ToUpper
                If val = MTGroup Then
                    GUID = Item.Attributes.GetNamedItem("GUID").Value.ToString
                    Return x
                End If
                x += 1
            Next
        End If
    End Function

    ''' <summary>
    ''' Creates a user in TI under group UserGRPid and returns its new GUID through UserGUID,
    ''' seeding balance and state from UsersArray(UsrInd). Version 1 adds the user, looks it up by
    ''' name for element 1 as the GUID, then sets its state. Version 2 inserts a UserList XML and
    ''' reads the GUID back by name. Any other TIver does nothing.
    ''' </summary>
    Friend Sub TICreateUser(SRV As Object, UserName As String, UserGRPid As String, ByRef UserGUID As String,
                            UsrInd As Long)
        Select Case MyParams.TIver
            Case 1
                SRV.APIAddUser("", UserName, UserGRPid)
                UserGUID = SRV.ApiGetBillProp(3, UserName)(1)
                ' UsrInd must be the user's position in UsersArray; TIsync passes its running
                ' counter for this.
                SRV.APISetUserState(UserGUID, UsersArray(UsrInd).Billing.Money,
                                    Math.Abs(CInt(UsersArray(UsrInd).Autorize.Enabled)) + 1, "", "")
            Case 2
                Dim UserData As New StringBuilder("")
                Dim writer As Xml.XmlWriter = Xml.XmlWriter.Create(UserData)
                writer.WriteStartDocument()
                writer.WriteStartElement("UserList")
                writer.WriteStartElement("UserItem")
                writer.WriteStartAttribute("DisplayName")
                writer.WriteValue(UserName)
                writer.WriteEndAttribute()
                writer.WriteStartAttribute("Group")
                writer.WriteValue(UserGRPid)
                writer.WriteEndAttribute()
                writer.WriteStartAttribute("Cash")
                writer.WriteValue(UsersArray(UsrInd).Billing.Money)
                writer.WriteEndAttribute()
                writer.WriteEndElement()
                writer.WriteEndElement()
                writer.WriteEndDocument()
                writer.Flush()
                SRV.APIInsertListXML(3, Nothing, UserData.ToString)
                UserGUID = SRV.ItemGUIDByName(3, UserName)
        End Select
    End Sub

    ''' <summary>
    ''' Pushes a billing user's first address and balance into TI. Version 1 sets attribute 2 to the
    ''' address and then calls TISetCash. Version 2 sends GUID, UserIPAddr, BillState and Cash in
    ''' one XML update. Errors are logged rather than thrown.
    ''' </summary>
    Friend Sub TISetUserParams(SRV As Object, UserName As String, BillingUSRind As Integer, UserGUID As String)
        Try
            Select Case MyParams.TIver
                Case 1
                    Dim Tmp As String = UsersArray(BillingUSRind).Autorize.IP_MAC(0).IP
                    If Tmp.Length < 7 Then
                        Tmp = "0.0.0.0"
                    End If
                    Dim NVAL_STR As String() = {Tmp}
                    Dim NBYTES As Integer() = {2}
                    SRV.APISetAttr(3, UserGUID, NBYTES, NVAL_STR, True)
                    TISetCash(SRV, BillingUSRind)
                Case 2
                    Dim UserData As New StringBuilder("")
                    Dim writer As Xml.XmlWriter = Xml.XmlWriter.Create(UserData)
                    writer.WriteStartDocument()
                    writer.WriteStartElement("UserList")
                    writer.WriteStartElement("UserItem")
                    writer.WriteStartAttribute("GUID")
                    writer.WriteValue(UserGUID)
                    writer.WriteEndAttribute()
                    Dim Tmp As String = UsersArray(BillingUSRind).Autorize.IP_MAC(0).IP
                    If Tmp.Length < 4 Then Tmp = "0.0.0.0"
                    writer.WriteStartAttribute("UserIPAddr")
                    writer.WriteValue(Tmp)
                    writer.WriteEndAttribute()
                    writer.WriteStartAttribute("BillState")
                    writer.WriteValue(Math.Abs(CInt(UsersArray(BillingUSRind).Autorize.Enabled)) + 1)
                    writer.WriteEndAttribute()
                    writer.WriteStartAttribute("Cash")
                    writer.WriteValue(CSng(UsersArray(BillingUSRind).Billing.Money))
                    writer.WriteEndAttribute()
                    writer.WriteEndElement()
                    writer.WriteEndElement()
                    writer.WriteEndDocument()
                    writer.Flush()
                    SRV.APIUpdateListXML(3, UserData.ToString)
            End Select
        Catch ex As Exception
            ErrorToLog(ex, "", True)
        End Try
    End Sub

    ''' <summary>
    ''' Installs or refreshes the Unix service. It rereads the configuration, optionally redeploys
    ''' web files, stops any running instance, copies the executable directory to /var/EldaTor/bin,
    ''' writes a systemd unit and starts it. It returns immediately on Windows. Under DOCKER_MODE
    ''' every systemctl call is skipped, so only files are written.
    ''' </summary>
    Friend Sub UpdateService(Optional Force As Boolean = False, Optional CloseAfterUpdate As Boolean = True)
        Try
            If IsWin() Then Exit Sub
            Console.ForegroundColor = BaseConsoleColor
            Console.WriteLine(Strings(1478))
            SLC.ReadCFG("", False, Nothing, False, False, False, True, Nothing)
            DumpMikroRemote(True, False, True)
            ' Web files are deployed only when AutoUpdateWEB is on and WEBFolder is longer than
            ' two characters. ConfigPathType selects a local folder (whose upload directories are
            ' first made world-writable), FTP, or SFTP with its path. ProgressForm_Shown is then
            ' invoked directly.
            If MyParams.AutoUpdateWEB And MyParams.WEBFolder.Length > 2 Then
                Dim ProgressForm As New ProgressForm2
                ProgressForm.BILL_DIR = ExecutablePath & "web/"
                ProgressForm.WEB_PATH = MyParams.WEBFolder
                Select Case MyParams.ConfigPathType
                    Case Settings.ConfigPathTypeInfo.Direct
                        Try
                            UnixShell("chmod -R a=rwx /var/www/html/payin")
                            UnixShell("chmod -R a=rwx /var/www/html/actionin")
                            UnixShell("chmod -R a=rwx /var/www/html/news")
                            UnixShell("chmod -R a=rwx /var/www/html/tvin")
                        Catch ex As Exception
                            ErrorToLog(ex)
                        End Try
                    Case Settings.ConfigPathTypeInfo.FTP
                        ProgressForm.FTP_Login = MyParams.WEB_FTP_Login
                        ProgressForm.FTP_Pass = MyParams.WEB_FTP_Pass
                    Case Settings.ConfigPathTypeInfo.SFTP
                        ProgressForm.FTP_Login = MyParams.WEB_FTP_Login
                        ProgressForm.FTP_Pass = MyParams.WEB_FTP_Pass
                        ProgressForm.SFTP_Path = MyParams.SFTP_Path
                End Select
                ProgressForm.ProgressForm_Shown()
            End If
            ChangeHTTPconf(MyParams.WEB_CapPort, MyParams.WEB_CapPort, "", True)
            Dim DidIt As Boolean = False
            Try
                ' An executable under /var/EldaTor/bin last written before a fixed cutoff date
                ' triggers disabling of its unit and a kill -9 of the PID in EldaTor.pid. DidIt
                ' records this so the wait loop below is skipped for a process that was already
                ' killed.
                If Directory.Exists("/var/EldaTor/bin") Then
                    If IO.File.Exists("/var/EldaTor/bin/EldaTor.exe") Then
                        Dim FileV As New FileInfo("/var/EldaTor/bin/EldaTor.exe")
                        If (New DateTime(2022, 10, 6) - FileV.LastWriteTimeUtc).TotalMinutes > 0 Then
                            'Это старая инсталляция, нужно ее гасить
                            If IO.File.Exists(ConfPath & "/EldaTor.pid") Then
                                Dim ProcData As String = IO.File.ReadAllLines(ConfPath & "/EldaTor.pid")(0)
                                If IsNumeric(ProcData) Then
                                    If Not DOCKER_MODE Then UnixShell("systemctl disable EldaTor")
                                    UnixShell("kill -9 " & ProcData)
                                    DidIt = True
                                End If
                            End If
                        End If
                    End If
                End If
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            ' Any existing unit is stopped and disabled before the files under /var/EldaTor/bin
            ' are replaced.
            If IO.File.Exists("/etc/systemd/system/EldaTor.service") Then
                If Not DOCKER_MODE Then
                    UnixShell("systemctl stop EldaTor")
                    UnixShell("systemctl disable EldaTor")
                End If
            End If
            Try
                ' Waits for the instance named in EldaTor.pid to exit, polling every 111 ms.
                ' GetProcessById throws once no such process exists, and that caught exception is
                ' what ends the loop. A missing or non-numeric PID file skips the wait.
                If IO.File.Exists(ConfPath & "/EldaTor.pid") And Not DidIt Then
                    Dim PID As String = IO.File.ReadAllLines(ConfPath & "/EldaTor.pid")(0)
                    If IsNumeric(PID) Then
                        'Ожидаем выгрузки нашего процесса
                        Try
                            While Not IsNothing(Process.GetProcessById(CInt(PID)))
                                Thread.Sleep(111)
                            End While
                        Catch ex2 As Exception
                        End Try
                    End If
                End If
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            If Not Directory.Exists("/var/EldaTor/bin") Then Directory.CreateDirectory("/var/EldaTor/bin")
            ' The whole current executable directory is copied into the service directory, and the
            ' unit written below always starts that copy.
            CopyFilesRecursively(ExecutablePath, "/var/EldaTor/bin/", CurSFTPFileUploading)
            Thread.Sleep(111)
            Dim ShortDotnetInit As String = GetDotnetInit()
            ' Restart=always with RestartSec=10 and StartLimitIntervalSec=0 keeps systemd
            ' restarting the service with no start limit. ExecStart runs the DLL with /SERVER
            ' through the host from GetDotnetInit, e.g. /usr/bin/dotnet
            ' /var/EldaTor/bin/EldaTor.dll /SERVER.
            IO.File.WriteAllText("/etc/systemd/system/EldaTor.service",
"[Unit]" & vbCrLf &
"Description=EldaTor" & vbCrLf &
"After=network.target" & vbCrLf &
"StartLimitIntervalSec=0" & vbCrLf &
"[Service]" & vbCrLf &
"Type=simple" & vbCrLf &
"Restart=always" & vbCrLf &
"RestartSec=10" & vbCrLf &
"User=root" & vbCrLf &
"ExecStart=" & ShortDotnetInit & " /var/EldaTor/bin/EldaTor.dll /SERVER" & vbCrLf &
vbCrLf &
"[Install]" & vbCrLf &
"WantedBy=multi-user.target")
            ' daemon-reload must come before start so that systemd reads the unit file just
            ' written; enable then makes the unit start at boot.
            If Not DOCKER_MODE Then
                UnixShell("systemctl daemon-reload")
                UnixShell("systemctl start EldaTor")
                UnixShell("systemctl enable EldaTor")
            End If
            Console.ForegroundColor = ConsoleColor.Green
            Console.WriteLine(Strings(1753))
            Console.ForegroundColor = BaseConsoleColor
            Console.WriteLine()
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Chooses the dotnet host path written into scripts and unit files. Later checks override
    ''' earlier ones, so the order of preference is /usr/bin/dotnet, then /root/.dotnet/dotnet, then
    ''' /snap/bin/dotnet, then the bare name dotnet resolved through PATH. The two regular paths
    ''' count only when larger than 99999 bytes, and the snap path only when smaller. Example: a
    ''' 70-byte snap entry plus a 140 KB /usr/bin/dotnet gives /usr/bin/dotnet.
    ''' </summary>
    Friend Function GetDotnetInit() As String
        Try
            Dim ShortDotnetInit As String = "dotnet"
            If System.IO.File.Exists("/snap/bin/dotnet") Then
                Dim fI As New FileInfo("/snap/bin/dotnet")
                If fI.Length < 99999 Then ShortDotnetInit = "/snap/bin/dotnet"
            End If
            If System.IO.File.Exists("/root/.dotnet/dotnet") Then
                Dim fI As New FileInfo("/root/.dotnet/dotnet")
                If fI.Length > 99999 Then ShortDotnetInit = "/root/.dotnet/dotnet"
            End If
            If System.IO.File.Exists("/usr/bin/dotnet") Then
                Dim fI As New FileInfo("/usr/bin/dotnet")
                If fI.Length > 99999 Then ShortDotnetInit = "/usr/bin/dotnet"
            End If
            Return ShortDotnetInit
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return "dotnet"
    End Function

    ''' <summary>
    ''' Reconciles deletions in the direction given by TISyncDirection and returns True if at least
    ''' one user was removed. When billing is the source, TI users not found in the billing tariff
    ''' named after their group are deleted from TI. Otherwise, billing users absent from TI are
    ''' removed from billing. Only groups or tariffs found by FindTISyncGroupIndex are touched, and
    ''' errors are logged and give False.
    ''' </summary>
    Friend Function TIRemoveUsers(SRV As Object) As Boolean
        Try
            Dim UsersRemovedFromTI As Boolean = False
            If MyParams.BillParams.TISyncDirection Then
                Select Case MyParams.TIver
                    Case 1
                        If Not IsNothing(BG_TI.TI1UsrList) Then
                            For Each Item In BG_TI.TI1UsrList
                                ' For version 1, element 2 of each entry is a group id.
                                ' ApiGetBillProp(2, id) resolves it, and element 0 of the result
                                ' is the group name compared against billing tariffs.
                                Dim TIUgrp As String = Item(2)
                                Dim gr As Object = SRV.ApiGetBillProp(2, Item(2))
                                Dim billGRNAME As String = gr(0)
                                Dim FoundIND As Integer = FindUSRInTarif(Item(0), billGRNAME)
                                If FoundIND < 0 Then
                                    If Not FindTISyncGroupIndex(billGRNAME) < 0 Then
                                        'Этого юзера нет в группах биллинга - удаляем из АСР
                                        SRV.APIDeleteUser(Item(1))
                                        UsersRemovedFromTI = True
                                    End If
                                End If
                            Next
                        End If
                    Case 2
                        If Not IsNothing(BG_TI.TI2UsersX) Then
                            For Each Item In BG_TI.TI2UsersX
                                Dim UsrDispName As String = Item.Attributes.GetNamedItem("DisplayName").Value
                                ' Every TI user node needs a GroupDisplayName attribute here. A
                                ' missing one throws and aborts the whole pass through the outer
                                ' Catch.
                                Dim GrpDispName As String = Item.Attributes.GetNamedItem("GroupDisplayName").Value
                                Dim FoundIND As Integer = FindUSRInTarif(UsrDispName, GrpDispName)
                                If FoundIND < 0 Then
                                    If Not FindTISyncGroupIndex(GrpDispName) < 0 Then
                                        Dim UserData As New StringBuilder("")
                                        Dim writer As Xml.XmlWriter = Xml.XmlWriter.Create(UserData)
                                        writer.WriteStartDocument()
                                        writer.WriteStartElement("UserList")
                                        writer.WriteStartElement("UserItem")
                                        writer.WriteStartAttribute("GUID")
                                        writer.WriteValue(
                                                                      Item.Attributes.GetNamedItem("GUID").Value)
                                        writer.WriteEndAttribute()
                                        writer.WriteEndElement()
                                        writer.WriteEndElement()
                                        writer.WriteEndDocument()
                                        writer.Flush()
                                        SRV.APIDeleteListXML(3, UserData.ToString)
                                        UsersRemovedFromTI = True
                                    End If
                                End If
                            Next
                        End If
                End Select
            Else '100% BILL priority over TI
                Select Case MyParams.TIver
                    Case 1
                        If Not IsNothing(BG_TI.TI1UsrList) Then
                            ' The loop runs backwards because matching users are removed with
                            ' RemoveAt, which would otherwise shift the indexes still to be
                            ' visited.
                            For l88 = UsersArray.Count - 1 To 0 Step -1
                                Dim BCGUID As String = UsersArray(l88).Autorize.Client
                                Dim BCTMPID As String = Nothing
                                Dim tmpInd As Integer = FindTI1UserIND(BG_TI.TI1UsrList, BCGUID, BCTMPID)
                                If tmpInd < 0 Then
                                    If Not FindTISyncGroupIndex(UsersArray(l88).Billing.Tarif.Name) < 0 Then
                                        ' The user first leaves its tariff's user list, then gets
                                        ' a Removed trigger and entries in RemovedUsers and
                                        ' NeedToRemove_Users. DeInitDeletedSearchUser runs next,
                                        ' and only after all this is the user dropped from
                                        ' UsersArray, because every earlier step reads
                                        ' UsersArray(l88).
                                        UsersArray(l88).Billing.Tarif.UsersFromTarif.Remove(UsersArray(l88))
                                        MyParams.TriggerActions.Add(New Settings.TriggerActionInfo(UsersArray(l88),
                                                                                Settings.TriggerAction.Removed,
                                                                                {False, False, False}))
                                        RemovedUsers.Add(UsersArray(l88))
                                        NeedToRemove_Users.Add(UsersArray(l88).Autorize.ShortGUID)
                                        UsersArray(l88).DeInitDeletedSearchUser()
                                        UsersArray.RemoveAt(l88)
                                        UsersRemovedFromTI = True
                                    End If
                                End If
                            Next
                        End If
                    Case 2
                        If Not IsNothing(BG_TI.TI2UsersX) Then
                            For l88 As Long = UsersArray.Count - 1 To 0 Step -1
                                ' The GUID output of FindTI2UserIND is ActiveState.TIClientGUID,
                                ' so on a match the lookup writes the found GUID there.
                                Dim tmpInd As Integer = FindTI2UserIND(UsersArray(l88).Autorize.Client,
                                                                       UsersArray(l88).ActiveState.TIClientGUID)
                                If tmpInd < 0 Then
                                    If Not FindTISyncGroupIndex(UsersArray(l88).Billing.Tarif.Name) < 0 Then
                                        UsersArray(l88).Billing.Tarif.UsersFromTarif.Remove(UsersArray(l88))
                                        MyParams.TriggerActions.Add(New Settings.TriggerActionInfo(UsersArray(l88),
                                                                                Settings.TriggerAction.Removed,
                                                                                {False, False, False}))
                                        RemovedUsers.Add(UsersArray(l88))
                                        NeedToRemove_Users.Add(UsersArray(l88).Autorize.ShortGUID)
                                        UsersArray(l88).DeInitDeletedSearchUser()
                                        UsersArray.RemoveAt(l88)
                                        UsersRemovedFromTI = True
                                    End If
                                End If
                            Next
                        End If
                End Select
            End If
            Return UsersRemovedFromTI
        Catch ex As Exception
            ErrorToLog(ex, "", True)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Id of the service process seen on the first check; -1 means none has been recorded yet.
    ''' CheckSVCExit compares later Ids with it to notice a replaced service process.
    ''' </summary>
    Private _ServicePID As Long = -1
    Private Property ServicePID() As Long
        Get
            Return _ServicePID
        End Get
        Set(ByVal value As Long)
            If value <> _ServicePID Then _ServicePID = value
        End Set
    End Property

    ''' <summary>
    ''' Windows-only watchdog for service mode. It acts only when the program runs from eldator\bin
    ''' under %allusersprofile%, compared ignoring case and trailing backslashes. It shuts the
    ''' program down after more than ten consecutive calls without an EldaTor_svc process, or when
    ''' the single such process has an Id other than the one first recorded. With two or more such
    ''' processes it does nothing.
    ''' </summary>
    Friend Sub CheckSVCExit()
        Try
            If Not IsWin() Then Exit Sub
            If ExecutablePath.ToLower.TrimEnd("\"c) = Environ("%allusersprofile%").ToLower.TrimEnd("\"c) & "\eldator\bin" Then
                If MyParams.ServiceMode Then
                    ' ExitInitialized makes the shutdown one-shot: once it is set, later calls
                    ' return before touching the counters.
                    If ExitInitialized Then Exit Sub
                    Dim ps As Process() = Process.GetProcessesByName("EldaTor_svc")
                    Select Case ps.Length
                        Case 0
                            ' TimesToExit counts consecutive misses and triggers shutdown when it
                            ' reaches 11. The next call that sees the service process resets it to
                            ' 0.
                            MainFRM.TimesToExit += 1
                            If MainFRM.TimesToExit > 10 Then
                                ' Shutdown raises the exit and break flags and requests an
                                ' immediate save. Then, for every controller from last to first,
                                ' it closes the three connections of each object, asks the thread
                                ' to stop, then aborts and interrupts it. Each of those steps has
                                ' its own Try, so a failing step does not prevent the following
                                ' ones.
                                ExitInitialized = True
                                ExitAfterSave = True
                                BreakSyncOneTime3 = True
                                BreakSyncOneTime2 = True
                                BreakSyncOneTime = True
                                SaveCFGcore.SaveNow = True
                                Try
                                    For i333 As Integer = MT_ThreadController.Count - 1 To 0 Step -1
                                        Dim CC As MT_ControllerObject = MT_ThreadController(i333)
                                        Try
                                            For i4444 As Integer = CC.MT_Base_Obj.MT_Objs.Count - 1 To 0 Step -1
                                                CC.MT_Base_Obj.MT_Objs.Item(i4444).MTik.Close()
                                                CC.MT_Base_Obj.MT_Objs.Item(i4444).MTik2.Close()
                                                CC.MT_Base_Obj.MT_Objs.Item(i4444).MTik4.Close()
                                            Next
                                        Catch ex As Exception
                                        End Try
                                        Try
                                            CC.MT_Base_Obj.StopThisThread = True
                                        Catch ex As Exception
                                        End Try
                                        Try
                                            CC.MT_Base_Thread.Abort()
                                        Catch ex As Exception
                                        End Try
                                        Try
                                            CC.MT_Base_Thread.Interrupt()
                                        Catch ex As Exception
                                        End Try
                                    Next
                                Catch ex As Exception
                                    ErrorToLog(ex)
                                End Try

                            End If
                        Case 1
                            MainFRM.TimesToExit = 0
                            ' The first observed Id is stored. A later, different Id means the
                            ' service process was replaced, which triggers the same shutdown as a
                            ' missing service.
                            If ServicePID = -1 Then
                                ServicePID = ps(0).Id
                            Else
                                If Not ServicePID = ps(0).Id Then
                                    ExitInitialized = True
                                    ExitAfterSave = True
                                    BreakSyncOneTime3 = True
                                    BreakSyncOneTime2 = True
                                    BreakSyncOneTime = True
                                    SaveCFGcore.SaveNow = True
                                    Try
                                        For i333 As Integer = MT_ThreadController.Count - 1 To 0 Step -1
                                            Dim CC As MT_ControllerObject = MT_ThreadController(i333)
                                            Try
                                                For i4444 As Integer = CC.MT_Base_Obj.MT_Objs.Count - 1 To 0 Step -1
                                                    CC.MT_Base_Obj.MT_Objs.Item(i4444).MTik.Close()
                                                    CC.MT_Base_Obj.MT_Objs.Item(i4444).MTik2.Close()
                                                    CC.MT_Base_Obj.MT_Objs.Item(i4444).MTik4.Close()
                                                Next
                                            Catch ex As Exception
                                            End Try
                                            Try
                                                CC.MT_Base_Obj.StopThisThread = True
                                            Catch ex As Exception
                                            End Try
                                            Try
                                                CC.MT_Base_Thread.Abort()
                                            Catch ex As Exception
                                            End Try
                                            Try
                                                CC.MT_Base_Thread.Interrupt()
                                            Catch ex As Exception
                                            End Try
                                        Next
                                    Catch ex As Exception
                                        ErrorToLog(ex)
                                    End Try
                                End If
                            End If
                    End Select
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Injects MyParams.AgentResources(1) into AgentFile through IconInjector, only when IconFile
    ''' exists. Errors are logged.
    ''' </summary>
    Friend Sub UpdateIconInMikroAgent(IconFile As String, AgentFile As String)
        Try
            If IO.File.Exists(IconFile) Then
                IconInjector.InjectIcon(AgentFile, MyParams.AgentResources(1))
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the first two characters of the base config path in lower case on Windows, so a base
    ''' starting with C:\ gives c:. Other platforms get /.
    ''' </summary>
    Friend Function GetSysDisk() As Object
        If IsWin() Then
            Return Mid(GetBaseConfPath(), 1, 2).ToLower
        Else
            Return "/"
        End If
    End Function

    ''' <summary>
    ''' Expands a %NAME% variable by having cmd.exe echo it, with the trailing newline trimmed by
    ''' WinShell. On Unix WinShell does not run echo commands, so the result is "". cmd echoes an
    ''' undefined variable back unexpanded.
    ''' </summary>
    Friend Function Environ(Env As String) As String
        Return WinShell("echo " & Env)
    End Function

    ''' <summary>
    ''' On Unix the base is always /var/. On Windows it is %allusersprofile% plus a backslash,
    ''' looked up once and then served from _BaseConfPath.
    ''' </summary>
    Friend Function GetBaseConfPath() As String
        If Not IsWin() Then Return "/var/"
        If IsNothing(_BaseConfPath) Then _BaseConfPath = Environ("%allusersprofile%") & "\"
        Return _BaseConfPath
    End Function

    Friend Function GetConfPath() As String
        Return GetBaseConfPath() & "EldaTor"
    End Function

    ''' <summary>
    ''' Runs at most once, because CPUcoreCalculated is set before ProcessorCount is read, so a
    ''' failure is not retried. GLOBAL_CPU_CORE_COUNT is overwritten only by a positive count.
    ''' </summary>
    Friend Sub CalculateCPUcores()
        Try
            If Not CPUcoreCalculated Then
                CPUcoreCalculated = True
                Dim NCPUs As Integer = Environment.ProcessorCount
                If NCPUs > 0 Then GLOBAL_CPU_CORE_COUNT = NCPUs
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    Friend Function MsgBoxOrConsole(ErrText As String, MessageStyle As MsgBoxStyle) As MsgBoxResult
        Try
            If MessageStyle = 16 Or MessageStyle = 48 Then
                Console.ForegroundColor = ConsoleColor.Red
            Else
                Console.ForegroundColor = BaseConsoleColor
            End If
            Console.Write(ErrText)
            If MessageStyle = 1 Then
                Console.Write(" [Y/n] _ ")
                Console.ForegroundColor = BaseConsoleColor
                Dim CK As String = Console.ReadKey.KeyChar.ToString.ToUpper
                If (CK = "Y" Or CK = "Н") Then
                    Return MsgBoxResult.Ok
                Else
                    Return MsgBoxResult.Cancel
                End If
            Else
                Console.WriteLine(Environment.NewLine)
                Console.ForegroundColor = BaseConsoleColor
            End If
        Catch ex As Exception
        End Try
        Return MsgBoxResult.Ok
    End Function

    ''' <summary>
    ''' Each base parameter is a separate file under ConfPath, named after the parameter. UTF-8
    ''' without a byte-order mark keeps the first line read by ReadBaseParam free of a leading BOM
    ''' character.
    ''' </summary>
    Friend Sub WriteBaseParam(ParamName As String, Value As String)
        Try
            IO.File.WriteAllText(PreparePath(ConfPath & "/" & ParamName), Value, New UTF8Encoding(False))
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns only the first line of the parameter file. A missing file gives DefValue directly.
    ''' An empty file also gives DefValue, after logging, because its line array has no element 0
    ''' and the read throws.
    ''' </summary>
    Friend Function ReadBaseParam(ParamName As String, DefValue As Object) As String
        Try
            If IO.File.Exists(PreparePath(ConfPath & "/" & ParamName)) Then
                Return IO.File.ReadAllLines(PreparePath(ConfPath & "/" & ParamName))(0)
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return DefValue
    End Function

    ''' <summary>
    ''' Sleeps in 11 ms steps, 99 steps per unit of N, so N = 1 waits about 1.09 s and N = 3 about
    ''' 3.27 s. Nothing is waited once ExitAfterSave is set, and N of 0 or less returns at once.
    ''' </summary>
    Public Sub WaitALittle(Optional N As Integer = 1, Optional WithDoEvents As Boolean = False)
        Try
            If Not ExitAfterSave Then
                Dim MaxI As Integer = 99 * N
                For i = 1 To MaxI
                    Thread.Sleep(11)
                Next
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the second output line of free -m and splits it on spaces, counting "Mem:" as field 0.
    ''' It returns field 6 when there are more than six fields, otherwise field 3, in megabytes.
    ''' Example: "Mem: 7822 2100 3000 50 2722 5400" has seven fields and gives 5400. Any failure
    ''' silently returns -1.
    ''' </summary>
    Friend Function GetUnixFreeMem() As Single
        Try
            Dim LSize As String = ""
            Dim startInfo As ProcessStartInfo = New ProcessStartInfo("free -m")
            startInfo.FileName = "/bin/bash"
            startInfo.Arguments = "-c " & Chr(34) & "free -m" & Chr(34)
            startInfo.RedirectStandardOutput = True
            Using p As Process = Process.Start(startInfo)
                LSize = p.StandardOutput.ReadToEnd()
            End Using
            Dim Str1() As String = LSize.Split(vbLf)
            Dim Str2 As String() = Str1(1).Split({" "}, StringSplitOptions.RemoveEmptyEntries)
            Return CSng(Double.Parse(Str2(If(Str2.Length > 6, 6, 3)).Replace(BadDecimalSeparator, GoodDecimalSeparator)))
        Catch ex As Exception
        End Try
        Return -1
    End Function

    ''' <summary>
    ''' Prints a purchase link. If the license file holds more than ten characters, its upper-cased
    ''' content is appended with every + written as PLS; otherwise the plain purchase page is shown.
    ''' </summary>
    Public Sub BuyUpdates()
        Try
            Dim Signature As String = ""
            Dim LFile As String = ConfPath & "/AutorizedID.lic"
            If System.IO.File.Exists(LFile) Then Signature = System.IO.File.ReadAllText(LFile).ToUpper
            Dim ReferalLink As String = ""
            If Signature.Length > 10 Then
                ReferalLink = "https://vendor.example/buy/77/" & Signature.Replace("+", "PLS").ToUpper
            Else
                ReferalLink = "https://vendor.example/buy/"
            End If
            Console.WriteLine("To purchase EldaTor updates visit: " & ReferalLink)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the bytes of the program's DLL beside ExecutableFile. On Windows a trailing .exe is
    ''' replaced by .dll. Elsewhere the last three characters are always replaced by dll, so
    ''' ...EldaTor.exe becomes ...EldaTor.dll and a path already ending in dll is unchanged. Errors
    ''' give an empty array.
    ''' </summary>
    Friend Function ReadMainFile() As Byte()
        Try
            If IsWin() Then
                Dim MainFile As String = ExecutableFile
                If MainFile.ToLower.EndsWith(".exe") Then MainFile = Mid(MainFile, 1, MainFile.Length - 4) & ".dll"
                Return IO.File.ReadAllBytes(MainFile)
            End If
            Return IO.File.ReadAllBytes(ExecutableFile.Substring(0, ExecutableFile.Length - 3) & "dll")
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return New Byte() {}
    End Function

    Friend Class LNG
        ''' <summary>
        ''' Asks for the install language, then calls InitStrings and InitLanguage in that order. A
        ''' language key in the silent-install dictionary answers only the first attempt. If that
        ''' answer is invalid, every later round prompts on the console until 1, 2 or 3 is pressed.
        ''' </summary>
        Friend Sub ShowDialog()
            Dim AttemptsCount As Integer = 0
            Console.WriteLine("")
            Console.WriteLine("")
            Console.WriteLine("------- EldaTor v." & [Assembly].GetEntryAssembly().GetName().Version.ToString() & " -------")
            Dim SelectedLanguage As String
            Do
                SelectedLanguage = "ru"
                Dim ans As String = ""
                Try
                    If Not IsNothing(SILENT_INSTALL_DICT) Then
                        If AttemptsCount = 0 Then
                            If SILENT_INSTALL_DICT.ContainsKey("language") Then
                                ans = CStr(SILENT_INSTALL_DICT.Item("language"))
                                GoTo CheckAnswer
                            End If
                        End If
                    End If
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
                Console.WriteLine("")
                Console.WriteLine("Выберите язык (Choose your language)")
                Console.Write("[1 - Русский, 2 - Українська, 3 - English]: ")
                Dim KeyInfo As ConsoleKeyInfo = Console.ReadKey()
                ans = KeyInfo.KeyChar.ToString().ToUpper()
CheckAnswer:
                ' The text forms ru, uk and en can only match from the dictionary, because a
                ' console answer is a single upper-cased character.
                If ans = "1" Or ans = "ru" Then
                    SelectedLanguage = "ru-RU"
                    Exit Do
                ElseIf ans = "2" Or ans = "uk" Then
                    SelectedLanguage = "uk"
                    Exit Do
                ElseIf ans = "3" Or ans = "en" Then
                    SelectedLanguage = "en-US"
                    Exit Do
                Else
                    AttemptsCount += 1
                End If
            Loop
            Console.WriteLine("")
            InstallLanguage = SelectedLanguage
            InitStrings()
            InitLanguage()
        End Sub
    End Class

    Friend Class LicenseDialog
        ''' <summary>
        ''' Skips the license prompt when the silent-install dictionary has lic_accept set to true.
        ''' Otherwise it prints the license for the install language: en-US and uk have their own
        ''' texts, and every other language gets MainLic. It exits the process with -1 unless the
        ''' key pressed is y or Y.
        ''' </summary>
        Friend Sub ShowDialog()
            Try
                If Not IsNothing(SILENT_INSTALL_DICT) Then
                    If SILENT_INSTALL_DICT.ContainsKey("lic_accept") Then
                        If CBool(SILENT_INSTALL_DICT.Item("lic_accept")) Then Exit Sub
                    End If
                End If
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            Dim CurLanguage As String = InstallLanguage
            Dim LicText As String = My.Resources.MainLic
            If CurLanguage = "en-US" Then
                LicText = My.Resources.MainLic_en
            ElseIf CurLanguage = "uk" Then
                LicText = My.Resources.MainLic_uk
            End If
            Console.ForegroundColor = ConsoleColor.DarkGreen
            Console.WriteLine("")
            Console.WriteLine(LicText)
            Console.WriteLine("")
            Console.Write(Strings(1743) & " [Y/n] ")
            Dim KeyInfo As ConsoleKeyInfo = Console.ReadKey()
            Console.WriteLine()
            Console.WriteLine()
            If KeyInfo.KeyChar.ToString().ToUpper() <> "Y" Then Environment.Exit(-1)
        End Sub
    End Class

    ''' <summary>
    ''' Holds the TI connection and the cached user and group lists that the module-level TI helpers
    ''' read through BG_TI. Version 1 lists come from ApiGetBillProp and are indexed as entry(0)
    ''' name and entry(1) GUID, plus entry(2) group id for users. Version 2 lists are XML nodes.
    ''' </summary>
    Friend Class TIBG_Class
        Friend TI1GrpList As Object
        Friend TI1UsrList As Object
        ''' <summary>
        ''' Version 2 user nodes. CachedUsers mirrors them in the same order, so positions returned
        ''' by FindTI2UserIND index this list.
        ''' </summary>
        Friend TI2UsersX As Xml.XmlNodeList
        Friend TI2GroupsX As Xml.XmlNodeList
        ''' <summary>
        ''' Set by ConnectToTI. While it is True, the next ConnectToTI only rereads the lists
        ''' instead of creating a new server object.
        ''' </summary>
        Friend TrafficInspectorConnected As Boolean = False
        ''' <summary>
        ''' The server object created on the first connect attempt; ConnectToTI hands it to callers
        ''' through its ByRef SRV.
        ''' </summary>
        Private TrafInspSRV As Object
        Friend CachedUsers As New List(Of CashedUsersInfo)
        ''' <summary>
        ''' Name, position and GUID of one TI2UsersX node, rebuilt on every ReReadTIUsersAndTarifs.
        ''' </summary>
        Public Class CashedUsersInfo
            Friend Name As String = ""
            Friend Index As Integer = -1
            Friend GUID As String = ""
            Public Sub New(Name_ As String, Index_ As Integer, GUID_ As String)
                Name = Name_
                Index = Index_
                GUID = GUID_
            End Sub
        End Class
        ''' <summary>
        ''' Background loop that never returns, active only on Windows while NO_TRAFFIC_INSPECTOR is
        ''' off. It requests the TI service start once. Then, while SyncToTI is on, it reconnects
        ''' each round, which refreshes the cached lists, and syncs in the configured direction,
        ''' sleeping RefreshTime between rounds. Exceptions are logged and the loop carries on.
        ''' </summary>
        Public Sub Go()
            If NO_TRAFFIC_INSPECTOR Or Not IsWin() Then Exit Sub
            WinShell("NET START TrafInspSrv", , True)
            Dim SRV As Object = Nothing
            While True
                Try
                    If MyParams.BillParams.SyncToTI Then
                        If ConnectToTI(SRV) Then
                            If MyParams.BillParams.TISyncDirection Then
' In billing-to-TI mode, TIsync is followed by up to 21 sleeps of RefreshTime ms. If the direction
' flips meanwhile, control jumps to TIsync2. Once more than 99,000 ms accumulate, it jumps back to
' Again and syncs without reconnecting. Example: RefreshTime 5000 passes the limit on the 20th
' sleep (100,000 ms), so TIsync repeats. RefreshTime 1000 finishes after 21 s and falls to the
' outer loop, which reconnects first.
Again:
                                While True
                                    TIsync(SRV)
                                    Dim TimeCounter As Long = 0
                                    For iTr = 0 To 20
                                        Thread.Sleep(CInt(MyParams.RefreshTime))
                                        If Not MyParams.BillParams.TISyncDirection Then GoTo Sync2
                                        TimeCounter += MyParams.RefreshTime
                                        If TimeCounter > 99_000 Then GoTo Again
                                    Next
                                    Exit While
                                End While
                                GoTo SyncDone
                            End If
Sync2:
                            TIsync2(SRV)
SyncDone:
                        End If
                    End If
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
                Thread.Sleep(CInt(MyParams.RefreshTime))
            End While
        End Sub

        ''' <summary>
        ''' Pushes billing users of synced tariffs to TI. Missing users are created when
        ''' CanCreateUsers allows it, and users whose TI group differs from their tariff are moved.
        ''' Every handled user then gets address, state and balance from TISetUserParams.
        ''' TIRemoveUsers follows when CanDeleteUsers is set.
        ''' </summary>
        Public Sub TIsync(SRV As Object)
            Try
                If Not MyParams.BillParams.SyncToTI Then Exit Sub
                If MyParams.BillParams.TISyncDirection Then
                    ' i tracks UD's position in UsersArray, because TICreateUser and
                    ' TISetUserParams index UsersArray with it. It is incremented for unsynced
                    ' users too.
                    Dim i As Integer = 0
                    For Each UD In UsersArray
                        If Not FindTISyncGroupIndex(UD.Billing.Tarif.Name) < 0 Then
                            Dim UsrGRPid As String = ""
                            Dim UsrTIid As String = ""
                            ' Continue For skips the i += 1 below, so once i reaches USR_LIM it
                            ' stays there and every later synced user is skipped as well.
                            If i >= MyParams.Activation.USR_LIM Then Continue For
                            Dim FoundTIuserActIND As Integer = FindTIUserIND(UD.Autorize.Client, UsrTIid)
                            Dim FoundGroupActIND As Integer = FindTIGroupIND(UD.Billing.Tarif.Name, UsrGRPid)
                            If FoundTIuserActIND < 0 Then
                                If MyParams.TIConnectionInfo.CanCreateUsers Then
                                    TICreateUser(SRV, UD.Autorize.Client, UsrGRPid, UsrTIid, i)
                                End If
                            Else
                                ' For version 2 the position from FindTIUserIND comes from
                                ' CachedUsers and therefore matches TI2UsersX, which GetTIUser
                                ' reads. A group change is written as attribute 7 for version 1 or
                                ' as a Group update for version 2, using the id from
                                ' FindTIGroupIND.
                                If GetTIUser(SRV, FoundTIuserActIND).Group <> UD.Billing.Tarif.Name Then
                                    Select Case MyParams.TIver
                                        Case 1
                                            Dim NVAL_STR As String() = {UsrGRPid}
                                            Dim NBYTES As Integer() = {7}
                                            SRV.APISetAttr(3, UsrTIid, NBYTES, NVAL_STR, True)
                                        Case 2
                                            Dim UserData As New StringBuilder("")
                                            Dim writer As Xml.XmlWriter = Xml.XmlWriter.Create(UserData)
                                            writer.WriteStartDocument()
                                            writer.WriteStartElement("UserList")
                                            writer.WriteStartElement("UserItem")
                                            writer.WriteStartAttribute("GUID")
                                            writer.WriteValue(UsrTIid)
                                            writer.WriteEndAttribute()
                                            writer.WriteStartAttribute("Group")
                                            writer.WriteValue(UsrGRPid)
                                            writer.WriteEndAttribute()
                                            writer.WriteEndElement()
                                            writer.WriteEndElement()
                                            writer.WriteEndDocument()
                                            writer.Flush()
                                            SRV.UpdateList(3, UserData.ToString)
                                    End Select
                                End If
                            End If
                            ' Runs even when the user was not found in TI and creation was not
                            ' allowed, in which case UsrTIid is still empty.
                            TISetUserParams(SRV, UD.Autorize.Client, i, UsrTIid)
                        End If
                        i += 1
                    Next
                    If MyParams.TIConnectionInfo.CanDeleteUsers Then TIRemoveUsers(SRV)
                End If
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Pulls TI users into billing when TI is the source. Each TI user of a synced group
        ''' updates the billing user found by its name, or becomes a new billing user when creation
        ''' is allowed. With SyncAllGroups, an unknown non-empty group first becomes a new tariff
        ''' and joins GroupsToSync. TIRemoveUsers runs at the end when CanDeleteUsers is set.
        ''' </summary>
        Public Sub TIsync2(SRV As Object)
            Try
                If Not MyParams.BillParams.SyncToTI Then Exit Sub
                If Not MyParams.BillParams.TISyncDirection Then
                    For l11 As Integer = 0 To TIGetUsersCount() - 1
                        Dim CurTiUser = GetTIUser(SRV, l11)
                        If IsNothing(CurTiUser) Then Continue For
                        If IsNothing(CurTiUser.Name) Then Continue For
                        Dim UserInd As User = FindUSRindex(CurTiUser.Name, True, -1, False)
                        Dim FoundGroupIND As Long = FindTISyncGroupIndex(CurTiUser.Group)
                        Dim TrfInd As Settings.TarifInfo = FindTarifIndex(CurTiUser.Group)
                        ' TIGroup marks whether a tariff belongs to a synced TI group. In the Else
                        ' branch it is set False, and this also applies to a tariff created just
                        ' above in the same pass.
                        If FoundGroupIND >= 0 Then
                            If Not IsNothing(TrfInd) Then TrfInd.TIGroup = True
                        Else
                            If MyParams.TIConnectionInfo.SyncAllGroups Then
                                Dim TFRNew As Settings.TarifInfo
                                If CurTiUser.Group.Length > 0 Then
                                    MyParams.TIConnectionInfo.GroupsToSync.Add(CurTiUser.Group)
                                    ' A new tariff uses everyday payment with zero amounts. It is
                                    ' logged as an automatic addition, added to the tariff list
                                    ' and to admin cashiers, and flagged NeedToSync.
                                    TFRNew = New Settings.TarifInfo(CurTiUser.Group, 0, 0, Settings.TarifInfo.TariffPaymentType.Everyday, False, 0, False, 0D)
                                    WriteActionLog(InitiatorAction.TariffAdd, InitiatorType.Auto,
                                                   0, TFRNew.GUID, 0,
                                                   TFRNew.Name)
                                    MyParams.Tarifs.Add(TFRNew)
                                    TrfInd = FindTarifIndex(CurTiUser.Group)
                                    ' The tariff and sync-group lookups are repeated after adding,
                                    ' so that this user can be processed in the same pass instead
                                    ' of being skipped by the checks below.
                                    FoundGroupIND = FindTISyncGroupIndex(CurTiUser.Group)
                                    AddTariffToAdminCashiers(TrfInd)
                                    TFRNew.NeedToSync = True
                                End If
                            End If
                            If Not IsNothing(TrfInd) Then TrfInd.TIGroup = False
                        End If
                        If String.IsNullOrEmpty(CurTiUser.Group) Then Continue For
                        If FoundGroupIND < 0 Or IsNothing(TrfInd) Then Continue For
                        If Not IsNothing(UserInd) Then
                            Dim reDoSessions As Boolean = False
                            Dim PrevIP As String = UserInd.Autorize.IP_MAC(0).IP
                            ' When the address changes, the user takes over CurTiUser.IP. The
                            ' pre-edit trigger runs and the old address is kept in PrevIP. Any
                            ' other user holding that address within the FindTikIndex scope loses
                            ' the entry, yet each such user keeps at least one, possibly empty,
                            ' IP_MAC entry. The user is then sent to RADIUS again.
                            If UserInd.Autorize.IP_MAC.Count > 0 Then
                                If UserInd.Autorize.IP_MAC(0).IP <> CurTiUser.IP Then
                                    preClientEditedNetIdent_Trigger(UserInd)
                                    UserInd.Autorize.PrevIP = UserInd.Autorize.IP_MAC(0).IP
                                    UserInd.Autorize.IP_MAC(0).IP = CurTiUser.IP
                                    Dim TikGUID As Integer = -1
                                    If UserInd.Billing.Tarif.Name.Length > 0 Then TikGUID = FindTikIndex(UserInd.Billing.Tarif.LinkedToTik, -1, True)
                                    Dim Targets As List(Of User) = FindUsersFromIP(CurTiUser.IP, TikGUID)
                                    For Each FC In Targets
                                        If FC.Autorize.ShortGUID <> UserInd.Autorize.ShortGUID Then
                                            Dim tmpINT As Integer = 0
                                            tmpINT = ConvertIPtoINT(CurTiUser.IP)
                                            ' The entry is matched by the address's integer form
                                            ' when ConvertIPtoINT returns non-zero, otherwise by
                                            ' its text.
                                            Dim tmpIP As Settings.IP_MAC_Info = If(tmpINT <> 0, FC.FindIPIndex(tmpINT), FC.FindIPIndex(CurTiUser.IP))
                                            tmpIP.Dispose()
                                            FC.Autorize.IP_MAC.Remove(tmpIP)
                                            If FC.Autorize.IP_MAC.Count > 0 Then
                                                If String.IsNullOrEmpty(FC.Autorize.IP_MAC(0).IP) Then
                                                    FC.Autorize.IP_MAC(0).Dispose()
                                                    FC.Autorize.IP_MAC.RemoveAt(0)
                                                End If
                                            End If
                                            If FC.Autorize.IP_MAC.Count = 0 Then FC.Autorize.IP_MAC.Add(New Settings.IP_MAC_Info(
                                                    "", "",
                                                    0, "", 0, FC))
                                        End If
                                    Next
                                    InsertUserToRADIUS(UserInd)
                                    ' Only a new address longer than five characters sets
                                    ' reDoSessions here, so a change to an empty address does not
                                    ' set it on its own.
                                    If CurTiUser.IP.Length > 5 Then reDoSessions = True
                                End If
                            End If
                            UserInd.Billing.LastChangeMoneyComment = "Sync From Traffic Inspector"
                            UserInd.Billing.Money = CSng(CurTiUser.Cash)
                            UserInd.Billing.StatusON = CurTiUser.Autorized Or CurTiUser.StatusON
                            If UserInd.Billing.Tarif.Name <> CurTiUser.Group Then
                                UserInd.Billing.ChangeTariffInitiator = InitiatorType.Auto
                                UserInd.Billing.SetTarif(CurTiUser.Group, False, False, False, False, False,
                                                         False, False, False, True, False, False)
                            End If
                            UserInd.Autorize.SetMac(CurTiUser.MAC, 0)
                            If UserInd.Autorize.Enabled <> CurTiUser.Autorized Then
                                UserInd.Autorize.Enabled = CurTiUser.Autorized
                                reDoSessions = True
                            End If
                            ' Because the value written above is compared again here,
                            ' Billing.StatusON always ends equal to CurTiUser.StatusON. Example:
                            ' Autorized True with StatusON False sets True above; this test sees
                            ' True <> False and resets it to False.
                            If UserInd.Billing.TIStatusON <> CurTiUser.StatusON Or UserInd.Billing.StatusON <> CurTiUser.StatusON Then
                                UserInd.Billing.TIStatusON = CurTiUser.StatusON
                                UserInd.Billing.StatusON = CurTiUser.StatusON
                            End If
                            UserInd.Autorize.DialIn = CurTiUser.DialIn
                            ' Without dial-in, the name becomes Strings(372). With dial-in, a name
                            ' still equal to Strings(372) becomes Any, and any other name is kept.
                            If Not CurTiUser.DialIn Then UserInd.Autorize.DialInName = Strings(372) Else If UserInd.Autorize.DialInName = Strings(372) Then UserInd.Autorize.DialInName = "Any"
                            If MyParams.TIConnectionInfo.TILims Then
                                UserInd.Billing.TopRx = CSng(CurTiUser.LimRx)
                                UserInd.Billing.TopTx = CSng(CurTiUser.LimTx)
                                UserInd.Billing.UseTimeBilling = False
                            End If
                            UserInd.Billing.TIUser = True
                            ' Login and password are copied from TI only when the TI login is
                            ' non-empty, so an empty TI login never clears the billing
                            ' credentials.
                            If UserInd.Autorize.Login <> CurTiUser.Login Or UserInd.Autorize.Pass <> CurTiUser.Password Then
                                If CurTiUser.Login.Length > 0 Then
                                    UserInd.Autorize.Login = CurTiUser.Login
                                    UserInd.Autorize.Pass = CurTiUser.Password
                                End If
                            End If
                            UserInd.ActiveState.TIClientGUID = CurTiUser.GUID
                            If reDoSessions Then
                                If CurTiUser.IP.Length <= 6 Then
                                    If PrevIP.Length > 6 Then MyParams.ActionStack.Add("STOP_CLIENTS=" & PrevIP)
                                End If
                            End If
                        Else
                            If MyParams.TIConnectionInfo.CanCreateUsers Then
                                ' A new billing user is built from the TI data, including traffic,
                                ' balance, tariff and MAC. It is added only while UsersArray holds
                                ' fewer than USR_LIM users.
                                Dim UserInd1 As New User()
                                UserInd1.Autorize.IP_MAC(0).LastActiveTime = Nothing
                                UserInd1.Billing.LastActiveTime2 = Now
                                UserInd1.Autorize.Login = CurTiUser.Name
                                UserInd1.Autorize.Client = CurTiUser.Name
                                UserInd1.Autorize.IP_MAC(0).Traffic = CDbl(CurTiUser.Traffic)
                                UserInd1.Billing.LastChangeMoneyComment = "Sync from Traffic Inspector"
                                UserInd1.Billing.Money = CSng(CurTiUser.Cash)
                                UserInd1.Autorize.IP_MAC(0).IP = CurTiUser.IP
                                UserInd1.Billing.Connected = CurTiUser.Autorized
                                UserInd1.Billing.ChangeTariffInitiator = InitiatorType.Auto
                                AddInitServicesForClient(UserInd1)
                                UserInd1.Billing.SetTarif(CurTiUser.Group, False, False, False, False, False, False,
                                                          False,
                                                          True, True, False, False)
                                UserInd1.Autorize.SetMac(CurTiUser.MAC, 0)
                                UserInd1.Billing.StatusON = CurTiUser.StatusON
                                UserInd1.Autorize.Enabled = CurTiUser.StatusON
                                UserInd1.Billing.TIUser = True
                                UserInd1.Autorize.DialIn = CurTiUser.DialIn
                                UserInd1.ActiveState.TIClientGUID = CurTiUser.GUID
                                If Not CurTiUser.DialIn Then UserInd1.Autorize.DialInName = "Нет"
' Generates a 15-digit ShortGUID and retries until no existing user has it; the log line is
' written on every attempt.
REGUIDSYNCTI:
                                WriteToLog("Null GUID: " & GetStackTrace, False)
                                UserInd1.Autorize.ShortGUID = GetRandomString(15, CStr(0), CStr(1), CStr(2),
                                                                             CStr(3), CStr(4), CStr(5), CStr(6),
                                                                             CStr(7), CStr(8), CStr(9))
                                If Not IsNothing(FindUSRindexFromShortGUID(UserInd1.Autorize.ShortGUID)) Then GoTo REGUIDSYNCTI
                                Dim UsersCount As Integer = 0

                                UsersCount = UsersArray.Count
                                If UsersCount < MyParams.Activation.USR_LIM Then
                                    UserInd1.Billing.LastProcessSubscriptionFee = Now
                                    UserInd1.Billing.RemovedDate = Date.MaxValue
                                    WriteActionLog(InitiatorAction.ClientAdded, InitiatorType.Auto, 9,
                                                   UserInd1.Autorize.ShortGUID,
                                                   0, UserInd1.Autorize.Client)
                                    ' InitUser and RefreshWorkparams run only when CleanUserAndAdd
                                    ' reports success.
                                    Dim r43 As Boolean = CleanUserAndAdd(UserInd1)
                                    If r43 Then
                                        InitUser(UserInd1, True)
                                        RefreshWorkparams(UserInd1.Billing.Tarif, UserInd1.Billing.Group)
                                    End If
                                End If
                            End If
                        End If
                    Next
                    If MyParams.TIConnectionInfo.CanDeleteUsers Then TIRemoveUsers(SRV)
                End If
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Reloads the version 2 user and group lists from the server as XML, then rebuilds
        ''' CachedUsers in node order with each node's DisplayName, position and GUID. Failures are
        ''' logged and return False. If the failure happens while rebuilding, CachedUsers holds only
        ''' the users read before it. If it happens before that, the previous lists and cache stay
        ''' as they were.
        ''' </summary>
        Public Function ReReadTIUsersAndTarifs(SRV As Object) As Boolean
            Try
                Dim UsersList As String = SRV.GetList(3, Nothing, Nothing, 5)
                Dim GroupList As String = SRV.GetList(2, Nothing, Nothing, 1)
                Dim TIXD As New Xml.XmlDocument()
                Dim TIYD As New Xml.XmlDocument()
                TIXD.LoadXml(UsersList)
                TIYD.LoadXml(GroupList)
                TI2UsersX = TIXD.SelectNodes("/UserList/UserItem")
                TI2GroupsX = TIYD.SelectNodes("/UserGroupList/UserGroupItem")
                CachedUsers.Clear()
                Dim CNTR As Integer = 0
                For Each Item In TI2UsersX
                    Dim GXML As Xml.XmlElement = DirectCast(Item, Xml.XmlElement)
                    CachedUsers.Add(New CashedUsersInfo(GXML.Attributes.GetNamedItem("DisplayName").Value,
                                                          CNTR, GXML.Attributes.GetNamedItem("GUID").Value))
                    CNTR += 1
                Next
                Return True
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            Return False
        End Function

        ''' <summary>
        ''' Connects to the TI server, or refreshes an existing connection, and returns success
        ''' together with the server object through SRV. Empty optional arguments fall back to
        ''' MyParams.TIConnectionInfo. The first attempt creates the server object for host TIIP and
        ''' tries the version 1 logon. If that throws with APILogon in the message, the version 2
        ''' shared logon is tried on the same object. Once connected, later calls only reread the
        ''' cached lists for the detected version.
        ''' </summary>
        Public Function ConnectToTI(ByRef SRV As Object, Optional _TIIP As String = "", Optional _TILogin As String = "", Optional _TIPass As String = "") As Boolean
            Dim TIIP As String = ""
            Dim TIPass As String = ""
            Dim TILogin As String = ""
            Try
                ' NeedToStartTISVC is cleared after one start request, so later connects do not
                ' request the service again.
                If NeedToStartTISVC Then
                    WinShell("NET START TrafInspSrv", , True)
                    NeedToStartTISVC = False
                End If
                If _TIIP.Length > 0 Then
                    TIIP = _TIIP
                Else
                    TIIP = MyParams.TIConnectionInfo.TIIP
                End If
                If _TIPass.Length > 0 Then
                    TIPass = _TIPass
                Else
                    TIPass = MyParams.TIConnectionInfo.TIPass
                End If
                If _TILogin.Length > 0 Then
                    TILogin = _TILogin
                Else
                    TILogin = MyParams.TIConnectionInfo.TILogin
                End If
                If Not TrafficInspectorConnected Then
                    TrafInspSRV = CreateObject("TrafInsp.TrafInspAdmin", TIIP)
                    TrafInspSRV.APILogon(TIPass)
                    ' TIver is set to 1 before the lists are read, so the module-level helpers use
                    ' the attribute API from here on.
                    MyParams.TIver = 1
                    TI1GrpList = TrafInspSRV.ApiGetBillProp(2, "")
                    TI1UsrList = TrafInspSRV.ApiGetBillProp(3, "")
                    TrafficInspectorConnected = True
                    SRV = TrafInspSRV
                    Return True
                Else
                    Select Case MyParams.TIver
                        Case 1
                            TI1GrpList = TrafInspSRV.ApiGetBillProp(2, "")
                            TI1UsrList = TrafInspSRV.ApiGetBillProp(3, "")
                            TrafficInspectorConnected = True
                            SRV = TrafInspSRV
                            Return TrafficInspectorConnected
                        Case 2
                            TrafficInspectorConnected = ReReadTIUsersAndTarifs(TrafInspSRV)
                            SRV = TrafInspSRV
                            Return TrafficInspectorConnected
                    End Select
                End If
            Catch ex As Exception
                Try
                    If ex.Message.Contains("APILogon") Then
                        ' A failed version 1 logon selects version 2. DoSharedLogon returns 0 on
                        ' success. Any other value leaves the connection marked down, so the next
                        ' call creates a new server object and tries version 1 again.
                        MyParams.TIver = 2
                        Dim QP As Object = TrafInspSRV.QueryPermissions
                        Dim retVal As Integer = -1
                        retVal = QP.DoSharedLogon(TILogin, TIPass, "")
                        If retVal <> 0 Then
                            TrafficInspectorConnected = False
                            SRV = TrafInspSRV
                            Return False
                        Else
                            TrafficInspectorConnected = ReReadTIUsersAndTarifs(TrafInspSRV)
                            SRV = TrafInspSRV
                            Return TrafficInspectorConnected
                        End If
                    Else
                        ' Other errors are logged and mark the connection as down, so the next
                        ' call starts over with a new server object.
                        ErrorToLog(ex, "", False, False, False)
                        SRV = TrafInspSRV
                        TrafficInspectorConnected = False
                        Return False
                    End If
                Catch ex2 As Exception
                    ErrorToLog(ex2, "", False, False, False)
                End Try
            End Try
            Return False
        End Function
    End Class
End Module
End Namespace
