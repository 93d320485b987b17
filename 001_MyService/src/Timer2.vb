' Runs a watchdog on a timer of about one second. Each tick scans running processes for
' EldaTor.exe and EldaTor_core.exe, kills any core instance after the first one found, and writes
' a tick time under HKLM\SOFTWARE\EldaTor. When both processes run, it records a start time and
' returns early for 15 seconds. When either is missing, it clears that time. When neither runs, it
' starts EldaTor_core.exe from the Windows folder with /svc. Times are stored as whole seconds
' since DateTime.MinValue.
Imports System
Imports System.Data
Imports System.Threading
Imports System.ServiceProcess
Imports System.Timers
Imports System.Timers.Timer
Imports Microsoft.Win32
Imports System.Runtime.InteropServices

Public Class Timer2

    Dim WinDir As String = ""

    Public Sub Main()
        On Error Resume Next

        ' AutoReset defaults to True, so Elapsed keeps firing about every 999 ms.
        aTimer = New System.Timers.Timer(999)

        ' Hook up the Elapsed event for the timer.  
        AddHandler aTimer.Elapsed, AddressOf OnTimedEvent

        aTimer.Enabled = True

        GC.KeepAlive(aTimer)

    End Sub


    Public Sub OnTimedEvent(ByVal source As Object, ByVal e As ElapsedEventArgs)
        On Error Resume Next

        Dim allprocess As Process() = process.GetProcesses()
        Dim MyProcessName As String = ""
        Dim myProc As Process
        Dim MyStart As DateTime
        Dim BillConsole As Boolean
        Dim BillCore As Boolean

        If IsNothing(allprocess) = True Then Exit Sub

        BillConsole = False
        BillCore = False

        Dim TestMode As Boolean = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\EldaTor", "BillConsoleInitialized", True)

        For Each myProc In allprocess
            MyProcessName = ""
            MyProcessName = GetProcessPath2(myProc)
            If IsNothing(MyProcessName) = False Then
                MyProcessName = MyProcessName.ToUpper
                ' Upper-casing makes the match case-insensitive, and the leading backslash needs
                ' an exact file name. For example, C:\MYELDATOR.EXE does not match.
                If MyProcessName.Contains("\ELDATOR.EXE") = True Then BillConsole = True
                If MyProcessName.Contains("\ELDATOR_CORE.EXE") = True Then
                    ' The first core process found only sets the flag, and every later one is
                    ' killed, so one instance survives.
                    If BillCore = True Then
                        myProc.Kill()
                    End If
                    BillCore = True
                End If
            End If
        Next

        ' A stored 0 decodes to DateTime.MinValue, which equals CDate(Nothing) and means no start
        ' time is recorded.
        MyStart = DateFromBinary(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\EldaTor", "BillConsoleStartTime", 0))
        My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\EldaTor", "BillSvcTickTime", DateToBinary(Now))

        If (BillConsole = True) And (BillCore = True) Then
            If MyStart = CDate(Nothing) Then
                My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\EldaTor", "BillConsoleStartTime", DateToBinary(Now))
                MyStart = Now
            End If

            Dim Casovaci As TimeSpan = Now - MyStart

            ' For example, a start at 10:00:00 and a tick at 10:00:10 give 10 seconds, so the tick
            ' ends here.
            If (Casovaci.TotalSeconds < (15)) Then
                Exit Sub
            End If
        Else
            ' Clearing the value restarts the 15-second window the next time both processes appear
            ' together.
            MyStart = CDate(Nothing)
            My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\EldaTor", "BillConsoleStartTime", 0)
        End If

 
        If (BillConsole = False) And (BillCore = False) Then
            WinDir = Environ("windir") & IO.Path.DirectorySeparatorChar
            If IsNothing(WinDir) = True Then WinDir = "c:\windows\"

            If (IO.File.Exists(WinDir & "EldaTor_core.exe") = True) Then
                Dim p As ProcessStartInfo = New ProcessStartInfo(WinDir & "EldaTor_core.exe", "/svc")
                p.UseShellExecute = False
                p.WorkingDirectory = WinDir
                p.WindowStyle = ProcessWindowStyle.Hidden

                Process.Start(p)
                p = Nothing
            End If

        End If

        allprocess = Nothing

    End Sub

    <STAThread()> Friend Function DateToBinary(ByVal MyData As DateTime) As Long
        ' CLng rounds to the nearest second, so MinValue plus 1.6 seconds is stored as 2.
        Return CLng(MyData.Subtract(DateTime.MinValue).TotalSeconds)
    End Function

    <STAThread()> Friend Function DateFromBinary(ByVal MyData As Long) As DateTime
        ' MaxValue rounds up to this count, and AddSeconds would overflow with it, so it maps
        ' straight back to MaxValue.
        If MyData = 315537897600L Then Return DateTime.MaxValue
        Dim resultDateTime As DateTime = DateTime.MinValue
        Return resultDateTime.AddSeconds(MyData)
    End Function

End Class
