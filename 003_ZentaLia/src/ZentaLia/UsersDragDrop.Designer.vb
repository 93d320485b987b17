Namespace ZentaLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UsersDragDrop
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
        Me.UsersList = New System.Windows.Forms.ListView()
        Me.RemoveButton = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'AllClients
        '
        Me.AllClients.AutoSize = True
        Me.AllClients.Cursor = System.Windows.Forms.Cursors.Hand
        Me.AllClients.Location = New System.Drawing.Point(12, 12)
        Me.AllClients.Size = New System.Drawing.Size(15, 14)
        Me.AllClients.TabIndex = 0
        Me.AllClients.UseVisualStyleBackColor = True
        Me.AllClients.Name = "AllClients"
        '
        'UsersList
        '
        Me.UsersList.AllowDrop = True
        Me.UsersList.FullRowSelect = True
        Me.UsersList.HideSelection = False
        Me.UsersList.Location = New System.Drawing.Point(12, 34)
        Me.UsersList.Size = New System.Drawing.Size(296, 250)
        Me.UsersList.TabIndex = 1
        Me.UsersList.UseCompatibleStateImageBehavior = False
        Me.UsersList.View = System.Windows.Forms.View.List
        Me.UsersList.Name = "UsersList"
        '
        'RemoveButton
        '
        Me.RemoveButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.RemoveButton.Enabled = False
        Me.RemoveButton.Image = Global.My.Resources.Resources.edit_remove
        Me.RemoveButton.Location = New System.Drawing.Point(12, 292)
        Me.RemoveButton.Size = New System.Drawing.Size(50, 28)
        Me.RemoveButton.TabIndex = 2
        Me.RemoveButton.UseVisualStyleBackColor = True
        Me.RemoveButton.Name = "RemoveButton"
        '
        'Button1
        '
        Me.Button1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button1.Image = Global.My.Resources.Resources.stock_calc_accept
        Me.Button1.Location = New System.Drawing.Point(202, 292)
        Me.Button1.Size = New System.Drawing.Size(50, 28)
        Me.Button1.TabIndex = 3
        Me.Button1.UseVisualStyleBackColor = True
        Me.Button1.Name = "Button1"
        '
        'Button2
        '
        Me.Button2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button2.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button2.Image = Global.My.Resources.Resources.stock_calc_cancel
        Me.Button2.Location = New System.Drawing.Point(258, 292)
        Me.Button2.Size = New System.Drawing.Size(50, 28)
        Me.Button2.TabIndex = 4
        Me.Button2.UseVisualStyleBackColor = True
        Me.Button2.Name = "Button2"
        '
        'UsersDragDrop
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AcceptButton = Me.Button1
        Me.CancelButton = Me.Button2
        Me.ClientSize = New System.Drawing.Size(320, 332)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.RemoveButton)
        Me.Controls.Add(Me.UsersList)
        Me.Controls.Add(Me.AllClients)
        Me.Name = "UsersDragDrop"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents AllClients As System.Windows.Forms.CheckBox
    Friend WithEvents UsersList As System.Windows.Forms.ListView
    Friend WithEvents RemoveButton As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
End Class
End Namespace
