<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MikroScriptMSG
    Inherits System.Windows.Forms.Form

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

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.StateImage = New System.Windows.Forms.PictureBox()
        Me.LblMsg = New System.Windows.Forms.Label()
        Me.OKButton = New System.Windows.Forms.Button()
        Me.FRMCancelButton = New System.Windows.Forms.Button()
        Me.Diagnose = New System.Windows.Forms.Button()
        CType(Me.StateImage, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'StateImage
        '
        Me.StateImage.Location = New System.Drawing.Point(12, 12)
        Me.StateImage.Name = "StateImage"
        Me.StateImage.Size = New System.Drawing.Size(48, 48)
        Me.StateImage.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.StateImage.TabIndex = 0
        Me.StateImage.TabStop = False
        '
        'LblMsg
        '
        Me.LblMsg.Location = New System.Drawing.Point(70, 12)
        Me.LblMsg.Name = "LblMsg"
        Me.LblMsg.Size = New System.Drawing.Size(262, 70)
        Me.LblMsg.TabIndex = 1
        '
        'OKButton
        '
        Me.OKButton.Location = New System.Drawing.Point(176, 90)
        Me.OKButton.Name = "OKButton"
        Me.OKButton.Size = New System.Drawing.Size(75, 23)
        Me.OKButton.TabIndex = 2
        Me.OKButton.Text = "ОК"
        Me.OKButton.UseVisualStyleBackColor = True
        '
        'FRMCancelButton
        '
        Me.FRMCancelButton.Location = New System.Drawing.Point(257, 90)
        Me.FRMCancelButton.Name = "FRMCancelButton"
        Me.FRMCancelButton.Size = New System.Drawing.Size(75, 23)
        Me.FRMCancelButton.TabIndex = 3
        Me.FRMCancelButton.Text = "Отмена"
        Me.FRMCancelButton.UseVisualStyleBackColor = True
        Me.FRMCancelButton.Visible = False
        '
        'Diagnose
        '
        Me.Diagnose.Location = New System.Drawing.Point(12, 90)
        Me.Diagnose.Name = "Diagnose"
        Me.Diagnose.Size = New System.Drawing.Size(100, 23)
        Me.Diagnose.TabIndex = 4
        Me.Diagnose.Text = "Диагностика"
        Me.Diagnose.UseVisualStyleBackColor = True
        Me.Diagnose.Visible = False
        '
        'MikroScriptMSG
        '
        Me.AcceptButton = Me.OKButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(344, 125)
        Me.Controls.Add(Me.Diagnose)
        Me.Controls.Add(Me.FRMCancelButton)
        Me.Controls.Add(Me.OKButton)
        Me.Controls.Add(Me.LblMsg)
        Me.Controls.Add(Me.StateImage)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "MikroScriptMSG"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "MikroAgent"
        CType(Me.StateImage, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents StateImage As System.Windows.Forms.PictureBox
    Friend WithEvents LblMsg As System.Windows.Forms.Label
    Friend WithEvents OKButton As System.Windows.Forms.Button
    Friend WithEvents FRMCancelButton As System.Windows.Forms.Button
    Friend WithEvents Diagnose As System.Windows.Forms.Button
End Class
