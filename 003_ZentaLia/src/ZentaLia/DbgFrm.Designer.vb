Namespace ZentaLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DbgFrm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DbgFrm))
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.VariableName = New System.Windows.Forms.Label()
        Me.VariableValue = New System.Windows.Forms.Label()
        Me.ArrayList = New System.Windows.Forms.ListView()
        Me.No = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.LoginText = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.КопироватьToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Panel1.SuspendLayout()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.BackColor = System.Drawing.Color.White
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Name = "Panel1"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'VariableName
        '
        resources.ApplyResources(Me.VariableName, "VariableName")
        Me.VariableName.Name = "VariableName"
        '
        'VariableValue
        '
        resources.ApplyResources(Me.VariableValue, "VariableValue")
        Me.VariableValue.Name = "VariableValue"
        '
        'ArrayList
        '
        Me.ArrayList.AccessibleRole = System.Windows.Forms.AccessibleRole.None
        resources.ApplyResources(Me.ArrayList, "ArrayList")
        Me.ArrayList.BackColor = System.Drawing.Color.White
        Me.ArrayList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.No, Me.LoginText})
        Me.ArrayList.ContextMenuStrip = Me.ContextMenuStrip1
        Me.ArrayList.FullRowSelect = True
        Me.ArrayList.GridLines = True
        Me.ArrayList.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.ArrayList.HideSelection = False
        Me.ArrayList.Name = "ArrayList"
        Me.ArrayList.Sorting = System.Windows.Forms.SortOrder.Descending
        Me.ArrayList.TabStop = False
        Me.ArrayList.UseCompatibleStateImageBehavior = False
        Me.ArrayList.View = System.Windows.Forms.View.Details
        Me.ArrayList.VirtualMode = True
        '
        'No
        '
        Me.No.Tag = "No"
        resources.ApplyResources(Me.No, "No")
        '
        'LoginText
        '
        Me.LoginText.Tag = "LoginText"
        resources.ApplyResources(Me.LoginText, "LoginText")
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.КопироватьToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        resources.ApplyResources(Me.ContextMenuStrip1, "ContextMenuStrip1")
        '
        'КопироватьToolStripMenuItem
        '
        Me.КопироватьToolStripMenuItem.Image = Global.My.Resources.Resources.page_2_copy_6168
        Me.КопироватьToolStripMenuItem.Name = "КопироватьToolStripMenuItem"
        resources.ApplyResources(Me.КопироватьToolStripMenuItem, "КопироватьToolStripMenuItem")
        '
        'DbgFrm
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ControlBox = False
        Me.Controls.Add(Me.ArrayList)
        Me.Controls.Add(Me.VariableValue)
        Me.Controls.Add(Me.VariableName)
        Me.Controls.Add(Me.Panel1)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DbgFrm"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.TopMost = True
        Me.Panel1.ResumeLayout(False)
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Panel1 As Panel
    Friend WithEvents Label1 As Label
    Friend WithEvents VariableName As Label
    Friend WithEvents VariableValue As Label
    Friend WithEvents ArrayList As ListView
    Friend WithEvents No As ColumnHeader
    Friend WithEvents LoginText As ColumnHeader
    Friend WithEvents ContextMenuStrip1 As ContextMenuStrip
    Friend WithEvents КопироватьToolStripMenuItem As ToolStripMenuItem
End Class
End Namespace
