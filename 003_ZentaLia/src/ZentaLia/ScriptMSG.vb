Namespace ZentaLia
Friend Class ScriptMSG
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CButton.Click
        Me.Close()
    End Sub


    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        Me.Close()
    End Sub
    Public Sub New()
        SLC.ReadTranslation(Me)
        ' Этот вызов является обязательным для конструктора форм Windows Form.
        InitializeComponent()

        ' Добавьте все инициализирующие действия после вызова InitializeComponent().

    End Sub

    Private Sub ScriptMSG_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' Rechecked on every activation, so the dialog stays disabled while Locked is set.
        Me.Enabled = Not Locked
    End Sub

    Private Sub ScriptMSG_Load(sender As Object, e As EventArgs) Handles Me.Load

    End Sub
End Class
End Namespace
