' A dialog that saves a checkbox choice into the shared settings object when its button closes it.
' Clicking a label opens a web page through the shell.
Namespace ZentaLia
Public Class ServiceMessage
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' The checkbox value is written back only on this button path.
        MyParams.InfoAboutMikroREMOTE = InfoAboutMikroREMOTE.Checked
        Me.Close()
    End Sub

    Private Sub Label7_Click(sender As System.Object, e As System.EventArgs) Handles Label7.Click
        Try
            Dim PHA As New Process
            PHA.StartInfo.FileName = "http://wiki.billing.example/index.php/EldaTor_REMOTE"
            PHA.Start()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub ServiceMessage_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

    End Sub
End Class
End Namespace
