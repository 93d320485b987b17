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
        Me.ClearFilter1 = New System.Windows.Forms.PictureBox()
        Me.ToolStrip7 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButton15 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton32 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton33 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator18 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton24 = New System.Windows.Forms.ToolStripButton()
        Me.SearchBOX1 = New System.Windows.Forms.ToolStripTextBox()
        Me.ToolStripSeparator24 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton44 = New System.Windows.Forms.ToolStripButton()
        Me.GroupsList = New System.Windows.Forms.ListView()
        Me.ColumnHeader13 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader14 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader21 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader23 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.GroupsContext = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuItem17 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem18 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripMenuItem19 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ImageList5 = New System.Windows.Forms.ImageList(Me.components)
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.ClearFilter2 = New System.Windows.Forms.PictureBox()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButton1 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton2 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton3 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton22 = New System.Windows.Forms.ToolStripButton()
        Me.SearchBOX2 = New System.Windows.Forms.ToolStripTextBox()
        Me.ToolStripSeparator25 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton45 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator27 = New System.Windows.Forms.ToolStripSeparator()
        Me.TarifsList = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader6 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader7 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader17 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader5 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.TabPage6 = New System.Windows.Forms.TabPage()
        Me.ClearFilter3 = New System.Windows.Forms.PictureBox()
        Me.ToolStrip10 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButton40 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton41 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton42 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator23 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton43 = New System.Windows.Forms.ToolStripButton()
        Me.SearchBOX3 = New System.Windows.Forms.ToolStripTextBox()
        Me.ToolStripSeparator26 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton46 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton29 = New System.Windows.Forms.ToolStripButton()
        Me.ClientsLabel = New System.Windows.Forms.ToolStripLabel()
        Me.ClientsLabel2 = New System.Windows.Forms.ToolStripLabel()
        Me.InfoLabel = New System.Windows.Forms.Label()
        Me.ToolStrip8 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButton20 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton21 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton23 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator11 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton16 = New System.Windows.Forms.ToolStripButton()
        Me.ClientsSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.ServicesList = New System.Windows.Forms.ListView()
        Me.ColumnHeader15 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader16 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader19 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader29 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader20 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ServicesContext = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuItem22 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator10 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripMenuItem20 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem21 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem99 = New System.Windows.Forms.ToolStripSeparator()
        Me.ПерсональнаяАбонПлатаToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem28 = New System.Windows.Forms.ToolStripSeparator()
        Me.ИзменитьКоличествоToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem30 = New System.Windows.Forms.ToolStripSeparator()
        Me.ИзменитьДатуПоследнегоСписанияАбонплатыToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ЗапланированноеОтключениеToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ResetPrePayment = New System.Windows.Forms.ToolStripMenuItem()
        Me.ОтменитьЗапланированноеToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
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
        Me.ColumnHeader25 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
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
        Me.ToolStripSeparator19 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton31 = New System.Windows.Forms.ToolStripButton()
        Me.LansList = New System.Windows.Forms.ListView()
        Me.ColumnHeader4 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader27 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader26 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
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
        Me.ToolStripButton25 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator15 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton13 = New System.Windows.Forms.ToolStripButton()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.ToolStrip9 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButton35 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton36 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton37 = New System.Windows.Forms.ToolStripButton()
        Me.TriggersList = New System.Windows.Forms.ListView()
        Me.ColumnHeader22 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader24 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.TriggersContext = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuItem25 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem26 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator22 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripMenuItem27 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem23 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripMenuItem31 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem32 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripMenuItem29 = New System.Windows.Forms.ToolStripMenuItem()
        Me.TriggersImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.ScriptsList = New System.Windows.Forms.ListView()
        Me.ColumnHeader10 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader11 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader28 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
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
        Me.ToolStrip5 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButton17 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton18 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton19 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator16 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton48 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton30 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator9 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton26 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton27 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator17 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton28 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripDropDownButton1 = New System.Windows.Forms.ToolStripDropDownButton()
        Me.ToolStripSeparator14 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripSeparator13 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton34 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator20 = New System.Windows.Forms.ToolStripSeparator()
        Me.ClientsLabel3 = New System.Windows.Forms.ToolStripLabel()
        Me.ClientsLabel4 = New System.Windows.Forms.ToolStripLabel()
        Me.ПримерыСкриптовToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.CButton = New System.Windows.Forms.Button()
        Me.OkButtonMain = New System.Windows.Forms.Button()
        Me.HideLabel = New System.Windows.Forms.Label()
        Me.SortTrafMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ОтображатьToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator21 = New System.Windows.Forms.ToolStripSeparator()
        Me.ЗаДеньToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ЗаМесяцToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ВесьToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ИсходящийToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MainPanel = New System.Windows.Forms.Panel()
        Me.InfoPanel = New System.Windows.Forms.Panel()
        Me.InfoLabel2 = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.TarifsContext.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage5.SuspendLayout()
        CType(Me.ClearFilter1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ToolStrip7.SuspendLayout()
        Me.GroupsContext.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        CType(Me.ClearFilter2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ToolStrip1.SuspendLayout()
        Me.TabPage6.SuspendLayout()
        CType(Me.ClearFilter3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ToolStrip10.SuspendLayout()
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
        Me.GroupBox4.SuspendLayout()
        Me.ToolStrip9.SuspendLayout()
        Me.TriggersContext.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.ScriptsContext.SuspendLayout()
        Me.ToolStrip5.SuspendLayout()
        Me.SortTrafMenu.SuspendLayout()
        Me.MainPanel.SuspendLayout()
        Me.InfoPanel.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TarifsContext
        '
        Me.TarifsContext.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ДобавитьКарточкуToolStripMenuItem, Me.УдалитьКарточкуToolStripMenuItem, Me.ToolStripMenuItem2, Me.ИзменитьToolStripMenuItem})
        Me.TarifsContext.Name = "CardsContext"
        resources.ApplyResources(Me.TarifsContext, "TarifsContext")
        '
        'ДобавитьКарточкуToolStripMenuItem
        '
        Me.ДобавитьКарточкуToolStripMenuItem.Image = My.Resources.Resources.edit_add
        Me.ДобавитьКарточкуToolStripMenuItem.Name = "ДобавитьКарточкуToolStripMenuItem"
        resources.ApplyResources(Me.ДобавитьКарточкуToolStripMenuItem, "ДобавитьКарточкуToolStripMenuItem")
        '
        'УдалитьКарточкуToolStripMenuItem
        '
        Me.УдалитьКарточкуToolStripMenuItem.Image = My.Resources.Resources.edit_remove
        Me.УдалитьКарточкуToolStripMenuItem.Name = "УдалитьКарточкуToolStripMenuItem"
        resources.ApplyResources(Me.УдалитьКарточкуToolStripMenuItem, "УдалитьКарточкуToolStripMenuItem")
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        resources.ApplyResources(Me.ToolStripMenuItem2, "ToolStripMenuItem2")
        '
        'ИзменитьToolStripMenuItem
        '
        resources.ApplyResources(Me.ИзменитьToolStripMenuItem, "ИзменитьToolStripMenuItem")
        Me.ИзменитьToolStripMenuItem.Image = My.Resources.Resources.edit9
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
        '
        'TabPage5
        '
        Me.TabPage5.Controls.Add(Me.GroupsList)
        Me.TabPage5.Controls.Add(Me.ClearFilter1)
        Me.TabPage5.Controls.Add(Me.ToolStrip7)
        resources.ApplyResources(Me.TabPage5, "TabPage5")
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.UseVisualStyleBackColor = True
        '
        'ClearFilter1
        '
        resources.ApplyResources(Me.ClearFilter1, "ClearFilter1")
        Me.ClearFilter1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ClearFilter1.Image = My.Resources.Resources.mail_delete
        Me.ClearFilter1.Name = "ClearFilter1"
        Me.ClearFilter1.TabStop = False
        '
        'ToolStrip7
        '
        resources.ApplyResources(Me.ToolStrip7, "ToolStrip7")
        Me.ToolStrip7.CanOverflow = False
        Me.ToolStrip7.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip7.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton15, Me.ToolStripButton32, Me.ToolStripButton33, Me.ToolStripSeparator18, Me.ToolStripButton24, Me.SearchBOX1, Me.ToolStripSeparator24, Me.ToolStripButton44})
        Me.ToolStrip7.Name = "ToolStrip7"
        '
        'ToolStripButton15
        '
        Me.ToolStripButton15.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton15.Image = My.Resources.Resources.edit_add
        resources.ApplyResources(Me.ToolStripButton15, "ToolStripButton15")
        Me.ToolStripButton15.Name = "ToolStripButton15"
        '
        'ToolStripButton32
        '
        Me.ToolStripButton32.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.ToolStripButton32, "ToolStripButton32")
        Me.ToolStripButton32.Image = My.Resources.Resources.edit9
        Me.ToolStripButton32.Name = "ToolStripButton32"
        '
        'ToolStripButton33
        '
        Me.ToolStripButton33.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.ToolStripButton33, "ToolStripButton33")
        Me.ToolStripButton33.Image = My.Resources.Resources.edit_remove
        Me.ToolStripButton33.Name = "ToolStripButton33"
        '
        'ToolStripSeparator18
        '
        Me.ToolStripSeparator18.Name = "ToolStripSeparator18"
        resources.ApplyResources(Me.ToolStripSeparator18, "ToolStripSeparator18")
        '
        'ToolStripButton24
        '
        Me.ToolStripButton24.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.ToolStripButton24, "ToolStripButton24")
        Me.ToolStripButton24.Image = My.Resources.Resources.copy_3678
        Me.ToolStripButton24.Name = "ToolStripButton24"
        '
        'SearchBOX1
        '
        Me.SearchBOX1.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        resources.ApplyResources(Me.SearchBOX1, "SearchBOX1")
        Me.SearchBOX1.AutoToolTip = True
        Me.SearchBOX1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.SearchBOX1.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.SearchBOX1.Name = "SearchBOX1"
        '
        'ToolStripSeparator24
        '
        Me.ToolStripSeparator24.Name = "ToolStripSeparator24"
        resources.ApplyResources(Me.ToolStripSeparator24, "ToolStripSeparator24")
        '
        'ToolStripButton44
        '
        Me.ToolStripButton44.BackColor = System.Drawing.Color.Transparent
        Me.ToolStripButton44.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton44.Image = My.Resources.Resources.sort_incr_7117
        resources.ApplyResources(Me.ToolStripButton44, "ToolStripButton44")
        Me.ToolStripButton44.Name = "ToolStripButton44"
        '
        'GroupsList
        '
        Me.GroupsList.AccessibleRole = System.Windows.Forms.AccessibleRole.None
        Me.GroupsList.AllowDrop = True
        resources.ApplyResources(Me.GroupsList, "GroupsList")
        Me.GroupsList.AutoArrange = False
        Me.GroupsList.BackColor = System.Drawing.Color.White
        Me.GroupsList.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.GroupsList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader13, Me.ColumnHeader14, Me.ColumnHeader21, Me.ColumnHeader23})
        Me.GroupsList.ContextMenuStrip = Me.GroupsContext
        Me.GroupsList.FullRowSelect = True
        Me.GroupsList.GridLines = True
        Me.GroupsList.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.GroupsList.HideSelection = False
        Me.GroupsList.Name = "GroupsList"
        Me.GroupsList.SmallImageList = Me.ImageList5
        Me.GroupsList.TabStop = False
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
        'ColumnHeader21
        '
        resources.ApplyResources(Me.ColumnHeader21, "ColumnHeader21")
        '
        'ColumnHeader23
        '
        resources.ApplyResources(Me.ColumnHeader23, "ColumnHeader23")
        '
        'GroupsContext
        '
        Me.GroupsContext.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem17, Me.ToolStripMenuItem18, Me.ToolStripSeparator5, Me.ToolStripMenuItem19})
        Me.GroupsContext.Name = "CardsContext"
        resources.ApplyResources(Me.GroupsContext, "GroupsContext")
        '
        'ToolStripMenuItem17
        '
        Me.ToolStripMenuItem17.Image = My.Resources.Resources.edit_add
        Me.ToolStripMenuItem17.Name = "ToolStripMenuItem17"
        resources.ApplyResources(Me.ToolStripMenuItem17, "ToolStripMenuItem17")
        '
        'ToolStripMenuItem18
        '
        resources.ApplyResources(Me.ToolStripMenuItem18, "ToolStripMenuItem18")
        Me.ToolStripMenuItem18.Image = My.Resources.Resources.edit_remove
        Me.ToolStripMenuItem18.Name = "ToolStripMenuItem18"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        resources.ApplyResources(Me.ToolStripSeparator5, "ToolStripSeparator5")
        '
        'ToolStripMenuItem19
        '
        resources.ApplyResources(Me.ToolStripMenuItem19, "ToolStripMenuItem19")
        Me.ToolStripMenuItem19.Image = My.Resources.Resources.edit9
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
        Me.TabPage1.Controls.Add(Me.TarifsList)
        Me.TabPage1.Controls.Add(Me.ClearFilter2)
        Me.TabPage1.Controls.Add(Me.ToolStrip1)
        resources.ApplyResources(Me.TabPage1, "TabPage1")
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'ClearFilter2
        '
        resources.ApplyResources(Me.ClearFilter2, "ClearFilter2")
        Me.ClearFilter2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ClearFilter2.Image = My.Resources.Resources.mail_delete
        Me.ClearFilter2.Name = "ClearFilter2"
        Me.ClearFilter2.TabStop = False
        '
        'ToolStrip1
        '
        Me.ToolStrip1.CanOverflow = False
        Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton1, Me.ToolStripButton2, Me.ToolStripButton3, Me.ToolStripSeparator8, Me.ToolStripButton22, Me.SearchBOX2, Me.ToolStripSeparator25, Me.ToolStripButton45, Me.ToolStripSeparator27})
        resources.ApplyResources(Me.ToolStrip1, "ToolStrip1")
        Me.ToolStrip1.Name = "ToolStrip1"
        '
        'ToolStripButton1
        '
        Me.ToolStripButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton1.Image = My.Resources.Resources.edit_add
        resources.ApplyResources(Me.ToolStripButton1, "ToolStripButton1")
        Me.ToolStripButton1.Name = "ToolStripButton1"
        '
        'ToolStripButton2
        '
        Me.ToolStripButton2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.ToolStripButton2, "ToolStripButton2")
        Me.ToolStripButton2.Image = My.Resources.Resources.edit9
        Me.ToolStripButton2.Name = "ToolStripButton2"
        '
        'ToolStripButton3
        '
        Me.ToolStripButton3.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.ToolStripButton3, "ToolStripButton3")
        Me.ToolStripButton3.Image = My.Resources.Resources.edit_remove
        Me.ToolStripButton3.Name = "ToolStripButton3"
        '
        'ToolStripSeparator8
        '
        Me.ToolStripSeparator8.Name = "ToolStripSeparator8"
        resources.ApplyResources(Me.ToolStripSeparator8, "ToolStripSeparator8")
        '
        'ToolStripButton22
        '
        Me.ToolStripButton22.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.ToolStripButton22, "ToolStripButton22")
        Me.ToolStripButton22.Image = My.Resources.Resources.copy_3678
        Me.ToolStripButton22.Name = "ToolStripButton22"
        '
        'SearchBOX2
        '
        Me.SearchBOX2.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        resources.ApplyResources(Me.SearchBOX2, "SearchBOX2")
        Me.SearchBOX2.AutoToolTip = True
        Me.SearchBOX2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.SearchBOX2.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.SearchBOX2.Name = "SearchBOX2"
        '
        'ToolStripSeparator25
        '
        Me.ToolStripSeparator25.Name = "ToolStripSeparator25"
        resources.ApplyResources(Me.ToolStripSeparator25, "ToolStripSeparator25")
        '
        'ToolStripButton45
        '
        Me.ToolStripButton45.BackColor = System.Drawing.Color.Transparent
        Me.ToolStripButton45.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton45.Image = My.Resources.Resources.sort_incr_7117
        resources.ApplyResources(Me.ToolStripButton45, "ToolStripButton45")
        Me.ToolStripButton45.Name = "ToolStripButton45"
        '
        'ToolStripSeparator27
        '
        Me.ToolStripSeparator27.Name = "ToolStripSeparator27"
        resources.ApplyResources(Me.ToolStripSeparator27, "ToolStripSeparator27")
        '
        'TarifsList
        '
        Me.TarifsList.AllowDrop = True
        resources.ApplyResources(Me.TarifsList, "TarifsList")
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
        Me.TabPage6.Controls.Add(Me.ServicesList)
        Me.TabPage6.Controls.Add(Me.ClearFilter3)
        Me.TabPage6.Controls.Add(Me.InfoLabel)
        Me.TabPage6.Controls.Add(Me.ToolStrip8)
        Me.TabPage6.Controls.Add(Me.ToolStrip10)
        resources.ApplyResources(Me.TabPage6, "TabPage6")
        Me.TabPage6.Name = "TabPage6"
        Me.TabPage6.UseVisualStyleBackColor = True
        '
        'ClearFilter3
        '
        resources.ApplyResources(Me.ClearFilter3, "ClearFilter3")
        Me.ClearFilter3.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ClearFilter3.Image = My.Resources.Resources.mail_delete
        Me.ClearFilter3.Name = "ClearFilter3"
        Me.ClearFilter3.TabStop = False
        '
        'ToolStrip10
        '
        Me.ToolStrip10.CanOverflow = False
        Me.ToolStrip10.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip10.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton40, Me.ToolStripButton41, Me.ToolStripButton42, Me.ToolStripSeparator23, Me.ToolStripButton43, Me.SearchBOX3, Me.ToolStripSeparator26, Me.ToolStripButton46, Me.ToolStripButton29, Me.ClientsLabel, Me.ClientsLabel2})
        resources.ApplyResources(Me.ToolStrip10, "ToolStrip10")
        Me.ToolStrip10.Name = "ToolStrip10"
        '
        'ToolStripButton40
        '
        Me.ToolStripButton40.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton40.Image = My.Resources.Resources.edit_add
        resources.ApplyResources(Me.ToolStripButton40, "ToolStripButton40")
        Me.ToolStripButton40.Name = "ToolStripButton40"
        '
        'ToolStripButton41
        '
        Me.ToolStripButton41.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.ToolStripButton41, "ToolStripButton41")
        Me.ToolStripButton41.Image = My.Resources.Resources.edit9
        Me.ToolStripButton41.Name = "ToolStripButton41"
        '
        'ToolStripButton42
        '
        Me.ToolStripButton42.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.ToolStripButton42, "ToolStripButton42")
        Me.ToolStripButton42.Image = My.Resources.Resources.edit_remove
        Me.ToolStripButton42.Name = "ToolStripButton42"
        '
        'ToolStripSeparator23
        '
        Me.ToolStripSeparator23.Name = "ToolStripSeparator23"
        resources.ApplyResources(Me.ToolStripSeparator23, "ToolStripSeparator23")
        '
        'ToolStripButton43
        '
        Me.ToolStripButton43.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.ToolStripButton43, "ToolStripButton43")
        Me.ToolStripButton43.Image = My.Resources.Resources.copy_3678
        Me.ToolStripButton43.Name = "ToolStripButton43"
        '
        'SearchBOX3
        '
        Me.SearchBOX3.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        resources.ApplyResources(Me.SearchBOX3, "SearchBOX3")
        Me.SearchBOX3.AutoToolTip = True
        Me.SearchBOX3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.SearchBOX3.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.SearchBOX3.Name = "SearchBOX3"
        '
        'ToolStripSeparator26
        '
        Me.ToolStripSeparator26.Name = "ToolStripSeparator26"
        resources.ApplyResources(Me.ToolStripSeparator26, "ToolStripSeparator26")
        '
        'ToolStripButton46
        '
        Me.ToolStripButton46.BackColor = System.Drawing.Color.Transparent
        Me.ToolStripButton46.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton46.Image = My.Resources.Resources.sort_incr_7117
        resources.ApplyResources(Me.ToolStripButton46, "ToolStripButton46")
        Me.ToolStripButton46.Name = "ToolStripButton46"
        '
        'ToolStripButton29
        '
        Me.ToolStripButton29.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton29.Image = My.Resources.Resources.tick_7632
        resources.ApplyResources(Me.ToolStripButton29, "ToolStripButton29")
        Me.ToolStripButton29.Name = "ToolStripButton29"
        '
        'ClientsLabel
        '
        Me.ClientsLabel.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.ClientsLabel.BackgroundImage = My.Resources.Resources.Yellow
        resources.ApplyResources(Me.ClientsLabel, "ClientsLabel")
        Me.ClientsLabel.Name = "ClientsLabel"
        '
        'ClientsLabel2
        '
        Me.ClientsLabel2.BackColor = System.Drawing.Color.Transparent
        Me.ClientsLabel2.BackgroundImage = My.Resources.Resources.Yellow
        resources.ApplyResources(Me.ClientsLabel2, "ClientsLabel2")
        Me.ClientsLabel2.Name = "ClientsLabel2"
        '
        'InfoLabel
        '
        resources.ApplyResources(Me.InfoLabel, "InfoLabel")
        Me.InfoLabel.Name = "InfoLabel"
        '
        'ToolStrip8
        '
        resources.ApplyResources(Me.ToolStrip8, "ToolStrip8")
        Me.ToolStrip8.CanOverflow = False
        Me.ToolStrip8.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip8.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton20, Me.ToolStripButton21, Me.ToolStripButton23, Me.ToolStripSeparator11, Me.ToolStripButton16, Me.ClientsSeparator})
        Me.ToolStrip8.Name = "ToolStrip8"
        '
        'ToolStripButton20
        '
        Me.ToolStripButton20.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton20.Image = My.Resources.Resources.edit_add
        resources.ApplyResources(Me.ToolStripButton20, "ToolStripButton20")
        Me.ToolStripButton20.Name = "ToolStripButton20"
        '
        'ToolStripButton21
        '
        Me.ToolStripButton21.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.ToolStripButton21, "ToolStripButton21")
        Me.ToolStripButton21.Image = My.Resources.Resources.edit9
        Me.ToolStripButton21.Name = "ToolStripButton21"
        '
        'ToolStripButton23
        '
        Me.ToolStripButton23.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.ToolStripButton23, "ToolStripButton23")
        Me.ToolStripButton23.Image = My.Resources.Resources.edit_remove
        Me.ToolStripButton23.Name = "ToolStripButton23"
        '
        'ToolStripSeparator11
        '
        Me.ToolStripSeparator11.Name = "ToolStripSeparator11"
        resources.ApplyResources(Me.ToolStripSeparator11, "ToolStripSeparator11")
        '
        'ToolStripButton16
        '
        Me.ToolStripButton16.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton16.Image = My.Resources.Resources.telnet
        resources.ApplyResources(Me.ToolStripButton16, "ToolStripButton16")
        Me.ToolStripButton16.Name = "ToolStripButton16"
        '
        'ClientsSeparator
        '
        Me.ClientsSeparator.Name = "ClientsSeparator"
        resources.ApplyResources(Me.ClientsSeparator, "ClientsSeparator")
        '
        'ServicesList
        '
        Me.ServicesList.AccessibleRole = System.Windows.Forms.AccessibleRole.None
        Me.ServicesList.AllowDrop = True
        resources.ApplyResources(Me.ServicesList, "ServicesList")
        Me.ServicesList.AutoArrange = False
        Me.ServicesList.BackColor = System.Drawing.Color.White
        Me.ServicesList.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ServicesList.CheckBoxes = True
        Me.ServicesList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader15, Me.ColumnHeader16, Me.ColumnHeader19, Me.ColumnHeader29, Me.ColumnHeader20})
        Me.ServicesList.ContextMenuStrip = Me.ServicesContext
        Me.ServicesList.FullRowSelect = True
        Me.ServicesList.GridLines = True
        Me.ServicesList.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.ServicesList.HideSelection = False
        Me.ServicesList.Name = "ServicesList"
        Me.ServicesList.SmallImageList = Me.ImageList6
        Me.ServicesList.TabStop = False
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
        'ColumnHeader29
        '
        resources.ApplyResources(Me.ColumnHeader29, "ColumnHeader29")
        '
        'ColumnHeader20
        '
        resources.ApplyResources(Me.ColumnHeader20, "ColumnHeader20")
        '
        'ServicesContext
        '
        Me.ServicesContext.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem22, Me.ToolStripSeparator10, Me.ToolStripMenuItem20, Me.ToolStripMenuItem21, Me.ToolStripMenuItem99, Me.ПерсональнаяАбонПлатаToolStripMenuItem, Me.ToolStripMenuItem28, Me.ИзменитьКоличествоToolStripMenuItem, Me.ToolStripMenuItem30, Me.ИзменитьДатуПоследнегоСписанияАбонплатыToolStripMenuItem, Me.ЗапланированноеОтключениеToolStripMenuItem, Me.ResetPrePayment, Me.ОтменитьЗапланированноеToolStripMenuItem})
        Me.ServicesContext.Name = "CardsContext"
        resources.ApplyResources(Me.ServicesContext, "ServicesContext")
        '
        'ToolStripMenuItem22
        '
        resources.ApplyResources(Me.ToolStripMenuItem22, "ToolStripMenuItem22")
        Me.ToolStripMenuItem22.Image = My.Resources.Resources.edit9
        Me.ToolStripMenuItem22.Name = "ToolStripMenuItem22"
        '
        'ToolStripSeparator10
        '
        Me.ToolStripSeparator10.Name = "ToolStripSeparator10"
        resources.ApplyResources(Me.ToolStripSeparator10, "ToolStripSeparator10")
        '
        'ToolStripMenuItem20
        '
        Me.ToolStripMenuItem20.Image = My.Resources.Resources.edit_add
        Me.ToolStripMenuItem20.Name = "ToolStripMenuItem20"
        resources.ApplyResources(Me.ToolStripMenuItem20, "ToolStripMenuItem20")
        '
        'ToolStripMenuItem21
        '
        resources.ApplyResources(Me.ToolStripMenuItem21, "ToolStripMenuItem21")
        Me.ToolStripMenuItem21.Image = My.Resources.Resources.edit_remove
        Me.ToolStripMenuItem21.Name = "ToolStripMenuItem21"
        '
        'ToolStripMenuItem99
        '
        Me.ToolStripMenuItem99.Name = "ToolStripMenuItem99"
        resources.ApplyResources(Me.ToolStripMenuItem99, "ToolStripMenuItem99")
        '
        'ПерсональнаяАбонПлатаToolStripMenuItem
        '
        Me.ПерсональнаяАбонПлатаToolStripMenuItem.Image = My.Resources.Resources.money_minus_5076
        Me.ПерсональнаяАбонПлатаToolStripMenuItem.Name = "ПерсональнаяАбонПлатаToolStripMenuItem"
        resources.ApplyResources(Me.ПерсональнаяАбонПлатаToolStripMenuItem, "ПерсональнаяАбонПлатаToolStripMenuItem")
        '
        'ToolStripMenuItem28
        '
        Me.ToolStripMenuItem28.Name = "ToolStripMenuItem28"
        resources.ApplyResources(Me.ToolStripMenuItem28, "ToolStripMenuItem28")
        '
        'ИзменитьКоличествоToolStripMenuItem
        '
        Me.ИзменитьКоличествоToolStripMenuItem.Image = My.Resources.Resources.counter_count_7917
        Me.ИзменитьКоличествоToolStripMenuItem.Name = "ИзменитьКоличествоToolStripMenuItem"
        resources.ApplyResources(Me.ИзменитьКоличествоToolStripMenuItem, "ИзменитьКоличествоToolStripMenuItem")
        '
        'ToolStripMenuItem30
        '
        Me.ToolStripMenuItem30.Name = "ToolStripMenuItem30"
        resources.ApplyResources(Me.ToolStripMenuItem30, "ToolStripMenuItem30")
        '
        'ИзменитьДатуПоследнегоСписанияАбонплатыToolStripMenuItem
        '
        resources.ApplyResources(Me.ИзменитьДатуПоследнегоСписанияАбонплатыToolStripMenuItem, "ИзменитьДатуПоследнегоСписанияАбонплатыToolStripMenuItem")
        Me.ИзменитьДатуПоследнегоСписанияАбонплатыToolStripMenuItem.Image = My.Resources.Resources.clock4
        Me.ИзменитьДатуПоследнегоСписанияАбонплатыToolStripMenuItem.Name = "ИзменитьДатуПоследнегоСписанияАбонплатыToolStripMenuItem"
        '
        'ЗапланированноеОтключениеToolStripMenuItem
        '
        resources.ApplyResources(Me.ЗапланированноеОтключениеToolStripMenuItem, "ЗапланированноеОтключениеToolStripMenuItem")
        Me.ЗапланированноеОтключениеToolStripMenuItem.Image = My.Resources.Resources.clear_left
        Me.ЗапланированноеОтключениеToolStripMenuItem.Name = "ЗапланированноеОтключениеToolStripMenuItem"
        '
        'ResetPrePayment
        '
        resources.ApplyResources(Me.ResetPrePayment, "ResetPrePayment")
        Me.ResetPrePayment.Image = My.Resources.Resources.clear_left
        Me.ResetPrePayment.Name = "ResetPrePayment"
        '
        'ОтменитьЗапланированноеToolStripMenuItem
        '
        resources.ApplyResources(Me.ОтменитьЗапланированноеToolStripMenuItem, "ОтменитьЗапланированноеToolStripMenuItem")
        Me.ОтменитьЗапланированноеToolStripMenuItem.Image = My.Resources.Resources.NOservices_1086
        Me.ОтменитьЗапланированноеToolStripMenuItem.Name = "ОтменитьЗапланированноеToolStripMenuItem"
        '
        'ImageList6
        '
        Me.ImageList6.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        resources.ApplyResources(Me.ImageList6, "ImageList6")
        Me.ImageList6.TransparentColor = System.Drawing.Color.Transparent
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.GroupBox3)
        Me.TabPage2.Controls.Add(Me.GroupBox2)
        Me.TabPage2.Controls.Add(Me.ToolStrip3)
        resources.ApplyResources(Me.TabPage2, "TabPage2")
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'ToolStrip3
        '
        resources.ApplyResources(Me.ToolStrip3, "ToolStrip3")
        Me.ToolStrip3.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip3.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton7, Me.ToolStripButton8, Me.ToolStripButton9})
        Me.ToolStrip3.Name = "ToolStrip3"
        '
        'ToolStripButton7
        '
        Me.ToolStripButton7.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton7.Image = My.Resources.Resources.edit_add
        resources.ApplyResources(Me.ToolStripButton7, "ToolStripButton7")
        Me.ToolStripButton7.Name = "ToolStripButton7"
        '
        'ToolStripButton8
        '
        Me.ToolStripButton8.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.ToolStripButton8, "ToolStripButton8")
        Me.ToolStripButton8.Image = My.Resources.Resources.edit9
        Me.ToolStripButton8.Name = "ToolStripButton8"
        '
        'ToolStripButton9
        '
        Me.ToolStripButton9.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.ToolStripButton9, "ToolStripButton9")
        Me.ToolStripButton9.Image = My.Resources.Resources.edit_remove
        Me.ToolStripButton9.Name = "ToolStripButton9"
        '
        'GroupBox3
        '
        resources.ApplyResources(Me.GroupBox3, "GroupBox3")
        Me.GroupBox3.Controls.Add(Me.DenyList)
        Me.GroupBox3.Controls.Add(Me.FirewallPanel)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.TabStop = False
        '
        'FirewallPanel
        '
        resources.ApplyResources(Me.FirewallPanel, "FirewallPanel")
        Me.FirewallPanel.BackColor = System.Drawing.Color.White
        Me.FirewallPanel.Controls.Add(Me.Label1)
        Me.FirewallPanel.Name = "FirewallPanel"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.ForeColor = System.Drawing.Color.Red
        Me.Label1.Name = "Label1"
        '
        'DenyList
        '
        Me.DenyList.AllowDrop = True
        resources.ApplyResources(Me.DenyList, "DenyList")
        Me.DenyList.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.DenyList.CheckBoxes = True
        Me.DenyList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader18, Me.ColumnHeader8, Me.ColumnHeader9, Me.ColumnHeader25})
        Me.DenyList.ContextMenuStrip = Me.DenyContext
        Me.DenyList.FullRowSelect = True
        Me.DenyList.GridLines = True
        Me.DenyList.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.DenyList.HideSelection = False
        Me.DenyList.Name = "DenyList"
        Me.DenyList.OwnerDraw = True
        Me.DenyList.ShowGroups = False
        Me.DenyList.ShowItemToolTips = True
        Me.DenyList.SmallImageList = Me.DenyImageList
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
        'ColumnHeader25
        '
        resources.ApplyResources(Me.ColumnHeader25, "ColumnHeader25")
        '
        'DenyContext
        '
        Me.DenyContext.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem9, Me.ToolStripMenuItem10, Me.ToolStripSeparator3, Me.ToolStripMenuItem11})
        Me.DenyContext.Name = "CardsContext"
        resources.ApplyResources(Me.DenyContext, "DenyContext")
        '
        'ToolStripMenuItem9
        '
        Me.ToolStripMenuItem9.Image = My.Resources.Resources.edit_add
        Me.ToolStripMenuItem9.Name = "ToolStripMenuItem9"
        resources.ApplyResources(Me.ToolStripMenuItem9, "ToolStripMenuItem9")
        '
        'ToolStripMenuItem10
        '
        Me.ToolStripMenuItem10.Image = My.Resources.Resources.edit_remove
        Me.ToolStripMenuItem10.Name = "ToolStripMenuItem10"
        resources.ApplyResources(Me.ToolStripMenuItem10, "ToolStripMenuItem10")
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        resources.ApplyResources(Me.ToolStripSeparator3, "ToolStripSeparator3")
        '
        'ToolStripMenuItem11
        '
        resources.ApplyResources(Me.ToolStripMenuItem11, "ToolStripMenuItem11")
        Me.ToolStripMenuItem11.Image = My.Resources.Resources.edit9
        Me.ToolStripMenuItem11.Name = "ToolStripMenuItem11"
        '
        'DenyImageList
        '
        Me.DenyImageList.ImageStream = CType(resources.GetObject("DenyImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.DenyImageList.TransparentColor = System.Drawing.Color.Transparent
        Me.DenyImageList.Images.SetKeyName(0, "gtk-stop.png")
        Me.DenyImageList.Images.SetKeyName(1, "clicknrun.png")
        Me.DenyImageList.Images.SetKeyName(2, "manypeoples.png")
        Me.DenyImageList.Images.SetKeyName(3, "stock_group-cells_9150.png")
        Me.DenyImageList.Images.SetKeyName(4, "services_1086.png")
        Me.DenyImageList.Images.SetKeyName(5, "text_list_numbers.png")
        Me.DenyImageList.Images.SetKeyName(6, "all.png")
        Me.DenyImageList.Images.SetKeyName(7, "OfflineUserSmall.png")
        Me.DenyImageList.Images.SetKeyName(8, "StopedUserSmall.png")
        Me.DenyImageList.Images.SetKeyName(9, "tarifbw.png")
        '
        'GroupBox2
        '
        resources.ApplyResources(Me.GroupBox2, "GroupBox2")
        Me.GroupBox2.Controls.Add(Me.LansList)
        Me.GroupBox2.Controls.Add(Me.ToolStrip2)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.TabStop = False
        '
        'ToolStrip2
        '
        resources.ApplyResources(Me.ToolStrip2, "ToolStrip2")
        Me.ToolStrip2.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton4, Me.ToolStripButton5, Me.ToolStripButton6, Me.ToolStripSeparator19, Me.ToolStripButton31})
        Me.ToolStrip2.Name = "ToolStrip2"
        '
        'ToolStripButton4
        '
        Me.ToolStripButton4.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton4.Image = My.Resources.Resources.edit_add
        resources.ApplyResources(Me.ToolStripButton4, "ToolStripButton4")
        Me.ToolStripButton4.Name = "ToolStripButton4"
        '
        'ToolStripButton5
        '
        Me.ToolStripButton5.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.ToolStripButton5, "ToolStripButton5")
        Me.ToolStripButton5.Image = My.Resources.Resources.edit9
        Me.ToolStripButton5.Name = "ToolStripButton5"
        '
        'ToolStripButton6
        '
        Me.ToolStripButton6.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.ToolStripButton6, "ToolStripButton6")
        Me.ToolStripButton6.Image = My.Resources.Resources.edit_remove
        Me.ToolStripButton6.Name = "ToolStripButton6"
        '
        'ToolStripSeparator19
        '
        Me.ToolStripSeparator19.Name = "ToolStripSeparator19"
        resources.ApplyResources(Me.ToolStripSeparator19, "ToolStripSeparator19")
        '
        'ToolStripButton31
        '
        Me.ToolStripButton31.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton31.Image = My.Resources.Resources.kbackgammon_engine
        resources.ApplyResources(Me.ToolStripButton31, "ToolStripButton31")
        Me.ToolStripButton31.Name = "ToolStripButton31"
        '
        'LansList
        '
        Me.LansList.AllowDrop = True
        resources.ApplyResources(Me.LansList, "LansList")
        Me.LansList.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LansList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader4, Me.ColumnHeader27, Me.ColumnHeader26})
        Me.LansList.ContextMenuStrip = Me.LansContext
        Me.LansList.FullRowSelect = True
        Me.LansList.GridLines = True
        Me.LansList.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.LansList.HideSelection = False
        Me.LansList.Name = "LansList"
        Me.LansList.ShowGroups = False
        Me.LansList.SmallImageList = Me.ImageList3
        Me.LansList.UseCompatibleStateImageBehavior = False
        Me.LansList.View = System.Windows.Forms.View.Details
        Me.LansList.VirtualMode = True
        '
        'ColumnHeader4
        '
        resources.ApplyResources(Me.ColumnHeader4, "ColumnHeader4")
        '
        'ColumnHeader27
        '
        resources.ApplyResources(Me.ColumnHeader27, "ColumnHeader27")
        '
        'ColumnHeader26
        '
        resources.ApplyResources(Me.ColumnHeader26, "ColumnHeader26")
        '
        'LansContext
        '
        Me.LansContext.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem6, Me.ToolStripMenuItem7, Me.ToolStripSeparator1, Me.ToolStripMenuItem8})
        Me.LansContext.Name = "CardsContext"
        resources.ApplyResources(Me.LansContext, "LansContext")
        '
        'ToolStripMenuItem6
        '
        Me.ToolStripMenuItem6.Image = My.Resources.Resources.edit_add
        Me.ToolStripMenuItem6.Name = "ToolStripMenuItem6"
        resources.ApplyResources(Me.ToolStripMenuItem6, "ToolStripMenuItem6")
        '
        'ToolStripMenuItem7
        '
        Me.ToolStripMenuItem7.Image = My.Resources.Resources.edit_remove
        Me.ToolStripMenuItem7.Name = "ToolStripMenuItem7"
        resources.ApplyResources(Me.ToolStripMenuItem7, "ToolStripMenuItem7")
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        resources.ApplyResources(Me.ToolStripSeparator1, "ToolStripSeparator1")
        '
        'ToolStripMenuItem8
        '
        resources.ApplyResources(Me.ToolStripMenuItem8, "ToolStripMenuItem8")
        Me.ToolStripMenuItem8.Image = My.Resources.Resources.edit9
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
        Me.TabPage3.Controls.Add(Me.CardsList)
        Me.TabPage3.Controls.Add(Me.Button3)
        Me.TabPage3.Controls.Add(Me.ToolStrip6)
        Me.TabPage3.Controls.Add(Me.ToolStrip4)
        resources.ApplyResources(Me.TabPage3, "TabPage3")
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'ToolStrip6
        '
        Me.ToolStrip6.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip6.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton14, Me.ToolStripSeparator6, Me.ToolStripButton38, Me.ToolStripButton39, Me.ToolStripSeparator12})
        resources.ApplyResources(Me.ToolStrip6, "ToolStrip6")
        Me.ToolStrip6.Name = "ToolStrip6"
        '
        'ToolStripButton14
        '
        Me.ToolStripButton14.Image = My.Resources.Resources.file_temporary_8348
        resources.ApplyResources(Me.ToolStripButton14, "ToolStripButton14")
        Me.ToolStripButton14.Name = "ToolStripButton14"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        resources.ApplyResources(Me.ToolStripSeparator6, "ToolStripSeparator6")
        '
        'ToolStripButton38
        '
        Me.ToolStripButton38.Image = My.Resources.Resources.mail_forward
        resources.ApplyResources(Me.ToolStripButton38, "ToolStripButton38")
        Me.ToolStripButton38.Name = "ToolStripButton38"
        '
        'ToolStripButton39
        '
        Me.ToolStripButton39.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ToolStripButton39.Image = My.Resources.Resources.kbackgammon_engine
        resources.ApplyResources(Me.ToolStripButton39, "ToolStripButton39")
        Me.ToolStripButton39.Name = "ToolStripButton39"
        '
        'ToolStripSeparator12
        '
        Me.ToolStripSeparator12.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ToolStripSeparator12.Name = "ToolStripSeparator12"
        resources.ApplyResources(Me.ToolStripSeparator12, "ToolStripSeparator12")
        '
        'Button3
        '
        resources.ApplyResources(Me.Button3, "Button3")
        Me.Button3.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button3.Image = My.Resources.Resources.mail_forward
        Me.Button3.Name = "Button3"
        Me.Button3.UseVisualStyleBackColor = True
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
        Me.CardsContext.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem3, Me.ToolStripMenuItem4, Me.ToolStripMenuItem1, Me.ToolStripSeparator2, Me.СделатьКартойПоУмолчаниюToolStripMenuItem, Me.ToolStripMenuItem15, Me.ОбновитьБалансToolStripMenuItem, Me.ПротестироватьКарточкуToolStripMenuItem, Me.ОтправитьSMSToolStripMenuItem, Me.ToolStripMenuItem5, Me.СтатусОтправленыхSMSToolStripMenuItem})
        Me.CardsContext.Name = "CardsContext"
        resources.ApplyResources(Me.CardsContext, "CardsContext")
        '
        'ToolStripMenuItem3
        '
        Me.ToolStripMenuItem3.Image = My.Resources.Resources.edit_add
        Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
        resources.ApplyResources(Me.ToolStripMenuItem3, "ToolStripMenuItem3")
        '
        'ToolStripMenuItem4
        '
        Me.ToolStripMenuItem4.Image = My.Resources.Resources.edit_remove
        Me.ToolStripMenuItem4.Name = "ToolStripMenuItem4"
        resources.ApplyResources(Me.ToolStripMenuItem4, "ToolStripMenuItem4")
        '
        'ToolStripMenuItem1
        '
        resources.ApplyResources(Me.ToolStripMenuItem1, "ToolStripMenuItem1")
        Me.ToolStripMenuItem1.Image = My.Resources.Resources.edit9
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        resources.ApplyResources(Me.ToolStripSeparator2, "ToolStripSeparator2")
        '
        'СделатьКартойПоУмолчаниюToolStripMenuItem
        '
        Me.СделатьКартойПоУмолчаниюToolStripMenuItem.Image = My.Resources.Resources.gnome_settings_default_applications_3019
        Me.СделатьКартойПоУмолчаниюToolStripMenuItem.Name = "СделатьКартойПоУмолчаниюToolStripMenuItem"
        resources.ApplyResources(Me.СделатьКартойПоУмолчаниюToolStripMenuItem, "СделатьКартойПоУмолчаниюToolStripMenuItem")
        '
        'ToolStripMenuItem15
        '
        Me.ToolStripMenuItem15.Name = "ToolStripMenuItem15"
        resources.ApplyResources(Me.ToolStripMenuItem15, "ToolStripMenuItem15")
        '
        'ОбновитьБалансToolStripMenuItem
        '
        Me.ОбновитьБалансToolStripMenuItem.Image = My.Resources.Resources.refresh_16
        Me.ОбновитьБалансToolStripMenuItem.Name = "ОбновитьБалансToolStripMenuItem"
        resources.ApplyResources(Me.ОбновитьБалансToolStripMenuItem, "ОбновитьБалансToolStripMenuItem")
        '
        'ПротестироватьКарточкуToolStripMenuItem
        '
        resources.ApplyResources(Me.ПротестироватьКарточкуToolStripMenuItem, "ПротестироватьКарточкуToolStripMenuItem")
        Me.ПротестироватьКарточкуToolStripMenuItem.Name = "ПротестироватьКарточкуToolStripMenuItem"
        '
        'ОтправитьSMSToolStripMenuItem
        '
        Me.ОтправитьSMSToolStripMenuItem.Image = My.Resources.Resources.message_edit
        Me.ОтправитьSMSToolStripMenuItem.Name = "ОтправитьSMSToolStripMenuItem"
        resources.ApplyResources(Me.ОтправитьSMSToolStripMenuItem, "ОтправитьSMSToolStripMenuItem")
        '
        'ToolStripMenuItem5
        '
        Me.ToolStripMenuItem5.Name = "ToolStripMenuItem5"
        resources.ApplyResources(Me.ToolStripMenuItem5, "ToolStripMenuItem5")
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
        Me.ImageList2.Images.SetKeyName(3, "telegram_cicrle2.png")
        '
        'ToolStrip4
        '
        Me.ToolStrip4.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip4.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton10, Me.ToolStripButton11, Me.ToolStripButton12, Me.ToolStripSeparator4, Me.ToolStripButton25, Me.ToolStripSeparator15, Me.ToolStripButton13})
        resources.ApplyResources(Me.ToolStrip4, "ToolStrip4")
        Me.ToolStrip4.Name = "ToolStrip4"
        '
        'ToolStripButton10
        '
        Me.ToolStripButton10.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton10.Image = My.Resources.Resources.edit_add
        resources.ApplyResources(Me.ToolStripButton10, "ToolStripButton10")
        Me.ToolStripButton10.Name = "ToolStripButton10"
        '
        'ToolStripButton11
        '
        Me.ToolStripButton11.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.ToolStripButton11, "ToolStripButton11")
        Me.ToolStripButton11.Image = My.Resources.Resources.edit9
        Me.ToolStripButton11.Name = "ToolStripButton11"
        '
        'ToolStripButton12
        '
        Me.ToolStripButton12.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.ToolStripButton12, "ToolStripButton12")
        Me.ToolStripButton12.Image = My.Resources.Resources.edit_remove
        Me.ToolStripButton12.Name = "ToolStripButton12"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        resources.ApplyResources(Me.ToolStripSeparator4, "ToolStripSeparator4")
        '
        'ToolStripButton25
        '
        Me.ToolStripButton25.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.ToolStripButton25, "ToolStripButton25")
        Me.ToolStripButton25.Image = My.Resources.Resources.gnome_settings_default_applications_3019
        Me.ToolStripButton25.Name = "ToolStripButton25"
        '
        'ToolStripSeparator15
        '
        Me.ToolStripSeparator15.Name = "ToolStripSeparator15"
        resources.ApplyResources(Me.ToolStripSeparator15, "ToolStripSeparator15")
        '
        'ToolStripButton13
        '
        Me.ToolStripButton13.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.ToolStripButton13, "ToolStripButton13")
        Me.ToolStripButton13.Image = My.Resources.Resources.refresh_16
        Me.ToolStripButton13.Name = "ToolStripButton13"
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.GroupBox1)
        Me.TabPage4.Controls.Add(Me.GroupBox4)
        resources.ApplyResources(Me.TabPage4, "TabPage4")
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'GroupBox4
        '
        resources.ApplyResources(Me.GroupBox4, "GroupBox4")
        Me.GroupBox4.Controls.Add(Me.TriggersList)
        Me.GroupBox4.Controls.Add(Me.ToolStrip9)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.TabStop = False
        '
        'ToolStrip9
        '
        resources.ApplyResources(Me.ToolStrip9, "ToolStrip9")
        Me.ToolStrip9.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip9.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton35, Me.ToolStripButton36, Me.ToolStripButton37})
        Me.ToolStrip9.Name = "ToolStrip9"
        '
        'ToolStripButton35
        '
        Me.ToolStripButton35.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton35.Image = My.Resources.Resources.edit_add
        resources.ApplyResources(Me.ToolStripButton35, "ToolStripButton35")
        Me.ToolStripButton35.Name = "ToolStripButton35"
        '
        'ToolStripButton36
        '
        Me.ToolStripButton36.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.ToolStripButton36, "ToolStripButton36")
        Me.ToolStripButton36.Image = My.Resources.Resources.edit9
        Me.ToolStripButton36.Name = "ToolStripButton36"
        '
        'ToolStripButton37
        '
        Me.ToolStripButton37.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.ToolStripButton37, "ToolStripButton37")
        Me.ToolStripButton37.Image = My.Resources.Resources.edit_remove
        Me.ToolStripButton37.Name = "ToolStripButton37"
        '
        'TriggersList
        '
        Me.TriggersList.AccessibleRole = System.Windows.Forms.AccessibleRole.None
        resources.ApplyResources(Me.TriggersList, "TriggersList")
        Me.TriggersList.BackColor = System.Drawing.Color.White
        Me.TriggersList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader22, Me.ColumnHeader24})
        Me.TriggersList.ContextMenuStrip = Me.TriggersContext
        Me.TriggersList.FullRowSelect = True
        Me.TriggersList.GridLines = True
        Me.TriggersList.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.TriggersList.HideSelection = False
        Me.TriggersList.Name = "TriggersList"
        Me.TriggersList.ShowGroups = False
        Me.TriggersList.SmallImageList = Me.TriggersImageList
        Me.TriggersList.Sorting = System.Windows.Forms.SortOrder.Descending
        Me.TriggersList.TabStop = False
        Me.TriggersList.UseCompatibleStateImageBehavior = False
        Me.TriggersList.View = System.Windows.Forms.View.Details
        Me.TriggersList.VirtualMode = True
        '
        'ColumnHeader22
        '
        resources.ApplyResources(Me.ColumnHeader22, "ColumnHeader22")
        '
        'ColumnHeader24
        '
        resources.ApplyResources(Me.ColumnHeader24, "ColumnHeader24")
        '
        'TriggersContext
        '
        Me.TriggersContext.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem25, Me.ToolStripMenuItem26, Me.ToolStripSeparator22, Me.ToolStripMenuItem27, Me.ToolStripMenuItem23, Me.ToolStripMenuItem31, Me.ToolStripMenuItem32, Me.ToolStripMenuItem29})
        Me.TriggersContext.Name = "CardsContext"
        resources.ApplyResources(Me.TriggersContext, "TriggersContext")
        '
        'ToolStripMenuItem25
        '
        resources.ApplyResources(Me.ToolStripMenuItem25, "ToolStripMenuItem25")
        Me.ToolStripMenuItem25.Name = "ToolStripMenuItem25"
        '
        'ToolStripMenuItem26
        '
        resources.ApplyResources(Me.ToolStripMenuItem26, "ToolStripMenuItem26")
        Me.ToolStripMenuItem26.Name = "ToolStripMenuItem26"
        '
        'ToolStripSeparator22
        '
        Me.ToolStripSeparator22.Name = "ToolStripSeparator22"
        resources.ApplyResources(Me.ToolStripSeparator22, "ToolStripSeparator22")
        '
        'ToolStripMenuItem27
        '
        resources.ApplyResources(Me.ToolStripMenuItem27, "ToolStripMenuItem27")
        Me.ToolStripMenuItem27.Name = "ToolStripMenuItem27"
        '
        'ToolStripMenuItem23
        '
        Me.ToolStripMenuItem23.Name = "ToolStripMenuItem23"
        resources.ApplyResources(Me.ToolStripMenuItem23, "ToolStripMenuItem23")
        '
        'ToolStripMenuItem31
        '
        Me.ToolStripMenuItem31.Image = My.Resources.Resources.script_code_red_4495
        Me.ToolStripMenuItem31.Name = "ToolStripMenuItem31"
        resources.ApplyResources(Me.ToolStripMenuItem31, "ToolStripMenuItem31")
        '
        'ToolStripMenuItem32
        '
        Me.ToolStripMenuItem32.Name = "ToolStripMenuItem32"
        resources.ApplyResources(Me.ToolStripMenuItem32, "ToolStripMenuItem32")
        '
        'ToolStripMenuItem29
        '
        Me.ToolStripMenuItem29.Image = My.Resources.Resources.clear_left
        Me.ToolStripMenuItem29.Name = "ToolStripMenuItem29"
        resources.ApplyResources(Me.ToolStripMenuItem29, "ToolStripMenuItem29")
        '
        'TriggersImageList
        '
        Me.TriggersImageList.ImageStream = CType(resources.GetObject("TriggersImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.TriggersImageList.TransparentColor = System.Drawing.Color.Transparent
        Me.TriggersImageList.Images.SetKeyName(0, "trigger_16.png")
        '
        'GroupBox1
        '
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Controls.Add(Me.ScriptsList)
        Me.GroupBox1.Controls.Add(Me.ToolStrip5)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        '
        'ScriptsList
        '
        Me.ScriptsList.AllowDrop = True
        resources.ApplyResources(Me.ScriptsList, "ScriptsList")
        Me.ScriptsList.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ScriptsList.CausesValidation = False
        Me.ScriptsList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader10, Me.ColumnHeader11, Me.ColumnHeader28, Me.ColumnHeader12})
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
        'ColumnHeader28
        '
        resources.ApplyResources(Me.ColumnHeader28, "ColumnHeader28")
        '
        'ColumnHeader12
        '
        resources.ApplyResources(Me.ColumnHeader12, "ColumnHeader12")
        '
        'ScriptsContext
        '
        Me.ScriptsContext.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem14, Me.ToolStripSeparator7, Me.ToolStripMenuItem12, Me.ToolStripMenuItem13, Me.ToolStripMenuItem16, Me.ЗадействоватьСкриптToolStripMenuItem, Me.ОтключитьСкриптToolStripMenuItem, Me.ВыполнитьСкпритToolStripMenuItem, Me.ToolStripMenuItem24, Me.СброситьСчётчикЗапусковToolStripMenuItem})
        Me.ScriptsContext.Name = "CardsContext"
        resources.ApplyResources(Me.ScriptsContext, "ScriptsContext")
        '
        'ToolStripMenuItem14
        '
        resources.ApplyResources(Me.ToolStripMenuItem14, "ToolStripMenuItem14")
        Me.ToolStripMenuItem14.Image = My.Resources.Resources.edit9
        Me.ToolStripMenuItem14.Name = "ToolStripMenuItem14"
        '
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        resources.ApplyResources(Me.ToolStripSeparator7, "ToolStripSeparator7")
        '
        'ToolStripMenuItem12
        '
        Me.ToolStripMenuItem12.Image = My.Resources.Resources.edit_add
        Me.ToolStripMenuItem12.Name = "ToolStripMenuItem12"
        resources.ApplyResources(Me.ToolStripMenuItem12, "ToolStripMenuItem12")
        '
        'ToolStripMenuItem13
        '
        Me.ToolStripMenuItem13.Image = My.Resources.Resources.edit_remove
        Me.ToolStripMenuItem13.Name = "ToolStripMenuItem13"
        resources.ApplyResources(Me.ToolStripMenuItem13, "ToolStripMenuItem13")
        '
        'ToolStripMenuItem16
        '
        Me.ToolStripMenuItem16.Name = "ToolStripMenuItem16"
        resources.ApplyResources(Me.ToolStripMenuItem16, "ToolStripMenuItem16")
        '
        'ЗадействоватьСкриптToolStripMenuItem
        '
        Me.ЗадействоватьСкриптToolStripMenuItem.Image = My.Resources.Resources.clock_play
        resources.ApplyResources(Me.ЗадействоватьСкриптToolStripMenuItem, "ЗадействоватьСкриптToolStripMenuItem")
        Me.ЗадействоватьСкриптToolStripMenuItem.Name = "ЗадействоватьСкриптToolStripMenuItem"
        '
        'ОтключитьСкриптToolStripMenuItem
        '
        Me.ОтключитьСкриптToolStripMenuItem.Image = My.Resources.Resources.clock_stop
        Me.ОтключитьСкриптToolStripMenuItem.Name = "ОтключитьСкриптToolStripMenuItem"
        resources.ApplyResources(Me.ОтключитьСкриптToolStripMenuItem, "ОтключитьСкриптToolStripMenuItem")
        '
        'ВыполнитьСкпритToolStripMenuItem
        '
        Me.ВыполнитьСкпритToolStripMenuItem.Image = My.Resources.Resources.script_code_red_4495
        Me.ВыполнитьСкпритToolStripMenuItem.Name = "ВыполнитьСкпритToolStripMenuItem"
        resources.ApplyResources(Me.ВыполнитьСкпритToolStripMenuItem, "ВыполнитьСкпритToolStripMenuItem")
        '
        'ToolStripMenuItem24
        '
        Me.ToolStripMenuItem24.Name = "ToolStripMenuItem24"
        resources.ApplyResources(Me.ToolStripMenuItem24, "ToolStripMenuItem24")
        '
        'СброситьСчётчикЗапусковToolStripMenuItem
        '
        Me.СброситьСчётчикЗапусковToolStripMenuItem.Image = My.Resources.Resources.clear_left
        Me.СброситьСчётчикЗапусковToolStripMenuItem.Name = "СброситьСчётчикЗапусковToolStripMenuItem"
        resources.ApplyResources(Me.СброситьСчётчикЗапусковToolStripMenuItem, "СброситьСчётчикЗапусковToolStripMenuItem")
        '
        'ImageList4
        '
        Me.ImageList4.ImageStream = CType(resources.GetObject("ImageList4.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList4.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList4.Images.SetKeyName(0, "script_code_red_5141.png")
        '
        'ToolStrip5
        '
        resources.ApplyResources(Me.ToolStrip5, "ToolStrip5")
        Me.ToolStrip5.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip5.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton17, Me.ToolStripButton18, Me.ToolStripButton19, Me.ToolStripSeparator16, Me.ToolStripButton48, Me.ToolStripButton30, Me.ToolStripSeparator9, Me.ToolStripButton26, Me.ToolStripButton27, Me.ToolStripSeparator17, Me.ToolStripButton28, Me.ToolStripDropDownButton1, Me.ToolStripSeparator14, Me.ToolStripSeparator13, Me.ToolStripButton34, Me.ToolStripSeparator20, Me.ClientsLabel3, Me.ClientsLabel4})
        Me.ToolStrip5.Name = "ToolStrip5"
        '
        'ToolStripButton17
        '
        Me.ToolStripButton17.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton17.Image = My.Resources.Resources.edit_add
        resources.ApplyResources(Me.ToolStripButton17, "ToolStripButton17")
        Me.ToolStripButton17.Name = "ToolStripButton17"
        '
        'ToolStripButton18
        '
        Me.ToolStripButton18.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.ToolStripButton18, "ToolStripButton18")
        Me.ToolStripButton18.Image = My.Resources.Resources.edit9
        Me.ToolStripButton18.Name = "ToolStripButton18"
        '
        'ToolStripButton19
        '
        Me.ToolStripButton19.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.ToolStripButton19, "ToolStripButton19")
        Me.ToolStripButton19.Image = My.Resources.Resources.edit_remove
        Me.ToolStripButton19.Name = "ToolStripButton19"
        '
        'ToolStripSeparator16
        '
        Me.ToolStripSeparator16.Name = "ToolStripSeparator16"
        resources.ApplyResources(Me.ToolStripSeparator16, "ToolStripSeparator16")
        '
        'ToolStripButton48
        '
        Me.ToolStripButton48.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton48.Image = My.Resources.Resources.configure1
        resources.ApplyResources(Me.ToolStripButton48, "ToolStripButton48")
        Me.ToolStripButton48.Name = "ToolStripButton48"
        '
        'ToolStripButton30
        '
        Me.ToolStripButton30.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton30.Image = My.Resources.Resources.trigger_16
        resources.ApplyResources(Me.ToolStripButton30, "ToolStripButton30")
        Me.ToolStripButton30.Name = "ToolStripButton30"
        '
        'ToolStripSeparator9
        '
        Me.ToolStripSeparator9.Name = "ToolStripSeparator9"
        resources.ApplyResources(Me.ToolStripSeparator9, "ToolStripSeparator9")
        '
        'ToolStripButton26
        '
        Me.ToolStripButton26.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.ToolStripButton26, "ToolStripButton26")
        Me.ToolStripButton26.Image = My.Resources.Resources.clock_play
        Me.ToolStripButton26.Name = "ToolStripButton26"
        '
        'ToolStripButton27
        '
        Me.ToolStripButton27.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.ToolStripButton27, "ToolStripButton27")
        Me.ToolStripButton27.Image = My.Resources.Resources.clock_stop
        Me.ToolStripButton27.Name = "ToolStripButton27"
        '
        'ToolStripSeparator17
        '
        Me.ToolStripSeparator17.Name = "ToolStripSeparator17"
        resources.ApplyResources(Me.ToolStripSeparator17, "ToolStripSeparator17")
        '
        'ToolStripButton28
        '
        Me.ToolStripButton28.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.ToolStripButton28, "ToolStripButton28")
        Me.ToolStripButton28.Image = My.Resources.Resources.script_code_red_4495
        Me.ToolStripButton28.Name = "ToolStripButton28"
        '
        'ToolStripDropDownButton1
        '
        Me.ToolStripDropDownButton1.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ToolStripDropDownButton1.Image = My.Resources.Resources.information
        resources.ApplyResources(Me.ToolStripDropDownButton1, "ToolStripDropDownButton1")
        Me.ToolStripDropDownButton1.Name = "ToolStripDropDownButton1"
        '
        'ToolStripSeparator14
        '
        Me.ToolStripSeparator14.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ToolStripSeparator14.Name = "ToolStripSeparator14"
        resources.ApplyResources(Me.ToolStripSeparator14, "ToolStripSeparator14")
        '
        'ToolStripSeparator13
        '
        Me.ToolStripSeparator13.Name = "ToolStripSeparator13"
        resources.ApplyResources(Me.ToolStripSeparator13, "ToolStripSeparator13")
        '
        'ToolStripButton34
        '
        Me.ToolStripButton34.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton34.Image = My.Resources.Resources.telnet
        resources.ApplyResources(Me.ToolStripButton34, "ToolStripButton34")
        Me.ToolStripButton34.Name = "ToolStripButton34"
        '
        'ToolStripSeparator20
        '
        Me.ToolStripSeparator20.Name = "ToolStripSeparator20"
        resources.ApplyResources(Me.ToolStripSeparator20, "ToolStripSeparator20")
        '
        'ClientsLabel3
        '
        Me.ClientsLabel3.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.ClientsLabel3.BackgroundImage = My.Resources.Resources.Yellow
        resources.ApplyResources(Me.ClientsLabel3, "ClientsLabel3")
        Me.ClientsLabel3.Name = "ClientsLabel3"
        '
        'ClientsLabel4
        '
        Me.ClientsLabel4.BackColor = System.Drawing.Color.Transparent
        Me.ClientsLabel4.BackgroundImage = My.Resources.Resources.Yellow
        resources.ApplyResources(Me.ClientsLabel4, "ClientsLabel4")
        Me.ClientsLabel4.Name = "ClientsLabel4"
        '
        'ПримерыСкриптовToolStripMenuItem
        '
        Me.ПримерыСкриптовToolStripMenuItem.Image = My.Resources.Resources.report_word_3049
        Me.ПримерыСкриптовToolStripMenuItem.Name = "ПримерыСкриптовToolStripMenuItem"
        resources.ApplyResources(Me.ПримерыСкриптовToolStripMenuItem, "ПримерыСкриптовToolStripMenuItem")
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
        Me.CButton.Image = My.Resources.Resources.stock_calc_cancel
        Me.CButton.Name = "CButton"
        Me.CButton.UseVisualStyleBackColor = True
        '
        'OkButtonMain
        '
        resources.ApplyResources(Me.OkButtonMain, "OkButtonMain")
        Me.OkButtonMain.Cursor = System.Windows.Forms.Cursors.Hand
        Me.OkButtonMain.Image = My.Resources.Resources.stock_calc_accept
        Me.OkButtonMain.Name = "OkButtonMain"
        Me.OkButtonMain.UseVisualStyleBackColor = True
        '
        'HideLabel
        '
        resources.ApplyResources(Me.HideLabel, "HideLabel")
        Me.HideLabel.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.HideLabel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.HideLabel.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.HideLabel.Name = "HideLabel"
        '
        'SortTrafMenu
        '
        Me.SortTrafMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ОтображатьToolStripMenuItem, Me.ToolStripSeparator21, Me.ЗаДеньToolStripMenuItem1, Me.ЗаМесяцToolStripMenuItem1, Me.ВесьToolStripMenuItem1, Me.ИсходящийToolStripMenuItem})
        Me.SortTrafMenu.Name = "SortTrafMenu"
        resources.ApplyResources(Me.SortTrafMenu, "SortTrafMenu")
        '
        'ОтображатьToolStripMenuItem
        '
        resources.ApplyResources(Me.ОтображатьToolStripMenuItem, "ОтображатьToolStripMenuItem")
        Me.ОтображатьToolStripMenuItem.Name = "ОтображатьToolStripMenuItem"
        '
        'ToolStripSeparator21
        '
        Me.ToolStripSeparator21.Name = "ToolStripSeparator21"
        resources.ApplyResources(Me.ToolStripSeparator21, "ToolStripSeparator21")
        '
        'ЗаДеньToolStripMenuItem1
        '
        Me.ЗаДеньToolStripMenuItem1.Name = "ЗаДеньToolStripMenuItem1"
        resources.ApplyResources(Me.ЗаДеньToolStripMenuItem1, "ЗаДеньToolStripMenuItem1")
        '
        'ЗаМесяцToolStripMenuItem1
        '
        Me.ЗаМесяцToolStripMenuItem1.Name = "ЗаМесяцToolStripMenuItem1"
        resources.ApplyResources(Me.ЗаМесяцToolStripMenuItem1, "ЗаМесяцToolStripMenuItem1")
        '
        'ВесьToolStripMenuItem1
        '
        Me.ВесьToolStripMenuItem1.Name = "ВесьToolStripMenuItem1"
        resources.ApplyResources(Me.ВесьToolStripMenuItem1, "ВесьToolStripMenuItem1")
        '
        'ИсходящийToolStripMenuItem
        '
        Me.ИсходящийToolStripMenuItem.Name = "ИсходящийToolStripMenuItem"
        resources.ApplyResources(Me.ИсходящийToolStripMenuItem, "ИсходящийToolStripMenuItem")
        '
        'MainPanel
        '
        resources.ApplyResources(Me.MainPanel, "MainPanel")
        Me.MainPanel.Controls.Add(Me.TabControl1)
        Me.MainPanel.Name = "MainPanel"
        '
        'InfoPanel
        '
        resources.ApplyResources(Me.InfoPanel, "InfoPanel")
        Me.InfoPanel.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(222, Byte), Integer))
        Me.InfoPanel.Controls.Add(Me.InfoLabel2)
        Me.InfoPanel.Controls.Add(Me.PictureBox1)
        Me.InfoPanel.Name = "InfoPanel"
        '
        'InfoLabel2
        '
        resources.ApplyResources(Me.InfoLabel2, "InfoLabel2")
        Me.InfoLabel2.Name = "InfoLabel2"
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = My.Resources.Resources.information
        resources.ApplyResources(Me.PictureBox1, "PictureBox1")
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.TabStop = False
        '
        'GRPForm
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.CButton
        Me.Controls.Add(Me.MainPanel)
        Me.Controls.Add(Me.InfoPanel)
        Me.Controls.Add(Me.HideLabel)
        Me.Controls.Add(Me.CButton)
        Me.Controls.Add(Me.OkButtonMain)
        Me.Name = "GRPForm"
        Me.TarifsContext.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage5.ResumeLayout(False)
        Me.TabPage5.PerformLayout()
        CType(Me.ClearFilter1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ToolStrip7.ResumeLayout(False)
        Me.ToolStrip7.PerformLayout()
        Me.GroupsContext.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        CType(Me.ClearFilter2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.TabPage6.ResumeLayout(False)
        Me.TabPage6.PerformLayout()
        CType(Me.ClearFilter3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ToolStrip10.ResumeLayout(False)
        Me.ToolStrip10.PerformLayout()
        Me.ToolStrip8.ResumeLayout(False)
        Me.ToolStrip8.PerformLayout()
        Me.ServicesContext.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.ToolStrip3.ResumeLayout(False)
        Me.ToolStrip3.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.FirewallPanel.ResumeLayout(False)
        Me.DenyContext.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ToolStrip2.ResumeLayout(False)
        Me.ToolStrip2.PerformLayout()
        Me.LansContext.ResumeLayout(False)
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage3.PerformLayout()
        Me.ToolStrip6.ResumeLayout(False)
        Me.ToolStrip6.PerformLayout()
        Me.CardsContext.ResumeLayout(False)
        Me.ToolStrip4.ResumeLayout(False)
        Me.ToolStrip4.PerformLayout()
        Me.TabPage4.ResumeLayout(False)
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.ToolStrip9.ResumeLayout(False)
        Me.ToolStrip9.PerformLayout()
        Me.TriggersContext.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.ScriptsContext.ResumeLayout(False)
        Me.ToolStrip5.ResumeLayout(False)
        Me.ToolStrip5.PerformLayout()
        Me.SortTrafMenu.ResumeLayout(False)
        Me.MainPanel.ResumeLayout(False)
        Me.InfoPanel.ResumeLayout(False)
        Me.InfoPanel.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
