Namespace ZentaLia
Public Class AddGaranteeedSpeed

    Private Sub AbsoluteSpeed_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles UsePersonalGuarantieedSpeed.CheckedChanged
        PersonalGuarantieedSpeed.Enabled = UsePersonalGuarantieedSpeed.Checked
        If PersonalGuarantieedSpeed.Enabled Then PersonalGuarantieedSpeed.Focus()
    End Sub

    Private Sub AbsoluteSpeed_Click(sender As Object, e As EventArgs) Handles UsePersonalGuarantieedSpeed.Click

    End Sub

    Private Sub AbsoluteSpeedProz_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles PersonalGuarantieedSpeed.KeyPress
        CheckMyInt(sender, e)
    End Sub

    Private Sub AbsoluteSpeedProz_TextChanged(sender As System.Object, e As System.EventArgs) Handles PersonalGuarantieedSpeed.TextChanged
        ' Index 0 allows 100 to 32000; the other type allows -32000 to 32000.
        If PersonalGuarantieedType.SelectedIndex = 0 Then
            CheckInt(PersonalGuarantieedSpeed, True, 100, 32000)
        Else
            CheckInt(PersonalGuarantieedSpeed, True, -32000, 32000)
        End If
    End Sub
    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Button2_Click(sender As System.Object, e As System.EventArgs) Handles Button2.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub PersonalGuarantieedType_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles PersonalGuarantieedType.SelectedIndexChanged
        ' Re-checks the text already entered against the range of the newly selected type.
        AbsoluteSpeedProz_TextChanged(Me, Nothing)
    End Sub

    Friend WithEvents Timer1 As New Timer
    Private Sub Timer1_Tick(sender As System.Object, e As System.EventArgs) Handles Timer1.Tick
        On Error Resume Next
        ' The timer is still running when the form closes, so ticks can arrive after disposal.
        If Me.IsDisposed Then Exit Sub
        If GetForegroundWindow() = Me.Handle Then
            If GlobalCtrlDown And GlobalEnterDown Then
                ' Cleared before confirming, so one Ctrl+Enter press confirms only once.
                GlobalEnterDown = False
                Button1_Click(Me, Nothing)
            End If
        End If
    End Sub

    Private Sub AddGaranteeedSpeed_Activated(sender As Object, e As System.EventArgs) Handles Me.Activated
        ' Disabled whenever Locked is set, re-checked on each activation.
        Me.Enabled = Not Locked
    End Sub

    Private Sub AddGaranteeedSpeed_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load
        On Error Resume Next
        Timer1.Interval = 10
        ' Clearing the flag keeps an Enter pressed before the dialog opened from confirming it at
        ' once.
        GlobalEnterDown = False
        Timer1.Enabled = True
    End Sub
End Class
End Namespace
