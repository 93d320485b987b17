Namespace ZentaLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AddSMSTemplate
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
        Me.TemplateText = New System.Windows.Forms.TextBox()
        Me.OKButton = New System.Windows.Forms.Button()
        Me.CButton = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'TemplateText
        '
        Me.TemplateText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TemplateText.Location = New System.Drawing.Point(12, 12)
        Me.TemplateText.Multiline = True
        Me.TemplateText.Name = "TemplateText"
        Me.TemplateText.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TemplateText.Size = New System.Drawing.Size(396, 160)
        Me.TemplateText.TabIndex = 0
        '
        'OKButton
        '
        Me.OKButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.OKButton.Image = Global.My.Resources.Resources.stock_calc_accept
        Me.OKButton.Location = New System.Drawing.Point(302, 180)
        Me.OKButton.Name = "OKButton"
        Me.OKButton.Size = New System.Drawing.Size(50, 28)
        Me.OKButton.TabIndex = 1
        Me.OKButton.UseVisualStyleBackColor = True
        '
        'CButton
        '
        Me.CButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CButton.Image = Global.My.Resources.Resources.stock_calc_cancel
        Me.CButton.Location = New System.Drawing.Point(358, 180)
        Me.CButton.Name = "CButton"
        Me.CButton.Size = New System.Drawing.Size(50, 28)
        Me.CButton.TabIndex = 2
        Me.CButton.UseVisualStyleBackColor = True
        '
        'AddSMSTemplate
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CButton
        Me.ClientSize = New System.Drawing.Size(420, 220)
        Me.Controls.Add(Me.CButton)
        Me.Controls.Add(Me.OKButton)
        Me.Controls.Add(Me.TemplateText)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AddSMSTemplate"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TemplateText As System.Windows.Forms.TextBox
    Friend WithEvents OKButton As System.Windows.Forms.Button
    Friend WithEvents CButton As System.Windows.Forms.Button
End Class
End Namespace
