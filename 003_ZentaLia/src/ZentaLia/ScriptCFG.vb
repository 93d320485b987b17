' A dialog whose two buttons close it with OK or Cancel. Setting DialogResult before Close lets a
' ShowDialog caller read the choice.
Imports ZentaLia.Core
Namespace ZentaLia
Public Class ScriptCFG
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        DialogResult = System.Windows.Forms.DialogResult.OK
        Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        DialogResult = System.Windows.Forms.DialogResult.Cancel
        Close()
    End Sub

    Private Sub ScriptCFG_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        ' The form stays disabled while the global Locked flag is set.
        Enabled = Not Locked
    End Sub

    Private Sub ScriptCFG_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
End Class
End Namespace
