Namespace ZentaLia
''' <summary>
''' RoboKassa payment settings; the settings window fills the boxes and reads them back after OK.
''' </summary>
Friend Class RoboKassa_Prefences

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Keys typed into the commission boxes go through CheckMyInt, as in the other payment settings.
    ''' </summary>
    Private Sub OnlinePayComm_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles OnlinePayComm.KeyPress, OnlinePayComm2.KeyPress
        Call Core.CheckMyInt(sender, e)
    End Sub

    Sub New()
        ' Runs before InitializeComponent, while the control fields are still Nothing.
        SLC.ReadTranslation(Me)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Private Sub RoboKassa_Prefences_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        Me.Enabled = Not Locked
    End Sub
End Class
End Namespace
