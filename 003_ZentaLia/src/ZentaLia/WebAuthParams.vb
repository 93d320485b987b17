' Dialog for two numeric settings whose OK and Cancel buttons close the form with the matching
' DialogResult. Each text box is filtered as the user types by CheckMyInt and rechecked after
' every change by CheckInt.
Namespace ZentaLia
    Public Class WebAuthParams

        Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
            ' DialogResult is set before Close so a caller of ShowDialog can read OK once the form
            ' is gone.
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        End Sub

        Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Close()
        End Sub

        Private Sub Timeout_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Timeout.KeyPress
            ' CheckMyInt gets the event args along with the box, so keystroke handling stays out
            ' of this form.
            CheckMyInt(Timeout, e)
        End Sub

        Private Sub Timeout_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timeout.TextChanged
            ' Apart from the box, the two CheckInt calls differ only in the last argument: 10 here
            ' and 1 for the auto-add box.
            CheckInt(Timeout, False, -32000, 10)
        End Sub

        Private Sub WEBAuthAutoAddMaxNums_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles WEBAuthAutoAddMaxNums.KeyPress
            CheckMyInt(WEBAuthAutoAddMaxNums, e)
        End Sub

        Private Sub WEBAuthAutoAddMaxNums_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles WEBAuthAutoAddMaxNums.TextChanged
            CheckInt(WEBAuthAutoAddMaxNums, False, -32000, 1)
        End Sub
    End Class
End Namespace
