Namespace ZentaLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AutoSyntax
    Inherits System.Windows.Forms.Form

    'Форма переопределяет dispose для очистки списка компонентов.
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

    'Является обязательной для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    'Примечание: следующая процедура является обязательной для конструктора форм Windows Forms
    'Для ее изменения используйте конструктор форм Windows Form.  
    'Не изменяйте ее в редакторе исходного кода.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.HideTimer = New System.Windows.Forms.Timer(Me.components)
        Me.SyntaxBox = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.SuspendLayout()
        '
        'HideTimer
        '
        Me.HideTimer.Enabled = True
        Me.HideTimer.Interval = 10
        '
        'SyntaxBox
        '
        Me.SyntaxBox.Activation = System.Windows.Forms.ItemActivation.OneClick
        Me.SyntaxBox.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1})
        Me.SyntaxBox.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SyntaxBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SyntaxBox.FullRowSelect = True
        Me.SyntaxBox.GridLines = True
        Me.SyntaxBox.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.SyntaxBox.HideSelection = False
        Me.SyntaxBox.Location = New System.Drawing.Point(0, 0)
        Me.SyntaxBox.MultiSelect = False
        Me.SyntaxBox.Name = "SyntaxBox"
        Me.SyntaxBox.ShowGroups = False
        Me.SyntaxBox.Size = New System.Drawing.Size(300, 300)
        Me.SyntaxBox.TabIndex = 0
        Me.SyntaxBox.UseCompatibleStateImageBehavior = False
        Me.SyntaxBox.View = System.Windows.Forms.View.Details
        Me.SyntaxBox.VirtualMode = True
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Width = 235
        '
        'AutoSyntax
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(300, 300)
        Me.ControlBox = False
        Me.Controls.Add(Me.SyntaxBox)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(300, 300)
        Me.MinimizeBox = False
        Me.Name = "AutoSyntax"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.TopMost = True
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents HideTimer As System.Windows.Forms.Timer
    Friend WithEvents SyntaxBox As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
End Class
End Namespace
