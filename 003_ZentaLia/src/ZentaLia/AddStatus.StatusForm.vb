Namespace ZentaLia
''' <summary>
''' A client status being added (Tag 0) or edited (Tag 1): its name in StatusName and its colour
''' as Button3's BackColor, which the button lets the user pick.
''' </summary>
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Friend Class AddStatus
    Inherits System.Windows.Forms.Form

    Friend WithEvents StatusName As System.Windows.Forms.TextBox
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button

    Friend Sub New()
        InitializeComponent()
        SLC.ReadTranslation(Me)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.StatusName = New System.Windows.Forms.TextBox()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        Me.StatusName.Location = New System.Drawing.Point(12, 12)
        Me.StatusName.Size = New System.Drawing.Size(230, 20)
        Me.StatusName.TabIndex = 0
        Me.StatusName.Name = "StatusName"
        Me.Button3.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button3.Location = New System.Drawing.Point(250, 11)
        Me.Button3.Size = New System.Drawing.Size(58, 22)
        Me.Button3.TabIndex = 1
        Me.Button3.Name = "Button3"
        Me.Button1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button1.Image = Global.My.Resources.Resources.stock_calc_accept
        Me.Button1.Location = New System.Drawing.Point(196, 40)
        Me.Button1.Size = New System.Drawing.Size(54, 30)
        Me.Button1.TabIndex = 2
        Me.Button1.Name = "Button1"
        Me.Button2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button2.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button2.Image = Global.My.Resources.Resources.stock_calc_cancel
        Me.Button2.Location = New System.Drawing.Point(254, 40)
        Me.Button2.Size = New System.Drawing.Size(54, 30)
        Me.Button2.TabIndex = 3
        Me.Button2.Name = "Button2"
        Me.AcceptButton = Me.Button1
        Me.CancelButton = Me.Button2
        Me.ClientSize = New System.Drawing.Size(320, 82)
        Me.Controls.Add(Me.StatusName)
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.Button2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Name = "AddStatus"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        DialogResult = DialogResult.OK
        Close()
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        Using CD As New ColorDialog
            CD.Color = Button3.BackColor
            If CD.ShowDialog = DialogResult.OK Then Button3.BackColor = CD.Color
        End Using
    End Sub

End Class
End Namespace
