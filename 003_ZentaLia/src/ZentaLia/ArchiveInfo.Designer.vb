Namespace ZentaLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ArchiveInfo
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ArchiveInfo))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.ToArchiveAfter = New System.Windows.Forms.TextBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ToArchiveIfNegativeBallance = New System.Windows.Forms.CheckBox()
        Me.AutoGetOutFromArchive = New System.Windows.Forms.CheckBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.FreeArchiveIP = New System.Windows.Forms.CheckBox()
        Me.TarifsAndGroupsList = New System.Windows.Forms.ListView()
        Me.ColumnHeader13 = CType(New System.Windows.Forms.ColumnHeader(),System.Windows.Forms.ColumnHeader)
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ВыбратьВсеТарифыToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.СнятьВыделениеToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        CType(Me.PictureBox1,System.ComponentModel.ISupportInitialize).BeginInit
        Me.GroupBox1.SuspendLayout
        Me.ContextMenuStrip1.SuspendLayout
        Me.SuspendLayout
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = My.Resources.Resources.utilities_file_archiver_1561
        resources.ApplyResources(Me.PictureBox1, "PictureBox1")
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.TabStop = false
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'Button1
        '
        resources.ApplyResources(Me.Button1, "Button1")
        Me.Button1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button1.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button1.Name = "Button1"
        Me.Button1.UseVisualStyleBackColor = true
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'ToArchiveAfter
        '
        Me.ToArchiveAfter.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.ToArchiveAfter, "ToArchiveAfter")
        Me.ToArchiveAfter.Name = "ToArchiveAfter"
        Me.ToolTip1.SetToolTip(Me.ToArchiveAfter, resources.GetString("ToArchiveAfter.ToolTip"))
        '
        'ToolTip1
        '
        Me.ToolTip1.AutoPopDelay = 25000
        Me.ToolTip1.InitialDelay = 500
        Me.ToolTip1.IsBalloon = true
        Me.ToolTip1.ReshowDelay = 100
        '
        'ToArchiveIfNegativeBallance
        '
        resources.ApplyResources(Me.ToArchiveIfNegativeBallance, "ToArchiveIfNegativeBallance")
        Me.ToArchiveIfNegativeBallance.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ToArchiveIfNegativeBallance.Name = "ToArchiveIfNegativeBallance"
        Me.ToolTip1.SetToolTip(Me.ToArchiveIfNegativeBallance, resources.GetString("ToArchiveIfNegativeBallance.ToolTip"))
        Me.ToArchiveIfNegativeBallance.UseVisualStyleBackColor = true
        '
        'AutoGetOutFromArchive
        '
        resources.ApplyResources(Me.AutoGetOutFromArchive, "AutoGetOutFromArchive")
        Me.AutoGetOutFromArchive.Cursor = System.Windows.Forms.Cursors.Hand
        Me.AutoGetOutFromArchive.Name = "AutoGetOutFromArchive"
        Me.AutoGetOutFromArchive.UseVisualStyleBackColor = true
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.FreeArchiveIP)
        Me.GroupBox1.Controls.Add(Me.ToArchiveIfNegativeBallance)
        Me.GroupBox1.Controls.Add(Me.TarifsAndGroupsList)
        Me.GroupBox1.Controls.Add(Me.AutoGetOutFromArchive)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Controls.Add(Me.ToArchiveAfter)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.Label3)
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = false
        '
        'FreeArchiveIP
        '
        resources.ApplyResources(Me.FreeArchiveIP, "FreeArchiveIP")
        Me.FreeArchiveIP.Cursor = System.Windows.Forms.Cursors.Hand
        Me.FreeArchiveIP.Name = "FreeArchiveIP"
        Me.FreeArchiveIP.UseVisualStyleBackColor = true
        '
        'TarifsAndGroupsList
        '
        Me.TarifsAndGroupsList.AccessibleRole = System.Windows.Forms.AccessibleRole.None
        Me.TarifsAndGroupsList.AllowDrop = true
        resources.ApplyResources(Me.TarifsAndGroupsList, "TarifsAndGroupsList")
        Me.TarifsAndGroupsList.AutoArrange = false
        Me.TarifsAndGroupsList.BackColor = System.Drawing.Color.White
        Me.TarifsAndGroupsList.CheckBoxes = true
        Me.TarifsAndGroupsList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader13})
        Me.TarifsAndGroupsList.ContextMenuStrip = Me.ContextMenuStrip1
        Me.TarifsAndGroupsList.FullRowSelect = true
        Me.TarifsAndGroupsList.GridLines = true
        Me.TarifsAndGroupsList.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.TarifsAndGroupsList.HideSelection = false
        Me.TarifsAndGroupsList.Name = "TarifsAndGroupsList"
        Me.TarifsAndGroupsList.SmallImageList = Me.ImageList1
        Me.TarifsAndGroupsList.TabStop = false
        Me.TarifsAndGroupsList.UseCompatibleStateImageBehavior = false
        Me.TarifsAndGroupsList.View = System.Windows.Forms.View.Details
        Me.TarifsAndGroupsList.VirtualMode = true
        '
        'ColumnHeader13
        '
        resources.ApplyResources(Me.ColumnHeader13, "ColumnHeader13")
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
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"),System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "ManyPeoples.png")
        Me.ImageList1.Images.SetKeyName(1, "stock_group-cells_9150.png")
        '
        'ArchiveInfo
        '
        Me.AcceptButton = Me.Button1
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Button1
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = false
        Me.MinimizeBox = false
        Me.Name = "ArchiveInfo"
        CType(Me.PictureBox1,System.ComponentModel.ISupportInitialize).EndInit
        Me.GroupBox1.ResumeLayout(false)
        Me.GroupBox1.PerformLayout
        Me.ContextMenuStrip1.ResumeLayout(false)
        Me.ResumeLayout(false)
        Me.PerformLayout

End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents ToArchiveAfter As System.Windows.Forms.TextBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents AutoGetOutFromArchive As System.Windows.Forms.CheckBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents TarifsAndGroupsList As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader13 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents ToArchiveIfNegativeBallance As System.Windows.Forms.CheckBox
    Friend WithEvents FreeArchiveIP As System.Windows.Forms.CheckBox
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ВыбратьВсеТарифыToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents СнятьВыделениеToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
End Class
End Namespace
