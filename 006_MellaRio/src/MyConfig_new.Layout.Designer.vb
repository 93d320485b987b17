Imports System.Resources
Partial Class MyConfig_new
     Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MyConfig_new))
        Me.CButton = New System.Windows.Forms.Button()
        Me.OKButton = New System.Windows.Forms.Button()
        Me.MySQLserver = New System.Windows.Forms.TextBox()
        Me.MySQL_Port = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.UseOhterMySQL_NetFlow = New System.Windows.Forms.CheckBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.MySQLserver2 = New System.Windows.Forms.TextBox()
        Me.MySQL_Port2 = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.KashiersButton = New System.Windows.Forms.Button()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.TabPanel1 = New System.Windows.Forms.Panel()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.PaySite = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.WriteLogs = New System.Windows.Forms.CheckBox()
        Me.Button8 = New System.Windows.Forms.Button()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.TabPanel2 = New System.Windows.Forms.Panel()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.Button17 = New System.Windows.Forms.Button()
        Me.Button15 = New System.Windows.Forms.Button()
        Me.ActPanel = New System.Windows.Forms.Panel()
        Me.Label43 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Button10 = New System.Windows.Forms.Button()
        Me.Button14 = New System.Windows.Forms.Button()
        Me.Button12 = New System.Windows.Forms.Button()
        Me.Button11 = New System.Windows.Forms.Button()
        Me.Button5 = New System.Windows.Forms.Button()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.AgentButton = New System.Windows.Forms.Button()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.AIassist = New System.Windows.Forms.Button()
        Me.Button16 = New System.Windows.Forms.Button()
        Me.PortPanel2 = New System.Windows.Forms.Panel()
        Me.PHP_API_Check = New System.Windows.Forms.CheckBox()
        Me.PHP_API_Port = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.ActionLogsBTN = New System.Windows.Forms.Button()
        Me.Button6 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.PortPanel = New System.Windows.Forms.Panel()
        Me.MikroREMOTE_Port = New System.Windows.Forms.TextBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.Button13 = New System.Windows.Forms.Button()
        Me.Button9 = New System.Windows.Forms.Button()
        Me.Button21 = New System.Windows.Forms.Button()
        Me.Button42 = New System.Windows.Forms.Button()
        Me.WebCapButton = New System.Windows.Forms.Button()
        Me.FinanceButton = New System.Windows.Forms.Button()
        Me.PoolsButton = New System.Windows.Forms.Button()
        Me.TiksButton = New System.Windows.Forms.Button()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.LabelUptime = New System.Windows.Forms.Label()
        Me.LabelUpdates = New System.Windows.Forms.Label()
        Me.LabelVersion = New System.Windows.Forms.Label()
        Me.LabelCopyright = New System.Windows.Forms.Label()
        Me.LabelCompanyName = New System.Windows.Forms.Label()
        Me.TextBoxDescription = New System.Windows.Forms.TextBox()
        Me.LabelProductName = New System.Windows.Forms.Label()
        Me.LogoPictureBox = New System.Windows.Forms.PictureBox()
        Me.HidePassCheck = New System.Windows.Forms.CheckBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.UseAutoBlock = New System.Windows.Forms.CheckBox()
        Me.SpeedInCap = New System.Windows.Forms.CheckBox()
        Me.Button7 = New System.Windows.Forms.Button()
        Me.FinanceContext = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.БонусыПриПополненииToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.СкидкиПриСвоевременнойОплатеToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ВалютаToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OnlinePaymentContext = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.PayEngineAct1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.PayEngineAct2 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripMenuItem24 = New System.Windows.Forms.ToolStripMenuItem()
        Me.СбербанкToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.СбербанкОСМПToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ТинькоффБанкToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.YandexДеньгиToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.YandexКассаToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem9 = New System.Windows.Forms.ToolStripMenuItem()
        Me.OSMP_Menu = New System.Windows.Forms.ToolStripMenuItem()
        Me.OSMPToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.QiwiBOXToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ROBOKASSAToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OnPayToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RNKB_Menu = New System.Windows.Forms.ToolStripMenuItem()
        Me.PSB_Menu = New System.Windows.Forms.ToolStripMenuItem()
        Me.GosbanksuToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ModulBankk_Menu = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem5 = New System.Windows.Forms.ToolStripMenuItem()
        Me.PayAnywayToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.КАССервисToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ЦентральнаяКассаToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.KrasplatToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PayBerry_Menu = New System.Windows.Forms.ToolStripMenuItem()
        Me.Prodamus_Menu = New System.Windows.Forms.ToolStripMenuItem()
        Me.Gorod74_Menu = New System.Windows.Forms.ToolStripMenuItem()
        Me.CityPay_pbkiosk_ru_Menu = New System.Windows.Forms.ToolStripMenuItem()
        Me.CityPaySUToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ComepayToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.СамозанятыеselfworkruToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.УкраинаToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Privat24ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LiqPayToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.iPay_ua_Menu = New System.Windows.Forms.ToolStripMenuItem()
        Me.PayHub_ua_Menu = New System.Windows.Forms.ToolStripMenuItem()
        Me.fc_sistema_ua_menu = New System.Windows.Forms.ToolStripMenuItem()
        Me.Click2Money_menu = New System.Windows.Forms.ToolStripMenuItem()
        Me.EasyPay_ua_Menu = New System.Windows.Forms.ToolStripMenuItem()
        Me.City24_ua_Menu = New System.Windows.Forms.ToolStripMenuItem()
        Me.NonStop_ua_Menu = New System.Windows.Forms.ToolStripMenuItem()
        Me.GlobalMoneyMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.АрменияToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.iDRAMMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EasyPayam_AM_Menu = New System.Windows.Forms.ToolStripMenuItem()
        Me.MobiDram_Menu = New System.Windows.Forms.ToolStripMenuItem()
        Me.TelCellToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HayPostToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.КазахстанToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Kaspi_Menu = New System.Windows.Forms.ToolStripMenuItem()
        Me.Kassa24_kz = New System.Windows.Forms.ToolStripMenuItem()
        Me.УзбекистанToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Clik_uz_Memnu = New System.Windows.Forms.ToolStripMenuItem()
        Me.Paycom_uz_Menu = New System.Windows.Forms.ToolStripMenuItem()
        Me.PaynetuzToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem12 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem13 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ТаджикистанToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DushanbeCityToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.PayvandToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem8 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ДругоеToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EmailPayToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SMSpayToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.VivaWalletToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PayeerToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PayPlugToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LugaPay_Menu = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem7 = New System.Windows.Forms.ToolStripMenuItem()
        Me.CryptoCloudplusToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem22 = New System.Windows.Forms.ToolStripMenuItem()
        Me.FiscalizeEngineAct1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.FiscalizeEngineAct2 = New System.Windows.Forms.ToolStripSeparator()
        Me.КИТИНВЕСТToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.KITonline = New System.Windows.Forms.ToolStripMenuItem()
        Me.KITterminalFA = New System.Windows.Forms.ToolStripMenuItem()
        Me.Business_ru_Menu = New System.Windows.Forms.ToolStripMenuItem()
        Me.InitPro_Menu = New System.Windows.Forms.ToolStripMenuItem()
        Me.МодульКассаToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HttpsmydatapiaadegrНалоговаяГрецииToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem6 = New System.Windows.Forms.ToolStripSeparator()
        Me.ПлатёжнаяСистемаПоумолчаниюToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ClientsContext = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.РазрешенияToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ЛоггированиеToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ДополнительноToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TVContext = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.TVEngineAct1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.TVEngineAct2 = New System.Windows.Forms.ToolStripSeparator()
        Me.HTVToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.СмотрёшкаToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TVIPMediaToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ТринитиТВToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem10 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ОмегаТВToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ProstoTVToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MegogoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.IPTVPORTALToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.WinkToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TvimeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MooviToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.СоздатьНесколькоПользователейToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SyncContext = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.SoftEngineAct1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.SoftEngineAct2 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.СинхронизацияСUserSideToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.СинхронизацияСFreeRADIUSToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.УправлениеMegafonSIMToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.СинхронизацияСZajzevToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MainPanel = New System.Windows.Forms.Panel()
        Me.ContextMenuStrip2 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuItem11 = New System.Windows.Forms.ToolStripMenuItem()
        Me.OfdataruToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.GroupBox1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPanel1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.TabPanel2.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.ActPanel.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.PortPanel2.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.PortPanel.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        CType(Me.LogoPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.FinanceContext.SuspendLayout()
        Me.OnlinePaymentContext.SuspendLayout()
        Me.ClientsContext.SuspendLayout()
        Me.TVContext.SuspendLayout()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.SyncContext.SuspendLayout()
        Me.MainPanel.SuspendLayout()
        Me.ContextMenuStrip2.SuspendLayout()
        Me.SuspendLayout()
        '
        'CButton
        '
        resources.ApplyResources(Me.CButton, "CButton")
        Me.CButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CButton.Image = Global.MellaRio.My.Resources.Resources.stock_calc_cancel
        Me.CButton.Name = "CButton"
        Me.CButton.UseVisualStyleBackColor = True
        '
        'OKButton
        '
        resources.ApplyResources(Me.OKButton, "OKButton")
        Me.OKButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.OKButton.Image = Global.MellaRio.My.Resources.Resources.stock_calc_accept
        Me.OKButton.Name = "OKButton"
        Me.OKButton.UseVisualStyleBackColor = True
        '
        'MySQLserver
        '
        Me.MySQLserver.BackColor = System.Drawing.Color.White
        Me.MySQLserver.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.MySQLserver.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.MySQLserver.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.MySQLserver, "MySQLserver")
        Me.MySQLserver.Name = "MySQLserver"
        Me.MySQLserver.TabStop = False
        '
        'MySQL_Port
        '
        Me.MySQL_Port.BackColor = System.Drawing.Color.White
        Me.MySQL_Port.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.MySQL_Port.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.MySQL_Port.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.MySQL_Port, "MySQL_Port")
        Me.MySQL_Port.Name = "MySQL_Port"
        '
        'Label10
        '
        resources.ApplyResources(Me.Label10, "Label10")
        Me.Label10.Name = "Label10"
        '
        'Label16
        '
        resources.ApplyResources(Me.Label16, "Label16")
        Me.Label16.Name = "Label16"
        '
        'Button3
        '
        Me.Button3.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button3, "Button3")
        Me.Button3.Image = Global.MellaRio.My.Resources.Resources.checkedbox2
        Me.Button3.Name = "Button3"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.UseOhterMySQL_NetFlow)
        Me.GroupBox1.Controls.Add(Me.Panel1)
        Me.GroupBox1.Controls.Add(Me.MySQLserver)
        Me.GroupBox1.Controls.Add(Me.MySQL_Port)
        Me.GroupBox1.Controls.Add(Me.Label10)
        Me.GroupBox1.Controls.Add(Me.Label16)
        Me.GroupBox1.Controls.Add(Me.Button3)
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        '
        'UseOhterMySQL_NetFlow
        '
        resources.ApplyResources(Me.UseOhterMySQL_NetFlow, "UseOhterMySQL_NetFlow")
        Me.UseOhterMySQL_NetFlow.Checked = True
        Me.UseOhterMySQL_NetFlow.CheckState = System.Windows.Forms.CheckState.Checked
        Me.UseOhterMySQL_NetFlow.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseOhterMySQL_NetFlow.Name = "UseOhterMySQL_NetFlow"
        Me.UseOhterMySQL_NetFlow.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.MySQLserver2)
        Me.Panel1.Controls.Add(Me.MySQL_Port2)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.Button1)
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.Name = "Panel1"
        '
        'MySQLserver2
        '
        Me.MySQLserver2.BackColor = System.Drawing.Color.White
        Me.MySQLserver2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.MySQLserver2.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.MySQLserver2.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.MySQLserver2, "MySQLserver2")
        Me.MySQLserver2.Name = "MySQLserver2"
        '
        'MySQL_Port2
        '
        Me.MySQL_Port2.BackColor = System.Drawing.Color.White
        Me.MySQL_Port2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.MySQL_Port2.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.MySQL_Port2.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.MySQL_Port2, "MySQL_Port2")
        Me.MySQL_Port2.Name = "MySQL_Port2"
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
        'Button1
        '
        Me.Button1.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button1, "Button1")
        Me.Button1.Image = Global.MellaRio.My.Resources.Resources.checkedbox2
        Me.Button1.Name = "Button1"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'KashiersButton
        '
        Me.KashiersButton.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.KashiersButton, "KashiersButton")
        Me.KashiersButton.Image = Global.MellaRio.My.Resources.Resources.people_6109_small
        Me.KashiersButton.Name = "KashiersButton"
        Me.KashiersButton.UseVisualStyleBackColor = True
        '
        'TabControl1
        '
        resources.ApplyResources(Me.TabControl1, "TabControl1")
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Controls.Add(Me.TabPage2)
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
        Me.TabPanel1.Controls.Add(Me.GroupBox2)
        Me.TabPanel1.Controls.Add(Me.Panel5)
        Me.TabPanel1.Controls.Add(Me.GroupBox1)
        resources.ApplyResources(Me.TabPanel1, "TabPanel1")
        Me.TabPanel1.Name = "TabPanel1"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.PaySite)
        Me.GroupBox2.Controls.Add(Me.Label8)
        resources.ApplyResources(Me.GroupBox2, "GroupBox2")
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.TabStop = False
        '
        'PaySite
        '
        Me.PaySite.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.PaySite, "PaySite")
        Me.PaySite.Name = "PaySite"
        '
        'Label8
        '
        resources.ApplyResources(Me.Label8, "Label8")
        Me.Label8.Name = "Label8"
        '
        'Panel5
        '
        Me.Panel5.Controls.Add(Me.Label12)
        Me.Panel5.Controls.Add(Me.WriteLogs)
        Me.Panel5.Controls.Add(Me.Button8)
        Me.Panel5.Controls.Add(Me.Label6)
        resources.ApplyResources(Me.Panel5, "Panel5")
        Me.Panel5.Name = "Panel5"
        '
        'Label12
        '
        resources.ApplyResources(Me.Label12, "Label12")
        Me.Label12.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Label12.ForeColor = System.Drawing.Color.Blue
        Me.Label12.Name = "Label12"
        '
        'WriteLogs
        '
        resources.ApplyResources(Me.WriteLogs, "WriteLogs")
        Me.WriteLogs.Cursor = System.Windows.Forms.Cursors.Hand
        Me.WriteLogs.Name = "WriteLogs"
        Me.WriteLogs.UseVisualStyleBackColor = True
        '
        'Button8
        '
        resources.ApplyResources(Me.Button8, "Button8")
        Me.Button8.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button8.Image = Global.MellaRio.My.Resources.Resources.configure1
        Me.Button8.Name = "Button8"
        Me.Button8.UseVisualStyleBackColor = True
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.Name = "Label6"
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.TabPanel2)
        resources.ApplyResources(Me.TabPage3, "TabPage3")
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'TabPanel2
        '
        Me.TabPanel2.Controls.Add(Me.Panel4)
        Me.TabPanel2.Controls.Add(Me.Panel3)
        Me.TabPanel2.Controls.Add(Me.Panel2)
        resources.ApplyResources(Me.TabPanel2, "TabPanel2")
        Me.TabPanel2.Name = "TabPanel2"
        '
        'Panel4
        '
        Me.Panel4.BackColor = System.Drawing.Color.FromArgb(CType(CType(222, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Panel4.Controls.Add(Me.Button17)
        Me.Panel4.Controls.Add(Me.Button15)
        Me.Panel4.Controls.Add(Me.ActPanel)
        Me.Panel4.Controls.Add(Me.Button10)
        Me.Panel4.Controls.Add(Me.Button14)
        Me.Panel4.Controls.Add(Me.Button12)
        Me.Panel4.Controls.Add(Me.Button11)
        Me.Panel4.Controls.Add(Me.Button5)
        Me.Panel4.Controls.Add(Me.Button4)
        Me.Panel4.Controls.Add(Me.AgentButton)
        resources.ApplyResources(Me.Panel4, "Panel4")
        Me.Panel4.Name = "Panel4"
        '
        'Button17
        '
        Me.Button17.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button17, "Button17")
        Me.Button17.Image = Global.MellaRio.My.Resources.Resources.emoticon_smile_9874
        Me.Button17.Name = "Button17"
        Me.Button17.UseVisualStyleBackColor = True
        '
        'Button15
        '
        Me.Button15.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button15, "Button15")
        Me.Button15.Image = Global.MellaRio.My.Resources.Resources.NoWay16
        Me.Button15.Name = "Button15"
        Me.Button15.UseVisualStyleBackColor = True
        '
        'ActPanel
        '
        Me.ActPanel.Controls.Add(Me.Label43)
        Me.ActPanel.Controls.Add(Me.Label5)
        resources.ApplyResources(Me.ActPanel, "ActPanel")
        Me.ActPanel.Name = "ActPanel"
        '
        'Label43
        '
        resources.ApplyResources(Me.Label43, "Label43")
        Me.Label43.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Label43.ForeColor = System.Drawing.Color.Blue
        Me.Label43.Name = "Label43"
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        '
        'Button10
        '
        Me.Button10.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button10, "Button10")
        Me.Button10.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Button10.Image = Global.MellaRio.My.Resources.Resources.thumb_up_5921
        Me.Button10.Name = "Button10"
        Me.Button10.UseVisualStyleBackColor = True
        '
        'Button14
        '
        resources.ApplyResources(Me.Button14, "Button14")
        Me.Button14.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button14.Image = Global.MellaRio.My.Resources.Resources.arrow_up
        Me.Button14.Name = "Button14"
        Me.Button14.TabStop = False
        Me.Button14.UseVisualStyleBackColor = True
        '
        'Button12
        '
        Me.Button12.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button12, "Button12")
        Me.Button12.Image = Global.MellaRio.My.Resources.Resources.kpackage_2009
        Me.Button12.Name = "Button12"
        Me.Button12.UseVisualStyleBackColor = True
        '
        'Button11
        '
        Me.Button11.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button11, "Button11")
        Me.Button11.Image = Global.MellaRio.My.Resources.Resources.smiley_mad_3670
        Me.Button11.Name = "Button11"
        Me.Button11.UseVisualStyleBackColor = True
        '
        'Button5
        '
        Me.Button5.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button5, "Button5")
        Me.Button5.Name = "Button5"
        Me.Button5.UseVisualStyleBackColor = True
        '
        'Button4
        '
        Me.Button4.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button4, "Button4")
        Me.Button4.Image = Global.MellaRio.My.Resources.Resources.LiqPay
        Me.Button4.Name = "Button4"
        Me.Button4.UseVisualStyleBackColor = True
        '
        'AgentButton
        '
        Me.AgentButton.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.AgentButton, "AgentButton")
        Me.AgentButton.Image = Global.MellaRio.My.Resources.Resources.Agent_s
        Me.AgentButton.Name = "AgentButton"
        Me.AgentButton.UseVisualStyleBackColor = True
        '
        'Panel3
        '
        Me.Panel3.BackColor = System.Drawing.Color.FromArgb(CType(CType(222, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(222, Byte), Integer))
        Me.Panel3.Controls.Add(Me.AIassist)
        Me.Panel3.Controls.Add(Me.Button16)
        Me.Panel3.Controls.Add(Me.PortPanel2)
        Me.Panel3.Controls.Add(Me.ActionLogsBTN)
        Me.Panel3.Controls.Add(Me.Button6)
        Me.Panel3.Controls.Add(Me.Button2)
        Me.Panel3.Controls.Add(Me.KashiersButton)
        resources.ApplyResources(Me.Panel3, "Panel3")
        Me.Panel3.Name = "Panel3"
        '
        'AIassist
        '
        Me.AIassist.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.AIassist, "AIassist")
        Me.AIassist.Image = Global.MellaRio.My.Resources.Resources.ai_small
        Me.AIassist.Name = "AIassist"
        Me.AIassist.UseVisualStyleBackColor = True
        '
        'Button16
        '
        Me.Button16.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button16, "Button16")
        Me.Button16.Image = Global.MellaRio.My.Resources.Resources.yamap
        Me.Button16.Name = "Button16"
        Me.Button16.UseVisualStyleBackColor = True
        '
        'PortPanel2
        '
        Me.PortPanel2.Controls.Add(Me.PHP_API_Check)
        Me.PortPanel2.Controls.Add(Me.PHP_API_Port)
        Me.PortPanel2.Controls.Add(Me.Label4)
        resources.ApplyResources(Me.PortPanel2, "PortPanel2")
        Me.PortPanel2.Name = "PortPanel2"
        '
        'PHP_API_Check
        '
        resources.ApplyResources(Me.PHP_API_Check, "PHP_API_Check")
        Me.PHP_API_Check.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PHP_API_Check.Name = "PHP_API_Check"
        Me.PHP_API_Check.UseVisualStyleBackColor = True
        '
        'PHP_API_Port
        '
        Me.PHP_API_Port.BackColor = System.Drawing.Color.White
        Me.PHP_API_Port.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.PHP_API_Port, "PHP_API_Port")
        Me.PHP_API_Port.ForeColor = System.Drawing.Color.Black
        Me.PHP_API_Port.Name = "PHP_API_Port"
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Label4.Name = "Label4"
        '
        'ActionLogsBTN
        '
        Me.ActionLogsBTN.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.ActionLogsBTN, "ActionLogsBTN")
        Me.ActionLogsBTN.Image = Global.MellaRio.My.Resources.Resources.report_magnify_6302
        Me.ActionLogsBTN.Name = "ActionLogsBTN"
        Me.ActionLogsBTN.UseVisualStyleBackColor = True
        '
        'Button6
        '
        Me.Button6.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button6, "Button6")
        Me.Button6.Image = Global.MellaRio.My.Resources.Resources.ManyPeoples
        Me.Button6.Name = "Button6"
        Me.Button6.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button2, "Button2")
        Me.Button2.Image = Global.MellaRio.My.Resources.Resources.keys
        Me.Button2.Name = "Button2"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Panel2
        '
        Me.Panel2.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(222, Byte), Integer))
        Me.Panel2.Controls.Add(Me.PortPanel)
        Me.Panel2.Controls.Add(Me.Button13)
        Me.Panel2.Controls.Add(Me.Button9)
        Me.Panel2.Controls.Add(Me.Button21)
        Me.Panel2.Controls.Add(Me.Button42)
        Me.Panel2.Controls.Add(Me.WebCapButton)
        Me.Panel2.Controls.Add(Me.FinanceButton)
        Me.Panel2.Controls.Add(Me.PoolsButton)
        Me.Panel2.Controls.Add(Me.TiksButton)
        resources.ApplyResources(Me.Panel2, "Panel2")
        Me.Panel2.Name = "Panel2"
        '
        'PortPanel
        '
        Me.PortPanel.Controls.Add(Me.MikroREMOTE_Port)
        Me.PortPanel.Controls.Add(Me.Label21)
        resources.ApplyResources(Me.PortPanel, "PortPanel")
        Me.PortPanel.Name = "PortPanel"
        '
        'MikroREMOTE_Port
        '
        Me.MikroREMOTE_Port.BackColor = System.Drawing.Color.White
        Me.MikroREMOTE_Port.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.MikroREMOTE_Port.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.MikroREMOTE_Port, "MikroREMOTE_Port")
        Me.MikroREMOTE_Port.Name = "MikroREMOTE_Port"
        '
        'Label21
        '
        resources.ApplyResources(Me.Label21, "Label21")
        Me.Label21.Name = "Label21"
        '
        'Button13
        '
        Me.Button13.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button13, "Button13")
        Me.Button13.Image = Global.MellaRio.My.Resources.Resources.db
        Me.Button13.Name = "Button13"
        Me.Button13.UseVisualStyleBackColor = True
        '
        'Button9
        '
        Me.Button9.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button9, "Button9")
        Me.Button9.Image = Global.MellaRio.My.Resources.Resources.gnome_window_manager_8156
        Me.Button9.Name = "Button9"
        Me.Button9.UseVisualStyleBackColor = True
        '
        'Button21
        '
        Me.Button21.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button21, "Button21")
        Me.Button21.Image = Global.MellaRio.My.Resources.Resources.log_8363
        Me.Button21.Name = "Button21"
        Me.Button21.UseVisualStyleBackColor = True
        '
        'Button42
        '
        Me.Button42.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button42, "Button42")
        Me.Button42.Image = Global.MellaRio.My.Resources.Resources.plugin_6249
        Me.Button42.Name = "Button42"
        Me.Button42.UseVisualStyleBackColor = True
        '
        'WebCapButton
        '
        Me.WebCapButton.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.WebCapButton, "WebCapButton")
        Me.WebCapButton.Image = Global.MellaRio.My.Resources.Resources.earth1
        Me.WebCapButton.Name = "WebCapButton"
        Me.WebCapButton.UseVisualStyleBackColor = True
        '
        'FinanceButton
        '
        Me.FinanceButton.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.FinanceButton, "FinanceButton")
        Me.FinanceButton.Image = Global.MellaRio.My.Resources.Resources.coins_7825
        Me.FinanceButton.Name = "FinanceButton"
        Me.FinanceButton.UseVisualStyleBackColor = True
        '
        'PoolsButton
        '
        Me.PoolsButton.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.PoolsButton, "PoolsButton")
        Me.PoolsButton.Image = Global.MellaRio.My.Resources.Resources.preferences_contact_list_7607
        Me.PoolsButton.Name = "PoolsButton"
        Me.PoolsButton.UseVisualStyleBackColor = True
        '
        'TiksButton
        '
        Me.TiksButton.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.TiksButton, "TiksButton")
        Me.TiksButton.Image = Global.MellaRio.My.Resources.Resources.modem1_2801
        Me.TiksButton.Name = "TiksButton"
        Me.TiksButton.UseVisualStyleBackColor = True
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.LabelUptime)
        Me.TabPage2.Controls.Add(Me.LabelUpdates)
        Me.TabPage2.Controls.Add(Me.LabelVersion)
        Me.TabPage2.Controls.Add(Me.LabelCopyright)
        Me.TabPage2.Controls.Add(Me.LabelCompanyName)
        Me.TabPage2.Controls.Add(Me.TextBoxDescription)
        Me.TabPage2.Controls.Add(Me.LabelProductName)
        Me.TabPage2.Controls.Add(Me.LogoPictureBox)
        resources.ApplyResources(Me.TabPage2, "TabPage2")
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'LabelUptime
        '
        resources.ApplyResources(Me.LabelUptime, "LabelUptime")
        Me.LabelUptime.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LabelUptime.Name = "LabelUptime"
        '
        'LabelUpdates
        '
        resources.ApplyResources(Me.LabelUpdates, "LabelUpdates")
        Me.LabelUpdates.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LabelUpdates.Name = "LabelUpdates"
        '
        'LabelVersion
        '
        resources.ApplyResources(Me.LabelVersion, "LabelVersion")
        Me.LabelVersion.Name = "LabelVersion"
        '
        'LabelCopyright
        '
        resources.ApplyResources(Me.LabelCopyright, "LabelCopyright")
        Me.LabelCopyright.Name = "LabelCopyright"
        '
        'LabelCompanyName
        '
        resources.ApplyResources(Me.LabelCompanyName, "LabelCompanyName")
        Me.LabelCompanyName.Name = "LabelCompanyName"
        '
        'TextBoxDescription
        '
        resources.ApplyResources(Me.TextBoxDescription, "TextBoxDescription")
        Me.TextBoxDescription.Name = "TextBoxDescription"
        Me.TextBoxDescription.ReadOnly = True
        Me.TextBoxDescription.TabStop = False
        '
        'LabelProductName
        '
        resources.ApplyResources(Me.LabelProductName, "LabelProductName")
        Me.LabelProductName.Name = "LabelProductName"
        '
        'LogoPictureBox
        '
        Me.LogoPictureBox.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.LogoPictureBox, "LogoPictureBox")
        Me.LogoPictureBox.Name = "LogoPictureBox"
        Me.LogoPictureBox.TabStop = False
        '
        'HidePassCheck
        '
        resources.ApplyResources(Me.HidePassCheck, "HidePassCheck")
        Me.HidePassCheck.Cursor = System.Windows.Forms.Cursors.Hand
        Me.HidePassCheck.Name = "HidePassCheck"
        Me.HidePassCheck.UseVisualStyleBackColor = True
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'UseAutoBlock
        '
        resources.ApplyResources(Me.UseAutoBlock, "UseAutoBlock")
        Me.UseAutoBlock.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseAutoBlock.Name = "UseAutoBlock"
        Me.UseAutoBlock.UseVisualStyleBackColor = True
        '
        'SpeedInCap
        '
        resources.ApplyResources(Me.SpeedInCap, "SpeedInCap")
        Me.SpeedInCap.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SpeedInCap.Name = "SpeedInCap"
        Me.SpeedInCap.UseVisualStyleBackColor = True
        '
        'Button7
        '
        resources.ApplyResources(Me.Button7, "Button7")
        Me.Button7.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button7.Image = Global.MellaRio.My.Resources.Resources.mail_forward
        Me.Button7.Name = "Button7"
        Me.Button7.UseVisualStyleBackColor = True
        '
        'FinanceContext
        '
        Me.FinanceContext.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.БонусыПриПополненииToolStripMenuItem, Me.СкидкиПриСвоевременнойОплатеToolStripMenuItem, Me.ВалютаToolStripMenuItem})
        Me.FinanceContext.Name = "FinanceContext"
        resources.ApplyResources(Me.FinanceContext, "FinanceContext")
        '
        'БонусыПриПополненииToolStripMenuItem
        '
        Me.БонусыПриПополненииToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.money_3466
        Me.БонусыПриПополненииToolStripMenuItem.Name = "БонусыПриПополненииToolStripMenuItem"
        resources.ApplyResources(Me.БонусыПриПополненииToolStripMenuItem, "БонусыПриПополненииToolStripMenuItem")
        '
        'СкидкиПриСвоевременнойОплатеToolStripMenuItem
        '
        Me.СкидкиПриСвоевременнойОплатеToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.stock_format_percent_8594
        Me.СкидкиПриСвоевременнойОплатеToolStripMenuItem.Name = "СкидкиПриСвоевременнойОплатеToolStripMenuItem"
        resources.ApplyResources(Me.СкидкиПриСвоевременнойОплатеToolStripMenuItem, "СкидкиПриСвоевременнойОплатеToolStripMenuItem")
        '
        'ВалютаToolStripMenuItem
        '
        Me.ВалютаToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.currency_dollarred
        Me.ВалютаToolStripMenuItem.Name = "ВалютаToolStripMenuItem"
        resources.ApplyResources(Me.ВалютаToolStripMenuItem, "ВалютаToolStripMenuItem")
        '
        'OnlinePaymentContext
        '
        Me.OnlinePaymentContext.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.PayEngineAct1, Me.PayEngineAct2, Me.ToolStripMenuItem24, Me.УкраинаToolStripMenuItem, Me.АрменияToolStripMenuItem, Me.КазахстанToolStripMenuItem, Me.УзбекистанToolStripMenuItem, Me.ТаджикистанToolStripMenuItem, Me.ДругоеToolStripMenuItem, Me.ToolStripMenuItem22, Me.ToolStripMenuItem6, Me.ПлатёжнаяСистемаПоумолчаниюToolStripMenuItem})
        Me.OnlinePaymentContext.Name = "FinanceContext"
        resources.ApplyResources(Me.OnlinePaymentContext, "OnlinePaymentContext")
        '
        'PayEngineAct1
        '
        Me.PayEngineAct1.Image = Global.MellaRio.My.Resources.Resources.danger2
        Me.PayEngineAct1.Name = "PayEngineAct1"
        resources.ApplyResources(Me.PayEngineAct1, "PayEngineAct1")
        '
        'PayEngineAct2
        '
        Me.PayEngineAct2.Name = "PayEngineAct2"
        resources.ApplyResources(Me.PayEngineAct2, "PayEngineAct2")
        '
        'ToolStripMenuItem24
        '
        Me.ToolStripMenuItem24.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.СбербанкToolStripMenuItem, Me.СбербанкОСМПToolStripMenuItem, Me.ТинькоффБанкToolStripMenuItem, Me.YandexДеньгиToolStripMenuItem, Me.YandexКассаToolStripMenuItem, Me.ToolStripMenuItem9, Me.OSMP_Menu, Me.OSMPToolStripMenuItem, Me.QiwiBOXToolStripMenuItem, Me.ROBOKASSAToolStripMenuItem, Me.OnPayToolStripMenuItem, Me.RNKB_Menu, Me.PSB_Menu, Me.GosbanksuToolStripMenuItem, Me.ToolStripMenuItem2, Me.ModulBankk_Menu, Me.ToolStripMenuItem5, Me.PayAnywayToolStripMenuItem, Me.КАССервисToolStripMenuItem, Me.ЦентральнаяКассаToolStripMenuItem, Me.KrasplatToolStripMenuItem, Me.PayBerry_Menu, Me.Prodamus_Menu, Me.Gorod74_Menu, Me.CityPay_pbkiosk_ru_Menu, Me.CityPaySUToolStripMenuItem, Me.ComepayToolStripMenuItem, Me.СамозанятыеselfworkruToolStripMenuItem})
        Me.ToolStripMenuItem24.Image = Global.MellaRio.My.Resources.Resources.rus_s
        Me.ToolStripMenuItem24.Name = "ToolStripMenuItem24"
        resources.ApplyResources(Me.ToolStripMenuItem24, "ToolStripMenuItem24")
        '
        'СбербанкToolStripMenuItem
        '
        Me.СбербанкToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.sberbank
        Me.СбербанкToolStripMenuItem.Name = "СбербанкToolStripMenuItem"
        resources.ApplyResources(Me.СбербанкToolStripMenuItem, "СбербанкToolStripMenuItem")
        '
        'СбербанкОСМПToolStripMenuItem
        '
        Me.СбербанкОСМПToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.sberbank_osmp
        Me.СбербанкОСМПToolStripMenuItem.Name = "СбербанкОСМПToolStripMenuItem"
        resources.ApplyResources(Me.СбербанкОСМПToolStripMenuItem, "СбербанкОСМПToolStripMenuItem")
        '
        'ТинькоффБанкToolStripMenuItem
        '
        Me.ТинькоффБанкToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.tinkoff
        Me.ТинькоффБанкToolStripMenuItem.Name = "ТинькоффБанкToolStripMenuItem"
        resources.ApplyResources(Me.ТинькоффБанкToolStripMenuItem, "ТинькоффБанкToolStripMenuItem")
        '
        'YandexДеньгиToolStripMenuItem
        '
        Me.YandexДеньгиToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.youmoney
        Me.YandexДеньгиToolStripMenuItem.Name = "YandexДеньгиToolStripMenuItem"
        resources.ApplyResources(Me.YandexДеньгиToolStripMenuItem, "YandexДеньгиToolStripMenuItem")
        '
        'YandexКассаToolStripMenuItem
        '
        Me.YandexКассаToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.YaKassa
        Me.YandexКассаToolStripMenuItem.Name = "YandexКассаToolStripMenuItem"
        resources.ApplyResources(Me.YandexКассаToolStripMenuItem, "YandexКассаToolStripMenuItem")
        '
        'ToolStripMenuItem9
        '
        Me.ToolStripMenuItem9.Image = Global.MellaRio.My.Resources.Resources.ozon
        Me.ToolStripMenuItem9.Name = "ToolStripMenuItem9"
        resources.ApplyResources(Me.ToolStripMenuItem9, "ToolStripMenuItem9")
        '
        'OSMP_Menu
        '
        Me.OSMP_Menu.Image = Global.MellaRio.My.Resources.Resources.osmp
        Me.OSMP_Menu.Name = "OSMP_Menu"
        resources.ApplyResources(Me.OSMP_Menu, "OSMP_Menu")
        '
        'OSMPToolStripMenuItem
        '
        Me.OSMPToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.osmp_qiwi
        Me.OSMPToolStripMenuItem.Name = "OSMPToolStripMenuItem"
        resources.ApplyResources(Me.OSMPToolStripMenuItem, "OSMPToolStripMenuItem")
        '
        'QiwiBOXToolStripMenuItem
        '
        Me.QiwiBOXToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.qiwi1
        Me.QiwiBOXToolStripMenuItem.Name = "QiwiBOXToolStripMenuItem"
        resources.ApplyResources(Me.QiwiBOXToolStripMenuItem, "QiwiBOXToolStripMenuItem")
        '
        'ROBOKASSAToolStripMenuItem
        '
        Me.ROBOKASSAToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.ROBO_32
        Me.ROBOKASSAToolStripMenuItem.Name = "ROBOKASSAToolStripMenuItem"
        resources.ApplyResources(Me.ROBOKASSAToolStripMenuItem, "ROBOKASSAToolStripMenuItem")
        '
        'OnPayToolStripMenuItem
        '
        Me.OnPayToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.onpay
        Me.OnPayToolStripMenuItem.Name = "OnPayToolStripMenuItem"
        resources.ApplyResources(Me.OnPayToolStripMenuItem, "OnPayToolStripMenuItem")
        '
        'RNKB_Menu
        '
        Me.RNKB_Menu.Image = Global.MellaRio.My.Resources.Resources.rnkb_s
        Me.RNKB_Menu.Name = "RNKB_Menu"
        resources.ApplyResources(Me.RNKB_Menu, "RNKB_Menu")
        '
        'PSB_Menu
        '
        Me.PSB_Menu.Image = Global.MellaRio.My.Resources.Resources.psb
        Me.PSB_Menu.Name = "PSB_Menu"
        resources.ApplyResources(Me.PSB_Menu, "PSB_Menu")
        '
        'GosbanksuToolStripMenuItem
        '
        Me.GosbanksuToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.gosbank
        Me.GosbanksuToolStripMenuItem.Name = "GosbanksuToolStripMenuItem"
        resources.ApplyResources(Me.GosbanksuToolStripMenuItem, "GosbanksuToolStripMenuItem")
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Image = Global.MellaRio.My.Resources.Resources.alphabank
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        resources.ApplyResources(Me.ToolStripMenuItem2, "ToolStripMenuItem2")
        '
        'ModulBankk_Menu
        '
        Me.ModulBankk_Menu.Image = Global.MellaRio.My.Resources.Resources.ModulBank
        Me.ModulBankk_Menu.Name = "ModulBankk_Menu"
        resources.ApplyResources(Me.ModulBankk_Menu, "ModulBankk_Menu")
        '
        'ToolStripMenuItem5
        '
        Me.ToolStripMenuItem5.Image = Global.MellaRio.My.Resources.Resources.PayKeeper
        Me.ToolStripMenuItem5.Name = "ToolStripMenuItem5"
        resources.ApplyResources(Me.ToolStripMenuItem5, "ToolStripMenuItem5")
        '
        'PayAnywayToolStripMenuItem
        '
        Me.PayAnywayToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.PayAnyway
        Me.PayAnywayToolStripMenuItem.Name = "PayAnywayToolStripMenuItem"
        resources.ApplyResources(Me.PayAnywayToolStripMenuItem, "PayAnywayToolStripMenuItem")
        '
        'КАССервисToolStripMenuItem
        '
        Me.КАССервисToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.kass_code
        Me.КАССервисToolStripMenuItem.Name = "КАССервисToolStripMenuItem"
        resources.ApplyResources(Me.КАССервисToolStripMenuItem, "КАССервисToolStripMenuItem")
        '
        'ЦентральнаяКассаToolStripMenuItem
        '
        Me.ЦентральнаяКассаToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.ckassa
        Me.ЦентральнаяКассаToolStripMenuItem.Name = "ЦентральнаяКассаToolStripMenuItem"
        resources.ApplyResources(Me.ЦентральнаяКассаToolStripMenuItem, "ЦентральнаяКассаToolStripMenuItem")
        '
        'KrasplatToolStripMenuItem
        '
        Me.KrasplatToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.krasplat_new
        Me.KrasplatToolStripMenuItem.Name = "KrasplatToolStripMenuItem"
        resources.ApplyResources(Me.KrasplatToolStripMenuItem, "KrasplatToolStripMenuItem")
        '
        'PayBerry_Menu
        '
        Me.PayBerry_Menu.Image = Global.MellaRio.My.Resources.Resources.PayBerry
        Me.PayBerry_Menu.Name = "PayBerry_Menu"
        resources.ApplyResources(Me.PayBerry_Menu, "PayBerry_Menu")
        '
        'Prodamus_Menu
        '
        Me.Prodamus_Menu.Image = Global.MellaRio.My.Resources.Resources.prodamus
        Me.Prodamus_Menu.Name = "Prodamus_Menu"
        resources.ApplyResources(Me.Prodamus_Menu, "Prodamus_Menu")
        '
        'Gorod74_Menu
        '
        Me.Gorod74_Menu.Image = Global.MellaRio.My.Resources.Resources.Gorod74
        Me.Gorod74_Menu.Name = "Gorod74_Menu"
        resources.ApplyResources(Me.Gorod74_Menu, "Gorod74_Menu")
        '
        'CityPay_pbkiosk_ru_Menu
        '
        Me.CityPay_pbkiosk_ru_Menu.Image = Global.MellaRio.My.Resources.Resources.Citypay
        Me.CityPay_pbkiosk_ru_Menu.Name = "CityPay_pbkiosk_ru_Menu"
        resources.ApplyResources(Me.CityPay_pbkiosk_ru_Menu, "CityPay_pbkiosk_ru_Menu")
        '
        'CityPaySUToolStripMenuItem
        '
        Me.CityPaySUToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.citypaySU
        Me.CityPaySUToolStripMenuItem.Name = "CityPaySUToolStripMenuItem"
        resources.ApplyResources(Me.CityPaySUToolStripMenuItem, "CityPaySUToolStripMenuItem")
        '
        'ComepayToolStripMenuItem
        '
        Me.ComepayToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.ico_comepay
        Me.ComepayToolStripMenuItem.Name = "ComepayToolStripMenuItem"
        resources.ApplyResources(Me.ComepayToolStripMenuItem, "ComepayToolStripMenuItem")
        '
        'СамозанятыеselfworkruToolStripMenuItem
        '
        Me.СамозанятыеselfworkruToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.selfwork
        Me.СамозанятыеselfworkruToolStripMenuItem.Name = "СамозанятыеselfworkruToolStripMenuItem"
        resources.ApplyResources(Me.СамозанятыеselfworkruToolStripMenuItem, "СамозанятыеselfworkruToolStripMenuItem")
        '
        'УкраинаToolStripMenuItem
        '
        Me.УкраинаToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Privat24ToolStripMenuItem, Me.LiqPayToolStripMenuItem, Me.iPay_ua_Menu, Me.PayHub_ua_Menu, Me.fc_sistema_ua_menu, Me.Click2Money_menu, Me.EasyPay_ua_Menu, Me.City24_ua_Menu, Me.NonStop_ua_Menu, Me.GlobalMoneyMenu})
        Me.УкраинаToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.ukr_s
        Me.УкраинаToolStripMenuItem.Name = "УкраинаToolStripMenuItem"
        resources.ApplyResources(Me.УкраинаToolStripMenuItem, "УкраинаToolStripMenuItem")
        '
        'Privat24ToolStripMenuItem
        '
        Me.Privat24ToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.privat24
        Me.Privat24ToolStripMenuItem.Name = "Privat24ToolStripMenuItem"
        resources.ApplyResources(Me.Privat24ToolStripMenuItem, "Privat24ToolStripMenuItem")
        '
        'LiqPayToolStripMenuItem
        '
        Me.LiqPayToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.LiqPay1
        Me.LiqPayToolStripMenuItem.Name = "LiqPayToolStripMenuItem"
        resources.ApplyResources(Me.LiqPayToolStripMenuItem, "LiqPayToolStripMenuItem")
        '
        'iPay_ua_Menu
        '
        Me.iPay_ua_Menu.Image = Global.MellaRio.My.Resources.Resources.ipay
        Me.iPay_ua_Menu.Name = "iPay_ua_Menu"
        resources.ApplyResources(Me.iPay_ua_Menu, "iPay_ua_Menu")
        '
        'PayHub_ua_Menu
        '
        Me.PayHub_ua_Menu.Image = Global.MellaRio.My.Resources.Resources.favicon1
        Me.PayHub_ua_Menu.Name = "PayHub_ua_Menu"
        resources.ApplyResources(Me.PayHub_ua_Menu, "PayHub_ua_Menu")
        '
        'fc_sistema_ua_menu
        '
        Me.fc_sistema_ua_menu.Image = Global.MellaRio.My.Resources.Resources.fc_sistema_com
        Me.fc_sistema_ua_menu.Name = "fc_sistema_ua_menu"
        resources.ApplyResources(Me.fc_sistema_ua_menu, "fc_sistema_ua_menu")
        '
        'Click2Money_menu
        '
        Me.Click2Money_menu.Image = Global.MellaRio.My.Resources.Resources._2click
        Me.Click2Money_menu.Name = "Click2Money_menu"
        resources.ApplyResources(Me.Click2Money_menu, "Click2Money_menu")
        '
        'EasyPay_ua_Menu
        '
        Me.EasyPay_ua_Menu.Image = Global.MellaRio.My.Resources.Resources.easypay
        Me.EasyPay_ua_Menu.Name = "EasyPay_ua_Menu"
        resources.ApplyResources(Me.EasyPay_ua_Menu, "EasyPay_ua_Menu")
        '
        'City24_ua_Menu
        '
        Me.City24_ua_Menu.Image = Global.MellaRio.My.Resources.Resources.city_pay_com_ua
        Me.City24_ua_Menu.Name = "City24_ua_Menu"
        resources.ApplyResources(Me.City24_ua_Menu, "City24_ua_Menu")
        '
        'NonStop_ua_Menu
        '
        Me.NonStop_ua_Menu.Image = Global.MellaRio.My.Resources.Resources.h24nonstop
        Me.NonStop_ua_Menu.Name = "NonStop_ua_Menu"
        resources.ApplyResources(Me.NonStop_ua_Menu, "NonStop_ua_Menu")
        '
        'GlobalMoneyMenu
        '
        Me.GlobalMoneyMenu.Image = Global.MellaRio.My.Resources.Resources.GlobalMoney
        Me.GlobalMoneyMenu.Name = "GlobalMoneyMenu"
        resources.ApplyResources(Me.GlobalMoneyMenu, "GlobalMoneyMenu")
        '
        'АрменияToolStripMenuItem
        '
        Me.АрменияToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.iDRAMMenuItem, Me.EasyPayam_AM_Menu, Me.MobiDram_Menu, Me.TelCellToolStripMenuItem, Me.HayPostToolStripMenuItem})
        Me.АрменияToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.hay_s
        Me.АрменияToolStripMenuItem.Name = "АрменияToolStripMenuItem"
        resources.ApplyResources(Me.АрменияToolStripMenuItem, "АрменияToolStripMenuItem")
        '
        'iDRAMMenuItem
        '
        Me.iDRAMMenuItem.Image = Global.MellaRio.My.Resources.Resources.idram
        Me.iDRAMMenuItem.Name = "iDRAMMenuItem"
        resources.ApplyResources(Me.iDRAMMenuItem, "iDRAMMenuItem")
        '
        'EasyPayam_AM_Menu
        '
        Me.EasyPayam_AM_Menu.Image = Global.MellaRio.My.Resources.Resources.EasyPay_am
        Me.EasyPayam_AM_Menu.Name = "EasyPayam_AM_Menu"
        resources.ApplyResources(Me.EasyPayam_AM_Menu, "EasyPayam_AM_Menu")
        '
        'MobiDram_Menu
        '
        Me.MobiDram_Menu.Image = Global.MellaRio.My.Resources.Resources.mobidram_mts_am
        Me.MobiDram_Menu.Name = "MobiDram_Menu"
        resources.ApplyResources(Me.MobiDram_Menu, "MobiDram_Menu")
        '
        'TelCellToolStripMenuItem
        '
        Me.TelCellToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.telcell
        Me.TelCellToolStripMenuItem.Name = "TelCellToolStripMenuItem"
        resources.ApplyResources(Me.TelCellToolStripMenuItem, "TelCellToolStripMenuItem")
        '
        'HayPostToolStripMenuItem
        '
        Me.HayPostToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.haypost
        Me.HayPostToolStripMenuItem.Name = "HayPostToolStripMenuItem"
        resources.ApplyResources(Me.HayPostToolStripMenuItem, "HayPostToolStripMenuItem")
        '
        'КазахстанToolStripMenuItem
        '
        Me.КазахстанToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Kaspi_Menu, Me.Kassa24_kz})
        Me.КазахстанToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.kaz_s
        Me.КазахстанToolStripMenuItem.Name = "КазахстанToolStripMenuItem"
        resources.ApplyResources(Me.КазахстанToolStripMenuItem, "КазахстанToolStripMenuItem")
        '
        'Kaspi_Menu
        '
        Me.Kaspi_Menu.Image = Global.MellaRio.My.Resources.Resources.kaski
        Me.Kaspi_Menu.Name = "Kaspi_Menu"
        resources.ApplyResources(Me.Kaspi_Menu, "Kaspi_Menu")
        '
        'Kassa24_kz
        '
        Me.Kassa24_kz.Image = Global.MellaRio.My.Resources.Resources.kassa24
        Me.Kassa24_kz.Name = "Kassa24_kz"
        resources.ApplyResources(Me.Kassa24_kz, "Kassa24_kz")
        '
        'УзбекистанToolStripMenuItem
        '
        Me.УзбекистанToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Clik_uz_Memnu, Me.Paycom_uz_Menu, Me.PaynetuzToolStripMenuItem, Me.ToolStripMenuItem12, Me.ToolStripMenuItem13})
        Me.УзбекистанToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.uz_s
        Me.УзбекистанToolStripMenuItem.Name = "УзбекистанToolStripMenuItem"
        resources.ApplyResources(Me.УзбекистанToolStripMenuItem, "УзбекистанToolStripMenuItem")
        '
        'Clik_uz_Memnu
        '
        Me.Clik_uz_Memnu.Image = Global.MellaRio.My.Resources.Resources.click
        Me.Clik_uz_Memnu.Name = "Clik_uz_Memnu"
        resources.ApplyResources(Me.Clik_uz_Memnu, "Clik_uz_Memnu")
        '
        'Paycom_uz_Menu
        '
        Me.Paycom_uz_Menu.Image = Global.MellaRio.My.Resources.Resources.payme
        Me.Paycom_uz_Menu.Name = "Paycom_uz_Menu"
        resources.ApplyResources(Me.Paycom_uz_Menu, "Paycom_uz_Menu")
        '
        'PaynetuzToolStripMenuItem
        '
        Me.PaynetuzToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.uzpaynet
        Me.PaynetuzToolStripMenuItem.Name = "PaynetuzToolStripMenuItem"
        resources.ApplyResources(Me.PaynetuzToolStripMenuItem, "PaynetuzToolStripMenuItem")
        '
        'ToolStripMenuItem12
        '
        Me.ToolStripMenuItem12.Image = Global.MellaRio.My.Resources.Resources.HaznaBank28
        Me.ToolStripMenuItem12.Name = "ToolStripMenuItem12"
        resources.ApplyResources(Me.ToolStripMenuItem12, "ToolStripMenuItem12")
        '
        'ToolStripMenuItem13
        '
        Me.ToolStripMenuItem13.Image = Global.MellaRio.My.Resources.Resources.UzumBank32
        Me.ToolStripMenuItem13.Name = "ToolStripMenuItem13"
        resources.ApplyResources(Me.ToolStripMenuItem13, "ToolStripMenuItem13")
        '
        'ТаджикистанToolStripMenuItem
        '
        Me.ТаджикистанToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DushanbeCityToolStripMenuItem, Me.ToolStripMenuItem1, Me.PayvandToolStripMenuItem, Me.ToolStripMenuItem8})
        Me.ТаджикистанToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.tjk_s
        Me.ТаджикистанToolStripMenuItem.Name = "ТаджикистанToolStripMenuItem"
        resources.ApplyResources(Me.ТаджикистанToolStripMenuItem, "ТаджикистанToolStripMenuItem")
        '
        'DushanbeCityToolStripMenuItem
        '
        Me.DushanbeCityToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.DC
        Me.DushanbeCityToolStripMenuItem.Name = "DushanbeCityToolStripMenuItem"
        resources.ApplyResources(Me.DushanbeCityToolStripMenuItem, "DushanbeCityToolStripMenuItem")
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Image = Global.MellaRio.My.Resources.Resources.AlifBank16
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        resources.ApplyResources(Me.ToolStripMenuItem1, "ToolStripMenuItem1")
        '
        'PayvandToolStripMenuItem
        '
        Me.PayvandToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.payvand
        Me.PayvandToolStripMenuItem.Name = "PayvandToolStripMenuItem"
        resources.ApplyResources(Me.PayvandToolStripMenuItem, "PayvandToolStripMenuItem")
        '
        'ToolStripMenuItem8
        '
        Me.ToolStripMenuItem8.Image = Global.MellaRio.My.Resources.Resources.eskhatabank
        Me.ToolStripMenuItem8.Name = "ToolStripMenuItem8"
        resources.ApplyResources(Me.ToolStripMenuItem8, "ToolStripMenuItem8")
        '
        'ДругоеToolStripMenuItem
        '
        Me.ДругоеToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.EmailPayToolStripMenuItem, Me.SMSpayToolStripMenuItem, Me.VivaWalletToolStripMenuItem, Me.PayeerToolStripMenuItem, Me.PayPlugToolStripMenuItem, Me.LugaPay_Menu, Me.ToolStripMenuItem7, Me.CryptoCloudplusToolStripMenuItem})
        Me.ДругоеToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.earth
        Me.ДругоеToolStripMenuItem.Name = "ДругоеToolStripMenuItem"
        resources.ApplyResources(Me.ДругоеToolStripMenuItem, "ДругоеToolStripMenuItem")
        '
        'EmailPayToolStripMenuItem
        '
        Me.EmailPayToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.mail_forward
        Me.EmailPayToolStripMenuItem.Name = "EmailPayToolStripMenuItem"
        resources.ApplyResources(Me.EmailPayToolStripMenuItem, "EmailPayToolStripMenuItem")
        '
        'SMSpayToolStripMenuItem
        '
        Me.SMSpayToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.mobile_1404
        Me.SMSpayToolStripMenuItem.Name = "SMSpayToolStripMenuItem"
        resources.ApplyResources(Me.SMSpayToolStripMenuItem, "SMSpayToolStripMenuItem")
        '
        'VivaWalletToolStripMenuItem
        '
        Me.VivaWalletToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.vivawellet
        Me.VivaWalletToolStripMenuItem.Name = "VivaWalletToolStripMenuItem"
        resources.ApplyResources(Me.VivaWalletToolStripMenuItem, "VivaWalletToolStripMenuItem")
        '
        'PayeerToolStripMenuItem
        '
        Me.PayeerToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.payeer
        Me.PayeerToolStripMenuItem.Name = "PayeerToolStripMenuItem"
        resources.ApplyResources(Me.PayeerToolStripMenuItem, "PayeerToolStripMenuItem")
        '
        'PayPlugToolStripMenuItem
        '
        Me.PayPlugToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.payplug
        Me.PayPlugToolStripMenuItem.Name = "PayPlugToolStripMenuItem"
        resources.ApplyResources(Me.PayPlugToolStripMenuItem, "PayPlugToolStripMenuItem")
        '
        'LugaPay_Menu
        '
        Me.LugaPay_Menu.Image = Global.MellaRio.My.Resources.Resources.LugaPay2
        Me.LugaPay_Menu.Name = "LugaPay_Menu"
        resources.ApplyResources(Me.LugaPay_Menu, "LugaPay_Menu")
        '
        'ToolStripMenuItem7
        '
        Me.ToolStripMenuItem7.Image = Global.MellaRio.My.Resources.Resources.donate_stream
        Me.ToolStripMenuItem7.Name = "ToolStripMenuItem7"
        resources.ApplyResources(Me.ToolStripMenuItem7, "ToolStripMenuItem7")
        '
        'CryptoCloudplusToolStripMenuItem
        '
        Me.CryptoCloudplusToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.CryptoCloud
        Me.CryptoCloudplusToolStripMenuItem.Name = "CryptoCloudplusToolStripMenuItem"
        resources.ApplyResources(Me.CryptoCloudplusToolStripMenuItem, "CryptoCloudplusToolStripMenuItem")
        '
        'ToolStripMenuItem22
        '
        Me.ToolStripMenuItem22.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FiscalizeEngineAct1, Me.FiscalizeEngineAct2, Me.КИТИНВЕСТToolStripMenuItem, Me.Business_ru_Menu, Me.InitPro_Menu, Me.МодульКассаToolStripMenuItem, Me.HttpsmydatapiaadegrНалоговаяГрецииToolStripMenuItem})
        Me.ToolStripMenuItem22.Image = Global.MellaRio.My.Resources.Resources.cash_register_4445
        Me.ToolStripMenuItem22.Name = "ToolStripMenuItem22"
        resources.ApplyResources(Me.ToolStripMenuItem22, "ToolStripMenuItem22")
        '
        'FiscalizeEngineAct1
        '
        Me.FiscalizeEngineAct1.Image = Global.MellaRio.My.Resources.Resources.danger2
        Me.FiscalizeEngineAct1.Name = "FiscalizeEngineAct1"
        resources.ApplyResources(Me.FiscalizeEngineAct1, "FiscalizeEngineAct1")
        '
        'FiscalizeEngineAct2
        '
        Me.FiscalizeEngineAct2.Name = "FiscalizeEngineAct2"
        resources.ApplyResources(Me.FiscalizeEngineAct2, "FiscalizeEngineAct2")
        '
        'КИТИНВЕСТToolStripMenuItem
        '
        Me.КИТИНВЕСТToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.KITonline, Me.KITterminalFA})
        Me.КИТИНВЕСТToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.kit_icon
        Me.КИТИНВЕСТToolStripMenuItem.Name = "КИТИНВЕСТToolStripMenuItem"
        resources.ApplyResources(Me.КИТИНВЕСТToolStripMenuItem, "КИТИНВЕСТToolStripMenuItem")
        '
        'KITonline
        '
        Me.KITonline.Image = Global.MellaRio.My.Resources.Resources.kit_icon
        Me.KITonline.Name = "KITonline"
        resources.ApplyResources(Me.KITonline, "KITonline")
        '
        'KITterminalFA
        '
        Me.KITterminalFA.Image = Global.MellaRio.My.Resources.Resources.kit_icon
        Me.KITterminalFA.Name = "KITterminalFA"
        resources.ApplyResources(Me.KITterminalFA, "KITterminalFA")
        '
        'Business_ru_Menu
        '
        Me.Business_ru_Menu.Image = Global.MellaRio.My.Resources.Resources.buisness_ru
        Me.Business_ru_Menu.Name = "Business_ru_Menu"
        resources.ApplyResources(Me.Business_ru_Menu, "Business_ru_Menu")
        '
        'InitPro_Menu
        '
        Me.InitPro_Menu.Image = Global.MellaRio.My.Resources.Resources.initpro
        Me.InitPro_Menu.Name = "InitPro_Menu"
        resources.ApplyResources(Me.InitPro_Menu, "InitPro_Menu")
        '
        'МодульКассаToolStripMenuItem
        '
        Me.МодульКассаToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.ModulKassa
        Me.МодульКассаToolStripMenuItem.Name = "МодульКассаToolStripMenuItem"
        resources.ApplyResources(Me.МодульКассаToolStripMenuItem, "МодульКассаToolStripMenuItem")
        '
        'HttpsmydatapiaadegrНалоговаяГрецииToolStripMenuItem
        '
        Me.HttpsmydatapiaadegrНалоговаяГрецииToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.GreecGov1
        Me.HttpsmydatapiaadegrНалоговаяГрецииToolStripMenuItem.Name = "HttpsmydatapiaadegrНалоговаяГрецииToolStripMenuItem"
        resources.ApplyResources(Me.HttpsmydatapiaadegrНалоговаяГрецииToolStripMenuItem, "HttpsmydatapiaadegrНалоговаяГрецииToolStripMenuItem")
        '
        'ToolStripMenuItem6
        '
        Me.ToolStripMenuItem6.Name = "ToolStripMenuItem6"
        resources.ApplyResources(Me.ToolStripMenuItem6, "ToolStripMenuItem6")
        '
        'ПлатёжнаяСистемаПоумолчаниюToolStripMenuItem
        '
        Me.ПлатёжнаяСистемаПоумолчаниюToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.gnome_settings_default_applications_8035
        Me.ПлатёжнаяСистемаПоумолчаниюToolStripMenuItem.Name = "ПлатёжнаяСистемаПоумолчаниюToolStripMenuItem"
        resources.ApplyResources(Me.ПлатёжнаяСистемаПоумолчаниюToolStripMenuItem, "ПлатёжнаяСистемаПоумолчаниюToolStripMenuItem")
        '
        'ClientsContext
        '
        Me.ClientsContext.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.РазрешенияToolStripMenuItem, Me.ЛоггированиеToolStripMenuItem, Me.ДополнительноToolStripMenuItem})
        Me.ClientsContext.Name = "ClientsContext"
        resources.ApplyResources(Me.ClientsContext, "ClientsContext")
        '
        'РазрешенияToolStripMenuItem
        '
        Me.РазрешенияToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.lock_small_gold
        Me.РазрешенияToolStripMenuItem.Name = "РазрешенияToolStripMenuItem"
        resources.ApplyResources(Me.РазрешенияToolStripMenuItem, "РазрешенияToolStripMenuItem")
        '
        'ЛоггированиеToolStripMenuItem
        '
        Me.ЛоггированиеToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.templates_7276
        Me.ЛоггированиеToolStripMenuItem.Name = "ЛоггированиеToolStripMenuItem"
        resources.ApplyResources(Me.ЛоггированиеToolStripMenuItem, "ЛоггированиеToolStripMenuItem")
        '
        'ДополнительноToolStripMenuItem
        '
        Me.ДополнительноToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.wrench_plus_7230
        Me.ДополнительноToolStripMenuItem.Name = "ДополнительноToolStripMenuItem"
        resources.ApplyResources(Me.ДополнительноToolStripMenuItem, "ДополнительноToolStripMenuItem")
        '
        'TVContext
        '
        Me.TVContext.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TVEngineAct1, Me.TVEngineAct2, Me.HTVToolStripMenuItem, Me.СмотрёшкаToolStripMenuItem, Me.TVIPMediaToolStripMenuItem, Me.ТринитиТВToolStripMenuItem, Me.ToolStripMenuItem10, Me.ОмегаТВToolStripMenuItem, Me.ProstoTVToolStripMenuItem, Me.MegogoToolStripMenuItem, Me.IPTVPORTALToolStripMenuItem, Me.WinkToolStripMenuItem, Me.TvimeToolStripMenuItem, Me.MooviToolStripMenuItem})
        Me.TVContext.Name = "TVContext"
        resources.ApplyResources(Me.TVContext, "TVContext")
        '
        'TVEngineAct1
        '
        Me.TVEngineAct1.Image = Global.MellaRio.My.Resources.Resources.danger2
        Me.TVEngineAct1.Name = "TVEngineAct1"
        resources.ApplyResources(Me.TVEngineAct1, "TVEngineAct1")
        '
        'TVEngineAct2
        '
        Me.TVEngineAct2.Name = "TVEngineAct2"
        resources.ApplyResources(Me.TVEngineAct2, "TVEngineAct2")
        '
        'HTVToolStripMenuItem
        '
        Me.HTVToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources._24h
        Me.HTVToolStripMenuItem.Name = "HTVToolStripMenuItem"
        resources.ApplyResources(Me.HTVToolStripMenuItem, "HTVToolStripMenuItem")
        '
        'СмотрёшкаToolStripMenuItem
        '
        Me.СмотрёшкаToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.smotreshka_tv
        Me.СмотрёшкаToolStripMenuItem.Name = "СмотрёшкаToolStripMenuItem"
        resources.ApplyResources(Me.СмотрёшкаToolStripMenuItem, "СмотрёшкаToolStripMenuItem")
        '
        'TVIPMediaToolStripMenuItem
        '
        resources.ApplyResources(Me.TVIPMediaToolStripMenuItem, "TVIPMediaToolStripMenuItem")
        Me.TVIPMediaToolStripMenuItem.Name = "TVIPMediaToolStripMenuItem"
        '
        'ТринитиТВToolStripMenuItem
        '
        Me.ТринитиТВToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.trinity
        Me.ТринитиТВToolStripMenuItem.Name = "ТринитиТВToolStripMenuItem"
        resources.ApplyResources(Me.ТринитиТВToolStripMenuItem, "ТринитиТВToolStripMenuItem")
        '
        'ToolStripMenuItem10
        '
        Me.ToolStripMenuItem10.Image = Global.MellaRio.My.Resources.Resources.Sweet
        Me.ToolStripMenuItem10.Name = "ToolStripMenuItem10"
        resources.ApplyResources(Me.ToolStripMenuItem10, "ToolStripMenuItem10")
        '
        'ОмегаТВToolStripMenuItem
        '
        Me.ОмегаТВToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.omegatv
        Me.ОмегаТВToolStripMenuItem.Name = "ОмегаТВToolStripMenuItem"
        resources.ApplyResources(Me.ОмегаТВToolStripMenuItem, "ОмегаТВToolStripMenuItem")
        '
        'ProstoTVToolStripMenuItem
        '
        Me.ProstoTVToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.prosto_tv
        Me.ProstoTVToolStripMenuItem.Name = "ProstoTVToolStripMenuItem"
        resources.ApplyResources(Me.ProstoTVToolStripMenuItem, "ProstoTVToolStripMenuItem")
        '
        'MegogoToolStripMenuItem
        '
        Me.MegogoToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.megogo
        Me.MegogoToolStripMenuItem.Name = "MegogoToolStripMenuItem"
        resources.ApplyResources(Me.MegogoToolStripMenuItem, "MegogoToolStripMenuItem")
        '
        'IPTVPORTALToolStripMenuItem
        '
        Me.IPTVPORTALToolStripMenuItem.Name = "IPTVPORTALToolStripMenuItem"
        resources.ApplyResources(Me.IPTVPORTALToolStripMenuItem, "IPTVPORTALToolStripMenuItem")
        '
        'WinkToolStripMenuItem
        '
        Me.WinkToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.wink
        Me.WinkToolStripMenuItem.Name = "WinkToolStripMenuItem"
        resources.ApplyResources(Me.WinkToolStripMenuItem, "WinkToolStripMenuItem")
        '
        'TvimeToolStripMenuItem
        '
        Me.TvimeToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.tvime
        Me.TvimeToolStripMenuItem.Name = "TvimeToolStripMenuItem"
        resources.ApplyResources(Me.TvimeToolStripMenuItem, "TvimeToolStripMenuItem")
        '
        'MooviToolStripMenuItem
        '
        Me.MooviToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.moovi
        Me.MooviToolStripMenuItem.Name = "MooviToolStripMenuItem"
        resources.ApplyResources(Me.MooviToolStripMenuItem, "MooviToolStripMenuItem")
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.СоздатьНесколькоПользователейToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        resources.ApplyResources(Me.ContextMenuStrip1, "ContextMenuStrip1")
        '
        'СоздатьНесколькоПользователейToolStripMenuItem
        '
        Me.СоздатьНесколькоПользователейToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.refresh_16
        Me.СоздатьНесколькоПользователейToolStripMenuItem.Name = "СоздатьНесколькоПользователейToolStripMenuItem"
        resources.ApplyResources(Me.СоздатьНесколькоПользователейToolStripMenuItem, "СоздатьНесколькоПользователейToolStripMenuItem")
        '
        'SyncContext
        '
        Me.SyncContext.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SoftEngineAct1, Me.SoftEngineAct2, Me.ToolStripMenuItem3, Me.ToolStripMenuItem4, Me.СинхронизацияСUserSideToolStripMenuItem, Me.СинхронизацияСFreeRADIUSToolStripMenuItem, Me.УправлениеMegafonSIMToolStripMenuItem, Me.СинхронизацияСZajzevToolStripMenuItem})
        Me.SyncContext.Name = "FinanceContext"
        resources.ApplyResources(Me.SyncContext, "SyncContext")
        '
        'SoftEngineAct1
        '
        Me.SoftEngineAct1.Image = Global.MellaRio.My.Resources.Resources.danger2
        Me.SoftEngineAct1.Name = "SoftEngineAct1"
        resources.ApplyResources(Me.SoftEngineAct1, "SoftEngineAct1")
        '
        'SoftEngineAct2
        '
        Me.SoftEngineAct2.Name = "SoftEngineAct2"
        resources.ApplyResources(Me.SoftEngineAct2, "SoftEngineAct2")
        '
        'ToolStripMenuItem3
        '
        Me.ToolStripMenuItem3.Image = Global.MellaRio.My.Resources.Resources.ti
        Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
        resources.ApplyResources(Me.ToolStripMenuItem3, "ToolStripMenuItem3")
        '
        'ToolStripMenuItem4
        '
        Me.ToolStripMenuItem4.Image = Global.MellaRio.My.Resources.Resources.skat_dpi
        Me.ToolStripMenuItem4.Name = "ToolStripMenuItem4"
        resources.ApplyResources(Me.ToolStripMenuItem4, "ToolStripMenuItem4")
        '
        'СинхронизацияСUserSideToolStripMenuItem
        '
        Me.СинхронизацияСUserSideToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.userside
        Me.СинхронизацияСUserSideToolStripMenuItem.Name = "СинхронизацияСUserSideToolStripMenuItem"
        resources.ApplyResources(Me.СинхронизацияСUserSideToolStripMenuItem, "СинхронизацияСUserSideToolStripMenuItem")
        '
        'СинхронизацияСFreeRADIUSToolStripMenuItem
        '
        Me.СинхронизацияСFreeRADIUSToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.FreeRADIUS
        Me.СинхронизацияСFreeRADIUSToolStripMenuItem.Name = "СинхронизацияСFreeRADIUSToolStripMenuItem"
        resources.ApplyResources(Me.СинхронизацияСFreeRADIUSToolStripMenuItem, "СинхронизацияСFreeRADIUSToolStripMenuItem")
        '
        'УправлениеMegafonSIMToolStripMenuItem
        '
        Me.УправлениеMegafonSIMToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.Megafon
        Me.УправлениеMegafonSIMToolStripMenuItem.Name = "УправлениеMegafonSIMToolStripMenuItem"
        resources.ApplyResources(Me.УправлениеMegafonSIMToolStripMenuItem, "УправлениеMegafonSIMToolStripMenuItem")
        '
        'СинхронизацияСZajzevToolStripMenuItem
        '
        Me.СинхронизацияСZajzevToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.zajzev
        Me.СинхронизацияСZajzevToolStripMenuItem.Name = "СинхронизацияСZajzevToolStripMenuItem"
        resources.ApplyResources(Me.СинхронизацияСZajzevToolStripMenuItem, "СинхронизацияСZajzevToolStripMenuItem")
        '
        'MainPanel
        '
        resources.ApplyResources(Me.MainPanel, "MainPanel")
        Me.MainPanel.Controls.Add(Me.TabControl1)
        Me.MainPanel.Name = "MainPanel"
        '
        'ContextMenuStrip2
        '
        Me.ContextMenuStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem11, Me.OfdataruToolStripMenuItem})
        Me.ContextMenuStrip2.Name = "ContextMenuStrip1"
        resources.ApplyResources(Me.ContextMenuStrip2, "ContextMenuStrip2")
        '
        'ToolStripMenuItem11
        '
        Me.ToolStripMenuItem11.Image = Global.MellaRio.My.Resources.Resources.yamap
        Me.ToolStripMenuItem11.Name = "ToolStripMenuItem11"
        resources.ApplyResources(Me.ToolStripMenuItem11, "ToolStripMenuItem11")
        '
        'OfdataruToolStripMenuItem
        '
        Me.OfdataruToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.ofdata
        Me.OfdataruToolStripMenuItem.Name = "OfdataruToolStripMenuItem"
        resources.ApplyResources(Me.OfdataruToolStripMenuItem, "OfdataruToolStripMenuItem")
        '
        'MyConfig_new
        '
        Me.AcceptButton = Me.OKButton
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.CancelButton = Me.CButton
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.Button7)
        Me.Controls.Add(Me.CButton)
        Me.Controls.Add(Me.OKButton)
        Me.Controls.Add(Me.MainPanel)
        Me.Controls.Add(Me.HidePassCheck)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.SpeedInCap)
        Me.Controls.Add(Me.UseAutoBlock)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "MyConfig_new"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPanel1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.Panel5.ResumeLayout(False)
        Me.Panel5.PerformLayout()
        Me.TabPage3.ResumeLayout(False)
        Me.TabPanel2.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        Me.ActPanel.ResumeLayout(False)
        Me.ActPanel.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.PortPanel2.ResumeLayout(False)
        Me.PortPanel2.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.PortPanel.ResumeLayout(False)
        Me.PortPanel.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        CType(Me.LogoPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.FinanceContext.ResumeLayout(False)
        Me.OnlinePaymentContext.ResumeLayout(False)
        Me.ClientsContext.ResumeLayout(False)
        Me.TVContext.ResumeLayout(False)
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.SyncContext.ResumeLayout(False)
        Me.MainPanel.ResumeLayout(False)
        Me.ContextMenuStrip2.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
