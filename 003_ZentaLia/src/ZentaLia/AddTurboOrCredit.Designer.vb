Namespace ZentaLia
Partial Class AddTurboOrCredit
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AddTurboOrCredit))
        Me.CButton = New System.Windows.Forms.Button()
        Me.OKButton = New System.Windows.Forms.Button()
        Me.NameText = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TypeText = New System.Windows.Forms.ComboBox()
        Me.TurboPanel = New System.Windows.Forms.Panel()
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
        Me.ScriptsList4_2 = New System.Windows.Forms.ComboBox()
        Me.Label88 = New System.Windows.Forms.Label()
        Me.Button6 = New System.Windows.Forms.Button()
        Me.ScriptsList4_1 = New System.Windows.Forms.ComboBox()
        Me.Label89 = New System.Windows.Forms.Label()
        Me.TurboProzTx = New System.Windows.Forms.TextBox()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.PayWithSubscriptionFee = New System.Windows.Forms.CheckBox()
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
        Me.UseDaysCalculation = New System.Windows.Forms.CheckBox()
        Me.DelayedFeeOnlyNegative = New System.Windows.Forms.CheckBox()
        Me.DelayedFeeOnlyOnInMonth = New System.Windows.Forms.CheckBox()
        Me.CurrencuName = New System.Windows.Forms.Label()
        Me.Label48 = New System.Windows.Forms.Label()
        Me.DelayedFeeCost = New System.Windows.Forms.TextBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.DynamicSumPanel = New System.Windows.Forms.Panel()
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
        Me.GetoutAfterPeriod2 = New System.Windows.Forms.TextBox()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.OnCommands = New System.Windows.Forms.TextBox()
        Me.EmailTarifs3 = New System.Windows.Forms.Button()
        Me.RootService = New System.Windows.Forms.ComboBox()
        Me.StartAtFeeDate = New System.Windows.Forms.CheckBox()
        Me.Button7 = New System.Windows.Forms.Button()
        Me.FeeAfterNpays = New System.Windows.Forms.TextBox()
        Me.DayOrMonth2 = New System.Windows.Forms.ComboBox()
        Me.DayOrMonth0 = New System.Windows.Forms.ComboBox()
        Me.PaysLimit = New System.Windows.Forms.TextBox()
        Me.PaySize2 = New System.Windows.Forms.TextBox()
        Me.PayPanel = New System.Windows.Forms.Panel()
        Me.Comment = New System.Windows.Forms.TextBox()
        Me.Label53 = New System.Windows.Forms.Label()
        Me.SMSTarifs2 = New System.Windows.Forms.Button()
        Me.TelnetBox2 = New System.Windows.Forms.GroupBox()
        Me.Label38 = New System.Windows.Forms.Label()
        Me.OffCommands2 = New System.Windows.Forms.TextBox()
        Me.Label40 = New System.Windows.Forms.Label()
        Me.OnCommands2 = New System.Windows.Forms.TextBox()
        Me.Label41 = New System.Windows.Forms.Label()
        Me.TelnetConnectionsList2 = New System.Windows.Forms.ComboBox()
        Me.Label44 = New System.Windows.Forms.Label()
        Me.Label45 = New System.Windows.Forms.Label()
        Me.UseTelnet2 = New System.Windows.Forms.CheckBox()
        Me.UseScript2 = New System.Windows.Forms.CheckBox()
        Me.ScriptBox2 = New System.Windows.Forms.GroupBox()
        Me.Label36 = New System.Windows.Forms.Label()
        Me.ScriptsList2_2 = New System.Windows.Forms.ComboBox()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.ScriptsList2_1 = New System.Windows.Forms.ComboBox()
        Me.Label37 = New System.Windows.Forms.Label()
        Me.IsVisible2 = New System.Windows.Forms.CheckBox()
        Me.PayAfterDay2 = New System.Windows.Forms.ComboBox()
        Me.DatePanel = New System.Windows.Forms.Panel()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.Label35 = New System.Windows.Forms.Label()
        Me.TimePanel2 = New System.Windows.Forms.Panel()
        Me.MonthCalendar1 = New System.Windows.Forms.MonthCalendar()
        Me.TimePanel = New System.Windows.Forms.Panel()
        Me.MM = New System.Windows.Forms.ComboBox()
        Me.HH = New System.Windows.Forms.ComboBox()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.DownPanel = New System.Windows.Forms.Panel()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.CurrencuName3 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.ServicePanel = New System.Windows.Forms.Panel()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Label54 = New System.Windows.Forms.Label()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Label98 = New System.Windows.Forms.Label()
        Me.Label99 = New System.Windows.Forms.Label()
        Me.RootService2 = New System.Windows.Forms.LinkLabel()
        Me.PayIfClientStoped = New System.Windows.Forms.CheckBox()
        Me.Label73 = New System.Windows.Forms.Label()
        Me.PartFee = New System.Windows.Forms.CheckBox()
        Me.PayOnEnable = New System.Windows.Forms.CheckBox()
        Me.DisableOnStopClient = New System.Windows.Forms.CheckBox()
        Me.DisableAfterNpays = New System.Windows.Forms.CheckBox()
        Me.Label51 = New System.Windows.Forms.Label()
        Me.UseScript = New System.Windows.Forms.CheckBox()
        Me.SMSTarifs = New System.Windows.Forms.Button()
        Me.ScriptBox = New System.Windows.Forms.GroupBox()
        Me.Label43 = New System.Windows.Forms.Label()
        Me.ScriptsList2 = New System.Windows.Forms.ComboBox()
        Me.Label68 = New System.Windows.Forms.Label()
        Me.AddScript2 = New System.Windows.Forms.Button()
        Me.ScriptsList1 = New System.Windows.Forms.ComboBox()
        Me.Label67 = New System.Windows.Forms.Label()
        Me.TelnetBox = New System.Windows.Forms.GroupBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.OffCommands = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TelnetConnectionsList = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.UseTelnet = New System.Windows.Forms.CheckBox()
        Me.Label39 = New System.Windows.Forms.Label()
        Me.Label42 = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label55 = New System.Windows.Forms.Label()
        Me.ServiceFeeDate = New System.Windows.Forms.TextBox()
        Me.Label56 = New System.Windows.Forms.Label()
        Me.Comment2 = New System.Windows.Forms.TextBox()
        Me.Label52 = New System.Windows.Forms.Label()
        Me.CurrencuName6 = New System.Windows.Forms.Label()
        Me.StartCost = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.OnOff = New System.Windows.Forms.CheckBox()
        Me.PayAfterDay = New System.Windows.Forms.ComboBox()
        Me.Label13 = New System.Windows.Forms.Label()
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
        Me.Label95 = New System.Windows.Forms.Label()
        Me.ScriptsList5_2 = New System.Windows.Forms.ComboBox()
        Me.Label96 = New System.Windows.Forms.Label()
        Me.Button8 = New System.Windows.Forms.Button()
        Me.ScriptsList5_1 = New System.Windows.Forms.ComboBox()
        Me.Label97 = New System.Windows.Forms.Label()
        Me.StartIfBlocked = New System.Windows.Forms.CheckBox()
        Me.ReservingOnOff = New System.Windows.Forms.CheckBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.SMSPanel = New System.Windows.Forms.Panel()
        Me.Label72 = New System.Windows.Forms.Label()
        Me.Comment3 = New System.Windows.Forms.TextBox()
        Me.Label70 = New System.Windows.Forms.Label()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.Label57 = New System.Windows.Forms.Label()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.Label58 = New System.Windows.Forms.Label()
        Me.ServiceFeeDate0 = New System.Windows.Forms.TextBox()
        Me.Label59 = New System.Windows.Forms.Label()
        Me.Label46 = New System.Windows.Forms.Label()
        Me.SMSInformPayAfterDay = New System.Windows.Forms.ComboBox()
        Me.Label47 = New System.Windows.Forms.Label()
        Me.Label49 = New System.Windows.Forms.Label()
        Me.SMSInformStartCost = New System.Windows.Forms.TextBox()
        Me.Label50 = New System.Windows.Forms.Label()
        Me.SMSTarifs3 = New System.Windows.Forms.Button()
        Me.SMSInformOnOff = New System.Windows.Forms.CheckBox()
        Me.SMSInformCost = New System.Windows.Forms.TextBox()
        Me.EmailPanel = New System.Windows.Forms.Panel()
        Me.Comment4 = New System.Windows.Forms.TextBox()
        Me.Label71 = New System.Windows.Forms.Label()
        Me.EmailConfig = New System.Windows.Forms.Button()
        Me.Panel7 = New System.Windows.Forms.Panel()
        Me.DayOrMonth3 = New System.Windows.Forms.ComboBox()
        Me.Label60 = New System.Windows.Forms.Label()
        Me.Panel8 = New System.Windows.Forms.Panel()
        Me.Label61 = New System.Windows.Forms.Label()
        Me.ServiceFeeDate3 = New System.Windows.Forms.TextBox()
        Me.Label62 = New System.Windows.Forms.Label()
        Me.Label63 = New System.Windows.Forms.Label()
        Me.EmailInformPayAfterDay = New System.Windows.Forms.ComboBox()
        Me.Label64 = New System.Windows.Forms.Label()
        Me.Label65 = New System.Windows.Forms.Label()
        Me.EmailInformStartCost = New System.Windows.Forms.TextBox()
        Me.Label66 = New System.Windows.Forms.Label()
        Me.EmailInformOnOff = New System.Windows.Forms.CheckBox()
        Me.EmailInformCost = New System.Windows.Forms.TextBox()
        Me.Label69 = New System.Windows.Forms.Label()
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
        Me.PayPanel.SuspendLayout()
        Me.TelnetBox2.SuspendLayout()
        Me.ScriptBox2.SuspendLayout()
        Me.DatePanel.SuspendLayout()
        Me.TimePanel2.SuspendLayout()
        Me.TimePanel.SuspendLayout()
        Me.DownPanel.SuspendLayout()
        Me.ServicePanel.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.ScriptBox.SuspendLayout()
        Me.TelnetBox.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.ReservingPanel.SuspendLayout()
        Me.TelnetBox5.SuspendLayout()
        Me.ScriptBox5.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SMSPanel.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.EmailPanel.SuspendLayout()
        Me.Panel7.SuspendLayout()
        Me.Panel8.SuspendLayout()
        Me.SuspendLayout()
        '
        'CButton
        '
        resources.ApplyResources(Me.CButton, "CButton")
        Me.CButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CButton.Name = "CButton"
        Me.CButton.UseVisualStyleBackColor = True
        '
        'OKButton
        '
        resources.ApplyResources(Me.OKButton, "OKButton")
        Me.OKButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.OKButton.Name = "OKButton"
        Me.OKButton.UseVisualStyleBackColor = True
        '
        'NameText
        '
        Me.NameText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.NameText, "NameText")
        Me.NameText.Name = "NameText"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.Name = "Label6"
        '
        'TypeText
        '
        Me.TypeText.Cursor = System.Windows.Forms.Cursors.Hand
        Me.TypeText.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TypeText.FormattingEnabled = True
        Me.TypeText.Items.AddRange(New Object() {resources.GetString("TypeText.Items"), resources.GetString("TypeText.Items1"), resources.GetString("TypeText.Items2"), resources.GetString("TypeText.Items3"), resources.GetString("TypeText.Items4"), resources.GetString("TypeText.Items5"), resources.GetString("TypeText.Items6")})
        resources.ApplyResources(Me.TypeText, "TypeText")
        Me.TypeText.Name = "TypeText"
        '
        'TurboPanel
        '
        Me.TurboPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TurboPanel.Controls.Add(Me.TelnetBox4)
        Me.TurboPanel.Controls.Add(Me.UseTelnet4)
        Me.TurboPanel.Controls.Add(Me.UseScript4)
        Me.TurboPanel.Controls.Add(Me.ScriptBox4)
        Me.TurboPanel.Controls.Add(Me.TurboProzTx)
        Me.TurboPanel.Controls.Add(Me.Label32)
        Me.TurboPanel.Controls.Add(Me.PayWithSubscriptionFee)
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
        resources.ApplyResources(Me.TurboPanel, "TurboPanel")
        Me.TurboPanel.Name = "TurboPanel"
        '
        'TelnetBox4
        '
        Me.TelnetBox4.Controls.Add(Me.Label82)
        Me.TelnetBox4.Controls.Add(Me.OffCommands4)
        Me.TelnetBox4.Controls.Add(Me.Label83)
        Me.TelnetBox4.Controls.Add(Me.OnCommands4)
        Me.TelnetBox4.Controls.Add(Me.Label84)
        Me.TelnetBox4.Controls.Add(Me.Button5)
        Me.TelnetBox4.Controls.Add(Me.TelnetConnectionsList4)
        Me.TelnetBox4.Controls.Add(Me.Label85)
        Me.TelnetBox4.Controls.Add(Me.Label86)
        resources.ApplyResources(Me.TelnetBox4, "TelnetBox4")
        Me.TelnetBox4.Name = "TelnetBox4"
        Me.TelnetBox4.TabStop = False
        '
        'Label82
        '
        resources.ApplyResources(Me.Label82, "Label82")
        Me.Label82.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Label82.ForeColor = System.Drawing.Color.Blue
        Me.Label82.Name = "Label82"
        '
        'OffCommands4
        '
        Me.OffCommands4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.OffCommands4, "OffCommands4")
        Me.OffCommands4.Name = "OffCommands4"
        '
        'Label83
        '
        resources.ApplyResources(Me.Label83, "Label83")
        Me.Label83.Name = "Label83"
        '
        'OnCommands4
        '
        Me.OnCommands4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.OnCommands4, "OnCommands4")
        Me.OnCommands4.Name = "OnCommands4"
        '
        'Label84
        '
        resources.ApplyResources(Me.Label84, "Label84")
        Me.Label84.Name = "Label84"
        '
        'Button5
        '
        Me.Button5.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button5, "Button5")
        Me.Button5.Name = "Button5"
        Me.ToolTip1.SetToolTip(Me.Button5, resources.GetString("Button5.ToolTip"))
        Me.Button5.UseVisualStyleBackColor = True
        '
        'TelnetConnectionsList4
        '
        Me.TelnetConnectionsList4.Cursor = System.Windows.Forms.Cursors.Hand
        Me.TelnetConnectionsList4.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TelnetConnectionsList4.FormattingEnabled = True
        Me.TelnetConnectionsList4.Items.AddRange(New Object() {resources.GetString("TelnetConnectionsList4.Items"), resources.GetString("TelnetConnectionsList4.Items1")})
        resources.ApplyResources(Me.TelnetConnectionsList4, "TelnetConnectionsList4")
        Me.TelnetConnectionsList4.Name = "TelnetConnectionsList4"
        '
        'Label85
        '
        resources.ApplyResources(Me.Label85, "Label85")
        Me.Label85.Name = "Label85"
        '
        'Label86
        '
        resources.ApplyResources(Me.Label86, "Label86")
        Me.Label86.Name = "Label86"
        '
        'UseTelnet4
        '
        resources.ApplyResources(Me.UseTelnet4, "UseTelnet4")
        Me.UseTelnet4.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseTelnet4.Name = "UseTelnet4"
        Me.UseTelnet4.UseVisualStyleBackColor = True
        '
        'UseScript4
        '
        resources.ApplyResources(Me.UseScript4, "UseScript4")
        Me.UseScript4.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseScript4.Name = "UseScript4"
        Me.UseScript4.UseVisualStyleBackColor = True
        '
        'ScriptBox4
        '
        Me.ScriptBox4.Controls.Add(Me.Label87)
        Me.ScriptBox4.Controls.Add(Me.ScriptsList4_2)
        Me.ScriptBox4.Controls.Add(Me.Label88)
        Me.ScriptBox4.Controls.Add(Me.Button6)
        Me.ScriptBox4.Controls.Add(Me.ScriptsList4_1)
        Me.ScriptBox4.Controls.Add(Me.Label89)
        resources.ApplyResources(Me.ScriptBox4, "ScriptBox4")
        Me.ScriptBox4.Name = "ScriptBox4"
        Me.ScriptBox4.TabStop = False
        '
        'Label87
        '
        resources.ApplyResources(Me.Label87, "Label87")
        Me.Label87.Name = "Label87"
        '
        'ScriptsList4_2
        '
        Me.ScriptsList4_2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ScriptsList4_2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ScriptsList4_2.FormattingEnabled = True
        resources.ApplyResources(Me.ScriptsList4_2, "ScriptsList4_2")
        Me.ScriptsList4_2.Name = "ScriptsList4_2"
        '
        'Label88
        '
        resources.ApplyResources(Me.Label88, "Label88")
        Me.Label88.Name = "Label88"
        '
        'Button6
        '
        Me.Button6.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button6, "Button6")
        Me.Button6.Name = "Button6"
        Me.Button6.UseVisualStyleBackColor = True
        '
        'ScriptsList4_1
        '
        Me.ScriptsList4_1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ScriptsList4_1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ScriptsList4_1.FormattingEnabled = True
        resources.ApplyResources(Me.ScriptsList4_1, "ScriptsList4_1")
        Me.ScriptsList4_1.Name = "ScriptsList4_1"
        '
        'Label89
        '
        resources.ApplyResources(Me.Label89, "Label89")
        Me.Label89.Name = "Label89"
        '
        'TurboProzTx
        '
        Me.TurboProzTx.AcceptsTab = True
        Me.TurboProzTx.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TurboProzTx.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        resources.ApplyResources(Me.TurboProzTx, "TurboProzTx")
        Me.TurboProzTx.Name = "TurboProzTx"
        Me.ToolTip1.SetToolTip(Me.TurboProzTx, resources.GetString("TurboProzTx.ToolTip"))
        '
        'Label32
        '
        resources.ApplyResources(Me.Label32, "Label32")
        Me.Label32.Name = "Label32"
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
        'TurboOnOff
        '
        resources.ApplyResources(Me.TurboOnOff, "TurboOnOff")
        Me.TurboOnOff.Checked = True
        Me.TurboOnOff.CheckState = System.Windows.Forms.CheckState.Checked
        Me.TurboOnOff.Cursor = System.Windows.Forms.Cursors.Hand
        Me.TurboOnOff.Name = "TurboOnOff"
        Me.TurboOnOff.UseVisualStyleBackColor = True
        '
        'TurboType
        '
        Me.TurboType.Cursor = System.Windows.Forms.Cursors.Hand
        Me.TurboType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TurboType.FormattingEnabled = True
        Me.TurboType.Items.AddRange(New Object() {resources.GetString("TurboType.Items"), resources.GetString("TurboType.Items1")})
        resources.ApplyResources(Me.TurboType, "TurboType")
        Me.TurboType.Name = "TurboType"
        '
        'Label18
        '
        resources.ApplyResources(Me.Label18, "Label18")
        Me.Label18.Name = "Label18"
        '
        'TurboPause
        '
        Me.TurboPause.AcceptsTab = True
        Me.TurboPause.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TurboPause.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        resources.ApplyResources(Me.TurboPause, "TurboPause")
        Me.TurboPause.Name = "TurboPause"
        Me.ToolTip1.SetToolTip(Me.TurboPause, resources.GetString("TurboPause.ToolTip"))
        '
        'Label19
        '
        resources.ApplyResources(Me.Label19, "Label19")
        Me.Label19.Name = "Label19"
        '
        'CurrencyLBL4
        '
        resources.ApplyResources(Me.CurrencyLBL4, "CurrencyLBL4")
        Me.CurrencyLBL4.Name = "CurrencyLBL4"
        '
        'TurboCost
        '
        Me.TurboCost.AcceptsTab = True
        Me.TurboCost.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TurboCost.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        resources.ApplyResources(Me.TurboCost, "TurboCost")
        Me.TurboCost.Name = "TurboCost"
        Me.ToolTip1.SetToolTip(Me.TurboCost, resources.GetString("TurboCost.ToolTip"))
        '
        'Label17
        '
        resources.ApplyResources(Me.Label17, "Label17")
        Me.Label17.Name = "Label17"
        '
        'TurboProz
        '
        Me.TurboProz.AcceptsTab = True
        Me.TurboProz.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TurboProz.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        resources.ApplyResources(Me.TurboProz, "TurboProz")
        Me.TurboProz.Name = "TurboProz"
        Me.ToolTip1.SetToolTip(Me.TurboProz, resources.GetString("TurboProz.ToolTip"))
        '
        'Label14
        '
        resources.ApplyResources(Me.Label14, "Label14")
        Me.Label14.Name = "Label14"
        '
        'Label11
        '
        resources.ApplyResources(Me.Label11, "Label11")
        Me.Label11.Name = "Label11"
        '
        'TurboLen
        '
        Me.TurboLen.AcceptsTab = True
        Me.TurboLen.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TurboLen.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        resources.ApplyResources(Me.TurboLen, "TurboLen")
        Me.TurboLen.Name = "TurboLen"
        Me.ToolTip1.SetToolTip(Me.TurboLen, resources.GetString("TurboLen.ToolTip"))
        '
        'Label12
        '
        resources.ApplyResources(Me.Label12, "Label12")
        Me.Label12.Name = "Label12"
        '
        'DelayedPayPanel
        '
        Me.DelayedPayPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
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
        Me.DelayedPayPanel.Controls.Add(Me.UseDaysCalculation)
        Me.DelayedPayPanel.Controls.Add(Me.DelayedFeeOnlyNegative)
        Me.DelayedPayPanel.Controls.Add(Me.DelayedFeeOnlyOnInMonth)
        Me.DelayedPayPanel.Controls.Add(Me.CurrencuName)
        Me.DelayedPayPanel.Controls.Add(Me.Label48)
        Me.DelayedPayPanel.Controls.Add(Me.DelayedFeeCost)
        Me.DelayedPayPanel.Controls.Add(Me.GroupBox2)
        Me.DelayedPayPanel.Controls.Add(Me.Label24)
        Me.DelayedPayPanel.Controls.Add(Me.Label25)
        Me.DelayedPayPanel.Controls.Add(Me.DelayedFeeLen)
        resources.ApplyResources(Me.DelayedPayPanel, "DelayedPayPanel")
        Me.DelayedPayPanel.Name = "DelayedPayPanel"
        '
        'TelnetBox3
        '
        Me.TelnetBox3.Controls.Add(Me.Label74)
        Me.TelnetBox3.Controls.Add(Me.OffCommands3)
        Me.TelnetBox3.Controls.Add(Me.Label75)
        Me.TelnetBox3.Controls.Add(Me.OnCommands3)
        Me.TelnetBox3.Controls.Add(Me.Label76)
        Me.TelnetBox3.Controls.Add(Me.Button3)
        Me.TelnetBox3.Controls.Add(Me.TelnetConnectionsList3)
        Me.TelnetBox3.Controls.Add(Me.Label77)
        Me.TelnetBox3.Controls.Add(Me.Label78)
        resources.ApplyResources(Me.TelnetBox3, "TelnetBox3")
        Me.TelnetBox3.Name = "TelnetBox3"
        Me.TelnetBox3.TabStop = False
        '
        'Label74
        '
        resources.ApplyResources(Me.Label74, "Label74")
        Me.Label74.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Label74.ForeColor = System.Drawing.Color.Blue
        Me.Label74.Name = "Label74"
        '
        'OffCommands3
        '
        Me.OffCommands3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.OffCommands3, "OffCommands3")
        Me.OffCommands3.Name = "OffCommands3"
        '
        'Label75
        '
        resources.ApplyResources(Me.Label75, "Label75")
        Me.Label75.Name = "Label75"
        '
        'OnCommands3
        '
        Me.OnCommands3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.OnCommands3, "OnCommands3")
        Me.OnCommands3.Name = "OnCommands3"
        '
        'Label76
        '
        resources.ApplyResources(Me.Label76, "Label76")
        Me.Label76.Name = "Label76"
        '
        'Button3
        '
        Me.Button3.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button3, "Button3")
        Me.Button3.Name = "Button3"
        Me.ToolTip1.SetToolTip(Me.Button3, resources.GetString("Button3.ToolTip"))
        Me.Button3.UseVisualStyleBackColor = True
        '
        'TelnetConnectionsList3
        '
        Me.TelnetConnectionsList3.Cursor = System.Windows.Forms.Cursors.Hand
        Me.TelnetConnectionsList3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TelnetConnectionsList3.FormattingEnabled = True
        Me.TelnetConnectionsList3.Items.AddRange(New Object() {resources.GetString("TelnetConnectionsList3.Items"), resources.GetString("TelnetConnectionsList3.Items1")})
        resources.ApplyResources(Me.TelnetConnectionsList3, "TelnetConnectionsList3")
        Me.TelnetConnectionsList3.Name = "TelnetConnectionsList3"
        '
        'Label77
        '
        resources.ApplyResources(Me.Label77, "Label77")
        Me.Label77.Name = "Label77"
        '
        'Label78
        '
        resources.ApplyResources(Me.Label78, "Label78")
        Me.Label78.Name = "Label78"
        '
        'UseTelnet3
        '
        resources.ApplyResources(Me.UseTelnet3, "UseTelnet3")
        Me.UseTelnet3.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseTelnet3.Name = "UseTelnet3"
        Me.UseTelnet3.UseVisualStyleBackColor = True
        '
        'UseScript3
        '
        resources.ApplyResources(Me.UseScript3, "UseScript3")
        Me.UseScript3.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseScript3.Name = "UseScript3"
        Me.UseScript3.UseVisualStyleBackColor = True
        '
        'ScriptBox3
        '
        Me.ScriptBox3.Controls.Add(Me.Label79)
        Me.ScriptBox3.Controls.Add(Me.ScriptsList3_2)
        Me.ScriptBox3.Controls.Add(Me.Label80)
        Me.ScriptBox3.Controls.Add(Me.Button4)
        Me.ScriptBox3.Controls.Add(Me.ScriptsList3_1)
        Me.ScriptBox3.Controls.Add(Me.Label81)
        resources.ApplyResources(Me.ScriptBox3, "ScriptBox3")
        Me.ScriptBox3.Name = "ScriptBox3"
        Me.ScriptBox3.TabStop = False
        '
        'Label79
        '
        resources.ApplyResources(Me.Label79, "Label79")
        Me.Label79.Name = "Label79"
        '
        'ScriptsList3_2
        '
        Me.ScriptsList3_2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ScriptsList3_2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ScriptsList3_2.FormattingEnabled = True
        resources.ApplyResources(Me.ScriptsList3_2, "ScriptsList3_2")
        Me.ScriptsList3_2.Name = "ScriptsList3_2"
        '
        'Label80
        '
        resources.ApplyResources(Me.Label80, "Label80")
        Me.Label80.Name = "Label80"
        '
        'Button4
        '
        Me.Button4.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button4, "Button4")
        Me.Button4.Name = "Button4"
        Me.Button4.UseVisualStyleBackColor = True
        '
        'ScriptsList3_1
        '
        Me.ScriptsList3_1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ScriptsList3_1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ScriptsList3_1.FormattingEnabled = True
        resources.ApplyResources(Me.ScriptsList3_1, "ScriptsList3_1")
        Me.ScriptsList3_1.Name = "ScriptsList3_1"
        '
        'Label81
        '
        resources.ApplyResources(Me.Label81, "Label81")
        Me.Label81.Name = "Label81"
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
        Me.FastReturn_NoFee_Size.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.FastReturn_NoFee_Size.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        resources.ApplyResources(Me.FastReturn_NoFee_Size, "FastReturn_NoFee_Size")
        Me.FastReturn_NoFee_Size.Name = "FastReturn_NoFee_Size"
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
        'UseDaysCalculation
        '
        resources.ApplyResources(Me.UseDaysCalculation, "UseDaysCalculation")
        Me.UseDaysCalculation.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseDaysCalculation.Name = "UseDaysCalculation"
        Me.ToolTip1.SetToolTip(Me.UseDaysCalculation, resources.GetString("UseDaysCalculation.ToolTip"))
        Me.UseDaysCalculation.UseVisualStyleBackColor = True
        '
        'DelayedFeeOnlyNegative
        '
        resources.ApplyResources(Me.DelayedFeeOnlyNegative, "DelayedFeeOnlyNegative")
        Me.DelayedFeeOnlyNegative.Cursor = System.Windows.Forms.Cursors.Hand
        Me.DelayedFeeOnlyNegative.Name = "DelayedFeeOnlyNegative"
        Me.DelayedFeeOnlyNegative.UseVisualStyleBackColor = True
        '
        'DelayedFeeOnlyOnInMonth
        '
        resources.ApplyResources(Me.DelayedFeeOnlyOnInMonth, "DelayedFeeOnlyOnInMonth")
        Me.DelayedFeeOnlyOnInMonth.Cursor = System.Windows.Forms.Cursors.Hand
        Me.DelayedFeeOnlyOnInMonth.Name = "DelayedFeeOnlyOnInMonth"
        Me.DelayedFeeOnlyOnInMonth.UseVisualStyleBackColor = True
        '
        'CurrencuName
        '
        resources.ApplyResources(Me.CurrencuName, "CurrencuName")
        Me.CurrencuName.Name = "CurrencuName"
        '
        'Label48
        '
        resources.ApplyResources(Me.Label48, "Label48")
        Me.Label48.Name = "Label48"
        '
        'DelayedFeeCost
        '
        Me.DelayedFeeCost.AcceptsTab = True
        Me.DelayedFeeCost.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.DelayedFeeCost.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        resources.ApplyResources(Me.DelayedFeeCost, "DelayedFeeCost")
        Me.DelayedFeeCost.Name = "DelayedFeeCost"
        '
        'GroupBox2
        '
        resources.ApplyResources(Me.GroupBox2, "GroupBox2")
        Me.GroupBox2.Controls.Add(Me.DynamicSumPanel)
        Me.GroupBox2.Controls.Add(Me.StaticSumPanel)
        Me.GroupBox2.Controls.Add(Me.CashFromDays)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.TabStop = False
        '
        'DynamicSumPanel
        '
        Me.DynamicSumPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.DynamicSumPanel.Controls.Add(Me.MinBalPanel)
        Me.DynamicSumPanel.Controls.Add(Me.AsTarifCost)
        resources.ApplyResources(Me.DynamicSumPanel, "DynamicSumPanel")
        Me.DynamicSumPanel.Name = "DynamicSumPanel"
        '
        'MinBalPanel
        '
        Me.MinBalPanel.Controls.Add(Me.CurrencuName7)
        Me.MinBalPanel.Controls.Add(Me.CashFromDaysMin)
        Me.MinBalPanel.Controls.Add(Me.Label34)
        resources.ApplyResources(Me.MinBalPanel, "MinBalPanel")
        Me.MinBalPanel.Name = "MinBalPanel"
        '
        'CurrencuName7
        '
        resources.ApplyResources(Me.CurrencuName7, "CurrencuName7")
        Me.CurrencuName7.Name = "CurrencuName7"
        '
        'CashFromDaysMin
        '
        Me.CashFromDaysMin.AcceptsTab = True
        Me.CashFromDaysMin.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.CashFromDaysMin.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        resources.ApplyResources(Me.CashFromDaysMin, "CashFromDaysMin")
        Me.CashFromDaysMin.Name = "CashFromDaysMin"
        Me.ToolTip1.SetToolTip(Me.CashFromDaysMin, resources.GetString("CashFromDaysMin.ToolTip"))
        '
        'Label34
        '
        resources.ApplyResources(Me.Label34, "Label34")
        Me.Label34.Name = "Label34"
        '
        'AsTarifCost
        '
        resources.ApplyResources(Me.AsTarifCost, "AsTarifCost")
        Me.AsTarifCost.Cursor = System.Windows.Forms.Cursors.Hand
        Me.AsTarifCost.Name = "AsTarifCost"
        Me.AsTarifCost.UseVisualStyleBackColor = True
        '
        'StaticSumPanel
        '
        Me.StaticSumPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.StaticSumPanel.Controls.Add(Me.CurrencuName2)
        Me.StaticSumPanel.Controls.Add(Me.DelayedFeeAddMoney)
        Me.StaticSumPanel.Controls.Add(Me.DelayedFeeAddDays)
        Me.StaticSumPanel.Controls.Add(Me.Label23)
        Me.StaticSumPanel.Controls.Add(Me.Label22)
        resources.ApplyResources(Me.StaticSumPanel, "StaticSumPanel")
        Me.StaticSumPanel.Name = "StaticSumPanel"
        '
        'CurrencuName2
        '
        resources.ApplyResources(Me.CurrencuName2, "CurrencuName2")
        Me.CurrencuName2.Name = "CurrencuName2"
        '
        'DelayedFeeAddMoney
        '
        Me.DelayedFeeAddMoney.AcceptsTab = True
        Me.DelayedFeeAddMoney.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.DelayedFeeAddMoney.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        resources.ApplyResources(Me.DelayedFeeAddMoney, "DelayedFeeAddMoney")
        Me.DelayedFeeAddMoney.Name = "DelayedFeeAddMoney"
        Me.ToolTip1.SetToolTip(Me.DelayedFeeAddMoney, resources.GetString("DelayedFeeAddMoney.ToolTip"))
        '
        'DelayedFeeAddDays
        '
        Me.DelayedFeeAddDays.AcceptsTab = True
        Me.DelayedFeeAddDays.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.DelayedFeeAddDays.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        resources.ApplyResources(Me.DelayedFeeAddDays, "DelayedFeeAddDays")
        Me.DelayedFeeAddDays.Name = "DelayedFeeAddDays"
        Me.ToolTip1.SetToolTip(Me.DelayedFeeAddDays, resources.GetString("DelayedFeeAddDays.ToolTip"))
        '
        'Label23
        '
        resources.ApplyResources(Me.Label23, "Label23")
        Me.Label23.Name = "Label23"
        '
        'Label22
        '
        resources.ApplyResources(Me.Label22, "Label22")
        Me.Label22.Name = "Label22"
        '
        'CashFromDays
        '
        resources.ApplyResources(Me.CashFromDays, "CashFromDays")
        Me.CashFromDays.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CashFromDays.Name = "CashFromDays"
        Me.ToolTip1.SetToolTip(Me.CashFromDays, resources.GetString("CashFromDays.ToolTip"))
        Me.CashFromDays.UseVisualStyleBackColor = True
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
        'DelayedFeeLen
        '
        Me.DelayedFeeLen.AcceptsTab = True
        Me.DelayedFeeLen.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.DelayedFeeLen.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        resources.ApplyResources(Me.DelayedFeeLen, "DelayedFeeLen")
        Me.DelayedFeeLen.Name = "DelayedFeeLen"
        Me.ToolTip1.SetToolTip(Me.DelayedFeeLen, resources.GetString("DelayedFeeLen.ToolTip"))
        '
        'ToolTip1
        '
        Me.ToolTip1.AutoPopDelay = 25000
        Me.ToolTip1.InitialDelay = 500
        Me.ToolTip1.IsBalloon = True
        Me.ToolTip1.ReshowDelay = 100
        '
        'PersButton
        '
        Me.PersButton.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.PersButton, "PersButton")
        Me.PersButton.Name = "PersButton"
        Me.ToolTip1.SetToolTip(Me.PersButton, resources.GetString("PersButton.ToolTip"))
        Me.PersButton.UseVisualStyleBackColor = True
        '
        'ChangeServiceTerms
        '
        Me.ChangeServiceTerms.AcceptsTab = True
        Me.ChangeServiceTerms.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ChangeServiceTerms.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        resources.ApplyResources(Me.ChangeServiceTerms, "ChangeServiceTerms")
        Me.ChangeServiceTerms.Name = "ChangeServiceTerms"
        Me.ToolTip1.SetToolTip(Me.ChangeServiceTerms, resources.GetString("ChangeServiceTerms.ToolTip"))
        '
        'GetoutAfterPeriod2
        '
        Me.GetoutAfterPeriod2.AcceptsTab = True
        Me.GetoutAfterPeriod2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.GetoutAfterPeriod2.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        resources.ApplyResources(Me.GetoutAfterPeriod2, "GetoutAfterPeriod2")
        Me.GetoutAfterPeriod2.Name = "GetoutAfterPeriod2"
        Me.ToolTip1.SetToolTip(Me.GetoutAfterPeriod2, resources.GetString("GetoutAfterPeriod2.ToolTip"))
        '
        'Button2
        '
        Me.Button2.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button2, "Button2")
        Me.Button2.Name = "Button2"
        Me.ToolTip1.SetToolTip(Me.Button2, resources.GetString("Button2.ToolTip"))
        Me.Button2.UseVisualStyleBackColor = True
        '
        'OnCommands
        '
        Me.OnCommands.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.OnCommands, "OnCommands")
        Me.OnCommands.Name = "OnCommands"
        Me.ToolTip1.SetToolTip(Me.OnCommands, resources.GetString("OnCommands.ToolTip"))
        '
        'EmailTarifs3
        '
        Me.EmailTarifs3.Cursor = System.Windows.Forms.Cursors.Hand
        Me.EmailTarifs3.Image = My.Resources.Resources.templates_7276
        resources.ApplyResources(Me.EmailTarifs3, "EmailTarifs3")
        Me.EmailTarifs3.Name = "EmailTarifs3"
        Me.ToolTip1.SetToolTip(Me.EmailTarifs3, resources.GetString("EmailTarifs3.ToolTip"))
        Me.EmailTarifs3.UseVisualStyleBackColor = True
        '
        'RootService
        '
        Me.RootService.Cursor = System.Windows.Forms.Cursors.Hand
        Me.RootService.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.RootService.FormattingEnabled = True
        Me.RootService.Items.AddRange(New Object() {resources.GetString("RootService.Items"), resources.GetString("RootService.Items1"), resources.GetString("RootService.Items2"), resources.GetString("RootService.Items3")})
        resources.ApplyResources(Me.RootService, "RootService")
        Me.RootService.Name = "RootService"
        Me.ToolTip1.SetToolTip(Me.RootService, resources.GetString("RootService.ToolTip"))
        '
        'StartAtFeeDate
        '
        resources.ApplyResources(Me.StartAtFeeDate, "StartAtFeeDate")
        Me.StartAtFeeDate.Checked = True
        Me.StartAtFeeDate.CheckState = System.Windows.Forms.CheckState.Checked
        Me.StartAtFeeDate.Cursor = System.Windows.Forms.Cursors.Hand
        Me.StartAtFeeDate.Name = "StartAtFeeDate"
        Me.ToolTip1.SetToolTip(Me.StartAtFeeDate, resources.GetString("StartAtFeeDate.ToolTip"))
        Me.StartAtFeeDate.UseVisualStyleBackColor = True
        '
        'Button7
        '
        Me.Button7.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button7, "Button7")
        Me.Button7.Name = "Button7"
        Me.ToolTip1.SetToolTip(Me.Button7, resources.GetString("Button7.ToolTip"))
        Me.Button7.UseVisualStyleBackColor = True
        '
        'FeeAfterNpays
        '
        Me.FeeAfterNpays.AcceptsTab = True
        Me.FeeAfterNpays.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.FeeAfterNpays.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        resources.ApplyResources(Me.FeeAfterNpays, "FeeAfterNpays")
        Me.FeeAfterNpays.Name = "FeeAfterNpays"
        Me.ToolTip1.SetToolTip(Me.FeeAfterNpays, resources.GetString("FeeAfterNpays.ToolTip"))
        '
        'DayOrMonth2
        '
        resources.ApplyResources(Me.DayOrMonth2, "DayOrMonth2")
        Me.DayOrMonth2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.DayOrMonth2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DayOrMonth2.FormattingEnabled = True
        Me.DayOrMonth2.Items.AddRange(New Object() {resources.GetString("DayOrMonth2.Items"), resources.GetString("DayOrMonth2.Items1"), resources.GetString("DayOrMonth2.Items2")})
        Me.DayOrMonth2.Name = "DayOrMonth2"
        '
        'DayOrMonth0
        '
        resources.ApplyResources(Me.DayOrMonth0, "DayOrMonth0")
        Me.DayOrMonth0.Cursor = System.Windows.Forms.Cursors.Hand
        Me.DayOrMonth0.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DayOrMonth0.FormattingEnabled = True
        Me.DayOrMonth0.Items.AddRange(New Object() {resources.GetString("DayOrMonth0.Items"), resources.GetString("DayOrMonth0.Items1"), resources.GetString("DayOrMonth0.Items2")})
        Me.DayOrMonth0.Name = "DayOrMonth0"
        '
        'PaysLimit
        '
        Me.PaysLimit.AcceptsTab = True
        Me.PaysLimit.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PaysLimit.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        resources.ApplyResources(Me.PaysLimit, "PaysLimit")
        Me.PaysLimit.Name = "PaysLimit"
        '
        'PaySize2
        '
        Me.PaySize2.AcceptsTab = True
        Me.PaySize2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PaySize2.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        resources.ApplyResources(Me.PaySize2, "PaySize2")
        Me.PaySize2.Name = "PaySize2"
        '
        'PayPanel
        '
        Me.PayPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PayPanel.Controls.Add(Me.Comment)
        Me.PayPanel.Controls.Add(Me.Label53)
        Me.PayPanel.Controls.Add(Me.SMSTarifs2)
        Me.PayPanel.Controls.Add(Me.TelnetBox2)
        Me.PayPanel.Controls.Add(Me.UseTelnet2)
        Me.PayPanel.Controls.Add(Me.UseScript2)
        Me.PayPanel.Controls.Add(Me.ScriptBox2)
        Me.PayPanel.Controls.Add(Me.IsVisible2)
        Me.PayPanel.Controls.Add(Me.PayAfterDay2)
        Me.PayPanel.Controls.Add(Me.DatePanel)
        Me.PayPanel.Controls.Add(Me.TimePanel2)
        Me.PayPanel.Controls.Add(Me.DownPanel)
        Me.PayPanel.Controls.Add(Me.CurrencuName3)
        Me.PayPanel.Controls.Add(Me.PaySize2)
        Me.PayPanel.Controls.Add(Me.Label5)
        Me.PayPanel.Controls.Add(Me.Label7)
        resources.ApplyResources(Me.PayPanel, "PayPanel")
        Me.PayPanel.Name = "PayPanel"
        '
        'Comment
        '
        Me.Comment.AcceptsTab = True
        Me.Comment.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.Comment, "Comment")
        Me.Comment.Name = "Comment"
        '
        'Label53
        '
        resources.ApplyResources(Me.Label53, "Label53")
        Me.Label53.Name = "Label53"
        '
        'SMSTarifs2
        '
        Me.SMSTarifs2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SMSTarifs2.Image = My.Resources.Resources.templates_7276
        resources.ApplyResources(Me.SMSTarifs2, "SMSTarifs2")
        Me.SMSTarifs2.Name = "SMSTarifs2"
        Me.SMSTarifs2.UseVisualStyleBackColor = True
        '
        'TelnetBox2
        '
        Me.TelnetBox2.Controls.Add(Me.Label38)
        Me.TelnetBox2.Controls.Add(Me.OffCommands2)
        Me.TelnetBox2.Controls.Add(Me.Label40)
        Me.TelnetBox2.Controls.Add(Me.OnCommands2)
        Me.TelnetBox2.Controls.Add(Me.Label41)
        Me.TelnetBox2.Controls.Add(Me.Button2)
        Me.TelnetBox2.Controls.Add(Me.TelnetConnectionsList2)
        Me.TelnetBox2.Controls.Add(Me.Label44)
        Me.TelnetBox2.Controls.Add(Me.Label45)
        resources.ApplyResources(Me.TelnetBox2, "TelnetBox2")
        Me.TelnetBox2.Name = "TelnetBox2"
        Me.TelnetBox2.TabStop = False
        '
        'Label38
        '
        resources.ApplyResources(Me.Label38, "Label38")
        Me.Label38.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Label38.ForeColor = System.Drawing.Color.Blue
        Me.Label38.Name = "Label38"
        '
        'OffCommands2
        '
        Me.OffCommands2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.OffCommands2, "OffCommands2")
        Me.OffCommands2.Name = "OffCommands2"
        '
        'Label40
        '
        resources.ApplyResources(Me.Label40, "Label40")
        Me.Label40.Name = "Label40"
        '
        'OnCommands2
        '
        Me.OnCommands2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.OnCommands2, "OnCommands2")
        Me.OnCommands2.Name = "OnCommands2"
        '
        'Label41
        '
        resources.ApplyResources(Me.Label41, "Label41")
        Me.Label41.Name = "Label41"
        '
        'TelnetConnectionsList2
        '
        Me.TelnetConnectionsList2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.TelnetConnectionsList2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TelnetConnectionsList2.FormattingEnabled = True
        Me.TelnetConnectionsList2.Items.AddRange(New Object() {resources.GetString("TelnetConnectionsList2.Items"), resources.GetString("TelnetConnectionsList2.Items1")})
        resources.ApplyResources(Me.TelnetConnectionsList2, "TelnetConnectionsList2")
        Me.TelnetConnectionsList2.Name = "TelnetConnectionsList2"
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
        'UseTelnet2
        '
        resources.ApplyResources(Me.UseTelnet2, "UseTelnet2")
        Me.UseTelnet2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseTelnet2.Name = "UseTelnet2"
        Me.UseTelnet2.UseVisualStyleBackColor = True
        '
        'UseScript2
        '
        resources.ApplyResources(Me.UseScript2, "UseScript2")
        Me.UseScript2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseScript2.Name = "UseScript2"
        Me.UseScript2.UseVisualStyleBackColor = True
        '
        'ScriptBox2
        '
        Me.ScriptBox2.Controls.Add(Me.Label36)
        Me.ScriptBox2.Controls.Add(Me.ScriptsList2_2)
        Me.ScriptBox2.Controls.Add(Me.Label33)
        Me.ScriptBox2.Controls.Add(Me.Button1)
        Me.ScriptBox2.Controls.Add(Me.ScriptsList2_1)
        Me.ScriptBox2.Controls.Add(Me.Label37)
        resources.ApplyResources(Me.ScriptBox2, "ScriptBox2")
        Me.ScriptBox2.Name = "ScriptBox2"
        Me.ScriptBox2.TabStop = False
        '
        'Label36
        '
        resources.ApplyResources(Me.Label36, "Label36")
        Me.Label36.Name = "Label36"
        '
        'ScriptsList2_2
        '
        Me.ScriptsList2_2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ScriptsList2_2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ScriptsList2_2.FormattingEnabled = True
        resources.ApplyResources(Me.ScriptsList2_2, "ScriptsList2_2")
        Me.ScriptsList2_2.Name = "ScriptsList2_2"
        '
        'Label33
        '
        resources.ApplyResources(Me.Label33, "Label33")
        Me.Label33.Name = "Label33"
        '
        'Button1
        '
        Me.Button1.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button1, "Button1")
        Me.Button1.Name = "Button1"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'ScriptsList2_1
        '
        Me.ScriptsList2_1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ScriptsList2_1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ScriptsList2_1.FormattingEnabled = True
        resources.ApplyResources(Me.ScriptsList2_1, "ScriptsList2_1")
        Me.ScriptsList2_1.Name = "ScriptsList2_1"
        '
        'Label37
        '
        resources.ApplyResources(Me.Label37, "Label37")
        Me.Label37.Name = "Label37"
        '
        'IsVisible2
        '
        resources.ApplyResources(Me.IsVisible2, "IsVisible2")
        Me.IsVisible2.Checked = True
        Me.IsVisible2.CheckState = System.Windows.Forms.CheckState.Checked
        Me.IsVisible2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.IsVisible2.Name = "IsVisible2"
        Me.IsVisible2.UseVisualStyleBackColor = True
        '
        'PayAfterDay2
        '
        Me.PayAfterDay2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PayAfterDay2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.PayAfterDay2.FormattingEnabled = True
        Me.PayAfterDay2.Items.AddRange(New Object() {resources.GetString("PayAfterDay2.Items"), resources.GetString("PayAfterDay2.Items1"), resources.GetString("PayAfterDay2.Items2"), resources.GetString("PayAfterDay2.Items3")})
        resources.ApplyResources(Me.PayAfterDay2, "PayAfterDay2")
        Me.PayAfterDay2.Name = "PayAfterDay2"
        '
        'DatePanel
        '
        Me.DatePanel.Controls.Add(Me.Label31)
        Me.DatePanel.Controls.Add(Me.GetoutAfterPeriod2)
        Me.DatePanel.Controls.Add(Me.Label35)
        resources.ApplyResources(Me.DatePanel, "DatePanel")
        Me.DatePanel.Name = "DatePanel"
        '
        'Label31
        '
        resources.ApplyResources(Me.Label31, "Label31")
        Me.Label31.Name = "Label31"
        '
        'Label35
        '
        resources.ApplyResources(Me.Label35, "Label35")
        Me.Label35.Name = "Label35"
        '
        'TimePanel2
        '
        Me.TimePanel2.Controls.Add(Me.MonthCalendar1)
        Me.TimePanel2.Controls.Add(Me.TimePanel)
        resources.ApplyResources(Me.TimePanel2, "TimePanel2")
        Me.TimePanel2.Name = "TimePanel2"
        '
        'MonthCalendar1
        '
        Me.MonthCalendar1.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.MonthCalendar1, "MonthCalendar1")
        Me.MonthCalendar1.MaxSelectionCount = 1
        Me.MonthCalendar1.Name = "MonthCalendar1"
        Me.MonthCalendar1.ShowTodayCircle = False
        '
        'TimePanel
        '
        Me.TimePanel.Controls.Add(Me.MM)
        Me.TimePanel.Controls.Add(Me.HH)
        Me.TimePanel.Controls.Add(Me.Label29)
        Me.TimePanel.Controls.Add(Me.Label30)
        resources.ApplyResources(Me.TimePanel, "TimePanel")
        Me.TimePanel.Name = "TimePanel"
        '
        'MM
        '
        Me.MM.Cursor = System.Windows.Forms.Cursors.Hand
        Me.MM.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.MM.FormattingEnabled = True
        Me.MM.Items.AddRange(New Object() {resources.GetString("MM.Items"), resources.GetString("MM.Items1"), resources.GetString("MM.Items2"), resources.GetString("MM.Items3"), resources.GetString("MM.Items4"), resources.GetString("MM.Items5"), resources.GetString("MM.Items6"), resources.GetString("MM.Items7"), resources.GetString("MM.Items8"), resources.GetString("MM.Items9"), resources.GetString("MM.Items10"), resources.GetString("MM.Items11")})
        resources.ApplyResources(Me.MM, "MM")
        Me.MM.Name = "MM"
        '
        'HH
        '
        Me.HH.Cursor = System.Windows.Forms.Cursors.Hand
        Me.HH.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.HH.FormattingEnabled = True
        Me.HH.Items.AddRange(New Object() {resources.GetString("HH.Items"), resources.GetString("HH.Items1"), resources.GetString("HH.Items2"), resources.GetString("HH.Items3"), resources.GetString("HH.Items4"), resources.GetString("HH.Items5"), resources.GetString("HH.Items6"), resources.GetString("HH.Items7"), resources.GetString("HH.Items8"), resources.GetString("HH.Items9"), resources.GetString("HH.Items10"), resources.GetString("HH.Items11"), resources.GetString("HH.Items12"), resources.GetString("HH.Items13"), resources.GetString("HH.Items14"), resources.GetString("HH.Items15"), resources.GetString("HH.Items16"), resources.GetString("HH.Items17"), resources.GetString("HH.Items18"), resources.GetString("HH.Items19"), resources.GetString("HH.Items20"), resources.GetString("HH.Items21"), resources.GetString("HH.Items22"), resources.GetString("HH.Items23")})
        resources.ApplyResources(Me.HH, "HH")
        Me.HH.Name = "HH"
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
        'DownPanel
        '
        resources.ApplyResources(Me.DownPanel, "DownPanel")
        Me.DownPanel.BackColor = System.Drawing.Color.White
        Me.DownPanel.Controls.Add(Me.Label28)
        Me.DownPanel.Name = "DownPanel"
        '
        'Label28
        '
        resources.ApplyResources(Me.Label28, "Label28")
        Me.Label28.Name = "Label28"
        '
        'CurrencuName3
        '
        resources.ApplyResources(Me.CurrencuName3, "CurrencuName3")
        Me.CurrencuName3.Name = "CurrencuName3"
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        '
        'Label7
        '
        resources.ApplyResources(Me.Label7, "Label7")
        Me.Label7.Name = "Label7"
        '
        'ServicePanel
        '
        Me.ServicePanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ServicePanel.Controls.Add(Me.Panel3)
        Me.ServicePanel.Controls.Add(Me.Panel2)
        Me.ServicePanel.Controls.Add(Me.Panel1)
        Me.ServicePanel.Controls.Add(Me.Comment2)
        Me.ServicePanel.Controls.Add(Me.Label52)
        Me.ServicePanel.Controls.Add(Me.CurrencuName6)
        Me.ServicePanel.Controls.Add(Me.StartCost)
        Me.ServicePanel.Controls.Add(Me.Label10)
        Me.ServicePanel.Controls.Add(Me.OnOff)
        Me.ServicePanel.Controls.Add(Me.PayAfterDay)
        Me.ServicePanel.Controls.Add(Me.Label13)
        Me.ServicePanel.Controls.Add(Me.CurrencuName5)
        Me.ServicePanel.Controls.Add(Me.PaySize)
        Me.ServicePanel.Controls.Add(Me.Label15)
        resources.ApplyResources(Me.ServicePanel, "ServicePanel")
        Me.ServicePanel.Name = "ServicePanel"
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.DayOrMonth2)
        Me.Panel3.Controls.Add(Me.Label54)
        resources.ApplyResources(Me.Panel3, "Panel3")
        Me.Panel3.Name = "Panel3"
        '
        'Label54
        '
        resources.ApplyResources(Me.Label54, "Label54")
        Me.Label54.Name = "Label54"
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.Label98)
        Me.Panel2.Controls.Add(Me.Label99)
        Me.Panel2.Controls.Add(Me.FeeAfterNpays)
        Me.Panel2.Controls.Add(Me.RootService2)
        Me.Panel2.Controls.Add(Me.PayIfClientStoped)
        Me.Panel2.Controls.Add(Me.RootService)
        Me.Panel2.Controls.Add(Me.Label73)
        Me.Panel2.Controls.Add(Me.PartFee)
        Me.Panel2.Controls.Add(Me.PayOnEnable)
        Me.Panel2.Controls.Add(Me.DisableOnStopClient)
        Me.Panel2.Controls.Add(Me.PaysLimit)
        Me.Panel2.Controls.Add(Me.DisableAfterNpays)
        Me.Panel2.Controls.Add(Me.Label51)
        Me.Panel2.Controls.Add(Me.UseScript)
        Me.Panel2.Controls.Add(Me.SMSTarifs)
        Me.Panel2.Controls.Add(Me.ScriptBox)
        Me.Panel2.Controls.Add(Me.TelnetBox)
        Me.Panel2.Controls.Add(Me.UseTelnet)
        Me.Panel2.Controls.Add(Me.Label39)
        Me.Panel2.Controls.Add(Me.Label42)
        Me.Panel2.Controls.Add(Me.ChangeServiceTerms)
        resources.ApplyResources(Me.Panel2, "Panel2")
        Me.Panel2.Name = "Panel2"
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
        'RootService2
        '
        resources.ApplyResources(Me.RootService2, "RootService2")
        Me.RootService2.Name = "RootService2"
        Me.RootService2.TabStop = True
        '
        'PayIfClientStoped
        '
        resources.ApplyResources(Me.PayIfClientStoped, "PayIfClientStoped")
        Me.PayIfClientStoped.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PayIfClientStoped.Name = "PayIfClientStoped"
        Me.PayIfClientStoped.UseVisualStyleBackColor = True
        '
        'Label73
        '
        resources.ApplyResources(Me.Label73, "Label73")
        Me.Label73.Name = "Label73"
        '
        'PartFee
        '
        resources.ApplyResources(Me.PartFee, "PartFee")
        Me.PartFee.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PartFee.Name = "PartFee"
        Me.PartFee.UseVisualStyleBackColor = True
        '
        'PayOnEnable
        '
        resources.ApplyResources(Me.PayOnEnable, "PayOnEnable")
        Me.PayOnEnable.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PayOnEnable.Name = "PayOnEnable"
        Me.PayOnEnable.UseVisualStyleBackColor = True
        '
        'DisableOnStopClient
        '
        resources.ApplyResources(Me.DisableOnStopClient, "DisableOnStopClient")
        Me.DisableOnStopClient.Cursor = System.Windows.Forms.Cursors.Hand
        Me.DisableOnStopClient.Name = "DisableOnStopClient"
        Me.DisableOnStopClient.UseVisualStyleBackColor = True
        '
        'DisableAfterNpays
        '
        resources.ApplyResources(Me.DisableAfterNpays, "DisableAfterNpays")
        Me.DisableAfterNpays.Cursor = System.Windows.Forms.Cursors.Hand
        Me.DisableAfterNpays.Name = "DisableAfterNpays"
        Me.DisableAfterNpays.UseVisualStyleBackColor = True
        '
        'Label51
        '
        resources.ApplyResources(Me.Label51, "Label51")
        Me.Label51.Name = "Label51"
        '
        'UseScript
        '
        resources.ApplyResources(Me.UseScript, "UseScript")
        Me.UseScript.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseScript.Name = "UseScript"
        Me.UseScript.UseVisualStyleBackColor = True
        '
        'SMSTarifs
        '
        Me.SMSTarifs.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SMSTarifs.Image = My.Resources.Resources.templates_7276
        resources.ApplyResources(Me.SMSTarifs, "SMSTarifs")
        Me.SMSTarifs.Name = "SMSTarifs"
        Me.SMSTarifs.UseVisualStyleBackColor = True
        '
        'ScriptBox
        '
        Me.ScriptBox.Controls.Add(Me.Label43)
        Me.ScriptBox.Controls.Add(Me.ScriptsList2)
        Me.ScriptBox.Controls.Add(Me.Label68)
        Me.ScriptBox.Controls.Add(Me.AddScript2)
        Me.ScriptBox.Controls.Add(Me.ScriptsList1)
        Me.ScriptBox.Controls.Add(Me.Label67)
        resources.ApplyResources(Me.ScriptBox, "ScriptBox")
        Me.ScriptBox.Name = "ScriptBox"
        Me.ScriptBox.TabStop = False
        '
        'Label43
        '
        resources.ApplyResources(Me.Label43, "Label43")
        Me.Label43.Name = "Label43"
        '
        'ScriptsList2
        '
        Me.ScriptsList2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ScriptsList2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ScriptsList2.FormattingEnabled = True
        resources.ApplyResources(Me.ScriptsList2, "ScriptsList2")
        Me.ScriptsList2.Name = "ScriptsList2"
        '
        'Label68
        '
        resources.ApplyResources(Me.Label68, "Label68")
        Me.Label68.Name = "Label68"
        '
        'AddScript2
        '
        Me.AddScript2.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.AddScript2, "AddScript2")
        Me.AddScript2.Name = "AddScript2"
        Me.AddScript2.UseVisualStyleBackColor = True
        '
        'ScriptsList1
        '
        Me.ScriptsList1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ScriptsList1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ScriptsList1.FormattingEnabled = True
        resources.ApplyResources(Me.ScriptsList1, "ScriptsList1")
        Me.ScriptsList1.Name = "ScriptsList1"
        '
        'Label67
        '
        resources.ApplyResources(Me.Label67, "Label67")
        Me.Label67.Name = "Label67"
        '
        'TelnetBox
        '
        Me.TelnetBox.Controls.Add(Me.Label2)
        Me.TelnetBox.Controls.Add(Me.OffCommands)
        Me.TelnetBox.Controls.Add(Me.Label8)
        Me.TelnetBox.Controls.Add(Me.OnCommands)
        Me.TelnetBox.Controls.Add(Me.Label3)
        Me.TelnetBox.Controls.Add(Me.PersButton)
        Me.TelnetBox.Controls.Add(Me.TelnetConnectionsList)
        Me.TelnetBox.Controls.Add(Me.Label4)
        Me.TelnetBox.Controls.Add(Me.Label9)
        resources.ApplyResources(Me.TelnetBox, "TelnetBox")
        Me.TelnetBox.Name = "TelnetBox"
        Me.TelnetBox.TabStop = False
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Label2.ForeColor = System.Drawing.Color.Blue
        Me.Label2.Name = "Label2"
        '
        'OffCommands
        '
        Me.OffCommands.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.OffCommands, "OffCommands")
        Me.OffCommands.Name = "OffCommands"
        '
        'Label8
        '
        resources.ApplyResources(Me.Label8, "Label8")
        Me.Label8.Name = "Label8"
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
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
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'Label9
        '
        resources.ApplyResources(Me.Label9, "Label9")
        Me.Label9.Name = "Label9"
        '
        'UseTelnet
        '
        resources.ApplyResources(Me.UseTelnet, "UseTelnet")
        Me.UseTelnet.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseTelnet.Name = "UseTelnet"
        Me.UseTelnet.UseVisualStyleBackColor = True
        '
        'Label39
        '
        resources.ApplyResources(Me.Label39, "Label39")
        Me.Label39.Name = "Label39"
        '
        'Label42
        '
        resources.ApplyResources(Me.Label42, "Label42")
        Me.Label42.Name = "Label42"
        '
        'Panel1
        '
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.Controls.Add(Me.Label55)
        Me.Panel1.Controls.Add(Me.ServiceFeeDate)
        Me.Panel1.Controls.Add(Me.Label56)
        Me.Panel1.Name = "Panel1"
        '
        'Label55
        '
        resources.ApplyResources(Me.Label55, "Label55")
        Me.Label55.Name = "Label55"
        '
        'ServiceFeeDate
        '
        Me.ServiceFeeDate.AcceptsTab = True
        Me.ServiceFeeDate.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ServiceFeeDate.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        resources.ApplyResources(Me.ServiceFeeDate, "ServiceFeeDate")
        Me.ServiceFeeDate.Name = "ServiceFeeDate"
        '
        'Label56
        '
        resources.ApplyResources(Me.Label56, "Label56")
        Me.Label56.Name = "Label56"
        '
        'Comment2
        '
        Me.Comment2.AcceptsTab = True
        Me.Comment2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.Comment2, "Comment2")
        Me.Comment2.Name = "Comment2"
        '
        'Label52
        '
        resources.ApplyResources(Me.Label52, "Label52")
        Me.Label52.Name = "Label52"
        '
        'CurrencuName6
        '
        resources.ApplyResources(Me.CurrencuName6, "CurrencuName6")
        Me.CurrencuName6.Name = "CurrencuName6"
        '
        'StartCost
        '
        Me.StartCost.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.StartCost, "StartCost")
        Me.StartCost.Name = "StartCost"
        '
        'Label10
        '
        resources.ApplyResources(Me.Label10, "Label10")
        Me.Label10.Name = "Label10"
        '
        'OnOff
        '
        resources.ApplyResources(Me.OnOff, "OnOff")
        Me.OnOff.Checked = True
        Me.OnOff.CheckState = System.Windows.Forms.CheckState.Checked
        Me.OnOff.Cursor = System.Windows.Forms.Cursors.Hand
        Me.OnOff.Name = "OnOff"
        Me.OnOff.Tag = "0"
        Me.OnOff.UseVisualStyleBackColor = True
        '
        'PayAfterDay
        '
        Me.PayAfterDay.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PayAfterDay.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.PayAfterDay.FormattingEnabled = True
        Me.PayAfterDay.Items.AddRange(New Object() {resources.GetString("PayAfterDay.Items"), resources.GetString("PayAfterDay.Items1")})
        resources.ApplyResources(Me.PayAfterDay, "PayAfterDay")
        Me.PayAfterDay.Name = "PayAfterDay"
        '
        'Label13
        '
        resources.ApplyResources(Me.Label13, "Label13")
        Me.Label13.Name = "Label13"
        '
        'CurrencuName5
        '
        resources.ApplyResources(Me.CurrencuName5, "CurrencuName5")
        Me.CurrencuName5.Name = "CurrencuName5"
        '
        'PaySize
        '
        Me.PaySize.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.PaySize, "PaySize")
        Me.PaySize.Name = "PaySize"
        '
        'Label15
        '
        resources.ApplyResources(Me.Label15, "Label15")
        Me.Label15.Name = "Label15"
        '
        'Label16
        '
        resources.ApplyResources(Me.Label16, "Label16")
        Me.Label16.Name = "Label16"
        '
        'Label20
        '
        resources.ApplyResources(Me.Label20, "Label20")
        Me.Label20.ForeColor = System.Drawing.Color.Black
        Me.Label20.Name = "Label20"
        Me.Label20.UseCompatibleTextRendering = True
        '
        'MinReservingDays
        '
        Me.MinReservingDays.BackColor = System.Drawing.SystemColors.Window
        Me.MinReservingDays.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.MinReservingDays.CharacterCasing = System.Windows.Forms.CharacterCasing.Lower
        Me.MinReservingDays.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.MinReservingDays, "MinReservingDays")
        Me.MinReservingDays.Name = "MinReservingDays"
        '
        'Label21
        '
        resources.ApplyResources(Me.Label21, "Label21")
        Me.Label21.Name = "Label21"
        '
        'Label26
        '
        resources.ApplyResources(Me.Label26, "Label26")
        Me.Label26.Name = "Label26"
        '
        'CurrLBL
        '
        resources.ApplyResources(Me.CurrLBL, "CurrLBL")
        Me.CurrLBL.ForeColor = System.Drawing.Color.Black
        Me.CurrLBL.Name = "CurrLBL"
        Me.CurrLBL.UseCompatibleTextRendering = True
        '
        'ReservingCost
        '
        Me.ReservingCost.BackColor = System.Drawing.SystemColors.Window
        Me.ReservingCost.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ReservingCost.CharacterCasing = System.Windows.Forms.CharacterCasing.Lower
        Me.ReservingCost.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.ReservingCost, "ReservingCost")
        Me.ReservingCost.Name = "ReservingCost"
        '
        'Label27
        '
        resources.ApplyResources(Me.Label27, "Label27")
        Me.Label27.ForeColor = System.Drawing.Color.Black
        Me.Label27.Name = "Label27"
        Me.Label27.UseCompatibleTextRendering = True
        '
        'MaxReservingDays
        '
        Me.MaxReservingDays.BackColor = System.Drawing.SystemColors.Window
        Me.MaxReservingDays.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.MaxReservingDays.CharacterCasing = System.Windows.Forms.CharacterCasing.Lower
        Me.MaxReservingDays.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.MaxReservingDays, "MaxReservingDays")
        Me.MaxReservingDays.Name = "MaxReservingDays"
        '
        'ReservingPanel
        '
        Me.ReservingPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ReservingPanel.Controls.Add(Me.TelnetBox5)
        Me.ReservingPanel.Controls.Add(Me.UseTelnet5)
        Me.ReservingPanel.Controls.Add(Me.UseScript5)
        Me.ReservingPanel.Controls.Add(Me.ScriptBox5)
        Me.ReservingPanel.Controls.Add(Me.StartIfBlocked)
        Me.ReservingPanel.Controls.Add(Me.StartAtFeeDate)
        Me.ReservingPanel.Controls.Add(Me.ReservingOnOff)
        Me.ReservingPanel.Controls.Add(Me.GroupBox1)
        Me.ReservingPanel.Controls.Add(Me.ReservingCost)
        Me.ReservingPanel.Controls.Add(Me.CurrLBL)
        Me.ReservingPanel.Controls.Add(Me.Label21)
        resources.ApplyResources(Me.ReservingPanel, "ReservingPanel")
        Me.ReservingPanel.Name = "ReservingPanel"
        '
        'TelnetBox5
        '
        Me.TelnetBox5.Controls.Add(Me.Label90)
        Me.TelnetBox5.Controls.Add(Me.OffCommands5)
        Me.TelnetBox5.Controls.Add(Me.Label91)
        Me.TelnetBox5.Controls.Add(Me.OnCommands5)
        Me.TelnetBox5.Controls.Add(Me.Label92)
        Me.TelnetBox5.Controls.Add(Me.Button7)
        Me.TelnetBox5.Controls.Add(Me.TelnetConnectionsList5)
        Me.TelnetBox5.Controls.Add(Me.Label93)
        Me.TelnetBox5.Controls.Add(Me.Label94)
        resources.ApplyResources(Me.TelnetBox5, "TelnetBox5")
        Me.TelnetBox5.Name = "TelnetBox5"
        Me.TelnetBox5.TabStop = False
        '
        'Label90
        '
        resources.ApplyResources(Me.Label90, "Label90")
        Me.Label90.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Label90.ForeColor = System.Drawing.Color.Blue
        Me.Label90.Name = "Label90"
        '
        'OffCommands5
        '
        Me.OffCommands5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.OffCommands5, "OffCommands5")
        Me.OffCommands5.Name = "OffCommands5"
        '
        'Label91
        '
        resources.ApplyResources(Me.Label91, "Label91")
        Me.Label91.Name = "Label91"
        '
        'OnCommands5
        '
        Me.OnCommands5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.OnCommands5, "OnCommands5")
        Me.OnCommands5.Name = "OnCommands5"
        '
        'Label92
        '
        resources.ApplyResources(Me.Label92, "Label92")
        Me.Label92.Name = "Label92"
        '
        'TelnetConnectionsList5
        '
        Me.TelnetConnectionsList5.Cursor = System.Windows.Forms.Cursors.Hand
        Me.TelnetConnectionsList5.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TelnetConnectionsList5.FormattingEnabled = True
        Me.TelnetConnectionsList5.Items.AddRange(New Object() {resources.GetString("TelnetConnectionsList5.Items"), resources.GetString("TelnetConnectionsList5.Items1")})
        resources.ApplyResources(Me.TelnetConnectionsList5, "TelnetConnectionsList5")
        Me.TelnetConnectionsList5.Name = "TelnetConnectionsList5"
        '
        'Label93
        '
        resources.ApplyResources(Me.Label93, "Label93")
        Me.Label93.Name = "Label93"
        '
        'Label94
        '
        resources.ApplyResources(Me.Label94, "Label94")
        Me.Label94.Name = "Label94"
        '
        'UseTelnet5
        '
        resources.ApplyResources(Me.UseTelnet5, "UseTelnet5")
        Me.UseTelnet5.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseTelnet5.Name = "UseTelnet5"
        Me.UseTelnet5.UseVisualStyleBackColor = True
        '
        'UseScript5
        '
        resources.ApplyResources(Me.UseScript5, "UseScript5")
        Me.UseScript5.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseScript5.Name = "UseScript5"
        Me.UseScript5.UseVisualStyleBackColor = True
        '
        'ScriptBox5
        '
        Me.ScriptBox5.Controls.Add(Me.Label95)
        Me.ScriptBox5.Controls.Add(Me.ScriptsList5_2)
        Me.ScriptBox5.Controls.Add(Me.Label96)
        Me.ScriptBox5.Controls.Add(Me.Button8)
        Me.ScriptBox5.Controls.Add(Me.ScriptsList5_1)
        Me.ScriptBox5.Controls.Add(Me.Label97)
        resources.ApplyResources(Me.ScriptBox5, "ScriptBox5")
        Me.ScriptBox5.Name = "ScriptBox5"
        Me.ScriptBox5.TabStop = False
        '
        'Label95
        '
        resources.ApplyResources(Me.Label95, "Label95")
        Me.Label95.Name = "Label95"
        '
        'ScriptsList5_2
        '
        Me.ScriptsList5_2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ScriptsList5_2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ScriptsList5_2.FormattingEnabled = True
        resources.ApplyResources(Me.ScriptsList5_2, "ScriptsList5_2")
        Me.ScriptsList5_2.Name = "ScriptsList5_2"
        '
        'Label96
        '
        resources.ApplyResources(Me.Label96, "Label96")
        Me.Label96.Name = "Label96"
        '
        'Button8
        '
        Me.Button8.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button8, "Button8")
        Me.Button8.Name = "Button8"
        Me.Button8.UseVisualStyleBackColor = True
        '
        'ScriptsList5_1
        '
        Me.ScriptsList5_1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ScriptsList5_1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ScriptsList5_1.FormattingEnabled = True
        resources.ApplyResources(Me.ScriptsList5_1, "ScriptsList5_1")
        Me.ScriptsList5_1.Name = "ScriptsList5_1"
        '
        'Label97
        '
        resources.ApplyResources(Me.Label97, "Label97")
        Me.Label97.Name = "Label97"
        '
        'StartIfBlocked
        '
        resources.ApplyResources(Me.StartIfBlocked, "StartIfBlocked")
        Me.StartIfBlocked.Checked = True
        Me.StartIfBlocked.CheckState = System.Windows.Forms.CheckState.Checked
        Me.StartIfBlocked.Cursor = System.Windows.Forms.Cursors.Hand
        Me.StartIfBlocked.Name = "StartIfBlocked"
        Me.StartIfBlocked.UseVisualStyleBackColor = True
        '
        'ReservingOnOff
        '
        resources.ApplyResources(Me.ReservingOnOff, "ReservingOnOff")
        Me.ReservingOnOff.Checked = True
        Me.ReservingOnOff.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ReservingOnOff.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ReservingOnOff.Name = "ReservingOnOff"
        Me.ReservingOnOff.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.MaxReservingDays)
        Me.GroupBox1.Controls.Add(Me.Label26)
        Me.GroupBox1.Controls.Add(Me.Label16)
        Me.GroupBox1.Controls.Add(Me.MinReservingDays)
        Me.GroupBox1.Controls.Add(Me.Label27)
        Me.GroupBox1.Controls.Add(Me.Label20)
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        '
        'SMSPanel
        '
        Me.SMSPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.SMSPanel.Controls.Add(Me.Label72)
        Me.SMSPanel.Controls.Add(Me.Comment3)
        Me.SMSPanel.Controls.Add(Me.Label70)
        Me.SMSPanel.Controls.Add(Me.Panel4)
        Me.SMSPanel.Controls.Add(Me.Panel5)
        Me.SMSPanel.Controls.Add(Me.Label46)
        Me.SMSPanel.Controls.Add(Me.SMSInformPayAfterDay)
        Me.SMSPanel.Controls.Add(Me.Label47)
        Me.SMSPanel.Controls.Add(Me.Label49)
        Me.SMSPanel.Controls.Add(Me.SMSInformStartCost)
        Me.SMSPanel.Controls.Add(Me.Label50)
        Me.SMSPanel.Controls.Add(Me.SMSTarifs3)
        Me.SMSPanel.Controls.Add(Me.SMSInformOnOff)
        Me.SMSPanel.Controls.Add(Me.SMSInformCost)
        resources.ApplyResources(Me.SMSPanel, "SMSPanel")
        Me.SMSPanel.Name = "SMSPanel"
        '
        'Label72
        '
        resources.ApplyResources(Me.Label72, "Label72")
        Me.Label72.Name = "Label72"
        '
        'Comment3
        '
        Me.Comment3.AcceptsTab = True
        Me.Comment3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.Comment3, "Comment3")
        Me.Comment3.Name = "Comment3"
        '
        'Label70
        '
        resources.ApplyResources(Me.Label70, "Label70")
        Me.Label70.Name = "Label70"
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.DayOrMonth0)
        Me.Panel4.Controls.Add(Me.Label57)
        resources.ApplyResources(Me.Panel4, "Panel4")
        Me.Panel4.Name = "Panel4"
        '
        'Label57
        '
        resources.ApplyResources(Me.Label57, "Label57")
        Me.Label57.Name = "Label57"
        '
        'Panel5
        '
        resources.ApplyResources(Me.Panel5, "Panel5")
        Me.Panel5.Controls.Add(Me.Label58)
        Me.Panel5.Controls.Add(Me.ServiceFeeDate0)
        Me.Panel5.Controls.Add(Me.Label59)
        Me.Panel5.Name = "Panel5"
        '
        'Label58
        '
        resources.ApplyResources(Me.Label58, "Label58")
        Me.Label58.Name = "Label58"
        '
        'ServiceFeeDate0
        '
        Me.ServiceFeeDate0.AcceptsTab = True
        Me.ServiceFeeDate0.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ServiceFeeDate0.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        resources.ApplyResources(Me.ServiceFeeDate0, "ServiceFeeDate0")
        Me.ServiceFeeDate0.Name = "ServiceFeeDate0"
        '
        'Label59
        '
        resources.ApplyResources(Me.Label59, "Label59")
        Me.Label59.Name = "Label59"
        '
        'Label46
        '
        resources.ApplyResources(Me.Label46, "Label46")
        Me.Label46.Name = "Label46"
        '
        'SMSInformPayAfterDay
        '
        Me.SMSInformPayAfterDay.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SMSInformPayAfterDay.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.SMSInformPayAfterDay.FormattingEnabled = True
        Me.SMSInformPayAfterDay.Items.AddRange(New Object() {resources.GetString("SMSInformPayAfterDay.Items"), resources.GetString("SMSInformPayAfterDay.Items1")})
        resources.ApplyResources(Me.SMSInformPayAfterDay, "SMSInformPayAfterDay")
        Me.SMSInformPayAfterDay.Name = "SMSInformPayAfterDay"
        '
        'Label47
        '
        resources.ApplyResources(Me.Label47, "Label47")
        Me.Label47.Name = "Label47"
        '
        'Label49
        '
        resources.ApplyResources(Me.Label49, "Label49")
        Me.Label49.Name = "Label49"
        '
        'SMSInformStartCost
        '
        Me.SMSInformStartCost.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.SMSInformStartCost, "SMSInformStartCost")
        Me.SMSInformStartCost.Name = "SMSInformStartCost"
        '
        'Label50
        '
        resources.ApplyResources(Me.Label50, "Label50")
        Me.Label50.Name = "Label50"
        '
        'SMSTarifs3
        '
        Me.SMSTarifs3.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SMSTarifs3.Image = My.Resources.Resources.templates_7276
        resources.ApplyResources(Me.SMSTarifs3, "SMSTarifs3")
        Me.SMSTarifs3.Name = "SMSTarifs3"
        Me.SMSTarifs3.UseVisualStyleBackColor = True
        '
        'SMSInformOnOff
        '
        resources.ApplyResources(Me.SMSInformOnOff, "SMSInformOnOff")
        Me.SMSInformOnOff.Checked = True
        Me.SMSInformOnOff.CheckState = System.Windows.Forms.CheckState.Checked
        Me.SMSInformOnOff.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SMSInformOnOff.Name = "SMSInformOnOff"
        Me.SMSInformOnOff.UseVisualStyleBackColor = True
        '
        'SMSInformCost
        '
        Me.SMSInformCost.BackColor = System.Drawing.SystemColors.Window
        Me.SMSInformCost.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.SMSInformCost.CharacterCasing = System.Windows.Forms.CharacterCasing.Lower
        Me.SMSInformCost.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.SMSInformCost, "SMSInformCost")
        Me.SMSInformCost.Name = "SMSInformCost"
        '
        'EmailPanel
        '
        Me.EmailPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.EmailPanel.Controls.Add(Me.Comment4)
        Me.EmailPanel.Controls.Add(Me.Label71)
        Me.EmailPanel.Controls.Add(Me.EmailConfig)
        Me.EmailPanel.Controls.Add(Me.Panel7)
        Me.EmailPanel.Controls.Add(Me.Panel8)
        Me.EmailPanel.Controls.Add(Me.Label63)
        Me.EmailPanel.Controls.Add(Me.EmailInformPayAfterDay)
        Me.EmailPanel.Controls.Add(Me.Label64)
        Me.EmailPanel.Controls.Add(Me.Label65)
        Me.EmailPanel.Controls.Add(Me.EmailInformStartCost)
        Me.EmailPanel.Controls.Add(Me.Label66)
        Me.EmailPanel.Controls.Add(Me.EmailTarifs3)
        Me.EmailPanel.Controls.Add(Me.EmailInformOnOff)
        Me.EmailPanel.Controls.Add(Me.EmailInformCost)
        Me.EmailPanel.Controls.Add(Me.Label69)
        resources.ApplyResources(Me.EmailPanel, "EmailPanel")
        Me.EmailPanel.Name = "EmailPanel"
        '
        'Comment4
        '
        Me.Comment4.AcceptsTab = True
        Me.Comment4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.Comment4, "Comment4")
        Me.Comment4.Name = "Comment4"
        '
        'Label71
        '
        resources.ApplyResources(Me.Label71, "Label71")
        Me.Label71.Name = "Label71"
        '
        'EmailConfig
        '
        Me.EmailConfig.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.EmailConfig, "EmailConfig")
        Me.EmailConfig.Image = My.Resources.Resources.configure1
        Me.EmailConfig.Name = "EmailConfig"
        Me.EmailConfig.UseVisualStyleBackColor = True
        '
        'Panel7
        '
        Me.Panel7.Controls.Add(Me.DayOrMonth3)
        Me.Panel7.Controls.Add(Me.Label60)
        resources.ApplyResources(Me.Panel7, "Panel7")
        Me.Panel7.Name = "Panel7"
        '
        'DayOrMonth3
        '
        resources.ApplyResources(Me.DayOrMonth3, "DayOrMonth3")
        Me.DayOrMonth3.Cursor = System.Windows.Forms.Cursors.Hand
        Me.DayOrMonth3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DayOrMonth3.FormattingEnabled = True
        Me.DayOrMonth3.Items.AddRange(New Object() {resources.GetString("DayOrMonth3.Items"), resources.GetString("DayOrMonth3.Items1"), resources.GetString("DayOrMonth3.Items2")})
        Me.DayOrMonth3.Name = "DayOrMonth3"
        '
        'Label60
        '
        resources.ApplyResources(Me.Label60, "Label60")
        Me.Label60.Name = "Label60"
        '
        'Panel8
        '
        resources.ApplyResources(Me.Panel8, "Panel8")
        Me.Panel8.Controls.Add(Me.Label61)
        Me.Panel8.Controls.Add(Me.ServiceFeeDate3)
        Me.Panel8.Controls.Add(Me.Label62)
        Me.Panel8.Name = "Panel8"
        '
        'Label61
        '
        resources.ApplyResources(Me.Label61, "Label61")
        Me.Label61.Name = "Label61"
        '
        'ServiceFeeDate3
        '
        Me.ServiceFeeDate3.AcceptsTab = True
        Me.ServiceFeeDate3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ServiceFeeDate3.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        resources.ApplyResources(Me.ServiceFeeDate3, "ServiceFeeDate3")
        Me.ServiceFeeDate3.Name = "ServiceFeeDate3"
        '
        'Label62
        '
        resources.ApplyResources(Me.Label62, "Label62")
        Me.Label62.Name = "Label62"
        '
        'Label63
        '
        resources.ApplyResources(Me.Label63, "Label63")
        Me.Label63.Name = "Label63"
        '
        'EmailInformPayAfterDay
        '
        Me.EmailInformPayAfterDay.Cursor = System.Windows.Forms.Cursors.Hand
        Me.EmailInformPayAfterDay.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.EmailInformPayAfterDay.FormattingEnabled = True
        Me.EmailInformPayAfterDay.Items.AddRange(New Object() {resources.GetString("EmailInformPayAfterDay.Items"), resources.GetString("EmailInformPayAfterDay.Items1")})
        resources.ApplyResources(Me.EmailInformPayAfterDay, "EmailInformPayAfterDay")
        Me.EmailInformPayAfterDay.Name = "EmailInformPayAfterDay"
        '
        'Label64
        '
        resources.ApplyResources(Me.Label64, "Label64")
        Me.Label64.Name = "Label64"
        '
        'Label65
        '
        resources.ApplyResources(Me.Label65, "Label65")
        Me.Label65.Name = "Label65"
        '
        'EmailInformStartCost
        '
        Me.EmailInformStartCost.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.EmailInformStartCost, "EmailInformStartCost")
        Me.EmailInformStartCost.Name = "EmailInformStartCost"
        '
        'Label66
        '
        resources.ApplyResources(Me.Label66, "Label66")
        Me.Label66.Name = "Label66"
        '
        'EmailInformOnOff
        '
        resources.ApplyResources(Me.EmailInformOnOff, "EmailInformOnOff")
        Me.EmailInformOnOff.Checked = True
        Me.EmailInformOnOff.CheckState = System.Windows.Forms.CheckState.Checked
        Me.EmailInformOnOff.Cursor = System.Windows.Forms.Cursors.Hand
        Me.EmailInformOnOff.Name = "EmailInformOnOff"
        Me.EmailInformOnOff.UseVisualStyleBackColor = True
        '
        'EmailInformCost
        '
        Me.EmailInformCost.BackColor = System.Drawing.SystemColors.Window
        Me.EmailInformCost.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.EmailInformCost.CharacterCasing = System.Windows.Forms.CharacterCasing.Lower
        Me.EmailInformCost.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.EmailInformCost, "EmailInformCost")
        Me.EmailInformCost.Name = "EmailInformCost"
        '
        'Label69
        '
        resources.ApplyResources(Me.Label69, "Label69")
        Me.Label69.ForeColor = System.Drawing.Color.Black
        Me.Label69.Name = "Label69"
        Me.Label69.UseCompatibleTextRendering = True
        '
        'AddTurboOrCredit
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CButton
        Me.Controls.Add(Me.EmailPanel)
        Me.Controls.Add(Me.SMSPanel)
        Me.Controls.Add(Me.ReservingPanel)
        Me.Controls.Add(Me.ServicePanel)
        Me.Controls.Add(Me.PayPanel)
        Me.Controls.Add(Me.DelayedPayPanel)
        Me.Controls.Add(Me.TurboPanel)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.TypeText)
        Me.Controls.Add(Me.NameText)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.CButton)
        Me.Controls.Add(Me.OKButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AddTurboOrCredit"
        Me.TurboPanel.ResumeLayout(False)
        Me.TurboPanel.PerformLayout()
        Me.TelnetBox4.ResumeLayout(False)
        Me.TelnetBox4.PerformLayout()
        Me.ScriptBox4.ResumeLayout(False)
        Me.ScriptBox4.PerformLayout()
        Me.DelayedPayPanel.ResumeLayout(False)
        Me.DelayedPayPanel.PerformLayout()
        Me.TelnetBox3.ResumeLayout(False)
        Me.TelnetBox3.PerformLayout()
        Me.ScriptBox3.ResumeLayout(False)
        Me.ScriptBox3.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.DynamicSumPanel.ResumeLayout(False)
        Me.DynamicSumPanel.PerformLayout()
        Me.MinBalPanel.ResumeLayout(False)
        Me.MinBalPanel.PerformLayout()
        Me.StaticSumPanel.ResumeLayout(False)
        Me.StaticSumPanel.PerformLayout()
        Me.PayPanel.ResumeLayout(False)
        Me.PayPanel.PerformLayout()
        Me.TelnetBox2.ResumeLayout(False)
        Me.TelnetBox2.PerformLayout()
        Me.ScriptBox2.ResumeLayout(False)
        Me.ScriptBox2.PerformLayout()
        Me.DatePanel.ResumeLayout(False)
        Me.DatePanel.PerformLayout()
        Me.TimePanel2.ResumeLayout(False)
        Me.TimePanel.ResumeLayout(False)
        Me.TimePanel.PerformLayout()
        Me.DownPanel.ResumeLayout(False)
        Me.DownPanel.PerformLayout()
        Me.ServicePanel.ResumeLayout(False)
        Me.ServicePanel.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.ScriptBox.ResumeLayout(False)
        Me.ScriptBox.PerformLayout()
        Me.TelnetBox.ResumeLayout(False)
        Me.TelnetBox.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ReservingPanel.ResumeLayout(False)
        Me.ReservingPanel.PerformLayout()
        Me.TelnetBox5.ResumeLayout(False)
        Me.TelnetBox5.PerformLayout()
        Me.ScriptBox5.ResumeLayout(False)
        Me.ScriptBox5.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.SMSPanel.ResumeLayout(False)
        Me.SMSPanel.PerformLayout()
        Me.Panel4.ResumeLayout(False)
        Me.Panel4.PerformLayout()
        Me.Panel5.ResumeLayout(False)
        Me.Panel5.PerformLayout()
        Me.EmailPanel.ResumeLayout(False)
        Me.EmailPanel.PerformLayout()
        Me.Panel7.ResumeLayout(False)
        Me.Panel7.PerformLayout()
        Me.Panel8.ResumeLayout(False)
        Me.Panel8.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
End Namespace
