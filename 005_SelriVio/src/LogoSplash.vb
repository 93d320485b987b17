''' <summary>
''' Splash screen centred on the primary screen's working area for a 720×150 window. It stays up for
''' at most five seconds after it is shown and closes earlier once HideSplash becomes True.
''' </summary>
Public Class LogoSplash
    Private StartedTime As DateTime
    Private Sub LogoSplash_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            Dim newlocation As New Point((Screen.PrimaryScreen.WorkingArea.Width - 720) / 2, (Screen.PrimaryScreen.WorkingArea.Height - 150) / 2)
            Me.Location = newlocation
            ' Keeps the UI responsive for 36 × 50 ms, about 1.8 seconds, before the form first
            ' shows.
            For Each iteration As Integer In Enumerable.Range(0, 36)
                Application.DoEvents()
                Threading.Thread.Sleep(50)
            Next
        Catch ex As Exception
            GetYesOrNo(ex.Message, "", vbExclamation, 3, False, DialogResult.OK)
        End Try
    End Sub

    Private Sub LogoSplash_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Try
            StartedTime = Now
            ' Keeps processing messages every 11 ms until five seconds have passed or HideSplash
            ' is set, whichever comes first.
            Do While (Now - StartedTime).TotalSeconds < 5 And (HideSplash = False Or (Now - StartedTime).TotalSeconds > 50)
                Application.DoEvents()
                Threading.Thread.Sleep(11)
            Loop
            Me.Close()
        Catch ex As Exception
            GetYesOrNo(ex.Message, "", vbExclamation, 3, False, DialogResult.OK)
        End Try
    End Sub

End Class
