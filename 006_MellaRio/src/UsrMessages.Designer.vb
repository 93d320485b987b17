Partial Class UsrMessages
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(UsrMessages))
        Me.MsgsList = New System.Windows.Forms.ListView
        Me.ColumnHeader8 = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader5 = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader6 = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader7 = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader3 = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader4 = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader9 = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader10 = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader11 = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader13 = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader12 = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.НоваяКарточкаToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.РедактироватьToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ЗакрытьToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.УдалитьToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripSeparator()
        Me.ВсеЗаявкиКлиентаToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.РедактироватьКлиентаToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem5 = New System.Windows.Forms.ToolStripSeparator()
        Me.КопироватьToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ВExcelToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripSeparator()
        Me.НапечататьToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem6 = New System.Windows.Forms.ToolStripSeparator()
        Me.ОтправитьПисьмоToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ОтправитьSMSToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.СообщениеВАгентToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.КоментарийToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem8 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem4 = New System.Windows.Forms.ToolStripSeparator()
        Me.ПерейтиКАбонентамToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem9 = New System.Windows.Forms.ToolStripSeparator()
        Me.SMSМастеруСТекстомЗаявкиToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SMSМастеруToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripLabel5 = New System.Windows.Forms.ToolStripLabel()
        Me.Date1 = New System.Windows.Forms.ToolStripTextBox()
        Me.ToolStripButton10 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripLabel4 = New System.Windows.Forms.ToolStripLabel()
        Me.Date2 = New System.Windows.Forms.ToolStripTextBox()
        Me.ToolStripButton11 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.SelectTimeInterval = New System.Windows.Forms.ToolStripSplitButton()
        Me.ЗаЧасToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ЗаСуткиToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ЗаГодToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ЗаМесяцToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ЗаПредыдущийГодToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ЗаВсёВремяToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripSplitButton1 = New System.Windows.Forms.ToolStripSplitButton()
        Me.ВсеКартыToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.НеиспользованныеToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ИспользованныеToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem7 = New System.Windows.Forms.ToolStripSeparator()
        Me.ПросроченныеToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripButton7 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton5 = New System.Windows.Forms.ToolStripButton()
        Me.SearchBox = New System.Windows.Forms.ToolStripTextBox()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton1 = New System.Windows.Forms.ToolStripButton()
        Me.MastersBTN = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton6 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.MyProgress = New System.Windows.Forms.ToolStripLabel()
        Me.Conf = New System.Windows.Forms.ToolStripButton()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.SelectColumnBTN = New System.Windows.Forms.Button()
        Me.ButtonForCaptionTool = New System.Windows.Forms.Button()
        Me.cButton = New System.Windows.Forms.Button()
        Me.ClearFilter2 = New System.Windows.Forms.PictureBox()
        Me.ColumnsMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStrip2 = New System.Windows.Forms.ToolStrip()
        Me.Status1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.S1 = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator()
        Me.Status2 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.S2 = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator()
        Me.Status3 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.S3 = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripSeparator9 = New System.Windows.Forms.ToolStripSeparator()
        Me.Status4 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.S4 = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripSeparator10 = New System.Windows.Forms.ToolStripSeparator()
        Me.Status5 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.S5 = New System.Windows.Forms.ToolStripLabel()
        Me.MainPanel = New System.Windows.Forms.Panel()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        CType(Me.ClearFilter2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ToolStrip2.SuspendLayout()
        Me.MainPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'MsgsList
        '
        Me.MsgsList.AllowColumnReorder = True
        Me.MsgsList.AllowDrop = True
        resources.ApplyResources(Me.MsgsList, "MsgsList")
        Me.MsgsList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader8, Me.ColumnHeader1, Me.ColumnHeader2, Me.ColumnHeader5, Me.ColumnHeader6, Me.ColumnHeader7, Me.ColumnHeader3, Me.ColumnHeader4, Me.ColumnHeader9, Me.ColumnHeader10, Me.ColumnHeader11, Me.ColumnHeader13, Me.ColumnHeader12})
        Me.MsgsList.ContextMenuStrip = Me.ContextMenuStrip1
        Me.MsgsList.FullRowSelect = True
        Me.MsgsList.GridLines = True
        Me.MsgsList.HideSelection = False
        Me.MsgsList.Name = "MsgsList"
        Me.MsgsList.ShowItemToolTips = True
        Me.MsgsList.SmallImageList = Me.ImageList1
        Me.MsgsList.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.MsgsList.UseCompatibleStateImageBehavior = False
        Me.MsgsList.View = System.Windows.Forms.View.Details
        Me.MsgsList.VirtualMode = True
        '
        'ColumnHeader8
        '
        Me.ColumnHeader8.Tag = "No"
        resources.ApplyResources(Me.ColumnHeader8, "ColumnHeader8")
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Tag = "Data1"
        resources.ApplyResources(Me.ColumnHeader1, "ColumnHeader1")
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Tag = "Client"
        resources.ApplyResources(Me.ColumnHeader2, "ColumnHeader2")
        '
        'ColumnHeader5
        '
        resources.ApplyResources(Me.ColumnHeader5, "ColumnHeader5")
        Me.ColumnHeader5.Tag = "Status"
        '
        'ColumnHeader6
        '
        resources.ApplyResources(Me.ColumnHeader6, "ColumnHeader6")
        Me.ColumnHeader6.Tag = "Master"
        '
        'ColumnHeader7
        '
        resources.ApplyResources(Me.ColumnHeader7, "ColumnHeader7")
        Me.ColumnHeader7.Tag = "Type"
        '
        'ColumnHeader3
        '
        resources.ApplyResources(Me.ColumnHeader3, "ColumnHeader3")
        Me.ColumnHeader3.Tag = "Message"
        '
        'ColumnHeader4
        '
        resources.ApplyResources(Me.ColumnHeader4, "ColumnHeader4")
        Me.ColumnHeader4.Tag = "Comm"
        '
        'ColumnHeader9
        '
        resources.ApplyResources(Me.ColumnHeader9, "ColumnHeader9")
        Me.ColumnHeader9.Tag = "Creator"
        '
        'ColumnHeader10
        '
        resources.ApplyResources(Me.ColumnHeader10, "ColumnHeader10")
        Me.ColumnHeader10.Tag = "CTime"
        '
        'ColumnHeader11
        '
        resources.ApplyResources(Me.ColumnHeader11, "ColumnHeader11")
        Me.ColumnHeader11.Tag = "Adr"
        '
        'ColumnHeader13
        '
        Me.ColumnHeader13.Tag = "Expired"
        resources.ApplyResources(Me.ColumnHeader13, "ColumnHeader13")
        '
        'ColumnHeader12
        '
        Me.ColumnHeader12.Tag = "Files"
        resources.ApplyResources(Me.ColumnHeader12, "ColumnHeader12")
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.НоваяКарточкаToolStripMenuItem, Me.РедактироватьToolStripMenuItem, Me.ЗакрытьToolStripMenuItem, Me.УдалитьToolStripMenuItem, Me.ToolStripMenuItem3, Me.ВсеЗаявкиКлиентаToolStripMenuItem, Me.РедактироватьКлиентаToolStripMenuItem, Me.ToolStripMenuItem5, Me.КопироватьToolStripMenuItem, Me.ВExcelToolStripMenuItem, Me.ToolStripMenuItem2, Me.НапечататьToolStripMenuItem, Me.ToolStripMenuItem6, Me.ОтправитьПисьмоToolStripMenuItem, Me.ОтправитьSMSToolStripMenuItem, Me.СообщениеВАгентToolStripMenuItem, Me.КоментарийToolStripMenuItem, Me.ToolStripMenuItem8, Me.ToolStripMenuItem4, Me.ПерейтиКАбонентамToolStripMenuItem, Me.ToolStripMenuItem9, Me.SMSМастеруСТекстомЗаявкиToolStripMenuItem, Me.SMSМастеруToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        resources.ApplyResources(Me.ContextMenuStrip1, "ContextMenuStrip1")
        '
        'НоваяКарточкаToolStripMenuItem
        '
        Me.НоваяКарточкаToolStripMenuItem.Image = My.Resources.Resources.edit_add
        Me.НоваяКарточкаToolStripMenuItem.Name = "НоваяКарточкаToolStripMenuItem"
        resources.ApplyResources(Me.НоваяКарточкаToolStripMenuItem, "НоваяКарточкаToolStripMenuItem")
        '
        'РедактироватьToolStripMenuItem
        '
        resources.ApplyResources(Me.РедактироватьToolStripMenuItem, "РедактироватьToolStripMenuItem")
        Me.РедактироватьToolStripMenuItem.Image = My.Resources.Resources.edit9
        Me.РедактироватьToolStripMenuItem.Name = "РедактироватьToolStripMenuItem"
        '
        'ЗакрытьToolStripMenuItem
        '
        Me.ЗакрытьToolStripMenuItem.Image = My.Resources.Resources.thumb_up_5921
        Me.ЗакрытьToolStripMenuItem.Name = "ЗакрытьToolStripMenuItem"
        resources.ApplyResources(Me.ЗакрытьToolStripMenuItem, "ЗакрытьToolStripMenuItem")
        '
        'УдалитьToolStripMenuItem
        '
        Me.УдалитьToolStripMenuItem.Image = My.Resources.Resources.edit_remove
        Me.УдалитьToolStripMenuItem.Name = "УдалитьToolStripMenuItem"
        resources.ApplyResources(Me.УдалитьToolStripMenuItem, "УдалитьToolStripMenuItem")
        '
        'ToolStripMenuItem3
        '
        Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
        resources.ApplyResources(Me.ToolStripMenuItem3, "ToolStripMenuItem3")
        '
        'ВсеЗаявкиКлиентаToolStripMenuItem
        '
        Me.ВсеЗаявкиКлиентаToolStripMenuItem.Image = My.Resources.Resources.r1423319895_ticket
        Me.ВсеЗаявкиКлиентаToolStripMenuItem.Name = "ВсеЗаявкиКлиентаToolStripMenuItem"
        resources.ApplyResources(Me.ВсеЗаявкиКлиентаToolStripMenuItem, "ВсеЗаявкиКлиентаToolStripMenuItem")
        '
        'РедактироватьКлиентаToolStripMenuItem
        '
        Me.РедактироватьКлиентаToolStripMenuItem.Image = My.Resources.Resources.ManyPeoples
        Me.РедактироватьКлиентаToolStripMenuItem.Name = "РедактироватьКлиентаToolStripMenuItem"
        resources.ApplyResources(Me.РедактироватьКлиентаToolStripMenuItem, "РедактироватьКлиентаToolStripMenuItem")
        '
        'ToolStripMenuItem5
        '
        Me.ToolStripMenuItem5.Name = "ToolStripMenuItem5"
        resources.ApplyResources(Me.ToolStripMenuItem5, "ToolStripMenuItem5")
        '
        'КопироватьToolStripMenuItem
        '
        Me.КопироватьToolStripMenuItem.Image = My.Resources.Resources.editpaste
        Me.КопироватьToolStripMenuItem.Name = "КопироватьToolStripMenuItem"
        resources.ApplyResources(Me.КопироватьToolStripMenuItem, "КопироватьToolStripMenuItem")
        '
        'ВExcelToolStripMenuItem
        '
        Me.ВExcelToolStripMenuItem.Image = My.Resources.Resources.excel_icon
        Me.ВExcelToolStripMenuItem.Name = "ВExcelToolStripMenuItem"
        resources.ApplyResources(Me.ВExcelToolStripMenuItem, "ВExcelToolStripMenuItem")
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        resources.ApplyResources(Me.ToolStripMenuItem2, "ToolStripMenuItem2")
        '
        'НапечататьToolStripMenuItem
        '
        Me.НапечататьToolStripMenuItem.Image = My.Resources.Resources.printer_4179
        Me.НапечататьToolStripMenuItem.Name = "НапечататьToolStripMenuItem"
        resources.ApplyResources(Me.НапечататьToolStripMenuItem, "НапечататьToolStripMenuItem")
        '
        'ToolStripMenuItem6
        '
        Me.ToolStripMenuItem6.Name = "ToolStripMenuItem6"
        resources.ApplyResources(Me.ToolStripMenuItem6, "ToolStripMenuItem6")
        '
        'ОтправитьПисьмоToolStripMenuItem
        '
        Me.ОтправитьПисьмоToolStripMenuItem.Image = My.Resources.Resources.mail_forward
        Me.ОтправитьПисьмоToolStripMenuItem.Name = "ОтправитьПисьмоToolStripMenuItem"
        resources.ApplyResources(Me.ОтправитьПисьмоToolStripMenuItem, "ОтправитьПисьмоToolStripMenuItem")
        '
        'ОтправитьSMSToolStripMenuItem
        '
        Me.ОтправитьSMSToolStripMenuItem.Image = My.Resources.Resources.message_edit
        Me.ОтправитьSMSToolStripMenuItem.Name = "ОтправитьSMSToolStripMenuItem"
        resources.ApplyResources(Me.ОтправитьSMSToolStripMenuItem, "ОтправитьSMSToolStripMenuItem")
        '
        'СообщениеВАгентToolStripMenuItem
        '
        Me.СообщениеВАгентToolStripMenuItem.Image = My.Resources.Resources.AgentMail
        Me.СообщениеВАгентToolStripMenuItem.Name = "СообщениеВАгентToolStripMenuItem"
        resources.ApplyResources(Me.СообщениеВАгентToolStripMenuItem, "СообщениеВАгентToolStripMenuItem")
        '
        'КоментарийToolStripMenuItem
        '
        Me.КоментарийToolStripMenuItem.Image = My.Resources.Resources.to_do_list_checked1
        Me.КоментарийToolStripMenuItem.Name = "КоментарийToolStripMenuItem"
        resources.ApplyResources(Me.КоментарийToolStripMenuItem, "КоментарийToolStripMenuItem")
        '
        'ToolStripMenuItem8
        '
        Me.ToolStripMenuItem8.Image = My.Resources.Resources.to_do_list_checked1
        Me.ToolStripMenuItem8.Name = "ToolStripMenuItem8"
        resources.ApplyResources(Me.ToolStripMenuItem8, "ToolStripMenuItem8")
        '
        'ToolStripMenuItem4
        '
        Me.ToolStripMenuItem4.Name = "ToolStripMenuItem4"
        resources.ApplyResources(Me.ToolStripMenuItem4, "ToolStripMenuItem4")
        '
        'ПерейтиКАбонентамToolStripMenuItem
        '
        Me.ПерейтиКАбонентамToolStripMenuItem.Image = My.Resources.Resources.family
        Me.ПерейтиКАбонентамToolStripMenuItem.Name = "ПерейтиКАбонентамToolStripMenuItem"
        resources.ApplyResources(Me.ПерейтиКАбонентамToolStripMenuItem, "ПерейтиКАбонентамToolStripMenuItem")
        '
        'ToolStripMenuItem9
        '
        Me.ToolStripMenuItem9.Name = "ToolStripMenuItem9"
        resources.ApplyResources(Me.ToolStripMenuItem9, "ToolStripMenuItem9")
        '
        'SMSМастеруСТекстомЗаявкиToolStripMenuItem
        '
        Me.SMSМастеруСТекстомЗаявкиToolStripMenuItem.Image = My.Resources.Resources.email_8859_2
        Me.SMSМастеруСТекстомЗаявкиToolStripMenuItem.Name = "SMSМастеруСТекстомЗаявкиToolStripMenuItem"
        resources.ApplyResources(Me.SMSМастеруСТекстомЗаявкиToolStripMenuItem, "SMSМастеруСТекстомЗаявкиToolStripMenuItem")
        '
        'SMSМастеруToolStripMenuItem
        '
        Me.SMSМастеруToolStripMenuItem.Image = My.Resources.Resources.email_8859
        Me.SMSМастеруToolStripMenuItem.Name = "SMSМастеруToolStripMenuItem"
        resources.ApplyResources(Me.SMSМастеруToolStripMenuItem, "SMSМастеруToolStripMenuItem")
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "1423319895_ticket.png")
        '
        'ToolStrip1
        '
        resources.ApplyResources(Me.ToolStrip1, "ToolStrip1")
        Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripLabel5, Me.Date1, Me.ToolStripButton10, Me.ToolStripLabel4, Me.Date2, Me.ToolStripButton11, Me.ToolStripSeparator1, Me.SelectTimeInterval, Me.ToolStripSeparator5, Me.ToolStripSplitButton1, Me.ToolStripButton7, Me.ToolStripSeparator6, Me.ToolStripButton5, Me.SearchBox, Me.ToolStripSeparator2, Me.ToolStripButton1, Me.MastersBTN, Me.ToolStripSeparator4, Me.ToolStripButton6, Me.ToolStripSeparator3, Me.MyProgress, Me.Conf})
        Me.ToolStrip1.Name = "ToolStrip1"
        '
        'ToolStripLabel5
        '
        Me.ToolStripLabel5.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripLabel5.Name = "ToolStripLabel5"
        resources.ApplyResources(Me.ToolStripLabel5, "ToolStripLabel5")
        '
        'Date1
        '
        resources.ApplyResources(Me.Date1, "Date1")
        Me.Date1.Name = "Date1"
        '
        'ToolStripButton10
        '
        Me.ToolStripButton10.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton10.Image = My.Resources.Resources.calendar_left
        resources.ApplyResources(Me.ToolStripButton10, "ToolStripButton10")
        Me.ToolStripButton10.Name = "ToolStripButton10"
        '
        'ToolStripLabel4
        '
        Me.ToolStripLabel4.Name = "ToolStripLabel4"
        resources.ApplyResources(Me.ToolStripLabel4, "ToolStripLabel4")
        '
        'Date2
        '
        resources.ApplyResources(Me.Date2, "Date2")
        Me.Date2.Name = "Date2"
        '
        'ToolStripButton11
        '
        Me.ToolStripButton11.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton11.Image = My.Resources.Resources.calendar_left
        resources.ApplyResources(Me.ToolStripButton11, "ToolStripButton11")
        Me.ToolStripButton11.Name = "ToolStripButton11"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        resources.ApplyResources(Me.ToolStripSeparator1, "ToolStripSeparator1")
        '
        'SelectTimeInterval
        '
        Me.SelectTimeInterval.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ЗаЧасToolStripMenuItem, Me.ЗаСуткиToolStripMenuItem, Me.ЗаГодToolStripMenuItem, Me.ЗаМесяцToolStripMenuItem, Me.ЗаПредыдущийГодToolStripMenuItem, Me.ЗаВсёВремяToolStripMenuItem})
        Me.SelectTimeInterval.Image = My.Resources.Resources.clock4
        resources.ApplyResources(Me.SelectTimeInterval, "SelectTimeInterval")
        Me.SelectTimeInterval.Name = "SelectTimeInterval"
        '
        'ЗаЧасToolStripMenuItem
        '
        Me.ЗаЧасToolStripMenuItem.Name = "ЗаЧасToolStripMenuItem"
        resources.ApplyResources(Me.ЗаЧасToolStripMenuItem, "ЗаЧасToolStripMenuItem")
        '
        'ЗаСуткиToolStripMenuItem
        '
        Me.ЗаСуткиToolStripMenuItem.Name = "ЗаСуткиToolStripMenuItem"
        resources.ApplyResources(Me.ЗаСуткиToolStripMenuItem, "ЗаСуткиToolStripMenuItem")
        '
        'ЗаГодToolStripMenuItem
        '
        Me.ЗаГодToolStripMenuItem.Name = "ЗаГодToolStripMenuItem"
        resources.ApplyResources(Me.ЗаГодToolStripMenuItem, "ЗаГодToolStripMenuItem")
        '
        'ЗаМесяцToolStripMenuItem
        '
        Me.ЗаМесяцToolStripMenuItem.Name = "ЗаМесяцToolStripMenuItem"
        resources.ApplyResources(Me.ЗаМесяцToolStripMenuItem, "ЗаМесяцToolStripMenuItem")
        '
        'ЗаПредыдущийГодToolStripMenuItem
        '
        Me.ЗаПредыдущийГодToolStripMenuItem.Name = "ЗаПредыдущийГодToolStripMenuItem"
        resources.ApplyResources(Me.ЗаПредыдущийГодToolStripMenuItem, "ЗаПредыдущийГодToolStripMenuItem")
        '
        'ЗаВсёВремяToolStripMenuItem
        '
        Me.ЗаВсёВремяToolStripMenuItem.Name = "ЗаВсёВремяToolStripMenuItem"
        resources.ApplyResources(Me.ЗаВсёВремяToolStripMenuItem, "ЗаВсёВремяToolStripMenuItem")
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        resources.ApplyResources(Me.ToolStripSeparator5, "ToolStripSeparator5")
        '
        'ToolStripSplitButton1
        '
        Me.ToolStripSplitButton1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ВсеКартыToolStripMenuItem, Me.ToolStripMenuItem1, Me.НеиспользованныеToolStripMenuItem, Me.ИспользованныеToolStripMenuItem, Me.ToolStripMenuItem7, Me.ПросроченныеToolStripMenuItem})
        resources.ApplyResources(Me.ToolStripSplitButton1, "ToolStripSplitButton1")
        Me.ToolStripSplitButton1.Name = "ToolStripSplitButton1"
        '
        'ВсеКартыToolStripMenuItem
        '
        Me.ВсеКартыToolStripMenuItem.Checked = True
        Me.ВсеКартыToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        resources.ApplyResources(Me.ВсеКартыToolStripMenuItem, "ВсеКартыToolStripMenuItem")
        Me.ВсеКартыToolStripMenuItem.Name = "ВсеКартыToolStripMenuItem"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        resources.ApplyResources(Me.ToolStripMenuItem1, "ToolStripMenuItem1")
        '
        'НеиспользованныеToolStripMenuItem
        '
        Me.НеиспользованныеToolStripMenuItem.Name = "НеиспользованныеToolStripMenuItem"
        resources.ApplyResources(Me.НеиспользованныеToolStripMenuItem, "НеиспользованныеToolStripMenuItem")
        '
        'ИспользованныеToolStripMenuItem
        '
        Me.ИспользованныеToolStripMenuItem.Name = "ИспользованныеToolStripMenuItem"
        resources.ApplyResources(Me.ИспользованныеToolStripMenuItem, "ИспользованныеToolStripMenuItem")
        '
        'ToolStripMenuItem7
        '
        Me.ToolStripMenuItem7.Name = "ToolStripMenuItem7"
        resources.ApplyResources(Me.ToolStripMenuItem7, "ToolStripMenuItem7")
        '
        'ПросроченныеToolStripMenuItem
        '
        Me.ПросроченныеToolStripMenuItem.Name = "ПросроченныеToolStripMenuItem"
        resources.ApplyResources(Me.ПросроченныеToolStripMenuItem, "ПросроченныеToolStripMenuItem")
        '
        'ToolStripButton7
        '
        Me.ToolStripButton7.Image = My.Resources.Resources.ManyPeoples
        resources.ApplyResources(Me.ToolStripButton7, "ToolStripButton7")
        Me.ToolStripButton7.Name = "ToolStripButton7"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        resources.ApplyResources(Me.ToolStripSeparator6, "ToolStripSeparator6")
        '
        'ToolStripButton5
        '
        Me.ToolStripButton5.Image = My.Resources.Resources.edit_add
        resources.ApplyResources(Me.ToolStripButton5, "ToolStripButton5")
        Me.ToolStripButton5.Name = "ToolStripButton5"
        '
        'SearchBox
        '
        Me.SearchBox.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        resources.ApplyResources(Me.SearchBox, "SearchBox")
        Me.SearchBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.SearchBox.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.SearchBox.Name = "SearchBox"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        resources.ApplyResources(Me.ToolStripSeparator2, "ToolStripSeparator2")
        '
        'ToolStripButton1
        '
        Me.ToolStripButton1.Image = My.Resources.Resources.refresh_16
        resources.ApplyResources(Me.ToolStripButton1, "ToolStripButton1")
        Me.ToolStripButton1.Name = "ToolStripButton1"
        '
        'MastersBTN
        '
        Me.MastersBTN.Image = My.Resources.Resources.repair_3268
        resources.ApplyResources(Me.MastersBTN, "MastersBTN")
        Me.MastersBTN.Name = "MastersBTN"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        resources.ApplyResources(Me.ToolStripSeparator4, "ToolStripSeparator4")
        '
        'ToolStripButton6
        '
        Me.ToolStripButton6.Image = My.Resources.Resources.excel_icon
        resources.ApplyResources(Me.ToolStripButton6, "ToolStripButton6")
        Me.ToolStripButton6.Name = "ToolStripButton6"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        resources.ApplyResources(Me.ToolStripSeparator3, "ToolStripSeparator3")
        '
        'MyProgress
        '
        Me.MyProgress.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.MyProgress.Name = "MyProgress"
        resources.ApplyResources(Me.MyProgress, "MyProgress")
        '
        'Conf
        '
        Me.Conf.Image = My.Resources.Resources.configure1
        resources.ApplyResources(Me.Conf, "Conf")
        Me.Conf.Name = "Conf"
        '
        'ToolTip1
        '
        Me.ToolTip1.AutoPopDelay = 25000
        Me.ToolTip1.InitialDelay = 500
        Me.ToolTip1.IsBalloon = True
        Me.ToolTip1.ReshowDelay = 100
        '
        'SelectColumnBTN
        '
        Me.SelectColumnBTN.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SelectColumnBTN.Image = My.Resources.Resources.resultset_next_5107_bw2
        resources.ApplyResources(Me.SelectColumnBTN, "SelectColumnBTN")
        Me.SelectColumnBTN.Name = "SelectColumnBTN"
        Me.ToolTip1.SetToolTip(Me.SelectColumnBTN, resources.GetString("SelectColumnBTN.ToolTip"))
        Me.SelectColumnBTN.UseVisualStyleBackColor = True
        '
        'ButtonForCaptionTool
        '
        resources.ApplyResources(Me.ButtonForCaptionTool, "ButtonForCaptionTool")
        Me.ButtonForCaptionTool.Name = "ButtonForCaptionTool"
        Me.ButtonForCaptionTool.UseVisualStyleBackColor = True
        '
        'cButton
        '
        Me.cButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        resources.ApplyResources(Me.cButton, "cButton")
        Me.cButton.Name = "cButton"
        Me.cButton.TabStop = False
        Me.cButton.UseVisualStyleBackColor = True
        '
        'ClearFilter2
        '
        resources.ApplyResources(Me.ClearFilter2, "ClearFilter2")
        Me.ClearFilter2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ClearFilter2.Image = My.Resources.Resources.mail_delete
        Me.ClearFilter2.Name = "ClearFilter2"
        Me.ClearFilter2.TabStop = False
        '
        'ColumnsMenu
        '
        Me.ColumnsMenu.Name = "ContextMenuStrip2"
        resources.ApplyResources(Me.ColumnsMenu, "ColumnsMenu")
        '
        'ToolStrip2
        '
        resources.ApplyResources(Me.ToolStrip2, "ToolStrip2")
        Me.ToolStrip2.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Status1, Me.S1, Me.ToolStripSeparator7, Me.Status2, Me.S2, Me.ToolStripSeparator8, Me.Status3, Me.S3, Me.ToolStripSeparator9, Me.Status4, Me.S4, Me.ToolStripSeparator10, Me.Status5, Me.S5})
        Me.ToolStrip2.Name = "ToolStrip2"
        '
        'Status1
        '
        Me.Status1.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Status1.BorderStyle = System.Windows.Forms.Border3DStyle.Etched
        resources.ApplyResources(Me.Status1, "Status1")
        Me.Status1.Margin = New System.Windows.Forms.Padding(12, 3, 0, 2)
        Me.Status1.Name = "Status1"
        Me.Status1.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        '
        'S1
        '
        resources.ApplyResources(Me.S1, "S1")
        Me.S1.ForeColor = System.Drawing.Color.Maroon
        Me.S1.Margin = New System.Windows.Forms.Padding(0, 3, 0, 2)
        Me.S1.Name = "S1"
        '
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        resources.ApplyResources(Me.ToolStripSeparator7, "ToolStripSeparator7")
        '
        'Status2
        '
        Me.Status2.BackColor = System.Drawing.Color.FromArgb(CType(CType(233, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(233, Byte), Integer))
        Me.Status2.BorderStyle = System.Windows.Forms.Border3DStyle.Etched
        resources.ApplyResources(Me.Status2, "Status2")
        Me.Status2.Margin = New System.Windows.Forms.Padding(12, 3, 0, 2)
        Me.Status2.Name = "Status2"
        Me.Status2.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        '
        'S2
        '
        resources.ApplyResources(Me.S2, "S2")
        Me.S2.ForeColor = System.Drawing.Color.Maroon
        Me.S2.Margin = New System.Windows.Forms.Padding(0, 3, 0, 2)
        Me.S2.Name = "S2"
        '
        'ToolStripSeparator8
        '
        Me.ToolStripSeparator8.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ToolStripSeparator8.Name = "ToolStripSeparator8"
        resources.ApplyResources(Me.ToolStripSeparator8, "ToolStripSeparator8")
        '
        'Status3
        '
        Me.Status3.BackColor = System.Drawing.Color.LightGray
        Me.Status3.BorderStyle = System.Windows.Forms.Border3DStyle.Etched
        resources.ApplyResources(Me.Status3, "Status3")
        Me.Status3.Margin = New System.Windows.Forms.Padding(12, 3, 0, 2)
        Me.Status3.Name = "Status3"
        Me.Status3.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        '
        'S3
        '
        resources.ApplyResources(Me.S3, "S3")
        Me.S3.ForeColor = System.Drawing.Color.Maroon
        Me.S3.Margin = New System.Windows.Forms.Padding(0, 3, 0, 2)
        Me.S3.Name = "S3"
        '
        'ToolStripSeparator9
        '
        Me.ToolStripSeparator9.Name = "ToolStripSeparator9"
        resources.ApplyResources(Me.ToolStripSeparator9, "ToolStripSeparator9")
        '
        'Status4
        '
        Me.Status4.BackColor = System.Drawing.Color.FromArgb(CType(CType(233, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(233, Byte), Integer))
        Me.Status4.BorderStyle = System.Windows.Forms.Border3DStyle.Etched
        resources.ApplyResources(Me.Status4, "Status4")
        Me.Status4.Margin = New System.Windows.Forms.Padding(12, 3, 0, 2)
        Me.Status4.Name = "Status4"
        Me.Status4.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        '
        'S4
        '
        resources.ApplyResources(Me.S4, "S4")
        Me.S4.ForeColor = System.Drawing.Color.Maroon
        Me.S4.Margin = New System.Windows.Forms.Padding(0, 3, 0, 2)
        Me.S4.Name = "S4"
        '
        'ToolStripSeparator10
        '
        Me.ToolStripSeparator10.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ToolStripSeparator10.Name = "ToolStripSeparator10"
        resources.ApplyResources(Me.ToolStripSeparator10, "ToolStripSeparator10")
        '
        'Status5
        '
        Me.Status5.BackColor = System.Drawing.Color.LightGray
        Me.Status5.BorderStyle = System.Windows.Forms.Border3DStyle.Etched
        resources.ApplyResources(Me.Status5, "Status5")
        Me.Status5.Margin = New System.Windows.Forms.Padding(12, 3, 0, 2)
        Me.Status5.Name = "Status5"
        Me.Status5.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        '
        'S5
        '
        resources.ApplyResources(Me.S5, "S5")
        Me.S5.ForeColor = System.Drawing.Color.Maroon
        Me.S5.Margin = New System.Windows.Forms.Padding(0, 3, 0, 2)
        Me.S5.Name = "S5"
        '
        'MainPanel
        '
        resources.ApplyResources(Me.MainPanel, "MainPanel")
        Me.MainPanel.Controls.Add(Me.MsgsList)
        Me.MainPanel.Controls.Add(Me.ClearFilter2)
        Me.MainPanel.Controls.Add(Me.ToolStrip1)
        Me.MainPanel.Controls.Add(Me.ToolStrip2)
        Me.MainPanel.Name = "MainPanel"
        '
        'UsrMessages
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.CancelButton = Me.cButton
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.SelectColumnBTN)
        Me.Controls.Add(Me.MainPanel)
        Me.Controls.Add(Me.cButton)
        Me.Controls.Add(Me.ButtonForCaptionTool)
        Me.DoubleBuffered = True
        Me.KeyPreview = True
        Me.Name = "UsrMessages"
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        CType(Me.ClearFilter2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ToolStrip2.ResumeLayout(False)
        Me.ToolStrip2.PerformLayout()
        Me.MainPanel.ResumeLayout(False)
        Me.MainPanel.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
End Class
