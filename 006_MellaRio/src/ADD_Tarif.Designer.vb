Partial Class ADD_Tarif
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ADD_Tarif))
        Me.CButton = New System.Windows.Forms.Button()
        Me.OkButtonMain = New System.Windows.Forms.Button()
        Me.UsrLbl = New System.Windows.Forms.Label()
        Me.NameText = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TrafCost = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.Label5 = New System.Windows.Forms.Label()
        Me.DayCost = New System.Windows.Forms.TextBox()
        Me.DayOrMonth = New System.Windows.Forms.ComboBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.CreditText = New System.Windows.Forms.TextBox()
        Me.PayOptions = New System.Windows.Forms.ComboBox()
        Me.StartBal = New System.Windows.Forms.TextBox()
        Me.CreditProz = New System.Windows.Forms.TextBox()
        Me.PayIfstoped = New System.Windows.Forms.CheckBox()
        Me.DelayedFeeEnable = New System.Windows.Forms.CheckBox()
        Me.TimeCheck = New System.Windows.Forms.CheckBox()
        Me.Button6 = New System.Windows.Forms.Button()
        Me.Button5 = New System.Windows.Forms.Button()
        Me.TxText = New System.Windows.Forms.TextBox()
        Me.RxText = New System.Windows.Forms.TextBox()
        Me.LimitsOnOFF = New System.Windows.Forms.CheckBox()
        Me.BurstTime = New System.Windows.Forms.TextBox()
        Me.BurstProz = New System.Windows.Forms.TextBox()
        Me.PriorityBOX = New System.Windows.Forms.ComboBox()
        Me.CallerID = New System.Windows.Forms.CheckBox()
        Me.CallerIDMode = New System.Windows.Forms.ComboBox()
        Me.TarifDescr = New System.Windows.Forms.TextBox()
        Me.PoolCombo = New System.Windows.Forms.ComboBox()
        Me.PayTime = New System.Windows.Forms.ComboBox()
        Me.PortPay = New System.Windows.Forms.TextBox()
        Me.ChangeTarifTerms2 = New System.Windows.Forms.TextBox()
        Me.PoolCombo2 = New System.Windows.Forms.ComboBox()
        Me.GetoutAfterPeriod = New System.Windows.Forms.CheckBox()
        Me.DefInterface = New System.Windows.Forms.ComboBox()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.BlockedSpeed = New System.Windows.Forms.TextBox()
        Me.PPPprofile = New System.Windows.Forms.ComboBox()
        Me.NoWriteGetwayCheck = New System.Windows.Forms.CheckBox()
        Me.InputTrafWithOutput = New System.Windows.Forms.CheckBox()
        Me.PPPprofile2 = New System.Windows.Forms.ComboBox()
        Me.AfterChangeTarifUseRecalculate = New System.Windows.Forms.CheckBox()
        Me.RefreshIP = New System.Windows.Forms.CheckBox()
        Me.ContractPreffix = New System.Windows.Forms.TextBox()
        Me.SelectCashiers = New System.Windows.Forms.Button()
        Me.PersButton = New System.Windows.Forms.Button()
        Me.GroupsManagerStart = New System.Windows.Forms.Button()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.DayOrMonth2 = New System.Windows.Forms.ComboBox()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.FeeTime = New System.Windows.Forms.TextBox()
        Me.PartPay = New System.Windows.Forms.CheckBox()
        Me.OutInterface2 = New System.Windows.Forms.ComboBox()
        Me.Button7 = New System.Windows.Forms.Button()
        Me.FreeTraf = New System.Windows.Forms.TextBox()
        Me.Information = New System.Windows.Forms.TextBox()
        Me.TarifFeeTime = New System.Windows.Forms.ComboBox()
        Me.SKAT_DPI_Name = New System.Windows.Forms.TextBox()
        Me.AfterBlockMonthPaymentNeeded = New System.Windows.Forms.CheckBox()
        Me.UseFriendlyAccess = New System.Windows.Forms.CheckBox()
        Me.PartPayAfterDays = New System.Windows.Forms.TextBox()
        Me.PartPayType2 = New System.Windows.Forms.RadioButton()
        Me.PayIfStopedType = New System.Windows.Forms.ComboBox()
        Me.LinkedList = New System.Windows.Forms.TextBox()
        Me.Note = New System.Windows.Forms.TextBox()
        Me.NoPayOnLowerTariff = New System.Windows.Forms.CheckBox()
        Me.FeeAfterNpays = New System.Windows.Forms.TextBox()
        Me.Button8 = New System.Windows.Forms.Button()
        Me.AlwaysFullPay = New System.Windows.Forms.CheckBox()
        Me.AfterEndTarifUseRecalculate = New System.Windows.Forms.CheckBox()
        Me.FreeTime = New System.Windows.Forms.TextBox()
        Me.UserSideTariffID = New System.Windows.Forms.TextBox()
        Me.NoPayAtTheEnd = New System.Windows.Forms.TextBox()
        Me.NameLNG_FRM = New System.Windows.Forms.TextBox()
        Me.LanguageButton = New System.Windows.Forms.Button()
        Me.LanguageButton2 = New System.Windows.Forms.Button()
        Me.NextTarifsBOX = New System.Windows.Forms.ComboBox()
        Me.UseBlockDelay = New System.Windows.Forms.CheckBox()
        Me.PartPayAfterBlock = New System.Windows.Forms.CheckBox()
        Me.SQkind = New System.Windows.Forms.ComboBox()
        Me.TurboEnabled = New System.Windows.Forms.CheckBox()
        Me.ReservingEnabled = New System.Windows.Forms.CheckBox()
        Me.TurbosBOX = New System.Windows.Forms.ComboBox()
        Me.CreditsBOX = New System.Windows.Forms.ComboBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.CurrencyLBL1 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Label61 = New System.Windows.Forms.Label()
        Me.BlockDelaySize = New System.Windows.Forms.TextBox()
        Me.Label59 = New System.Windows.Forms.Label()
        Me.Label58 = New System.Windows.Forms.Label()
        Me.Label98 = New System.Windows.Forms.Label()
        Me.Label99 = New System.Windows.Forms.Label()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.PayIfstopedDays = New System.Windows.Forms.TextBox()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.PortFeeMaxDays = New System.Windows.Forms.TextBox()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.PartPayPanel = New System.Windows.Forms.GroupBox()
        Me.PartPayType1 = New System.Windows.Forms.RadioButton()
        Me.MinTrafPanel = New System.Windows.Forms.Panel()
        Me.Label72 = New System.Windows.Forms.Label()
        Me.MinTrafficSize = New System.Windows.Forms.TextBox()
        Me.PeriodPanel = New System.Windows.Forms.Panel()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.Label70 = New System.Windows.Forms.Label()
        Me.DefaultBallancePanel = New System.Windows.Forms.GroupBox()
        Me.DefaultBallanceOption2 = New System.Windows.Forms.RadioButton()
        Me.DefaultBallanceOption1 = New System.Windows.Forms.RadioButton()
        Me.DatePanel = New System.Windows.Forms.Panel()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.TarifFeeDate = New System.Windows.Forms.TextBox()
        Me.Label35 = New System.Windows.Forms.Label()
        Me.CurrencyLBL5 = New System.Windows.Forms.Label()
        Me.Label47 = New System.Windows.Forms.Label()
        Me.Label45 = New System.Windows.Forms.Label()
        Me.CurrencyLBL3 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label53 = New System.Windows.Forms.Label()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.CurrencyLBL0 = New System.Windows.Forms.Label()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.Label60 = New System.Windows.Forms.Label()
        Me.InfoLabel2 = New System.Windows.Forms.Label()
        Me.InfoLabel = New System.Windows.Forms.Label()
        Me.Label44 = New System.Windows.Forms.Label()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.Label76 = New System.Windows.Forms.Label()
        Me.AccessWhenBlockedType = New System.Windows.Forms.ComboBox()
        Me.CreditSpeedType = New System.Windows.Forms.ComboBox()
        Me.TrafCostOut = New System.Windows.Forms.TextBox()
        Me.Label36 = New System.Windows.Forms.Label()
        Me.CurrencyLBL2 = New System.Windows.Forms.Label()
        Me.Label51 = New System.Windows.Forms.Label()
        Me.Label52 = New System.Windows.Forms.Label()
        Me.TikPanel = New System.Windows.Forms.Panel()
        Me.Label38 = New System.Windows.Forms.Label()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TabPage5 = New System.Windows.Forms.TabPage()
        Me.LimitsBox = New System.Windows.Forms.GroupBox()
        Me.TabControl3 = New System.Windows.Forms.TabControl()
        Me.TabPage15 = New System.Windows.Forms.TabPage()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButton1 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton2 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton3 = New System.Windows.Forms.ToolStripButton()
        Me.TimeList = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(),System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader3 = CType(New System.Windows.Forms.ColumnHeader(),System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader8 = CType(New System.Windows.Forms.ColumnHeader(),System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(),System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader4 = CType(New System.Windows.Forms.ColumnHeader(),System.Windows.Forms.ColumnHeader)
        Me.TimeContext = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ДобавитьИнтервалToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.УдалитьИнтервалToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ОграниченияСкоростиToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TabPage16 = New System.Windows.Forms.TabPage()
        Me.InfoPanel = New System.Windows.Forms.Panel()
        Me.PictureBox3 = New System.Windows.Forms.PictureBox()
        Me.Label54 = New System.Windows.Forms.Label()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.Label48 = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.Label43 = New System.Windows.Forms.Label()
        Me.TimeGrid3 = New System.Windows.Forms.PictureBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.TimeGrid2 = New System.Windows.Forms.PictureBox()
        Me.TimeGrid = New System.Windows.Forms.PictureBox()
        Me.PriorityPanel = New System.Windows.Forms.Panel()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.SpeedPanel = New System.Windows.Forms.Panel()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.AdditionalServicesPanel = New System.Windows.Forms.Panel()
        Me.FriendlyAccessPanel = New System.Windows.Forms.Panel()
        Me.FriendlyBOX = New System.Windows.Forms.ComboBox()
        Me.ReservingPanel = New System.Windows.Forms.Panel()
        Me.ReservingBOX = New System.Windows.Forms.ComboBox()
        Me.CreditPanel = New System.Windows.Forms.Panel()
        Me.TurboPanel = New System.Windows.Forms.Panel()
        Me.TabPage6 = New System.Windows.Forms.TabPage()
        Me.ToolStrip4 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButton10 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton11 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton12 = New System.Windows.Forms.ToolStripButton()
        Me.RADIUS_Group = New System.Windows.Forms.GroupBox()
        Me.RADIUS_Attributes_List = New System.Windows.Forms.ListView()
        Me.ColumnHeader6 = CType(New System.Windows.Forms.ColumnHeader(),System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader7 = CType(New System.Windows.Forms.ColumnHeader(),System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader13 = CType(New System.Windows.Forms.ColumnHeader(),System.Windows.Forms.ColumnHeader)
        Me.ContextMenuStrip3 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripMenuItem5 = New System.Windows.Forms.ToolStripMenuItem()
        Me.TabPage8 = New System.Windows.Forms.TabPage()
        Me.ChangeTariffPanel = New System.Windows.Forms.Panel()
        Me.GroupBox8 = New System.Windows.Forms.GroupBox()
        Me.GroupsList = New System.Windows.Forms.ListView()
        Me.ColumnHeader5 = CType(New System.Windows.Forms.ColumnHeader(),System.Windows.Forms.ColumnHeader)
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ВыбратьВсеТарифыToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.СнятьВыделениеToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.GroupBox6 = New System.Windows.Forms.GroupBox()
        Me.ResetTrafficAfterSetTarif = New System.Windows.Forms.CheckBox()
        Me.Label39 = New System.Windows.Forms.Label()
        Me.CurrLBL = New System.Windows.Forms.Label()
        Me.Label40 = New System.Windows.Forms.Label()
        Me.ChangeTarifCost = New System.Windows.Forms.TextBox()
        Me.Label42 = New System.Windows.Forms.Label()
        Me.TabPage7 = New System.Windows.Forms.TabPage()
        Me.OtherPanel = New System.Windows.Forms.Panel()
        Me.CustomGateway = New System.Windows.Forms.TextBox()
        Me.UseCustomGateway = New System.Windows.Forms.CheckBox()
        Me.OutInterface2Label = New System.Windows.Forms.LinkLabel()
        Me.DefInterfaceLabel = New System.Windows.Forms.LinkLabel()
        Me.PoolLabel2 = New System.Windows.Forms.LinkLabel()
        Me.PoolLabel = New System.Windows.Forms.LinkLabel()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.SimpleQueueParent = New System.Windows.Forms.ComboBox()
        Me.PlanedStartAtFirstSize = New System.Windows.Forms.TextBox()
        Me.UseBlockTariff = New System.Windows.Forms.CheckBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.UserManagerProfile = New System.Windows.Forms.ComboBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.TimePanel = New System.Windows.Forms.Panel()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.CallerIdPanel = New System.Windows.Forms.Panel()
        Me.PlanedStartAtFirst = New System.Windows.Forms.CheckBox()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.Label34 = New System.Windows.Forms.Label()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.UsersCount = New System.Windows.Forms.Label()
        Me.CorrectBallanceOnPrePayment = New System.Windows.Forms.CheckBox()
        Me.Label74 = New System.Windows.Forms.Label()
        Me.Label73 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.BlockWithoutAgent = New System.Windows.Forms.CheckBox()
        Me.Label50 = New System.Windows.Forms.Label()
        Me.Label49 = New System.Windows.Forms.Label()
        Me.Label46 = New System.Windows.Forms.Label()
        Me.Label41 = New System.Windows.Forms.Label()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.AutomatizationTabControl = New System.Windows.Forms.TabControl()
        Me.TabPage10 = New System.Windows.Forms.TabPage()
        Me.DHCPImportPanel = New System.Windows.Forms.Panel()
        Me.ToolStrip2 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButton4 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton5 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton6 = New System.Windows.Forms.ToolStripButton()
        Me.IPsList = New System.Windows.Forms.ListView()
        Me.ColumnHeader9 = CType(New System.Windows.Forms.ColumnHeader(),System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader10 = CType(New System.Windows.Forms.ColumnHeader(),System.Windows.Forms.ColumnHeader)
        Me.IPContext = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuItem9 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem10 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripMenuItem11 = New System.Windows.Forms.ToolStripMenuItem()
        Me.AutoAddClients = New System.Windows.Forms.CheckBox()
        Me.TabPage11 = New System.Windows.Forms.TabPage()
        Me.ScriptsPanel = New System.Windows.Forms.Panel()
        Me.UseTelnet = New System.Windows.Forms.CheckBox()
        Me.TelnetBox = New System.Windows.Forms.GroupBox()
        Me.TabControl2 = New System.Windows.Forms.TabControl()
        Me.TabPage13 = New System.Windows.Forms.TabPage()
        Me.OnCommands = New System.Windows.Forms.TextBox()
        Me.TabPage14 = New System.Windows.Forms.TabPage()
        Me.OffCommands = New System.Windows.Forms.TextBox()
        Me.Label55 = New System.Windows.Forms.Label()
        Me.Label37 = New System.Windows.Forms.Label()
        Me.TelnetConnectionsList = New System.Windows.Forms.ComboBox()
        Me.Label56 = New System.Windows.Forms.Label()
        Me.Label57 = New System.Windows.Forms.Label()
        Me.UseScript = New System.Windows.Forms.CheckBox()
        Me.ScriptBox = New System.Windows.Forms.GroupBox()
        Me.Label69 = New System.Windows.Forms.Label()
        Me.ScriptsList2 = New System.Windows.Forms.ComboBox()
        Me.Label68 = New System.Windows.Forms.Label()
        Me.AddScript2 = New System.Windows.Forms.Button()
        Me.ScriptsList1 = New System.Windows.Forms.ComboBox()
        Me.Label67 = New System.Windows.Forms.Label()
        Me.TabPage12 = New System.Windows.Forms.TabPage()
        Me.ServicesPanel = New System.Windows.Forms.Panel()
        Me.ToolStrip3 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButton7 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton8 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton9 = New System.Windows.Forms.ToolStripButton()
        Me.ServicesList = New System.Windows.Forms.ListView()
        Me.ColumnHeader11 = CType(New System.Windows.Forms.ColumnHeader(),System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader12 = CType(New System.Windows.Forms.ColumnHeader(),System.Windows.Forms.ColumnHeader)
        Me.ContextMenuStrip2 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ВыбратьУслугуToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ИзменитьToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripSeparator()
        Me.УдалитьИзСпискаToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TabPage17 = New System.Windows.Forms.TabPage()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Label65 = New System.Windows.Forms.Label()
        Me.PictureBox4 = New System.Windows.Forms.PictureBox()
        Me.AutoTariffPanel = New System.Windows.Forms.Panel()
        Me.OnlyFullPayments = New System.Windows.Forms.CheckBox()
        Me.Label64 = New System.Windows.Forms.Label()
        Me.NextTariffAfter = New System.Windows.Forms.TextBox()
        Me.Label63 = New System.Windows.Forms.Label()
        Me.NextTariffLabel = New System.Windows.Forms.LinkLabel()
        Me.Label62 = New System.Windows.Forms.Label()
        Me.UseAutoNextTariff = New System.Windows.Forms.CheckBox()
        Me.TabPage9 = New System.Windows.Forms.TabPage()
        Me.RadioButton1 = New System.Windows.Forms.RadioButton()
        Me.RadioButton2 = New System.Windows.Forms.RadioButton()
        Me.RadioButton3 = New System.Windows.Forms.RadioButton()
        Me.RadioButton4 = New System.Windows.Forms.RadioButton()
        Me.RadioButton6 = New System.Windows.Forms.RadioButton()
        Me.RadioButton7 = New System.Windows.Forms.RadioButton()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.RadioButton8 = New System.Windows.Forms.RadioButton()
        Me.MainPanel = New System.Windows.Forms.Panel()
        Me.RadioButton5 = New System.Windows.Forms.RadioButton()
        Me.LanguageContext = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.РусскийToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EnglishToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.УкраїнськаToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ҚазақToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OzbekToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ΕλληνικήToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RomânăToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ՀայոցToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.AllLanguagesOneText = New System.Windows.Forms.ToolStripMenuItem()
        Me.GroupBox1.SuspendLayout
        Me.PartPayPanel.SuspendLayout
        Me.MinTrafPanel.SuspendLayout
        Me.PeriodPanel.SuspendLayout
        Me.DefaultBallancePanel.SuspendLayout
        Me.DatePanel.SuspendLayout
        Me.TabControl1.SuspendLayout
        Me.TabPage1.SuspendLayout
        Me.GroupBox3.SuspendLayout
        Me.TikPanel.SuspendLayout
        Me.GroupBox4.SuspendLayout
        Me.TabPage5.SuspendLayout
        Me.LimitsBox.SuspendLayout
        Me.TabControl3.SuspendLayout
        Me.TabPage15.SuspendLayout
        Me.ToolStrip1.SuspendLayout
        Me.TimeContext.SuspendLayout
        Me.TabPage16.SuspendLayout
        Me.InfoPanel.SuspendLayout
        CType(Me.PictureBox3,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.PictureBox2,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.PictureBox1,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.TimeGrid3,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.TimeGrid2,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.TimeGrid,System.ComponentModel.ISupportInitialize).BeginInit
        Me.PriorityPanel.SuspendLayout
        Me.SpeedPanel.SuspendLayout
        Me.TabPage2.SuspendLayout
        Me.TabPage3.SuspendLayout
        Me.AdditionalServicesPanel.SuspendLayout
        Me.FriendlyAccessPanel.SuspendLayout
        Me.ReservingPanel.SuspendLayout
        Me.CreditPanel.SuspendLayout
        Me.TurboPanel.SuspendLayout
        Me.TabPage6.SuspendLayout
        Me.ToolStrip4.SuspendLayout
        Me.RADIUS_Group.SuspendLayout
        Me.ContextMenuStrip3.SuspendLayout
        Me.TabPage8.SuspendLayout
        Me.ChangeTariffPanel.SuspendLayout
        Me.GroupBox8.SuspendLayout
        Me.ContextMenuStrip1.SuspendLayout
        Me.GroupBox6.SuspendLayout
        Me.TabPage7.SuspendLayout
        Me.OtherPanel.SuspendLayout
        Me.TimePanel.SuspendLayout
        Me.CallerIdPanel.SuspendLayout
        Me.GroupBox5.SuspendLayout
        Me.TabPage4.SuspendLayout
        Me.AutomatizationTabControl.SuspendLayout
        Me.TabPage10.SuspendLayout
        Me.DHCPImportPanel.SuspendLayout
        Me.ToolStrip2.SuspendLayout
        Me.IPContext.SuspendLayout
        Me.TabPage11.SuspendLayout
        Me.ScriptsPanel.SuspendLayout
        Me.TelnetBox.SuspendLayout
        Me.TabControl2.SuspendLayout
        Me.TabPage13.SuspendLayout
        Me.TabPage14.SuspendLayout
        Me.ScriptBox.SuspendLayout
        Me.TabPage12.SuspendLayout
        Me.ServicesPanel.SuspendLayout
        Me.ToolStrip3.SuspendLayout
        Me.ContextMenuStrip2.SuspendLayout
        Me.TabPage17.SuspendLayout
        Me.Panel2.SuspendLayout
        CType(Me.PictureBox4,System.ComponentModel.ISupportInitialize).BeginInit
        Me.AutoTariffPanel.SuspendLayout
        Me.Panel1.SuspendLayout
        Me.MainPanel.SuspendLayout
        Me.LanguageContext.SuspendLayout
        Me.SuspendLayout
        '
        'CButton
        '
        resources.ApplyResources(Me.CButton, "CButton")
        Me.CButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CButton.Image = My.Resources.Resources.stock_calc_cancel
        Me.CButton.Name = "CButton"
        Me.CButton.UseVisualStyleBackColor = true
        '
        'OkButtonMain
        '
        resources.ApplyResources(Me.OkButtonMain, "OkButtonMain")
        Me.OkButtonMain.Cursor = System.Windows.Forms.Cursors.Hand
        Me.OkButtonMain.Image = My.Resources.Resources.stock_calc_accept
        Me.OkButtonMain.Name = "OkButtonMain"
        Me.OkButtonMain.Tag = "0"
        Me.OkButtonMain.UseVisualStyleBackColor = true
        '
        'UsrLbl
        '
        resources.ApplyResources(Me.UsrLbl, "UsrLbl")
        Me.UsrLbl.ForeColor = System.Drawing.Color.Green
        Me.UsrLbl.Name = "UsrLbl"
        '
        'NameText
        '
        Me.NameText.AcceptsTab = true
        resources.ApplyResources(Me.NameText, "NameText")
        Me.NameText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.NameText.Name = "NameText"
        Me.ToolTip1.SetToolTip(Me.NameText, resources.GetString("NameText.ToolTip"))
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'TrafCost
        '
        Me.TrafCost.AcceptsTab = true
        Me.TrafCost.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TrafCost.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        resources.ApplyResources(Me.TrafCost, "TrafCost")
        Me.TrafCost.Name = "TrafCost"
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'Timer1
        '
        Me.Timer1.Interval = 2800
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        '
        'DayCost
        '
        Me.DayCost.AcceptsTab = true
        Me.DayCost.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.DayCost.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        resources.ApplyResources(Me.DayCost, "DayCost")
        Me.DayCost.Name = "DayCost"
        '
        'DayOrMonth
        '
        Me.DayOrMonth.Cursor = System.Windows.Forms.Cursors.Hand
        Me.DayOrMonth.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DayOrMonth.FormattingEnabled = true
        Me.DayOrMonth.Items.AddRange(New Object() {resources.GetString("DayOrMonth.Items"), resources.GetString("DayOrMonth.Items1"), resources.GetString("DayOrMonth.Items2"), resources.GetString("DayOrMonth.Items3"), resources.GetString("DayOrMonth.Items4")})
        resources.ApplyResources(Me.DayOrMonth, "DayOrMonth")
        Me.DayOrMonth.Name = "DayOrMonth"
        Me.ToolTip1.SetToolTip(Me.DayOrMonth, resources.GetString("DayOrMonth.ToolTip"))
        '
        'ToolTip1
        '
        Me.ToolTip1.AutoPopDelay = 25000
        Me.ToolTip1.InitialDelay = 500
        Me.ToolTip1.IsBalloon = true
        Me.ToolTip1.ReshowDelay = 100
        '
        'CreditText
        '
        Me.CreditText.AcceptsTab = true
        Me.CreditText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.CreditText.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        resources.ApplyResources(Me.CreditText, "CreditText")
        Me.CreditText.Name = "CreditText"
        Me.ToolTip1.SetToolTip(Me.CreditText, resources.GetString("CreditText.ToolTip"))
        '
        'PayOptions
        '
        resources.ApplyResources(Me.PayOptions, "PayOptions")
        Me.PayOptions.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PayOptions.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.PayOptions.FormattingEnabled = true
        Me.PayOptions.Items.AddRange(New Object() {resources.GetString("PayOptions.Items"), resources.GetString("PayOptions.Items1")})
        Me.PayOptions.Name = "PayOptions"
        Me.ToolTip1.SetToolTip(Me.PayOptions, resources.GetString("PayOptions.ToolTip"))
        '
        'StartBal
        '
        Me.StartBal.AcceptsTab = true
        Me.StartBal.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.StartBal.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        resources.ApplyResources(Me.StartBal, "StartBal")
        Me.StartBal.Name = "StartBal"
        Me.ToolTip1.SetToolTip(Me.StartBal, resources.GetString("StartBal.ToolTip"))
        '
        'CreditProz
        '
        Me.CreditProz.AcceptsTab = true
        Me.CreditProz.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.CreditProz.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        resources.ApplyResources(Me.CreditProz, "CreditProz")
        Me.CreditProz.Name = "CreditProz"
        Me.ToolTip1.SetToolTip(Me.CreditProz, resources.GetString("CreditProz.ToolTip"))
        '
        'PayIfstoped
        '
        resources.ApplyResources(Me.PayIfstoped, "PayIfstoped")
        Me.PayIfstoped.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PayIfstoped.Name = "PayIfstoped"
        Me.ToolTip1.SetToolTip(Me.PayIfstoped, resources.GetString("PayIfstoped.ToolTip"))
        Me.PayIfstoped.UseVisualStyleBackColor = true
        '
        'DelayedFeeEnable
        '
        resources.ApplyResources(Me.DelayedFeeEnable, "DelayedFeeEnable")
        Me.DelayedFeeEnable.Cursor = System.Windows.Forms.Cursors.Hand
        Me.DelayedFeeEnable.Name = "DelayedFeeEnable"
        Me.ToolTip1.SetToolTip(Me.DelayedFeeEnable, resources.GetString("DelayedFeeEnable.ToolTip"))
        Me.DelayedFeeEnable.UseVisualStyleBackColor = true
        '
        'TimeCheck
        '
        resources.ApplyResources(Me.TimeCheck, "TimeCheck")
        Me.TimeCheck.Cursor = System.Windows.Forms.Cursors.Hand
        Me.TimeCheck.Name = "TimeCheck"
        Me.ToolTip1.SetToolTip(Me.TimeCheck, resources.GetString("TimeCheck.ToolTip"))
        Me.TimeCheck.UseVisualStyleBackColor = true
        '
        'Button6
        '
        Me.Button6.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button6.Image = My.Resources.Resources.edit_add_12
        resources.ApplyResources(Me.Button6, "Button6")
        Me.Button6.Name = "Button6"
        Me.ToolTip1.SetToolTip(Me.Button6, resources.GetString("Button6.ToolTip"))
        Me.Button6.UseVisualStyleBackColor = true
        '
        'Button5
        '
        Me.Button5.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button5.Image = My.Resources.Resources.edit_add_12
        resources.ApplyResources(Me.Button5, "Button5")
        Me.Button5.Name = "Button5"
        Me.ToolTip1.SetToolTip(Me.Button5, resources.GetString("Button5.ToolTip"))
        Me.Button5.UseVisualStyleBackColor = true
        '
        'TxText
        '
        Me.TxText.AcceptsTab = true
        Me.TxText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.TxText, "TxText")
        Me.TxText.Name = "TxText"
        Me.ToolTip1.SetToolTip(Me.TxText, resources.GetString("TxText.ToolTip"))
        '
        'RxText
        '
        Me.RxText.AcceptsTab = true
        Me.RxText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.RxText, "RxText")
        Me.RxText.Name = "RxText"
        Me.ToolTip1.SetToolTip(Me.RxText, resources.GetString("RxText.ToolTip"))
        '
        'LimitsOnOFF
        '
        resources.ApplyResources(Me.LimitsOnOFF, "LimitsOnOFF")
        Me.LimitsOnOFF.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LimitsOnOFF.Name = "LimitsOnOFF"
        Me.ToolTip1.SetToolTip(Me.LimitsOnOFF, resources.GetString("LimitsOnOFF.ToolTip"))
        Me.LimitsOnOFF.UseVisualStyleBackColor = true
        '
        'BurstTime
        '
        Me.BurstTime.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.BurstTime, "BurstTime")
        Me.BurstTime.Name = "BurstTime"
        Me.ToolTip1.SetToolTip(Me.BurstTime, resources.GetString("BurstTime.ToolTip"))
        '
        'BurstProz
        '
        Me.BurstProz.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.BurstProz, "BurstProz")
        Me.BurstProz.Name = "BurstProz"
        Me.ToolTip1.SetToolTip(Me.BurstProz, resources.GetString("BurstProz.ToolTip"))
        '
        'PriorityBOX
        '
        Me.PriorityBOX.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PriorityBOX.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.PriorityBOX.FormattingEnabled = true
        Me.PriorityBOX.Items.AddRange(New Object() {resources.GetString("PriorityBOX.Items"), resources.GetString("PriorityBOX.Items1"), resources.GetString("PriorityBOX.Items2"), resources.GetString("PriorityBOX.Items3"), resources.GetString("PriorityBOX.Items4"), resources.GetString("PriorityBOX.Items5"), resources.GetString("PriorityBOX.Items6"), resources.GetString("PriorityBOX.Items7")})
        resources.ApplyResources(Me.PriorityBOX, "PriorityBOX")
        Me.PriorityBOX.Name = "PriorityBOX"
        Me.ToolTip1.SetToolTip(Me.PriorityBOX, resources.GetString("PriorityBOX.ToolTip"))
        '
        'CallerID
        '
        resources.ApplyResources(Me.CallerID, "CallerID")
        Me.CallerID.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CallerID.Name = "CallerID"
        Me.ToolTip1.SetToolTip(Me.CallerID, resources.GetString("CallerID.ToolTip"))
        Me.CallerID.UseVisualStyleBackColor = true
        '
        'CallerIDMode
        '
        Me.CallerIDMode.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CallerIDMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CallerIDMode.FormattingEnabled = true
        Me.CallerIDMode.Items.AddRange(New Object() {resources.GetString("CallerIDMode.Items"), resources.GetString("CallerIDMode.Items1"), resources.GetString("CallerIDMode.Items2"), resources.GetString("CallerIDMode.Items3")})
        resources.ApplyResources(Me.CallerIDMode, "CallerIDMode")
        Me.CallerIDMode.Name = "CallerIDMode"
        Me.ToolTip1.SetToolTip(Me.CallerIDMode, resources.GetString("CallerIDMode.ToolTip"))
        '
        'TarifDescr
        '
        resources.ApplyResources(Me.TarifDescr, "TarifDescr")
        Me.TarifDescr.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TarifDescr.Name = "TarifDescr"
        Me.ToolTip1.SetToolTip(Me.TarifDescr, resources.GetString("TarifDescr.ToolTip"))
        '
        'PoolCombo
        '
        Me.PoolCombo.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PoolCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.PoolCombo.DropDownWidth = 250
        Me.PoolCombo.FormattingEnabled = true
        resources.ApplyResources(Me.PoolCombo, "PoolCombo")
        Me.PoolCombo.Name = "PoolCombo"
        Me.ToolTip1.SetToolTip(Me.PoolCombo, resources.GetString("PoolCombo.ToolTip"))
        '
        'PayTime
        '
        resources.ApplyResources(Me.PayTime, "PayTime")
        Me.PayTime.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PayTime.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.PayTime.FormattingEnabled = true
        Me.PayTime.Items.AddRange(New Object() {resources.GetString("PayTime.Items"), resources.GetString("PayTime.Items1")})
        Me.PayTime.Name = "PayTime"
        Me.ToolTip1.SetToolTip(Me.PayTime, resources.GetString("PayTime.ToolTip"))
        '
        'PortPay
        '
        Me.PortPay.AcceptsTab = true
        resources.ApplyResources(Me.PortPay, "PortPay")
        Me.PortPay.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PortPay.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.PortPay.Name = "PortPay"
        Me.ToolTip1.SetToolTip(Me.PortPay, resources.GetString("PortPay.ToolTip"))
        '
        'ChangeTarifTerms2
        '
        Me.ChangeTarifTerms2.AcceptsTab = true
        Me.ChangeTarifTerms2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ChangeTarifTerms2.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        resources.ApplyResources(Me.ChangeTarifTerms2, "ChangeTarifTerms2")
        Me.ChangeTarifTerms2.Name = "ChangeTarifTerms2"
        Me.ToolTip1.SetToolTip(Me.ChangeTarifTerms2, resources.GetString("ChangeTarifTerms2.ToolTip"))
        '
        'PoolCombo2
        '
        Me.PoolCombo2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PoolCombo2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.PoolCombo2.DropDownWidth = 250
        Me.PoolCombo2.FormattingEnabled = true
        resources.ApplyResources(Me.PoolCombo2, "PoolCombo2")
        Me.PoolCombo2.Name = "PoolCombo2"
        Me.ToolTip1.SetToolTip(Me.PoolCombo2, resources.GetString("PoolCombo2.ToolTip"))
        '
        'GetoutAfterPeriod
        '
        resources.ApplyResources(Me.GetoutAfterPeriod, "GetoutAfterPeriod")
        Me.GetoutAfterPeriod.Checked = true
        Me.GetoutAfterPeriod.CheckState = System.Windows.Forms.CheckState.Checked
        Me.GetoutAfterPeriod.Cursor = System.Windows.Forms.Cursors.Hand
        Me.GetoutAfterPeriod.Name = "GetoutAfterPeriod"
        Me.ToolTip1.SetToolTip(Me.GetoutAfterPeriod, resources.GetString("GetoutAfterPeriod.ToolTip"))
        Me.GetoutAfterPeriod.UseVisualStyleBackColor = true
        '
        'DefInterface
        '
        Me.DefInterface.Cursor = System.Windows.Forms.Cursors.Hand
        Me.DefInterface.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DefInterface.DropDownWidth = 250
        Me.DefInterface.FormattingEnabled = true
        resources.ApplyResources(Me.DefInterface, "DefInterface")
        Me.DefInterface.Name = "DefInterface"
        Me.ToolTip1.SetToolTip(Me.DefInterface, resources.GetString("DefInterface.ToolTip"))
        '
        'Button2
        '
        resources.ApplyResources(Me.Button2, "Button2")
        Me.Button2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button2.Image = My.Resources.Resources.modem1_2801
        Me.Button2.Name = "Button2"
        Me.ToolTip1.SetToolTip(Me.Button2, resources.GetString("Button2.ToolTip"))
        Me.Button2.UseVisualStyleBackColor = true
        '
        'BlockedSpeed
        '
        Me.BlockedSpeed.AcceptsTab = true
        Me.BlockedSpeed.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.BlockedSpeed.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        resources.ApplyResources(Me.BlockedSpeed, "BlockedSpeed")
        Me.BlockedSpeed.Name = "BlockedSpeed"
        Me.ToolTip1.SetToolTip(Me.BlockedSpeed, resources.GetString("BlockedSpeed.ToolTip"))
        '
        'PPPprofile
        '
        Me.PPPprofile.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PPPprofile.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.PPPprofile.DropDownWidth = 250
        Me.PPPprofile.FormattingEnabled = true
        resources.ApplyResources(Me.PPPprofile, "PPPprofile")
        Me.PPPprofile.Name = "PPPprofile"
        Me.ToolTip1.SetToolTip(Me.PPPprofile, resources.GetString("PPPprofile.ToolTip"))
        '
        'NoWriteGetwayCheck
        '
        resources.ApplyResources(Me.NoWriteGetwayCheck, "NoWriteGetwayCheck")
        Me.NoWriteGetwayCheck.Cursor = System.Windows.Forms.Cursors.Hand
        Me.NoWriteGetwayCheck.Name = "NoWriteGetwayCheck"
        Me.ToolTip1.SetToolTip(Me.NoWriteGetwayCheck, resources.GetString("NoWriteGetwayCheck.ToolTip"))
        Me.NoWriteGetwayCheck.UseVisualStyleBackColor = true
        '
        'InputTrafWithOutput
        '
        resources.ApplyResources(Me.InputTrafWithOutput, "InputTrafWithOutput")
        Me.InputTrafWithOutput.Cursor = System.Windows.Forms.Cursors.Hand
        Me.InputTrafWithOutput.Name = "InputTrafWithOutput"
        Me.ToolTip1.SetToolTip(Me.InputTrafWithOutput, resources.GetString("InputTrafWithOutput.ToolTip"))
        Me.InputTrafWithOutput.UseVisualStyleBackColor = true
        '
        'PPPprofile2
        '
        Me.PPPprofile2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PPPprofile2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.PPPprofile2.DropDownWidth = 250
        Me.PPPprofile2.FormattingEnabled = true
        resources.ApplyResources(Me.PPPprofile2, "PPPprofile2")
        Me.PPPprofile2.Name = "PPPprofile2"
        Me.ToolTip1.SetToolTip(Me.PPPprofile2, resources.GetString("PPPprofile2.ToolTip"))
        '
        'AfterChangeTarifUseRecalculate
        '
        resources.ApplyResources(Me.AfterChangeTarifUseRecalculate, "AfterChangeTarifUseRecalculate")
        Me.AfterChangeTarifUseRecalculate.Checked = true
        Me.AfterChangeTarifUseRecalculate.CheckState = System.Windows.Forms.CheckState.Checked
        Me.AfterChangeTarifUseRecalculate.Cursor = System.Windows.Forms.Cursors.Hand
        Me.AfterChangeTarifUseRecalculate.Name = "AfterChangeTarifUseRecalculate"
        Me.ToolTip1.SetToolTip(Me.AfterChangeTarifUseRecalculate, resources.GetString("AfterChangeTarifUseRecalculate.ToolTip"))
        Me.AfterChangeTarifUseRecalculate.UseVisualStyleBackColor = true
        '
        'RefreshIP
        '
        resources.ApplyResources(Me.RefreshIP, "RefreshIP")
        Me.RefreshIP.Cursor = System.Windows.Forms.Cursors.Hand
        Me.RefreshIP.Name = "RefreshIP"
        Me.ToolTip1.SetToolTip(Me.RefreshIP, resources.GetString("RefreshIP.ToolTip"))
        Me.RefreshIP.UseVisualStyleBackColor = true
        '
        'ContractPreffix
        '
        Me.ContractPreffix.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.ContractPreffix, "ContractPreffix")
        Me.ContractPreffix.Name = "ContractPreffix"
        Me.ToolTip1.SetToolTip(Me.ContractPreffix, resources.GetString("ContractPreffix.ToolTip"))
        '
        'SelectCashiers
        '
        resources.ApplyResources(Me.SelectCashiers, "SelectCashiers")
        Me.SelectCashiers.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SelectCashiers.Image = My.Resources.Resources.people_6109_small
        Me.SelectCashiers.Name = "SelectCashiers"
        Me.ToolTip1.SetToolTip(Me.SelectCashiers, resources.GetString("SelectCashiers.ToolTip"))
        Me.SelectCashiers.UseVisualStyleBackColor = true
        '
        'PersButton
        '
        resources.ApplyResources(Me.PersButton, "PersButton")
        Me.PersButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PersButton.Image = My.Resources.Resources.edit_add_12
        Me.PersButton.Name = "PersButton"
        Me.ToolTip1.SetToolTip(Me.PersButton, resources.GetString("PersButton.ToolTip"))
        Me.PersButton.UseVisualStyleBackColor = true
        '
        'GroupsManagerStart
        '
        Me.GroupsManagerStart.Cursor = System.Windows.Forms.Cursors.Hand
        Me.GroupsManagerStart.Image = My.Resources.Resources.edit_add_12
        resources.ApplyResources(Me.GroupsManagerStart, "GroupsManagerStart")
        Me.GroupsManagerStart.Name = "GroupsManagerStart"
        Me.ToolTip1.SetToolTip(Me.GroupsManagerStart, resources.GetString("GroupsManagerStart.ToolTip"))
        Me.GroupsManagerStart.UseVisualStyleBackColor = true
        '
        'Button3
        '
        Me.Button3.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button3.Image = My.Resources.Resources.edit_add_12
        resources.ApplyResources(Me.Button3, "Button3")
        Me.Button3.Name = "Button3"
        Me.ToolTip1.SetToolTip(Me.Button3, resources.GetString("Button3.ToolTip"))
        Me.Button3.UseVisualStyleBackColor = true
        '
        'DayOrMonth2
        '
        resources.ApplyResources(Me.DayOrMonth2, "DayOrMonth2")
        Me.DayOrMonth2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.DayOrMonth2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DayOrMonth2.FormattingEnabled = true
        Me.DayOrMonth2.Items.AddRange(New Object() {resources.GetString("DayOrMonth2.Items"), resources.GetString("DayOrMonth2.Items1")})
        Me.DayOrMonth2.Name = "DayOrMonth2"
        Me.ToolTip1.SetToolTip(Me.DayOrMonth2, resources.GetString("DayOrMonth2.ToolTip"))
        '
        'Button4
        '
        Me.Button4.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button4.Image = My.Resources.Resources.edit_add_12
        resources.ApplyResources(Me.Button4, "Button4")
        Me.Button4.Name = "Button4"
        Me.ToolTip1.SetToolTip(Me.Button4, resources.GetString("Button4.ToolTip"))
        Me.Button4.UseVisualStyleBackColor = true
        '
        'FeeTime
        '
        Me.FeeTime.AcceptsTab = true
        Me.FeeTime.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.FeeTime, "FeeTime")
        Me.FeeTime.Name = "FeeTime"
        Me.ToolTip1.SetToolTip(Me.FeeTime, resources.GetString("FeeTime.ToolTip"))
        '
        'PartPay
        '
        resources.ApplyResources(Me.PartPay, "PartPay")
        Me.PartPay.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PartPay.Name = "PartPay"
        Me.ToolTip1.SetToolTip(Me.PartPay, resources.GetString("PartPay.ToolTip"))
        Me.PartPay.UseVisualStyleBackColor = true
        '
        'OutInterface2
        '
        Me.OutInterface2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.OutInterface2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.OutInterface2.DropDownWidth = 250
        Me.OutInterface2.FormattingEnabled = true
        resources.ApplyResources(Me.OutInterface2, "OutInterface2")
        Me.OutInterface2.Name = "OutInterface2"
        Me.ToolTip1.SetToolTip(Me.OutInterface2, resources.GetString("OutInterface2.ToolTip"))
        '
        'Button7
        '
        Me.Button7.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button7.Image = My.Resources.Resources.wizard1_5502
        resources.ApplyResources(Me.Button7, "Button7")
        Me.Button7.Name = "Button7"
        Me.ToolTip1.SetToolTip(Me.Button7, resources.GetString("Button7.ToolTip"))
        Me.Button7.UseVisualStyleBackColor = true
        '
        'FreeTraf
        '
        Me.FreeTraf.AcceptsTab = true
        Me.FreeTraf.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.FreeTraf.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        resources.ApplyResources(Me.FreeTraf, "FreeTraf")
        Me.FreeTraf.Name = "FreeTraf"
        Me.ToolTip1.SetToolTip(Me.FreeTraf, resources.GetString("FreeTraf.ToolTip"))
        '
        'Information
        '
        Me.Information.AcceptsTab = true
        resources.ApplyResources(Me.Information, "Information")
        Me.Information.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Information.Name = "Information"
        Me.ToolTip1.SetToolTip(Me.Information, resources.GetString("Information.ToolTip"))
        '
        'TarifFeeTime
        '
        Me.TarifFeeTime.Cursor = System.Windows.Forms.Cursors.Hand
        Me.TarifFeeTime.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TarifFeeTime.FormattingEnabled = true
        Me.TarifFeeTime.Items.AddRange(New Object() {resources.GetString("TarifFeeTime.Items"), resources.GetString("TarifFeeTime.Items1"), resources.GetString("TarifFeeTime.Items2")})
        resources.ApplyResources(Me.TarifFeeTime, "TarifFeeTime")
        Me.TarifFeeTime.Name = "TarifFeeTime"
        Me.ToolTip1.SetToolTip(Me.TarifFeeTime, resources.GetString("TarifFeeTime.ToolTip"))
        '
        'SKAT_DPI_Name
        '
        Me.SKAT_DPI_Name.AcceptsTab = true
        Me.SKAT_DPI_Name.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.SKAT_DPI_Name, "SKAT_DPI_Name")
        Me.SKAT_DPI_Name.Name = "SKAT_DPI_Name"
        Me.ToolTip1.SetToolTip(Me.SKAT_DPI_Name, resources.GetString("SKAT_DPI_Name.ToolTip"))
        '
        'AfterBlockMonthPaymentNeeded
        '
        resources.ApplyResources(Me.AfterBlockMonthPaymentNeeded, "AfterBlockMonthPaymentNeeded")
        Me.AfterBlockMonthPaymentNeeded.Cursor = System.Windows.Forms.Cursors.Hand
        Me.AfterBlockMonthPaymentNeeded.Name = "AfterBlockMonthPaymentNeeded"
        Me.ToolTip1.SetToolTip(Me.AfterBlockMonthPaymentNeeded, resources.GetString("AfterBlockMonthPaymentNeeded.ToolTip"))
        Me.AfterBlockMonthPaymentNeeded.UseVisualStyleBackColor = true
        '
        'UseFriendlyAccess
        '
        resources.ApplyResources(Me.UseFriendlyAccess, "UseFriendlyAccess")
        Me.UseFriendlyAccess.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseFriendlyAccess.Name = "UseFriendlyAccess"
        Me.ToolTip1.SetToolTip(Me.UseFriendlyAccess, resources.GetString("UseFriendlyAccess.ToolTip"))
        Me.UseFriendlyAccess.UseVisualStyleBackColor = true
        '
        'PartPayAfterDays
        '
        Me.PartPayAfterDays.AcceptsTab = true
        Me.PartPayAfterDays.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PartPayAfterDays.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        resources.ApplyResources(Me.PartPayAfterDays, "PartPayAfterDays")
        Me.PartPayAfterDays.Name = "PartPayAfterDays"
        Me.ToolTip1.SetToolTip(Me.PartPayAfterDays, resources.GetString("PartPayAfterDays.ToolTip"))
        '
        'PartPayType2
        '
        resources.ApplyResources(Me.PartPayType2, "PartPayType2")
        Me.PartPayType2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PartPayType2.Name = "PartPayType2"
        Me.ToolTip1.SetToolTip(Me.PartPayType2, resources.GetString("PartPayType2.ToolTip"))
        Me.PartPayType2.UseVisualStyleBackColor = true
        '
        'PayIfStopedType
        '
        resources.ApplyResources(Me.PayIfStopedType, "PayIfStopedType")
        Me.PayIfStopedType.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PayIfStopedType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.PayIfStopedType.FormattingEnabled = true
        Me.PayIfStopedType.Items.AddRange(New Object() {resources.GetString("PayIfStopedType.Items"), resources.GetString("PayIfStopedType.Items1")})
        Me.PayIfStopedType.Name = "PayIfStopedType"
        Me.ToolTip1.SetToolTip(Me.PayIfStopedType, resources.GetString("PayIfStopedType.ToolTip"))
        '
        'LinkedList
        '
        Me.LinkedList.AcceptsTab = true
        resources.ApplyResources(Me.LinkedList, "LinkedList")
        Me.LinkedList.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LinkedList.Name = "LinkedList"
        Me.ToolTip1.SetToolTip(Me.LinkedList, resources.GetString("LinkedList.ToolTip"))
        '
        'Note
        '
        Me.Note.AcceptsTab = true
        resources.ApplyResources(Me.Note, "Note")
        Me.Note.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Note.Name = "Note"
        Me.ToolTip1.SetToolTip(Me.Note, resources.GetString("Note.ToolTip"))
        '
        'NoPayOnLowerTariff
        '
        resources.ApplyResources(Me.NoPayOnLowerTariff, "NoPayOnLowerTariff")
        Me.NoPayOnLowerTariff.Cursor = System.Windows.Forms.Cursors.Hand
        Me.NoPayOnLowerTariff.Name = "NoPayOnLowerTariff"
        Me.ToolTip1.SetToolTip(Me.NoPayOnLowerTariff, resources.GetString("NoPayOnLowerTariff.ToolTip"))
        Me.NoPayOnLowerTariff.UseVisualStyleBackColor = true
        '
        'FeeAfterNpays
        '
        Me.FeeAfterNpays.AcceptsTab = true
        Me.FeeAfterNpays.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.FeeAfterNpays.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        resources.ApplyResources(Me.FeeAfterNpays, "FeeAfterNpays")
        Me.FeeAfterNpays.Name = "FeeAfterNpays"
        Me.ToolTip1.SetToolTip(Me.FeeAfterNpays, resources.GetString("FeeAfterNpays.ToolTip"))
        '
        'Button8
        '
        Me.Button8.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button8.Image = My.Resources.Resources.edit_add_12
        resources.ApplyResources(Me.Button8, "Button8")
        Me.Button8.Name = "Button8"
        Me.ToolTip1.SetToolTip(Me.Button8, resources.GetString("Button8.ToolTip"))
        Me.Button8.UseVisualStyleBackColor = true
        '
        'AlwaysFullPay
        '
        resources.ApplyResources(Me.AlwaysFullPay, "AlwaysFullPay")
        Me.AlwaysFullPay.Cursor = System.Windows.Forms.Cursors.Hand
        Me.AlwaysFullPay.Name = "AlwaysFullPay"
        Me.ToolTip1.SetToolTip(Me.AlwaysFullPay, resources.GetString("AlwaysFullPay.ToolTip"))
        Me.AlwaysFullPay.UseVisualStyleBackColor = true
        '
        'AfterEndTarifUseRecalculate
        '
        resources.ApplyResources(Me.AfterEndTarifUseRecalculate, "AfterEndTarifUseRecalculate")
        Me.AfterEndTarifUseRecalculate.Checked = true
        Me.AfterEndTarifUseRecalculate.CheckState = System.Windows.Forms.CheckState.Checked
        Me.AfterEndTarifUseRecalculate.Cursor = System.Windows.Forms.Cursors.Hand
        Me.AfterEndTarifUseRecalculate.Name = "AfterEndTarifUseRecalculate"
        Me.ToolTip1.SetToolTip(Me.AfterEndTarifUseRecalculate, resources.GetString("AfterEndTarifUseRecalculate.ToolTip"))
        Me.AfterEndTarifUseRecalculate.UseVisualStyleBackColor = true
        '
        'FreeTime
        '
        Me.FreeTime.AcceptsTab = true
        Me.FreeTime.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.FreeTime.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        resources.ApplyResources(Me.FreeTime, "FreeTime")
        Me.FreeTime.Name = "FreeTime"
        Me.ToolTip1.SetToolTip(Me.FreeTime, resources.GetString("FreeTime.ToolTip"))
        '
        'UserSideTariffID
        '
        Me.UserSideTariffID.AcceptsTab = true
        Me.UserSideTariffID.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.UserSideTariffID, "UserSideTariffID")
        Me.UserSideTariffID.Name = "UserSideTariffID"
        Me.ToolTip1.SetToolTip(Me.UserSideTariffID, resources.GetString("UserSideTariffID.ToolTip"))
        '
        'NoPayAtTheEnd
        '
        Me.NoPayAtTheEnd.AcceptsTab = true
        Me.NoPayAtTheEnd.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.NoPayAtTheEnd.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        resources.ApplyResources(Me.NoPayAtTheEnd, "NoPayAtTheEnd")
        Me.NoPayAtTheEnd.Name = "NoPayAtTheEnd"
        Me.ToolTip1.SetToolTip(Me.NoPayAtTheEnd, resources.GetString("NoPayAtTheEnd.ToolTip"))
        '
        'NameLNG_FRM
        '
        Me.NameLNG_FRM.AcceptsTab = true
        resources.ApplyResources(Me.NameLNG_FRM, "NameLNG_FRM")
        Me.NameLNG_FRM.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.NameLNG_FRM.Name = "NameLNG_FRM"
        Me.ToolTip1.SetToolTip(Me.NameLNG_FRM, resources.GetString("NameLNG_FRM.ToolTip"))
        '
        'LanguageButton
        '
        resources.ApplyResources(Me.LanguageButton, "LanguageButton")
        Me.LanguageButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LanguageButton.Image = My.Resources.Resources.rus_s
        Me.LanguageButton.Name = "LanguageButton"
        Me.ToolTip1.SetToolTip(Me.LanguageButton, resources.GetString("LanguageButton.ToolTip"))
        Me.LanguageButton.UseVisualStyleBackColor = true
        '
        'LanguageButton2
        '
        resources.ApplyResources(Me.LanguageButton2, "LanguageButton2")
        Me.LanguageButton2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LanguageButton2.Image = My.Resources.Resources.rus_s
        Me.LanguageButton2.Name = "LanguageButton2"
        Me.ToolTip1.SetToolTip(Me.LanguageButton2, resources.GetString("LanguageButton2.ToolTip"))
        Me.LanguageButton2.UseVisualStyleBackColor = true
        '
        'NextTarifsBOX
        '
        Me.NextTarifsBOX.Cursor = System.Windows.Forms.Cursors.Hand
        Me.NextTarifsBOX.DropDownHeight = 550
        Me.NextTarifsBOX.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.NextTarifsBOX.DropDownWidth = 310
        resources.ApplyResources(Me.NextTarifsBOX, "NextTarifsBOX")
        Me.NextTarifsBOX.FormattingEnabled = true
        Me.NextTarifsBOX.Name = "NextTarifsBOX"
        Me.ToolTip1.SetToolTip(Me.NextTarifsBOX, resources.GetString("NextTarifsBOX.ToolTip"))
        '
        'UseBlockDelay
        '
        resources.ApplyResources(Me.UseBlockDelay, "UseBlockDelay")
        Me.UseBlockDelay.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseBlockDelay.Name = "UseBlockDelay"
        Me.UseBlockDelay.UseVisualStyleBackColor = true
        '
        'PartPayAfterBlock
        '
        resources.ApplyResources(Me.PartPayAfterBlock, "PartPayAfterBlock")
        Me.PartPayAfterBlock.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PartPayAfterBlock.Name = "PartPayAfterBlock"
        Me.PartPayAfterBlock.UseVisualStyleBackColor = true
        '
        'SQkind
        '
        Me.SQkind.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SQkind.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.SQkind, "SQkind")
        Me.SQkind.FormattingEnabled = true
        Me.SQkind.Items.AddRange(New Object() {resources.GetString("SQkind.Items"), resources.GetString("SQkind.Items1"), resources.GetString("SQkind.Items2"), resources.GetString("SQkind.Items3"), resources.GetString("SQkind.Items4"), resources.GetString("SQkind.Items5")})
        Me.SQkind.Name = "SQkind"
        '
        'TurboEnabled
        '
        resources.ApplyResources(Me.TurboEnabled, "TurboEnabled")
        Me.TurboEnabled.Cursor = System.Windows.Forms.Cursors.Hand
        Me.TurboEnabled.Name = "TurboEnabled"
        Me.TurboEnabled.UseVisualStyleBackColor = true
        '
        'ReservingEnabled
        '
        resources.ApplyResources(Me.ReservingEnabled, "ReservingEnabled")
        Me.ReservingEnabled.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ReservingEnabled.Name = "ReservingEnabled"
        Me.ReservingEnabled.UseVisualStyleBackColor = true
        '
        'TurbosBOX
        '
        Me.TurbosBOX.Cursor = System.Windows.Forms.Cursors.Hand
        Me.TurbosBOX.DropDownHeight = 100
        Me.TurbosBOX.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TurbosBOX.DropDownWidth = 155
        Me.TurbosBOX.FormattingEnabled = true
        resources.ApplyResources(Me.TurbosBOX, "TurbosBOX")
        Me.TurbosBOX.Name = "TurbosBOX"
        Me.TurbosBOX.Tag = "0"
        '
        'CreditsBOX
        '
        Me.CreditsBOX.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CreditsBOX.DropDownHeight = 100
        Me.CreditsBOX.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CreditsBOX.DropDownWidth = 155
        Me.CreditsBOX.FormattingEnabled = true
        resources.ApplyResources(Me.CreditsBOX, "CreditsBOX")
        Me.CreditsBOX.Name = "CreditsBOX"
        Me.CreditsBOX.Tag = "0"
        '
        'Label9
        '
        resources.ApplyResources(Me.Label9, "Label9")
        Me.Label9.Name = "Label9"
        '
        'CurrencyLBL1
        '
        resources.ApplyResources(Me.CurrencyLBL1, "CurrencyLBL1")
        Me.CurrencyLBL1.Name = "CurrencyLBL1"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label61)
        Me.GroupBox1.Controls.Add(Me.BlockDelaySize)
        Me.GroupBox1.Controls.Add(Me.UseBlockDelay)
        Me.GroupBox1.Controls.Add(Me.Label59)
        Me.GroupBox1.Controls.Add(Me.Label58)
        Me.GroupBox1.Controls.Add(Me.NoPayAtTheEnd)
        Me.GroupBox1.Controls.Add(Me.PartPayAfterBlock)
        Me.GroupBox1.Controls.Add(Me.AlwaysFullPay)
        Me.GroupBox1.Controls.Add(Me.Label98)
        Me.GroupBox1.Controls.Add(Me.Label99)
        Me.GroupBox1.Controls.Add(Me.FeeAfterNpays)
        Me.GroupBox1.Controls.Add(Me.NoPayOnLowerTariff)
        Me.GroupBox1.Controls.Add(Me.PayIfStopedType)
        Me.GroupBox1.Controls.Add(Me.Label24)
        Me.GroupBox1.Controls.Add(Me.PayIfstopedDays)
        Me.GroupBox1.Controls.Add(Me.Label23)
        Me.GroupBox1.Controls.Add(Me.PortFeeMaxDays)
        Me.GroupBox1.Controls.Add(Me.Label22)
        Me.GroupBox1.Controls.Add(Me.PartPayPanel)
        Me.GroupBox1.Controls.Add(Me.AfterBlockMonthPaymentNeeded)
        Me.GroupBox1.Controls.Add(Me.MinTrafPanel)
        Me.GroupBox1.Controls.Add(Me.PeriodPanel)
        Me.GroupBox1.Controls.Add(Me.Label70)
        Me.GroupBox1.Controls.Add(Me.DefaultBallancePanel)
        Me.GroupBox1.Controls.Add(Me.DatePanel)
        Me.GroupBox1.Controls.Add(Me.PartPay)
        Me.GroupBox1.Controls.Add(Me.CurrencyLBL5)
        Me.GroupBox1.Controls.Add(Me.PortPay)
        Me.GroupBox1.Controls.Add(Me.Label47)
        Me.GroupBox1.Controls.Add(Me.PayTime)
        Me.GroupBox1.Controls.Add(Me.Label45)
        Me.GroupBox1.Controls.Add(Me.PayIfstoped)
        Me.GroupBox1.Controls.Add(Me.CurrencyLBL3)
        Me.GroupBox1.Controls.Add(Me.Label7)
        Me.GroupBox1.Controls.Add(Me.PayOptions)
        Me.GroupBox1.Controls.Add(Me.Label16)
        Me.GroupBox1.Controls.Add(Me.DayCost)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Controls.Add(Me.DayOrMonth)
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = false
        '
        'Label61
        '
        resources.ApplyResources(Me.Label61, "Label61")
        Me.Label61.Name = "Label61"
        '
        'BlockDelaySize
        '
        Me.BlockDelaySize.AcceptsTab = true
        Me.BlockDelaySize.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.BlockDelaySize.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        resources.ApplyResources(Me.BlockDelaySize, "BlockDelaySize")
        Me.BlockDelaySize.Name = "BlockDelaySize"
        '
        'Label59
        '
        resources.ApplyResources(Me.Label59, "Label59")
        Me.Label59.Name = "Label59"
        '
        'Label58
        '
        resources.ApplyResources(Me.Label58, "Label58")
        Me.Label58.Name = "Label58"
        '
        'Label98
        '
        resources.ApplyResources(Me.Label98, "Label98")
        Me.Label98.Name = "Label98"
        '
        'Label99
        '
        resources.ApplyResources(Me.Label99, "Label99")
        Me.Label99.Name = "Label99"
        '
        'Label24
        '
        resources.ApplyResources(Me.Label24, "Label24")
        Me.Label24.Name = "Label24"
        '
        'PayIfstopedDays
        '
        Me.PayIfstopedDays.AcceptsTab = true
        Me.PayIfstopedDays.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PayIfstopedDays.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        resources.ApplyResources(Me.PayIfstopedDays, "PayIfstopedDays")
        Me.PayIfstopedDays.Name = "PayIfstopedDays"
        '
        'Label23
        '
        resources.ApplyResources(Me.Label23, "Label23")
        Me.Label23.Name = "Label23"
        '
        'PortFeeMaxDays
        '
        Me.PortFeeMaxDays.AcceptsTab = true
        Me.PortFeeMaxDays.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PortFeeMaxDays.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        resources.ApplyResources(Me.PortFeeMaxDays, "PortFeeMaxDays")
        Me.PortFeeMaxDays.Name = "PortFeeMaxDays"
        '
        'Label22
        '
        resources.ApplyResources(Me.Label22, "Label22")
        Me.Label22.Name = "Label22"
        '
        'PartPayPanel
        '
        Me.PartPayPanel.Controls.Add(Me.PartPayAfterDays)
        Me.PartPayPanel.Controls.Add(Me.PartPayType2)
        Me.PartPayPanel.Controls.Add(Me.PartPayType1)
        resources.ApplyResources(Me.PartPayPanel, "PartPayPanel")
        Me.PartPayPanel.Name = "PartPayPanel"
        Me.PartPayPanel.TabStop = false
        '
        'PartPayType1
        '
        resources.ApplyResources(Me.PartPayType1, "PartPayType1")
        Me.PartPayType1.Checked = true
        Me.PartPayType1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PartPayType1.Name = "PartPayType1"
        Me.PartPayType1.TabStop = true
        Me.PartPayType1.UseVisualStyleBackColor = true
        '
        'MinTrafPanel
        '
        resources.ApplyResources(Me.MinTrafPanel, "MinTrafPanel")
        Me.MinTrafPanel.Controls.Add(Me.Label72)
        Me.MinTrafPanel.Controls.Add(Me.MinTrafficSize)
        Me.MinTrafPanel.Name = "MinTrafPanel"
        '
        'Label72
        '
        resources.ApplyResources(Me.Label72, "Label72")
        Me.Label72.Name = "Label72"
        '
        'MinTrafficSize
        '
        Me.MinTrafficSize.AcceptsTab = true
        Me.MinTrafficSize.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.MinTrafficSize.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        resources.ApplyResources(Me.MinTrafficSize, "MinTrafficSize")
        Me.MinTrafficSize.Name = "MinTrafficSize"
        '
        'PeriodPanel
        '
        Me.PeriodPanel.Controls.Add(Me.DayOrMonth2)
        Me.PeriodPanel.Controls.Add(Me.Label20)
        resources.ApplyResources(Me.PeriodPanel, "PeriodPanel")
        Me.PeriodPanel.Name = "PeriodPanel"
        '
        'Label20
        '
        resources.ApplyResources(Me.Label20, "Label20")
        Me.Label20.Name = "Label20"
        '
        'Label70
        '
        resources.ApplyResources(Me.Label70, "Label70")
        Me.Label70.Name = "Label70"
        '
        'DefaultBallancePanel
        '
        Me.DefaultBallancePanel.Controls.Add(Me.DefaultBallanceOption2)
        Me.DefaultBallancePanel.Controls.Add(Me.DefaultBallanceOption1)
        resources.ApplyResources(Me.DefaultBallancePanel, "DefaultBallancePanel")
        Me.DefaultBallancePanel.Name = "DefaultBallancePanel"
        Me.DefaultBallancePanel.TabStop = false
        '
        'DefaultBallanceOption2
        '
        resources.ApplyResources(Me.DefaultBallanceOption2, "DefaultBallanceOption2")
        Me.DefaultBallanceOption2.Checked = true
        Me.DefaultBallanceOption2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.DefaultBallanceOption2.Name = "DefaultBallanceOption2"
        Me.DefaultBallanceOption2.TabStop = true
        Me.DefaultBallanceOption2.UseVisualStyleBackColor = true
        '
        'DefaultBallanceOption1
        '
        resources.ApplyResources(Me.DefaultBallanceOption1, "DefaultBallanceOption1")
        Me.DefaultBallanceOption1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.DefaultBallanceOption1.Name = "DefaultBallanceOption1"
        Me.DefaultBallanceOption1.UseVisualStyleBackColor = true
        '
        'DatePanel
        '
        resources.ApplyResources(Me.DatePanel, "DatePanel")
        Me.DatePanel.Controls.Add(Me.Label15)
        Me.DatePanel.Controls.Add(Me.TarifFeeDate)
        Me.DatePanel.Controls.Add(Me.Label35)
        Me.DatePanel.Name = "DatePanel"
        '
        'Label15
        '
        resources.ApplyResources(Me.Label15, "Label15")
        Me.Label15.Name = "Label15"
        '
        'TarifFeeDate
        '
        Me.TarifFeeDate.AcceptsTab = true
        Me.TarifFeeDate.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TarifFeeDate.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        resources.ApplyResources(Me.TarifFeeDate, "TarifFeeDate")
        Me.TarifFeeDate.Name = "TarifFeeDate"
        '
        'Label35
        '
        resources.ApplyResources(Me.Label35, "Label35")
        Me.Label35.Name = "Label35"
        '
        'CurrencyLBL5
        '
        resources.ApplyResources(Me.CurrencyLBL5, "CurrencyLBL5")
        Me.CurrencyLBL5.Name = "CurrencyLBL5"
        '
        'Label47
        '
        resources.ApplyResources(Me.Label47, "Label47")
        Me.Label47.Name = "Label47"
        '
        'Label45
        '
        resources.ApplyResources(Me.Label45, "Label45")
        Me.Label45.Name = "Label45"
        '
        'CurrencyLBL3
        '
        resources.ApplyResources(Me.CurrencyLBL3, "CurrencyLBL3")
        Me.CurrencyLBL3.Name = "CurrencyLBL3"
        '
        'Label7
        '
        resources.ApplyResources(Me.Label7, "Label7")
        Me.Label7.Name = "Label7"
        '
        'Label16
        '
        resources.ApplyResources(Me.Label16, "Label16")
        Me.Label16.Name = "Label16"
        '
        'Label53
        '
        resources.ApplyResources(Me.Label53, "Label53")
        Me.Label53.Name = "Label53"
        '
        'Button1
        '
        resources.ApplyResources(Me.Button1, "Button1")
        Me.Button1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button1.Name = "Button1"
        Me.Button1.UseVisualStyleBackColor = true
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'CurrencyLBL0
        '
        resources.ApplyResources(Me.CurrencyLBL0, "CurrencyLBL0")
        Me.CurrencyLBL0.Name = "CurrencyLBL0"
        '
        'TabControl1
        '
        resources.ApplyResources(Me.TabControl1, "TabControl1")
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage5)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Controls.Add(Me.TabPage6)
        Me.TabControl1.Controls.Add(Me.TabPage8)
        Me.TabControl1.Controls.Add(Me.TabPage7)
        Me.TabControl1.Controls.Add(Me.TabPage4)
        Me.TabControl1.Controls.Add(Me.TabPage9)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.GroupBox3)
        Me.TabPage1.Controls.Add(Me.GroupBox4)
        resources.ApplyResources(Me.TabPage1, "TabPage1")
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.UseVisualStyleBackColor = true
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.Label60)
        Me.GroupBox3.Controls.Add(Me.NameLNG_FRM)
        Me.GroupBox3.Controls.Add(Me.LanguageButton)
        Me.GroupBox3.Controls.Add(Me.InfoLabel2)
        Me.GroupBox3.Controls.Add(Me.InfoLabel)
        Me.GroupBox3.Controls.Add(Me.Label44)
        Me.GroupBox3.Controls.Add(Me.Note)
        Me.GroupBox3.Controls.Add(Me.Label32)
        Me.GroupBox3.Controls.Add(Me.FreeTime)
        Me.GroupBox3.Controls.Add(Me.Label25)
        Me.GroupBox3.Controls.Add(Me.Label76)
        Me.GroupBox3.Controls.Add(Me.Information)
        Me.GroupBox3.Controls.Add(Me.AccessWhenBlockedType)
        Me.GroupBox3.Controls.Add(Me.CreditSpeedType)
        Me.GroupBox3.Controls.Add(Me.SelectCashiers)
        Me.GroupBox3.Controls.Add(Me.InputTrafWithOutput)
        Me.GroupBox3.Controls.Add(Me.BlockedSpeed)
        Me.GroupBox3.Controls.Add(Me.Label53)
        Me.GroupBox3.Controls.Add(Me.TrafCostOut)
        Me.GroupBox3.Controls.Add(Me.TrafCost)
        Me.GroupBox3.Controls.Add(Me.Label36)
        Me.GroupBox3.Controls.Add(Me.CurrencyLBL2)
        Me.GroupBox3.Controls.Add(Me.Label4)
        Me.GroupBox3.Controls.Add(Me.FreeTraf)
        Me.GroupBox3.Controls.Add(Me.Label51)
        Me.GroupBox3.Controls.Add(Me.Label52)
        Me.GroupBox3.Controls.Add(Me.Button2)
        Me.GroupBox3.Controls.Add(Me.TikPanel)
        Me.GroupBox3.Controls.Add(Me.Button1)
        Me.GroupBox3.Controls.Add(Me.CreditProz)
        Me.GroupBox3.Controls.Add(Me.Label21)
        Me.GroupBox3.Controls.Add(Me.Label1)
        Me.GroupBox3.Controls.Add(Me.StartBal)
        Me.GroupBox3.Controls.Add(Me.Label9)
        Me.GroupBox3.Controls.Add(Me.NameText)
        Me.GroupBox3.Controls.Add(Me.CurrencyLBL1)
        Me.GroupBox3.Controls.Add(Me.Label3)
        Me.GroupBox3.Controls.Add(Me.CreditText)
        Me.GroupBox3.Controls.Add(Me.CurrencyLBL0)
        Me.GroupBox3.Controls.Add(Me.Label2)
        resources.ApplyResources(Me.GroupBox3, "GroupBox3")
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.TabStop = false
        '
        'Label60
        '
        resources.ApplyResources(Me.Label60, "Label60")
        Me.Label60.Name = "Label60"
        '
        'InfoLabel2
        '
        resources.ApplyResources(Me.InfoLabel2, "InfoLabel2")
        Me.InfoLabel2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(75,Byte),Integer), CType(CType(75,Byte),Integer), CType(CType(75,Byte),Integer))
        Me.InfoLabel2.Name = "InfoLabel2"
        '
        'InfoLabel
        '
        resources.ApplyResources(Me.InfoLabel, "InfoLabel")
        Me.InfoLabel.ForeColor = System.Drawing.Color.FromArgb(CType(CType(75,Byte),Integer), CType(CType(75,Byte),Integer), CType(CType(75,Byte),Integer))
        Me.InfoLabel.Name = "InfoLabel"
        '
        'Label44
        '
        resources.ApplyResources(Me.Label44, "Label44")
        Me.Label44.Name = "Label44"
        '
        'Label32
        '
        resources.ApplyResources(Me.Label32, "Label32")
        Me.Label32.Name = "Label32"
        '
        'Label25
        '
        resources.ApplyResources(Me.Label25, "Label25")
        Me.Label25.Name = "Label25"
        '
        'Label76
        '
        resources.ApplyResources(Me.Label76, "Label76")
        Me.Label76.Name = "Label76"
        '
        'AccessWhenBlockedType
        '
        Me.AccessWhenBlockedType.Cursor = System.Windows.Forms.Cursors.Hand
        Me.AccessWhenBlockedType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.AccessWhenBlockedType.FormattingEnabled = true
        Me.AccessWhenBlockedType.Items.AddRange(New Object() {resources.GetString("AccessWhenBlockedType.Items"), resources.GetString("AccessWhenBlockedType.Items1")})
        resources.ApplyResources(Me.AccessWhenBlockedType, "AccessWhenBlockedType")
        Me.AccessWhenBlockedType.Name = "AccessWhenBlockedType"
        '
        'CreditSpeedType
        '
        Me.CreditSpeedType.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CreditSpeedType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CreditSpeedType.FormattingEnabled = true
        Me.CreditSpeedType.Items.AddRange(New Object() {resources.GetString("CreditSpeedType.Items"), resources.GetString("CreditSpeedType.Items1")})
        resources.ApplyResources(Me.CreditSpeedType, "CreditSpeedType")
        Me.CreditSpeedType.Name = "CreditSpeedType"
        '
        'TrafCostOut
        '
        Me.TrafCostOut.AcceptsTab = true
        Me.TrafCostOut.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TrafCostOut.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        resources.ApplyResources(Me.TrafCostOut, "TrafCostOut")
        Me.TrafCostOut.Name = "TrafCostOut"
        '
        'Label36
        '
        resources.ApplyResources(Me.Label36, "Label36")
        Me.Label36.Name = "Label36"
        '
        'CurrencyLBL2
        '
        resources.ApplyResources(Me.CurrencyLBL2, "CurrencyLBL2")
        Me.CurrencyLBL2.Name = "CurrencyLBL2"
        '
        'Label51
        '
        resources.ApplyResources(Me.Label51, "Label51")
        Me.Label51.Name = "Label51"
        '
        'Label52
        '
        resources.ApplyResources(Me.Label52, "Label52")
        Me.Label52.Name = "Label52"
        '
        'TikPanel
        '
        resources.ApplyResources(Me.TikPanel, "TikPanel")
        Me.TikPanel.BackColor = System.Drawing.Color.FromArgb(CType(CType(255,Byte),Integer), CType(CType(222,Byte),Integer), CType(CType(222,Byte),Integer))
        Me.TikPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TikPanel.Controls.Add(Me.Label38)
        Me.TikPanel.Name = "TikPanel"
        '
        'Label38
        '
        resources.ApplyResources(Me.Label38, "Label38")
        Me.Label38.Name = "Label38"
        '
        'Label21
        '
        resources.ApplyResources(Me.Label21, "Label21")
        Me.Label21.Name = "Label21"
        '
        'GroupBox4
        '
        resources.ApplyResources(Me.GroupBox4, "GroupBox4")
        Me.GroupBox4.Controls.Add(Me.Label6)
        Me.GroupBox4.Controls.Add(Me.LinkedList)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.TabStop = false
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.Name = "Label6"
        '
        'TabPage5
        '
        Me.TabPage5.Controls.Add(Me.LimitsOnOFF)
        Me.TabPage5.Controls.Add(Me.LimitsBox)
        resources.ApplyResources(Me.TabPage5, "TabPage5")
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.UseVisualStyleBackColor = true
        '
        'LimitsBox
        '
        Me.LimitsBox.Controls.Add(Me.TabControl3)
        Me.LimitsBox.Controls.Add(Me.PriorityPanel)
        Me.LimitsBox.Controls.Add(Me.Button7)
        Me.LimitsBox.Controls.Add(Me.SpeedPanel)
        Me.LimitsBox.Controls.Add(Me.Label28)
        Me.LimitsBox.Controls.Add(Me.BurstTime)
        Me.LimitsBox.Controls.Add(Me.Label29)
        Me.LimitsBox.Controls.Add(Me.BurstProz)
        Me.LimitsBox.Controls.Add(Me.Label30)
        Me.LimitsBox.Controls.Add(Me.Button6)
        Me.LimitsBox.Controls.Add(Me.Button5)
        Me.LimitsBox.Controls.Add(Me.TimeCheck)
        resources.ApplyResources(Me.LimitsBox, "LimitsBox")
        Me.LimitsBox.Name = "LimitsBox"
        Me.LimitsBox.TabStop = false
        '
        'TabControl3
        '
        Me.TabControl3.Controls.Add(Me.TabPage15)
        Me.TabControl3.Controls.Add(Me.TabPage16)
        resources.ApplyResources(Me.TabControl3, "TabControl3")
        Me.TabControl3.Name = "TabControl3"
        Me.TabControl3.SelectedIndex = 0
        '
        'TabPage15
        '
        Me.TabPage15.Controls.Add(Me.ToolStrip1)
        Me.TabPage15.Controls.Add(Me.TimeList)
        resources.ApplyResources(Me.TabPage15, "TabPage15")
        Me.TabPage15.Name = "TabPage15"
        Me.TabPage15.UseVisualStyleBackColor = true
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
        'TimeList
        '
        Me.TimeList.AccessibleRole = System.Windows.Forms.AccessibleRole.None
        resources.ApplyResources(Me.TimeList, "TimeList")
        Me.TimeList.BackColor = System.Drawing.Color.White
        Me.TimeList.CausesValidation = false
        Me.TimeList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader3, Me.ColumnHeader8, Me.ColumnHeader2, Me.ColumnHeader4})
        Me.TimeList.ContextMenuStrip = Me.TimeContext
        Me.TimeList.ForeColor = System.Drawing.Color.Black
        Me.TimeList.FullRowSelect = true
        Me.TimeList.GridLines = true
        Me.TimeList.Groups.AddRange(New System.Windows.Forms.ListViewGroup() {New System.Windows.Forms.ListViewGroup(""), New System.Windows.Forms.ListViewGroup(""), New System.Windows.Forms.ListViewGroup(""), New System.Windows.Forms.ListViewGroup(""), New System.Windows.Forms.ListViewGroup(""), New System.Windows.Forms.ListViewGroup(""), New System.Windows.Forms.ListViewGroup("")})
        Me.TimeList.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.TimeList.HideSelection = false
        Me.TimeList.Name = "TimeList"
        Me.TimeList.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.TimeList.UseCompatibleStateImageBehavior = false
        Me.TimeList.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        resources.ApplyResources(Me.ColumnHeader1, "ColumnHeader1")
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
        'ColumnHeader4
        '
        resources.ApplyResources(Me.ColumnHeader4, "ColumnHeader4")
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
        'TabPage16
        '
        Me.TabPage16.Controls.Add(Me.InfoPanel)
        Me.TabPage16.Controls.Add(Me.TimeGrid3)
        Me.TabPage16.Controls.Add(Me.Label17)
        Me.TabPage16.Controls.Add(Me.TimeGrid2)
        Me.TabPage16.Controls.Add(Me.TimeGrid)
        resources.ApplyResources(Me.TabPage16, "TabPage16")
        Me.TabPage16.Name = "TabPage16"
        Me.TabPage16.UseVisualStyleBackColor = true
        '
        'InfoPanel
        '
        Me.InfoPanel.Controls.Add(Me.PictureBox3)
        Me.InfoPanel.Controls.Add(Me.Label54)
        Me.InfoPanel.Controls.Add(Me.PictureBox2)
        Me.InfoPanel.Controls.Add(Me.Label48)
        Me.InfoPanel.Controls.Add(Me.PictureBox1)
        Me.InfoPanel.Controls.Add(Me.Label43)
        resources.ApplyResources(Me.InfoPanel, "InfoPanel")
        Me.InfoPanel.Name = "InfoPanel"
        '
        'PictureBox3
        '
        Me.PictureBox3.BackColor = System.Drawing.Color.LightGray
        Me.PictureBox3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox3.Cursor = System.Windows.Forms.Cursors.Default
        resources.ApplyResources(Me.PictureBox3, "PictureBox3")
        Me.PictureBox3.Name = "PictureBox3"
        Me.PictureBox3.TabStop = false
        '
        'Label54
        '
        resources.ApplyResources(Me.Label54, "Label54")
        Me.Label54.Name = "Label54"
        '
        'PictureBox2
        '
        Me.PictureBox2.BackColor = System.Drawing.Color.Red
        Me.PictureBox2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox2.Cursor = System.Windows.Forms.Cursors.Default
        resources.ApplyResources(Me.PictureBox2, "PictureBox2")
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.TabStop = false
        '
        'Label48
        '
        resources.ApplyResources(Me.Label48, "Label48")
        Me.Label48.Name = "Label48"
        '
        'PictureBox1
        '
        Me.PictureBox1.BackColor = System.Drawing.Color.Lime
        Me.PictureBox1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox1.Cursor = System.Windows.Forms.Cursors.Default
        resources.ApplyResources(Me.PictureBox1, "PictureBox1")
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.TabStop = false
        '
        'Label43
        '
        resources.ApplyResources(Me.Label43, "Label43")
        Me.Label43.Name = "Label43"
        '
        'TimeGrid3
        '
        Me.TimeGrid3.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.TimeGrid3, "TimeGrid3")
        Me.TimeGrid3.Name = "TimeGrid3"
        Me.TimeGrid3.TabStop = false
        '
        'Label17
        '
        resources.ApplyResources(Me.Label17, "Label17")
        Me.Label17.Name = "Label17"
        '
        'TimeGrid2
        '
        Me.TimeGrid2.Cursor = System.Windows.Forms.Cursors.Default
        resources.ApplyResources(Me.TimeGrid2, "TimeGrid2")
        Me.TimeGrid2.Name = "TimeGrid2"
        Me.TimeGrid2.TabStop = false
        '
        'TimeGrid
        '
        Me.TimeGrid.Cursor = System.Windows.Forms.Cursors.Default
        resources.ApplyResources(Me.TimeGrid, "TimeGrid")
        Me.TimeGrid.Name = "TimeGrid"
        Me.TimeGrid.TabStop = false
        '
        'PriorityPanel
        '
        Me.PriorityPanel.Controls.Add(Me.PriorityBOX)
        Me.PriorityPanel.Controls.Add(Me.Label31)
        resources.ApplyResources(Me.PriorityPanel, "PriorityPanel")
        Me.PriorityPanel.Name = "PriorityPanel"
        '
        'Label31
        '
        resources.ApplyResources(Me.Label31, "Label31")
        Me.Label31.Name = "Label31"
        '
        'SpeedPanel
        '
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
        'Label28
        '
        resources.ApplyResources(Me.Label28, "Label28")
        Me.Label28.Name = "Label28"
        '
        'Label29
        '
        resources.ApplyResources(Me.Label29, "Label29")
        Me.Label29.Name = "Label29"
        '
        'Label30
        '
        resources.ApplyResources(Me.Label30, "Label30")
        Me.Label30.Name = "Label30"
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.GroupBox1)
        resources.ApplyResources(Me.TabPage2, "TabPage2")
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.UseVisualStyleBackColor = true
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.AdditionalServicesPanel)
        resources.ApplyResources(Me.TabPage3, "TabPage3")
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.UseVisualStyleBackColor = true
        '
        'AdditionalServicesPanel
        '
        Me.AdditionalServicesPanel.Controls.Add(Me.FriendlyAccessPanel)
        Me.AdditionalServicesPanel.Controls.Add(Me.ReservingPanel)
        Me.AdditionalServicesPanel.Controls.Add(Me.UseFriendlyAccess)
        Me.AdditionalServicesPanel.Controls.Add(Me.ReservingEnabled)
        Me.AdditionalServicesPanel.Controls.Add(Me.CreditPanel)
        Me.AdditionalServicesPanel.Controls.Add(Me.TurboPanel)
        Me.AdditionalServicesPanel.Controls.Add(Me.DelayedFeeEnable)
        Me.AdditionalServicesPanel.Controls.Add(Me.TurboEnabled)
        resources.ApplyResources(Me.AdditionalServicesPanel, "AdditionalServicesPanel")
        Me.AdditionalServicesPanel.Name = "AdditionalServicesPanel"
        '
        'FriendlyAccessPanel
        '
        Me.FriendlyAccessPanel.Controls.Add(Me.Button8)
        Me.FriendlyAccessPanel.Controls.Add(Me.FriendlyBOX)
        resources.ApplyResources(Me.FriendlyAccessPanel, "FriendlyAccessPanel")
        Me.FriendlyAccessPanel.Name = "FriendlyAccessPanel"
        '
        'FriendlyBOX
        '
        Me.FriendlyBOX.Cursor = System.Windows.Forms.Cursors.Hand
        Me.FriendlyBOX.DropDownHeight = 100
        Me.FriendlyBOX.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.FriendlyBOX.DropDownWidth = 155
        Me.FriendlyBOX.FormattingEnabled = true
        resources.ApplyResources(Me.FriendlyBOX, "FriendlyBOX")
        Me.FriendlyBOX.Name = "FriendlyBOX"
        Me.FriendlyBOX.Tag = "0"
        '
        'ReservingPanel
        '
        Me.ReservingPanel.Controls.Add(Me.Button4)
        Me.ReservingPanel.Controls.Add(Me.ReservingBOX)
        resources.ApplyResources(Me.ReservingPanel, "ReservingPanel")
        Me.ReservingPanel.Name = "ReservingPanel"
        '
        'ReservingBOX
        '
        Me.ReservingBOX.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ReservingBOX.DropDownHeight = 100
        Me.ReservingBOX.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ReservingBOX.DropDownWidth = 155
        Me.ReservingBOX.FormattingEnabled = true
        resources.ApplyResources(Me.ReservingBOX, "ReservingBOX")
        Me.ReservingBOX.Name = "ReservingBOX"
        Me.ReservingBOX.Tag = "0"
        '
        'CreditPanel
        '
        Me.CreditPanel.Controls.Add(Me.CreditsBOX)
        Me.CreditPanel.Controls.Add(Me.Button3)
        resources.ApplyResources(Me.CreditPanel, "CreditPanel")
        Me.CreditPanel.Name = "CreditPanel"
        '
        'TurboPanel
        '
        Me.TurboPanel.Controls.Add(Me.GroupsManagerStart)
        Me.TurboPanel.Controls.Add(Me.TurbosBOX)
        resources.ApplyResources(Me.TurboPanel, "TurboPanel")
        Me.TurboPanel.Name = "TurboPanel"
        '
        'TabPage6
        '
        Me.TabPage6.Controls.Add(Me.ToolStrip4)
        Me.TabPage6.Controls.Add(Me.RADIUS_Group)
        resources.ApplyResources(Me.TabPage6, "TabPage6")
        Me.TabPage6.Name = "TabPage6"
        Me.TabPage6.UseVisualStyleBackColor = true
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
        'RADIUS_Group
        '
        Me.RADIUS_Group.Controls.Add(Me.RADIUS_Attributes_List)
        resources.ApplyResources(Me.RADIUS_Group, "RADIUS_Group")
        Me.RADIUS_Group.Name = "RADIUS_Group"
        Me.RADIUS_Group.TabStop = false
        '
        'RADIUS_Attributes_List
        '
        resources.ApplyResources(Me.RADIUS_Attributes_List, "RADIUS_Attributes_List")
        Me.RADIUS_Attributes_List.AutoArrange = false
        Me.RADIUS_Attributes_List.CausesValidation = false
        Me.RADIUS_Attributes_List.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader6, Me.ColumnHeader7, Me.ColumnHeader13})
        Me.RADIUS_Attributes_List.ContextMenuStrip = Me.ContextMenuStrip3
        Me.RADIUS_Attributes_List.FullRowSelect = true
        Me.RADIUS_Attributes_List.GridLines = true
        Me.RADIUS_Attributes_List.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.RADIUS_Attributes_List.HideSelection = false
        Me.RADIUS_Attributes_List.Name = "RADIUS_Attributes_List"
        Me.RADIUS_Attributes_List.ShowGroups = false
        Me.RADIUS_Attributes_List.ShowItemToolTips = true
        Me.RADIUS_Attributes_List.UseCompatibleStateImageBehavior = false
        Me.RADIUS_Attributes_List.View = System.Windows.Forms.View.Details
        Me.RADIUS_Attributes_List.VirtualMode = true
        '
        'ColumnHeader6
        '
        resources.ApplyResources(Me.ColumnHeader6, "ColumnHeader6")
        '
        'ColumnHeader7
        '
        resources.ApplyResources(Me.ColumnHeader7, "ColumnHeader7")
        '
        'ColumnHeader13
        '
        resources.ApplyResources(Me.ColumnHeader13, "ColumnHeader13")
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
        'TabPage8
        '
        Me.TabPage8.Controls.Add(Me.ChangeTariffPanel)
        resources.ApplyResources(Me.TabPage8, "TabPage8")
        Me.TabPage8.Name = "TabPage8"
        Me.TabPage8.UseVisualStyleBackColor = true
        '
        'ChangeTariffPanel
        '
        Me.ChangeTariffPanel.Controls.Add(Me.AfterEndTarifUseRecalculate)
        Me.ChangeTariffPanel.Controls.Add(Me.ChangeTarifTerms2)
        Me.ChangeTariffPanel.Controls.Add(Me.AfterChangeTarifUseRecalculate)
        Me.ChangeTariffPanel.Controls.Add(Me.GroupBox8)
        Me.ChangeTariffPanel.Controls.Add(Me.GroupBox6)
        Me.ChangeTariffPanel.Controls.Add(Me.GetoutAfterPeriod)
        Me.ChangeTariffPanel.Controls.Add(Me.ResetTrafficAfterSetTarif)
        Me.ChangeTariffPanel.Controls.Add(Me.Label39)
        Me.ChangeTariffPanel.Controls.Add(Me.CurrLBL)
        Me.ChangeTariffPanel.Controls.Add(Me.Label40)
        Me.ChangeTariffPanel.Controls.Add(Me.ChangeTarifCost)
        Me.ChangeTariffPanel.Controls.Add(Me.Label42)
        resources.ApplyResources(Me.ChangeTariffPanel, "ChangeTariffPanel")
        Me.ChangeTariffPanel.Name = "ChangeTariffPanel"
        '
        'GroupBox8
        '
        Me.GroupBox8.Controls.Add(Me.GroupsList)
        resources.ApplyResources(Me.GroupBox8, "GroupBox8")
        Me.GroupBox8.Name = "GroupBox8"
        Me.GroupBox8.TabStop = false
        '
        'GroupsList
        '
        Me.GroupsList.Activation = System.Windows.Forms.ItemActivation.OneClick
        resources.ApplyResources(Me.GroupsList, "GroupsList")
        Me.GroupsList.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.GroupsList.CheckBoxes = true
        Me.GroupsList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader5})
        Me.GroupsList.ContextMenuStrip = Me.ContextMenuStrip1
        Me.GroupsList.FullRowSelect = true
        Me.GroupsList.GridLines = true
        Me.GroupsList.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.GroupsList.HideSelection = false
        Me.GroupsList.LargeImageList = Me.ImageList1
        Me.GroupsList.Name = "GroupsList"
        Me.GroupsList.OwnerDraw = true
        Me.GroupsList.SmallImageList = Me.ImageList1
        Me.GroupsList.UseCompatibleStateImageBehavior = false
        Me.GroupsList.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader5
        '
        resources.ApplyResources(Me.ColumnHeader5, "ColumnHeader5")
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ВыбратьВсеТарифыToolStripMenuItem, Me.СнятьВыделениеToolStripMenuItem1})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        resources.ApplyResources(Me.ContextMenuStrip1, "ContextMenuStrip1")
        '
        'ВыбратьВсеТарифыToolStripMenuItem
        '
        Me.ВыбратьВсеТарифыToolStripMenuItem.Image = My.Resources.Resources.circle_chqck
        Me.ВыбратьВсеТарифыToolStripMenuItem.Name = "ВыбратьВсеТарифыToolStripMenuItem"
        resources.ApplyResources(Me.ВыбратьВсеТарифыToolStripMenuItem, "ВыбратьВсеТарифыToolStripMenuItem")
        '
        'СнятьВыделениеToolStripMenuItem1
        '
        Me.СнятьВыделениеToolStripMenuItem1.Image = My.Resources.Resources.circle_uncheck
        Me.СнятьВыделениеToolStripMenuItem1.Name = "СнятьВыделениеToolStripMenuItem1"
        resources.ApplyResources(Me.СнятьВыделениеToolStripMenuItem1, "СнятьВыделениеToolStripMenuItem1")
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"),System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "ManyPeoples.ico")
        Me.ImageList1.Images.SetKeyName(1, "all.png")
        Me.ImageList1.Images.SetKeyName(2, "services_1086.png")
        '
        'GroupBox6
        '
        Me.GroupBox6.Controls.Add(Me.LanguageButton2)
        Me.GroupBox6.Controls.Add(Me.TarifDescr)
        resources.ApplyResources(Me.GroupBox6, "GroupBox6")
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.TabStop = false
        '
        'ResetTrafficAfterSetTarif
        '
        resources.ApplyResources(Me.ResetTrafficAfterSetTarif, "ResetTrafficAfterSetTarif")
        Me.ResetTrafficAfterSetTarif.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ResetTrafficAfterSetTarif.Name = "ResetTrafficAfterSetTarif"
        Me.ResetTrafficAfterSetTarif.UseVisualStyleBackColor = true
        '
        'Label39
        '
        resources.ApplyResources(Me.Label39, "Label39")
        Me.Label39.Name = "Label39"
        '
        'CurrLBL
        '
        resources.ApplyResources(Me.CurrLBL, "CurrLBL")
        Me.CurrLBL.Name = "CurrLBL"
        '
        'Label40
        '
        resources.ApplyResources(Me.Label40, "Label40")
        Me.Label40.Name = "Label40"
        '
        'ChangeTarifCost
        '
        Me.ChangeTarifCost.AcceptsTab = true
        Me.ChangeTarifCost.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ChangeTarifCost.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        resources.ApplyResources(Me.ChangeTarifCost, "ChangeTarifCost")
        Me.ChangeTarifCost.Name = "ChangeTarifCost"
        '
        'Label42
        '
        resources.ApplyResources(Me.Label42, "Label42")
        Me.Label42.Name = "Label42"
        '
        'TabPage7
        '
        Me.TabPage7.Controls.Add(Me.OtherPanel)
        resources.ApplyResources(Me.TabPage7, "TabPage7")
        Me.TabPage7.Name = "TabPage7"
        Me.TabPage7.UseVisualStyleBackColor = true
        '
        'OtherPanel
        '
        Me.OtherPanel.Controls.Add(Me.CustomGateway)
        Me.OtherPanel.Controls.Add(Me.UseCustomGateway)
        Me.OtherPanel.Controls.Add(Me.OutInterface2Label)
        Me.OtherPanel.Controls.Add(Me.DefInterfaceLabel)
        Me.OtherPanel.Controls.Add(Me.PoolLabel2)
        Me.OtherPanel.Controls.Add(Me.PoolLabel)
        Me.OtherPanel.Controls.Add(Me.Label19)
        Me.OtherPanel.Controls.Add(Me.SimpleQueueParent)
        Me.OtherPanel.Controls.Add(Me.PlanedStartAtFirstSize)
        Me.OtherPanel.Controls.Add(Me.UseBlockTariff)
        Me.OtherPanel.Controls.Add(Me.Label18)
        Me.OtherPanel.Controls.Add(Me.UserManagerProfile)
        Me.OtherPanel.Controls.Add(Me.UserSideTariffID)
        Me.OtherPanel.Controls.Add(Me.Label14)
        Me.OtherPanel.Controls.Add(Me.SKAT_DPI_Name)
        Me.OtherPanel.Controls.Add(Me.Label13)
        Me.OtherPanel.Controls.Add(Me.TimePanel)
        Me.OtherPanel.Controls.Add(Me.TarifFeeTime)
        Me.OtherPanel.Controls.Add(Me.Label11)
        Me.OtherPanel.Controls.Add(Me.CallerIdPanel)
        Me.OtherPanel.Controls.Add(Me.PlanedStartAtFirst)
        Me.OtherPanel.Controls.Add(Me.GroupBox5)
        Me.OtherPanel.Controls.Add(Me.CorrectBallanceOnPrePayment)
        Me.OtherPanel.Controls.Add(Me.OutInterface2)
        Me.OtherPanel.Controls.Add(Me.Label74)
        Me.OtherPanel.Controls.Add(Me.Label73)
        Me.OtherPanel.Controls.Add(Me.SQkind)
        Me.OtherPanel.Controls.Add(Me.RefreshIP)
        Me.OtherPanel.Controls.Add(Me.PoolCombo)
        Me.OtherPanel.Controls.Add(Me.PPPprofile2)
        Me.OtherPanel.Controls.Add(Me.Label10)
        Me.OtherPanel.Controls.Add(Me.NoWriteGetwayCheck)
        Me.OtherPanel.Controls.Add(Me.Label8)
        Me.OtherPanel.Controls.Add(Me.PPPprofile)
        Me.OtherPanel.Controls.Add(Me.CallerID)
        Me.OtherPanel.Controls.Add(Me.PoolCombo2)
        Me.OtherPanel.Controls.Add(Me.BlockWithoutAgent)
        Me.OtherPanel.Controls.Add(Me.Label50)
        Me.OtherPanel.Controls.Add(Me.DefInterface)
        Me.OtherPanel.Controls.Add(Me.Label49)
        Me.OtherPanel.Controls.Add(Me.ContractPreffix)
        Me.OtherPanel.Controls.Add(Me.Label46)
        Me.OtherPanel.Controls.Add(Me.Label41)
        resources.ApplyResources(Me.OtherPanel, "OtherPanel")
        Me.OtherPanel.Name = "OtherPanel"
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
        Me.UseCustomGateway.UseVisualStyleBackColor = true
        '
        'OutInterface2Label
        '
        resources.ApplyResources(Me.OutInterface2Label, "OutInterface2Label")
        Me.OutInterface2Label.Name = "OutInterface2Label"
        Me.OutInterface2Label.TabStop = true
        '
        'DefInterfaceLabel
        '
        resources.ApplyResources(Me.DefInterfaceLabel, "DefInterfaceLabel")
        Me.DefInterfaceLabel.Name = "DefInterfaceLabel"
        Me.DefInterfaceLabel.TabStop = true
        '
        'PoolLabel2
        '
        resources.ApplyResources(Me.PoolLabel2, "PoolLabel2")
        Me.PoolLabel2.Name = "PoolLabel2"
        Me.PoolLabel2.TabStop = true
        '
        'PoolLabel
        '
        resources.ApplyResources(Me.PoolLabel, "PoolLabel")
        Me.PoolLabel.Name = "PoolLabel"
        Me.PoolLabel.TabStop = true
        '
        'Label19
        '
        resources.ApplyResources(Me.Label19, "Label19")
        Me.Label19.Name = "Label19"
        '
        'SimpleQueueParent
        '
        Me.SimpleQueueParent.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SimpleQueueParent.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.SimpleQueueParent, "SimpleQueueParent")
        Me.SimpleQueueParent.FormattingEnabled = true
        Me.SimpleQueueParent.Name = "SimpleQueueParent"
        '
        'PlanedStartAtFirstSize
        '
        Me.PlanedStartAtFirstSize.AcceptsTab = true
        Me.PlanedStartAtFirstSize.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.PlanedStartAtFirstSize, "PlanedStartAtFirstSize")
        Me.PlanedStartAtFirstSize.Name = "PlanedStartAtFirstSize"
        '
        'UseBlockTariff
        '
        resources.ApplyResources(Me.UseBlockTariff, "UseBlockTariff")
        Me.UseBlockTariff.Checked = true
        Me.UseBlockTariff.CheckState = System.Windows.Forms.CheckState.Checked
        Me.UseBlockTariff.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseBlockTariff.Name = "UseBlockTariff"
        Me.UseBlockTariff.UseVisualStyleBackColor = true
        '
        'Label18
        '
        resources.ApplyResources(Me.Label18, "Label18")
        Me.Label18.Name = "Label18"
        '
        'UserManagerProfile
        '
        Me.UserManagerProfile.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UserManagerProfile.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.UserManagerProfile, "UserManagerProfile")
        Me.UserManagerProfile.FormattingEnabled = true
        Me.UserManagerProfile.Name = "UserManagerProfile"
        '
        'Label14
        '
        resources.ApplyResources(Me.Label14, "Label14")
        Me.Label14.Name = "Label14"
        '
        'Label13
        '
        resources.ApplyResources(Me.Label13, "Label13")
        Me.Label13.Name = "Label13"
        '
        'TimePanel
        '
        Me.TimePanel.Controls.Add(Me.Label12)
        Me.TimePanel.Controls.Add(Me.FeeTime)
        resources.ApplyResources(Me.TimePanel, "TimePanel")
        Me.TimePanel.Name = "TimePanel"
        '
        'Label12
        '
        resources.ApplyResources(Me.Label12, "Label12")
        Me.Label12.Name = "Label12"
        '
        'Label11
        '
        resources.ApplyResources(Me.Label11, "Label11")
        Me.Label11.Name = "Label11"
        '
        'CallerIdPanel
        '
        Me.CallerIdPanel.Controls.Add(Me.CallerIDMode)
        resources.ApplyResources(Me.CallerIdPanel, "CallerIdPanel")
        Me.CallerIdPanel.Name = "CallerIdPanel"
        '
        'PlanedStartAtFirst
        '
        resources.ApplyResources(Me.PlanedStartAtFirst, "PlanedStartAtFirst")
        Me.PlanedStartAtFirst.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PlanedStartAtFirst.Name = "PlanedStartAtFirst"
        Me.PlanedStartAtFirst.UseVisualStyleBackColor = true
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.Label34)
        Me.GroupBox5.Controls.Add(Me.Label33)
        Me.GroupBox5.Controls.Add(Me.UsersCount)
        resources.ApplyResources(Me.GroupBox5, "GroupBox5")
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.TabStop = false
        '
        'Label34
        '
        resources.ApplyResources(Me.Label34, "Label34")
        Me.Label34.Name = "Label34"
        '
        'Label33
        '
        resources.ApplyResources(Me.Label33, "Label33")
        Me.Label33.Name = "Label33"
        '
        'UsersCount
        '
        resources.ApplyResources(Me.UsersCount, "UsersCount")
        Me.UsersCount.Name = "UsersCount"
        '
        'CorrectBallanceOnPrePayment
        '
        resources.ApplyResources(Me.CorrectBallanceOnPrePayment, "CorrectBallanceOnPrePayment")
        Me.CorrectBallanceOnPrePayment.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CorrectBallanceOnPrePayment.Name = "CorrectBallanceOnPrePayment"
        Me.CorrectBallanceOnPrePayment.UseVisualStyleBackColor = true
        '
        'Label74
        '
        resources.ApplyResources(Me.Label74, "Label74")
        Me.Label74.Name = "Label74"
        '
        'Label73
        '
        resources.ApplyResources(Me.Label73, "Label73")
        Me.Label73.Name = "Label73"
        '
        'Label10
        '
        resources.ApplyResources(Me.Label10, "Label10")
        Me.Label10.Name = "Label10"
        '
        'Label8
        '
        resources.ApplyResources(Me.Label8, "Label8")
        Me.Label8.Name = "Label8"
        '
        'BlockWithoutAgent
        '
        resources.ApplyResources(Me.BlockWithoutAgent, "BlockWithoutAgent")
        Me.BlockWithoutAgent.Cursor = System.Windows.Forms.Cursors.Hand
        Me.BlockWithoutAgent.Name = "BlockWithoutAgent"
        Me.BlockWithoutAgent.UseVisualStyleBackColor = true
        '
        'Label50
        '
        resources.ApplyResources(Me.Label50, "Label50")
        Me.Label50.Name = "Label50"
        '
        'Label49
        '
        resources.ApplyResources(Me.Label49, "Label49")
        Me.Label49.Name = "Label49"
        '
        'Label46
        '
        resources.ApplyResources(Me.Label46, "Label46")
        Me.Label46.Name = "Label46"
        '
        'Label41
        '
        resources.ApplyResources(Me.Label41, "Label41")
        Me.Label41.Name = "Label41"
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.AutomatizationTabControl)
        resources.ApplyResources(Me.TabPage4, "TabPage4")
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.UseVisualStyleBackColor = true
        '
        'AutomatizationTabControl
        '
        Me.AutomatizationTabControl.Controls.Add(Me.TabPage10)
        Me.AutomatizationTabControl.Controls.Add(Me.TabPage11)
        Me.AutomatizationTabControl.Controls.Add(Me.TabPage12)
        Me.AutomatizationTabControl.Controls.Add(Me.TabPage17)
        resources.ApplyResources(Me.AutomatizationTabControl, "AutomatizationTabControl")
        Me.AutomatizationTabControl.Name = "AutomatizationTabControl"
        Me.AutomatizationTabControl.SelectedIndex = 0
        '
        'TabPage10
        '
        Me.TabPage10.Controls.Add(Me.DHCPImportPanel)
        Me.TabPage10.Controls.Add(Me.AutoAddClients)
        resources.ApplyResources(Me.TabPage10, "TabPage10")
        Me.TabPage10.Name = "TabPage10"
        Me.TabPage10.UseVisualStyleBackColor = true
        '
        'DHCPImportPanel
        '
        Me.DHCPImportPanel.Controls.Add(Me.ToolStrip2)
        Me.DHCPImportPanel.Controls.Add(Me.IPsList)
        resources.ApplyResources(Me.DHCPImportPanel, "DHCPImportPanel")
        Me.DHCPImportPanel.Name = "DHCPImportPanel"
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
        Me.IPsList.AutoArrange = false
        Me.IPsList.CausesValidation = false
        Me.IPsList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader9, Me.ColumnHeader10})
        Me.IPsList.ContextMenuStrip = Me.IPContext
        Me.IPsList.FullRowSelect = true
        Me.IPsList.GridLines = true
        Me.IPsList.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.IPsList.HideSelection = false
        Me.IPsList.Name = "IPsList"
        Me.IPsList.ShowGroups = false
        Me.IPsList.ShowItemToolTips = true
        Me.IPsList.UseCompatibleStateImageBehavior = false
        Me.IPsList.View = System.Windows.Forms.View.Details
        Me.IPsList.VirtualMode = true
        '
        'ColumnHeader9
        '
        resources.ApplyResources(Me.ColumnHeader9, "ColumnHeader9")
        '
        'ColumnHeader10
        '
        resources.ApplyResources(Me.ColumnHeader10, "ColumnHeader10")
        '
        'IPContext
        '
        Me.IPContext.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem9, Me.ToolStripMenuItem10, Me.ToolStripSeparator3, Me.ToolStripMenuItem11})
        Me.IPContext.Name = "CardsContext"
        resources.ApplyResources(Me.IPContext, "IPContext")
        '
        'ToolStripMenuItem9
        '
        Me.ToolStripMenuItem9.Image = My.Resources.Resources.edit_add
        Me.ToolStripMenuItem9.Name = "ToolStripMenuItem9"
        resources.ApplyResources(Me.ToolStripMenuItem9, "ToolStripMenuItem9")
        '
        'ToolStripMenuItem10
        '
        resources.ApplyResources(Me.ToolStripMenuItem10, "ToolStripMenuItem10")
        Me.ToolStripMenuItem10.Image = My.Resources.Resources.edit_remove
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
        Me.ToolStripMenuItem11.Image = My.Resources.Resources.edit9
        Me.ToolStripMenuItem11.Name = "ToolStripMenuItem11"
        '
        'AutoAddClients
        '
        resources.ApplyResources(Me.AutoAddClients, "AutoAddClients")
        Me.AutoAddClients.Cursor = System.Windows.Forms.Cursors.Hand
        Me.AutoAddClients.Name = "AutoAddClients"
        Me.AutoAddClients.UseVisualStyleBackColor = true
        '
        'TabPage11
        '
        Me.TabPage11.Controls.Add(Me.ScriptsPanel)
        resources.ApplyResources(Me.TabPage11, "TabPage11")
        Me.TabPage11.Name = "TabPage11"
        Me.TabPage11.UseVisualStyleBackColor = true
        '
        'ScriptsPanel
        '
        Me.ScriptsPanel.Controls.Add(Me.UseTelnet)
        Me.ScriptsPanel.Controls.Add(Me.TelnetBox)
        Me.ScriptsPanel.Controls.Add(Me.UseScript)
        Me.ScriptsPanel.Controls.Add(Me.ScriptBox)
        resources.ApplyResources(Me.ScriptsPanel, "ScriptsPanel")
        Me.ScriptsPanel.Name = "ScriptsPanel"
        '
        'UseTelnet
        '
        resources.ApplyResources(Me.UseTelnet, "UseTelnet")
        Me.UseTelnet.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseTelnet.Name = "UseTelnet"
        Me.UseTelnet.UseVisualStyleBackColor = true
        '
        'TelnetBox
        '
        Me.TelnetBox.Controls.Add(Me.TabControl2)
        Me.TelnetBox.Controls.Add(Me.Label55)
        Me.TelnetBox.Controls.Add(Me.Label37)
        Me.TelnetBox.Controls.Add(Me.PersButton)
        Me.TelnetBox.Controls.Add(Me.TelnetConnectionsList)
        Me.TelnetBox.Controls.Add(Me.Label56)
        Me.TelnetBox.Controls.Add(Me.Label57)
        resources.ApplyResources(Me.TelnetBox, "TelnetBox")
        Me.TelnetBox.Name = "TelnetBox"
        Me.TelnetBox.TabStop = false
        '
        'TabControl2
        '
        Me.TabControl2.Controls.Add(Me.TabPage13)
        Me.TabControl2.Controls.Add(Me.TabPage14)
        resources.ApplyResources(Me.TabControl2, "TabControl2")
        Me.TabControl2.Name = "TabControl2"
        Me.TabControl2.SelectedIndex = 0
        '
        'TabPage13
        '
        Me.TabPage13.Controls.Add(Me.OnCommands)
        resources.ApplyResources(Me.TabPage13, "TabPage13")
        Me.TabPage13.Name = "TabPage13"
        Me.TabPage13.UseVisualStyleBackColor = true
        '
        'OnCommands
        '
        resources.ApplyResources(Me.OnCommands, "OnCommands")
        Me.OnCommands.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.OnCommands.Name = "OnCommands"
        '
        'TabPage14
        '
        Me.TabPage14.Controls.Add(Me.OffCommands)
        resources.ApplyResources(Me.TabPage14, "TabPage14")
        Me.TabPage14.Name = "TabPage14"
        Me.TabPage14.UseVisualStyleBackColor = true
        '
        'OffCommands
        '
        resources.ApplyResources(Me.OffCommands, "OffCommands")
        Me.OffCommands.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.OffCommands.Name = "OffCommands"
        '
        'Label55
        '
        resources.ApplyResources(Me.Label55, "Label55")
        Me.Label55.Name = "Label55"
        '
        'Label37
        '
        resources.ApplyResources(Me.Label37, "Label37")
        Me.Label37.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Label37.ForeColor = System.Drawing.Color.Blue
        Me.Label37.Name = "Label37"
        '
        'TelnetConnectionsList
        '
        resources.ApplyResources(Me.TelnetConnectionsList, "TelnetConnectionsList")
        Me.TelnetConnectionsList.Cursor = System.Windows.Forms.Cursors.Hand
        Me.TelnetConnectionsList.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TelnetConnectionsList.FormattingEnabled = true
        Me.TelnetConnectionsList.Items.AddRange(New Object() {resources.GetString("TelnetConnectionsList.Items"), resources.GetString("TelnetConnectionsList.Items1")})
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
        'UseScript
        '
        resources.ApplyResources(Me.UseScript, "UseScript")
        Me.UseScript.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseScript.Name = "UseScript"
        Me.UseScript.UseVisualStyleBackColor = true
        '
        'ScriptBox
        '
        Me.ScriptBox.Controls.Add(Me.Label69)
        Me.ScriptBox.Controls.Add(Me.ScriptsList2)
        Me.ScriptBox.Controls.Add(Me.Label68)
        Me.ScriptBox.Controls.Add(Me.AddScript2)
        Me.ScriptBox.Controls.Add(Me.ScriptsList1)
        Me.ScriptBox.Controls.Add(Me.Label67)
        resources.ApplyResources(Me.ScriptBox, "ScriptBox")
        Me.ScriptBox.Name = "ScriptBox"
        Me.ScriptBox.TabStop = false
        '
        'Label69
        '
        resources.ApplyResources(Me.Label69, "Label69")
        Me.Label69.Name = "Label69"
        '
        'ScriptsList2
        '
        resources.ApplyResources(Me.ScriptsList2, "ScriptsList2")
        Me.ScriptsList2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ScriptsList2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ScriptsList2.FormattingEnabled = true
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
        Me.AddScript2.UseVisualStyleBackColor = true
        '
        'ScriptsList1
        '
        resources.ApplyResources(Me.ScriptsList1, "ScriptsList1")
        Me.ScriptsList1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ScriptsList1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ScriptsList1.FormattingEnabled = true
        Me.ScriptsList1.Name = "ScriptsList1"
        '
        'Label67
        '
        resources.ApplyResources(Me.Label67, "Label67")
        Me.Label67.Name = "Label67"
        '
        'TabPage12
        '
        Me.TabPage12.Controls.Add(Me.ServicesPanel)
        resources.ApplyResources(Me.TabPage12, "TabPage12")
        Me.TabPage12.Name = "TabPage12"
        Me.TabPage12.UseVisualStyleBackColor = true
        '
        'ServicesPanel
        '
        Me.ServicesPanel.Controls.Add(Me.ToolStrip3)
        Me.ServicesPanel.Controls.Add(Me.ServicesList)
        resources.ApplyResources(Me.ServicesPanel, "ServicesPanel")
        Me.ServicesPanel.Name = "ServicesPanel"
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
        'ServicesList
        '
        resources.ApplyResources(Me.ServicesList, "ServicesList")
        Me.ServicesList.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ServicesList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader11, Me.ColumnHeader12})
        Me.ServicesList.ContextMenuStrip = Me.ContextMenuStrip2
        Me.ServicesList.FullRowSelect = true
        Me.ServicesList.GridLines = true
        Me.ServicesList.Groups.AddRange(New System.Windows.Forms.ListViewGroup() {New System.Windows.Forms.ListViewGroup(""), New System.Windows.Forms.ListViewGroup(""), New System.Windows.Forms.ListViewGroup(""), New System.Windows.Forms.ListViewGroup("")})
        Me.ServicesList.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.ServicesList.HideSelection = false
        Me.ServicesList.LargeImageList = Me.ImageList1
        Me.ServicesList.Name = "ServicesList"
        Me.ServicesList.SmallImageList = Me.ImageList1
        Me.ServicesList.UseCompatibleStateImageBehavior = false
        Me.ServicesList.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader11
        '
        resources.ApplyResources(Me.ColumnHeader11, "ColumnHeader11")
        '
        'ColumnHeader12
        '
        resources.ApplyResources(Me.ColumnHeader12, "ColumnHeader12")
        '
        'ContextMenuStrip2
        '
        Me.ContextMenuStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ВыбратьУслугуToolStripMenuItem, Me.ИзменитьToolStripMenuItem, Me.ToolStripMenuItem2, Me.УдалитьИзСпискаToolStripMenuItem})
        Me.ContextMenuStrip2.Name = "ContextMenuStrip2"
        resources.ApplyResources(Me.ContextMenuStrip2, "ContextMenuStrip2")
        '
        'ВыбратьУслугуToolStripMenuItem
        '
        Me.ВыбратьУслугуToolStripMenuItem.Image = My.Resources.Resources.services_1086
        Me.ВыбратьУслугуToolStripMenuItem.Name = "ВыбратьУслугуToolStripMenuItem"
        resources.ApplyResources(Me.ВыбратьУслугуToolStripMenuItem, "ВыбратьУслугуToolStripMenuItem")
        '
        'ИзменитьToolStripMenuItem
        '
        resources.ApplyResources(Me.ИзменитьToolStripMenuItem, "ИзменитьToolStripMenuItem")
        Me.ИзменитьToolStripMenuItem.Image = My.Resources.Resources.edit9
        Me.ИзменитьToolStripMenuItem.Name = "ИзменитьToolStripMenuItem"
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        resources.ApplyResources(Me.ToolStripMenuItem2, "ToolStripMenuItem2")
        '
        'УдалитьИзСпискаToolStripMenuItem
        '
        Me.УдалитьИзСпискаToolStripMenuItem.Image = My.Resources.Resources.edit_remove
        Me.УдалитьИзСпискаToolStripMenuItem.Name = "УдалитьИзСпискаToolStripMenuItem"
        resources.ApplyResources(Me.УдалитьИзСпискаToolStripMenuItem, "УдалитьИзСпискаToolStripMenuItem")
        '
        'TabPage17
        '
        Me.TabPage17.Controls.Add(Me.Panel2)
        Me.TabPage17.Controls.Add(Me.AutoTariffPanel)
        Me.TabPage17.Controls.Add(Me.UseAutoNextTariff)
        resources.ApplyResources(Me.TabPage17, "TabPage17")
        Me.TabPage17.Name = "TabPage17"
        Me.TabPage17.UseVisualStyleBackColor = true
        '
        'Panel2
        '
        resources.ApplyResources(Me.Panel2, "Panel2")
        Me.Panel2.BackColor = System.Drawing.Color.FromArgb(CType(CType(255,Byte),Integer), CType(CType(255,Byte),Integer), CType(CType(222,Byte),Integer))
        Me.Panel2.Controls.Add(Me.Label65)
        Me.Panel2.Controls.Add(Me.PictureBox4)
        Me.Panel2.Name = "Panel2"
        '
        'Label65
        '
        resources.ApplyResources(Me.Label65, "Label65")
        Me.Label65.Name = "Label65"
        '
        'PictureBox4
        '
        Me.PictureBox4.Image = My.Resources.Resources.information
        resources.ApplyResources(Me.PictureBox4, "PictureBox4")
        Me.PictureBox4.Name = "PictureBox4"
        Me.PictureBox4.TabStop = false
        '
        'AutoTariffPanel
        '
        Me.AutoTariffPanel.Controls.Add(Me.OnlyFullPayments)
        Me.AutoTariffPanel.Controls.Add(Me.Label64)
        Me.AutoTariffPanel.Controls.Add(Me.NextTariffAfter)
        Me.AutoTariffPanel.Controls.Add(Me.Label63)
        Me.AutoTariffPanel.Controls.Add(Me.NextTariffLabel)
        Me.AutoTariffPanel.Controls.Add(Me.NextTarifsBOX)
        Me.AutoTariffPanel.Controls.Add(Me.Label62)
        resources.ApplyResources(Me.AutoTariffPanel, "AutoTariffPanel")
        Me.AutoTariffPanel.Name = "AutoTariffPanel"
        '
        'OnlyFullPayments
        '
        resources.ApplyResources(Me.OnlyFullPayments, "OnlyFullPayments")
        Me.OnlyFullPayments.Cursor = System.Windows.Forms.Cursors.Hand
        Me.OnlyFullPayments.Name = "OnlyFullPayments"
        Me.OnlyFullPayments.UseVisualStyleBackColor = true
        '
        'Label64
        '
        resources.ApplyResources(Me.Label64, "Label64")
        Me.Label64.Name = "Label64"
        '
        'NextTariffAfter
        '
        Me.NextTariffAfter.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.NextTariffAfter, "NextTariffAfter")
        Me.NextTariffAfter.Name = "NextTariffAfter"
        '
        'Label63
        '
        resources.ApplyResources(Me.Label63, "Label63")
        Me.Label63.Name = "Label63"
        '
        'NextTariffLabel
        '
        resources.ApplyResources(Me.NextTariffLabel, "NextTariffLabel")
        Me.NextTariffLabel.Name = "NextTariffLabel"
        Me.NextTariffLabel.TabStop = true
        Me.NextTariffLabel.Tag = "-1"
        '
        'Label62
        '
        resources.ApplyResources(Me.Label62, "Label62")
        Me.Label62.Name = "Label62"
        '
        'UseAutoNextTariff
        '
        resources.ApplyResources(Me.UseAutoNextTariff, "UseAutoNextTariff")
        Me.UseAutoNextTariff.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseAutoNextTariff.Name = "UseAutoNextTariff"
        Me.UseAutoNextTariff.UseVisualStyleBackColor = true
        '
        'TabPage9
        '
        resources.ApplyResources(Me.TabPage9, "TabPage9")
        Me.TabPage9.Name = "TabPage9"
        Me.TabPage9.UseVisualStyleBackColor = true
        '
        'RadioButton1
        '
        resources.ApplyResources(Me.RadioButton1, "RadioButton1")
        Me.RadioButton1.BackColor = System.Drawing.SystemColors.Control
        Me.RadioButton1.Checked = true
        Me.RadioButton1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.RadioButton1.Name = "RadioButton1"
        Me.RadioButton1.TabStop = true
        Me.RadioButton1.Tag = "0"
        Me.RadioButton1.UseVisualStyleBackColor = true
        '
        'RadioButton2
        '
        resources.ApplyResources(Me.RadioButton2, "RadioButton2")
        Me.RadioButton2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.RadioButton2.Name = "RadioButton2"
        Me.RadioButton2.Tag = "1"
        Me.RadioButton2.UseVisualStyleBackColor = true
        '
        'RadioButton3
        '
        resources.ApplyResources(Me.RadioButton3, "RadioButton3")
        Me.RadioButton3.Cursor = System.Windows.Forms.Cursors.Hand
        Me.RadioButton3.Name = "RadioButton3"
        Me.RadioButton3.Tag = "2"
        Me.RadioButton3.UseVisualStyleBackColor = true
        '
        'RadioButton4
        '
        resources.ApplyResources(Me.RadioButton4, "RadioButton4")
        Me.RadioButton4.Cursor = System.Windows.Forms.Cursors.Hand
        Me.RadioButton4.Name = "RadioButton4"
        Me.RadioButton4.Tag = "3"
        Me.RadioButton4.UseVisualStyleBackColor = true
        '
        'RadioButton6
        '
        resources.ApplyResources(Me.RadioButton6, "RadioButton6")
        Me.RadioButton6.Cursor = System.Windows.Forms.Cursors.Hand
        Me.RadioButton6.Name = "RadioButton6"
        Me.RadioButton6.Tag = "5"
        Me.RadioButton6.UseVisualStyleBackColor = true
        '
        'RadioButton7
        '
        resources.ApplyResources(Me.RadioButton7, "RadioButton7")
        Me.RadioButton7.Cursor = System.Windows.Forms.Cursors.Hand
        Me.RadioButton7.Name = "RadioButton7"
        Me.RadioButton7.Tag = "6"
        Me.RadioButton7.UseVisualStyleBackColor = true
        '
        'Panel1
        '
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.TabControl1)
        Me.Panel1.Name = "Panel1"
        '
        'RadioButton8
        '
        resources.ApplyResources(Me.RadioButton8, "RadioButton8")
        Me.RadioButton8.Cursor = System.Windows.Forms.Cursors.Hand
        Me.RadioButton8.Name = "RadioButton8"
        Me.RadioButton8.Tag = "7"
        Me.RadioButton8.UseVisualStyleBackColor = true
        '
        'MainPanel
        '
        resources.ApplyResources(Me.MainPanel, "MainPanel")
        Me.MainPanel.Controls.Add(Me.RadioButton5)
        Me.MainPanel.Controls.Add(Me.RadioButton7)
        Me.MainPanel.Controls.Add(Me.RadioButton8)
        Me.MainPanel.Controls.Add(Me.RadioButton6)
        Me.MainPanel.Controls.Add(Me.RadioButton4)
        Me.MainPanel.Controls.Add(Me.RadioButton3)
        Me.MainPanel.Controls.Add(Me.RadioButton2)
        Me.MainPanel.Controls.Add(Me.RadioButton1)
        Me.MainPanel.Controls.Add(Me.Panel1)
        Me.MainPanel.Name = "MainPanel"
        '
        'RadioButton5
        '
        resources.ApplyResources(Me.RadioButton5, "RadioButton5")
        Me.RadioButton5.Cursor = System.Windows.Forms.Cursors.Hand
        Me.RadioButton5.Name = "RadioButton5"
        Me.RadioButton5.Tag = "4"
        Me.RadioButton5.UseVisualStyleBackColor = true
        '
        'LanguageContext
        '
        Me.LanguageContext.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.РусскийToolStripMenuItem, Me.EnglishToolStripMenuItem, Me.УкраїнськаToolStripMenuItem, Me.ҚазақToolStripMenuItem, Me.OzbekToolStripMenuItem, Me.ΕλληνικήToolStripMenuItem, Me.RomânăToolStripMenuItem, Me.ՀայոցToolStripMenuItem, Me.ToolStripSeparator2, Me.AllLanguagesOneText})
        Me.LanguageContext.Name = "LanguageContext"
        resources.ApplyResources(Me.LanguageContext, "LanguageContext")
        '
        'РусскийToolStripMenuItem
        '
        Me.РусскийToolStripMenuItem.Image = My.Resources.Resources.rus_s
        resources.ApplyResources(Me.РусскийToolStripMenuItem, "РусскийToolStripMenuItem")
        Me.РусскийToolStripMenuItem.Name = "РусскийToolStripMenuItem"
        '
        'EnglishToolStripMenuItem
        '
        Me.EnglishToolStripMenuItem.Image = My.Resources.Resources.eng_s
        resources.ApplyResources(Me.EnglishToolStripMenuItem, "EnglishToolStripMenuItem")
        Me.EnglishToolStripMenuItem.Name = "EnglishToolStripMenuItem"
        '
        'УкраїнськаToolStripMenuItem
        '
        Me.УкраїнськаToolStripMenuItem.Image = My.Resources.Resources.ukr_s
        resources.ApplyResources(Me.УкраїнськаToolStripMenuItem, "УкраїнськаToolStripMenuItem")
        Me.УкраїнськаToolStripMenuItem.Name = "УкраїнськаToolStripMenuItem"
        '
        'ҚазақToolStripMenuItem
        '
        Me.ҚазақToolStripMenuItem.Image = My.Resources.Resources.kaz_s2
        resources.ApplyResources(Me.ҚазақToolStripMenuItem, "ҚазақToolStripMenuItem")
        Me.ҚазақToolStripMenuItem.Name = "ҚазақToolStripMenuItem"
        '
        'OzbekToolStripMenuItem
        '
        Me.OzbekToolStripMenuItem.Image = My.Resources.Resources.uz_s2
        resources.ApplyResources(Me.OzbekToolStripMenuItem, "OzbekToolStripMenuItem")
        Me.OzbekToolStripMenuItem.Name = "OzbekToolStripMenuItem"
        '
        'ΕλληνικήToolStripMenuItem
        '
        Me.ΕλληνικήToolStripMenuItem.Image = My.Resources.Resources.greek_s
        resources.ApplyResources(Me.ΕλληνικήToolStripMenuItem, "ΕλληνικήToolStripMenuItem")
        Me.ΕλληνικήToolStripMenuItem.Name = "ΕλληνικήToolStripMenuItem"
        '
        'RomânăToolStripMenuItem
        '
        Me.RomânăToolStripMenuItem.Image = My.Resources.Resources.rom_s
        resources.ApplyResources(Me.RomânăToolStripMenuItem, "RomânăToolStripMenuItem")
        Me.RomânăToolStripMenuItem.Name = "RomânăToolStripMenuItem"
        '
        'ՀայոցToolStripMenuItem
        '
        Me.ՀայոցToolStripMenuItem.Image = My.Resources.Resources.hay_s
        resources.ApplyResources(Me.ՀայոցToolStripMenuItem, "ՀայոցToolStripMenuItem")
        Me.ՀայոցToolStripMenuItem.Name = "ՀայոցToolStripMenuItem"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        resources.ApplyResources(Me.ToolStripSeparator2, "ToolStripSeparator2")
        '
        'AllLanguagesOneText
        '
        Me.AllLanguagesOneText.Name = "AllLanguagesOneText"
        resources.ApplyResources(Me.AllLanguagesOneText, "AllLanguagesOneText")
        '
        'ADD_Tarif
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.CButton
        Me.Controls.Add(Me.CButton)
        Me.Controls.Add(Me.OkButtonMain)
        Me.Controls.Add(Me.MainPanel)
        Me.Controls.Add(Me.UsrLbl)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = false
        Me.MinimizeBox = false
        Me.Name = "ADD_Tarif"
        Me.GroupBox1.ResumeLayout(false)
        Me.GroupBox1.PerformLayout
        Me.PartPayPanel.ResumeLayout(false)
        Me.PartPayPanel.PerformLayout
        Me.MinTrafPanel.ResumeLayout(false)
        Me.MinTrafPanel.PerformLayout
        Me.PeriodPanel.ResumeLayout(false)
        Me.PeriodPanel.PerformLayout
        Me.DefaultBallancePanel.ResumeLayout(false)
        Me.DefaultBallancePanel.PerformLayout
        Me.DatePanel.ResumeLayout(false)
        Me.DatePanel.PerformLayout
        Me.TabControl1.ResumeLayout(false)
        Me.TabPage1.ResumeLayout(false)
        Me.GroupBox3.ResumeLayout(false)
        Me.GroupBox3.PerformLayout
        Me.TikPanel.ResumeLayout(false)
        Me.TikPanel.PerformLayout
        Me.GroupBox4.ResumeLayout(false)
        Me.GroupBox4.PerformLayout
        Me.TabPage5.ResumeLayout(false)
        Me.TabPage5.PerformLayout
        Me.LimitsBox.ResumeLayout(false)
        Me.LimitsBox.PerformLayout
        Me.TabControl3.ResumeLayout(false)
        Me.TabPage15.ResumeLayout(false)
        Me.ToolStrip1.ResumeLayout(false)
        Me.ToolStrip1.PerformLayout
        Me.TimeContext.ResumeLayout(false)
        Me.TabPage16.ResumeLayout(false)
        Me.TabPage16.PerformLayout
        Me.InfoPanel.ResumeLayout(false)
        Me.InfoPanel.PerformLayout
        CType(Me.PictureBox3,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.PictureBox2,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.PictureBox1,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.TimeGrid3,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.TimeGrid2,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.TimeGrid,System.ComponentModel.ISupportInitialize).EndInit
        Me.PriorityPanel.ResumeLayout(false)
        Me.PriorityPanel.PerformLayout
        Me.SpeedPanel.ResumeLayout(false)
        Me.SpeedPanel.PerformLayout
        Me.TabPage2.ResumeLayout(false)
        Me.TabPage3.ResumeLayout(false)
        Me.AdditionalServicesPanel.ResumeLayout(false)
        Me.AdditionalServicesPanel.PerformLayout
        Me.FriendlyAccessPanel.ResumeLayout(false)
        Me.ReservingPanel.ResumeLayout(false)
        Me.CreditPanel.ResumeLayout(false)
        Me.TurboPanel.ResumeLayout(false)
        Me.TabPage6.ResumeLayout(false)
        Me.TabPage6.PerformLayout
        Me.ToolStrip4.ResumeLayout(false)
        Me.ToolStrip4.PerformLayout
        Me.RADIUS_Group.ResumeLayout(false)
        Me.ContextMenuStrip3.ResumeLayout(false)
        Me.TabPage8.ResumeLayout(false)
        Me.ChangeTariffPanel.ResumeLayout(false)
        Me.ChangeTariffPanel.PerformLayout
        Me.GroupBox8.ResumeLayout(false)
        Me.ContextMenuStrip1.ResumeLayout(false)
        Me.GroupBox6.ResumeLayout(false)
        Me.GroupBox6.PerformLayout
        Me.TabPage7.ResumeLayout(false)
        Me.OtherPanel.ResumeLayout(false)
        Me.OtherPanel.PerformLayout
        Me.TimePanel.ResumeLayout(false)
        Me.TimePanel.PerformLayout
        Me.CallerIdPanel.ResumeLayout(false)
        Me.GroupBox5.ResumeLayout(false)
        Me.GroupBox5.PerformLayout
        Me.TabPage4.ResumeLayout(false)
        Me.AutomatizationTabControl.ResumeLayout(false)
        Me.TabPage10.ResumeLayout(false)
        Me.TabPage10.PerformLayout
        Me.DHCPImportPanel.ResumeLayout(false)
        Me.DHCPImportPanel.PerformLayout
        Me.ToolStrip2.ResumeLayout(false)
        Me.ToolStrip2.PerformLayout
        Me.IPContext.ResumeLayout(false)
        Me.TabPage11.ResumeLayout(false)
        Me.ScriptsPanel.ResumeLayout(false)
        Me.ScriptsPanel.PerformLayout
        Me.TelnetBox.ResumeLayout(false)
        Me.TelnetBox.PerformLayout
        Me.TabControl2.ResumeLayout(false)
        Me.TabPage13.ResumeLayout(false)
        Me.TabPage13.PerformLayout
        Me.TabPage14.ResumeLayout(false)
        Me.TabPage14.PerformLayout
        Me.ScriptBox.ResumeLayout(false)
        Me.ScriptBox.PerformLayout
        Me.TabPage12.ResumeLayout(false)
        Me.ServicesPanel.ResumeLayout(false)
        Me.ServicesPanel.PerformLayout
        Me.ToolStrip3.ResumeLayout(false)
        Me.ToolStrip3.PerformLayout
        Me.ContextMenuStrip2.ResumeLayout(false)
        Me.TabPage17.ResumeLayout(false)
        Me.TabPage17.PerformLayout
        Me.Panel2.ResumeLayout(false)
        Me.Panel2.PerformLayout
        CType(Me.PictureBox4,System.ComponentModel.ISupportInitialize).EndInit
        Me.AutoTariffPanel.ResumeLayout(false)
        Me.AutoTariffPanel.PerformLayout
        Me.Panel1.ResumeLayout(false)
        Me.MainPanel.ResumeLayout(false)
        Me.LanguageContext.ResumeLayout(false)
        Me.ResumeLayout(false)
        Me.PerformLayout

End Sub
End Class
