Namespace ZentaLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LanFRM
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(LanFRM))
        Me.Label1 = New System.Windows.Forms.Label
        Me.CButton = New System.Windows.Forms.Button
        Me.OKButton = New System.Windows.Forms.Button
        Me.NameText = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.LansList = New System.Windows.Forms.RichTextBox
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.КопироватьToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ВставитьToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ВырезатьToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator
        Me.ОтменитьToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ПовторитьToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.UsrLbl = New System.Windows.Forms.Label
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.Label5 = New System.Windows.Forms.Label
        Me.RxCorrection = New System.Windows.Forms.TextBox
        Me.Currency = New System.Windows.Forms.Label
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.TxCorrection = New System.Windows.Forms.TextBox
        Me.TxTrafCorrection = New System.Windows.Forms.TextBox
        Me.RxTrafCorrection = New System.Windows.Forms.TextBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.TrafficBox = New System.Windows.Forms.GroupBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.ErrPanel = New System.Windows.Forms.Panel
        Me.Button7 = New System.Windows.Forms.Button
        Me.Label8 = New System.Windows.Forms.Label
        Me.UseTrafficCost = New System.Windows.Forms.CheckBox
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.ContextMenuStrip2 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ВыбратьВсеТарифыToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripMenuItem
        Me.TiksList = New System.Windows.Forms.ListView
        Me.ColumnHeader9 = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader10 = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.GroupBox4 = New System.Windows.Forms.GroupBox
        Me.ContextMenuStrip1.SuspendLayout()
        Me.TrafficBox.SuspendLayout()
        Me.ErrPanel.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.ContextMenuStrip2.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        Me.ToolTip1.SetToolTip(Me.Label1, resources.GetString("Label1.ToolTip"))
        '
        'CButton
        '
        resources.ApplyResources(Me.CButton, "CButton")
        Me.CButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CButton.Name = "CButton"
        Me.ToolTip1.SetToolTip(Me.CButton, resources.GetString("CButton.ToolTip"))
        Me.CButton.UseVisualStyleBackColor = True
        '
        'OKButton
        '
        resources.ApplyResources(Me.OKButton, "OKButton")
        Me.OKButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.OKButton.Name = "OKButton"
        Me.ToolTip1.SetToolTip(Me.OKButton, resources.GetString("OKButton.ToolTip"))
        Me.OKButton.UseVisualStyleBackColor = True
        '
        'NameText
        '
        Me.NameText.AcceptsTab = True
        resources.ApplyResources(Me.NameText, "NameText")
        Me.NameText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.NameText.Name = "NameText"
        Me.ToolTip1.SetToolTip(Me.NameText, resources.GetString("NameText.ToolTip"))
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        Me.ToolTip1.SetToolTip(Me.Label2, resources.GetString("Label2.ToolTip"))
        '
        'LansList
        '
        resources.ApplyResources(Me.LansList, "LansList")
        Me.LansList.ContextMenuStrip = Me.ContextMenuStrip1
        Me.LansList.DetectUrls = False
        Me.LansList.Name = "LansList"
        Me.ToolTip1.SetToolTip(Me.LansList, resources.GetString("LansList.ToolTip"))
        '
        'ContextMenuStrip1
        '
        resources.ApplyResources(Me.ContextMenuStrip1, "ContextMenuStrip1")
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.КопироватьToolStripMenuItem, Me.ВставитьToolStripMenuItem, Me.ВырезатьToolStripMenuItem, Me.ToolStripMenuItem1, Me.ОтменитьToolStripMenuItem, Me.ПовторитьToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ToolTip1.SetToolTip(Me.ContextMenuStrip1, resources.GetString("ContextMenuStrip1.ToolTip"))
        '
        'КопироватьToolStripMenuItem
        '
        resources.ApplyResources(Me.КопироватьToolStripMenuItem, "КопироватьToolStripMenuItem")
        Me.КопироватьToolStripMenuItem.Image = My.Resources.Resources.page_2_copy_6168
        Me.КопироватьToolStripMenuItem.Name = "КопироватьToolStripMenuItem"
        '
        'ВставитьToolStripMenuItem
        '
        resources.ApplyResources(Me.ВставитьToolStripMenuItem, "ВставитьToolStripMenuItem")
        Me.ВставитьToolStripMenuItem.Image = My.Resources.Resources.page_paste_5993
        Me.ВставитьToolStripMenuItem.Name = "ВставитьToolStripMenuItem"
        '
        'ВырезатьToolStripMenuItem
        '
        resources.ApplyResources(Me.ВырезатьToolStripMenuItem, "ВырезатьToolStripMenuItem")
        Me.ВырезатьToolStripMenuItem.Image = My.Resources.Resources.cut_6573
        Me.ВырезатьToolStripMenuItem.Name = "ВырезатьToolStripMenuItem"
        '
        'ToolStripMenuItem1
        '
        resources.ApplyResources(Me.ToolStripMenuItem1, "ToolStripMenuItem1")
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        '
        'ОтменитьToolStripMenuItem
        '
        resources.ApplyResources(Me.ОтменитьToolStripMenuItem, "ОтменитьToolStripMenuItem")
        Me.ОтменитьToolStripMenuItem.Image = My.Resources.Resources.undo_8551
        Me.ОтменитьToolStripMenuItem.Name = "ОтменитьToolStripMenuItem"
        '
        'ПовторитьToolStripMenuItem
        '
        resources.ApplyResources(Me.ПовторитьToolStripMenuItem, "ПовторитьToolStripMenuItem")
        Me.ПовторитьToolStripMenuItem.Image = My.Resources.Resources.redo_8551
        Me.ПовторитьToolStripMenuItem.Name = "ПовторитьToolStripMenuItem"
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        Me.ToolTip1.SetToolTip(Me.Label3, resources.GetString("Label3.ToolTip"))
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        Me.ToolTip1.SetToolTip(Me.Label4, resources.GetString("Label4.ToolTip"))
        '
        'UsrLbl
        '
        resources.ApplyResources(Me.UsrLbl, "UsrLbl")
        Me.UsrLbl.ForeColor = System.Drawing.Color.Green
        Me.UsrLbl.Name = "UsrLbl"
        Me.ToolTip1.SetToolTip(Me.UsrLbl, resources.GetString("UsrLbl.ToolTip"))
        '
        'Timer1
        '
        Me.Timer1.Interval = 1500
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        Me.ToolTip1.SetToolTip(Me.Label5, resources.GetString("Label5.ToolTip"))
        '
        'RxCorrection
        '
        Me.RxCorrection.AcceptsTab = True
        resources.ApplyResources(Me.RxCorrection, "RxCorrection")
        Me.RxCorrection.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.RxCorrection.Name = "RxCorrection"
        Me.ToolTip1.SetToolTip(Me.RxCorrection, resources.GetString("RxCorrection.ToolTip"))
        '
        'Currency
        '
        resources.ApplyResources(Me.Currency, "Currency")
        Me.Currency.Name = "Currency"
        Me.ToolTip1.SetToolTip(Me.Currency, resources.GetString("Currency.ToolTip"))
        '
        'ToolTip1
        '
        Me.ToolTip1.AutoPopDelay = 25000
        Me.ToolTip1.InitialDelay = 500
        Me.ToolTip1.IsBalloon = True
        Me.ToolTip1.ReshowDelay = 100
        '
        'TxCorrection
        '
        Me.TxCorrection.AcceptsTab = True
        resources.ApplyResources(Me.TxCorrection, "TxCorrection")
        Me.TxCorrection.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TxCorrection.Name = "TxCorrection"
        Me.ToolTip1.SetToolTip(Me.TxCorrection, resources.GetString("TxCorrection.ToolTip"))
        '
        'TxTrafCorrection
        '
        Me.TxTrafCorrection.AcceptsTab = True
        resources.ApplyResources(Me.TxTrafCorrection, "TxTrafCorrection")
        Me.TxTrafCorrection.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TxTrafCorrection.Name = "TxTrafCorrection"
        Me.ToolTip1.SetToolTip(Me.TxTrafCorrection, resources.GetString("TxTrafCorrection.ToolTip"))
        '
        'RxTrafCorrection
        '
        Me.RxTrafCorrection.AcceptsTab = True
        resources.ApplyResources(Me.RxTrafCorrection, "RxTrafCorrection")
        Me.RxTrafCorrection.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.RxTrafCorrection.Name = "RxTrafCorrection"
        Me.ToolTip1.SetToolTip(Me.RxTrafCorrection, resources.GetString("RxTrafCorrection.ToolTip"))
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.Name = "Label6"
        Me.ToolTip1.SetToolTip(Me.Label6, resources.GetString("Label6.ToolTip"))
        '
        'Label7
        '
        resources.ApplyResources(Me.Label7, "Label7")
        Me.Label7.Name = "Label7"
        Me.ToolTip1.SetToolTip(Me.Label7, resources.GetString("Label7.ToolTip"))
        '
        'TrafficBox
        '
        resources.ApplyResources(Me.TrafficBox, "TrafficBox")
        Me.TrafficBox.Controls.Add(Me.Label9)
        Me.TrafficBox.Controls.Add(Me.TxTrafCorrection)
        Me.TrafficBox.Controls.Add(Me.Label10)
        Me.TrafficBox.Controls.Add(Me.RxTrafCorrection)
        Me.TrafficBox.Controls.Add(Me.ErrPanel)
        Me.TrafficBox.Controls.Add(Me.Label6)
        Me.TrafficBox.Controls.Add(Me.TxCorrection)
        Me.TrafficBox.Controls.Add(Me.Label7)
        Me.TrafficBox.Controls.Add(Me.Currency)
        Me.TrafficBox.Controls.Add(Me.RxCorrection)
        Me.TrafficBox.Controls.Add(Me.Label5)
        Me.TrafficBox.Name = "TrafficBox"
        Me.TrafficBox.TabStop = False
        Me.ToolTip1.SetToolTip(Me.TrafficBox, resources.GetString("TrafficBox.ToolTip"))
        '
        'Label9
        '
        resources.ApplyResources(Me.Label9, "Label9")
        Me.Label9.Name = "Label9"
        Me.ToolTip1.SetToolTip(Me.Label9, resources.GetString("Label9.ToolTip"))
        '
        'Label10
        '
        resources.ApplyResources(Me.Label10, "Label10")
        Me.Label10.Name = "Label10"
        Me.ToolTip1.SetToolTip(Me.Label10, resources.GetString("Label10.ToolTip"))
        '
        'ErrPanel
        '
        resources.ApplyResources(Me.ErrPanel, "ErrPanel")
        Me.ErrPanel.BackColor = System.Drawing.Color.Pink
        Me.ErrPanel.Controls.Add(Me.Button7)
        Me.ErrPanel.Controls.Add(Me.Label8)
        Me.ErrPanel.Name = "ErrPanel"
        Me.ToolTip1.SetToolTip(Me.ErrPanel, resources.GetString("ErrPanel.ToolTip"))
        '
        'Button7
        '
        resources.ApplyResources(Me.Button7, "Button7")
        Me.Button7.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button7.Name = "Button7"
        Me.ToolTip1.SetToolTip(Me.Button7, resources.GetString("Button7.ToolTip"))
        Me.Button7.UseVisualStyleBackColor = True
        '
        'Label8
        '
        resources.ApplyResources(Me.Label8, "Label8")
        Me.Label8.Name = "Label8"
        Me.ToolTip1.SetToolTip(Me.Label8, resources.GetString("Label8.ToolTip"))
        '
        'UseTrafficCost
        '
        resources.ApplyResources(Me.UseTrafficCost, "UseTrafficCost")
        Me.UseTrafficCost.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseTrafficCost.Name = "UseTrafficCost"
        Me.ToolTip1.SetToolTip(Me.UseTrafficCost, resources.GetString("UseTrafficCost.ToolTip"))
        Me.UseTrafficCost.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Controls.Add(Me.LansList)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        Me.ToolTip1.SetToolTip(Me.GroupBox1, resources.GetString("GroupBox1.ToolTip"))
        '
        'ContextMenuStrip2
        '
        resources.ApplyResources(Me.ContextMenuStrip2, "ContextMenuStrip2")
        Me.ContextMenuStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ВыбратьВсеТарифыToolStripMenuItem, Me.ToolStripMenuItem3})
        Me.ContextMenuStrip2.Name = "ContextMenuStrip1"
        Me.ToolTip1.SetToolTip(Me.ContextMenuStrip2, resources.GetString("ContextMenuStrip2.ToolTip"))
        '
        'ВыбратьВсеТарифыToolStripMenuItem
        '
        resources.ApplyResources(Me.ВыбратьВсеТарифыToolStripMenuItem, "ВыбратьВсеТарифыToolStripMenuItem")
        Me.ВыбратьВсеТарифыToolStripMenuItem.Image = My.Resources.Resources.tick_circle_frame_9744
        Me.ВыбратьВсеТарифыToolStripMenuItem.Name = "ВыбратьВсеТарифыToolStripMenuItem"
        '
        'ToolStripMenuItem3
        '
        resources.ApplyResources(Me.ToolStripMenuItem3, "ToolStripMenuItem3")
        Me.ToolStripMenuItem3.Image = My.Resources.Resources.tick_circle_frame_9744_4
        Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
        '
        'TiksList
        '
        resources.ApplyResources(Me.TiksList, "TiksList")
        Me.TiksList.Activation = System.Windows.Forms.ItemActivation.OneClick
        Me.TiksList.AllowColumnReorder = True
        Me.TiksList.CheckBoxes = True
        Me.TiksList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader9, Me.ColumnHeader10})
        Me.TiksList.ContextMenuStrip = Me.ContextMenuStrip2
        Me.TiksList.FullRowSelect = True
        Me.TiksList.GridLines = True
        Me.TiksList.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.TiksList.HideSelection = False
        Me.TiksList.MultiSelect = False
        Me.TiksList.Name = "TiksList"
        Me.TiksList.ShowItemToolTips = True
        Me.ToolTip1.SetToolTip(Me.TiksList, resources.GetString("TiksList.ToolTip"))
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
        'GroupBox4
        '
        resources.ApplyResources(Me.GroupBox4, "GroupBox4")
        Me.GroupBox4.Controls.Add(Me.TiksList)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.TabStop = False
        Me.ToolTip1.SetToolTip(Me.GroupBox4, resources.GetString("GroupBox4.ToolTip"))
        '
        'LanFRM
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CButton
        Me.Controls.Add(Me.GroupBox4)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.UseTrafficCost)
        Me.Controls.Add(Me.TrafficBox)
        Me.Controls.Add(Me.NameText)
        Me.Controls.Add(Me.UsrLbl)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.CButton)
        Me.Controls.Add(Me.OKButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "LanFRM"
        Me.ToolTip1.SetToolTip(Me, resources.GetString("$this.ToolTip"))
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.TrafficBox.ResumeLayout(False)
        Me.TrafficBox.PerformLayout()
        Me.ErrPanel.ResumeLayout(False)
        Me.ErrPanel.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.ContextMenuStrip2.ResumeLayout(False)
        Me.GroupBox4.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents CButton As System.Windows.Forms.Button
    Friend WithEvents OKButton As System.Windows.Forms.Button
    Friend WithEvents NameText As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents LansList As System.Windows.Forms.RichTextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents UsrLbl As System.Windows.Forms.Label
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents RxCorrection As System.Windows.Forms.TextBox
    Friend WithEvents Currency As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents TxCorrection As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents TrafficBox As System.Windows.Forms.GroupBox
    Friend WithEvents UseTrafficCost As System.Windows.Forms.CheckBox
    Friend WithEvents ErrPanel As System.Windows.Forms.Panel
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Button7 As System.Windows.Forms.Button
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents TxTrafCorrection As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents RxTrafCorrection As System.Windows.Forms.TextBox
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents КопироватьToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ВставитьToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ВырезатьToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ОтменитьToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ПовторитьToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents ContextMenuStrip2 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ВыбратьВсеТарифыToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem3 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents TiksList As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader9 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader10 As System.Windows.Forms.ColumnHeader
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
End Class
End Namespace
