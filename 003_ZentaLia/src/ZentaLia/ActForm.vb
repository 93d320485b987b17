Namespace ZentaLia
''' <summary>
''' Activation by a code: ActFRM0 opens it with the activation kind in Tag. The code entered is
''' for the activation service, which this program cannot reach; the window reports the refusal
''' and the licence state stays as it is.
''' </summary>
Friend Class ActForm

    Private Sub ActForm_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        KeyText.Text = ""
        KeyText.Focus()
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        If KeyText.Text.Trim.Length = 0 Then
            KeyText.Focus()
            Exit Sub
        End If
        MsgBox(Strings(611), MsgBoxStyle.Exclamation)
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

End Class
End Namespace
