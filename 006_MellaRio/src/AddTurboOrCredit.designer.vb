Partial Class AddTurboOrCredit
    Inherits System.Windows.Forms.Form

    'NOTE: Для работы конструктора форм Windows Forms требуется следующая процедура
    'Для ее изменения используйте конструктор форм Windows Form.  
    'Не изменяйте ее в редакторе исходного кода.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AddTurboOrCredit))
        Me.CButton = New System.Windows.Forms.Button()
        Me.OkButtonMain = New System.Windows.Forms.Button()
        Me.NameText = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TypeText = New System.Windows.Forms.ComboBox()
        Me.TurboPanel = New System.Windows.Forms.Panel()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.PayTime4 = New System.Windows.Forms.ComboBox()
        Me.TelnetBox4 = New System.Windows.Forms.GroupBox()
        Me.Label82 = New System.Windows.Forms.Label()
        Me.OffCommands4 = New System.Windows.Forms.TextBox()
        Me.Label83 = New System.Windows.Forms.Label()
        Me.OnCommands4 = New System.Windows.Forms.TextBox()
        Me.Label84 = New System.Windows.Forms.Label()
        Me.Button5 = New System.Windows.Forms.Button()
        Me.TelnetConnectionsList4 = New System.Windows.Forms.ComboBox()
        Me.Label85 = New System.Windows.Forms.Label()
        Me.Label86 = New System.Windows.Forms.Label()
        Me.UseTelnet4 = New System.Windows.Forms.CheckBox()
        Me.UseScript4 = New System.Windows.Forms.CheckBox()
        Me.ScriptBox4 = New System.Windows.Forms.GroupBox()
        Me.Label87 = New System.Windows.Forms.Label()
        Me.Label106 = New System.Windows.Forms.Label()
        Me.ScriptsList4_2 = New System.Windows.Forms.ComboBox()
        Me.Label88 = New System.Windows.Forms.Label()
        Me.Button6 = New System.Windows.Forms.Button()
        Me.ScriptsList4_1 = New System.Windows.Forms.ComboBox()
        Me.Label89 = New System.Windows.Forms.Label()
        Me.TurboProzTx = New System.Windows.Forms.TextBox()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.TurboOnOff = New System.Windows.Forms.CheckBox()
        Me.TurboType = New System.Windows.Forms.ComboBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.TurboPause = New System.Windows.Forms.TextBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.CurrencyLBL4 = New System.Windows.Forms.Label()
        Me.TurboCost = New System.Windows.Forms.TextBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.TurboProz = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.TurboLen = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.DelayedPayPanel = New System.Windows.Forms.Panel()
        Me.DelayedFeeLenAsTariffFee = New System.Windows.Forms.CheckBox()
        Me.TelnetBox3 = New System.Windows.Forms.GroupBox()
        Me.Label74 = New System.Windows.Forms.Label()
        Me.OffCommands3 = New System.Windows.Forms.TextBox()
        Me.Label75 = New System.Windows.Forms.Label()
        Me.OnCommands3 = New System.Windows.Forms.TextBox()
        Me.Label76 = New System.Windows.Forms.Label()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.TelnetConnectionsList3 = New System.Windows.Forms.ComboBox()
        Me.Label77 = New System.Windows.Forms.Label()
        Me.Label78 = New System.Windows.Forms.Label()
        Me.UseTelnet3 = New System.Windows.Forms.CheckBox()
        Me.UseScript3 = New System.Windows.Forms.CheckBox()
        Me.ScriptBox3 = New System.Windows.Forms.GroupBox()
        Me.Label79 = New System.Windows.Forms.Label()
        Me.Label105 = New System.Windows.Forms.Label()
        Me.ScriptsList3_2 = New System.Windows.Forms.ComboBox()
        Me.Label80 = New System.Windows.Forms.Label()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.ScriptsList3_1 = New System.Windows.Forms.ComboBox()
        Me.Label81 = New System.Windows.Forms.Label()
        Me.AutoEndIfClientStoped = New System.Windows.Forms.CheckBox()
        Me.FastReturn_NoFee_Size = New System.Windows.Forms.TextBox()
        Me.FastReturn_NoFee = New System.Windows.Forms.CheckBox()
        Me.IfPayLarger = New System.Windows.Forms.CheckBox()
        Me.DelayedFeeOnOff = New System.Windows.Forms.CheckBox()
        Me.AutoFinish = New System.Windows.Forms.CheckBox()
        Me.DelayedFeeOnlyOnInMonth = New System.Windows.Forms.CheckBox()
        Me.CurrencuName = New System.Windows.Forms.Label()
        Me.Label48 = New System.Windows.Forms.Label()
        Me.DelayedFeeCost = New System.Windows.Forms.TextBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.DynamicSumPanel = New System.Windows.Forms.Panel()
        Me.UseCreditLimit = New System.Windows.Forms.CheckBox()
        Me.MinBalPanel = New System.Windows.Forms.Panel()
        Me.CurrencuName7 = New System.Windows.Forms.Label()
        Me.CashFromDaysMin = New System.Windows.Forms.TextBox()
        Me.Label34 = New System.Windows.Forms.Label()
        Me.AsTarifCost = New System.Windows.Forms.CheckBox()
        Me.StaticSumPanel = New System.Windows.Forms.Panel()
        Me.CurrencuName2 = New System.Windows.Forms.Label()
        Me.DelayedFeeAddMoney = New System.Windows.Forms.TextBox()
        Me.DelayedFeeAddDays = New System.Windows.Forms.TextBox()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.CashFromDays = New System.Windows.Forms.CheckBox()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.DelayedFeeLen = New System.Windows.Forms.TextBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.PersButton = New System.Windows.Forms.Button()
        Me.ChangeServiceTerms = New System.Windows.Forms.TextBox()
        Me.DayOrMonth2 = New System.Windows.Forms.ComboBox()
        Me.EmailTarifs3 = New System.Windows.Forms.Button()
        Me.RootService = New System.Windows.Forms.ComboBox()
        Me.Button7 = New System.Windows.Forms.Button()
        Me.FeeAfterNpays = New System.Windows.Forms.TextBox()
        Me.OnetimePaymentType = New System.Windows.Forms.ComboBox()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.StartCost = New System.Windows.Forms.TextBox()
        Me.NewGUID = New System.Windows.Forms.TextBox()
        Me.PaySize2 = New System.Windows.Forms.TextBox()
        Me.DisableAfterPeriod = New System.Windows.Forms.CheckBox()
        Me.MaxStartsPerYear5 = New System.Windows.Forms.TextBox()
        Me.Label35 = New System.Windows.Forms.Label()
        Me.AddressList = New System.Windows.Forms.CheckBox()
        Me.SMS_AddressList = New System.Windows.Forms.CheckBox()
        Me.Email_AddressList = New System.Windows.Forms.CheckBox()
        Me.BlockWithClient = New System.Windows.Forms.CheckBox()
        Me.FriendlySpeedProz = New System.Windows.Forms.TextBox()
        Me.FriendlyAccessMaxStartCount = New System.Windows.Forms.TextBox()
        Me.UseFriendlyInformer = New System.Windows.Forms.CheckBox()
        Me.FriendlyList = New System.Windows.Forms.ComboBox()
        Me.SMSInformCost2 = New System.Windows.Forms.TextBox()
        Me.SMSafterStop = New System.Windows.Forms.CheckBox()
        Me.SMSafterStop6 = New System.Windows.Forms.CheckBox()
        Me.LanguageButton = New System.Windows.Forms.Button()
        Me.PaySizeFromTrafficSize = New System.Windows.Forms.TextBox()
        Me.PaySizeFromTrafficStep = New System.Windows.Forms.TextBox()
        Me.PaySizeFromTrafficMin = New System.Windows.Forms.TextBox()
        Me.PaySizeFromTrafficMax = New System.Windows.Forms.TextBox()
        Me.Button12 = New System.Windows.Forms.Button()
        Me.Button14 = New System.Windows.Forms.Button()
        Me.AddBonusTrafficRx = New System.Windows.Forms.TextBox()
        Me.AddBonusTrafficTx = New System.Windows.Forms.TextBox()
        Me.PartPayAfterDays = New System.Windows.Forms.TextBox()
        Me.PartPayType2 = New System.Windows.Forms.RadioButton()
        Me.PayBeforeTariff = New System.Windows.Forms.CheckBox()
        Me.Button16 = New System.Windows.Forms.Button()
        Me.NameLNG_FRM = New System.Windows.Forms.TextBox()
        Me.GetoutAfterPeriod2 = New System.Windows.Forms.TextBox()
        Me.PaysLimit = New System.Windows.Forms.TextBox()
        Me.ServicePanel = New System.Windows.Forms.Panel()
        Me.Panel11 = New System.Windows.Forms.Panel()
        Me.UseRADIUS = New System.Windows.Forms.CheckBox()
        Me.RADIUS_Box = New System.Windows.Forms.GroupBox()
        Me.ToolStrip4 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButton10 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton11 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton12 = New System.Windows.Forms.ToolStripButton()
        Me.RADIUS_Attributes_List = New System.Windows.Forms.ListView()
        Me.ColumnHeader5 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader8 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader9 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ContextMenuStrip3 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripMenuItem5 = New System.Windows.Forms.ToolStripMenuItem()
        Me.OneStartPerClinet = New System.Windows.Forms.CheckBox()
        Me.InfoLabel = New System.Windows.Forms.Label()
        Me.SMSafterStopMessageGateway = New System.Windows.Forms.ComboBox()
        Me.SMSTarifs = New System.Windows.Forms.Button()
        Me.Label125 = New System.Windows.Forms.Label()
        Me.UseScript = New System.Windows.Forms.CheckBox()
        Me.Button11 = New System.Windows.Forms.Button()
        Me.TelnetBox = New System.Windows.Forms.GroupBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.OffCommands = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.OnCommands = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TelnetConnectionsList = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.DisableOnStopClient = New System.Windows.Forms.CheckBox()
        Me.SetInterfaceIP = New System.Windows.Forms.CheckBox()
        Me.UseTelnet = New System.Windows.Forms.CheckBox()
        Me.InfoLabel3 = New System.Windows.Forms.Label()
        Me.ScriptBox = New System.Windows.Forms.GroupBox()
        Me.Label103 = New System.Windows.Forms.Label()
        Me.Label104 = New System.Windows.Forms.Label()
        Me.ScriptsList2 = New System.Windows.Forms.ComboBox()
        Me.Label68 = New System.Windows.Forms.Label()
        Me.AddScript2 = New System.Windows.Forms.Button()
        Me.ScriptsList1 = New System.Windows.Forms.ComboBox()
        Me.Label67 = New System.Windows.Forms.Label()
        Me.InfoLabel2 = New System.Windows.Forms.Label()
        Me.Label72 = New System.Windows.Forms.Label()
        Me.DisableIfNoMoney = New System.Windows.Forms.CheckBox()
        Me.RootService2 = New System.Windows.Forms.LinkLabel()
        Me.CanOnlyDisable = New System.Windows.Forms.CheckBox()
        Me.AfterDisablePrintToLog = New System.Windows.Forms.CheckBox()
        Me.UsePools = New System.Windows.Forms.CheckBox()
        Me.Button10 = New System.Windows.Forms.Button()
        Me.PoolsBox = New System.Windows.Forms.GroupBox()
        Me.PoolCombo2 = New System.Windows.Forms.ComboBox()
        Me.Label38 = New System.Windows.Forms.Label()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.PoolCombo = New System.Windows.Forms.ComboBox()
        Me.Label40 = New System.Windows.Forms.Label()
        Me.Panel15 = New System.Windows.Forms.Panel()
        Me.UseAddBonusTraffic = New System.Windows.Forms.CheckBox()
        Me.Panel14 = New System.Windows.Forms.Panel()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.Label134 = New System.Windows.Forms.Label()
        Me.Label131 = New System.Windows.Forms.Label()
        Me.Label135 = New System.Windows.Forms.Label()
        Me.Label138 = New System.Windows.Forms.Label()
        Me.PaySizeFromTrafficPanel = New System.Windows.Forms.Panel()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.Label139 = New System.Windows.Forms.Label()
        Me.Label145 = New System.Windows.Forms.Label()
        Me.Label128 = New System.Windows.Forms.Label()
        Me.PaySizeFromTrafficField = New System.Windows.Forms.ComboBox()
        Me.Label144 = New System.Windows.Forms.Label()
        Me.Label129 = New System.Windows.Forms.Label()
        Me.PaySizeFromTrafficType = New System.Windows.Forms.ComboBox()
        Me.Label130 = New System.Windows.Forms.Label()
        Me.Label142 = New System.Windows.Forms.Label()
        Me.Label141 = New System.Windows.Forms.Label()
        Me.Label143 = New System.Windows.Forms.Label()
        Me.Label140 = New System.Windows.Forms.Label()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.PartPayPanel = New System.Windows.Forms.GroupBox()
        Me.PartPayType1 = New System.Windows.Forms.RadioButton()
        Me.PayIfUserBlocked = New System.Windows.Forms.ComboBox()
        Me.Label137 = New System.Windows.Forms.Label()
        Me.PaySizeFromTraffic = New System.Windows.Forms.CheckBox()
        Me.AutoRecalculate = New System.Windows.Forms.CheckBox()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.Label98 = New System.Windows.Forms.Label()
        Me.Label99 = New System.Windows.Forms.Label()
        Me.PayIfClientStoped = New System.Windows.Forms.CheckBox()
        Me.PartFee = New System.Windows.Forms.CheckBox()
        Me.Label51 = New System.Windows.Forms.Label()
        Me.Label39 = New System.Windows.Forms.Label()
        Me.Label42 = New System.Windows.Forms.Label()
        Me.CurrencuName8 = New System.Windows.Forms.Label()
        Me.StopCost = New System.Windows.Forms.TextBox()
        Me.Label47 = New System.Windows.Forms.Label()
        Me.TV_Panel = New System.Windows.Forms.Panel()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.PayTime = New System.Windows.Forms.ComboBox()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.Panel9 = New System.Windows.Forms.Panel()
        Me.Label73 = New System.Windows.Forms.Label()
        Me.Label100 = New System.Windows.Forms.Label()
        Me.SelectDatePanel = New System.Windows.Forms.Panel()
        Me.MonthCalendar1 = New System.Windows.Forms.MonthCalendar()
        Me.Panel10 = New System.Windows.Forms.Panel()
        Me.MM = New System.Windows.Forms.ComboBox()
        Me.HH = New System.Windows.Forms.ComboBox()
        Me.Label101 = New System.Windows.Forms.Label()
        Me.Label102 = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label55 = New System.Windows.Forms.Label()
        Me.ServiceFeeDate = New System.Windows.Forms.TextBox()
        Me.Label56 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Label54 = New System.Windows.Forms.Label()
        Me.Comment2 = New System.Windows.Forms.TextBox()
        Me.Label52 = New System.Windows.Forms.Label()
        Me.CurrencuName6 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.OnOff = New System.Windows.Forms.CheckBox()
        Me.PayAfterDay = New System.Windows.Forms.ComboBox()
        Me.CurrencuName5 = New System.Windows.Forms.Label()
        Me.PaySize = New System.Windows.Forms.TextBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.MinReservingDays = New System.Windows.Forms.TextBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.CurrLBL = New System.Windows.Forms.Label()
        Me.ReservingCost = New System.Windows.Forms.TextBox()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.MaxReservingDays = New System.Windows.Forms.TextBox()
        Me.ReservingPanel = New System.Windows.Forms.Panel()
        Me.Comment7 = New System.Windows.Forms.TextBox()
        Me.Label136 = New System.Windows.Forms.Label()
        Me.Label41 = New System.Windows.Forms.Label()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.ReservOption3 = New System.Windows.Forms.RadioButton()
        Me.ReservOption2 = New System.Windows.Forms.RadioButton()
        Me.ReservOption1 = New System.Windows.Forms.RadioButton()
        Me.CurrLBL3 = New System.Windows.Forms.Label()
        Me.StartIfBlocked = New System.Windows.Forms.CheckBox()
        Me.Label44 = New System.Windows.Forms.Label()
        Me.PoolsBox2 = New System.Windows.Forms.GroupBox()
        Me.PoolCombo2_2 = New System.Windows.Forms.ComboBox()
        Me.Label36 = New System.Windows.Forms.Label()
        Me.Button9 = New System.Windows.Forms.Button()
        Me.PoolCombo2_0 = New System.Windows.Forms.ComboBox()
        Me.Label37 = New System.Windows.Forms.Label()
        Me.UsePools2 = New System.Windows.Forms.CheckBox()
        Me.TelnetBox5 = New System.Windows.Forms.GroupBox()
        Me.Label90 = New System.Windows.Forms.Label()
        Me.OffCommands5 = New System.Windows.Forms.TextBox()
        Me.Label91 = New System.Windows.Forms.Label()
        Me.OnCommands5 = New System.Windows.Forms.TextBox()
        Me.Label92 = New System.Windows.Forms.Label()
        Me.TelnetConnectionsList5 = New System.Windows.Forms.ComboBox()
        Me.Label93 = New System.Windows.Forms.Label()
        Me.Label94 = New System.Windows.Forms.Label()
        Me.UseTelnet5 = New System.Windows.Forms.CheckBox()
        Me.UseScript5 = New System.Windows.Forms.CheckBox()
        Me.ScriptBox5 = New System.Windows.Forms.GroupBox()
        Me.Label43 = New System.Windows.Forms.Label()
        Me.Label95 = New System.Windows.Forms.Label()
        Me.ScriptsList5_2 = New System.Windows.Forms.ComboBox()
        Me.Label96 = New System.Windows.Forms.Label()
        Me.Button8 = New System.Windows.Forms.Button()
        Me.ScriptsList5_1 = New System.Windows.Forms.ComboBox()
        Me.Label97 = New System.Windows.Forms.Label()
        Me.ReservingOnOff = New System.Windows.Forms.CheckBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.SMSPanel = New System.Windows.Forms.Panel()
        Me.Label147 = New System.Windows.Forms.Label()
        Me.ParentTelegramCard = New System.Windows.Forms.ComboBox()
        Me.Label146 = New System.Windows.Forms.Label()
        Me.ParentSMSCard = New System.Windows.Forms.ComboBox()
        Me.Label123 = New System.Windows.Forms.Label()
        Me.Label124 = New System.Windows.Forms.Label()
        Me.SMS_DisableIfNoMoney = New System.Windows.Forms.CheckBox()
        Me.SMS_CanOnlyDisable = New System.Windows.Forms.CheckBox()
        Me.Label45 = New System.Windows.Forms.Label()
        Me.SMSInformStopCost = New System.Windows.Forms.TextBox()
        Me.Label53 = New System.Windows.Forms.Label()
        Me.PayIfClientStoped2 = New System.Windows.Forms.CheckBox()
        Me.AutoRecalculate2 = New System.Windows.Forms.CheckBox()
        Me.PartFee2 = New System.Windows.Forms.CheckBox()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.PayTime2 = New System.Windows.Forms.ComboBox()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.Label59 = New System.Windows.Forms.Label()
        Me.Label58 = New System.Windows.Forms.Label()
        Me.ServiceFeeDate0 = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Comment3 = New System.Windows.Forms.TextBox()
        Me.Label70 = New System.Windows.Forms.Label()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.DayOrMonth0 = New System.Windows.Forms.ComboBox()
        Me.Label57 = New System.Windows.Forms.Label()
        Me.Label46 = New System.Windows.Forms.Label()
        Me.SMSInformPayAfterDay = New System.Windows.Forms.ComboBox()
        Me.Label49 = New System.Windows.Forms.Label()
        Me.SMSInformStartCost = New System.Windows.Forms.TextBox()
        Me.Label50 = New System.Windows.Forms.Label()
        Me.SMSTarifs3 = New System.Windows.Forms.Button()
        Me.SMSInformOnOff = New System.Windows.Forms.CheckBox()
        Me.SMSInformCost = New System.Windows.Forms.TextBox()
        Me.CurrLBL2 = New System.Windows.Forms.Label()
        Me.EmailPanel = New System.Windows.Forms.Panel()
        Me.Email_DisableIfNoMoney = New System.Windows.Forms.CheckBox()
        Me.Email_CanOnlyDisable = New System.Windows.Forms.CheckBox()
        Me.Panel8 = New System.Windows.Forms.Panel()
        Me.Label61 = New System.Windows.Forms.Label()
        Me.ServiceFeeDate3 = New System.Windows.Forms.TextBox()
        Me.Label62 = New System.Windows.Forms.Label()
        Me.Label64 = New System.Windows.Forms.Label()
        Me.EmailInformStopCost = New System.Windows.Forms.TextBox()
        Me.Label107 = New System.Windows.Forms.Label()
        Me.PayIfClientStoped3 = New System.Windows.Forms.CheckBox()
        Me.AutoRecalculate3 = New System.Windows.Forms.CheckBox()
        Me.PartFee3 = New System.Windows.Forms.CheckBox()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.PayTime3 = New System.Windows.Forms.ComboBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Comment4 = New System.Windows.Forms.TextBox()
        Me.Label71 = New System.Windows.Forms.Label()
        Me.EmailConfig = New System.Windows.Forms.Button()
        Me.Panel7 = New System.Windows.Forms.Panel()
        Me.DayOrMonth3 = New System.Windows.Forms.ComboBox()
        Me.Label60 = New System.Windows.Forms.Label()
        Me.Label63 = New System.Windows.Forms.Label()
        Me.EmailInformPayAfterDay = New System.Windows.Forms.ComboBox()
        Me.Label65 = New System.Windows.Forms.Label()
        Me.EmailInformStartCost = New System.Windows.Forms.TextBox()
        Me.Label66 = New System.Windows.Forms.Label()
        Me.EmailInformOnOff = New System.Windows.Forms.CheckBox()
        Me.EmailInformCost = New System.Windows.Forms.TextBox()
        Me.Label69 = New System.Windows.Forms.Label()
        Me.MainPanel = New System.Windows.Forms.Panel()
        Me.Label127 = New System.Windows.Forms.Label()
        Me.FriendlyAccessPanel = New System.Windows.Forms.Panel()
        Me.TelnetBox6 = New System.Windows.Forms.GroupBox()
        Me.Label148 = New System.Windows.Forms.Label()
        Me.OffCommands6 = New System.Windows.Forms.TextBox()
        Me.Label149 = New System.Windows.Forms.Label()
        Me.OnCommands6 = New System.Windows.Forms.TextBox()
        Me.Label150 = New System.Windows.Forms.Label()
        Me.TelnetConnectionsList6 = New System.Windows.Forms.ComboBox()
        Me.Label151 = New System.Windows.Forms.Label()
        Me.Label152 = New System.Windows.Forms.Label()
        Me.UseTelnet6 = New System.Windows.Forms.CheckBox()
        Me.UseScript6 = New System.Windows.Forms.CheckBox()
        Me.ScriptBox6 = New System.Windows.Forms.GroupBox()
        Me.Label153 = New System.Windows.Forms.Label()
        Me.Label154 = New System.Windows.Forms.Label()
        Me.ScriptsList6_2 = New System.Windows.Forms.ComboBox()
        Me.Label155 = New System.Windows.Forms.Label()
        Me.Button17 = New System.Windows.Forms.Button()
        Me.ScriptsList6_1 = New System.Windows.Forms.ComboBox()
        Me.Label156 = New System.Windows.Forms.Label()
        Me.FriendlyAccessLength = New System.Windows.Forms.TextBox()
        Me.Label120 = New System.Windows.Forms.Label()
        Me.Label121 = New System.Windows.Forms.Label()
        Me.Label122 = New System.Windows.Forms.Label()
        Me.Label133 = New System.Windows.Forms.Label()
        Me.CreditSpeedType = New System.Windows.Forms.ComboBox()
        Me.Label132 = New System.Windows.Forms.Label()
        Me.Comment6 = New System.Windows.Forms.TextBox()
        Me.Label126 = New System.Windows.Forms.Label()
        Me.FriendlyAccessOnOff = New System.Windows.Forms.CheckBox()
        Me.Label119 = New System.Windows.Forms.Label()
        Me.AdsCost = New System.Windows.Forms.TextBox()
        Me.AdsOnOff = New System.Windows.Forms.CheckBox()
        Me.Label118 = New System.Windows.Forms.Label()
        Me.AdsStartCost = New System.Windows.Forms.TextBox()
        Me.Label117 = New System.Windows.Forms.Label()
        Me.PayAfterDay5 = New System.Windows.Forms.ComboBox()
        Me.Label116 = New System.Windows.Forms.Label()
        Me.Panel13 = New System.Windows.Forms.Panel()
        Me.DayOrMonth5 = New System.Windows.Forms.ComboBox()
        Me.Label115 = New System.Windows.Forms.Label()
        Me.Label114 = New System.Windows.Forms.Label()
        Me.Comment5 = New System.Windows.Forms.TextBox()
        Me.Label113 = New System.Windows.Forms.Label()
        Me.Panel12 = New System.Windows.Forms.Panel()
        Me.Label111 = New System.Windows.Forms.Label()
        Me.ServiceFeeDate5 = New System.Windows.Forms.TextBox()
        Me.Label112 = New System.Windows.Forms.Label()
        Me.PayTime5 = New System.Windows.Forms.ComboBox()
        Me.Label110 = New System.Windows.Forms.Label()
        Me.PartFee5 = New System.Windows.Forms.CheckBox()
        Me.AutoRecalculate5 = New System.Windows.Forms.CheckBox()
        Me.PayIfClientStoped5 = New System.Windows.Forms.CheckBox()
        Me.Label109 = New System.Windows.Forms.Label()
        Me.AdsStopCost = New System.Windows.Forms.TextBox()
        Me.Label108 = New System.Windows.Forms.Label()
        Me.Ads_CanOnlyDisable = New System.Windows.Forms.CheckBox()
        Me.AdsTarifs4 = New System.Windows.Forms.Button()
        Me.Button15 = New System.Windows.Forms.Button()
        Me.Ads_DisableIfNoMoney = New System.Windows.Forms.CheckBox()
        Me.Button13 = New System.Windows.Forms.Button()
        Me.AdsPanel = New System.Windows.Forms.Panel()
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
        Me.TurboPanel.SuspendLayout()
        Me.TelnetBox4.SuspendLayout()
        Me.ScriptBox4.SuspendLayout()
        Me.DelayedPayPanel.SuspendLayout()
        Me.TelnetBox3.SuspendLayout()
        Me.ScriptBox3.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.DynamicSumPanel.SuspendLayout()
        Me.MinBalPanel.SuspendLayout()
        Me.StaticSumPanel.SuspendLayout()
        Me.ServicePanel.SuspendLayout()
        Me.Panel11.SuspendLayout()
        Me.RADIUS_Box.SuspendLayout()
        Me.ToolStrip4.SuspendLayout()
        Me.ContextMenuStrip3.SuspendLayout()
        Me.TelnetBox.SuspendLayout()
        Me.ScriptBox.SuspendLayout()
        Me.PoolsBox.SuspendLayout()
        Me.Panel15.SuspendLayout()
        Me.Panel14.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.PaySizeFromTrafficPanel.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.PartPayPanel.SuspendLayout()
        Me.TV_Panel.SuspendLayout()
        Me.Panel6.SuspendLayout()
        Me.Panel9.SuspendLayout()
        Me.SelectDatePanel.SuspendLayout()
        Me.Panel10.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.ReservingPanel.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.PoolsBox2.SuspendLayout()
        Me.TelnetBox5.SuspendLayout()
        Me.ScriptBox5.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SMSPanel.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.EmailPanel.SuspendLayout()
        Me.Panel8.SuspendLayout()
        Me.Panel7.SuspendLayout()
        Me.MainPanel.SuspendLayout()
        Me.FriendlyAccessPanel.SuspendLayout()
        Me.TelnetBox6.SuspendLayout()
        Me.ScriptBox6.SuspendLayout()
        Me.Panel13.SuspendLayout()
        Me.Panel12.SuspendLayout()
        Me.AdsPanel.SuspendLayout()
        Me.LanguageContext.SuspendLayout()
        Me.SuspendLayout()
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
        'OkButtonMain
        '
        resources.ApplyResources(Me.OkButtonMain, "OkButtonMain")
        Me.OkButtonMain.Cursor = System.Windows.Forms.Cursors.Hand
        Me.OkButtonMain.Name = "OkButtonMain"
        Me.ToolTip1.SetToolTip(Me.OkButtonMain, resources.GetString("OkButtonMain.ToolTip"))
        Me.OkButtonMain.UseVisualStyleBackColor = True
        '
        'NameText
        '
        resources.ApplyResources(Me.NameText, "NameText")
        Me.NameText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.NameText.Name = "NameText"
        Me.ToolTip1.SetToolTip(Me.NameText, resources.GetString("NameText.ToolTip"))
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        Me.ToolTip1.SetToolTip(Me.Label1, resources.GetString("Label1.ToolTip"))
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.Name = "Label6"
        Me.ToolTip1.SetToolTip(Me.Label6, resources.GetString("Label6.ToolTip"))
        '
        'TypeText
        '
        resources.ApplyResources(Me.TypeText, "TypeText")
        Me.TypeText.Cursor = System.Windows.Forms.Cursors.Hand
        Me.TypeText.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TypeText.FormattingEnabled = True
        Me.TypeText.Items.AddRange(New Object() {resources.GetString("TypeText.Items"), resources.GetString("TypeText.Items1"), resources.GetString("TypeText.Items2"), resources.GetString("TypeText.Items3"), resources.GetString("TypeText.Items4"), resources.GetString("TypeText.Items5"), resources.GetString("TypeText.Items6"), resources.GetString("TypeText.Items7")})
        Me.TypeText.Name = "TypeText"
        Me.ToolTip1.SetToolTip(Me.TypeText, resources.GetString("TypeText.ToolTip"))
        '
        'TurboPanel
        '
        resources.ApplyResources(Me.TurboPanel, "TurboPanel")
        Me.TurboPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TurboPanel.Controls.Add(Me.Label33)
        Me.TurboPanel.Controls.Add(Me.PayTime4)
        Me.TurboPanel.Controls.Add(Me.TelnetBox4)
        Me.TurboPanel.Controls.Add(Me.UseTelnet4)
        Me.TurboPanel.Controls.Add(Me.UseScript4)
        Me.TurboPanel.Controls.Add(Me.ScriptBox4)
        Me.TurboPanel.Controls.Add(Me.TurboProzTx)
        Me.TurboPanel.Controls.Add(Me.Label32)
        Me.TurboPanel.Controls.Add(Me.TurboOnOff)
        Me.TurboPanel.Controls.Add(Me.TurboType)
        Me.TurboPanel.Controls.Add(Me.Label18)
        Me.TurboPanel.Controls.Add(Me.TurboPause)
        Me.TurboPanel.Controls.Add(Me.Label19)
        Me.TurboPanel.Controls.Add(Me.CurrencyLBL4)
        Me.TurboPanel.Controls.Add(Me.TurboCost)
        Me.TurboPanel.Controls.Add(Me.Label17)
        Me.TurboPanel.Controls.Add(Me.TurboProz)
        Me.TurboPanel.Controls.Add(Me.Label14)
        Me.TurboPanel.Controls.Add(Me.Label11)
        Me.TurboPanel.Controls.Add(Me.TurboLen)
        Me.TurboPanel.Controls.Add(Me.Label12)
        Me.TurboPanel.Name = "TurboPanel"
        Me.ToolTip1.SetToolTip(Me.TurboPanel, resources.GetString("TurboPanel.ToolTip"))
        '
        'Label33
        '
        resources.ApplyResources(Me.Label33, "Label33")
        Me.Label33.Name = "Label33"
        Me.ToolTip1.SetToolTip(Me.Label33, resources.GetString("Label33.ToolTip"))
        '
        'PayTime4
        '
        resources.ApplyResources(Me.PayTime4, "PayTime4")
        Me.PayTime4.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PayTime4.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.PayTime4.FormattingEnabled = True
        Me.PayTime4.Items.AddRange(New Object() {resources.GetString("PayTime4.Items"), resources.GetString("PayTime4.Items1")})
        Me.PayTime4.Name = "PayTime4"
        Me.ToolTip1.SetToolTip(Me.PayTime4, resources.GetString("PayTime4.ToolTip"))
        '
        'TelnetBox4
        '
        resources.ApplyResources(Me.TelnetBox4, "TelnetBox4")
        Me.TelnetBox4.Controls.Add(Me.Label82)
        Me.TelnetBox4.Controls.Add(Me.OffCommands4)
        Me.TelnetBox4.Controls.Add(Me.Label83)
        Me.TelnetBox4.Controls.Add(Me.OnCommands4)
        Me.TelnetBox4.Controls.Add(Me.Label84)
        Me.TelnetBox4.Controls.Add(Me.Button5)
        Me.TelnetBox4.Controls.Add(Me.TelnetConnectionsList4)
        Me.TelnetBox4.Controls.Add(Me.Label85)
        Me.TelnetBox4.Controls.Add(Me.Label86)
        Me.TelnetBox4.Name = "TelnetBox4"
        Me.TelnetBox4.TabStop = False
        Me.ToolTip1.SetToolTip(Me.TelnetBox4, resources.GetString("TelnetBox4.ToolTip"))
        '
        'Label82
        '
        resources.ApplyResources(Me.Label82, "Label82")
        Me.Label82.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Label82.ForeColor = System.Drawing.Color.Blue
        Me.Label82.Name = "Label82"
        Me.ToolTip1.SetToolTip(Me.Label82, resources.GetString("Label82.ToolTip"))
        '
        'OffCommands4
        '
        resources.ApplyResources(Me.OffCommands4, "OffCommands4")
        Me.OffCommands4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.OffCommands4.Name = "OffCommands4"
        Me.ToolTip1.SetToolTip(Me.OffCommands4, resources.GetString("OffCommands4.ToolTip"))
        '
        'Label83
        '
        resources.ApplyResources(Me.Label83, "Label83")
        Me.Label83.Name = "Label83"
        Me.ToolTip1.SetToolTip(Me.Label83, resources.GetString("Label83.ToolTip"))
        '
        'OnCommands4
        '
        resources.ApplyResources(Me.OnCommands4, "OnCommands4")
        Me.OnCommands4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.OnCommands4.Name = "OnCommands4"
        Me.ToolTip1.SetToolTip(Me.OnCommands4, resources.GetString("OnCommands4.ToolTip"))
        '
        'Label84
        '
        resources.ApplyResources(Me.Label84, "Label84")
        Me.Label84.Name = "Label84"
        Me.ToolTip1.SetToolTip(Me.Label84, resources.GetString("Label84.ToolTip"))
        '
        'Button5
        '
        resources.ApplyResources(Me.Button5, "Button5")
        Me.Button5.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button5.Image = My.Resources.Resources.edit_add_12
        Me.Button5.Name = "Button5"
        Me.ToolTip1.SetToolTip(Me.Button5, resources.GetString("Button5.ToolTip"))
        Me.Button5.UseVisualStyleBackColor = True
        '
        'TelnetConnectionsList4
        '
        resources.ApplyResources(Me.TelnetConnectionsList4, "TelnetConnectionsList4")
        Me.TelnetConnectionsList4.Cursor = System.Windows.Forms.Cursors.Hand
        Me.TelnetConnectionsList4.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TelnetConnectionsList4.FormattingEnabled = True
        Me.TelnetConnectionsList4.Items.AddRange(New Object() {resources.GetString("TelnetConnectionsList4.Items"), resources.GetString("TelnetConnectionsList4.Items1")})
        Me.TelnetConnectionsList4.Name = "TelnetConnectionsList4"
        Me.ToolTip1.SetToolTip(Me.TelnetConnectionsList4, resources.GetString("TelnetConnectionsList4.ToolTip"))
        '
        'Label85
        '
        resources.ApplyResources(Me.Label85, "Label85")
        Me.Label85.Name = "Label85"
        Me.ToolTip1.SetToolTip(Me.Label85, resources.GetString("Label85.ToolTip"))
        '
        'Label86
        '
        resources.ApplyResources(Me.Label86, "Label86")
        Me.Label86.Name = "Label86"
        Me.ToolTip1.SetToolTip(Me.Label86, resources.GetString("Label86.ToolTip"))
        '
        'UseTelnet4
        '
        resources.ApplyResources(Me.UseTelnet4, "UseTelnet4")
        Me.UseTelnet4.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseTelnet4.Name = "UseTelnet4"
        Me.ToolTip1.SetToolTip(Me.UseTelnet4, resources.GetString("UseTelnet4.ToolTip"))
        Me.UseTelnet4.UseVisualStyleBackColor = True
        '
        'UseScript4
        '
        resources.ApplyResources(Me.UseScript4, "UseScript4")
        Me.UseScript4.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseScript4.Name = "UseScript4"
        Me.ToolTip1.SetToolTip(Me.UseScript4, resources.GetString("UseScript4.ToolTip"))
        Me.UseScript4.UseVisualStyleBackColor = True
        '
        'ScriptBox4
        '
        resources.ApplyResources(Me.ScriptBox4, "ScriptBox4")
        Me.ScriptBox4.Controls.Add(Me.Label87)
        Me.ScriptBox4.Controls.Add(Me.Label106)
        Me.ScriptBox4.Controls.Add(Me.ScriptsList4_2)
        Me.ScriptBox4.Controls.Add(Me.Label88)
        Me.ScriptBox4.Controls.Add(Me.Button6)
        Me.ScriptBox4.Controls.Add(Me.ScriptsList4_1)
        Me.ScriptBox4.Controls.Add(Me.Label89)
        Me.ScriptBox4.Name = "ScriptBox4"
        Me.ScriptBox4.TabStop = False
        Me.ToolTip1.SetToolTip(Me.ScriptBox4, resources.GetString("ScriptBox4.ToolTip"))
        '
        'Label87
        '
        resources.ApplyResources(Me.Label87, "Label87")
        Me.Label87.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Label87.ForeColor = System.Drawing.Color.Blue
        Me.Label87.Name = "Label87"
        Me.ToolTip1.SetToolTip(Me.Label87, resources.GetString("Label87.ToolTip"))
        '
        'Label106
        '
        resources.ApplyResources(Me.Label106, "Label106")
        Me.Label106.Name = "Label106"
        Me.ToolTip1.SetToolTip(Me.Label106, resources.GetString("Label106.ToolTip"))
        '
        'ScriptsList4_2
        '
        resources.ApplyResources(Me.ScriptsList4_2, "ScriptsList4_2")
        Me.ScriptsList4_2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ScriptsList4_2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ScriptsList4_2.FormattingEnabled = True
        Me.ScriptsList4_2.Name = "ScriptsList4_2"
        Me.ToolTip1.SetToolTip(Me.ScriptsList4_2, resources.GetString("ScriptsList4_2.ToolTip"))
        '
        'Label88
        '
        resources.ApplyResources(Me.Label88, "Label88")
        Me.Label88.Name = "Label88"
        Me.ToolTip1.SetToolTip(Me.Label88, resources.GetString("Label88.ToolTip"))
        '
        'Button6
        '
        resources.ApplyResources(Me.Button6, "Button6")
        Me.Button6.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button6.Image = My.Resources.Resources.edit_add_12
        Me.Button6.Name = "Button6"
        Me.ToolTip1.SetToolTip(Me.Button6, resources.GetString("Button6.ToolTip"))
        Me.Button6.UseVisualStyleBackColor = True
        '
        'ScriptsList4_1
        '
        resources.ApplyResources(Me.ScriptsList4_1, "ScriptsList4_1")
        Me.ScriptsList4_1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ScriptsList4_1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ScriptsList4_1.FormattingEnabled = True
        Me.ScriptsList4_1.Name = "ScriptsList4_1"
        Me.ToolTip1.SetToolTip(Me.ScriptsList4_1, resources.GetString("ScriptsList4_1.ToolTip"))
        '
        'Label89
        '
        resources.ApplyResources(Me.Label89, "Label89")
        Me.Label89.Name = "Label89"
        Me.ToolTip1.SetToolTip(Me.Label89, resources.GetString("Label89.ToolTip"))
        '
        'TurboProzTx
        '
        Me.TurboProzTx.AcceptsTab = True
        resources.ApplyResources(Me.TurboProzTx, "TurboProzTx")
        Me.TurboProzTx.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TurboProzTx.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.TurboProzTx.Name = "TurboProzTx"
        Me.ToolTip1.SetToolTip(Me.TurboProzTx, resources.GetString("TurboProzTx.ToolTip"))
        '
        'Label32
        '
        resources.ApplyResources(Me.Label32, "Label32")
        Me.Label32.Name = "Label32"
        Me.ToolTip1.SetToolTip(Me.Label32, resources.GetString("Label32.ToolTip"))
        '
        'TurboOnOff
        '
        resources.ApplyResources(Me.TurboOnOff, "TurboOnOff")
        Me.TurboOnOff.Checked = True
        Me.TurboOnOff.CheckState = System.Windows.Forms.CheckState.Checked
        Me.TurboOnOff.Cursor = System.Windows.Forms.Cursors.Hand
        Me.TurboOnOff.Name = "TurboOnOff"
        Me.ToolTip1.SetToolTip(Me.TurboOnOff, resources.GetString("TurboOnOff.ToolTip"))
        Me.TurboOnOff.UseVisualStyleBackColor = True
        '
        'TurboType
        '
        resources.ApplyResources(Me.TurboType, "TurboType")
        Me.TurboType.Cursor = System.Windows.Forms.Cursors.Hand
        Me.TurboType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TurboType.FormattingEnabled = True
        Me.TurboType.Items.AddRange(New Object() {resources.GetString("TurboType.Items"), resources.GetString("TurboType.Items1")})
        Me.TurboType.Name = "TurboType"
        Me.ToolTip1.SetToolTip(Me.TurboType, resources.GetString("TurboType.ToolTip"))
        '
        'Label18
        '
        resources.ApplyResources(Me.Label18, "Label18")
        Me.Label18.Name = "Label18"
        Me.ToolTip1.SetToolTip(Me.Label18, resources.GetString("Label18.ToolTip"))
        '
        'TurboPause
        '
        Me.TurboPause.AcceptsTab = True
        resources.ApplyResources(Me.TurboPause, "TurboPause")
        Me.TurboPause.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TurboPause.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.TurboPause.Name = "TurboPause"
        Me.ToolTip1.SetToolTip(Me.TurboPause, resources.GetString("TurboPause.ToolTip"))
        '
        'Label19
        '
        resources.ApplyResources(Me.Label19, "Label19")
        Me.Label19.Name = "Label19"
        Me.ToolTip1.SetToolTip(Me.Label19, resources.GetString("Label19.ToolTip"))
        '
        'CurrencyLBL4
        '
        resources.ApplyResources(Me.CurrencyLBL4, "CurrencyLBL4")
        Me.CurrencyLBL4.Name = "CurrencyLBL4"
        Me.ToolTip1.SetToolTip(Me.CurrencyLBL4, resources.GetString("CurrencyLBL4.ToolTip"))
        '
        'TurboCost
        '
        Me.TurboCost.AcceptsTab = True
        resources.ApplyResources(Me.TurboCost, "TurboCost")
        Me.TurboCost.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TurboCost.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.TurboCost.Name = "TurboCost"
        Me.ToolTip1.SetToolTip(Me.TurboCost, resources.GetString("TurboCost.ToolTip"))
        '
        'Label17
        '
        resources.ApplyResources(Me.Label17, "Label17")
        Me.Label17.Name = "Label17"
        Me.ToolTip1.SetToolTip(Me.Label17, resources.GetString("Label17.ToolTip"))
        '
        'TurboProz
        '
        Me.TurboProz.AcceptsTab = True
        resources.ApplyResources(Me.TurboProz, "TurboProz")
        Me.TurboProz.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TurboProz.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.TurboProz.Name = "TurboProz"
        Me.ToolTip1.SetToolTip(Me.TurboProz, resources.GetString("TurboProz.ToolTip"))
        '
        'Label14
        '
        resources.ApplyResources(Me.Label14, "Label14")
        Me.Label14.Name = "Label14"
        Me.ToolTip1.SetToolTip(Me.Label14, resources.GetString("Label14.ToolTip"))
        '
        'Label11
        '
        resources.ApplyResources(Me.Label11, "Label11")
        Me.Label11.Name = "Label11"
        Me.ToolTip1.SetToolTip(Me.Label11, resources.GetString("Label11.ToolTip"))
        '
        'TurboLen
        '
        Me.TurboLen.AcceptsTab = True
        resources.ApplyResources(Me.TurboLen, "TurboLen")
        Me.TurboLen.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TurboLen.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.TurboLen.Name = "TurboLen"
        Me.ToolTip1.SetToolTip(Me.TurboLen, resources.GetString("TurboLen.ToolTip"))
        '
        'Label12
        '
        resources.ApplyResources(Me.Label12, "Label12")
        Me.Label12.Name = "Label12"
        Me.ToolTip1.SetToolTip(Me.Label12, resources.GetString("Label12.ToolTip"))
        '
        'DelayedPayPanel
        '
        resources.ApplyResources(Me.DelayedPayPanel, "DelayedPayPanel")
        Me.DelayedPayPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.DelayedPayPanel.Controls.Add(Me.DelayedFeeLenAsTariffFee)
        Me.DelayedPayPanel.Controls.Add(Me.TelnetBox3)
        Me.DelayedPayPanel.Controls.Add(Me.UseTelnet3)
        Me.DelayedPayPanel.Controls.Add(Me.UseScript3)
        Me.DelayedPayPanel.Controls.Add(Me.ScriptBox3)
        Me.DelayedPayPanel.Controls.Add(Me.AutoEndIfClientStoped)
        Me.DelayedPayPanel.Controls.Add(Me.FastReturn_NoFee_Size)
        Me.DelayedPayPanel.Controls.Add(Me.FastReturn_NoFee)
        Me.DelayedPayPanel.Controls.Add(Me.IfPayLarger)
        Me.DelayedPayPanel.Controls.Add(Me.DelayedFeeOnOff)
        Me.DelayedPayPanel.Controls.Add(Me.AutoFinish)
        Me.DelayedPayPanel.Controls.Add(Me.DelayedFeeOnlyOnInMonth)
        Me.DelayedPayPanel.Controls.Add(Me.CurrencuName)
        Me.DelayedPayPanel.Controls.Add(Me.Label48)
        Me.DelayedPayPanel.Controls.Add(Me.DelayedFeeCost)
        Me.DelayedPayPanel.Controls.Add(Me.GroupBox2)
        Me.DelayedPayPanel.Controls.Add(Me.Label24)
        Me.DelayedPayPanel.Controls.Add(Me.Label25)
        Me.DelayedPayPanel.Controls.Add(Me.DelayedFeeLen)
        Me.DelayedPayPanel.Name = "DelayedPayPanel"
        Me.ToolTip1.SetToolTip(Me.DelayedPayPanel, resources.GetString("DelayedPayPanel.ToolTip"))
        '
        'DelayedFeeLenAsTariffFee
        '
        resources.ApplyResources(Me.DelayedFeeLenAsTariffFee, "DelayedFeeLenAsTariffFee")
        Me.DelayedFeeLenAsTariffFee.Checked = True
        Me.DelayedFeeLenAsTariffFee.CheckState = System.Windows.Forms.CheckState.Checked
        Me.DelayedFeeLenAsTariffFee.Cursor = System.Windows.Forms.Cursors.Hand
        Me.DelayedFeeLenAsTariffFee.Name = "DelayedFeeLenAsTariffFee"
        Me.ToolTip1.SetToolTip(Me.DelayedFeeLenAsTariffFee, resources.GetString("DelayedFeeLenAsTariffFee.ToolTip"))
        Me.DelayedFeeLenAsTariffFee.UseVisualStyleBackColor = True
        '
        'TelnetBox3
        '
        resources.ApplyResources(Me.TelnetBox3, "TelnetBox3")
        Me.TelnetBox3.Controls.Add(Me.Label74)
        Me.TelnetBox3.Controls.Add(Me.OffCommands3)
        Me.TelnetBox3.Controls.Add(Me.Label75)
        Me.TelnetBox3.Controls.Add(Me.OnCommands3)
        Me.TelnetBox3.Controls.Add(Me.Label76)
        Me.TelnetBox3.Controls.Add(Me.Button3)
        Me.TelnetBox3.Controls.Add(Me.TelnetConnectionsList3)
        Me.TelnetBox3.Controls.Add(Me.Label77)
        Me.TelnetBox3.Controls.Add(Me.Label78)
        Me.TelnetBox3.Name = "TelnetBox3"
        Me.TelnetBox3.TabStop = False
        Me.ToolTip1.SetToolTip(Me.TelnetBox3, resources.GetString("TelnetBox3.ToolTip"))
        '
        'Label74
        '
        resources.ApplyResources(Me.Label74, "Label74")
        Me.Label74.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Label74.ForeColor = System.Drawing.Color.Blue
        Me.Label74.Name = "Label74"
        Me.ToolTip1.SetToolTip(Me.Label74, resources.GetString("Label74.ToolTip"))
        '
        'OffCommands3
        '
        resources.ApplyResources(Me.OffCommands3, "OffCommands3")
        Me.OffCommands3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.OffCommands3.Name = "OffCommands3"
        Me.ToolTip1.SetToolTip(Me.OffCommands3, resources.GetString("OffCommands3.ToolTip"))
        '
        'Label75
        '
        resources.ApplyResources(Me.Label75, "Label75")
        Me.Label75.Name = "Label75"
        Me.ToolTip1.SetToolTip(Me.Label75, resources.GetString("Label75.ToolTip"))
        '
        'OnCommands3
        '
        resources.ApplyResources(Me.OnCommands3, "OnCommands3")
        Me.OnCommands3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.OnCommands3.Name = "OnCommands3"
        Me.ToolTip1.SetToolTip(Me.OnCommands3, resources.GetString("OnCommands3.ToolTip"))
        '
        'Label76
        '
        resources.ApplyResources(Me.Label76, "Label76")
        Me.Label76.Name = "Label76"
        Me.ToolTip1.SetToolTip(Me.Label76, resources.GetString("Label76.ToolTip"))
        '
        'Button3
        '
        resources.ApplyResources(Me.Button3, "Button3")
        Me.Button3.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button3.Image = My.Resources.Resources.edit_add_12
        Me.Button3.Name = "Button3"
        Me.ToolTip1.SetToolTip(Me.Button3, resources.GetString("Button3.ToolTip"))
        Me.Button3.UseVisualStyleBackColor = True
        '
        'TelnetConnectionsList3
        '
        resources.ApplyResources(Me.TelnetConnectionsList3, "TelnetConnectionsList3")
        Me.TelnetConnectionsList3.Cursor = System.Windows.Forms.Cursors.Hand
        Me.TelnetConnectionsList3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TelnetConnectionsList3.FormattingEnabled = True
        Me.TelnetConnectionsList3.Items.AddRange(New Object() {resources.GetString("TelnetConnectionsList3.Items"), resources.GetString("TelnetConnectionsList3.Items1")})
        Me.TelnetConnectionsList3.Name = "TelnetConnectionsList3"
        Me.ToolTip1.SetToolTip(Me.TelnetConnectionsList3, resources.GetString("TelnetConnectionsList3.ToolTip"))
        '
        'Label77
        '
        resources.ApplyResources(Me.Label77, "Label77")
        Me.Label77.Name = "Label77"
        Me.ToolTip1.SetToolTip(Me.Label77, resources.GetString("Label77.ToolTip"))
        '
        'Label78
        '
        resources.ApplyResources(Me.Label78, "Label78")
        Me.Label78.Name = "Label78"
        Me.ToolTip1.SetToolTip(Me.Label78, resources.GetString("Label78.ToolTip"))
        '
        'UseTelnet3
        '
        resources.ApplyResources(Me.UseTelnet3, "UseTelnet3")
        Me.UseTelnet3.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseTelnet3.Name = "UseTelnet3"
        Me.ToolTip1.SetToolTip(Me.UseTelnet3, resources.GetString("UseTelnet3.ToolTip"))
        Me.UseTelnet3.UseVisualStyleBackColor = True
        '
        'UseScript3
        '
        resources.ApplyResources(Me.UseScript3, "UseScript3")
        Me.UseScript3.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseScript3.Name = "UseScript3"
        Me.ToolTip1.SetToolTip(Me.UseScript3, resources.GetString("UseScript3.ToolTip"))
        Me.UseScript3.UseVisualStyleBackColor = True
        '
        'ScriptBox3
        '
        resources.ApplyResources(Me.ScriptBox3, "ScriptBox3")
        Me.ScriptBox3.Controls.Add(Me.Label79)
        Me.ScriptBox3.Controls.Add(Me.Label105)
        Me.ScriptBox3.Controls.Add(Me.ScriptsList3_2)
        Me.ScriptBox3.Controls.Add(Me.Label80)
        Me.ScriptBox3.Controls.Add(Me.Button4)
        Me.ScriptBox3.Controls.Add(Me.ScriptsList3_1)
        Me.ScriptBox3.Controls.Add(Me.Label81)
        Me.ScriptBox3.Name = "ScriptBox3"
        Me.ScriptBox3.TabStop = False
        Me.ToolTip1.SetToolTip(Me.ScriptBox3, resources.GetString("ScriptBox3.ToolTip"))
        '
        'Label79
        '
        resources.ApplyResources(Me.Label79, "Label79")
        Me.Label79.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Label79.ForeColor = System.Drawing.Color.Blue
        Me.Label79.Name = "Label79"
        Me.ToolTip1.SetToolTip(Me.Label79, resources.GetString("Label79.ToolTip"))
        '
        'Label105
        '
        resources.ApplyResources(Me.Label105, "Label105")
        Me.Label105.Name = "Label105"
        Me.ToolTip1.SetToolTip(Me.Label105, resources.GetString("Label105.ToolTip"))
        '
        'ScriptsList3_2
        '
        resources.ApplyResources(Me.ScriptsList3_2, "ScriptsList3_2")
        Me.ScriptsList3_2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ScriptsList3_2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ScriptsList3_2.FormattingEnabled = True
        Me.ScriptsList3_2.Name = "ScriptsList3_2"
        Me.ToolTip1.SetToolTip(Me.ScriptsList3_2, resources.GetString("ScriptsList3_2.ToolTip"))
        '
        'Label80
        '
        resources.ApplyResources(Me.Label80, "Label80")
        Me.Label80.Name = "Label80"
        Me.ToolTip1.SetToolTip(Me.Label80, resources.GetString("Label80.ToolTip"))
        '
        'Button4
        '
        resources.ApplyResources(Me.Button4, "Button4")
        Me.Button4.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button4.Image = My.Resources.Resources.edit_add_12
        Me.Button4.Name = "Button4"
        Me.ToolTip1.SetToolTip(Me.Button4, resources.GetString("Button4.ToolTip"))
        Me.Button4.UseVisualStyleBackColor = True
        '
        'ScriptsList3_1
        '
        resources.ApplyResources(Me.ScriptsList3_1, "ScriptsList3_1")
        Me.ScriptsList3_1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ScriptsList3_1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ScriptsList3_1.FormattingEnabled = True
        Me.ScriptsList3_1.Name = "ScriptsList3_1"
        Me.ToolTip1.SetToolTip(Me.ScriptsList3_1, resources.GetString("ScriptsList3_1.ToolTip"))
        '
        'Label81
        '
        resources.ApplyResources(Me.Label81, "Label81")
        Me.Label81.Name = "Label81"
        Me.ToolTip1.SetToolTip(Me.Label81, resources.GetString("Label81.ToolTip"))
        '
        'AutoEndIfClientStoped
        '
        resources.ApplyResources(Me.AutoEndIfClientStoped, "AutoEndIfClientStoped")
        Me.AutoEndIfClientStoped.Cursor = System.Windows.Forms.Cursors.Hand
        Me.AutoEndIfClientStoped.Name = "AutoEndIfClientStoped"
        Me.ToolTip1.SetToolTip(Me.AutoEndIfClientStoped, resources.GetString("AutoEndIfClientStoped.ToolTip"))
        Me.AutoEndIfClientStoped.UseVisualStyleBackColor = True
        '
        'FastReturn_NoFee_Size
        '
        Me.FastReturn_NoFee_Size.AcceptsTab = True
        resources.ApplyResources(Me.FastReturn_NoFee_Size, "FastReturn_NoFee_Size")
        Me.FastReturn_NoFee_Size.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.FastReturn_NoFee_Size.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.FastReturn_NoFee_Size.Name = "FastReturn_NoFee_Size"
        Me.ToolTip1.SetToolTip(Me.FastReturn_NoFee_Size, resources.GetString("FastReturn_NoFee_Size.ToolTip"))
        '
        'FastReturn_NoFee
        '
        resources.ApplyResources(Me.FastReturn_NoFee, "FastReturn_NoFee")
        Me.FastReturn_NoFee.Cursor = System.Windows.Forms.Cursors.Hand
        Me.FastReturn_NoFee.Name = "FastReturn_NoFee"
        Me.ToolTip1.SetToolTip(Me.FastReturn_NoFee, resources.GetString("FastReturn_NoFee.ToolTip"))
        Me.FastReturn_NoFee.UseVisualStyleBackColor = True
        '
        'IfPayLarger
        '
        resources.ApplyResources(Me.IfPayLarger, "IfPayLarger")
        Me.IfPayLarger.Cursor = System.Windows.Forms.Cursors.Hand
        Me.IfPayLarger.Name = "IfPayLarger"
        Me.ToolTip1.SetToolTip(Me.IfPayLarger, resources.GetString("IfPayLarger.ToolTip"))
        Me.IfPayLarger.UseVisualStyleBackColor = True
        '
        'DelayedFeeOnOff
        '
        resources.ApplyResources(Me.DelayedFeeOnOff, "DelayedFeeOnOff")
        Me.DelayedFeeOnOff.Checked = True
        Me.DelayedFeeOnOff.CheckState = System.Windows.Forms.CheckState.Checked
        Me.DelayedFeeOnOff.Cursor = System.Windows.Forms.Cursors.Hand
        Me.DelayedFeeOnOff.Name = "DelayedFeeOnOff"
        Me.ToolTip1.SetToolTip(Me.DelayedFeeOnOff, resources.GetString("DelayedFeeOnOff.ToolTip"))
        Me.DelayedFeeOnOff.UseVisualStyleBackColor = True
        '
        'AutoFinish
        '
        resources.ApplyResources(Me.AutoFinish, "AutoFinish")
        Me.AutoFinish.Cursor = System.Windows.Forms.Cursors.Hand
        Me.AutoFinish.Name = "AutoFinish"
        Me.ToolTip1.SetToolTip(Me.AutoFinish, resources.GetString("AutoFinish.ToolTip"))
        Me.AutoFinish.UseVisualStyleBackColor = True
        '
        'DelayedFeeOnlyOnInMonth
        '
        resources.ApplyResources(Me.DelayedFeeOnlyOnInMonth, "DelayedFeeOnlyOnInMonth")
        Me.DelayedFeeOnlyOnInMonth.Cursor = System.Windows.Forms.Cursors.Hand
        Me.DelayedFeeOnlyOnInMonth.Name = "DelayedFeeOnlyOnInMonth"
        Me.ToolTip1.SetToolTip(Me.DelayedFeeOnlyOnInMonth, resources.GetString("DelayedFeeOnlyOnInMonth.ToolTip"))
        Me.DelayedFeeOnlyOnInMonth.UseVisualStyleBackColor = True
        '
        'CurrencuName
        '
        resources.ApplyResources(Me.CurrencuName, "CurrencuName")
        Me.CurrencuName.Name = "CurrencuName"
        Me.ToolTip1.SetToolTip(Me.CurrencuName, resources.GetString("CurrencuName.ToolTip"))
        '
        'Label48
        '
        resources.ApplyResources(Me.Label48, "Label48")
        Me.Label48.Name = "Label48"
        Me.ToolTip1.SetToolTip(Me.Label48, resources.GetString("Label48.ToolTip"))
        '
        'DelayedFeeCost
        '
        Me.DelayedFeeCost.AcceptsTab = True
        resources.ApplyResources(Me.DelayedFeeCost, "DelayedFeeCost")
        Me.DelayedFeeCost.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.DelayedFeeCost.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.DelayedFeeCost.Name = "DelayedFeeCost"
        Me.ToolTip1.SetToolTip(Me.DelayedFeeCost, resources.GetString("DelayedFeeCost.ToolTip"))
        Me.InitializeComponentPart2()
        Me.InitializeComponentPart3()
        Me.InitializeComponentPart4()
    End Sub
End Class
