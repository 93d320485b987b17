' Gathers the Windows-specific helpers of the core: registry settings, a config folder, DNS PTR
' and ARP lookups through native APIs, unpacking embedded executables and launching the updater, a
' reflection switch for System.Net header parsing, and a background sync with a TI server. Most
' helpers catch their own exceptions, log them through ErrorToLog or WriteToStartLog, and fall
' back to an empty or default value. The registry key used by WriteBaseParam, ReadBaseParam,
' SetDebugMode and IsDebugMode is the same, so a value written by one is read by the others.
' TIBG_Class keeps one COM connection in TrafInspSRV: Go loops forever, calling ConnectToTI and
' then either TIsync, which pushes local users out, or TIsync2, which pulls remote users in,
' according to MyParams.BillParams.TISyncDirection. The state read by both is shared through
' MyParams and UsersArray.
Imports System.ComponentModel
Imports System.Management
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Security.Principal
Imports System.Text
Imports System.Xml
Imports System.Web.Script.Serialization
Imports System.Threading
Imports Microsoft.VisualBasic.Devices

Namespace ZentaLia
''' <summary>
''' Module members are shared process-wide, so the file numbers, flags and counters used below are
''' shared by every caller.
''' </summary>
Module Core_Win

#Region "DNS"

    ' Objects for DNS calls
    Private Const DNS_TYPE_PTR As Short = &HC '// "PTR"
    Private Const DNS_QUERY_STANDARD As Integer = &H0
    ''' <summary>
    ''' A missing name gets the same Nothing result as any other non-zero status; the constant only
    ''' makes that case explicit.
    ''' </summary>
    Private Const DNS_ERROR_RCODE_NAME_ERROR As Integer = 9003

    ' Declare the DnsQuery API function
    <DllImport("Dnsapi.dll", CharSet:=CharSet.Unicode, EntryPoint:="DnsQuery_W", ExactSpelling:=True, SetLastError:=True)>
    Private Function DnsQuery(ByVal lpstrName As String, ByVal wType As Short, ByVal options As Integer, ByVal pExtra As IntPtr, ByRef ppQueryResultsSet As IntPtr, ByVal pReserved As IntPtr) As Integer
    End Function

    ' Declare the DnsRecordListFree function
    <DllImport("Dnsapi.dll", SetLastError:=True)>
    Private Sub DnsRecordListFree(ByVal pRecordList As IntPtr, ByVal freeType As Integer)
    End Sub

    ''' <summary>
    ''' PhyAddrLen is in/out: it carries the buffer size in and the count of bytes written out, and
    ''' the caller treats any non-zero return as a failed lookup.
    ''' </summary>
    <DllImport("iphlpapi.dll")> ' ip helper api
    Private Function SendARP(ByVal DestIP As Integer,
         ByVal SrcIP As Integer,
         <Out()> ByVal pMacAddr As Byte(),
         ByRef PhyAddrLen As Integer
    ) As Integer
    End Function
    ''' <summary>
    ''' Mirrors the leading fields of a native DNS record so PtrToStructure can read each node of
    ''' the list DnsQuery returns; pNext links to the next node (zero at the end), and pNameHost is
    ''' only read as a Unicode host name when wType is the PTR type.
    ''' </summary>
    Public Structure DnsRecordPtr
        Public pNext As IntPtr
        Public pName As String
        Public wType As Short
        Public wDataLength As Short
        Public flags As Integer
        Public dwTtl As Integer
        Public dwReserved As Integer
        Public pNameHost As IntPtr
    End Structure

#End Region

    Friend Function UnixShell(ByVal CMD As String) As String
        Return ""
    End Function
    ''' <summary>
    ''' Returns the all-users profile folder with a trailing backslash, which GetConfPath and
    ''' GetSysDisk both build on.
    ''' </summary>
    Friend Function GetBaseConfPath() As String
        Try
            ' Environ returns an empty string for an unset variable rather than throwing, so in
            ' that case the result is just "\"; the fixed folder below is only reached if the call
            ' itself throws.
            Return Environ("allusersprofile") & "\"
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return "c:\ProgramData\"
    End Function


    Friend Function GetConfPath() As String
        Return GetBaseConfPath() & "EldaTor"
    End Function
    ''' <summary>
    ''' Takes the first two characters of the base path as the drive: "C:\ProgramData\" gives "c:".
    ''' </summary>
    Friend Function GetSysDisk()
        Return Mid(GetBaseConfPath(), 1, 2).ToLower
    End Function

    ''' <summary>
    ''' Any failure to show the box, for example when the process has no interactive desktop, is
    ''' swallowed and reported to the caller as Ok, so callers must not treat Ok as proof the user
    ''' saw the text.
    ''' </summary>
    Friend Function MsgBoxOrConsole(ErrText As String, MessageStyle As MsgBoxStyle) As MsgBoxResult
        Try
            Return MsgBox(ErrText, MessageStyle)
        Catch ex As Exception

        End Try
        Return MsgBoxResult.Ok
    End Function

    ''' <summary>
    ''' Writes under the machine-wide key, which needs rights to HKEY_LOCAL_MACHINE; a failure is
    ''' only logged, so callers cannot tell whether the value was stored.
    ''' </summary>
    Friend Sub WriteBaseParam(ParamName As String, Value As String)
        Try
            My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\EldaTor", ParamName, Value)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Reads from the same key WriteBaseParam writes; on an exception the default is returned as
    ''' given, converted to a string by the function's return type.
    ''' </summary>
    Friend Function ReadBaseParam(ParamName As String, DefValue As Object) As String
        Try
            Return CStr(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\EldaTor", ParamName, DefValue))
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return DefValue
    End Function
    ''' <summary>
    ''' Checks the current process token for the built-in Administrators role; any failure reads as
    ''' not an administrator.
    ''' </summary>
    Friend Function IsIadmin() As Boolean
        Try
            Dim pr As WindowsPrincipal = New WindowsPrincipal(WindowsIdentity.GetCurrent())
            Return pr.IsInRole(WindowsBuiltInRole.Administrator)
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Runs its query at most once per process because the flag is set before the query, so a
    ''' failed WMI call is not retried later.
    ''' </summary>
    Friend Sub CalculateCPUcores()
        If Not CPUcoreCalculated Then
            CPUcoreCalculated = True
            Dim ProcCode As Integer = 0
            Try
                For Each Item As ManagementObject In New ManagementObjectSearcher("Select * from Win32_Processor").Get
                    ' Sums NumberOfCores over every processor row, so a machine with two sockets
                    ' of four cores each gives 8.
                    ProcCode += Integer.Parse(Item("NumberOfCores").ToString())
                Next
                ' A total of zero leaves the previous core count untouched.
                If ProcCode > 0 Then GLOBAL_CPU_CORE_COUNT = ProcCode
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Loading and disposing the image first makes an unreadable icon file raise an exception,
    ''' which is logged and skips the injection.
    ''' </summary>
    Friend Sub UpdateIconInMikroAgent(IconFile As String, AgentFile As String)
        Try
            If IO.File.Exists(IconFile) Then
                Dim IconOriginal As Image = Image.FromFile(IconFile)
                IconOriginal.Dispose()
                IconInjector.InjectIcon(AgentFile, IconFile)
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True)
        End Try
    End Sub
    ''' <summary>
    ''' ErrNumber is only set when the exception itself or its direct inner exception is a
    ''' Win32Exception; otherwise the caller's value is left unchanged. Example: native code 5 gives
    ''' "[Err №5] ".
    ''' </summary>
    Friend Sub DetectWinErr(ByVal Ex As Exception, ByRef ErrNumber As String)
        Try
            Dim W32ex = TryCast(Ex, Win32Exception)
            If IsNothing(W32ex) Then
                W32ex = TryCast(Ex.InnerException, Win32Exception)
            End If

            If Not IsNothing(W32ex) Then
                ErrNumber = "[Err №" & W32ex.NativeErrorCode & "] "
            End If
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' ActiveCFG records whether the configuration was already initialised before the write, so the
    ''' config save only happens for a live configuration.
    ''' </summary>
    Friend Sub SetDebugMode(Value As Boolean)
        Dim ActiveCFG = False
        If Not IsNothing(MyParams) Then If MyParams.Initialized Then ActiveCFG = True
        Try
            ' Int of a Boolean gives -1 for True and 0 for False; IsDebugMode reads any non-zero
            ' value back as True.
            My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\EldaTor", "DebugLogMode", Int(Value))
            If MyParams.Initialized Then
                If ActiveCFG Then SLC.SaveCFG(True, True, False, False)
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

#Region "Win-Core"

    Friend Sub WinInit()
        Try
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Shell returns a process ID that is dropped here; with Wait set and the default Timeout of -1
    ''' the call blocks until the command ends.
    ''' </summary>
    Friend Sub WinShell(CMD As String, Optional ByVal Style As AppWinStyle = AppWinStyle.Hide, Optional ByVal Wait As Boolean = False, Optional ByVal Timeout As Integer = -1)
        Shell(CMD, Style, Wait, Timeout)
    End Sub
    ''' <summary>
    ''' Sleeps in 11 ms slices, 99 slices per unit of N, so N = 1 waits about 1089 ms; once
    ''' ExitAfterSave is set the wait is skipped.
    ''' </summary>
    Sub WaitALittle(Optional N As Integer = 1, Optional WithDoEvents As Boolean = False)
        Try
            If ExitAfterSave = False Then
                Dim WA_T As Integer = 99 * N
                For I As Integer = 1 To WA_T
                    System.Threading.Thread.Sleep(11)
                    ' DoEvents inside each slice keeps a window responsive during the wait when
                    ' asked.
                    If WithDoEvents Then Application.DoEvents()
                Next
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Lets the console's window draw during a long job; the headless core (ServiceMode) has no
    ''' window, and may run where there is no display.
    ''' </summary>
    Friend Sub WinDoEvents()
        If Not MyParams.ServiceMode Then Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Uses a RichTextBox as a converter from plain text to RTF markup; GetStringFromRTF is the
    ''' reverse, and both return an empty string on failure.
    ''' </summary>
    Friend Function GetRTFstring(MSG As String) As String
        Try
            Dim RichBox As New RichTextBox
            RichBox.Text = MSG
            Return RichBox.Rtf
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return ""
    End Function

    Friend Function GetStringFromRTF(RTF As String) As String
        Try
            Dim RichBox As New RichTextBox
            RichBox.Rtf = RTF
            Return RichBox.Text
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Prepares and starts the external updater: credentials are handed over encrypted on the
    ''' command line, the connection settings are stored in the registry, any running updater is
    ''' ended, and the embedded Update resource is written fresh before it is launched.
    ''' </summary>
    Friend Sub StartUpdate(Act As Integer, InitiatorGUID As Long)
        Try
            Dim CC As New Crypto
            Dim Params = MyParams.FTPLogin & "||" & MyParams.FTPPass
            ' Login and password joined by "||" are encrypted, Base64-encoded and wrapped as a
            ' quoted /FTP_LOGIN argument with a leading space, so it can be appended straight
            ' after another switch.
            Params = " /FTP_LOGIN=""" & GenerateBASE64_2(CC.Encrypt(Params)) & """"
            CC = Nothing
            WriteActionLog(InitiatorAction.UpdateEldaTor, InitiatorType.Cashier, InitiatorGUID)
            ' The stored CFG value keeps a fixed field order separated by "||", with an empty
            ' field between the password and UseFTPconfig, which a reader must split in the same
            ' order.
            WriteBaseParam("CFG", MyParams.FTPSRV & "||" & MyParams.FTPLogin & "||" & MyParams.FTPPass & "||||" & MyParams.UseFTPconfig & "||" & MyParams.LooserCode)
            WriteBaseParam("WEB_Path", MyParams.WEBFolder)
            Dim UpdateEXE = ConfPath & "\UpdateFiles\Update\Update.exe"
            UpdateEXE = UpdateEXE.Replace("\\", "\")
            Try
                ' Any running updater is killed and awaited first, because a running executable
                ' cannot be deleted or overwritten.
                For Each Proc In Process.GetProcessesByName("Update")
                    Try
                        Proc.Kill()
                        Proc.WaitForExit()
                    Catch ex As Exception
                    End Try
                Next
            Catch ex As Exception
            End Try
            Try
                Try
                    If IO.File.Exists(UpdateEXE) Then Kill(UpdateEXE)
                Catch
                End Try
                If Not IO.Directory.Exists(ConfPath & "\UpdateFiles\Update\") Then
                    Try
                        MkDir(ConfPath & "\UpdateFiles\Update\")
                    Catch ex As Exception
                    End Try
                End If
                ' File number 7 is also used by UnpackScriptServer, so the two must not run at the
                ' same time; the FileClose in the handler releases the number if writing fails.
                FileOpen(7, UpdateEXE, OpenMode.Binary)
                FilePut(7, My.Resources.Update)
                FileClose(7)
            Catch ex As Exception
                Try
                    FileClose(7)
                Catch
                End Try
            End Try
            ' The updater is started with its own folder as working directory.
            Dim UpdateFTPParams As String = ConfPath & "\UpdateFiles\Update\"
            UpdateFTPParams = UpdateFTPParams.Replace("\\", "\")
            Select Case Act
                ' Release mode arguments look like " /FTP_LOGIN="…" /NO_TERMINATE /forced
                ' /UPDATE_WEB"; the backup flag is set both before and after the save so it is
                ' still set for later saves.
                Case 0 'release
                    If IO.File.Exists(UpdateEXE) Then
                        Dim P As Process = New Process()
                        Dim PI As ProcessStartInfo = New ProcessStartInfo
                        PI.FileName = UpdateEXE
                        PI.Arguments = Params & " /NO_TERMINATE /forced " & If(MyParams.AutoUpdateWEB, "/UPDATE_WEB", "/NO_UPDATE_WEB")
                        PI.WorkingDirectory = UpdateFTPParams
                        P.StartInfo = PI
                        P.Start()
                        SaveCFGcore.ForceBackUP = True
                        SLC.SaveCFG(True, True, False, True)
                        SaveCFGcore.ForceBackUP = True
                    Else
                        WriteToLog("Update.exe not found!")
                    End If
                ' Beta mode differs from release only by a leading /beta switch and by saving
                ' without forcing a backup.
                Case 1 'beta
                    If IO.File.Exists(UpdateEXE) Then
                        Dim P As Process = New Process()
                        Dim PI As ProcessStartInfo = New ProcessStartInfo
                        PI.FileName = UpdateEXE
                        PI.Arguments = " /beta" & Params & " /NO_TERMINATE /forced " & If(MyParams.AutoUpdateWEB, "/UPDATE_WEB", "/NO_UPDATE_WEB")
                        PI.WorkingDirectory = UpdateFTPParams
                        P.StartInfo = PI
                        P.Start()
                        SLC.SaveCFG(, True, False, True)
                    Else
                        WriteToLog("Update.exe not found!")
                    End If
                ' Mode 2 passes the same arguments as release but saves like beta; any other Act
                ' value writes the updater file and starts nothing.
                Case 2 'beta2
                    If IO.File.Exists(UpdateEXE) Then
                        Dim P As Process = New Process()
                        Dim PI As ProcessStartInfo = New ProcessStartInfo
                        PI.FileName = UpdateEXE
                        PI.Arguments = Params & " /NO_TERMINATE /forced " & If(MyParams.AutoUpdateWEB, "/UPDATE_WEB", "/NO_UPDATE_WEB")
                        PI.WorkingDirectory = UpdateFTPParams
                        P.StartInfo = PI
                        P.Start()
                        SLC.SaveCFG(, True, False, True)
                    Else
                        WriteToLog("Update.exe not found!")
                    End If
            End Select
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    Friend Function ReverseIPLookup(ByVal ipAddress As String) As String
        Dim Octets() As String = ipAddress.Split("."c)
        Array.Reverse(Octets)
        Return DnsGetPtrRecord(String.Join(".", Octets) & ".in-addr.arpa")
    End Function

    ''' <summary>
    ''' Returns the host name of the first PTR record in the answer, or Nothing when the lookup
    ''' fails, the name does not exist, no PTR record is present, or an exception is raised.
    ''' </summary>
    Friend Function DnsGetPtrRecord(ByVal domain As String) As String
        Try
            Dim pResults As IntPtr = IntPtr.Zero

            Try
                ' Call the function to perform the lookup
                Dim res As Integer = DnsQuery(domain, DNS_TYPE_PTR, DNS_QUERY_STANDARD, IntPtr.Zero, pResults, IntPtr.Zero)
                If (res = DNS_ERROR_RCODE_NAME_ERROR) Then
                    Return Nothing
                End If
                If (res <> 0) Then
                    Return Nothing
                End If

                ' Loop through the returned records
                Dim pRecord As DnsRecordPtr
                ' Walks the native linked list node by node until pNext is zero; records of other
                ' types, such as CNAME entries in the chain, are skipped.
                Dim p As IntPtr = pResults
                While p <> IntPtr.Zero
                    ' Get this record
                    pRecord = Runtime.InteropServices.Marshal.PtrToStructure(p, GetType(DnsRecordPtr))

                    ' If this is a PTR record, get the hostname now
                    If (pRecord.wType = DNS_TYPE_PTR) Then
                        Return Runtime.InteropServices.Marshal.PtrToStringUni(pRecord.pNameHost)
                    End If

                    ' Move to the next record
                    p = pRecord.pNext
                End While

                ' Record not found
                Return Nothing

            Finally
                ' Free any returned records
                If (pResults <> IntPtr.Zero) Then
                    ' Placed in Finally so the native list is freed on every path, including the
                    ' early return with a found host name.
                    DnsRecordListFree(pResults, 1)
                End If
            End Try
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Asks the OS ARP cache through SendARP and, if that yields nothing, falls back to parsing the
    ''' text of "arp -a"; returns the MAC with colons between bytes, or an empty string.
    ''' </summary>
    Friend Function GetMACfromARP(ipAddress As String) As String
        Try
            ' New Byte(6) allocates seven bytes; SendARP reports how many it actually filled
            ' through MacAddrLen.
            Dim MacAddr As Byte() = New Byte(6) {}
            Dim MacAddrLen As Integer = MacAddr.Length

            ' A failed call sets the length to zero, so the conversion below yields an empty
            ' string and triggers the fallback.
            If SendARP(inet_addr(ipAddress), 0, MacAddr, MacAddrLen) <> 0 Then MacAddrLen = 0
            ' Only the filled bytes are formatted: six bytes 00 11 22 33 44 55 give
            ' "00:11:22:33:44:55".
            Dim GetMACS = BitConverter.ToString(MacAddr, 0, MacAddrLen).Replace("-", ":")
            If GetMACS.Length > 0 Then
                Return GetMACS
            Else
                If ipAddress.Length > 6 Then
                    Dim ProcInfo As Process = New Process
                    ProcInfo.StartInfo.FileName = Environ("windir") & "\system32\cmd.exe"
                    ProcInfo.StartInfo.Arguments = "/C arp -a"
                    ProcInfo.StartInfo.UseShellExecute = False
                    ProcInfo.StartInfo.CreateNoWindow = True
                    ProcInfo.StartInfo.RedirectStandardOutput = True
                    ProcInfo.Start()
                    Dim CMD_result = ProcInfo.StandardOutput.ReadToEnd
                    Dim CMD_result_split() As String = Split(CMD_result, NewLineConst)
                    If Not IsNothing(CMD_result_split) Then
                        If CMD_result_split.Length > 1 Then
                            ' The first two lines of the arp output are skipped as headers; each
                            ' remaining line is split on runs of five spaces, taking the IP from
                            ' the first piece and the MAC from the third.
                            For Cntr = 2 To CMD_result_split.Length - 1
                                Dim CMD_result_split2() As String = Split(CMD_result_split(Cntr), "     ")
                                If Not IsNothing(CMD_result_split2) Then
                                    If CMD_result_split2.Length > 2 Then
                                        Dim NewIP = CMD_result_split2(0).Trim
                                        Dim NewMAC = CMD_result_split2(2).Trim.Replace("-", ":")
                                        Dim IPColor = CheckIP(NewIP)
                                        Dim MACColor = CheckMAC(NewMAC, -1, -1, True)
                                        ' A row is only accepted when both its IP and MAC pass the
                                        ' shared validators and the IP equals the requested one
                                        ' exactly.
                                        If MACColor <> Bad_Data_Color And IPColor <> Bad_Data_Color Then
                                            If ipAddress = NewIP Then
                                                Return NewMAC
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Any failure to read the key, or a missing value, reads as debug logging off.
    ''' </summary>
    Friend Function IsDebugMode() As Boolean
        Try
            Return CBool(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\EldaTor", "DebugLogMode", 0))
        Catch ex As Exception
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Meant to be called repeatedly in service mode: it counts calls that find no EldaTor_svc
    ''' process, and once more than ten happen in a row it starts shutdown exactly once, guarded by
    ''' ExitInitialized.
    ''' </summary>
    Friend Sub CheckSVCExit()
        Try
            If MyParams.ServiceMode Then
                If ExitInitialized Then Exit Sub
                Dim SVCstarted = Process.GetProcessesByName("EldaTor_svc")
                If SVCstarted.Length = 0 Then
                    ' The counter resets to zero whenever the service process is seen again, so
                    ' only eleven consecutive misses trigger the exit.
                    MainFRM.TimesToExit += 1
                    If MainFRM.TimesToExit > 10 Then
                        ExitInitialized = True
                        ' These flags tell the other loops to stop syncing and request an
                        ' immediate config save before the process ends.
                        ExitAfterSave = True
                        BreakSyncOneTime3 = True
                        BreakSyncOneTime2 = True
                        BreakSyncOneTime = True
                        SaveCFGcore.SaveNow = True
                        Try
                            ' Every controller is walked from last to first; for each one its
                            ' connections are closed, it is told to stop, and its thread is
                            ' aborted and interrupted, each step in its own handler so one failure
                            ' does not stop the rest.
                            For n = MT_ThreadController.Count - 1 To 0 Step -1
                                Dim TC = MT_ThreadController(n)
                                Try
                                    For Cntr As Integer = TC.MT_Base_Obj.MT_Objs.Count - 1 To 0 Step -1
                                        TC.MT_Base_Obj.MT_Objs(Cntr).MTik.Close()
                                        TC.MT_Base_Obj.MT_Objs(Cntr).MTik2.Close()
                                        TC.MT_Base_Obj.MT_Objs(Cntr).MTik4.Close()
                                    Next
                                Catch ex As Exception
                                End Try
                                Try
                                    TC.MT_Base_Obj.StopThisThread = True
                                Catch ex As Exception
                                End Try
                                Try
                                    TC.MT_Base_Thread.Abort()
                                Catch ex As Exception
                                End Try
                                Try
                                    TC.MT_Base_Thread.Interrupt()
                                Catch ex As Exception
                                End Try
                            Next
                        Catch ex As Exception
                            ErrorToLog(ex)
                        End Try
                    End If
                Else
                    MainFRM.TimesToExit = 0
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    Friend Function GetUnixFreeMem() As Single
        Return -1
    End Function
    ''' <summary>
    ''' Reports free physical memory in whole mebibytes by integer division: 4,294,967,296 bytes
    ''' give 4096; -1 means the value could not be read.
    ''' </summary>
    Friend Function GetWinFreeMem() As Single
        Try
            Dim C As New ComputerInfo
            Return CInt(CLng(C.AvailablePhysicalMemory) \ 1048576)
        Catch ex As Exception
        End Try
        Return -1
    End Function

    ''' <summary>
    ''' Writes the embedded script server when the file is missing or its length differs from the
    ''' resource; a same-length file is kept. Every running process with that name is first ended,
    ''' and none is started here.
    ''' </summary>
    Friend Sub UnpackScriptServer()
        ' The target path sits in the Plugins folder under ConfPath; the directories are created
        ' if missing before the write.
        Dim Path As String = ConfPath & "\Plugins\EldaTor_ScriptServer.exe"
        Try
            Dim PList_SSrv1 As Process() = Process.GetProcessesByName("EldaTor_ScriptServer")
            For Each PItem In PList_SSrv1
                Try
                    PItem.Kill()
                    PItem.WaitForExit()
                Catch ex As Exception
                End Try
            Next
        Catch ex As Exception
        End Try
        Try
            If Not IO.Directory.Exists(ConfPath & "\") Then
                MkDir(ConfPath & "\")
            End If
            If Not IO.Directory.Exists(ConfPath & "\Plugins\") Then
                MkDir(ConfPath & "\Plugins\")
            End If
            If IO.File.Exists(Path) Then
                Dim DInfo As New IO.FileInfo(Path)
                ' Only the byte length is compared with the embedded resource, so a file of the
                ' same size but different content is kept.
                If Not DInfo.Length = My.Resources.EldaTor_ScriptServer.Length Then
                    Kill(Path)
                    GoTo Unpack_FW
                End If
            Else
                GoTo Unpack_FW
            End If
        Catch ex As Exception
            WriteToStartLog(ex)
        End Try
        ' Reached when the checks above end without a jump, including after an exception; an
        ' existing file is left alone and a missing one is written.
        If IO.File.Exists(Path) Then GoTo Skip_UnpackFW
Unpack_FW:
        Try
            ' Shares file number 7 with StartUpdate; the FileClose in the handler releases it
            ' after a failed write.
            FileOpen(7, Path, OpenMode.Binary)
            FilePut(7, My.Resources.EldaTor_ScriptServer)
            FileClose(7)
        Catch ex As Exception
            WriteToStartLog(ex)
            Try
                FileClose(7)
            Catch
            End Try
        End Try
Skip_UnpackFW:
    End Sub

    ''' <summary>
    ''' Returns the running executable's bytes, or an empty array if the file cannot be read.
    ''' </summary>
    Friend Function ReadMainFile() As Byte()
        Try
            Return IO.File.ReadAllBytes(ExecutableFile)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return New Byte() {}
    End Function

#End Region

#Region "Thr-core"

    ''' <summary>
    ''' SetApartmentState only works before a thread starts; a later call throws and is just logged.
    ''' </summary>
    Friend Sub WinSetApartmentState(CurThread As Thread, ApartmentState As ApartmentState)
        Try
            CurThread.SetApartmentState(ApartmentState)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

#End Region

#Region "SSL-class"

    ''' <summary>
    ''' Only for interactive, non-quiet starts: when DetectNetFramework reports no suitable
    ''' framework, the user is told, offered the NetInstall dialog, and the process ends with exit
    ''' code 9 whatever the dialog did.
    ''' </summary>
    Friend Sub CheckNetFramework()
        Try
            If Not QUIET_START Then
                If MyParams.ServiceMode = False Then
                    Dim Detected As Boolean = False
                    Detected = CBool(DetectNetFramework())
                    If Detected Then Exit Sub
                    MsgBox(Strings(551), MsgBoxStyle.Critical)
                    Try
                        Dim NetInstallFRM As New NetInstall
                        NetInstallFRM.ShowDialog()
                    Catch
                    End Try
                    Environment.Exit(9)
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the private useUnsafeHeaderParsing field of the framework's internal
    ''' SettingsSectionInternal instance through reflection, which changes that setting for the
    ''' whole process; returns True only when the type, instance and field were all found and the
    ''' field set, and False otherwise.
    ''' </summary>
    Friend Function ToggleAllowUnsafeHeaderParsing(ByVal enable As Boolean) As Boolean

        ' Get the assembly that contains the internal class
        Dim aNetAssembly As Assembly = System.Reflection.Assembly.GetAssembly(GetType(System.Net.Configuration.SettingsSection))
        If (Not aNetAssembly Is Nothing) Then

            Try
                ' Use the assembly in order to get the internal type for the internal class
                Dim aSettingsType As Type = aNetAssembly.GetType("System.Net.Configuration.SettingsSectionInternal")
                If (Not aSettingsType Is Nothing) Then

                    ' Use the internal static property to get an instance of the internal settings class.
                    ' If the static instance isn't created allready the property will create it for us.
                    Dim anInstance As Object = aSettingsType.InvokeMember("Section", BindingFlags.Static Or BindingFlags.GetProperty Or BindingFlags.NonPublic, Nothing, Nothing, New Object() {})

                    If (Not anInstance Is Nothing) Then

                        ' Locate the private bool field that tells the framework is unsafe header parsing should be allowed or not
                        Dim aUseUnsafeHeaderParsing As FieldInfo = aSettingsType.GetField("useUnsafeHeaderParsing", BindingFlags.NonPublic Or BindingFlags.Instance)
                        If (Not aUseUnsafeHeaderParsing Is Nothing) Then
                            aUseUnsafeHeaderParsing.SetValue(anInstance, enable)
                            Return True
                        End If

                    End If
                End If

            Catch ex As Exception
                ErrorToLog(ex, "", True)
            End Try

        End If
        Return False
    End Function

#End Region

    ''' <summary>
    ''' Opens the purchase page in the default handler; when a licence file holds more than ten
    ''' characters, its upper-cased text with "+" replaced by "PLS" is added to the address. Every
    ''' error is ignored.
    ''' </summary>
    Public Sub BuyUpdates()
        Try
            Dim SN As String = ""
            Dim SNFile As String = ConfPath & "\AutorizedID.lic"
            SNFile = SNFile.Replace("\\", "\")
            If IO.File.Exists(SNFile) Then
                SN = System.IO.File.ReadAllText(SNFile).ToUpper
            End If
            Dim P As Process = New Process()
            If SN.Length > 10 Then
                P.StartInfo.FileName = "http://shop.example/buy/77/" & SN.Replace("+", "PLS").ToUpper
            Else
                P.StartInfo.FileName = "http://shop.example/buy/"
            End If
            P.Start()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Holds one connection to the TI server and the data read from it: the TI1 fields hold lists
    ''' from the first API generation, the TI2 node lists and CachedUsers hold the XML lists of the
    ''' second, and TIver in MyParams chooses which generation later calls use.
    ''' </summary>
    Friend Class TIBG_Class
        Friend TI1GrpList As Object
        Friend TI1UsrList As Object
        Friend TI2UsersX As XmlNodeList
        Friend TI2GroupsX As XmlNodeList
        Friend TrafficInspectorConnected As Boolean = False
        Private TrafInspSRV As Object
        ''' <summary>
        ''' Rebuilt from scratch by ReReadTIUsersAndTarifs on each refresh; each entry pairs a
        ''' display name and GUID with the user's position in TI2UsersX.
        ''' </summary>
        Friend CachedUsers As New List(Of CashedUsersInfo)

        ''' <summary>
        ''' Runs forever on its own thread, never returns, and sleeps RefreshTime between passes;
        ''' NO_TRAFFIC_INSPECTOR disables it completely.
        ''' </summary>
        Public Sub Go()
            If NO_TRAFFIC_INSPECTOR Then Exit Sub
            WinShell("NET START TrafInspSrv",, True)
            Dim SRV = Nothing
            Do
                Try
                    If MyParams.BillParams.SyncToTI Then
                        If ConnectToTI(SRV) Then
                            ' In push mode TIsync runs, then up to 21 sleeps of RefreshTime
                            ' follow: if the direction flips to pull, TIsync2 runs at once; if the
                            ' waiting passes 99000 ms, TIsync runs again. With RefreshTime 5000
                            ' the 20th sleep brings the total to 100000 and restarts; with 1000
                            ' the 21 sleeps total 21000, so the pass ends and reconnects.
                            If MyParams.BillParams.TISyncDirection Then
ReSyncSRV_LoopRestart:
                                Do
                                    TIsync(SRV)
                                    Dim Cnt As Long = 0
                                    For SCtr As Integer = 0 To 20
                                        Thread.Sleep(MyParams.RefreshTime)
                                        If Not MyParams.BillParams.TISyncDirection Then
                                            TIsync2(SRV)
                                            Exit Do
                                        End If
                                        Cnt += MyParams.RefreshTime
                                        If Cnt > 99000 Then
                                            GoTo ReSyncSRV_LoopRestart
                                        End If
                                    Next
                                    Exit Do
                                Loop
                            Else
                                TIsync2(SRV)
                            End If
                        End If
                    End If
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
                Thread.Sleep(MyParams.RefreshTime)
            Loop
        End Sub

        ''' <summary>
        ''' Pushes local users to the TI server: each user whose tariff is a synced group is created
        ''' there when missing and allowed, moved to the matching group when it differs, and has its
        ''' parameters set; stale remote users are removed afterwards if allowed.
        ''' </summary>
        Public Sub TIsync(SRV As Object)
            Try
                If Not MyParams.BillParams.SyncToTI Then Exit Sub
                If MyParams.BillParams.TISyncDirection Then
                    Dim Cntr As Integer = 0
                    For Each USR In UsersArray
                        If Not FindTISyncGroupIndex(USR.Billing.Tarif.Name) < 0 Then
                            Dim TIGroupName As String = ""
                            Dim TIUserGUID As String = ""
                            ' Cntr counts every user in UsersArray, including those skipped above,
                            ' so USR_LIM limits positions in the array: with a limit of 50, users
                            ' at position 50 or later are never pushed.
                            If Cntr < MyParams.Activation.USR_LIM Then
                                Dim UsrIND = FindTIUserIND(USR.Autorize.Client, TIUserGUID)
                                Dim GrpIND = FindTIGroupIND(USR.Billing.Tarif.Name, TIGroupName)
                                If UsrIND < 0 Then
                                    If MyParams.TIConnectionInfo.CanCreateUsers Then
                                        TICreateUser(SRV, USR.Autorize.Client, TIGroupName, TIUserGUID, Cntr)
                                    End If
                                Else
                                    If GetTIUser(SRV, UsrIND).Group <> USR.Billing.Tarif.Name Then
                                        Select Case MyParams.TIver
                                            Case 1
                                                Dim AttrValues() As String = {TIGroupName}
                                                Dim AttrIDs() As Integer = {7}
                                                ' First-generation API: the group is set as an
                                                ' attribute on the user's GUID.
                                                SRV.APISetAttr(3, TIUserGUID, AttrIDs, AttrValues, True)
                                            Case 2
                                                ' Second-generation API: a one-item UserList
                                                ' document carrying the user's GUID and the new
                                                ' group is sent through UpdateList.
                                                Dim SB As New StringBuilder("")
                                                Dim SW As XmlWriter = XmlWriter.Create(SB)
                                                SW.WriteStartDocument()
                                                SW.WriteStartElement("UserList")
                                                SW.WriteStartElement("UserItem")
                                                SW.WriteStartAttribute("GUID")
                                                SW.WriteValue(TIUserGUID)
                                                SW.WriteEndAttribute()
                                                SW.WriteStartAttribute("Group")
                                                SW.WriteValue(TIGroupName)
                                                SW.WriteEndAttribute()
                                                SW.WriteEndElement()
                                                SW.WriteEndElement()
                                                SW.WriteEndDocument()
                                                SW.Flush()
                                                SRV.UpdateList(3, SB.ToString)
                                        End Select
                                    End If
                                End If
                                TISetUserParams(SRV, USR.Autorize.Client, Cntr, TIUserGUID)
                            End If
                        End If
                        Cntr += 1
                    Next
                    If MyParams.TIConnectionInfo.CanDeleteUsers Then
                        TIRemoveUsers(SRV)
                    End If
                End If
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Pulls users from the TI server into the local list: matched users get cash, status,
        ''' tariff, MAC, IP, dial-in, limits and login copied over; unmatched ones are created when
        ''' allowed and the user limit is not reached.
        ''' </summary>
        Public Sub TIsync2(SRV As Object)
            Try
                If Not MyParams.BillParams.SyncToTI Then Exit Sub
                If Not MyParams.BillParams.TISyncDirection Then
                    ' Uses TIGetUsersCount for the loop bound and GetTIUser for each index, so
                    ' both must come from the same refresh of the remote lists.
                    For Cnt As Integer = 0 To CInt(TIGetUsersCount() - 1)
                        Dim TIUSR = GetTIUser(SRV, Cnt)
                        If Not IsNothing(TIUSR) Then
                            If Not IsNothing(TIUSR.Name) Then
                                Dim US = FindUSRindex(TIUSR.Name, True)
                                Dim GrpIND1 = FindTISyncGroupIndex(TIUSR.Group)
                                Dim TRF = FindTarifIndex(TIUSR.Group)
                                If GrpIND1 >= 0 Then
                                    If Not IsNothing(TRF) Then TRF.TIGroup = True
                                Else
                                    ' An unknown group with a non-empty name joins the sync list
                                    ' and gets a tariff of that name, and both indexes are
                                    ' looked up again so the checks below see it.
                                    If MyParams.TIConnectionInfo.SyncAllGroups Then
                                        If TIUSR.Group.Length > 0 Then
                                            MyParams.TIConnectionInfo.GroupsToSync.Add(TIUSR.Group)
                                            Dim NewTarif = New Settings.TarifInfo(TIUSR.Group, 0, 0, Settings.TarifInfo.TariffPaymentType.Everyday, False, 0, False, 0D)
                                            WriteActionLog(InitiatorAction.TariffAdd, InitiatorType.Auto, 0, NewTarif.GUID,, NewTarif.Name)
                                            MyParams.Tarifs.Add(NewTarif)
                                            TRF = FindTarifIndex(TIUSR.Group)
                                            GrpIND1 = FindTISyncGroupIndex(TIUSR.Group)
                                            AddTariffToAdminCashiers(TRF)
                                            NewTarif.NeedToSync = True
                                        End If
                                    End If
                                    If Not IsNothing(TRF) Then TRF.TIGroup = False
                                End If
                                ' Users with a non-empty group are skipped unless that group is in
                                ' the sync list and has a local tariff; users with an empty group
                                ' are still processed.
                                If Not String.IsNullOrEmpty(TIUSR.Group) Then
                                    If GrpIND1 < 0 Or IsNothing(TRF) Then
                                        Continue For
                                    End If
                                End If
                                If Not IsNothing(US) Then
                                    Dim NeedToDisconnect As Boolean = False

                                    Dim OldIP As String = US.Autorize.IP_MAC(0).IP
                                    If US.Autorize.IP_MAC.Count > 0 Then
                                        ' When the remote IP differs, the local user takes it
                                        ' over: the IP entry is removed from every other user
                                        ' holding it, each keeps at least one entry (an empty one
                                        ' if needed), and the user is re-sent to RADIUS.
                                        If Not US.Autorize.IP_MAC(0).IP = TIUSR.IP Then
                                            preClientEditedNetIdent_Trigger(US)
                                            US.Autorize.PrevIP = US.Autorize.IP_MAC(0).IP
                                            US.Autorize.IP_MAC(0).IP = TIUSR.IP
                                            Dim comT3 As Integer = -1
                                            If US.Billing.Tarif.Name.Length > 0 Then comT3 = FindTikIndex(US.Billing.Tarif.LinkedToTik, -1, True)
                                            Dim AUSRX = FindUsersFromIP(TIUSR.IP, comT3)
                                            For Each USR In AUSRX
                                                If Not USR.Autorize.ShortGUID = US.Autorize.ShortGUID Then
                                                    Dim IP1int = 0
                                                    IP1int = ConvertIPtoINT(TIUSR.IP)
                                                    Dim IPX As Settings.IP_MAC_Info
                                                    If Not IP1int = 0 Then
                                                        IPX = FindIPIndex(USR, IP1int)
                                                    Else
                                                        IPX = FindIPIndex(USR, TIUSR.IP)
                                                    End If
                                                    IPX.Dispose()
                                                    USR.Autorize.IP_MAC.Remove(IPX)
                                                    If USR.Autorize.IP_MAC.Count > 0 Then
                                                        If String.IsNullOrEmpty(USR.Autorize.IP_MAC(0).IP) Then
                                                            USR.Autorize.IP_MAC(0).Dispose()
                                                            USR.Autorize.IP_MAC.RemoveAt(0)
                                                        End If
                                                    End If
                                                    If USR.Autorize.IP_MAC.Count = 0 Then USR.Autorize.IP_MAC.Add(New Settings.IP_MAC_Info("", "", 0, "", 0, USR))
                                                End If
                                            Next
                                            InsertUserToRADIUS(US)

                                            ' Only an IP longer than five characters counts as a
                                            ' real address for the disconnect decision.
                                            If TIUSR.IP.Length > 5 Then NeedToDisconnect = True
                                        End If
                                    End If
                                    US.Billing.LastChangeMoneyComment = "Sync From Traffic Inspector"
                                    US.Billing.Money = CSng(TIUSR.Cash)
                                    ' Together with the check further down, StatusON always ends
                                    ' equal to the remote StatusON and TIStatusON matches it.
                                    US.Billing.StatusON = (TIUSR.Autorized Or TIUSR.StatusON)
                                    If Not US.Billing.Tarif.Name = TIUSR.Group Then
                                        US.Billing.ChangeTariffInitiator = 2
                                        US.Billing.SetTarif(TIUSR.Group, False)
                                    End If
                                    US.Autorize.SetMac(TIUSR.MAC, 0)
                                    If Not US.Autorize.Enabled = TIUSR.Autorized Then
                                        US.Autorize.Enabled = TIUSR.Autorized
                                        NeedToDisconnect = True
                                    End If
                                    If Not US.Billing.TIStatusON = TIUSR.StatusON Or Not US.Billing.StatusON = TIUSR.StatusON Then
                                        US.Billing.TIStatusON = TIUSR.StatusON
                                        US.Billing.StatusON = TIUSR.StatusON
                                    End If
                                    US.Autorize.DialIn = TIUSR.DialIn
                                    If Not TIUSR.DialIn Then
                                        US.Autorize.DialInName = Strings(372)
                                    Else
                                        If US.Autorize.DialInName = Strings(372) Then US.Autorize.DialInName = "Any"
                                    End If
                                    If MyParams.TIConnectionInfo.TILims Then
                                        US.Billing.TopRx = TIUSR.LimRx
                                        US.Billing.TopTx = TIUSR.LimTx
                                        US.Billing.UseTimeBilling = False
                                    End If
                                    US.Billing.TIUser = True

                                    If Not US.Autorize.Login = TIUSR.Login Or Not US.Autorize.Pass = TIUSR.Password Then
                                        If TIUSR.Login.Length > 0 Then
                                            US.Autorize.Login = TIUSR.Login
                                            US.Autorize.Pass = TIUSR.Password
                                        End If
                                    End If

                                    US.ActiveState.TIClientGUID = TIUSR.GUID

                                    ' A client is only queued for STOP_CLIENTS when the new IP is
                                    ' blank or too short to be an address while the old one was a
                                    ' real address.
                                    If NeedToDisconnect Then
                                        If TIUSR.IP.Length <= 6 Then
                                            If OldIP.Length > 6 Then MyParams.ActionStack.Add("STOP_CLIENTS=" & OldIP)
                                        End If
                                    End If
                                Else
                                    If MyParams.TIConnectionInfo.CanCreateUsers Then
                                        Dim NewUSR As New User(False)
                                        NewUSR.Autorize.IP_MAC(0).LastActiveTime = Date.MinValue
                                        NewUSR.Billing.LastActiveTime2 = Now()
                                        NewUSR.Autorize.Login = TIUSR.Name
                                        NewUSR.Autorize.Client = TIUSR.Name
                                        NewUSR.Autorize.IP_MAC(0).Traffic = CDbl(TIUSR.Traffic)
                                        NewUSR.Billing.LastChangeMoneyComment = "Sync from Traffic Inspector"
                                        NewUSR.Billing.Money = CSng(TIUSR.Cash)
                                        NewUSR.Autorize.IP_MAC(0).IP = TIUSR.IP
                                        NewUSR.Billing.Connected = TIUSR.Autorized
                                        NewUSR.Billing.ChangeTariffInitiator = 2
                                        AddInitServicesForClient(NewUSR)
                                        NewUSR.Billing.SetTarif(TIUSR.Group, False)
                                        NewUSR.Autorize.SetMac(TIUSR.MAC, 0)
                                        NewUSR.Billing.StatusON = TIUSR.StatusON
                                        NewUSR.Autorize.Enabled = TIUSR.StatusON
                                        NewUSR.Billing.TIUser = True
                                        NewUSR.Autorize.DialIn = TIUSR.DialIn
                                        NewUSR.ActiveState.TIClientGUID = TIUSR.GUID
                                        If Not TIUSR.DialIn Then
                                            NewUSR.Autorize.DialInName = "Нет"
                                        End If
                                        ' Re-rolls the 15-digit ShortGUID until no existing user
                                        ' has it, so the new user's identifier is unique in
                                        ' UsersArray.
                                        Do Until IsNothing(FindUSRindexFromShortGUID(NewUSR.Autorize.ShortGUID))
                                            WriteToLog("Null GUID: " & GetStackTrace)
                                            NewUSR.Autorize.ShortGUID = GetRandomString(15, New String() {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
                                        Loop
                                        Dim USRlimit As Integer = 0
                                        USRlimit = UsersArray.Count
                                        ' The new user is only added while the total count stays
                                        ' below USR_LIM; otherwise it is built and dropped.
                                        If USRlimit < MyParams.Activation.USR_LIM Then
                                            NewUSR.Billing.LastProcessSubscriptionFee = Now()
                                            NewUSR.Billing.RemovedDate = Date.MaxValue
                                            WriteActionLog(InitiatorAction.ClientAdded, InitiatorType.Auto, 9, NewUSR.Autorize.ShortGUID, Client:=NewUSR.Autorize.Client)
                                            UsersArray.Add(NewUSR)
                                            InitUser(NewUSR)
                                            RefreshWorkparams(NewUSR.Billing.Tarif, NewUSR.Billing.Group)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Next
                    If MyParams.TIConnectionInfo.CanDeleteUsers Then
                        TIRemoveUsers(SRV)
                    End If
                End If
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Refreshes the second-generation user and group lists as XML and rebuilds CachedUsers
        ''' from them; returns False on any failure, in which case CachedUsers may hold only part of
        ''' the list.
        ''' </summary>
        Public Function ReReadTIUsersAndTarifs(SRV As Object) As Boolean
            Try
                Dim Xml1 As String = SRV.GetList(3, , , 5)
                Dim Xml2 As String = SRV.GetList(2, , , 1)
                Dim Doc1 As New XmlDocument
                Dim Doc2 As New XmlDocument
                Doc1.LoadXml(Xml1)
                Doc2.LoadXml(Xml2)
                TI2UsersX = Doc1.SelectNodes("/UserList/UserItem")
                TI2GroupsX = Doc2.SelectNodes("/UserGroupList/UserGroupItem")
                CachedUsers.Clear()
                Dim Cntr As Integer = 0
                For Each XE As XmlElement In TI2UsersX
                    ' A user element without a DisplayName or GUID attribute raises an exception
                    ' here and stops the rebuild at that point.
                    CachedUsers.Add(New TIBG_Class.CashedUsersInfo(XE.Attributes.GetNamedItem("DisplayName").Value, Cntr, XE.Attributes.GetNamedItem("GUID").Value))
                    Cntr += 1
                Next
                Return True
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            Return False
        End Function

        Public Class CashedUsersInfo
            Public Sub New(Name_ As String, Index_ As Integer, GUID_ As String)
                Name = Name_
                Index = Index_
                GUID = GUID_
            End Sub
            Friend Name As String = ""
            Friend Index As Integer = -1
            Friend GUID As String = ""
        End Class

        ''' <summary>
        ''' Explicit arguments override the stored address, login and password only when non-empty.
        ''' The first connection tries the first-generation logon; once connected, later calls just
        ''' reread the lists for the version already found.
        ''' </summary>
        Public Function ConnectToTI(ByRef SRV As Object, Optional _TIIP As String = "", Optional _TILogin As String = "", Optional _TIPass As String = "") As Boolean
            Dim TIIP As String = ""
            Dim TIPass As String = ""
            Dim TILogin As String = ""
            Try
                ' The service start is attempted once, then the flag is cleared.
                If NeedToStartTISVC Then
                    WinShell("NET START TrafInspSrv",, True)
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
                ' SRV is always handed the shared connection object so the caller reuses it on the
                ' next pass.
                If Not TrafficInspectorConnected Then
                    TrafInspSRV = CreateObject("TrafInsp.TrafInspAdmin", TIIP)
                    TrafInspSRV.APILogon(TIPass)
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
                    ' An exception whose message mentions APILogon is taken to mean the server
                    ' only offers the second API, so TIver switches to 2 and a shared logon with
                    ' login and password is tried; a non-zero return code means the logon failed.
                    If ex.Message.Contains("APILogon") Then
                        MyParams.TIver = 2
                        Dim RetCode As Integer = -1
                        Dim PERMS = TrafInspSRV.QueryPermissions()
                        RetCode = PERMS.DoSharedLogon(TILogin, TIPass, "")
                        If Not RetCode = 0 Then
                            TrafficInspectorConnected = False
                            SRV = TrafInspSRV
                            Return False
                        End If
                        TrafficInspectorConnected = ReReadTIUsersAndTarifs(TrafInspSRV)
                        SRV = TrafInspSRV
                        Return TrafficInspectorConnected
                    Else
                        ' Any other connection error is logged, and the connection is marked down
                        ' so the next call retries from the start.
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

    ''' <summary>
    ''' Deserialises (despite its name) a JSON object text into a dictionary; input up to 99999999
    ''' characters is accepted, and invalid or oversized JSON throws to the caller because there is
    ''' no handler here.
    ''' </summary>
    Friend Function SerializeJSON(JSON As String) As Dictionary(Of Object, Object)
        Dim SER As New JavaScriptSerializer
        SER.MaxJsonLength = 99999999
        Return SER.Deserialize(Of Dictionary(Of Object, Object))(JSON)
    End Function

End Module
End Namespace
