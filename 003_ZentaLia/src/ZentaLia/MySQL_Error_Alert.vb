' Shows the stored update error value from MyParams as text in TextBox1, refreshing it on every
' layout pass of the form.
Imports ZentaLia.Settings.MyEnums
Imports ZentaLia.Core
Namespace ZentaLia
Public Class MySQL_Error_Alert

    Private Sub MySQL_Error_Alert_Layout(ByVal sender As Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles Me.Layout
        TextBox1.Text = MyParams.MySLQ_Update_Errors.ToString
    End Sub

    Private Sub MySQL_Error_Alert_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
End Class
End Namespace
