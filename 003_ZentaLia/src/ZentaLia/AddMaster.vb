Namespace ZentaLia
''' <summary>
''' One master of the tickets (Masters): full name, telephone, e-mail, comment and whether a client
''' account is kept for him. FIO.Tag holds the name the dialog opened with ("" when adding).
''' </summary>
Friend Class AddMaster

    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub CButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CButton.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' The name is bad when empty or when another master (not the one being edited) has it.
    ''' </summary>
    Private Sub FIO_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles FIO.TextChanged
        Dim T As String = FIO.Text.Trim
        Dim Taken As Boolean = T <> CStr(FIO.Tag) AndAlso FindMasterIndex(T) > -1
        FIO.ForeColor = If(T.Length = 0 Or Taken, Bad_Data_Color, Good_Data_Color)
    End Sub

    Sub New()
        ' Runs before InitializeComponent, while the control fields are still Nothing.
        SLC.ReadTranslation(Me)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Private Sub AddMaster_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        Me.Enabled = Not Locked
    End Sub
End Class
End Namespace
