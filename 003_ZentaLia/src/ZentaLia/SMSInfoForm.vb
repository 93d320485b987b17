' A dialog form whose two buttons both simply close it, with an empty Load handler.
Namespace ZentaLia
Friend Class SMSInfoForm

    ''' <summary>
    ''' Both button handlers only call Close and set no DialogResult.
    ''' </summary>
    Private Sub CButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CButton.Click
        Me.Close()
    End Sub

    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        Me.Close()
    End Sub

    Friend Sub New()
        ' ReadTranslation is handed the form before InitializeComponent runs, so the designer
        ' controls do not yet exist at that point.
        SLC.ReadTranslation(Me)
        InitializeComponent()
        ' Exposes the designer container through the Friend field components_.
        Me.components_ = Me.components
    End Sub

    Private Sub SMSInfoForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

End Class
End Namespace
