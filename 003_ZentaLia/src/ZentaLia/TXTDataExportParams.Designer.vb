Namespace ZentaLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TXTDataExportParams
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(TXTDataExportParams))
        Me.CButton = New System.Windows.Forms.Button()
        Me.OKButton = New System.Windows.Forms.Button()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.TabChar = New System.Windows.Forms.TextBox()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ВыбратьВсеТарифыToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ColumnsList = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.DownPanel = New System.Windows.Forms.Panel()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.BallanceBox = New System.Windows.Forms.GroupBox()
        Me.BallanceOption2 = New System.Windows.Forms.RadioButton()
        Me.BallanceOption1 = New System.Windows.Forms.RadioButton()
        Me.IsTab = New System.Windows.Forms.CheckBox()
        Me.NewClientsOnTXTImport = New System.Windows.Forms.CheckBox()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.DownPanel.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.BallanceBox.SuspendLayout()
        Me.SuspendLayout()
        '
        'CButton
        '
        resources.ApplyResources(Me.CButton, "CButton")
        Me.CButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CButton.Name = "CButton"
        Me.CButton.UseVisualStyleBackColor = True
        '
        'OKButton
        '
        resources.ApplyResources(Me.OKButton, "OKButton")
        Me.OKButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.OKButton.Name = "OKButton"
        Me.OKButton.UseVisualStyleBackColor = True
        '
        'Label25
        '
        resources.ApplyResources(Me.Label25, "Label25")
        Me.Label25.Name = "Label25"
        '
        'TabChar
        '
        Me.TabChar.AcceptsTab = True
        resources.ApplyResources(Me.TabChar, "TabChar")
        Me.TabChar.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TabChar.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.TabChar.Name = "TabChar"
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ВыбратьВсеТарифыToolStripMenuItem, Me.ToolStripMenuItem2})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        resources.ApplyResources(Me.ContextMenuStrip1, "ContextMenuStrip1")
        '
        'ВыбратьВсеТарифыToolStripMenuItem
        '
        Me.ВыбратьВсеТарифыToolStripMenuItem.Image = My.Resources.Resources.tick_circle_frame_9744
        Me.ВыбратьВсеТарифыToolStripMenuItem.Name = "ВыбратьВсеТарифыToolStripMenuItem"
        resources.ApplyResources(Me.ВыбратьВсеТарифыToolStripMenuItem, "ВыбратьВсеТарифыToolStripMenuItem")
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Image = My.Resources.Resources.tick_circle_frame_9744_4
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        resources.ApplyResources(Me.ToolStripMenuItem2, "ToolStripMenuItem2")
        '
        'ColumnsList
        '
        Me.ColumnsList.AccessibleRole = System.Windows.Forms.AccessibleRole.None
        Me.ColumnsList.AllowDrop = True
        resources.ApplyResources(Me.ColumnsList, "ColumnsList")
        Me.ColumnsList.BackColor = System.Drawing.Color.White
        Me.ColumnsList.CheckBoxes = True
        Me.ColumnsList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1})
        Me.ColumnsList.ContextMenuStrip = Me.ContextMenuStrip1
        Me.ColumnsList.FullRowSelect = True
        Me.ColumnsList.GridLines = True
        Me.ColumnsList.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.ColumnsList.HideSelection = False
        Me.ColumnsList.MultiSelect = False
        Me.ColumnsList.Name = "ColumnsList"
        Me.ColumnsList.ShowGroups = False
        Me.ColumnsList.Sorting = System.Windows.Forms.SortOrder.Descending
        Me.ColumnsList.TabStop = False
        Me.ToolTip1.SetToolTip(Me.ColumnsList, resources.GetString("ColumnsList.ToolTip"))
        Me.ColumnsList.UseCompatibleStateImageBehavior = False
        Me.ColumnsList.View = System.Windows.Forms.View.Details
        Me.ColumnsList.VirtualMode = True
        '
        'ColumnHeader1
        '
        resources.ApplyResources(Me.ColumnHeader1, "ColumnHeader1")
        '
        'FlowLayoutPanel1
        '
        resources.ApplyResources(Me.FlowLayoutPanel1, "FlowLayoutPanel1")
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'DownPanel
        '
        Me.DownPanel.BackColor = System.Drawing.Color.White
        Me.DownPanel.Controls.Add(Me.PictureBox1)
        Me.DownPanel.Controls.Add(Me.Label28)
        resources.ApplyResources(Me.DownPanel, "DownPanel")
        Me.DownPanel.Name = "DownPanel"
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = My.Resources.Resources.information
        resources.ApplyResources(Me.PictureBox1, "PictureBox1")
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.TabStop = False
        '
        'Label28
        '
        resources.ApplyResources(Me.Label28, "Label28")
        Me.Label28.Name = "Label28"
        '
        'BallanceBox
        '
        Me.BallanceBox.Controls.Add(Me.BallanceOption2)
        Me.BallanceBox.Controls.Add(Me.BallanceOption1)
        resources.ApplyResources(Me.BallanceBox, "BallanceBox")
        Me.BallanceBox.Name = "BallanceBox"
        Me.BallanceBox.TabStop = False
        '
        'BallanceOption2
        '
        resources.ApplyResources(Me.BallanceOption2, "BallanceOption2")
        Me.BallanceOption2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.BallanceOption2.Name = "BallanceOption2"
        Me.BallanceOption2.TabStop = True
        Me.BallanceOption2.UseVisualStyleBackColor = True
        '
        'BallanceOption1
        '
        resources.ApplyResources(Me.BallanceOption1, "BallanceOption1")
        Me.BallanceOption1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.BallanceOption1.Name = "BallanceOption1"
        Me.BallanceOption1.TabStop = True
        Me.BallanceOption1.UseVisualStyleBackColor = True
        '
        'IsTab
        '
        resources.ApplyResources(Me.IsTab, "IsTab")
        Me.IsTab.Cursor = System.Windows.Forms.Cursors.Hand
        Me.IsTab.Name = "IsTab"
        Me.IsTab.UseVisualStyleBackColor = True
        '
        'NewClientsOnTXTImport
        '
        resources.ApplyResources(Me.NewClientsOnTXTImport, "NewClientsOnTXTImport")
        Me.NewClientsOnTXTImport.Cursor = System.Windows.Forms.Cursors.Hand
        Me.NewClientsOnTXTImport.Name = "NewClientsOnTXTImport"
        Me.NewClientsOnTXTImport.UseVisualStyleBackColor = True
        '
        'TXTDataExportParams
        '
        Me.AcceptButton = Me.OKButton
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CButton
        Me.Controls.Add(Me.NewClientsOnTXTImport)
        Me.Controls.Add(Me.IsTab)
        Me.Controls.Add(Me.BallanceBox)
        Me.Controls.Add(Me.ColumnsList)
        Me.Controls.Add(Me.DownPanel)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.FlowLayoutPanel1)
        Me.Controls.Add(Me.Label25)
        Me.Controls.Add(Me.TabChar)
        Me.Controls.Add(Me.CButton)
        Me.Controls.Add(Me.OKButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "TXTDataExportParams"
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.DownPanel.ResumeLayout(False)
        Me.DownPanel.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.BallanceBox.ResumeLayout(False)
        Me.BallanceBox.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents CButton As System.Windows.Forms.Button
    Friend WithEvents OKButton As System.Windows.Forms.Button
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents TabChar As System.Windows.Forms.TextBox
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ВыбратьВсеТарифыToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ColumnsList As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents FlowLayoutPanel1 As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents DownPanel As System.Windows.Forms.Panel
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents BallanceBox As System.Windows.Forms.GroupBox
    Friend WithEvents BallanceOption2 As System.Windows.Forms.RadioButton
    Friend WithEvents BallanceOption1 As System.Windows.Forms.RadioButton
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents IsTab As System.Windows.Forms.CheckBox
    Friend WithEvents NewClientsOnTXTImport As System.Windows.Forms.CheckBox
End Class
End Namespace
