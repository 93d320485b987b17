Imports System.IO

''' <summary>
''' Installs the .NET Windows Desktop Runtime from the runtime installer that ships beside the
''' program (windowsdesktop-runtime-*.exe in ExecutablePath; the newest name wins), quietly and
''' without a restart. AutoStart or AutoStart2 start at once; Quit or AutoStart2 close the window
''' when the installer has finished.
''' </summary>
Friend Class NetInstall
    Inherits Form

    Friend Quit As Boolean = False
    Friend AutoStart As Boolean = False
    Friend AutoStart2 As Boolean = False
    Friend Const InstallerMask As String = "windowsdesktop-runtime-*.exe"
    Friend Const InstallerArgs As String = "/install /quiet /norestart"

    Friend WithEvents StartButton As New Button
    Friend WithEvents ProgressBar1 As New ProgressBar
    Friend WithEvents Label1 As New Label

    Public Sub New()
        Me.FormBorderStyle = FormBorderStyle.FixedToolWindow
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.ClientSize = New Size(360, 110)
        Me.TopMost = True
        Me.Icon = My.Resources.NewICON
        Label1.SetBounds(12, 12, 336, 20)
        ProgressBar1.SetBounds(12, 40, 336, 20)
        StartButton.SetBounds(148, 70, 64, 32)
        StartButton.Image = My.Resources.dot_net_32
        Controls.AddRange(New Control() {Label1, ProgressBar1, StartButton})
    End Sub

    ''' <summary>
    ''' The installer to run, or "" when none is there.
    ''' </summary>
    Friend Function FindInstaller() As String
        Try
            Dim Dir As String = PreparePath(ExecutablePath)
            If Dir.Length = 0 Or Not Directory.Exists(Dir) Then Return ""
            Dim Found = Directory.GetFiles(Dir, InstallerMask).OrderBy(Function(f) f).ToList()
            If Found.Count > 0 Then Return Found(Found.Count - 1)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return ""
    End Function

    Private Sub NetInstall_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Dim Inst As String = FindInstaller()
        Label1.Text = If(Inst.Length > 0, Path.GetFileName(Inst), InstallerMask)
        If AutoStart Or AutoStart2 Then StartInstall()
    End Sub

    Private Sub StartButton_Click(sender As Object, e As EventArgs) Handles StartButton.Click
        StartInstall()
    End Sub

    Friend Sub StartInstall()
        StartButton.Enabled = False
        Try
            Dim Inst As String = FindInstaller()
            If Inst.Length = 0 Then
                WriteToLog("Runtime installer not found: " & ExecutablePath & InstallerMask)
            Else
                ProgressBar1.Style = ProgressBarStyle.Marquee
                Using P As Process = Process.Start(New ProcessStartInfo(Inst, InstallerArgs) With {.UseShellExecute = False})
                    While Not P.WaitForExit(100)
                        Application.DoEvents()
                    End While
                    WriteToLog("Runtime installer " & Path.GetFileName(Inst) & " exit code " & P.ExitCode)
                End Using
                ProgressBar1.Style = ProgressBarStyle.Blocks
                ProgressBar1.Value = ProgressBar1.Maximum
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        StartButton.Enabled = True
        If Quit Or AutoStart2 Then Close()
    End Sub
End Class
