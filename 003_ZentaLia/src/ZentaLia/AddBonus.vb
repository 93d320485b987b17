Namespace ZentaLia
''' <summary>
''' One payment bonus: from the payment size BonusPaySize on, BonusSize is added (BonusConfig reads
''' both boxes after OK).
''' </summary>
Friend Class AddBonus

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Sub New()
        ' Runs before InitializeComponent, while the control fields are still Nothing.
        SLC.ReadTranslation(Me)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Private Sub AddBonus_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        Me.Enabled = Not Locked
    End Sub
End Class
End Namespace
