Namespace ZentaLia
Partial Class MyConfig
    Inherits System.Windows.Forms.Form

    'Windows Form Designer requires the following procedure
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MyConfig))
        Me.Button3 = New System.Windows.Forms.Button()
        Me.DSNt = New System.Windows.Forms.TextBox()
        Me.SVC = New System.Windows.Forms.CheckBox()
        Me.RefreshText = New System.Windows.Forms.TextBox()
        Me.TimeCheck = New System.Windows.Forms.CheckBox()
        Me.CheckBox3 = New System.Windows.Forms.CheckBox()
        Me.NoMoneyToWeb = New System.Windows.Forms.CheckBox()
        Me.Button7 = New System.Windows.Forms.Button()
        Me.SaveSpeeds = New System.Windows.Forms.CheckBox()
        Me.SelectWEBFolder = New System.Windows.Forms.Button()
        Me.WEBPath = New System.Windows.Forms.TextBox()
        Me.WEBDebug = New System.Windows.Forms.CheckBox()
        Me.CMDsPerTick = New System.Windows.Forms.TextBox()
        Me.LogoPictureBox = New System.Windows.Forms.PictureBox()
        Me.IpCheck = New System.Windows.Forms.CheckBox()
        Me.UseFTPConfig = New System.Windows.Forms.CheckBox()
        Me.SleepGane = New System.Windows.Forms.TextBox()
        Me.NoMoneyToWeb2 = New System.Windows.Forms.CheckBox()
        Me.Button11 = New System.Windows.Forms.Button()
        Me.PreventSleep = New System.Windows.Forms.CheckBox()
        Me.MySQL_DB_Name = New System.Windows.Forms.TextBox()
        Me.MySQLserver = New System.Windows.Forms.TextBox()
        Me.MySQL_Login = New System.Windows.Forms.TextBox()
        Me.MySQL_Pass = New System.Windows.Forms.TextBox()
        Me.AutoLogin = New System.Windows.Forms.CheckBox()
        Me.CanSendMoney = New System.Windows.Forms.CheckBox()
        Me.UseWEBAuth = New System.Windows.Forms.CheckBox()
        Me.UseCardEnter = New System.Windows.Forms.CheckBox()
        Me.EnablePayCreditCards = New System.Windows.Forms.CheckBox()
        Me.EnableUseServices = New System.Windows.Forms.CheckBox()
        Me.AllowAutoCredit = New System.Windows.Forms.CheckBox()
        Me.EnablePayWithPayeer = New System.Windows.Forms.CheckBox()
        Me.HTTP_Back = New System.Windows.Forms.TextBox()
        Me.ActivateInAllTiks = New System.Windows.Forms.CheckBox()
        Me.ActivatePicture = New System.Windows.Forms.PictureBox()
        Me.ActivatePayModule = New System.Windows.Forms.Button()
        Me.Button18 = New System.Windows.Forms.Button()
        Me.UsePayBonus = New System.Windows.Forms.CheckBox()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.UsePhpTime = New System.Windows.Forms.CheckBox()
        Me.AdminAlarm = New System.Windows.Forms.CheckBox()
        Me.FirstLogonPage = New System.Windows.Forms.TextBox()
        Me.SyncMoneyInDBAndInConfig = New System.Windows.Forms.CheckBox()
        Me.PaySite = New System.Windows.Forms.TextBox()
        Me.BalanceContext = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuItem4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Button9 = New System.Windows.Forms.Button()
        Me.Button10 = New System.Windows.Forms.Button()
        Me.EnableKass = New System.Windows.Forms.CheckBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.TimeContext = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ДобавитьИнтервалToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.УдалитьИнтервалToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ОграниченияСкоростиToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TabPage5 = New System.Windows.Forms.TabPage()
        Me.WebBox = New System.Windows.Forms.GroupBox()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.TabControl3 = New System.Windows.Forms.TabControl()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.UserCanChangeWEBlanguage = New System.Windows.Forms.CheckBox()
        Me.WEB_Language = New System.Windows.Forms.ComboBox()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.Button31 = New System.Windows.Forms.Button()
        Me.FlowButton = New System.Windows.Forms.Button()
        Me.FTP = New System.Windows.Forms.RadioButton()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.SBM = New System.Windows.Forms.RadioButton()
        Me.MySQL_Port = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TabPage9 = New System.Windows.Forms.TabPage()
        Me.AutoPrintReceipt = New System.Windows.Forms.CheckBox()
        Me.DoubleReceipt = New System.Windows.Forms.CheckBox()
        Me.KassaBox = New System.Windows.Forms.GroupBox()
        Me.Button12 = New System.Windows.Forms.Button()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.TabPage10 = New System.Windows.Forms.TabPage()
        Me.JavaIP = New System.Windows.Forms.CheckBox()
        Me.WhenLogonGotoHotspot = New System.Windows.Forms.CheckBox()
        Me.Button22 = New System.Windows.Forms.Button()
        Me.FirstLogonPanel = New System.Windows.Forms.Panel()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.ShowContractOnFirstLogon = New System.Windows.Forms.CheckBox()
        Me.TabPage15 = New System.Windows.Forms.TabPage()
        Me.TabControl5 = New System.Windows.Forms.TabControl()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.TabControl7 = New System.Windows.Forms.TabControl()
        Me.TabPage18 = New System.Windows.Forms.TabPage()
        Me.Button40 = New System.Windows.Forms.Button()
        Me.UseYaMoney = New System.Windows.Forms.CheckBox()
        Me.EnablePayROBOKASSA = New System.Windows.Forms.CheckBox()
        Me.UsePayplug = New System.Windows.Forms.CheckBox()
        Me.Button23 = New System.Windows.Forms.Button()
        Me.PayeerPreference = New System.Windows.Forms.Button()
        Me.Button26 = New System.Windows.Forms.Button()
        Me.LipPayPreference = New System.Windows.Forms.Button()
        Me.UseQiwiBox = New System.Windows.Forms.CheckBox()
        Me.Button24 = New System.Windows.Forms.Button()
        Me.TabPage19 = New System.Windows.Forms.TabPage()
        Me.Button45 = New System.Windows.Forms.Button()
        Me.UseTinkoff = New System.Windows.Forms.CheckBox()
        Me.Button41 = New System.Windows.Forms.Button()
        Me.UseSmsPayment = New System.Windows.Forms.CheckBox()
        Me.Button37 = New System.Windows.Forms.Button()
        Me.UseEmailPayment = New System.Windows.Forms.CheckBox()
        Me.TabPage8 = New System.Windows.Forms.TabPage()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.TabControl6 = New System.Windows.Forms.TabControl()
        Me.TabPage11 = New System.Windows.Forms.TabPage()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.Button43 = New System.Windows.Forms.Button()
        Me.UseSber = New System.Windows.Forms.CheckBox()
        Me.Button35 = New System.Windows.Forms.Button()
        Me.UseQiwi = New System.Windows.Forms.CheckBox()
        Me.Button39 = New System.Windows.Forms.Button()
        Me.UseOnpay = New System.Windows.Forms.CheckBox()
        Me.UseComepay = New System.Windows.Forms.CheckBox()
        Me.UsePrivat24 = New System.Windows.Forms.CheckBox()
        Me.Button5 = New System.Windows.Forms.Button()
        Me.UseKrasplat = New System.Windows.Forms.CheckBox()
        Me.Button17 = New System.Windows.Forms.Button()
        Me.Button27 = New System.Windows.Forms.Button()
        Me.TabPage17 = New System.Windows.Forms.TabPage()
        Me.Button36 = New System.Windows.Forms.Button()
        Me.UseTelCell = New System.Windows.Forms.CheckBox()
        Me.Button32 = New System.Windows.Forms.Button()
        Me.UseCitypaySU = New System.Windows.Forms.CheckBox()
        Me.Button30 = New System.Windows.Forms.Button()
        Me.Button34 = New System.Windows.Forms.Button()
        Me.UseCity24 = New System.Windows.Forms.CheckBox()
        Me.Button33 = New System.Windows.Forms.Button()
        Me.UseEasypaySU = New System.Windows.Forms.CheckBox()
        Me.Button29 = New System.Windows.Forms.Button()
        Me.UseCitypay = New System.Windows.Forms.CheckBox()
        Me.UseNonStop = New System.Windows.Forms.CheckBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.Button19 = New System.Windows.Forms.Button()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.TabPage20 = New System.Windows.Forms.TabPage()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.ActivatePicture2 = New System.Windows.Forms.PictureBox()
        Me.ActivateTVModule = New System.Windows.Forms.Button()
        Me.UseSmotreshka = New System.Windows.Forms.CheckBox()
        Me.Button44 = New System.Windows.Forms.Button()
        Me.TabPage12 = New System.Windows.Forms.TabPage()
        Me.TabControl4 = New System.Windows.Forms.TabControl()
        Me.TabPage13 = New System.Windows.Forms.TabPage()
        Me.GroupBox9 = New System.Windows.Forms.GroupBox()
        Me.Button38 = New System.Windows.Forms.Button()
        Me.Email_Registr = New System.Windows.Forms.CheckBox()
        Me.GroupBox10 = New System.Windows.Forms.GroupBox()
        Me.Button28 = New System.Windows.Forms.Button()
        Me.WEB_Pass_Restore_Email = New System.Windows.Forms.CheckBox()
        Me.SMS_RestoreWithoutLogin = New System.Windows.Forms.CheckBox()
        Me.Button16 = New System.Windows.Forms.Button()
        Me.WEB_Pass_Restore = New System.Windows.Forms.CheckBox()
        Me.Button15 = New System.Windows.Forms.Button()
        Me.UserCanChangePassword = New System.Windows.Forms.CheckBox()
        Me.Button14 = New System.Windows.Forms.Button()
        Me.SMS_Registr = New System.Windows.Forms.CheckBox()
        Me.Button8 = New System.Windows.Forms.Button()
        Me.UserCanChangeTarif = New System.Windows.Forms.CheckBox()
        Me.EnablePayCards = New System.Windows.Forms.CheckBox()
        Me.TabPage14 = New System.Windows.Forms.TabPage()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.EmailsToTickets = New System.Windows.Forms.TextBox()
        Me.LKStartWithNews = New System.Windows.Forms.CheckBox()
        Me.ShowNews = New System.Windows.Forms.CheckBox()
        Me.UserCanStartAt1st = New System.Windows.Forms.CheckBox()
        Me.ArchiveWEBLogin = New System.Windows.Forms.CheckBox()
        Me.ClientCanReadTickets = New System.Windows.Forms.CheckBox()
        Me.TicketToEmail = New System.Windows.Forms.CheckBox()
        Me.TabPage16 = New System.Windows.Forms.TabPage()
        Me.SavePPP_IPs = New System.Windows.Forms.CheckBox()
        Me.SaveTrafOfDay = New System.Windows.Forms.CheckBox()
        Me.SaveChangeOnOfflineStatus = New System.Windows.Forms.CheckBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.EnableWEB = New System.Windows.Forms.CheckBox()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.TabControl2 = New System.Windows.Forms.TabControl()
        Me.TabPage7 = New System.Windows.Forms.TabPage()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.ToolStrip2 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButton4 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton5 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton6 = New System.Windows.Forms.ToolStripButton()
        Me.TiksList = New System.Windows.Forms.ListView()
        Me.ColumnHeader9 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader10 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader11 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.TiksContext = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ДобавитьКарточкуToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.УдалитьКарточкуToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripSeparator()
        Me.ИзменитьToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ImageList2 = New System.Windows.Forms.ImageList(Me.components)
        Me.GroupBox6 = New System.Windows.Forms.GroupBox()
        Me.AgentParams = New System.Windows.Forms.Button()
        Me.Button13 = New System.Windows.Forms.Button()
        Me.TabPage6 = New System.Windows.Forms.TabPage()
        Me.GroupBox7 = New System.Windows.Forms.GroupBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.ConfigPath = New System.Windows.Forms.ComboBox()
        Me.InfiniteAPIConnection = New System.Windows.Forms.CheckBox()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.MikroREMOTE_Port = New System.Windows.Forms.TextBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.Button42 = New System.Windows.Forms.Button()
        Me.Button25 = New System.Windows.Forms.Button()
        Me.Button21 = New System.Windows.Forms.Button()
        Me.UpdBox = New System.Windows.Forms.CheckBox()
        Me.SpdBox = New System.Windows.Forms.GroupBox()
        Me.GanePanel = New System.Windows.Forms.Panel()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.GaneCheck = New System.Windows.Forms.CheckBox()
        Me.TimeList = New System.Windows.Forms.ListView()
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader3 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader8 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader5 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader6 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.Button6 = New System.Windows.Forms.Button()
        Me.LabelVersion = New System.Windows.Forms.Label()
        Me.LabelCopyright = New System.Windows.Forms.Label()
        Me.LabelCompanyName = New System.Windows.Forms.Label()
        Me.TextBoxDescription = New System.Windows.Forms.TextBox()
        Me.LabelProductName = New System.Windows.Forms.Label()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.Button20 = New System.Windows.Forms.Button()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.SelTimer = New System.Windows.Forms.Timer(Me.components)
        Me.PayAlertPanel = New System.Windows.Forms.Panel()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        CType(Me.LogoPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ActivatePicture, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.BalanceContext.SuspendLayout()
        Me.TimeContext.SuspendLayout()
        Me.TabPage5.SuspendLayout()
        Me.WebBox.SuspendLayout()
        Me.Panel6.SuspendLayout()
        Me.TabControl3.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.TabPage9.SuspendLayout()
        Me.KassaBox.SuspendLayout()
        Me.TabPage10.SuspendLayout()
        Me.FirstLogonPanel.SuspendLayout()
        Me.TabPage15.SuspendLayout()
        Me.TabControl5.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.TabControl7.SuspendLayout()
        Me.TabPage18.SuspendLayout()
        Me.TabPage19.SuspendLayout()
        Me.TabPage8.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.TabControl6.SuspendLayout()
        Me.TabPage11.SuspendLayout()
        Me.TabPage17.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.TabPage20.SuspendLayout()
        CType(Me.ActivatePicture2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage12.SuspendLayout()
        Me.TabControl4.SuspendLayout()
        Me.TabPage13.SuspendLayout()
        Me.GroupBox9.SuspendLayout()
        Me.GroupBox10.SuspendLayout()
        Me.TabPage14.SuspendLayout()
        Me.TabPage16.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.TabControl2.SuspendLayout()
        Me.TabPage7.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.ToolStrip2.SuspendLayout()
        Me.TiksContext.SuspendLayout()
        Me.GroupBox6.SuspendLayout()
        Me.TabPage6.SuspendLayout()
        Me.GroupBox7.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.SpdBox.SuspendLayout()
        Me.GanePanel.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.PayAlertPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'Button3
        '
        Me.Button3.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button3, "Button3")
        Me.Button3.Name = "Button3"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'DSNt
        '
        Me.DSNt.BackColor = System.Drawing.Color.White
        Me.DSNt.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.DSNt.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.DSNt, "DSNt")
        Me.DSNt.Name = "DSNt"
        Me.ToolTip1.SetToolTip(Me.DSNt, resources.GetString("DSNt.ToolTip"))
        '
        'SVC
        '
        resources.ApplyResources(Me.SVC, "SVC")
        Me.SVC.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SVC.Name = "SVC"
        Me.SVC.UseVisualStyleBackColor = True
        '
        'RefreshText
        '
        Me.RefreshText.BackColor = System.Drawing.Color.White
        Me.RefreshText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.RefreshText.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.RefreshText, "RefreshText")
        Me.RefreshText.Name = "RefreshText"
        '
        'TimeCheck
        '
        resources.ApplyResources(Me.TimeCheck, "TimeCheck")
        Me.TimeCheck.Cursor = System.Windows.Forms.Cursors.Hand
        Me.TimeCheck.Name = "TimeCheck"
        Me.TimeCheck.UseVisualStyleBackColor = True
        '
        'CheckBox3
        '
        resources.ApplyResources(Me.CheckBox3, "CheckBox3")
        Me.CheckBox3.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CheckBox3.Name = "CheckBox3"
        Me.CheckBox3.UseVisualStyleBackColor = True
        '
        'NoMoneyToWeb
        '
        resources.ApplyResources(Me.NoMoneyToWeb, "NoMoneyToWeb")
        Me.NoMoneyToWeb.Cursor = System.Windows.Forms.Cursors.Hand
        Me.NoMoneyToWeb.Name = "NoMoneyToWeb"
        Me.NoMoneyToWeb.UseVisualStyleBackColor = True
        '
        'Button7
        '
        Me.Button7.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button7, "Button7")
        Me.Button7.Image = My.Resources.Resources.configure1
        Me.Button7.Name = "Button7"
        Me.Button7.UseVisualStyleBackColor = True
        '
        'SaveSpeeds
        '
        resources.ApplyResources(Me.SaveSpeeds, "SaveSpeeds")
        Me.SaveSpeeds.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SaveSpeeds.Name = "SaveSpeeds"
        Me.SaveSpeeds.UseVisualStyleBackColor = True
        '
        'SelectWEBFolder
        '
        Me.SelectWEBFolder.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.SelectWEBFolder, "SelectWEBFolder")
        Me.SelectWEBFolder.Name = "SelectWEBFolder"
        Me.SelectWEBFolder.UseVisualStyleBackColor = True
        '
        'WEBPath
        '
        Me.WEBPath.BackColor = System.Drawing.Color.White
        Me.WEBPath.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.WEBPath.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.WEBPath.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.WEBPath, "WEBPath")
        Me.WEBPath.Name = "WEBPath"
        '
        'WEBDebug
        '
        resources.ApplyResources(Me.WEBDebug, "WEBDebug")
        Me.WEBDebug.Cursor = System.Windows.Forms.Cursors.Hand
        Me.WEBDebug.ForeColor = System.Drawing.SystemColors.AppWorkspace
        Me.WEBDebug.Name = "WEBDebug"
        Me.WEBDebug.UseVisualStyleBackColor = True
        '
        'CMDsPerTick
        '
        Me.CMDsPerTick.BackColor = System.Drawing.Color.White
        Me.CMDsPerTick.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.CMDsPerTick.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.CMDsPerTick, "CMDsPerTick")
        Me.CMDsPerTick.Name = "CMDsPerTick"
        '
        'LogoPictureBox
        '
        Me.LogoPictureBox.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.LogoPictureBox, "LogoPictureBox")
        Me.LogoPictureBox.Name = "LogoPictureBox"
        Me.LogoPictureBox.TabStop = False
        '
        'IpCheck
        '
        resources.ApplyResources(Me.IpCheck, "IpCheck")
        Me.IpCheck.Cursor = System.Windows.Forms.Cursors.Hand
        Me.IpCheck.Name = "IpCheck"
        Me.IpCheck.UseVisualStyleBackColor = True
        '
        'UseFTPConfig
        '
        resources.ApplyResources(Me.UseFTPConfig, "UseFTPConfig")
        Me.UseFTPConfig.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseFTPConfig.Name = "UseFTPConfig"
        Me.UseFTPConfig.UseVisualStyleBackColor = True
        '
        'SleepGane
        '
        Me.SleepGane.AcceptsTab = True
        Me.SleepGane.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.SleepGane, "SleepGane")
        Me.SleepGane.Name = "SleepGane"
        '
        'NoMoneyToWeb2
        '
        resources.ApplyResources(Me.NoMoneyToWeb2, "NoMoneyToWeb2")
        Me.NoMoneyToWeb2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.NoMoneyToWeb2.Name = "NoMoneyToWeb2"
        Me.NoMoneyToWeb2.UseVisualStyleBackColor = True
        '
        'Button11
        '
        Me.Button11.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button11, "Button11")
        Me.Button11.Image = My.Resources.Resources.configure1
        Me.Button11.Name = "Button11"
        Me.Button11.UseVisualStyleBackColor = True
        '
        'PreventSleep
        '
        resources.ApplyResources(Me.PreventSleep, "PreventSleep")
        Me.PreventSleep.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PreventSleep.Name = "PreventSleep"
        Me.PreventSleep.UseVisualStyleBackColor = True
        '
        'MySQL_DB_Name
        '
        Me.MySQL_DB_Name.BackColor = System.Drawing.Color.White
        Me.MySQL_DB_Name.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.MySQL_DB_Name.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.MySQL_DB_Name, "MySQL_DB_Name")
        Me.MySQL_DB_Name.Name = "MySQL_DB_Name"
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
        'MySQL_Login
        '
        Me.MySQL_Login.BackColor = System.Drawing.Color.White
        Me.MySQL_Login.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.MySQL_Login.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.MySQL_Login, "MySQL_Login")
        Me.MySQL_Login.Name = "MySQL_Login"
        '
        'MySQL_Pass
        '
        Me.MySQL_Pass.BackColor = System.Drawing.Color.White
        Me.MySQL_Pass.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.MySQL_Pass.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.MySQL_Pass, "MySQL_Pass")
        Me.MySQL_Pass.Name = "MySQL_Pass"
        '
        'AutoLogin
        '
        resources.ApplyResources(Me.AutoLogin, "AutoLogin")
        Me.AutoLogin.Cursor = System.Windows.Forms.Cursors.Hand
        Me.AutoLogin.Name = "AutoLogin"
        Me.ToolTip1.SetToolTip(Me.AutoLogin, resources.GetString("AutoLogin.ToolTip"))
        Me.AutoLogin.UseVisualStyleBackColor = True
        '
        'CanSendMoney
        '
        resources.ApplyResources(Me.CanSendMoney, "CanSendMoney")
        Me.CanSendMoney.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CanSendMoney.Name = "CanSendMoney"
        Me.CanSendMoney.UseVisualStyleBackColor = True
        '
        'UseWEBAuth
        '
        resources.ApplyResources(Me.UseWEBAuth, "UseWEBAuth")
        Me.UseWEBAuth.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseWEBAuth.Name = "UseWEBAuth"
        Me.UseWEBAuth.UseVisualStyleBackColor = True
        '
        'UseCardEnter
        '
        resources.ApplyResources(Me.UseCardEnter, "UseCardEnter")
        Me.UseCardEnter.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseCardEnter.Name = "UseCardEnter"
        Me.UseCardEnter.UseVisualStyleBackColor = True
        '
        'EnablePayCreditCards
        '
        resources.ApplyResources(Me.EnablePayCreditCards, "EnablePayCreditCards")
        Me.EnablePayCreditCards.Cursor = System.Windows.Forms.Cursors.Hand
        Me.EnablePayCreditCards.Name = "EnablePayCreditCards"
        Me.EnablePayCreditCards.UseVisualStyleBackColor = True
        '
        'EnableUseServices
        '
        resources.ApplyResources(Me.EnableUseServices, "EnableUseServices")
        Me.EnableUseServices.Cursor = System.Windows.Forms.Cursors.Hand
        Me.EnableUseServices.Name = "EnableUseServices"
        Me.EnableUseServices.UseVisualStyleBackColor = True
        '
        'AllowAutoCredit
        '
        resources.ApplyResources(Me.AllowAutoCredit, "AllowAutoCredit")
        Me.AllowAutoCredit.Cursor = System.Windows.Forms.Cursors.Hand
        Me.AllowAutoCredit.Name = "AllowAutoCredit"
        Me.AllowAutoCredit.UseVisualStyleBackColor = True
        '
        'EnablePayWithPayeer
        '
        resources.ApplyResources(Me.EnablePayWithPayeer, "EnablePayWithPayeer")
        Me.EnablePayWithPayeer.Cursor = System.Windows.Forms.Cursors.Hand
        Me.EnablePayWithPayeer.Name = "EnablePayWithPayeer"
        Me.EnablePayWithPayeer.UseVisualStyleBackColor = True
        '
        'HTTP_Back
        '
        Me.HTTP_Back.BackColor = System.Drawing.Color.White
        Me.HTTP_Back.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.HTTP_Back.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.HTTP_Back, "HTTP_Back")
        Me.HTTP_Back.Name = "HTTP_Back"
        '
        'ActivateInAllTiks
        '
        resources.ApplyResources(Me.ActivateInAllTiks, "ActivateInAllTiks")
        Me.ActivateInAllTiks.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ActivateInAllTiks.Name = "ActivateInAllTiks"
        Me.ActivateInAllTiks.UseVisualStyleBackColor = True
        '
        'ActivatePicture
        '
        Me.ActivatePicture.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ActivatePicture.Image = My.Resources.Resources.danger2
        resources.ApplyResources(Me.ActivatePicture, "ActivatePicture")
        Me.ActivatePicture.Name = "ActivatePicture"
        Me.ActivatePicture.TabStop = False
        '
        'ActivatePayModule
        '
        Me.ActivatePayModule.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.ActivatePayModule, "ActivatePayModule")
        Me.ActivatePayModule.Name = "ActivatePayModule"
        Me.ActivatePayModule.UseVisualStyleBackColor = True
        '
        'Button18
        '
        Me.Button18.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button18, "Button18")
        Me.Button18.Name = "Button18"
        Me.Button18.UseVisualStyleBackColor = True
        '
        'UsePayBonus
        '
        resources.ApplyResources(Me.UsePayBonus, "UsePayBonus")
        Me.UsePayBonus.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UsePayBonus.Name = "UsePayBonus"
        Me.UsePayBonus.UseVisualStyleBackColor = True
        '
        'Button4
        '
        Me.Button4.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button4, "Button4")
        Me.Button4.Image = My.Resources.Resources.mail_forward
        Me.Button4.Name = "Button4"
        Me.Button4.UseVisualStyleBackColor = True
        '
        'UsePhpTime
        '
        resources.ApplyResources(Me.UsePhpTime, "UsePhpTime")
        Me.UsePhpTime.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UsePhpTime.Name = "UsePhpTime"
        Me.UsePhpTime.UseVisualStyleBackColor = True
        '
        'AdminAlarm
        '
        resources.ApplyResources(Me.AdminAlarm, "AdminAlarm")
        Me.AdminAlarm.Cursor = System.Windows.Forms.Cursors.Hand
        Me.AdminAlarm.Name = "AdminAlarm"
        Me.AdminAlarm.UseVisualStyleBackColor = True
        '
        'FirstLogonPage
        '
        Me.FirstLogonPage.BackColor = System.Drawing.Color.White
        Me.FirstLogonPage.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.FirstLogonPage.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.FirstLogonPage.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.FirstLogonPage, "FirstLogonPage")
        Me.FirstLogonPage.Name = "FirstLogonPage"
        Me.FirstLogonPage.TabStop = False
        Me.ToolTip1.SetToolTip(Me.FirstLogonPage, resources.GetString("FirstLogonPage.ToolTip"))
        '
        'SyncMoneyInDBAndInConfig
        '
        resources.ApplyResources(Me.SyncMoneyInDBAndInConfig, "SyncMoneyInDBAndInConfig")
        Me.SyncMoneyInDBAndInConfig.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SyncMoneyInDBAndInConfig.Name = "SyncMoneyInDBAndInConfig"
        Me.SyncMoneyInDBAndInConfig.UseVisualStyleBackColor = True
        '
        'PaySite
        '
        Me.PaySite.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.PaySite, "PaySite")
        Me.PaySite.Name = "PaySite"
        '
        'BalanceContext
        '
        Me.BalanceContext.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem4})
        Me.BalanceContext.Name = "TimeContext"
        resources.ApplyResources(Me.BalanceContext, "BalanceContext")
        '
        'ToolStripMenuItem4
        '
        resources.ApplyResources(Me.ToolStripMenuItem4, "ToolStripMenuItem4")
        Me.ToolStripMenuItem4.Name = "ToolStripMenuItem4"
        '
        'Button9
        '
        Me.Button9.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button9, "Button9")
        Me.Button9.Name = "Button9"
        Me.Button9.UseVisualStyleBackColor = True
        '
        'Button10
        '
        Me.Button10.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button10, "Button10")
        Me.Button10.Image = My.Resources.Resources.r_interface
        Me.Button10.Name = "Button10"
        Me.Button10.UseVisualStyleBackColor = True
        '
        'EnableKass
        '
        resources.ApplyResources(Me.EnableKass, "EnableKass")
        Me.EnableKass.Cursor = System.Windows.Forms.Cursors.Hand
        Me.EnableKass.Name = "EnableKass"
        Me.EnableKass.UseVisualStyleBackColor = True
        '
        'Button1
        '
        resources.ApplyResources(Me.Button1, "Button1")
        Me.Button1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button1.Name = "Button1"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Button2
        '
        resources.ApplyResources(Me.Button2, "Button2")
        Me.Button2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button2.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button2.Name = "Button2"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'TimeContext
        '
        Me.TimeContext.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ДобавитьИнтервалToolStripMenuItem, Me.УдалитьИнтервалToolStripMenuItem, Me.ToolStripMenuItem1, Me.ОграниченияСкоростиToolStripMenuItem})
        Me.TimeContext.Name = "TimeContext"
        resources.ApplyResources(Me.TimeContext, "TimeContext")
        '
        'ДобавитьИнтервалToolStripMenuItem
        '
        resources.ApplyResources(Me.ДобавитьИнтервалToolStripMenuItem, "ДобавитьИнтервалToolStripMenuItem")
        Me.ДобавитьИнтервалToolStripMenuItem.Name = "ДобавитьИнтервалToolStripMenuItem"
        '
        'УдалитьИнтервалToolStripMenuItem
        '
        resources.ApplyResources(Me.УдалитьИнтервалToolStripMenuItem, "УдалитьИнтервалToolStripMenuItem")
        Me.УдалитьИнтервалToolStripMenuItem.Name = "УдалитьИнтервалToolStripMenuItem"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        resources.ApplyResources(Me.ToolStripMenuItem1, "ToolStripMenuItem1")
        '
        'ОграниченияСкоростиToolStripMenuItem
        '
        resources.ApplyResources(Me.ОграниченияСкоростиToolStripMenuItem, "ОграниченияСкоростиToolStripMenuItem")
        Me.ОграниченияСкоростиToolStripMenuItem.Name = "ОграниченияСкоростиToolStripMenuItem"
        '
        'TabPage5
        '
        Me.TabPage5.Controls.Add(Me.WebBox)
        Me.TabPage5.Controls.Add(Me.EnableWEB)
        resources.ApplyResources(Me.TabPage5, "TabPage5")
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.UseVisualStyleBackColor = True
        '
        'WebBox
        '
        resources.ApplyResources(Me.WebBox, "WebBox")
        Me.WebBox.Controls.Add(Me.Panel6)
        Me.WebBox.Controls.Add(Me.TabControl3)
        Me.WebBox.Controls.Add(Me.WEBDebug)
        Me.WebBox.Name = "WebBox"
        Me.WebBox.TabStop = False
        '
        'Panel6
        '
        resources.ApplyResources(Me.Panel6, "Panel6")
        Me.Panel6.Controls.Add(Me.Label7)
        Me.Panel6.Controls.Add(Me.Label18)
        Me.Panel6.Controls.Add(Me.Label12)
        Me.Panel6.Controls.Add(Me.Label14)
        Me.Panel6.Name = "Panel6"
        '
        'Label7
        '
        resources.ApplyResources(Me.Label7, "Label7")
        Me.Label7.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Label7.ForeColor = System.Drawing.Color.Blue
        Me.Label7.Name = "Label7"
        '
        'Label18
        '
        resources.ApplyResources(Me.Label18, "Label18")
        Me.Label18.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Label18.ForeColor = System.Drawing.Color.Blue
        Me.Label18.Name = "Label18"
        '
        'Label12
        '
        resources.ApplyResources(Me.Label12, "Label12")
        Me.Label12.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Label12.ForeColor = System.Drawing.Color.Blue
        Me.Label12.Name = "Label12"
        '
        'Label14
        '
        resources.ApplyResources(Me.Label14, "Label14")
        Me.Label14.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Label14.Name = "Label14"
        '
        'TabControl3
        '
        resources.ApplyResources(Me.TabControl3, "TabControl3")
        Me.TabControl3.Controls.Add(Me.TabPage4)
        Me.TabControl3.Controls.Add(Me.TabPage9)
        Me.TabControl3.Controls.Add(Me.TabPage10)
        Me.TabControl3.Controls.Add(Me.TabPage15)
        Me.TabControl3.Controls.Add(Me.TabPage20)
        Me.TabControl3.Controls.Add(Me.TabPage12)
        Me.TabControl3.Name = "TabControl3"
        Me.TabControl3.SelectedIndex = 0
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.UserCanChangeWEBlanguage)
        Me.TabPage4.Controls.Add(Me.WEB_Language)
        Me.TabPage4.Controls.Add(Me.Label25)
        Me.TabPage4.Controls.Add(Me.Button31)
        Me.TabPage4.Controls.Add(Me.FlowButton)
        Me.TabPage4.Controls.Add(Me.MySQLserver)
        Me.TabPage4.Controls.Add(Me.SelectWEBFolder)
        Me.TabPage4.Controls.Add(Me.FTP)
        Me.TabPage4.Controls.Add(Me.WEBPath)
        Me.TabPage4.Controls.Add(Me.Label11)
        Me.TabPage4.Controls.Add(Me.SBM)
        Me.TabPage4.Controls.Add(Me.MySQL_Port)
        Me.TabPage4.Controls.Add(Me.Label10)
        Me.TabPage4.Controls.Add(Me.Label6)
        Me.TabPage4.Controls.Add(Me.MySQL_Login)
        Me.TabPage4.Controls.Add(Me.DSNt)
        Me.TabPage4.Controls.Add(Me.Label9)
        Me.TabPage4.Controls.Add(Me.Label16)
        Me.TabPage4.Controls.Add(Me.MySQL_Pass)
        Me.TabPage4.Controls.Add(Me.Label3)
        Me.TabPage4.Controls.Add(Me.MySQL_DB_Name)
        Me.TabPage4.Controls.Add(Me.Label4)
        Me.TabPage4.Controls.Add(Me.Label5)
        Me.TabPage4.Controls.Add(Me.Button3)
        resources.ApplyResources(Me.TabPage4, "TabPage4")
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'UserCanChangeWEBlanguage
        '
        resources.ApplyResources(Me.UserCanChangeWEBlanguage, "UserCanChangeWEBlanguage")
        Me.UserCanChangeWEBlanguage.Checked = True
        Me.UserCanChangeWEBlanguage.CheckState = System.Windows.Forms.CheckState.Checked
        Me.UserCanChangeWEBlanguage.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UserCanChangeWEBlanguage.Name = "UserCanChangeWEBlanguage"
        Me.UserCanChangeWEBlanguage.UseVisualStyleBackColor = True
        '
        'WEB_Language
        '
        Me.WEB_Language.Cursor = System.Windows.Forms.Cursors.Hand
        Me.WEB_Language.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.WEB_Language.FormattingEnabled = True
        Me.WEB_Language.Items.AddRange(New Object() {resources.GetString("WEB_Language.Items"), resources.GetString("WEB_Language.Items1"), resources.GetString("WEB_Language.Items2"), resources.GetString("WEB_Language.Items3")})
        resources.ApplyResources(Me.WEB_Language, "WEB_Language")
        Me.WEB_Language.Name = "WEB_Language"
        '
        'Label25
        '
        resources.ApplyResources(Me.Label25, "Label25")
        Me.Label25.Name = "Label25"
        '
        'Button31
        '
        Me.Button31.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button31, "Button31")
        Me.Button31.Name = "Button31"
        Me.Button31.UseVisualStyleBackColor = True
        '
        'FlowButton
        '
        Me.FlowButton.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.FlowButton, "FlowButton")
        Me.FlowButton.Image = My.Resources.Resources.r083
        Me.FlowButton.Name = "FlowButton"
        Me.FlowButton.UseVisualStyleBackColor = True
        '
        'FTP
        '
        resources.ApplyResources(Me.FTP, "FTP")
        Me.FTP.Cursor = System.Windows.Forms.Cursors.Hand
        Me.FTP.Name = "FTP"
        Me.FTP.TabStop = True
        Me.FTP.UseVisualStyleBackColor = True
        '
        'Label11
        '
        resources.ApplyResources(Me.Label11, "Label11")
        Me.Label11.Name = "Label11"
        '
        'SBM
        '
        resources.ApplyResources(Me.SBM, "SBM")
        Me.SBM.Checked = True
        Me.SBM.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SBM.Name = "SBM"
        Me.SBM.TabStop = True
        Me.SBM.UseVisualStyleBackColor = True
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
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.Name = "Label6"
        '
        'Label9
        '
        resources.ApplyResources(Me.Label9, "Label9")
        Me.Label9.Name = "Label9"
        '
        'Label16
        '
        resources.ApplyResources(Me.Label16, "Label16")
        Me.Label16.Name = "Label16"
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        '
        'TabPage9
        '
        Me.TabPage9.Controls.Add(Me.AutoPrintReceipt)
        Me.TabPage9.Controls.Add(Me.DoubleReceipt)
        Me.TabPage9.Controls.Add(Me.EnableKass)
        Me.TabPage9.Controls.Add(Me.KassaBox)
        resources.ApplyResources(Me.TabPage9, "TabPage9")
        Me.TabPage9.Name = "TabPage9"
        Me.TabPage9.UseVisualStyleBackColor = True
        '
        'AutoPrintReceipt
        '
        resources.ApplyResources(Me.AutoPrintReceipt, "AutoPrintReceipt")
        Me.AutoPrintReceipt.Cursor = System.Windows.Forms.Cursors.Hand
        Me.AutoPrintReceipt.Name = "AutoPrintReceipt"
        Me.AutoPrintReceipt.UseVisualStyleBackColor = True
        '
        'DoubleReceipt
        '
        resources.ApplyResources(Me.DoubleReceipt, "DoubleReceipt")
        Me.DoubleReceipt.Cursor = System.Windows.Forms.Cursors.Hand
        Me.DoubleReceipt.Name = "DoubleReceipt"
        Me.DoubleReceipt.UseVisualStyleBackColor = True
        '
        'KassaBox
        '
        Me.KassaBox.Controls.Add(Me.Button12)
        Me.KassaBox.Controls.Add(Me.Label28)
        resources.ApplyResources(Me.KassaBox, "KassaBox")
        Me.KassaBox.Name = "KassaBox"
        Me.KassaBox.TabStop = False
        '
        'Button12
        '
        Me.Button12.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button12, "Button12")
        Me.Button12.Image = My.Resources.Resources.people_6109_small
        Me.Button12.Name = "Button12"
        Me.Button12.UseVisualStyleBackColor = True
        '
        'Label28
        '
        resources.ApplyResources(Me.Label28, "Label28")
        Me.Label28.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Label28.Name = "Label28"
        '
        'TabPage10
        '
        Me.TabPage10.Controls.Add(Me.JavaIP)
        Me.TabPage10.Controls.Add(Me.WhenLogonGotoHotspot)
        Me.TabPage10.Controls.Add(Me.Button22)
        Me.TabPage10.Controls.Add(Me.FirstLogonPanel)
        Me.TabPage10.Controls.Add(Me.ShowContractOnFirstLogon)
        Me.TabPage10.Controls.Add(Me.UseWEBAuth)
        Me.TabPage10.Controls.Add(Me.IpCheck)
        Me.TabPage10.Controls.Add(Me.AutoLogin)
        resources.ApplyResources(Me.TabPage10, "TabPage10")
        Me.TabPage10.Name = "TabPage10"
        Me.TabPage10.UseVisualStyleBackColor = True
        '
        'JavaIP
        '
        resources.ApplyResources(Me.JavaIP, "JavaIP")
        Me.JavaIP.Cursor = System.Windows.Forms.Cursors.Hand
        Me.JavaIP.Name = "JavaIP"
        Me.ToolTip1.SetToolTip(Me.JavaIP, resources.GetString("JavaIP.ToolTip"))
        Me.JavaIP.UseVisualStyleBackColor = True
        '
        'WhenLogonGotoHotspot
        '
        resources.ApplyResources(Me.WhenLogonGotoHotspot, "WhenLogonGotoHotspot")
        Me.WhenLogonGotoHotspot.Cursor = System.Windows.Forms.Cursors.Hand
        Me.WhenLogonGotoHotspot.Name = "WhenLogonGotoHotspot"
        Me.ToolTip1.SetToolTip(Me.WhenLogonGotoHotspot, resources.GetString("WhenLogonGotoHotspot.ToolTip"))
        Me.WhenLogonGotoHotspot.UseVisualStyleBackColor = True
        '
        'Button22
        '
        Me.Button22.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button22.Image = My.Resources.Resources.configure1
        resources.ApplyResources(Me.Button22, "Button22")
        Me.Button22.Name = "Button22"
        Me.Button22.UseVisualStyleBackColor = True
        '
        'FirstLogonPanel
        '
        Me.FirstLogonPanel.Controls.Add(Me.Label13)
        Me.FirstLogonPanel.Controls.Add(Me.FirstLogonPage)
        resources.ApplyResources(Me.FirstLogonPanel, "FirstLogonPanel")
        Me.FirstLogonPanel.Name = "FirstLogonPanel"
        '
        'Label13
        '
        resources.ApplyResources(Me.Label13, "Label13")
        Me.Label13.Name = "Label13"
        '
        'ShowContractOnFirstLogon
        '
        resources.ApplyResources(Me.ShowContractOnFirstLogon, "ShowContractOnFirstLogon")
        Me.ShowContractOnFirstLogon.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ShowContractOnFirstLogon.Name = "ShowContractOnFirstLogon"
        Me.ShowContractOnFirstLogon.UseVisualStyleBackColor = True
        '
        'TabPage15
        '
        Me.TabPage15.Controls.Add(Me.TabControl5)
        Me.TabPage15.Controls.Add(Me.GroupBox3)
        resources.ApplyResources(Me.TabPage15, "TabPage15")
        Me.TabPage15.Name = "TabPage15"
        Me.TabPage15.UseVisualStyleBackColor = True
        '
        'TabControl5
        '
        Me.TabControl5.Controls.Add(Me.TabPage2)
        Me.TabControl5.Controls.Add(Me.TabPage8)
        resources.ApplyResources(Me.TabControl5, "TabControl5")
        Me.TabControl5.Name = "TabControl5"
        Me.TabControl5.SelectedIndex = 0
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.Panel1)
        Me.TabPage2.Controls.Add(Me.TabControl7)
        resources.ApplyResources(Me.TabPage2, "TabPage2")
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(233, Byte), Integer))
        Me.Panel1.Controls.Add(Me.Label15)
        Me.Panel1.Name = "Panel1"
        '
        'Label15
        '
        resources.ApplyResources(Me.Label15, "Label15")
        Me.Label15.Name = "Label15"
        '
        'TabControl7
        '
        resources.ApplyResources(Me.TabControl7, "TabControl7")
        Me.TabControl7.Controls.Add(Me.TabPage18)
        Me.TabControl7.Controls.Add(Me.TabPage19)
        Me.TabControl7.Name = "TabControl7"
        Me.TabControl7.SelectedIndex = 0
        '
        'TabPage18
        '
        Me.TabPage18.Controls.Add(Me.Button40)
        Me.TabPage18.Controls.Add(Me.UseYaMoney)
        Me.TabPage18.Controls.Add(Me.EnablePayROBOKASSA)
        Me.TabPage18.Controls.Add(Me.UsePayplug)
        Me.TabPage18.Controls.Add(Me.Button23)
        Me.TabPage18.Controls.Add(Me.EnablePayCreditCards)
        Me.TabPage18.Controls.Add(Me.EnablePayWithPayeer)
        Me.TabPage18.Controls.Add(Me.PayeerPreference)
        Me.TabPage18.Controls.Add(Me.Button26)
        Me.TabPage18.Controls.Add(Me.LipPayPreference)
        Me.TabPage18.Controls.Add(Me.UseQiwiBox)
        Me.TabPage18.Controls.Add(Me.Button24)
        resources.ApplyResources(Me.TabPage18, "TabPage18")
        Me.TabPage18.Name = "TabPage18"
        Me.TabPage18.UseVisualStyleBackColor = True
        '
        'Button40
        '
        Me.Button40.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button40, "Button40")
        Me.Button40.Name = "Button40"
        Me.Button40.UseVisualStyleBackColor = True
        '
        'UseYaMoney
        '
        resources.ApplyResources(Me.UseYaMoney, "UseYaMoney")
        Me.UseYaMoney.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseYaMoney.Name = "UseYaMoney"
        Me.UseYaMoney.UseVisualStyleBackColor = True
        '
        'EnablePayROBOKASSA
        '
        resources.ApplyResources(Me.EnablePayROBOKASSA, "EnablePayROBOKASSA")
        Me.EnablePayROBOKASSA.Cursor = System.Windows.Forms.Cursors.Hand
        Me.EnablePayROBOKASSA.Name = "EnablePayROBOKASSA"
        Me.EnablePayROBOKASSA.UseVisualStyleBackColor = True
        '
        'UsePayplug
        '
        resources.ApplyResources(Me.UsePayplug, "UsePayplug")
        Me.UsePayplug.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UsePayplug.Name = "UsePayplug"
        Me.UsePayplug.UseVisualStyleBackColor = True
        '
        'Button23
        '
        Me.Button23.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button23, "Button23")
        Me.Button23.Name = "Button23"
        Me.Button23.UseVisualStyleBackColor = True
        '
        'PayeerPreference
        '
        Me.PayeerPreference.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.PayeerPreference, "PayeerPreference")
        Me.PayeerPreference.Name = "PayeerPreference"
        Me.PayeerPreference.UseVisualStyleBackColor = True
        '
        'Button26
        '
        Me.Button26.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button26, "Button26")
        Me.Button26.Name = "Button26"
        Me.Button26.UseVisualStyleBackColor = True
        '
        'LipPayPreference
        '
        Me.LipPayPreference.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.LipPayPreference, "LipPayPreference")
        Me.LipPayPreference.Name = "LipPayPreference"
        Me.LipPayPreference.UseVisualStyleBackColor = True
        '
        'UseQiwiBox
        '
        resources.ApplyResources(Me.UseQiwiBox, "UseQiwiBox")
        Me.UseQiwiBox.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseQiwiBox.Name = "UseQiwiBox"
        Me.UseQiwiBox.UseVisualStyleBackColor = True
        '
        'Button24
        '
        Me.Button24.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button24, "Button24")
        Me.Button24.Name = "Button24"
        Me.Button24.UseVisualStyleBackColor = True
        '
        'TabPage19
        '
        Me.TabPage19.Controls.Add(Me.Button41)
        Me.TabPage19.Controls.Add(Me.UseSmsPayment)
        Me.TabPage19.Controls.Add(Me.Button37)
        Me.TabPage19.Controls.Add(Me.UseEmailPayment)
        resources.ApplyResources(Me.TabPage19, "TabPage19")
        Me.TabPage19.Name = "TabPage19"
        Me.TabPage19.UseVisualStyleBackColor = True
        '
        'Button45
        '
        Me.Button45.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button45, "Button45")
        Me.Button45.Name = "Button45"
        Me.Button45.UseVisualStyleBackColor = True
        '
        'UseTinkoff
        '
        resources.ApplyResources(Me.UseTinkoff, "UseTinkoff")
        Me.UseTinkoff.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseTinkoff.Name = "UseTinkoff"
        Me.UseTinkoff.UseVisualStyleBackColor = True
        '
        'Button41
        '
        Me.Button41.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button41, "Button41")
        Me.Button41.Name = "Button41"
        Me.Button41.UseVisualStyleBackColor = True
        '
        'UseSmsPayment
        '
        resources.ApplyResources(Me.UseSmsPayment, "UseSmsPayment")
        Me.UseSmsPayment.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseSmsPayment.Name = "UseSmsPayment"
        Me.UseSmsPayment.UseVisualStyleBackColor = True
        '
        'Button37
        '
        Me.Button37.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button37, "Button37")
        Me.Button37.Name = "Button37"
        Me.Button37.UseVisualStyleBackColor = True
        '
        'UseEmailPayment
        '
        resources.ApplyResources(Me.UseEmailPayment, "UseEmailPayment")
        Me.UseEmailPayment.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseEmailPayment.Name = "UseEmailPayment"
        Me.UseEmailPayment.UseVisualStyleBackColor = True
        '
        'TabPage8
        '
        Me.TabPage8.Controls.Add(Me.Panel2)
        Me.TabPage8.Controls.Add(Me.TabControl6)
        resources.ApplyResources(Me.TabPage8, "TabPage8")
        Me.TabPage8.Name = "TabPage8"
        Me.TabPage8.UseVisualStyleBackColor = True
        '
        'Panel2
        '
        resources.ApplyResources(Me.Panel2, "Panel2")
        Me.Panel2.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(233, Byte), Integer))
        Me.Panel2.Controls.Add(Me.Label19)
        Me.Panel2.Name = "Panel2"
        '
        'Label19
        '
        resources.ApplyResources(Me.Label19, "Label19")
        Me.Label19.Name = "Label19"
        '
        'TabControl6
        '
        resources.ApplyResources(Me.TabControl6, "TabControl6")
        Me.TabControl6.Controls.Add(Me.TabPage11)
        Me.TabControl6.Controls.Add(Me.TabPage17)
        Me.TabControl6.Multiline = True
        Me.TabControl6.Name = "TabControl6"
        Me.TabControl6.SelectedIndex = 0
        '
        'TabPage11
        '
        Me.TabPage11.Controls.Add(Me.Button35)
        Me.TabPage11.Controls.Add(Me.Button45)
        Me.TabPage11.Controls.Add(Me.UseQiwi)
        Me.TabPage11.Controls.Add(Me.UseTinkoff)
        Me.TabPage11.Controls.Add(Me.Button39)
        Me.TabPage11.Controls.Add(Me.UseOnpay)
        Me.TabPage11.Controls.Add(Me.UseComepay)
        Me.TabPage11.Controls.Add(Me.UsePrivat24)
        Me.TabPage11.Controls.Add(Me.Button5)
        Me.TabPage11.Controls.Add(Me.UseKrasplat)
        Me.TabPage11.Controls.Add(Me.Button17)
        Me.TabPage11.Controls.Add(Me.Button27)
        resources.ApplyResources(Me.TabPage11, "TabPage11")
        Me.TabPage11.Name = "TabPage11"
        Me.TabPage11.UseVisualStyleBackColor = True
        '
        'Label24
        '
        resources.ApplyResources(Me.Label24, "Label24")
        Me.Label24.ForeColor = System.Drawing.Color.Red
        Me.Label24.Name = "Label24"
        '
        'Button43
        '
        Me.Button43.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button43, "Button43")
        Me.Button43.Name = "Button43"
        Me.Button43.UseVisualStyleBackColor = True
        '
        'UseSber
        '
        resources.ApplyResources(Me.UseSber, "UseSber")
        Me.UseSber.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseSber.Name = "UseSber"
        Me.UseSber.UseVisualStyleBackColor = True
        '
        'Button35
        '
        Me.Button35.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button35, "Button35")
        Me.Button35.Name = "Button35"
        Me.Button35.UseVisualStyleBackColor = True
        '
        'UseQiwi
        '
        resources.ApplyResources(Me.UseQiwi, "UseQiwi")
        Me.UseQiwi.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseQiwi.Name = "UseQiwi"
        Me.UseQiwi.UseVisualStyleBackColor = True
        '
        'Button39
        '
        Me.Button39.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button39, "Button39")
        Me.Button39.Name = "Button39"
        Me.Button39.UseVisualStyleBackColor = True
        '
        'UseOnpay
        '
        resources.ApplyResources(Me.UseOnpay, "UseOnpay")
        Me.UseOnpay.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseOnpay.Name = "UseOnpay"
        Me.UseOnpay.UseVisualStyleBackColor = True
        '
        'UseComepay
        '
        resources.ApplyResources(Me.UseComepay, "UseComepay")
        Me.UseComepay.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseComepay.Name = "UseComepay"
        Me.UseComepay.UseVisualStyleBackColor = True
        '
        'UsePrivat24
        '
        resources.ApplyResources(Me.UsePrivat24, "UsePrivat24")
        Me.UsePrivat24.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UsePrivat24.Name = "UsePrivat24"
        Me.UsePrivat24.UseVisualStyleBackColor = True
        '
        'Button5
        '
        Me.Button5.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button5, "Button5")
        Me.Button5.Name = "Button5"
        Me.Button5.UseVisualStyleBackColor = True
        '
        'UseKrasplat
        '
        resources.ApplyResources(Me.UseKrasplat, "UseKrasplat")
        Me.UseKrasplat.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseKrasplat.Name = "UseKrasplat"
        Me.UseKrasplat.UseVisualStyleBackColor = True
        '
        'Button17
        '
        Me.Button17.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button17, "Button17")
        Me.Button17.Name = "Button17"
        Me.Button17.UseVisualStyleBackColor = True
        '
        'Button27
        '
        Me.Button27.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button27, "Button27")
        Me.Button27.Name = "Button27"
        Me.Button27.UseVisualStyleBackColor = True
        '
        'TabPage17
        '
        Me.TabPage17.Controls.Add(Me.Button36)
        Me.TabPage17.Controls.Add(Me.UseTelCell)
        Me.TabPage17.Controls.Add(Me.Button32)
        Me.TabPage17.Controls.Add(Me.UseCitypaySU)
        Me.TabPage17.Controls.Add(Me.Button30)
        Me.TabPage17.Controls.Add(Me.Button34)
        Me.TabPage17.Controls.Add(Me.UseCity24)
        Me.TabPage17.Controls.Add(Me.Button33)
        Me.TabPage17.Controls.Add(Me.UseEasypaySU)
        Me.TabPage17.Controls.Add(Me.Button29)
        Me.TabPage17.Controls.Add(Me.UseCitypay)
        Me.TabPage17.Controls.Add(Me.UseNonStop)
        resources.ApplyResources(Me.TabPage17, "TabPage17")
        Me.TabPage17.Name = "TabPage17"
        Me.TabPage17.UseVisualStyleBackColor = True
        '
        'Button36
        '
        Me.Button36.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button36, "Button36")
        Me.Button36.Name = "Button36"
        Me.Button36.UseVisualStyleBackColor = True
        '
        'UseTelCell
        '
        resources.ApplyResources(Me.UseTelCell, "UseTelCell")
        Me.UseTelCell.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseTelCell.Name = "UseTelCell"
        Me.UseTelCell.UseVisualStyleBackColor = True
        '
        'Button32
        '
        Me.Button32.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button32, "Button32")
        Me.Button32.Name = "Button32"
        Me.Button32.UseVisualStyleBackColor = True
        '
        'UseCitypaySU
        '
        resources.ApplyResources(Me.UseCitypaySU, "UseCitypaySU")
        Me.UseCitypaySU.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseCitypaySU.Name = "UseCitypaySU"
        Me.UseCitypaySU.UseVisualStyleBackColor = True
        '
        'Button30
        '
        Me.Button30.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button30, "Button30")
        Me.Button30.Name = "Button30"
        Me.Button30.UseVisualStyleBackColor = True
        '
        'Button34
        '
        Me.Button34.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button34, "Button34")
        Me.Button34.Name = "Button34"
        Me.Button34.UseVisualStyleBackColor = True
        '
        'UseCity24
        '
        resources.ApplyResources(Me.UseCity24, "UseCity24")
        Me.UseCity24.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseCity24.Name = "UseCity24"
        Me.UseCity24.UseVisualStyleBackColor = True
        '
        'Button33
        '
        Me.Button33.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button33, "Button33")
        Me.Button33.Name = "Button33"
        Me.Button33.UseVisualStyleBackColor = True
        '
        'UseEasypaySU
        '
        resources.ApplyResources(Me.UseEasypaySU, "UseEasypaySU")
        Me.UseEasypaySU.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseEasypaySU.Name = "UseEasypaySU"
        Me.UseEasypaySU.UseVisualStyleBackColor = True
        '
        'Button29
        '
        Me.Button29.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button29, "Button29")
        Me.Button29.Name = "Button29"
        Me.Button29.UseVisualStyleBackColor = True
        '
        'UseCitypay
        '
        resources.ApplyResources(Me.UseCitypay, "UseCitypay")
        Me.UseCitypay.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseCitypay.Name = "UseCitypay"
        Me.UseCitypay.UseVisualStyleBackColor = True
        '
        'UseNonStop
        '
        resources.ApplyResources(Me.UseNonStop, "UseNonStop")
        Me.UseNonStop.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseNonStop.Name = "UseNonStop"
        Me.UseNonStop.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.Button19)
        Me.GroupBox3.Controls.Add(Me.PaySite)
        Me.GroupBox3.Controls.Add(Me.Label8)
        Me.GroupBox3.Controls.Add(Me.Button18)
        Me.GroupBox3.Controls.Add(Me.UsePayBonus)
        resources.ApplyResources(Me.GroupBox3, "GroupBox3")
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.TabStop = False
        '
        'Button19
        '
        Me.Button19.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button19.Image = My.Resources.Resources.info_3611
        resources.ApplyResources(Me.Button19, "Button19")
        Me.Button19.Name = "Button19"
        Me.Button19.TabStop = False
        Me.Button19.UseVisualStyleBackColor = True
        '
        'Label8
        '
        resources.ApplyResources(Me.Label8, "Label8")
        Me.Label8.Name = "Label8"
        '
        'TabPage20
        '
        Me.TabPage20.Controls.Add(Me.Label22)
        Me.TabPage20.Controls.Add(Me.ActivatePicture2)
        Me.TabPage20.Controls.Add(Me.ActivateTVModule)
        Me.TabPage20.Controls.Add(Me.UseSmotreshka)
        Me.TabPage20.Controls.Add(Me.Button44)
        resources.ApplyResources(Me.TabPage20, "TabPage20")
        Me.TabPage20.Name = "TabPage20"
        Me.TabPage20.UseVisualStyleBackColor = True
        '
        'Label22
        '
        resources.ApplyResources(Me.Label22, "Label22")
        Me.Label22.ForeColor = System.Drawing.Color.Red
        Me.Label22.Name = "Label22"
        '
        'ActivatePicture2
        '
        Me.ActivatePicture2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ActivatePicture2.Image = My.Resources.Resources.danger2
        resources.ApplyResources(Me.ActivatePicture2, "ActivatePicture2")
        Me.ActivatePicture2.Name = "ActivatePicture2"
        Me.ActivatePicture2.TabStop = False
        '
        'ActivateTVModule
        '
        Me.ActivateTVModule.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.ActivateTVModule, "ActivateTVModule")
        Me.ActivateTVModule.Name = "ActivateTVModule"
        Me.ActivateTVModule.UseVisualStyleBackColor = True
        '
        'UseSmotreshka
        '
        resources.ApplyResources(Me.UseSmotreshka, "UseSmotreshka")
        Me.UseSmotreshka.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseSmotreshka.Name = "UseSmotreshka"
        Me.UseSmotreshka.UseVisualStyleBackColor = True
        '
        'Button44
        '
        Me.Button44.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button44, "Button44")
        Me.Button44.Name = "Button44"
        Me.Button44.UseVisualStyleBackColor = True
        '
        'TabPage12
        '
        Me.TabPage12.Controls.Add(Me.TabControl4)
        resources.ApplyResources(Me.TabPage12, "TabPage12")
        Me.TabPage12.Name = "TabPage12"
        Me.TabPage12.UseVisualStyleBackColor = True
        '
        'TabControl4
        '
        Me.TabControl4.Controls.Add(Me.TabPage13)
        Me.TabControl4.Controls.Add(Me.TabPage14)
        Me.TabControl4.Controls.Add(Me.TabPage16)
        resources.ApplyResources(Me.TabControl4, "TabControl4")
        Me.TabControl4.Multiline = True
        Me.TabControl4.Name = "TabControl4"
        Me.TabControl4.SelectedIndex = 0
        '
        'TabPage13
        '
        Me.TabPage13.Controls.Add(Me.GroupBox9)
        resources.ApplyResources(Me.TabPage13, "TabPage13")
        Me.TabPage13.Name = "TabPage13"
        Me.TabPage13.UseVisualStyleBackColor = True
        '
        'GroupBox9
        '
        resources.ApplyResources(Me.GroupBox9, "GroupBox9")
        Me.GroupBox9.Controls.Add(Me.Button38)
        Me.GroupBox9.Controls.Add(Me.Email_Registr)
        Me.GroupBox9.Controls.Add(Me.GroupBox10)
        Me.GroupBox9.Controls.Add(Me.Button15)
        Me.GroupBox9.Controls.Add(Me.UserCanChangePassword)
        Me.GroupBox9.Controls.Add(Me.Button14)
        Me.GroupBox9.Controls.Add(Me.SMS_Registr)
        Me.GroupBox9.Controls.Add(Me.UseCardEnter)
        Me.GroupBox9.Controls.Add(Me.Button8)
        Me.GroupBox9.Controls.Add(Me.UserCanChangeTarif)
        Me.GroupBox9.Controls.Add(Me.EnablePayCards)
        Me.GroupBox9.Controls.Add(Me.CanSendMoney)
        Me.GroupBox9.Controls.Add(Me.EnableUseServices)
        Me.GroupBox9.Name = "GroupBox9"
        Me.GroupBox9.TabStop = False
        '
        'Button38
        '
        Me.Button38.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button38, "Button38")
        Me.Button38.Name = "Button38"
        Me.Button38.UseVisualStyleBackColor = True
        '
        'Email_Registr
        '
        resources.ApplyResources(Me.Email_Registr, "Email_Registr")
        Me.Email_Registr.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Email_Registr.Name = "Email_Registr"
        Me.Email_Registr.UseVisualStyleBackColor = True
        '
        'GroupBox10
        '
        Me.GroupBox10.Controls.Add(Me.Button28)
        Me.GroupBox10.Controls.Add(Me.WEB_Pass_Restore_Email)
        Me.GroupBox10.Controls.Add(Me.SMS_RestoreWithoutLogin)
        Me.GroupBox10.Controls.Add(Me.Button16)
        Me.GroupBox10.Controls.Add(Me.WEB_Pass_Restore)
        resources.ApplyResources(Me.GroupBox10, "GroupBox10")
        Me.GroupBox10.Name = "GroupBox10"
        Me.GroupBox10.TabStop = False
        '
        'Button28
        '
        Me.Button28.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button28, "Button28")
        Me.Button28.Name = "Button28"
        Me.Button28.UseVisualStyleBackColor = True
        '
        'WEB_Pass_Restore_Email
        '
        resources.ApplyResources(Me.WEB_Pass_Restore_Email, "WEB_Pass_Restore_Email")
        Me.WEB_Pass_Restore_Email.Cursor = System.Windows.Forms.Cursors.Hand
        Me.WEB_Pass_Restore_Email.Name = "WEB_Pass_Restore_Email"
        Me.WEB_Pass_Restore_Email.UseVisualStyleBackColor = True
        '
        'SMS_RestoreWithoutLogin
        '
        resources.ApplyResources(Me.SMS_RestoreWithoutLogin, "SMS_RestoreWithoutLogin")
        Me.SMS_RestoreWithoutLogin.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SMS_RestoreWithoutLogin.Name = "SMS_RestoreWithoutLogin"
        Me.SMS_RestoreWithoutLogin.UseVisualStyleBackColor = True
        '
        'Button16
        '
        Me.Button16.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button16, "Button16")
        Me.Button16.Name = "Button16"
        Me.Button16.UseVisualStyleBackColor = True
        '
        'WEB_Pass_Restore
        '
        resources.ApplyResources(Me.WEB_Pass_Restore, "WEB_Pass_Restore")
        Me.WEB_Pass_Restore.Cursor = System.Windows.Forms.Cursors.Hand
        Me.WEB_Pass_Restore.Name = "WEB_Pass_Restore"
        Me.WEB_Pass_Restore.UseVisualStyleBackColor = True
        '
        'Button15
        '
        Me.Button15.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button15, "Button15")
        Me.Button15.Name = "Button15"
        Me.Button15.UseVisualStyleBackColor = True
        '
        'UserCanChangePassword
        '
        resources.ApplyResources(Me.UserCanChangePassword, "UserCanChangePassword")
        Me.UserCanChangePassword.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UserCanChangePassword.Name = "UserCanChangePassword"
        Me.UserCanChangePassword.UseVisualStyleBackColor = True
        '
        'Button14
        '
        Me.Button14.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button14, "Button14")
        Me.Button14.Name = "Button14"
        Me.Button14.UseVisualStyleBackColor = True
        '
        'SMS_Registr
        '
        resources.ApplyResources(Me.SMS_Registr, "SMS_Registr")
        Me.SMS_Registr.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SMS_Registr.Name = "SMS_Registr"
        Me.SMS_Registr.UseVisualStyleBackColor = True
        '
        'Button8
        '
        Me.Button8.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button8, "Button8")
        Me.Button8.Name = "Button8"
        Me.Button8.UseVisualStyleBackColor = True
        '
        'UserCanChangeTarif
        '
        resources.ApplyResources(Me.UserCanChangeTarif, "UserCanChangeTarif")
        Me.UserCanChangeTarif.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UserCanChangeTarif.Name = "UserCanChangeTarif"
        Me.UserCanChangeTarif.UseVisualStyleBackColor = True
        '
        'EnablePayCards
        '
        resources.ApplyResources(Me.EnablePayCards, "EnablePayCards")
        Me.EnablePayCards.Cursor = System.Windows.Forms.Cursors.Hand
        Me.EnablePayCards.Name = "EnablePayCards"
        Me.EnablePayCards.UseVisualStyleBackColor = True
        '
        'TabPage14
        '
        Me.TabPage14.Controls.Add(Me.Label23)
        Me.TabPage14.Controls.Add(Me.EmailsToTickets)
        Me.TabPage14.Controls.Add(Me.LKStartWithNews)
        Me.TabPage14.Controls.Add(Me.SyncMoneyInDBAndInConfig)
        Me.TabPage14.Controls.Add(Me.ShowNews)
        Me.TabPage14.Controls.Add(Me.UserCanStartAt1st)
        Me.TabPage14.Controls.Add(Me.ArchiveWEBLogin)
        Me.TabPage14.Controls.Add(Me.ClientCanReadTickets)
        Me.TabPage14.Controls.Add(Me.TicketToEmail)
        Me.TabPage14.Controls.Add(Me.AllowAutoCredit)
        resources.ApplyResources(Me.TabPage14, "TabPage14")
        Me.TabPage14.Name = "TabPage14"
        Me.TabPage14.UseVisualStyleBackColor = True
        '
        'Label23
        '
        resources.ApplyResources(Me.Label23, "Label23")
        Me.Label23.Name = "Label23"
        '
        'EmailsToTickets
        '
        Me.EmailsToTickets.AcceptsTab = True
        Me.EmailsToTickets.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.EmailsToTickets, "EmailsToTickets")
        Me.EmailsToTickets.Name = "EmailsToTickets"
        Me.ToolTip1.SetToolTip(Me.EmailsToTickets, resources.GetString("EmailsToTickets.ToolTip"))
        '
        'LKStartWithNews
        '
        resources.ApplyResources(Me.LKStartWithNews, "LKStartWithNews")
        Me.LKStartWithNews.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LKStartWithNews.Name = "LKStartWithNews"
        Me.LKStartWithNews.UseVisualStyleBackColor = True
        '
        'ShowNews
        '
        resources.ApplyResources(Me.ShowNews, "ShowNews")
        Me.ShowNews.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ShowNews.Name = "ShowNews"
        Me.ShowNews.UseVisualStyleBackColor = True
        '
        'UserCanStartAt1st
        '
        resources.ApplyResources(Me.UserCanStartAt1st, "UserCanStartAt1st")
        Me.UserCanStartAt1st.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UserCanStartAt1st.Name = "UserCanStartAt1st"
        Me.UserCanStartAt1st.UseVisualStyleBackColor = True
        '
        'ArchiveWEBLogin
        '
        resources.ApplyResources(Me.ArchiveWEBLogin, "ArchiveWEBLogin")
        Me.ArchiveWEBLogin.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ArchiveWEBLogin.Name = "ArchiveWEBLogin"
        Me.ArchiveWEBLogin.UseVisualStyleBackColor = True
        '
        'ClientCanReadTickets
        '
        resources.ApplyResources(Me.ClientCanReadTickets, "ClientCanReadTickets")
        Me.ClientCanReadTickets.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ClientCanReadTickets.Name = "ClientCanReadTickets"
        Me.ClientCanReadTickets.UseVisualStyleBackColor = True
        '
        'TicketToEmail
        '
        resources.ApplyResources(Me.TicketToEmail, "TicketToEmail")
        Me.TicketToEmail.Cursor = System.Windows.Forms.Cursors.Hand
        Me.TicketToEmail.Name = "TicketToEmail"
        Me.TicketToEmail.UseVisualStyleBackColor = True
        '
        'TabPage16
        '
        Me.TabPage16.Controls.Add(Me.SavePPP_IPs)
        Me.TabPage16.Controls.Add(Me.UsePhpTime)
        Me.TabPage16.Controls.Add(Me.SaveTrafOfDay)
        Me.TabPage16.Controls.Add(Me.SaveChangeOnOfflineStatus)
        Me.TabPage16.Controls.Add(Me.HTTP_Back)
        Me.TabPage16.Controls.Add(Me.Label17)
        Me.TabPage16.Controls.Add(Me.SaveSpeeds)
        resources.ApplyResources(Me.TabPage16, "TabPage16")
        Me.TabPage16.Name = "TabPage16"
        Me.TabPage16.UseVisualStyleBackColor = True
        '
        'SavePPP_IPs
        '
        resources.ApplyResources(Me.SavePPP_IPs, "SavePPP_IPs")
        Me.SavePPP_IPs.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SavePPP_IPs.Name = "SavePPP_IPs"
        Me.SavePPP_IPs.UseVisualStyleBackColor = True
        '
        'SaveTrafOfDay
        '
        resources.ApplyResources(Me.SaveTrafOfDay, "SaveTrafOfDay")
        Me.SaveTrafOfDay.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SaveTrafOfDay.Name = "SaveTrafOfDay"
        Me.SaveTrafOfDay.UseVisualStyleBackColor = True
        '
        'SaveChangeOnOfflineStatus
        '
        resources.ApplyResources(Me.SaveChangeOnOfflineStatus, "SaveChangeOnOfflineStatus")
        Me.SaveChangeOnOfflineStatus.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SaveChangeOnOfflineStatus.Name = "SaveChangeOnOfflineStatus"
        Me.SaveChangeOnOfflineStatus.UseVisualStyleBackColor = True
        '
        'Label17
        '
        resources.ApplyResources(Me.Label17, "Label17")
        Me.Label17.Name = "Label17"
        '
        'EnableWEB
        '
        resources.ApplyResources(Me.EnableWEB, "EnableWEB")
        Me.EnableWEB.Cursor = System.Windows.Forms.Cursors.Hand
        Me.EnableWEB.Name = "EnableWEB"
        Me.EnableWEB.UseVisualStyleBackColor = True
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.GroupBox2)
        resources.ApplyResources(Me.TabPage3, "TabPage3")
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        resources.ApplyResources(Me.GroupBox2, "GroupBox2")
        Me.GroupBox2.Controls.Add(Me.TabControl2)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.TabStop = False
        '
        'TabControl2
        '
        resources.ApplyResources(Me.TabControl2, "TabControl2")
        Me.TabControl2.Controls.Add(Me.TabPage7)
        Me.TabControl2.Controls.Add(Me.TabPage6)
        Me.TabControl2.HotTrack = True
        Me.TabControl2.Name = "TabControl2"
        Me.TabControl2.SelectedIndex = 0
        '
        'TabPage7
        '
        Me.TabPage7.Controls.Add(Me.GroupBox1)
        Me.TabPage7.Controls.Add(Me.GroupBox6)
        resources.ApplyResources(Me.TabPage7, "TabPage7")
        Me.TabPage7.Name = "TabPage7"
        Me.TabPage7.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Controls.Add(Me.ToolStrip2)
        Me.GroupBox1.Controls.Add(Me.TiksList)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        '
        'ToolStrip2
        '
        resources.ApplyResources(Me.ToolStrip2, "ToolStrip2")
        Me.ToolStrip2.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton4, Me.ToolStripButton5, Me.ToolStripButton6})
        Me.ToolStrip2.Name = "ToolStrip2"
        Me.ToolStrip2.RenderMode = System.Windows.Forms.ToolStripRenderMode.Professional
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
        Me.ToolStripButton5.Image = My.Resources.Resources.edit_9
        Me.ToolStripButton5.Name = "ToolStripButton5"
        '
        'ToolStripButton6
        '
        Me.ToolStripButton6.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.ToolStripButton6, "ToolStripButton6")
        Me.ToolStripButton6.Image = My.Resources.Resources.edit_remove
        Me.ToolStripButton6.Name = "ToolStripButton6"
        '
        'TiksList
        '
        Me.TiksList.Activation = System.Windows.Forms.ItemActivation.OneClick
        Me.TiksList.AllowColumnReorder = True
        resources.ApplyResources(Me.TiksList, "TiksList")
        Me.TiksList.CheckBoxes = True
        Me.TiksList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader9, Me.ColumnHeader10, Me.ColumnHeader11})
        Me.TiksList.ContextMenuStrip = Me.TiksContext
        Me.TiksList.FullRowSelect = True
        Me.TiksList.GridLines = True
        Me.TiksList.HideSelection = False
        Me.TiksList.Name = "TiksList"
        Me.TiksList.ShowItemToolTips = True
        Me.TiksList.SmallImageList = Me.ImageList2
        Me.TiksList.Sorting = System.Windows.Forms.SortOrder.Ascending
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
        'ColumnHeader11
        '
        resources.ApplyResources(Me.ColumnHeader11, "ColumnHeader11")
        '
        'TiksContext
        '
        Me.TiksContext.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ДобавитьКарточкуToolStripMenuItem, Me.УдалитьКарточкуToolStripMenuItem, Me.ToolStripMenuItem2, Me.ИзменитьToolStripMenuItem})
        Me.TiksContext.Name = "CardsContext"
        resources.ApplyResources(Me.TiksContext, "TiksContext")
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
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        resources.ApplyResources(Me.ToolStripMenuItem2, "ToolStripMenuItem2")
        '
        'ИзменитьToolStripMenuItem
        '
        resources.ApplyResources(Me.ИзменитьToolStripMenuItem, "ИзменитьToolStripMenuItem")
        Me.ИзменитьToolStripMenuItem.Name = "ИзменитьToolStripMenuItem"
        '
        'ImageList2
        '
        Me.ImageList2.ImageStream = CType(resources.GetObject("ImageList2.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList2.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList2.Images.SetKeyName(0, "modem1_2801.png")
        '
        'GroupBox6
        '
        resources.ApplyResources(Me.GroupBox6, "GroupBox6")
        Me.GroupBox6.Controls.Add(Me.AgentParams)
        Me.GroupBox6.Controls.Add(Me.Button13)
        Me.GroupBox6.Controls.Add(Me.Button11)
        Me.GroupBox6.Controls.Add(Me.NoMoneyToWeb2)
        Me.GroupBox6.Controls.Add(Me.Button7)
        Me.GroupBox6.Controls.Add(Me.NoMoneyToWeb)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.TabStop = False
        '
        'AgentParams
        '
        Me.AgentParams.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.AgentParams, "AgentParams")
        Me.AgentParams.Image = My.Resources.Resources.Agent_s
        Me.AgentParams.Name = "AgentParams"
        Me.AgentParams.UseVisualStyleBackColor = True
        '
        'Button13
        '
        Me.Button13.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button13, "Button13")
        Me.Button13.Image = My.Resources.Resources.ManyPeoples
        Me.Button13.Name = "Button13"
        Me.Button13.UseVisualStyleBackColor = True
        '
        'TabPage6
        '
        Me.TabPage6.Controls.Add(Me.GroupBox7)
        Me.TabPage6.Controls.Add(Me.GroupBox4)
        resources.ApplyResources(Me.TabPage6, "TabPage6")
        Me.TabPage6.Name = "TabPage6"
        Me.TabPage6.UseVisualStyleBackColor = True
        '
        'GroupBox7
        '
        resources.ApplyResources(Me.GroupBox7, "GroupBox7")
        Me.GroupBox7.Controls.Add(Me.Label20)
        Me.GroupBox7.Controls.Add(Me.ConfigPath)
        Me.GroupBox7.Controls.Add(Me.InfiniteAPIConnection)
        Me.GroupBox7.Controls.Add(Me.UseFTPConfig)
        Me.GroupBox7.Controls.Add(Me.Label27)
        Me.GroupBox7.Controls.Add(Me.Label26)
        Me.GroupBox7.Controls.Add(Me.CMDsPerTick)
        Me.GroupBox7.Controls.Add(Me.Label1)
        Me.GroupBox7.Controls.Add(Me.Label2)
        Me.GroupBox7.Controls.Add(Me.RefreshText)
        Me.GroupBox7.Name = "GroupBox7"
        Me.GroupBox7.TabStop = False
        '
        'Label20
        '
        resources.ApplyResources(Me.Label20, "Label20")
        Me.Label20.Name = "Label20"
        '
        'ConfigPath
        '
        Me.ConfigPath.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ConfigPath.FormattingEnabled = True
        Me.ConfigPath.Items.AddRange(New Object() {resources.GetString("ConfigPath.Items"), resources.GetString("ConfigPath.Items1")})
        resources.ApplyResources(Me.ConfigPath, "ConfigPath")
        Me.ConfigPath.Name = "ConfigPath"
        '
        'InfiniteAPIConnection
        '
        resources.ApplyResources(Me.InfiniteAPIConnection, "InfiniteAPIConnection")
        Me.InfiniteAPIConnection.Cursor = System.Windows.Forms.Cursors.Hand
        Me.InfiniteAPIConnection.Name = "InfiniteAPIConnection"
        Me.InfiniteAPIConnection.UseVisualStyleBackColor = True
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
        'GroupBox4
        '
        resources.ApplyResources(Me.GroupBox4, "GroupBox4")
        Me.GroupBox4.Controls.Add(Me.MikroREMOTE_Port)
        Me.GroupBox4.Controls.Add(Me.Label21)
        Me.GroupBox4.Controls.Add(Me.Button42)
        Me.GroupBox4.Controls.Add(Me.Button25)
        Me.GroupBox4.Controls.Add(Me.AdminAlarm)
        Me.GroupBox4.Controls.Add(Me.ActivateInAllTiks)
        Me.GroupBox4.Controls.Add(Me.Button21)
        Me.GroupBox4.Controls.Add(Me.PreventSleep)
        Me.GroupBox4.Controls.Add(Me.UpdBox)
        Me.GroupBox4.Controls.Add(Me.Button10)
        Me.GroupBox4.Controls.Add(Me.SVC)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.TabStop = False
        '
        'MikroREMOTE_Port
        '
        Me.MikroREMOTE_Port.BackColor = System.Drawing.Color.White
        Me.MikroREMOTE_Port.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.MikroREMOTE_Port.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.MikroREMOTE_Port, "MikroREMOTE_Port")
        Me.MikroREMOTE_Port.Name = "MikroREMOTE_Port"
        Me.ToolTip1.SetToolTip(Me.MikroREMOTE_Port, resources.GetString("MikroREMOTE_Port.ToolTip"))
        '
        'Label21
        '
        resources.ApplyResources(Me.Label21, "Label21")
        Me.Label21.Name = "Label21"
        '
        'Button42
        '
        Me.Button42.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button42, "Button42")
        Me.Button42.Image = My.Resources.Resources.plugin_6249
        Me.Button42.Name = "Button42"
        Me.Button42.UseVisualStyleBackColor = True
        '
        'Button25
        '
        Me.Button25.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button25, "Button25")
        Me.Button25.Image = My.Resources.Resources.LiqPay
        Me.Button25.Name = "Button25"
        Me.Button25.UseVisualStyleBackColor = True
        '
        'Button21
        '
        Me.Button21.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button21, "Button21")
        Me.Button21.Image = My.Resources.Resources.log_8363
        Me.Button21.Name = "Button21"
        Me.Button21.UseVisualStyleBackColor = True
        '
        'UpdBox
        '
        resources.ApplyResources(Me.UpdBox, "UpdBox")
        Me.UpdBox.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UpdBox.Name = "UpdBox"
        Me.UpdBox.UseVisualStyleBackColor = True
        '
        'SpdBox
        '
        resources.ApplyResources(Me.SpdBox, "SpdBox")
        Me.SpdBox.Controls.Add(Me.GanePanel)
        Me.SpdBox.Controls.Add(Me.GaneCheck)
        Me.SpdBox.Controls.Add(Me.TimeCheck)
        Me.SpdBox.Controls.Add(Me.TimeList)
        Me.SpdBox.Name = "SpdBox"
        Me.SpdBox.TabStop = False
        '
        'GanePanel
        '
        Me.GanePanel.Controls.Add(Me.Label31)
        Me.GanePanel.Controls.Add(Me.SleepGane)
        Me.GanePanel.Controls.Add(Me.Label30)
        resources.ApplyResources(Me.GanePanel, "GanePanel")
        Me.GanePanel.Name = "GanePanel"
        '
        'Label31
        '
        resources.ApplyResources(Me.Label31, "Label31")
        Me.Label31.Name = "Label31"
        '
        'Label30
        '
        resources.ApplyResources(Me.Label30, "Label30")
        Me.Label30.Name = "Label30"
        '
        'GaneCheck
        '
        resources.ApplyResources(Me.GaneCheck, "GaneCheck")
        Me.GaneCheck.Cursor = System.Windows.Forms.Cursors.Hand
        Me.GaneCheck.Name = "GaneCheck"
        Me.GaneCheck.UseVisualStyleBackColor = True
        '
        'TimeList
        '
        Me.TimeList.AccessibleRole = System.Windows.Forms.AccessibleRole.None
        resources.ApplyResources(Me.TimeList, "TimeList")
        Me.TimeList.BackColor = System.Drawing.Color.White
        Me.TimeList.CausesValidation = False
        Me.TimeList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader2, Me.ColumnHeader3, Me.ColumnHeader8, Me.ColumnHeader5, Me.ColumnHeader6})
        Me.TimeList.ContextMenuStrip = Me.TimeContext
        Me.TimeList.ForeColor = System.Drawing.Color.Black
        Me.TimeList.FullRowSelect = True
        Me.TimeList.GridLines = True
        Me.TimeList.HideSelection = False
        Me.TimeList.Name = "TimeList"
        Me.TimeList.ShowGroups = False
        Me.TimeList.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.TimeList.UseCompatibleStateImageBehavior = False
        Me.TimeList.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader2
        '
        resources.ApplyResources(Me.ColumnHeader2, "ColumnHeader2")
        '
        'ColumnHeader3
        '
        resources.ApplyResources(Me.ColumnHeader3, "ColumnHeader3")
        '
        'ColumnHeader8
        '
        resources.ApplyResources(Me.ColumnHeader8, "ColumnHeader8")
        '
        'ColumnHeader5
        '
        resources.ApplyResources(Me.ColumnHeader5, "ColumnHeader5")
        '
        'ColumnHeader6
        '
        resources.ApplyResources(Me.ColumnHeader6, "ColumnHeader6")
        '
        'TabControl1
        '
        resources.ApplyResources(Me.TabControl1, "TabControl1")
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Controls.Add(Me.TabPage5)
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.Button6)
        Me.TabPage1.Controls.Add(Me.Button4)
        Me.TabPage1.Controls.Add(Me.LabelVersion)
        Me.TabPage1.Controls.Add(Me.LabelCopyright)
        Me.TabPage1.Controls.Add(Me.LabelCompanyName)
        Me.TabPage1.Controls.Add(Me.TextBoxDescription)
        Me.TabPage1.Controls.Add(Me.LabelProductName)
        Me.TabPage1.Controls.Add(Me.LogoPictureBox)
        resources.ApplyResources(Me.TabPage1, "TabPage1")
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'Button6
        '
        Me.Button6.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button6, "Button6")
        Me.Button6.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Button6.Image = My.Resources.Resources.thumb_up_5921
        Me.Button6.Name = "Button6"
        Me.Button6.UseVisualStyleBackColor = True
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
        'Label29
        '
        resources.ApplyResources(Me.Label29, "Label29")
        Me.Label29.ForeColor = System.Drawing.SystemColors.AppWorkspace
        Me.Label29.Name = "Label29"
        '
        'Button20
        '
        resources.ApplyResources(Me.Button20, "Button20")
        Me.Button20.Name = "Button20"
        Me.Button20.UseVisualStyleBackColor = True
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "ManyPeoples.ico")
        Me.ImageList1.Images.SetKeyName(1, "network-wired_6046.png")
        '
        'SelTimer
        '
        Me.SelTimer.Interval = 50
        '
        'PayAlertPanel
        '
        Me.PayAlertPanel.Controls.Add(Me.ActivatePicture)
        Me.PayAlertPanel.Controls.Add(Me.ActivatePayModule)
        resources.ApplyResources(Me.PayAlertPanel, "PayAlertPanel")
        Me.PayAlertPanel.Name = "PayAlertPanel"
        '
        'ToolTip1
        '
        Me.ToolTip1.IsBalloon = True
        '
        'MyConfig
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Button2
        Me.Controls.Add(Me.Label24)
        Me.Controls.Add(Me.Button43)
        Me.Controls.Add(Me.UseSber)
        Me.Controls.Add(Me.PayAlertPanel)
        Me.Controls.Add(Me.CheckBox3)
        Me.Controls.Add(Me.SpdBox)
        Me.Controls.Add(Me.Button20)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.Button9)
        Me.Controls.Add(Me.Label29)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "MyConfig"
        CType(Me.LogoPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ActivatePicture, System.ComponentModel.ISupportInitialize).EndInit()
        Me.BalanceContext.ResumeLayout(False)
        Me.TimeContext.ResumeLayout(False)
        Me.TabPage5.ResumeLayout(False)
        Me.TabPage5.PerformLayout()
        Me.WebBox.ResumeLayout(False)
        Me.WebBox.PerformLayout()
        Me.Panel6.ResumeLayout(False)
        Me.Panel6.PerformLayout()
        Me.TabControl3.ResumeLayout(False)
        Me.TabPage4.ResumeLayout(False)
        Me.TabPage4.PerformLayout()
        Me.TabPage9.ResumeLayout(False)
        Me.TabPage9.PerformLayout()
        Me.KassaBox.ResumeLayout(False)
        Me.KassaBox.PerformLayout()
        Me.TabPage10.ResumeLayout(False)
        Me.TabPage10.PerformLayout()
        Me.FirstLogonPanel.ResumeLayout(False)
        Me.FirstLogonPanel.PerformLayout()
        Me.TabPage15.ResumeLayout(False)
        Me.TabControl5.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.TabControl7.ResumeLayout(False)
        Me.TabPage18.ResumeLayout(False)
        Me.TabPage18.PerformLayout()
        Me.TabPage19.ResumeLayout(False)
        Me.TabPage19.PerformLayout()
        Me.TabPage8.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.TabControl6.ResumeLayout(False)
        Me.TabPage11.ResumeLayout(False)
        Me.TabPage11.PerformLayout()
        Me.TabPage17.ResumeLayout(False)
        Me.TabPage17.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.TabPage20.ResumeLayout(False)
        Me.TabPage20.PerformLayout()
        CType(Me.ActivatePicture2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage12.ResumeLayout(False)
        Me.TabControl4.ResumeLayout(False)
        Me.TabPage13.ResumeLayout(False)
        Me.GroupBox9.ResumeLayout(False)
        Me.GroupBox9.PerformLayout()
        Me.GroupBox10.ResumeLayout(False)
        Me.GroupBox10.PerformLayout()
        Me.TabPage14.ResumeLayout(False)
        Me.TabPage14.PerformLayout()
        Me.TabPage16.ResumeLayout(False)
        Me.TabPage16.PerformLayout()
        Me.TabPage3.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.TabControl2.ResumeLayout(False)
        Me.TabPage7.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ToolStrip2.ResumeLayout(False)
        Me.ToolStrip2.PerformLayout()
        Me.TiksContext.ResumeLayout(False)
        Me.GroupBox6.ResumeLayout(False)
        Me.GroupBox6.PerformLayout()
        Me.TabPage6.ResumeLayout(False)
        Me.GroupBox7.ResumeLayout(False)
        Me.GroupBox7.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.SpdBox.ResumeLayout(False)
        Me.SpdBox.PerformLayout()
        Me.GanePanel.ResumeLayout(False)
        Me.GanePanel.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.PayAlertPanel.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
End Namespace
