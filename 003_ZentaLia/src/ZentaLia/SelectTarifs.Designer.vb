Namespace ZentaLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SelectTarifs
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SelectTarifs))
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.TarifsList = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ВыбратьВсеТарифыToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.СнятьВыделениеToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.ContextMenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Button2
        '
        resources.ApplyResources(Me.Button2, "Button2")
        Me.Button2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button2.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button2.Image = My.Resources.Resources.stock_calc_cancel
        Me.Button2.Name = "Button2"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Button1
        '
        resources.ApplyResources(Me.Button1, "Button1")
        Me.Button1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button1.Image = My.Resources.Resources.stock_calc_accept
        Me.Button1.Name = "Button1"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'TarifsList
        '
        Me.TarifsList.AccessibleRole = System.Windows.Forms.AccessibleRole.None
        Me.TarifsList.BackColor = System.Drawing.Color.White
        Me.TarifsList.CheckBoxes = True
        Me.TarifsList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1})
        Me.TarifsList.ContextMenuStrip = Me.ContextMenuStrip1
        Me.TarifsList.FullRowSelect = True
        Me.TarifsList.GridLines = True
        Me.TarifsList.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.TarifsList.HideSelection = False
        resources.ApplyResources(Me.TarifsList, "TarifsList")
        Me.TarifsList.Name = "TarifsList"
        Me.TarifsList.ShowGroups = False
        Me.TarifsList.SmallImageList = Me.ImageList1
        Me.TarifsList.UseCompatibleStateImageBehavior = False
        Me.TarifsList.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        resources.ApplyResources(Me.ColumnHeader1, "ColumnHeader1")
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ВыбратьВсеТарифыToolStripMenuItem, Me.СнятьВыделениеToolStripMenuItem1})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        resources.ApplyResources(Me.ContextMenuStrip1, "ContextMenuStrip1")
        '
        'ВыбратьВсеТарифыToolStripMenuItem
        '
        Me.ВыбратьВсеТарифыToolStripMenuItem.Image = My.Resources.Resources.tick_circle_frame_9744
        Me.ВыбратьВсеТарифыToolStripMenuItem.Name = "ВыбратьВсеТарифыToolStripMenuItem"
        resources.ApplyResources(Me.ВыбратьВсеТарифыToolStripMenuItem, "ВыбратьВсеТарифыToolStripMenuItem")
        '
        'СнятьВыделениеToolStripMenuItem1
        '
        Me.СнятьВыделениеToolStripMenuItem1.Image = My.Resources.Resources.tick_circle_frame_9744_4
        Me.СнятьВыделениеToolStripMenuItem1.Name = "СнятьВыделениеToolStripMenuItem1"
        resources.ApplyResources(Me.СнятьВыделениеToolStripMenuItem1, "СнятьВыделениеToolStripMenuItem1")
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "ManyPeoples.ico")
        Me.ImageList1.Images.SetKeyName(1, "utilities-file-archiver_1561_small.png")
        Me.ImageList1.Images.SetKeyName(2, "stock_group-cells_9150.png")
        '
        'Timer1
        '
        Me.Timer1.Enabled = True
        Me.Timer1.Interval = 1
        '
        'SelectTarifs
        '
        Me.AcceptButton = Me.Button1
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Button2
        Me.Controls.Add(Me.TarifsList)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SelectTarifs"
        Me.ShowInTaskbar = False
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents TarifsList As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ВыбратьВсеТарифыToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents СнятьВыделениеToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
End Class
End Namespace
