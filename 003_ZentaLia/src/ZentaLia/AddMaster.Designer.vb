Namespace ZentaLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AddMaster
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.FIO = New System.Windows.Forms.TextBox()
        Me.Tel = New System.Windows.Forms.TextBox()
        Me.Email = New System.Windows.Forms.TextBox()
        Me.Comment = New System.Windows.Forms.TextBox()
        Me.CreateLinkedUser = New System.Windows.Forms.CheckBox()
        Me.OKButton = New System.Windows.Forms.Button()
        Me.CButton = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'FIO
        '
        Me.FIO.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.FIO.Location = New System.Drawing.Point(12, 12)
        Me.FIO.Name = "FIO"
        Me.FIO.Size = New System.Drawing.Size(296, 20)
        Me.FIO.TabIndex = 0
        '
        'Tel
        '
        Me.Tel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Tel.Location = New System.Drawing.Point(12, 38)
        Me.Tel.Name = "Tel"
        Me.Tel.Size = New System.Drawing.Size(296, 20)
        Me.Tel.TabIndex = 1
        '
        'Email
        '
        Me.Email.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Email.Location = New System.Drawing.Point(12, 64)
        Me.Email.Name = "Email"
        Me.Email.Size = New System.Drawing.Size(296, 20)
        Me.Email.TabIndex = 2
        '
        'Comment
        '
        Me.Comment.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Comment.Location = New System.Drawing.Point(12, 90)
        Me.Comment.Multiline = True
        Me.Comment.Name = "Comment"
        Me.Comment.Size = New System.Drawing.Size(296, 60)
        Me.Comment.TabIndex = 3
        '
        'CreateLinkedUser
        '
        Me.CreateLinkedUser.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CreateLinkedUser.Location = New System.Drawing.Point(12, 156)
        Me.CreateLinkedUser.Name = "CreateLinkedUser"
        Me.CreateLinkedUser.Size = New System.Drawing.Size(296, 20)
        Me.CreateLinkedUser.TabIndex = 4
        Me.CreateLinkedUser.UseVisualStyleBackColor = True
        '
        'OKButton
        '
        Me.OKButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.OKButton.Image = Global.My.Resources.Resources.stock_calc_accept
        Me.OKButton.Location = New System.Drawing.Point(202, 184)
        Me.OKButton.Name = "OKButton"
        Me.OKButton.Size = New System.Drawing.Size(50, 28)
        Me.OKButton.TabIndex = 5
        Me.OKButton.UseVisualStyleBackColor = True
        '
        'CButton
        '
        Me.CButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CButton.Image = Global.My.Resources.Resources.stock_calc_cancel
        Me.CButton.Location = New System.Drawing.Point(258, 184)
        Me.CButton.Name = "CButton"
        Me.CButton.Size = New System.Drawing.Size(50, 28)
        Me.CButton.TabIndex = 6
        Me.CButton.UseVisualStyleBackColor = True
        '
        'AddMaster
        '
        Me.AcceptButton = Me.OKButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CButton
        Me.ClientSize = New System.Drawing.Size(320, 224)
        Me.Controls.Add(Me.CButton)
        Me.Controls.Add(Me.OKButton)
        Me.Controls.Add(Me.CreateLinkedUser)
        Me.Controls.Add(Me.Comment)
        Me.Controls.Add(Me.Email)
        Me.Controls.Add(Me.Tel)
        Me.Controls.Add(Me.FIO)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AddMaster"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents FIO As System.Windows.Forms.TextBox
    Friend WithEvents Tel As System.Windows.Forms.TextBox
    Friend WithEvents Email As System.Windows.Forms.TextBox
    Friend WithEvents Comment As System.Windows.Forms.TextBox
    Friend WithEvents CreateLinkedUser As System.Windows.Forms.CheckBox
    Friend WithEvents OKButton As System.Windows.Forms.Button
    Friend WithEvents CButton As System.Windows.Forms.Button
End Class
End Namespace
