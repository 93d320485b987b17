' Dialog that closes with OK or Cancel through its two buttons. It is also disabled whenever the
' shared Locked flag is set.
Namespace ZentaLia
    Public Class XMLImport

        Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        End Sub

        Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Close()
        End Sub

        Private Sub XMLImport_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
            ' This runs on every activation, so a lock set while another window had focus still
            ' applies when the user returns.
            Me.Enabled = Not Locked
        End Sub


        Private Sub XMLImport_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        End Sub

    End Class
End Namespace
