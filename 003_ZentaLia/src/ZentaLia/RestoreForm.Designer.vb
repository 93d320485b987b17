Namespace ZentaLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RestoreForm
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
        Me.BackupsList = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeader2 = New System.Windows.Forms.ColumnHeader()
        Me.RestoreButton = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'BackupsList
        '
        Me.BackupsList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2})
        Me.BackupsList.FullRowSelect = True
        Me.BackupsList.HideSelection = False
        Me.BackupsList.Location = New System.Drawing.Point(12, 12)
        Me.BackupsList.MultiSelect = False
        Me.BackupsList.Size = New System.Drawing.Size(376, 250)
        Me.BackupsList.TabIndex = 0
        Me.BackupsList.UseCompatibleStateImageBehavior = False
        Me.BackupsList.View = System.Windows.Forms.View.Details
        Me.BackupsList.Name = "BackupsList"
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Width = 220
        Me.ColumnHeader1.Name = "ColumnHeader1"
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Width = 130
        Me.ColumnHeader2.Name = "ColumnHeader2"
        '
        'RestoreButton
        '
        Me.RestoreButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.RestoreButton.Enabled = False
        Me.RestoreButton.Image = Global.My.Resources.Resources.restore
        Me.RestoreButton.Location = New System.Drawing.Point(282, 270)
        Me.RestoreButton.Size = New System.Drawing.Size(50, 28)
        Me.RestoreButton.TabIndex = 1
        Me.RestoreButton.UseVisualStyleBackColor = True
        Me.RestoreButton.Name = "RestoreButton"
        '
        'Button2
        '
        Me.Button2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button2.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button2.Image = Global.My.Resources.Resources.stock_calc_cancel
        Me.Button2.Location = New System.Drawing.Point(338, 270)
        Me.Button2.Size = New System.Drawing.Size(50, 28)
        Me.Button2.TabIndex = 2
        Me.Button2.UseVisualStyleBackColor = True
        Me.Button2.Name = "Button2"
        '
        'RestoreForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Button2
        Me.ClientSize = New System.Drawing.Size(400, 310)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.RestoreButton)
        Me.Controls.Add(Me.BackupsList)
        Me.Name = "RestoreForm"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents BackupsList As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents RestoreButton As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
End Class
End Namespace
