Partial Class AddUserGroup
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AddUserGroup))
        Me.Label49 = New System.Windows.Forms.Label()
        Me.PoolCombo2 = New System.Windows.Forms.ComboBox()
        Me.Label41 = New System.Windows.Forms.Label()
        Me.PoolCombo = New System.Windows.Forms.ComboBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.DefInterface = New System.Windows.Forms.ComboBox()
        Me.CButton = New System.Windows.Forms.Button()
        Me.OkButtonMain = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.NameText = New System.Windows.Forms.TextBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.AddOnlyOnCreate = New System.Windows.Forms.CheckBox()
        Me.ContractPreffix = New System.Windows.Forms.TextBox()
        Me.PersButton = New System.Windows.Forms.Button()
        Me.NoWriteGetwayCheck = New System.Windows.Forms.CheckBox()
        Me.InputTrafWithOutput = New System.Windows.Forms.CheckBox()
        Me.ChangePortStatus = New System.Windows.Forms.CheckBox()
        Me.DHCP_Servers = New System.Windows.Forms.ComboBox()
        Me.GetUsersFirstMAC = New System.Windows.Forms.CheckBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.AbsoluteSpeed = New System.Windows.Forms.CheckBox()
        Me.TotalSpeed = New System.Windows.Forms.CheckBox()
        Me.TotalSpeedProz = New System.Windows.Forms.TextBox()
        Me.AbsoluteSpeedProz = New System.Windows.Forms.TextBox()
        Me.LinkedLiqpay = New System.Windows.Forms.ComboBox()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.OutInterface2 = New System.Windows.Forms.ComboBox()
        Me.InfineteAdrList = New System.Windows.Forms.CheckBox()
        Me.Information = New System.Windows.Forms.TextBox()
        Me.LinkedYandex = New System.Windows.Forms.ComboBox()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.GroupsManagerStart = New System.Windows.Forms.Button()
        Me.TxText = New System.Windows.Forms.TextBox()
        Me.RxText = New System.Windows.Forms.TextBox()
        Me.TimeCheck = New System.Windows.Forms.CheckBox()
        Me.Button6 = New System.Windows.Forms.Button()
        Me.Button5 = New System.Windows.Forms.Button()
        Me.NoDHCPandARPForPPP = New System.Windows.Forms.CheckBox()
        Me.Button7 = New System.Windows.Forms.Button()
        Me.LinkedPayeer = New System.Windows.Forms.ComboBox()
        Me.Button8 = New System.Windows.Forms.Button()
        Me.LinkedOnpay = New System.Windows.Forms.ComboBox()
        Me.Button9 = New System.Windows.Forms.Button()
        Me.LinkedVivaWallet = New System.Windows.Forms.ComboBox()
        Me.Button10 = New System.Windows.Forms.Button()
        Me.LinkedYaKassa = New System.Windows.Forms.ComboBox()
        Me.Button11 = New System.Windows.Forms.Button()
        Me.LinkedSberbank = New System.Windows.Forms.ComboBox()
        Me.Button12 = New System.Windows.Forms.Button()
        Me.LinkedTinkoff = New System.Windows.Forms.ComboBox()
        Me.Button13 = New System.Windows.Forms.Button()
        Me.LinkedPayPlug = New System.Windows.Forms.ComboBox()
        Me.Button14 = New System.Windows.Forms.Button()
        Me.LinkedROBOKASSA = New System.Windows.Forms.ComboBox()
        Me.Button15 = New System.Windows.Forms.Button()
        Me.LinkedProdamus = New System.Windows.Forms.ComboBox()
        Me.Button16 = New System.Windows.Forms.Button()
        Me.LinkedBusinessRU = New System.Windows.Forms.ComboBox()
        Me.Button17 = New System.Windows.Forms.Button()
        Me.LinkedClickUZ = New System.Windows.Forms.ComboBox()
        Me.Button18 = New System.Windows.Forms.Button()
        Me.linkediPayUA = New System.Windows.Forms.ComboBox()
        Me.Button19 = New System.Windows.Forms.Button()
        Me.LinkedInitPRO = New System.Windows.Forms.ComboBox()
        Me.Button20 = New System.Windows.Forms.Button()
        Me.LinkedPayMe = New System.Windows.Forms.ComboBox()
        Me.Button21 = New System.Windows.Forms.Button()
        Me.LinkedPayHUB = New System.Windows.Forms.ComboBox()
        Me.Button22 = New System.Windows.Forms.Button()
        Me.LinkedModulbank = New System.Windows.Forms.ComboBox()
        Me.MastersList = New System.Windows.Forms.ComboBox()
        Me.Button23 = New System.Windows.Forms.Button()
        Me.LinkedKITonline = New System.Windows.Forms.ComboBox()
        Me.Button24 = New System.Windows.Forms.Button()
        Me.LinkedRNKB = New System.Windows.Forms.ComboBox()
        Me.Button25 = New System.Windows.Forms.Button()
        Me.LinkedPSB = New System.Windows.Forms.ComboBox()
        Me.Button26 = New System.Windows.Forms.Button()
        Me.LinkedAlphabank = New System.Windows.Forms.ComboBox()
        Me.Button27 = New System.Windows.Forms.Button()
        Me.LinkedPayAnyway = New System.Windows.Forms.ComboBox()
        Me.Button28 = New System.Windows.Forms.Button()
        Me.LinkedPayKeeper = New System.Windows.Forms.ComboBox()
        Me.Button29 = New System.Windows.Forms.Button()
        Me.LinkedKITterminalFA = New System.Windows.Forms.ComboBox()
        Me.Button30 = New System.Windows.Forms.Button()
        Me.LinkedGreeceGov = New System.Windows.Forms.ComboBox()
        Me.Button31 = New System.Windows.Forms.Button()
        Me.LinkedSelfWork = New System.Windows.Forms.ComboBox()
        Me.Button32 = New System.Windows.Forms.Button()
        Me.LinkedCryptoCloud = New System.Windows.Forms.ComboBox()
        Me.Button33 = New System.Windows.Forms.Button()
        Me.LinkedPrivat24 = New System.Windows.Forms.ComboBox()
        Me.Button34 = New System.Windows.Forms.Button()
        Me.LinkedOzon = New System.Windows.Forms.ComboBox()
        Me.Button35 = New System.Windows.Forms.Button()
        Me.LinkedModulKassa = New System.Windows.Forms.ComboBox()
        Me.SetInterfaceIP = New System.Windows.Forms.CheckBox()
        Me.UserManagerCustomer = New System.Windows.Forms.ComboBox()
        Me.UserManagerProfile = New System.Windows.Forms.ComboBox()
        Me.PersonalWebAuth = New System.Windows.Forms.CheckBox()
        Me.PPPprofile = New System.Windows.Forms.ComboBox()
        Me.PPPprofile2 = New System.Windows.Forms.ComboBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.AutoAddPanel = New System.Windows.Forms.Panel()
        Me.DownPanel = New System.Windows.Forms.Panel()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.ToolStrip2 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButton4 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton5 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton6 = New System.Windows.Forms.ToolStripButton()
        Me.IPsList = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.IPContext = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuItem9 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem10 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripMenuItem11 = New System.Windows.Forms.ToolStripMenuItem()
        Me.AutoAdd = New System.Windows.Forms.CheckBox()
        Me.BlockWithoutAgent = New System.Windows.Forms.CheckBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.PoolLabel2 = New System.Windows.Forms.LinkLabel()
        Me.PoolLabel = New System.Windows.Forms.LinkLabel()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.OutInterface2Label = New System.Windows.Forms.LinkLabel()
        Me.DefInterfaceLabel = New System.Windows.Forms.LinkLabel()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.GroupBox7 = New System.Windows.Forms.GroupBox()
        Me.GroupBox8 = New System.Windows.Forms.GroupBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.GroupBox9 = New System.Windows.Forms.GroupBox()
        Me.Label58 = New System.Windows.Forms.Label()
        Me.ParentMaxCard = New System.Windows.Forms.ComboBox()
        Me.CustomGateway = New System.Windows.Forms.TextBox()
        Me.UseCustomGateway = New System.Windows.Forms.CheckBox()
        Me.DHCP_ServersLabel = New System.Windows.Forms.LinkLabel()
        Me.OnlySMS = New System.Windows.Forms.CheckBox()
        Me.UserManagerChangeUserState = New System.Windows.Forms.CheckBox()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.ParentTelegramCard = New System.Windows.Forms.ComboBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.ParentSMSCard = New System.Windows.Forms.ComboBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.SyncToUserManager = New System.Windows.Forms.CheckBox()
        Me.UseClientID = New System.Windows.Forms.CheckBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.TotalQueueType = New System.Windows.Forms.ComboBox()
        Me.Label76 = New System.Windows.Forms.Label()
        Me.WriteToACL = New System.Windows.Forms.CheckBox()
        Me.UseInterfaceSpeedLimit = New System.Windows.Forms.CheckBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.SQkind = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.TelnetBox = New System.Windows.Forms.GroupBox()
        Me.Label37 = New System.Windows.Forms.Label()
        Me.OffCommands = New System.Windows.Forms.TextBox()
        Me.Label43 = New System.Windows.Forms.Label()
        Me.OnCommands = New System.Windows.Forms.TextBox()
        Me.Label55 = New System.Windows.Forms.Label()
        Me.TelnetConnectionsList = New System.Windows.Forms.ComboBox()
        Me.Label56 = New System.Windows.Forms.Label()
        Me.Label57 = New System.Windows.Forms.Label()
        Me.UseTelnet = New System.Windows.Forms.CheckBox()
        Me.GroupBox10 = New System.Windows.Forms.GroupBox()
        Me.GroupBox11 = New System.Windows.Forms.GroupBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButton1 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton2 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton3 = New System.Windows.Forms.ToolStripButton()
        Me.SpeedPanel = New System.Windows.Forms.Panel()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.TimeList = New System.Windows.Forms.ListView()
        Me.ColumnHeader3 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader4 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader7 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader6 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.TimeContext = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ДобавитьИнтервалToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.УдалитьИнтервалToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ОграниченияСкоростиToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LimitsOnOFF = New System.Windows.Forms.CheckBox()
        Me.AbsoluteSpeedType = New System.Windows.Forms.ComboBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.ScriptBox = New System.Windows.Forms.GroupBox()
        Me.Label36 = New System.Windows.Forms.Label()
        Me.ScriptsList2 = New System.Windows.Forms.ComboBox()
        Me.Label68 = New System.Windows.Forms.Label()
        Me.AddScript2 = New System.Windows.Forms.Button()
        Me.ScriptsList1 = New System.Windows.Forms.ComboBox()
        Me.Label67 = New System.Windows.Forms.Label()
        Me.UseScript = New System.Windows.Forms.CheckBox()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.TabPanel1 = New System.Windows.Forms.Panel()
        Me.GroupBox12 = New System.Windows.Forms.GroupBox()
        Me.Label39 = New System.Windows.Forms.Label()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.InfoLabel2 = New System.Windows.Forms.Label()
        Me.InfoLabel = New System.Windows.Forms.Label()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.TabPanel2 = New System.Windows.Forms.Panel()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.TabPanel3 = New System.Windows.Forms.Panel()
        Me.TabPage5 = New System.Windows.Forms.TabPage()
        Me.TabPanel4 = New System.Windows.Forms.Panel()
        Me.TabControl2 = New System.Windows.Forms.TabControl()
        Me.TabPage7 = New System.Windows.Forms.TabPage()
        Me.PayPanel = New System.Windows.Forms.Panel()
        Me.Label53 = New System.Windows.Forms.Label()
        Me.Label52 = New System.Windows.Forms.Label()
        Me.Label51 = New System.Windows.Forms.Label()
        Me.Label50 = New System.Windows.Forms.Label()
        Me.Label46 = New System.Windows.Forms.Label()
        Me.Label45 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label44 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label42 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label40 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Label34 = New System.Windows.Forms.Label()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.LinkedQiwiBOX = New System.Windows.Forms.TextBox()
        Me.TabPage8 = New System.Windows.Forms.TabPage()
        Me.ReceiptPanel = New System.Windows.Forms.Panel()
        Me.Label54 = New System.Windows.Forms.Label()
        Me.Label48 = New System.Windows.Forms.Label()
        Me.Label47 = New System.Windows.Forms.Label()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.Label38 = New System.Windows.Forms.Label()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.Label35 = New System.Windows.Forms.Label()
        Me.TabPage6 = New System.Windows.Forms.TabPage()
        Me.ToolStrip4 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButton10 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton11 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton12 = New System.Windows.Forms.ToolStripButton()
        Me.TabPanel6 = New System.Windows.Forms.Panel()
        Me.GroupBox6 = New System.Windows.Forms.GroupBox()
        Me.RADIUS_Attributes_List = New System.Windows.Forms.ListView()
        Me.ColumnHeader5 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader8 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader9 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ContextMenuStrip3 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripMenuItem5 = New System.Windows.Forms.ToolStripMenuItem()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.TabPanel5 = New System.Windows.Forms.Panel()
        Me.MainPanel = New System.Windows.Forms.Panel()
        Me.ImageList2 = New System.Windows.Forms.ImageList(Me.components)
        Me.GroupBox2.SuspendLayout()
        Me.AutoAddPanel.SuspendLayout()
        Me.DownPanel.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ToolStrip2.SuspendLayout()
        Me.IPContext.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox7.SuspendLayout()
        Me.GroupBox8.SuspendLayout()
        Me.GroupBox9.SuspendLayout()
        Me.TelnetBox.SuspendLayout()
        Me.GroupBox10.SuspendLayout()
        Me.GroupBox11.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.SpeedPanel.SuspendLayout()
        Me.TimeContext.SuspendLayout()
        Me.ScriptBox.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPanel1.SuspendLayout()
        Me.GroupBox12.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.TabPanel2.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TabPanel3.SuspendLayout()
        Me.TabPage5.SuspendLayout()
        Me.TabPanel4.SuspendLayout()
        Me.TabControl2.SuspendLayout()
        Me.TabPage7.SuspendLayout()
        Me.PayPanel.SuspendLayout()
        Me.TabPage8.SuspendLayout()
        Me.ReceiptPanel.SuspendLayout()
        Me.TabPage6.SuspendLayout()
        Me.ToolStrip4.SuspendLayout()
        Me.TabPanel6.SuspendLayout()
        Me.GroupBox6.SuspendLayout()
        Me.ContextMenuStrip3.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.TabPanel5.SuspendLayout()
        Me.MainPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label49
        '
        resources.ApplyResources(Me.Label49, "Label49")
        Me.Label49.Name = "Label49"
        '
        'PoolCombo2
        '
        Me.PoolCombo2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PoolCombo2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.PoolCombo2, "PoolCombo2")
        Me.PoolCombo2.FormattingEnabled = True
        Me.PoolCombo2.Name = "PoolCombo2"
        '
        'Label41
        '
        resources.ApplyResources(Me.Label41, "Label41")
        Me.Label41.Name = "Label41"
        '
        'PoolCombo
        '
        Me.PoolCombo.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PoolCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.PoolCombo, "PoolCombo")
        Me.PoolCombo.FormattingEnabled = True
        Me.PoolCombo.Name = "PoolCombo"
        '
        'Label15
        '
        resources.ApplyResources(Me.Label15, "Label15")
        Me.Label15.Name = "Label15"
        '
        'DefInterface
        '
        Me.DefInterface.Cursor = System.Windows.Forms.Cursors.Hand
        Me.DefInterface.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.DefInterface, "DefInterface")
        Me.DefInterface.FormattingEnabled = True
        Me.DefInterface.Name = "DefInterface"
        Me.ToolTip1.SetToolTip(Me.DefInterface, resources.GetString("DefInterface.ToolTip"))
        '
        'CButton
        '
        Me.CButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CButton.Image = My.Resources.Resources.stock_calc_cancel
        resources.ApplyResources(Me.CButton, "CButton")
        Me.CButton.Name = "CButton"
        Me.CButton.UseVisualStyleBackColor = True
        '
        'OkButtonMain
        '
        Me.OkButtonMain.Cursor = System.Windows.Forms.Cursors.Hand
        Me.OkButtonMain.Image = My.Resources.Resources.stock_calc_accept
        resources.ApplyResources(Me.OkButtonMain, "OkButtonMain")
        Me.OkButtonMain.Name = "OkButtonMain"
        Me.OkButtonMain.UseVisualStyleBackColor = True
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'NameText
        '
        Me.NameText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.NameText, "NameText")
        Me.NameText.Name = "NameText"
        '
        'ToolTip1
        '
        Me.ToolTip1.AutoPopDelay = 25000
        Me.ToolTip1.InitialDelay = 500
        Me.ToolTip1.IsBalloon = True
        Me.ToolTip1.ReshowDelay = 100
        '
        'AddOnlyOnCreate
        '
        resources.ApplyResources(Me.AddOnlyOnCreate, "AddOnlyOnCreate")
        Me.AddOnlyOnCreate.Cursor = System.Windows.Forms.Cursors.Hand
        Me.AddOnlyOnCreate.Name = "AddOnlyOnCreate"
        Me.ToolTip1.SetToolTip(Me.AddOnlyOnCreate, resources.GetString("AddOnlyOnCreate.ToolTip"))
        Me.AddOnlyOnCreate.UseVisualStyleBackColor = True
        '
        'ContractPreffix
        '
        Me.ContractPreffix.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.ContractPreffix, "ContractPreffix")
        Me.ContractPreffix.Name = "ContractPreffix"
        Me.ToolTip1.SetToolTip(Me.ContractPreffix, resources.GetString("ContractPreffix.ToolTip"))
        '
        'PersButton
        '
        Me.PersButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PersButton.Image = My.Resources.Resources.edit_add
        resources.ApplyResources(Me.PersButton, "PersButton")
        Me.PersButton.Name = "PersButton"
        Me.ToolTip1.SetToolTip(Me.PersButton, resources.GetString("PersButton.ToolTip"))
        Me.PersButton.UseVisualStyleBackColor = True
        '
        'NoWriteGetwayCheck
        '
        resources.ApplyResources(Me.NoWriteGetwayCheck, "NoWriteGetwayCheck")
        Me.NoWriteGetwayCheck.Cursor = System.Windows.Forms.Cursors.Hand
        Me.NoWriteGetwayCheck.Name = "NoWriteGetwayCheck"
        Me.ToolTip1.SetToolTip(Me.NoWriteGetwayCheck, resources.GetString("NoWriteGetwayCheck.ToolTip"))
        Me.NoWriteGetwayCheck.UseVisualStyleBackColor = True
        '
        'InputTrafWithOutput
        '
        resources.ApplyResources(Me.InputTrafWithOutput, "InputTrafWithOutput")
        Me.InputTrafWithOutput.Cursor = System.Windows.Forms.Cursors.Hand
        Me.InputTrafWithOutput.Name = "InputTrafWithOutput"
        Me.ToolTip1.SetToolTip(Me.InputTrafWithOutput, resources.GetString("InputTrafWithOutput.ToolTip"))
        Me.InputTrafWithOutput.UseVisualStyleBackColor = True
        '
        'ChangePortStatus
        '
        resources.ApplyResources(Me.ChangePortStatus, "ChangePortStatus")
        Me.ChangePortStatus.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ChangePortStatus.Name = "ChangePortStatus"
        Me.ToolTip1.SetToolTip(Me.ChangePortStatus, resources.GetString("ChangePortStatus.ToolTip"))
        Me.ChangePortStatus.UseVisualStyleBackColor = True
        '
        'DHCP_Servers
        '
        Me.DHCP_Servers.Cursor = System.Windows.Forms.Cursors.Hand
        Me.DHCP_Servers.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.DHCP_Servers, "DHCP_Servers")
        Me.DHCP_Servers.FormattingEnabled = True
        Me.DHCP_Servers.Name = "DHCP_Servers"
        Me.ToolTip1.SetToolTip(Me.DHCP_Servers, resources.GetString("DHCP_Servers.ToolTip"))
        '
        'GetUsersFirstMAC
        '
        resources.ApplyResources(Me.GetUsersFirstMAC, "GetUsersFirstMAC")
        Me.GetUsersFirstMAC.Cursor = System.Windows.Forms.Cursors.Hand
        Me.GetUsersFirstMAC.Name = "GetUsersFirstMAC"
        Me.ToolTip1.SetToolTip(Me.GetUsersFirstMAC, resources.GetString("GetUsersFirstMAC.ToolTip"))
        Me.GetUsersFirstMAC.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button1.Image = My.Resources.Resources.edit_add
        resources.ApplyResources(Me.Button1, "Button1")
        Me.Button1.Name = "Button1"
        Me.ToolTip1.SetToolTip(Me.Button1, resources.GetString("Button1.ToolTip"))
        Me.Button1.UseVisualStyleBackColor = True
        '
        'AbsoluteSpeed
        '
        resources.ApplyResources(Me.AbsoluteSpeed, "AbsoluteSpeed")
        Me.AbsoluteSpeed.Cursor = System.Windows.Forms.Cursors.Hand
        Me.AbsoluteSpeed.Name = "AbsoluteSpeed"
        Me.ToolTip1.SetToolTip(Me.AbsoluteSpeed, resources.GetString("AbsoluteSpeed.ToolTip"))
        Me.AbsoluteSpeed.UseVisualStyleBackColor = True
        '
        'TotalSpeed
        '
        resources.ApplyResources(Me.TotalSpeed, "TotalSpeed")
        Me.TotalSpeed.Cursor = System.Windows.Forms.Cursors.Hand
        Me.TotalSpeed.Name = "TotalSpeed"
        Me.ToolTip1.SetToolTip(Me.TotalSpeed, resources.GetString("TotalSpeed.ToolTip"))
        Me.TotalSpeed.UseVisualStyleBackColor = True
        '
        'TotalSpeedProz
        '
        Me.TotalSpeedProz.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.TotalSpeedProz, "TotalSpeedProz")
        Me.TotalSpeedProz.Name = "TotalSpeedProz"
        Me.ToolTip1.SetToolTip(Me.TotalSpeedProz, resources.GetString("TotalSpeedProz.ToolTip"))
        '
        'AbsoluteSpeedProz
        '
        Me.AbsoluteSpeedProz.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.AbsoluteSpeedProz, "AbsoluteSpeedProz")
        Me.AbsoluteSpeedProz.Name = "AbsoluteSpeedProz"
        Me.ToolTip1.SetToolTip(Me.AbsoluteSpeedProz, resources.GetString("AbsoluteSpeedProz.ToolTip"))
        '
        'LinkedLiqpay
        '
        Me.LinkedLiqpay.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LinkedLiqpay.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.LinkedLiqpay, "LinkedLiqpay")
        Me.LinkedLiqpay.FormattingEnabled = True
        Me.LinkedLiqpay.Name = "LinkedLiqpay"
        Me.ToolTip1.SetToolTip(Me.LinkedLiqpay, resources.GetString("LinkedLiqpay.ToolTip"))
        '
        'Button2
        '
        Me.Button2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button2.Image = My.Resources.Resources.modem1_2801
        resources.ApplyResources(Me.Button2, "Button2")
        Me.Button2.Name = "Button2"
        Me.ToolTip1.SetToolTip(Me.Button2, resources.GetString("Button2.ToolTip"))
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Button3
        '
        Me.Button3.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button3.Image = My.Resources.Resources.people_6109_small
        resources.ApplyResources(Me.Button3, "Button3")
        Me.Button3.Name = "Button3"
        Me.ToolTip1.SetToolTip(Me.Button3, resources.GetString("Button3.ToolTip"))
        Me.Button3.UseVisualStyleBackColor = True
        '
        'OutInterface2
        '
        Me.OutInterface2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.OutInterface2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.OutInterface2, "OutInterface2")
        Me.OutInterface2.FormattingEnabled = True
        Me.OutInterface2.Name = "OutInterface2"
        Me.ToolTip1.SetToolTip(Me.OutInterface2, resources.GetString("OutInterface2.ToolTip"))
        '
        'InfineteAdrList
        '
        resources.ApplyResources(Me.InfineteAdrList, "InfineteAdrList")
        Me.InfineteAdrList.Cursor = System.Windows.Forms.Cursors.Hand
        Me.InfineteAdrList.Name = "InfineteAdrList"
        Me.ToolTip1.SetToolTip(Me.InfineteAdrList, resources.GetString("InfineteAdrList.ToolTip"))
        Me.InfineteAdrList.UseVisualStyleBackColor = True
        '
        'Information
        '
        Me.Information.AcceptsTab = True
        resources.ApplyResources(Me.Information, "Information")
        Me.Information.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Information.Name = "Information"
        Me.ToolTip1.SetToolTip(Me.Information, resources.GetString("Information.ToolTip"))
        '
        'LinkedYandex
        '
        Me.LinkedYandex.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LinkedYandex.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.LinkedYandex, "LinkedYandex")
        Me.LinkedYandex.FormattingEnabled = True
        Me.LinkedYandex.Name = "LinkedYandex"
        Me.ToolTip1.SetToolTip(Me.LinkedYandex, resources.GetString("LinkedYandex.ToolTip"))
        '
        'Button4
        '
        Me.Button4.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button4.Image = My.Resources.Resources.edit_add_12
        resources.ApplyResources(Me.Button4, "Button4")
        Me.Button4.Name = "Button4"
        Me.ToolTip1.SetToolTip(Me.Button4, resources.GetString("Button4.ToolTip"))
        Me.Button4.UseVisualStyleBackColor = True
        '
        'GroupsManagerStart
        '
        Me.GroupsManagerStart.Cursor = System.Windows.Forms.Cursors.Hand
        Me.GroupsManagerStart.Image = My.Resources.Resources.edit_add_12
        resources.ApplyResources(Me.GroupsManagerStart, "GroupsManagerStart")
        Me.GroupsManagerStart.Name = "GroupsManagerStart"
        Me.ToolTip1.SetToolTip(Me.GroupsManagerStart, resources.GetString("GroupsManagerStart.ToolTip"))
        Me.GroupsManagerStart.UseVisualStyleBackColor = True
        '
        'TxText
        '
        Me.TxText.AcceptsTab = True
        Me.TxText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.TxText, "TxText")
        Me.TxText.Name = "TxText"
        Me.ToolTip1.SetToolTip(Me.TxText, resources.GetString("TxText.ToolTip"))
        '
        'RxText
        '
        Me.RxText.AcceptsTab = True
        Me.RxText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.RxText, "RxText")
        Me.RxText.Name = "RxText"
        Me.ToolTip1.SetToolTip(Me.RxText, resources.GetString("RxText.ToolTip"))
        '
        'TimeCheck
        '
        resources.ApplyResources(Me.TimeCheck, "TimeCheck")
        Me.TimeCheck.Cursor = System.Windows.Forms.Cursors.Hand
        Me.TimeCheck.Name = "TimeCheck"
        Me.ToolTip1.SetToolTip(Me.TimeCheck, resources.GetString("TimeCheck.ToolTip"))
        Me.TimeCheck.UseVisualStyleBackColor = True
        '
        'Button6
        '
        Me.Button6.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button6.Image = My.Resources.Resources.edit_add_12
        resources.ApplyResources(Me.Button6, "Button6")
        Me.Button6.Name = "Button6"
        Me.ToolTip1.SetToolTip(Me.Button6, resources.GetString("Button6.ToolTip"))
        Me.Button6.UseVisualStyleBackColor = True
        '
        'Button5
        '
        Me.Button5.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button5.Image = My.Resources.Resources.edit_add_12
        resources.ApplyResources(Me.Button5, "Button5")
        Me.Button5.Name = "Button5"
        Me.ToolTip1.SetToolTip(Me.Button5, resources.GetString("Button5.ToolTip"))
        Me.Button5.UseVisualStyleBackColor = True
        '
        'NoDHCPandARPForPPP
        '
        resources.ApplyResources(Me.NoDHCPandARPForPPP, "NoDHCPandARPForPPP")
        Me.NoDHCPandARPForPPP.Cursor = System.Windows.Forms.Cursors.Hand
        Me.NoDHCPandARPForPPP.Name = "NoDHCPandARPForPPP"
        Me.ToolTip1.SetToolTip(Me.NoDHCPandARPForPPP, resources.GetString("NoDHCPandARPForPPP.ToolTip"))
        Me.NoDHCPandARPForPPP.UseVisualStyleBackColor = True
        '
        'Button7
        '
        Me.Button7.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button7.Image = My.Resources.Resources.edit_add_12
        resources.ApplyResources(Me.Button7, "Button7")
        Me.Button7.Name = "Button7"
        Me.ToolTip1.SetToolTip(Me.Button7, resources.GetString("Button7.ToolTip"))
        Me.Button7.UseVisualStyleBackColor = True
        '
        'LinkedPayeer
        '
        Me.LinkedPayeer.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LinkedPayeer.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.LinkedPayeer, "LinkedPayeer")
        Me.LinkedPayeer.FormattingEnabled = True
        Me.LinkedPayeer.Name = "LinkedPayeer"
        Me.ToolTip1.SetToolTip(Me.LinkedPayeer, resources.GetString("LinkedPayeer.ToolTip"))
        '
        'Button8
        '
        Me.Button8.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button8.Image = My.Resources.Resources.edit_add_12
        resources.ApplyResources(Me.Button8, "Button8")
        Me.Button8.Name = "Button8"
        Me.ToolTip1.SetToolTip(Me.Button8, resources.GetString("Button8.ToolTip"))
        Me.Button8.UseVisualStyleBackColor = True
        '
        'LinkedOnpay
        '
        Me.LinkedOnpay.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LinkedOnpay.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.LinkedOnpay, "LinkedOnpay")
        Me.LinkedOnpay.FormattingEnabled = True
        Me.LinkedOnpay.Name = "LinkedOnpay"
        Me.ToolTip1.SetToolTip(Me.LinkedOnpay, resources.GetString("LinkedOnpay.ToolTip"))
        '
        'Button9
        '
        Me.Button9.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button9.Image = My.Resources.Resources.edit_add_12
        resources.ApplyResources(Me.Button9, "Button9")
        Me.Button9.Name = "Button9"
        Me.ToolTip1.SetToolTip(Me.Button9, resources.GetString("Button9.ToolTip"))
        Me.Button9.UseVisualStyleBackColor = True
        '
        'LinkedVivaWallet
        '
        Me.LinkedVivaWallet.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LinkedVivaWallet.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.LinkedVivaWallet, "LinkedVivaWallet")
        Me.LinkedVivaWallet.FormattingEnabled = True
        Me.LinkedVivaWallet.Name = "LinkedVivaWallet"
        Me.ToolTip1.SetToolTip(Me.LinkedVivaWallet, resources.GetString("LinkedVivaWallet.ToolTip"))
        '
        'Button10
        '
        Me.Button10.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button10.Image = My.Resources.Resources.edit_add_12
        resources.ApplyResources(Me.Button10, "Button10")
        Me.Button10.Name = "Button10"
        Me.ToolTip1.SetToolTip(Me.Button10, resources.GetString("Button10.ToolTip"))
        Me.Button10.UseVisualStyleBackColor = True
        '
        'LinkedYaKassa
        '
        Me.LinkedYaKassa.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LinkedYaKassa.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.LinkedYaKassa, "LinkedYaKassa")
        Me.LinkedYaKassa.FormattingEnabled = True
        Me.LinkedYaKassa.Name = "LinkedYaKassa"
        Me.ToolTip1.SetToolTip(Me.LinkedYaKassa, resources.GetString("LinkedYaKassa.ToolTip"))
        '
        'Button11
        '
        Me.Button11.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button11.Image = My.Resources.Resources.edit_add_12
        resources.ApplyResources(Me.Button11, "Button11")
        Me.Button11.Name = "Button11"
        Me.ToolTip1.SetToolTip(Me.Button11, resources.GetString("Button11.ToolTip"))
        Me.Button11.UseVisualStyleBackColor = True
        '
        'LinkedSberbank
        '
        Me.LinkedSberbank.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LinkedSberbank.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.LinkedSberbank, "LinkedSberbank")
        Me.LinkedSberbank.FormattingEnabled = True
        Me.LinkedSberbank.Name = "LinkedSberbank"
        Me.ToolTip1.SetToolTip(Me.LinkedSberbank, resources.GetString("LinkedSberbank.ToolTip"))
        '
        'Button12
        '
        Me.Button12.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button12.Image = My.Resources.Resources.edit_add_12
        resources.ApplyResources(Me.Button12, "Button12")
        Me.Button12.Name = "Button12"
        Me.ToolTip1.SetToolTip(Me.Button12, resources.GetString("Button12.ToolTip"))
        Me.Button12.UseVisualStyleBackColor = True
        '
        'LinkedTinkoff
        '
        Me.LinkedTinkoff.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LinkedTinkoff.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.LinkedTinkoff, "LinkedTinkoff")
        Me.LinkedTinkoff.FormattingEnabled = True
        Me.LinkedTinkoff.Name = "LinkedTinkoff"
        Me.ToolTip1.SetToolTip(Me.LinkedTinkoff, resources.GetString("LinkedTinkoff.ToolTip"))
        '
        'Button13
        '
        Me.Button13.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button13.Image = My.Resources.Resources.edit_add_12
        resources.ApplyResources(Me.Button13, "Button13")
        Me.Button13.Name = "Button13"
        Me.ToolTip1.SetToolTip(Me.Button13, resources.GetString("Button13.ToolTip"))
        Me.Button13.UseVisualStyleBackColor = True
        '
        'LinkedPayPlug
        '
        Me.LinkedPayPlug.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LinkedPayPlug.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.LinkedPayPlug, "LinkedPayPlug")
        Me.LinkedPayPlug.FormattingEnabled = True
        Me.LinkedPayPlug.Name = "LinkedPayPlug"
        Me.ToolTip1.SetToolTip(Me.LinkedPayPlug, resources.GetString("LinkedPayPlug.ToolTip"))
        '
        'Button14
        '
        Me.Button14.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button14.Image = My.Resources.Resources.edit_add_12
        resources.ApplyResources(Me.Button14, "Button14")
        Me.Button14.Name = "Button14"
        Me.ToolTip1.SetToolTip(Me.Button14, resources.GetString("Button14.ToolTip"))
        Me.Button14.UseVisualStyleBackColor = True
        '
        'LinkedROBOKASSA
        '
        Me.LinkedROBOKASSA.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LinkedROBOKASSA.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.LinkedROBOKASSA, "LinkedROBOKASSA")
        Me.LinkedROBOKASSA.FormattingEnabled = True
        Me.LinkedROBOKASSA.Name = "LinkedROBOKASSA"
        Me.ToolTip1.SetToolTip(Me.LinkedROBOKASSA, resources.GetString("LinkedROBOKASSA.ToolTip"))
        '
        'Button15
        '
        Me.Button15.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button15.Image = My.Resources.Resources.edit_add_12
        resources.ApplyResources(Me.Button15, "Button15")
        Me.Button15.Name = "Button15"
        Me.ToolTip1.SetToolTip(Me.Button15, resources.GetString("Button15.ToolTip"))
        Me.Button15.UseVisualStyleBackColor = True
        '
        'LinkedProdamus
        '
        Me.LinkedProdamus.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LinkedProdamus.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.LinkedProdamus, "LinkedProdamus")
        Me.LinkedProdamus.FormattingEnabled = True
        Me.LinkedProdamus.Name = "LinkedProdamus"
        Me.ToolTip1.SetToolTip(Me.LinkedProdamus, resources.GetString("LinkedProdamus.ToolTip"))
        '
        'Button16
        '
        Me.Button16.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button16.Image = My.Resources.Resources.edit_add_12
        resources.ApplyResources(Me.Button16, "Button16")
        Me.Button16.Name = "Button16"
        Me.ToolTip1.SetToolTip(Me.Button16, resources.GetString("Button16.ToolTip"))
        Me.Button16.UseVisualStyleBackColor = True
        '
        'LinkedBusinessRU
        '
        Me.LinkedBusinessRU.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LinkedBusinessRU.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.LinkedBusinessRU, "LinkedBusinessRU")
        Me.LinkedBusinessRU.FormattingEnabled = True
        Me.LinkedBusinessRU.Name = "LinkedBusinessRU"
        Me.ToolTip1.SetToolTip(Me.LinkedBusinessRU, resources.GetString("LinkedBusinessRU.ToolTip"))
        '
        'Button17
        '
        Me.Button17.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button17.Image = My.Resources.Resources.edit_add_12
        resources.ApplyResources(Me.Button17, "Button17")
        Me.Button17.Name = "Button17"
        Me.ToolTip1.SetToolTip(Me.Button17, resources.GetString("Button17.ToolTip"))
        Me.Button17.UseVisualStyleBackColor = True
        '
        'LinkedClickUZ
        '
        Me.LinkedClickUZ.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LinkedClickUZ.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.LinkedClickUZ, "LinkedClickUZ")
        Me.LinkedClickUZ.FormattingEnabled = True
        Me.LinkedClickUZ.Name = "LinkedClickUZ"
        Me.ToolTip1.SetToolTip(Me.LinkedClickUZ, resources.GetString("LinkedClickUZ.ToolTip"))
        '
        'Button18
        '
        Me.Button18.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button18.Image = My.Resources.Resources.edit_add_12
        resources.ApplyResources(Me.Button18, "Button18")
        Me.Button18.Name = "Button18"
        Me.ToolTip1.SetToolTip(Me.Button18, resources.GetString("Button18.ToolTip"))
        Me.Button18.UseVisualStyleBackColor = True
        '
        'linkediPayUA
        '
        Me.linkediPayUA.Cursor = System.Windows.Forms.Cursors.Hand
        Me.linkediPayUA.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.linkediPayUA, "linkediPayUA")
        Me.linkediPayUA.FormattingEnabled = True
        Me.linkediPayUA.Name = "linkediPayUA"
        Me.ToolTip1.SetToolTip(Me.linkediPayUA, resources.GetString("linkediPayUA.ToolTip"))
        '
        'Button19
        '
        Me.Button19.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button19.Image = My.Resources.Resources.edit_add_12
        resources.ApplyResources(Me.Button19, "Button19")
        Me.Button19.Name = "Button19"
        Me.ToolTip1.SetToolTip(Me.Button19, resources.GetString("Button19.ToolTip"))
        Me.Button19.UseVisualStyleBackColor = True
        '
        'LinkedInitPRO
        '
        Me.LinkedInitPRO.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LinkedInitPRO.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.LinkedInitPRO, "LinkedInitPRO")
        Me.LinkedInitPRO.FormattingEnabled = True
        Me.LinkedInitPRO.Name = "LinkedInitPRO"
        Me.ToolTip1.SetToolTip(Me.LinkedInitPRO, resources.GetString("LinkedInitPRO.ToolTip"))
        '
        'Button20
        '
        Me.Button20.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button20.Image = My.Resources.Resources.edit_add_12
        resources.ApplyResources(Me.Button20, "Button20")
        Me.Button20.Name = "Button20"
        Me.ToolTip1.SetToolTip(Me.Button20, resources.GetString("Button20.ToolTip"))
        Me.Button20.UseVisualStyleBackColor = True
        '
        'LinkedPayMe
        '
        Me.LinkedPayMe.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LinkedPayMe.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.LinkedPayMe, "LinkedPayMe")
        Me.LinkedPayMe.FormattingEnabled = True
        Me.LinkedPayMe.Name = "LinkedPayMe"
        Me.ToolTip1.SetToolTip(Me.LinkedPayMe, resources.GetString("LinkedPayMe.ToolTip"))
        '
        'Button21
        '
        Me.Button21.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button21.Image = My.Resources.Resources.edit_add_12
        resources.ApplyResources(Me.Button21, "Button21")
        Me.Button21.Name = "Button21"
        Me.ToolTip1.SetToolTip(Me.Button21, resources.GetString("Button21.ToolTip"))
        Me.Button21.UseVisualStyleBackColor = True
        '
        'LinkedPayHUB
        '
        Me.LinkedPayHUB.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LinkedPayHUB.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.LinkedPayHUB, "LinkedPayHUB")
        Me.LinkedPayHUB.FormattingEnabled = True
        Me.LinkedPayHUB.Name = "LinkedPayHUB"
        Me.ToolTip1.SetToolTip(Me.LinkedPayHUB, resources.GetString("LinkedPayHUB.ToolTip"))
        '
        'Button22
        '
        Me.Button22.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button22.Image = My.Resources.Resources.edit_add_12
        resources.ApplyResources(Me.Button22, "Button22")
        Me.Button22.Name = "Button22"
        Me.ToolTip1.SetToolTip(Me.Button22, resources.GetString("Button22.ToolTip"))
        Me.Button22.UseVisualStyleBackColor = True
        '
        'LinkedModulbank
        '
        Me.LinkedModulbank.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LinkedModulbank.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.LinkedModulbank, "LinkedModulbank")
        Me.LinkedModulbank.FormattingEnabled = True
        Me.LinkedModulbank.Name = "LinkedModulbank"
        Me.ToolTip1.SetToolTip(Me.LinkedModulbank, resources.GetString("LinkedModulbank.ToolTip"))
        '
        'MastersList
        '
        Me.MastersList.Cursor = System.Windows.Forms.Cursors.Hand
        Me.MastersList.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.MastersList, "MastersList")
        Me.MastersList.FormattingEnabled = True
        Me.MastersList.Name = "MastersList"
        Me.ToolTip1.SetToolTip(Me.MastersList, resources.GetString("MastersList.ToolTip"))
        '
        'Button23
        '
        Me.Button23.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button23.Image = My.Resources.Resources.edit_add_12
        resources.ApplyResources(Me.Button23, "Button23")
        Me.Button23.Name = "Button23"
        Me.ToolTip1.SetToolTip(Me.Button23, resources.GetString("Button23.ToolTip"))
        Me.Button23.UseVisualStyleBackColor = True
        '
        'LinkedKITonline
        '
        Me.LinkedKITonline.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LinkedKITonline.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.LinkedKITonline, "LinkedKITonline")
        Me.LinkedKITonline.FormattingEnabled = True
        Me.LinkedKITonline.Name = "LinkedKITonline"
        Me.ToolTip1.SetToolTip(Me.LinkedKITonline, resources.GetString("LinkedKITonline.ToolTip"))
        '
        'Button24
        '
        Me.Button24.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button24.Image = My.Resources.Resources.edit_add_12
        resources.ApplyResources(Me.Button24, "Button24")
        Me.Button24.Name = "Button24"
        Me.ToolTip1.SetToolTip(Me.Button24, resources.GetString("Button24.ToolTip"))
        Me.Button24.UseVisualStyleBackColor = True
        '
        'LinkedRNKB
        '
        Me.LinkedRNKB.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LinkedRNKB.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.LinkedRNKB, "LinkedRNKB")
        Me.LinkedRNKB.FormattingEnabled = True
        Me.LinkedRNKB.Name = "LinkedRNKB"
        Me.ToolTip1.SetToolTip(Me.LinkedRNKB, resources.GetString("LinkedRNKB.ToolTip"))
        '
        'Button25
        '
        Me.Button25.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button25.Image = My.Resources.Resources.edit_add_12
        resources.ApplyResources(Me.Button25, "Button25")
        Me.Button25.Name = "Button25"
        Me.ToolTip1.SetToolTip(Me.Button25, resources.GetString("Button25.ToolTip"))
        Me.Button25.UseVisualStyleBackColor = True
        '
        'LinkedPSB
        '
        Me.LinkedPSB.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LinkedPSB.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.LinkedPSB, "LinkedPSB")
        Me.LinkedPSB.FormattingEnabled = True
        Me.LinkedPSB.Name = "LinkedPSB"
        Me.ToolTip1.SetToolTip(Me.LinkedPSB, resources.GetString("LinkedPSB.ToolTip"))
        '
        'Button26
        '
        Me.Button26.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button26.Image = My.Resources.Resources.edit_add_12
        resources.ApplyResources(Me.Button26, "Button26")
        Me.Button26.Name = "Button26"
        Me.ToolTip1.SetToolTip(Me.Button26, resources.GetString("Button26.ToolTip"))
        Me.Button26.UseVisualStyleBackColor = True
        '
        'LinkedAlphabank
        '
        Me.LinkedAlphabank.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LinkedAlphabank.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.LinkedAlphabank, "LinkedAlphabank")
        Me.LinkedAlphabank.FormattingEnabled = True
        Me.LinkedAlphabank.Name = "LinkedAlphabank"
        Me.ToolTip1.SetToolTip(Me.LinkedAlphabank, resources.GetString("LinkedAlphabank.ToolTip"))
        '
        'Button27
        '
        Me.Button27.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button27.Image = My.Resources.Resources.edit_add_12
        resources.ApplyResources(Me.Button27, "Button27")
        Me.Button27.Name = "Button27"
        Me.ToolTip1.SetToolTip(Me.Button27, resources.GetString("Button27.ToolTip"))
        Me.Button27.UseVisualStyleBackColor = True
        '
        'LinkedPayAnyway
        '
        Me.LinkedPayAnyway.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LinkedPayAnyway.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.LinkedPayAnyway, "LinkedPayAnyway")
        Me.LinkedPayAnyway.FormattingEnabled = True
        Me.LinkedPayAnyway.Name = "LinkedPayAnyway"
        Me.ToolTip1.SetToolTip(Me.LinkedPayAnyway, resources.GetString("LinkedPayAnyway.ToolTip"))
        '
        'Button28
        '
        Me.Button28.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button28.Image = My.Resources.Resources.edit_add_12
        resources.ApplyResources(Me.Button28, "Button28")
        Me.Button28.Name = "Button28"
        Me.ToolTip1.SetToolTip(Me.Button28, resources.GetString("Button28.ToolTip"))
        Me.Button28.UseVisualStyleBackColor = True
        '
        'LinkedPayKeeper
        '
        Me.LinkedPayKeeper.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LinkedPayKeeper.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.LinkedPayKeeper, "LinkedPayKeeper")
        Me.LinkedPayKeeper.FormattingEnabled = True
        Me.LinkedPayKeeper.Name = "LinkedPayKeeper"
        Me.ToolTip1.SetToolTip(Me.LinkedPayKeeper, resources.GetString("LinkedPayKeeper.ToolTip"))
        '
        'Button29
        '
        Me.Button29.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button29.Image = My.Resources.Resources.edit_add_12
        resources.ApplyResources(Me.Button29, "Button29")
        Me.Button29.Name = "Button29"
        Me.ToolTip1.SetToolTip(Me.Button29, resources.GetString("Button29.ToolTip"))
        Me.Button29.UseVisualStyleBackColor = True
        '
        'LinkedKITterminalFA
        '
        Me.LinkedKITterminalFA.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LinkedKITterminalFA.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.LinkedKITterminalFA, "LinkedKITterminalFA")
        Me.LinkedKITterminalFA.FormattingEnabled = True
        Me.LinkedKITterminalFA.Name = "LinkedKITterminalFA"
        Me.ToolTip1.SetToolTip(Me.LinkedKITterminalFA, resources.GetString("LinkedKITterminalFA.ToolTip"))
        '
        'Button30
        '
        Me.Button30.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button30.Image = My.Resources.Resources.edit_add_12
        resources.ApplyResources(Me.Button30, "Button30")
        Me.Button30.Name = "Button30"
        Me.ToolTip1.SetToolTip(Me.Button30, resources.GetString("Button30.ToolTip"))
        Me.Button30.UseVisualStyleBackColor = True
        '
        'LinkedGreeceGov
        '
        Me.LinkedGreeceGov.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LinkedGreeceGov.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.LinkedGreeceGov, "LinkedGreeceGov")
        Me.LinkedGreeceGov.FormattingEnabled = True
        Me.LinkedGreeceGov.Name = "LinkedGreeceGov"
        Me.ToolTip1.SetToolTip(Me.LinkedGreeceGov, resources.GetString("LinkedGreeceGov.ToolTip"))
        '
        'Button31
        '
        Me.Button31.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button31.Image = My.Resources.Resources.edit_add_12
        resources.ApplyResources(Me.Button31, "Button31")
        Me.Button31.Name = "Button31"
        Me.ToolTip1.SetToolTip(Me.Button31, resources.GetString("Button31.ToolTip"))
        Me.Button31.UseVisualStyleBackColor = True
        '
        'LinkedSelfWork
        '
        Me.LinkedSelfWork.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LinkedSelfWork.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.LinkedSelfWork, "LinkedSelfWork")
        Me.LinkedSelfWork.FormattingEnabled = True
        Me.LinkedSelfWork.Name = "LinkedSelfWork"
        Me.ToolTip1.SetToolTip(Me.LinkedSelfWork, resources.GetString("LinkedSelfWork.ToolTip"))
        '
        'Button32
        '
        Me.Button32.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button32.Image = My.Resources.Resources.edit_add_12
        resources.ApplyResources(Me.Button32, "Button32")
        Me.Button32.Name = "Button32"
        Me.ToolTip1.SetToolTip(Me.Button32, resources.GetString("Button32.ToolTip"))
        Me.Button32.UseVisualStyleBackColor = True
        '
        'LinkedCryptoCloud
        '
        Me.LinkedCryptoCloud.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LinkedCryptoCloud.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.LinkedCryptoCloud, "LinkedCryptoCloud")
        Me.LinkedCryptoCloud.FormattingEnabled = True
        Me.LinkedCryptoCloud.Name = "LinkedCryptoCloud"
        Me.ToolTip1.SetToolTip(Me.LinkedCryptoCloud, resources.GetString("LinkedCryptoCloud.ToolTip"))
        '
        'Button33
        '
        Me.Button33.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button33.Image = My.Resources.Resources.edit_add_12
        resources.ApplyResources(Me.Button33, "Button33")
        Me.Button33.Name = "Button33"
        Me.ToolTip1.SetToolTip(Me.Button33, resources.GetString("Button33.ToolTip"))
        Me.Button33.UseVisualStyleBackColor = True
        '
        'LinkedPrivat24
        '
        Me.LinkedPrivat24.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LinkedPrivat24.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.LinkedPrivat24, "LinkedPrivat24")
        Me.LinkedPrivat24.FormattingEnabled = True
        Me.LinkedPrivat24.Name = "LinkedPrivat24"
        Me.ToolTip1.SetToolTip(Me.LinkedPrivat24, resources.GetString("LinkedPrivat24.ToolTip"))
        '
        'Button34
        '
        Me.Button34.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button34.Image = My.Resources.Resources.edit_add_12
        resources.ApplyResources(Me.Button34, "Button34")
        Me.Button34.Name = "Button34"
        Me.ToolTip1.SetToolTip(Me.Button34, resources.GetString("Button34.ToolTip"))
        Me.Button34.UseVisualStyleBackColor = True
        '
        'LinkedOzon
        '
        Me.LinkedOzon.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LinkedOzon.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.LinkedOzon, "LinkedOzon")
        Me.LinkedOzon.FormattingEnabled = True
        Me.LinkedOzon.Name = "LinkedOzon"
        Me.ToolTip1.SetToolTip(Me.LinkedOzon, resources.GetString("LinkedOzon.ToolTip"))
        '
        'Button35
        '
        Me.Button35.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button35.Image = My.Resources.Resources.edit_add_12
        resources.ApplyResources(Me.Button35, "Button35")
        Me.Button35.Name = "Button35"
        Me.ToolTip1.SetToolTip(Me.Button35, resources.GetString("Button35.ToolTip"))
        Me.Button35.UseVisualStyleBackColor = True
        '
        'LinkedModulKassa
        '
        Me.LinkedModulKassa.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LinkedModulKassa.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.LinkedModulKassa, "LinkedModulKassa")
        Me.LinkedModulKassa.FormattingEnabled = True
        Me.LinkedModulKassa.Name = "LinkedModulKassa"
        Me.ToolTip1.SetToolTip(Me.LinkedModulKassa, resources.GetString("LinkedModulKassa.ToolTip"))
        '
        'SetInterfaceIP
        '
        resources.ApplyResources(Me.SetInterfaceIP, "SetInterfaceIP")
        Me.SetInterfaceIP.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SetInterfaceIP.Name = "SetInterfaceIP"
        Me.SetInterfaceIP.UseVisualStyleBackColor = True
        '
        'UserManagerCustomer
        '
        Me.UserManagerCustomer.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UserManagerCustomer.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.UserManagerCustomer, "UserManagerCustomer")
        Me.UserManagerCustomer.FormattingEnabled = True
        Me.UserManagerCustomer.Name = "UserManagerCustomer"
        '
        'UserManagerProfile
        '
        Me.UserManagerProfile.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UserManagerProfile.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.UserManagerProfile, "UserManagerProfile")
        Me.UserManagerProfile.FormattingEnabled = True
        Me.UserManagerProfile.Name = "UserManagerProfile"
        '
        'PersonalWebAuth
        '
        resources.ApplyResources(Me.PersonalWebAuth, "PersonalWebAuth")
        Me.PersonalWebAuth.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PersonalWebAuth.Name = "PersonalWebAuth"
        Me.PersonalWebAuth.UseVisualStyleBackColor = True
        '
        'PPPprofile
        '
        Me.PPPprofile.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PPPprofile.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.PPPprofile, "PPPprofile")
        Me.PPPprofile.FormattingEnabled = True
        Me.PPPprofile.Name = "PPPprofile"
        '
        'PPPprofile2
        '
        Me.PPPprofile2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PPPprofile2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.PPPprofile2, "PPPprofile2")
        Me.PPPprofile2.FormattingEnabled = True
        Me.PPPprofile2.Name = "PPPprofile2"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.AutoAddPanel)
        resources.ApplyResources(Me.GroupBox2, "GroupBox2")
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.TabStop = False
        '
        'AutoAddPanel
        '
        resources.ApplyResources(Me.AutoAddPanel, "AutoAddPanel")
        Me.AutoAddPanel.Controls.Add(Me.DownPanel)
        Me.AutoAddPanel.Controls.Add(Me.ToolStrip2)
        Me.AutoAddPanel.Controls.Add(Me.IPsList)
        Me.AutoAddPanel.Controls.Add(Me.AddOnlyOnCreate)
        Me.AutoAddPanel.Name = "AutoAddPanel"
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
        'ToolStrip2
        '
        resources.ApplyResources(Me.ToolStrip2, "ToolStrip2")
        Me.ToolStrip2.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton4, Me.ToolStripButton5, Me.ToolStripButton6})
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
        'IPsList
        '
        Me.IPsList.Activation = System.Windows.Forms.ItemActivation.OneClick
        resources.ApplyResources(Me.IPsList, "IPsList")
        Me.IPsList.AutoArrange = False
        Me.IPsList.CausesValidation = False
        Me.IPsList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2})
        Me.IPsList.ContextMenuStrip = Me.IPContext
        Me.IPsList.FullRowSelect = True
        Me.IPsList.GridLines = True
        Me.IPsList.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.IPsList.HideSelection = False
        Me.IPsList.Name = "IPsList"
        Me.IPsList.ShowGroups = False
        Me.IPsList.ShowItemToolTips = True
        Me.IPsList.UseCompatibleStateImageBehavior = False
        Me.IPsList.View = System.Windows.Forms.View.Details
        Me.IPsList.VirtualMode = True
        '
        'ColumnHeader1
        '
        resources.ApplyResources(Me.ColumnHeader1, "ColumnHeader1")
        '
        'ColumnHeader2
        '
        resources.ApplyResources(Me.ColumnHeader2, "ColumnHeader2")
        '
        'IPContext
        '
        Me.IPContext.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem9, Me.ToolStripMenuItem10, Me.ToolStripSeparator3, Me.ToolStripMenuItem11})
        Me.IPContext.Name = "CardsContext"
        resources.ApplyResources(Me.IPContext, "IPContext")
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
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        resources.ApplyResources(Me.ToolStripSeparator3, "ToolStripSeparator3")
        '
        'ToolStripMenuItem11
        '
        resources.ApplyResources(Me.ToolStripMenuItem11, "ToolStripMenuItem11")
        Me.ToolStripMenuItem11.Name = "ToolStripMenuItem11"
        '
        'AutoAdd
        '
        resources.ApplyResources(Me.AutoAdd, "AutoAdd")
        Me.AutoAdd.Cursor = System.Windows.Forms.Cursors.Hand
        Me.AutoAdd.Name = "AutoAdd"
        Me.AutoAdd.UseVisualStyleBackColor = True
        '
        'BlockWithoutAgent
        '
        resources.ApplyResources(Me.BlockWithoutAgent, "BlockWithoutAgent")
        Me.BlockWithoutAgent.Cursor = System.Windows.Forms.Cursors.Hand
        Me.BlockWithoutAgent.Name = "BlockWithoutAgent"
        Me.BlockWithoutAgent.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.BlockWithoutAgent)
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.PoolLabel2)
        Me.GroupBox3.Controls.Add(Me.PoolLabel)
        Me.GroupBox3.Controls.Add(Me.PersButton)
        Me.GroupBox3.Controls.Add(Me.PoolCombo)
        Me.GroupBox3.Controls.Add(Me.Label41)
        Me.GroupBox3.Controls.Add(Me.PoolCombo2)
        Me.GroupBox3.Controls.Add(Me.Label49)
        resources.ApplyResources(Me.GroupBox3, "GroupBox3")
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.TabStop = False
        '
        'PoolLabel2
        '
        resources.ApplyResources(Me.PoolLabel2, "PoolLabel2")
        Me.PoolLabel2.Name = "PoolLabel2"
        Me.PoolLabel2.TabStop = True
        '
        'PoolLabel
        '
        resources.ApplyResources(Me.PoolLabel, "PoolLabel")
        Me.PoolLabel.Name = "PoolLabel"
        Me.PoolLabel.TabStop = True
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.OutInterface2Label)
        Me.GroupBox4.Controls.Add(Me.DefInterfaceLabel)
        Me.GroupBox4.Controls.Add(Me.InfineteAdrList)
        Me.GroupBox4.Controls.Add(Me.OutInterface2)
        Me.GroupBox4.Controls.Add(Me.Label2)
        Me.GroupBox4.Controls.Add(Me.DefInterface)
        Me.GroupBox4.Controls.Add(Me.Label15)
        resources.ApplyResources(Me.GroupBox4, "GroupBox4")
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.TabStop = False
        '
        'OutInterface2Label
        '
        resources.ApplyResources(Me.OutInterface2Label, "OutInterface2Label")
        Me.OutInterface2Label.Name = "OutInterface2Label"
        Me.OutInterface2Label.TabStop = True
        '
        'DefInterfaceLabel
        '
        resources.ApplyResources(Me.DefInterfaceLabel, "DefInterfaceLabel")
        Me.DefInterfaceLabel.Name = "DefInterfaceLabel"
        Me.DefInterfaceLabel.TabStop = True
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'GroupBox7
        '
        Me.GroupBox7.Controls.Add(Me.ContractPreffix)
        resources.ApplyResources(Me.GroupBox7, "GroupBox7")
        Me.GroupBox7.Name = "GroupBox7"
        Me.GroupBox7.TabStop = False
        '
        'GroupBox8
        '
        Me.GroupBox8.Controls.Add(Me.Label5)
        Me.GroupBox8.Controls.Add(Me.PPPprofile2)
        Me.GroupBox8.Controls.Add(Me.Label3)
        Me.GroupBox8.Controls.Add(Me.PPPprofile)
        resources.ApplyResources(Me.GroupBox8, "GroupBox8")
        Me.GroupBox8.Name = "GroupBox8"
        Me.GroupBox8.TabStop = False
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'GroupBox9
        '
        Me.GroupBox9.Controls.Add(Me.Label58)
        Me.GroupBox9.Controls.Add(Me.ParentMaxCard)
        Me.GroupBox9.Controls.Add(Me.CustomGateway)
        Me.GroupBox9.Controls.Add(Me.UseCustomGateway)
        Me.GroupBox9.Controls.Add(Me.DHCP_ServersLabel)
        Me.GroupBox9.Controls.Add(Me.SetInterfaceIP)
        Me.GroupBox9.Controls.Add(Me.OnlySMS)
        Me.GroupBox9.Controls.Add(Me.UserManagerChangeUserState)
        Me.GroupBox9.Controls.Add(Me.UserManagerProfile)
        Me.GroupBox9.Controls.Add(Me.Label29)
        Me.GroupBox9.Controls.Add(Me.Label23)
        Me.GroupBox9.Controls.Add(Me.ParentTelegramCard)
        Me.GroupBox9.Controls.Add(Me.NoDHCPandARPForPPP)
        Me.GroupBox9.Controls.Add(Me.Label12)
        Me.GroupBox9.Controls.Add(Me.ParentSMSCard)
        Me.GroupBox9.Controls.Add(Me.UserManagerCustomer)
        Me.GroupBox9.Controls.Add(Me.Label11)
        Me.GroupBox9.Controls.Add(Me.SyncToUserManager)
        Me.GroupBox9.Controls.Add(Me.UseClientID)
        Me.GroupBox9.Controls.Add(Me.Label10)
        Me.GroupBox9.Controls.Add(Me.TotalQueueType)
        Me.GroupBox9.Controls.Add(Me.Label76)
        Me.GroupBox9.Controls.Add(Me.Information)
        Me.GroupBox9.Controls.Add(Me.WriteToACL)
        Me.GroupBox9.Controls.Add(Me.UseInterfaceSpeedLimit)
        Me.GroupBox9.Controls.Add(Me.Label9)
        Me.GroupBox9.Controls.Add(Me.SQkind)
        Me.GroupBox9.Controls.Add(Me.PersonalWebAuth)
        Me.GroupBox9.Controls.Add(Me.GetUsersFirstMAC)
        Me.GroupBox9.Controls.Add(Me.Label6)
        Me.GroupBox9.Controls.Add(Me.DHCP_Servers)
        Me.GroupBox9.Controls.Add(Me.ChangePortStatus)
        Me.GroupBox9.Controls.Add(Me.NoWriteGetwayCheck)
        Me.GroupBox9.Controls.Add(Me.InputTrafWithOutput)
        resources.ApplyResources(Me.GroupBox9, "GroupBox9")
        Me.GroupBox9.Name = "GroupBox9"
        Me.GroupBox9.TabStop = False
        '
        'Label58
        '
        resources.ApplyResources(Me.Label58, "Label58")
        Me.Label58.Name = "Label58"
        '
        'ParentMaxCard
        '
        Me.ParentMaxCard.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ParentMaxCard.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.ParentMaxCard, "ParentMaxCard")
        Me.ParentMaxCard.FormattingEnabled = True
        Me.ParentMaxCard.Name = "ParentMaxCard"
        '
        'CustomGateway
        '
        Me.CustomGateway.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.CustomGateway, "CustomGateway")
        Me.CustomGateway.Name = "CustomGateway"
        '
        'UseCustomGateway
        '
        resources.ApplyResources(Me.UseCustomGateway, "UseCustomGateway")
        Me.UseCustomGateway.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseCustomGateway.Name = "UseCustomGateway"
        Me.UseCustomGateway.UseVisualStyleBackColor = True
        '
        'DHCP_ServersLabel
        '
        resources.ApplyResources(Me.DHCP_ServersLabel, "DHCP_ServersLabel")
        Me.DHCP_ServersLabel.Name = "DHCP_ServersLabel"
        Me.DHCP_ServersLabel.TabStop = True
        '
        'OnlySMS
        '
        resources.ApplyResources(Me.OnlySMS, "OnlySMS")
        Me.OnlySMS.Cursor = System.Windows.Forms.Cursors.Hand
        Me.OnlySMS.Name = "OnlySMS"
        Me.OnlySMS.UseVisualStyleBackColor = True
        '
        'UserManagerChangeUserState
        '
        resources.ApplyResources(Me.UserManagerChangeUserState, "UserManagerChangeUserState")
        Me.UserManagerChangeUserState.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UserManagerChangeUserState.Name = "UserManagerChangeUserState"
        Me.UserManagerChangeUserState.UseVisualStyleBackColor = True
        '
        'Label29
        '
        resources.ApplyResources(Me.Label29, "Label29")
        Me.Label29.Name = "Label29"
        '
        'Label23
        '
        resources.ApplyResources(Me.Label23, "Label23")
        Me.Label23.Name = "Label23"
        '
        'ParentTelegramCard
        '
        Me.ParentTelegramCard.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ParentTelegramCard.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.ParentTelegramCard, "ParentTelegramCard")
        Me.ParentTelegramCard.FormattingEnabled = True
        Me.ParentTelegramCard.Name = "ParentTelegramCard"
        '
        'Label12
        '
        resources.ApplyResources(Me.Label12, "Label12")
        Me.Label12.Name = "Label12"
        '
        'ParentSMSCard
        '
        Me.ParentSMSCard.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ParentSMSCard.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.ParentSMSCard, "ParentSMSCard")
        Me.ParentSMSCard.FormattingEnabled = True
        Me.ParentSMSCard.Name = "ParentSMSCard"
        '
        'Label11
        '
        resources.ApplyResources(Me.Label11, "Label11")
        Me.Label11.Name = "Label11"
        '
        'SyncToUserManager
        '
        resources.ApplyResources(Me.SyncToUserManager, "SyncToUserManager")
        Me.SyncToUserManager.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SyncToUserManager.Name = "SyncToUserManager"
        Me.SyncToUserManager.UseVisualStyleBackColor = True
        '
        'UseClientID
        '
        resources.ApplyResources(Me.UseClientID, "UseClientID")
        Me.UseClientID.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseClientID.Name = "UseClientID"
        Me.UseClientID.UseVisualStyleBackColor = True
        '
        'Label10
        '
        resources.ApplyResources(Me.Label10, "Label10")
        Me.Label10.Name = "Label10"
        '
        'TotalQueueType
        '
        Me.TotalQueueType.Cursor = System.Windows.Forms.Cursors.Hand
        Me.TotalQueueType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.TotalQueueType, "TotalQueueType")
        Me.TotalQueueType.FormattingEnabled = True
        Me.TotalQueueType.Items.AddRange(New Object() {resources.GetString("TotalQueueType.Items"), resources.GetString("TotalQueueType.Items1"), resources.GetString("TotalQueueType.Items2"), resources.GetString("TotalQueueType.Items3"), resources.GetString("TotalQueueType.Items4"), resources.GetString("TotalQueueType.Items5"), resources.GetString("TotalQueueType.Items6"), resources.GetString("TotalQueueType.Items7"), resources.GetString("TotalQueueType.Items8"), resources.GetString("TotalQueueType.Items9")})
        Me.TotalQueueType.Name = "TotalQueueType"
        '
        'Label76
        '
        resources.ApplyResources(Me.Label76, "Label76")
        Me.Label76.Name = "Label76"
        '
        'WriteToACL
        '
        resources.ApplyResources(Me.WriteToACL, "WriteToACL")
        Me.WriteToACL.Cursor = System.Windows.Forms.Cursors.Hand
        Me.WriteToACL.Name = "WriteToACL"
        Me.WriteToACL.UseVisualStyleBackColor = True
        '
        'UseInterfaceSpeedLimit
        '
        resources.ApplyResources(Me.UseInterfaceSpeedLimit, "UseInterfaceSpeedLimit")
        Me.UseInterfaceSpeedLimit.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseInterfaceSpeedLimit.Name = "UseInterfaceSpeedLimit"
        Me.UseInterfaceSpeedLimit.UseVisualStyleBackColor = True
        '
        'Label9
        '
        resources.ApplyResources(Me.Label9, "Label9")
        Me.Label9.Name = "Label9"
        '
        'SQkind
        '
        Me.SQkind.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SQkind.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.SQkind, "SQkind")
        Me.SQkind.FormattingEnabled = True
        Me.SQkind.Items.AddRange(New Object() {resources.GetString("SQkind.Items"), resources.GetString("SQkind.Items1"), resources.GetString("SQkind.Items2"), resources.GetString("SQkind.Items3"), resources.GetString("SQkind.Items4"), resources.GetString("SQkind.Items5")})
        Me.SQkind.Name = "SQkind"
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.Name = "Label6"
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'Label8
        '
        resources.ApplyResources(Me.Label8, "Label8")
        Me.Label8.Name = "Label8"
        '
        'TelnetBox
        '
        Me.TelnetBox.Controls.Add(Me.Label37)
        Me.TelnetBox.Controls.Add(Me.OffCommands)
        Me.TelnetBox.Controls.Add(Me.Label43)
        Me.TelnetBox.Controls.Add(Me.OnCommands)
        Me.TelnetBox.Controls.Add(Me.Label55)
        Me.TelnetBox.Controls.Add(Me.Button1)
        Me.TelnetBox.Controls.Add(Me.TelnetConnectionsList)
        Me.TelnetBox.Controls.Add(Me.Label56)
        Me.TelnetBox.Controls.Add(Me.Label57)
        resources.ApplyResources(Me.TelnetBox, "TelnetBox")
        Me.TelnetBox.Name = "TelnetBox"
        Me.TelnetBox.TabStop = False
        '
        'Label37
        '
        resources.ApplyResources(Me.Label37, "Label37")
        Me.Label37.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Label37.ForeColor = System.Drawing.Color.Blue
        Me.Label37.Name = "Label37"
        '
        'OffCommands
        '
        Me.OffCommands.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.OffCommands, "OffCommands")
        Me.OffCommands.Name = "OffCommands"
        '
        'Label43
        '
        resources.ApplyResources(Me.Label43, "Label43")
        Me.Label43.Name = "Label43"
        '
        'OnCommands
        '
        Me.OnCommands.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.OnCommands, "OnCommands")
        Me.OnCommands.Name = "OnCommands"
        '
        'Label55
        '
        resources.ApplyResources(Me.Label55, "Label55")
        Me.Label55.Name = "Label55"
        '
        'TelnetConnectionsList
        '
        Me.TelnetConnectionsList.Cursor = System.Windows.Forms.Cursors.Hand
        Me.TelnetConnectionsList.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TelnetConnectionsList.FormattingEnabled = True
        Me.TelnetConnectionsList.Items.AddRange(New Object() {resources.GetString("TelnetConnectionsList.Items"), resources.GetString("TelnetConnectionsList.Items1")})
        resources.ApplyResources(Me.TelnetConnectionsList, "TelnetConnectionsList")
        Me.TelnetConnectionsList.Name = "TelnetConnectionsList"
        '
        'Label56
        '
        resources.ApplyResources(Me.Label56, "Label56")
        Me.Label56.Name = "Label56"
        '
        'Label57
        '
        resources.ApplyResources(Me.Label57, "Label57")
        Me.Label57.Name = "Label57"
        '
        'UseTelnet
        '
        resources.ApplyResources(Me.UseTelnet, "UseTelnet")
        Me.UseTelnet.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseTelnet.Name = "UseTelnet"
        Me.UseTelnet.UseVisualStyleBackColor = True
        '
        'GroupBox10
        '
        Me.GroupBox10.Controls.Add(Me.GroupBox11)
        Me.GroupBox10.Controls.Add(Me.AbsoluteSpeedType)
        Me.GroupBox10.Controls.Add(Me.AbsoluteSpeedProz)
        Me.GroupBox10.Controls.Add(Me.Label7)
        Me.GroupBox10.Controls.Add(Me.TotalSpeedProz)
        Me.GroupBox10.Controls.Add(Me.TotalSpeed)
        Me.GroupBox10.Controls.Add(Me.AbsoluteSpeed)
        resources.ApplyResources(Me.GroupBox10, "GroupBox10")
        Me.GroupBox10.Name = "GroupBox10"
        Me.GroupBox10.TabStop = False
        '
        'GroupBox11
        '
        Me.GroupBox11.Controls.Add(Me.Panel1)
        Me.GroupBox11.Controls.Add(Me.LimitsOnOFF)
        resources.ApplyResources(Me.GroupBox11, "GroupBox11")
        Me.GroupBox11.Name = "GroupBox11"
        Me.GroupBox11.TabStop = False
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.ToolStrip1)
        Me.Panel1.Controls.Add(Me.SpeedPanel)
        Me.Panel1.Controls.Add(Me.TimeList)
        Me.Panel1.Controls.Add(Me.TimeCheck)
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.Name = "Panel1"
        '
        'ToolStrip1
        '
        resources.ApplyResources(Me.ToolStrip1, "ToolStrip1")
        Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton1, Me.ToolStripButton2, Me.ToolStripButton3})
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
        'SpeedPanel
        '
        Me.SpeedPanel.Controls.Add(Me.Button6)
        Me.SpeedPanel.Controls.Add(Me.Button5)
        Me.SpeedPanel.Controls.Add(Me.TxText)
        Me.SpeedPanel.Controls.Add(Me.RxText)
        Me.SpeedPanel.Controls.Add(Me.Label27)
        Me.SpeedPanel.Controls.Add(Me.Label26)
        resources.ApplyResources(Me.SpeedPanel, "SpeedPanel")
        Me.SpeedPanel.Name = "SpeedPanel"
        '
        'Label27
        '
        resources.ApplyResources(Me.Label27, "Label27")
        Me.Label27.Name = "Label27"
        '
        'Label26
        '
        resources.ApplyResources(Me.Label26, "Label26")
        Me.Label26.Name = "Label26"
        '
        'TimeList
        '
        Me.TimeList.AccessibleRole = System.Windows.Forms.AccessibleRole.None
        resources.ApplyResources(Me.TimeList, "TimeList")
        Me.TimeList.BackColor = System.Drawing.Color.White
        Me.TimeList.CausesValidation = False
        Me.TimeList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader3, Me.ColumnHeader4, Me.ColumnHeader7, Me.ColumnHeader6})
        Me.TimeList.ContextMenuStrip = Me.TimeContext
        Me.TimeList.ForeColor = System.Drawing.Color.Black
        Me.TimeList.FullRowSelect = True
        Me.TimeList.GridLines = True
        Me.TimeList.Groups.AddRange(New System.Windows.Forms.ListViewGroup() {New System.Windows.Forms.ListViewGroup(""), New System.Windows.Forms.ListViewGroup(""), New System.Windows.Forms.ListViewGroup(""), New System.Windows.Forms.ListViewGroup(""), New System.Windows.Forms.ListViewGroup(""), New System.Windows.Forms.ListViewGroup(""), New System.Windows.Forms.ListViewGroup("")})
        Me.TimeList.HideSelection = False
        Me.TimeList.Name = "TimeList"
        Me.TimeList.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.TimeList.UseCompatibleStateImageBehavior = False
        Me.TimeList.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader3
        '
        resources.ApplyResources(Me.ColumnHeader3, "ColumnHeader3")
        '
        'ColumnHeader4
        '
        resources.ApplyResources(Me.ColumnHeader4, "ColumnHeader4")
        '
        'ColumnHeader7
        '
        resources.ApplyResources(Me.ColumnHeader7, "ColumnHeader7")
        '
        'ColumnHeader6
        '
        resources.ApplyResources(Me.ColumnHeader6, "ColumnHeader6")
        '
        'TimeContext
        '
        Me.TimeContext.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ДобавитьИнтервалToolStripMenuItem, Me.УдалитьИнтервалToolStripMenuItem, Me.ToolStripMenuItem1, Me.ОграниченияСкоростиToolStripMenuItem})
        Me.TimeContext.Name = "TimeContext"
        resources.ApplyResources(Me.TimeContext, "TimeContext")
        '
        'ДобавитьИнтервалToolStripMenuItem
        '
        Me.ДобавитьИнтервалToolStripMenuItem.Image = My.Resources.Resources.edit_add
        Me.ДобавитьИнтервалToolStripMenuItem.Name = "ДобавитьИнтервалToolStripMenuItem"
        resources.ApplyResources(Me.ДобавитьИнтервалToolStripMenuItem, "ДобавитьИнтервалToolStripMenuItem")
        '
        'УдалитьИнтервалToolStripMenuItem
        '
        Me.УдалитьИнтервалToolStripMenuItem.Image = My.Resources.Resources.edit_remove
        Me.УдалитьИнтервалToolStripMenuItem.Name = "УдалитьИнтервалToolStripMenuItem"
        resources.ApplyResources(Me.УдалитьИнтервалToolStripMenuItem, "УдалитьИнтервалToolStripMenuItem")
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        resources.ApplyResources(Me.ToolStripMenuItem1, "ToolStripMenuItem1")
        '
        'ОграниченияСкоростиToolStripMenuItem
        '
        resources.ApplyResources(Me.ОграниченияСкоростиToolStripMenuItem, "ОграниченияСкоростиToolStripMenuItem")
        Me.ОграниченияСкоростиToolStripMenuItem.Image = My.Resources.Resources.edit9
        Me.ОграниченияСкоростиToolStripMenuItem.Name = "ОграниченияСкоростиToolStripMenuItem"
        '
        'LimitsOnOFF
        '
        resources.ApplyResources(Me.LimitsOnOFF, "LimitsOnOFF")
        Me.LimitsOnOFF.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LimitsOnOFF.Name = "LimitsOnOFF"
        Me.LimitsOnOFF.UseVisualStyleBackColor = True
        '
        'AbsoluteSpeedType
        '
        Me.AbsoluteSpeedType.Cursor = System.Windows.Forms.Cursors.Hand
        Me.AbsoluteSpeedType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.AbsoluteSpeedType, "AbsoluteSpeedType")
        Me.AbsoluteSpeedType.FormattingEnabled = True
        Me.AbsoluteSpeedType.Items.AddRange(New Object() {resources.GetString("AbsoluteSpeedType.Items"), resources.GetString("AbsoluteSpeedType.Items1")})
        Me.AbsoluteSpeedType.Name = "AbsoluteSpeedType"
        '
        'Label7
        '
        resources.ApplyResources(Me.Label7, "Label7")
        Me.Label7.Name = "Label7"
        '
        'ScriptBox
        '
        Me.ScriptBox.Controls.Add(Me.Label36)
        Me.ScriptBox.Controls.Add(Me.ScriptsList2)
        Me.ScriptBox.Controls.Add(Me.Label68)
        Me.ScriptBox.Controls.Add(Me.AddScript2)
        Me.ScriptBox.Controls.Add(Me.ScriptsList1)
        Me.ScriptBox.Controls.Add(Me.Label67)
        resources.ApplyResources(Me.ScriptBox, "ScriptBox")
        Me.ScriptBox.Name = "ScriptBox"
        Me.ScriptBox.TabStop = False
        '
        'Label36
        '
        resources.ApplyResources(Me.Label36, "Label36")
        Me.Label36.Name = "Label36"
        '
        'ScriptsList2
        '
        resources.ApplyResources(Me.ScriptsList2, "ScriptsList2")
        Me.ScriptsList2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ScriptsList2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ScriptsList2.FormattingEnabled = True
        Me.ScriptsList2.Name = "ScriptsList2"
        '
        'Label68
        '
        resources.ApplyResources(Me.Label68, "Label68")
        Me.Label68.Name = "Label68"
        '
        'AddScript2
        '
        resources.ApplyResources(Me.AddScript2, "AddScript2")
        Me.AddScript2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.AddScript2.Image = My.Resources.Resources.edit_add_12
        Me.AddScript2.Name = "AddScript2"
        Me.AddScript2.UseVisualStyleBackColor = True
        '
        'ScriptsList1
        '
        resources.ApplyResources(Me.ScriptsList1, "ScriptsList1")
        Me.ScriptsList1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ScriptsList1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ScriptsList1.FormattingEnabled = True
        Me.ScriptsList1.Name = "ScriptsList1"
        '
        'Label67
        '
        resources.ApplyResources(Me.Label67, "Label67")
        Me.Label67.Name = "Label67"
        '
        'UseScript
        '
        resources.ApplyResources(Me.UseScript, "UseScript")
        Me.UseScript.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseScript.Name = "UseScript"
        Me.UseScript.UseVisualStyleBackColor = True
        '
        'TabControl1
        '
        resources.ApplyResources(Me.TabControl1, "TabControl1")
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage4)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage5)
        Me.TabControl1.Controls.Add(Me.TabPage6)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.TabPanel1)
        resources.ApplyResources(Me.TabPage1, "TabPage1")
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'TabPanel1
        '
        Me.TabPanel1.Controls.Add(Me.GroupBox12)
        Me.TabPanel1.Controls.Add(Me.GroupBox5)
        Me.TabPanel1.Controls.Add(Me.GroupBox4)
        Me.TabPanel1.Controls.Add(Me.Label1)
        Me.TabPanel1.Controls.Add(Me.NameText)
        Me.TabPanel1.Controls.Add(Me.GroupBox7)
        Me.TabPanel1.Controls.Add(Me.GroupBox8)
        Me.TabPanel1.Controls.Add(Me.GroupBox3)
        resources.ApplyResources(Me.TabPanel1, "TabPanel1")
        Me.TabPanel1.Name = "TabPanel1"
        '
        'GroupBox12
        '
        Me.GroupBox12.Controls.Add(Me.MastersList)
        Me.GroupBox12.Controls.Add(Me.Label39)
        resources.ApplyResources(Me.GroupBox12, "GroupBox12")
        Me.GroupBox12.Name = "GroupBox12"
        Me.GroupBox12.TabStop = False
        '
        'Label39
        '
        resources.ApplyResources(Me.Label39, "Label39")
        Me.Label39.Name = "Label39"
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.InfoLabel2)
        Me.GroupBox5.Controls.Add(Me.InfoLabel)
        Me.GroupBox5.Controls.Add(Me.Button3)
        Me.GroupBox5.Controls.Add(Me.Button2)
        resources.ApplyResources(Me.GroupBox5, "GroupBox5")
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.TabStop = False
        '
        'InfoLabel2
        '
        resources.ApplyResources(Me.InfoLabel2, "InfoLabel2")
        Me.InfoLabel2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(75, Byte), Integer), CType(CType(75, Byte), Integer), CType(CType(75, Byte), Integer))
        Me.InfoLabel2.Name = "InfoLabel2"
        '
        'InfoLabel
        '
        resources.ApplyResources(Me.InfoLabel, "InfoLabel")
        Me.InfoLabel.ForeColor = System.Drawing.Color.FromArgb(CType(CType(75, Byte), Integer), CType(CType(75, Byte), Integer), CType(CType(75, Byte), Integer))
        Me.InfoLabel.Name = "InfoLabel"
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.TabPanel2)
        resources.ApplyResources(Me.TabPage4, "TabPage4")
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'TabPanel2
        '
        Me.TabPanel2.Controls.Add(Me.GroupBox10)
        resources.ApplyResources(Me.TabPanel2, "TabPanel2")
        Me.TabPanel2.Name = "TabPanel2"
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.TabPanel3)
        resources.ApplyResources(Me.TabPage2, "TabPage2")
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'TabPanel3
        '
        Me.TabPanel3.Controls.Add(Me.AutoAdd)
        Me.TabPanel3.Controls.Add(Me.UseScript)
        Me.TabPanel3.Controls.Add(Me.UseTelnet)
        Me.TabPanel3.Controls.Add(Me.ScriptBox)
        Me.TabPanel3.Controls.Add(Me.TelnetBox)
        Me.TabPanel3.Controls.Add(Me.GroupBox2)
        resources.ApplyResources(Me.TabPanel3, "TabPanel3")
        Me.TabPanel3.Name = "TabPanel3"
        '
        'TabPage5
        '
        Me.TabPage5.Controls.Add(Me.TabPanel4)
        Me.TabPage5.Controls.Add(Me.LinkedModulbank)
        Me.TabPage5.Controls.Add(Me.Label35)
        Me.TabPage5.Controls.Add(Me.Button22)
        resources.ApplyResources(Me.TabPage5, "TabPage5")
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.UseVisualStyleBackColor = True
        '
        'TabPanel4
        '
        Me.TabPanel4.Controls.Add(Me.TabControl2)
        resources.ApplyResources(Me.TabPanel4, "TabPanel4")
        Me.TabPanel4.Name = "TabPanel4"
        '
        'TabControl2
        '
        Me.TabControl2.Controls.Add(Me.TabPage7)
        Me.TabControl2.Controls.Add(Me.TabPage8)
        resources.ApplyResources(Me.TabControl2, "TabControl2")
        Me.TabControl2.Name = "TabControl2"
        Me.TabControl2.SelectedIndex = 0
        '
        'TabPage7
        '
        Me.TabPage7.Controls.Add(Me.PayPanel)
        Me.TabPage7.Controls.Add(Me.Label20)
        Me.TabPage7.Controls.Add(Me.LinkedQiwiBOX)
        resources.ApplyResources(Me.TabPage7, "TabPage7")
        Me.TabPage7.Name = "TabPage7"
        Me.TabPage7.UseVisualStyleBackColor = True
        '
        'PayPanel
        '
        Me.PayPanel.Controls.Add(Me.Button34)
        Me.PayPanel.Controls.Add(Me.LinkedOzon)
        Me.PayPanel.Controls.Add(Me.Label53)
        Me.PayPanel.Controls.Add(Me.Button33)
        Me.PayPanel.Controls.Add(Me.LinkedPrivat24)
        Me.PayPanel.Controls.Add(Me.Label52)
        Me.PayPanel.Controls.Add(Me.Button32)
        Me.PayPanel.Controls.Add(Me.LinkedCryptoCloud)
        Me.PayPanel.Controls.Add(Me.Label51)
        Me.PayPanel.Controls.Add(Me.Button31)
        Me.PayPanel.Controls.Add(Me.LinkedSelfWork)
        Me.PayPanel.Controls.Add(Me.Label50)
        Me.PayPanel.Controls.Add(Me.Label8)
        Me.PayPanel.Controls.Add(Me.Button28)
        Me.PayPanel.Controls.Add(Me.Label4)
        Me.PayPanel.Controls.Add(Me.LinkedPayKeeper)
        Me.PayPanel.Controls.Add(Me.LinkedLiqpay)
        Me.PayPanel.Controls.Add(Me.Label46)
        Me.PayPanel.Controls.Add(Me.LinkedYandex)
        Me.PayPanel.Controls.Add(Me.Button27)
        Me.PayPanel.Controls.Add(Me.GroupsManagerStart)
        Me.PayPanel.Controls.Add(Me.LinkedPayAnyway)
        Me.PayPanel.Controls.Add(Me.Button4)
        Me.PayPanel.Controls.Add(Me.Label45)
        Me.PayPanel.Controls.Add(Me.Label13)
        Me.PayPanel.Controls.Add(Me.Button26)
        Me.PayPanel.Controls.Add(Me.LinkedPayeer)
        Me.PayPanel.Controls.Add(Me.LinkedAlphabank)
        Me.PayPanel.Controls.Add(Me.Button7)
        Me.PayPanel.Controls.Add(Me.Label44)
        Me.PayPanel.Controls.Add(Me.Label14)
        Me.PayPanel.Controls.Add(Me.Button25)
        Me.PayPanel.Controls.Add(Me.LinkedOnpay)
        Me.PayPanel.Controls.Add(Me.LinkedPSB)
        Me.PayPanel.Controls.Add(Me.Button8)
        Me.PayPanel.Controls.Add(Me.Label42)
        Me.PayPanel.Controls.Add(Me.Label16)
        Me.PayPanel.Controls.Add(Me.Button24)
        Me.PayPanel.Controls.Add(Me.LinkedVivaWallet)
        Me.PayPanel.Controls.Add(Me.LinkedRNKB)
        Me.PayPanel.Controls.Add(Me.Button9)
        Me.PayPanel.Controls.Add(Me.Label40)
        Me.PayPanel.Controls.Add(Me.Label17)
        Me.PayPanel.Controls.Add(Me.LinkedYaKassa)
        Me.PayPanel.Controls.Add(Me.Button10)
        Me.PayPanel.Controls.Add(Me.Label18)
        Me.PayPanel.Controls.Add(Me.Button21)
        Me.PayPanel.Controls.Add(Me.LinkedSberbank)
        Me.PayPanel.Controls.Add(Me.LinkedPayHUB)
        Me.PayPanel.Controls.Add(Me.Button11)
        Me.PayPanel.Controls.Add(Me.Label34)
        Me.PayPanel.Controls.Add(Me.Label19)
        Me.PayPanel.Controls.Add(Me.Button20)
        Me.PayPanel.Controls.Add(Me.LinkedTinkoff)
        Me.PayPanel.Controls.Add(Me.LinkedPayMe)
        Me.PayPanel.Controls.Add(Me.Button12)
        Me.PayPanel.Controls.Add(Me.Label33)
        Me.PayPanel.Controls.Add(Me.Button18)
        Me.PayPanel.Controls.Add(Me.linkediPayUA)
        Me.PayPanel.Controls.Add(Me.Label21)
        Me.PayPanel.Controls.Add(Me.Label31)
        Me.PayPanel.Controls.Add(Me.LinkedPayPlug)
        Me.PayPanel.Controls.Add(Me.Button17)
        Me.PayPanel.Controls.Add(Me.Button13)
        Me.PayPanel.Controls.Add(Me.LinkedClickUZ)
        Me.PayPanel.Controls.Add(Me.Label22)
        Me.PayPanel.Controls.Add(Me.Label30)
        Me.PayPanel.Controls.Add(Me.LinkedROBOKASSA)
        Me.PayPanel.Controls.Add(Me.Button14)
        Me.PayPanel.Controls.Add(Me.Button15)
        Me.PayPanel.Controls.Add(Me.Label24)
        Me.PayPanel.Controls.Add(Me.LinkedProdamus)
        resources.ApplyResources(Me.PayPanel, "PayPanel")
        Me.PayPanel.Name = "PayPanel"
        '
        'Label53
        '
        resources.ApplyResources(Me.Label53, "Label53")
        Me.Label53.Name = "Label53"
        '
        'Label52
        '
        resources.ApplyResources(Me.Label52, "Label52")
        Me.Label52.Name = "Label52"
        '
        'Label51
        '
        resources.ApplyResources(Me.Label51, "Label51")
        Me.Label51.Name = "Label51"
        '
        'Label50
        '
        resources.ApplyResources(Me.Label50, "Label50")
        Me.Label50.Name = "Label50"
        '
        'Label46
        '
        resources.ApplyResources(Me.Label46, "Label46")
        Me.Label46.Name = "Label46"
        '
        'Label45
        '
        resources.ApplyResources(Me.Label45, "Label45")
        Me.Label45.Name = "Label45"
        '
        'Label13
        '
        resources.ApplyResources(Me.Label13, "Label13")
        Me.Label13.Name = "Label13"
        '
        'Label44
        '
        resources.ApplyResources(Me.Label44, "Label44")
        Me.Label44.Name = "Label44"
        '
        'Label14
        '
        resources.ApplyResources(Me.Label14, "Label14")
        Me.Label14.Name = "Label14"
        '
        'Label42
        '
        resources.ApplyResources(Me.Label42, "Label42")
        Me.Label42.Name = "Label42"
        '
        'Label16
        '
        resources.ApplyResources(Me.Label16, "Label16")
        Me.Label16.Name = "Label16"
        '
        'Label40
        '
        resources.ApplyResources(Me.Label40, "Label40")
        Me.Label40.Name = "Label40"
        '
        'Label17
        '
        resources.ApplyResources(Me.Label17, "Label17")
        Me.Label17.Name = "Label17"
        '
        'Label18
        '
        resources.ApplyResources(Me.Label18, "Label18")
        Me.Label18.Name = "Label18"
        '
        'Label34
        '
        resources.ApplyResources(Me.Label34, "Label34")
        Me.Label34.Name = "Label34"
        '
        'Label19
        '
        resources.ApplyResources(Me.Label19, "Label19")
        Me.Label19.Name = "Label19"
        '
        'Label33
        '
        resources.ApplyResources(Me.Label33, "Label33")
        Me.Label33.Name = "Label33"
        '
        'Label21
        '
        resources.ApplyResources(Me.Label21, "Label21")
        Me.Label21.Name = "Label21"
        '
        'Label31
        '
        resources.ApplyResources(Me.Label31, "Label31")
        Me.Label31.Name = "Label31"
        '
        'Label22
        '
        resources.ApplyResources(Me.Label22, "Label22")
        Me.Label22.Name = "Label22"
        '
        'Label30
        '
        resources.ApplyResources(Me.Label30, "Label30")
        Me.Label30.Name = "Label30"
        '
        'Label24
        '
        resources.ApplyResources(Me.Label24, "Label24")
        Me.Label24.Name = "Label24"
        '
        'Label20
        '
        resources.ApplyResources(Me.Label20, "Label20")
        Me.Label20.Name = "Label20"
        '
        'LinkedQiwiBOX
        '
        Me.LinkedQiwiBOX.BackColor = System.Drawing.Color.White
        Me.LinkedQiwiBOX.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LinkedQiwiBOX.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.LinkedQiwiBOX.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.LinkedQiwiBOX, "LinkedQiwiBOX")
        Me.LinkedQiwiBOX.Name = "LinkedQiwiBOX"
        '
        'TabPage8
        '
        Me.TabPage8.Controls.Add(Me.ReceiptPanel)
        resources.ApplyResources(Me.TabPage8, "TabPage8")
        Me.TabPage8.Name = "TabPage8"
        Me.TabPage8.UseVisualStyleBackColor = True
        '
        'ReceiptPanel
        '
        Me.ReceiptPanel.Controls.Add(Me.Button35)
        Me.ReceiptPanel.Controls.Add(Me.LinkedModulKassa)
        Me.ReceiptPanel.Controls.Add(Me.Label54)
        Me.ReceiptPanel.Controls.Add(Me.Button30)
        Me.ReceiptPanel.Controls.Add(Me.LinkedGreeceGov)
        Me.ReceiptPanel.Controls.Add(Me.Label48)
        Me.ReceiptPanel.Controls.Add(Me.Button29)
        Me.ReceiptPanel.Controls.Add(Me.LinkedKITterminalFA)
        Me.ReceiptPanel.Controls.Add(Me.Label47)
        Me.ReceiptPanel.Controls.Add(Me.Button23)
        Me.ReceiptPanel.Controls.Add(Me.Label25)
        Me.ReceiptPanel.Controls.Add(Me.LinkedKITonline)
        Me.ReceiptPanel.Controls.Add(Me.LinkedBusinessRU)
        Me.ReceiptPanel.Controls.Add(Me.Label38)
        Me.ReceiptPanel.Controls.Add(Me.Button16)
        Me.ReceiptPanel.Controls.Add(Me.Button19)
        Me.ReceiptPanel.Controls.Add(Me.Label32)
        Me.ReceiptPanel.Controls.Add(Me.LinkedInitPRO)
        resources.ApplyResources(Me.ReceiptPanel, "ReceiptPanel")
        Me.ReceiptPanel.Name = "ReceiptPanel"
        '
        'Label54
        '
        resources.ApplyResources(Me.Label54, "Label54")
        Me.Label54.Name = "Label54"
        '
        'Label48
        '
        resources.ApplyResources(Me.Label48, "Label48")
        Me.Label48.Name = "Label48"
        '
        'Label47
        '
        resources.ApplyResources(Me.Label47, "Label47")
        Me.Label47.Name = "Label47"
        '
        'Label25
        '
        resources.ApplyResources(Me.Label25, "Label25")
        Me.Label25.Name = "Label25"
        '
        'Label38
        '
        resources.ApplyResources(Me.Label38, "Label38")
        Me.Label38.Name = "Label38"
        '
        'Label32
        '
        resources.ApplyResources(Me.Label32, "Label32")
        Me.Label32.Name = "Label32"
        '
        'Label35
        '
        resources.ApplyResources(Me.Label35, "Label35")
        Me.Label35.Name = "Label35"
        '
        'TabPage6
        '
        Me.TabPage6.Controls.Add(Me.ToolStrip4)
        Me.TabPage6.Controls.Add(Me.TabPanel6)
        resources.ApplyResources(Me.TabPage6, "TabPage6")
        Me.TabPage6.Name = "TabPage6"
        Me.TabPage6.UseVisualStyleBackColor = True
        '
        'ToolStrip4
        '
        resources.ApplyResources(Me.ToolStrip4, "ToolStrip4")
        Me.ToolStrip4.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip4.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton10, Me.ToolStripButton11, Me.ToolStripButton12})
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
        'TabPanel6
        '
        Me.TabPanel6.Controls.Add(Me.GroupBox6)
        resources.ApplyResources(Me.TabPanel6, "TabPanel6")
        Me.TabPanel6.Name = "TabPanel6"
        '
        'GroupBox6
        '
        resources.ApplyResources(Me.GroupBox6, "GroupBox6")
        Me.GroupBox6.Controls.Add(Me.RADIUS_Attributes_List)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.TabStop = False
        '
        'RADIUS_Attributes_List
        '
        resources.ApplyResources(Me.RADIUS_Attributes_List, "RADIUS_Attributes_List")
        Me.RADIUS_Attributes_List.AutoArrange = False
        Me.RADIUS_Attributes_List.CausesValidation = False
        Me.RADIUS_Attributes_List.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader5, Me.ColumnHeader8, Me.ColumnHeader9})
        Me.RADIUS_Attributes_List.ContextMenuStrip = Me.ContextMenuStrip3
        Me.RADIUS_Attributes_List.FullRowSelect = True
        Me.RADIUS_Attributes_List.GridLines = True
        Me.RADIUS_Attributes_List.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.RADIUS_Attributes_List.HideSelection = False
        Me.RADIUS_Attributes_List.Name = "RADIUS_Attributes_List"
        Me.RADIUS_Attributes_List.ShowGroups = False
        Me.RADIUS_Attributes_List.ShowItemToolTips = True
        Me.RADIUS_Attributes_List.UseCompatibleStateImageBehavior = False
        Me.RADIUS_Attributes_List.View = System.Windows.Forms.View.Details
        Me.RADIUS_Attributes_List.VirtualMode = True
        '
        'ColumnHeader5
        '
        resources.ApplyResources(Me.ColumnHeader5, "ColumnHeader5")
        '
        'ColumnHeader8
        '
        resources.ApplyResources(Me.ColumnHeader8, "ColumnHeader8")
        '
        'ColumnHeader9
        '
        resources.ApplyResources(Me.ColumnHeader9, "ColumnHeader9")
        '
        'ContextMenuStrip3
        '
        Me.ContextMenuStrip3.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem3, Me.ToolStripMenuItem4, Me.ToolStripSeparator1, Me.ToolStripMenuItem5})
        Me.ContextMenuStrip3.Name = "ContextMenuStrip2"
        resources.ApplyResources(Me.ContextMenuStrip3, "ContextMenuStrip3")
        '
        'ToolStripMenuItem3
        '
        Me.ToolStripMenuItem3.Image = My.Resources.Resources.edit_add
        Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
        resources.ApplyResources(Me.ToolStripMenuItem3, "ToolStripMenuItem3")
        '
        'ToolStripMenuItem4
        '
        resources.ApplyResources(Me.ToolStripMenuItem4, "ToolStripMenuItem4")
        Me.ToolStripMenuItem4.Image = My.Resources.Resources.edit9
        Me.ToolStripMenuItem4.Name = "ToolStripMenuItem4"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        resources.ApplyResources(Me.ToolStripSeparator1, "ToolStripSeparator1")
        '
        'ToolStripMenuItem5
        '
        Me.ToolStripMenuItem5.Image = My.Resources.Resources.edit_remove
        Me.ToolStripMenuItem5.Name = "ToolStripMenuItem5"
        resources.ApplyResources(Me.ToolStripMenuItem5, "ToolStripMenuItem5")
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.TabPanel5)
        resources.ApplyResources(Me.TabPage3, "TabPage3")
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'TabPanel5
        '
        Me.TabPanel5.Controls.Add(Me.GroupBox9)
        Me.TabPanel5.Controls.Add(Me.GroupBox1)
        resources.ApplyResources(Me.TabPanel5, "TabPanel5")
        Me.TabPanel5.Name = "TabPanel5"
        '
        'MainPanel
        '
        Me.MainPanel.Controls.Add(Me.TabControl1)
        resources.ApplyResources(Me.MainPanel, "MainPanel")
        Me.MainPanel.Name = "MainPanel"
        '
        'ImageList2
        '
        Me.ImageList2.ImageStream = CType(resources.GetObject("ImageList2.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList2.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList2.Images.SetKeyName(0, "modem1_2801.png")
        '
        'AddUserGroup
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.CancelButton = Me.CButton
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.OkButtonMain)
        Me.Controls.Add(Me.CButton)
        Me.Controls.Add(Me.MainPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AddUserGroup"
        Me.GroupBox2.ResumeLayout(False)
        Me.AutoAddPanel.ResumeLayout(False)
        Me.AutoAddPanel.PerformLayout()
        Me.DownPanel.ResumeLayout(False)
        Me.DownPanel.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ToolStrip2.ResumeLayout(False)
        Me.ToolStrip2.PerformLayout()
        Me.IPContext.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.GroupBox7.ResumeLayout(False)
        Me.GroupBox7.PerformLayout()
        Me.GroupBox8.ResumeLayout(False)
        Me.GroupBox8.PerformLayout()
        Me.GroupBox9.ResumeLayout(False)
        Me.GroupBox9.PerformLayout()
        Me.TelnetBox.ResumeLayout(False)
        Me.TelnetBox.PerformLayout()
        Me.GroupBox10.ResumeLayout(False)
        Me.GroupBox10.PerformLayout()
        Me.GroupBox11.ResumeLayout(False)
        Me.GroupBox11.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.SpeedPanel.ResumeLayout(False)
        Me.SpeedPanel.PerformLayout()
        Me.TimeContext.ResumeLayout(False)
        Me.ScriptBox.ResumeLayout(False)
        Me.ScriptBox.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPanel1.ResumeLayout(False)
        Me.TabPanel1.PerformLayout()
        Me.GroupBox12.ResumeLayout(False)
        Me.GroupBox12.PerformLayout()
        Me.GroupBox5.ResumeLayout(False)
        Me.TabPage4.ResumeLayout(False)
        Me.TabPanel2.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.TabPanel3.ResumeLayout(False)
        Me.TabPanel3.PerformLayout()
        Me.TabPage5.ResumeLayout(False)
        Me.TabPage5.PerformLayout()
        Me.TabPanel4.ResumeLayout(False)
        Me.TabControl2.ResumeLayout(False)
        Me.TabPage7.ResumeLayout(False)
        Me.TabPage7.PerformLayout()
        Me.PayPanel.ResumeLayout(False)
        Me.PayPanel.PerformLayout()
        Me.TabPage8.ResumeLayout(False)
        Me.ReceiptPanel.ResumeLayout(False)
        Me.ReceiptPanel.PerformLayout()
        Me.TabPage6.ResumeLayout(False)
        Me.TabPage6.PerformLayout()
        Me.ToolStrip4.ResumeLayout(False)
        Me.ToolStrip4.PerformLayout()
        Me.TabPanel6.ResumeLayout(False)
        Me.GroupBox6.ResumeLayout(False)
        Me.ContextMenuStrip3.ResumeLayout(False)
        Me.TabPage3.ResumeLayout(False)
        Me.TabPanel5.ResumeLayout(False)
        Me.MainPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
