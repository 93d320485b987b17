' A dialog for setting a personal fee or credit, which can come from the tariff, be a percentage,
' or be an absolute amount with an optional auto-disable date. OK and Cancel set DialogResult and
' close the form, so the caller reads the controls after ShowDialog returns. A 10 ms timer polls
' global key flags that are set outside this class, so Ctrl+Enter acts as OK while this window is
' in front. The SelectDate button and the AutoDisable checkbox both pick dates through
' CelendarFRM.
Imports System.Windows.Forms

Namespace ZentaLia
Public Class PersonalFeeAndCredit
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' DialogResult is set before Close so the caller's ShowDialog returns OK.
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub PersonalFeeAndCredit_CausesValidationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.CausesValidationChanged
        ' Whenever CausesValidation changes, the form's enabled state is re-derived from Locked.
        Me.Enabled = Not Locked
    End Sub

    Private Sub PersonalFeeAndCredit_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error Resume Next
        Timer1.Interval = 10
        ' Clears any Enter press left over from before the form opened, so the first timer tick
        ' cannot confirm the dialog at once.
        GlobalEnterDown = False
        Timer1.Enabled = True
    End Sub

    Private Sub PersonalFeeAndCredit_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        ' Focus is set in Shown rather than Load because the controls can only take focus once the
        ' form is visible.
        ValueSize.Focus()
    End Sub

    Private Sub PersonalFeeAndCredit_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        Timer1.Stop()
    End Sub

    Private Sub PersonalFeeAndCredit_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        Timer1.Dispose()
    End Sub

    Private Sub ValueSize_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles ValueSize.KeyPress
        CheckMyInt(sender, e)
    End Sub

    Private Sub ValueSize_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ValueSize.TextChanged
        ' The value is checked against the range -32000 to 32000 on every edit, including pasted
        ' text.
        CheckInt(sender, True, -32000, 32000)
    End Sub

    Private Sub FromTarif_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles FromTarif.CheckedChanged

        ' The radio button being unchecked also raises CheckedChanged, so only the newly checked
        ' one acts here.
        If FromTarif.Checked = True Then
            PersParam.Visible = False
            ValueSize.Enabled = False
            ValueSize.Visible = False
            CurrencuLBL.Visible = False

            AutoDisable.Visible = False
            DisableDate.Visible = False
            SelectDate.Visible = False

        End If
    End Sub

    Private Sub Proz_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Proz.CheckedChanged

        If Proz.Checked = True Then
            ' The unit label shows "%" for a percentage, while the Absolute option shows the
            ' currency name instead.
            CurrencuLBL.Text = "%"
            PersParam.Visible = True
            ValueSize.Enabled = True
            ValueSize.Visible = True
            CurrencuLBL.Visible = True

            AutoDisable.Visible = True
            DisableDate.Visible = True
            SelectDate.Visible = True

        End If
    End Sub

    Private Sub Absolute_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Absolute.CheckedChanged
        If Absolute.Checked = True Then
            CurrencuLBL.Text = MyParams.CurrencyName
            PersParam.Visible = True
            ValueSize.Enabled = True
            ValueSize.Visible = True
            CurrencuLBL.Visible = True

            AutoDisable.Visible = True
            DisableDate.Visible = True
            SelectDate.Visible = True

        End If
    End Sub

    Private Sub CurrencuLBL_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CurrencuLBL.Click

    End Sub


    Private Sub CurrencuLBL_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CurrencuLBL.TextChanged
    End Sub

    'для хоткеев
    Friend WithEvents Timer1 As New System.Windows.Forms.Timer
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        On Error Resume Next
        ' The timer can still tick after disposal, so the handler leaves before touching the form.
        If Me.IsDisposed Then Exit Sub

        ' The key flags are global, so they are ignored while another window is in the foreground.
        If GetForegroundWindow() <> Me.Handle Then Exit Sub

        If GlobalCtrlDown And GlobalEnterDown Then
            ' The flag is cleared before confirming so that one held Enter press fires only once
            ' and not on every 10 ms tick.
            GlobalEnterDown = False
            Button1_Click(Me, Nothing)
        End If
    End Sub

    Private Sub DisableDate_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles DisableDate.KeyPress
        CheckMyDate(sender, e)

    End Sub

    Private Sub TextBox1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DisableDate.TextChanged
        CheckDate(sender)
    End Sub

    Private Sub Button10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelectDate.Click
        Try
            Using f As New CelendarFRM

            f.ShowTime = False
            ' The calendar opens on the typed date if it parses, otherwise on today plus 30
            ' months.
            If IsDate(DisableDate.Text) Then
                f.MonthCalendar1.SetDate(DisableDate.Text)
            Else
                f.MonthCalendar1.SetDate(Today.AddMonths(30))
            End If

            If f.ShowDialog = Windows.Forms.DialogResult.OK Then
                ' Only the start of the selected range is written back.
                DisableDate.Text = f.MonthCalendar1.SelectionRange.Start

            End If
            End Using
        Catch ex As Exception

        End Try
    End Sub

    Private Sub AutoDisable_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AutoDisable.CheckedChanged
        ' The date field and picker are usable only while auto-disable is on.
        DisableDate.Enabled = AutoDisable.Checked
        SelectDate.Enabled = AutoDisable.Checked
    End Sub

    Private Sub AutoDisable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AutoDisable.Click
        If sender.checked Then
            ' This runs only when the box becomes checked: a past date, for example yesterday, is
            ' moved to tomorrow, and then the picker opens on that date.
            If IsDate(DisableDate.Text) AndAlso DisableDate.Text < Today Then DisableDate.Text = Today.AddDays(1)
            Button10_Click(Me, Nothing)
        End If
    End Sub

End Class
End Namespace
