<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class SMSConfig
    Inherits System.Windows.Forms.Form

    'Примечание: следующая процедура является обязательной для конструктора форм Windows Forms
    'Для ее изменения используйте конструктор форм Windows Form.  
    'Не изменяйте ее в редакторе исходного кода.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SMSConfig))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.AddPaySMSText = New System.Windows.Forms.TextBox()
        Me.SMSAlarmCash = New System.Windows.Forms.TextBox()
        Me.SMSAlarmCash2 = New System.Windows.Forms.TextBox()
        Me.SMSAlarmText = New System.Windows.Forms.TextBox()
        Me.NoSendSMSHour2 = New System.Windows.Forms.TextBox()
        Me.NoSendSMSHour1 = New System.Windows.Forms.TextBox()
        Me.SMSAlarmTime = New System.Windows.Forms.TextBox()
        Me.SMSAlarmTime2 = New System.Windows.Forms.TextBox()
        Me.DelayedFeeEndSMS = New System.Windows.Forms.CheckBox()
        Me.DelayedFeeEndSMSifNoMoney = New System.Windows.Forms.CheckBox()
        Me.Signature = New System.Windows.Forms.TextBox()
        Me.ChangeTelText = New System.Windows.Forms.TextBox()
        Me.SMSAlarmText2 = New System.Windows.Forms.TextBox()
        Me.AddPaySMSText2 = New System.Windows.Forms.TextBox()
        Me.Signature2 = New System.Windows.Forms.TextBox()
        Me.RestorePassSMSText = New System.Windows.Forms.TextBox()
        Me.RestorePassSMSText2 = New System.Windows.Forms.TextBox()
        Me.UseStartClientSMS = New System.Windows.Forms.CheckBox()
        Me.UseStopClientSMS = New System.Windows.Forms.CheckBox()
        Me.LanguageButton = New System.Windows.Forms.Button()
        Me.DelayedFeeSMSText = New System.Windows.Forms.TextBox()
        Me.DelayedFeeEndSMSText = New System.Windows.Forms.TextBox()
        Me.DelayedFeeSMSText2 = New System.Windows.Forms.TextBox()
        Me.DelayedFeeEndSMSText2 = New System.Windows.Forms.TextBox()
        Me.MinSMSsumm = New System.Windows.Forms.TextBox()
        Me.SMS_Send_Interval = New System.Windows.Forms.TextBox()
        Me.SMS_ToArchive = New System.Windows.Forms.CheckBox()
        Me.SMSBox = New System.Windows.Forms.GroupBox()
        Me.NoSMSifPWA = New System.Windows.Forms.CheckBox()
        Me.EmailFirstElseSMS = New System.Windows.Forms.CheckBox()
        Me.SMStypePanel = New System.Windows.Forms.Panel()
        Me.TelegramOnlyFromPhone = New System.Windows.Forms.CheckBox()
        Me.SMStypeSelect = New System.Windows.Forms.ComboBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.AutoRecheckUsersMobTel = New System.Windows.Forms.CheckBox()
        Me.AutoRecheckUsersMobTelInterval = New System.Windows.Forms.TextBox()
        Me.Button16 = New System.Windows.Forms.Button()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.SmsErrorThreshold = New System.Windows.Forms.TextBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.UseTelegramMessages = New System.Windows.Forms.CheckBox()
        Me.GroupBox7 = New System.Windows.Forms.GroupBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.AllSMSTranslit = New System.Windows.Forms.CheckBox()
        Me.NoSMSifAgent = New System.Windows.Forms.CheckBox()
        Me.UseDateAlarmCheck = New System.Windows.Forms.CheckBox()
        Me.UseDaysAlarm = New System.Windows.Forms.GroupBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.UseMoneyAlarmCheck = New System.Windows.Forms.CheckBox()
        Me.UseMoneyAlarm = New System.Windows.Forms.GroupBox()
        Me.CurrencyLBL0 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.CurrencyLBL1 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.AlwaysSMS = New System.Windows.Forms.CheckBox()
        Me.SMSOnlyToMessangers = New System.Windows.Forms.CheckBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.TabControl7 = New System.Windows.Forms.TabControl()
        Me.TabPage13 = New System.Windows.Forms.TabPage()
        Me.TabPage14 = New System.Windows.Forms.TabPage()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.TabControl5 = New System.Windows.Forms.TabControl()
        Me.TabPage9 = New System.Windows.Forms.TabPage()
        Me.DelayedFeeEndSMSTextMessageGateway = New System.Windows.Forms.ComboBox()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.TabPage10 = New System.Windows.Forms.TabPage()
        Me.TabPage18 = New System.Windows.Forms.TabPage()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label37 = New System.Windows.Forms.Label()
        Me.DelayedFeeEndSMSText3_2 = New System.Windows.Forms.ComboBox()
        Me.Button5 = New System.Windows.Forms.Button()
        Me.DelayedFeeEndSMSText3 = New System.Windows.Forms.ComboBox()
        Me.DelayedFeeSMS = New System.Windows.Forms.CheckBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.TabControl4 = New System.Windows.Forms.TabControl()
        Me.TabPage7 = New System.Windows.Forms.TabPage()
        Me.DelayedFeeSMSTextMessageGateway = New System.Windows.Forms.ComboBox()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.TabPage8 = New System.Windows.Forms.TabPage()
        Me.TabPage17 = New System.Windows.Forms.TabPage()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.DelayedFeeSMSText3_2 = New System.Windows.Forms.ComboBox()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.DelayedFeeSMSText3 = New System.Windows.Forms.ComboBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.AddPaySMS = New System.Windows.Forms.CheckBox()
        Me.StandartAlarmSMS = New System.Windows.Forms.GroupBox()
        Me.TabControl2 = New System.Windows.Forms.TabControl()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.SMSAlarmTextMessageGateway = New System.Windows.Forms.ComboBox()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.TabPage11 = New System.Windows.Forms.TabPage()
        Me.SMSAlarmText3_2 = New System.Windows.Forms.ComboBox()
        Me.Label35 = New System.Windows.Forms.Label()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.SMSAlarmText3 = New System.Windows.Forms.ComboBox()
        Me.Label13_2 = New System.Windows.Forms.Label()
        Me.AddPaySMSBox = New System.Windows.Forms.GroupBox()
        Me.TabControl3 = New System.Windows.Forms.TabControl()
        Me.TabPage5 = New System.Windows.Forms.TabPage()
        Me.AddPaySMSTextMessageGateway = New System.Windows.Forms.ComboBox()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.TabPage6 = New System.Windows.Forms.TabPage()
        Me.TabPage12 = New System.Windows.Forms.TabPage()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label36 = New System.Windows.Forms.Label()
        Me.AddPaySMSText3_2 = New System.Windows.Forms.ComboBox()
        Me.GroupsManagerStart = New System.Windows.Forms.Button()
        Me.AddPaySMSText3 = New System.Windows.Forms.ComboBox()
        Me.CurrencyLBL2 = New System.Windows.Forms.Label()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.SendInSleepTime = New System.Windows.Forms.CheckBox()
        Me.UseSMSAlarm = New System.Windows.Forms.CheckBox()
        Me.CButton = New System.Windows.Forms.Button()
        Me.OkButtonMain = New System.Windows.Forms.Button()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.GroupBox8 = New System.Windows.Forms.GroupBox()
        Me.PanelMsg = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.GroupBox6 = New System.Windows.Forms.GroupBox()
        Me.TabControl8 = New System.Windows.Forms.TabControl()
        Me.TabPage15 = New System.Windows.Forms.TabPage()
        Me.RestorePassSMSTextMessageGateway = New System.Windows.Forms.ComboBox()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.TabPage16 = New System.Windows.Forms.TabPage()
        Me.TabPage19 = New System.Windows.Forms.TabPage()
        Me.Button6 = New System.Windows.Forms.Button()
        Me.RestorePassSMSText3 = New System.Windows.Forms.ComboBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.GroupBox9 = New System.Windows.Forms.GroupBox()
        Me.ChangeTelTextMessageGateway = New System.Windows.Forms.ComboBox()
        Me.Label34 = New System.Windows.Forms.Label()
        Me.GroupBox11 = New System.Windows.Forms.GroupBox()
        Me.TabControl6 = New System.Windows.Forms.TabControl()
        Me.TabPage23 = New System.Windows.Forms.TabPage()
        Me.StopClientSMSTextMessageGateway = New System.Windows.Forms.ComboBox()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.StopClientSMSText = New System.Windows.Forms.TextBox()
        Me.TabPage24 = New System.Windows.Forms.TabPage()
        Me.StopClientSMSText2 = New System.Windows.Forms.TextBox()
        Me.TabPage25 = New System.Windows.Forms.TabPage()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.Label39 = New System.Windows.Forms.Label()
        Me.StopClientSMSText3_2 = New System.Windows.Forms.ComboBox()
        Me.Button8 = New System.Windows.Forms.Button()
        Me.StopClientSMSText3 = New System.Windows.Forms.ComboBox()
        Me.GroupBox10 = New System.Windows.Forms.GroupBox()
        Me.TabControl77 = New System.Windows.Forms.TabControl()
        Me.TabPage20 = New System.Windows.Forms.TabPage()
        Me.StartClientSMSTextMessageGateway = New System.Windows.Forms.ComboBox()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.StartClientSMSText = New System.Windows.Forms.TextBox()
        Me.TabPage21 = New System.Windows.Forms.TabPage()
        Me.StartClientSMSText2 = New System.Windows.Forms.TextBox()
        Me.TabPage22 = New System.Windows.Forms.TabPage()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Label38 = New System.Windows.Forms.Label()
        Me.StartClientSMSText3_2 = New System.Windows.Forms.ComboBox()
        Me.Button7 = New System.Windows.Forms.Button()
        Me.StartClientSMSText3 = New System.Windows.Forms.ComboBox()
        Me.MainPanel = New System.Windows.Forms.Panel()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.LanguageContext = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.РусскийToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EnglishToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.УкраїнськаToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ҚазақToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OzbekToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ΕλληνικήToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RomânăToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ՀայոցToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.AllLanguagesOneText = New System.Windows.Forms.ToolStripMenuItem()
        Me.SMSBox.SuspendLayout()
        Me.SMStypePanel.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox7.SuspendLayout()
        Me.UseDaysAlarm.SuspendLayout()
        Me.UseMoneyAlarm.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.TabControl7.SuspendLayout()
        Me.TabPage13.SuspendLayout()
        Me.TabPage14.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.TabControl5.SuspendLayout()
        Me.TabPage9.SuspendLayout()
        Me.TabPage10.SuspendLayout()
        Me.TabPage18.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.TabControl4.SuspendLayout()
        Me.TabPage7.SuspendLayout()
        Me.TabPage8.SuspendLayout()
        Me.TabPage17.SuspendLayout()
        Me.StandartAlarmSMS.SuspendLayout()
        Me.TabControl2.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.TabPage11.SuspendLayout()
        Me.AddPaySMSBox.SuspendLayout()
        Me.TabControl3.SuspendLayout()
        Me.TabPage5.SuspendLayout()
        Me.TabPage6.SuspendLayout()
        Me.TabPage12.SuspendLayout()
        Me.GroupBox8.SuspendLayout()
        Me.PanelMsg.SuspendLayout()
        Me.GroupBox6.SuspendLayout()
        Me.TabControl8.SuspendLayout()
        Me.TabPage15.SuspendLayout()
        Me.TabPage16.SuspendLayout()
        Me.TabPage19.SuspendLayout()
        Me.GroupBox9.SuspendLayout()
        Me.GroupBox11.SuspendLayout()
        Me.TabControl6.SuspendLayout()
        Me.TabPage23.SuspendLayout()
        Me.TabPage24.SuspendLayout()
        Me.TabPage25.SuspendLayout()
        Me.GroupBox10.SuspendLayout()
        Me.TabControl77.SuspendLayout()
        Me.TabPage20.SuspendLayout()
        Me.TabPage21.SuspendLayout()
        Me.TabPage22.SuspendLayout()
        Me.MainPanel.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.LanguageContext.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolTip1
        '
        Me.ToolTip1.AutoPopDelay = 25000
        Me.ToolTip1.InitialDelay = 500
        Me.ToolTip1.IsBalloon = True
        Me.ToolTip1.ReshowDelay = 100
        '
        'AddPaySMSText
        '
        Me.AddPaySMSText.AcceptsTab = True
        resources.ApplyResources(Me.AddPaySMSText, "AddPaySMSText")
        Me.AddPaySMSText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.AddPaySMSText.Name = "AddPaySMSText"
        Me.ToolTip1.SetToolTip(Me.AddPaySMSText, resources.GetString("AddPaySMSText.ToolTip"))
        '
        'SMSAlarmCash
        '
        Me.SMSAlarmCash.AcceptsTab = True
        Me.SMSAlarmCash.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.SMSAlarmCash, "SMSAlarmCash")
        Me.SMSAlarmCash.Name = "SMSAlarmCash"
        Me.ToolTip1.SetToolTip(Me.SMSAlarmCash, resources.GetString("SMSAlarmCash.ToolTip"))
        '
        'SMSAlarmCash2
        '
        Me.SMSAlarmCash2.AcceptsTab = True
        Me.SMSAlarmCash2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.SMSAlarmCash2, "SMSAlarmCash2")
        Me.SMSAlarmCash2.Name = "SMSAlarmCash2"
        Me.ToolTip1.SetToolTip(Me.SMSAlarmCash2, resources.GetString("SMSAlarmCash2.ToolTip"))
        '
        'SMSAlarmText
        '
        Me.SMSAlarmText.AcceptsTab = True
        resources.ApplyResources(Me.SMSAlarmText, "SMSAlarmText")
        Me.SMSAlarmText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.SMSAlarmText.Name = "SMSAlarmText"
        Me.ToolTip1.SetToolTip(Me.SMSAlarmText, resources.GetString("SMSAlarmText.ToolTip"))
        '
        'NoSendSMSHour2
        '
        Me.NoSendSMSHour2.AcceptsTab = True
        Me.NoSendSMSHour2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.NoSendSMSHour2, "NoSendSMSHour2")
        Me.NoSendSMSHour2.Name = "NoSendSMSHour2"
        Me.ToolTip1.SetToolTip(Me.NoSendSMSHour2, resources.GetString("NoSendSMSHour2.ToolTip"))
        '
        'NoSendSMSHour1
        '
        Me.NoSendSMSHour1.AcceptsTab = True
        Me.NoSendSMSHour1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.NoSendSMSHour1, "NoSendSMSHour1")
        Me.NoSendSMSHour1.Name = "NoSendSMSHour1"
        Me.ToolTip1.SetToolTip(Me.NoSendSMSHour1, resources.GetString("NoSendSMSHour1.ToolTip"))
        '
        'SMSAlarmTime
        '
        Me.SMSAlarmTime.AcceptsTab = True
        Me.SMSAlarmTime.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.SMSAlarmTime, "SMSAlarmTime")
        Me.SMSAlarmTime.Name = "SMSAlarmTime"
        Me.ToolTip1.SetToolTip(Me.SMSAlarmTime, resources.GetString("SMSAlarmTime.ToolTip"))
        '
        'SMSAlarmTime2
        '
        Me.SMSAlarmTime2.AcceptsTab = True
        Me.SMSAlarmTime2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.SMSAlarmTime2, "SMSAlarmTime2")
        Me.SMSAlarmTime2.Name = "SMSAlarmTime2"
        Me.ToolTip1.SetToolTip(Me.SMSAlarmTime2, resources.GetString("SMSAlarmTime2.ToolTip"))
        '
        'DelayedFeeEndSMS
        '
        resources.ApplyResources(Me.DelayedFeeEndSMS, "DelayedFeeEndSMS")
        Me.DelayedFeeEndSMS.Cursor = System.Windows.Forms.Cursors.Hand
        Me.DelayedFeeEndSMS.Name = "DelayedFeeEndSMS"
        Me.ToolTip1.SetToolTip(Me.DelayedFeeEndSMS, resources.GetString("DelayedFeeEndSMS.ToolTip"))
        Me.DelayedFeeEndSMS.UseVisualStyleBackColor = True
        '
        'DelayedFeeEndSMSifNoMoney
        '
        resources.ApplyResources(Me.DelayedFeeEndSMSifNoMoney, "DelayedFeeEndSMSifNoMoney")
        Me.DelayedFeeEndSMSifNoMoney.Cursor = System.Windows.Forms.Cursors.Hand
        Me.DelayedFeeEndSMSifNoMoney.Name = "DelayedFeeEndSMSifNoMoney"
        Me.ToolTip1.SetToolTip(Me.DelayedFeeEndSMSifNoMoney, resources.GetString("DelayedFeeEndSMSifNoMoney.ToolTip"))
        Me.DelayedFeeEndSMSifNoMoney.UseVisualStyleBackColor = True
        '
        'Signature
        '
        Me.Signature.AcceptsTab = True
        resources.ApplyResources(Me.Signature, "Signature")
        Me.Signature.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Signature.Name = "Signature"
        Me.ToolTip1.SetToolTip(Me.Signature, resources.GetString("Signature.ToolTip"))
        '
        'ChangeTelText
        '
        Me.ChangeTelText.AcceptsTab = True
        resources.ApplyResources(Me.ChangeTelText, "ChangeTelText")
        Me.ChangeTelText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ChangeTelText.Name = "ChangeTelText"
        Me.ToolTip1.SetToolTip(Me.ChangeTelText, resources.GetString("ChangeTelText.ToolTip"))
        '
        'SMSAlarmText2
        '
        Me.SMSAlarmText2.AcceptsTab = True
        resources.ApplyResources(Me.SMSAlarmText2, "SMSAlarmText2")
        Me.SMSAlarmText2.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(244, Byte), Integer))
        Me.SMSAlarmText2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.SMSAlarmText2.Name = "SMSAlarmText2"
        Me.ToolTip1.SetToolTip(Me.SMSAlarmText2, resources.GetString("SMSAlarmText2.ToolTip"))
        '
        'AddPaySMSText2
        '
        Me.AddPaySMSText2.AcceptsTab = True
        resources.ApplyResources(Me.AddPaySMSText2, "AddPaySMSText2")
        Me.AddPaySMSText2.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(244, Byte), Integer))
        Me.AddPaySMSText2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.AddPaySMSText2.Name = "AddPaySMSText2"
        Me.ToolTip1.SetToolTip(Me.AddPaySMSText2, resources.GetString("AddPaySMSText2.ToolTip"))
        '
        'Signature2
        '
        Me.Signature2.AcceptsTab = True
        resources.ApplyResources(Me.Signature2, "Signature2")
        Me.Signature2.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(244, Byte), Integer))
        Me.Signature2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Signature2.Name = "Signature2"
        Me.ToolTip1.SetToolTip(Me.Signature2, resources.GetString("Signature2.ToolTip"))
        '
        'RestorePassSMSText
        '
        Me.RestorePassSMSText.AcceptsTab = True
        resources.ApplyResources(Me.RestorePassSMSText, "RestorePassSMSText")
        Me.RestorePassSMSText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.RestorePassSMSText.Name = "RestorePassSMSText"
        Me.ToolTip1.SetToolTip(Me.RestorePassSMSText, resources.GetString("RestorePassSMSText.ToolTip"))
        '
        'RestorePassSMSText2
        '
        Me.RestorePassSMSText2.AcceptsTab = True
        resources.ApplyResources(Me.RestorePassSMSText2, "RestorePassSMSText2")
        Me.RestorePassSMSText2.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(244, Byte), Integer))
        Me.RestorePassSMSText2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.RestorePassSMSText2.Name = "RestorePassSMSText2"
        Me.ToolTip1.SetToolTip(Me.RestorePassSMSText2, resources.GetString("RestorePassSMSText2.ToolTip"))
        '
        'UseStartClientSMS
        '
        resources.ApplyResources(Me.UseStartClientSMS, "UseStartClientSMS")
        Me.UseStartClientSMS.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseStartClientSMS.Name = "UseStartClientSMS"
        Me.ToolTip1.SetToolTip(Me.UseStartClientSMS, resources.GetString("UseStartClientSMS.ToolTip"))
        Me.UseStartClientSMS.UseVisualStyleBackColor = True
        '
        'UseStopClientSMS
        '
        resources.ApplyResources(Me.UseStopClientSMS, "UseStopClientSMS")
        Me.UseStopClientSMS.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseStopClientSMS.Name = "UseStopClientSMS"
        Me.ToolTip1.SetToolTip(Me.UseStopClientSMS, resources.GetString("UseStopClientSMS.ToolTip"))
        Me.UseStopClientSMS.UseVisualStyleBackColor = True
        '
        'LanguageButton
        '
        Me.LanguageButton.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.LanguageButton, "LanguageButton")
        Me.LanguageButton.Image = My.Resources.Resources.rus_s
        Me.LanguageButton.Name = "LanguageButton"
        Me.ToolTip1.SetToolTip(Me.LanguageButton, resources.GetString("LanguageButton.ToolTip"))
        Me.LanguageButton.UseVisualStyleBackColor = True
        '
        'DelayedFeeSMSText
        '
        Me.DelayedFeeSMSText.AcceptsTab = True
        resources.ApplyResources(Me.DelayedFeeSMSText, "DelayedFeeSMSText")
        Me.DelayedFeeSMSText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.DelayedFeeSMSText.Name = "DelayedFeeSMSText"
        '
        'DelayedFeeEndSMSText
        '
        Me.DelayedFeeEndSMSText.AcceptsTab = True
        resources.ApplyResources(Me.DelayedFeeEndSMSText, "DelayedFeeEndSMSText")
        Me.DelayedFeeEndSMSText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.DelayedFeeEndSMSText.Name = "DelayedFeeEndSMSText"
        '
        'DelayedFeeSMSText2
        '
        Me.DelayedFeeSMSText2.AcceptsTab = True
        resources.ApplyResources(Me.DelayedFeeSMSText2, "DelayedFeeSMSText2")
        Me.DelayedFeeSMSText2.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(244, Byte), Integer))
        Me.DelayedFeeSMSText2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.DelayedFeeSMSText2.Name = "DelayedFeeSMSText2"
        '
        'DelayedFeeEndSMSText2
        '
        Me.DelayedFeeEndSMSText2.AcceptsTab = True
        resources.ApplyResources(Me.DelayedFeeEndSMSText2, "DelayedFeeEndSMSText2")
        Me.DelayedFeeEndSMSText2.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(244, Byte), Integer))
        Me.DelayedFeeEndSMSText2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.DelayedFeeEndSMSText2.Name = "DelayedFeeEndSMSText2"
        '
        'MinSMSsumm
        '
        Me.MinSMSsumm.AcceptsTab = True
        Me.MinSMSsumm.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.MinSMSsumm, "MinSMSsumm")
        Me.MinSMSsumm.Name = "MinSMSsumm"
        '
        'SMS_Send_Interval
        '
        Me.SMS_Send_Interval.AcceptsTab = True
        Me.SMS_Send_Interval.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.SMS_Send_Interval, "SMS_Send_Interval")
        Me.SMS_Send_Interval.Name = "SMS_Send_Interval"
        '
        'SMS_ToArchive
        '
        resources.ApplyResources(Me.SMS_ToArchive, "SMS_ToArchive")
        Me.SMS_ToArchive.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SMS_ToArchive.Name = "SMS_ToArchive"
        Me.SMS_ToArchive.UseVisualStyleBackColor = True
        '
        'SMSBox
        '
        Me.SMSBox.Controls.Add(Me.NoSMSifPWA)
        Me.SMSBox.Controls.Add(Me.EmailFirstElseSMS)
        Me.SMSBox.Controls.Add(Me.SMStypePanel)
        Me.SMSBox.Controls.Add(Me.AutoRecheckUsersMobTel)
        Me.SMSBox.Controls.Add(Me.AutoRecheckUsersMobTelInterval)
        Me.SMSBox.Controls.Add(Me.Button16)
        Me.SMSBox.Controls.Add(Me.Label33)
        Me.SMSBox.Controls.Add(Me.Label19)
        Me.SMSBox.Controls.Add(Me.SmsErrorThreshold)
        Me.SMSBox.Controls.Add(Me.GroupBox2)
        Me.SMSBox.Controls.Add(Me.UseTelegramMessages)
        Me.SMSBox.Controls.Add(Me.GroupBox7)
        Me.SMSBox.Controls.Add(Me.Label28)
        Me.SMSBox.Controls.Add(Me.Label27)
        Me.SMSBox.Controls.Add(Me.SMS_Send_Interval)
        Me.SMSBox.Controls.Add(Me.AllSMSTranslit)
        Me.SMSBox.Controls.Add(Me.NoSMSifAgent)
        Me.SMSBox.Controls.Add(Me.SMS_ToArchive)
        Me.SMSBox.Controls.Add(Me.UseDateAlarmCheck)
        Me.SMSBox.Controls.Add(Me.UseDaysAlarm)
        Me.SMSBox.Controls.Add(Me.UseMoneyAlarmCheck)
        Me.SMSBox.Controls.Add(Me.UseMoneyAlarm)
        Me.SMSBox.Controls.Add(Me.GroupBox1)
        resources.ApplyResources(Me.SMSBox, "SMSBox")
        Me.SMSBox.Name = "SMSBox"
        Me.SMSBox.TabStop = False
        '
        'NoSMSifPWA
        '
        resources.ApplyResources(Me.NoSMSifPWA, "NoSMSifPWA")
        Me.NoSMSifPWA.Cursor = System.Windows.Forms.Cursors.Hand
        Me.NoSMSifPWA.Name = "NoSMSifPWA"
        Me.NoSMSifPWA.UseVisualStyleBackColor = True
        '
        'EmailFirstElseSMS
        '
        resources.ApplyResources(Me.EmailFirstElseSMS, "EmailFirstElseSMS")
        Me.EmailFirstElseSMS.Cursor = System.Windows.Forms.Cursors.Hand
        Me.EmailFirstElseSMS.Name = "EmailFirstElseSMS"
        Me.EmailFirstElseSMS.UseVisualStyleBackColor = True
        '
        'SMStypePanel
        '
        Me.SMStypePanel.Controls.Add(Me.TelegramOnlyFromPhone)
        Me.SMStypePanel.Controls.Add(Me.SMStypeSelect)
        Me.SMStypePanel.Controls.Add(Me.Label21)
        resources.ApplyResources(Me.SMStypePanel, "SMStypePanel")
        Me.SMStypePanel.Name = "SMStypePanel"
        '
        'TelegramOnlyFromPhone
        '
        resources.ApplyResources(Me.TelegramOnlyFromPhone, "TelegramOnlyFromPhone")
        Me.TelegramOnlyFromPhone.Cursor = System.Windows.Forms.Cursors.Hand
        Me.TelegramOnlyFromPhone.Name = "TelegramOnlyFromPhone"
        Me.TelegramOnlyFromPhone.UseVisualStyleBackColor = True
        '
        'SMStypeSelect
        '
        Me.SMStypeSelect.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SMStypeSelect.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.SMStypeSelect.FormattingEnabled = True
        Me.SMStypeSelect.Items.AddRange(New Object() {resources.GetString("SMStypeSelect.Items"), resources.GetString("SMStypeSelect.Items1"), resources.GetString("SMStypeSelect.Items2")})
        resources.ApplyResources(Me.SMStypeSelect, "SMStypeSelect")
        Me.SMStypeSelect.Name = "SMStypeSelect"
        '
        'Label21
        '
        resources.ApplyResources(Me.Label21, "Label21")
        Me.Label21.Name = "Label21"
        '
        'AutoRecheckUsersMobTel
        '
        resources.ApplyResources(Me.AutoRecheckUsersMobTel, "AutoRecheckUsersMobTel")
        Me.AutoRecheckUsersMobTel.Cursor = System.Windows.Forms.Cursors.Hand
        Me.AutoRecheckUsersMobTel.Name = "AutoRecheckUsersMobTel"
        Me.AutoRecheckUsersMobTel.UseVisualStyleBackColor = True
        '
        'AutoRecheckUsersMobTelInterval
        '
        Me.AutoRecheckUsersMobTelInterval.AcceptsTab = True
        Me.AutoRecheckUsersMobTelInterval.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.AutoRecheckUsersMobTelInterval, "AutoRecheckUsersMobTelInterval")
        Me.AutoRecheckUsersMobTelInterval.Name = "AutoRecheckUsersMobTelInterval"
        '
        'Button16
        '
        Me.Button16.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button16, "Button16")
        Me.Button16.Name = "Button16"
        Me.Button16.UseVisualStyleBackColor = True
        '
        'Label33
        '
        resources.ApplyResources(Me.Label33, "Label33")
        Me.Label33.Name = "Label33"
        '
        'Label19
        '
        resources.ApplyResources(Me.Label19, "Label19")
        Me.Label19.Name = "Label19"
        '
        'SmsErrorThreshold
        '
        Me.SmsErrorThreshold.AcceptsTab = True
        Me.SmsErrorThreshold.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.SmsErrorThreshold, "SmsErrorThreshold")
        Me.SmsErrorThreshold.Name = "SmsErrorThreshold"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Button2)
        resources.ApplyResources(Me.GroupBox2, "GroupBox2")
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.TabStop = False
        '
        'Button2
        '
        Me.Button2.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button2, "Button2")
        Me.Button2.Name = "Button2"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'UseTelegramMessages
        '
        resources.ApplyResources(Me.UseTelegramMessages, "UseTelegramMessages")
        Me.UseTelegramMessages.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseTelegramMessages.Name = "UseTelegramMessages"
        Me.UseTelegramMessages.UseVisualStyleBackColor = True
        '
        'GroupBox7
        '
        Me.GroupBox7.Controls.Add(Me.Label11)
        Me.GroupBox7.Controls.Add(Me.Label10)
        Me.GroupBox7.Controls.Add(Me.NoSendSMSHour2)
        Me.GroupBox7.Controls.Add(Me.NoSendSMSHour1)
        Me.GroupBox7.Controls.Add(Me.Label12)
        resources.ApplyResources(Me.GroupBox7, "GroupBox7")
        Me.GroupBox7.Name = "GroupBox7"
        Me.GroupBox7.TabStop = False
        '
        'Label11
        '
        resources.ApplyResources(Me.Label11, "Label11")
        Me.Label11.Name = "Label11"
        '
        'Label10
        '
        resources.ApplyResources(Me.Label10, "Label10")
        Me.Label10.Name = "Label10"
        '
        'Label12
        '
        resources.ApplyResources(Me.Label12, "Label12")
        Me.Label12.Name = "Label12"
        '
        'Label28
        '
        resources.ApplyResources(Me.Label28, "Label28")
        Me.Label28.Name = "Label28"
        '
        'Label27
        '
        resources.ApplyResources(Me.Label27, "Label27")
        Me.Label27.Name = "Label27"
        '
        'AllSMSTranslit
        '
        resources.ApplyResources(Me.AllSMSTranslit, "AllSMSTranslit")
        Me.AllSMSTranslit.Cursor = System.Windows.Forms.Cursors.Hand
        Me.AllSMSTranslit.Name = "AllSMSTranslit"
        Me.AllSMSTranslit.UseVisualStyleBackColor = True
        '
        'NoSMSifAgent
        '
        resources.ApplyResources(Me.NoSMSifAgent, "NoSMSifAgent")
        Me.NoSMSifAgent.Cursor = System.Windows.Forms.Cursors.Hand
        Me.NoSMSifAgent.Name = "NoSMSifAgent"
        Me.NoSMSifAgent.UseVisualStyleBackColor = True
        '
        'UseDateAlarmCheck
        '
        resources.ApplyResources(Me.UseDateAlarmCheck, "UseDateAlarmCheck")
        Me.UseDateAlarmCheck.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseDateAlarmCheck.Name = "UseDateAlarmCheck"
        Me.UseDateAlarmCheck.UseVisualStyleBackColor = True
        '
        'UseDaysAlarm
        '
        Me.UseDaysAlarm.Controls.Add(Me.SMSAlarmTime2)
        Me.UseDaysAlarm.Controls.Add(Me.Label2)
        Me.UseDaysAlarm.Controls.Add(Me.SMSAlarmTime)
        Me.UseDaysAlarm.Controls.Add(Me.Label4)
        Me.UseDaysAlarm.Controls.Add(Me.Label3)
        resources.ApplyResources(Me.UseDaysAlarm, "UseDaysAlarm")
        Me.UseDaysAlarm.Name = "UseDaysAlarm"
        Me.UseDaysAlarm.TabStop = False
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'UseMoneyAlarmCheck
        '
        resources.ApplyResources(Me.UseMoneyAlarmCheck, "UseMoneyAlarmCheck")
        Me.UseMoneyAlarmCheck.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseMoneyAlarmCheck.Name = "UseMoneyAlarmCheck"
        Me.UseMoneyAlarmCheck.UseVisualStyleBackColor = True
        '
        'UseMoneyAlarm
        '
        Me.UseMoneyAlarm.Controls.Add(Me.SMSAlarmCash2)
        Me.UseMoneyAlarm.Controls.Add(Me.CurrencyLBL0)
        Me.UseMoneyAlarm.Controls.Add(Me.Label9)
        Me.UseMoneyAlarm.Controls.Add(Me.CurrencyLBL1)
        Me.UseMoneyAlarm.Controls.Add(Me.SMSAlarmCash)
        Me.UseMoneyAlarm.Controls.Add(Me.Label8)
        resources.ApplyResources(Me.UseMoneyAlarm, "UseMoneyAlarm")
        Me.UseMoneyAlarm.Name = "UseMoneyAlarm"
        Me.UseMoneyAlarm.TabStop = False
        '
        'CurrencyLBL0
        '
        resources.ApplyResources(Me.CurrencyLBL0, "CurrencyLBL0")
        Me.CurrencyLBL0.Name = "CurrencyLBL0"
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
        'Label8
        '
        resources.ApplyResources(Me.Label8, "Label8")
        Me.Label8.Name = "Label8"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Button1)
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        '
        'Button1
        '
        Me.Button1.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button1, "Button1")
        Me.Button1.Name = "Button1"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'AlwaysSMS
        '
        resources.ApplyResources(Me.AlwaysSMS, "AlwaysSMS")
        Me.AlwaysSMS.Cursor = System.Windows.Forms.Cursors.Hand
        Me.AlwaysSMS.Name = "AlwaysSMS"
        Me.AlwaysSMS.UseVisualStyleBackColor = True
        '
        'SMSOnlyToMessangers
        '
        resources.ApplyResources(Me.SMSOnlyToMessangers, "SMSOnlyToMessangers")
        Me.SMSOnlyToMessangers.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SMSOnlyToMessangers.Name = "SMSOnlyToMessangers"
        Me.SMSOnlyToMessangers.UseVisualStyleBackColor = True
        '
        'Label7
        '
        resources.ApplyResources(Me.Label7, "Label7")
        Me.Label7.Name = "Label7"
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.TabControl7)
        resources.ApplyResources(Me.GroupBox5, "GroupBox5")
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.TabStop = False
        '
        'TabControl7
        '
        Me.TabControl7.Controls.Add(Me.TabPage13)
        Me.TabControl7.Controls.Add(Me.TabPage14)
        resources.ApplyResources(Me.TabControl7, "TabControl7")
        Me.TabControl7.Name = "TabControl7"
        Me.TabControl7.SelectedIndex = 0
        '
        'TabPage13
        '
        Me.TabPage13.Controls.Add(Me.Signature)
        resources.ApplyResources(Me.TabPage13, "TabPage13")
        Me.TabPage13.Name = "TabPage13"
        Me.TabPage13.UseVisualStyleBackColor = True
        '
        'TabPage14
        '
        Me.TabPage14.Controls.Add(Me.Signature2)
        resources.ApplyResources(Me.TabPage14, "TabPage14")
        Me.TabPage14.Name = "TabPage14"
        Me.TabPage14.UseVisualStyleBackColor = True
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.TabControl5)
        Me.GroupBox4.Controls.Add(Me.DelayedFeeEndSMSifNoMoney)
        resources.ApplyResources(Me.GroupBox4, "GroupBox4")
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.TabStop = False
        '
        'TabControl5
        '
        Me.TabControl5.Controls.Add(Me.TabPage9)
        Me.TabControl5.Controls.Add(Me.TabPage10)
        Me.TabControl5.Controls.Add(Me.TabPage18)
        resources.ApplyResources(Me.TabControl5, "TabControl5")
        Me.TabControl5.Name = "TabControl5"
        Me.TabControl5.SelectedIndex = 0
        '
        'TabPage9
        '
        Me.TabPage9.Controls.Add(Me.DelayedFeeEndSMSTextMessageGateway)
        Me.TabPage9.Controls.Add(Me.Label25)
        Me.TabPage9.Controls.Add(Me.DelayedFeeEndSMSText)
        resources.ApplyResources(Me.TabPage9, "TabPage9")
        Me.TabPage9.Name = "TabPage9"
        Me.TabPage9.UseVisualStyleBackColor = True
        '
        'DelayedFeeEndSMSTextMessageGateway
        '
        Me.DelayedFeeEndSMSTextMessageGateway.Cursor = System.Windows.Forms.Cursors.Hand
        Me.DelayedFeeEndSMSTextMessageGateway.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DelayedFeeEndSMSTextMessageGateway.FormattingEnabled = True
        resources.ApplyResources(Me.DelayedFeeEndSMSTextMessageGateway, "DelayedFeeEndSMSTextMessageGateway")
        Me.DelayedFeeEndSMSTextMessageGateway.Name = "DelayedFeeEndSMSTextMessageGateway"
        '
        'Label25
        '
        resources.ApplyResources(Me.Label25, "Label25")
        Me.Label25.Name = "Label25"
        '
        'TabPage10
        '
        Me.TabPage10.Controls.Add(Me.DelayedFeeEndSMSText2)
        resources.ApplyResources(Me.TabPage10, "TabPage10")
        Me.TabPage10.Name = "TabPage10"
        Me.TabPage10.UseVisualStyleBackColor = True
        '
        'TabPage18
        '
        Me.TabPage18.Controls.Add(Me.Label16)
        Me.TabPage18.Controls.Add(Me.Label37)
        Me.TabPage18.Controls.Add(Me.DelayedFeeEndSMSText3_2)
        Me.TabPage18.Controls.Add(Me.Button5)
        Me.TabPage18.Controls.Add(Me.DelayedFeeEndSMSText3)
        resources.ApplyResources(Me.TabPage18, "TabPage18")
        Me.TabPage18.Name = "TabPage18"
        Me.TabPage18.UseVisualStyleBackColor = True
        '
        'Label16
        '
        resources.ApplyResources(Me.Label16, "Label16")
        Me.Label16.Name = "Label16"
        '
        'Label37
        '
        resources.ApplyResources(Me.Label37, "Label37")
        Me.Label37.Name = "Label37"
        '
        'DelayedFeeEndSMSText3_2
        '
        Me.DelayedFeeEndSMSText3_2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.DelayedFeeEndSMSText3_2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DelayedFeeEndSMSText3_2.FormattingEnabled = True
        resources.ApplyResources(Me.DelayedFeeEndSMSText3_2, "DelayedFeeEndSMSText3_2")
        Me.DelayedFeeEndSMSText3_2.Name = "DelayedFeeEndSMSText3_2"
        '
        'Button5
        '
        Me.Button5.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button5, "Button5")
        Me.Button5.Name = "Button5"
        Me.Button5.UseVisualStyleBackColor = True
        '
        'DelayedFeeEndSMSText3
        '
        Me.DelayedFeeEndSMSText3.Cursor = System.Windows.Forms.Cursors.Hand
        Me.DelayedFeeEndSMSText3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DelayedFeeEndSMSText3.FormattingEnabled = True
        resources.ApplyResources(Me.DelayedFeeEndSMSText3, "DelayedFeeEndSMSText3")
        Me.DelayedFeeEndSMSText3.Name = "DelayedFeeEndSMSText3"
        '
        'DelayedFeeSMS
        '
        resources.ApplyResources(Me.DelayedFeeSMS, "DelayedFeeSMS")
        Me.DelayedFeeSMS.Cursor = System.Windows.Forms.Cursors.Hand
        Me.DelayedFeeSMS.Name = "DelayedFeeSMS"
        Me.DelayedFeeSMS.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.TabControl4)
        resources.ApplyResources(Me.GroupBox3, "GroupBox3")
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.TabStop = False
        '
        'TabControl4
        '
        Me.TabControl4.Controls.Add(Me.TabPage7)
        Me.TabControl4.Controls.Add(Me.TabPage8)
        Me.TabControl4.Controls.Add(Me.TabPage17)
        resources.ApplyResources(Me.TabControl4, "TabControl4")
        Me.TabControl4.Name = "TabControl4"
        Me.TabControl4.SelectedIndex = 0
        '
        'TabPage7
        '
        Me.TabPage7.Controls.Add(Me.DelayedFeeSMSTextMessageGateway)
        Me.TabPage7.Controls.Add(Me.Label24)
        Me.TabPage7.Controls.Add(Me.DelayedFeeSMSText)
        resources.ApplyResources(Me.TabPage7, "TabPage7")
        Me.TabPage7.Name = "TabPage7"
        Me.TabPage7.UseVisualStyleBackColor = True
        '
        'DelayedFeeSMSTextMessageGateway
        '
        Me.DelayedFeeSMSTextMessageGateway.Cursor = System.Windows.Forms.Cursors.Hand
        Me.DelayedFeeSMSTextMessageGateway.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DelayedFeeSMSTextMessageGateway.FormattingEnabled = True
        resources.ApplyResources(Me.DelayedFeeSMSTextMessageGateway, "DelayedFeeSMSTextMessageGateway")
        Me.DelayedFeeSMSTextMessageGateway.Name = "DelayedFeeSMSTextMessageGateway"
        '
        'Label24
        '
        resources.ApplyResources(Me.Label24, "Label24")
        Me.Label24.Name = "Label24"
        '
        'TabPage8
        '
        Me.TabPage8.Controls.Add(Me.DelayedFeeSMSText2)
        resources.ApplyResources(Me.TabPage8, "TabPage8")
        Me.TabPage8.Name = "TabPage8"
        Me.TabPage8.UseVisualStyleBackColor = True
        '
        'TabPage17
        '
        Me.TabPage17.Controls.Add(Me.Label13)
        Me.TabPage17.Controls.Add(Me.Label15)
        Me.TabPage17.Controls.Add(Me.DelayedFeeSMSText3_2)
        Me.TabPage17.Controls.Add(Me.Button4)
        Me.TabPage17.Controls.Add(Me.DelayedFeeSMSText3)
        resources.ApplyResources(Me.TabPage17, "TabPage17")
        Me.TabPage17.Name = "TabPage17"
        Me.TabPage17.UseVisualStyleBackColor = True
        '
        'Label13
        '
        resources.ApplyResources(Me.Label13, "Label13")
        Me.Label13.Name = "Label13"
        '
        'Label15
        '
        resources.ApplyResources(Me.Label15, "Label15")
        Me.Label15.Name = "Label15"
        '
        'DelayedFeeSMSText3_2
        '
        Me.DelayedFeeSMSText3_2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.DelayedFeeSMSText3_2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DelayedFeeSMSText3_2.FormattingEnabled = True
        resources.ApplyResources(Me.DelayedFeeSMSText3_2, "DelayedFeeSMSText3_2")
        Me.DelayedFeeSMSText3_2.Name = "DelayedFeeSMSText3_2"
        '
        'Button4
        '
        Me.Button4.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button4, "Button4")
        Me.Button4.Name = "Button4"
        Me.Button4.UseVisualStyleBackColor = True
        '
        'DelayedFeeSMSText3
        '
        Me.DelayedFeeSMSText3.Cursor = System.Windows.Forms.Cursors.Hand
        Me.DelayedFeeSMSText3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DelayedFeeSMSText3.FormattingEnabled = True
        resources.ApplyResources(Me.DelayedFeeSMSText3, "DelayedFeeSMSText3")
        Me.DelayedFeeSMSText3.Name = "DelayedFeeSMSText3"
        '
        'Label14
        '
        resources.ApplyResources(Me.Label14, "Label14")
        Me.Label14.Name = "Label14"
        '
        'AddPaySMS
        '
        resources.ApplyResources(Me.AddPaySMS, "AddPaySMS")
        Me.AddPaySMS.Cursor = System.Windows.Forms.Cursors.Hand
        Me.AddPaySMS.Name = "AddPaySMS"
        Me.AddPaySMS.UseVisualStyleBackColor = True
        '
        'StandartAlarmSMS
        '
        Me.StandartAlarmSMS.Controls.Add(Me.TabControl2)
        resources.ApplyResources(Me.StandartAlarmSMS, "StandartAlarmSMS")
        Me.StandartAlarmSMS.Name = "StandartAlarmSMS"
        Me.StandartAlarmSMS.TabStop = False
        '
        'TabControl2
        '
        Me.TabControl2.Controls.Add(Me.TabPage3)
        Me.TabControl2.Controls.Add(Me.TabPage4)
        Me.TabControl2.Controls.Add(Me.TabPage11)
        resources.ApplyResources(Me.TabControl2, "TabControl2")
        Me.TabControl2.Name = "TabControl2"
        Me.TabControl2.SelectedIndex = 0
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.SMSAlarmTextMessageGateway)
        Me.TabPage3.Controls.Add(Me.Label22)
        Me.TabPage3.Controls.Add(Me.SMSAlarmText)
        resources.ApplyResources(Me.TabPage3, "TabPage3")
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'SMSAlarmTextMessageGateway
        '
        Me.SMSAlarmTextMessageGateway.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SMSAlarmTextMessageGateway.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.SMSAlarmTextMessageGateway.FormattingEnabled = True
        resources.ApplyResources(Me.SMSAlarmTextMessageGateway, "SMSAlarmTextMessageGateway")
        Me.SMSAlarmTextMessageGateway.Name = "SMSAlarmTextMessageGateway"
        '
        'Label22
        '
        resources.ApplyResources(Me.Label22, "Label22")
        Me.Label22.Name = "Label22"
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.SMSAlarmText2)
        resources.ApplyResources(Me.TabPage4, "TabPage4")
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'TabPage11
        '
        Me.TabPage11.Controls.Add(Me.SMSAlarmText3_2)
        Me.TabPage11.Controls.Add(Me.Label35)
        Me.TabPage11.Controls.Add(Me.Button3)
        Me.TabPage11.Controls.Add(Me.SMSAlarmText3)
        Me.TabPage11.Controls.Add(Me.Label13_2)
        resources.ApplyResources(Me.TabPage11, "TabPage11")
        Me.TabPage11.Name = "TabPage11"
        Me.TabPage11.UseVisualStyleBackColor = True
        '
        'SMSAlarmText3_2
        '
        Me.SMSAlarmText3_2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SMSAlarmText3_2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.SMSAlarmText3_2.FormattingEnabled = True
        resources.ApplyResources(Me.SMSAlarmText3_2, "SMSAlarmText3_2")
        Me.SMSAlarmText3_2.Name = "SMSAlarmText3_2"
        '
        'Label35
        '
        resources.ApplyResources(Me.Label35, "Label35")
        Me.Label35.Name = "Label35"
        '
        'Button3
        '
        Me.Button3.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button3, "Button3")
        Me.Button3.Name = "Button3"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'SMSAlarmText3
        '
        Me.SMSAlarmText3.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SMSAlarmText3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.SMSAlarmText3.FormattingEnabled = True
        resources.ApplyResources(Me.SMSAlarmText3, "SMSAlarmText3")
        Me.SMSAlarmText3.Name = "SMSAlarmText3"
        '
        'Label13_2
        '
        resources.ApplyResources(Me.Label13_2, "Label13_2")
        Me.Label13_2.Name = "Label13_2"
        '
        'AddPaySMSBox
        '
        Me.AddPaySMSBox.Controls.Add(Me.TabControl3)
        Me.AddPaySMSBox.Controls.Add(Me.CurrencyLBL2)
        Me.AddPaySMSBox.Controls.Add(Me.Label32)
        Me.AddPaySMSBox.Controls.Add(Me.MinSMSsumm)
        Me.AddPaySMSBox.Controls.Add(Me.SendInSleepTime)
        resources.ApplyResources(Me.AddPaySMSBox, "AddPaySMSBox")
        Me.AddPaySMSBox.Name = "AddPaySMSBox"
        Me.AddPaySMSBox.TabStop = False
        '
        'TabControl3
        '
        Me.TabControl3.Controls.Add(Me.TabPage5)
        Me.TabControl3.Controls.Add(Me.TabPage6)
        Me.TabControl3.Controls.Add(Me.TabPage12)
        resources.ApplyResources(Me.TabControl3, "TabControl3")
        Me.TabControl3.Name = "TabControl3"
        Me.TabControl3.SelectedIndex = 0
        '
        'TabPage5
        '
        Me.TabPage5.Controls.Add(Me.AddPaySMSTextMessageGateway)
        Me.TabPage5.Controls.Add(Me.Label23)
        Me.TabPage5.Controls.Add(Me.AddPaySMSText)
        resources.ApplyResources(Me.TabPage5, "TabPage5")
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.UseVisualStyleBackColor = True
        '
        'AddPaySMSTextMessageGateway
        '
        Me.AddPaySMSTextMessageGateway.Cursor = System.Windows.Forms.Cursors.Hand
        Me.AddPaySMSTextMessageGateway.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.AddPaySMSTextMessageGateway.FormattingEnabled = True
        resources.ApplyResources(Me.AddPaySMSTextMessageGateway, "AddPaySMSTextMessageGateway")
        Me.AddPaySMSTextMessageGateway.Name = "AddPaySMSTextMessageGateway"
        '
        'Label23
        '
        resources.ApplyResources(Me.Label23, "Label23")
        Me.Label23.Name = "Label23"
        '
        'TabPage6
        '
        Me.TabPage6.Controls.Add(Me.AddPaySMSText2)
        resources.ApplyResources(Me.TabPage6, "TabPage6")
        Me.TabPage6.Name = "TabPage6"
        Me.TabPage6.UseVisualStyleBackColor = True
        '
        'TabPage12
        '
        Me.TabPage12.Controls.Add(Me.Label6)
        Me.TabPage12.Controls.Add(Me.Label36)
        Me.TabPage12.Controls.Add(Me.AddPaySMSText3_2)
        Me.TabPage12.Controls.Add(Me.GroupsManagerStart)
        Me.TabPage12.Controls.Add(Me.AddPaySMSText3)
        resources.ApplyResources(Me.TabPage12, "TabPage12")
        Me.TabPage12.Name = "TabPage12"
        Me.TabPage12.UseVisualStyleBackColor = True
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.Name = "Label6"
        '
        'Label36
        '
        resources.ApplyResources(Me.Label36, "Label36")
        Me.Label36.Name = "Label36"
        '
        'AddPaySMSText3_2
        '
        Me.AddPaySMSText3_2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.AddPaySMSText3_2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.AddPaySMSText3_2.FormattingEnabled = True
        resources.ApplyResources(Me.AddPaySMSText3_2, "AddPaySMSText3_2")
        Me.AddPaySMSText3_2.Name = "AddPaySMSText3_2"
        '
        'GroupsManagerStart
        '
        Me.GroupsManagerStart.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.GroupsManagerStart, "GroupsManagerStart")
        Me.GroupsManagerStart.Name = "GroupsManagerStart"
        Me.GroupsManagerStart.UseVisualStyleBackColor = True
        '
        'AddPaySMSText3
        '
        Me.AddPaySMSText3.Cursor = System.Windows.Forms.Cursors.Hand
        Me.AddPaySMSText3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.AddPaySMSText3.FormattingEnabled = True
        resources.ApplyResources(Me.AddPaySMSText3, "AddPaySMSText3")
        Me.AddPaySMSText3.Name = "AddPaySMSText3"
        '
        'CurrencyLBL2
        '
        resources.ApplyResources(Me.CurrencyLBL2, "CurrencyLBL2")
        Me.CurrencyLBL2.Name = "CurrencyLBL2"
        '
        'Label32
        '
        resources.ApplyResources(Me.Label32, "Label32")
        Me.Label32.Name = "Label32"
        '
        'SendInSleepTime
        '
        resources.ApplyResources(Me.SendInSleepTime, "SendInSleepTime")
        Me.SendInSleepTime.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SendInSleepTime.Name = "SendInSleepTime"
        Me.SendInSleepTime.UseVisualStyleBackColor = True
        '
        'UseSMSAlarm
        '
        resources.ApplyResources(Me.UseSMSAlarm, "UseSMSAlarm")
        Me.UseSMSAlarm.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseSMSAlarm.Name = "UseSMSAlarm"
        Me.UseSMSAlarm.UseVisualStyleBackColor = True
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
        'Label29
        '
        resources.ApplyResources(Me.Label29, "Label29")
        Me.Label29.ForeColor = System.Drawing.SystemColors.AppWorkspace
        Me.Label29.Name = "Label29"
        '
        'GroupBox8
        '
        Me.GroupBox8.Controls.Add(Me.PanelMsg)
        resources.ApplyResources(Me.GroupBox8, "GroupBox8")
        Me.GroupBox8.Name = "GroupBox8"
        Me.GroupBox8.TabStop = False
        '
        'PanelMsg
        '
        resources.ApplyResources(Me.PanelMsg, "PanelMsg")
        Me.PanelMsg.Controls.Add(Me.UseStopClientSMS)
        Me.PanelMsg.Controls.Add(Me.UseStartClientSMS)
        Me.PanelMsg.Controls.Add(Me.Label1)
        Me.PanelMsg.Controls.Add(Me.Label7)
        Me.PanelMsg.Controls.Add(Me.Label5)
        Me.PanelMsg.Controls.Add(Me.GroupBox5)
        Me.PanelMsg.Controls.Add(Me.GroupBox6)
        Me.PanelMsg.Controls.Add(Me.GroupBox9)
        Me.PanelMsg.Controls.Add(Me.AddPaySMS)
        Me.PanelMsg.Controls.Add(Me.DelayedFeeEndSMS)
        Me.PanelMsg.Controls.Add(Me.DelayedFeeSMS)
        Me.PanelMsg.Controls.Add(Me.Label14)
        Me.PanelMsg.Controls.Add(Me.GroupBox4)
        Me.PanelMsg.Controls.Add(Me.GroupBox3)
        Me.PanelMsg.Controls.Add(Me.AddPaySMSBox)
        Me.PanelMsg.Controls.Add(Me.StandartAlarmSMS)
        Me.PanelMsg.Controls.Add(Me.GroupBox11)
        Me.PanelMsg.Controls.Add(Me.GroupBox10)
        Me.PanelMsg.Name = "PanelMsg"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'GroupBox6
        '
        Me.GroupBox6.Controls.Add(Me.TabControl8)
        resources.ApplyResources(Me.GroupBox6, "GroupBox6")
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.TabStop = False
        '
        'TabControl8
        '
        Me.TabControl8.Controls.Add(Me.TabPage15)
        Me.TabControl8.Controls.Add(Me.TabPage16)
        Me.TabControl8.Controls.Add(Me.TabPage19)
        resources.ApplyResources(Me.TabControl8, "TabControl8")
        Me.TabControl8.Name = "TabControl8"
        Me.TabControl8.SelectedIndex = 0
        '
        'TabPage15
        '
        Me.TabPage15.Controls.Add(Me.RestorePassSMSTextMessageGateway)
        Me.TabPage15.Controls.Add(Me.Label30)
        Me.TabPage15.Controls.Add(Me.RestorePassSMSText)
        resources.ApplyResources(Me.TabPage15, "TabPage15")
        Me.TabPage15.Name = "TabPage15"
        Me.TabPage15.UseVisualStyleBackColor = True
        '
        'RestorePassSMSTextMessageGateway
        '
        Me.RestorePassSMSTextMessageGateway.Cursor = System.Windows.Forms.Cursors.Hand
        Me.RestorePassSMSTextMessageGateway.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.RestorePassSMSTextMessageGateway.FormattingEnabled = True
        resources.ApplyResources(Me.RestorePassSMSTextMessageGateway, "RestorePassSMSTextMessageGateway")
        Me.RestorePassSMSTextMessageGateway.Name = "RestorePassSMSTextMessageGateway"
        '
        'Label30
        '
        resources.ApplyResources(Me.Label30, "Label30")
        Me.Label30.Name = "Label30"
        '
        'TabPage16
        '
        Me.TabPage16.Controls.Add(Me.RestorePassSMSText2)
        resources.ApplyResources(Me.TabPage16, "TabPage16")
        Me.TabPage16.Name = "TabPage16"
        Me.TabPage16.UseVisualStyleBackColor = True
        '
        'TabPage19
        '
        Me.TabPage19.Controls.Add(Me.Button6)
        Me.TabPage19.Controls.Add(Me.RestorePassSMSText3)
        Me.TabPage19.Controls.Add(Me.Label17)
        resources.ApplyResources(Me.TabPage19, "TabPage19")
        Me.TabPage19.Name = "TabPage19"
        Me.TabPage19.UseVisualStyleBackColor = True
        '
        'Button6
        '
        Me.Button6.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button6, "Button6")
        Me.Button6.Name = "Button6"
        Me.Button6.UseVisualStyleBackColor = True
        '
        'RestorePassSMSText3
        '
        Me.RestorePassSMSText3.Cursor = System.Windows.Forms.Cursors.Hand
        Me.RestorePassSMSText3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.RestorePassSMSText3.FormattingEnabled = True
        resources.ApplyResources(Me.RestorePassSMSText3, "RestorePassSMSText3")
        Me.RestorePassSMSText3.Name = "RestorePassSMSText3"
        '
        'Label17
        '
        resources.ApplyResources(Me.Label17, "Label17")
        Me.Label17.Name = "Label17"
        '
        'GroupBox9
        '
        Me.GroupBox9.Controls.Add(Me.ChangeTelTextMessageGateway)
        Me.GroupBox9.Controls.Add(Me.Label34)
        Me.GroupBox9.Controls.Add(Me.ChangeTelText)
        resources.ApplyResources(Me.GroupBox9, "GroupBox9")
        Me.GroupBox9.Name = "GroupBox9"
        Me.GroupBox9.TabStop = False
        '
        'ChangeTelTextMessageGateway
        '
        Me.ChangeTelTextMessageGateway.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ChangeTelTextMessageGateway.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.ChangeTelTextMessageGateway, "ChangeTelTextMessageGateway")
        Me.ChangeTelTextMessageGateway.FormattingEnabled = True
        Me.ChangeTelTextMessageGateway.Name = "ChangeTelTextMessageGateway"
        '
        'Label34
        '
        resources.ApplyResources(Me.Label34, "Label34")
        Me.Label34.Name = "Label34"
        '
        'GroupBox11
        '
        Me.GroupBox11.Controls.Add(Me.TabControl6)
        resources.ApplyResources(Me.GroupBox11, "GroupBox11")
        Me.GroupBox11.Name = "GroupBox11"
        Me.GroupBox11.TabStop = False
        '
        'TabControl6
        '
        Me.TabControl6.Controls.Add(Me.TabPage23)
        Me.TabControl6.Controls.Add(Me.TabPage24)
        Me.TabControl6.Controls.Add(Me.TabPage25)
        resources.ApplyResources(Me.TabControl6, "TabControl6")
        Me.TabControl6.Name = "TabControl6"
        Me.TabControl6.SelectedIndex = 0
        '
        'TabPage23
        '
        Me.TabPage23.Controls.Add(Me.StopClientSMSTextMessageGateway)
        Me.TabPage23.Controls.Add(Me.Label31)
        Me.TabPage23.Controls.Add(Me.StopClientSMSText)
        resources.ApplyResources(Me.TabPage23, "TabPage23")
        Me.TabPage23.Name = "TabPage23"
        Me.TabPage23.UseVisualStyleBackColor = True
        '
        'StopClientSMSTextMessageGateway
        '
        Me.StopClientSMSTextMessageGateway.Cursor = System.Windows.Forms.Cursors.Hand
        Me.StopClientSMSTextMessageGateway.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.StopClientSMSTextMessageGateway.FormattingEnabled = True
        resources.ApplyResources(Me.StopClientSMSTextMessageGateway, "StopClientSMSTextMessageGateway")
        Me.StopClientSMSTextMessageGateway.Name = "StopClientSMSTextMessageGateway"
        '
        'Label31
        '
        resources.ApplyResources(Me.Label31, "Label31")
        Me.Label31.Name = "Label31"
        '
        'StopClientSMSText
        '
        Me.StopClientSMSText.AcceptsTab = True
        resources.ApplyResources(Me.StopClientSMSText, "StopClientSMSText")
        Me.StopClientSMSText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.StopClientSMSText.Name = "StopClientSMSText"
        '
        'TabPage24
        '
        Me.TabPage24.Controls.Add(Me.StopClientSMSText2)
        resources.ApplyResources(Me.TabPage24, "TabPage24")
        Me.TabPage24.Name = "TabPage24"
        Me.TabPage24.UseVisualStyleBackColor = True
        '
        'StopClientSMSText2
        '
        Me.StopClientSMSText2.AcceptsTab = True
        resources.ApplyResources(Me.StopClientSMSText2, "StopClientSMSText2")
        Me.StopClientSMSText2.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(244, Byte), Integer))
        Me.StopClientSMSText2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.StopClientSMSText2.Name = "StopClientSMSText2"
        '
        'TabPage25
        '
        Me.TabPage25.Controls.Add(Me.Label20)
        Me.TabPage25.Controls.Add(Me.Label39)
        Me.TabPage25.Controls.Add(Me.StopClientSMSText3_2)
        Me.TabPage25.Controls.Add(Me.Button8)
        Me.TabPage25.Controls.Add(Me.StopClientSMSText3)
        resources.ApplyResources(Me.TabPage25, "TabPage25")
        Me.TabPage25.Name = "TabPage25"
        Me.TabPage25.UseVisualStyleBackColor = True
        '
        'Label20
        '
        resources.ApplyResources(Me.Label20, "Label20")
        Me.Label20.Name = "Label20"
        '
        'Label39
        '
        resources.ApplyResources(Me.Label39, "Label39")
        Me.Label39.Name = "Label39"
        '
        'StopClientSMSText3_2
        '
        Me.StopClientSMSText3_2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.StopClientSMSText3_2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.StopClientSMSText3_2.FormattingEnabled = True
        resources.ApplyResources(Me.StopClientSMSText3_2, "StopClientSMSText3_2")
        Me.StopClientSMSText3_2.Name = "StopClientSMSText3_2"
        '
        'Button8
        '
        Me.Button8.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button8, "Button8")
        Me.Button8.Name = "Button8"
        Me.Button8.UseVisualStyleBackColor = True
        '
        'StopClientSMSText3
        '
        Me.StopClientSMSText3.Cursor = System.Windows.Forms.Cursors.Hand
        Me.StopClientSMSText3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.StopClientSMSText3.FormattingEnabled = True
        resources.ApplyResources(Me.StopClientSMSText3, "StopClientSMSText3")
        Me.StopClientSMSText3.Name = "StopClientSMSText3"
        '
        'GroupBox10
        '
        Me.GroupBox10.Controls.Add(Me.TabControl77)
        resources.ApplyResources(Me.GroupBox10, "GroupBox10")
        Me.GroupBox10.Name = "GroupBox10"
        Me.GroupBox10.TabStop = False
        '
        'TabControl77
        '
        Me.TabControl77.Controls.Add(Me.TabPage20)
        Me.TabControl77.Controls.Add(Me.TabPage21)
        Me.TabControl77.Controls.Add(Me.TabPage22)
        resources.ApplyResources(Me.TabControl77, "TabControl77")
        Me.TabControl77.Name = "TabControl77"
        Me.TabControl77.SelectedIndex = 0
        '
        'TabPage20
        '
        Me.TabPage20.Controls.Add(Me.StartClientSMSTextMessageGateway)
        Me.TabPage20.Controls.Add(Me.Label26)
        Me.TabPage20.Controls.Add(Me.StartClientSMSText)
        resources.ApplyResources(Me.TabPage20, "TabPage20")
        Me.TabPage20.Name = "TabPage20"
        Me.TabPage20.UseVisualStyleBackColor = True
        '
        'StartClientSMSTextMessageGateway
        '
        Me.StartClientSMSTextMessageGateway.Cursor = System.Windows.Forms.Cursors.Hand
        Me.StartClientSMSTextMessageGateway.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.StartClientSMSTextMessageGateway.FormattingEnabled = True
        resources.ApplyResources(Me.StartClientSMSTextMessageGateway, "StartClientSMSTextMessageGateway")
        Me.StartClientSMSTextMessageGateway.Name = "StartClientSMSTextMessageGateway"
        '
        'Label26
        '
        resources.ApplyResources(Me.Label26, "Label26")
        Me.Label26.Name = "Label26"
        '
        'StartClientSMSText
        '
        Me.StartClientSMSText.AcceptsTab = True
        resources.ApplyResources(Me.StartClientSMSText, "StartClientSMSText")
        Me.StartClientSMSText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.StartClientSMSText.Name = "StartClientSMSText"
        '
        'TabPage21
        '
        Me.TabPage21.Controls.Add(Me.StartClientSMSText2)
        resources.ApplyResources(Me.TabPage21, "TabPage21")
        Me.TabPage21.Name = "TabPage21"
        Me.TabPage21.UseVisualStyleBackColor = True
        '
        'StartClientSMSText2
        '
        Me.StartClientSMSText2.AcceptsTab = True
        resources.ApplyResources(Me.StartClientSMSText2, "StartClientSMSText2")
        Me.StartClientSMSText2.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(244, Byte), Integer))
        Me.StartClientSMSText2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.StartClientSMSText2.Name = "StartClientSMSText2"
        '
        'TabPage22
        '
        Me.TabPage22.Controls.Add(Me.Label18)
        Me.TabPage22.Controls.Add(Me.Label38)
        Me.TabPage22.Controls.Add(Me.StartClientSMSText3_2)
        Me.TabPage22.Controls.Add(Me.Button7)
        Me.TabPage22.Controls.Add(Me.StartClientSMSText3)
        resources.ApplyResources(Me.TabPage22, "TabPage22")
        Me.TabPage22.Name = "TabPage22"
        Me.TabPage22.UseVisualStyleBackColor = True
        '
        'Label18
        '
        resources.ApplyResources(Me.Label18, "Label18")
        Me.Label18.Name = "Label18"
        '
        'Label38
        '
        resources.ApplyResources(Me.Label38, "Label38")
        Me.Label38.Name = "Label38"
        '
        'StartClientSMSText3_2
        '
        Me.StartClientSMSText3_2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.StartClientSMSText3_2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.StartClientSMSText3_2.FormattingEnabled = True
        resources.ApplyResources(Me.StartClientSMSText3_2, "StartClientSMSText3_2")
        Me.StartClientSMSText3_2.Name = "StartClientSMSText3_2"
        '
        'Button7
        '
        Me.Button7.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button7, "Button7")
        Me.Button7.Name = "Button7"
        Me.Button7.UseVisualStyleBackColor = True
        '
        'StartClientSMSText3
        '
        Me.StartClientSMSText3.Cursor = System.Windows.Forms.Cursors.Hand
        Me.StartClientSMSText3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.StartClientSMSText3.FormattingEnabled = True
        resources.ApplyResources(Me.StartClientSMSText3, "StartClientSMSText3")
        Me.StartClientSMSText3.Name = "StartClientSMSText3"
        '
        'MainPanel
        '
        resources.ApplyResources(Me.MainPanel, "MainPanel")
        Me.MainPanel.Controls.Add(Me.TabControl1)
        Me.MainPanel.Controls.Add(Me.UseSMSAlarm)
        Me.MainPanel.Name = "MainPanel"
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        resources.ApplyResources(Me.TabControl1, "TabControl1")
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.AlwaysSMS)
        Me.TabPage1.Controls.Add(Me.SMSBox)
        Me.TabPage1.Controls.Add(Me.SMSOnlyToMessangers)
        resources.ApplyResources(Me.TabPage1, "TabPage1")
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.LanguageButton)
        Me.TabPage2.Controls.Add(Me.GroupBox8)
        resources.ApplyResources(Me.TabPage2, "TabPage2")
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'LanguageContext
        '
        Me.LanguageContext.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.РусскийToolStripMenuItem, Me.EnglishToolStripMenuItem, Me.УкраїнськаToolStripMenuItem, Me.ҚазақToolStripMenuItem, Me.OzbekToolStripMenuItem, Me.ΕλληνικήToolStripMenuItem, Me.RomânăToolStripMenuItem, Me.ՀայոցToolStripMenuItem, Me.ToolStripMenuItem1, Me.AllLanguagesOneText})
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
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        resources.ApplyResources(Me.ToolStripMenuItem1, "ToolStripMenuItem1")
        '
        'AllLanguagesOneText
        '
        Me.AllLanguagesOneText.Name = "AllLanguagesOneText"
        resources.ApplyResources(Me.AllLanguagesOneText, "AllLanguagesOneText")
        '
        'SMSConfig
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.CancelButton = Me.CButton
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.Label29)
        Me.Controls.Add(Me.CButton)
        Me.Controls.Add(Me.OkButtonMain)
        Me.Controls.Add(Me.MainPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SMSConfig"
        Me.SMSBox.ResumeLayout(False)
        Me.SMSBox.PerformLayout()
        Me.SMStypePanel.ResumeLayout(False)
        Me.SMStypePanel.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox7.ResumeLayout(False)
        Me.GroupBox7.PerformLayout()
        Me.UseDaysAlarm.ResumeLayout(False)
        Me.UseDaysAlarm.PerformLayout()
        Me.UseMoneyAlarm.ResumeLayout(False)
        Me.UseMoneyAlarm.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox5.ResumeLayout(False)
        Me.TabControl7.ResumeLayout(False)
        Me.TabPage13.ResumeLayout(False)
        Me.TabPage13.PerformLayout()
        Me.TabPage14.ResumeLayout(False)
        Me.TabPage14.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.TabControl5.ResumeLayout(False)
        Me.TabPage9.ResumeLayout(False)
        Me.TabPage9.PerformLayout()
        Me.TabPage10.ResumeLayout(False)
        Me.TabPage10.PerformLayout()
        Me.TabPage18.ResumeLayout(False)
        Me.TabPage18.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.TabControl4.ResumeLayout(False)
        Me.TabPage7.ResumeLayout(False)
        Me.TabPage7.PerformLayout()
        Me.TabPage8.ResumeLayout(False)
        Me.TabPage8.PerformLayout()
        Me.TabPage17.ResumeLayout(False)
        Me.TabPage17.PerformLayout()
        Me.StandartAlarmSMS.ResumeLayout(False)
        Me.TabControl2.ResumeLayout(False)
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage3.PerformLayout()
        Me.TabPage4.ResumeLayout(False)
        Me.TabPage4.PerformLayout()
        Me.TabPage11.ResumeLayout(False)
        Me.TabPage11.PerformLayout()
        Me.AddPaySMSBox.ResumeLayout(False)
        Me.AddPaySMSBox.PerformLayout()
        Me.TabControl3.ResumeLayout(False)
        Me.TabPage5.ResumeLayout(False)
        Me.TabPage5.PerformLayout()
        Me.TabPage6.ResumeLayout(False)
        Me.TabPage6.PerformLayout()
        Me.TabPage12.ResumeLayout(False)
        Me.TabPage12.PerformLayout()
        Me.GroupBox8.ResumeLayout(False)
        Me.PanelMsg.ResumeLayout(False)
        Me.PanelMsg.PerformLayout()
        Me.GroupBox6.ResumeLayout(False)
        Me.TabControl8.ResumeLayout(False)
        Me.TabPage15.ResumeLayout(False)
        Me.TabPage15.PerformLayout()
        Me.TabPage16.ResumeLayout(False)
        Me.TabPage16.PerformLayout()
        Me.TabPage19.ResumeLayout(False)
        Me.TabPage19.PerformLayout()
        Me.GroupBox9.ResumeLayout(False)
        Me.GroupBox9.PerformLayout()
        Me.GroupBox11.ResumeLayout(False)
        Me.TabControl6.ResumeLayout(False)
        Me.TabPage23.ResumeLayout(False)
        Me.TabPage23.PerformLayout()
        Me.TabPage24.ResumeLayout(False)
        Me.TabPage24.PerformLayout()
        Me.TabPage25.ResumeLayout(False)
        Me.TabPage25.PerformLayout()
        Me.GroupBox10.ResumeLayout(False)
        Me.TabControl77.ResumeLayout(False)
        Me.TabPage20.ResumeLayout(False)
        Me.TabPage20.PerformLayout()
        Me.TabPage21.ResumeLayout(False)
        Me.TabPage21.PerformLayout()
        Me.TabPage22.ResumeLayout(False)
        Me.TabPage22.PerformLayout()
        Me.MainPanel.ResumeLayout(False)
        Me.MainPanel.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.LanguageContext.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
