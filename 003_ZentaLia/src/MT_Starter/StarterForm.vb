' A splash-style launcher. On load, the form is centred and a background STA thread checks for a
' .NET 6 runtime. If none is found, that thread starts the bundled installer and exits; otherwise
' it starts Run64.exe or Run.exe with this program's command line. Meanwhile the Shown handler
' animates the window on the UI thread. The worker thread then ends the whole process with End
' after 4.5 seconds, cutting short any animation still running.
Namespace MT_Starter
Class StarterForm
    Private InitString As String = "   Launching the installer..."
    Private Sub StarterForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            Try
                Dim p As New Point
                ' Centres the window for a fixed 720 by 150 size, not the form's actual size; a
                ' failure here only shows a message, and loading continues.
                p.X = (Screen.PrimaryScreen.WorkingArea.Width - 720) / 2
                p.Y = (Screen.PrimaryScreen.WorkingArea.Height - 150) / 2
                Me.Location = p
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Exclamation)
            End Try
            ' The label starts empty and zero-wide so that the typing animation in Shown grows it
            ' from nothing.
            Label2.Text = ""
            Label2.Width = 0
            ' The work runs off the UI thread so the Shown animation can play; the apartment state
            ' must be set before Start.
            Dim T As New System.Threading.Thread(AddressOf RUN)
            T.SetApartmentState(System.Threading.ApartmentState.STA)
            T.Start()
        Catch ex As Exception

        End Try

    End Sub

    Private Sub RUN()
        Dim shellProc As String = ""

        Try

            Dim bNet6Present = DetectNetCore()

            Dim ServerMode As Boolean = False
            ' The match is case-insensitive and may appear anywhere in the command line, so
            ' /server also selects server mode.
            If Command().ToUpper().Contains("/SERVER") Then ServerMode = True

            If bNet6Present = False Then
                MsgBox("Please install .Net!", MsgBoxStyle.Exclamation)

                ' Collapses the doubled backslash left when the executable sits in a drive root
                ' such as C:\; the separators are then the system's, so the installer's folder (its
                ' libraries and .config) is the one it runs from on every system.
                shellProc = (System.IO.Path.GetDirectoryName(Application.ExecutablePath) & "\Installer\SelriVio.exe /NET_INSTALL").Replace("\\", "\").Replace("\", IO.Path.DirectorySeparatorChar)
                Shell(shellProc, AppWinStyle.NormalFocus)
                End
            End If

            Dim Param = Command()
            ' The leading space separates the forwarded arguments from the executable path or the
            ' appended /SERVER flag.
            If Param.Length > 0 Then Param = " " & Param

            'Check for 64bit OS
            If IntPtr.Size = 8 Then
                'It is a 64-bit system.
                shellProc = (System.IO.Path.GetDirectoryName(Application.ExecutablePath) & "\Run64.exe" & If(ServerMode, " /SERVER", "")).Replace("\\", "\")
                ' IntPtr.Size is 8 only when this process itself runs as 64-bit, so the choice
                ' follows the launcher's own bitness.
                Shell(shellProc & Param, AppWinStyle.NormalFocus)
            Else
                shellProc = (System.IO.Path.GetDirectoryName(Application.ExecutablePath) & "\Run.exe" & If(ServerMode, " /SERVER", "")).Replace("\\", "\")
                Shell(shellProc & Param, AppWinStyle.NormalFocus)
            End If

        Catch ex As Exception
            MsgBox(shellProc & Environment.NewLine & ex.Message)
        End Try
        ' Keeps the splash up for 4.5 seconds after the launch, pumping messages every 11 ms, then
        ' End closes the launcher.
        Dim strt As Date = Now

        Do Until (Now - strt).TotalSeconds >= 4.5
            System.Threading.Thread.Sleep(11)
            Application.DoEvents()
        Loop
        End
    End Sub

    Private Sub StarterForm_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Try
            For t = 1 To 10
                ' Fades the window in over ten 55 ms steps, from opacity 0.1 to 1.0.
                Me.Opacity = t / 10
                System.Threading.Thread.Sleep(55)
                Application.DoEvents()
            Next

            For t = 0 To InitString.Length
                ' Reveals one more character per step; the 29-character string leaves the label
                ' 580 pixels wide after 30 steps, about 1.65 seconds.
                Label2.Text = Mid(InitString, 1, t)
                Label2.Width = t * 20
                System.Threading.Thread.Sleep(55)
                Application.DoEvents()
            Next

            Dim i = Me.Width
            ' Widens the form 10 pixels at a time up to the label's right edge; if the form is
            ' already that wide, the loop does not run.
            For t = i To Label2.Left + Label2.Width Step 10
                Me.Width = t
                System.Threading.Thread.Sleep(55)
                Application.DoEvents()
            Next
        Catch ex As Exception

        End Try
    End Sub


    Friend Function DetectNetCore() As Boolean
        Try
            Dim s As String = ConsoleShell("dotnet --info", True)
            ' If dotnet is not installed, standard output holds no match, so the result is False
            ' and the installer runs.
            Dim found = s.Contains("Microsoft.NETCore.App 6.0") Or s.Contains("Microsoft.WindowsDesktop.App 6.0")
            Dim IsWindows7 = True

            Return IsWindows7 And found
        Catch
        End Try
        ' This line is reached only after an exception, so a failed probe counts as .NET being
        ' present.
        Return True
    End Function

    Friend Function ConsoleShell(ByVal CMD As String, Optional ByVal RedirectOutput As Boolean = True, Optional ByVal LogCommand As Boolean = False) As String
        Try

            Dim output As String = ""
            Dim Info As ProcessStartInfo = New ProcessStartInfo(CMD)
            Info.FileName = Environ("windir") & "\system32\cmd.exe"
            ' Inner quotes are backslash-escaped so that the whole command passes to cmd /c as one
            ' quoted argument.
            Info.Arguments = "/c " & Chr(34) & CMD.Replace(Chr(34), "\" & Chr(34)) & Chr(34)
            ' Without redirection, nothing is started and an empty string is returned.
            If RedirectOutput Then
                Info.RedirectStandardOutput = True
                Info.UseShellExecute = False
                Info.WindowStyle = ProcessWindowStyle.Hidden
                Info.CreateNoWindow = True
                Using Proc As Process = Process.Start(Info)
                    Proc.EnableRaisingEvents = True
                    ' ReadToEnd blocks until the command's standard output closes, so the caller
                    ' waits for the command to finish.
                    output = Proc.StandardOutput.ReadToEnd
                End Using
            End If
            Return output
        Catch
        End Try
        Return ""
    End Function

    Private Sub Timer1_Tick(sender As Object, e As EventArgs)

    End Sub
End Class
End Namespace
