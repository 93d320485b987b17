<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MikroRTFmsg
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
        Me.RTFBox = New System.Windows.Forms.RichTextBox()
        Me.SuspendLayout()
        '
        'RTFBox
        '
        Me.RTFBox.BackColor = System.Drawing.Color.White
        Me.RTFBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RTFBox.Name = "RTFBox"
        Me.RTFBox.ReadOnly = True
        Me.RTFBox.TabIndex = 0
        '
        'MikroRTFmsg
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(420, 300)
        Me.Controls.Add(Me.RTFBox)
        Me.Name = "MikroRTFmsg"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents RTFBox As System.Windows.Forms.RichTextBox
End Class
