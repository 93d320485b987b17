' Runs an uninstaller form that stops and deletes selected Windows services, kills the named core
' processes and removes a data folder under the all-users profile. On layout, the form enables
' each checkbox only when its target is found, and enables Button1 only if at least one is found.
' Button1 then runs the selected steps in a fixed order, advancing one shared progress bar, and
' finally terminates the program.
Imports System.ServiceProcess

Public Class Form1

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Try
            If MsgBox("Приступить к удалению?", MsgBoxStyle.OkCancel, "Удаление MikroBILL :(") = MsgBoxResult.Ok Then

                ProgressBar1.Value = 0
                ' The maximum 9 equals every step when all three options run: 4 + 2 + 3; with only
                ' MySQLRemove checked the bar stops at 2 of 9.
                ProgressBar1.Maximum = 9

                ' Eighteen passes of 2 pixels grow the form by 36 pixels, with DoEvents letting
                ' each resize repaint.
                For i As Integer = 0 To 17
                    Me.Height += 2
                    Threading.Thread.Sleep(8)
                    Application.DoEvents()
                Next
                Me.Cursor = Cursors.WaitCursor
                Application.DoEvents()


                '-----------------------удаляем Apache---------------------------
                If ApacheRemove.Checked Then
                    ' Shell waits for each hidden command, so a service is stopped before its
                    ' delete runs; exit codes are ignored, so trying both service names is
                    ' harmless when one is absent.
                    Shell("net stop Apache2.2", vbHide, True)
                    ProgressBar1.Value += 1 : Application.DoEvents()
                    Shell("sc delete Apache2.2", vbHide, True)
                    ProgressBar1.Value += 1 : Application.DoEvents()
                    Shell("net stop Apache", vbHide, True)
                    ProgressBar1.Value += 1 : Application.DoEvents()
                    Shell("sc delete Apache", vbHide, True)
                    ProgressBar1.Value += 1 : Application.DoEvents()
                End If

                If MySQLRemove.Checked Then
                    Shell("net stop MySQL", vbHide, True)
                    ProgressBar1.Value += 1 : Application.DoEvents()
                    Shell("sc delete MySQL", vbHide, True)
                    ProgressBar1.Value += 1 : Application.DoEvents()
                End If

                If MikroBILLremove.Checked Then
                    Shell("net stop MikroBILL", vbHide, True)
                    ProgressBar1.Value += 1 : Application.DoEvents()

                    Shell("sc delete MikroBILL", vbHide, True)
                    ProgressBar1.Value += 1 : Application.DoEvents()

                    Try

                        ' Failures on single processes are swallowed so the folder deletion still
                        ' runs.
                        For Each MBprc As Process In Process.GetProcessesByName("MikroBILL_core")
                            Try
                                MBprc.Kill()
                                MBprc.WaitForExit()
                            Catch bk As Exception

                            End Try
                        Next
                    Catch bkl As Exception

                    End Try

                    ' Kill returns before the process has exited, so each killed process is waited
                    ' for above. This pause gives their files time to be released before the folder
                    ' is deleted.
                    Threading.Thread.Sleep(111)



                    ' Recursive delete of the whole folder; if it throws, the outer Catch reports
                    ' it, the progress step is skipped, and the program still closes below.
                    IO.Directory.Delete(Environ("allusersprofile") & "\MikroBILL\", True)
                    ProgressBar1.Value += 1
                End If

                MsgBox("Удаление MikroBILL завершено!", MsgBoxStyle.Information)
            Else
                ' Cancelling leaves the form open, because it returns before the close below.
                Exit Sub
            End If

        Catch iTerr As Exception
            ' After an error the message and stack trace are shown, then control falls through to
            ' the shutdown below.
            MsgBox(iTerr.Message & vbNewLine & iTerr.StackTrace, MsgBoxStyle.Exclamation)
        End Try
        Try
            ' End stops the whole process right after Close.
            Me.Close()
            End
        Catch

        End Try
    End Sub

    Private Sub CButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CButton.Click
        End
    End Sub

    ''' <summary>
    ''' Case-insensitive substring match on display names; any enumeration error yields False, which
    ''' disables the matching checkbox.
    ''' </summary>
    Friend Function FindApacheServer() As Boolean
        Try
            For Each s As ServiceController In ServiceController.GetServices
                If s.DisplayName.ToUpper.Contains("APACHE") Then
                    Return True
                End If
            Next
        Catch

        End Try
        Return False
    End Function

    Friend Function FindMySQLServer() As Boolean
        Try
            For Each s As ServiceController In ServiceController.GetServices
                If s.DisplayName.ToUpper.Contains("MYSQL") Then
                    Return True
                End If
            Next
        Catch

        End Try
        Return False
    End Function

    Private Sub Form1_Layout(ByVal sender As Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles Me.Layout
        Try

            ' Runs on every layout pass, so services and the folder are queried again each time
            ' the form lays out.
            ApacheRemove.Enabled = FindApacheServer()
            MySQLRemove.Enabled = FindMySQLServer()
            MikroBILLremove.Enabled = IO.Directory.Exists(Environ("allusersprofile") & "\MikroBILL\")
            Button1.Enabled = ApacheRemove.Enabled Or MySQLRemove.Enabled Or MikroBILLremove.Enabled
        Catch

        End Try
    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub ApacheRemove_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ApacheRemove.CheckedChanged
        ' sender is Object, so Checked and BackColor are resolved late-bound at run time; checked
        ' options are tinted, unchecked ones revert to the control colour.
        sender.BackColor = If(sender.Checked, Color.FromKnownColor(KnownColor.LightSalmon), Color.FromKnownColor(KnownColor.Control))
    End Sub

    Private Sub MySQLRemove_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MySQLRemove.CheckedChanged
        sender.BackColor = If(sender.Checked, Color.FromKnownColor(KnownColor.LightSalmon), Color.FromKnownColor(KnownColor.Control))
    End Sub

    Private Sub MikroBILLremove_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MikroBILLremove.CheckedChanged
        sender.BackColor = If(sender.Checked, Color.FromKnownColor(KnownColor.LightSalmon), Color.FromKnownColor(KnownColor.Control))
    End Sub
End Class
