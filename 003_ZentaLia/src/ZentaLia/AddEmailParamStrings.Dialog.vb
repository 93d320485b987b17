Namespace ZentaLia
''' <summary>
''' A parsing rule of the mail or SMS payment reader being added or edited: the parameter text
''' to find, its replacement and the text to remove.
''' </summary>
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Friend Class AddEmailParamStrings
    Inherits System.Windows.Forms.Form

    Friend WithEvents ParamText As System.Windows.Forms.TextBox
    Friend WithEvents ReplaceText As System.Windows.Forms.TextBox
    Friend WithEvents RemoveText As System.Windows.Forms.TextBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button

    Friend Sub New()
        InitializeComponent()
        SLC.ReadTranslation(Me)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ParamText = New System.Windows.Forms.TextBox()
        Me.ReplaceText = New System.Windows.Forms.TextBox()
        Me.RemoveText = New System.Windows.Forms.TextBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        Me.ParamText.Location = New System.Drawing.Point(12, 12)
        Me.ParamText.Size = New System.Drawing.Size(296, 20)
        Me.ParamText.TabIndex = 0
        Me.ParamText.Name = "ParamText"
        Me.ReplaceText.Location = New System.Drawing.Point(12, 40)
        Me.ReplaceText.Size = New System.Drawing.Size(296, 20)
        Me.ReplaceText.TabIndex = 1
        Me.ReplaceText.Name = "ReplaceText"
        Me.RemoveText.Location = New System.Drawing.Point(12, 68)
        Me.RemoveText.Size = New System.Drawing.Size(296, 20)
        Me.RemoveText.TabIndex = 2
        Me.RemoveText.Name = "RemoveText"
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
        Me.Controls.Add(Me.ParamText)
        Me.Controls.Add(Me.ReplaceText)
        Me.Controls.Add(Me.RemoveText)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.Button2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Name = "AddEmailParamStrings"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        DialogResult = DialogResult.OK
        Close()
    End Sub

End Class
End Namespace
