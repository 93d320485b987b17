Namespace ZentaLia
Partial Class MoneyBilling
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MoneyBilling))
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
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
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton3 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToExcel = New System.Windows.Forms.ToolStripButton()
        Me.BreakCalc = New System.Windows.Forms.ToolStripButton()
        Me.MyProgress = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripButton5 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton4 = New System.Windows.Forms.ToolStripButton()
        Me.SearchBOX = New System.Windows.Forms.ToolStripTextBox()
        Me.BillingList = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader4 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader3 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader8 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader6 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader7 = New System.Windows.Forms.ColumnHeader()
        Me.ContextMenuStrip2 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.РедактироватьАктуальныйБалансToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ДобавитьПлатёжToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripSeparator()
        Me.РаспечататьКвитанциюToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem11 = New System.Windows.Forms.ToolStripSeparator()
        Me.ВExcelToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem8 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem10 = New System.Windows.Forms.ToolStripMenuItem()
        Me.КопироватьВБуферToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem5 = New System.Windows.Forms.ToolStripSeparator()
        Me.ПополнитьБалансToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.РедактироватьКлиентаToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem9 = New System.Windows.Forms.ToolStripSeparator()
        Me.ЛегендаToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.УдалитьИзОтчётаToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem4 = New System.Windows.Forms.ToolStripSeparator()
        Me.ПополнитьБалансToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.РедактироватьToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.CButton = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.Button5 = New System.Windows.Forms.Button()
        Me.SelectColumnBTN = New System.Windows.Forms.Button()
        Me.UsrList2 = New System.Windows.Forms.ListView()
        Me.ColumnHeader5 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.SmallImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Button6 = New System.Windows.Forms.Button()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.AllClients = New System.Windows.Forms.CheckBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ButtonForCaptionTool = New System.Windows.Forms.Button()
        Me.ContextMenuStrip3 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ShowCards = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem6 = New System.Windows.Forms.ToolStripSeparator()
        Me.ShowLiqPay = New System.Windows.Forms.ToolStripMenuItem()
        Me.ShowPayeer = New System.Windows.Forms.ToolStripMenuItem()
        Me.ShowComepay = New System.Windows.Forms.ToolStripMenuItem()
        Me.ShowOnpay = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem7 = New System.Windows.Forms.ToolStripSeparator()
        Me.СкрытьАбонплатуToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.KassirContext = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ClearFilter2 = New System.Windows.Forms.PictureBox()
        Me.ColumnsMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.HideTimer = New System.Windows.Forms.Timer(Me.components)
        Me.ToolTip2 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ToolStrip1.SuspendLayout()
        Me.ContextMenuStrip2.SuspendLayout()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.ContextMenuStrip3.SuspendLayout()
        CType(Me.ClearFilter2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        'ToolStrip1
        Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripLabel1, Me.DataText1, Me.ToolStripButton1, Me.ToolStripLabel2, Me.DataText2, Me.ToolStripButton2, Me.ToolStripSeparator1, Me.SelectTimeInterval, Me.ToolStripSeparator4, Me.ToolStripButton3, Me.ToolStripSeparator2, Me.ToExcel, Me.BreakCalc, Me.MyProgress, Me.ToolStripButton5, Me.ToolStripSeparator3, Me.ToolStripButton4, Me.SearchBOX})
        resources.ApplyResources(Me.ToolStrip1, "ToolStrip1")
        Me.ToolStrip1.Name = "ToolStrip1"
        'ToolStripLabel1
        Me.ToolStripLabel1.Name = "ToolStripLabel1"
        resources.ApplyResources(Me.ToolStripLabel1, "ToolStripLabel1")
        'DataText1
        resources.ApplyResources(Me.DataText1, "DataText1")
        Me.DataText1.Name = "DataText1"
        'ToolStripButton1
        Me.ToolStripButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton1.Image = My.Resources.Resources.calendar_month_left
        resources.ApplyResources(Me.ToolStripButton1, "ToolStripButton1")
        Me.ToolStripButton1.Name = "ToolStripButton1"
        'ToolStripLabel2
        Me.ToolStripLabel2.Name = "ToolStripLabel2"
        resources.ApplyResources(Me.ToolStripLabel2, "ToolStripLabel2")
        'DataText2
        resources.ApplyResources(Me.DataText2, "DataText2")
        Me.DataText2.Name = "DataText2"
        'ToolStripButton2
        Me.ToolStripButton2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton2.Image = My.Resources.Resources.calendar_month_left
        resources.ApplyResources(Me.ToolStripButton2, "ToolStripButton2")
        Me.ToolStripButton2.Name = "ToolStripButton2"
        'ToolStripSeparator1
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        resources.ApplyResources(Me.ToolStripSeparator1, "ToolStripSeparator1")
        'SelectTimeInterval
        Me.SelectTimeInterval.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.SelectTimeInterval.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ЗаЧасToolStripMenuItem, Me.ЗаСуткиToolStripMenuItem, Me.ЗаМесяцToolStripMenuItem, Me.ЗаГодToolStripMenuItem, Me.ЗаПрошлыйГодToolStripMenuItem, Me.ЗаВсёВремяToolStripMenuItem})
        Me.SelectTimeInterval.Image = My.Resources.Resources.clock4_9203
        resources.ApplyResources(Me.SelectTimeInterval, "SelectTimeInterval")
        Me.SelectTimeInterval.Name = "SelectTimeInterval"
        'ЗаЧасToolStripMenuItem
        Me.ЗаЧасToolStripMenuItem.Name = "ЗаЧасToolStripMenuItem"
        resources.ApplyResources(Me.ЗаЧасToolStripMenuItem, "ЗаЧасToolStripMenuItem")
        'ЗаСуткиToolStripMenuItem
        Me.ЗаСуткиToolStripMenuItem.Name = "ЗаСуткиToolStripMenuItem"
        resources.ApplyResources(Me.ЗаСуткиToolStripMenuItem, "ЗаСуткиToolStripMenuItem")
        'ЗаМесяцToolStripMenuItem
        Me.ЗаМесяцToolStripMenuItem.Name = "ЗаМесяцToolStripMenuItem"
        resources.ApplyResources(Me.ЗаМесяцToolStripMenuItem, "ЗаМесяцToolStripMenuItem")
        'ЗаГодToolStripMenuItem
        Me.ЗаГодToolStripMenuItem.Name = "ЗаГодToolStripMenuItem"
        resources.ApplyResources(Me.ЗаГодToolStripMenuItem, "ЗаГодToolStripMenuItem")
        'ЗаПрошлыйГодToolStripMenuItem
        Me.ЗаПрошлыйГодToolStripMenuItem.Name = "ЗаПрошлыйГодToolStripMenuItem"
        resources.ApplyResources(Me.ЗаПрошлыйГодToolStripMenuItem, "ЗаПрошлыйГодToolStripMenuItem")
        'ЗаВсёВремяToolStripMenuItem
        Me.ЗаВсёВремяToolStripMenuItem.Name = "ЗаВсёВремяToolStripMenuItem"
        resources.ApplyResources(Me.ЗаВсёВремяToolStripMenuItem, "ЗаВсёВремяToolStripMenuItem")
        'ToolStripSeparator4
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        resources.ApplyResources(Me.ToolStripSeparator4, "ToolStripSeparator4")
        'ToolStripButton3
        Me.ToolStripButton3.Image = My.Resources.Resources.refresh_16
        resources.ApplyResources(Me.ToolStripButton3, "ToolStripButton3")
        Me.ToolStripButton3.Name = "ToolStripButton3"
        'ToolStripSeparator2
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        resources.ApplyResources(Me.ToolStripSeparator2, "ToolStripSeparator2")
        'ToExcel
        Me.ToExcel.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToExcel.Image = My.Resources.Resources.excel_icon
        resources.ApplyResources(Me.ToExcel, "ToExcel")
        Me.ToExcel.Name = "ToExcel"
        'BreakCalc
        Me.BreakCalc.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.BreakCalc.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BreakCalc.Image = My.Resources.Resources.mail_delete
        resources.ApplyResources(Me.BreakCalc, "BreakCalc")
        Me.BreakCalc.Name = "BreakCalc"
        'MyProgress
        Me.MyProgress.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.MyProgress.Name = "MyProgress"
        resources.ApplyResources(Me.MyProgress, "MyProgress")
        'ToolStripButton5
        Me.ToolStripButton5.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton5.Image = My.Resources.Resources.txt_9281
        resources.ApplyResources(Me.ToolStripButton5, "ToolStripButton5")
        Me.ToolStripButton5.Name = "ToolStripButton5"
        'ToolStripSeparator3
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        resources.ApplyResources(Me.ToolStripSeparator3, "ToolStripSeparator3")
        'ToolStripButton4
        Me.ToolStripButton4.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton4.Image = My.Resources.Resources.report_magnify_6302
        resources.ApplyResources(Me.ToolStripButton4, "ToolStripButton4")
        Me.ToolStripButton4.Name = "ToolStripButton4"
        'SearchBOX
        Me.SearchBOX.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        resources.ApplyResources(Me.SearchBOX, "SearchBOX")
        Me.SearchBOX.AutoToolTip = True
        Me.SearchBOX.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.SearchBOX.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.SearchBOX.Name = "SearchBOX"
        'BillingList
        Me.BillingList.AllowColumnReorder = True
        Me.BillingList.AllowDrop = True
        resources.ApplyResources(Me.BillingList, "BillingList")
        Me.BillingList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader4, Me.ColumnHeader3, Me.ColumnHeader8, Me.ColumnHeader2, Me.ColumnHeader6, Me.ColumnHeader7})
        Me.BillingList.ContextMenuStrip = Me.ContextMenuStrip2
        Me.BillingList.FullRowSelect = True
        Me.BillingList.GridLines = True
        Me.BillingList.HideSelection = False
        Me.BillingList.Name = "BillingList"
        Me.BillingList.ShowGroups = False
        Me.BillingList.ShowItemToolTips = True
        Me.BillingList.SmallImageList = Me.ImageList1
        Me.BillingList.UseCompatibleStateImageBehavior = False
        Me.BillingList.View = System.Windows.Forms.View.Details
        Me.BillingList.VirtualMode = True
        'ColumnHeader1
        resources.ApplyResources(Me.ColumnHeader1, "ColumnHeader1")
        'ColumnHeader4
        resources.ApplyResources(Me.ColumnHeader4, "ColumnHeader4")
        'ColumnHeader3
        resources.ApplyResources(Me.ColumnHeader3, "ColumnHeader3")
        'ColumnHeader8
        resources.ApplyResources(Me.ColumnHeader8, "ColumnHeader8")
        'ColumnHeader2
        resources.ApplyResources(Me.ColumnHeader2, "ColumnHeader2")
        'ColumnHeader6
        resources.ApplyResources(Me.ColumnHeader6, "ColumnHeader6")
        'ColumnHeader7
        resources.ApplyResources(Me.ColumnHeader7, "ColumnHeader7")
        'ContextMenuStrip2
        Me.ContextMenuStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem1, Me.РедактироватьАктуальныйБалансToolStripMenuItem, Me.ToolStripMenuItem2, Me.ДобавитьПлатёжToolStripMenuItem, Me.ToolStripMenuItem3, Me.РаспечататьКвитанциюToolStripMenuItem, Me.ToolStripMenuItem11, Me.ВExcelToolStripMenuItem, Me.ToolStripMenuItem8, Me.ToolStripMenuItem10, Me.КопироватьВБуферToolStripMenuItem, Me.ToolStripMenuItem5, Me.ПополнитьБалансToolStripMenuItem1, Me.РедактироватьКлиентаToolStripMenuItem, Me.ToolStripMenuItem9, Me.ЛегендаToolStripMenuItem})
        Me.ContextMenuStrip2.Name = "ContextMenuStrip1"
        resources.ApplyResources(Me.ContextMenuStrip2, "ContextMenuStrip2")
        'ToolStripMenuItem1
        resources.ApplyResources(Me.ToolStripMenuItem1, "ToolStripMenuItem1")
        Me.ToolStripMenuItem1.Image = My.Resources.Resources.text_editor_3991
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        'РедактироватьАктуальныйБалансToolStripMenuItem
        Me.РедактироватьАктуальныйБалансToolStripMenuItem.Image = My.Resources.Resources.money_3466
        Me.РедактироватьАктуальныйБалансToolStripMenuItem.Name = "РедактироватьАктуальныйБалансToolStripMenuItem"
        resources.ApplyResources(Me.РедактироватьАктуальныйБалансToolStripMenuItem, "РедактироватьАктуальныйБалансToolStripMenuItem")
        'ToolStripMenuItem2
        Me.ToolStripMenuItem2.Image = My.Resources.Resources.edit_remove
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        resources.ApplyResources(Me.ToolStripMenuItem2, "ToolStripMenuItem2")
        'ДобавитьПлатёжToolStripMenuItem
        Me.ДобавитьПлатёжToolStripMenuItem.Image = My.Resources.Resources.edit_add
        Me.ДобавитьПлатёжToolStripMenuItem.Name = "ДобавитьПлатёжToolStripMenuItem"
        resources.ApplyResources(Me.ДобавитьПлатёжToolStripMenuItem, "ДобавитьПлатёжToolStripMenuItem")
        'ToolStripMenuItem3
        Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
        resources.ApplyResources(Me.ToolStripMenuItem3, "ToolStripMenuItem3")
        'РаспечататьКвитанциюToolStripMenuItem
        Me.РаспечататьКвитанциюToolStripMenuItem.Image = My.Resources.Resources.printer_4179
        Me.РаспечататьКвитанциюToolStripMenuItem.Name = "РаспечататьКвитанциюToolStripMenuItem"
        resources.ApplyResources(Me.РаспечататьКвитанциюToolStripMenuItem, "РаспечататьКвитанциюToolStripMenuItem")
        'ToolStripMenuItem11
        Me.ToolStripMenuItem11.Name = "ToolStripMenuItem11"
        resources.ApplyResources(Me.ToolStripMenuItem11, "ToolStripMenuItem11")
        'ВExcelToolStripMenuItem
        Me.ВExcelToolStripMenuItem.Image = My.Resources.Resources.excel_icon
        Me.ВExcelToolStripMenuItem.Name = "ВExcelToolStripMenuItem"
        resources.ApplyResources(Me.ВExcelToolStripMenuItem, "ВExcelToolStripMenuItem")
        'ToolStripMenuItem8
        Me.ToolStripMenuItem8.Image = My.Resources.Resources.txt_9281
        Me.ToolStripMenuItem8.Name = "ToolStripMenuItem8"
        resources.ApplyResources(Me.ToolStripMenuItem8, "ToolStripMenuItem8")
        'ToolStripMenuItem10
        Me.ToolStripMenuItem10.Image = My.Resources.Resources.txt_9281
        Me.ToolStripMenuItem10.Name = "ToolStripMenuItem10"
        resources.ApplyResources(Me.ToolStripMenuItem10, "ToolStripMenuItem10")
        'КопироватьВБуферToolStripMenuItem
        Me.КопироватьВБуферToolStripMenuItem.Image = My.Resources.Resources.copy_3678
        Me.КопироватьВБуферToolStripMenuItem.Name = "КопироватьВБуферToolStripMenuItem"
        resources.ApplyResources(Me.КопироватьВБуферToolStripMenuItem, "КопироватьВБуферToolStripMenuItem")
        'ToolStripMenuItem5
        Me.ToolStripMenuItem5.Name = "ToolStripMenuItem5"
        resources.ApplyResources(Me.ToolStripMenuItem5, "ToolStripMenuItem5")
        'ПополнитьБалансToolStripMenuItem1
        Me.ПополнитьБалансToolStripMenuItem1.Image = My.Resources.Resources.emblem_money
        Me.ПополнитьБалансToolStripMenuItem1.Name = "ПополнитьБалансToolStripMenuItem1"
        resources.ApplyResources(Me.ПополнитьБалансToolStripMenuItem1, "ПополнитьБалансToolStripMenuItem1")
        'РедактироватьКлиентаToolStripMenuItem
        Me.РедактироватьКлиентаToolStripMenuItem.Image = My.Resources.Resources.edit_9
        Me.РедактироватьКлиентаToolStripMenuItem.Name = "РедактироватьКлиентаToolStripMenuItem"
        resources.ApplyResources(Me.РедактироватьКлиентаToolStripMenuItem, "РедактироватьКлиентаToolStripMenuItem")
        'ToolStripMenuItem9
        Me.ToolStripMenuItem9.Name = "ToolStripMenuItem9"
        resources.ApplyResources(Me.ToolStripMenuItem9, "ToolStripMenuItem9")
        'ЛегендаToolStripMenuItem
        Me.ЛегендаToolStripMenuItem.Image = My.Resources.Resources.stock_chart_toggle_legend_1943
        Me.ЛегендаToolStripMenuItem.Name = "ЛегендаToolStripMenuItem"
        resources.ApplyResources(Me.ЛегендаToolStripMenuItem, "ЛегендаToolStripMenuItem")
        'ImageList1
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "coins.png")
        Me.ImageList1.Images.SetKeyName(1, "clock.png")
        Me.ImageList1.Images.SetKeyName(2, "stock_page-total-number.png")
        Me.ImageList1.Images.SetKeyName(3, "network-wired_6046.png")
        Me.ImageList1.Images.SetKeyName(4, "money_dollar_2598.png")
        Me.ImageList1.Images.SetKeyName(5, "modem1_2801.png")
        Me.ImageList1.Images.SetKeyName(6, "kalarm_8886.png")
        Me.ImageList1.Images.SetKeyName(7, "")
        Me.ImageList1.Images.SetKeyName(8, "")
        Me.ImageList1.Images.SetKeyName(9, "")
        Me.ImageList1.Images.SetKeyName(10, "")
        Me.ImageList1.Images.SetKeyName(11, "")
        Me.ImageList1.Images.SetKeyName(12, "")
        Me.ImageList1.Images.SetKeyName(13, "")
        Me.ImageList1.Images.SetKeyName(14, "")
        Me.ImageList1.Images.SetKeyName(15, "")
        Me.ImageList1.Images.SetKeyName(16, "")
        Me.ImageList1.Images.SetKeyName(17, "")
        Me.ImageList1.Images.SetKeyName(18, "")
        Me.ImageList1.Images.SetKeyName(19, "")
        Me.ImageList1.Images.SetKeyName(20, "payplug.ico")
        Me.ImageList1.Images.SetKeyName(21, "yandex.png")
        Me.ImageList1.Images.SetKeyName(22, "krasplat.png")
        Me.ImageList1.Images.SetKeyName(23, "24nonstop.ico")
        Me.ImageList1.Images.SetKeyName(24, "Citypay.ico")
        Me.ImageList1.Images.SetKeyName(25, "citypaySU.png")
        Me.ImageList1.Images.SetKeyName(26, "easypay.png")
        Me.ImageList1.Images.SetKeyName(27, "city_pay.com.ua.png")
        Me.ImageList1.Images.SetKeyName(28, "privat24.png")
        Me.ImageList1.Images.SetKeyName(29, "telcell.png")
        Me.ImageList1.Images.SetKeyName(30, "mail_forward.png")
        Me.ImageList1.Images.SetKeyName(31, "ROBO_32.png")
        Me.ImageList1.Images.SetKeyName(32, "mobile_1404.png")
        Me.ImageList1.Images.SetKeyName(33, "smotreshka.tv.png")
        Me.ImageList1.Images.SetKeyName(34, "osmp.png")
        Me.ImageList1.Images.SetKeyName(35, "tinkoff.ico")
        'ContextMenuStrip1
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.УдалитьИзОтчётаToolStripMenuItem, Me.ToolStripMenuItem4, Me.ПополнитьБалансToolStripMenuItem, Me.РедактироватьToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        resources.ApplyResources(Me.ContextMenuStrip1, "ContextMenuStrip1")
        'УдалитьИзОтчётаToolStripMenuItem
        Me.УдалитьИзОтчётаToolStripMenuItem.Image = My.Resources.Resources.edit_remove
        Me.УдалитьИзОтчётаToolStripMenuItem.Name = "УдалитьИзОтчётаToolStripMenuItem"
        resources.ApplyResources(Me.УдалитьИзОтчётаToolStripMenuItem, "УдалитьИзОтчётаToolStripMenuItem")
        'ToolStripMenuItem4
        Me.ToolStripMenuItem4.Name = "ToolStripMenuItem4"
        resources.ApplyResources(Me.ToolStripMenuItem4, "ToolStripMenuItem4")
        'ПополнитьБалансToolStripMenuItem
        resources.ApplyResources(Me.ПополнитьБалансToolStripMenuItem, "ПополнитьБалансToolStripMenuItem")
        Me.ПополнитьБалансToolStripMenuItem.Image = My.Resources.Resources.emblem_money
        Me.ПополнитьБалансToolStripMenuItem.Name = "ПополнитьБалансToolStripMenuItem"
        'РедактироватьToolStripMenuItem
        Me.РедактироватьToolStripMenuItem.Image = My.Resources.Resources.edit_9
        Me.РедактироватьToolStripMenuItem.Name = "РедактироватьToolStripMenuItem"
        resources.ApplyResources(Me.РедактироватьToolStripMenuItem, "РедактироватьToolStripMenuItem")
        'ToolTip1
        Me.ToolTip1.AutoPopDelay = 25000
        Me.ToolTip1.InitialDelay = 500
        Me.ToolTip1.IsBalloon = True
        Me.ToolTip1.ReshowDelay = 100
        'CButton
        Me.CButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        resources.ApplyResources(Me.CButton, "CButton")
        Me.CButton.Name = "CButton"
        Me.CButton.TabStop = False
        Me.ToolTip1.SetToolTip(Me.CButton, resources.GetString("CButton.ToolTip"))
        Me.CButton.UseVisualStyleBackColor = True
        'Button2
        Me.Button2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button2.Image = My.Resources.Resources.mail_delete
        resources.ApplyResources(Me.Button2, "Button2")
        Me.Button2.Name = "Button2"
        Me.ToolTip1.SetToolTip(Me.Button2, resources.GetString("Button2.ToolTip"))
        Me.Button2.UseVisualStyleBackColor = True
        'Button3
        Me.Button3.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button3.Image = My.Resources.Resources.mail_delete
        resources.ApplyResources(Me.Button3, "Button3")
        Me.Button3.Name = "Button3"
        Me.ToolTip1.SetToolTip(Me.Button3, resources.GetString("Button3.ToolTip"))
        Me.Button3.UseVisualStyleBackColor = True
        'Button5
        Me.Button5.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button5.Image = My.Resources.Resources.mail_delete
        resources.ApplyResources(Me.Button5, "Button5")
        Me.Button5.Name = "Button5"
        Me.ToolTip1.SetToolTip(Me.Button5, resources.GetString("Button5.ToolTip"))
        Me.Button5.UseVisualStyleBackColor = True
        'SelectColumnBTN
        Me.SelectColumnBTN.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SelectColumnBTN.Image = My.Resources.Resources.resultset_next_5107_bw2
        resources.ApplyResources(Me.SelectColumnBTN, "SelectColumnBTN")
        Me.SelectColumnBTN.Name = "SelectColumnBTN"
        Me.ToolTip1.SetToolTip(Me.SelectColumnBTN, resources.GetString("SelectColumnBTN.ToolTip"))
        Me.SelectColumnBTN.UseVisualStyleBackColor = True
        'UsrList2
        Me.UsrList2.AllowDrop = True
        resources.ApplyResources(Me.UsrList2, "UsrList2")
        Me.UsrList2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.UsrList2.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader5})
        Me.UsrList2.ContextMenuStrip = Me.ContextMenuStrip1
        Me.UsrList2.FullRowSelect = True
        Me.UsrList2.GridLines = True
        Me.UsrList2.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.UsrList2.Name = "UsrList2"
        Me.UsrList2.ShowGroups = False
        Me.UsrList2.SmallImageList = Me.SmallImageList
        Me.UsrList2.UseCompatibleStateImageBehavior = False
        Me.UsrList2.View = System.Windows.Forms.View.Details
        Me.UsrList2.VirtualMode = True
        'ColumnHeader5
        resources.ApplyResources(Me.ColumnHeader5, "ColumnHeader5")
        'SmallImageList
        Me.SmallImageList.ImageStream = CType(resources.GetObject("SmallImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.SmallImageList.TransparentColor = System.Drawing.Color.Transparent
        Me.SmallImageList.Images.SetKeyName(0, "People.ico")
        Me.SmallImageList.Images.SetKeyName(1, "")
        'GroupBox1
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Controls.Add(Me.GroupBox2)
        Me.GroupBox1.Controls.Add(Me.AllClients)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        'GroupBox2
        resources.ApplyResources(Me.GroupBox2, "GroupBox2")
        Me.GroupBox2.Controls.Add(Me.Button5)
        Me.GroupBox2.Controls.Add(Me.Button6)
        Me.GroupBox2.Controls.Add(Me.Button3)
        Me.GroupBox2.Controls.Add(Me.Button4)
        Me.GroupBox2.Controls.Add(Me.Button2)
        Me.GroupBox2.Controls.Add(Me.Button1)
        Me.GroupBox2.Controls.Add(Me.Label2)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.TabStop = False
        'Button6
        Me.Button6.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button6.Image = My.Resources.Resources.ManyPeoples
        resources.ApplyResources(Me.Button6, "Button6")
        Me.Button6.Name = "Button6"
        Me.Button6.UseVisualStyleBackColor = True
        'Button4
        Me.Button4.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button4.Image = My.Resources.Resources.people_6109_small
        resources.ApplyResources(Me.Button4, "Button4")
        Me.Button4.Name = "Button4"
        Me.Button4.UseVisualStyleBackColor = True
        'Button1
        Me.Button1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button1.Image = My.Resources.Resources.Filter_disabled
        resources.ApplyResources(Me.Button1, "Button1")
        Me.Button1.Name = "Button1"
        Me.Button1.UseVisualStyleBackColor = True
        'Label2
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        'AllClients
        resources.ApplyResources(Me.AllClients, "AllClients")
        Me.AllClients.Cursor = System.Windows.Forms.Cursors.Hand
        Me.AllClients.Name = "AllClients"
        Me.AllClients.UseVisualStyleBackColor = True
        'Label1
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        'ButtonForCaptionTool
        resources.ApplyResources(Me.ButtonForCaptionTool, "ButtonForCaptionTool")
        Me.ButtonForCaptionTool.Name = "ButtonForCaptionTool"
        Me.ButtonForCaptionTool.UseVisualStyleBackColor = True
        'ContextMenuStrip3
        Me.ContextMenuStrip3.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ShowCards, Me.ToolStripMenuItem6, Me.ShowLiqPay, Me.ShowPayeer, Me.ShowComepay, Me.ShowOnpay, Me.ToolStripMenuItem7, Me.СкрытьАбонплатуToolStripMenuItem})
        Me.ContextMenuStrip3.Name = "ContextMenuStrip1"
        resources.ApplyResources(Me.ContextMenuStrip3, "ContextMenuStrip3")
        'ShowCards
        Me.ShowCards.Name = "ShowCards"
        resources.ApplyResources(Me.ShowCards, "ShowCards")
        'ToolStripMenuItem6
        Me.ToolStripMenuItem6.Name = "ToolStripMenuItem6"
        resources.ApplyResources(Me.ToolStripMenuItem6, "ToolStripMenuItem6")
        'ShowLiqPay
        Me.ShowLiqPay.Name = "ShowLiqPay"
        resources.ApplyResources(Me.ShowLiqPay, "ShowLiqPay")
        'ShowPayeer
        Me.ShowPayeer.Name = "ShowPayeer"
        resources.ApplyResources(Me.ShowPayeer, "ShowPayeer")
        'ShowComepay
        Me.ShowComepay.Name = "ShowComepay"
        resources.ApplyResources(Me.ShowComepay, "ShowComepay")
        'ShowOnpay
        Me.ShowOnpay.Name = "ShowOnpay"
        resources.ApplyResources(Me.ShowOnpay, "ShowOnpay")
        'ToolStripMenuItem7
        Me.ToolStripMenuItem7.Name = "ToolStripMenuItem7"
        resources.ApplyResources(Me.ToolStripMenuItem7, "ToolStripMenuItem7")
        'СкрытьАбонплатуToolStripMenuItem
        Me.СкрытьАбонплатуToolStripMenuItem.Name = "СкрытьАбонплатуToolStripMenuItem"
        resources.ApplyResources(Me.СкрытьАбонплатуToolStripMenuItem, "СкрытьАбонплатуToolStripMenuItem")
        'KassirContext
        Me.KassirContext.Name = "KassirContext"
        resources.ApplyResources(Me.KassirContext, "KassirContext")
        'ClearFilter2
        resources.ApplyResources(Me.ClearFilter2, "ClearFilter2")
        Me.ClearFilter2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ClearFilter2.Image = My.Resources.Resources.mail_delete
        Me.ClearFilter2.Name = "ClearFilter2"
        Me.ClearFilter2.TabStop = False
        'ColumnsMenu
        Me.ColumnsMenu.Name = "ContextMenuStrip2"
        resources.ApplyResources(Me.ColumnsMenu, "ColumnsMenu")
        'HideTimer
        Me.HideTimer.Interval = 999
        'ToolTip2
        Me.ToolTip2.AutoPopDelay = 25000
        Me.ToolTip2.InitialDelay = 500
        Me.ToolTip2.ReshowDelay = 100
        'MoneyBilling
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CButton
        Me.Controls.Add(Me.SelectColumnBTN)
        Me.Controls.Add(Me.ClearFilter2)
        Me.Controls.Add(Me.ButtonForCaptionTool)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.CButton)
        Me.Controls.Add(Me.BillingList)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.UsrList2)
        Me.Controls.Add(Me.GroupBox1)
        Me.DoubleBuffered = True
        Me.Name = "MoneyBilling"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ContextMenuStrip2.ResumeLayout(False)
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ContextMenuStrip3.ResumeLayout(False)
        CType(Me.ClearFilter2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
End Namespace
