<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class SMSstat
    Inherits System.Windows.Forms.Form

    'Примечание: следующая процедура является обязательной для конструктора форм Windows Forms
    'Для ее изменения используйте конструктор форм Windows Form.  
    'Не изменяйте ее в редакторе исходного кода.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SMSstat))
        Me.SMSlist = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader4 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader3 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader8 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.КопироватьToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ЭкспортВТекстовыйФайлToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ЭкпортВExcelToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ОтправитьПовторноToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripSeparator()
        Me.УдалитьЗаписиToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripSeparator()
        Me.ПополнитьБалансToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.РедактироватьКлиентаToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ПерейтиКАбонентамToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.SearchText = New System.Windows.Forms.ToolStripTextBox()
        Me.ToolStripButton7 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator11 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripLabel1 = New System.Windows.Forms.ToolStripLabel()
        Me.DataText1 = New System.Windows.Forms.ToolStripTextBox()
        Me.ToolStripButton1 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripLabel2 = New System.Windows.Forms.ToolStripLabel()
        Me.DataText2 = New System.Windows.Forms.ToolStripTextBox()
        Me.ToolStripButton2 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.SelectTimeInterval = New System.Windows.Forms.ToolStripSplitButton()
        Me.ЗаЧасToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ЗаСуткиToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ЗаМесяцToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ЗаГодToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ЗаПрошлыйГодToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ЗаВсёВремяToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton3 = New System.Windows.Forms.ToolStripButton()
        Me.MyProgress = New System.Windows.Forms.ToolStripLabel()
        Me.CButton = New System.Windows.Forms.Button()
        Me.ClearFilter2 = New System.Windows.Forms.PictureBox()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.EmailList = New System.Windows.Forms.ListView()
        Me.ColumnHeader5 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader6 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader7 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader9 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader10 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.TgList = New System.Windows.Forms.ListView()
        Me.ColumnHeader13 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader15 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader16 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader21 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.AgentList = New System.Windows.Forms.ListView()
        Me.ColumnHeader11 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader12 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader14 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.TabPage5 = New System.Windows.Forms.TabPage()
        Me.PushsList = New System.Windows.Forms.ListView()
        Me.ColumnHeader17 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader18 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader19 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader20 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.MainPanel = New System.Windows.Forms.Panel()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        CType(Me.ClearFilter2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.TabPage5.SuspendLayout()
        Me.MainPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'SMSlist
        '
        resources.ApplyResources(Me.SMSlist, "SMSlist")
        Me.SMSlist.AllowColumnReorder = True
        Me.SMSlist.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader4, Me.ColumnHeader3, Me.ColumnHeader8, Me.ColumnHeader2})
        Me.SMSlist.ContextMenuStrip = Me.ContextMenuStrip1
        Me.SMSlist.FullRowSelect = True
        Me.SMSlist.GridLines = True
        Me.SMSlist.HideSelection = False
        Me.SMSlist.Name = "SMSlist"
        Me.SMSlist.ShowGroups = False
        Me.SMSlist.ShowItemToolTips = True
        Me.SMSlist.SmallImageList = Me.ImageList1
        Me.SMSlist.UseCompatibleStateImageBehavior = False
        Me.SMSlist.View = System.Windows.Forms.View.Details
        Me.SMSlist.VirtualMode = True
        '
        'ColumnHeader1
        '
        resources.ApplyResources(Me.ColumnHeader1, "ColumnHeader1")
        '
        'ColumnHeader4
        '
        resources.ApplyResources(Me.ColumnHeader4, "ColumnHeader4")
        '
        'ColumnHeader3
        '
        resources.ApplyResources(Me.ColumnHeader3, "ColumnHeader3")
        '
        'ColumnHeader8
        '
        resources.ApplyResources(Me.ColumnHeader8, "ColumnHeader8")
        '
        'ColumnHeader2
        '
        resources.ApplyResources(Me.ColumnHeader2, "ColumnHeader2")
        '
        'ContextMenuStrip1
        '
        resources.ApplyResources(Me.ContextMenuStrip1, "ContextMenuStrip1")
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.КопироватьToolStripMenuItem, Me.ЭкспортВТекстовыйФайлToolStripMenuItem, Me.ЭкпортВExcelToolStripMenuItem, Me.ToolStripMenuItem1, Me.ОтправитьПовторноToolStripMenuItem, Me.ToolStripMenuItem2, Me.УдалитьЗаписиToolStripMenuItem, Me.ToolStripMenuItem3, Me.ПополнитьБалансToolStripMenuItem1, Me.РедактироватьКлиентаToolStripMenuItem, Me.ПерейтиКАбонентамToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        '
        'КопироватьToolStripMenuItem
        '
        resources.ApplyResources(Me.КопироватьToolStripMenuItem, "КопироватьToolStripMenuItem")
        Me.КопироватьToolStripMenuItem.Image = My.Resources.Resources.copy_3678
        Me.КопироватьToolStripMenuItem.Name = "КопироватьToolStripMenuItem"
        '
        'ЭкспортВТекстовыйФайлToolStripMenuItem
        '
        resources.ApplyResources(Me.ЭкспортВТекстовыйФайлToolStripMenuItem, "ЭкспортВТекстовыйФайлToolStripMenuItem")
        Me.ЭкспортВТекстовыйФайлToolStripMenuItem.Image = My.Resources.Resources.txt_9281
        Me.ЭкспортВТекстовыйФайлToolStripMenuItem.Name = "ЭкспортВТекстовыйФайлToolStripMenuItem"
        '
        'ЭкпортВExcelToolStripMenuItem
        '
        resources.ApplyResources(Me.ЭкпортВExcelToolStripMenuItem, "ЭкпортВExcelToolStripMenuItem")
        Me.ЭкпортВExcelToolStripMenuItem.Image = My.Resources.Resources.excel_icon
        Me.ЭкпортВExcelToolStripMenuItem.Name = "ЭкпортВExcelToolStripMenuItem"
        '
        'ToolStripMenuItem1
        '
        resources.ApplyResources(Me.ToolStripMenuItem1, "ToolStripMenuItem1")
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        '
        'ОтправитьПовторноToolStripMenuItem
        '
        resources.ApplyResources(Me.ОтправитьПовторноToolStripMenuItem, "ОтправитьПовторноToolStripMenuItem")
        Me.ОтправитьПовторноToolStripMenuItem.Image = My.Resources.Resources.resend
        Me.ОтправитьПовторноToolStripMenuItem.Name = "ОтправитьПовторноToolStripMenuItem"
        '
        'ToolStripMenuItem2
        '
        resources.ApplyResources(Me.ToolStripMenuItem2, "ToolStripMenuItem2")
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        '
        'УдалитьЗаписиToolStripMenuItem
        '
        resources.ApplyResources(Me.УдалитьЗаписиToolStripMenuItem, "УдалитьЗаписиToolStripMenuItem")
        Me.УдалитьЗаписиToolStripMenuItem.Image = My.Resources.Resources.edit_remove
        Me.УдалитьЗаписиToolStripMenuItem.Name = "УдалитьЗаписиToolStripMenuItem"
        '
        'ToolStripMenuItem3
        '
        resources.ApplyResources(Me.ToolStripMenuItem3, "ToolStripMenuItem3")
        Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
        '
        'ПополнитьБалансToolStripMenuItem1
        '
        resources.ApplyResources(Me.ПополнитьБалансToolStripMenuItem1, "ПополнитьБалансToolStripMenuItem1")
        Me.ПополнитьБалансToolStripMenuItem1.Image = My.Resources.Resources.emblem_money
        Me.ПополнитьБалансToolStripMenuItem1.Name = "ПополнитьБалансToolStripMenuItem1"
        '
        'РедактироватьКлиентаToolStripMenuItem
        '
        resources.ApplyResources(Me.РедактироватьКлиентаToolStripMenuItem, "РедактироватьКлиентаToolStripMenuItem")
        Me.РедактироватьКлиентаToolStripMenuItem.Image = My.Resources.Resources.edit9
        Me.РедактироватьКлиентаToolStripMenuItem.Name = "РедактироватьКлиентаToolStripMenuItem"
        '
        'ПерейтиКАбонентамToolStripMenuItem
        '
        resources.ApplyResources(Me.ПерейтиКАбонентамToolStripMenuItem, "ПерейтиКАбонентамToolStripMenuItem")
        Me.ПерейтиКАбонентамToolStripMenuItem.Image = My.Resources.Resources.family
        Me.ПерейтиКАбонентамToolStripMenuItem.Name = "ПерейтиКАбонентамToolStripMenuItem"
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "message_edit.png")
        Me.ImageList1.Images.SetKeyName(1, "mail_forward.png")
        Me.ImageList1.Images.SetKeyName(2, "Agent_s.png")
        Me.ImageList1.Images.SetKeyName(3, "Без названия.png")
        Me.ImageList1.Images.SetKeyName(4, "pwa_16.png")
        '
        'ToolStrip1
        '
        resources.ApplyResources(Me.ToolStrip1, "ToolStrip1")
        Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SearchText, Me.ToolStripButton7, Me.ToolStripSeparator11, Me.ToolStripLabel1, Me.DataText1, Me.ToolStripButton1, Me.ToolStripLabel2, Me.DataText2, Me.ToolStripButton2, Me.ToolStripSeparator1, Me.SelectTimeInterval, Me.ToolStripSeparator2, Me.ToolStripButton3, Me.MyProgress})
        Me.ToolStrip1.Name = "ToolStrip1"
        '
        'SearchText
        '
        resources.ApplyResources(Me.SearchText, "SearchText")
        Me.SearchText.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.SearchText.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.SearchText.Name = "SearchText"
        '
        'ToolStripButton7
        '
        resources.ApplyResources(Me.ToolStripButton7, "ToolStripButton7")
        Me.ToolStripButton7.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton7.Image = My.Resources.Resources.ManyPeoples
        Me.ToolStripButton7.Name = "ToolStripButton7"
        '
        'ToolStripSeparator11
        '
        resources.ApplyResources(Me.ToolStripSeparator11, "ToolStripSeparator11")
        Me.ToolStripSeparator11.Name = "ToolStripSeparator11"
        '
        'ToolStripLabel1
        '
        resources.ApplyResources(Me.ToolStripLabel1, "ToolStripLabel1")
        Me.ToolStripLabel1.Name = "ToolStripLabel1"
        '
        'DataText1
        '
        resources.ApplyResources(Me.DataText1, "DataText1")
        Me.DataText1.Name = "DataText1"
        '
        'ToolStripButton1
        '
        resources.ApplyResources(Me.ToolStripButton1, "ToolStripButton1")
        Me.ToolStripButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton1.Image = My.Resources.Resources.calendar_left
        Me.ToolStripButton1.Name = "ToolStripButton1"
        '
        'ToolStripLabel2
        '
        resources.ApplyResources(Me.ToolStripLabel2, "ToolStripLabel2")
        Me.ToolStripLabel2.Name = "ToolStripLabel2"
        '
        'DataText2
        '
        resources.ApplyResources(Me.DataText2, "DataText2")
        Me.DataText2.Name = "DataText2"
        '
        'ToolStripButton2
        '
        resources.ApplyResources(Me.ToolStripButton2, "ToolStripButton2")
        Me.ToolStripButton2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton2.Image = My.Resources.Resources.calendar_left
        Me.ToolStripButton2.Name = "ToolStripButton2"
        '
        'ToolStripSeparator1
        '
        resources.ApplyResources(Me.ToolStripSeparator1, "ToolStripSeparator1")
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        '
        'SelectTimeInterval
        '
        resources.ApplyResources(Me.SelectTimeInterval, "SelectTimeInterval")
        Me.SelectTimeInterval.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.SelectTimeInterval.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ЗаЧасToolStripMenuItem, Me.ЗаСуткиToolStripMenuItem, Me.ЗаМесяцToolStripMenuItem, Me.ЗаГодToolStripMenuItem, Me.ЗаПрошлыйГодToolStripMenuItem, Me.ЗаВсёВремяToolStripMenuItem})
        Me.SelectTimeInterval.Image = My.Resources.Resources.clock4
        Me.SelectTimeInterval.Name = "SelectTimeInterval"
        '
        'ЗаЧасToolStripMenuItem
        '
        resources.ApplyResources(Me.ЗаЧасToolStripMenuItem, "ЗаЧасToolStripMenuItem")
        Me.ЗаЧасToolStripMenuItem.Name = "ЗаЧасToolStripMenuItem"
        '
        'ЗаСуткиToolStripMenuItem
        '
        resources.ApplyResources(Me.ЗаСуткиToolStripMenuItem, "ЗаСуткиToolStripMenuItem")
        Me.ЗаСуткиToolStripMenuItem.Name = "ЗаСуткиToolStripMenuItem"
        '
        'ЗаМесяцToolStripMenuItem
        '
        resources.ApplyResources(Me.ЗаМесяцToolStripMenuItem, "ЗаМесяцToolStripMenuItem")
        Me.ЗаМесяцToolStripMenuItem.Name = "ЗаМесяцToolStripMenuItem"
        '
        'ЗаГодToolStripMenuItem
        '
        resources.ApplyResources(Me.ЗаГодToolStripMenuItem, "ЗаГодToolStripMenuItem")
        Me.ЗаГодToolStripMenuItem.Name = "ЗаГодToolStripMenuItem"
        '
        'ЗаПрошлыйГодToolStripMenuItem
        '
        resources.ApplyResources(Me.ЗаПрошлыйГодToolStripMenuItem, "ЗаПрошлыйГодToolStripMenuItem")
        Me.ЗаПрошлыйГодToolStripMenuItem.Name = "ЗаПрошлыйГодToolStripMenuItem"
        '
        'ЗаВсёВремяToolStripMenuItem
        '
        resources.ApplyResources(Me.ЗаВсёВремяToolStripMenuItem, "ЗаВсёВремяToolStripMenuItem")
        Me.ЗаВсёВремяToolStripMenuItem.Name = "ЗаВсёВремяToolStripMenuItem"
        '
        'ToolStripSeparator2
        '
        resources.ApplyResources(Me.ToolStripSeparator2, "ToolStripSeparator2")
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        '
        'ToolStripButton3
        '
        resources.ApplyResources(Me.ToolStripButton3, "ToolStripButton3")
        Me.ToolStripButton3.Image = My.Resources.Resources.refresh_16
        Me.ToolStripButton3.Name = "ToolStripButton3"
        '
        'MyProgress
        '
        resources.ApplyResources(Me.MyProgress, "MyProgress")
        Me.MyProgress.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.MyProgress.Name = "MyProgress"
        '
        'CButton
        '
        resources.ApplyResources(Me.CButton, "CButton")
        Me.CButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CButton.Name = "CButton"
        Me.CButton.TabStop = False
        Me.CButton.UseVisualStyleBackColor = True
        '
        'ClearFilter2
        '
        resources.ApplyResources(Me.ClearFilter2, "ClearFilter2")
        Me.ClearFilter2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ClearFilter2.Image = My.Resources.Resources.mail_delete
        Me.ClearFilter2.Name = "ClearFilter2"
        Me.ClearFilter2.TabStop = False
        '
        'TabControl1
        '
        resources.ApplyResources(Me.TabControl1, "TabControl1")
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage4)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Controls.Add(Me.TabPage5)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        '
        'TabPage1
        '
        resources.ApplyResources(Me.TabPage1, "TabPage1")
        Me.TabPage1.Controls.Add(Me.SMSlist)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'TabPage2
        '
        resources.ApplyResources(Me.TabPage2, "TabPage2")
        Me.TabPage2.Controls.Add(Me.EmailList)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'EmailList
        '
        resources.ApplyResources(Me.EmailList, "EmailList")
        Me.EmailList.AllowColumnReorder = True
        Me.EmailList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader5, Me.ColumnHeader6, Me.ColumnHeader7, Me.ColumnHeader9, Me.ColumnHeader10})
        Me.EmailList.ContextMenuStrip = Me.ContextMenuStrip1
        Me.EmailList.FullRowSelect = True
        Me.EmailList.GridLines = True
        Me.EmailList.HideSelection = False
        Me.EmailList.Name = "EmailList"
        Me.EmailList.ShowGroups = False
        Me.EmailList.ShowItemToolTips = True
        Me.EmailList.SmallImageList = Me.ImageList1
        Me.EmailList.UseCompatibleStateImageBehavior = False
        Me.EmailList.View = System.Windows.Forms.View.Details
        Me.EmailList.VirtualMode = True
        '
        'ColumnHeader5
        '
        resources.ApplyResources(Me.ColumnHeader5, "ColumnHeader5")
        '
        'ColumnHeader6
        '
        resources.ApplyResources(Me.ColumnHeader6, "ColumnHeader6")
        '
        'ColumnHeader7
        '
        resources.ApplyResources(Me.ColumnHeader7, "ColumnHeader7")
        '
        'ColumnHeader9
        '
        resources.ApplyResources(Me.ColumnHeader9, "ColumnHeader9")
        '
        'ColumnHeader10
        '
        resources.ApplyResources(Me.ColumnHeader10, "ColumnHeader10")
        '
        'TabPage4
        '
        resources.ApplyResources(Me.TabPage4, "TabPage4")
        Me.TabPage4.Controls.Add(Me.TgList)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'TgList
        '
        resources.ApplyResources(Me.TgList, "TgList")
        Me.TgList.AllowColumnReorder = True
        Me.TgList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader13, Me.ColumnHeader15, Me.ColumnHeader16, Me.ColumnHeader21})
        Me.TgList.ContextMenuStrip = Me.ContextMenuStrip1
        Me.TgList.FullRowSelect = True
        Me.TgList.GridLines = True
        Me.TgList.HideSelection = False
        Me.TgList.Name = "TgList"
        Me.TgList.ShowGroups = False
        Me.TgList.ShowItemToolTips = True
        Me.TgList.SmallImageList = Me.ImageList1
        Me.TgList.UseCompatibleStateImageBehavior = False
        Me.TgList.View = System.Windows.Forms.View.Details
        Me.TgList.VirtualMode = True
        '
        'ColumnHeader13
        '
        resources.ApplyResources(Me.ColumnHeader13, "ColumnHeader13")
        '
        'ColumnHeader15
        '
        resources.ApplyResources(Me.ColumnHeader15, "ColumnHeader15")
        '
        'ColumnHeader16
        '
        resources.ApplyResources(Me.ColumnHeader16, "ColumnHeader16")
        '
        'ColumnHeader21
        '
        resources.ApplyResources(Me.ColumnHeader21, "ColumnHeader21")
        '
        'TabPage3
        '
        resources.ApplyResources(Me.TabPage3, "TabPage3")
        Me.TabPage3.Controls.Add(Me.AgentList)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'AgentList
        '
        resources.ApplyResources(Me.AgentList, "AgentList")
        Me.AgentList.AllowColumnReorder = True
        Me.AgentList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader11, Me.ColumnHeader12, Me.ColumnHeader14})
        Me.AgentList.ContextMenuStrip = Me.ContextMenuStrip1
        Me.AgentList.FullRowSelect = True
        Me.AgentList.GridLines = True
        Me.AgentList.HideSelection = False
        Me.AgentList.Name = "AgentList"
        Me.AgentList.ShowGroups = False
        Me.AgentList.ShowItemToolTips = True
        Me.AgentList.SmallImageList = Me.ImageList1
        Me.AgentList.UseCompatibleStateImageBehavior = False
        Me.AgentList.View = System.Windows.Forms.View.Details
        Me.AgentList.VirtualMode = True
        '
        'ColumnHeader11
        '
        resources.ApplyResources(Me.ColumnHeader11, "ColumnHeader11")
        '
        'ColumnHeader12
        '
        resources.ApplyResources(Me.ColumnHeader12, "ColumnHeader12")
        '
        'ColumnHeader14
        '
        resources.ApplyResources(Me.ColumnHeader14, "ColumnHeader14")
        '
        'TabPage5
        '
        resources.ApplyResources(Me.TabPage5, "TabPage5")
        Me.TabPage5.Controls.Add(Me.PushsList)
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.UseVisualStyleBackColor = True
        '
        'PushsList
        '
        resources.ApplyResources(Me.PushsList, "PushsList")
        Me.PushsList.AllowColumnReorder = True
        Me.PushsList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader17, Me.ColumnHeader18, Me.ColumnHeader19, Me.ColumnHeader20})
        Me.PushsList.ContextMenuStrip = Me.ContextMenuStrip1
        Me.PushsList.FullRowSelect = True
        Me.PushsList.GridLines = True
        Me.PushsList.HideSelection = False
        Me.PushsList.Name = "PushsList"
        Me.PushsList.ShowGroups = False
        Me.PushsList.ShowItemToolTips = True
        Me.PushsList.SmallImageList = Me.ImageList1
        Me.PushsList.UseCompatibleStateImageBehavior = False
        Me.PushsList.View = System.Windows.Forms.View.Details
        Me.PushsList.VirtualMode = True
        '
        'ColumnHeader17
        '
        resources.ApplyResources(Me.ColumnHeader17, "ColumnHeader17")
        '
        'ColumnHeader18
        '
        resources.ApplyResources(Me.ColumnHeader18, "ColumnHeader18")
        '
        'ColumnHeader19
        '
        resources.ApplyResources(Me.ColumnHeader19, "ColumnHeader19")
        '
        'ColumnHeader20
        '
        resources.ApplyResources(Me.ColumnHeader20, "ColumnHeader20")
        '
        'MainPanel
        '
        resources.ApplyResources(Me.MainPanel, "MainPanel")
        Me.MainPanel.Controls.Add(Me.TabControl1)
        Me.MainPanel.Controls.Add(Me.ClearFilter2)
        Me.MainPanel.Controls.Add(Me.ToolStrip1)
        Me.MainPanel.Name = "MainPanel"
        '
        'SMSstat
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.CancelButton = Me.CButton
        Me.Controls.Add(Me.MainPanel)
        Me.Controls.Add(Me.CButton)
        Me.Name = "SMSstat"
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        CType(Me.ClearFilter2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage4.ResumeLayout(False)
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage5.ResumeLayout(False)
        Me.MainPanel.ResumeLayout(False)
        Me.MainPanel.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents SMSlist As ListView
    Friend WithEvents ColumnHeader1 As ColumnHeader
    Friend WithEvents ColumnHeader4 As ColumnHeader
    Friend WithEvents ColumnHeader3 As ColumnHeader
    Friend WithEvents ColumnHeader8 As ColumnHeader
    Friend WithEvents ColumnHeader2 As ColumnHeader
    Friend WithEvents ToolStrip1 As ToolStrip
End Class
