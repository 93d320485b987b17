<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CallerIDlog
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
        Me.AllClients = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'AllClients
        '
        Me.AllClients.Location = New System.Drawing.Point(10, 10)
        Me.AllClients.Name = "AllClients"
        Me.AllClients.Size = New System.Drawing.Size(200, 20)
        Me.AllClients.TabIndex = 0
        '
        'CallerIDlog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(580, 366)
        Me.Controls.Add(Me.AllClients)
        Me.Name = "CallerIDlog"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents AllClients As System.Windows.Forms.CheckBox
End Class
