<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainLogin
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
        Me.ServerLabel = New System.Windows.Forms.Label()
        Me.ServerText = New System.Windows.Forms.TextBox()
        Me.LoginLabel = New System.Windows.Forms.Label()
        Me.LoginText = New System.Windows.Forms.TextBox()
        Me.PassLabel = New System.Windows.Forms.Label()
        Me.PassText = New System.Windows.Forms.TextBox()
        Me.StateLabel = New System.Windows.Forms.Label()
        Me.ConnectButton = New System.Windows.Forms.Button()
        Me.CButton = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'ServerLabel
        '
        Me.ServerLabel.AutoSize = True
        Me.ServerLabel.Location = New System.Drawing.Point(12, 15)
        Me.ServerLabel.Name = "ServerLabel"
        Me.ServerLabel.Text = "Server (host:port)"
        '
        'ServerText
        '
        Me.ServerText.Location = New System.Drawing.Point(130, 12)
        Me.ServerText.Name = "ServerText"
        Me.ServerText.Size = New System.Drawing.Size(200, 20)
        Me.ServerText.TabIndex = 0
        '
        'LoginLabel
        '
        Me.LoginLabel.AutoSize = True
        Me.LoginLabel.Location = New System.Drawing.Point(12, 41)
        Me.LoginLabel.Name = "LoginLabel"
        Me.LoginLabel.Text = "Login"
        '
        'LoginText
        '
        Me.LoginText.Location = New System.Drawing.Point(130, 38)
        Me.LoginText.Name = "LoginText"
        Me.LoginText.Size = New System.Drawing.Size(200, 20)
        Me.LoginText.TabIndex = 1
        '
        'PassLabel
        '
        Me.PassLabel.AutoSize = True
        Me.PassLabel.Location = New System.Drawing.Point(12, 67)
        Me.PassLabel.Name = "PassLabel"
        Me.PassLabel.Text = "Password"
        '
        'PassText
        '
        Me.PassText.Location = New System.Drawing.Point(130, 64)
        Me.PassText.Name = "PassText"
        Me.PassText.Size = New System.Drawing.Size(200, 20)
        Me.PassText.TabIndex = 2
        Me.PassText.UseSystemPasswordChar = True
        '
        'StateLabel
        '
        Me.StateLabel.Location = New System.Drawing.Point(12, 92)
        Me.StateLabel.Name = "StateLabel"
        Me.StateLabel.Size = New System.Drawing.Size(318, 32)
        '
        'ConnectButton
        '
        Me.ConnectButton.Location = New System.Drawing.Point(174, 130)
        Me.ConnectButton.Name = "ConnectButton"
        Me.ConnectButton.Size = New System.Drawing.Size(75, 23)
        Me.ConnectButton.TabIndex = 3
        Me.ConnectButton.Text = "OK"
        '
        'CButton
        '
        Me.CButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CButton.Location = New System.Drawing.Point(255, 130)
        Me.CButton.Name = "CButton"
        Me.CButton.Size = New System.Drawing.Size(75, 23)
        Me.CButton.TabIndex = 4
        Me.CButton.Text = "Cancel"
        '
        'MainLogin
        '
        Me.AcceptButton = Me.ConnectButton
        Me.CancelButton = Me.CButton
        Me.ClientSize = New System.Drawing.Size(344, 165)
        Me.Controls.Add(Me.ServerLabel)
        Me.Controls.Add(Me.ServerText)
        Me.Controls.Add(Me.LoginLabel)
        Me.Controls.Add(Me.LoginText)
        Me.Controls.Add(Me.PassLabel)
        Me.Controls.Add(Me.PassText)
        Me.Controls.Add(Me.StateLabel)
        Me.Controls.Add(Me.ConnectButton)
        Me.Controls.Add(Me.CButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "MainLogin"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "MellaRio"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents ServerLabel As System.Windows.Forms.Label
    Friend WithEvents ServerText As System.Windows.Forms.TextBox
    Friend WithEvents LoginLabel As System.Windows.Forms.Label
    Friend WithEvents LoginText As System.Windows.Forms.TextBox
    Friend WithEvents PassLabel As System.Windows.Forms.Label
    Friend WithEvents PassText As System.Windows.Forms.TextBox
    Friend WithEvents StateLabel As System.Windows.Forms.Label
    Friend WithEvents ConnectButton As System.Windows.Forms.Button
    Friend WithEvents CButton As System.Windows.Forms.Button
End Class
