Imports System
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports System.Net.NetworkInformation
Imports System.Threading
Imports System.Net
Imports System.Web
Imports System.IO
Imports System.Text
Imports System.Drawing
Imports System.Runtime.InteropServices.Marshal

Namespace ZentaLia

    Class WinCoreClass
        Private Const DNS_TYPE_PTR As Short = &HCS
        Private Const DNS_QUERY_STANDARD As Integer = &H0 ' Стандартный DNS-запрос
        Private Const DNS_ERROR_RCODE_NAME_ERROR As Integer = 9003 ' Хост не найден
        Friend DevCore As DevInfoWinCore

        <DllImport("iphlpapi.dll")>
        Private Shared Function SendARP(ByVal DestIP As Int32, ByVal SrcIP As Int32, <Out()>
                                        ByVal pMacAddr() As Byte, ByRef PhyAddrLen As Int32) As Integer
        End Function

        <DllImport("Ws2_32.dll", CharSet:=CharSet.Ansi)>
        Friend Shared Function inet_addr(ByVal ipAddress As String) As Integer
        End Function

        Public Sub New()
            DevCore = New DevInfoWinCore(DevEngine)
        End Sub
        <StructLayout(LayoutKind.Sequential)>
        Public Structure DnsRecordPtr
            ''' <summary>
            ''' The field order has to match the native DNS_RECORD header. pNameHost sits where the
            ''' record's data union starts, which holds the host name pointer for a PTR record.
            ''' </summary>
            Public pNext As IntPtr          ' Указатель на следующую запись
            Public pName As String           ' Имя записи
            Public wType As Short           ' Тип записи
            Public wDataLength As Short     ' Длина данных записи
            Public flags As Integer          ' Флаги
            Public dwTtl As Integer          ' Время жизни записи
            Public dwReserved As Integer     ' Зарезервировано
            Public pNameHost As IntPtr       ' Указатель на строку хоста (для PTR записи)
        End Structure
        ' Объявляем функции интерфейса Windows DNS API
        <System.Runtime.InteropServices.DllImport("Dnsapi.dll", EntryPoint:="DnsQuery_W", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Unicode, SetLastError:=True)>
        Private Shared Function DnsQuery(ByVal lpstrName As String, ByVal wType As Short, ByVal options As Integer, ByVal pExtra As IntPtr, ByRef ppQueryResultsSet As IntPtr, ByVal pReserved As IntPtr) As Integer
        End Function
        <System.Runtime.InteropServices.DllImport("Dnsapi.dll", EntryPoint:="DnsRecordListFree", SetLastError:=True)>
        Private Shared Sub DnsRecordListFree(ByVal pRecordList As IntPtr, ByVal freeType As Integer)
        End Sub
        ' Функция для обратного DNS-запроса (Reverse DNS lookup)
        Friend Function ReverseIPLookup(ByVal ipAddress As String) As String
            Try
                Dim octets As String() = ipAddress.Split("."c)
                Array.Reverse(octets)
                Return DnsGetPtrRecord(String.Join(".", octets) & ".in-addr.arpa")
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            ' Callers can get either "" (after an exception) or Nothing (no record) for a failed
            ' lookup.
            Return ""
        End Function
        ' Функция для запроса PTR-записи DNS
        Friend Function DnsGetPtrRecord(ByVal domain As String) As String
            Try

                Dim results As IntPtr = IntPtr.Zero

                Try
                    Dim queryResult As Integer = DnsQuery(domain, DNS_TYPE_PTR, DNS_QUERY_STANDARD, IntPtr.Zero, results, IntPtr.Zero)

                    ' A name error (9003, host not found) and any other nonzero status both return
                    ' Nothing. The Finally block still frees any results.
                    If queryResult = DNS_ERROR_RCODE_NAME_ERROR Then
                        Return Nothing ' Хост не найден
                    ElseIf queryResult <> 0 Then
                        Return Nothing ' Ошибка DNS-запроса
                    End If

                    Dim current As IntPtr = results
                    ' The record list is walked until the first PTR record. Its host name is
                    ' copied out before the Finally block frees the list.
                    While current <> IntPtr.Zero
                        Dim record As DnsRecordPtr = PtrToStructure(current, GetType(DnsRecordPtr))
                        If record.wType = DNS_TYPE_PTR Then
                            Return PtrToStringUni(record.pNameHost)
                        End If

                        current = record.pNext
                    End While

                    Return Nothing
                Finally
                    If results <> IntPtr.Zero Then
                        ' 1 is the free type for a whole record list from DnsQuery. The list must
                        ' not be touched after this call.
                        DnsRecordListFree(results, 1) ' Освобождаем список записей
                    End If
                End Try

            Catch ex As Exception
                ErrorToLog(ex)
            End Try

            Return Nothing
        End Function
        Friend Class DevInfoWinCore
            Private Parent As DevInfo_New

            <DllImport("kernel32")>
            Private Shared Function IsDebuggerPresent() As Integer

            End Function

            <DllImport("kernel32.dll")>
            Private Shared Function CheckRemoteDebuggerPresent(ByVal hProcess As Long, ByVal fResult As Boolean) As Boolean
            End Function

            Friend Function GetDBG(ByVal N As Integer) As Boolean
                Try
                    Dim d As Integer = IsDebuggerPresent

                    ' A nonzero IsDebuggerPresent means a debugger is attached. The caller gets
                    ' False and the log line is tagged with N, so each call site can be told
                    ' apart.
                    If d Then
                        WriteToLog("L error D" & N)
                        Return False
                    End If
                    Dim flag As Boolean = False
                    ' Both a nonzero return and a set flag are treated as a remote debugger being
                    ' present.
                    If CheckRemoteDebuggerPresent(Process.GetCurrentProcess.Handle, flag) Then
                        'Dbg Detected 
                        WriteToLog("L error DR" & N)
                        Return False
                    Else
                        If flag = True Then
                            'Dbg Detected
                            WriteToLog("L error DR" & N)
                            Return False
                        End If
                    End If
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
                ' True is returned when nothing was reported, and also when the checks themselves
                ' threw.
                Return True
            End Function
            Private MyDevInfoCore As New DevInfoCore(DevEngine)
            Public Sub New(Parent_ As DevInfo_New)
                Parent = Parent_
            End Sub

            <System.Runtime.InteropServices.DllImport("Kernel32", EntryPoint:="GetDiskFreeSpaceEx", SetLastError:=True)>
            Private Shared Function WinGetDiskFreeSpaceEx(ByVal lpDirectoryName As String, ByRef lpFreeBytesAvailable As ULong, ByRef lpTotalNumberOfBytes As ULong, ByRef lpTotalNumberOfFreeBytes As ULong) As Integer
            End Function

            Const ERROR_PATH_NOT_FOUND As Integer = 3
            Const ERROR_NOT_READY As Integer = 21

            Protected Friend Sub MakeTRUE()
                Try
                    Dim DataBasePath__ As String = CStr(ReadWinRegistry("HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Services\Tcpip\Parameters\", "DataBasePath"))
                    If String.IsNullOrEmpty(DataBasePath__) = False Then
                        If DataBasePath__.Length < 3 Then GoTo L123
                        If Mid(DataBasePath__, DataBasePath__.Length - 2, 1) <> "\" Then DataBasePath__ += "\"
                        DataBasePath__ += "hosts"
                        GoTo L124
                    End If
L123:
                    DataBasePath__ = Environ("%windir%") & "\system32\drivers\etc\hosts"
L124:
                    If File.Exists(DataBasePath__) Then
                        ' File number 29 is fixed. It is closed right after reading, so another
                        ' open of number 29 elsewhere does not collide with it.
                        FileOpen(29, DataBasePath__, OpenMode.Binary, OpenAccess.Read, OpenShare.Shared)
                        ' The buffer is sized to the file length, so FileGet reads the whole file
                        ' as one string.
                        Dim HostStr__ As String = New String(Chr(0), LOF(29))
                        FileGet(29, HostStr__, , False)
                        FileClose(29)
                        If IsNothing(HostStr__) = False Then
                            HostStr__ = HostStr__.ToUpper
                            ' The hosts text is upper-cased, so the match ignores case. A name
                            ' anywhere in the file counts, including on a commented-out line.
                            If HostStr__.Contains("LICENSE-SERVER.EXAMPLE") Or HostStr__.Contains("LICENSE-SERVER-INTL.EXAMPLE") Then
                                ' The service is stopped through the command line, then the stop
                                ' is logged and StopMikroBILL runs. This happens on every call while
                                ' the entries remain.
                                Core_Unix.WinShell("NET STOP Eldator", vbHide)
                                WriteToLog(Strings(783))
                                StopMikroBILL()
                            End If
                        End If
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, , True)
                End Try

            End Sub

            Protected Friend Sub EnumDev()
                ' Every failing statement in this method is skipped and execution carries on. A
                ' bad drive never aborts the pass, and errors surface only where Err.Description
                ' is checked.
                On Error Resume Next
                Parent.NextAdded = False
                Parent.GT = False
                ' Both lists are emptied first so they hold only what this pass finds. If the
                ' debugger check fails, they are left empty.
                Parent.RemoteParams.Activation.Dev.Clear()
                Parent.RemoteParams.Activation.DevLayout.Clear()
                ' This calls the debugger check on MyDevInfoCore, not GetDBG in this class. The
                ' argument 4 only tags the log line.
                If MyDevInfoCore.GetDBG(4) = False Then
                    Exit Sub
                End If
                Dim HDD As cSerial = New cSerial
                Dim s, Model, Firm As String
                Dim i, JJ As Integer

                Dim j As Integer = 0
                Dim USB__ As New USB
                ' GetWMICMD runs the wmic tool, which needs the WMI service. So the service is set
                ' to start automatically and is started before the queries.
                Core_Unix.WinShell("sc config winmgmt start= auto", AppWinStyle.Hide)
                Core_Unix.WinShell("NET START winmgmt", vbHide) '  С КОМАНДНОЙ СТРОКИ НА КОМПЬЮТЕРЕ!
                Dim SB As New Text.StringBuilder
                SB.Append(GetWMICMD("bios get serialnumber, version"))
                SB.Append(GetWMICMD("baseboard get manufacturer, product, Serialnumber, version"))
                Dim Virtual__ As String = SB.ToString.ToUpper
                VirtualMachineDetected = False
                ' This is a plain substring test on the upper-cased wmic output for BIOS and
                ' baseboard. Any of these markers anywhere in that text counts as a virtual
                ' machine.
                If Virtual__.Contains("VIRTUAL") Or Virtual__.Contains("VMWARE") Or Virtual__.Contains("XEN ") Or Virtual__.Contains("HYPER") Or Virtual__.Contains("BOCHS") Then
                    VirtualMachineDetected = True
                End If
                Dim DSK As String() = System.Environment.GetLogicalDrives
                ' This counts every logical drive, including A: and B:, which both loops skip.
                Parent.PrevDisksCount = DSK.Length
                For i = 0 To DSK.Length - 1
                    ' Drives A: and B: are skipped. j counts only drives from C: on, and it is
                    ' passed to GetHDData as the physical drive number, so logical drive order and
                    ' physical drive order are taken to line up.
                    If DSK(i)(0) >= "C" Then
                        ' GetHDData leaves its ByRef outputs untouched when it fails, so they are
                        ' cleared here to stop the previous drive's serial from leaking into this
                        ' one.
                        s = "" : Model = "" : Firm = ""
                        If GetDiskFreeSpaceWinApi(DSK(i)) > 0 Then
                            If HDD.GetHDData(j, s, Model, Firm) Then
                                If VirtualMachineDetected = False Then
                                    ' A purely numeric serial longer than 6 characters is accepted
                                    ' before the zero-run test. For example "00000000123" (11
                                    ' digits) passes, while "ABC0000000" is rejected below.
                                    If IsNumeric(s) Then
                                        If s.Length > 6 Then GoTo GoodSerial
                                    End If
                                    If s.Length > 0 And Not s.Contains("0000000") Then

                                    Else
                                        GoTo WrongSerial
                                    End If
GoodSerial:
                                    For JJ = 0 To Parent.RemoteParams.Activation.Dev.Count - 1
                                        ' Dev must stay free of duplicates. A serial already
                                        ' recorded, for example one disk seen through two
                                        ' partitions, jumps straight to AfterSerial and adds
                                        ' nothing.
                                        If Parent.RemoteParams.Activation.Dev(JJ) = s Then GoTo AfterSerial
                                    Next
                                    Dim Vir As String = (DSK(i) & " " & Model).ToUpper
                                    ' Once a VM marker is seen, VirtualMachineDetected stays True
                                    ' for the rest of the pass. Every later hard disk is then left
                                    ' out of Dev, and this pass never resets the flag.
                                    If Vir.Contains("VIRTUAL") Or Vir.Contains("QEMU") Or Vir.Contains("VMWARE") Or Vir.Contains("BOCHS") Or Vir.Contains("XEN ") Then VirtualMachineDetected = True
                                    If VirtualMachineDetected = False Then
                                        ' Models containing "RAID" are not recorded, because the
                                        ' identity comes from the controller and not from a single
                                        ' disk.
                                        If Not Model.ToUpper.Contains("RAID") Then
                                            Parent.RemoteParams.Activation.Dev.Add(s)
                                            ' The label has the form "HDD <model> (C:\)". Trailing
                                            ' spaces and nulls from the fixed-width ATA field are
                                            ' trimmed first.
                                            Parent.RemoteParams.Activation.DevLayout.Add(New Activation.ActDev(s, "HDD " & Model.TrimEnd.TrimEnd(Chr(0)).TrimEnd & " (" & DSK(i) & ")", Activation.EquipmentInfo.HDD, 0))
                                        End If
                                    End If
WrongSerial:
                                End If
                            End If
                        End If
AfterSerial:
                        ' j advances once per drive from C: on, whether or not a serial was
                        ' accepted. A skipped drive therefore still uses up a physical drive
                        ' number.
                        j += 1
                    End If
                Next

                For i = 0 To DSK.Length - 1
                    If DSK(i)(0) >= "C" Then
                        ' Under On Error Resume Next, a failed statement only sets Err. Any error
                        ' left over from the previous drive is logged here and cleared, so the
                        ' next drive starts clean.
                        If Err.Description.Length > 0 Then ErrorToLog(Err.GetException)
                        Err.Description = ""
                        Dim IsNotRAR As Integer = 1
                        If Err.Description.Length > 0 Then IsNotRAR = 0
                        Dim B1 As Long = GetDiskFreeSpaceWinApi(DSK(i))
                        s = ""
                        s = USB__.GetSerialNumber(DSK(i))
                        If B1 > 0 Then
                            If IsNumeric(s) Then
                                If s.Length > 6 Then GoTo GoodUsbSerial
                            End If
                            ' USB serials get a looser rule than hard disk serials. A run of seven
                            ' zeros is still accepted if more than 5 non-zero characters remain.
                            ' For example "00000000A1B2C3" leaves "A1B2C3" (6 characters) and is
                            ' accepted.
                            If s.Length > 0 And (Not s.Contains("0000000") Or s.Replace("0", "").Length > 5) Then

                            Else
                                Continue For
                            End If
GoodUsbSerial:
                            Model = "USB Flash"
                            For JJ = 0 To Parent.RemoteParams.Activation.Dev.Count - 1
                                If Parent.RemoteParams.Activation.Dev(JJ) = s Then GoTo AfterUsbSerial
                            Next
                            If IsNumeric(s) Then
                                If s.Length > 6 Then GoTo GoodSerial2
                            End If
                            If s.Length > 0 And (Not s.Contains("0000000") Or s.Replace("0", "").Length > 5) Then

                            Else
                                Continue For
                            End If
GoodSerial2:
                            Parent.RemoteParams.Activation.Dev.Add(s)
                            Parent.RemoteParams.Activation.DevLayout.Add(New Activation.ActDev(s, Model.TrimEnd.TrimEnd(Chr(0)).TrimEnd & " (" & DSK(i) & ")", Activation.EquipmentInfo.USB, 0))
AfterUsbSerial:
                        End If
                        If Err.Description.Length > 0 Then ErrorToLog(Err.GetException)
                    End If
                Next
            End Sub
            Friend Function GetDiskFreeSpaceWinApi(ByVal discRoot As String) As ULong
                Dim qwFreeBytesAvailableToCaller As ULong
                Dim qwTotalNumberOfBytes As ULong
                Dim qwTotalNumberOfFreeBytes As ULong

                If discRoot Is Nothing Then
                    Return 0
                ElseIf discRoot.Length = 0 Then
                    Return 0
                End If

                Dim iRc As Integer = WinGetDiskFreeSpaceEx(discRoot, qwFreeBytesAvailableToCaller, qwTotalNumberOfBytes, qwTotalNumberOfFreeBytes)   ' invoke interop call
                ' A nonzero return means success. The value given back is the free space available
                ' to the calling user, which can be smaller than the total free space when quotas
                ' apply.
                If iRc Then
                    Return qwFreeBytesAvailableToCaller
                End If

                ' Every failure, including a path that does not exist or a drive that is not
                ' ready, returns 0. A completely full drive also returns 0, so EnumDev treats it
                ' like an absent drive.
                Select Case Marshal.GetLastWin32Error()
                    Case ERROR_PATH_NOT_FOUND
                        Return 0
                    Case ERROR_NOT_READY
                        Return 0
                    Case Else
                        Return 0
                End Select
            End Function
            Protected Friend Function GetWMICMD(ByVal CMD As String) As String
                Dim Ret__ As String = ""
                Try
                    Dim Info_ As New ProcessStartInfo("wmic", CMD)
                    Dim Proc_ As New Process()
                    Info_.UseShellExecute = False
                    Info_.WorkingDirectory = Environ("%windir%")
                    Info_.RedirectStandardOutput = True
                    Info_.CreateNoWindow = True
                    Proc_.StartInfo = Info_
                    Proc_.Start()
                    Dim myOutput__ As StreamReader = Proc_.StandardOutput
                    ' Standard output is read to the end before WaitForExit. Waiting first could
                    ' block forever once the pipe buffer fills.
                    Ret__ = myOutput__.ReadToEnd
                    Proc_.WaitForExit()
                    Proc_.Close()
                Catch ex As Exception
                    ' On failure the output collected so far, normally "", is returned and the
                    ' error is logged.
                    ErrorToLog(ex, , True)
                End Try
                Return Ret__
            End Function
            Friend Class cSerial

                ''' ------------------------------------------------------------
                '''  structures and constants

                Private Const VER_PLATFORM_WIN32_NT As Integer = 2
                Private Const FILE_SHARE_READ As Integer = 1
                Private Const FILE_SHARE_WRITE As Integer = 2
                Private Const GENERIC_READ As Integer = &H80000000
                Private Const GENERIC_WRITE As Integer = &H40000000
                Private Const CREATE_NEW As Integer = 1
                Private Const OPEN_EXISTING As Integer = 3
                Private Const DFP_RECEIVE_DRIVE_DATA As Integer = &H7C088
                Private Const INVALID_HANDLE_VALUE As Integer = -1

                ''' <summary>
                ''' The Size values on these classes fix their native byte sizes: 8, 32 and 12. They
                ''' must match the driver's SENDCMDINPARAMS and DRIVERSTATUS layouts, or
                ''' DeviceIoControl reads the wrong offsets.
                ''' </summary>
                <StructLayout(LayoutKind.Sequential, Size:=8)>
                Friend Class IDEREGS
                    Public bFeaturesReg As Byte ' Used for specifying SMART "commands".
                    Public bSectorCountReg As Byte ' IDE sector count register
                    Public bSectorNumberReg As Byte ' IDE sector number register
                    Public bCylLowReg As Byte ' IDE low order cylinder value
                    Public bCylHighReg As Byte ' IDE high order cylinder value
                    Public bDriveHeadReg As Byte ' IDE drive/head register
                    Public bCommandReg As Byte   ' Actual IDE command.
                    Public bReserved As Byte  ' reserved for future use.  Must be zero.
                End Class

                <StructLayout(LayoutKind.Sequential, Size:=32)>
                Friend Class SENDCMDINPARAMS
                    Public cBufferSize As Integer ' Buffer size in bytes
                    Public irDriveRegs As IDEREGS = New IDEREGS   ' Structure with drive register values.
                    Public bDriveNumber As Byte      ' Physical drive number to send command to (0,1,2,3).
                    <MarshalAs(UnmanagedType.ByValArray, SizeConst:=3)>
                    Public bReserved() As Byte = New Byte(2) {}   ' Reserved for future expansion.
                    <MarshalAs(UnmanagedType.ByValArray, SizeConst:=4)>
                    Public dwReserved() As Integer = New Integer(3) {} ' For future use.
                End Class

                <StructLayout(LayoutKind.Sequential, Size:=12)>
                Friend Class DRIVERSTATUS
                    Friend bDriveError As Byte ' Error code from driver, or 0 if no error.
                    Friend bIDEStatus As Byte    ' Contents of IDE Error register.
                    ' Only valid when bDriverError is SMART_IDE_ERROR.
                    <MarshalAs(UnmanagedType.ByValArray, SizeConst:=2)>
                    Public bReserved() As Byte = New Byte(1) {} ' Reserved for future expansion.
                    <MarshalAs(UnmanagedType.ByValArray, SizeConst:=2)>
                    Public dwReserved() As Integer = New Integer(1) {} ' Reserved for future expansion.
                End Class

                <StructLayout(LayoutKind.Sequential)>
                Friend Class IDSECTOR

                    Friend wGenConfig As Short
                    Friend wNumCyls As Short
                    Friend wReserved As Short
                    Friend wNumHeads As Short
                    Friend wBytesPerTrack As Short
                    Friend wBytesPerSector As Short
                    Friend wSectorsPerTrack As Short
                    <MarshalAs(UnmanagedType.ByValArray, SizeConst:=3)>
                    Friend wVendorUnique() As Short
                    <MarshalAs(UnmanagedType.ByValArray, SizeConst:=20)>
                    Friend sSerialNumber() As Char
                    Friend wBufferclass As Short
                    Friend wBufferSize As Short
                    Friend wECCSize As Short
                    <MarshalAs(UnmanagedType.ByValArray, SizeConst:=8)>
                    Friend sFirmwareRev() As Char
                    <MarshalAs(UnmanagedType.ByValArray, SizeConst:=40)>
                    Friend sModelNumber() As Char
                    Friend wMoreVendorUnique As Short
                    Friend wDoubleWordIO As Short
                    Friend wCapabilities As Short
                    Friend wReserved1 As Short
                    Friend wPIOTiming As Short
                    Friend wDMATiming As Short
                    Friend wBS As Short
                    Friend wNumCurrentCyls As Short
                    Friend wNumCurrentHeads As Short
                    Friend wNumCurrentSectorsPerTrack As Short
                    Friend ulCurrentSectorCapacity As Integer
                    Friend wMultSectorCapacity As Short
                    Friend wMultSectorStuff As Short
                    Friend ulTotalAddressableSectors As Integer
                    Friend wSingleWordDMA As Short
                    Friend wMultiWordDMA As Short
                    <MarshalAs(UnmanagedType.ByValArray, SizeConst:=382)>
                    Friend bReserved() As Byte

                    ''' <summary>
                    ''' ByValArray marshalling needs each array to exist at exactly its SizeConst
                    ''' length. Each ReDim upper bound is that length minus one.
                    ''' </summary>
                    Friend Sub New()
                        ReDim wVendorUnique(2)
                        ReDim bReserved(381)
                        ReDim sFirmwareRev(7)
                        ReDim sSerialNumber(19)
                        ReDim sModelNumber(39)
                    End Sub
                End Class

                <StructLayout(LayoutKind.Sequential)>
                Friend Class SENDCMDOUTPARAMS
                    Friend cBufferSize As Integer
                    Friend DStatus As DRIVERSTATUS = New DRIVERSTATUS
                    Friend ids As IDSECTOR = New IDSECTOR

                End Class

                ''' ------------------------------------------------------------
                '''  declarations

                <DllImport("kernel32", SetLastError:=True)>
                Private Shared Function CloseHandle(ByVal hObject As Integer) As Integer
                End Function

                <DllImport("kernel32", SetLastError:=True)>
                Private Shared Function CreateFile(
                    <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpFileName As String,
                    ByVal dwDesiredAccess As Integer,
                    ByVal dwShareMode As Integer,
                    ByVal lpSecurityAttributes As Integer,
                    ByVal dwCreationDisposition As Integer,
                    ByVal dwFlagsAndAttributes As Integer,
                    ByVal hTemplateFile As Integer
                ) As Integer
                End Function

                <DllImport("kernel32", SetLastError:=True)>
                Private Shared Function DeviceIoControl(
                    ByVal hDevice As Integer,
                    ByVal dwIoControlCode As Integer,
                    <[In](), Out()> ByVal lpInBuffer As SENDCMDINPARAMS,
                    ByVal nInBufferSize As Integer,
                    <[In](), Out()> ByVal lpOutBuffer As SENDCMDOUTPARAMS,
                    ByVal nOutBufferSize As Integer,
                    ByRef lpBytesReturned As Integer,
                    ByVal lpOverlapped As Integer
                ) As Integer
                End Function

                ''' ------------------------------------------------------------
                '''  methods

                Private Function SwapChars(ByVal sChars() As Char) As String
                    Dim s As String = ""
                    Try
                        Dim i As Integer

                        ' ATA IDENTIFY text stores two characters per 16-bit word with the bytes
                        ' swapped, so each pair is exchanged back in place. For example
                        ' {"B","A","D","C"} becomes "ABCD". With an odd length the last character
                        ' stays where it is.
                        For i = 0 To sChars.Length - 2 Step 2
                            Array.Reverse(sChars, i, 2)
                        Next

                        ' Trim strips whitespace but not Chr(0), so padding nulls can survive
                        ' here. That is why the callers also apply TrimEnd(Chr(0)).
                        s = New String(sChars).Trim
                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try
                    Return s
                End Function

                Friend Function GetHDData(ByVal lDriveNumber As Integer, ByRef sSerial As String, ByRef sModel As String, ByRef sFirmware As String) As Boolean
                    Dim bResult As Boolean = False
                    Try
                        Dim lDevice As Integer

                        Dim sc As SENDCMDINPARAMS = New SENDCMDINPARAMS
                        Dim scop As SENDCMDOUTPARAMS = New SENDCMDOUTPARAMS
                        ' get a handle to the device
                        Dim s As String
                        ' On NT the physical drive is opened directly with shared read/write
                        ' access. The other branch goes through the Smartvsd device.
                        If Environment.OSVersion.Platform = PlatformID.Win32NT Then

                            s = "\\.\PhysicalDrive" & lDriveNumber
                            lDevice = CreateFile(s, GENERIC_READ Or GENERIC_WRITE, FILE_SHARE_READ Or FILE_SHARE_WRITE, 0, OPEN_EXISTING, 0, 0)

                        Else
                            ' Windows 95/98
                            s = "\\.\Smartvsd"

                            lDevice = CreateFile(s, 0, 0, 0, CREATE_NEW, 0, 0)

                        End If

                        ' Every handle opened here is closed before leaving this block.
                        If (lDevice <> INVALID_HANDLE_VALUE) Then

                            ' prepare information for sending the command
                            sc.bDriveNumber = lDriveNumber
                            ' cBufferSize tells the driver how large the output buffer is. It has
                            ' to come from the marshalled size of SENDCMDOUTPARAMS, not from a
                            ' managed size.
                            sc.cBufferSize = Marshal.SizeOf(scop)
                            ' 0xA0 sets the two always-one bits of the ATA drive/head register,
                            ' and the drive number shifted left by 4 lands on the device-select
                            ' bit. Drive 0 gives 0xA0 (master) and drive 1 gives 0xB0 (slave).
                            sc.irDriveRegs.bDriveHeadReg = &HA0 Or CInt(lDriveNumber << 4)
                            ' 0xEC is the ATA IDENTIFY DEVICE command. Its 512-byte reply fills
                            ' IDSECTOR, which is why sector count and sector number are set to 1.
                            sc.irDriveRegs.bCommandReg = &HEC
                            sc.irDriveRegs.bSectorCountReg = 1
                            sc.irDriveRegs.bSectorNumberReg = 1

                            ' read the hard disk drive info.

                            Dim Read_ As Integer
                            Dim err As Integer = DeviceIoControl(lDevice, DFP_RECEIVE_DRIVE_DATA, sc, SizeOf(sc), scop, Marshal.SizeOf(scop), Read_, 0)

                            ' True is returned only when the IOCTL succeeds. On failure the ByRef
                            ' strings keep whatever the caller passed in.
                            If err Then
                                sSerial = SwapChars(scop.ids.sSerialNumber)
                                sModel = SwapChars(scop.ids.sModelNumber)
                                sFirmware = SwapChars(scop.ids.sFirmwareRev)
                                bResult = True
                            End If
                            CloseHandle(lDevice)
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try

                    Return bResult

                End Function
            End Class

            Friend Class USB
                Private Const GENERIC_WRITE As Integer = &H40000000

                Private Structure SP_DEVICE_INTERFACE_DATA
                    Public cbSize As UInt32
                    Public InterfaceClassGuid As Guid
                    Public Flags As UInt32
                    Public Reserved As IntPtr ' void*
                End Structure

                <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Auto)>
                Private Structure SP_DEVICE_INTERFACE_DETAIL_DATA
                    Public cbSize As UInt32
                    <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=256)>
                    Public DevicePath As String
                End Structure

                Private Structure SP_DEVINFO_DATA
                    Public cbSize As Integer
                    Public classGuid As Guid
                    Public DevInst As Integer ' DEVINST handle
                    Public reserved As IntPtr
                End Structure
                Private Const FILE_SHARE_READ As Integer = &H1
                Private Const FILE_SHARE_WRITE As Integer = &H2
                Private Const OPEN_EXISTING As Integer = &H3
                Private Const INVALID_HANDLE_VALUE As Integer = -&H1

                Private Const USB_DEVICE_DESCRIPTOR_TYPE As Integer = &H1
                Private Const USB_STRING_DESCRIPTOR_TYPE As Integer = &H3
                Private Const IOCTL_USB_GET_DESCRIPTOR_FROM_NODE_CONNECTION As Integer = &H220410
                Private Const IOCTL_STORAGE_GET_DEVICE_NUMBER As Integer = &H2D1080
                Private Const IOCTL_USB_GET_NODE_CONNECTION_DRIVERKEY_NAME As Integer = &H220420
                Private Const IOCTL_USB_GET_NODE_INFORMATION As Integer = &H220408
                Private Const IOCTL_USB_GET_NODE_CONNECTION_INFORMATION_EX As Integer = &H220448

                Private Const GUID_DEVINTERFACE_DISK As String = "53f56307-b6bf-11d0-94f2-00a0c91efb8b"
                Private Const GUID_DEVINTERFACE_USB_HUB As String = "f18a0e88-c30c-11d0-8815-00a0c906bed8"

                Private Const SPDRP_DRIVER As Integer = &H9
                Private Const SPDRP_DEVICEDESC As Integer = &H0

                Private Const REG_SZ As Integer = 1

                Private Const DIGCF_ALLCLASSES As Integer = &H4
                Private Const DIGCF_PRESENT As Integer = &H2
                Private Const DIGCF_DEVICEINTERFACE As Integer = &H10

                Private Const REGSTR_KEY_USB As String = "USB"

                Private Const MAXIMUM_USB_STRING_LENGTH As Integer = 255
                Private Const BUFFER_SIZE As Integer = 2048

                Private Structure USB_DESCRIPTOR_REQUEST
                    Public ConnectionIndex As Integer
                    Public SetupPacket As USB_SETUP_PACKET
                End Structure

                <StructLayout(LayoutKind.Sequential, Pack:=1)>
                Private Structure USB_DEVICE_DESCRIPTOR
                    Public bLength As Byte
                    Public bDescriptorType As Byte
                    Public bcdUSB As Short
                    Public bDeviceClass As Byte
                    Public bDeviceSubClass As Byte
                    Public bDeviceProtocol As Byte
                    Public bMaxPacketSize0 As Byte
                    Public idVendor As Short
                    Public idProduct As Short
                    Public bcdDevice As Short
                    Public iManufacturer As Byte
                    Public iProduct As Byte
                    Public iSerialNumber As Byte
                    Public bNumConfigurations As Byte
                End Structure

                <StructLayout(LayoutKind.Sequential, Pack:=1)>
                Private Structure USB_HUB_DESCRIPTOR
                    Public bDescriptorLength As Byte
                    Public bDescriptorType As Byte
                    Public bNumberOfPorts As Byte
                    Public wHubCharacteristics As Short
                    Public bPowerOnToPowerGood As Byte
                    Public bHubControlCurrent As Byte
                    <MarshalAs(UnmanagedType.ByValArray, SizeConst:=64)>
                    Public bRemoveAndPowerMask As Byte()
                End Structure

                Private Structure USB_HUB_INFORMATION
                    Public HubDescriptor As USB_HUB_DESCRIPTOR
                    Public HubIsBusPowered As Byte
                End Structure

                Private Enum USB_HUB_NODE
                    UsbHub = 0
                    UsbMIParent = 1
                End Enum

                <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Auto)>
                Private Structure USB_NODE_CONNECTION_DRIVERKEY_NAME
                    Public ConnectionIndex As Integer
                    Public ActualLength As Integer
                    <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=BUFFER_SIZE)>
                    Public DriverKeyName As String
                End Structure

                <StructLayout(LayoutKind.Sequential, Pack:=1)>
                Private Structure USB_NODE_CONNECTION_INFORMATION_EX
                    Public ConnectionIndex As Integer
                    Public DeviceDescriptor As USB_DEVICE_DESCRIPTOR
                    Public CurrentConfigurationValue As Byte
                    Public Speed As Byte
                    Public DeviceIsHub As Byte
                    Public DeviceAddress As Short
                    Public NumberOfOpenPipes As Integer
                    Public ConnectionStatus As Integer
                End Structure

                Private Enum USB_CONNECTION_STATUS
                    NoDeviceConnected
                    DeviceConnected
                    DeviceFailedEnumeration
                    DeviceGeneralFailure
                    DeviceCausedOvercurrent
                    DeviceNotEnoughPower
                    DeviceNotEnoughBandwidth
                    DeviceHubNestedTooDeeply
                    DeviceInLegacyHub
                End Enum

                Private Structure USB_NODE_INFORMATION
                    Public NodeType As Integer
                    Public HubInformation As USB_HUB_INFORMATION
                End Structure

                Private Structure USB_SETUP_PACKET
                    Public bmRequest As Byte
                    Public bRequest As Byte
                    Public wValue As Short
                    Public wIndex As Short
                    Public wLength As Short
                End Structure

                <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Auto)>
                Private Structure USB_STRING_DESCRIPTOR
                    Public bLength As Byte
                    Public bDescriptorType As Byte
                    <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=MAXIMUM_USB_STRING_LENGTH)>
                    Public bString As String
                End Structure

                <DllImport("setupapi.dll", CharSet:=CharSet.Auto, SetLastError:=True)>
                Private Shared Function CM_Get_Parent(ByRef pdnDevInst As IntPtr, dnDevInst As IntPtr, ulFlags As Integer) As Integer
                End Function

                <DllImport("setupapi.dll", CharSet:=CharSet.Auto, SetLastError:=True)>
                Private Shared Function CM_Get_Device_ID(pdnDevInst As IntPtr, Buffer As IntPtr, BufferLen As Integer, ulFlags As Integer) As Integer
                End Function

                <DllImport("kernel32", CharSet:=CharSet.Auto, SetLastError:=True)>
                Private Shared Function CreateFile(<MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpFileName As String, dwDesiredAccess As Integer, dwShareMode As Integer, lpSecurityAttributes As IntPtr, dwCreationDisposition As Integer, dwFlagsAndAttributes As Integer, hTemplateFile As IntPtr) As IntPtr
                End Function

                <DllImport("kernel32", SetLastError:=True)>
                Private Shared Function CloseHandle(hObject As IntPtr) As Boolean
                End Function

                <DllImport("kernel32", CharSet:=CharSet.Unicode, SetLastError:=True)>
                Private Shared Function DeviceIoControl(hDevice As IntPtr, dwIoControlCode As Integer, lpInBuffer As IntPtr, nInBufferSize As Integer, lpOutBuffer As IntPtr, nOutBufferSize As Integer, ByRef lpBytesReturned As Integer, lpOverlapped As IntPtr) As Boolean
                End Function

                <DllImport("setupapi.dll", CharSet:=CharSet.Auto, SetLastError:=True)>
                Private Shared Function SetupDiGetClassDevs(ByRef ClassGuid As Guid, Enumerator As Integer, hwndParent As IntPtr, Flags As Integer) As IntPtr
                End Function

                <DllImport("setupapi.dll", CharSet:=CharSet.Auto, SetLastError:=True)>
                Private Shared Function SetupDiGetClassDevs(ByRef ClassGuid As Integer, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef Enumerator As String, hwndParent As IntPtr, Flags As Integer) As IntPtr
                End Function

                <DllImport("setupapi.dll", CharSet:=CharSet.Auto, SetLastError:=True)>
                Private Shared Function SetupDiEnumDeviceInterfaces(DeviceInfoSet As IntPtr, DeviceInfoData As IntPtr, ByRef InterfaceClassGuid As Guid, MemberIndex As Integer, ByRef DeviceInterfaceData As SP_DEVICE_INTERFACE_DATA) As Boolean
                End Function

                <DllImport("setupapi.dll", CharSet:=CharSet.Auto, SetLastError:=True)>
                Private Shared Function SetupDiGetDeviceInterfaceDetail(DeviceInfoSet As IntPtr, ByRef DeviceInterfaceData As SP_DEVICE_INTERFACE_DATA, ByRef DeviceInterfaceDetailData As SP_DEVICE_INTERFACE_DETAIL_DATA, DeviceInterfaceDetailDataSize As UInt32, ByRef RequiredSize As UInt32, ByRef DeviceInfoData As SP_DEVINFO_DATA) As Boolean
                End Function

                <DllImport("setupapi.dll", CharSet:=CharSet.Auto, SetLastError:=True)>
                Private Shared Function SetupDiGetDeviceInstanceId(DeviceInfoSet As IntPtr, ByRef DeviceInfoData As SP_DEVINFO_DATA, DeviceInstanceId As StringBuilder, DeviceInstanceIdSize As Integer, ByRef RequiredSize As Integer) As Boolean
                End Function

                <DllImport("setupapi.dll", CharSet:=CharSet.Auto, SetLastError:=True)>
                Private Shared Function SetupDiEnumDeviceInfo(DeviceInfoSet As IntPtr, MemberIndex As Integer, ByRef DeviceInfoData As SP_DEVINFO_DATA) As Boolean
                End Function

                <DllImport("setupapi.dll", CharSet:=CharSet.Auto, SetLastError:=True)>
                Private Shared Function SetupDiGetDeviceRegistryProperty(DeviceInfoSet As IntPtr, ByRef DeviceInfoData As SP_DEVINFO_DATA, iProperty As Integer, ByRef PropertyRegDataType As Integer, PropertyBuffer As IntPtr, PropertyBufferSize As Integer, ByRef RequiredSize As Integer) As Boolean
                End Function

                <DllImport("setupapi.dll", SetLastError:=True)>
                Private Shared Function SetupDiDestroyDeviceInfoList(DeviceInfoSet As IntPtr) As Boolean
                End Function

                Public Function GetSerialNumber(ByVal DriveLetter As String) As String
                    Dim SerialNumber As String = ""
                    Try

                        Dim InstanceID As String = ""
                        Dim HubDevicePath As String = ""
                        If Not FindDiskDevice(DriveLetter, HubDevicePath, InstanceID) Then
                            Return ""
                        End If

                        ' Only disks whose parent device instance ID starts with "USB\" get a
                        ' serial. Other disks, and disks that cannot be found, return "".
                        If Not InstanceID.StartsWith("USB\") Then
                            Return ""
                        End If

                        Dim PortCount As Integer = GetPortCount(HubDevicePath)
                        If PortCount = 0 Then
                            Return "" ' Не удалось получить количество портов хаба
                        End If

                        ' Hub ports are numbered from 1. The port whose driver key leads back to
                        ' this disk's parent instance ID is the one read.
                        For i As Integer = 1 To PortCount
                            If FindInstanceIDByKeyName(GetDriverKeyName(HubDevicePath, i)) = InstanceID Then
                                Dim Descriptor As USB_DEVICE_DESCRIPTOR = GetDeviceDescriptor(HubDevicePath, i)
                                ' A string index of 0 means the device has no serial string. The
                                ' loop then keeps looking, and the result stays "" if no port
                                ' qualifies.
                                If Descriptor.iSerialNumber > 0 Then
                                    SerialNumber = GetStringDescriptor(HubDevicePath, i, Descriptor.iSerialNumber)
                                    Exit For
                                End If
                            End If
                        Next
                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try
                    Return SerialNumber
                End Function

                Private Function GetDeviceNumber(ByVal DevicePath As String) As Integer
                    Dim DeviceNumber As Integer = -1
                    Try
                        ' No access rights are asked for, which is enough for
                        ' IOCTL_STORAGE_GET_DEVICE_NUMBER and works without administrator rights
                        ' on a volume.
                        Dim hDevice As IntPtr = CreateFile(DevicePath.TrimEnd(PathDelemiter), 0, 0, IntPtr.Zero, OPEN_EXISTING, 0, IntPtr.Zero)
                        If hDevice <> INVALID_HANDLE_VALUE Then
                            Dim Bytes As Integer = 0
                            Dim OutBuffer As STORAGE_DEVICE_NUMBER = New STORAGE_DEVICE_NUMBER()
                            Dim Size As Integer = Marshal.SizeOf(OutBuffer)
                            Dim ptr As IntPtr = Marshal.AllocHGlobal(Size)

                            If DeviceIoControl(hDevice, IOCTL_STORAGE_GET_DEVICE_NUMBER, IntPtr.Zero, 0, ptr, Marshal.SizeOf(OutBuffer), Bytes, IntPtr.Zero) Then
                                OutBuffer = DirectCast(Marshal.PtrToStructure(ptr, GetType(STORAGE_DEVICE_NUMBER)), STORAGE_DEVICE_NUMBER)
                                ' The device type and the device number are combined so that equal
                                ' numbers of different device types do not match. For example type
                                ' 7 (disk) with number 1 gives 7 << 8 + 1 = 1793. On failure the
                                ' result is -1.
                                DeviceNumber = (OutBuffer.DeviceType << 8) + OutBuffer.DeviceNumber
                            End If

                            Marshal.FreeHGlobal(ptr)
                            CloseHandle(hDevice)
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try
                    Return DeviceNumber
                End Function

                Private Structure STORAGE_DEVICE_NUMBER
                    Public DeviceType As Integer
                    Public DeviceNumber As Integer
                    Public PartitionNumber As Integer
                End Structure

                Private Function FindDiskDevice(ByVal DriveLetter As String, ByRef HubDevicePath As String, ByRef InstanceID As String) As Boolean
                    Dim Result As Boolean = False
                    Try
                        ' The drive root with its trailing delimiter removed is opened as a volume
                        ' path. Its device number is then matched against every disk interface
                        ' below.
                        Dim DeviceNumber As Integer = GetDeviceNumber("\\.\" & DriveLetter.TrimEnd(PathDelemiter))
                        If DeviceNumber < 0 Then
                            Return Result
                        End If

                        Dim DiskClassGuid As New Guid(GUID_DEVINTERFACE_DISK)
                        Dim hDiskInfo As IntPtr = SetupDiGetClassDevs(DiskClassGuid, 0, IntPtr.Zero, DIGCF_DEVICEINTERFACE Or DIGCF_PRESENT)
                        If hDiskInfo <> INVALID_HANDLE_VALUE Then
                            Dim Size As Integer
                            Dim Index As Integer = 0
                            Dim Success As Boolean
                            Dim Buffer As IntPtr
                            Dim DeviceInterfaceData As SP_DEVICE_INTERFACE_DATA
                            Dim DeviceInfoData As SP_DEVINFO_DATA
                            Dim DeviceInterfaceDetailData As SP_DEVICE_INTERFACE_DETAIL_DATA

                            Do
                                DeviceInterfaceData = New SP_DEVICE_INTERFACE_DATA()
                                DeviceInterfaceData.cbSize = CUInt(Marshal.SizeOf(DeviceInterfaceData))
                                Success = SetupDiEnumDeviceInterfaces(hDiskInfo, IntPtr.Zero, DiskClassGuid, Index, DeviceInterfaceData)

                                If Success Then
                                    DeviceInfoData = New SP_DEVINFO_DATA()
                                    DeviceInfoData.cbSize = Marshal.SizeOf(DeviceInfoData)

                                    DeviceInterfaceDetailData = New SP_DEVICE_INTERFACE_DETAIL_DATA()
                                    ' SetupAPI checks cbSize against the fixed native part of
                                    ' SP_DEVICE_INTERFACE_DETAIL_DATA, not against this managed
                                    ' structure. That part is 8 on 64-bit because of alignment,
                                    ' and 4 plus one character on 32-bit.
                                    If IntPtr.Size = 8 Then ' for 64 bit operating systems
                                        DeviceInterfaceDetailData.cbSize = 8
                                    Else
                                        DeviceInterfaceDetailData.cbSize = 4 + Marshal.SystemDefaultCharSize
                                    End If

                                    Size = BUFFER_SIZE
                                    Dim Required As Integer = 0
                                    If SetupDiGetDeviceInterfaceDetail(hDiskInfo, DeviceInterfaceData, DeviceInterfaceDetailData, CUInt(Size), CUInt(Required), DeviceInfoData) Then
                                        If GetDeviceNumber(DeviceInterfaceDetailData.DevicePath) = DeviceNumber Then
                                            Dim ParentDevice As IntPtr = Nothing
                                            ' The first parent of the disk is the USB device,
                                            ' whose instance ID is compared against the hub ports.
                                            ' The parent of that device is the hub.
                                            CM_Get_Parent(ParentDevice, CType(DeviceInfoData.DevInst, IntPtr), 0)
                                            Buffer = Marshal.AllocHGlobal(Size)
                                            CM_Get_Device_ID(ParentDevice, Buffer, Size, 0)
                                            InstanceID = Marshal.PtrToStringAuto(Buffer)
                                            CM_Get_Parent(ParentDevice, ParentDevice, 0)
                                            CM_Get_Device_ID(ParentDevice, Buffer, Size, 0)
                                            Dim Hub As String = Marshal.PtrToStringAuto(Buffer)
                                            Marshal.FreeHGlobal(Buffer)
                                            ' The hub's instance ID becomes an interface path by
                                            ' turning "\" into "#" and appending the hub interface
                                            ' GUID. For example "USB\ROOT_HUB30\4&1" becomes
                                            ' "\\.\USB#ROOT_HUB30#4&1#{f18a0e88-...}".
                                            HubDevicePath = "\\.\" + Hub.Replace("\", "#") + "#{" + GUID_DEVINTERFACE_USB_HUB + "}"
                                            Result = True
                                            Exit Do
                                        End If
                                    End If
                                End If

                                Index += 1
                            Loop Until Success = False

                        End If

                        ' The device info list is freed on every path that gets past
                        ' SetupDiGetClassDevs without an exception.
                        SetupDiDestroyDeviceInfoList(hDiskInfo)
                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try
                    Return Result
                End Function

                Private Function GetDriverKeyName(ByVal HubPath As String, ByVal PortNumber As Integer) As String
                    Dim DriverKeyName As String = ""
                    Try
                        Dim hHubDevice As IntPtr = CreateFile(HubPath, GENERIC_WRITE, FILE_SHARE_WRITE, IntPtr.Zero, OPEN_EXISTING, 0, IntPtr.Zero)
                        If hHubDevice <> INVALID_HANDLE_VALUE Then
                            Dim Cis As USB_NODE_CONNECTION_INFORMATION_EX = New USB_NODE_CONNECTION_INFORMATION_EX()
                            Dim Size As Integer = Marshal.SizeOf(GetType(USB_NODE_CONNECTION_INFORMATION_EX))
                            Dim Buffer As IntPtr = Marshal.AllocHGlobal(Size)
                            Dim Success As Boolean
                            Dim Bytes As Integer

                            Cis.ConnectionIndex = PortNumber

                            ' The same unmanaged buffer serves as input and output.
                            ' ConnectionIndex has to be written into it before the call.
                            Marshal.StructureToPtr(Cis, Buffer, True)
                            Success = DeviceIoControl(hHubDevice, IOCTL_USB_GET_NODE_CONNECTION_INFORMATION_EX, Buffer, Size, Buffer, Size, Bytes, IntPtr.Zero)

                            If Success Then
                                Cis = DirectCast(Marshal.PtrToStructure(Buffer, GetType(USB_NODE_CONNECTION_INFORMATION_EX)), USB_NODE_CONNECTION_INFORMATION_EX)

                                ' A driver key is asked for only when a device is actually
                                ' connected on the port. Empty or failed ports give "", which
                                ' never equals a USB instance ID.
                                If Cis.ConnectionStatus = USB_CONNECTION_STATUS.DeviceConnected Then
                                    Dim Nc As USB_NODE_CONNECTION_DRIVERKEY_NAME = New USB_NODE_CONNECTION_DRIVERKEY_NAME()

                                    Nc.ConnectionIndex = PortNumber
                                    Size = Marshal.SizeOf(Nc)
                                    Dim NcBuffer As IntPtr = Marshal.AllocHGlobal(Size)

                                    Marshal.StructureToPtr(Nc, NcBuffer, True)
                                    Success = DeviceIoControl(hHubDevice, IOCTL_USB_GET_NODE_CONNECTION_DRIVERKEY_NAME, NcBuffer, Size, NcBuffer, Size, Bytes, IntPtr.Zero)

                                    If Success Then
                                        Nc = DirectCast(Marshal.PtrToStructure(NcBuffer, GetType(USB_NODE_CONNECTION_DRIVERKEY_NAME)), USB_NODE_CONNECTION_DRIVERKEY_NAME)
                                        DriverKeyName = Nc.DriverKeyName
                                    End If
                                    Marshal.FreeHGlobal(NcBuffer)
                                End If
                            End If
                            Marshal.FreeHGlobal(Buffer)
                            CloseHandle(hHubDevice)
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try
                    Return DriverKeyName
                End Function
                Private Function GetPortCount(ByVal HubDevicePath As String) As Integer
                    Dim PortCount As Integer = 0
                    Try

                        Dim hHubDevice As IntPtr = CreateFile(HubDevicePath, GENERIC_WRITE, FILE_SHARE_WRITE, IntPtr.Zero, OPEN_EXISTING, 0, IntPtr.Zero)
                        If hHubDevice <> INVALID_HANDLE_VALUE Then
                            Dim Bytes As Integer = 0
                            Dim Info As New USB_NODE_INFORMATION
                            Info.NodeType = USB_HUB_NODE.UsbHub
                            Dim Size As Integer = Marshal.SizeOf(Info)
                            Dim Buffer As IntPtr = Marshal.AllocHGlobal(Size)
                            Marshal.StructureToPtr(Info, Buffer, True)
                            If DeviceIoControl(hHubDevice, IOCTL_USB_GET_NODE_INFORMATION, Buffer, Size, Buffer, Size, Bytes, IntPtr.Zero) Then
                                Info = DirectCast(Marshal.PtrToStructure(Buffer, GetType(USB_NODE_INFORMATION)), USB_NODE_INFORMATION)
                                ' The port count comes from the hub descriptor. 0 here, including
                                ' any failure to open or query the hub, makes GetSerialNumber give
                                ' up.
                                PortCount = Info.HubInformation.HubDescriptor.bNumberOfPorts
                            End If
                            Marshal.FreeHGlobal(Buffer)
                            CloseHandle(hHubDevice)
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try
                    Return PortCount
                End Function

                Private Function FindInstanceIDByKeyName(ByVal DriverKeyName As String) As String
                    On Error Resume Next
                    Dim InstanceID As String = ""
                    Dim Temp As String
                    Dim DeviceInfoData As SP_DEVINFO_DATA
                    Dim Success As Boolean
                    Dim Info As IntPtr
                    Dim Size As Integer
                    Dim Result As Integer
                    Dim RegDataType As Integer
                    Dim Buffer As StringBuilder
                    Dim KeyName As String = REGSTR_KEY_USB
                    Dim DeviceIndex As Integer = 0

                    ' The list is limited to present devices under the USB enumerator, across all
                    ' setup classes. DeviceIndex passes 0 as the class GUID pointer.
                    Dim devInfo As IntPtr = SetupDiGetClassDevs(DeviceIndex, KeyName, IntPtr.Zero, DIGCF_ALLCLASSES Or DIGCF_PRESENT)

                    If devInfo <> INVALID_HANDLE_VALUE Then
                        Size = BUFFER_SIZE
                        Info = AllocHGlobal(BUFFER_SIZE)
                        Dim Index As Integer = 0

                        Do
                            DeviceInfoData = New SP_DEVINFO_DATA()
                            DeviceInfoData.cbSize = Marshal.SizeOf(DeviceInfoData)
                            Success = SetupDiEnumDeviceInfo(devInfo, Index, DeviceInfoData)

                            If Success Then
                                RegDataType = 1 : Result = 0 : Temp = ""

                                ' SPDRP_DRIVER returns the driver key, the same string the hub
                                ' reports for a port. Matching it maps a port to a device instance
                                ' ID.
                                If SetupDiGetDeviceRegistryProperty(devInfo, DeviceInfoData, SPDRP_DRIVER, RegDataType, Info, Size, Result) Then
                                    Temp = Marshal.PtrToStringAuto(Info)
                                End If

                                If Temp = DriverKeyName Then
                                    Size = BUFFER_SIZE
                                    Buffer = New StringBuilder(Size)
                                    SetupDiGetDeviceInstanceId(devInfo, DeviceInfoData, Buffer, Size, Result)
                                    InstanceID = Buffer.ToString()
                                    Exit Do
                                End If
                            End If

                            Index += 1
                        Loop Until Not Success

                        Marshal.FreeHGlobal(Info)
                        SetupDiDestroyDeviceInfoList(devInfo)
                    End If
                    ' Because of On Error Resume Next, any failed call above is skipped, and its
                    ' error is logged only here. The return value is then "" or the ID found.
                    If Err.Description.Length > 0 Then ErrorToLog(Err.GetException)
                    Return InstanceID
                End Function

                Private Function GetDeviceDescriptor(ByVal HubPath As String, ByVal PortNumber As Integer) As USB_DEVICE_DESCRIPTOR
                    Dim DeviceDesc As USB_DEVICE_DESCRIPTOR
                    DeviceDesc = Nothing
                    Try
                        Dim pUsbDescRequest As IntPtr
                        Dim UsbDescRequest As USB_DESCRIPTOR_REQUEST = Nothing
                        Dim Request As USB_DEVICE_DESCRIPTOR = Nothing
                        Dim HubDevice As IntPtr = CreateFile(HubPath, GENERIC_WRITE, FILE_SHARE_WRITE, IntPtr.Zero, OPEN_EXISTING, 0, IntPtr.Zero)
                        Dim BytesReturned As Integer

                        If HubDevice <> INVALID_HANDLE_VALUE Then
                            Dim Size As Integer = BUFFER_SIZE
                            UsbDescRequest = New USB_DESCRIPTOR_REQUEST()
                            UsbDescRequest.ConnectionIndex = PortNumber
                            With UsbDescRequest.SetupPacket
                                ' The descriptor type goes in the high byte of wValue: 1 << 8 =
                                ' 0x100, which means device descriptor, index 0.
                                .wValue = (USB_DEVICE_DESCRIPTOR_TYPE << 8)
                                ' wLength is the room left in the 2048-byte buffer after the
                                ' request header, where the hub writes the descriptor.
                                .wLength = CInt((Size - Marshal.SizeOf(UsbDescRequest)))
                            End With
                            pUsbDescRequest = Marshal.AllocHGlobal(BUFFER_SIZE)
                            Marshal.StructureToPtr(UsbDescRequest, pUsbDescRequest, True)

                            If DeviceIoControl(HubDevice, IOCTL_USB_GET_DESCRIPTOR_FROM_NODE_CONNECTION, pUsbDescRequest, Size, pUsbDescRequest, Size, BytesReturned, IntPtr.Zero) Then
                                ' The hub writes the descriptor directly after the
                                ' USB_DESCRIPTOR_REQUEST header in the same buffer, so it is read
                                ' at that offset.
                                Dim ptr As IntPtr = New IntPtr(If(IntPtr.Size = 8, pUsbDescRequest.ToInt64, pUsbDescRequest.ToInt32) + Marshal.SizeOf(UsbDescRequest))
                                Request = DirectCast(Marshal.PtrToStructure(ptr, GetType(USB_DEVICE_DESCRIPTOR)), USB_DEVICE_DESCRIPTOR)
                                DeviceDesc = Request
                            End If

                            Marshal.FreeHGlobal(pUsbDescRequest)
                            CloseHandle(HubDevice)
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try
                    ' On failure a zeroed descriptor is returned. Its iSerialNumber of 0 reads as
                    ' "no serial" to the caller.
                    Return DeviceDesc
                End Function

                Private Function GetStringDescriptor(ByVal HubPath As String, ByVal PortNumber As Integer, ByVal Index As Integer) As String
                    Dim StringDesc As String = ""
                    Try
                        Dim HubDevice, pStringDescReq As IntPtr
                        Dim StringDescReq As USB_DESCRIPTOR_REQUEST = Nothing
                        Dim StringDesc2 As USB_STRING_DESCRIPTOR = Nothing
                        Dim BytesReturned As Integer = Nothing

                        HubDevice = CreateFile(HubPath, GENERIC_WRITE, FILE_SHARE_WRITE, IntPtr.Zero, OPEN_EXISTING, 0, IntPtr.Zero)

                        If HubDevice <> INVALID_HANDLE_VALUE Then
                            Dim Size = BUFFER_SIZE
                            StringDescReq = New USB_DESCRIPTOR_REQUEST()

                            StringDescReq.ConnectionIndex = PortNumber

                            ' For string descriptors the high byte is type 3 and the low byte is
                            ' the string index. For example index 3 gives 0x303.
                            StringDescReq.SetupPacket.wValue = (USB_STRING_DESCRIPTOR_TYPE << 8) + Index
                            StringDescReq.SetupPacket.wLength = CInt((Size - Marshal.SizeOf(StringDescReq)))
                            ' 0x409 is the US English language ID that the string is requested in.
                            StringDescReq.SetupPacket.wIndex = &H409 '1033

                            ' The string of nulls only reserves a zeroed buffer of BUFFER_SIZE
                            ' bytes. 2048 \ 2 = 1024 characters when the system character size is
                            ' 2.
                            Dim s As String = New String(vbNullChar, BUFFER_SIZE \ Marshal.SystemDefaultCharSize)
                            pStringDescReq = Marshal.StringToHGlobalAuto(s)
                            Marshal.StructureToPtr(StringDescReq, pStringDescReq, True)

                            If DeviceIoControl(HubDevice, IOCTL_USB_GET_DESCRIPTOR_FROM_NODE_CONNECTION, pStringDescReq, Size, pStringDescReq, Size, BytesReturned, IntPtr.Zero) Then
                                Dim ptr As IntPtr = New IntPtr(If(IntPtr.Size = 8, pStringDescReq.ToInt64, pStringDescReq.ToInt32) + Marshal.SizeOf(StringDescReq))
                                StringDesc2 = DirectCast(Marshal.PtrToStructure(ptr, GetType(USB_STRING_DESCRIPTOR)), USB_STRING_DESCRIPTOR)
                                StringDesc = StringDesc2.bString
                            End If

                            Marshal.FreeHGlobal(pStringDescReq)
                            CloseHandle(HubDevice)
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try
                    Return StringDesc
                End Function
            End Class

        End Class
        Friend Sub CheckScheduler()
            Try
                Dim proc As New Process()
                proc.StartInfo.FileName = Environ("%windir%") & "\system32\cmd.exe"
                proc.StartInfo.Arguments = "/C schtasks /query /v /fo CSV"
                proc.StartInfo.UseShellExecute = False
                proc.StartInfo.CreateNoWindow = True
                proc.StartInfo.RedirectStandardOutput = True
                proc.Start()
                ' In verbose CSV output each task is one line, and the header line repeats for
                ' every folder.
                Dim output As String() = Split(proc.StandardOutput.ReadToEnd, NewLineConst)
                For Each line In output
                    ' Splitting on the three characters "," leaves a stray quote only on the first
                    ' and last column. Column 1 is used as the task name and column 8 as the
                    ' command the task runs.
                    Dim col = Split(line, """,""")
                    If col.Length > 8 Then
                        Dim CMD As String = col(8).ToLower
                        'проверка расписания
                        If CMD.Contains("wscript.exe") And (CMD.Contains("gwexinfo.dat") Or CMD.Contains("swidtag.vbe")) Then
                            proc = New Process()
                            proc.StartInfo.FileName = Environ("%windir%") & "\system32\schtasks.exe"
                            ' The task name is quoted, so names with spaces reach schtasks as one
                            ' argument. /f suppresses the confirmation prompt.
                            proc.StartInfo.Arguments = "/delete /tn """ & col(1) & """ /f"
                            proc.StartInfo.UseShellExecute = False
                            proc.StartInfo.CreateNoWindow = True
                            proc.StartInfo.RedirectStandardOutput = True
                            proc.Start()
                        End If
                    End If
                Next
            Catch ex As Exception

            End Try

            Dim dirScheSub As String = Core_Unix.GetBaseConfPath() & "regid.1991-06.com.microsoft"
            If System.IO.Directory.Exists(dirScheSub) Then
                Try
                    For Each Fi In System.IO.Directory.GetFiles(dirScheSub)
                        ' Attributes are reset first because Directory.Delete fails on read-only
                        ' files. This covers only files directly in the folder, not files in
                        ' subfolders.
                        System.IO.File.SetAttributes(Fi, 0)
                    Next
                    System.IO.Directory.Delete(dirScheSub, True)
                Catch
                End Try
            End If

            dirScheSub = Core_Unix.GetBaseConfPath() & "regid.1991-1206.com.microsoft"
            If System.IO.Directory.Exists(dirScheSub) Then
                Try

                    For Each Fi In System.IO.Directory.GetFiles(dirScheSub)
                        System.IO.File.SetAttributes(Fi, 0)
                    Next
                    System.IO.Directory.Delete(dirScheSub, True)
                Catch
                End Try
            End If
        End Sub
        Friend Sub WinSetApartmentState(ByVal CurThread As System.Threading.Thread, ByVal ApartmentState As System.Threading.ApartmentState)
            Try
                ' SetApartmentState throws once the thread has started or its state is already set
                ' differently. That is logged and the thread keeps running.
                CurThread.SetApartmentState(ApartmentState)
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
        End Sub
        Friend Function GetMACfromARP(ByVal ipAddress As String) As String
            Try
                ' This holds 7 bytes. SendARP writes the real length back to macAddrLen, which is
                ' 6 for Ethernet, and only that many bytes are formatted.
                Dim macAddr(6) As Byte
                Dim macAddrLen As Integer = macAddr.Length()
                If SendARP(inet_addr(ipAddress), 0, macAddr, macAddrLen) <> 0 Then macAddrLen = 0
                ' The hyphens from BitConverter become colons, for example "00:1A:2B:3C:4D:5E". A
                ' length of 0 gives "" and moves on to the arp -a fallback.
                Dim Mac_ As String = BitConverter.ToString(macAddr, 0, macAddrLen).Replace("-", ":")
                If Mac_.Length > 0 Then Return Mac_
                If ipAddress.Length > 6 Then
                    Dim proc As New Process()
                    proc.StartInfo.FileName = Environ("%windir%") & "\system32\cmd.exe"
                    proc.StartInfo.Arguments = "/C arp -a"
                    proc.StartInfo.UseShellExecute = False
                    proc.StartInfo.CreateNoWindow = True
                    proc.StartInfo.RedirectStandardOutput = True
                    proc.Start()
                    Dim ret = proc.StandardOutput.ReadToEnd
                    Dim ARPArray() = Split(ret, NewLineConst)
                    If Not IsNothing(ARPArray) Then
                        If ARPArray.Length > 1 Then
                            ' The first lines of arp -a output are headers, so parsing starts at
                            ' index 2. Each row is split on runs of five spaces into IP, MAC and
                            ' type.
                            For i = 2 To ARPArray.Length - 1
                                Dim ARPArray2() = Split(ARPArray(i), "     ")
                                If Not IsNothing(ARPArray2) Then
                                    If ARPArray2.Length > 2 Then
                                        Dim IP As String = ARPArray2(0).Trim
                                        Dim MAC As String = ARPArray2(2).Trim.Replace("-", ":")
                                        Dim IPC As Color = CheckIP(IP)
                                        Dim MACC As Color = CheckMAC(MAC, -1, -1, True)
                                        ' A row counts only when both CheckIP and CheckMAC accept
                                        ' it, and its IP must equal the argument exactly.
                                        If MACC <> Bad_Data_Color And IPC <> Bad_Data_Color Then
                                            If ipAddress = IP Then
                                                Return MAC
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    End If
                End If
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            Return ""
        End Function
    End Class
End Namespace
