Namespace ZentaLia
''' <summary>
''' A card selling point being added or edited: its name, address and contacts.
''' </summary>
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Friend Class AddSellCard
    Inherits System.Windows.Forms.Form

    Friend WithEvents NameText As System.Windows.Forms.TextBox
    Friend WithEvents AddressText As System.Windows.Forms.TextBox
    Friend WithEvents ContactsText As System.Windows.Forms.TextBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button

    Friend Sub New()
        InitializeComponent()
        SLC.ReadTranslation(Me)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.NameText = New System.Windows.Forms.TextBox()
        Me.AddressText = New System.Windows.Forms.TextBox()
        Me.ContactsText = New System.Windows.Forms.TextBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        Me.NameText.Location = New System.Drawing.Point(12, 12)
        Me.NameText.Size = New System.Drawing.Size(296, 20)
        Me.NameText.TabIndex = 0
        Me.NameText.Name = "NameText"
        Me.AddressText.Location = New System.Drawing.Point(12, 40)
        Me.AddressText.Size = New System.Drawing.Size(296, 20)
        Me.AddressText.TabIndex = 1
        Me.AddressText.Name = "AddressText"
        Me.ContactsText.Location = New System.Drawing.Point(12, 68)
        Me.ContactsText.Size = New System.Drawing.Size(296, 20)
        Me.ContactsText.TabIndex = 2
        Me.ContactsText.Name = "ContactsText"
        Me.Button1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button1.Image = Global.My.Resources.Resources.stock_calc_accept
        Me.Button1.Location = New System.Drawing.Point(196, 96)
        Me.Button1.Size = New System.Drawing.Size(54, 30)
        Me.Button1.TabIndex = 3
        Me.Button1.Name = "Button1"
        Me.Button2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button2.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button2.Image = Global.My.Resources.Resources.stock_calc_cancel
        Me.Button2.Location = New System.Drawing.Point(254, 96)
        Me.Button2.Size = New System.Drawing.Size(54, 30)
        Me.Button2.TabIndex = 4
        Me.Button2.Name = "Button2"
        Me.AcceptButton = Me.Button1
        Me.CancelButton = Me.Button2
        Me.ClientSize = New System.Drawing.Size(320, 138)
        Me.Controls.Add(Me.NameText)
        Me.Controls.Add(Me.AddressText)
        Me.Controls.Add(Me.ContactsText)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.Button2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Name = "AddSellCard"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        DialogResult = DialogResult.OK
        Close()
    End Sub

End Class
End Namespace
