Namespace ZentaLia
Partial Class GRPForm
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(GRPForm))
        Me.TarifsContext = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ДобавитьКарточкуToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.УдалитьКарточкуToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripSeparator()
        Me.ИзменитьToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage5 = New System.Windows.Forms.TabPage()
        Me.ToolStrip7 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButton15 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton32 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton33 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator19 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton31 = New System.Windows.Forms.ToolStripButton()
        Me.GroupsList = New System.Windows.Forms.ListView()
        Me.ColumnHeader13 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader14 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.GroupsContext = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuItem17 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem18 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripMenuItem19 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ImageList5 = New System.Windows.Forms.ImageList(Me.components)
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButton1 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton2 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton3 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton22 = New System.Windows.Forms.ToolStripButton()
        Me.TarifsList = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader6 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader7 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader17 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader5 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.TabPage6 = New System.Windows.Forms.TabPage()
        Me.InfoLabel = New System.Windows.Forms.Label()
        Me.ToolStrip8 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButton20 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton21 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton23 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator11 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton16 = New System.Windows.Forms.ToolStripButton()
        Me.ClientsSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.ClientsLabel = New System.Windows.Forms.ToolStripLabel()
        Me.ClientsLabel2 = New System.Windows.Forms.ToolStripLabel()
        Me.ServicesList = New System.Windows.Forms.ListView()
        Me.ColumnHeader15 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader16 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader19 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader20 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ServicesContext = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuItem22 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator10 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripMenuItem20 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem21 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem23 = New System.Windows.Forms.ToolStripSeparator()
        Me.ИзменитьДатуПоследнегоСписанияАбонплатыToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ImageList6 = New System.Windows.Forms.ImageList(Me.components)
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.ToolStrip3 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButton7 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton8 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton9 = New System.Windows.Forms.ToolStripButton()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.FirewallPanel = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.DenyList = New System.Windows.Forms.ListView()
        Me.ColumnHeader18 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader8 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader9 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.DenyContext = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuItem9 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem10 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripMenuItem11 = New System.Windows.Forms.ToolStripMenuItem()
        Me.DenyImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.ToolStrip2 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButton4 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton5 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton6 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator13 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton24 = New System.Windows.Forms.ToolStripButton()
        Me.LansList = New System.Windows.Forms.ListView()
        Me.ColumnHeader4 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.LansContext = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuItem6 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem7 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripMenuItem8 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ImageList3 = New System.Windows.Forms.ImageList(Me.components)
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.ToolStrip6 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButton14 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton38 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton39 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator12 = New System.Windows.Forms.ToolStripSeparator()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.LinkLabel3 = New System.Windows.Forms.LinkLabel()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.LinkLabel2 = New System.Windows.Forms.LinkLabel()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.CardsList = New System.Windows.Forms.ListView()
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader3 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.CardsContext = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.СделатьКартойПоУмолчаниюToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem15 = New System.Windows.Forms.ToolStripSeparator()
        Me.ОбновитьБалансToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ПротестироватьКарточкуToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ОтправитьSMSToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem5 = New System.Windows.Forms.ToolStripSeparator()
        Me.СтатусОтправленыхSMSToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ImageList2 = New System.Windows.Forms.ImageList(Me.components)
        Me.ToolStrip4 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButton10 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton11 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton12 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton29 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton25 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator15 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton13 = New System.Windows.Forms.ToolStripButton()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.ToolStrip5 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButton17 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton18 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton19 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator16 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton30 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator9 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton26 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton27 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator17 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton28 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripDropDownButton1 = New System.Windows.Forms.ToolStripDropDownButton()
        Me.ПримерыСкриптовToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ОписаниеОператоровToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator14 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripSeparator18 = New System.Windows.Forms.ToolStripSeparator()
        Me.ClientsLabel3 = New System.Windows.Forms.ToolStripLabel()
        Me.ClientsLabel4 = New System.Windows.Forms.ToolStripLabel()
        Me.ScriptsList = New System.Windows.Forms.ListView()
        Me.ColumnHeader10 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader11 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader12 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ScriptsContext = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuItem14 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripMenuItem12 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem13 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem16 = New System.Windows.Forms.ToolStripSeparator()
        Me.ЗадействоватьСкриптToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ОтключитьСкриптToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ВыполнитьСкпритToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem24 = New System.Windows.Forms.ToolStripSeparator()
        Me.СброситьСчётчикЗапусковToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ImageList4 = New System.Windows.Forms.ImageList(Me.components)
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.CButton = New System.Windows.Forms.Button()
        Me.OKButton = New System.Windows.Forms.Button()
        Me.HideLabel = New System.Windows.Forms.Label()
        Me.TarifsContext.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage5.SuspendLayout()
        Me.ToolStrip7.SuspendLayout()
        Me.GroupsContext.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.TabPage6.SuspendLayout()
        Me.ToolStrip8.SuspendLayout()
        Me.ServicesContext.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.ToolStrip3.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.FirewallPanel.SuspendLayout()
        Me.DenyContext.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.ToolStrip2.SuspendLayout()
        Me.LansContext.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.ToolStrip6.SuspendLayout()
        Me.CardsContext.SuspendLayout()
        Me.ToolStrip4.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.ToolStrip5.SuspendLayout()
        Me.ScriptsContext.SuspendLayout()
        Me.SuspendLayout()
        '
        'TarifsContext
        '
        resources.ApplyResources(Me.TarifsContext, "TarifsContext")
        Me.TarifsContext.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ДобавитьКарточкуToolStripMenuItem, Me.УдалитьКарточкуToolStripMenuItem, Me.ToolStripMenuItem2, Me.ИзменитьToolStripMenuItem})
        Me.TarifsContext.Name = "CardsContext"
        Me.ToolTip1.SetToolTip(Me.TarifsContext, resources.GetString("TarifsContext.ToolTip"))
        '
        'ДобавитьКарточкуToolStripMenuItem
        '
        resources.ApplyResources(Me.ДобавитьКарточкуToolStripMenuItem, "ДобавитьКарточкуToolStripMenuItem")
        Me.ДобавитьКарточкуToolStripMenuItem.Name = "ДобавитьКарточкуToolStripMenuItem"
        '
        'УдалитьКарточкуToolStripMenuItem
        '
        resources.ApplyResources(Me.УдалитьКарточкуToolStripMenuItem, "УдалитьКарточкуToolStripMenuItem")
        Me.УдалитьКарточкуToolStripMenuItem.Name = "УдалитьКарточкуToolStripMenuItem"
        '
        'ToolStripMenuItem2
        '
        resources.ApplyResources(Me.ToolStripMenuItem2, "ToolStripMenuItem2")
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        '
        'ИзменитьToolStripMenuItem
        '
        resources.ApplyResources(Me.ИзменитьToolStripMenuItem, "ИзменитьToolStripMenuItem")
        Me.ИзменитьToolStripMenuItem.Name = "ИзменитьToolStripMenuItem"
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "ManyPeoples.ico")
        Me.ImageList1.Images.SetKeyName(1, "ManyPeoples_BW.png")
        '
        'TabControl1
        '
        resources.ApplyResources(Me.TabControl1, "TabControl1")
        Me.TabControl1.Controls.Add(Me.TabPage5)
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage6)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Controls.Add(Me.TabPage4)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.ToolTip1.SetToolTip(Me.TabControl1, resources.GetString("TabControl1.ToolTip"))
        '
        'TabPage5
        '
        resources.ApplyResources(Me.TabPage5, "TabPage5")
        Me.TabPage5.Controls.Add(Me.ToolStrip7)
        Me.TabPage5.Controls.Add(Me.GroupsList)
        Me.TabPage5.Name = "TabPage5"
        Me.ToolTip1.SetToolTip(Me.TabPage5, resources.GetString("TabPage5.ToolTip"))
        Me.TabPage5.UseVisualStyleBackColor = True
        '
        'ToolStrip7
        '
        resources.ApplyResources(Me.ToolStrip7, "ToolStrip7")
        Me.ToolStrip7.CanOverflow = False
        Me.ToolStrip7.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip7.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton15, Me.ToolStripButton32, Me.ToolStripButton33, Me.ToolStripSeparator19, Me.ToolStripButton31})
        Me.ToolStrip7.Name = "ToolStrip7"
        Me.ToolTip1.SetToolTip(Me.ToolStrip7, resources.GetString("ToolStrip7.ToolTip"))
        '
        'ToolStripButton15
        '
        resources.ApplyResources(Me.ToolStripButton15, "ToolStripButton15")
        Me.ToolStripButton15.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton15.Image = My.Resources.Resources.edit_add
        Me.ToolStripButton15.Name = "ToolStripButton15"
        '
        'ToolStripButton32
        '
        resources.ApplyResources(Me.ToolStripButton32, "ToolStripButton32")
        Me.ToolStripButton32.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton32.Image = My.Resources.Resources.edit_9
        Me.ToolStripButton32.Name = "ToolStripButton32"
        '
        'ToolStripButton33
        '
        resources.ApplyResources(Me.ToolStripButton33, "ToolStripButton33")
        Me.ToolStripButton33.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton33.Image = My.Resources.Resources.edit_remove
        Me.ToolStripButton33.Name = "ToolStripButton33"
        '
        'ToolStripSeparator19
        '
        resources.ApplyResources(Me.ToolStripSeparator19, "ToolStripSeparator19")
        Me.ToolStripSeparator19.Name = "ToolStripSeparator19"
        '
        'ToolStripButton31
        '
        resources.ApplyResources(Me.ToolStripButton31, "ToolStripButton31")
        Me.ToolStripButton31.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton31.Image = My.Resources.Resources.copy_3678
        Me.ToolStripButton31.Name = "ToolStripButton31"
        '
        'GroupsList
        '
        resources.ApplyResources(Me.GroupsList, "GroupsList")
        Me.GroupsList.AccessibleRole = System.Windows.Forms.AccessibleRole.None
        Me.GroupsList.AllowDrop = True
        Me.GroupsList.AutoArrange = False
        Me.GroupsList.BackColor = System.Drawing.Color.White
        Me.GroupsList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader13, Me.ColumnHeader14})
        Me.GroupsList.ContextMenuStrip = Me.GroupsContext
        Me.GroupsList.FullRowSelect = True
        Me.GroupsList.GridLines = True
        Me.GroupsList.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.GroupsList.HideSelection = False
        Me.GroupsList.Name = "GroupsList"
        Me.GroupsList.SmallImageList = Me.ImageList5
        Me.GroupsList.TabStop = False
        Me.ToolTip1.SetToolTip(Me.GroupsList, resources.GetString("GroupsList.ToolTip"))
        Me.GroupsList.UseCompatibleStateImageBehavior = False
        Me.GroupsList.View = System.Windows.Forms.View.Details
        Me.GroupsList.VirtualMode = True
        '
        'ColumnHeader13
        '
        resources.ApplyResources(Me.ColumnHeader13, "ColumnHeader13")
        '
        'ColumnHeader14
        '
        resources.ApplyResources(Me.ColumnHeader14, "ColumnHeader14")
        '
        'GroupsContext
        '
        resources.ApplyResources(Me.GroupsContext, "GroupsContext")
        Me.GroupsContext.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem17, Me.ToolStripMenuItem18, Me.ToolStripSeparator5, Me.ToolStripMenuItem19})
        Me.GroupsContext.Name = "CardsContext"
        Me.ToolTip1.SetToolTip(Me.GroupsContext, resources.GetString("GroupsContext.ToolTip"))
        '
        'ToolStripMenuItem17
        '
        resources.ApplyResources(Me.ToolStripMenuItem17, "ToolStripMenuItem17")
        Me.ToolStripMenuItem17.Name = "ToolStripMenuItem17"
        '
        'ToolStripMenuItem18
        '
        resources.ApplyResources(Me.ToolStripMenuItem18, "ToolStripMenuItem18")
        Me.ToolStripMenuItem18.Name = "ToolStripMenuItem18"
        '
        'ToolStripSeparator5
        '
        resources.ApplyResources(Me.ToolStripSeparator5, "ToolStripSeparator5")
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        '
        'ToolStripMenuItem19
        '
        resources.ApplyResources(Me.ToolStripMenuItem19, "ToolStripMenuItem19")
        Me.ToolStripMenuItem19.Name = "ToolStripMenuItem19"
        '
        'ImageList5
        '
        Me.ImageList5.ImageStream = CType(resources.GetObject("ImageList5.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList5.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList5.Images.SetKeyName(0, "stock_group-cells_9150.png")
        '
        'TabPage1
        '
        resources.ApplyResources(Me.TabPage1, "TabPage1")
        Me.TabPage1.Controls.Add(Me.ToolStrip1)
        Me.TabPage1.Controls.Add(Me.TarifsList)
        Me.TabPage1.Name = "TabPage1"
        Me.ToolTip1.SetToolTip(Me.TabPage1, resources.GetString("TabPage1.ToolTip"))
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'ToolStrip1
        '
        resources.ApplyResources(Me.ToolStrip1, "ToolStrip1")
        Me.ToolStrip1.CanOverflow = False
        Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton1, Me.ToolStripButton2, Me.ToolStripButton3, Me.ToolStripSeparator8, Me.ToolStripButton22})
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolTip1.SetToolTip(Me.ToolStrip1, resources.GetString("ToolStrip1.ToolTip"))
        '
        'ToolStripButton1
        '
        resources.ApplyResources(Me.ToolStripButton1, "ToolStripButton1")
        Me.ToolStripButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton1.Image = My.Resources.Resources.edit_add
        Me.ToolStripButton1.Name = "ToolStripButton1"
        '
        'ToolStripButton2
        '
        resources.ApplyResources(Me.ToolStripButton2, "ToolStripButton2")
        Me.ToolStripButton2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton2.Image = My.Resources.Resources.edit_9
        Me.ToolStripButton2.Name = "ToolStripButton2"
        '
        'ToolStripButton3
        '
        resources.ApplyResources(Me.ToolStripButton3, "ToolStripButton3")
        Me.ToolStripButton3.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton3.Image = My.Resources.Resources.edit_remove
        Me.ToolStripButton3.Name = "ToolStripButton3"
        '
        'ToolStripSeparator8
        '
        resources.ApplyResources(Me.ToolStripSeparator8, "ToolStripSeparator8")
        Me.ToolStripSeparator8.Name = "ToolStripSeparator8"
        '
        'ToolStripButton22
        '
        resources.ApplyResources(Me.ToolStripButton22, "ToolStripButton22")
        Me.ToolStripButton22.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton22.Image = My.Resources.Resources.copy_3678
        Me.ToolStripButton22.Name = "ToolStripButton22"
        '
        'TarifsList
        '
        resources.ApplyResources(Me.TarifsList, "TarifsList")
        Me.TarifsList.AllowDrop = True
        Me.TarifsList.BackColor = System.Drawing.SystemColors.Window
        Me.TarifsList.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TarifsList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader6, Me.ColumnHeader7, Me.ColumnHeader17, Me.ColumnHeader5})
        Me.TarifsList.ContextMenuStrip = Me.TarifsContext
        Me.TarifsList.FullRowSelect = True
        Me.TarifsList.GridLines = True
        Me.TarifsList.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.TarifsList.HideSelection = False
        Me.TarifsList.Name = "TarifsList"
        Me.TarifsList.SmallImageList = Me.ImageList1
        Me.ToolTip1.SetToolTip(Me.TarifsList, resources.GetString("TarifsList.ToolTip"))
        Me.TarifsList.UseCompatibleStateImageBehavior = False
        Me.TarifsList.View = System.Windows.Forms.View.Details
        Me.TarifsList.VirtualMode = True
        '
        'ColumnHeader1
        '
        resources.ApplyResources(Me.ColumnHeader1, "ColumnHeader1")
        '
        'ColumnHeader6
        '
        resources.ApplyResources(Me.ColumnHeader6, "ColumnHeader6")
        '
        'ColumnHeader7
        '
        resources.ApplyResources(Me.ColumnHeader7, "ColumnHeader7")
        '
        'ColumnHeader17
        '
        resources.ApplyResources(Me.ColumnHeader17, "ColumnHeader17")
        '
        'ColumnHeader5
        '
        resources.ApplyResources(Me.ColumnHeader5, "ColumnHeader5")
        '
        'TabPage6
        '
        resources.ApplyResources(Me.TabPage6, "TabPage6")
        Me.TabPage6.Controls.Add(Me.InfoLabel)
        Me.TabPage6.Controls.Add(Me.ToolStrip8)
        Me.TabPage6.Controls.Add(Me.ServicesList)
        Me.TabPage6.Name = "TabPage6"
        Me.ToolTip1.SetToolTip(Me.TabPage6, resources.GetString("TabPage6.ToolTip"))
        Me.TabPage6.UseVisualStyleBackColor = True
        '
        'InfoLabel
        '
        resources.ApplyResources(Me.InfoLabel, "InfoLabel")
        Me.InfoLabel.Name = "InfoLabel"
        Me.ToolTip1.SetToolTip(Me.InfoLabel, resources.GetString("InfoLabel.ToolTip"))
        '
        'ToolStrip8
        '
        resources.ApplyResources(Me.ToolStrip8, "ToolStrip8")
        Me.ToolStrip8.CanOverflow = False
        Me.ToolStrip8.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip8.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton20, Me.ToolStripButton21, Me.ToolStripButton23, Me.ToolStripSeparator11, Me.ToolStripButton16, Me.ClientsSeparator, Me.ClientsLabel, Me.ClientsLabel2})
        Me.ToolStrip8.Name = "ToolStrip8"
        Me.ToolTip1.SetToolTip(Me.ToolStrip8, resources.GetString("ToolStrip8.ToolTip"))
        '
        'ToolStripButton20
        '
        resources.ApplyResources(Me.ToolStripButton20, "ToolStripButton20")
        Me.ToolStripButton20.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton20.Image = My.Resources.Resources.edit_add
        Me.ToolStripButton20.Name = "ToolStripButton20"
        '
        'ToolStripButton21
        '
        resources.ApplyResources(Me.ToolStripButton21, "ToolStripButton21")
        Me.ToolStripButton21.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton21.Image = My.Resources.Resources.edit_9
        Me.ToolStripButton21.Name = "ToolStripButton21"
        '
        'ToolStripButton23
        '
        resources.ApplyResources(Me.ToolStripButton23, "ToolStripButton23")
        Me.ToolStripButton23.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton23.Image = My.Resources.Resources.edit_remove
        Me.ToolStripButton23.Name = "ToolStripButton23"
        '
        'ToolStripSeparator11
        '
        resources.ApplyResources(Me.ToolStripSeparator11, "ToolStripSeparator11")
        Me.ToolStripSeparator11.Name = "ToolStripSeparator11"
        '
        'ToolStripButton16
        '
        resources.ApplyResources(Me.ToolStripButton16, "ToolStripButton16")
        Me.ToolStripButton16.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton16.Name = "ToolStripButton16"
        '
        'ClientsSeparator
        '
        resources.ApplyResources(Me.ClientsSeparator, "ClientsSeparator")
        Me.ClientsSeparator.Name = "ClientsSeparator"
        '
        'ClientsLabel
        '
        resources.ApplyResources(Me.ClientsLabel, "ClientsLabel")
        Me.ClientsLabel.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.ClientsLabel.BackgroundImage = My.Resources.Resources.Yellow
        Me.ClientsLabel.Name = "ClientsLabel"
        '
        'ClientsLabel2
        '
        resources.ApplyResources(Me.ClientsLabel2, "ClientsLabel2")
        Me.ClientsLabel2.BackColor = System.Drawing.Color.Transparent
        Me.ClientsLabel2.BackgroundImage = My.Resources.Resources.Yellow
        Me.ClientsLabel2.Name = "ClientsLabel2"
        '
        'ServicesList
        '
        resources.ApplyResources(Me.ServicesList, "ServicesList")
        Me.ServicesList.AccessibleRole = System.Windows.Forms.AccessibleRole.None
        Me.ServicesList.AllowDrop = True
        Me.ServicesList.AutoArrange = False
        Me.ServicesList.BackColor = System.Drawing.Color.White
        Me.ServicesList.CheckBoxes = True
        Me.ServicesList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader15, Me.ColumnHeader16, Me.ColumnHeader19, Me.ColumnHeader20})
        Me.ServicesList.ContextMenuStrip = Me.ServicesContext
        Me.ServicesList.FullRowSelect = True
        Me.ServicesList.GridLines = True
        Me.ServicesList.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.ServicesList.HideSelection = False
        Me.ServicesList.Name = "ServicesList"
        Me.ServicesList.SmallImageList = Me.ImageList6
        Me.ServicesList.TabStop = False
        Me.ToolTip1.SetToolTip(Me.ServicesList, resources.GetString("ServicesList.ToolTip"))
        Me.ServicesList.UseCompatibleStateImageBehavior = False
        Me.ServicesList.View = System.Windows.Forms.View.Details
        Me.ServicesList.VirtualMode = True
        '
        'ColumnHeader15
        '
        resources.ApplyResources(Me.ColumnHeader15, "ColumnHeader15")
        '
        'ColumnHeader16
        '
        resources.ApplyResources(Me.ColumnHeader16, "ColumnHeader16")
        '
        'ColumnHeader19
        '
        resources.ApplyResources(Me.ColumnHeader19, "ColumnHeader19")
        '
        'ColumnHeader20
        '
        resources.ApplyResources(Me.ColumnHeader20, "ColumnHeader20")
        '
        'ServicesContext
        '
        resources.ApplyResources(Me.ServicesContext, "ServicesContext")
        Me.ServicesContext.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem22, Me.ToolStripSeparator10, Me.ToolStripMenuItem20, Me.ToolStripMenuItem21, Me.ToolStripMenuItem23, Me.ИзменитьДатуПоследнегоСписанияАбонплатыToolStripMenuItem})
        Me.ServicesContext.Name = "CardsContext"
        Me.ToolTip1.SetToolTip(Me.ServicesContext, resources.GetString("ServicesContext.ToolTip"))
        '
        'ToolStripMenuItem22
        '
        resources.ApplyResources(Me.ToolStripMenuItem22, "ToolStripMenuItem22")
        Me.ToolStripMenuItem22.Name = "ToolStripMenuItem22"
        '
        'ToolStripSeparator10
        '
        resources.ApplyResources(Me.ToolStripSeparator10, "ToolStripSeparator10")
        Me.ToolStripSeparator10.Name = "ToolStripSeparator10"
        '
        'ToolStripMenuItem20
        '
        resources.ApplyResources(Me.ToolStripMenuItem20, "ToolStripMenuItem20")
        Me.ToolStripMenuItem20.Name = "ToolStripMenuItem20"
        '
        'ToolStripMenuItem21
        '
        resources.ApplyResources(Me.ToolStripMenuItem21, "ToolStripMenuItem21")
        Me.ToolStripMenuItem21.Name = "ToolStripMenuItem21"
        '
        'ToolStripMenuItem23
        '
        resources.ApplyResources(Me.ToolStripMenuItem23, "ToolStripMenuItem23")
        Me.ToolStripMenuItem23.Name = "ToolStripMenuItem23"
        '
        'ИзменитьДатуПоследнегоСписанияАбонплатыToolStripMenuItem
        '
        resources.ApplyResources(Me.ИзменитьДатуПоследнегоСписанияАбонплатыToolStripMenuItem, "ИзменитьДатуПоследнегоСписанияАбонплатыToolStripMenuItem")
        Me.ИзменитьДатуПоследнегоСписанияАбонплатыToolStripMenuItem.Image = My.Resources.Resources.clock4_9203
        Me.ИзменитьДатуПоследнегоСписанияАбонплатыToolStripMenuItem.Name = "ИзменитьДатуПоследнегоСписанияАбонплатыToolStripMenuItem"
        '
        'ImageList6
        '
        Me.ImageList6.ImageStream = CType(resources.GetObject("ImageList6.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList6.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList6.Images.SetKeyName(0, "services_1086.png")
        Me.ImageList6.Images.SetKeyName(1, "services_1086_one1.png")
        Me.ImageList6.Images.SetKeyName(2, "turbo_and_credit.png")
        Me.ImageList6.Images.SetKeyName(3, "coins.png")
        Me.ImageList6.Images.SetKeyName(4, "hourglass_2700.png")
        Me.ImageList6.Images.SetKeyName(5, "phone_6683.png")
        Me.ImageList6.Images.SetKeyName(6, "phone_6683.png")
        Me.ImageList6.Images.SetKeyName(7, "smotreshka.tv.png")
        '
        'TabPage2
        '
        resources.ApplyResources(Me.TabPage2, "TabPage2")
        Me.TabPage2.Controls.Add(Me.ToolStrip3)
        Me.TabPage2.Controls.Add(Me.GroupBox3)
        Me.TabPage2.Controls.Add(Me.GroupBox2)
        Me.TabPage2.Name = "TabPage2"
        Me.ToolTip1.SetToolTip(Me.TabPage2, resources.GetString("TabPage2.ToolTip"))
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'ToolStrip3
        '
        resources.ApplyResources(Me.ToolStrip3, "ToolStrip3")
        Me.ToolStrip3.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip3.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton7, Me.ToolStripButton8, Me.ToolStripButton9})
        Me.ToolStrip3.Name = "ToolStrip3"
        Me.ToolTip1.SetToolTip(Me.ToolStrip3, resources.GetString("ToolStrip3.ToolTip"))
        '
        'ToolStripButton7
        '
        resources.ApplyResources(Me.ToolStripButton7, "ToolStripButton7")
        Me.ToolStripButton7.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton7.Image = My.Resources.Resources.edit_add
        Me.ToolStripButton7.Name = "ToolStripButton7"
        '
        'ToolStripButton8
        '
        resources.ApplyResources(Me.ToolStripButton8, "ToolStripButton8")
        Me.ToolStripButton8.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton8.Image = My.Resources.Resources.edit_9
        Me.ToolStripButton8.Name = "ToolStripButton8"
        '
        'ToolStripButton9
        '
        resources.ApplyResources(Me.ToolStripButton9, "ToolStripButton9")
        Me.ToolStripButton9.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton9.Image = My.Resources.Resources.edit_remove
        Me.ToolStripButton9.Name = "ToolStripButton9"
        '
        'GroupBox3
        '
        resources.ApplyResources(Me.GroupBox3, "GroupBox3")
        Me.GroupBox3.Controls.Add(Me.FirewallPanel)
        Me.GroupBox3.Controls.Add(Me.DenyList)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.TabStop = False
        Me.ToolTip1.SetToolTip(Me.GroupBox3, resources.GetString("GroupBox3.ToolTip"))
        '
        'FirewallPanel
        '
        resources.ApplyResources(Me.FirewallPanel, "FirewallPanel")
        Me.FirewallPanel.Controls.Add(Me.Label1)
        Me.FirewallPanel.Name = "FirewallPanel"
        Me.ToolTip1.SetToolTip(Me.FirewallPanel, resources.GetString("FirewallPanel.ToolTip"))
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.ForeColor = System.Drawing.Color.Red
        Me.Label1.Name = "Label1"
        Me.ToolTip1.SetToolTip(Me.Label1, resources.GetString("Label1.ToolTip"))
        '
        'DenyList
        '
        resources.ApplyResources(Me.DenyList, "DenyList")
        Me.DenyList.AllowDrop = True
        Me.DenyList.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.DenyList.CheckBoxes = True
        Me.DenyList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader18, Me.ColumnHeader8, Me.ColumnHeader9})
        Me.DenyList.ContextMenuStrip = Me.DenyContext
        Me.DenyList.FullRowSelect = True
        Me.DenyList.GridLines = True
        Me.DenyList.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.DenyList.HideSelection = False
        Me.DenyList.Name = "DenyList"
        Me.DenyList.ShowGroups = False
        Me.DenyList.ShowItemToolTips = True
        Me.DenyList.SmallImageList = Me.DenyImageList
        Me.ToolTip1.SetToolTip(Me.DenyList, resources.GetString("DenyList.ToolTip"))
        Me.DenyList.UseCompatibleStateImageBehavior = False
        Me.DenyList.View = System.Windows.Forms.View.Details
        Me.DenyList.VirtualMode = True
        '
        'ColumnHeader18
        '
        resources.ApplyResources(Me.ColumnHeader18, "ColumnHeader18")
        '
        'ColumnHeader8
        '
        resources.ApplyResources(Me.ColumnHeader8, "ColumnHeader8")
        '
        'ColumnHeader9
        '
        resources.ApplyResources(Me.ColumnHeader9, "ColumnHeader9")
        '
        'DenyContext
        '
        resources.ApplyResources(Me.DenyContext, "DenyContext")
        Me.DenyContext.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem9, Me.ToolStripMenuItem10, Me.ToolStripSeparator3, Me.ToolStripMenuItem11})
        Me.DenyContext.Name = "CardsContext"
        Me.ToolTip1.SetToolTip(Me.DenyContext, resources.GetString("DenyContext.ToolTip"))
        '
        'ToolStripMenuItem9
        '
        resources.ApplyResources(Me.ToolStripMenuItem9, "ToolStripMenuItem9")
        Me.ToolStripMenuItem9.Name = "ToolStripMenuItem9"
        '
        'ToolStripMenuItem10
        '
        resources.ApplyResources(Me.ToolStripMenuItem10, "ToolStripMenuItem10")
        Me.ToolStripMenuItem10.Name = "ToolStripMenuItem10"
        '
        'ToolStripSeparator3
        '
        resources.ApplyResources(Me.ToolStripSeparator3, "ToolStripSeparator3")
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        '
        'ToolStripMenuItem11
        '
        resources.ApplyResources(Me.ToolStripMenuItem11, "ToolStripMenuItem11")
        Me.ToolStripMenuItem11.Name = "ToolStripMenuItem11"
        '
        'DenyImageList
        '
        Me.DenyImageList.ImageStream = CType(resources.GetObject("DenyImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.DenyImageList.TransparentColor = System.Drawing.Color.Transparent
        Me.DenyImageList.Images.SetKeyName(0, "gtk-stop.png")
        Me.DenyImageList.Images.SetKeyName(1, "clicknrun.png")
        '
        'GroupBox2
        '
        resources.ApplyResources(Me.GroupBox2, "GroupBox2")
        Me.GroupBox2.Controls.Add(Me.ToolStrip2)
        Me.GroupBox2.Controls.Add(Me.LansList)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.TabStop = False
        Me.ToolTip1.SetToolTip(Me.GroupBox2, resources.GetString("GroupBox2.ToolTip"))
        '
        'ToolStrip2
        '
        resources.ApplyResources(Me.ToolStrip2, "ToolStrip2")
        Me.ToolStrip2.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton4, Me.ToolStripButton5, Me.ToolStripButton6, Me.ToolStripSeparator13, Me.ToolStripButton24})
        Me.ToolStrip2.Name = "ToolStrip2"
        Me.ToolTip1.SetToolTip(Me.ToolStrip2, resources.GetString("ToolStrip2.ToolTip"))
        '
        'ToolStripButton4
        '
        resources.ApplyResources(Me.ToolStripButton4, "ToolStripButton4")
        Me.ToolStripButton4.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton4.Image = My.Resources.Resources.edit_add
        Me.ToolStripButton4.Name = "ToolStripButton4"
        '
        'ToolStripButton5
        '
        resources.ApplyResources(Me.ToolStripButton5, "ToolStripButton5")
        Me.ToolStripButton5.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton5.Image = My.Resources.Resources.edit_9
        Me.ToolStripButton5.Name = "ToolStripButton5"
        '
        'ToolStripButton6
        '
        resources.ApplyResources(Me.ToolStripButton6, "ToolStripButton6")
        Me.ToolStripButton6.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton6.Image = My.Resources.Resources.edit_remove
        Me.ToolStripButton6.Name = "ToolStripButton6"
        '
        'ToolStripSeparator13
        '
        resources.ApplyResources(Me.ToolStripSeparator13, "ToolStripSeparator13")
        Me.ToolStripSeparator13.Name = "ToolStripSeparator13"
        '
        'ToolStripButton24
        '
        resources.ApplyResources(Me.ToolStripButton24, "ToolStripButton24")
        Me.ToolStripButton24.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton24.Image = My.Resources.Resources.kbackgammon_engine
        Me.ToolStripButton24.Name = "ToolStripButton24"
        '
        'LansList
        '
        resources.ApplyResources(Me.LansList, "LansList")
        Me.LansList.AllowDrop = True
        Me.LansList.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LansList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader4})
        Me.LansList.ContextMenuStrip = Me.LansContext
        Me.LansList.FullRowSelect = True
        Me.LansList.GridLines = True
        Me.LansList.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.LansList.HideSelection = False
        Me.LansList.Name = "LansList"
        Me.LansList.ShowGroups = False
        Me.LansList.SmallImageList = Me.ImageList3
        Me.ToolTip1.SetToolTip(Me.LansList, resources.GetString("LansList.ToolTip"))
        Me.LansList.UseCompatibleStateImageBehavior = False
        Me.LansList.View = System.Windows.Forms.View.Details
        Me.LansList.VirtualMode = True
        '
        'ColumnHeader4
        '
        resources.ApplyResources(Me.ColumnHeader4, "ColumnHeader4")
        '
        'LansContext
        '
        resources.ApplyResources(Me.LansContext, "LansContext")
        Me.LansContext.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem6, Me.ToolStripMenuItem7, Me.ToolStripSeparator1, Me.ToolStripMenuItem8})
        Me.LansContext.Name = "CardsContext"
        Me.ToolTip1.SetToolTip(Me.LansContext, resources.GetString("LansContext.ToolTip"))
        '
        'ToolStripMenuItem6
        '
        resources.ApplyResources(Me.ToolStripMenuItem6, "ToolStripMenuItem6")
        Me.ToolStripMenuItem6.Name = "ToolStripMenuItem6"
        '
        'ToolStripMenuItem7
        '
        resources.ApplyResources(Me.ToolStripMenuItem7, "ToolStripMenuItem7")
        Me.ToolStripMenuItem7.Name = "ToolStripMenuItem7"
        '
        'ToolStripSeparator1
        '
        resources.ApplyResources(Me.ToolStripSeparator1, "ToolStripSeparator1")
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        '
        'ToolStripMenuItem8
        '
        resources.ApplyResources(Me.ToolStripMenuItem8, "ToolStripMenuItem8")
        Me.ToolStripMenuItem8.Name = "ToolStripMenuItem8"
        '
        'ImageList3
        '
        Me.ImageList3.ImageStream = CType(resources.GetObject("ImageList3.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList3.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList3.Images.SetKeyName(0, "text_list_numbers.png")
        '
        'TabPage3
        '
        resources.ApplyResources(Me.TabPage3, "TabPage3")
        Me.TabPage3.Controls.Add(Me.ToolStrip6)
        Me.TabPage3.Controls.Add(Me.Button3)
        Me.TabPage3.Controls.Add(Me.LinkLabel3)
        Me.TabPage3.Controls.Add(Me.Label2)
        Me.TabPage3.Controls.Add(Me.LinkLabel2)
        Me.TabPage3.Controls.Add(Me.LinkLabel1)
        Me.TabPage3.Controls.Add(Me.Label14)
        Me.TabPage3.Controls.Add(Me.Label33)
        Me.TabPage3.Controls.Add(Me.CardsList)
        Me.TabPage3.Controls.Add(Me.ToolStrip4)
        Me.TabPage3.Name = "TabPage3"
        Me.ToolTip1.SetToolTip(Me.TabPage3, resources.GetString("TabPage3.ToolTip"))
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'ToolStrip6
        '
        resources.ApplyResources(Me.ToolStrip6, "ToolStrip6")
        Me.ToolStrip6.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip6.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton14, Me.ToolStripSeparator6, Me.ToolStripButton38, Me.ToolStripButton39, Me.ToolStripSeparator12})
        Me.ToolStrip6.Name = "ToolStrip6"
        Me.ToolTip1.SetToolTip(Me.ToolStrip6, resources.GetString("ToolStrip6.ToolTip"))
        '
        'ToolStripButton14
        '
        resources.ApplyResources(Me.ToolStripButton14, "ToolStripButton14")
        Me.ToolStripButton14.Image = My.Resources.Resources.file_temporary_8348
        Me.ToolStripButton14.Name = "ToolStripButton14"
        '
        'ToolStripSeparator6
        '
        resources.ApplyResources(Me.ToolStripSeparator6, "ToolStripSeparator6")
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        '
        'ToolStripButton38
        '
        resources.ApplyResources(Me.ToolStripButton38, "ToolStripButton38")
        Me.ToolStripButton38.Image = My.Resources.Resources.mail_forward
        Me.ToolStripButton38.Name = "ToolStripButton38"
        '
        'ToolStripButton39
        '
        resources.ApplyResources(Me.ToolStripButton39, "ToolStripButton39")
        Me.ToolStripButton39.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ToolStripButton39.Image = My.Resources.Resources.kbackgammon_engine
        Me.ToolStripButton39.Name = "ToolStripButton39"
        '
        'ToolStripSeparator12
        '
        resources.ApplyResources(Me.ToolStripSeparator12, "ToolStripSeparator12")
        Me.ToolStripSeparator12.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ToolStripSeparator12.Name = "ToolStripSeparator12"
        '
        'Button3
        '
        resources.ApplyResources(Me.Button3, "Button3")
        Me.Button3.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button3.Image = My.Resources.Resources.mail_forward
        Me.Button3.Name = "Button3"
        Me.ToolTip1.SetToolTip(Me.Button3, resources.GetString("Button3.ToolTip"))
        Me.Button3.UseVisualStyleBackColor = True
        '
        'LinkLabel3
        '
        resources.ApplyResources(Me.LinkLabel3, "LinkLabel3")
        Me.LinkLabel3.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LinkLabel3.Name = "LinkLabel3"
        Me.LinkLabel3.TabStop = True
        Me.ToolTip1.SetToolTip(Me.LinkLabel3, resources.GetString("LinkLabel3.ToolTip"))
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Label2.Name = "Label2"
        Me.ToolTip1.SetToolTip(Me.Label2, resources.GetString("Label2.ToolTip"))
        '
        'LinkLabel2
        '
        resources.ApplyResources(Me.LinkLabel2, "LinkLabel2")
        Me.LinkLabel2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LinkLabel2.Name = "LinkLabel2"
        Me.LinkLabel2.TabStop = True
        Me.ToolTip1.SetToolTip(Me.LinkLabel2, resources.GetString("LinkLabel2.ToolTip"))
        '
        'LinkLabel1
        '
        resources.ApplyResources(Me.LinkLabel1, "LinkLabel1")
        Me.LinkLabel1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.TabStop = True
        Me.ToolTip1.SetToolTip(Me.LinkLabel1, resources.GetString("LinkLabel1.ToolTip"))
        '
        'Label14
        '
        resources.ApplyResources(Me.Label14, "Label14")
        Me.Label14.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Label14.Name = "Label14"
        Me.ToolTip1.SetToolTip(Me.Label14, resources.GetString("Label14.ToolTip"))
        '
        'Label33
        '
        resources.ApplyResources(Me.Label33, "Label33")
        Me.Label33.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Label33.Name = "Label33"
        Me.ToolTip1.SetToolTip(Me.Label33, resources.GetString("Label33.ToolTip"))
        '
        'CardsList
        '
        resources.ApplyResources(Me.CardsList, "CardsList")
        Me.CardsList.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.CardsList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader2, Me.ColumnHeader3})
        Me.CardsList.ContextMenuStrip = Me.CardsContext
        Me.CardsList.FullRowSelect = True
        Me.CardsList.GridLines = True
        Me.CardsList.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.CardsList.HideSelection = False
        Me.CardsList.LargeImageList = Me.ImageList2
        Me.CardsList.Name = "CardsList"
        Me.CardsList.SmallImageList = Me.ImageList2
        Me.ToolTip1.SetToolTip(Me.CardsList, resources.GetString("CardsList.ToolTip"))
        Me.CardsList.UseCompatibleStateImageBehavior = False
        Me.CardsList.View = System.Windows.Forms.View.Details
        Me.CardsList.VirtualMode = True
        '
        'ColumnHeader2
        '
        resources.ApplyResources(Me.ColumnHeader2, "ColumnHeader2")
        '
        'ColumnHeader3
        '
        resources.ApplyResources(Me.ColumnHeader3, "ColumnHeader3")
        '
        'CardsContext
        '
        resources.ApplyResources(Me.CardsContext, "CardsContext")
        Me.CardsContext.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem3, Me.ToolStripMenuItem4, Me.ToolStripMenuItem1, Me.ToolStripSeparator2, Me.СделатьКартойПоУмолчаниюToolStripMenuItem, Me.ToolStripMenuItem15, Me.ОбновитьБалансToolStripMenuItem, Me.ПротестироватьКарточкуToolStripMenuItem, Me.ОтправитьSMSToolStripMenuItem, Me.ToolStripMenuItem5, Me.СтатусОтправленыхSMSToolStripMenuItem})
        Me.CardsContext.Name = "CardsContext"
        Me.ToolTip1.SetToolTip(Me.CardsContext, resources.GetString("CardsContext.ToolTip"))
        '
        'ToolStripMenuItem3
        '
        resources.ApplyResources(Me.ToolStripMenuItem3, "ToolStripMenuItem3")
        Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
        '
        'ToolStripMenuItem4
        '
        resources.ApplyResources(Me.ToolStripMenuItem4, "ToolStripMenuItem4")
        Me.ToolStripMenuItem4.Name = "ToolStripMenuItem4"
        '
        'ToolStripMenuItem1
        '
        resources.ApplyResources(Me.ToolStripMenuItem1, "ToolStripMenuItem1")
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        '
        'ToolStripSeparator2
        '
        resources.ApplyResources(Me.ToolStripSeparator2, "ToolStripSeparator2")
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        '
        'СделатьКартойПоУмолчаниюToolStripMenuItem
        '
        resources.ApplyResources(Me.СделатьКартойПоУмолчаниюToolStripMenuItem, "СделатьКартойПоУмолчаниюToolStripMenuItem")
        Me.СделатьКартойПоУмолчаниюToolStripMenuItem.Image = My.Resources.Resources.gnome_settings_default_applications_3019
        Me.СделатьКартойПоУмолчаниюToolStripMenuItem.Name = "СделатьКартойПоУмолчаниюToolStripMenuItem"
        '
        'ToolStripMenuItem15
        '
        resources.ApplyResources(Me.ToolStripMenuItem15, "ToolStripMenuItem15")
        Me.ToolStripMenuItem15.Name = "ToolStripMenuItem15"
        '
        'ОбновитьБалансToolStripMenuItem
        '
        resources.ApplyResources(Me.ОбновитьБалансToolStripMenuItem, "ОбновитьБалансToolStripMenuItem")
        Me.ОбновитьБалансToolStripMenuItem.Name = "ОбновитьБалансToolStripMenuItem"
        '
        'ПротестироватьКарточкуToolStripMenuItem
        '
        resources.ApplyResources(Me.ПротестироватьКарточкуToolStripMenuItem, "ПротестироватьКарточкуToolStripMenuItem")
        Me.ПротестироватьКарточкуToolStripMenuItem.Name = "ПротестироватьКарточкуToolStripMenuItem"
        '
        'ОтправитьSMSToolStripMenuItem
        '
        resources.ApplyResources(Me.ОтправитьSMSToolStripMenuItem, "ОтправитьSMSToolStripMenuItem")
        Me.ОтправитьSMSToolStripMenuItem.Name = "ОтправитьSMSToolStripMenuItem"
        '
        'ToolStripMenuItem5
        '
        resources.ApplyResources(Me.ToolStripMenuItem5, "ToolStripMenuItem5")
        Me.ToolStripMenuItem5.Name = "ToolStripMenuItem5"
        '
        'СтатусОтправленыхSMSToolStripMenuItem
        '
        resources.ApplyResources(Me.СтатусОтправленыхSMSToolStripMenuItem, "СтатусОтправленыхSMSToolStripMenuItem")
        Me.СтатусОтправленыхSMSToolStripMenuItem.Name = "СтатусОтправленыхSMSToolStripMenuItem"
        '
        'ImageList2
        '
        Me.ImageList2.ImageStream = CType(resources.GetObject("ImageList2.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList2.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList2.Images.SetKeyName(0, "message_edit.png")
        Me.ImageList2.Images.SetKeyName(1, "cross.png")
        Me.ImageList2.Images.SetKeyName(2, "message_edit_def.png")
        '
        'ToolStrip4
        '
        resources.ApplyResources(Me.ToolStrip4, "ToolStrip4")
        Me.ToolStrip4.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip4.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton10, Me.ToolStripButton11, Me.ToolStripButton12, Me.ToolStripSeparator4, Me.ToolStripButton29, Me.ToolStripButton25, Me.ToolStripSeparator15, Me.ToolStripButton13})
        Me.ToolStrip4.Name = "ToolStrip4"
        Me.ToolTip1.SetToolTip(Me.ToolStrip4, resources.GetString("ToolStrip4.ToolTip"))
        '
        'ToolStripButton10
        '
        resources.ApplyResources(Me.ToolStripButton10, "ToolStripButton10")
        Me.ToolStripButton10.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton10.Image = My.Resources.Resources.edit_add
        Me.ToolStripButton10.Name = "ToolStripButton10"
        '
        'ToolStripButton11
        '
        resources.ApplyResources(Me.ToolStripButton11, "ToolStripButton11")
        Me.ToolStripButton11.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton11.Image = My.Resources.Resources.edit_9
        Me.ToolStripButton11.Name = "ToolStripButton11"
        '
        'ToolStripButton12
        '
        resources.ApplyResources(Me.ToolStripButton12, "ToolStripButton12")
        Me.ToolStripButton12.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton12.Image = My.Resources.Resources.edit_remove
        Me.ToolStripButton12.Name = "ToolStripButton12"
        '
        'ToolStripSeparator4
        '
        resources.ApplyResources(Me.ToolStripSeparator4, "ToolStripSeparator4")
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        '
        'ToolStripButton29
        '
        resources.ApplyResources(Me.ToolStripButton29, "ToolStripButton29")
        Me.ToolStripButton29.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton29.Image = My.Resources.Resources.templates_7276
        Me.ToolStripButton29.Name = "ToolStripButton29"
        '
        'ToolStripButton25
        '
        resources.ApplyResources(Me.ToolStripButton25, "ToolStripButton25")
        Me.ToolStripButton25.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton25.Image = My.Resources.Resources.gnome_settings_default_applications_3019
        Me.ToolStripButton25.Name = "ToolStripButton25"
        '
        'ToolStripSeparator15
        '
        resources.ApplyResources(Me.ToolStripSeparator15, "ToolStripSeparator15")
        Me.ToolStripSeparator15.Name = "ToolStripSeparator15"
        '
        'ToolStripButton13
        '
        resources.ApplyResources(Me.ToolStripButton13, "ToolStripButton13")
        Me.ToolStripButton13.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton13.Image = My.Resources.Resources.refresh_16
        Me.ToolStripButton13.Name = "ToolStripButton13"
        '
        'TabPage4
        '
        resources.ApplyResources(Me.TabPage4, "TabPage4")
        Me.TabPage4.Controls.Add(Me.ToolStrip5)
        Me.TabPage4.Controls.Add(Me.ScriptsList)
        Me.TabPage4.Name = "TabPage4"
        Me.ToolTip1.SetToolTip(Me.TabPage4, resources.GetString("TabPage4.ToolTip"))
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'ToolStrip5
        '
        resources.ApplyResources(Me.ToolStrip5, "ToolStrip5")
        Me.ToolStrip5.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip5.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton17, Me.ToolStripButton18, Me.ToolStripButton19, Me.ToolStripSeparator16, Me.ToolStripButton30, Me.ToolStripSeparator9, Me.ToolStripButton26, Me.ToolStripButton27, Me.ToolStripSeparator17, Me.ToolStripButton28, Me.ToolStripDropDownButton1, Me.ToolStripSeparator14, Me.ToolStripSeparator18, Me.ClientsLabel3, Me.ClientsLabel4})
        Me.ToolStrip5.Name = "ToolStrip5"
        Me.ToolTip1.SetToolTip(Me.ToolStrip5, resources.GetString("ToolStrip5.ToolTip"))
        '
        'ToolStripButton17
        '
        resources.ApplyResources(Me.ToolStripButton17, "ToolStripButton17")
        Me.ToolStripButton17.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton17.Image = My.Resources.Resources.edit_add
        Me.ToolStripButton17.Name = "ToolStripButton17"
        '
        'ToolStripButton18
        '
        resources.ApplyResources(Me.ToolStripButton18, "ToolStripButton18")
        Me.ToolStripButton18.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton18.Image = My.Resources.Resources.edit_9
        Me.ToolStripButton18.Name = "ToolStripButton18"
        '
        'ToolStripButton19
        '
        resources.ApplyResources(Me.ToolStripButton19, "ToolStripButton19")
        Me.ToolStripButton19.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton19.Image = My.Resources.Resources.edit_remove
        Me.ToolStripButton19.Name = "ToolStripButton19"
        '
        'ToolStripSeparator16
        '
        resources.ApplyResources(Me.ToolStripSeparator16, "ToolStripSeparator16")
        Me.ToolStripSeparator16.Name = "ToolStripSeparator16"
        '
        'ToolStripButton30
        '
        resources.ApplyResources(Me.ToolStripButton30, "ToolStripButton30")
        Me.ToolStripButton30.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton30.Image = My.Resources.Resources.trigger_16
        Me.ToolStripButton30.Name = "ToolStripButton30"
        '
        'ToolStripSeparator9
        '
        resources.ApplyResources(Me.ToolStripSeparator9, "ToolStripSeparator9")
        Me.ToolStripSeparator9.Name = "ToolStripSeparator9"
        '
        'ToolStripButton26
        '
        resources.ApplyResources(Me.ToolStripButton26, "ToolStripButton26")
        Me.ToolStripButton26.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton26.Image = My.Resources.Resources.clock_play_2239
        Me.ToolStripButton26.Name = "ToolStripButton26"
        '
        'ToolStripButton27
        '
        resources.ApplyResources(Me.ToolStripButton27, "ToolStripButton27")
        Me.ToolStripButton27.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton27.Image = My.Resources.Resources.clock_stop_6340
        Me.ToolStripButton27.Name = "ToolStripButton27"
        '
        'ToolStripSeparator17
        '
        resources.ApplyResources(Me.ToolStripSeparator17, "ToolStripSeparator17")
        Me.ToolStripSeparator17.Name = "ToolStripSeparator17"
        '
        'ToolStripButton28
        '
        resources.ApplyResources(Me.ToolStripButton28, "ToolStripButton28")
        Me.ToolStripButton28.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton28.Image = My.Resources.Resources.script_code_red_4495
        Me.ToolStripButton28.Name = "ToolStripButton28"
        '
        'ToolStripDropDownButton1
        '
        resources.ApplyResources(Me.ToolStripDropDownButton1, "ToolStripDropDownButton1")
        Me.ToolStripDropDownButton1.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ToolStripDropDownButton1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ПримерыСкриптовToolStripMenuItem, Me.ОписаниеОператоровToolStripMenuItem})
        Me.ToolStripDropDownButton1.Image = My.Resources.Resources.information
        Me.ToolStripDropDownButton1.Name = "ToolStripDropDownButton1"
        '
        'ПримерыСкриптовToolStripMenuItem
        '
        resources.ApplyResources(Me.ПримерыСкриптовToolStripMenuItem, "ПримерыСкриптовToolStripMenuItem")
        Me.ПримерыСкриптовToolStripMenuItem.Image = My.Resources.Resources.report_word_3049
        Me.ПримерыСкриптовToolStripMenuItem.Name = "ПримерыСкриптовToolStripMenuItem"
        '
        'ОписаниеОператоровToolStripMenuItem
        '
        resources.ApplyResources(Me.ОписаниеОператоровToolStripMenuItem, "ОписаниеОператоровToolStripMenuItem")
        Me.ОписаниеОператоровToolStripMenuItem.Image = My.Resources.Resources.report_word_3049
        Me.ОписаниеОператоровToolStripMenuItem.Name = "ОписаниеОператоровToolStripMenuItem"
        '
        'ToolStripSeparator14
        '
        resources.ApplyResources(Me.ToolStripSeparator14, "ToolStripSeparator14")
        Me.ToolStripSeparator14.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ToolStripSeparator14.Name = "ToolStripSeparator14"
        '
        'ToolStripSeparator18
        '
        resources.ApplyResources(Me.ToolStripSeparator18, "ToolStripSeparator18")
        Me.ToolStripSeparator18.Name = "ToolStripSeparator18"
        '
        'ClientsLabel3
        '
        resources.ApplyResources(Me.ClientsLabel3, "ClientsLabel3")
        Me.ClientsLabel3.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.ClientsLabel3.BackgroundImage = My.Resources.Resources.Yellow
        Me.ClientsLabel3.Name = "ClientsLabel3"
        '
        'ClientsLabel4
        '
        resources.ApplyResources(Me.ClientsLabel4, "ClientsLabel4")
        Me.ClientsLabel4.BackColor = System.Drawing.Color.Transparent
        Me.ClientsLabel4.BackgroundImage = My.Resources.Resources.Yellow
        Me.ClientsLabel4.Name = "ClientsLabel4"
        '
        'ScriptsList
        '
        resources.ApplyResources(Me.ScriptsList, "ScriptsList")
        Me.ScriptsList.AllowDrop = True
        Me.ScriptsList.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ScriptsList.CausesValidation = False
        Me.ScriptsList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader10, Me.ColumnHeader11, Me.ColumnHeader12})
        Me.ScriptsList.ContextMenuStrip = Me.ScriptsContext
        Me.ScriptsList.FullRowSelect = True
        Me.ScriptsList.GridLines = True
        Me.ScriptsList.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.ScriptsList.HideSelection = False
        Me.ScriptsList.LargeImageList = Me.ImageList2
        Me.ScriptsList.Name = "ScriptsList"
        Me.ScriptsList.ShowGroups = False
        Me.ScriptsList.ShowItemToolTips = True
        Me.ScriptsList.SmallImageList = Me.ImageList4
        Me.ToolTip1.SetToolTip(Me.ScriptsList, resources.GetString("ScriptsList.ToolTip"))
        Me.ScriptsList.UseCompatibleStateImageBehavior = False
        Me.ScriptsList.View = System.Windows.Forms.View.Details
        Me.ScriptsList.VirtualMode = True
        '
        'ColumnHeader10
        '
        resources.ApplyResources(Me.ColumnHeader10, "ColumnHeader10")
        '
        'ColumnHeader11
        '
        resources.ApplyResources(Me.ColumnHeader11, "ColumnHeader11")
        '
        'ColumnHeader12
        '
        resources.ApplyResources(Me.ColumnHeader12, "ColumnHeader12")
        '
        'ScriptsContext
        '
        resources.ApplyResources(Me.ScriptsContext, "ScriptsContext")
        Me.ScriptsContext.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem14, Me.ToolStripSeparator7, Me.ToolStripMenuItem12, Me.ToolStripMenuItem13, Me.ToolStripMenuItem16, Me.ЗадействоватьСкриптToolStripMenuItem, Me.ОтключитьСкриптToolStripMenuItem, Me.ВыполнитьСкпритToolStripMenuItem, Me.ToolStripMenuItem24, Me.СброситьСчётчикЗапусковToolStripMenuItem})
        Me.ScriptsContext.Name = "CardsContext"
        Me.ToolTip1.SetToolTip(Me.ScriptsContext, resources.GetString("ScriptsContext.ToolTip"))
        '
        'ToolStripMenuItem14
        '
        resources.ApplyResources(Me.ToolStripMenuItem14, "ToolStripMenuItem14")
        Me.ToolStripMenuItem14.Name = "ToolStripMenuItem14"
        '
        'ToolStripSeparator7
        '
        resources.ApplyResources(Me.ToolStripSeparator7, "ToolStripSeparator7")
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        '
        'ToolStripMenuItem12
        '
        resources.ApplyResources(Me.ToolStripMenuItem12, "ToolStripMenuItem12")
        Me.ToolStripMenuItem12.Name = "ToolStripMenuItem12"
        '
        'ToolStripMenuItem13
        '
        resources.ApplyResources(Me.ToolStripMenuItem13, "ToolStripMenuItem13")
        Me.ToolStripMenuItem13.Name = "ToolStripMenuItem13"
        '
        'ToolStripMenuItem16
        '
        resources.ApplyResources(Me.ToolStripMenuItem16, "ToolStripMenuItem16")
        Me.ToolStripMenuItem16.Name = "ToolStripMenuItem16"
        '
        'ЗадействоватьСкриптToolStripMenuItem
        '
        resources.ApplyResources(Me.ЗадействоватьСкриптToolStripMenuItem, "ЗадействоватьСкриптToolStripMenuItem")
        Me.ЗадействоватьСкриптToolStripMenuItem.Image = My.Resources.Resources.clock_play_2239
        Me.ЗадействоватьСкриптToolStripMenuItem.Name = "ЗадействоватьСкриптToolStripMenuItem"
        '
        'ОтключитьСкриптToolStripMenuItem
        '
        resources.ApplyResources(Me.ОтключитьСкриптToolStripMenuItem, "ОтключитьСкриптToolStripMenuItem")
        Me.ОтключитьСкриптToolStripMenuItem.Image = My.Resources.Resources.clock_stop_6340
        Me.ОтключитьСкриптToolStripMenuItem.Name = "ОтключитьСкриптToolStripMenuItem"
        '
        'ВыполнитьСкпритToolStripMenuItem
        '
        resources.ApplyResources(Me.ВыполнитьСкпритToolStripMenuItem, "ВыполнитьСкпритToolStripMenuItem")
        Me.ВыполнитьСкпритToolStripMenuItem.Image = My.Resources.Resources.script_code_red_4495
        Me.ВыполнитьСкпритToolStripMenuItem.Name = "ВыполнитьСкпритToolStripMenuItem"
        '
        'ToolStripMenuItem24
        '
        resources.ApplyResources(Me.ToolStripMenuItem24, "ToolStripMenuItem24")
        Me.ToolStripMenuItem24.Name = "ToolStripMenuItem24"
        '
        'СброситьСчётчикЗапусковToolStripMenuItem
        '
        resources.ApplyResources(Me.СброситьСчётчикЗапусковToolStripMenuItem, "СброситьСчётчикЗапусковToolStripMenuItem")
        Me.СброситьСчётчикЗапусковToolStripMenuItem.Image = My.Resources.Resources.clear_left
        Me.СброситьСчётчикЗапусковToolStripMenuItem.Name = "СброситьСчётчикЗапусковToolStripMenuItem"
        '
        'ImageList4
        '
        Me.ImageList4.ImageStream = CType(resources.GetObject("ImageList4.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList4.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList4.Images.SetKeyName(0, "script_code_red_5141.png")
        '
        'ToolTip1
        '
        Me.ToolTip1.AutoPopDelay = 25000
        Me.ToolTip1.InitialDelay = 500
        Me.ToolTip1.IsBalloon = True
        Me.ToolTip1.ReshowDelay = 100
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
        'HideLabel
        '
        resources.ApplyResources(Me.HideLabel, "HideLabel")
        Me.HideLabel.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.HideLabel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.HideLabel.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.HideLabel.Name = "HideLabel"
        Me.ToolTip1.SetToolTip(Me.HideLabel, resources.GetString("HideLabel.ToolTip"))
        '
        'GRPForm
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CButton
        Me.Controls.Add(Me.HideLabel)
        Me.Controls.Add(Me.CButton)
        Me.Controls.Add(Me.OKButton)
        Me.Controls.Add(Me.TabControl1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "GRPForm"
        Me.ToolTip1.SetToolTip(Me, resources.GetString("$this.ToolTip"))
        Me.TarifsContext.ResumeLayout(false)
        Me.TabControl1.ResumeLayout(false)
        Me.TabPage5.ResumeLayout(false)
        Me.ToolStrip7.ResumeLayout(false)
        Me.ToolStrip7.PerformLayout
        Me.GroupsContext.ResumeLayout(false)
        Me.TabPage1.ResumeLayout(false)
        Me.TabPage1.PerformLayout
        Me.ToolStrip1.ResumeLayout(false)
        Me.ToolStrip1.PerformLayout
        Me.TabPage6.ResumeLayout(false)
        Me.ToolStrip8.ResumeLayout(false)
        Me.ToolStrip8.PerformLayout
        Me.ServicesContext.ResumeLayout(false)
        Me.TabPage2.ResumeLayout(false)
        Me.TabPage2.PerformLayout
        Me.ToolStrip3.ResumeLayout(false)
        Me.ToolStrip3.PerformLayout
        Me.GroupBox3.ResumeLayout(false)
        Me.FirewallPanel.ResumeLayout(false)
        Me.DenyContext.ResumeLayout(false)
        Me.GroupBox2.ResumeLayout(false)
        Me.GroupBox2.PerformLayout
        Me.ToolStrip2.ResumeLayout(false)
        Me.ToolStrip2.PerformLayout
        Me.LansContext.ResumeLayout(false)
        Me.TabPage3.ResumeLayout(false)
        Me.TabPage3.PerformLayout
        Me.ToolStrip6.ResumeLayout(false)
        Me.ToolStrip6.PerformLayout
        Me.CardsContext.ResumeLayout(false)
        Me.ToolStrip4.ResumeLayout(false)
        Me.ToolStrip4.PerformLayout
        Me.TabPage4.ResumeLayout(false)
        Me.ToolStrip5.ResumeLayout(false)
        Me.ToolStrip5.PerformLayout
        Me.ScriptsContext.ResumeLayout(false)
        Me.ResumeLayout(false)
        Me.PerformLayout

End Sub
End Class
End Namespace
