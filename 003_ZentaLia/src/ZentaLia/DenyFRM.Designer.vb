Namespace ZentaLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DenyFRM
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DenyFRM))
        Me.CButton = New System.Windows.Forms.Button()
        Me.OKButton = New System.Windows.Forms.Button()
        Me.AtAddr = New System.Windows.Forms.ComboBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.ToAddr = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.ActionBox = New System.Windows.Forms.ComboBox()
        Me.MainBox = New System.Windows.Forms.GroupBox()
        Me.NameText = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.TiksList = New System.Windows.Forms.ListView()
        Me.ColumnHeader9 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader10 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ВыбратьВсеТарифыToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.ProtoBox = New System.Windows.Forms.ComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.ToPort = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.AtPort = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.OnOff = New System.Windows.Forms.CheckBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.MainBox.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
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
        'AtAddr
        '
        Me.AtAddr.Cursor = System.Windows.Forms.Cursors.Hand
        Me.AtAddr.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.AtAddr.FormattingEnabled = True
        resources.ApplyResources(Me.AtAddr, "AtAddr")
        Me.AtAddr.Name = "AtAddr"
        Me.ToolTip1.SetToolTip(Me.AtAddr, resources.GetString("AtAddr.ToolTip"))
        '
        'Label10
        '
        resources.ApplyResources(Me.Label10, "Label10")
        Me.Label10.Name = "Label10"
        '
        'ToAddr
        '
        Me.ToAddr.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ToAddr.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ToAddr.FormattingEnabled = True
        resources.ApplyResources(Me.ToAddr, "ToAddr")
        Me.ToAddr.Name = "ToAddr"
        Me.ToolTip1.SetToolTip(Me.ToAddr, resources.GetString("ToAddr.ToolTip"))
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'ActionBox
        '
        Me.ActionBox.BackColor = System.Drawing.SystemColors.Control
        Me.ActionBox.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ActionBox.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.ActionBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ActionBox.FormattingEnabled = True
        Me.ActionBox.Items.AddRange(New Object() {resources.GetString("ActionBox.Items"), resources.GetString("ActionBox.Items1")})
        resources.ApplyResources(Me.ActionBox, "ActionBox")
        Me.ActionBox.Name = "ActionBox"
        Me.ToolTip1.SetToolTip(Me.ActionBox, resources.GetString("ActionBox.ToolTip"))
        '
        'MainBox
        '
        resources.ApplyResources(Me.MainBox, "MainBox")
        Me.MainBox.Controls.Add(Me.NameText)
        Me.MainBox.Controls.Add(Me.Label6)
        Me.MainBox.Controls.Add(Me.GroupBox4)
        Me.MainBox.Controls.Add(Me.GroupBox2)
        Me.MainBox.Controls.Add(Me.GroupBox1)
        Me.MainBox.Name = "MainBox"
        Me.MainBox.TabStop = False
        '
        'NameText
        '
        Me.NameText.AcceptsTab = True
        Me.NameText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.NameText, "NameText")
        Me.NameText.Name = "NameText"
        Me.ToolTip1.SetToolTip(Me.NameText, resources.GetString("NameText.ToolTip"))
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.Name = "Label6"
        '
        'GroupBox4
        '
        resources.ApplyResources(Me.GroupBox4, "GroupBox4")
        Me.GroupBox4.Controls.Add(Me.TiksList)
        Me.GroupBox4.Controls.Add(Me.Label7)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.TabStop = False
        '
        'TiksList
        '
        Me.TiksList.Activation = System.Windows.Forms.ItemActivation.OneClick
        Me.TiksList.AllowColumnReorder = True
        resources.ApplyResources(Me.TiksList, "TiksList")
        Me.TiksList.CheckBoxes = True
        Me.TiksList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader9, Me.ColumnHeader10})
        Me.TiksList.ContextMenuStrip = Me.ContextMenuStrip1
        Me.TiksList.FullRowSelect = True
        Me.TiksList.GridLines = True
        Me.TiksList.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.TiksList.HideSelection = False
        Me.TiksList.MultiSelect = False
        Me.TiksList.Name = "TiksList"
        Me.TiksList.ShowItemToolTips = True
        Me.TiksList.UseCompatibleStateImageBehavior = False
        Me.TiksList.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader9
        '
        resources.ApplyResources(Me.ColumnHeader9, "ColumnHeader9")
        '
        'ColumnHeader10
        '
        resources.ApplyResources(Me.ColumnHeader10, "ColumnHeader10")
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ВыбратьВсеТарифыToolStripMenuItem, Me.ToolStripMenuItem3})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        resources.ApplyResources(Me.ContextMenuStrip1, "ContextMenuStrip1")
        '
        'ВыбратьВсеТарифыToolStripMenuItem
        '
        Me.ВыбратьВсеТарифыToolStripMenuItem.Image = My.Resources.Resources.tick_circle_frame_9744
        Me.ВыбратьВсеТарифыToolStripMenuItem.Name = "ВыбратьВсеТарифыToolStripMenuItem"
        resources.ApplyResources(Me.ВыбратьВсеТарифыToolStripMenuItem, "ВыбратьВсеТарифыToolStripMenuItem")
        '
        'ToolStripMenuItem3
        '
        Me.ToolStripMenuItem3.Image = My.Resources.Resources.tick_circle_frame_9744_4
        Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
        resources.ApplyResources(Me.ToolStripMenuItem3, "ToolStripMenuItem3")
        '
        'Label7
        '
        resources.ApplyResources(Me.Label7, "Label7")
        Me.Label7.Name = "Label7"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Label10)
        Me.GroupBox2.Controls.Add(Me.ActionBox)
        Me.GroupBox2.Controls.Add(Me.AtAddr)
        Me.GroupBox2.Controls.Add(Me.Label2)
        Me.GroupBox2.Controls.Add(Me.Label1)
        Me.GroupBox2.Controls.Add(Me.ToAddr)
        resources.ApplyResources(Me.GroupBox2, "GroupBox2")
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.TabStop = False
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.ProtoBox)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Controls.Add(Me.ToPort)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.AtPort)
        Me.GroupBox1.Controls.Add(Me.Label3)
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        '
        'ProtoBox
        '
        Me.ProtoBox.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ProtoBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ProtoBox.FormattingEnabled = True
        Me.ProtoBox.Items.AddRange(New Object() {resources.GetString("ProtoBox.Items"), resources.GetString("ProtoBox.Items1"), resources.GetString("ProtoBox.Items2"), resources.GetString("ProtoBox.Items3"), resources.GetString("ProtoBox.Items4")})
        resources.ApplyResources(Me.ProtoBox, "ProtoBox")
        Me.ProtoBox.Name = "ProtoBox"
        Me.ToolTip1.SetToolTip(Me.ProtoBox, resources.GetString("ProtoBox.ToolTip"))
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        '
        'ToPort
        '
        Me.ToPort.AcceptsTab = True
        Me.ToPort.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.ToPort, "ToPort")
        Me.ToPort.Name = "ToPort"
        Me.ToolTip1.SetToolTip(Me.ToPort, resources.GetString("ToPort.ToolTip"))
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'AtPort
        '
        Me.AtPort.AcceptsTab = True
        Me.AtPort.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.AtPort, "AtPort")
        Me.AtPort.Name = "AtPort"
        Me.ToolTip1.SetToolTip(Me.AtPort, resources.GetString("AtPort.ToolTip"))
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'OnOff
        '
        resources.ApplyResources(Me.OnOff, "OnOff")
        Me.OnOff.Checked = True
        Me.OnOff.CheckState = System.Windows.Forms.CheckState.Checked
        Me.OnOff.Cursor = System.Windows.Forms.Cursors.Hand
        Me.OnOff.Name = "OnOff"
        Me.ToolTip1.SetToolTip(Me.OnOff, resources.GetString("OnOff.ToolTip"))
        Me.OnOff.UseVisualStyleBackColor = True
        '
        'ToolTip1
        '
        Me.ToolTip1.AutoPopDelay = 25000
        Me.ToolTip1.InitialDelay = 500
        Me.ToolTip1.IsBalloon = True
        Me.ToolTip1.ReshowDelay = 100
        '
        'DenyFRM
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CButton
        Me.Controls.Add(Me.OnOff)
        Me.Controls.Add(Me.MainBox)
        Me.Controls.Add(Me.CButton)
        Me.Controls.Add(Me.OKButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "DenyFRM"
        Me.MainBox.ResumeLayout(False)
        Me.MainBox.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents CButton As System.Windows.Forms.Button
    Friend WithEvents OKButton As System.Windows.Forms.Button
    Friend WithEvents AtAddr As System.Windows.Forms.ComboBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents ToAddr As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ActionBox As System.Windows.Forms.ComboBox
    Friend WithEvents MainBox As System.Windows.Forms.GroupBox
    Friend WithEvents OnOff As System.Windows.Forms.CheckBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents ToPort As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents AtPort As System.Windows.Forms.TextBox
    Friend WithEvents ProtoBox As System.Windows.Forms.ComboBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Public WithEvents TiksList As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader9 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader10 As System.Windows.Forms.ColumnHeader
    Friend WithEvents NameText As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ВыбратьВсеТарифыToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem3 As System.Windows.Forms.ToolStripMenuItem
End Class
End Namespace
