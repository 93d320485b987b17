' Collects a date and an amount for a scheduled payment in a modal dialog. The date can be typed
' into Data1 or picked in CelendarFRM with time shown, and a form opened with Tag 0 launches that
' picker at once. Both fields pass their keystrokes and text to shared validators, whose
' Bad_Data_Color marking the closing handler reads to refuse an OK close with a bad date and to
' reset a bad amount to 0.
Namespace ZentaLia
Public Class AddScheduledPay
    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        Dim CelendarFRM1 = New CelendarFRM
        CelendarFRM1.ShowTime = True
        ' The picker starts at the typed date when it parses, otherwise at today, and Data1
        ' changes only when the picker returns OK.
        If IsDate(Data1.Text) Then
            CelendarFRM1.SetTime(CDate(Data1.Text))
        Else
            CelendarFRM1.SetTime(Today)
        End If
        If CelendarFRM1.ShowDialog() = DialogResult.OK Then
            Data1.Text = CelendarFRM1.OutDate
        End If
        CelendarFRM1.Dispose()
        CelendarFRM1 = Nothing
    End Sub
    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
    Private Sub CButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CButton.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
    Private Sub Summ_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Summ.KeyPress
        CheckMyInt(sender, e)
    End Sub
    Private Sub Summ_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Summ.TextChanged
        CheckInt(sender, False, -32000, 32000)
        ' Non-numeric text keeps the previous background; for example "-5" turns it pink and "0"
        ' turns it green.
        If IsNumeric(sender.text) Then
            If CSng(sender.text) >= 0 Then
                Summ.BackColor = Color.FromArgb(225, 255, 225)
            Else
                Summ.BackColor = Color.FromArgb(255, 225, 225)
            End If
        End If

    End Sub
    Private Sub Data1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Data1.KeyPress
        CheckMyDate(sender, e)
    End Sub

    Private Sub Data1_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Data1.TextChanged
        CheckDate(sender)
    End Sub


    Private Sub AddScheduledPay_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        CurrLBL.Text = MyParams.CurrencyName
        ' Locked is checked again on every activation, so the whole form stays disabled while it
        ' is set.
        Enabled = Not Locked

    End Sub
    Private Sub AddScheduledPay_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Only an OK close is checked, so Cancel closes even with a bad date; setting e.Cancel
        ' keeps the dialog open for correction.
        If (Data1.ForeColor = Bad_Data_Color) And DialogResult = Windows.Forms.DialogResult.OK Then
            MsgBox(Strings(315), MsgBoxStyle.Exclamation)
            Data1.SelectAll()
            Data1.Focus()
            e.Cancel = True
            Exit Sub
        End If
        ' This reset runs for Cancel closes as well as OK closes.
        If Summ.ForeColor = Bad_Data_Color Then
            Summ.Text = 0
        End If
    End Sub

    Private Sub AddScheduledPay_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub
    Private Sub AddScheduledPay_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' A Tag of 0 opens the picker as soon as the form appears.
        If Me.Tag = 0 Then
            Button1_Click(Me, Nothing)
        End If
    End Sub
End Class
End Namespace
