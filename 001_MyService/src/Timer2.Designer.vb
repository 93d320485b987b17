Partial Public Class Timer2
    Inherits System.ServiceProcess.ServiceBase

    Private aTimer As System.Timers.Timer

    Public Sub New()
        Me.ServiceName = "EldaTor"
    End Sub

    Protected Overrides Sub OnStart(ByVal args() As String)
        Main()
    End Sub

    Protected Overrides Sub OnStop()
        If aTimer IsNot Nothing Then aTimer.Enabled = False
    End Sub

    ''' <summary>
    ''' The full image path of a process, or Nothing when it cannot be read. Under Mono a managed
    ''' program's image is the mono binary, so its own file is taken from /proc/&lt;pid&gt;/cmdline (the
    ''' first argument that is no option). The path comes back with backslashes, the form the
    ''' callers compare against.
    ''' </summary>
    Private Function GetProcessPath2(ByVal p As Process) As String
        Try
            Dim FileName As String = p.MainModule.FileName
            Dim CmdLine As String = "/proc/" & p.Id & "/cmdline"
            If IO.Path.GetFileName(FileName).StartsWith("mono") AndAlso IO.File.Exists(CmdLine) Then
                Dim Args As String() = IO.File.ReadAllText(CmdLine).Split(ChrW(0))
                For i As Integer = 1 To Args.Length - 1
                    If Args(i) <> "" AndAlso Not Args(i).StartsWith("-") Then
                        FileName = IO.Path.Combine("/proc/" & p.Id & "/cwd", Args(i))
                        Exit For
                    End If
                Next
            End If
            Return FileName.Replace("/"c, "\"c)
        Catch
            Return Nothing
        End Try
    End Function

End Class
