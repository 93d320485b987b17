<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Add_IPTVPORTAL_User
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
        Me.TV_User_ID = New System.Windows.Forms.TextBox()
        Me.TV_User_Login = New System.Windows.Forms.TextBox()
        Me.TV_User_Pass = New System.Windows.Forms.TextBox()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'TV_User_ID
        '
        Me.TV_User_ID.Location = New System.Drawing.Point(10, 12)
        Me.TV_User_ID.Name = "TV_User_ID"
        Me.TV_User_ID.Size = New System.Drawing.Size(200, 20)
        Me.TV_User_ID.TabIndex = 0
        '
        'TV_User_Login
        '
        Me.TV_User_Login.Location = New System.Drawing.Point(10, 38)
        Me.TV_User_Login.Name = "TV_User_Login"
        Me.TV_User_Login.Size = New System.Drawing.Size(200, 20)
        Me.TV_User_Login.TabIndex = 1
        '
        'TV_User_Pass
        '
        Me.TV_User_Pass.Location = New System.Drawing.Point(10, 64)
        Me.TV_User_Pass.Name = "TV_User_Pass"
        Me.TV_User_Pass.Size = New System.Drawing.Size(200, 20)
        Me.TV_User_Pass.TabIndex = 2
        '
        'OK_Button
        '
        Me.OK_Button.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.OK_Button.Location = New System.Drawing.Point(10, 96)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(90, 26)
        Me.OK_Button.TabIndex = 3
        '
        'Cancel_Button
        '
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(110, 96)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(90, 26)
        Me.Cancel_Button.TabIndex = 4
        '
        'Add_IPTVPORTAL_User
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(230, 134)
        Me.Controls.Add(Me.TV_User_ID)
        Me.Controls.Add(Me.TV_User_Login)
        Me.Controls.Add(Me.TV_User_Pass)
        Me.Controls.Add(Me.OK_Button)
        Me.Controls.Add(Me.Cancel_Button)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Add_IPTVPORTAL_User"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents TV_User_ID As System.Windows.Forms.TextBox
    Friend WithEvents TV_User_Login As System.Windows.Forms.TextBox
    Friend WithEvents TV_User_Pass As System.Windows.Forms.TextBox
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
End Class
