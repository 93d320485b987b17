Namespace ZentaLia
Public Class SMS_To_Master
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub SMS_To_Master_Activated(sender As Object, e As EventArgs) Handles MyBase.Activated
        ' Rechecked on every activation, so a lock set while the form was in the background
        ' applies once it regains focus.
        Me.Enabled = Not Core.Locked
    End Sub

    Private Sub SMS_To_Master_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub
End Class
End Namespace
