Namespace ZentaLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FilterList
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
        Me.UseFilter1 = New System.Windows.Forms.CheckBox
        Me.FilterList1 = New System.Windows.Forms.ListView
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader
        Me.UseFilter2 = New System.Windows.Forms.CheckBox
        Me.FilterList2 = New System.Windows.Forms.ListView
        Me.ColumnHeader2 = New System.Windows.Forms.ColumnHeader
        Me.OK_Button = New System.Windows.Forms.Button
        Me.Cancel_Button = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'UseFilter1
        '
        Me.UseFilter1.AutoSize = True
        Me.UseFilter1.Location = New System.Drawing.Point(12, 12)
        Me.UseFilter1.Name = "UseFilter1"
        Me.UseFilter1.TabIndex = 0
        '
        'FilterList1
        '
        Me.FilterList1.CheckBoxes = True
        Me.FilterList1.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1})
        Me.FilterList1.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.FilterList1.Location = New System.Drawing.Point(12, 35)
        Me.FilterList1.Name = "FilterList1"
        Me.FilterList1.Size = New System.Drawing.Size(220, 250)
        Me.FilterList1.TabIndex = 1
        Me.FilterList1.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Width = 196
        '
        'UseFilter2
        '
        Me.UseFilter2.AutoSize = True
        Me.UseFilter2.Location = New System.Drawing.Point(244, 12)
        Me.UseFilter2.Name = "UseFilter2"
        Me.UseFilter2.TabIndex = 2
        '
        'FilterList2
        '
        Me.FilterList2.CheckBoxes = True
        Me.FilterList2.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader2})
        Me.FilterList2.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.FilterList2.Location = New System.Drawing.Point(244, 35)
        Me.FilterList2.Name = "FilterList2"
        Me.FilterList2.Size = New System.Drawing.Size(220, 250)
        Me.FilterList2.TabIndex = 3
        Me.FilterList2.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Width = 196
        '
        'OK_Button
        '
        Me.OK_Button.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.OK_Button.Location = New System.Drawing.Point(308, 295)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(75, 23)
        Me.OK_Button.TabIndex = 4
        '
        'Cancel_Button
        '
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(389, 295)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(75, 23)
        Me.Cancel_Button.TabIndex = 5
        '
        'FilterList
        '
        Me.AcceptButton = Me.OK_Button
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(476, 330)
        Me.Controls.Add(Me.UseFilter1)
        Me.Controls.Add(Me.FilterList1)
        Me.Controls.Add(Me.UseFilter2)
        Me.Controls.Add(Me.FilterList2)
        Me.Controls.Add(Me.OK_Button)
        Me.Controls.Add(Me.Cancel_Button)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FilterList"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents UseFilter1 As System.Windows.Forms.CheckBox
    Friend WithEvents FilterList1 As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents UseFilter2 As System.Windows.Forms.CheckBox
    Friend WithEvents FilterList2 As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
End Class
End Namespace
