Namespace My

    Partial Friend Class MyApplication

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.Uninstall.Form1
        End Sub

    End Class

End Namespace
