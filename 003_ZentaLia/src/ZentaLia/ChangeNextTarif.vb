' A dialog for entering a date and time in DateText, either by typing or through a calendar
' picker. Typed keys pass through CheckMyDate and every text change through Core.CheckDate. The
' picker opens on the current date if it parses and on tomorrow otherwise, and it returns the
' chosen day plus the hours and minutes given in the picker. OK and Cancel only set DialogResult
' and close. A 10 ms timer lets Ctrl+Enter act as OK while this window is in the foreground.
Namespace ZentaLia
Friend Class ChangeNextTarif

    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Close()
    End Sub

    Private Sub CButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CButton.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Close()
    End Sub

    Private Sub ChangeNextTarif_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' Runs on every activation, so the form stays disabled for as long as Locked is True.
        Me.Enabled = (Locked = False)
    End Sub

    Private Sub ChangeNextTarif_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        On Error Resume Next
        Timer1.Interval = 10
        Core.GlobalEnterDown = False
        Timer1.Enabled = True
    End Sub

   
    Private Sub SetDate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SetDate.Click
        ' With Resume Next, a failing step is skipped; for example, if the hour or minute text
        ' does not convert, the assignment to DateText is skipped and the old text stays.
        On Error Resume Next
        Dim MC As New CelendarFRM
        If IsDate(DateText.Text) Then
            MC.MonthCalendar1.SetDate(DateText.Text)
        Else
            MC.MonthCalendar1.SetDate(Today.AddDays(1))
        End If
        ' Days before today cannot be picked in the calendar.
        MC.MonthCalendar1.MinDate = Today
        If MC.ShowDialog = Windows.Forms.DialogResult.OK Then
            ' Start is midnight of the chosen day, so HH "14" and MM "30" give 14:30 on that day.
            DateText.Text = MC.MonthCalendar1.SelectionRange.Start.AddHours(MC.HH.Text).AddMinutes(MC.MM.Text)
        End If
    End Sub

    Private Sub DateText_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles DateText.KeyPress
        CheckMyDate(sender, e)
    End Sub

    Private Sub DateText_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DateText.TextChanged
        Core.CheckDate(DateText)
    End Sub

    Sub New()
        Core.SLC.ReadTranslation(Me)
        InitializeComponent()
    End Sub

    Private Sub ChangeNextTarif_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Timer1.Stop()
    End Sub

    Friend WithEvents Timer1 As New Timer
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        On Error Resume Next
        If Me.IsDisposed Then Exit Sub
        If Core.GetForegroundWindow() = Me.Handle Then
            If Core.GlobalCtrlDown And Core.GlobalEnterDown Then
                ' Cleared first so a single Ctrl+Enter fires OK only once.
                Core.GlobalEnterDown = False
                OKButton_Click(Me, Nothing)
            End If
        End If
    End Sub

End Class
End Namespace
