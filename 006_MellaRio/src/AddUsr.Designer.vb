Partial Class AddUsr
    Inherits System.Windows.Forms.Form

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AddUsr))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.NameText = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.LoginText = New System.Windows.Forms.TextBox()
        Me.PassText = New System.Windows.Forms.TextBox()
        Me.IpText = New System.Windows.Forms.TextBox()
        Me.IP_CommentContext = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.КомментарифйДляШЗToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripSeparator()
        Me.СкопироватьToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ВставитьToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem9 = New System.Windows.Forms.ToolStripSeparator()
        Me.ЛогВыданныхКлиентуIPToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DataText1 = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.DataText2 = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.OnOff = New System.Windows.Forms.CheckBox()
        Me.TxText = New System.Windows.Forms.TextBox()
        Me.RxText = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.UserFrame = New System.Windows.Forms.GroupBox()
        Me.MacText = New System.Windows.Forms.TextBox()
        Me.CallerIDPanel = New System.Windows.Forms.Panel()
        Me.Label65 = New System.Windows.Forms.Label()
        Me.Panel9 = New System.Windows.Forms.Panel()
        Me.Button26 = New System.Windows.Forms.Button()
        Me.CallerID = New System.Windows.Forms.TextBox()
        Me.Label64 = New System.Windows.Forms.Label()
        Me.Button9 = New System.Windows.Forms.Button()
        Me.ReadMac = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.IsWhiteIP = New System.Windows.Forms.CheckBox()
        Me.AddIP = New System.Windows.Forms.Button()
        Me.TrafInspIndicator = New System.Windows.Forms.Label()
        Me.Button11 = New System.Windows.Forms.Button()
        Me.Button10 = New System.Windows.Forms.Button()
        Me.Button8 = New System.Windows.Forms.Button()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Interfaces = New System.Windows.Forms.ComboBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.DialIn_ = New System.Windows.Forms.ComboBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.MoneyAccLabel = New System.Windows.Forms.LinkLabel()
        Me.GroupLabel = New System.Windows.Forms.LinkLabel()
        Me.TariffLabel = New System.Windows.Forms.LinkLabel()
        Me.Button25 = New System.Windows.Forms.Button()
        Me.MoneyAccountsBOX = New System.Windows.Forms.ComboBox()
        Me.Label61 = New System.Windows.Forms.Label()
        Me.ManyUsersLimsPanel = New System.Windows.Forms.Panel()
        Me.ManyUsersLims = New System.Windows.Forms.Button()
        Me.LimitsPanel = New System.Windows.Forms.Panel()
        Me.PersSPD = New System.Windows.Forms.LinkLabel()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Button17 = New System.Windows.Forms.Button()
        Me.Button14 = New System.Windows.Forms.Button()
        Me.GroupsBOX = New System.Windows.Forms.ComboBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.ManyUsersDatesPanel = New System.Windows.Forms.Panel()
        Me.Button15 = New System.Windows.Forms.Button()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.ClearPersSPD = New System.Windows.Forms.LinkLabel()
        Me.Button5 = New System.Windows.Forms.Button()
        Me.Button6 = New System.Windows.Forms.Button()
        Me.LimitsPanel3 = New System.Windows.Forms.Panel()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.Button18 = New System.Windows.Forms.Button()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.LimitsPanel2 = New System.Windows.Forms.Panel()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Button16 = New System.Windows.Forms.Button()
        Me.DatesPanel = New System.Windows.Forms.Panel()
        Me.AddMonth0 = New System.Windows.Forms.Button()
        Me.AddMonth = New System.Windows.Forms.Button()
        Me.Button13 = New System.Windows.Forms.Button()
        Me.Button12 = New System.Windows.Forms.Button()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.BurstTime = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.BurstProz = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.GroupsManagerStart = New System.Windows.Forms.Button()
        Me.TarifsBOX = New System.Windows.Forms.ComboBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.PriorityBOX = New System.Windows.Forms.ComboBox()
        Me.UsrLbl = New System.Windows.Forms.Label()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ManyUsersTimeLims = New System.Windows.Forms.Button()
        Me.ContractPreffix = New System.Windows.Forms.TextBox()
        Me.Button19 = New System.Windows.Forms.Button()
        Me.MobTel = New System.Windows.Forms.TextBox()
        Me.SMSto = New System.Windows.Forms.Button()
        Me.RefContract = New System.Windows.Forms.Button()
        Me.REK = New System.Windows.Forms.TextBox()
        Me.Button20 = New System.Windows.Forms.Button()
        Me.InformText2 = New System.Windows.Forms.TextBox()
        Me.InformText = New System.Windows.Forms.TextBox()
        Me.Button22 = New System.Windows.Forms.Button()
        Me.Button23 = New System.Windows.Forms.Button()
        Me.Button21 = New System.Windows.Forms.Button()
        Me.WAN_Interfaces = New System.Windows.Forms.ComboBox()
        Me.SetFieldDate = New System.Windows.Forms.Button()
        Me.DropdownValueBox = New System.Windows.Forms.ComboBox()
        Me.SetFieldDate2 = New System.Windows.Forms.Button()
        Me.UseBaseVAT = New System.Windows.Forms.CheckBox()
        Me.TimeCheck = New System.Windows.Forms.CheckBox()
        Me.Locked = New System.Windows.Forms.CheckBox()
        Me.ContactPerson = New System.Windows.Forms.TextBox()
        Me.OnlineStatus = New System.Windows.Forms.Label()
        Me.FIO = New System.Windows.Forms.TextBox()
        Me.FIO2 = New System.Windows.Forms.TextBox()
        Me.FIO1 = New System.Windows.Forms.TextBox()
        Me.Button24 = New System.Windows.Forms.Button()
        Me.Button27 = New System.Windows.Forms.Button()
        Me.OnlinePanel = New System.Windows.Forms.Panel()
        Me.ZIP_CODE = New System.Windows.Forms.TextBox()
        Me.FilesAndObjects = New System.Windows.Forms.Button()
        Me.TimeContext = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ДобавитьИнтервалToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.УдалитьИнтервалToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ОграниченияСкоростиToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TimeList = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader3 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader8 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader4 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.TimeGroup = New System.Windows.Forms.GroupBox()
        Me.ClearFilter2 = New System.Windows.Forms.PictureBox()
        Me.FieldValueBox = New System.Windows.Forms.TextBox()
        Me.FieldsToolStrip = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButton4 = New System.Windows.Forms.ToolStripButton()
        Me.SearchBOX = New System.Windows.Forms.ToolStripTextBox()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.FlagValue = New System.Windows.Forms.CheckBox()
        Me.FieldsList = New System.Windows.Forms.ListView()
        Me.ColumnHeader5 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader6 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.FieldsContext = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuItem19 = New System.Windows.Forms.ToolStripMenuItem()
        Me.FieldsImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.GroupsTimeLimitsPanel = New System.Windows.Forms.Panel()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.ManyUsersTimeLimsPanel = New System.Windows.Forms.Panel()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButton1 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton2 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton3 = New System.Windows.Forms.ToolStripButton()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.OkButtonMain = New System.Windows.Forms.Button()
        Me.Button7 = New System.Windows.Forms.Button()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.СоздатьНесколькоПользователейToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DialInGroupBox = New System.Windows.Forms.GroupBox()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.PersonalTabControl = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.MAX = New System.Windows.Forms.TextBox()
        Me.Label59 = New System.Windows.Forms.Label()
        Me.WhatsApp = New System.Windows.Forms.TextBox()
        Me.PassportNumber = New System.Windows.Forms.TextBox()
        Me.PassportSeria = New System.Windows.Forms.TextBox()
        Me.PassportCode = New System.Windows.Forms.TextBox()
        Me.PassportDate = New System.Windows.Forms.TextBox()
        Me.Telegram = New System.Windows.Forms.TextBox()
        Me.Prim4Text = New System.Windows.Forms.TextBox()
        Me.Prim3Text = New System.Windows.Forms.TextBox()
        Me.Prim2Text = New System.Windows.Forms.TextBox()
        Me.ADR2 = New System.Windows.Forms.TextBox()
        Me.HomeTel = New System.Windows.Forms.TextBox()
        Me.BornDate = New System.Windows.Forms.TextBox()
        Me.PassportVidan = New System.Windows.Forms.TextBox()
        Me.BornIn = New System.Windows.Forms.TextBox()
        Me.PrimText = New System.Windows.Forms.TextBox()
        Me.ADR_LBL = New System.Windows.Forms.LinkLabel()
        Me.Label66 = New System.Windows.Forms.Label()
        Me.Label53 = New System.Windows.Forms.Label()
        Me.Label52 = New System.Windows.Forms.Label()
        Me.Label51 = New System.Windows.Forms.Label()
        Me.Label50 = New System.Windows.Forms.Label()
        Me.Label48 = New System.Windows.Forms.Label()
        Me.Label47 = New System.Windows.Forms.Label()
        Me.Label46 = New System.Windows.Forms.Label()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.ADR = New System.Windows.Forms.TextBox()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.DOG = New System.Windows.Forms.TextBox()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.Label34 = New System.Windows.Forms.Label()
        Me.Label35 = New System.Windows.Forms.Label()
        Me.Label36 = New System.Windows.Forms.Label()
        Me.Label37 = New System.Windows.Forms.Label()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.Label60 = New System.Windows.Forms.Label()
        Me.BillingAddress = New System.Windows.Forms.TextBox()
        Me.Label57 = New System.Windows.Forms.Label()
        Me.Label56 = New System.Windows.Forms.Label()
        Me.MailingAddress = New System.Windows.Forms.TextBox()
        Me.Label55 = New System.Windows.Forms.Label()
        Me.LegalAddress = New System.Windows.Forms.TextBox()
        Me.Company = New System.Windows.Forms.TextBox()
        Me.Label49 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Label38 = New System.Windows.Forms.Label()
        Me.OGRN = New System.Windows.Forms.TextBox()
        Me.VAT = New System.Windows.Forms.TextBox()
        Me.Label63 = New System.Windows.Forms.Label()
        Me.Label62 = New System.Windows.Forms.Label()
        Me.LS = New System.Windows.Forms.TextBox()
        Me.Label54 = New System.Windows.Forms.Label()
        Me.INN = New System.Windows.Forms.TextBox()
        Me.RS = New System.Windows.Forms.TextBox()
        Me.Label39 = New System.Windows.Forms.Label()
        Me.Label40 = New System.Windows.Forms.Label()
        Me.Bank = New System.Windows.Forms.TextBox()
        Me.Label41 = New System.Windows.Forms.Label()
        Me.Label42 = New System.Windows.Forms.Label()
        Me.KPP = New System.Windows.Forms.TextBox()
        Me.BIK = New System.Windows.Forms.TextBox()
        Me.Label43 = New System.Windows.Forms.Label()
        Me.KS = New System.Windows.Forms.TextBox()
        Me.Label44 = New System.Windows.Forms.Label()
        Me.Label45 = New System.Windows.Forms.Label()
        Me.Principal = New System.Windows.Forms.TextBox()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.ToolStrip2 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButton5 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton11 = New System.Windows.Forms.ToolStripButton()
        Me.FieldValueBox2 = New System.Windows.Forms.TextBox()
        Me.FieldsList2 = New System.Windows.Forms.ListView()
        Me.ColumnHeader7 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader9 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.StockContext = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuItem8 = New System.Windows.Forms.ToolStripMenuItem()
        Me.FieldsImageList2 = New System.Windows.Forms.ImageList(Me.components)
        Me.TabPage5 = New System.Windows.Forms.TabPage()
        Me.ToolStrip9 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButton37 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton36 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton35 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton6 = New System.Windows.Forms.ToolStripButton()
        Me.TicketsList = New System.Windows.Forms.ListView()
        Me.ColumnHeader11 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader14 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader15 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader16 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader17 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.TicketsContext = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuItem10 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem11 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripMenuItem12 = New System.Windows.Forms.ToolStripMenuItem()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.ToolStrip3 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButton14 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.PlanedPaymentsTop = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton10 = New System.Windows.Forms.ToolStripButton()
        Me.MoneyList = New System.Windows.Forms.ListView()
        Me.ColumnHeader10 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader12 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader13 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader18 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader19 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.TabPage6 = New System.Windows.Forms.TabPage()
        Me.ServicesList = New System.Windows.Forms.ListView()
        Me.ColumnHeader20 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader21 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ImageList6 = New System.Windows.Forms.ImageList(Me.components)
        Me.TabPage8 = New System.Windows.Forms.TabPage()
        Me.TabPage7 = New System.Windows.Forms.TabPage()
        Me.ConnectionList = New System.Windows.Forms.ListView()
        Me.ColumnHeader22 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader24 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader25 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.SmallImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.ToolStrip4 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButton15 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.MyProgress = New System.Windows.Forms.ToolStripLabel()
        Me.LogsAlert = New System.Windows.Forms.ToolStripLabel()
        Me.TabPage9 = New System.Windows.Forms.TabPage()
        Me.ToolStrip5 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButton7 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage10 = New System.Windows.Forms.TabPage()
        Me.SMSlist = New System.Windows.Forms.ListView()
        Me.ColumnHeader23 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader27 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader28 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader29 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.TabPage11 = New System.Windows.Forms.TabPage()
        Me.EmailList = New System.Windows.Forms.ListView()
        Me.ColumnHeader30 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader32 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader33 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader34 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.TabPage12 = New System.Windows.Forms.TabPage()
        Me.TgList = New System.Windows.Forms.ListView()
        Me.ColumnHeader35 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader37 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.TabPage13 = New System.Windows.Forms.TabPage()
        Me.AgentList = New System.Windows.Forms.ListView()
        Me.ColumnHeader38 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader40 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.TabPage14 = New System.Windows.Forms.TabPage()
        Me.PushsList = New System.Windows.Forms.ListView()
        Me.ColumnHeader26 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader36 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader39 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ContextMenuStrip2 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.КопироватьАдресToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PersonalGroup = New System.Windows.Forms.GroupBox()
        Me.PersonalCheck = New System.Windows.Forms.CheckBox()
        Me.ButtonsPanel = New System.Windows.Forms.Panel()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.WAN_InterfacesLabel = New System.Windows.Forms.LinkLabel()
        Me.InterfacesLabel = New System.Windows.Forms.LinkLabel()
        Me.Label58 = New System.Windows.Forms.Label()
        Me.MainPanel = New System.Windows.Forms.Panel()
        Me.ShowAddFields = New System.Windows.Forms.CheckBox()
        Me.RecentlyEditedPanel = New System.Windows.Forms.Panel()
        Me.RecentlyEditedLabel = New System.Windows.Forms.Label()
        Me.ContextMenuStrip3 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ОткрытьToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem4 = New System.Windows.Forms.ToolStripSeparator()
        Me.СкачатьToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripSeparator()
        Me.УдалитьФайлToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContextMenuStrip4 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuItem5 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem6 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripMenuItem7 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolTip2 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.Timer3 = New System.Windows.Forms.Timer(Me.components)
        Me.IP_CommentContext.SuspendLayout()
        Me.UserFrame.SuspendLayout()
        Me.CallerIDPanel.SuspendLayout()
        Me.Panel9.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.ManyUsersLimsPanel.SuspendLayout()
        Me.LimitsPanel.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.ManyUsersDatesPanel.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.LimitsPanel3.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.LimitsPanel2.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.DatesPanel.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.OnlinePanel.SuspendLayout()
        Me.TimeContext.SuspendLayout()
        Me.TimeGroup.SuspendLayout()
        CType(Me.ClearFilter2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.FieldsToolStrip.SuspendLayout()
        Me.FieldsContext.SuspendLayout()
        Me.GroupsTimeLimitsPanel.SuspendLayout()
        Me.ManyUsersTimeLimsPanel.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.DialInGroupBox.SuspendLayout()
        Me.PersonalTabControl.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.ToolStrip2.SuspendLayout()
        Me.StockContext.SuspendLayout()
        Me.TabPage5.SuspendLayout()
        Me.ToolStrip9.SuspendLayout()
        Me.TicketsContext.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.ToolStrip3.SuspendLayout()
        Me.TabPage6.SuspendLayout()
        Me.TabPage8.SuspendLayout()
        Me.TabPage7.SuspendLayout()
        Me.ToolStrip4.SuspendLayout()
        Me.TabPage9.SuspendLayout()
        Me.ToolStrip5.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage10.SuspendLayout()
        Me.TabPage11.SuspendLayout()
        Me.TabPage12.SuspendLayout()
        Me.TabPage13.SuspendLayout()
        Me.TabPage14.SuspendLayout()
        Me.ContextMenuStrip2.SuspendLayout()
        Me.PersonalGroup.SuspendLayout()
        Me.ButtonsPanel.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.MainPanel.SuspendLayout()
        Me.RecentlyEditedPanel.SuspendLayout()
        Me.ContextMenuStrip3.SuspendLayout()
        Me.ContextMenuStrip4.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'NameText
        '
        Me.NameText.AcceptsTab = True
        Me.NameText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.NameText, "NameText")
        Me.NameText.Name = "NameText"
        Me.ToolTip2.SetToolTip(Me.NameText, resources.GetString("NameText.ToolTip"))
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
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
        'LoginText
        '
        Me.LoginText.AcceptsTab = True
        Me.LoginText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.LoginText, "LoginText")
        Me.LoginText.Name = "LoginText"
        Me.ToolTip2.SetToolTip(Me.LoginText, resources.GetString("LoginText.ToolTip"))
        '
        'PassText
        '
        Me.PassText.AcceptsTab = True
        Me.PassText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.PassText, "PassText")
        Me.PassText.Name = "PassText"
        Me.ToolTip2.SetToolTip(Me.PassText, resources.GetString("PassText.ToolTip"))
        '
        'IpText
        '
        Me.IpText.AcceptsTab = True
        Me.IpText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.IpText.ContextMenuStrip = Me.IP_CommentContext
        resources.ApplyResources(Me.IpText, "IpText")
        Me.IpText.Name = "IpText"
        Me.ToolTip2.SetToolTip(Me.IpText, resources.GetString("IpText.ToolTip"))
        '
        'IP_CommentContext
        '
        Me.IP_CommentContext.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.КомментарифйДляШЗToolStripMenuItem, Me.ToolStripMenuItem2, Me.СкопироватьToolStripMenuItem, Me.ВставитьToolStripMenuItem, Me.ToolStripMenuItem9, Me.ЛогВыданныхКлиентуIPToolStripMenuItem})
        Me.IP_CommentContext.Name = "IP_CommentContext"
        resources.ApplyResources(Me.IP_CommentContext, "IP_CommentContext")
        '
        'КомментарифйДляШЗToolStripMenuItem
        '
        resources.ApplyResources(Me.КомментарифйДляШЗToolStripMenuItem, "КомментарифйДляШЗToolStripMenuItem")
        Me.КомментарифйДляШЗToolStripMenuItem.Name = "КомментарифйДляШЗToolStripMenuItem"
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        resources.ApplyResources(Me.ToolStripMenuItem2, "ToolStripMenuItem2")
        '
        'СкопироватьToolStripMenuItem
        '
        resources.ApplyResources(Me.СкопироватьToolStripMenuItem, "СкопироватьToolStripMenuItem")
        Me.СкопироватьToolStripMenuItem.Name = "СкопироватьToolStripMenuItem"
        '
        'ВставитьToolStripMenuItem
        '
        resources.ApplyResources(Me.ВставитьToolStripMenuItem, "ВставитьToolStripMenuItem")
        Me.ВставитьToolStripMenuItem.Name = "ВставитьToolStripMenuItem"
        '
        'ToolStripMenuItem9
        '
        Me.ToolStripMenuItem9.Name = "ToolStripMenuItem9"
        resources.ApplyResources(Me.ToolStripMenuItem9, "ToolStripMenuItem9")
        '
        'ЛогВыданныхКлиентуIPToolStripMenuItem
        '
        Me.ЛогВыданныхКлиентуIPToolStripMenuItem.Image = My.Resources.Resources.icon_ipinfo
        Me.ЛогВыданныхКлиентуIPToolStripMenuItem.Name = "ЛогВыданныхКлиентуIPToolStripMenuItem"
        resources.ApplyResources(Me.ЛогВыданныхКлиентуIPToolStripMenuItem, "ЛогВыданныхКлиентуIPToolStripMenuItem")
        '
        'DataText1
        '
        Me.DataText1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.DataText1, "DataText1")
        Me.DataText1.Name = "DataText1"
        Me.ToolTip2.SetToolTip(Me.DataText1, resources.GetString("DataText1.ToolTip"))
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        '
        'DataText2
        '
        Me.DataText2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.DataText2, "DataText2")
        Me.DataText2.Name = "DataText2"
        Me.ToolTip2.SetToolTip(Me.DataText2, resources.GetString("DataText2.ToolTip"))
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.Name = "Label6"
        '
        'OnOff
        '
        resources.ApplyResources(Me.OnOff, "OnOff")
        Me.OnOff.Cursor = System.Windows.Forms.Cursors.Hand
        Me.OnOff.Name = "OnOff"
        Me.ToolTip1.SetToolTip(Me.OnOff, resources.GetString("OnOff.ToolTip"))
        Me.OnOff.UseVisualStyleBackColor = True
        '
        'TxText
        '
        Me.TxText.AcceptsTab = True
        Me.TxText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.TxText, "TxText")
        Me.TxText.Name = "TxText"
        Me.ToolTip2.SetToolTip(Me.TxText, resources.GetString("TxText.ToolTip"))
        '
        'RxText
        '
        Me.RxText.AcceptsTab = True
        Me.RxText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.RxText, "RxText")
        Me.RxText.Name = "RxText"
        Me.ToolTip2.SetToolTip(Me.RxText, resources.GetString("RxText.ToolTip"))
        '
        'Label7
        '
        resources.ApplyResources(Me.Label7, "Label7")
        Me.Label7.Name = "Label7"
        '
        'Label8
        '
        resources.ApplyResources(Me.Label8, "Label8")
        Me.Label8.Name = "Label8"
        '
        'UserFrame
        '
        Me.UserFrame.BackColor = System.Drawing.SystemColors.Control
        Me.UserFrame.Controls.Add(Me.MacText)
        Me.UserFrame.Controls.Add(Me.IpText)
        Me.UserFrame.Controls.Add(Me.PassText)
        Me.UserFrame.Controls.Add(Me.NameText)
        Me.UserFrame.Controls.Add(Me.LoginText)
        Me.UserFrame.Controls.Add(Me.CallerIDPanel)
        Me.UserFrame.Controls.Add(Me.CallerID)
        Me.UserFrame.Controls.Add(Me.Label64)
        Me.UserFrame.Controls.Add(Me.Button9)
        Me.UserFrame.Controls.Add(Me.ReadMac)
        Me.UserFrame.Controls.Add(Me.Button1)
        Me.UserFrame.Controls.Add(Me.IsWhiteIP)
        Me.UserFrame.Controls.Add(Me.AddIP)
        Me.UserFrame.Controls.Add(Me.TrafInspIndicator)
        Me.UserFrame.Controls.Add(Me.Button11)
        Me.UserFrame.Controls.Add(Me.Button10)
        Me.UserFrame.Controls.Add(Me.Button8)
        Me.UserFrame.Controls.Add(Me.Label9)
        Me.UserFrame.Controls.Add(Me.Label1)
        Me.UserFrame.Controls.Add(Me.Label2)
        Me.UserFrame.Controls.Add(Me.Label3)
        Me.UserFrame.Controls.Add(Me.Label4)
        resources.ApplyResources(Me.UserFrame, "UserFrame")
        Me.UserFrame.Name = "UserFrame"
        Me.UserFrame.TabStop = False
        '
        'MacText
        '
        Me.MacText.BackColor = System.Drawing.SystemColors.Window
        Me.MacText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.MacText.CharacterCasing = System.Windows.Forms.CharacterCasing.Lower
        Me.MacText.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.MacText, "MacText")
        Me.MacText.Name = "MacText"
        '
        'CallerIDPanel
        '
        resources.ApplyResources(Me.CallerIDPanel, "CallerIDPanel")
        Me.CallerIDPanel.Controls.Add(Me.Label65)
        Me.CallerIDPanel.Controls.Add(Me.Panel9)
        Me.CallerIDPanel.Name = "CallerIDPanel"
        '
        'Label65
        '
        resources.ApplyResources(Me.Label65, "Label65")
        Me.Label65.Name = "Label65"
        '
        'Panel9
        '
        Me.Panel9.Controls.Add(Me.Button26)
        resources.ApplyResources(Me.Panel9, "Panel9")
        Me.Panel9.Name = "Panel9"
        '
        'Button26
        '
        Me.Button26.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button26, "Button26")
        Me.Button26.Name = "Button26"
        Me.ToolTip1.SetToolTip(Me.Button26, resources.GetString("Button26.ToolTip"))
        Me.Button26.UseVisualStyleBackColor = True
        '
        'CallerID
        '
        Me.CallerID.BackColor = System.Drawing.SystemColors.Window
        Me.CallerID.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.CallerID.CharacterCasing = System.Windows.Forms.CharacterCasing.Lower
        Me.CallerID.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.CallerID, "CallerID")
        Me.CallerID.Name = "CallerID"
        '
        'Label64
        '
        resources.ApplyResources(Me.Label64, "Label64")
        Me.Label64.ForeColor = System.Drawing.Color.Black
        Me.Label64.Name = "Label64"
        '
        'Button9
        '
        Me.Button9.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button9.Image = My.Resources.Resources.refresh_16
        resources.ApplyResources(Me.Button9, "Button9")
        Me.Button9.Name = "Button9"
        Me.ToolTip1.SetToolTip(Me.Button9, resources.GetString("Button9.ToolTip"))
        Me.Button9.UseVisualStyleBackColor = True
        '
        'ReadMac
        '
        Me.ReadMac.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ReadMac.Image = My.Resources.Resources.refresh_16
        resources.ApplyResources(Me.ReadMac, "ReadMac")
        Me.ReadMac.Name = "ReadMac"
        Me.ToolTip1.SetToolTip(Me.ReadMac, resources.GetString("ReadMac.ToolTip"))
        Me.ReadMac.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button1, "Button1")
        Me.Button1.Name = "Button1"
        Me.ToolTip1.SetToolTip(Me.Button1, resources.GetString("Button1.ToolTip"))
        Me.Button1.UseVisualStyleBackColor = True
        '
        'IsWhiteIP
        '
        resources.ApplyResources(Me.IsWhiteIP, "IsWhiteIP")
        Me.IsWhiteIP.Cursor = System.Windows.Forms.Cursors.Hand
        Me.IsWhiteIP.Name = "IsWhiteIP"
        Me.ToolTip1.SetToolTip(Me.IsWhiteIP, resources.GetString("IsWhiteIP.ToolTip"))
        Me.IsWhiteIP.UseVisualStyleBackColor = True
        '
        'AddIP
        '
        Me.AddIP.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.AddIP, "AddIP")
        Me.AddIP.Name = "AddIP"
        Me.ToolTip1.SetToolTip(Me.AddIP, resources.GetString("AddIP.ToolTip"))
        Me.AddIP.UseVisualStyleBackColor = True
        '
        'TrafInspIndicator
        '
        resources.ApplyResources(Me.TrafInspIndicator, "TrafInspIndicator")
        Me.TrafInspIndicator.ForeColor = System.Drawing.Color.DarkGray
        Me.TrafInspIndicator.Name = "TrafInspIndicator"
        Me.ToolTip1.SetToolTip(Me.TrafInspIndicator, resources.GetString("TrafInspIndicator.ToolTip"))
        '
        'Button11
        '
        Me.Button11.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button11.Image = My.Resources.Resources.refresh_16
        resources.ApplyResources(Me.Button11, "Button11")
        Me.Button11.Name = "Button11"
        Me.ToolTip1.SetToolTip(Me.Button11, resources.GetString("Button11.ToolTip"))
        Me.Button11.UseVisualStyleBackColor = True
        '
        'Button10
        '
        Me.Button10.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button10.Image = My.Resources.Resources.refresh_16
        resources.ApplyResources(Me.Button10, "Button10")
        Me.Button10.Name = "Button10"
        Me.ToolTip1.SetToolTip(Me.Button10, resources.GetString("Button10.ToolTip"))
        Me.Button10.UseVisualStyleBackColor = True
        '
        'Button8
        '
        Me.Button8.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button8.Image = My.Resources.Resources.refresh_16
        resources.ApplyResources(Me.Button8, "Button8")
        Me.Button8.Name = "Button8"
        Me.ToolTip1.SetToolTip(Me.Button8, resources.GetString("Button8.ToolTip"))
        Me.Button8.UseVisualStyleBackColor = True
        '
        'Label9
        '
        resources.ApplyResources(Me.Label9, "Label9")
        Me.Label9.ForeColor = System.Drawing.Color.Black
        Me.Label9.Name = "Label9"
        '
        'Interfaces
        '
        Me.Interfaces.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Interfaces.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.Interfaces.FormattingEnabled = True
        resources.ApplyResources(Me.Interfaces, "Interfaces")
        Me.Interfaces.Name = "Interfaces"
        Me.ToolTip2.SetToolTip(Me.Interfaces, resources.GetString("Interfaces.ToolTip"))
        Me.ToolTip1.SetToolTip(Me.Interfaces, resources.GetString("Interfaces.ToolTip1"))
        '
        'Label16
        '
        resources.ApplyResources(Me.Label16, "Label16")
        Me.Label16.Name = "Label16"
        '
        'DialIn_
        '
        Me.DialIn_.Cursor = System.Windows.Forms.Cursors.Hand
        Me.DialIn_.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DialIn_.FormattingEnabled = True
        Me.DialIn_.Items.AddRange(New Object() {resources.GetString("DialIn_.Items"), resources.GetString("DialIn_.Items1"), resources.GetString("DialIn_.Items2"), resources.GetString("DialIn_.Items3"), resources.GetString("DialIn_.Items4"), resources.GetString("DialIn_.Items5"), resources.GetString("DialIn_.Items6"), resources.GetString("DialIn_.Items7"), resources.GetString("DialIn_.Items8")})
        resources.ApplyResources(Me.DialIn_, "DialIn_")
        Me.DialIn_.Name = "DialIn_"
        Me.ToolTip2.SetToolTip(Me.DialIn_, resources.GetString("DialIn_.ToolTip"))
        '
        'Label15
        '
        resources.ApplyResources(Me.Label15, "Label15")
        Me.Label15.Name = "Label15"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.MoneyAccLabel)
        Me.GroupBox2.Controls.Add(Me.GroupLabel)
        Me.GroupBox2.Controls.Add(Me.TariffLabel)
        Me.GroupBox2.Controls.Add(Me.Button25)
        Me.GroupBox2.Controls.Add(Me.MoneyAccountsBOX)
        Me.GroupBox2.Controls.Add(Me.Label61)
        Me.GroupBox2.Controls.Add(Me.ManyUsersLimsPanel)
        Me.GroupBox2.Controls.Add(Me.Label7)
        Me.GroupBox2.Controls.Add(Me.Label8)
        Me.GroupBox2.Controls.Add(Me.LimitsPanel)
        Me.GroupBox2.Controls.Add(Me.Button14)
        Me.GroupBox2.Controls.Add(Me.GroupsBOX)
        Me.GroupBox2.Controls.Add(Me.Label21)
        Me.GroupBox2.Controls.Add(Me.ManyUsersDatesPanel)
        Me.GroupBox2.Controls.Add(Me.Panel4)
        Me.GroupBox2.Controls.Add(Me.LimitsPanel3)
        Me.GroupBox2.Controls.Add(Me.Label10)
        Me.GroupBox2.Controls.Add(Me.LimitsPanel2)
        Me.GroupBox2.Controls.Add(Me.DatesPanel)
        Me.GroupBox2.Controls.Add(Me.Label14)
        Me.GroupBox2.Controls.Add(Me.BurstTime)
        Me.GroupBox2.Controls.Add(Me.Label13)
        Me.GroupBox2.Controls.Add(Me.BurstProz)
        Me.GroupBox2.Controls.Add(Me.Label12)
        Me.GroupBox2.Controls.Add(Me.GroupsManagerStart)
        Me.GroupBox2.Controls.Add(Me.TarifsBOX)
        Me.GroupBox2.Controls.Add(Me.Label11)
        Me.GroupBox2.Controls.Add(Me.Label5)
        Me.GroupBox2.Controls.Add(Me.Label6)
        Me.GroupBox2.Controls.Add(Me.Button3)
        Me.GroupBox2.Controls.Add(Me.Button4)
        Me.GroupBox2.Controls.Add(Me.Panel1)
        resources.ApplyResources(Me.GroupBox2, "GroupBox2")
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.TabStop = False
        '
        'MoneyAccLabel
        '
        resources.ApplyResources(Me.MoneyAccLabel, "MoneyAccLabel")
        Me.MoneyAccLabel.Name = "MoneyAccLabel"
        Me.MoneyAccLabel.TabStop = True
        '
        'GroupLabel
        '
        resources.ApplyResources(Me.GroupLabel, "GroupLabel")
        Me.GroupLabel.Name = "GroupLabel"
        Me.GroupLabel.TabStop = True
        '
        'TariffLabel
        '
        resources.ApplyResources(Me.TariffLabel, "TariffLabel")
        Me.TariffLabel.Name = "TariffLabel"
        Me.TariffLabel.TabStop = True
        '
        'Button25
        '
        Me.Button25.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button25, "Button25")
        Me.Button25.Name = "Button25"
        Me.ToolTip1.SetToolTip(Me.Button25, resources.GetString("Button25.ToolTip"))
        Me.Button25.UseVisualStyleBackColor = True
        '
        'MoneyAccountsBOX
        '
        Me.MoneyAccountsBOX.Cursor = System.Windows.Forms.Cursors.Hand
        Me.MoneyAccountsBOX.DropDownHeight = 550
        Me.MoneyAccountsBOX.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.MoneyAccountsBOX.DropDownWidth = 310
        Me.MoneyAccountsBOX.FormattingEnabled = True
        resources.ApplyResources(Me.MoneyAccountsBOX, "MoneyAccountsBOX")
        Me.MoneyAccountsBOX.Name = "MoneyAccountsBOX"
        '
        'Label61
        '
        resources.ApplyResources(Me.Label61, "Label61")
        Me.Label61.Name = "Label61"
        '
        'ManyUsersLimsPanel
        '
        resources.ApplyResources(Me.ManyUsersLimsPanel, "ManyUsersLimsPanel")
        Me.ManyUsersLimsPanel.Controls.Add(Me.ManyUsersLims)
        Me.ManyUsersLimsPanel.Name = "ManyUsersLimsPanel"
        '
        'ManyUsersLims
        '
        Me.ManyUsersLims.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.ManyUsersLims, "ManyUsersLims")
        Me.ManyUsersLims.Name = "ManyUsersLims"
        Me.ToolTip1.SetToolTip(Me.ManyUsersLims, resources.GetString("ManyUsersLims.ToolTip"))
        Me.ManyUsersLims.UseVisualStyleBackColor = True
        '
        'LimitsPanel
        '
        Me.LimitsPanel.Controls.Add(Me.PersSPD)
        Me.LimitsPanel.Controls.Add(Me.Label17)
        Me.LimitsPanel.Controls.Add(Me.Panel2)
        resources.ApplyResources(Me.LimitsPanel, "LimitsPanel")
        Me.LimitsPanel.Name = "LimitsPanel"
        '
        'PersSPD
        '
        resources.ApplyResources(Me.PersSPD, "PersSPD")
        Me.PersSPD.Name = "PersSPD"
        Me.PersSPD.TabStop = True
        '
        'Label17
        '
        resources.ApplyResources(Me.Label17, "Label17")
        Me.Label17.Name = "Label17"
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.Button17)
        resources.ApplyResources(Me.Panel2, "Panel2")
        Me.Panel2.Name = "Panel2"
        '
        'Button17
        '
        Me.Button17.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button17, "Button17")
        Me.Button17.Name = "Button17"
        Me.ToolTip1.SetToolTip(Me.Button17, resources.GetString("Button17.ToolTip"))
        Me.Button17.UseVisualStyleBackColor = True
        '
        'Button14
        '
        Me.Button14.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button14, "Button14")
        Me.Button14.Name = "Button14"
        Me.ToolTip1.SetToolTip(Me.Button14, resources.GetString("Button14.ToolTip"))
        Me.Button14.UseVisualStyleBackColor = True
        '
        'GroupsBOX
        '
        Me.GroupsBOX.Cursor = System.Windows.Forms.Cursors.Hand
        Me.GroupsBOX.DropDownHeight = 550
        Me.GroupsBOX.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.GroupsBOX.DropDownWidth = 310
        Me.GroupsBOX.FormattingEnabled = True
        resources.ApplyResources(Me.GroupsBOX, "GroupsBOX")
        Me.GroupsBOX.Name = "GroupsBOX"
        Me.ToolTip2.SetToolTip(Me.GroupsBOX, resources.GetString("GroupsBOX.ToolTip"))
        Me.ToolTip1.SetToolTip(Me.GroupsBOX, resources.GetString("GroupsBOX.ToolTip1"))
        '
        'Label21
        '
        resources.ApplyResources(Me.Label21, "Label21")
        Me.Label21.Name = "Label21"
        '
        'ManyUsersDatesPanel
        '
        resources.ApplyResources(Me.ManyUsersDatesPanel, "ManyUsersDatesPanel")
        Me.ManyUsersDatesPanel.Controls.Add(Me.Button15)
        Me.ManyUsersDatesPanel.Name = "ManyUsersDatesPanel"
        '
        'Button15
        '
        Me.Button15.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button15, "Button15")
        Me.Button15.Name = "Button15"
        Me.ToolTip1.SetToolTip(Me.Button15, resources.GetString("Button15.ToolTip"))
        Me.Button15.UseVisualStyleBackColor = True
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.ClearPersSPD)
        Me.Panel4.Controls.Add(Me.RxText)
        Me.Panel4.Controls.Add(Me.TxText)
        Me.Panel4.Controls.Add(Me.Button5)
        Me.Panel4.Controls.Add(Me.Button6)
        resources.ApplyResources(Me.Panel4, "Panel4")
        Me.Panel4.Name = "Panel4"
        '
        'ClearPersSPD
        '
        resources.ApplyResources(Me.ClearPersSPD, "ClearPersSPD")
        Me.ClearPersSPD.Name = "ClearPersSPD"
        Me.ClearPersSPD.TabStop = True
        '
        'Button5
        '
        Me.Button5.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button5, "Button5")
        Me.Button5.Name = "Button5"
        Me.ToolTip1.SetToolTip(Me.Button5, resources.GetString("Button5.ToolTip"))
        Me.Button5.UseVisualStyleBackColor = True
        '
        'Button6
        '
        Me.Button6.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button6, "Button6")
        Me.Button6.Name = "Button6"
        Me.ToolTip1.SetToolTip(Me.Button6, resources.GetString("Button6.ToolTip"))
        Me.Button6.UseVisualStyleBackColor = True
        '
        'LimitsPanel3
        '
        resources.ApplyResources(Me.LimitsPanel3, "LimitsPanel3")
        Me.LimitsPanel3.Controls.Add(Me.Label19)
        Me.LimitsPanel3.Controls.Add(Me.Panel5)
        Me.LimitsPanel3.Name = "LimitsPanel3"
        '
        'Label19
        '
        resources.ApplyResources(Me.Label19, "Label19")
        Me.Label19.Name = "Label19"
        '
        'Panel5
        '
        Me.Panel5.Controls.Add(Me.Button18)
        resources.ApplyResources(Me.Panel5, "Panel5")
        Me.Panel5.Name = "Panel5"
        '
        'Button18
        '
        Me.Button18.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button18, "Button18")
        Me.Button18.Name = "Button18"
        Me.ToolTip1.SetToolTip(Me.Button18, resources.GetString("Button18.ToolTip"))
        Me.Button18.UseVisualStyleBackColor = True
        '
        'Label10
        '
        resources.ApplyResources(Me.Label10, "Label10")
        Me.Label10.Name = "Label10"
        Me.ToolTip1.SetToolTip(Me.Label10, resources.GetString("Label10.ToolTip"))
        '
        'LimitsPanel2
        '
        resources.ApplyResources(Me.LimitsPanel2, "LimitsPanel2")
        Me.LimitsPanel2.Controls.Add(Me.Label18)
        Me.LimitsPanel2.Controls.Add(Me.Panel3)
        Me.LimitsPanel2.Name = "LimitsPanel2"
        '
        'Label18
        '
        resources.ApplyResources(Me.Label18, "Label18")
        Me.Label18.Name = "Label18"
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.Button16)
        resources.ApplyResources(Me.Panel3, "Panel3")
        Me.Panel3.Name = "Panel3"
        '
        'Button16
        '
        Me.Button16.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button16, "Button16")
        Me.Button16.Name = "Button16"
        Me.ToolTip1.SetToolTip(Me.Button16, resources.GetString("Button16.ToolTip"))
        Me.Button16.UseVisualStyleBackColor = True
        '
        'DatesPanel
        '
        Me.DatesPanel.Controls.Add(Me.AddMonth0)
        Me.DatesPanel.Controls.Add(Me.AddMonth)
        Me.DatesPanel.Controls.Add(Me.Button13)
        Me.DatesPanel.Controls.Add(Me.Button12)
        Me.DatesPanel.Controls.Add(Me.DataText1)
        Me.DatesPanel.Controls.Add(Me.DataText2)
        resources.ApplyResources(Me.DatesPanel, "DatesPanel")
        Me.DatesPanel.Name = "DatesPanel"
        '
        'AddMonth0
        '
        resources.ApplyResources(Me.AddMonth0, "AddMonth0")
        Me.AddMonth0.Cursor = System.Windows.Forms.Cursors.Hand
        Me.AddMonth0.Name = "AddMonth0"
        Me.ToolTip1.SetToolTip(Me.AddMonth0, resources.GetString("AddMonth0.ToolTip"))
        Me.AddMonth0.UseVisualStyleBackColor = True
        '
        'AddMonth
        '
        resources.ApplyResources(Me.AddMonth, "AddMonth")
        Me.AddMonth.Cursor = System.Windows.Forms.Cursors.Hand
        Me.AddMonth.Name = "AddMonth"
        Me.ToolTip1.SetToolTip(Me.AddMonth, resources.GetString("AddMonth.ToolTip"))
        Me.AddMonth.UseVisualStyleBackColor = True
        '
        'Button13
        '
        resources.ApplyResources(Me.Button13, "Button13")
        Me.Button13.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button13.Name = "Button13"
        Me.ToolTip1.SetToolTip(Me.Button13, resources.GetString("Button13.ToolTip"))
        Me.Button13.UseVisualStyleBackColor = True
        '
        'Button12
        '
        resources.ApplyResources(Me.Button12, "Button12")
        Me.Button12.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button12.Name = "Button12"
        Me.ToolTip1.SetToolTip(Me.Button12, resources.GetString("Button12.ToolTip"))
        Me.Button12.UseVisualStyleBackColor = True
        '
        'Label14
        '
        resources.ApplyResources(Me.Label14, "Label14")
        Me.Label14.Name = "Label14"
        '
        'BurstTime
        '
        Me.BurstTime.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.BurstTime, "BurstTime")
        Me.BurstTime.Name = "BurstTime"
        Me.ToolTip2.SetToolTip(Me.BurstTime, resources.GetString("BurstTime.ToolTip"))
        '
        'Label13
        '
        resources.ApplyResources(Me.Label13, "Label13")
        Me.Label13.Name = "Label13"
        '
        'BurstProz
        '
        Me.BurstProz.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.BurstProz, "BurstProz")
        Me.BurstProz.Name = "BurstProz"
        Me.ToolTip2.SetToolTip(Me.BurstProz, resources.GetString("BurstProz.ToolTip"))
        '
        'Label12
        '
        resources.ApplyResources(Me.Label12, "Label12")
        Me.Label12.Name = "Label12"
        '
        'GroupsManagerStart
        '
        Me.GroupsManagerStart.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.GroupsManagerStart, "GroupsManagerStart")
        Me.GroupsManagerStart.Name = "GroupsManagerStart"
        Me.ToolTip1.SetToolTip(Me.GroupsManagerStart, resources.GetString("GroupsManagerStart.ToolTip"))
        Me.GroupsManagerStart.UseVisualStyleBackColor = True
        '
        'TarifsBOX
        '
        Me.TarifsBOX.Cursor = System.Windows.Forms.Cursors.Hand
        Me.TarifsBOX.DropDownHeight = 550
        Me.TarifsBOX.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TarifsBOX.DropDownWidth = 310
        resources.ApplyResources(Me.TarifsBOX, "TarifsBOX")
        Me.TarifsBOX.FormattingEnabled = True
        Me.TarifsBOX.Name = "TarifsBOX"
        Me.ToolTip2.SetToolTip(Me.TarifsBOX, resources.GetString("TarifsBOX.ToolTip"))
        Me.ToolTip1.SetToolTip(Me.TarifsBOX, resources.GetString("TarifsBOX.ToolTip1"))
        '
        'Label11
        '
        resources.ApplyResources(Me.Label11, "Label11")
        Me.Label11.Name = "Label11"
        '
        'Button3
        '
        Me.Button3.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button3, "Button3")
        Me.Button3.Name = "Button3"
        Me.ToolTip1.SetToolTip(Me.Button3, resources.GetString("Button3.ToolTip"))
        Me.Button3.UseVisualStyleBackColor = True
        '
        'Button4
        '
        Me.Button4.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button4, "Button4")
        Me.Button4.Name = "Button4"
        Me.ToolTip1.SetToolTip(Me.Button4, resources.GetString("Button4.ToolTip"))
        Me.Button4.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.PriorityBOX)
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.Name = "Panel1"
        '
        'PriorityBOX
        '
        Me.PriorityBOX.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PriorityBOX.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.PriorityBOX.FormattingEnabled = True
        Me.PriorityBOX.Items.AddRange(New Object() {resources.GetString("PriorityBOX.Items"), resources.GetString("PriorityBOX.Items1"), resources.GetString("PriorityBOX.Items2"), resources.GetString("PriorityBOX.Items3"), resources.GetString("PriorityBOX.Items4"), resources.GetString("PriorityBOX.Items5"), resources.GetString("PriorityBOX.Items6"), resources.GetString("PriorityBOX.Items7")})
        resources.ApplyResources(Me.PriorityBOX, "PriorityBOX")
        Me.PriorityBOX.Name = "PriorityBOX"
        Me.ToolTip2.SetToolTip(Me.PriorityBOX, resources.GetString("PriorityBOX.ToolTip"))
        '
        'UsrLbl
        '
        resources.ApplyResources(Me.UsrLbl, "UsrLbl")
        Me.UsrLbl.ForeColor = System.Drawing.Color.Green
        Me.UsrLbl.Name = "UsrLbl"
        '
        'Timer1
        '
        Me.Timer1.Interval = 2500
        '
        'ToolTip1
        '
        Me.ToolTip1.AutoPopDelay = 25000
        Me.ToolTip1.InitialDelay = 500
        Me.ToolTip1.IsBalloon = True
        Me.ToolTip1.ReshowDelay = 100
        '
        'ManyUsersTimeLims
        '
        Me.ManyUsersTimeLims.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.ManyUsersTimeLims, "ManyUsersTimeLims")
        Me.ManyUsersTimeLims.Name = "ManyUsersTimeLims"
        Me.ToolTip1.SetToolTip(Me.ManyUsersTimeLims, resources.GetString("ManyUsersTimeLims.ToolTip"))
        Me.ManyUsersTimeLims.UseVisualStyleBackColor = True
        '
        'ContractPreffix
        '
        Me.ContractPreffix.BackColor = System.Drawing.Color.LightGray
        Me.ContractPreffix.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ContractPreffix.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.ContractPreffix, "ContractPreffix")
        Me.ContractPreffix.Name = "ContractPreffix"
        Me.ContractPreffix.ReadOnly = True
        Me.ContractPreffix.TabStop = False
        Me.ToolTip2.SetToolTip(Me.ContractPreffix, resources.GetString("ContractPreffix.ToolTip"))
        Me.ToolTip1.SetToolTip(Me.ContractPreffix, resources.GetString("ContractPreffix.ToolTip1"))
        '
        'Button19
        '
        Me.Button19.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button19, "Button19")
        Me.Button19.Name = "Button19"
        Me.ToolTip1.SetToolTip(Me.Button19, resources.GetString("Button19.ToolTip"))
        Me.Button19.UseVisualStyleBackColor = True
        '
        'MobTel
        '
        Me.MobTel.AcceptsTab = True
        Me.MobTel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.MobTel, "MobTel")
        Me.MobTel.Name = "MobTel"
        Me.ToolTip2.SetToolTip(Me.MobTel, resources.GetString("MobTel.ToolTip"))
        '
        'SMSto
        '
        Me.SMSto.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.SMSto, "SMSto")
        Me.SMSto.Name = "SMSto"
        Me.ToolTip1.SetToolTip(Me.SMSto, resources.GetString("SMSto.ToolTip"))
        Me.SMSto.UseVisualStyleBackColor = True
        '
        'RefContract
        '
        Me.RefContract.Cursor = System.Windows.Forms.Cursors.Hand
        Me.RefContract.Image = My.Resources.Resources.refresh_16
        resources.ApplyResources(Me.RefContract, "RefContract")
        Me.RefContract.Name = "RefContract"
        Me.ToolTip1.SetToolTip(Me.RefContract, resources.GetString("RefContract.ToolTip"))
        Me.RefContract.UseVisualStyleBackColor = True
        '
        'REK
        '
        Me.REK.BackColor = System.Drawing.Color.White
        Me.REK.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.REK.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.REK, "REK")
        Me.REK.Name = "REK"
        Me.ToolTip2.SetToolTip(Me.REK, resources.GetString("REK.ToolTip"))
        '
        'Button20
        '
        Me.Button20.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button20, "Button20")
        Me.Button20.Name = "Button20"
        Me.ToolTip1.SetToolTip(Me.Button20, resources.GetString("Button20.ToolTip"))
        Me.Button20.UseVisualStyleBackColor = True
        '
        'InformText2
        '
        Me.InformText2.BackColor = System.Drawing.Color.White
        Me.InformText2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.InformText2.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.InformText2, "InformText2")
        Me.InformText2.Name = "InformText2"
        Me.ToolTip2.SetToolTip(Me.InformText2, resources.GetString("InformText2.ToolTip"))
        '
        'InformText
        '
        Me.InformText.BackColor = System.Drawing.Color.White
        Me.InformText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.InformText.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.InformText, "InformText")
        Me.InformText.Name = "InformText"
        Me.ToolTip2.SetToolTip(Me.InformText, resources.GetString("InformText.ToolTip"))
        '
        'Button22
        '
        Me.Button22.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button22, "Button22")
        Me.Button22.Name = "Button22"
        Me.ToolTip1.SetToolTip(Me.Button22, resources.GetString("Button22.ToolTip"))
        Me.Button22.UseVisualStyleBackColor = True
        '
        'Button23
        '
        Me.Button23.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button23, "Button23")
        Me.Button23.Name = "Button23"
        Me.ToolTip1.SetToolTip(Me.Button23, resources.GetString("Button23.ToolTip"))
        Me.Button23.UseVisualStyleBackColor = True
        '
        'Button21
        '
        Me.Button21.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button21, "Button21")
        Me.Button21.Name = "Button21"
        Me.ToolTip1.SetToolTip(Me.Button21, resources.GetString("Button21.ToolTip"))
        Me.Button21.UseVisualStyleBackColor = True
        '
        'WAN_Interfaces
        '
        Me.WAN_Interfaces.Cursor = System.Windows.Forms.Cursors.Hand
        Me.WAN_Interfaces.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.WAN_Interfaces.FormattingEnabled = True
        Me.WAN_Interfaces.Items.AddRange(New Object() {resources.GetString("WAN_Interfaces.Items"), resources.GetString("WAN_Interfaces.Items1")})
        resources.ApplyResources(Me.WAN_Interfaces, "WAN_Interfaces")
        Me.WAN_Interfaces.Name = "WAN_Interfaces"
        Me.ToolTip2.SetToolTip(Me.WAN_Interfaces, resources.GetString("WAN_Interfaces.ToolTip"))
        Me.ToolTip1.SetToolTip(Me.WAN_Interfaces, resources.GetString("WAN_Interfaces.ToolTip1"))
        '
        'SetFieldDate
        '
        Me.SetFieldDate.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.SetFieldDate, "SetFieldDate")
        Me.SetFieldDate.Name = "SetFieldDate"
        Me.ToolTip1.SetToolTip(Me.SetFieldDate, resources.GetString("SetFieldDate.ToolTip"))
        Me.SetFieldDate.UseVisualStyleBackColor = True
        '
        'DropdownValueBox
        '
        Me.DropdownValueBox.Cursor = System.Windows.Forms.Cursors.Hand
        Me.DropdownValueBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DropdownValueBox.FormattingEnabled = True
        resources.ApplyResources(Me.DropdownValueBox, "DropdownValueBox")
        Me.DropdownValueBox.Name = "DropdownValueBox"
        Me.DropdownValueBox.TabStop = False
        Me.ToolTip2.SetToolTip(Me.DropdownValueBox, resources.GetString("DropdownValueBox.ToolTip"))
        Me.ToolTip1.SetToolTip(Me.DropdownValueBox, resources.GetString("DropdownValueBox.ToolTip1"))
        '
        'SetFieldDate2
        '
        Me.SetFieldDate2.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.SetFieldDate2, "SetFieldDate2")
        Me.SetFieldDate2.Name = "SetFieldDate2"
        Me.ToolTip1.SetToolTip(Me.SetFieldDate2, resources.GetString("SetFieldDate2.ToolTip"))
        Me.SetFieldDate2.UseVisualStyleBackColor = True
        '
        'UseBaseVAT
        '
        resources.ApplyResources(Me.UseBaseVAT, "UseBaseVAT")
        Me.UseBaseVAT.Checked = True
        Me.UseBaseVAT.CheckState = System.Windows.Forms.CheckState.Checked
        Me.UseBaseVAT.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseBaseVAT.Name = "UseBaseVAT"
        Me.ToolTip1.SetToolTip(Me.UseBaseVAT, resources.GetString("UseBaseVAT.ToolTip"))
        Me.UseBaseVAT.UseVisualStyleBackColor = True
        '
        'TimeCheck
        '
        resources.ApplyResources(Me.TimeCheck, "TimeCheck")
        Me.TimeCheck.Cursor = System.Windows.Forms.Cursors.Hand
        Me.TimeCheck.Name = "TimeCheck"
        Me.ToolTip1.SetToolTip(Me.TimeCheck, resources.GetString("TimeCheck.ToolTip"))
        Me.TimeCheck.UseVisualStyleBackColor = True
        '
        'Locked
        '
        resources.ApplyResources(Me.Locked, "Locked")
        Me.Locked.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Locked.Name = "Locked"
        Me.ToolTip1.SetToolTip(Me.Locked, resources.GetString("Locked.ToolTip"))
        Me.Locked.UseVisualStyleBackColor = True
        '
        'ContactPerson
        '
        Me.ContactPerson.BackColor = System.Drawing.Color.White
        Me.ContactPerson.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ContactPerson.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.ContactPerson, "ContactPerson")
        Me.ContactPerson.Name = "ContactPerson"
        Me.ToolTip2.SetToolTip(Me.ContactPerson, resources.GetString("ContactPerson.ToolTip"))
        Me.ToolTip1.SetToolTip(Me.ContactPerson, resources.GetString("ContactPerson.ToolTip1"))
        '
        'OnlineStatus
        '
        resources.ApplyResources(Me.OnlineStatus, "OnlineStatus")
        Me.OnlineStatus.ForeColor = System.Drawing.Color.Green
        Me.OnlineStatus.Name = "OnlineStatus"
        Me.ToolTip1.SetToolTip(Me.OnlineStatus, resources.GetString("OnlineStatus.ToolTip"))
        '
        'FIO
        '
        Me.FIO.BackColor = System.Drawing.Color.White
        Me.FIO.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.FIO.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.FIO, "FIO")
        Me.FIO.Name = "FIO"
        Me.ToolTip1.SetToolTip(Me.FIO, resources.GetString("FIO.ToolTip"))
        '
        'FIO2
        '
        Me.FIO2.BackColor = System.Drawing.Color.White
        Me.FIO2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.FIO2.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.FIO2, "FIO2")
        Me.FIO2.Name = "FIO2"
        Me.ToolTip1.SetToolTip(Me.FIO2, resources.GetString("FIO2.ToolTip"))
        '
        'FIO1
        '
        Me.FIO1.BackColor = System.Drawing.Color.White
        Me.FIO1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.FIO1.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.FIO1, "FIO1")
        Me.FIO1.Name = "FIO1"
        Me.ToolTip1.SetToolTip(Me.FIO1, resources.GetString("FIO1.ToolTip"))
        '
        'Button24
        '
        Me.Button24.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button24, "Button24")
        Me.Button24.Image = My.Resources.Resources.refresh_16
        Me.Button24.Name = "Button24"
        Me.ToolTip1.SetToolTip(Me.Button24, resources.GetString("Button24.ToolTip"))
        Me.Button24.UseVisualStyleBackColor = True
        '
        'Button27
        '
        Me.Button27.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button27, "Button27")
        Me.Button27.Image = My.Resources.Resources.refresh_16
        Me.Button27.Name = "Button27"
        Me.ToolTip1.SetToolTip(Me.Button27, resources.GetString("Button27.ToolTip"))
        Me.Button27.UseVisualStyleBackColor = True
        '
        'OnlinePanel
        '
        Me.OnlinePanel.Controls.Add(Me.OnlineStatus)
        resources.ApplyResources(Me.OnlinePanel, "OnlinePanel")
        Me.OnlinePanel.Name = "OnlinePanel"
        '
        'ZIP_CODE
        '
        Me.ZIP_CODE.AcceptsTab = True
        Me.ZIP_CODE.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.ZIP_CODE, "ZIP_CODE")
        Me.ZIP_CODE.Name = "ZIP_CODE"
        '
        'FilesAndObjects
        '
        resources.ApplyResources(Me.FilesAndObjects, "FilesAndObjects")
        Me.FilesAndObjects.Cursor = System.Windows.Forms.Cursors.Hand
        Me.FilesAndObjects.Name = "FilesAndObjects"
        Me.FilesAndObjects.UseVisualStyleBackColor = True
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
        'TimeList
        '
        Me.TimeList.AccessibleRole = System.Windows.Forms.AccessibleRole.None
        Me.TimeList.BackColor = System.Drawing.Color.White
        Me.TimeList.CausesValidation = False
        Me.TimeList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader3, Me.ColumnHeader8, Me.ColumnHeader2, Me.ColumnHeader4})
        Me.TimeList.ContextMenuStrip = Me.TimeContext
        resources.ApplyResources(Me.TimeList, "TimeList")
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
        'TimeGroup
        '
        Me.TimeGroup.Controls.Add(Me.ClearFilter2)
        Me.TimeGroup.Controls.Add(Me.FieldValueBox)
        Me.TimeGroup.Controls.Add(Me.SetFieldDate)
        Me.TimeGroup.Controls.Add(Me.FieldsToolStrip)
        Me.TimeGroup.Controls.Add(Me.FlagValue)
        Me.TimeGroup.Controls.Add(Me.DropdownValueBox)
        Me.TimeGroup.Controls.Add(Me.FieldsList)
        resources.ApplyResources(Me.TimeGroup, "TimeGroup")
        Me.TimeGroup.Name = "TimeGroup"
        Me.TimeGroup.TabStop = False
        '
        'ClearFilter2
        '
        resources.ApplyResources(Me.ClearFilter2, "ClearFilter2")
        Me.ClearFilter2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ClearFilter2.Image = My.Resources.Resources.mail_delete
        Me.ClearFilter2.Name = "ClearFilter2"
        Me.ClearFilter2.TabStop = False
        '
        'FieldValueBox
        '
        Me.FieldValueBox.AcceptsTab = True
        resources.ApplyResources(Me.FieldValueBox, "FieldValueBox")
        Me.FieldValueBox.Name = "FieldValueBox"
        Me.FieldValueBox.Tag = "0"
        '
        'FieldsToolStrip
        '
        resources.ApplyResources(Me.FieldsToolStrip, "FieldsToolStrip")
        Me.FieldsToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.FieldsToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton4, Me.SearchBOX, Me.ToolStripSeparator5})
        Me.FieldsToolStrip.Name = "FieldsToolStrip"
        '
        'ToolStripButton4
        '
        Me.ToolStripButton4.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ToolStripButton4.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.ToolStripButton4, "ToolStripButton4")
        Me.ToolStripButton4.Name = "ToolStripButton4"
        '
        'SearchBOX
        '
        resources.ApplyResources(Me.SearchBOX, "SearchBOX")
        Me.SearchBOX.AutoToolTip = True
        Me.SearchBOX.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.SearchBOX.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.SearchBOX.Name = "SearchBOX"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        resources.ApplyResources(Me.ToolStripSeparator5, "ToolStripSeparator5")
        '
        'FlagValue
        '
        resources.ApplyResources(Me.FlagValue, "FlagValue")
        Me.FlagValue.Cursor = System.Windows.Forms.Cursors.Hand
        Me.FlagValue.Name = "FlagValue"
        Me.FlagValue.UseVisualStyleBackColor = True
        '
        'FieldsList
        '
        resources.ApplyResources(Me.FieldsList, "FieldsList")
        Me.FieldsList.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.FieldsList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader5, Me.ColumnHeader6})
        Me.FieldsList.ContextMenuStrip = Me.FieldsContext
        Me.FieldsList.FullRowSelect = True
        Me.FieldsList.GridLines = True
        Me.FieldsList.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.FieldsList.HideSelection = False
        Me.FieldsList.MultiSelect = False
        Me.FieldsList.Name = "FieldsList"
        Me.FieldsList.SmallImageList = Me.FieldsImageList
        Me.FieldsList.UseCompatibleStateImageBehavior = False
        Me.FieldsList.View = System.Windows.Forms.View.Details
        Me.FieldsList.VirtualListSize = 3
        Me.FieldsList.VirtualMode = True
        '
        'ColumnHeader5
        '
        resources.ApplyResources(Me.ColumnHeader5, "ColumnHeader5")
        '
        'ColumnHeader6
        '
        resources.ApplyResources(Me.ColumnHeader6, "ColumnHeader6")
        '
        'FieldsContext
        '
        Me.FieldsContext.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem19})
        Me.FieldsContext.Name = "CardsContext"
        resources.ApplyResources(Me.FieldsContext, "FieldsContext")
        '
        'ToolStripMenuItem19
        '
        resources.ApplyResources(Me.ToolStripMenuItem19, "ToolStripMenuItem19")
        Me.ToolStripMenuItem19.Image = My.Resources.Resources.edit9
        Me.ToolStripMenuItem19.Name = "ToolStripMenuItem19"
        '
        'FieldsImageList
        '
        Me.FieldsImageList.ImageStream = CType(resources.GetObject("FieldsImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.FieldsImageList.TransparentColor = System.Drawing.Color.Transparent
        Me.FieldsImageList.Images.SetKeyName(0, "invoice_6476.png")
        Me.FieldsImageList.Images.SetKeyName(1, "page_1294.png")
        Me.FieldsImageList.Images.SetKeyName(2, "tag_red_2596.png")
        Me.FieldsImageList.Images.SetKeyName(3, "diagram_8395.png")
        Me.FieldsImageList.Images.SetKeyName(4, "personal.png")
        '
        'GroupsTimeLimitsPanel
        '
        resources.ApplyResources(Me.GroupsTimeLimitsPanel, "GroupsTimeLimitsPanel")
        Me.GroupsTimeLimitsPanel.Controls.Add(Me.Label20)
        Me.GroupsTimeLimitsPanel.Name = "GroupsTimeLimitsPanel"
        '
        'Label20
        '
        resources.ApplyResources(Me.Label20, "Label20")
        Me.Label20.Name = "Label20"
        '
        'ManyUsersTimeLimsPanel
        '
        Me.ManyUsersTimeLimsPanel.Controls.Add(Me.ManyUsersTimeLims)
        resources.ApplyResources(Me.ManyUsersTimeLimsPanel, "ManyUsersTimeLimsPanel")
        Me.ManyUsersTimeLimsPanel.Name = "ManyUsersTimeLimsPanel"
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
        resources.ApplyResources(Me.ToolStripButton1, "ToolStripButton1")
        Me.ToolStripButton1.Name = "ToolStripButton1"
        '
        'ToolStripButton2
        '
        Me.ToolStripButton2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.ToolStripButton2, "ToolStripButton2")
        Me.ToolStripButton2.Name = "ToolStripButton2"
        '
        'ToolStripButton3
        '
        Me.ToolStripButton3.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.ToolStripButton3, "ToolStripButton3")
        Me.ToolStripButton3.Name = "ToolStripButton3"
        '
        'Button2
        '
        resources.ApplyResources(Me.Button2, "Button2")
        Me.Button2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button2.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button2.Name = "Button2"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'OkButtonMain
        '
        resources.ApplyResources(Me.OkButtonMain, "OkButtonMain")
        Me.OkButtonMain.Cursor = System.Windows.Forms.Cursors.Hand
        Me.OkButtonMain.Name = "OkButtonMain"
        Me.OkButtonMain.UseVisualStyleBackColor = True
        '
        'Button7
        '
        resources.ApplyResources(Me.Button7, "Button7")
        Me.Button7.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button7.Name = "Button7"
        Me.Button7.TabStop = False
        Me.Button7.UseVisualStyleBackColor = True
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.СоздатьНесколькоПользователейToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        resources.ApplyResources(Me.ContextMenuStrip1, "ContextMenuStrip1")
        '
        'СоздатьНесколькоПользователейToolStripMenuItem
        '
        resources.ApplyResources(Me.СоздатьНесколькоПользователейToolStripMenuItem, "СоздатьНесколькоПользователейToolStripMenuItem")
        Me.СоздатьНесколькоПользователейToolStripMenuItem.Name = "СоздатьНесколькоПользователейToolStripMenuItem"
        '
        'DialInGroupBox
        '
        Me.DialInGroupBox.Controls.Add(Me.DialIn_)
        Me.DialInGroupBox.Controls.Add(Me.Label15)
        Me.DialInGroupBox.Controls.Add(Me.OnlinePanel)
        resources.ApplyResources(Me.DialInGroupBox, "DialInGroupBox")
        Me.DialInGroupBox.Name = "DialInGroupBox"
        Me.DialInGroupBox.TabStop = False
        '
        'Label29
        '
        resources.ApplyResources(Me.Label29, "Label29")
        Me.Label29.ForeColor = System.Drawing.SystemColors.AppWorkspace
        Me.Label29.Name = "Label29"
        '
        'PersonalTabControl
        '
        resources.ApplyResources(Me.PersonalTabControl, "PersonalTabControl")
        Me.PersonalTabControl.Controls.Add(Me.TabPage1)
        Me.PersonalTabControl.Controls.Add(Me.TabPage2)
        Me.PersonalTabControl.Controls.Add(Me.TabPage4)
        Me.PersonalTabControl.Controls.Add(Me.TabPage5)
        Me.PersonalTabControl.Controls.Add(Me.TabPage3)
        Me.PersonalTabControl.Controls.Add(Me.TabPage6)
        Me.PersonalTabControl.Controls.Add(Me.TabPage8)
        Me.PersonalTabControl.Controls.Add(Me.TabPage7)
        Me.PersonalTabControl.Controls.Add(Me.TabPage9)
        Me.PersonalTabControl.Name = "PersonalTabControl"
        Me.PersonalTabControl.SelectedIndex = 0
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.Button27)
        Me.TabPage1.Controls.Add(Me.MAX)
        Me.TabPage1.Controls.Add(Me.Label59)
        Me.TabPage1.Controls.Add(Me.ZIP_CODE)
        Me.TabPage1.Controls.Add(Me.WhatsApp)
        Me.TabPage1.Controls.Add(Me.PassportNumber)
        Me.TabPage1.Controls.Add(Me.PassportSeria)
        Me.TabPage1.Controls.Add(Me.PassportCode)
        Me.TabPage1.Controls.Add(Me.PassportDate)
        Me.TabPage1.Controls.Add(Me.FIO2)
        Me.TabPage1.Controls.Add(Me.FIO1)
        Me.TabPage1.Controls.Add(Me.InformText2)
        Me.TabPage1.Controls.Add(Me.InformText)
        Me.TabPage1.Controls.Add(Me.Telegram)
        Me.TabPage1.Controls.Add(Me.Prim4Text)
        Me.TabPage1.Controls.Add(Me.Prim3Text)
        Me.TabPage1.Controls.Add(Me.Prim2Text)
        Me.TabPage1.Controls.Add(Me.ADR2)
        Me.TabPage1.Controls.Add(Me.MobTel)
        Me.TabPage1.Controls.Add(Me.HomeTel)
        Me.TabPage1.Controls.Add(Me.BornDate)
        Me.TabPage1.Controls.Add(Me.FIO)
        Me.TabPage1.Controls.Add(Me.PassportVidan)
        Me.TabPage1.Controls.Add(Me.BornIn)
        Me.TabPage1.Controls.Add(Me.REK)
        Me.TabPage1.Controls.Add(Me.PrimText)
        Me.TabPage1.Controls.Add(Me.ADR_LBL)
        Me.TabPage1.Controls.Add(Me.Label66)
        Me.TabPage1.Controls.Add(Me.Label53)
        Me.TabPage1.Controls.Add(Me.Label52)
        Me.TabPage1.Controls.Add(Me.Label51)
        Me.TabPage1.Controls.Add(Me.Button21)
        Me.TabPage1.Controls.Add(Me.Label50)
        Me.TabPage1.Controls.Add(Me.Button23)
        Me.TabPage1.Controls.Add(Me.Button22)
        Me.TabPage1.Controls.Add(Me.Label48)
        Me.TabPage1.Controls.Add(Me.Label47)
        Me.TabPage1.Controls.Add(Me.Button20)
        Me.TabPage1.Controls.Add(Me.Label46)
        Me.TabPage1.Controls.Add(Me.Panel6)
        Me.TabPage1.Controls.Add(Me.ContractPreffix)
        Me.TabPage1.Controls.Add(Me.Button19)
        Me.TabPage1.Controls.Add(Me.Label22)
        Me.TabPage1.Controls.Add(Me.Label23)
        Me.TabPage1.Controls.Add(Me.Label24)
        Me.TabPage1.Controls.Add(Me.Label25)
        Me.TabPage1.Controls.Add(Me.ADR)
        Me.TabPage1.Controls.Add(Me.Label26)
        Me.TabPage1.Controls.Add(Me.SMSto)
        Me.TabPage1.Controls.Add(Me.Label27)
        Me.TabPage1.Controls.Add(Me.Label28)
        Me.TabPage1.Controls.Add(Me.Label30)
        Me.TabPage1.Controls.Add(Me.DOG)
        Me.TabPage1.Controls.Add(Me.RefContract)
        Me.TabPage1.Controls.Add(Me.Label31)
        Me.TabPage1.Controls.Add(Me.Label32)
        Me.TabPage1.Controls.Add(Me.Label33)
        Me.TabPage1.Controls.Add(Me.Label34)
        Me.TabPage1.Controls.Add(Me.Label35)
        Me.TabPage1.Controls.Add(Me.Label36)
        Me.TabPage1.Controls.Add(Me.Label37)
        resources.ApplyResources(Me.TabPage1, "TabPage1")
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'MAX
        '
        Me.MAX.BackColor = System.Drawing.Color.White
        Me.MAX.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.MAX.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.MAX, "MAX")
        Me.MAX.Name = "MAX"
        '
        'Label59
        '
        resources.ApplyResources(Me.Label59, "Label59")
        Me.Label59.Name = "Label59"
        '
        'WhatsApp
        '
        Me.WhatsApp.BackColor = System.Drawing.Color.White
        Me.WhatsApp.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.WhatsApp.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.WhatsApp, "WhatsApp")
        Me.WhatsApp.Name = "WhatsApp"
        '
        'PassportNumber
        '
        Me.PassportNumber.BackColor = System.Drawing.Color.White
        Me.PassportNumber.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PassportNumber.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.PassportNumber, "PassportNumber")
        Me.PassportNumber.Name = "PassportNumber"
        '
        'PassportSeria
        '
        Me.PassportSeria.BackColor = System.Drawing.Color.White
        Me.PassportSeria.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PassportSeria.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.PassportSeria, "PassportSeria")
        Me.PassportSeria.Name = "PassportSeria"
        '
        'PassportCode
        '
        Me.PassportCode.BackColor = System.Drawing.Color.White
        Me.PassportCode.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PassportCode.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.PassportCode, "PassportCode")
        Me.PassportCode.Name = "PassportCode"
        '
        'PassportDate
        '
        Me.PassportDate.BackColor = System.Drawing.Color.White
        Me.PassportDate.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PassportDate.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.PassportDate, "PassportDate")
        Me.PassportDate.Name = "PassportDate"
        '
        'Telegram
        '
        Me.Telegram.BackColor = System.Drawing.Color.White
        Me.Telegram.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Telegram.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.Telegram, "Telegram")
        Me.Telegram.Name = "Telegram"
        '
        'Prim4Text
        '
        Me.Prim4Text.BackColor = System.Drawing.Color.White
        Me.Prim4Text.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Prim4Text.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.Prim4Text, "Prim4Text")
        Me.Prim4Text.Name = "Prim4Text"
        '
        'Prim3Text
        '
        Me.Prim3Text.BackColor = System.Drawing.Color.White
        Me.Prim3Text.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Prim3Text.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.Prim3Text, "Prim3Text")
        Me.Prim3Text.Name = "Prim3Text"
        '
        'Prim2Text
        '
        Me.Prim2Text.BackColor = System.Drawing.Color.White
        Me.Prim2Text.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Prim2Text.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.Prim2Text, "Prim2Text")
        Me.Prim2Text.Name = "Prim2Text"
        '
        'ADR2
        '
        Me.ADR2.BackColor = System.Drawing.Color.White
        Me.ADR2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ADR2.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.ADR2, "ADR2")
        Me.ADR2.Name = "ADR2"
        '
        'HomeTel
        '
        Me.HomeTel.AcceptsTab = True
        Me.HomeTel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.HomeTel, "HomeTel")
        Me.HomeTel.Name = "HomeTel"
        '
        'BornDate
        '
        Me.BornDate.BackColor = System.Drawing.Color.White
        Me.BornDate.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.BornDate.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.BornDate, "BornDate")
        Me.BornDate.Name = "BornDate"
        '
        'PassportVidan
        '
        Me.PassportVidan.BackColor = System.Drawing.Color.White
        Me.PassportVidan.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PassportVidan.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.PassportVidan, "PassportVidan")
        Me.PassportVidan.Name = "PassportVidan"
        '
        'BornIn
        '
        Me.BornIn.BackColor = System.Drawing.Color.White
        Me.BornIn.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.BornIn.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.BornIn, "BornIn")
        Me.BornIn.Name = "BornIn"
        '
        'PrimText
        '
        Me.PrimText.BackColor = System.Drawing.Color.White
        Me.PrimText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PrimText.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.PrimText, "PrimText")
        Me.PrimText.Name = "PrimText"
        '
        'ADR_LBL
        '
        resources.ApplyResources(Me.ADR_LBL, "ADR_LBL")
        Me.ADR_LBL.Name = "ADR_LBL"
        Me.ADR_LBL.TabStop = True
        '
        'Label66
        '
        resources.ApplyResources(Me.Label66, "Label66")
        Me.Label66.Name = "Label66"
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
        'Label46
        '
        resources.ApplyResources(Me.Label46, "Label46")
        Me.Label46.Name = "Label46"
        '
        'Panel6
        '
        Me.Panel6.BackColor = System.Drawing.Color.White
        resources.ApplyResources(Me.Panel6, "Panel6")
        Me.Panel6.Name = "Panel6"
        '
        'Label22
        '
        resources.ApplyResources(Me.Label22, "Label22")
        Me.Label22.Name = "Label22"
        '
        'Label23
        '
        resources.ApplyResources(Me.Label23, "Label23")
        Me.Label23.Name = "Label23"
        '
        'Label24
        '
        resources.ApplyResources(Me.Label24, "Label24")
        Me.Label24.Name = "Label24"
        '
        'Label25
        '
        resources.ApplyResources(Me.Label25, "Label25")
        Me.Label25.Name = "Label25"
        '
        'ADR
        '
        Me.ADR.BackColor = System.Drawing.Color.White
        Me.ADR.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ADR.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.ADR, "ADR")
        Me.ADR.Name = "ADR"
        Me.ADR.TabStop = False
        '
        'Label26
        '
        resources.ApplyResources(Me.Label26, "Label26")
        Me.Label26.Name = "Label26"
        '
        'Label27
        '
        resources.ApplyResources(Me.Label27, "Label27")
        Me.Label27.Name = "Label27"
        '
        'Label28
        '
        resources.ApplyResources(Me.Label28, "Label28")
        Me.Label28.Name = "Label28"
        '
        'Label30
        '
        resources.ApplyResources(Me.Label30, "Label30")
        Me.Label30.Name = "Label30"
        '
        'DOG
        '
        Me.DOG.BackColor = System.Drawing.Color.White
        Me.DOG.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.DOG.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.DOG, "DOG")
        Me.DOG.Name = "DOG"
        '
        'Label31
        '
        resources.ApplyResources(Me.Label31, "Label31")
        Me.Label31.Name = "Label31"
        '
        'Label32
        '
        resources.ApplyResources(Me.Label32, "Label32")
        Me.Label32.Name = "Label32"
        '
        'Label33
        '
        resources.ApplyResources(Me.Label33, "Label33")
        Me.Label33.Name = "Label33"
        '
        'Label34
        '
        resources.ApplyResources(Me.Label34, "Label34")
        Me.Label34.Name = "Label34"
        '
        'Label35
        '
        resources.ApplyResources(Me.Label35, "Label35")
        Me.Label35.Name = "Label35"
        '
        'Label36
        '
        resources.ApplyResources(Me.Label36, "Label36")
        Me.Label36.Name = "Label36"
        '
        'Label37
        '
        resources.ApplyResources(Me.Label37, "Label37")
        Me.Label37.Name = "Label37"
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.ContactPerson)
        Me.TabPage2.Controls.Add(Me.Label60)
        Me.TabPage2.Controls.Add(Me.BillingAddress)
        Me.TabPage2.Controls.Add(Me.Label57)
        Me.TabPage2.Controls.Add(Me.Label56)
        Me.TabPage2.Controls.Add(Me.MailingAddress)
        Me.TabPage2.Controls.Add(Me.Label55)
        Me.TabPage2.Controls.Add(Me.LegalAddress)
        Me.TabPage2.Controls.Add(Me.Company)
        Me.TabPage2.Controls.Add(Me.Label49)
        Me.TabPage2.Controls.Add(Me.GroupBox1)
        Me.TabPage2.Controls.Add(Me.Label45)
        Me.TabPage2.Controls.Add(Me.Principal)
        resources.ApplyResources(Me.TabPage2, "TabPage2")
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'Label60
        '
        resources.ApplyResources(Me.Label60, "Label60")
        Me.Label60.Name = "Label60"
        '
        'BillingAddress
        '
        Me.BillingAddress.BackColor = System.Drawing.Color.White
        Me.BillingAddress.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.BillingAddress.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.BillingAddress, "BillingAddress")
        Me.BillingAddress.Name = "BillingAddress"
        '
        'Label57
        '
        resources.ApplyResources(Me.Label57, "Label57")
        Me.Label57.Name = "Label57"
        '
        'Label56
        '
        resources.ApplyResources(Me.Label56, "Label56")
        Me.Label56.Name = "Label56"
        '
        'MailingAddress
        '
        Me.MailingAddress.BackColor = System.Drawing.Color.White
        Me.MailingAddress.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.MailingAddress.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.MailingAddress, "MailingAddress")
        Me.MailingAddress.Name = "MailingAddress"
        '
        'Label55
        '
        resources.ApplyResources(Me.Label55, "Label55")
        Me.Label55.Name = "Label55"
        '
        'LegalAddress
        '
        Me.LegalAddress.BackColor = System.Drawing.Color.White
        Me.LegalAddress.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LegalAddress.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.LegalAddress, "LegalAddress")
        Me.LegalAddress.Name = "LegalAddress"
        '
        'Company
        '
        Me.Company.BackColor = System.Drawing.Color.White
        Me.Company.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Company.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.Company, "Company")
        Me.Company.Name = "Company"
        '
        'Label49
        '
        resources.ApplyResources(Me.Label49, "Label49")
        Me.Label49.Name = "Label49"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Button24)
        Me.GroupBox1.Controls.Add(Me.Label38)
        Me.GroupBox1.Controls.Add(Me.OGRN)
        Me.GroupBox1.Controls.Add(Me.VAT)
        Me.GroupBox1.Controls.Add(Me.UseBaseVAT)
        Me.GroupBox1.Controls.Add(Me.Label63)
        Me.GroupBox1.Controls.Add(Me.Label62)
        Me.GroupBox1.Controls.Add(Me.LS)
        Me.GroupBox1.Controls.Add(Me.Label54)
        Me.GroupBox1.Controls.Add(Me.INN)
        Me.GroupBox1.Controls.Add(Me.RS)
        Me.GroupBox1.Controls.Add(Me.Label39)
        Me.GroupBox1.Controls.Add(Me.Label40)
        Me.GroupBox1.Controls.Add(Me.Bank)
        Me.GroupBox1.Controls.Add(Me.Label41)
        Me.GroupBox1.Controls.Add(Me.Label42)
        Me.GroupBox1.Controls.Add(Me.KPP)
        Me.GroupBox1.Controls.Add(Me.BIK)
        Me.GroupBox1.Controls.Add(Me.Label43)
        Me.GroupBox1.Controls.Add(Me.KS)
        Me.GroupBox1.Controls.Add(Me.Label44)
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        '
        'Label38
        '
        resources.ApplyResources(Me.Label38, "Label38")
        Me.Label38.Name = "Label38"
        '
        'OGRN
        '
        Me.OGRN.BackColor = System.Drawing.Color.White
        Me.OGRN.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.OGRN.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.OGRN, "OGRN")
        Me.OGRN.Name = "OGRN"
        '
        'VAT
        '
        Me.VAT.BackColor = System.Drawing.Color.White
        Me.VAT.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.VAT, "VAT")
        Me.VAT.ForeColor = System.Drawing.Color.Black
        Me.VAT.Name = "VAT"
        '
        'Label63
        '
        resources.ApplyResources(Me.Label63, "Label63")
        Me.Label63.Name = "Label63"
        '
        'Label62
        '
        resources.ApplyResources(Me.Label62, "Label62")
        Me.Label62.Name = "Label62"
        '
        'LS
        '
        Me.LS.BackColor = System.Drawing.Color.White
        Me.LS.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LS.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.LS, "LS")
        Me.LS.Name = "LS"
        '
        'Label54
        '
        resources.ApplyResources(Me.Label54, "Label54")
        Me.Label54.Name = "Label54"
        '
        'INN
        '
        Me.INN.BackColor = System.Drawing.Color.White
        Me.INN.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.INN.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.INN, "INN")
        Me.INN.Name = "INN"
        '
        'RS
        '
        Me.RS.BackColor = System.Drawing.Color.White
        Me.RS.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.RS.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.RS, "RS")
        Me.RS.Name = "RS"
        '
        'Label39
        '
        resources.ApplyResources(Me.Label39, "Label39")
        Me.Label39.Name = "Label39"
        '
        'Label40
        '
        resources.ApplyResources(Me.Label40, "Label40")
        Me.Label40.Name = "Label40"
        '
        'Bank
        '
        Me.Bank.BackColor = System.Drawing.Color.White
        Me.Bank.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Bank.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.Bank, "Bank")
        Me.Bank.Name = "Bank"
        '
        'Label41
        '
        resources.ApplyResources(Me.Label41, "Label41")
        Me.Label41.Name = "Label41"
        '
        'Label42
        '
        resources.ApplyResources(Me.Label42, "Label42")
        Me.Label42.Name = "Label42"
        '
        'KPP
        '
        Me.KPP.BackColor = System.Drawing.Color.White
        Me.KPP.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.KPP.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.KPP, "KPP")
        Me.KPP.Name = "KPP"
        '
        'BIK
        '
        Me.BIK.BackColor = System.Drawing.Color.White
        Me.BIK.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.BIK.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.BIK, "BIK")
        Me.BIK.Name = "BIK"
        '
        'Label43
        '
        resources.ApplyResources(Me.Label43, "Label43")
        Me.Label43.Name = "Label43"
        '
        'KS
        '
        Me.KS.BackColor = System.Drawing.Color.White
        Me.KS.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.KS.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.KS, "KS")
        Me.KS.Name = "KS"
        '
        'Label44
        '
        resources.ApplyResources(Me.Label44, "Label44")
        Me.Label44.Name = "Label44"
        '
        'Label45
        '
        resources.ApplyResources(Me.Label45, "Label45")
        Me.Label45.Name = "Label45"
        '
        'Principal
        '
        Me.Principal.BackColor = System.Drawing.Color.White
        Me.Principal.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Principal.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.Principal, "Principal")
        Me.Principal.Name = "Principal"
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.ToolStrip2)
        Me.TabPage4.Controls.Add(Me.SetFieldDate2)
        Me.TabPage4.Controls.Add(Me.FieldValueBox2)
        Me.TabPage4.Controls.Add(Me.FieldsList2)
        resources.ApplyResources(Me.TabPage4, "TabPage4")
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'ToolStrip2
        '
        resources.ApplyResources(Me.ToolStrip2, "ToolStrip2")
        Me.ToolStrip2.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton5, Me.ToolStripSeparator1, Me.ToolStripButton11})
        Me.ToolStrip2.Name = "ToolStrip2"
        '
        'ToolStripButton5
        '
        Me.ToolStripButton5.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton5.Image = My.Resources.Resources.eye_6511_no
        resources.ApplyResources(Me.ToolStripButton5, "ToolStripButton5")
        Me.ToolStripButton5.Name = "ToolStripButton5"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        resources.ApplyResources(Me.ToolStripSeparator1, "ToolStripSeparator1")
        '
        'ToolStripButton11
        '
        Me.ToolStripButton11.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.ToolStripButton11, "ToolStripButton11")
        Me.ToolStripButton11.Name = "ToolStripButton11"
        '
        'FieldValueBox2
        '
        resources.ApplyResources(Me.FieldValueBox2, "FieldValueBox2")
        Me.FieldValueBox2.Name = "FieldValueBox2"
        Me.FieldValueBox2.TabStop = False
        Me.FieldValueBox2.Tag = "0"
        '
        'FieldsList2
        '
        resources.ApplyResources(Me.FieldsList2, "FieldsList2")
        Me.FieldsList2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.FieldsList2.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader7, Me.ColumnHeader9})
        Me.FieldsList2.ContextMenuStrip = Me.StockContext
        Me.FieldsList2.FullRowSelect = True
        Me.FieldsList2.GridLines = True
        Me.FieldsList2.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.FieldsList2.HideSelection = False
        Me.FieldsList2.MultiSelect = False
        Me.FieldsList2.Name = "FieldsList2"
        Me.FieldsList2.SmallImageList = Me.FieldsImageList2
        Me.FieldsList2.UseCompatibleStateImageBehavior = False
        Me.FieldsList2.View = System.Windows.Forms.View.Details
        Me.FieldsList2.VirtualMode = True
        '
        'ColumnHeader7
        '
        resources.ApplyResources(Me.ColumnHeader7, "ColumnHeader7")
        '
        'ColumnHeader9
        '
        resources.ApplyResources(Me.ColumnHeader9, "ColumnHeader9")
        '
        'StockContext
        '
        Me.StockContext.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem8})
        Me.StockContext.Name = "CardsContext"
        resources.ApplyResources(Me.StockContext, "StockContext")
        '
        'ToolStripMenuItem8
        '
        resources.ApplyResources(Me.ToolStripMenuItem8, "ToolStripMenuItem8")
        Me.ToolStripMenuItem8.Image = My.Resources.Resources.edit9
        Me.ToolStripMenuItem8.Name = "ToolStripMenuItem8"
        '
        'FieldsImageList2
        '
        Me.FieldsImageList2.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        resources.ApplyResources(Me.FieldsImageList2, "FieldsImageList2")
        Me.FieldsImageList2.TransparentColor = System.Drawing.Color.Transparent
        '
        'TabPage5
        '
        Me.TabPage5.Controls.Add(Me.ToolStrip9)
        Me.TabPage5.Controls.Add(Me.TicketsList)
        resources.ApplyResources(Me.TabPage5, "TabPage5")
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.UseVisualStyleBackColor = True
        '
        'ToolStrip9
        '
        Me.ToolStrip9.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip9.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton37, Me.ToolStripButton36, Me.ToolStripButton35, Me.ToolStripSeparator2, Me.ToolStripButton6})
        resources.ApplyResources(Me.ToolStrip9, "ToolStrip9")
        Me.ToolStrip9.Name = "ToolStrip9"
        '
        'ToolStripButton37
        '
        Me.ToolStripButton37.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ToolStripButton37.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.ToolStripButton37, "ToolStripButton37")
        Me.ToolStripButton37.Image = My.Resources.Resources.edit_remove
        Me.ToolStripButton37.Name = "ToolStripButton37"
        '
        'ToolStripButton36
        '
        Me.ToolStripButton36.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ToolStripButton36.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.ToolStripButton36, "ToolStripButton36")
        Me.ToolStripButton36.Image = My.Resources.Resources.edit9
        Me.ToolStripButton36.Name = "ToolStripButton36"
        '
        'ToolStripButton35
        '
        Me.ToolStripButton35.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ToolStripButton35.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton35.Image = My.Resources.Resources.edit_add
        resources.ApplyResources(Me.ToolStripButton35, "ToolStripButton35")
        Me.ToolStripButton35.Name = "ToolStripButton35"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        resources.ApplyResources(Me.ToolStripSeparator2, "ToolStripSeparator2")
        '
        'ToolStripButton6
        '
        Me.ToolStripButton6.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ToolStripButton6.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton6.Image = My.Resources.Resources.refresh_16
        resources.ApplyResources(Me.ToolStripButton6, "ToolStripButton6")
        Me.ToolStripButton6.Name = "ToolStripButton6"
        '
        'TicketsList
        '
        Me.TicketsList.AllowColumnReorder = True
        Me.TicketsList.AllowDrop = True
        resources.ApplyResources(Me.TicketsList, "TicketsList")
        Me.TicketsList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader11, Me.ColumnHeader14, Me.ColumnHeader15, Me.ColumnHeader16, Me.ColumnHeader17})
        Me.TicketsList.ContextMenuStrip = Me.TicketsContext
        Me.TicketsList.FullRowSelect = True
        Me.TicketsList.GridLines = True
        Me.TicketsList.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.TicketsList.HideSelection = False
        Me.TicketsList.Name = "TicketsList"
        Me.TicketsList.ShowItemToolTips = True
        Me.TicketsList.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.TicketsList.UseCompatibleStateImageBehavior = False
        Me.TicketsList.View = System.Windows.Forms.View.Details
        Me.TicketsList.VirtualMode = True
        '
        'ColumnHeader11
        '
        Me.ColumnHeader11.Tag = "Data1"
        resources.ApplyResources(Me.ColumnHeader11, "ColumnHeader11")
        '
        'ColumnHeader14
        '
        Me.ColumnHeader14.Tag = "Master"
        resources.ApplyResources(Me.ColumnHeader14, "ColumnHeader14")
        '
        'ColumnHeader15
        '
        Me.ColumnHeader15.Tag = "Type"
        resources.ApplyResources(Me.ColumnHeader15, "ColumnHeader15")
        '
        'ColumnHeader16
        '
        Me.ColumnHeader16.Tag = "Message"
        resources.ApplyResources(Me.ColumnHeader16, "ColumnHeader16")
        '
        'ColumnHeader17
        '
        Me.ColumnHeader17.Tag = "Comm"
        resources.ApplyResources(Me.ColumnHeader17, "ColumnHeader17")
        '
        'TicketsContext
        '
        Me.TicketsContext.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem10, Me.ToolStripMenuItem11, Me.ToolStripSeparator3, Me.ToolStripMenuItem12})
        Me.TicketsContext.Name = "CardsContext"
        resources.ApplyResources(Me.TicketsContext, "TicketsContext")
        '
        'ToolStripMenuItem10
        '
        Me.ToolStripMenuItem10.Image = My.Resources.Resources.edit_add
        Me.ToolStripMenuItem10.Name = "ToolStripMenuItem10"
        resources.ApplyResources(Me.ToolStripMenuItem10, "ToolStripMenuItem10")
        '
        'ToolStripMenuItem11
        '
        Me.ToolStripMenuItem11.Image = My.Resources.Resources.edit_remove
        Me.ToolStripMenuItem11.Name = "ToolStripMenuItem11"
        resources.ApplyResources(Me.ToolStripMenuItem11, "ToolStripMenuItem11")
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        resources.ApplyResources(Me.ToolStripSeparator3, "ToolStripSeparator3")
        '
        'ToolStripMenuItem12
        '
        resources.ApplyResources(Me.ToolStripMenuItem12, "ToolStripMenuItem12")
        Me.ToolStripMenuItem12.Image = My.Resources.Resources.edit9
        Me.ToolStripMenuItem12.Name = "ToolStripMenuItem12"
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.ToolStrip3)
        Me.TabPage3.Controls.Add(Me.MoneyList)
        resources.ApplyResources(Me.TabPage3, "TabPage3")
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'ToolStrip3
        '
        Me.ToolStrip3.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip3.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton14, Me.ToolStripSeparator4, Me.PlanedPaymentsTop, Me.ToolStripButton10})
        resources.ApplyResources(Me.ToolStrip3, "ToolStrip3")
        Me.ToolStrip3.Name = "ToolStrip3"
        '
        'ToolStripButton14
        '
        Me.ToolStripButton14.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ToolStripButton14.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton14.Image = My.Resources.Resources.refresh_16
        resources.ApplyResources(Me.ToolStripButton14, "ToolStripButton14")
        Me.ToolStripButton14.Name = "ToolStripButton14"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        resources.ApplyResources(Me.ToolStripSeparator4, "ToolStripSeparator4")
        '
        'PlanedPaymentsTop
        '
        Me.PlanedPaymentsTop.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.PlanedPaymentsTop.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.PlanedPaymentsTop.Image = My.Resources.Resources.clock4_money2
        resources.ApplyResources(Me.PlanedPaymentsTop, "PlanedPaymentsTop")
        Me.PlanedPaymentsTop.Name = "PlanedPaymentsTop"
        '
        'ToolStripButton10
        '
        Me.ToolStripButton10.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ToolStripButton10.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton10.Image = My.Resources.Resources.currency_dollarred
        resources.ApplyResources(Me.ToolStripButton10, "ToolStripButton10")
        Me.ToolStripButton10.Name = "ToolStripButton10"
        '
        'MoneyList
        '
        Me.MoneyList.AllowColumnReorder = True
        Me.MoneyList.AllowDrop = True
        resources.ApplyResources(Me.MoneyList, "MoneyList")
        Me.MoneyList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader10, Me.ColumnHeader12, Me.ColumnHeader13, Me.ColumnHeader18, Me.ColumnHeader19})
        Me.MoneyList.FullRowSelect = True
        Me.MoneyList.GridLines = True
        Me.MoneyList.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.MoneyList.HideSelection = False
        Me.MoneyList.Name = "MoneyList"
        Me.MoneyList.ShowItemToolTips = True
        Me.MoneyList.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.MoneyList.UseCompatibleStateImageBehavior = False
        Me.MoneyList.View = System.Windows.Forms.View.Details
        Me.MoneyList.VirtualMode = True
        '
        'ColumnHeader10
        '
        Me.ColumnHeader10.Tag = "Data1"
        resources.ApplyResources(Me.ColumnHeader10, "ColumnHeader10")
        '
        'ColumnHeader12
        '
        Me.ColumnHeader12.Tag = "Master"
        resources.ApplyResources(Me.ColumnHeader12, "ColumnHeader12")
        '
        'ColumnHeader13
        '
        Me.ColumnHeader13.Tag = "Type"
        resources.ApplyResources(Me.ColumnHeader13, "ColumnHeader13")
        '
        'ColumnHeader18
        '
        Me.ColumnHeader18.Tag = "Message"
        resources.ApplyResources(Me.ColumnHeader18, "ColumnHeader18")
        '
        'ColumnHeader19
        '
        Me.ColumnHeader19.Tag = "Comm"
        resources.ApplyResources(Me.ColumnHeader19, "ColumnHeader19")
        '
        'TabPage6
        '
        Me.TabPage6.Controls.Add(Me.ServicesList)
        resources.ApplyResources(Me.TabPage6, "TabPage6")
        Me.TabPage6.Name = "TabPage6"
        Me.TabPage6.UseVisualStyleBackColor = True
        '
        'ServicesList
        '
        resources.ApplyResources(Me.ServicesList, "ServicesList")
        Me.ServicesList.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ServicesList.CheckBoxes = True
        Me.ServicesList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader20, Me.ColumnHeader21})
        Me.ServicesList.FullRowSelect = True
        Me.ServicesList.GridLines = True
        Me.ServicesList.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.ServicesList.HideSelection = False
        Me.ServicesList.MultiSelect = False
        Me.ServicesList.Name = "ServicesList"
        Me.ServicesList.SmallImageList = Me.ImageList6
        Me.ServicesList.UseCompatibleStateImageBehavior = False
        Me.ServicesList.View = System.Windows.Forms.View.Details
        Me.ServicesList.VirtualListSize = 3
        Me.ServicesList.VirtualMode = True
        '
        'ColumnHeader20
        '
        resources.ApplyResources(Me.ColumnHeader20, "ColumnHeader20")
        '
        'ColumnHeader21
        '
        resources.ApplyResources(Me.ColumnHeader21, "ColumnHeader21")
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
        Me.ImageList6.Images.SetKeyName(8, "omegatv.png")
        Me.ImageList6.Images.SetKeyName(9, "24h.png")
        Me.ImageList6.Images.SetKeyName(10, "trinity.png")
        Me.ImageList6.Images.SetKeyName(11, "prosto.tv.png")
        Me.ImageList6.Images.SetKeyName(12, "prosto.tv.png")
        Me.ImageList6.Images.SetKeyName(13, "NoWay16.png")
        Me.ImageList6.Images.SetKeyName(14, "IPTVPORTAL3.png")
        Me.ImageList6.Images.SetKeyName(15, "Sweet.png")
        Me.ImageList6.Images.SetKeyName(16, "zajzev.png")
        Me.ImageList6.Images.SetKeyName(17, "wink.png")
        Me.ImageList6.Images.SetKeyName(18, "emoticon_smile_9874.png")
        '
        'TabPage8
        '
        Me.TabPage8.Controls.Add(Me.TimeCheck)
        Me.TabPage8.Controls.Add(Me.GroupsTimeLimitsPanel)
        Me.TabPage8.Controls.Add(Me.ManyUsersTimeLimsPanel)
        Me.TabPage8.Controls.Add(Me.ToolStrip1)
        Me.TabPage8.Controls.Add(Me.TimeList)
        resources.ApplyResources(Me.TabPage8, "TabPage8")
        Me.TabPage8.Name = "TabPage8"
        Me.TabPage8.UseVisualStyleBackColor = True
        '
        'TabPage7
        '
        Me.TabPage7.Controls.Add(Me.ConnectionList)
        Me.TabPage7.Controls.Add(Me.ToolStrip4)
        resources.ApplyResources(Me.TabPage7, "TabPage7")
        Me.TabPage7.Name = "TabPage7"
        Me.TabPage7.UseVisualStyleBackColor = True
        '
        'ConnectionList
        '
        Me.ConnectionList.AllowColumnReorder = True
        Me.ConnectionList.AllowDrop = True
        resources.ApplyResources(Me.ConnectionList, "ConnectionList")
        Me.ConnectionList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader22, Me.ColumnHeader24, Me.ColumnHeader25})
        Me.ConnectionList.FullRowSelect = True
        Me.ConnectionList.GridLines = True
        Me.ConnectionList.HideSelection = False
        Me.ConnectionList.Name = "ConnectionList"
        Me.ConnectionList.ShowGroups = False
        Me.ConnectionList.ShowItemToolTips = True
        Me.ConnectionList.SmallImageList = Me.SmallImageList
        Me.ConnectionList.UseCompatibleStateImageBehavior = False
        Me.ConnectionList.View = System.Windows.Forms.View.Details
        Me.ConnectionList.VirtualMode = True
        '
        'ColumnHeader22
        '
        resources.ApplyResources(Me.ColumnHeader22, "ColumnHeader22")
        '
        'ColumnHeader24
        '
        resources.ApplyResources(Me.ColumnHeader24, "ColumnHeader24")
        '
        'ColumnHeader25
        '
        resources.ApplyResources(Me.ColumnHeader25, "ColumnHeader25")
        '
        'SmallImageList
        '
        Me.SmallImageList.ImageStream = CType(resources.GetObject("SmallImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.SmallImageList.TransparentColor = System.Drawing.Color.Transparent
        Me.SmallImageList.Images.SetKeyName(0, "network-wired_6046.png")
        Me.SmallImageList.Images.SetKeyName(1, "network-wired_6046_2.png")
        '
        'ToolStrip4
        '
        resources.ApplyResources(Me.ToolStrip4, "ToolStrip4")
        Me.ToolStrip4.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip4.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton15, Me.ToolStripSeparator6, Me.MyProgress, Me.LogsAlert})
        Me.ToolStrip4.Name = "ToolStrip4"
        '
        'ToolStripButton15
        '
        Me.ToolStripButton15.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ToolStripButton15.Image = My.Resources.Resources.refresh_16
        resources.ApplyResources(Me.ToolStripButton15, "ToolStripButton15")
        Me.ToolStripButton15.Name = "ToolStripButton15"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        resources.ApplyResources(Me.ToolStripSeparator6, "ToolStripSeparator6")
        '
        'MyProgress
        '
        Me.MyProgress.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.MyProgress.Name = "MyProgress"
        resources.ApplyResources(Me.MyProgress, "MyProgress")
        '
        'LogsAlert
        '
        Me.LogsAlert.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.LogsAlert.BackgroundImage = My.Resources.Resources.Yellow
        Me.LogsAlert.Name = "LogsAlert"
        resources.ApplyResources(Me.LogsAlert, "LogsAlert")
        '
        'TabPage9
        '
        Me.TabPage9.Controls.Add(Me.ToolStrip5)
        Me.TabPage9.Controls.Add(Me.TabControl1)
        resources.ApplyResources(Me.TabPage9, "TabPage9")
        Me.TabPage9.Name = "TabPage9"
        Me.TabPage9.UseVisualStyleBackColor = True
        '
        'ToolStrip5
        '
        resources.ApplyResources(Me.ToolStrip5, "ToolStrip5")
        Me.ToolStrip5.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip5.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton7, Me.ToolStripSeparator7})
        Me.ToolStrip5.Name = "ToolStrip5"
        '
        'ToolStripButton7
        '
        Me.ToolStripButton7.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ToolStripButton7.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton7.Image = My.Resources.Resources.refresh_16
        resources.ApplyResources(Me.ToolStripButton7, "ToolStripButton7")
        Me.ToolStripButton7.Name = "ToolStripButton7"
        '
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        resources.ApplyResources(Me.ToolStripSeparator7, "ToolStripSeparator7")
        '
        'TabControl1
        '
        resources.ApplyResources(Me.TabControl1, "TabControl1")
        Me.TabControl1.Controls.Add(Me.TabPage10)
        Me.TabControl1.Controls.Add(Me.TabPage11)
        Me.TabControl1.Controls.Add(Me.TabPage12)
        Me.TabControl1.Controls.Add(Me.TabPage13)
        Me.TabControl1.Controls.Add(Me.TabPage14)
        Me.TabControl1.Multiline = True
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        '
        'TabPage10
        '
        Me.TabPage10.Controls.Add(Me.SMSlist)
        resources.ApplyResources(Me.TabPage10, "TabPage10")
        Me.TabPage10.Name = "TabPage10"
        Me.TabPage10.UseVisualStyleBackColor = True
        '
        'SMSlist
        '
        Me.SMSlist.AllowColumnReorder = True
        resources.ApplyResources(Me.SMSlist, "SMSlist")
        Me.SMSlist.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader23, Me.ColumnHeader27, Me.ColumnHeader28, Me.ColumnHeader29})
        Me.SMSlist.FullRowSelect = True
        Me.SMSlist.GridLines = True
        Me.SMSlist.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.SMSlist.HideSelection = False
        Me.SMSlist.Name = "SMSlist"
        Me.SMSlist.ShowGroups = False
        Me.SMSlist.ShowItemToolTips = True
        Me.SMSlist.UseCompatibleStateImageBehavior = False
        Me.SMSlist.View = System.Windows.Forms.View.Details
        Me.SMSlist.VirtualMode = True
        '
        'ColumnHeader23
        '
        resources.ApplyResources(Me.ColumnHeader23, "ColumnHeader23")
        '
        'ColumnHeader27
        '
        resources.ApplyResources(Me.ColumnHeader27, "ColumnHeader27")
        '
        'ColumnHeader28
        '
        resources.ApplyResources(Me.ColumnHeader28, "ColumnHeader28")
        '
        'ColumnHeader29
        '
        resources.ApplyResources(Me.ColumnHeader29, "ColumnHeader29")
        '
        'TabPage11
        '
        Me.TabPage11.Controls.Add(Me.EmailList)
        resources.ApplyResources(Me.TabPage11, "TabPage11")
        Me.TabPage11.Name = "TabPage11"
        Me.TabPage11.UseVisualStyleBackColor = True
        '
        'EmailList
        '
        Me.EmailList.AllowColumnReorder = True
        resources.ApplyResources(Me.EmailList, "EmailList")
        Me.EmailList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader30, Me.ColumnHeader32, Me.ColumnHeader33, Me.ColumnHeader34})
        Me.EmailList.FullRowSelect = True
        Me.EmailList.GridLines = True
        Me.EmailList.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.EmailList.HideSelection = False
        Me.EmailList.Name = "EmailList"
        Me.EmailList.ShowGroups = False
        Me.EmailList.ShowItemToolTips = True
        Me.EmailList.UseCompatibleStateImageBehavior = False
        Me.EmailList.View = System.Windows.Forms.View.Details
        Me.EmailList.VirtualMode = True
        '
        'ColumnHeader30
        '
        resources.ApplyResources(Me.ColumnHeader30, "ColumnHeader30")
        '
        'ColumnHeader32
        '
        resources.ApplyResources(Me.ColumnHeader32, "ColumnHeader32")
        '
        'ColumnHeader33
        '
        resources.ApplyResources(Me.ColumnHeader33, "ColumnHeader33")
        '
        'ColumnHeader34
        '
        resources.ApplyResources(Me.ColumnHeader34, "ColumnHeader34")
        '
        'TabPage12
        '
        Me.TabPage12.Controls.Add(Me.TgList)
        resources.ApplyResources(Me.TabPage12, "TabPage12")
        Me.TabPage12.Name = "TabPage12"
        Me.TabPage12.UseVisualStyleBackColor = True
        '
        'TgList
        '
        Me.TgList.AllowColumnReorder = True
        resources.ApplyResources(Me.TgList, "TgList")
        Me.TgList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader35, Me.ColumnHeader37})
        Me.TgList.FullRowSelect = True
        Me.TgList.GridLines = True
        Me.TgList.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.TgList.HideSelection = False
        Me.TgList.Name = "TgList"
        Me.TgList.ShowGroups = False
        Me.TgList.ShowItemToolTips = True
        Me.TgList.UseCompatibleStateImageBehavior = False
        Me.TgList.View = System.Windows.Forms.View.Details
        Me.TgList.VirtualMode = True
        '
        'ColumnHeader35
        '
        resources.ApplyResources(Me.ColumnHeader35, "ColumnHeader35")
        '
        'ColumnHeader37
        '
        resources.ApplyResources(Me.ColumnHeader37, "ColumnHeader37")
        '
        'TabPage13
        '
        Me.TabPage13.Controls.Add(Me.AgentList)
        resources.ApplyResources(Me.TabPage13, "TabPage13")
        Me.TabPage13.Name = "TabPage13"
        Me.TabPage13.UseVisualStyleBackColor = True
        '
        'AgentList
        '
        Me.AgentList.AllowColumnReorder = True
        resources.ApplyResources(Me.AgentList, "AgentList")
        Me.AgentList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader38, Me.ColumnHeader40})
        Me.AgentList.FullRowSelect = True
        Me.AgentList.GridLines = True
        Me.AgentList.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.AgentList.HideSelection = False
        Me.AgentList.Name = "AgentList"
        Me.AgentList.ShowGroups = False
        Me.AgentList.ShowItemToolTips = True
        Me.AgentList.UseCompatibleStateImageBehavior = False
        Me.AgentList.View = System.Windows.Forms.View.Details
        Me.AgentList.VirtualMode = True
        '
        'ColumnHeader38
        '
        resources.ApplyResources(Me.ColumnHeader38, "ColumnHeader38")
        '
        'ColumnHeader40
        '
        resources.ApplyResources(Me.ColumnHeader40, "ColumnHeader40")
        '
        'TabPage14
        '
        Me.TabPage14.Controls.Add(Me.PushsList)
        resources.ApplyResources(Me.TabPage14, "TabPage14")
        Me.TabPage14.Name = "TabPage14"
        Me.TabPage14.UseVisualStyleBackColor = True
        '
        'PushsList
        '
        Me.PushsList.AllowColumnReorder = True
        resources.ApplyResources(Me.PushsList, "PushsList")
        Me.PushsList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader26, Me.ColumnHeader36, Me.ColumnHeader39})
        Me.PushsList.ContextMenuStrip = Me.ContextMenuStrip1
        Me.PushsList.FullRowSelect = True
        Me.PushsList.GridLines = True
        Me.PushsList.HideSelection = False
        Me.PushsList.Name = "PushsList"
        Me.PushsList.ShowGroups = False
        Me.PushsList.ShowItemToolTips = True
        Me.PushsList.UseCompatibleStateImageBehavior = False
        Me.PushsList.View = System.Windows.Forms.View.Details
        Me.PushsList.VirtualMode = True
        '
        'ColumnHeader26
        '
        resources.ApplyResources(Me.ColumnHeader26, "ColumnHeader26")
        '
        'ColumnHeader36
        '
        resources.ApplyResources(Me.ColumnHeader36, "ColumnHeader36")
        '
        'ColumnHeader39
        '
        resources.ApplyResources(Me.ColumnHeader39, "ColumnHeader39")
        '
        'ContextMenuStrip2
        '
        Me.ContextMenuStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.КопироватьАдресToolStripMenuItem})
        Me.ContextMenuStrip2.Name = "ContextMenuStrip2"
        resources.ApplyResources(Me.ContextMenuStrip2, "ContextMenuStrip2")
        '
        'КопироватьАдресToolStripMenuItem
        '
        resources.ApplyResources(Me.КопироватьАдресToolStripMenuItem, "КопироватьАдресToolStripMenuItem")
        Me.КопироватьАдресToolStripMenuItem.Name = "КопироватьАдресToolStripMenuItem"
        '
        'PersonalGroup
        '
        Me.PersonalGroup.Controls.Add(Me.FilesAndObjects)
        Me.PersonalGroup.Controls.Add(Me.PersonalTabControl)
        resources.ApplyResources(Me.PersonalGroup, "PersonalGroup")
        Me.PersonalGroup.Name = "PersonalGroup"
        Me.PersonalGroup.TabStop = False
        '
        'PersonalCheck
        '
        resources.ApplyResources(Me.PersonalCheck, "PersonalCheck")
        Me.PersonalCheck.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PersonalCheck.Name = "PersonalCheck"
        Me.PersonalCheck.UseVisualStyleBackColor = True
        '
        'ButtonsPanel
        '
        Me.ButtonsPanel.Controls.Add(Me.OkButtonMain)
        Me.ButtonsPanel.Controls.Add(Me.Button7)
        Me.ButtonsPanel.Controls.Add(Me.Button2)
        resources.ApplyResources(Me.ButtonsPanel, "ButtonsPanel")
        Me.ButtonsPanel.Name = "ButtonsPanel"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.WAN_InterfacesLabel)
        Me.GroupBox3.Controls.Add(Me.InterfacesLabel)
        Me.GroupBox3.Controls.Add(Me.WAN_Interfaces)
        Me.GroupBox3.Controls.Add(Me.Label58)
        Me.GroupBox3.Controls.Add(Me.Interfaces)
        Me.GroupBox3.Controls.Add(Me.Label16)
        resources.ApplyResources(Me.GroupBox3, "GroupBox3")
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.TabStop = False
        '
        'WAN_InterfacesLabel
        '
        resources.ApplyResources(Me.WAN_InterfacesLabel, "WAN_InterfacesLabel")
        Me.WAN_InterfacesLabel.Name = "WAN_InterfacesLabel"
        Me.WAN_InterfacesLabel.TabStop = True
        '
        'InterfacesLabel
        '
        resources.ApplyResources(Me.InterfacesLabel, "InterfacesLabel")
        Me.InterfacesLabel.Name = "InterfacesLabel"
        Me.InterfacesLabel.TabStop = True
        '
        'Label58
        '
        resources.ApplyResources(Me.Label58, "Label58")
        Me.Label58.Name = "Label58"
        '
        'MainPanel
        '
        Me.MainPanel.Controls.Add(Me.GroupBox2)
        Me.MainPanel.Controls.Add(Me.OnOff)
        Me.MainPanel.Controls.Add(Me.ShowAddFields)
        Me.MainPanel.Controls.Add(Me.Locked)
        Me.MainPanel.Controls.Add(Me.RecentlyEditedPanel)
        Me.MainPanel.Controls.Add(Me.UserFrame)
        Me.MainPanel.Controls.Add(Me.PersonalCheck)
        Me.MainPanel.Controls.Add(Me.DialInGroupBox)
        Me.MainPanel.Controls.Add(Me.GroupBox3)
        Me.MainPanel.Controls.Add(Me.PersonalGroup)
        Me.MainPanel.Controls.Add(Me.TimeGroup)
        resources.ApplyResources(Me.MainPanel, "MainPanel")
        Me.MainPanel.Name = "MainPanel"
        '
        'ShowAddFields
        '
        resources.ApplyResources(Me.ShowAddFields, "ShowAddFields")
        Me.ShowAddFields.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ShowAddFields.Name = "ShowAddFields"
        Me.ShowAddFields.UseVisualStyleBackColor = True
        '
        'RecentlyEditedPanel
        '
        Me.RecentlyEditedPanel.Controls.Add(Me.RecentlyEditedLabel)
        Me.RecentlyEditedPanel.ForeColor = System.Drawing.Color.Red
        resources.ApplyResources(Me.RecentlyEditedPanel, "RecentlyEditedPanel")
        Me.RecentlyEditedPanel.Name = "RecentlyEditedPanel"
        '
        'RecentlyEditedLabel
        '
        resources.ApplyResources(Me.RecentlyEditedLabel, "RecentlyEditedLabel")
        Me.RecentlyEditedLabel.Name = "RecentlyEditedLabel"
        '
        'ContextMenuStrip3
        '
        Me.ContextMenuStrip3.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ОткрытьToolStripMenuItem, Me.ToolStripMenuItem4, Me.СкачатьToolStripMenuItem, Me.ToolStripMenuItem3, Me.УдалитьФайлToolStripMenuItem})
        Me.ContextMenuStrip3.Name = "ContextMenuStrip3"
        resources.ApplyResources(Me.ContextMenuStrip3, "ContextMenuStrip3")
        '
        'ОткрытьToolStripMenuItem
        '
        resources.ApplyResources(Me.ОткрытьToolStripMenuItem, "ОткрытьToolStripMenuItem")
        Me.ОткрытьToolStripMenuItem.Name = "ОткрытьToolStripMenuItem"
        '
        'ToolStripMenuItem4
        '
        Me.ToolStripMenuItem4.Name = "ToolStripMenuItem4"
        resources.ApplyResources(Me.ToolStripMenuItem4, "ToolStripMenuItem4")
        '
        'СкачатьToolStripMenuItem
        '
        resources.ApplyResources(Me.СкачатьToolStripMenuItem, "СкачатьToolStripMenuItem")
        Me.СкачатьToolStripMenuItem.Name = "СкачатьToolStripMenuItem"
        '
        'ToolStripMenuItem3
        '
        Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
        resources.ApplyResources(Me.ToolStripMenuItem3, "ToolStripMenuItem3")
        '
        'УдалитьФайлToolStripMenuItem
        '
        resources.ApplyResources(Me.УдалитьФайлToolStripMenuItem, "УдалитьФайлToolStripMenuItem")
        Me.УдалитьФайлToolStripMenuItem.Name = "УдалитьФайлToolStripMenuItem"
        '
        'ContextMenuStrip4
        '
        Me.ContextMenuStrip4.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem5, Me.ToolStripMenuItem6, Me.ToolStripMenuItem7})
        Me.ContextMenuStrip4.Name = "ContextMenuStrip3"
        resources.ApplyResources(Me.ContextMenuStrip4, "ContextMenuStrip4")
        '
        'ToolStripMenuItem5
        '
        resources.ApplyResources(Me.ToolStripMenuItem5, "ToolStripMenuItem5")
        Me.ToolStripMenuItem5.Name = "ToolStripMenuItem5"
        '
        'ToolStripMenuItem6
        '
        Me.ToolStripMenuItem6.Name = "ToolStripMenuItem6"
        resources.ApplyResources(Me.ToolStripMenuItem6, "ToolStripMenuItem6")
        '
        'ToolStripMenuItem7
        '
        resources.ApplyResources(Me.ToolStripMenuItem7, "ToolStripMenuItem7")
        Me.ToolStripMenuItem7.Name = "ToolStripMenuItem7"
        '
        'ToolTip2
        '
        Me.ToolTip2.AutoPopDelay = 25000
        Me.ToolTip2.InitialDelay = 500
        Me.ToolTip2.IsBalloon = True
        Me.ToolTip2.ReshowDelay = 100
        '
        'Timer2
        '
        Me.Timer2.Interval = 10
        '
        'Timer3
        '
        Me.Timer3.Enabled = True
        Me.Timer3.Interval = 1700
        '
        'AddUsr
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.Button2
        Me.Controls.Add(Me.ButtonsPanel)
        Me.Controls.Add(Me.MainPanel)
        Me.Controls.Add(Me.UsrLbl)
        Me.Controls.Add(Me.Label29)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AddUsr"
        Me.IP_CommentContext.ResumeLayout(False)
        Me.UserFrame.ResumeLayout(False)
        Me.UserFrame.PerformLayout()
        Me.CallerIDPanel.ResumeLayout(False)
        Me.Panel9.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ManyUsersLimsPanel.ResumeLayout(False)
        Me.LimitsPanel.ResumeLayout(False)
        Me.LimitsPanel.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.ManyUsersDatesPanel.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        Me.Panel4.PerformLayout()
        Me.LimitsPanel3.ResumeLayout(False)
        Me.Panel5.ResumeLayout(False)
        Me.LimitsPanel2.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.DatesPanel.ResumeLayout(False)
        Me.DatesPanel.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.OnlinePanel.ResumeLayout(False)
        Me.TimeContext.ResumeLayout(False)
        Me.TimeGroup.ResumeLayout(False)
        Me.TimeGroup.PerformLayout()
        CType(Me.ClearFilter2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.FieldsToolStrip.ResumeLayout(False)
        Me.FieldsToolStrip.PerformLayout()
        Me.FieldsContext.ResumeLayout(False)
        Me.GroupsTimeLimitsPanel.ResumeLayout(False)
        Me.ManyUsersTimeLimsPanel.ResumeLayout(False)
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.DialInGroupBox.ResumeLayout(False)
        Me.DialInGroupBox.PerformLayout()
        Me.PersonalTabControl.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.TabPage4.ResumeLayout(False)
        Me.TabPage4.PerformLayout()
        Me.ToolStrip2.ResumeLayout(False)
        Me.ToolStrip2.PerformLayout()
        Me.StockContext.ResumeLayout(False)
        Me.TabPage5.ResumeLayout(False)
        Me.TabPage5.PerformLayout()
        Me.ToolStrip9.ResumeLayout(False)
        Me.ToolStrip9.PerformLayout()
        Me.TicketsContext.ResumeLayout(False)
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage3.PerformLayout()
        Me.ToolStrip3.ResumeLayout(False)
        Me.ToolStrip3.PerformLayout()
        Me.TabPage6.ResumeLayout(False)
        Me.TabPage8.ResumeLayout(False)
        Me.TabPage8.PerformLayout()
        Me.TabPage7.ResumeLayout(False)
        Me.ToolStrip4.ResumeLayout(False)
        Me.ToolStrip4.PerformLayout()
        Me.TabPage9.ResumeLayout(False)
        Me.TabPage9.PerformLayout()
        Me.ToolStrip5.ResumeLayout(False)
        Me.ToolStrip5.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage10.ResumeLayout(False)
        Me.TabPage11.ResumeLayout(False)
        Me.TabPage12.ResumeLayout(False)
        Me.TabPage13.ResumeLayout(False)
        Me.TabPage14.ResumeLayout(False)
        Me.ContextMenuStrip2.ResumeLayout(False)
        Me.PersonalGroup.ResumeLayout(False)
        Me.ButtonsPanel.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.MainPanel.ResumeLayout(False)
        Me.MainPanel.PerformLayout()
        Me.RecentlyEditedPanel.ResumeLayout(False)
        Me.ContextMenuStrip3.ResumeLayout(False)
        Me.ContextMenuStrip4.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
