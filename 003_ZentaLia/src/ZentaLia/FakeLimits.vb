' Dialog in which key presses and text changes in two text boxes go to shared check routines, with
' bounds -32000 to 32000 on every text change. A check box enables the speed panel, and the OK and
' cancel buttons set the dialog result before closing. Whenever the form is activated, it is
' disabled while Locked is true.
Namespace ZentaLia
Public Class FakeLimits

    Private Sub RxText_KeyPress(sender As Object, e As KeyPressEventArgs) Handles RxText.KeyPress

        CheckMyInt(sender, e)

    End Sub
    Private Sub RxText_TextChanged(sender As Object, e As EventArgs) Handles RxText.TextChanged

        CheckInt(sender, True, -32000, 32000)

    End Sub

    Private Sub TxText_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TxText.KeyPress

        CheckMyInt(sender, e)

    End Sub
    Private Sub TxText_TextChanged(sender As Object, e As EventArgs) Handles TxText.TextChanged

        ' TextChanged also fires for text that arrives without a key press, such as a paste, so
        ' the bounds are applied here as well.
        CheckInt(sender, True, -32000, 32000)

    End Sub

    Private Sub OKButton_Click(sender As Object, e As EventArgs) Handles OKButton.Click

        ' Setting DialogResult is what a ShowDialog caller reads to tell which button closed the
        ' form.
        DialogResult = System.Windows.Forms.DialogResult.OK

        Me.Close()
    End Sub

    Private Sub CButton_Click(sender As Object, e As EventArgs) Handles CButton.Click

        DialogResult = System.Windows.Forms.DialogResult.Cancel

        Me.Close()
    End Sub

    Private Sub LimitsOnOFF_CheckedChanged(sender As Object, e As EventArgs) Handles LimitsOnOFF.CheckedChanged

        ' This runs only when the check state changes, so the panel's starting state comes from
        ' its own initial Enabled value.
        SpeedPanel.Enabled = LimitsOnOFF.Checked

    End Sub
    Private Sub FakeLimits_Activated(sender As System.Object, e As System.EventArgs) Handles Me.Activated

        ' This is re-read on every activation, so a change to Locked takes effect the next time
        ' the form gains focus.
        Me.Enabled = Not Locked

    End Sub

    Private Sub FakeLimits_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load

    End Sub

End Class
End Namespace
