Namespace ZentaLia
''' <summary>
''' Asks for the console password (MyParams.BillPassword holds its MD5). GoodPass tells the caller
''' whether the typed password matched.
''' </summary>
Friend Class BillLogin
    Friend GoodPass As Boolean = False
    ''' <summary>
    ''' True closes the window on a wrong password too (the caller only wants a confirmation and
    ''' reads GoodPass); False keeps it open for another try.
    ''' </summary>
    Friend NoClose As Boolean = False

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        GoodPass = GenerateMD5(PassText.Text) = MyParams.BillPassword
        If GoodPass Or NoClose Then
            Me.DialogResult = If(GoodPass, System.Windows.Forms.DialogResult.OK, System.Windows.Forms.DialogResult.Cancel)
            Me.Close()
        Else
            PassText.Text = ""
            PassText.Focus()
        End If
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

    Private Sub BillLogin_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        Me.Enabled = Not Locked
    End Sub
End Class
End Namespace
