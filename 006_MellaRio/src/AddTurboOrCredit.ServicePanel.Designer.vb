Partial Class AddTurboOrCredit
    Inherits System.Windows.Forms.Form

    'ВНИМАНИЕ: следующая процедура является обязательной для конструктора форм Windows Forms
    'Для ее изменения используйте конструктор форм Windows Form.  
    'Не изменяйте ее в редакторе исходного кода.
    <System.Diagnostics.DebuggerStepThrough()>
    Sub InitializeComponentPart2()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AddTurboOrCredit))
        resources.ApplyResources(Me.GroupBox2, "GroupBox2")
        Me.GroupBox2.Controls.Add(Me.DynamicSumPanel)
        Me.GroupBox2.Controls.Add(Me.StaticSumPanel)
        Me.GroupBox2.Controls.Add(Me.CashFromDays)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.TabStop = False
        Me.ToolTip1.SetToolTip(Me.GroupBox2, resources.GetString("GroupBox2.ToolTip"))
        '
        'DynamicSumPanel
        '
        resources.ApplyResources(Me.DynamicSumPanel, "DynamicSumPanel")
        Me.DynamicSumPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.DynamicSumPanel.Controls.Add(Me.UseCreditLimit)
        Me.DynamicSumPanel.Controls.Add(Me.MinBalPanel)
        Me.DynamicSumPanel.Controls.Add(Me.AsTarifCost)
        Me.DynamicSumPanel.Name = "DynamicSumPanel"
        Me.ToolTip1.SetToolTip(Me.DynamicSumPanel, resources.GetString("DynamicSumPanel.ToolTip"))
        '
        'UseCreditLimit
        '
        resources.ApplyResources(Me.UseCreditLimit, "UseCreditLimit")
        Me.UseCreditLimit.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseCreditLimit.Name = "UseCreditLimit"
        Me.ToolTip1.SetToolTip(Me.UseCreditLimit, resources.GetString("UseCreditLimit.ToolTip"))
        Me.UseCreditLimit.UseVisualStyleBackColor = True
        '
        'MinBalPanel
        '
        resources.ApplyResources(Me.MinBalPanel, "MinBalPanel")
        Me.MinBalPanel.Controls.Add(Me.CurrencuName7)
        Me.MinBalPanel.Controls.Add(Me.CashFromDaysMin)
        Me.MinBalPanel.Controls.Add(Me.Label34)
        Me.MinBalPanel.Name = "MinBalPanel"
        Me.ToolTip1.SetToolTip(Me.MinBalPanel, resources.GetString("MinBalPanel.ToolTip"))
        '
        'CurrencuName7
        '
        resources.ApplyResources(Me.CurrencuName7, "CurrencuName7")
        Me.CurrencuName7.Name = "CurrencuName7"
        Me.ToolTip1.SetToolTip(Me.CurrencuName7, resources.GetString("CurrencuName7.ToolTip"))
        '
        'CashFromDaysMin
        '
        Me.CashFromDaysMin.AcceptsTab = True
        resources.ApplyResources(Me.CashFromDaysMin, "CashFromDaysMin")
        Me.CashFromDaysMin.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.CashFromDaysMin.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.CashFromDaysMin.Name = "CashFromDaysMin"
        Me.ToolTip1.SetToolTip(Me.CashFromDaysMin, resources.GetString("CashFromDaysMin.ToolTip"))
        '
        'Label34
        '
        resources.ApplyResources(Me.Label34, "Label34")
        Me.Label34.Name = "Label34"
        Me.ToolTip1.SetToolTip(Me.Label34, resources.GetString("Label34.ToolTip"))
        '
        'AsTarifCost
        '
        resources.ApplyResources(Me.AsTarifCost, "AsTarifCost")
        Me.AsTarifCost.Cursor = System.Windows.Forms.Cursors.Hand
        Me.AsTarifCost.Name = "AsTarifCost"
        Me.ToolTip1.SetToolTip(Me.AsTarifCost, resources.GetString("AsTarifCost.ToolTip"))
        Me.AsTarifCost.UseVisualStyleBackColor = True
        '
        'StaticSumPanel
        '
        resources.ApplyResources(Me.StaticSumPanel, "StaticSumPanel")
        Me.StaticSumPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.StaticSumPanel.Controls.Add(Me.CurrencuName2)
        Me.StaticSumPanel.Controls.Add(Me.DelayedFeeAddMoney)
        Me.StaticSumPanel.Controls.Add(Me.DelayedFeeAddDays)
        Me.StaticSumPanel.Controls.Add(Me.Label23)
        Me.StaticSumPanel.Controls.Add(Me.Label22)
        Me.StaticSumPanel.Name = "StaticSumPanel"
        Me.ToolTip1.SetToolTip(Me.StaticSumPanel, resources.GetString("StaticSumPanel.ToolTip"))
        '
        'CurrencuName2
        '
        resources.ApplyResources(Me.CurrencuName2, "CurrencuName2")
        Me.CurrencuName2.Name = "CurrencuName2"
        Me.ToolTip1.SetToolTip(Me.CurrencuName2, resources.GetString("CurrencuName2.ToolTip"))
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
        'DelayedFeeAddDays
        '
        Me.DelayedFeeAddDays.AcceptsTab = True
        resources.ApplyResources(Me.DelayedFeeAddDays, "DelayedFeeAddDays")
        Me.DelayedFeeAddDays.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.DelayedFeeAddDays.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.DelayedFeeAddDays.Name = "DelayedFeeAddDays"
        Me.ToolTip1.SetToolTip(Me.DelayedFeeAddDays, resources.GetString("DelayedFeeAddDays.ToolTip"))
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
        Me.ToolTip1.SetToolTip(Me.Label24, resources.GetString("Label24.ToolTip"))
        '
        'Label25
        '
        resources.ApplyResources(Me.Label25, "Label25")
        Me.Label25.Name = "Label25"
        Me.ToolTip1.SetToolTip(Me.Label25, resources.GetString("Label25.ToolTip"))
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
        'ToolTip1
        '
        Me.ToolTip1.AutoPopDelay = 25000
        Me.ToolTip1.InitialDelay = 500
        Me.ToolTip1.IsBalloon = True
        Me.ToolTip1.ReshowDelay = 100
        '
        'PersButton
        '
        resources.ApplyResources(Me.PersButton, "PersButton")
        Me.PersButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PersButton.Image = My.Resources.Resources.edit_add_12
        Me.PersButton.Name = "PersButton"
        Me.ToolTip1.SetToolTip(Me.PersButton, resources.GetString("PersButton.ToolTip"))
        Me.PersButton.UseVisualStyleBackColor = True
        '
        'ChangeServiceTerms
        '
        Me.ChangeServiceTerms.AcceptsTab = True
        resources.ApplyResources(Me.ChangeServiceTerms, "ChangeServiceTerms")
        Me.ChangeServiceTerms.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ChangeServiceTerms.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.ChangeServiceTerms.Name = "ChangeServiceTerms"
        Me.ToolTip1.SetToolTip(Me.ChangeServiceTerms, resources.GetString("ChangeServiceTerms.ToolTip"))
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
        'EmailTarifs3
        '
        resources.ApplyResources(Me.EmailTarifs3, "EmailTarifs3")
        Me.EmailTarifs3.Cursor = System.Windows.Forms.Cursors.Hand
        Me.EmailTarifs3.Image = My.Resources.Resources.templates_7276
        Me.EmailTarifs3.Name = "EmailTarifs3"
        Me.ToolTip1.SetToolTip(Me.EmailTarifs3, resources.GetString("EmailTarifs3.ToolTip"))
        Me.EmailTarifs3.UseVisualStyleBackColor = True
        '
        'RootService
        '
        resources.ApplyResources(Me.RootService, "RootService")
        Me.RootService.Cursor = System.Windows.Forms.Cursors.Hand
        Me.RootService.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.RootService.FormattingEnabled = True
        Me.RootService.Items.AddRange(New Object() {resources.GetString("RootService.Items"), resources.GetString("RootService.Items1"), resources.GetString("RootService.Items2"), resources.GetString("RootService.Items3")})
        Me.RootService.Name = "RootService"
        Me.ToolTip1.SetToolTip(Me.RootService, resources.GetString("RootService.ToolTip"))
        '
        'Button7
        '
        resources.ApplyResources(Me.Button7, "Button7")
        Me.Button7.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button7.Image = My.Resources.Resources.edit_add_12
        Me.Button7.Name = "Button7"
        Me.ToolTip1.SetToolTip(Me.Button7, resources.GetString("Button7.ToolTip"))
        Me.Button7.UseVisualStyleBackColor = True
        '
        'FeeAfterNpays
        '
        Me.FeeAfterNpays.AcceptsTab = True
        resources.ApplyResources(Me.FeeAfterNpays, "FeeAfterNpays")
        Me.FeeAfterNpays.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.FeeAfterNpays.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.FeeAfterNpays.Name = "FeeAfterNpays"
        Me.ToolTip1.SetToolTip(Me.FeeAfterNpays, resources.GetString("FeeAfterNpays.ToolTip"))
        '
        'OnetimePaymentType
        '
        resources.ApplyResources(Me.OnetimePaymentType, "OnetimePaymentType")
        Me.OnetimePaymentType.Cursor = System.Windows.Forms.Cursors.Hand
        Me.OnetimePaymentType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.OnetimePaymentType.FormattingEnabled = True
        Me.OnetimePaymentType.Items.AddRange(New Object() {resources.GetString("OnetimePaymentType.Items"), resources.GetString("OnetimePaymentType.Items1")})
        Me.OnetimePaymentType.Name = "OnetimePaymentType"
        Me.ToolTip1.SetToolTip(Me.OnetimePaymentType, resources.GetString("OnetimePaymentType.ToolTip"))
        '
        'Button2
        '
        resources.ApplyResources(Me.Button2, "Button2")
        Me.Button2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button2.Image = My.Resources.Resources.modem1_2801
        Me.Button2.Name = "Button2"
        Me.ToolTip1.SetToolTip(Me.Button2, resources.GetString("Button2.ToolTip"))
        Me.Button2.UseVisualStyleBackColor = True
        '
        'StartCost
        '
        resources.ApplyResources(Me.StartCost, "StartCost")
        Me.StartCost.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.StartCost.Name = "StartCost"
        Me.ToolTip1.SetToolTip(Me.StartCost, resources.GetString("StartCost.ToolTip"))
        '
        'NewGUID
        '
        resources.ApplyResources(Me.NewGUID, "NewGUID")
        Me.NewGUID.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.NewGUID.Name = "NewGUID"
        Me.ToolTip1.SetToolTip(Me.NewGUID, resources.GetString("NewGUID.ToolTip"))
        '
        'PaySize2
        '
        resources.ApplyResources(Me.PaySize2, "PaySize2")
        Me.PaySize2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PaySize2.Name = "PaySize2"
        Me.ToolTip1.SetToolTip(Me.PaySize2, resources.GetString("PaySize2.ToolTip"))
        '
        'DisableAfterPeriod
        '
        resources.ApplyResources(Me.DisableAfterPeriod, "DisableAfterPeriod")
        Me.DisableAfterPeriod.Cursor = System.Windows.Forms.Cursors.Hand
        Me.DisableAfterPeriod.Name = "DisableAfterPeriod"
        Me.ToolTip1.SetToolTip(Me.DisableAfterPeriod, resources.GetString("DisableAfterPeriod.ToolTip"))
        Me.DisableAfterPeriod.UseVisualStyleBackColor = True
        '
        'MaxStartsPerYear5
        '
        resources.ApplyResources(Me.MaxStartsPerYear5, "MaxStartsPerYear5")
        Me.MaxStartsPerYear5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.MaxStartsPerYear5.Name = "MaxStartsPerYear5"
        Me.ToolTip1.SetToolTip(Me.MaxStartsPerYear5, resources.GetString("MaxStartsPerYear5.ToolTip"))
        '
        'Label35
        '
        resources.ApplyResources(Me.Label35, "Label35")
        Me.Label35.Name = "Label35"
        Me.ToolTip1.SetToolTip(Me.Label35, resources.GetString("Label35.ToolTip"))
        '
        'AddressList
        '
        resources.ApplyResources(Me.AddressList, "AddressList")
        Me.AddressList.Cursor = System.Windows.Forms.Cursors.Hand
        Me.AddressList.Name = "AddressList"
        Me.ToolTip1.SetToolTip(Me.AddressList, resources.GetString("AddressList.ToolTip"))
        Me.AddressList.UseVisualStyleBackColor = True
        '
        'SMS_AddressList
        '
        resources.ApplyResources(Me.SMS_AddressList, "SMS_AddressList")
        Me.SMS_AddressList.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SMS_AddressList.Name = "SMS_AddressList"
        Me.ToolTip1.SetToolTip(Me.SMS_AddressList, resources.GetString("SMS_AddressList.ToolTip"))
        Me.SMS_AddressList.UseVisualStyleBackColor = True
        '
        'Email_AddressList
        '
        resources.ApplyResources(Me.Email_AddressList, "Email_AddressList")
        Me.Email_AddressList.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Email_AddressList.Name = "Email_AddressList"
        Me.ToolTip1.SetToolTip(Me.Email_AddressList, resources.GetString("Email_AddressList.ToolTip"))
        Me.Email_AddressList.UseVisualStyleBackColor = True
        '
        'BlockWithClient
        '
        resources.ApplyResources(Me.BlockWithClient, "BlockWithClient")
        Me.BlockWithClient.Cursor = System.Windows.Forms.Cursors.Hand
        Me.BlockWithClient.Name = "BlockWithClient"
        Me.ToolTip1.SetToolTip(Me.BlockWithClient, resources.GetString("BlockWithClient.ToolTip"))
        Me.BlockWithClient.UseVisualStyleBackColor = True
        '
        'FriendlySpeedProz
        '
        Me.FriendlySpeedProz.AcceptsTab = True
        resources.ApplyResources(Me.FriendlySpeedProz, "FriendlySpeedProz")
        Me.FriendlySpeedProz.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.FriendlySpeedProz.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.FriendlySpeedProz.Name = "FriendlySpeedProz"
        Me.ToolTip1.SetToolTip(Me.FriendlySpeedProz, resources.GetString("FriendlySpeedProz.ToolTip"))
        '
        'FriendlyAccessMaxStartCount
        '
        Me.FriendlyAccessMaxStartCount.AcceptsTab = True
        resources.ApplyResources(Me.FriendlyAccessMaxStartCount, "FriendlyAccessMaxStartCount")
        Me.FriendlyAccessMaxStartCount.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.FriendlyAccessMaxStartCount.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.FriendlyAccessMaxStartCount.Name = "FriendlyAccessMaxStartCount"
        Me.ToolTip1.SetToolTip(Me.FriendlyAccessMaxStartCount, resources.GetString("FriendlyAccessMaxStartCount.ToolTip"))
        '
        'UseFriendlyInformer
        '
        resources.ApplyResources(Me.UseFriendlyInformer, "UseFriendlyInformer")
        Me.UseFriendlyInformer.Checked = True
        Me.UseFriendlyInformer.CheckState = System.Windows.Forms.CheckState.Checked
        Me.UseFriendlyInformer.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseFriendlyInformer.Name = "UseFriendlyInformer"
        Me.ToolTip1.SetToolTip(Me.UseFriendlyInformer, resources.GetString("UseFriendlyInformer.ToolTip"))
        Me.UseFriendlyInformer.UseVisualStyleBackColor = True
        '
        'FriendlyList
        '
        resources.ApplyResources(Me.FriendlyList, "FriendlyList")
        Me.FriendlyList.Cursor = System.Windows.Forms.Cursors.Hand
        Me.FriendlyList.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.FriendlyList.FormattingEnabled = True
        Me.FriendlyList.Items.AddRange(New Object() {resources.GetString("FriendlyList.Items")})
        Me.FriendlyList.Name = "FriendlyList"
        Me.ToolTip1.SetToolTip(Me.FriendlyList, resources.GetString("FriendlyList.ToolTip"))
        '
        'SMSInformCost2
        '
        resources.ApplyResources(Me.SMSInformCost2, "SMSInformCost2")
        Me.SMSInformCost2.BackColor = System.Drawing.SystemColors.Window
        Me.SMSInformCost2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.SMSInformCost2.CharacterCasing = System.Windows.Forms.CharacterCasing.Lower
        Me.SMSInformCost2.ForeColor = System.Drawing.Color.Black
        Me.SMSInformCost2.Name = "SMSInformCost2"
        Me.ToolTip1.SetToolTip(Me.SMSInformCost2, resources.GetString("SMSInformCost2.ToolTip"))
        '
        'SMSafterStop
        '
        resources.ApplyResources(Me.SMSafterStop, "SMSafterStop")
        Me.SMSafterStop.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SMSafterStop.Name = "SMSafterStop"
        Me.ToolTip1.SetToolTip(Me.SMSafterStop, resources.GetString("SMSafterStop.ToolTip"))
        Me.SMSafterStop.UseVisualStyleBackColor = True
        '
        'SMSafterStop6
        '
        resources.ApplyResources(Me.SMSafterStop6, "SMSafterStop6")
        Me.SMSafterStop6.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SMSafterStop6.Name = "SMSafterStop6"
        Me.ToolTip1.SetToolTip(Me.SMSafterStop6, resources.GetString("SMSafterStop6.ToolTip"))
        Me.SMSafterStop6.UseVisualStyleBackColor = True
        '
        'LanguageButton
        '
        resources.ApplyResources(Me.LanguageButton, "LanguageButton")
        Me.LanguageButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LanguageButton.Image = My.Resources.Resources.rus_s
        Me.LanguageButton.Name = "LanguageButton"
        Me.ToolTip1.SetToolTip(Me.LanguageButton, resources.GetString("LanguageButton.ToolTip"))
        Me.LanguageButton.UseVisualStyleBackColor = True
        '
        'PaySizeFromTrafficSize
        '
        resources.ApplyResources(Me.PaySizeFromTrafficSize, "PaySizeFromTrafficSize")
        Me.PaySizeFromTrafficSize.BackColor = System.Drawing.Color.White
        Me.PaySizeFromTrafficSize.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PaySizeFromTrafficSize.ForeColor = System.Drawing.Color.Black
        Me.PaySizeFromTrafficSize.Name = "PaySizeFromTrafficSize"
        Me.ToolTip1.SetToolTip(Me.PaySizeFromTrafficSize, resources.GetString("PaySizeFromTrafficSize.ToolTip"))
        '
        'PaySizeFromTrafficStep
        '
        resources.ApplyResources(Me.PaySizeFromTrafficStep, "PaySizeFromTrafficStep")
        Me.PaySizeFromTrafficStep.BackColor = System.Drawing.Color.White
        Me.PaySizeFromTrafficStep.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PaySizeFromTrafficStep.ForeColor = System.Drawing.Color.Black
        Me.PaySizeFromTrafficStep.Name = "PaySizeFromTrafficStep"
        Me.ToolTip1.SetToolTip(Me.PaySizeFromTrafficStep, resources.GetString("PaySizeFromTrafficStep.ToolTip"))
        '
        'PaySizeFromTrafficMin
        '
        resources.ApplyResources(Me.PaySizeFromTrafficMin, "PaySizeFromTrafficMin")
        Me.PaySizeFromTrafficMin.BackColor = System.Drawing.Color.White
        Me.PaySizeFromTrafficMin.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PaySizeFromTrafficMin.ForeColor = System.Drawing.Color.Black
        Me.PaySizeFromTrafficMin.Name = "PaySizeFromTrafficMin"
        Me.ToolTip1.SetToolTip(Me.PaySizeFromTrafficMin, resources.GetString("PaySizeFromTrafficMin.ToolTip"))
        '
        'PaySizeFromTrafficMax
        '
        resources.ApplyResources(Me.PaySizeFromTrafficMax, "PaySizeFromTrafficMax")
        Me.PaySizeFromTrafficMax.BackColor = System.Drawing.Color.White
        Me.PaySizeFromTrafficMax.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PaySizeFromTrafficMax.ForeColor = System.Drawing.Color.Black
        Me.PaySizeFromTrafficMax.Name = "PaySizeFromTrafficMax"
        Me.ToolTip1.SetToolTip(Me.PaySizeFromTrafficMax, resources.GetString("PaySizeFromTrafficMax.ToolTip"))
        '
        'Button12
        '
        resources.ApplyResources(Me.Button12, "Button12")
        Me.Button12.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button12.Image = My.Resources.Resources.edit_add_12
        Me.Button12.Name = "Button12"
        Me.ToolTip1.SetToolTip(Me.Button12, resources.GetString("Button12.ToolTip"))
        Me.Button12.UseVisualStyleBackColor = True
        '
        'Button14
        '
        resources.ApplyResources(Me.Button14, "Button14")
        Me.Button14.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button14.Image = My.Resources.Resources.edit_add_12
        Me.Button14.Name = "Button14"
        Me.ToolTip1.SetToolTip(Me.Button14, resources.GetString("Button14.ToolTip"))
        Me.Button14.UseVisualStyleBackColor = True
        '
        'AddBonusTrafficRx
        '
        resources.ApplyResources(Me.AddBonusTrafficRx, "AddBonusTrafficRx")
        Me.AddBonusTrafficRx.BackColor = System.Drawing.Color.White
        Me.AddBonusTrafficRx.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.AddBonusTrafficRx.ForeColor = System.Drawing.Color.Black
        Me.AddBonusTrafficRx.Name = "AddBonusTrafficRx"
        Me.ToolTip1.SetToolTip(Me.AddBonusTrafficRx, resources.GetString("AddBonusTrafficRx.ToolTip"))
        '
        'AddBonusTrafficTx
        '
        resources.ApplyResources(Me.AddBonusTrafficTx, "AddBonusTrafficTx")
        Me.AddBonusTrafficTx.BackColor = System.Drawing.Color.White
        Me.AddBonusTrafficTx.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.AddBonusTrafficTx.ForeColor = System.Drawing.Color.Black
        Me.AddBonusTrafficTx.Name = "AddBonusTrafficTx"
        Me.ToolTip1.SetToolTip(Me.AddBonusTrafficTx, resources.GetString("AddBonusTrafficTx.ToolTip"))
        '
        'PartPayAfterDays
        '
        Me.PartPayAfterDays.AcceptsTab = True
        resources.ApplyResources(Me.PartPayAfterDays, "PartPayAfterDays")
        Me.PartPayAfterDays.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PartPayAfterDays.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.PartPayAfterDays.Name = "PartPayAfterDays"
        Me.ToolTip1.SetToolTip(Me.PartPayAfterDays, resources.GetString("PartPayAfterDays.ToolTip"))
        '
        'PartPayType2
        '
        resources.ApplyResources(Me.PartPayType2, "PartPayType2")
        Me.PartPayType2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PartPayType2.Name = "PartPayType2"
        Me.ToolTip1.SetToolTip(Me.PartPayType2, resources.GetString("PartPayType2.ToolTip"))
        Me.PartPayType2.UseVisualStyleBackColor = True
        '
        'PayBeforeTariff
        '
        resources.ApplyResources(Me.PayBeforeTariff, "PayBeforeTariff")
        Me.PayBeforeTariff.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PayBeforeTariff.Name = "PayBeforeTariff"
        Me.ToolTip1.SetToolTip(Me.PayBeforeTariff, resources.GetString("PayBeforeTariff.ToolTip"))
        Me.PayBeforeTariff.UseVisualStyleBackColor = True
        '
        'Button16
        '
        resources.ApplyResources(Me.Button16, "Button16")
        Me.Button16.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button16.Image = My.Resources.Resources.edit_add_12
        Me.Button16.Name = "Button16"
        Me.ToolTip1.SetToolTip(Me.Button16, resources.GetString("Button16.ToolTip"))
        Me.Button16.UseVisualStyleBackColor = True
        '
        'NameLNG_FRM
        '
        Me.NameLNG_FRM.AcceptsTab = True
        resources.ApplyResources(Me.NameLNG_FRM, "NameLNG_FRM")
        Me.NameLNG_FRM.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.NameLNG_FRM.Name = "NameLNG_FRM"
        Me.ToolTip1.SetToolTip(Me.NameLNG_FRM, resources.GetString("NameLNG_FRM.ToolTip"))
        '
        'GetoutAfterPeriod2
        '
        Me.GetoutAfterPeriod2.AcceptsTab = True
        resources.ApplyResources(Me.GetoutAfterPeriod2, "GetoutAfterPeriod2")
        Me.GetoutAfterPeriod2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.GetoutAfterPeriod2.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.GetoutAfterPeriod2.Name = "GetoutAfterPeriod2"
        Me.ToolTip1.SetToolTip(Me.GetoutAfterPeriod2, resources.GetString("GetoutAfterPeriod2.ToolTip"))
        '
        'PaysLimit
        '
        Me.PaysLimit.AcceptsTab = True
        resources.ApplyResources(Me.PaysLimit, "PaysLimit")
        Me.PaysLimit.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PaysLimit.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.PaysLimit.Name = "PaysLimit"
        Me.ToolTip1.SetToolTip(Me.PaysLimit, resources.GetString("PaysLimit.ToolTip"))
        '
        'ServicePanel
        '
        resources.ApplyResources(Me.ServicePanel, "ServicePanel")
        Me.ServicePanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ServicePanel.Controls.Add(Me.Panel11)
        Me.ServicePanel.Controls.Add(Me.Panel15)
        Me.ServicePanel.Controls.Add(Me.PaySizeFromTrafficPanel)
        Me.ServicePanel.Controls.Add(Me.Panel2)
        Me.ServicePanel.Controls.Add(Me.CurrencuName8)
        Me.ServicePanel.Controls.Add(Me.StopCost)
        Me.ServicePanel.Controls.Add(Me.Label47)
        Me.ServicePanel.Controls.Add(Me.TV_Panel)
        Me.ServicePanel.Controls.Add(Me.Label28)
        Me.ServicePanel.Controls.Add(Me.PayTime)
        Me.ServicePanel.Controls.Add(Me.Panel6)
        Me.ServicePanel.Controls.Add(Me.Panel1)
        Me.ServicePanel.Controls.Add(Me.Label13)
        Me.ServicePanel.Controls.Add(Me.Panel3)
        Me.ServicePanel.Controls.Add(Me.Comment2)
        Me.ServicePanel.Controls.Add(Me.Label52)
        Me.ServicePanel.Controls.Add(Me.CurrencuName6)
        Me.ServicePanel.Controls.Add(Me.StartCost)
        Me.ServicePanel.Controls.Add(Me.Label10)
        Me.ServicePanel.Controls.Add(Me.OnOff)
        Me.ServicePanel.Controls.Add(Me.PayAfterDay)
        Me.ServicePanel.Controls.Add(Me.CurrencuName5)
        Me.ServicePanel.Controls.Add(Me.PaySize)
        Me.ServicePanel.Controls.Add(Me.Label15)
        Me.ServicePanel.Name = "ServicePanel"
        Me.ToolTip1.SetToolTip(Me.ServicePanel, resources.GetString("ServicePanel.ToolTip"))
        '
        'Panel11
        '
        resources.ApplyResources(Me.Panel11, "Panel11")
        Me.Panel11.Controls.Add(Me.UseRADIUS)
        Me.Panel11.Controls.Add(Me.RADIUS_Box)
        Me.Panel11.Controls.Add(Me.OneStartPerClinet)
        Me.Panel11.Controls.Add(Me.InfoLabel)
        Me.Panel11.Controls.Add(Me.SMSafterStopMessageGateway)
        Me.Panel11.Controls.Add(Me.SMSTarifs)
        Me.Panel11.Controls.Add(Me.Label125)
        Me.Panel11.Controls.Add(Me.UseScript)
        Me.Panel11.Controls.Add(Me.Button11)
        Me.Panel11.Controls.Add(Me.TelnetBox)
        Me.Panel11.Controls.Add(Me.SMSafterStop)
        Me.Panel11.Controls.Add(Me.DisableOnStopClient)
        Me.Panel11.Controls.Add(Me.SetInterfaceIP)
        Me.Panel11.Controls.Add(Me.UseTelnet)
        Me.Panel11.Controls.Add(Me.InfoLabel3)
        Me.Panel11.Controls.Add(Me.ScriptBox)
        Me.Panel11.Controls.Add(Me.InfoLabel2)
        Me.Panel11.Controls.Add(Me.Label72)
        Me.Panel11.Controls.Add(Me.DisableIfNoMoney)
        Me.Panel11.Controls.Add(Me.RootService2)
        Me.Panel11.Controls.Add(Me.CanOnlyDisable)
        Me.Panel11.Controls.Add(Me.RootService)
        Me.Panel11.Controls.Add(Me.BlockWithClient)
        Me.Panel11.Controls.Add(Me.AfterDisablePrintToLog)
        Me.Panel11.Controls.Add(Me.AddressList)
        Me.Panel11.Controls.Add(Me.Button2)
        Me.Panel11.Controls.Add(Me.UsePools)
        Me.Panel11.Controls.Add(Me.Button10)
        Me.Panel11.Controls.Add(Me.PoolsBox)
        Me.Panel11.Name = "Panel11"
        Me.ToolTip1.SetToolTip(Me.Panel11, resources.GetString("Panel11.ToolTip"))
        '
        'UseRADIUS
        '
        resources.ApplyResources(Me.UseRADIUS, "UseRADIUS")
        Me.UseRADIUS.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseRADIUS.Name = "UseRADIUS"
        Me.ToolTip1.SetToolTip(Me.UseRADIUS, resources.GetString("UseRADIUS.ToolTip"))
        Me.UseRADIUS.UseVisualStyleBackColor = True
        '
        'RADIUS_Box
        '
        resources.ApplyResources(Me.RADIUS_Box, "RADIUS_Box")
        Me.RADIUS_Box.Controls.Add(Me.ToolStrip4)
        Me.RADIUS_Box.Controls.Add(Me.RADIUS_Attributes_List)
        Me.RADIUS_Box.Name = "RADIUS_Box"
        Me.RADIUS_Box.TabStop = False
        Me.ToolTip1.SetToolTip(Me.RADIUS_Box, resources.GetString("RADIUS_Box.ToolTip"))
        '
        'ToolStrip4
        '
        resources.ApplyResources(Me.ToolStrip4, "ToolStrip4")
        Me.ToolStrip4.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip4.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton10, Me.ToolStripButton11, Me.ToolStripButton12})
        Me.ToolStrip4.Name = "ToolStrip4"
        Me.ToolTip1.SetToolTip(Me.ToolStrip4, resources.GetString("ToolStrip4.ToolTip"))
        '
        'ToolStripButton10
        '
        resources.ApplyResources(Me.ToolStripButton10, "ToolStripButton10")
        Me.ToolStripButton10.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton10.Image = My.Resources.Resources.edit_add
        Me.ToolStripButton10.Name = "ToolStripButton10"
        '
        'ToolStripButton11
        '
        resources.ApplyResources(Me.ToolStripButton11, "ToolStripButton11")
        Me.ToolStripButton11.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton11.Image = My.Resources.Resources.edit9
        Me.ToolStripButton11.Name = "ToolStripButton11"
        '
        'ToolStripButton12
        '
        resources.ApplyResources(Me.ToolStripButton12, "ToolStripButton12")
        Me.ToolStripButton12.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton12.Image = My.Resources.Resources.edit_remove
        Me.ToolStripButton12.Name = "ToolStripButton12"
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
        Me.ToolTip1.SetToolTip(Me.RADIUS_Attributes_List, resources.GetString("RADIUS_Attributes_List.ToolTip"))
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
        resources.ApplyResources(Me.ContextMenuStrip3, "ContextMenuStrip3")
        Me.ContextMenuStrip3.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem3, Me.ToolStripMenuItem4, Me.ToolStripSeparator1, Me.ToolStripMenuItem5})
        Me.ContextMenuStrip3.Name = "ContextMenuStrip2"
        Me.ToolTip1.SetToolTip(Me.ContextMenuStrip3, resources.GetString("ContextMenuStrip3.ToolTip"))
        '
        'ToolStripMenuItem3
        '
        resources.ApplyResources(Me.ToolStripMenuItem3, "ToolStripMenuItem3")
        Me.ToolStripMenuItem3.Image = My.Resources.Resources.edit_add
        Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
        '
        'ToolStripMenuItem4
        '
        resources.ApplyResources(Me.ToolStripMenuItem4, "ToolStripMenuItem4")
        Me.ToolStripMenuItem4.Image = My.Resources.Resources.edit9
        Me.ToolStripMenuItem4.Name = "ToolStripMenuItem4"
        '
        'ToolStripSeparator1
        '
        resources.ApplyResources(Me.ToolStripSeparator1, "ToolStripSeparator1")
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        '
        'ToolStripMenuItem5
        '
        resources.ApplyResources(Me.ToolStripMenuItem5, "ToolStripMenuItem5")
        Me.ToolStripMenuItem5.Image = My.Resources.Resources.edit_remove
        Me.ToolStripMenuItem5.Name = "ToolStripMenuItem5"
        '
        'OneStartPerClinet
        '
        resources.ApplyResources(Me.OneStartPerClinet, "OneStartPerClinet")
        Me.OneStartPerClinet.Cursor = System.Windows.Forms.Cursors.Hand
        Me.OneStartPerClinet.Name = "OneStartPerClinet"
        Me.ToolTip1.SetToolTip(Me.OneStartPerClinet, resources.GetString("OneStartPerClinet.ToolTip"))
        Me.OneStartPerClinet.UseVisualStyleBackColor = True
        '
        'InfoLabel
        '
        resources.ApplyResources(Me.InfoLabel, "InfoLabel")
        Me.InfoLabel.ForeColor = System.Drawing.Color.FromArgb(CType(CType(75, Byte), Integer), CType(CType(75, Byte), Integer), CType(CType(75, Byte), Integer))
        Me.InfoLabel.Name = "InfoLabel"
        Me.ToolTip1.SetToolTip(Me.InfoLabel, resources.GetString("InfoLabel.ToolTip"))
        '
        'SMSafterStopMessageGateway
        '
        resources.ApplyResources(Me.SMSafterStopMessageGateway, "SMSafterStopMessageGateway")
        Me.SMSafterStopMessageGateway.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SMSafterStopMessageGateway.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.SMSafterStopMessageGateway.FormattingEnabled = True
        Me.SMSafterStopMessageGateway.Name = "SMSafterStopMessageGateway"
        Me.ToolTip1.SetToolTip(Me.SMSafterStopMessageGateway, resources.GetString("SMSafterStopMessageGateway.ToolTip"))
        '
        'SMSTarifs
        '
        resources.ApplyResources(Me.SMSTarifs, "SMSTarifs")
        Me.SMSTarifs.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SMSTarifs.Image = My.Resources.Resources.templates_7276
        Me.SMSTarifs.Name = "SMSTarifs"
        Me.ToolTip1.SetToolTip(Me.SMSTarifs, resources.GetString("SMSTarifs.ToolTip"))
        Me.SMSTarifs.UseVisualStyleBackColor = True
        '
        'Label125
        '
        resources.ApplyResources(Me.Label125, "Label125")
        Me.Label125.Name = "Label125"
        Me.ToolTip1.SetToolTip(Me.Label125, resources.GetString("Label125.ToolTip"))
        '
        'UseScript
        '
        resources.ApplyResources(Me.UseScript, "UseScript")
        Me.UseScript.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseScript.Name = "UseScript"
        Me.ToolTip1.SetToolTip(Me.UseScript, resources.GetString("UseScript.ToolTip"))
        Me.UseScript.UseVisualStyleBackColor = True
        '
        'Button11
        '
        resources.ApplyResources(Me.Button11, "Button11")
        Me.Button11.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button11.Name = "Button11"
        Me.Button11.Tag = ""
        Me.ToolTip1.SetToolTip(Me.Button11, resources.GetString("Button11.ToolTip"))
        Me.Button11.UseVisualStyleBackColor = True
        '
        'TelnetBox
        '
        resources.ApplyResources(Me.TelnetBox, "TelnetBox")
        Me.TelnetBox.Controls.Add(Me.Label2)
        Me.TelnetBox.Controls.Add(Me.OffCommands)
        Me.TelnetBox.Controls.Add(Me.Label8)
        Me.TelnetBox.Controls.Add(Me.OnCommands)
        Me.TelnetBox.Controls.Add(Me.Label3)
        Me.TelnetBox.Controls.Add(Me.PersButton)
        Me.TelnetBox.Controls.Add(Me.TelnetConnectionsList)
        Me.TelnetBox.Controls.Add(Me.Label4)
        Me.TelnetBox.Controls.Add(Me.Label9)
        Me.TelnetBox.Name = "TelnetBox"
        Me.TelnetBox.TabStop = False
        Me.ToolTip1.SetToolTip(Me.TelnetBox, resources.GetString("TelnetBox.ToolTip"))
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Label2.ForeColor = System.Drawing.Color.Blue
        Me.Label2.Name = "Label2"
        Me.ToolTip1.SetToolTip(Me.Label2, resources.GetString("Label2.ToolTip"))
        '
        'OffCommands
        '
        resources.ApplyResources(Me.OffCommands, "OffCommands")
        Me.OffCommands.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.OffCommands.Name = "OffCommands"
        Me.ToolTip1.SetToolTip(Me.OffCommands, resources.GetString("OffCommands.ToolTip"))
        '
        'Label8
        '
        resources.ApplyResources(Me.Label8, "Label8")
        Me.Label8.Name = "Label8"
        Me.ToolTip1.SetToolTip(Me.Label8, resources.GetString("Label8.ToolTip"))
        '
        'OnCommands
        '
        resources.ApplyResources(Me.OnCommands, "OnCommands")
        Me.OnCommands.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.OnCommands.Name = "OnCommands"
        Me.ToolTip1.SetToolTip(Me.OnCommands, resources.GetString("OnCommands.ToolTip"))
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        Me.ToolTip1.SetToolTip(Me.Label3, resources.GetString("Label3.ToolTip"))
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
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        Me.ToolTip1.SetToolTip(Me.Label4, resources.GetString("Label4.ToolTip"))
        '
        'Label9
        '
        resources.ApplyResources(Me.Label9, "Label9")
        Me.Label9.Name = "Label9"
        Me.ToolTip1.SetToolTip(Me.Label9, resources.GetString("Label9.ToolTip"))
        '
        'DisableOnStopClient
        '
        resources.ApplyResources(Me.DisableOnStopClient, "DisableOnStopClient")
        Me.DisableOnStopClient.Cursor = System.Windows.Forms.Cursors.Hand
        Me.DisableOnStopClient.Name = "DisableOnStopClient"
        Me.ToolTip1.SetToolTip(Me.DisableOnStopClient, resources.GetString("DisableOnStopClient.ToolTip"))
        Me.DisableOnStopClient.UseVisualStyleBackColor = True
        '
        'SetInterfaceIP
        '
        resources.ApplyResources(Me.SetInterfaceIP, "SetInterfaceIP")
        Me.SetInterfaceIP.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SetInterfaceIP.Name = "SetInterfaceIP"
        Me.ToolTip1.SetToolTip(Me.SetInterfaceIP, resources.GetString("SetInterfaceIP.ToolTip"))
        Me.SetInterfaceIP.UseVisualStyleBackColor = True
        '
        'UseTelnet
        '
        resources.ApplyResources(Me.UseTelnet, "UseTelnet")
        Me.UseTelnet.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseTelnet.Name = "UseTelnet"
        Me.ToolTip1.SetToolTip(Me.UseTelnet, resources.GetString("UseTelnet.ToolTip"))
        Me.UseTelnet.UseVisualStyleBackColor = True
        '
        'InfoLabel3
        '
        resources.ApplyResources(Me.InfoLabel3, "InfoLabel3")
        Me.InfoLabel3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(75, Byte), Integer), CType(CType(75, Byte), Integer), CType(CType(75, Byte), Integer))
        Me.InfoLabel3.Name = "InfoLabel3"
        Me.ToolTip1.SetToolTip(Me.InfoLabel3, resources.GetString("InfoLabel3.ToolTip"))
        '
        'ScriptBox
        '
        resources.ApplyResources(Me.ScriptBox, "ScriptBox")
        Me.ScriptBox.Controls.Add(Me.Label103)
        Me.ScriptBox.Controls.Add(Me.Label104)
        Me.ScriptBox.Controls.Add(Me.ScriptsList2)
        Me.ScriptBox.Controls.Add(Me.Label68)
        Me.ScriptBox.Controls.Add(Me.AddScript2)
        Me.ScriptBox.Controls.Add(Me.ScriptsList1)
        Me.ScriptBox.Controls.Add(Me.Label67)
        Me.ScriptBox.Name = "ScriptBox"
        Me.ScriptBox.TabStop = False
        Me.ToolTip1.SetToolTip(Me.ScriptBox, resources.GetString("ScriptBox.ToolTip"))
        '
        'Label103
        '
        resources.ApplyResources(Me.Label103, "Label103")
        Me.Label103.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Label103.ForeColor = System.Drawing.Color.Blue
        Me.Label103.Name = "Label103"
        Me.ToolTip1.SetToolTip(Me.Label103, resources.GetString("Label103.ToolTip"))
        '
        'Label104
        '
        resources.ApplyResources(Me.Label104, "Label104")
        Me.Label104.Name = "Label104"
        Me.ToolTip1.SetToolTip(Me.Label104, resources.GetString("Label104.ToolTip"))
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
        Me.AddScript2.Image = My.Resources.Resources.edit_add_12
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
        'InfoLabel2
        '
        resources.ApplyResources(Me.InfoLabel2, "InfoLabel2")
        Me.InfoLabel2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(75, Byte), Integer), CType(CType(75, Byte), Integer), CType(CType(75, Byte), Integer))
        Me.InfoLabel2.Name = "InfoLabel2"
        Me.ToolTip1.SetToolTip(Me.InfoLabel2, resources.GetString("InfoLabel2.ToolTip"))
        '
        'Label72
        '
        resources.ApplyResources(Me.Label72, "Label72")
        Me.Label72.Name = "Label72"
        Me.ToolTip1.SetToolTip(Me.Label72, resources.GetString("Label72.ToolTip"))
        '
        'DisableIfNoMoney
        '
        resources.ApplyResources(Me.DisableIfNoMoney, "DisableIfNoMoney")
        Me.DisableIfNoMoney.Cursor = System.Windows.Forms.Cursors.Hand
        Me.DisableIfNoMoney.Name = "DisableIfNoMoney"
        Me.ToolTip1.SetToolTip(Me.DisableIfNoMoney, resources.GetString("DisableIfNoMoney.ToolTip"))
        Me.DisableIfNoMoney.UseVisualStyleBackColor = True
        '
        'RootService2
        '
        resources.ApplyResources(Me.RootService2, "RootService2")
        Me.RootService2.Name = "RootService2"
        Me.RootService2.TabStop = True
        Me.ToolTip1.SetToolTip(Me.RootService2, resources.GetString("RootService2.ToolTip"))
        '
        'CanOnlyDisable
        '
        resources.ApplyResources(Me.CanOnlyDisable, "CanOnlyDisable")
        Me.CanOnlyDisable.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CanOnlyDisable.Name = "CanOnlyDisable"
        Me.ToolTip1.SetToolTip(Me.CanOnlyDisable, resources.GetString("CanOnlyDisable.ToolTip"))
        Me.CanOnlyDisable.UseVisualStyleBackColor = True
        '
        'AfterDisablePrintToLog
        '
        resources.ApplyResources(Me.AfterDisablePrintToLog, "AfterDisablePrintToLog")
        Me.AfterDisablePrintToLog.Cursor = System.Windows.Forms.Cursors.Hand
        Me.AfterDisablePrintToLog.Name = "AfterDisablePrintToLog"
        Me.ToolTip1.SetToolTip(Me.AfterDisablePrintToLog, resources.GetString("AfterDisablePrintToLog.ToolTip"))
        Me.AfterDisablePrintToLog.UseVisualStyleBackColor = True
        '
        'UsePools
        '
        resources.ApplyResources(Me.UsePools, "UsePools")
        Me.UsePools.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UsePools.Name = "UsePools"
        Me.ToolTip1.SetToolTip(Me.UsePools, resources.GetString("UsePools.ToolTip"))
        Me.UsePools.UseVisualStyleBackColor = True
        '
        'Button10
        '
        resources.ApplyResources(Me.Button10, "Button10")
        Me.Button10.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button10.Name = "Button10"
        Me.ToolTip1.SetToolTip(Me.Button10, resources.GetString("Button10.ToolTip"))
        Me.Button10.UseVisualStyleBackColor = True
        '
        'PoolsBox
        '
        resources.ApplyResources(Me.PoolsBox, "PoolsBox")
        Me.PoolsBox.Controls.Add(Me.PoolCombo2)
        Me.PoolsBox.Controls.Add(Me.Label38)
        Me.PoolsBox.Controls.Add(Me.Button1)
        Me.PoolsBox.Controls.Add(Me.PoolCombo)
        Me.PoolsBox.Controls.Add(Me.Label40)
        Me.PoolsBox.Name = "PoolsBox"
        Me.PoolsBox.TabStop = False
        Me.ToolTip1.SetToolTip(Me.PoolsBox, resources.GetString("PoolsBox.ToolTip"))
        '
        'PoolCombo2
        '
        resources.ApplyResources(Me.PoolCombo2, "PoolCombo2")
        Me.PoolCombo2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PoolCombo2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.PoolCombo2.FormattingEnabled = True
        Me.PoolCombo2.Items.AddRange(New Object() {resources.GetString("PoolCombo2.Items"), resources.GetString("PoolCombo2.Items1")})
        Me.PoolCombo2.Name = "PoolCombo2"
        Me.ToolTip1.SetToolTip(Me.PoolCombo2, resources.GetString("PoolCombo2.ToolTip"))
        '
        'Label38
        '
        resources.ApplyResources(Me.Label38, "Label38")
        Me.Label38.Name = "Label38"
        Me.ToolTip1.SetToolTip(Me.Label38, resources.GetString("Label38.ToolTip"))
        '
        'Button1
        '
        resources.ApplyResources(Me.Button1, "Button1")
        Me.Button1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button1.Image = My.Resources.Resources.edit_add_12
        Me.Button1.Name = "Button1"
        Me.ToolTip1.SetToolTip(Me.Button1, resources.GetString("Button1.ToolTip"))
        Me.Button1.UseVisualStyleBackColor = True
        '
        'PoolCombo
        '
        resources.ApplyResources(Me.PoolCombo, "PoolCombo")
        Me.PoolCombo.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PoolCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.PoolCombo.FormattingEnabled = True
        Me.PoolCombo.Items.AddRange(New Object() {resources.GetString("PoolCombo.Items"), resources.GetString("PoolCombo.Items1")})
        Me.PoolCombo.Name = "PoolCombo"
        Me.ToolTip1.SetToolTip(Me.PoolCombo, resources.GetString("PoolCombo.ToolTip"))
        '
        'Label40
        '
        resources.ApplyResources(Me.Label40, "Label40")
        Me.Label40.Name = "Label40"
        Me.ToolTip1.SetToolTip(Me.Label40, resources.GetString("Label40.ToolTip"))
        '
        'Panel15
        '
        resources.ApplyResources(Me.Panel15, "Panel15")
        Me.Panel15.Controls.Add(Me.UseAddBonusTraffic)
        Me.Panel15.Controls.Add(Me.Panel14)
        Me.Panel15.Name = "Panel15"
        Me.ToolTip1.SetToolTip(Me.Panel15, resources.GetString("Panel15.ToolTip"))
        '
        'UseAddBonusTraffic
        '
        resources.ApplyResources(Me.UseAddBonusTraffic, "UseAddBonusTraffic")
        Me.UseAddBonusTraffic.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseAddBonusTraffic.Name = "UseAddBonusTraffic"
        Me.ToolTip1.SetToolTip(Me.UseAddBonusTraffic, resources.GetString("UseAddBonusTraffic.ToolTip"))
        Me.UseAddBonusTraffic.UseVisualStyleBackColor = True
        '
        'Panel14
        '
        resources.ApplyResources(Me.Panel14, "Panel14")
        Me.Panel14.Controls.Add(Me.GroupBox5)
        Me.Panel14.Name = "Panel14"
        Me.ToolTip1.SetToolTip(Me.Panel14, resources.GetString("Panel14.ToolTip"))
        '
        'GroupBox5
        '
        resources.ApplyResources(Me.GroupBox5, "GroupBox5")
        Me.GroupBox5.Controls.Add(Me.AddBonusTrafficRx)
        Me.GroupBox5.Controls.Add(Me.Label134)
        Me.GroupBox5.Controls.Add(Me.Label131)
        Me.GroupBox5.Controls.Add(Me.Button14)
        Me.GroupBox5.Controls.Add(Me.Label135)
        Me.GroupBox5.Controls.Add(Me.AddBonusTrafficTx)
        Me.GroupBox5.Controls.Add(Me.Label138)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.TabStop = False
        Me.ToolTip1.SetToolTip(Me.GroupBox5, resources.GetString("GroupBox5.ToolTip"))
        '
        'Label134
        '
        resources.ApplyResources(Me.Label134, "Label134")
        Me.Label134.Name = "Label134"
        Me.ToolTip1.SetToolTip(Me.Label134, resources.GetString("Label134.ToolTip"))
        '
        'Label131
        '
        resources.ApplyResources(Me.Label131, "Label131")
        Me.Label131.Name = "Label131"
        Me.ToolTip1.SetToolTip(Me.Label131, resources.GetString("Label131.ToolTip"))
        '
        'Label135
        '
        resources.ApplyResources(Me.Label135, "Label135")
        Me.Label135.Name = "Label135"
        Me.ToolTip1.SetToolTip(Me.Label135, resources.GetString("Label135.ToolTip"))
        '
        'Label138
        '
        resources.ApplyResources(Me.Label138, "Label138")
        Me.Label138.Name = "Label138"
        Me.ToolTip1.SetToolTip(Me.Label138, resources.GetString("Label138.ToolTip"))
        '
        'PaySizeFromTrafficPanel
        '
        resources.ApplyResources(Me.PaySizeFromTrafficPanel, "PaySizeFromTrafficPanel")
        Me.PaySizeFromTrafficPanel.Controls.Add(Me.GroupBox4)
        Me.PaySizeFromTrafficPanel.Name = "PaySizeFromTrafficPanel"
        Me.ToolTip1.SetToolTip(Me.PaySizeFromTrafficPanel, resources.GetString("PaySizeFromTrafficPanel.ToolTip"))
        '
        'GroupBox4
        '
        resources.ApplyResources(Me.GroupBox4, "GroupBox4")
        Me.GroupBox4.Controls.Add(Me.Label139)
        Me.GroupBox4.Controls.Add(Me.Button12)
        Me.GroupBox4.Controls.Add(Me.PaySizeFromTrafficSize)
        Me.GroupBox4.Controls.Add(Me.Label145)
        Me.GroupBox4.Controls.Add(Me.Label128)
        Me.GroupBox4.Controls.Add(Me.PaySizeFromTrafficField)
        Me.GroupBox4.Controls.Add(Me.PaySizeFromTrafficStep)
        Me.GroupBox4.Controls.Add(Me.Label144)
        Me.GroupBox4.Controls.Add(Me.Label129)
        Me.GroupBox4.Controls.Add(Me.PaySizeFromTrafficType)
        Me.GroupBox4.Controls.Add(Me.Label130)
        Me.GroupBox4.Controls.Add(Me.Label142)
        Me.GroupBox4.Controls.Add(Me.Label141)
        Me.GroupBox4.Controls.Add(Me.PaySizeFromTrafficMax)
        Me.GroupBox4.Controls.Add(Me.PaySizeFromTrafficMin)
        Me.GroupBox4.Controls.Add(Me.Label143)
        Me.GroupBox4.Controls.Add(Me.Label140)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.TabStop = False
        Me.ToolTip1.SetToolTip(Me.GroupBox4, resources.GetString("GroupBox4.ToolTip"))
        '
        'Label139
        '
        resources.ApplyResources(Me.Label139, "Label139")
        Me.Label139.Name = "Label139"
        Me.ToolTip1.SetToolTip(Me.Label139, resources.GetString("Label139.ToolTip"))
        '
        'Label145
        '
        resources.ApplyResources(Me.Label145, "Label145")
        Me.Label145.Name = "Label145"
        Me.ToolTip1.SetToolTip(Me.Label145, resources.GetString("Label145.ToolTip"))
        '
        'Label128
        '
        resources.ApplyResources(Me.Label128, "Label128")
        Me.Label128.Name = "Label128"
        Me.ToolTip1.SetToolTip(Me.Label128, resources.GetString("Label128.ToolTip"))
        '
        'PaySizeFromTrafficField
        '
        resources.ApplyResources(Me.PaySizeFromTrafficField, "PaySizeFromTrafficField")
        Me.PaySizeFromTrafficField.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PaySizeFromTrafficField.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.PaySizeFromTrafficField.FormattingEnabled = True
        Me.PaySizeFromTrafficField.Items.AddRange(New Object() {resources.GetString("PaySizeFromTrafficField.Items"), resources.GetString("PaySizeFromTrafficField.Items1"), resources.GetString("PaySizeFromTrafficField.Items2")})
        Me.PaySizeFromTrafficField.Name = "PaySizeFromTrafficField"
        Me.ToolTip1.SetToolTip(Me.PaySizeFromTrafficField, resources.GetString("PaySizeFromTrafficField.ToolTip"))
        '
        'Label144
        '
        resources.ApplyResources(Me.Label144, "Label144")
        Me.Label144.Name = "Label144"
        Me.ToolTip1.SetToolTip(Me.Label144, resources.GetString("Label144.ToolTip"))
        '
        'Label129
        '
        resources.ApplyResources(Me.Label129, "Label129")
        Me.Label129.Name = "Label129"
        Me.ToolTip1.SetToolTip(Me.Label129, resources.GetString("Label129.ToolTip"))
        '
        'PaySizeFromTrafficType
        '
        resources.ApplyResources(Me.PaySizeFromTrafficType, "PaySizeFromTrafficType")
        Me.PaySizeFromTrafficType.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PaySizeFromTrafficType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.PaySizeFromTrafficType.FormattingEnabled = True
        Me.PaySizeFromTrafficType.Items.AddRange(New Object() {resources.GetString("PaySizeFromTrafficType.Items"), resources.GetString("PaySizeFromTrafficType.Items1"), resources.GetString("PaySizeFromTrafficType.Items2")})
        Me.PaySizeFromTrafficType.Name = "PaySizeFromTrafficType"
        Me.ToolTip1.SetToolTip(Me.PaySizeFromTrafficType, resources.GetString("PaySizeFromTrafficType.ToolTip"))
        '
        'Label130
        '
        resources.ApplyResources(Me.Label130, "Label130")
        Me.Label130.Name = "Label130"
        Me.ToolTip1.SetToolTip(Me.Label130, resources.GetString("Label130.ToolTip"))
        '
        'Label142
        '
        resources.ApplyResources(Me.Label142, "Label142")
        Me.Label142.Name = "Label142"
        Me.ToolTip1.SetToolTip(Me.Label142, resources.GetString("Label142.ToolTip"))
        '
        'Label141
        '
        resources.ApplyResources(Me.Label141, "Label141")
        Me.Label141.Name = "Label141"
        Me.ToolTip1.SetToolTip(Me.Label141, resources.GetString("Label141.ToolTip"))
        '
        'Label143
        '
        resources.ApplyResources(Me.Label143, "Label143")
        Me.Label143.Name = "Label143"
        Me.ToolTip1.SetToolTip(Me.Label143, resources.GetString("Label143.ToolTip"))
        '
        'Label140
        '
        resources.ApplyResources(Me.Label140, "Label140")
        Me.Label140.Name = "Label140"
        Me.ToolTip1.SetToolTip(Me.Label140, resources.GetString("Label140.ToolTip"))
        '
        'Panel2
        '
        resources.ApplyResources(Me.Panel2, "Panel2")
        Me.Panel2.Controls.Add(Me.PayBeforeTariff)
        Me.Panel2.Controls.Add(Me.PartPayPanel)
        Me.Panel2.Controls.Add(Me.PayIfUserBlocked)
        Me.Panel2.Controls.Add(Me.Label137)
        Me.Panel2.Controls.Add(Me.PaySizeFromTraffic)
        Me.Panel2.Controls.Add(Me.DisableAfterPeriod)
        Me.Panel2.Controls.Add(Me.AutoRecalculate)
        Me.Panel2.Controls.Add(Me.Label31)
        Me.Panel2.Controls.Add(Me.Label98)
        Me.Panel2.Controls.Add(Me.Label99)
        Me.Panel2.Controls.Add(Me.FeeAfterNpays)
        Me.Panel2.Controls.Add(Me.PayIfClientStoped)
        Me.Panel2.Controls.Add(Me.PartFee)
        Me.Panel2.Controls.Add(Me.PaysLimit)
        Me.Panel2.Controls.Add(Me.Label51)
        Me.Panel2.Controls.Add(Me.Label39)
        Me.Panel2.Controls.Add(Me.Label42)
        Me.Panel2.Controls.Add(Me.ChangeServiceTerms)
        Me.Panel2.Name = "Panel2"
        Me.ToolTip1.SetToolTip(Me.Panel2, resources.GetString("Panel2.ToolTip"))
        '
        'PartPayPanel
        '
        resources.ApplyResources(Me.PartPayPanel, "PartPayPanel")
        Me.PartPayPanel.Controls.Add(Me.PartPayAfterDays)
        Me.PartPayPanel.Controls.Add(Me.PartPayType2)
        Me.PartPayPanel.Controls.Add(Me.PartPayType1)
        Me.PartPayPanel.Name = "PartPayPanel"
        Me.PartPayPanel.TabStop = False
        Me.ToolTip1.SetToolTip(Me.PartPayPanel, resources.GetString("PartPayPanel.ToolTip"))
        '
        'PartPayType1
        '
        resources.ApplyResources(Me.PartPayType1, "PartPayType1")
        Me.PartPayType1.Checked = True
        Me.PartPayType1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PartPayType1.Name = "PartPayType1"
        Me.PartPayType1.TabStop = True
        Me.ToolTip1.SetToolTip(Me.PartPayType1, resources.GetString("PartPayType1.ToolTip"))
        Me.PartPayType1.UseVisualStyleBackColor = True
        '
        'PayIfUserBlocked
        '
        resources.ApplyResources(Me.PayIfUserBlocked, "PayIfUserBlocked")
        Me.PayIfUserBlocked.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PayIfUserBlocked.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
    End Sub
End Class
