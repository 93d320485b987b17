' Runs an external program with no window and captures its standard output. The constructor stores
' the file name, arguments and working directory, and Go starts the process, appends its output to
' Result, and then either kills it or waits for it to exit.
Imports System.Net.Sockets
Imports System.IO.Ports
Imports System.Net.Mail
Imports OpenPop.Pop3
Imports System.ServiceModel
Imports System.ServiceModel.Channels
Imports System.ServiceModel.Description
Imports System.Security.Cryptography

Namespace ZentaLia
Class CMD_Worker
    Private FileName As String = ""
    Private Args As String = ""
    Private WorkingDir As String = ""
    ''' <summary>
    ''' Go appends to Result rather than replacing it, so calling Go twice on one instance
    ''' accumulates both outputs.
    ''' </summary>
    Friend Result As String = ""
    Sub New(ByVal _FileName As String, ByVal _Args As String, ByVal _WorkingDir As String)
        FileName = _FileName
        Args = _Args
        WorkingDir = _WorkingDir
    End Sub
    Sub Go()
        Try
            Using P As New Process
            Dim PI As New ProcessStartInfo
            PI.UseShellExecute = False
            PI.RedirectStandardOutput = True
            PI.Arguments = Args
            PI.FileName = FileName
            PI.WorkingDirectory = WorkingDir
            PI.CreateNoWindow = True
            Dim identity As System.Security.Principal.WindowsIdentity = System.Security.Principal.WindowsIdentity.GetCurrent()
            Dim principal As New System.Security.Principal.WindowsPrincipal(identity)
            Dim isElevated As Boolean = principal.IsInRole(System.Security.Principal.WindowsBuiltInRole.Administrator)
            If Not isElevated Then PI.Verb = "runas"
            P.StartInfo = PI
            P.Start()
            ' ReadToEnd blocks until the child closes its standard output, so Go does not return
            ' while the program is still writing.
            Result &= P.StandardOutput.ReadToEnd
            ' Trailing CR, LF and spaces are stripped first, so output such as "All OK" followed
            ' by a CR LF still matches; on a match the process is killed instead of awaited.
            If Result.TrimEnd(vbCr).TrimEnd(vbLf).TrimEnd(vbCr).TrimEnd().EndsWith("All OK") Then
                Try
                    P.Kill()
                Catch
                End Try
            Else
                P.WaitForExit()
            End If
            End Using
        Catch ex As Exception
            ' Failures are logged and swallowed, so the caller sees only whatever Result held
            ' before the error.
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub

End Class
End Namespace
