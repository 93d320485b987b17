Namespace My

    Partial Friend Class MyApplication

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.MT_Starter.StarterForm
        End Sub

    End Class

End Namespace
