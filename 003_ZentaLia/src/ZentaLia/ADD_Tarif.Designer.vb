Namespace ZentaLia
Partial Class ADD_Tarif
    Inherits System.Windows.Forms.Form

    'ЭТА ПРОЦЕДУРА ТРЕБУЕТСЯ ДЛЯ КОНСТРУКТОРА ФОРМ WINDOWS.  С ПОМОЩЬЮ КОНСТРУКТОРА ФОРМ WINDOWS ЕЕ МОЖНО ИЗМЕНЯТЬ.  
    'НЕ ИЗМЕНЯЙТЕ ЕЕ В РЕДАКТОРЕ КОДА.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ADD_Tarif))
        Me.CButton = New System.Windows.Forms.Button
        Me.OKButton = New System.Windows.Forms.Button
        Me.UsrLbl = New System.Windows.Forms.Label
        Me.NameText = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.TrafCost = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.Label5 = New System.Windows.Forms.Label
        Me.DayCost = New System.Windows.Forms.TextBox
        Me.DayOrMonth = New System.Windows.Forms.ComboBox
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.CreditText = New System.Windows.Forms.TextBox
        Me.PayOptions = New System.Windows.Forms.ComboBox
        Me.StartBal = New System.Windows.Forms.TextBox
        Me.TurboLen = New System.Windows.Forms.TextBox
        Me.TurboProz = New System.Windows.Forms.TextBox
        Me.TurboCost = New System.Windows.Forms.TextBox
        Me.TurboPause = New System.Windows.Forms.TextBox
        Me.CreditProz = New System.Windows.Forms.TextBox
        Me.PayIfstoped = New System.Windows.Forms.CheckBox
        Me.DelayedFeeEnable = New System.Windows.Forms.CheckBox
        Me.DelayedFeeAddDays = New System.Windows.Forms.TextBox
        Me.DelayedFeeAddMoney = New System.Windows.Forms.TextBox
        Me.DelayedFeeLen = New System.Windows.Forms.TextBox
        Me.TimeCheck = New System.Windows.Forms.CheckBox
        Me.Button6 = New System.Windows.Forms.Button
        Me.Button5 = New System.Windows.Forms.Button
        Me.TxText = New System.Windows.Forms.TextBox
        Me.RxText = New System.Windows.Forms.TextBox
        Me.LimitsOnOFF = New System.Windows.Forms.CheckBox
        Me.BurstTime = New System.Windows.Forms.TextBox
        Me.BurstProz = New System.Windows.Forms.TextBox
        Me.PriorityBOX = New System.Windows.Forms.ComboBox
        Me.LinkedList = New System.Windows.Forms.TextBox
        Me.CallerID = New System.Windows.Forms.CheckBox
        Me.CallerIDMode = New System.Windows.Forms.ComboBox
        Me.TarifDescr = New System.Windows.Forms.TextBox
        Me.PoolCombo = New System.Windows.Forms.ComboBox
        Me.DHCPinInterface = New System.Windows.Forms.ComboBox
        Me.PayTime = New System.Windows.Forms.ComboBox
        Me.PortPay = New System.Windows.Forms.TextBox
        Me.DelayedFeeOnlyOnInMonth = New System.Windows.Forms.CheckBox
        Me.ChangeTarifTerms2 = New System.Windows.Forms.TextBox
        Me.PoolCombo2 = New System.Windows.Forms.ComboBox
        Me.GetoutAfterPeriod = New System.Windows.Forms.CheckBox
        Me.DefInterface = New System.Windows.Forms.ComboBox
        Me.Button2 = New System.Windows.Forms.Button
        Me.BlockedSpeed = New System.Windows.Forms.TextBox
        Me.PPPprofile = New System.Windows.Forms.ComboBox
        Me.NoWriteGetwayCheck = New System.Windows.Forms.CheckBox
        Me.InputTrafWithOutput = New System.Windows.Forms.CheckBox
        Me.PPPprofile2 = New System.Windows.Forms.ComboBox
        Me.AfterChangeTarifUseRecalculate = New System.Windows.Forms.CheckBox
        Me.RefreshIP = New System.Windows.Forms.CheckBox
        Me.ContractPreffix = New System.Windows.Forms.TextBox
        Me.SelectCashiers = New System.Windows.Forms.Button
        Me.PersButton = New System.Windows.Forms.Button
        Me.GroupsManagerStart = New System.Windows.Forms.Button
        Me.Button3 = New System.Windows.Forms.Button
        Me.DelayedFeeCost = New System.Windows.Forms.TextBox
        Me.AlwaysFullPay = New System.Windows.Forms.CheckBox
        Me.DayOrMonth2 = New System.Windows.Forms.ComboBox
        Me.Button4 = New System.Windows.Forms.Button
        Me.PayWithSubscriptionFee = New System.Windows.Forms.CheckBox
        Me.FeeTime = New System.Windows.Forms.TextBox
        Me.TurboProzTx = New System.Windows.Forms.TextBox
        Me.PartPay = New System.Windows.Forms.CheckBox
        Me.OutInterface2 = New System.Windows.Forms.ComboBox
        Me.Button7 = New System.Windows.Forms.Button
        Me.FreeTraf = New System.Windows.Forms.TextBox
        Me.Information = New System.Windows.Forms.TextBox
        Me.BlockIfNoMoneyToPay = New System.Windows.Forms.CheckBox
        Me.SQkind = New System.Windows.Forms.ComboBox
        Me.TurboEnabled = New System.Windows.Forms.CheckBox
        Me.ReservingEnabled = New System.Windows.Forms.CheckBox
        Me.TurbosBOX = New System.Windows.Forms.ComboBox
        Me.CreditsBOX = New System.Windows.Forms.ComboBox
        Me.OnlyStaticMAC = New System.Windows.Forms.CheckBox
        Me.TurboGroup = New System.Windows.Forms.GroupBox
        Me.Label66 = New System.Windows.Forms.Label
        Me.TurboOnOff = New System.Windows.Forms.CheckBox
        Me.TurboType = New System.Windows.Forms.ComboBox
        Me.Label18 = New System.Windows.Forms.Label
        Me.Label19 = New System.Windows.Forms.Label
        Me.CurrencyLBL4 = New System.Windows.Forms.Label
        Me.Label17 = New System.Windows.Forms.Label
        Me.Label14 = New System.Windows.Forms.Label
        Me.Label11 = New System.Windows.Forms.Label
        Me.Label12 = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.CurrencyLBL1 = New System.Windows.Forms.Label
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.MinTrafPanel = New System.Windows.Forms.Panel
        Me.Label72 = New System.Windows.Forms.Label
        Me.MinTrafficSize = New System.Windows.Forms.TextBox
        Me.PeriodPanel = New System.Windows.Forms.Panel
        Me.Label20 = New System.Windows.Forms.Label
        Me.Label75 = New System.Windows.Forms.Label
        Me.DefaultBallancePanel = New System.Windows.Forms.GroupBox
        Me.DefaultBallanceOption2 = New System.Windows.Forms.RadioButton
        Me.DefaultBallanceOption1 = New System.Windows.Forms.RadioButton
        Me.DatePanel = New System.Windows.Forms.Panel
        Me.Label15 = New System.Windows.Forms.Label
        Me.TarifFeeDate = New System.Windows.Forms.TextBox
        Me.Label35 = New System.Windows.Forms.Label
        Me.CurrencyLBL5 = New System.Windows.Forms.Label
        Me.Label47 = New System.Windows.Forms.Label
        Me.Label45 = New System.Windows.Forms.Label
        Me.CurrencyLBL3 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label16 = New System.Windows.Forms.Label
        Me.Label53 = New System.Windows.Forms.Label
        Me.Button1 = New System.Windows.Forms.Button
        Me.Label2 = New System.Windows.Forms.Label
        Me.CurrencyLBL0 = New System.Windows.Forms.Label
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.Label76 = New System.Windows.Forms.Label
        Me.AccessWhenBlockedType = New System.Windows.Forms.ComboBox
        Me.CreditSpeedType = New System.Windows.Forms.ComboBox
        Me.TrafCostOut = New System.Windows.Forms.TextBox
        Me.Label36 = New System.Windows.Forms.Label
        Me.CurrencyLBL2 = New System.Windows.Forms.Label
        Me.Label51 = New System.Windows.Forms.Label
        Me.Label52 = New System.Windows.Forms.Label
        Me.TikPanel = New System.Windows.Forms.Panel
        Me.Label38 = New System.Windows.Forms.Label
        Me.Label21 = New System.Windows.Forms.Label
        Me.GroupBox4 = New System.Windows.Forms.GroupBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.TabPage5 = New System.Windows.Forms.TabPage
        Me.LimitsBox = New System.Windows.Forms.GroupBox
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.PriorityPanel = New System.Windows.Forms.Panel
        Me.Label31 = New System.Windows.Forms.Label
        Me.SpeedPanel = New System.Windows.Forms.Panel
        Me.Label27 = New System.Windows.Forms.Label
        Me.Label26 = New System.Windows.Forms.Label
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip
        Me.ToolStripButton1 = New System.Windows.Forms.ToolStripButton
        Me.ToolStripButton2 = New System.Windows.Forms.ToolStripButton
        Me.ToolStripButton3 = New System.Windows.Forms.ToolStripButton
        Me.Label28 = New System.Windows.Forms.Label
        Me.Label29 = New System.Windows.Forms.Label
        Me.Label30 = New System.Windows.Forms.Label
        Me.TimeList = New System.Windows.Forms.ListView
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader3 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader8 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader2 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader4 = New System.Windows.Forms.ColumnHeader
        Me.TimeContext = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ДобавитьИнтервалToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.УдалитьИнтервалToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator
        Me.ОграниченияСкоростиToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.TabPage2 = New System.Windows.Forms.TabPage
        Me.TabPage3 = New System.Windows.Forms.TabPage
        Me.ReservingPanel = New System.Windows.Forms.Panel
        Me.ReservingBOX = New System.Windows.Forms.ComboBox
        Me.Label65 = New System.Windows.Forms.Label
        Me.CreditPanel = New System.Windows.Forms.Panel
        Me.Label59 = New System.Windows.Forms.Label
        Me.TurboPanel = New System.Windows.Forms.Panel
        Me.Label58 = New System.Windows.Forms.Label
        Me.GroupBox7 = New System.Windows.Forms.GroupBox
        Me.DelayedFeeOnOff = New System.Windows.Forms.CheckBox
        Me.DelayedFeeOnlyNegative = New System.Windows.Forms.CheckBox
        Me.CurrencuName = New System.Windows.Forms.Label
        Me.Label48 = New System.Windows.Forms.Label
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.AutoPanel = New System.Windows.Forms.Panel
        Me.Label60 = New System.Windows.Forms.Label
        Me.CurrencuName2 = New System.Windows.Forms.Label
        Me.Label23 = New System.Windows.Forms.Label
        Me.Label22 = New System.Windows.Forms.Label
        Me.Label24 = New System.Windows.Forms.Label
        Me.Label25 = New System.Windows.Forms.Label
        Me.TabPage6 = New System.Windows.Forms.TabPage
        Me.ipRange = New System.Windows.Forms.GroupBox
        Me.ToolStrip2 = New System.Windows.Forms.ToolStrip
        Me.ToolStripButton4 = New System.Windows.Forms.ToolStripButton
        Me.ToolStripButton5 = New System.Windows.Forms.ToolStripButton
        Me.ToolStripButton6 = New System.Windows.Forms.ToolStripButton
        Me.IPsList = New System.Windows.Forms.ListView
        Me.ColumnHeader9 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader10 = New System.Windows.Forms.ColumnHeader
        Me.IPContext = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuItem9 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem10 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator
        Me.ToolStripMenuItem11 = New System.Windows.Forms.ToolStripMenuItem
        Me.AutoAddClients = New System.Windows.Forms.CheckBox
        Me.TabPage8 = New System.Windows.Forms.TabPage
        Me.GroupBox8 = New System.Windows.Forms.GroupBox
        Me.ChangeTarifPanel = New System.Windows.Forms.Panel
        Me.Label71 = New System.Windows.Forms.Label
        Me.Label70 = New System.Windows.Forms.Label
        Me.GroupsList = New System.Windows.Forms.ListView
        Me.ColumnHeader5 = New System.Windows.Forms.ColumnHeader
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ВыбратьВсеТарифыToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.СнятьВыделениеToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.GroupBox6 = New System.Windows.Forms.GroupBox
        Me.ResetTrafficAfterSetTarif = New System.Windows.Forms.CheckBox
        Me.Label39 = New System.Windows.Forms.Label
        Me.CurrLBL = New System.Windows.Forms.Label
        Me.Label40 = New System.Windows.Forms.Label
        Me.ChangeTarifCost = New System.Windows.Forms.TextBox
        Me.Label42 = New System.Windows.Forms.Label
        Me.TabPage7 = New System.Windows.Forms.TabPage
        Me.Label74 = New System.Windows.Forms.Label
        Me.Label73 = New System.Windows.Forms.Label
        Me.UseTarifFeeTime = New System.Windows.Forms.CheckBox
        Me.UseEmail = New System.Windows.Forms.CheckBox
        Me.Label10 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.CallerIdPanel = New System.Windows.Forms.Panel
        Me.BlockWithoutAgent = New System.Windows.Forms.CheckBox
        Me.Label50 = New System.Windows.Forms.Label
        Me.Label49 = New System.Windows.Forms.Label
        Me.Label46 = New System.Windows.Forms.Label
        Me.Label41 = New System.Windows.Forms.Label
        Me.GroupBox5 = New System.Windows.Forms.GroupBox
        Me.Label34 = New System.Windows.Forms.Label
        Me.Label33 = New System.Windows.Forms.Label
        Me.UsersCount = New System.Windows.Forms.Label
        Me.TabPage4 = New System.Windows.Forms.TabPage
        Me.ScriptBox = New System.Windows.Forms.GroupBox
        Me.Label69 = New System.Windows.Forms.Label
        Me.ScriptsList2 = New System.Windows.Forms.ComboBox
        Me.Label68 = New System.Windows.Forms.Label
        Me.AddScript2 = New System.Windows.Forms.Button
        Me.ScriptsList1 = New System.Windows.Forms.ComboBox
        Me.Label67 = New System.Windows.Forms.Label
        Me.UseScript = New System.Windows.Forms.CheckBox
        Me.TelnetBox = New System.Windows.Forms.GroupBox
        Me.OffCommands = New System.Windows.Forms.TextBox
        Me.OnCommands = New System.Windows.Forms.TextBox
        Me.Label43 = New System.Windows.Forms.Label
        Me.Label55 = New System.Windows.Forms.Label
        Me.Label37 = New System.Windows.Forms.Label
        Me.TelnetConnectionsList = New System.Windows.Forms.ComboBox
        Me.Label56 = New System.Windows.Forms.Label
        Me.Label57 = New System.Windows.Forms.Label
        Me.UseTelnet = New System.Windows.Forms.CheckBox
        Me.TabPage9 = New System.Windows.Forms.TabPage
        Me.GroupBox10 = New System.Windows.Forms.GroupBox
        Me.ReservingOnOff = New System.Windows.Forms.CheckBox
        Me.Label64 = New System.Windows.Forms.Label
        Me.ReservingCost = New System.Windows.Forms.TextBox
        Me.GroupBox9 = New System.Windows.Forms.GroupBox
        Me.MaxReservingDays = New System.Windows.Forms.TextBox
        Me.Label13 = New System.Windows.Forms.Label
        Me.Label54 = New System.Windows.Forms.Label
        Me.MinReservingDays = New System.Windows.Forms.TextBox
        Me.Label61 = New System.Windows.Forms.Label
        Me.Label62 = New System.Windows.Forms.Label
        Me.Label63 = New System.Windows.Forms.Label
        Me.Label44 = New System.Windows.Forms.Label
        Me.Label32 = New System.Windows.Forms.Label
        Me.RadioButton1 = New System.Windows.Forms.RadioButton
        Me.RadioButton2 = New System.Windows.Forms.RadioButton
        Me.RadioButton3 = New System.Windows.Forms.RadioButton
        Me.RadioButton4 = New System.Windows.Forms.RadioButton
        Me.RadioButton5 = New System.Windows.Forms.RadioButton
        Me.RadioButton6 = New System.Windows.Forms.RadioButton
        Me.RadioButton7 = New System.Windows.Forms.RadioButton
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.RadioButton8 = New System.Windows.Forms.RadioButton
        Me.TurboGroup.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.MinTrafPanel.SuspendLayout()
        Me.PeriodPanel.SuspendLayout()
        Me.DefaultBallancePanel.SuspendLayout()
        Me.DatePanel.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.TikPanel.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.TabPage5.SuspendLayout()
        Me.LimitsBox.SuspendLayout()
        Me.PriorityPanel.SuspendLayout()
        Me.SpeedPanel.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.TimeContext.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.ReservingPanel.SuspendLayout()
        Me.CreditPanel.SuspendLayout()
        Me.TurboPanel.SuspendLayout()
        Me.GroupBox7.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.AutoPanel.SuspendLayout()
        Me.TabPage6.SuspendLayout()
        Me.ipRange.SuspendLayout()
        Me.ToolStrip2.SuspendLayout()
        Me.IPContext.SuspendLayout()
        Me.TabPage8.SuspendLayout()
        Me.GroupBox8.SuspendLayout()
        Me.ChangeTarifPanel.SuspendLayout()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.GroupBox6.SuspendLayout()
        Me.TabPage7.SuspendLayout()
        Me.CallerIdPanel.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.ScriptBox.SuspendLayout()
        Me.TelnetBox.SuspendLayout()
        Me.TabPage9.SuspendLayout()
        Me.GroupBox10.SuspendLayout()
        Me.GroupBox9.SuspendLayout()
        Me.Panel1.SuspendLayout()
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
        'OKButton
        '
        resources.ApplyResources(Me.OKButton, "OKButton")
        Me.OKButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.OKButton.Name = "OKButton"
        Me.OKButton.Tag = "0"
        Me.ToolTip1.SetToolTip(Me.OKButton, resources.GetString("OKButton.ToolTip"))
        Me.OKButton.UseVisualStyleBackColor = True
        '
        'UsrLbl
        '
        resources.ApplyResources(Me.UsrLbl, "UsrLbl")
        Me.UsrLbl.ForeColor = System.Drawing.Color.Green
        Me.UsrLbl.Name = "UsrLbl"
        Me.ToolTip1.SetToolTip(Me.UsrLbl, resources.GetString("UsrLbl.ToolTip"))
        '
        'NameText
        '
        Me.NameText.AcceptsTab = True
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
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        Me.ToolTip1.SetToolTip(Me.Label3, resources.GetString("Label3.ToolTip"))
        '
        'TrafCost
        '
        Me.TrafCost.AcceptsTab = True
        resources.ApplyResources(Me.TrafCost, "TrafCost")
        Me.TrafCost.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TrafCost.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.TrafCost.Name = "TrafCost"
        Me.ToolTip1.SetToolTip(Me.TrafCost, resources.GetString("TrafCost.ToolTip"))
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        Me.ToolTip1.SetToolTip(Me.Label4, resources.GetString("Label4.ToolTip"))
        '
        'Timer1
        '
        Me.Timer1.Interval = 2800
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        Me.ToolTip1.SetToolTip(Me.Label5, resources.GetString("Label5.ToolTip"))
        '
        'DayCost
        '
        Me.DayCost.AcceptsTab = True
        resources.ApplyResources(Me.DayCost, "DayCost")
        Me.DayCost.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.DayCost.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.DayCost.Name = "DayCost"
        Me.ToolTip1.SetToolTip(Me.DayCost, resources.GetString("DayCost.ToolTip"))
        '
        'DayOrMonth
        '
        resources.ApplyResources(Me.DayOrMonth, "DayOrMonth")
        Me.DayOrMonth.Cursor = System.Windows.Forms.Cursors.Hand
        Me.DayOrMonth.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DayOrMonth.FormattingEnabled = True
        Me.DayOrMonth.Items.AddRange(New Object() {resources.GetString("DayOrMonth.Items"), resources.GetString("DayOrMonth.Items1"), resources.GetString("DayOrMonth.Items2"), resources.GetString("DayOrMonth.Items3")})
        Me.DayOrMonth.Name = "DayOrMonth"
        Me.ToolTip1.SetToolTip(Me.DayOrMonth, resources.GetString("DayOrMonth.ToolTip"))
        '
        'ToolTip1
        '
        Me.ToolTip1.AutoPopDelay = 25000
        Me.ToolTip1.InitialDelay = 500
        Me.ToolTip1.IsBalloon = True
        Me.ToolTip1.ReshowDelay = 100
        '
        'CreditText
        '
        Me.CreditText.AcceptsTab = True
        resources.ApplyResources(Me.CreditText, "CreditText")
        Me.CreditText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.CreditText.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.CreditText.Name = "CreditText"
        Me.ToolTip1.SetToolTip(Me.CreditText, resources.GetString("CreditText.ToolTip"))
        '
        'PayOptions
        '
        resources.ApplyResources(Me.PayOptions, "PayOptions")
        Me.PayOptions.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PayOptions.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.PayOptions.FormattingEnabled = True
        Me.PayOptions.Items.AddRange(New Object() {resources.GetString("PayOptions.Items"), resources.GetString("PayOptions.Items1")})
        Me.PayOptions.Name = "PayOptions"
        Me.ToolTip1.SetToolTip(Me.PayOptions, resources.GetString("PayOptions.ToolTip"))
        '
        'StartBal
        '
        Me.StartBal.AcceptsTab = True
        resources.ApplyResources(Me.StartBal, "StartBal")
        Me.StartBal.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.StartBal.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.StartBal.Name = "StartBal"
        Me.ToolTip1.SetToolTip(Me.StartBal, resources.GetString("StartBal.ToolTip"))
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
        'TurboProz
        '
        Me.TurboProz.AcceptsTab = True
        resources.ApplyResources(Me.TurboProz, "TurboProz")
        Me.TurboProz.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TurboProz.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.TurboProz.Name = "TurboProz"
        Me.ToolTip1.SetToolTip(Me.TurboProz, resources.GetString("TurboProz.ToolTip"))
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
        'TurboPause
        '
        Me.TurboPause.AcceptsTab = True
        resources.ApplyResources(Me.TurboPause, "TurboPause")
        Me.TurboPause.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TurboPause.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.TurboPause.Name = "TurboPause"
        Me.ToolTip1.SetToolTip(Me.TurboPause, resources.GetString("TurboPause.ToolTip"))
        '
        'CreditProz
        '
        Me.CreditProz.AcceptsTab = True
        resources.ApplyResources(Me.CreditProz, "CreditProz")
        Me.CreditProz.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.CreditProz.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.CreditProz.Name = "CreditProz"
        Me.ToolTip1.SetToolTip(Me.CreditProz, resources.GetString("CreditProz.ToolTip"))
        '
        'PayIfstoped
        '
        resources.ApplyResources(Me.PayIfstoped, "PayIfstoped")
        Me.PayIfstoped.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PayIfstoped.Name = "PayIfstoped"
        Me.ToolTip1.SetToolTip(Me.PayIfstoped, resources.GetString("PayIfstoped.ToolTip"))
        Me.PayIfstoped.UseVisualStyleBackColor = True
        '
        'DelayedFeeEnable
        '
        resources.ApplyResources(Me.DelayedFeeEnable, "DelayedFeeEnable")
        Me.DelayedFeeEnable.Cursor = System.Windows.Forms.Cursors.Hand
        Me.DelayedFeeEnable.Name = "DelayedFeeEnable"
        Me.ToolTip1.SetToolTip(Me.DelayedFeeEnable, resources.GetString("DelayedFeeEnable.ToolTip"))
        Me.DelayedFeeEnable.UseVisualStyleBackColor = True
        '
        'DelayedFeeAddDays
        '
        Me.DelayedFeeAddDays.AcceptsTab = True
        resources.ApplyResources(Me.DelayedFeeAddDays, "DelayedFeeAddDays")
        Me.DelayedFeeAddDays.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.DelayedFeeAddDays.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.DelayedFeeAddDays.Name = "DelayedFeeAddDays"
        Me.ToolTip1.SetToolTip(Me.DelayedFeeAddDays, resources.GetString("DelayedFeeAddDays.ToolTip"))
        '
        'DelayedFeeAddMoney
        '
        Me.DelayedFeeAddMoney.AcceptsTab = True
        resources.ApplyResources(Me.DelayedFeeAddMoney, "DelayedFeeAddMoney")
        Me.DelayedFeeAddMoney.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.DelayedFeeAddMoney.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.DelayedFeeAddMoney.Name = "DelayedFeeAddMoney"
        Me.ToolTip1.SetToolTip(Me.DelayedFeeAddMoney, resources.GetString("DelayedFeeAddMoney.ToolTip"))
        '
        'DelayedFeeLen
        '
        Me.DelayedFeeLen.AcceptsTab = True
        resources.ApplyResources(Me.DelayedFeeLen, "DelayedFeeLen")
        Me.DelayedFeeLen.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.DelayedFeeLen.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.DelayedFeeLen.Name = "DelayedFeeLen"
        Me.ToolTip1.SetToolTip(Me.DelayedFeeLen, resources.GetString("DelayedFeeLen.ToolTip"))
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
        resources.ApplyResources(Me.Button6, "Button6")
        Me.Button6.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button6.Name = "Button6"
        Me.ToolTip1.SetToolTip(Me.Button6, resources.GetString("Button6.ToolTip"))
        Me.Button6.UseVisualStyleBackColor = True
        '
        'Button5
        '
        resources.ApplyResources(Me.Button5, "Button5")
        Me.Button5.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button5.Name = "Button5"
        Me.ToolTip1.SetToolTip(Me.Button5, resources.GetString("Button5.ToolTip"))
        Me.Button5.UseVisualStyleBackColor = True
        '
        'TxText
        '
        Me.TxText.AcceptsTab = True
        resources.ApplyResources(Me.TxText, "TxText")
        Me.TxText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TxText.Name = "TxText"
        Me.ToolTip1.SetToolTip(Me.TxText, resources.GetString("TxText.ToolTip"))
        '
        'RxText
        '
        Me.RxText.AcceptsTab = True
        resources.ApplyResources(Me.RxText, "RxText")
        Me.RxText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.RxText.Name = "RxText"
        Me.ToolTip1.SetToolTip(Me.RxText, resources.GetString("RxText.ToolTip"))
        '
        'LimitsOnOFF
        '
        resources.ApplyResources(Me.LimitsOnOFF, "LimitsOnOFF")
        Me.LimitsOnOFF.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LimitsOnOFF.Name = "LimitsOnOFF"
        Me.ToolTip1.SetToolTip(Me.LimitsOnOFF, resources.GetString("LimitsOnOFF.ToolTip"))
        Me.LimitsOnOFF.UseVisualStyleBackColor = True
        '
        'BurstTime
        '
        resources.ApplyResources(Me.BurstTime, "BurstTime")
        Me.BurstTime.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.BurstTime.Name = "BurstTime"
        Me.ToolTip1.SetToolTip(Me.BurstTime, resources.GetString("BurstTime.ToolTip"))
        '
        'BurstProz
        '
        resources.ApplyResources(Me.BurstProz, "BurstProz")
        Me.BurstProz.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.BurstProz.Name = "BurstProz"
        Me.ToolTip1.SetToolTip(Me.BurstProz, resources.GetString("BurstProz.ToolTip"))
        '
        'PriorityBOX
        '
        resources.ApplyResources(Me.PriorityBOX, "PriorityBOX")
        Me.PriorityBOX.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PriorityBOX.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.PriorityBOX.FormattingEnabled = True
        Me.PriorityBOX.Items.AddRange(New Object() {resources.GetString("PriorityBOX.Items"), resources.GetString("PriorityBOX.Items1"), resources.GetString("PriorityBOX.Items2"), resources.GetString("PriorityBOX.Items3"), resources.GetString("PriorityBOX.Items4"), resources.GetString("PriorityBOX.Items5"), resources.GetString("PriorityBOX.Items6"), resources.GetString("PriorityBOX.Items7")})
        Me.PriorityBOX.Name = "PriorityBOX"
        Me.ToolTip1.SetToolTip(Me.PriorityBOX, resources.GetString("PriorityBOX.ToolTip"))
        '
        'LinkedList
        '
        Me.LinkedList.AcceptsTab = True
        resources.ApplyResources(Me.LinkedList, "LinkedList")
        Me.LinkedList.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LinkedList.Name = "LinkedList"
        Me.ToolTip1.SetToolTip(Me.LinkedList, resources.GetString("LinkedList.ToolTip"))
        '
        'CallerID
        '
        resources.ApplyResources(Me.CallerID, "CallerID")
        Me.CallerID.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CallerID.Name = "CallerID"
        Me.ToolTip1.SetToolTip(Me.CallerID, resources.GetString("CallerID.ToolTip"))
        Me.CallerID.UseVisualStyleBackColor = True
        '
        'CallerIDMode
        '
        resources.ApplyResources(Me.CallerIDMode, "CallerIDMode")
        Me.CallerIDMode.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CallerIDMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CallerIDMode.FormattingEnabled = True
        Me.CallerIDMode.Items.AddRange(New Object() {resources.GetString("CallerIDMode.Items"), resources.GetString("CallerIDMode.Items1"), resources.GetString("CallerIDMode.Items2")})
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
        resources.ApplyResources(Me.PoolCombo, "PoolCombo")
        Me.PoolCombo.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PoolCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.PoolCombo.FormattingEnabled = True
        Me.PoolCombo.Name = "PoolCombo"
        Me.ToolTip1.SetToolTip(Me.PoolCombo, resources.GetString("PoolCombo.ToolTip"))
        '
        'DHCPinInterface
        '
        resources.ApplyResources(Me.DHCPinInterface, "DHCPinInterface")
        Me.DHCPinInterface.Cursor = System.Windows.Forms.Cursors.Hand
        Me.DHCPinInterface.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DHCPinInterface.FormattingEnabled = True
        Me.DHCPinInterface.Name = "DHCPinInterface"
        Me.ToolTip1.SetToolTip(Me.DHCPinInterface, resources.GetString("DHCPinInterface.ToolTip"))
        '
        'PayTime
        '
        resources.ApplyResources(Me.PayTime, "PayTime")
        Me.PayTime.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PayTime.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.PayTime.FormattingEnabled = True
        Me.PayTime.Items.AddRange(New Object() {resources.GetString("PayTime.Items"), resources.GetString("PayTime.Items1")})
        Me.PayTime.Name = "PayTime"
        Me.ToolTip1.SetToolTip(Me.PayTime, resources.GetString("PayTime.ToolTip"))
        '
        'PortPay
        '
        Me.PortPay.AcceptsTab = True
        resources.ApplyResources(Me.PortPay, "PortPay")
        Me.PortPay.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PortPay.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.PortPay.Name = "PortPay"
        Me.ToolTip1.SetToolTip(Me.PortPay, resources.GetString("PortPay.ToolTip"))
        '
        'DelayedFeeOnlyOnInMonth
        '
        resources.ApplyResources(Me.DelayedFeeOnlyOnInMonth, "DelayedFeeOnlyOnInMonth")
        Me.DelayedFeeOnlyOnInMonth.Cursor = System.Windows.Forms.Cursors.Hand
        Me.DelayedFeeOnlyOnInMonth.Name = "DelayedFeeOnlyOnInMonth"
        Me.ToolTip1.SetToolTip(Me.DelayedFeeOnlyOnInMonth, resources.GetString("DelayedFeeOnlyOnInMonth.ToolTip"))
        Me.DelayedFeeOnlyOnInMonth.UseVisualStyleBackColor = True
        '
        'ChangeTarifTerms2
        '
        Me.ChangeTarifTerms2.AcceptsTab = True
        resources.ApplyResources(Me.ChangeTarifTerms2, "ChangeTarifTerms2")
        Me.ChangeTarifTerms2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ChangeTarifTerms2.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.ChangeTarifTerms2.Name = "ChangeTarifTerms2"
        Me.ToolTip1.SetToolTip(Me.ChangeTarifTerms2, resources.GetString("ChangeTarifTerms2.ToolTip"))
        '
        'PoolCombo2
        '
        resources.ApplyResources(Me.PoolCombo2, "PoolCombo2")
        Me.PoolCombo2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PoolCombo2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.PoolCombo2.FormattingEnabled = True
        Me.PoolCombo2.Name = "PoolCombo2"
        Me.ToolTip1.SetToolTip(Me.PoolCombo2, resources.GetString("PoolCombo2.ToolTip"))
        '
        'GetoutAfterPeriod
        '
        resources.ApplyResources(Me.GetoutAfterPeriod, "GetoutAfterPeriod")
        Me.GetoutAfterPeriod.Checked = True
        Me.GetoutAfterPeriod.CheckState = System.Windows.Forms.CheckState.Checked
        Me.GetoutAfterPeriod.Cursor = System.Windows.Forms.Cursors.Hand
        Me.GetoutAfterPeriod.Name = "GetoutAfterPeriod"
        Me.ToolTip1.SetToolTip(Me.GetoutAfterPeriod, resources.GetString("GetoutAfterPeriod.ToolTip"))
        Me.GetoutAfterPeriod.UseVisualStyleBackColor = True
        '
        'DefInterface
        '
        resources.ApplyResources(Me.DefInterface, "DefInterface")
        Me.DefInterface.Cursor = System.Windows.Forms.Cursors.Hand
        Me.DefInterface.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DefInterface.FormattingEnabled = True
        Me.DefInterface.Name = "DefInterface"
        Me.ToolTip1.SetToolTip(Me.DefInterface, resources.GetString("DefInterface.ToolTip"))
        '
        'Button2
        '
        resources.ApplyResources(Me.Button2, "Button2")
        Me.Button2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button2.Name = "Button2"
        Me.ToolTip1.SetToolTip(Me.Button2, resources.GetString("Button2.ToolTip"))
        Me.Button2.UseVisualStyleBackColor = True
        '
        'BlockedSpeed
        '
        Me.BlockedSpeed.AcceptsTab = True
        resources.ApplyResources(Me.BlockedSpeed, "BlockedSpeed")
        Me.BlockedSpeed.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.BlockedSpeed.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.BlockedSpeed.Name = "BlockedSpeed"
        Me.ToolTip1.SetToolTip(Me.BlockedSpeed, resources.GetString("BlockedSpeed.ToolTip"))
        '
        'PPPprofile
        '
        resources.ApplyResources(Me.PPPprofile, "PPPprofile")
        Me.PPPprofile.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PPPprofile.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.PPPprofile.FormattingEnabled = True
        Me.PPPprofile.Name = "PPPprofile"
        Me.ToolTip1.SetToolTip(Me.PPPprofile, resources.GetString("PPPprofile.ToolTip"))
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
        'PPPprofile2
        '
        resources.ApplyResources(Me.PPPprofile2, "PPPprofile2")
        Me.PPPprofile2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PPPprofile2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.PPPprofile2.FormattingEnabled = True
        Me.PPPprofile2.Name = "PPPprofile2"
        Me.ToolTip1.SetToolTip(Me.PPPprofile2, resources.GetString("PPPprofile2.ToolTip"))
        '
        'AfterChangeTarifUseRecalculate
        '
        resources.ApplyResources(Me.AfterChangeTarifUseRecalculate, "AfterChangeTarifUseRecalculate")
        Me.AfterChangeTarifUseRecalculate.Checked = True
        Me.AfterChangeTarifUseRecalculate.CheckState = System.Windows.Forms.CheckState.Checked
        Me.AfterChangeTarifUseRecalculate.Cursor = System.Windows.Forms.Cursors.Hand
        Me.AfterChangeTarifUseRecalculate.Name = "AfterChangeTarifUseRecalculate"
        Me.ToolTip1.SetToolTip(Me.AfterChangeTarifUseRecalculate, resources.GetString("AfterChangeTarifUseRecalculate.ToolTip"))
        Me.AfterChangeTarifUseRecalculate.UseVisualStyleBackColor = True
        '
        'RefreshIP
        '
        resources.ApplyResources(Me.RefreshIP, "RefreshIP")
        Me.RefreshIP.Cursor = System.Windows.Forms.Cursors.Hand
        Me.RefreshIP.Name = "RefreshIP"
        Me.ToolTip1.SetToolTip(Me.RefreshIP, resources.GetString("RefreshIP.ToolTip"))
        Me.RefreshIP.UseVisualStyleBackColor = True
        '
        'ContractPreffix
        '
        resources.ApplyResources(Me.ContractPreffix, "ContractPreffix")
        Me.ContractPreffix.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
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
        Me.SelectCashiers.UseVisualStyleBackColor = True
        '
        'PersButton
        '
        resources.ApplyResources(Me.PersButton, "PersButton")
        Me.PersButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PersButton.Name = "PersButton"
        Me.ToolTip1.SetToolTip(Me.PersButton, resources.GetString("PersButton.ToolTip"))
        Me.PersButton.UseVisualStyleBackColor = True
        '
        'GroupsManagerStart
        '
        resources.ApplyResources(Me.GroupsManagerStart, "GroupsManagerStart")
        Me.GroupsManagerStart.Cursor = System.Windows.Forms.Cursors.Hand
        Me.GroupsManagerStart.Name = "GroupsManagerStart"
        Me.ToolTip1.SetToolTip(Me.GroupsManagerStart, resources.GetString("GroupsManagerStart.ToolTip"))
        Me.GroupsManagerStart.UseVisualStyleBackColor = True
        '
        'Button3
        '
        resources.ApplyResources(Me.Button3, "Button3")
        Me.Button3.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button3.Name = "Button3"
        Me.ToolTip1.SetToolTip(Me.Button3, resources.GetString("Button3.ToolTip"))
        Me.Button3.UseVisualStyleBackColor = True
        '
        'DelayedFeeCost
        '
        Me.DelayedFeeCost.AcceptsTab = True
        resources.ApplyResources(Me.DelayedFeeCost, "DelayedFeeCost")
        Me.DelayedFeeCost.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.DelayedFeeCost.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.DelayedFeeCost.Name = "DelayedFeeCost"
        Me.ToolTip1.SetToolTip(Me.DelayedFeeCost, resources.GetString("DelayedFeeCost.ToolTip"))
        '
        'AlwaysFullPay
        '
        resources.ApplyResources(Me.AlwaysFullPay, "AlwaysFullPay")
        Me.AlwaysFullPay.Cursor = System.Windows.Forms.Cursors.Hand
        Me.AlwaysFullPay.Name = "AlwaysFullPay"
        Me.ToolTip1.SetToolTip(Me.AlwaysFullPay, resources.GetString("AlwaysFullPay.ToolTip"))
        Me.AlwaysFullPay.UseVisualStyleBackColor = True
        '
        'DayOrMonth2
        '
        resources.ApplyResources(Me.DayOrMonth2, "DayOrMonth2")
        Me.DayOrMonth2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.DayOrMonth2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DayOrMonth2.FormattingEnabled = True
        Me.DayOrMonth2.Items.AddRange(New Object() {resources.GetString("DayOrMonth2.Items"), resources.GetString("DayOrMonth2.Items1")})
        Me.DayOrMonth2.Name = "DayOrMonth2"
        Me.ToolTip1.SetToolTip(Me.DayOrMonth2, resources.GetString("DayOrMonth2.ToolTip"))
        '
        'Button4
        '
        resources.ApplyResources(Me.Button4, "Button4")
        Me.Button4.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button4.Name = "Button4"
        Me.ToolTip1.SetToolTip(Me.Button4, resources.GetString("Button4.ToolTip"))
        Me.Button4.UseVisualStyleBackColor = True
        '
        'PayWithSubscriptionFee
        '
        resources.ApplyResources(Me.PayWithSubscriptionFee, "PayWithSubscriptionFee")
        Me.PayWithSubscriptionFee.Checked = True
        Me.PayWithSubscriptionFee.CheckState = System.Windows.Forms.CheckState.Checked
        Me.PayWithSubscriptionFee.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PayWithSubscriptionFee.Name = "PayWithSubscriptionFee"
        Me.ToolTip1.SetToolTip(Me.PayWithSubscriptionFee, resources.GetString("PayWithSubscriptionFee.ToolTip"))
        Me.PayWithSubscriptionFee.UseVisualStyleBackColor = True
        '
        'FeeTime
        '
        Me.FeeTime.AcceptsTab = True
        resources.ApplyResources(Me.FeeTime, "FeeTime")
        Me.FeeTime.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.FeeTime.Name = "FeeTime"
        Me.ToolTip1.SetToolTip(Me.FeeTime, resources.GetString("FeeTime.ToolTip"))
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
        'PartPay
        '
        resources.ApplyResources(Me.PartPay, "PartPay")
        Me.PartPay.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PartPay.Name = "PartPay"
        Me.ToolTip1.SetToolTip(Me.PartPay, resources.GetString("PartPay.ToolTip"))
        Me.PartPay.UseVisualStyleBackColor = True
        '
        'OutInterface2
        '
        resources.ApplyResources(Me.OutInterface2, "OutInterface2")
        Me.OutInterface2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.OutInterface2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.OutInterface2.FormattingEnabled = True
        Me.OutInterface2.Name = "OutInterface2"
        Me.ToolTip1.SetToolTip(Me.OutInterface2, resources.GetString("OutInterface2.ToolTip"))
        '
        'Button7
        '
        resources.ApplyResources(Me.Button7, "Button7")
        Me.Button7.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button7.Image = My.Resources.Resources.wizard1_5502
        Me.Button7.Name = "Button7"
        Me.ToolTip1.SetToolTip(Me.Button7, resources.GetString("Button7.ToolTip"))
        Me.Button7.UseVisualStyleBackColor = True
        '
        'FreeTraf
        '
        Me.FreeTraf.AcceptsTab = True
        resources.ApplyResources(Me.FreeTraf, "FreeTraf")
        Me.FreeTraf.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.FreeTraf.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.FreeTraf.Name = "FreeTraf"
        Me.ToolTip1.SetToolTip(Me.FreeTraf, resources.GetString("FreeTraf.ToolTip"))
        '
        'Information
        '
        Me.Information.AcceptsTab = True
        resources.ApplyResources(Me.Information, "Information")
        Me.Information.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Information.Name = "Information"
        Me.ToolTip1.SetToolTip(Me.Information, resources.GetString("Information.ToolTip"))
        '
        'BlockIfNoMoneyToPay
        '
        resources.ApplyResources(Me.BlockIfNoMoneyToPay, "BlockIfNoMoneyToPay")
        Me.BlockIfNoMoneyToPay.Cursor = System.Windows.Forms.Cursors.Hand
        Me.BlockIfNoMoneyToPay.Name = "BlockIfNoMoneyToPay"
        Me.ToolTip1.SetToolTip(Me.BlockIfNoMoneyToPay, resources.GetString("BlockIfNoMoneyToPay.ToolTip"))
        Me.BlockIfNoMoneyToPay.UseVisualStyleBackColor = True
        '
        'SQkind
        '
        resources.ApplyResources(Me.SQkind, "SQkind")
        Me.SQkind.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SQkind.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.SQkind.FormattingEnabled = True
        Me.SQkind.Items.AddRange(New Object() {resources.GetString("SQkind.Items"), resources.GetString("SQkind.Items1"), resources.GetString("SQkind.Items2")})
        Me.SQkind.Name = "SQkind"
        Me.ToolTip1.SetToolTip(Me.SQkind, resources.GetString("SQkind.ToolTip"))
        '
        'TurboEnabled
        '
        resources.ApplyResources(Me.TurboEnabled, "TurboEnabled")
        Me.TurboEnabled.Cursor = System.Windows.Forms.Cursors.Hand
        Me.TurboEnabled.Name = "TurboEnabled"
        Me.ToolTip1.SetToolTip(Me.TurboEnabled, resources.GetString("TurboEnabled.ToolTip"))
        Me.TurboEnabled.UseVisualStyleBackColor = True
        '
        'ReservingEnabled
        '
        resources.ApplyResources(Me.ReservingEnabled, "ReservingEnabled")
        Me.ReservingEnabled.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ReservingEnabled.Name = "ReservingEnabled"
        Me.ToolTip1.SetToolTip(Me.ReservingEnabled, resources.GetString("ReservingEnabled.ToolTip"))
        Me.ReservingEnabled.UseVisualStyleBackColor = True
        '
        'TurbosBOX
        '
        resources.ApplyResources(Me.TurbosBOX, "TurbosBOX")
        Me.TurbosBOX.Cursor = System.Windows.Forms.Cursors.Hand
        Me.TurbosBOX.DropDownHeight = 100
        Me.TurbosBOX.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TurbosBOX.DropDownWidth = 155
        Me.TurbosBOX.FormattingEnabled = True
        Me.TurbosBOX.Name = "TurbosBOX"
        Me.TurbosBOX.Tag = "0"
        Me.ToolTip1.SetToolTip(Me.TurbosBOX, resources.GetString("TurbosBOX.ToolTip"))
        '
        'CreditsBOX
        '
        resources.ApplyResources(Me.CreditsBOX, "CreditsBOX")
        Me.CreditsBOX.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CreditsBOX.DropDownHeight = 100
        Me.CreditsBOX.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CreditsBOX.DropDownWidth = 155
        Me.CreditsBOX.FormattingEnabled = True
        Me.CreditsBOX.Name = "CreditsBOX"
        Me.CreditsBOX.Tag = "0"
        Me.ToolTip1.SetToolTip(Me.CreditsBOX, resources.GetString("CreditsBOX.ToolTip"))
        '
        'OnlyStaticMAC
        '
        resources.ApplyResources(Me.OnlyStaticMAC, "OnlyStaticMAC")
        Me.OnlyStaticMAC.Checked = True
        Me.OnlyStaticMAC.CheckState = System.Windows.Forms.CheckState.Checked
        Me.OnlyStaticMAC.Cursor = System.Windows.Forms.Cursors.Hand
        Me.OnlyStaticMAC.Name = "OnlyStaticMAC"
        Me.ToolTip1.SetToolTip(Me.OnlyStaticMAC, resources.GetString("OnlyStaticMAC.ToolTip"))
        Me.OnlyStaticMAC.UseVisualStyleBackColor = True
        '
        'TurboGroup
        '
        resources.ApplyResources(Me.TurboGroup, "TurboGroup")
        Me.TurboGroup.Controls.Add(Me.TurboProzTx)
        Me.TurboGroup.Controls.Add(Me.Label66)
        Me.TurboGroup.Controls.Add(Me.PayWithSubscriptionFee)
        Me.TurboGroup.Controls.Add(Me.TurboOnOff)
        Me.TurboGroup.Controls.Add(Me.TurboType)
        Me.TurboGroup.Controls.Add(Me.Label18)
        Me.TurboGroup.Controls.Add(Me.TurboPause)
        Me.TurboGroup.Controls.Add(Me.Label19)
        Me.TurboGroup.Controls.Add(Me.CurrencyLBL4)
        Me.TurboGroup.Controls.Add(Me.TurboCost)
        Me.TurboGroup.Controls.Add(Me.Label17)
        Me.TurboGroup.Controls.Add(Me.TurboProz)
        Me.TurboGroup.Controls.Add(Me.Label14)
        Me.TurboGroup.Controls.Add(Me.Label11)
        Me.TurboGroup.Controls.Add(Me.TurboLen)
        Me.TurboGroup.Controls.Add(Me.Label12)
        Me.TurboGroup.Name = "TurboGroup"
        Me.TurboGroup.TabStop = False
        Me.ToolTip1.SetToolTip(Me.TurboGroup, resources.GetString("TurboGroup.ToolTip"))
        '
        'Label66
        '
        resources.ApplyResources(Me.Label66, "Label66")
        Me.Label66.Name = "Label66"
        Me.ToolTip1.SetToolTip(Me.Label66, resources.GetString("Label66.ToolTip"))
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
        'Label17
        '
        resources.ApplyResources(Me.Label17, "Label17")
        Me.Label17.Name = "Label17"
        Me.ToolTip1.SetToolTip(Me.Label17, resources.GetString("Label17.ToolTip"))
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
        'Label12
        '
        resources.ApplyResources(Me.Label12, "Label12")
        Me.Label12.Name = "Label12"
        Me.ToolTip1.SetToolTip(Me.Label12, resources.GetString("Label12.ToolTip"))
        '
        'Label9
        '
        resources.ApplyResources(Me.Label9, "Label9")
        Me.Label9.Name = "Label9"
        Me.ToolTip1.SetToolTip(Me.Label9, resources.GetString("Label9.ToolTip"))
        '
        'CurrencyLBL1
        '
        resources.ApplyResources(Me.CurrencyLBL1, "CurrencyLBL1")
        Me.CurrencyLBL1.Name = "CurrencyLBL1"
        Me.ToolTip1.SetToolTip(Me.CurrencyLBL1, resources.GetString("CurrencyLBL1.ToolTip"))
        '
        'GroupBox1
        '
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Controls.Add(Me.BlockIfNoMoneyToPay)
        Me.GroupBox1.Controls.Add(Me.MinTrafPanel)
        Me.GroupBox1.Controls.Add(Me.PeriodPanel)
        Me.GroupBox1.Controls.Add(Me.Label75)
        Me.GroupBox1.Controls.Add(Me.AlwaysFullPay)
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
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        Me.ToolTip1.SetToolTip(Me.GroupBox1, resources.GetString("GroupBox1.ToolTip"))
        '
        'MinTrafPanel
        '
        resources.ApplyResources(Me.MinTrafPanel, "MinTrafPanel")
        Me.MinTrafPanel.Controls.Add(Me.Label72)
        Me.MinTrafPanel.Controls.Add(Me.MinTrafficSize)
        Me.MinTrafPanel.Name = "MinTrafPanel"
        Me.ToolTip1.SetToolTip(Me.MinTrafPanel, resources.GetString("MinTrafPanel.ToolTip"))
        '
        'Label72
        '
        resources.ApplyResources(Me.Label72, "Label72")
        Me.Label72.Name = "Label72"
        Me.ToolTip1.SetToolTip(Me.Label72, resources.GetString("Label72.ToolTip"))
        '
        'MinTrafficSize
        '
        Me.MinTrafficSize.AcceptsTab = True
        resources.ApplyResources(Me.MinTrafficSize, "MinTrafficSize")
        Me.MinTrafficSize.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.MinTrafficSize.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.MinTrafficSize.Name = "MinTrafficSize"
        Me.ToolTip1.SetToolTip(Me.MinTrafficSize, resources.GetString("MinTrafficSize.ToolTip"))
        '
        'PeriodPanel
        '
        resources.ApplyResources(Me.PeriodPanel, "PeriodPanel")
        Me.PeriodPanel.Controls.Add(Me.DayOrMonth2)
        Me.PeriodPanel.Controls.Add(Me.Label20)
        Me.PeriodPanel.Name = "PeriodPanel"
        Me.ToolTip1.SetToolTip(Me.PeriodPanel, resources.GetString("PeriodPanel.ToolTip"))
        '
        'Label20
        '
        resources.ApplyResources(Me.Label20, "Label20")
        Me.Label20.Name = "Label20"
        Me.ToolTip1.SetToolTip(Me.Label20, resources.GetString("Label20.ToolTip"))
        '
        'Label75
        '
        resources.ApplyResources(Me.Label75, "Label75")
        Me.Label75.Name = "Label75"
        Me.ToolTip1.SetToolTip(Me.Label75, resources.GetString("Label75.ToolTip"))
        '
        'DefaultBallancePanel
        '
        resources.ApplyResources(Me.DefaultBallancePanel, "DefaultBallancePanel")
        Me.DefaultBallancePanel.Controls.Add(Me.DefaultBallanceOption2)
        Me.DefaultBallancePanel.Controls.Add(Me.DefaultBallanceOption1)
        Me.DefaultBallancePanel.Name = "DefaultBallancePanel"
        Me.DefaultBallancePanel.TabStop = False
        Me.ToolTip1.SetToolTip(Me.DefaultBallancePanel, resources.GetString("DefaultBallancePanel.ToolTip"))
        '
        'DefaultBallanceOption2
        '
        resources.ApplyResources(Me.DefaultBallanceOption2, "DefaultBallanceOption2")
        Me.DefaultBallanceOption2.Checked = True
        Me.DefaultBallanceOption2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.DefaultBallanceOption2.Name = "DefaultBallanceOption2"
        Me.DefaultBallanceOption2.TabStop = True
        Me.ToolTip1.SetToolTip(Me.DefaultBallanceOption2, resources.GetString("DefaultBallanceOption2.ToolTip"))
        Me.DefaultBallanceOption2.UseVisualStyleBackColor = True
        '
        'DefaultBallanceOption1
        '
        resources.ApplyResources(Me.DefaultBallanceOption1, "DefaultBallanceOption1")
        Me.DefaultBallanceOption1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.DefaultBallanceOption1.Name = "DefaultBallanceOption1"
        Me.ToolTip1.SetToolTip(Me.DefaultBallanceOption1, resources.GetString("DefaultBallanceOption1.ToolTip"))
        Me.DefaultBallanceOption1.UseVisualStyleBackColor = True
        '
        'DatePanel
        '
        resources.ApplyResources(Me.DatePanel, "DatePanel")
        Me.DatePanel.Controls.Add(Me.Label15)
        Me.DatePanel.Controls.Add(Me.TarifFeeDate)
        Me.DatePanel.Controls.Add(Me.Label35)
        Me.DatePanel.Name = "DatePanel"
        Me.ToolTip1.SetToolTip(Me.DatePanel, resources.GetString("DatePanel.ToolTip"))
        '
        'Label15
        '
        resources.ApplyResources(Me.Label15, "Label15")
        Me.Label15.Name = "Label15"
        Me.ToolTip1.SetToolTip(Me.Label15, resources.GetString("Label15.ToolTip"))
        '
        'TarifFeeDate
        '
        Me.TarifFeeDate.AcceptsTab = True
        resources.ApplyResources(Me.TarifFeeDate, "TarifFeeDate")
        Me.TarifFeeDate.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TarifFeeDate.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.TarifFeeDate.Name = "TarifFeeDate"
        Me.ToolTip1.SetToolTip(Me.TarifFeeDate, resources.GetString("TarifFeeDate.ToolTip"))
        '
        'Label35
        '
        resources.ApplyResources(Me.Label35, "Label35")
        Me.Label35.Name = "Label35"
        Me.ToolTip1.SetToolTip(Me.Label35, resources.GetString("Label35.ToolTip"))
        '
        'CurrencyLBL5
        '
        resources.ApplyResources(Me.CurrencyLBL5, "CurrencyLBL5")
        Me.CurrencyLBL5.Name = "CurrencyLBL5"
        Me.ToolTip1.SetToolTip(Me.CurrencyLBL5, resources.GetString("CurrencyLBL5.ToolTip"))
        '
        'Label47
        '
        resources.ApplyResources(Me.Label47, "Label47")
        Me.Label47.Name = "Label47"
        Me.ToolTip1.SetToolTip(Me.Label47, resources.GetString("Label47.ToolTip"))
        '
        'Label45
        '
        resources.ApplyResources(Me.Label45, "Label45")
        Me.Label45.Name = "Label45"
        Me.ToolTip1.SetToolTip(Me.Label45, resources.GetString("Label45.ToolTip"))
        '
        'CurrencyLBL3
        '
        resources.ApplyResources(Me.CurrencyLBL3, "CurrencyLBL3")
        Me.CurrencyLBL3.Name = "CurrencyLBL3"
        Me.ToolTip1.SetToolTip(Me.CurrencyLBL3, resources.GetString("CurrencyLBL3.ToolTip"))
        '
        'Label7
        '
        resources.ApplyResources(Me.Label7, "Label7")
        Me.Label7.Name = "Label7"
        Me.ToolTip1.SetToolTip(Me.Label7, resources.GetString("Label7.ToolTip"))
        '
        'Label16
        '
        resources.ApplyResources(Me.Label16, "Label16")
        Me.Label16.Name = "Label16"
        Me.ToolTip1.SetToolTip(Me.Label16, resources.GetString("Label16.ToolTip"))
        '
        'Label53
        '
        resources.ApplyResources(Me.Label53, "Label53")
        Me.Label53.Name = "Label53"
        Me.ToolTip1.SetToolTip(Me.Label53, resources.GetString("Label53.ToolTip"))
        '
        'Button1
        '
        resources.ApplyResources(Me.Button1, "Button1")
        Me.Button1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button1.Name = "Button1"
        Me.ToolTip1.SetToolTip(Me.Button1, resources.GetString("Button1.ToolTip"))
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        Me.ToolTip1.SetToolTip(Me.Label2, resources.GetString("Label2.ToolTip"))
        '
        'CurrencyLBL0
        '
        resources.ApplyResources(Me.CurrencyLBL0, "CurrencyLBL0")
        Me.CurrencyLBL0.Name = "CurrencyLBL0"
        Me.ToolTip1.SetToolTip(Me.CurrencyLBL0, resources.GetString("CurrencyLBL0.ToolTip"))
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
        Me.ToolTip1.SetToolTip(Me.TabControl1, resources.GetString("TabControl1.ToolTip"))
        '
        'TabPage1
        '
        resources.ApplyResources(Me.TabPage1, "TabPage1")
        Me.TabPage1.Controls.Add(Me.GroupBox3)
        Me.TabPage1.Controls.Add(Me.GroupBox4)
        Me.TabPage1.Name = "TabPage1"
        Me.ToolTip1.SetToolTip(Me.TabPage1, resources.GetString("TabPage1.ToolTip"))
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        resources.ApplyResources(Me.GroupBox3, "GroupBox3")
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
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.TabStop = False
        Me.ToolTip1.SetToolTip(Me.GroupBox3, resources.GetString("GroupBox3.ToolTip"))
        '
        'Label76
        '
        resources.ApplyResources(Me.Label76, "Label76")
        Me.Label76.Name = "Label76"
        Me.ToolTip1.SetToolTip(Me.Label76, resources.GetString("Label76.ToolTip"))
        '
        'AccessWhenBlockedType
        '
        resources.ApplyResources(Me.AccessWhenBlockedType, "AccessWhenBlockedType")
        Me.AccessWhenBlockedType.Cursor = System.Windows.Forms.Cursors.Hand
        Me.AccessWhenBlockedType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.AccessWhenBlockedType.FormattingEnabled = True
        Me.AccessWhenBlockedType.Items.AddRange(New Object() {resources.GetString("AccessWhenBlockedType.Items"), resources.GetString("AccessWhenBlockedType.Items1")})
        Me.AccessWhenBlockedType.Name = "AccessWhenBlockedType"
        Me.ToolTip1.SetToolTip(Me.AccessWhenBlockedType, resources.GetString("AccessWhenBlockedType.ToolTip"))
        '
        'CreditSpeedType
        '
        resources.ApplyResources(Me.CreditSpeedType, "CreditSpeedType")
        Me.CreditSpeedType.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CreditSpeedType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CreditSpeedType.FormattingEnabled = True
        Me.CreditSpeedType.Items.AddRange(New Object() {resources.GetString("CreditSpeedType.Items"), resources.GetString("CreditSpeedType.Items1")})
        Me.CreditSpeedType.Name = "CreditSpeedType"
        Me.ToolTip1.SetToolTip(Me.CreditSpeedType, resources.GetString("CreditSpeedType.ToolTip"))
        '
        'TrafCostOut
        '
        Me.TrafCostOut.AcceptsTab = True
        resources.ApplyResources(Me.TrafCostOut, "TrafCostOut")
        Me.TrafCostOut.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TrafCostOut.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.TrafCostOut.Name = "TrafCostOut"
        Me.ToolTip1.SetToolTip(Me.TrafCostOut, resources.GetString("TrafCostOut.ToolTip"))
        '
        'Label36
        '
        resources.ApplyResources(Me.Label36, "Label36")
        Me.Label36.Name = "Label36"
        Me.ToolTip1.SetToolTip(Me.Label36, resources.GetString("Label36.ToolTip"))
        '
        'CurrencyLBL2
        '
        resources.ApplyResources(Me.CurrencyLBL2, "CurrencyLBL2")
        Me.CurrencyLBL2.Name = "CurrencyLBL2"
        Me.ToolTip1.SetToolTip(Me.CurrencyLBL2, resources.GetString("CurrencyLBL2.ToolTip"))
        '
        'Label51
        '
        resources.ApplyResources(Me.Label51, "Label51")
        Me.Label51.Name = "Label51"
        Me.ToolTip1.SetToolTip(Me.Label51, resources.GetString("Label51.ToolTip"))
        '
        'Label52
        '
        resources.ApplyResources(Me.Label52, "Label52")
        Me.Label52.Name = "Label52"
        Me.ToolTip1.SetToolTip(Me.Label52, resources.GetString("Label52.ToolTip"))
        '
        'TikPanel
        '
        resources.ApplyResources(Me.TikPanel, "TikPanel")
        Me.TikPanel.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(222, Byte), Integer), CType(CType(222, Byte), Integer))
        Me.TikPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TikPanel.Controls.Add(Me.Label38)
        Me.TikPanel.Name = "TikPanel"
        Me.ToolTip1.SetToolTip(Me.TikPanel, resources.GetString("TikPanel.ToolTip"))
        '
        'Label38
        '
        resources.ApplyResources(Me.Label38, "Label38")
        Me.Label38.Name = "Label38"
        Me.ToolTip1.SetToolTip(Me.Label38, resources.GetString("Label38.ToolTip"))
        '
        'Label21
        '
        resources.ApplyResources(Me.Label21, "Label21")
        Me.Label21.Name = "Label21"
        Me.ToolTip1.SetToolTip(Me.Label21, resources.GetString("Label21.ToolTip"))
        '
        'GroupBox4
        '
        resources.ApplyResources(Me.GroupBox4, "GroupBox4")
        Me.GroupBox4.Controls.Add(Me.Label6)
        Me.GroupBox4.Controls.Add(Me.LinkedList)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.TabStop = False
        Me.ToolTip1.SetToolTip(Me.GroupBox4, resources.GetString("GroupBox4.ToolTip"))
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.Name = "Label6"
        Me.ToolTip1.SetToolTip(Me.Label6, resources.GetString("Label6.ToolTip"))
        '
        'TabPage5
        '
        resources.ApplyResources(Me.TabPage5, "TabPage5")
        Me.TabPage5.Controls.Add(Me.LimitsOnOFF)
        Me.TabPage5.Controls.Add(Me.LimitsBox)
        Me.TabPage5.Name = "TabPage5"
        Me.ToolTip1.SetToolTip(Me.TabPage5, resources.GetString("TabPage5.ToolTip"))
        Me.TabPage5.UseVisualStyleBackColor = True
        '
        'LimitsBox
        '
        resources.ApplyResources(Me.LimitsBox, "LimitsBox")
        Me.LimitsBox.Controls.Add(Me.Panel3)
        Me.LimitsBox.Controls.Add(Me.PriorityPanel)
        Me.LimitsBox.Controls.Add(Me.Button7)
        Me.LimitsBox.Controls.Add(Me.SpeedPanel)
        Me.LimitsBox.Controls.Add(Me.ToolStrip1)
        Me.LimitsBox.Controls.Add(Me.Label28)
        Me.LimitsBox.Controls.Add(Me.BurstTime)
        Me.LimitsBox.Controls.Add(Me.Label29)
        Me.LimitsBox.Controls.Add(Me.BurstProz)
        Me.LimitsBox.Controls.Add(Me.Label30)
        Me.LimitsBox.Controls.Add(Me.Button6)
        Me.LimitsBox.Controls.Add(Me.Button5)
        Me.LimitsBox.Controls.Add(Me.TimeList)
        Me.LimitsBox.Controls.Add(Me.TimeCheck)
        Me.LimitsBox.Name = "LimitsBox"
        Me.LimitsBox.TabStop = False
        Me.ToolTip1.SetToolTip(Me.LimitsBox, resources.GetString("LimitsBox.ToolTip"))
        '
        'Panel3
        '
        resources.ApplyResources(Me.Panel3, "Panel3")
        Me.Panel3.Name = "Panel3"
        Me.ToolTip1.SetToolTip(Me.Panel3, resources.GetString("Panel3.ToolTip"))
        '
        'PriorityPanel
        '
        resources.ApplyResources(Me.PriorityPanel, "PriorityPanel")
        Me.PriorityPanel.Controls.Add(Me.PriorityBOX)
        Me.PriorityPanel.Controls.Add(Me.Label31)
        Me.PriorityPanel.Name = "PriorityPanel"
        Me.ToolTip1.SetToolTip(Me.PriorityPanel, resources.GetString("PriorityPanel.ToolTip"))
        '
        'Label31
        '
        resources.ApplyResources(Me.Label31, "Label31")
        Me.Label31.Name = "Label31"
        Me.ToolTip1.SetToolTip(Me.Label31, resources.GetString("Label31.ToolTip"))
        '
        'SpeedPanel
        '
        resources.ApplyResources(Me.SpeedPanel, "SpeedPanel")
        Me.SpeedPanel.Controls.Add(Me.TxText)
        Me.SpeedPanel.Controls.Add(Me.RxText)
        Me.SpeedPanel.Controls.Add(Me.Label27)
        Me.SpeedPanel.Controls.Add(Me.Label26)
        Me.SpeedPanel.Name = "SpeedPanel"
        Me.ToolTip1.SetToolTip(Me.SpeedPanel, resources.GetString("SpeedPanel.ToolTip"))
        '
        'Label27
        '
        resources.ApplyResources(Me.Label27, "Label27")
        Me.Label27.Name = "Label27"
        Me.ToolTip1.SetToolTip(Me.Label27, resources.GetString("Label27.ToolTip"))
        '
        'Label26
        '
        resources.ApplyResources(Me.Label26, "Label26")
        Me.Label26.Name = "Label26"
        Me.ToolTip1.SetToolTip(Me.Label26, resources.GetString("Label26.ToolTip"))
        '
        'ToolStrip1
        '
        resources.ApplyResources(Me.ToolStrip1, "ToolStrip1")
        Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton1, Me.ToolStripButton2, Me.ToolStripButton3})
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolTip1.SetToolTip(Me.ToolStrip1, resources.GetString("ToolStrip1.ToolTip"))
        '
        'ToolStripButton1
        '
        resources.ApplyResources(Me.ToolStripButton1, "ToolStripButton1")
        Me.ToolStripButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton1.Name = "ToolStripButton1"
        '
        'ToolStripButton2
        '
        resources.ApplyResources(Me.ToolStripButton2, "ToolStripButton2")
        Me.ToolStripButton2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton2.Name = "ToolStripButton2"
        '
        'ToolStripButton3
        '
        resources.ApplyResources(Me.ToolStripButton3, "ToolStripButton3")
        Me.ToolStripButton3.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton3.Name = "ToolStripButton3"
        '
        'Label28
        '
        resources.ApplyResources(Me.Label28, "Label28")
        Me.Label28.Name = "Label28"
        Me.ToolTip1.SetToolTip(Me.Label28, resources.GetString("Label28.ToolTip"))
        '
        'Label29
        '
        resources.ApplyResources(Me.Label29, "Label29")
        Me.Label29.Name = "Label29"
        Me.ToolTip1.SetToolTip(Me.Label29, resources.GetString("Label29.ToolTip"))
        '
        'Label30
        '
        resources.ApplyResources(Me.Label30, "Label30")
        Me.Label30.Name = "Label30"
        Me.ToolTip1.SetToolTip(Me.Label30, resources.GetString("Label30.ToolTip"))
        '
        'TimeList
        '
        resources.ApplyResources(Me.TimeList, "TimeList")
        Me.TimeList.AccessibleRole = System.Windows.Forms.AccessibleRole.None
        Me.TimeList.BackColor = System.Drawing.Color.White
        Me.TimeList.CausesValidation = False
        Me.TimeList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader3, Me.ColumnHeader8, Me.ColumnHeader2, Me.ColumnHeader4})
        Me.TimeList.ContextMenuStrip = Me.TimeContext
        Me.TimeList.ForeColor = System.Drawing.Color.Black
        Me.TimeList.FullRowSelect = True
        Me.TimeList.GridLines = True
        Me.TimeList.HideSelection = False
        Me.TimeList.Name = "TimeList"
        Me.TimeList.ShowGroups = False
        Me.TimeList.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.ToolTip1.SetToolTip(Me.TimeList, resources.GetString("TimeList.ToolTip"))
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
        'TimeContext
        '
        resources.ApplyResources(Me.TimeContext, "TimeContext")
        Me.TimeContext.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ДобавитьИнтервалToolStripMenuItem, Me.УдалитьИнтервалToolStripMenuItem, Me.ToolStripMenuItem1, Me.ОграниченияСкоростиToolStripMenuItem})
        Me.TimeContext.Name = "TimeContext"
        Me.ToolTip1.SetToolTip(Me.TimeContext, resources.GetString("TimeContext.ToolTip"))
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
        resources.ApplyResources(Me.ToolStripMenuItem1, "ToolStripMenuItem1")
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        '
        'ОграниченияСкоростиToolStripMenuItem
        '
        resources.ApplyResources(Me.ОграниченияСкоростиToolStripMenuItem, "ОграниченияСкоростиToolStripMenuItem")
        Me.ОграниченияСкоростиToolStripMenuItem.Name = "ОграниченияСкоростиToolStripMenuItem"
        '
        'TabPage2
        '
        resources.ApplyResources(Me.TabPage2, "TabPage2")
        Me.TabPage2.Controls.Add(Me.GroupBox1)
        Me.TabPage2.Name = "TabPage2"
        Me.ToolTip1.SetToolTip(Me.TabPage2, resources.GetString("TabPage2.ToolTip"))
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'TabPage3
        '
        resources.ApplyResources(Me.TabPage3, "TabPage3")
        Me.TabPage3.Controls.Add(Me.ReservingPanel)
        Me.TabPage3.Controls.Add(Me.CreditPanel)
        Me.TabPage3.Controls.Add(Me.ReservingEnabled)
        Me.TabPage3.Controls.Add(Me.TurboPanel)
        Me.TabPage3.Controls.Add(Me.DelayedFeeEnable)
        Me.TabPage3.Controls.Add(Me.GroupBox7)
        Me.TabPage3.Controls.Add(Me.TurboEnabled)
        Me.TabPage3.Controls.Add(Me.TurboGroup)
        Me.TabPage3.Name = "TabPage3"
        Me.ToolTip1.SetToolTip(Me.TabPage3, resources.GetString("TabPage3.ToolTip"))
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'ReservingPanel
        '
        resources.ApplyResources(Me.ReservingPanel, "ReservingPanel")
        Me.ReservingPanel.Controls.Add(Me.Button4)
        Me.ReservingPanel.Controls.Add(Me.ReservingBOX)
        Me.ReservingPanel.Controls.Add(Me.Label65)
        Me.ReservingPanel.Name = "ReservingPanel"
        Me.ToolTip1.SetToolTip(Me.ReservingPanel, resources.GetString("ReservingPanel.ToolTip"))
        '
        'ReservingBOX
        '
        resources.ApplyResources(Me.ReservingBOX, "ReservingBOX")
        Me.ReservingBOX.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ReservingBOX.DropDownHeight = 100
        Me.ReservingBOX.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ReservingBOX.DropDownWidth = 155
        Me.ReservingBOX.FormattingEnabled = True
        Me.ReservingBOX.Name = "ReservingBOX"
        Me.ReservingBOX.Tag = "0"
        Me.ToolTip1.SetToolTip(Me.ReservingBOX, resources.GetString("ReservingBOX.ToolTip"))
        '
        'Label65
        '
        resources.ApplyResources(Me.Label65, "Label65")
        Me.Label65.Name = "Label65"
        Me.ToolTip1.SetToolTip(Me.Label65, resources.GetString("Label65.ToolTip"))
        '
        'CreditPanel
        '
        resources.ApplyResources(Me.CreditPanel, "CreditPanel")
        Me.CreditPanel.Controls.Add(Me.CreditsBOX)
        Me.CreditPanel.Controls.Add(Me.Label59)
        Me.CreditPanel.Controls.Add(Me.Button3)
        Me.CreditPanel.Name = "CreditPanel"
        Me.ToolTip1.SetToolTip(Me.CreditPanel, resources.GetString("CreditPanel.ToolTip"))
        '
        'Label59
        '
        resources.ApplyResources(Me.Label59, "Label59")
        Me.Label59.Name = "Label59"
        Me.ToolTip1.SetToolTip(Me.Label59, resources.GetString("Label59.ToolTip"))
        '
        'TurboPanel
        '
        resources.ApplyResources(Me.TurboPanel, "TurboPanel")
        Me.TurboPanel.Controls.Add(Me.GroupsManagerStart)
        Me.TurboPanel.Controls.Add(Me.TurbosBOX)
        Me.TurboPanel.Controls.Add(Me.Label58)
        Me.TurboPanel.Name = "TurboPanel"
        Me.ToolTip1.SetToolTip(Me.TurboPanel, resources.GetString("TurboPanel.ToolTip"))
        '
        'Label58
        '
        resources.ApplyResources(Me.Label58, "Label58")
        Me.Label58.Name = "Label58"
        Me.ToolTip1.SetToolTip(Me.Label58, resources.GetString("Label58.ToolTip"))
        '
        'GroupBox7
        '
        resources.ApplyResources(Me.GroupBox7, "GroupBox7")
        Me.GroupBox7.Controls.Add(Me.DelayedFeeOnOff)
        Me.GroupBox7.Controls.Add(Me.DelayedFeeOnlyNegative)
        Me.GroupBox7.Controls.Add(Me.DelayedFeeOnlyOnInMonth)
        Me.GroupBox7.Controls.Add(Me.CurrencuName)
        Me.GroupBox7.Controls.Add(Me.Label48)
        Me.GroupBox7.Controls.Add(Me.DelayedFeeCost)
        Me.GroupBox7.Controls.Add(Me.GroupBox2)
        Me.GroupBox7.Controls.Add(Me.Label24)
        Me.GroupBox7.Controls.Add(Me.Label25)
        Me.GroupBox7.Controls.Add(Me.DelayedFeeLen)
        Me.GroupBox7.Name = "GroupBox7"
        Me.GroupBox7.TabStop = False
        Me.ToolTip1.SetToolTip(Me.GroupBox7, resources.GetString("GroupBox7.ToolTip"))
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
        'DelayedFeeOnlyNegative
        '
        resources.ApplyResources(Me.DelayedFeeOnlyNegative, "DelayedFeeOnlyNegative")
        Me.DelayedFeeOnlyNegative.Cursor = System.Windows.Forms.Cursors.Hand
        Me.DelayedFeeOnlyNegative.Name = "DelayedFeeOnlyNegative"
        Me.ToolTip1.SetToolTip(Me.DelayedFeeOnlyNegative, resources.GetString("DelayedFeeOnlyNegative.ToolTip"))
        Me.DelayedFeeOnlyNegative.UseVisualStyleBackColor = True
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
        'GroupBox2
        '
        resources.ApplyResources(Me.GroupBox2, "GroupBox2")
        Me.GroupBox2.Controls.Add(Me.AutoPanel)
        Me.GroupBox2.Controls.Add(Me.CurrencuName2)
        Me.GroupBox2.Controls.Add(Me.DelayedFeeAddDays)
        Me.GroupBox2.Controls.Add(Me.Label23)
        Me.GroupBox2.Controls.Add(Me.DelayedFeeAddMoney)
        Me.GroupBox2.Controls.Add(Me.Label22)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.TabStop = False
        Me.ToolTip1.SetToolTip(Me.GroupBox2, resources.GetString("GroupBox2.ToolTip"))
        '
        'AutoPanel
        '
        resources.ApplyResources(Me.AutoPanel, "AutoPanel")
        Me.AutoPanel.Controls.Add(Me.Label60)
        Me.AutoPanel.Name = "AutoPanel"
        Me.ToolTip1.SetToolTip(Me.AutoPanel, resources.GetString("AutoPanel.ToolTip"))
        '
        'Label60
        '
        resources.ApplyResources(Me.Label60, "Label60")
        Me.Label60.Name = "Label60"
        Me.ToolTip1.SetToolTip(Me.Label60, resources.GetString("Label60.ToolTip"))
        '
        'CurrencuName2
        '
        resources.ApplyResources(Me.CurrencuName2, "CurrencuName2")
        Me.CurrencuName2.Name = "CurrencuName2"
        Me.ToolTip1.SetToolTip(Me.CurrencuName2, resources.GetString("CurrencuName2.ToolTip"))
        '
        'Label23
        '
        resources.ApplyResources(Me.Label23, "Label23")
        Me.Label23.Name = "Label23"
        Me.ToolTip1.SetToolTip(Me.Label23, resources.GetString("Label23.ToolTip"))
        '
        'Label22
        '
        resources.ApplyResources(Me.Label22, "Label22")
        Me.Label22.Name = "Label22"
        Me.ToolTip1.SetToolTip(Me.Label22, resources.GetString("Label22.ToolTip"))
        '
        'Label24
        '
        resources.ApplyResources(Me.Label24, "Label24")
        Me.Label24.Name = "Label24"
        Me.ToolTip1.SetToolTip(Me.Label24, resources.GetString("Label24.ToolTip"))
        '
        'Label25
        '
        resources.ApplyResources(Me.Label25, "Label25")
        Me.Label25.Name = "Label25"
        Me.ToolTip1.SetToolTip(Me.Label25, resources.GetString("Label25.ToolTip"))
        '
        'TabPage6
        '
        resources.ApplyResources(Me.TabPage6, "TabPage6")
        Me.TabPage6.Controls.Add(Me.ipRange)
        Me.TabPage6.Controls.Add(Me.AutoAddClients)
        Me.TabPage6.Name = "TabPage6"
        Me.ToolTip1.SetToolTip(Me.TabPage6, resources.GetString("TabPage6.ToolTip"))
        Me.TabPage6.UseVisualStyleBackColor = True
        '
        'ipRange
        '
        resources.ApplyResources(Me.ipRange, "ipRange")
        Me.ipRange.Controls.Add(Me.ToolStrip2)
        Me.ipRange.Controls.Add(Me.IPsList)
        Me.ipRange.Name = "ipRange"
        Me.ipRange.TabStop = False
        Me.ToolTip1.SetToolTip(Me.ipRange, resources.GetString("ipRange.ToolTip"))
        '
        'ToolStrip2
        '
        resources.ApplyResources(Me.ToolStrip2, "ToolStrip2")
        Me.ToolStrip2.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton4, Me.ToolStripButton5, Me.ToolStripButton6})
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
        'IPsList
        '
        resources.ApplyResources(Me.IPsList, "IPsList")
        Me.IPsList.Activation = System.Windows.Forms.ItemActivation.OneClick
        Me.IPsList.AutoArrange = False
        Me.IPsList.CausesValidation = False
        Me.IPsList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader9, Me.ColumnHeader10})
        Me.IPsList.ContextMenuStrip = Me.IPContext
        Me.IPsList.FullRowSelect = True
        Me.IPsList.GridLines = True
        Me.IPsList.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.IPsList.HideSelection = False
        Me.IPsList.Name = "IPsList"
        Me.IPsList.ShowGroups = False
        Me.IPsList.ShowItemToolTips = True
        Me.ToolTip1.SetToolTip(Me.IPsList, resources.GetString("IPsList.ToolTip"))
        Me.IPsList.UseCompatibleStateImageBehavior = False
        Me.IPsList.View = System.Windows.Forms.View.Details
        Me.IPsList.VirtualMode = True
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
        resources.ApplyResources(Me.IPContext, "IPContext")
        Me.IPContext.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem9, Me.ToolStripMenuItem10, Me.ToolStripSeparator3, Me.ToolStripMenuItem11})
        Me.IPContext.Name = "CardsContext"
        Me.ToolTip1.SetToolTip(Me.IPContext, resources.GetString("IPContext.ToolTip"))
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
        'AutoAddClients
        '
        resources.ApplyResources(Me.AutoAddClients, "AutoAddClients")
        Me.AutoAddClients.Cursor = System.Windows.Forms.Cursors.Hand
        Me.AutoAddClients.Name = "AutoAddClients"
        Me.ToolTip1.SetToolTip(Me.AutoAddClients, resources.GetString("AutoAddClients.ToolTip"))
        Me.AutoAddClients.UseVisualStyleBackColor = True
        '
        'TabPage8
        '
        resources.ApplyResources(Me.TabPage8, "TabPage8")
        Me.TabPage8.Controls.Add(Me.AfterChangeTarifUseRecalculate)
        Me.TabPage8.Controls.Add(Me.GroupBox8)
        Me.TabPage8.Controls.Add(Me.GroupBox6)
        Me.TabPage8.Controls.Add(Me.GetoutAfterPeriod)
        Me.TabPage8.Controls.Add(Me.ResetTrafficAfterSetTarif)
        Me.TabPage8.Controls.Add(Me.Label39)
        Me.TabPage8.Controls.Add(Me.CurrLBL)
        Me.TabPage8.Controls.Add(Me.Label40)
        Me.TabPage8.Controls.Add(Me.ChangeTarifCost)
        Me.TabPage8.Controls.Add(Me.Label42)
        Me.TabPage8.Controls.Add(Me.ChangeTarifTerms2)
        Me.TabPage8.Name = "TabPage8"
        Me.ToolTip1.SetToolTip(Me.TabPage8, resources.GetString("TabPage8.ToolTip"))
        Me.TabPage8.UseVisualStyleBackColor = True
        '
        'GroupBox8
        '
        resources.ApplyResources(Me.GroupBox8, "GroupBox8")
        Me.GroupBox8.Controls.Add(Me.ChangeTarifPanel)
        Me.GroupBox8.Controls.Add(Me.GroupsList)
        Me.GroupBox8.Name = "GroupBox8"
        Me.GroupBox8.TabStop = False
        Me.ToolTip1.SetToolTip(Me.GroupBox8, resources.GetString("GroupBox8.ToolTip"))
        '
        'ChangeTarifPanel
        '
        resources.ApplyResources(Me.ChangeTarifPanel, "ChangeTarifPanel")
        Me.ChangeTarifPanel.Controls.Add(Me.Label71)
        Me.ChangeTarifPanel.Controls.Add(Me.Label70)
        Me.ChangeTarifPanel.Name = "ChangeTarifPanel"
        Me.ToolTip1.SetToolTip(Me.ChangeTarifPanel, resources.GetString("ChangeTarifPanel.ToolTip"))
        '
        'Label71
        '
        resources.ApplyResources(Me.Label71, "Label71")
        Me.Label71.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Label71.ForeColor = System.Drawing.Color.Blue
        Me.Label71.Name = "Label71"
        Me.ToolTip1.SetToolTip(Me.Label71, resources.GetString("Label71.ToolTip"))
        '
        'Label70
        '
        resources.ApplyResources(Me.Label70, "Label70")
        Me.Label70.Name = "Label70"
        Me.ToolTip1.SetToolTip(Me.Label70, resources.GetString("Label70.ToolTip"))
        '
        'GroupsList
        '
        resources.ApplyResources(Me.GroupsList, "GroupsList")
        Me.GroupsList.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.GroupsList.CheckBoxes = True
        Me.GroupsList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader5})
        Me.GroupsList.ContextMenuStrip = Me.ContextMenuStrip1
        Me.GroupsList.FullRowSelect = True
        Me.GroupsList.GridLines = True
        Me.GroupsList.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.GroupsList.LargeImageList = Me.ImageList1
        Me.GroupsList.Name = "GroupsList"
        Me.GroupsList.SmallImageList = Me.ImageList1
        Me.ToolTip1.SetToolTip(Me.GroupsList, resources.GetString("GroupsList.ToolTip"))
        Me.GroupsList.UseCompatibleStateImageBehavior = False
        Me.GroupsList.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader5
        '
        resources.ApplyResources(Me.ColumnHeader5, "ColumnHeader5")
        '
        'ContextMenuStrip1
        '
        resources.ApplyResources(Me.ContextMenuStrip1, "ContextMenuStrip1")
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ВыбратьВсеТарифыToolStripMenuItem, Me.СнятьВыделениеToolStripMenuItem1})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ToolTip1.SetToolTip(Me.ContextMenuStrip1, resources.GetString("ContextMenuStrip1.ToolTip"))
        '
        'ВыбратьВсеТарифыToolStripMenuItem
        '
        resources.ApplyResources(Me.ВыбратьВсеТарифыToolStripMenuItem, "ВыбратьВсеТарифыToolStripMenuItem")
        Me.ВыбратьВсеТарифыToolStripMenuItem.Image = My.Resources.Resources.tick_circle_frame_9744
        Me.ВыбратьВсеТарифыToolStripMenuItem.Name = "ВыбратьВсеТарифыToolStripMenuItem"
        '
        'СнятьВыделениеToolStripMenuItem1
        '
        resources.ApplyResources(Me.СнятьВыделениеToolStripMenuItem1, "СнятьВыделениеToolStripMenuItem1")
        Me.СнятьВыделениеToolStripMenuItem1.Image = My.Resources.Resources.tick_circle_frame_9744_4
        Me.СнятьВыделениеToolStripMenuItem1.Name = "СнятьВыделениеToolStripMenuItem1"
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "ManyPeoples.ico")
        Me.ImageList1.Images.SetKeyName(1, "all.png")
        '
        'GroupBox6
        '
        resources.ApplyResources(Me.GroupBox6, "GroupBox6")
        Me.GroupBox6.Controls.Add(Me.TarifDescr)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.TabStop = False
        Me.ToolTip1.SetToolTip(Me.GroupBox6, resources.GetString("GroupBox6.ToolTip"))
        '
        'ResetTrafficAfterSetTarif
        '
        resources.ApplyResources(Me.ResetTrafficAfterSetTarif, "ResetTrafficAfterSetTarif")
        Me.ResetTrafficAfterSetTarif.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ResetTrafficAfterSetTarif.Name = "ResetTrafficAfterSetTarif"
        Me.ToolTip1.SetToolTip(Me.ResetTrafficAfterSetTarif, resources.GetString("ResetTrafficAfterSetTarif.ToolTip"))
        Me.ResetTrafficAfterSetTarif.UseVisualStyleBackColor = True
        '
        'Label39
        '
        resources.ApplyResources(Me.Label39, "Label39")
        Me.Label39.Name = "Label39"
        Me.ToolTip1.SetToolTip(Me.Label39, resources.GetString("Label39.ToolTip"))
        '
        'CurrLBL
        '
        resources.ApplyResources(Me.CurrLBL, "CurrLBL")
        Me.CurrLBL.Name = "CurrLBL"
        Me.ToolTip1.SetToolTip(Me.CurrLBL, resources.GetString("CurrLBL.ToolTip"))
        '
        'Label40
        '
        resources.ApplyResources(Me.Label40, "Label40")
        Me.Label40.Name = "Label40"
        Me.ToolTip1.SetToolTip(Me.Label40, resources.GetString("Label40.ToolTip"))
        '
        'ChangeTarifCost
        '
        Me.ChangeTarifCost.AcceptsTab = True
        resources.ApplyResources(Me.ChangeTarifCost, "ChangeTarifCost")
        Me.ChangeTarifCost.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ChangeTarifCost.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.ChangeTarifCost.Name = "ChangeTarifCost"
        Me.ToolTip1.SetToolTip(Me.ChangeTarifCost, resources.GetString("ChangeTarifCost.ToolTip"))
        '
        'Label42
        '
        resources.ApplyResources(Me.Label42, "Label42")
        Me.Label42.Name = "Label42"
        Me.ToolTip1.SetToolTip(Me.Label42, resources.GetString("Label42.ToolTip"))
        '
        'TabPage7
        '
        resources.ApplyResources(Me.TabPage7, "TabPage7")
        Me.TabPage7.Controls.Add(Me.OutInterface2)
        Me.TabPage7.Controls.Add(Me.Label74)
        Me.TabPage7.Controls.Add(Me.Label73)
        Me.TabPage7.Controls.Add(Me.SQkind)
        Me.TabPage7.Controls.Add(Me.FeeTime)
        Me.TabPage7.Controls.Add(Me.UseTarifFeeTime)
        Me.TabPage7.Controls.Add(Me.UseEmail)
        Me.TabPage7.Controls.Add(Me.RefreshIP)
        Me.TabPage7.Controls.Add(Me.PoolCombo)
        Me.TabPage7.Controls.Add(Me.PPPprofile2)
        Me.TabPage7.Controls.Add(Me.Label10)
        Me.TabPage7.Controls.Add(Me.NoWriteGetwayCheck)
        Me.TabPage7.Controls.Add(Me.Label8)
        Me.TabPage7.Controls.Add(Me.PPPprofile)
        Me.TabPage7.Controls.Add(Me.CallerIdPanel)
        Me.TabPage7.Controls.Add(Me.CallerID)
        Me.TabPage7.Controls.Add(Me.PoolCombo2)
        Me.TabPage7.Controls.Add(Me.BlockWithoutAgent)
        Me.TabPage7.Controls.Add(Me.Label50)
        Me.TabPage7.Controls.Add(Me.DefInterface)
        Me.TabPage7.Controls.Add(Me.Label49)
        Me.TabPage7.Controls.Add(Me.ContractPreffix)
        Me.TabPage7.Controls.Add(Me.Label46)
        Me.TabPage7.Controls.Add(Me.OnlyStaticMAC)
        Me.TabPage7.Controls.Add(Me.Label41)
        Me.TabPage7.Controls.Add(Me.GroupBox5)
        Me.TabPage7.Name = "TabPage7"
        Me.ToolTip1.SetToolTip(Me.TabPage7, resources.GetString("TabPage7.ToolTip"))
        Me.TabPage7.UseVisualStyleBackColor = True
        '
        'Label74
        '
        resources.ApplyResources(Me.Label74, "Label74")
        Me.Label74.Name = "Label74"
        Me.ToolTip1.SetToolTip(Me.Label74, resources.GetString("Label74.ToolTip"))
        '
        'Label73
        '
        resources.ApplyResources(Me.Label73, "Label73")
        Me.Label73.Name = "Label73"
        Me.ToolTip1.SetToolTip(Me.Label73, resources.GetString("Label73.ToolTip"))
        '
        'UseTarifFeeTime
        '
        resources.ApplyResources(Me.UseTarifFeeTime, "UseTarifFeeTime")
        Me.UseTarifFeeTime.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseTarifFeeTime.Name = "UseTarifFeeTime"
        Me.ToolTip1.SetToolTip(Me.UseTarifFeeTime, resources.GetString("UseTarifFeeTime.ToolTip"))
        Me.UseTarifFeeTime.UseVisualStyleBackColor = True
        '
        'UseEmail
        '
        resources.ApplyResources(Me.UseEmail, "UseEmail")
        Me.UseEmail.Checked = True
        Me.UseEmail.CheckState = System.Windows.Forms.CheckState.Checked
        Me.UseEmail.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseEmail.Name = "UseEmail"
        Me.ToolTip1.SetToolTip(Me.UseEmail, resources.GetString("UseEmail.ToolTip"))
        Me.UseEmail.UseVisualStyleBackColor = True
        '
        'Label10
        '
        resources.ApplyResources(Me.Label10, "Label10")
        Me.Label10.Name = "Label10"
        Me.ToolTip1.SetToolTip(Me.Label10, resources.GetString("Label10.ToolTip"))
        '
        'Label8
        '
        resources.ApplyResources(Me.Label8, "Label8")
        Me.Label8.Name = "Label8"
        Me.ToolTip1.SetToolTip(Me.Label8, resources.GetString("Label8.ToolTip"))
        '
        'CallerIdPanel
        '
        resources.ApplyResources(Me.CallerIdPanel, "CallerIdPanel")
        Me.CallerIdPanel.Controls.Add(Me.CallerIDMode)
        Me.CallerIdPanel.Name = "CallerIdPanel"
        Me.ToolTip1.SetToolTip(Me.CallerIdPanel, resources.GetString("CallerIdPanel.ToolTip"))
        '
        'BlockWithoutAgent
        '
        resources.ApplyResources(Me.BlockWithoutAgent, "BlockWithoutAgent")
        Me.BlockWithoutAgent.Cursor = System.Windows.Forms.Cursors.Hand
        Me.BlockWithoutAgent.Name = "BlockWithoutAgent"
        Me.ToolTip1.SetToolTip(Me.BlockWithoutAgent, resources.GetString("BlockWithoutAgent.ToolTip"))
        Me.BlockWithoutAgent.UseVisualStyleBackColor = True
        '
        'Label50
        '
        resources.ApplyResources(Me.Label50, "Label50")
        Me.Label50.Name = "Label50"
        Me.ToolTip1.SetToolTip(Me.Label50, resources.GetString("Label50.ToolTip"))
        '
        'Label49
        '
        resources.ApplyResources(Me.Label49, "Label49")
        Me.Label49.Name = "Label49"
        Me.ToolTip1.SetToolTip(Me.Label49, resources.GetString("Label49.ToolTip"))
        '
        'Label46
        '
        resources.ApplyResources(Me.Label46, "Label46")
        Me.Label46.Name = "Label46"
        Me.ToolTip1.SetToolTip(Me.Label46, resources.GetString("Label46.ToolTip"))
        '
        'Label41
        '
        resources.ApplyResources(Me.Label41, "Label41")
        Me.Label41.Name = "Label41"
        Me.ToolTip1.SetToolTip(Me.Label41, resources.GetString("Label41.ToolTip"))
        '
        'GroupBox5
        '
        resources.ApplyResources(Me.GroupBox5, "GroupBox5")
        Me.GroupBox5.Controls.Add(Me.Label34)
        Me.GroupBox5.Controls.Add(Me.Label33)
        Me.GroupBox5.Controls.Add(Me.UsersCount)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.TabStop = False
        Me.ToolTip1.SetToolTip(Me.GroupBox5, resources.GetString("GroupBox5.ToolTip"))
        '
        'Label34
        '
        resources.ApplyResources(Me.Label34, "Label34")
        Me.Label34.Name = "Label34"
        Me.ToolTip1.SetToolTip(Me.Label34, resources.GetString("Label34.ToolTip"))
        '
        'Label33
        '
        resources.ApplyResources(Me.Label33, "Label33")
        Me.Label33.Name = "Label33"
        Me.ToolTip1.SetToolTip(Me.Label33, resources.GetString("Label33.ToolTip"))
        '
        'UsersCount
        '
        resources.ApplyResources(Me.UsersCount, "UsersCount")
        Me.UsersCount.Name = "UsersCount"
        Me.ToolTip1.SetToolTip(Me.UsersCount, resources.GetString("UsersCount.ToolTip"))
        '
        'TabPage4
        '
        resources.ApplyResources(Me.TabPage4, "TabPage4")
        Me.TabPage4.Controls.Add(Me.ScriptBox)
        Me.TabPage4.Controls.Add(Me.UseScript)
        Me.TabPage4.Controls.Add(Me.TelnetBox)
        Me.TabPage4.Controls.Add(Me.UseTelnet)
        Me.TabPage4.Name = "TabPage4"
        Me.ToolTip1.SetToolTip(Me.TabPage4, resources.GetString("TabPage4.ToolTip"))
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'ScriptBox
        '
        resources.ApplyResources(Me.ScriptBox, "ScriptBox")
        Me.ScriptBox.Controls.Add(Me.Label69)
        Me.ScriptBox.Controls.Add(Me.ScriptsList2)
        Me.ScriptBox.Controls.Add(Me.Label68)
        Me.ScriptBox.Controls.Add(Me.AddScript2)
        Me.ScriptBox.Controls.Add(Me.ScriptsList1)
        Me.ScriptBox.Controls.Add(Me.Label67)
        Me.ScriptBox.Name = "ScriptBox"
        Me.ScriptBox.TabStop = False
        Me.ToolTip1.SetToolTip(Me.ScriptBox, resources.GetString("ScriptBox.ToolTip"))
        '
        'Label69
        '
        resources.ApplyResources(Me.Label69, "Label69")
        Me.Label69.Name = "Label69"
        Me.ToolTip1.SetToolTip(Me.Label69, resources.GetString("Label69.ToolTip"))
        '
        'ScriptsList2
        '
        resources.ApplyResources(Me.ScriptsList2, "ScriptsList2")
        Me.ScriptsList2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ScriptsList2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ScriptsList2.FormattingEnabled = True
        Me.ScriptsList2.Name = "ScriptsList2"
        Me.ToolTip1.SetToolTip(Me.ScriptsList2, resources.GetString("ScriptsList2.ToolTip"))
        '
        'Label68
        '
        resources.ApplyResources(Me.Label68, "Label68")
        Me.Label68.Name = "Label68"
        Me.ToolTip1.SetToolTip(Me.Label68, resources.GetString("Label68.ToolTip"))
        '
        'AddScript2
        '
        resources.ApplyResources(Me.AddScript2, "AddScript2")
        Me.AddScript2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.AddScript2.Name = "AddScript2"
        Me.ToolTip1.SetToolTip(Me.AddScript2, resources.GetString("AddScript2.ToolTip"))
        Me.AddScript2.UseVisualStyleBackColor = True
        '
        'ScriptsList1
        '
        resources.ApplyResources(Me.ScriptsList1, "ScriptsList1")
        Me.ScriptsList1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ScriptsList1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ScriptsList1.FormattingEnabled = True
        Me.ScriptsList1.Name = "ScriptsList1"
        Me.ToolTip1.SetToolTip(Me.ScriptsList1, resources.GetString("ScriptsList1.ToolTip"))
        '
        'Label67
        '
        resources.ApplyResources(Me.Label67, "Label67")
        Me.Label67.Name = "Label67"
        Me.ToolTip1.SetToolTip(Me.Label67, resources.GetString("Label67.ToolTip"))
        '
        'UseScript
        '
        resources.ApplyResources(Me.UseScript, "UseScript")
        Me.UseScript.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseScript.Name = "UseScript"
        Me.ToolTip1.SetToolTip(Me.UseScript, resources.GetString("UseScript.ToolTip"))
        Me.UseScript.UseVisualStyleBackColor = True
        '
        'TelnetBox
        '
        resources.ApplyResources(Me.TelnetBox, "TelnetBox")
        Me.TelnetBox.Controls.Add(Me.OffCommands)
        Me.TelnetBox.Controls.Add(Me.OnCommands)
        Me.TelnetBox.Controls.Add(Me.Label43)
        Me.TelnetBox.Controls.Add(Me.Label55)
        Me.TelnetBox.Controls.Add(Me.Label37)
        Me.TelnetBox.Controls.Add(Me.PersButton)
        Me.TelnetBox.Controls.Add(Me.TelnetConnectionsList)
        Me.TelnetBox.Controls.Add(Me.Label56)
        Me.TelnetBox.Controls.Add(Me.Label57)
        Me.TelnetBox.Name = "TelnetBox"
        Me.TelnetBox.TabStop = False
        Me.ToolTip1.SetToolTip(Me.TelnetBox, resources.GetString("TelnetBox.ToolTip"))
        '
        'OffCommands
        '
        resources.ApplyResources(Me.OffCommands, "OffCommands")
        Me.OffCommands.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.OffCommands.Name = "OffCommands"
        Me.ToolTip1.SetToolTip(Me.OffCommands, resources.GetString("OffCommands.ToolTip"))
        '
        'OnCommands
        '
        resources.ApplyResources(Me.OnCommands, "OnCommands")
        Me.OnCommands.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.OnCommands.Name = "OnCommands"
        Me.ToolTip1.SetToolTip(Me.OnCommands, resources.GetString("OnCommands.ToolTip"))
        '
        'Label43
        '
        resources.ApplyResources(Me.Label43, "Label43")
        Me.Label43.Name = "Label43"
        Me.ToolTip1.SetToolTip(Me.Label43, resources.GetString("Label43.ToolTip"))
        '
        'Label55
        '
        resources.ApplyResources(Me.Label55, "Label55")
        Me.Label55.Name = "Label55"
        Me.ToolTip1.SetToolTip(Me.Label55, resources.GetString("Label55.ToolTip"))
        '
        'Label37
        '
        resources.ApplyResources(Me.Label37, "Label37")
        Me.Label37.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Label37.ForeColor = System.Drawing.Color.Blue
        Me.Label37.Name = "Label37"
        Me.ToolTip1.SetToolTip(Me.Label37, resources.GetString("Label37.ToolTip"))
        '
        'TelnetConnectionsList
        '
        resources.ApplyResources(Me.TelnetConnectionsList, "TelnetConnectionsList")
        Me.TelnetConnectionsList.Cursor = System.Windows.Forms.Cursors.Hand
        Me.TelnetConnectionsList.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TelnetConnectionsList.FormattingEnabled = True
        Me.TelnetConnectionsList.Items.AddRange(New Object() {resources.GetString("TelnetConnectionsList.Items"), resources.GetString("TelnetConnectionsList.Items1")})
        Me.TelnetConnectionsList.Name = "TelnetConnectionsList"
        Me.ToolTip1.SetToolTip(Me.TelnetConnectionsList, resources.GetString("TelnetConnectionsList.ToolTip"))
        '
        'Label56
        '
        resources.ApplyResources(Me.Label56, "Label56")
        Me.Label56.Name = "Label56"
        Me.ToolTip1.SetToolTip(Me.Label56, resources.GetString("Label56.ToolTip"))
        '
        'Label57
        '
        resources.ApplyResources(Me.Label57, "Label57")
        Me.Label57.Name = "Label57"
        Me.ToolTip1.SetToolTip(Me.Label57, resources.GetString("Label57.ToolTip"))
        '
        'UseTelnet
        '
        resources.ApplyResources(Me.UseTelnet, "UseTelnet")
        Me.UseTelnet.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseTelnet.Name = "UseTelnet"
        Me.ToolTip1.SetToolTip(Me.UseTelnet, resources.GetString("UseTelnet.ToolTip"))
        Me.UseTelnet.UseVisualStyleBackColor = True
        '
        'TabPage9
        '
        resources.ApplyResources(Me.TabPage9, "TabPage9")
        Me.TabPage9.Controls.Add(Me.GroupBox10)
        Me.TabPage9.Controls.Add(Me.Label63)
        Me.TabPage9.Name = "TabPage9"
        Me.ToolTip1.SetToolTip(Me.TabPage9, resources.GetString("TabPage9.ToolTip"))
        Me.TabPage9.UseVisualStyleBackColor = True
        '
        'GroupBox10
        '
        resources.ApplyResources(Me.GroupBox10, "GroupBox10")
        Me.GroupBox10.Controls.Add(Me.ReservingOnOff)
        Me.GroupBox10.Controls.Add(Me.Label64)
        Me.GroupBox10.Controls.Add(Me.ReservingCost)
        Me.GroupBox10.Controls.Add(Me.GroupBox9)
        Me.GroupBox10.Name = "GroupBox10"
        Me.GroupBox10.TabStop = False
        Me.ToolTip1.SetToolTip(Me.GroupBox10, resources.GetString("GroupBox10.ToolTip"))
        '
        'ReservingOnOff
        '
        resources.ApplyResources(Me.ReservingOnOff, "ReservingOnOff")
        Me.ReservingOnOff.Checked = True
        Me.ReservingOnOff.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ReservingOnOff.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ReservingOnOff.Name = "ReservingOnOff"
        Me.ToolTip1.SetToolTip(Me.ReservingOnOff, resources.GetString("ReservingOnOff.ToolTip"))
        Me.ReservingOnOff.UseVisualStyleBackColor = True
        '
        'Label64
        '
        resources.ApplyResources(Me.Label64, "Label64")
        Me.Label64.Name = "Label64"
        Me.ToolTip1.SetToolTip(Me.Label64, resources.GetString("Label64.ToolTip"))
        '
        'ReservingCost
        '
        resources.ApplyResources(Me.ReservingCost, "ReservingCost")
        Me.ReservingCost.BackColor = System.Drawing.SystemColors.Window
        Me.ReservingCost.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ReservingCost.CharacterCasing = System.Windows.Forms.CharacterCasing.Lower
        Me.ReservingCost.ForeColor = System.Drawing.Color.Black
        Me.ReservingCost.Name = "ReservingCost"
        Me.ToolTip1.SetToolTip(Me.ReservingCost, resources.GetString("ReservingCost.ToolTip"))
        '
        'GroupBox9
        '
        resources.ApplyResources(Me.GroupBox9, "GroupBox9")
        Me.GroupBox9.Controls.Add(Me.MaxReservingDays)
        Me.GroupBox9.Controls.Add(Me.Label13)
        Me.GroupBox9.Controls.Add(Me.Label54)
        Me.GroupBox9.Controls.Add(Me.MinReservingDays)
        Me.GroupBox9.Controls.Add(Me.Label61)
        Me.GroupBox9.Controls.Add(Me.Label62)
        Me.GroupBox9.Name = "GroupBox9"
        Me.GroupBox9.TabStop = False
        Me.ToolTip1.SetToolTip(Me.GroupBox9, resources.GetString("GroupBox9.ToolTip"))
        '
        'MaxReservingDays
        '
        resources.ApplyResources(Me.MaxReservingDays, "MaxReservingDays")
        Me.MaxReservingDays.BackColor = System.Drawing.SystemColors.Window
        Me.MaxReservingDays.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.MaxReservingDays.CharacterCasing = System.Windows.Forms.CharacterCasing.Lower
        Me.MaxReservingDays.ForeColor = System.Drawing.Color.Black
        Me.MaxReservingDays.Name = "MaxReservingDays"
        Me.ToolTip1.SetToolTip(Me.MaxReservingDays, resources.GetString("MaxReservingDays.ToolTip"))
        '
        'Label13
        '
        resources.ApplyResources(Me.Label13, "Label13")
        Me.Label13.Name = "Label13"
        Me.ToolTip1.SetToolTip(Me.Label13, resources.GetString("Label13.ToolTip"))
        '
        'Label54
        '
        resources.ApplyResources(Me.Label54, "Label54")
        Me.Label54.Name = "Label54"
        Me.ToolTip1.SetToolTip(Me.Label54, resources.GetString("Label54.ToolTip"))
        '
        'MinReservingDays
        '
        resources.ApplyResources(Me.MinReservingDays, "MinReservingDays")
        Me.MinReservingDays.BackColor = System.Drawing.SystemColors.Window
        Me.MinReservingDays.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.MinReservingDays.CharacterCasing = System.Windows.Forms.CharacterCasing.Lower
        Me.MinReservingDays.ForeColor = System.Drawing.Color.Black
        Me.MinReservingDays.Name = "MinReservingDays"
        Me.ToolTip1.SetToolTip(Me.MinReservingDays, resources.GetString("MinReservingDays.ToolTip"))
        '
        'Label61
        '
        resources.ApplyResources(Me.Label61, "Label61")
        Me.Label61.ForeColor = System.Drawing.Color.Black
        Me.Label61.Name = "Label61"
        Me.ToolTip1.SetToolTip(Me.Label61, resources.GetString("Label61.ToolTip"))
        Me.Label61.UseCompatibleTextRendering = True
        '
        'Label62
        '
        resources.ApplyResources(Me.Label62, "Label62")
        Me.Label62.ForeColor = System.Drawing.Color.Black
        Me.Label62.Name = "Label62"
        Me.ToolTip1.SetToolTip(Me.Label62, resources.GetString("Label62.ToolTip"))
        Me.Label62.UseCompatibleTextRendering = True
        '
        'Label63
        '
        resources.ApplyResources(Me.Label63, "Label63")
        Me.Label63.ForeColor = System.Drawing.Color.Black
        Me.Label63.Name = "Label63"
        Me.ToolTip1.SetToolTip(Me.Label63, resources.GetString("Label63.ToolTip"))
        Me.Label63.UseCompatibleTextRendering = True
        '
        'Label44
        '
        resources.ApplyResources(Me.Label44, "Label44")
        Me.Label44.Name = "Label44"
        Me.ToolTip1.SetToolTip(Me.Label44, resources.GetString("Label44.ToolTip"))
        '
        'Label32
        '
        resources.ApplyResources(Me.Label32, "Label32")
        Me.Label32.ForeColor = System.Drawing.SystemColors.AppWorkspace
        Me.Label32.Name = "Label32"
        Me.ToolTip1.SetToolTip(Me.Label32, resources.GetString("Label32.ToolTip"))
        '
        'RadioButton1
        '
        resources.ApplyResources(Me.RadioButton1, "RadioButton1")
        Me.RadioButton1.BackColor = System.Drawing.SystemColors.Control
        Me.RadioButton1.Checked = True
        Me.RadioButton1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.RadioButton1.Name = "RadioButton1"
        Me.RadioButton1.TabStop = True
        Me.RadioButton1.Tag = "0"
        Me.ToolTip1.SetToolTip(Me.RadioButton1, resources.GetString("RadioButton1.ToolTip"))
        Me.RadioButton1.UseVisualStyleBackColor = True
        '
        'RadioButton2
        '
        resources.ApplyResources(Me.RadioButton2, "RadioButton2")
        Me.RadioButton2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.RadioButton2.Name = "RadioButton2"
        Me.RadioButton2.Tag = "1"
        Me.ToolTip1.SetToolTip(Me.RadioButton2, resources.GetString("RadioButton2.ToolTip"))
        Me.RadioButton2.UseVisualStyleBackColor = True
        '
        'RadioButton3
        '
        resources.ApplyResources(Me.RadioButton3, "RadioButton3")
        Me.RadioButton3.Cursor = System.Windows.Forms.Cursors.Hand
        Me.RadioButton3.Name = "RadioButton3"
        Me.RadioButton3.Tag = "2"
        Me.ToolTip1.SetToolTip(Me.RadioButton3, resources.GetString("RadioButton3.ToolTip"))
        Me.RadioButton3.UseVisualStyleBackColor = True
        '
        'RadioButton4
        '
        resources.ApplyResources(Me.RadioButton4, "RadioButton4")
        Me.RadioButton4.Cursor = System.Windows.Forms.Cursors.Hand
        Me.RadioButton4.Name = "RadioButton4"
        Me.RadioButton4.Tag = "3"
        Me.ToolTip1.SetToolTip(Me.RadioButton4, resources.GetString("RadioButton4.ToolTip"))
        Me.RadioButton4.UseVisualStyleBackColor = True
        '
        'RadioButton5
        '
        resources.ApplyResources(Me.RadioButton5, "RadioButton5")
        Me.RadioButton5.Cursor = System.Windows.Forms.Cursors.Hand
        Me.RadioButton5.Name = "RadioButton5"
        Me.RadioButton5.Tag = "4"
        Me.ToolTip1.SetToolTip(Me.RadioButton5, resources.GetString("RadioButton5.ToolTip"))
        Me.RadioButton5.UseVisualStyleBackColor = True
        '
        'RadioButton6
        '
        resources.ApplyResources(Me.RadioButton6, "RadioButton6")
        Me.RadioButton6.Cursor = System.Windows.Forms.Cursors.Hand
        Me.RadioButton6.Name = "RadioButton6"
        Me.RadioButton6.Tag = "5"
        Me.ToolTip1.SetToolTip(Me.RadioButton6, resources.GetString("RadioButton6.ToolTip"))
        Me.RadioButton6.UseVisualStyleBackColor = True
        '
        'RadioButton7
        '
        resources.ApplyResources(Me.RadioButton7, "RadioButton7")
        Me.RadioButton7.Cursor = System.Windows.Forms.Cursors.Hand
        Me.RadioButton7.Name = "RadioButton7"
        Me.RadioButton7.Tag = "6"
        Me.ToolTip1.SetToolTip(Me.RadioButton7, resources.GetString("RadioButton7.ToolTip"))
        Me.RadioButton7.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.TabControl1)
        Me.Panel1.Name = "Panel1"
        Me.ToolTip1.SetToolTip(Me.Panel1, resources.GetString("Panel1.ToolTip"))
        '
        'RadioButton8
        '
        resources.ApplyResources(Me.RadioButton8, "RadioButton8")
        Me.RadioButton8.Cursor = System.Windows.Forms.Cursors.Hand
        Me.RadioButton8.Name = "RadioButton8"
        Me.RadioButton8.Tag = "7"
        Me.ToolTip1.SetToolTip(Me.RadioButton8, resources.GetString("RadioButton8.ToolTip"))
        Me.RadioButton8.UseVisualStyleBackColor = True
        '
        'ADD_Tarif
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CButton
        Me.Controls.Add(Me.RadioButton8)
        Me.Controls.Add(Me.Label44)
        Me.Controls.Add(Me.DHCPinInterface)
        Me.Controls.Add(Me.RadioButton4)
        Me.Controls.Add(Me.RadioButton7)
        Me.Controls.Add(Me.RadioButton6)
        Me.Controls.Add(Me.RadioButton5)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.RadioButton3)
        Me.Controls.Add(Me.RadioButton2)
        Me.Controls.Add(Me.RadioButton1)
        Me.Controls.Add(Me.CButton)
        Me.Controls.Add(Me.OKButton)
        Me.Controls.Add(Me.Label32)
        Me.Controls.Add(Me.UsrLbl)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ADD_Tarif"
        Me.ToolTip1.SetToolTip(Me, resources.GetString("$this.ToolTip"))
        Me.TurboGroup.ResumeLayout(False)
        Me.TurboGroup.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.MinTrafPanel.ResumeLayout(False)
        Me.MinTrafPanel.PerformLayout()
        Me.PeriodPanel.ResumeLayout(False)
        Me.PeriodPanel.PerformLayout()
        Me.DefaultBallancePanel.ResumeLayout(False)
        Me.DefaultBallancePanel.PerformLayout()
        Me.DatePanel.ResumeLayout(False)
        Me.DatePanel.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.TikPanel.ResumeLayout(False)
        Me.TikPanel.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.TabPage5.ResumeLayout(False)
        Me.TabPage5.PerformLayout()
        Me.LimitsBox.ResumeLayout(False)
        Me.LimitsBox.PerformLayout()
        Me.PriorityPanel.ResumeLayout(False)
        Me.PriorityPanel.PerformLayout()
        Me.SpeedPanel.ResumeLayout(False)
        Me.SpeedPanel.PerformLayout()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.TimeContext.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage3.PerformLayout()
        Me.ReservingPanel.ResumeLayout(False)
        Me.ReservingPanel.PerformLayout()
        Me.CreditPanel.ResumeLayout(False)
        Me.CreditPanel.PerformLayout()
        Me.TurboPanel.ResumeLayout(False)
        Me.TurboPanel.PerformLayout()
        Me.GroupBox7.ResumeLayout(False)
        Me.GroupBox7.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.AutoPanel.ResumeLayout(False)
        Me.AutoPanel.PerformLayout()
        Me.TabPage6.ResumeLayout(False)
        Me.TabPage6.PerformLayout()
        Me.ipRange.ResumeLayout(False)
        Me.ipRange.PerformLayout()
        Me.ToolStrip2.ResumeLayout(False)
        Me.ToolStrip2.PerformLayout()
        Me.IPContext.ResumeLayout(False)
        Me.TabPage8.ResumeLayout(False)
        Me.TabPage8.PerformLayout()
        Me.GroupBox8.ResumeLayout(False)
        Me.ChangeTarifPanel.ResumeLayout(False)
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.GroupBox6.ResumeLayout(False)
        Me.GroupBox6.PerformLayout()
        Me.TabPage7.ResumeLayout(False)
        Me.TabPage7.PerformLayout()
        Me.CallerIdPanel.ResumeLayout(False)
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        Me.TabPage4.ResumeLayout(False)
        Me.TabPage4.PerformLayout()
        Me.ScriptBox.ResumeLayout(False)
        Me.ScriptBox.PerformLayout()
        Me.TelnetBox.ResumeLayout(False)
        Me.TelnetBox.PerformLayout()
        Me.TabPage9.ResumeLayout(False)
        Me.TabPage9.PerformLayout()
        Me.GroupBox10.ResumeLayout(False)
        Me.GroupBox10.PerformLayout()
        Me.GroupBox9.ResumeLayout(False)
        Me.GroupBox9.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
End Namespace
