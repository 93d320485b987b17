' Runs an external program with no window, collects its standard output into Result, and logs any
' failure instead of throwing. Callers construct it with program, arguments and working directory,
' call Go, then read Result.
Imports System.Security.Principal

Namespace ZentaLia
Class CMD_Worker
    Dim FileName As String = ""
    Dim Args As String = ""
    Dim WorkingDir As String = ""
    ''' <summary>
    ''' Appended to, not replaced, so repeated Go calls accumulate output.
    ''' </summary>
    Friend Result As String = ""
    Sub New(_FileName As String, _Args As String, _WorkingDir As String)
        FileName = _FileName
        Args = _Args
        WorkingDir = _WorkingDir

    End Sub
    Sub Go()
        Try
            Using p As New Process
            Dim startInfo As ProcessStartInfo = New ProcessStartInfo()
            startInfo.UseShellExecute = False
            startInfo.RedirectStandardOutput = True
            startInfo.Arguments = Args
            startInfo.FileName = FileName
            startInfo.WorkingDirectory = WorkingDir
            startInfo.CreateNoWindow = True
            Dim WI = WindowsIdentity.GetCurrent()
            Dim Wp = New WindowsPrincipal(WI)

            Dim isElevated = Wp.IsInRole(WindowsBuiltInRole.Administrator)
            If Not isElevated Then
                startInfo.Verb = "runas"
            End If

            p.StartInfo = startInfo
            p.Start()
            ' ReadToEnd blocks until the child closes its output, so the check below sees
            ' everything.
            Result &= p.StandardOutput.ReadToEnd
            ' Trailing line breaks and spaces are stripped, so output ending "All OK" plus a
            ' newline still matches; the process is then killed and not awaited.
            If Result.TrimEnd(vbCr).TrimEnd(vbLf).TrimEnd(vbCr).TrimEnd().EndsWith("All OK") Then
                Try
                    p.Kill()
                Catch ex As Exception
                End Try

                Exit Sub
            End If

            p.WaitForExit()
            End Using
        Catch ex As Exception
            ' Errors are only logged; Result keeps any output read before the failure.
            Core_Base.ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub
End Class
End Namespace
