' Performs non-Windows host and device checks for the activation data held on the parent
' DevInfo_New. MakeTRUE stops the service and exits the process when the hosts file names either
' of two hosts. EnumDev rebuilds the parent's Dev and DevLayout lists from disk serials and
' vendors read through udevadm, and stops accepting disks once a virtual machine is suspected.
' CheckBan acts on a marker file in the temp directory that NoBan deletes. On Windows, EnumDev and
' GetDBG hand off to WinCore.DevCore.
Namespace ZentaLia

Class DevInfoCore

    Private Parent As DevInfo_New
    Public Sub New(Parent_ As DevInfo_New)
        Parent = Parent_
    End Sub
#Disable Warning BC60002 ' Метка метода экспорта CLS с неизвестным типом "Protected Friend".
#Disable Warning IDE1006 ' Стиль именования
    Protected Friend Sub MakeTRUE()
#Enable Warning IDE1006 ' Стиль именования
#Enable Warning BC60002 ' Метка метода экспорта CLS с неизвестным типом "Protected Friend".
        Try
            If IO.File.Exists("/etc/hosts") Then
                Dim hostfile As String = IO.File.ReadAllText("/etc/hosts")
                ' The match is a case-sensitive substring test, so a line mentioning either name
                ' anywhere, even commented out, stops the service and exits with -1.
                If hostfile.Contains("LICENSE-HOST.EXAMPLE") Or hostfile.Contains("LICENSE-HOST2.EXAMPLE") Then
                    Core_Unix.WinShell("NET STOP Eldator", vbHide, True, -1)
                    WriteToLog(Strings(783), False)
                    Environment.Exit(-1)
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the trimmed text after the first '=' on the first line that contains Find, ignoring
    ''' case. Matching lines without '=' are skipped, and the result is "" when nothing matches. For
    ''' example, "E: ID_SERIAL_SHORT=ABC123" gives "ABC123".
    ''' </summary>
    Friend Function FindShellParams(Cmd() As String, Find As String) As String
        Try
            Dim ret As String = ""
            For i As Integer = 0 To Cmd.Length - 1
                If Cmd(i).ToUpper.Contains(Find.ToUpper) Then
                    Dim Strs() As String = Cmd(i).Split("="c)
                    If Strs.Length > 1 Then Return Strs(1).Trim
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return ""
    End Function
#Disable Warning BC60002 ' Метка метода экспорта CLS с неизвестным типом "Protected Friend".
#Disable Warning IDE1006 ' Стиль именования
    Protected Friend Sub EnumDev()
#Enable Warning IDE1006 ' Стиль именования
#Enable Warning BC60002 ' Метка метода экспорта CLS с неизвестным типом "Protected Friend".
        Try
            If IsWin Then WinCore.DevCore.EnumDev() : Exit Sub
            Parent.NextAdded = False
            Parent.GT = False
            ' Dev and DevLayout are rebuilt together: each accepted disk adds one entry to both
            ' lists at the same position.
            Parent.RemoteParams.Activation.Dev.Clear()
            Parent.RemoteParams.Activation.DevLayout.Clear()
            Dim x As Integer = 0
            VirtualMachineDetected = False
            ' The sd* pattern also matches partitions; a serial already recorded is skipped below.
            Dim Disks As String() = IO.Directory.GetFiles("/dev/", "sd*")
            Parent.PrevDisksCount = Disks.Length
            For Each dsk As String In Disks
                Dim Details As String() = Core_Unix.UnixShell("udevadm info --query=all --name=" & dsk & " | grep ID_SERIAL_SHORT", True, False).Split(vbLf)
                Dim Line As String = FindShellParams(Details, "ID_SERIAL_SHORT")
                Dim Vendor As String = FindShellParams(Core_Unix.UnixShell("udevadm info --query=all --name=" & dsk & " | grep ID_VENDOR_ID", True, False).Split(vbLf), "ID_VENDOR_ID")
                ' Once a virtual machine is flagged, every remaining disk is skipped, and Dev
                ' keeps only the disks accepted earlier.
                If VirtualMachineDetected Then GoTo NextDisk
                ' A serial is accepted if it is numeric and longer than 6 characters, or otherwise
                ' if it is non-empty and has no run of seven zeros. For example, "WD-1234" is
                ' accepted and "" is rejected.
                If Not IsNumeric(Line) OrElse Not Line.Length > 6 Then
                    If Not (Line.Length > 0 And Not Line.Contains("0000000")) Then GoTo NextDisk
                End If
                For i As Integer = 0 To Parent.RemoteParams.Activation.Dev.Count - 1
                    If Parent.RemoteParams.Activation.Dev.Item(i) = Line Then GoTo NextDisk
                Next
                Dim VirtInfo As String = dsk & " " & Vendor.ToUpper()
                ' A vendor shorter than 3 characters, including an empty one when udevadm reports
                ' none, also counts as a virtual machine.
                If VirtInfo.Contains("VIRTUAL") Or VirtInfo.Contains("QEMU") Or VirtInfo.Contains("VMWARE") Or VirtInfo.Contains("BOCHS") Or VirtInfo.Contains("XEN ") Or Vendor.Trim.Length < 3 Then VirtualMachineDetected = True
                If VirtualMachineDetected Then GoTo NextDisk
                If Vendor.ToUpper.Contains("RAID") Then GoTo NextDisk
                Parent.RemoteParams.Activation.Dev.Add(Line)
                ' The layout label is the vendor with trailing spaces and NULs removed, followed
                ' by the device path in parentheses.
                Parent.RemoteParams.Activation.DevLayout.Add(New Activation.ActDev(Line, Vendor.TrimEnd.TrimEnd(Chr(0)).TrimEnd & " (" & dsk & ")", Activation.EquipmentInfo.HDD, 0))
NextDisk:
                x += 1
            Next

        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
#Disable Warning BC60002 ' Метка метода экспорта CLS с неизвестным типом "Protected Friend".
#Disable Warning IDE1006 ' Стиль именования
    Protected Friend Sub NoBan()
#Enable Warning IDE1006 ' Стиль именования
#Enable Warning BC60002 ' Метка метода экспорта CLS с неизвестным типом "Protected Friend".
        Try
            ' Both NoBan and CheckBan use the same temp-directory path; failures are logged with a
            ' fixed message.
            Dim path As String = IO.Path.GetTempPath & "MTBLD"
            If IO.File.Exists(path) Then IO.File.Delete(path)
        Catch
            WriteToLog("L error 8a", False)
        End Try
    End Sub
#Disable Warning BC60002 ' Метка метода экспорта CLS с неизвестным типом "Protected Friend".
#Disable Warning IDE1006 ' Стиль именования
    Protected Friend Sub CheckBan()
#Enable Warning IDE1006 ' Стиль именования
#Enable Warning BC60002 ' Метка метода экспорта CLS с неизвестным типом "Protected Friend".
        Try
            Dim path As String = IO.Path.GetTempPath & "MTBLD"
            If IO.File.Exists(path) Then
                Dim str As String = ""
                ' Only the first line is compared; an empty file makes the index throw, which is
                ' caught and logged.
                str = IO.File.ReadAllLines(path)(0)
                Dim hash As String = ""
                ' The marker counts only if its first line equals a double MD5 of AutorizedID
                ' wrapped in fixed text, which ties it to this ID.
                hash = GenerateMD5(GenerateMD5("S" & Parent.AutorizedID & "_+"))
                If hash = str Then
                    WriteToLog("L State = 44", False)
                    Parent.RemoteParams.Activation.NoProblem = False
                    Parent.RemoteParams.Activation.USR_LIM = 10
                    Parent.RemoteParams.Activation.ETALON_USR_LIM = 10
                    ' USR_LIM was just set to 10, so this test depends only on the flag, which
                    ' raises both limits to 20.
                    If IAM_A_LUCKY_BITCH And Parent.RemoteParams.Activation.USR_LIM = 10 Then
                        Parent.RemoteParams.Activation.USR_LIM = 20
                        Parent.RemoteParams.Activation.ETALON_USR_LIM = 20
                    End If
                    ' key.lic and then key2.lic, in both ConfPath and ExecutablePath, are each
                    ' overwritten with 77 random characters before being deleted. Any exception
                    ' skips the remaining steps.
                    Dim key As String = PreparePath(ConfPath & "\key.lic").Replace("\\", "\")
                    Dim keyEx As String = PreparePath(ExecutablePath & "\key.lic").Replace("\\", "\")
                    FileOpen(1, keyEx, OpenMode.Output)
                    PrintLine(1, GetRandomString(77, MyParams.CharsToLogin))
                    FileClose(1)
                    FileOpen(2, key, OpenMode.Output)
                    PrintLine(2, GetRandomString(77, MyParams.CharsToLogin))
                    FileClose(2)
                    Kill(keyEx)
                    Kill(key)
                    key = PreparePath(ConfPath & "\key2.lic").Replace("\\", "\")
                    keyEx = PreparePath(ExecutablePath & "\key2.lic").Replace("\\", "\")
                    FileOpen(1, keyEx, OpenMode.Output)
                    PrintLine(1, GetRandomString(77, MyParams.CharsToLogin))
                    FileClose(1)
                    FileOpen(2, key, OpenMode.Output)
                    PrintLine(2, GetRandomString(77, MyParams.CharsToLogin))
                    FileClose(2)
                    Kill(keyEx)
                    Kill(key)
                End If
            End If
        Catch
            WriteToLog("L error 8b", False)
        End Try
    End Sub

    ''' <summary>
    ''' Outside Windows this always returns True, whatever N is.
    ''' </summary>
    Friend Function GetDBG(N As Integer) As Boolean
        If IsWin Then
            Return WinCore.DevCore.GetDBG(N)
        Else
            Return True
        End If
    End Function
End Class
End Namespace
