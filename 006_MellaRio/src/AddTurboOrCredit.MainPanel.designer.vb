Partial Class AddTurboOrCredit
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponentPart4()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AddTurboOrCredit))
        Me.Label69.ForeColor = System.Drawing.Color.Black
        Me.Label69.Name = "Label69"
        Me.ToolTip1.SetToolTip(Me.Label69, resources.GetString("Label69.ToolTip"))
        resources.ApplyResources(Me.MainPanel, "MainPanel")
        Me.MainPanel.Controls.Add(Me.LanguageButton)
        Me.MainPanel.Controls.Add(Me.Label127)
        Me.MainPanel.Controls.Add(Me.NameLNG_FRM)
        Me.MainPanel.Controls.Add(Me.Label6)
        Me.MainPanel.Controls.Add(Me.TypeText)
        Me.MainPanel.Controls.Add(Me.NameText)
        Me.MainPanel.Controls.Add(Me.Label1)
        Me.MainPanel.Name = "MainPanel"
        Me.ToolTip1.SetToolTip(Me.MainPanel, resources.GetString("MainPanel.ToolTip"))
        resources.ApplyResources(Me.Label127, "Label127")
        Me.Label127.Name = "Label127"
        Me.ToolTip1.SetToolTip(Me.Label127, resources.GetString("Label127.ToolTip"))
        resources.ApplyResources(Me.FriendlyAccessPanel, "FriendlyAccessPanel")
        Me.FriendlyAccessPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.FriendlyAccessPanel.Controls.Add(Me.TelnetBox6)
        Me.FriendlyAccessPanel.Controls.Add(Me.UseTelnet6)
        Me.FriendlyAccessPanel.Controls.Add(Me.UseScript6)
        Me.FriendlyAccessPanel.Controls.Add(Me.ScriptBox6)
        Me.FriendlyAccessPanel.Controls.Add(Me.UseFriendlyInformer)
        Me.FriendlyAccessPanel.Controls.Add(Me.FriendlyAccessLength)
        Me.FriendlyAccessPanel.Controls.Add(Me.Label120)
        Me.FriendlyAccessPanel.Controls.Add(Me.FriendlyAccessMaxStartCount)
        Me.FriendlyAccessPanel.Controls.Add(Me.Label121)
        Me.FriendlyAccessPanel.Controls.Add(Me.Label122)
        Me.FriendlyAccessPanel.Controls.Add(Me.Label133)
        Me.FriendlyAccessPanel.Controls.Add(Me.FriendlyList)
        Me.FriendlyAccessPanel.Controls.Add(Me.CreditSpeedType)
        Me.FriendlyAccessPanel.Controls.Add(Me.FriendlySpeedProz)
        Me.FriendlyAccessPanel.Controls.Add(Me.Label132)
        Me.FriendlyAccessPanel.Controls.Add(Me.Comment6)
        Me.FriendlyAccessPanel.Controls.Add(Me.Label126)
        Me.FriendlyAccessPanel.Controls.Add(Me.FriendlyAccessOnOff)
        Me.FriendlyAccessPanel.Name = "FriendlyAccessPanel"
        Me.ToolTip1.SetToolTip(Me.FriendlyAccessPanel, resources.GetString("FriendlyAccessPanel.ToolTip"))
        resources.ApplyResources(Me.TelnetBox6, "TelnetBox6")
        Me.TelnetBox6.Controls.Add(Me.Label148)
        Me.TelnetBox6.Controls.Add(Me.OffCommands6)
        Me.TelnetBox6.Controls.Add(Me.Label149)
        Me.TelnetBox6.Controls.Add(Me.OnCommands6)
        Me.TelnetBox6.Controls.Add(Me.Label150)
        Me.TelnetBox6.Controls.Add(Me.Button16)
        Me.TelnetBox6.Controls.Add(Me.TelnetConnectionsList6)
        Me.TelnetBox6.Controls.Add(Me.Label151)
        Me.TelnetBox6.Controls.Add(Me.Label152)
        Me.TelnetBox6.Name = "TelnetBox6"
        Me.TelnetBox6.TabStop = False
        Me.ToolTip1.SetToolTip(Me.TelnetBox6, resources.GetString("TelnetBox6.ToolTip"))
        resources.ApplyResources(Me.Label148, "Label148")
        Me.Label148.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Label148.ForeColor = System.Drawing.Color.Blue
        Me.Label148.Name = "Label148"
        Me.ToolTip1.SetToolTip(Me.Label148, resources.GetString("Label148.ToolTip"))
        resources.ApplyResources(Me.OffCommands6, "OffCommands6")
        Me.OffCommands6.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.OffCommands6.Name = "OffCommands6"
        Me.ToolTip1.SetToolTip(Me.OffCommands6, resources.GetString("OffCommands6.ToolTip"))
        resources.ApplyResources(Me.Label149, "Label149")
        Me.Label149.Name = "Label149"
        Me.ToolTip1.SetToolTip(Me.Label149, resources.GetString("Label149.ToolTip"))
        resources.ApplyResources(Me.OnCommands6, "OnCommands6")
        Me.OnCommands6.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.OnCommands6.Name = "OnCommands6"
        Me.ToolTip1.SetToolTip(Me.OnCommands6, resources.GetString("OnCommands6.ToolTip"))
        resources.ApplyResources(Me.Label150, "Label150")
        Me.Label150.Name = "Label150"
        Me.ToolTip1.SetToolTip(Me.Label150, resources.GetString("Label150.ToolTip"))
        resources.ApplyResources(Me.TelnetConnectionsList6, "TelnetConnectionsList6")
        Me.TelnetConnectionsList6.Cursor = System.Windows.Forms.Cursors.Hand
        Me.TelnetConnectionsList6.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TelnetConnectionsList6.FormattingEnabled = True
        Me.TelnetConnectionsList6.Items.AddRange(New Object() {resources.GetString("TelnetConnectionsList6.Items"), resources.GetString("TelnetConnectionsList6.Items1")})
        Me.TelnetConnectionsList6.Name = "TelnetConnectionsList6"
        Me.ToolTip1.SetToolTip(Me.TelnetConnectionsList6, resources.GetString("TelnetConnectionsList6.ToolTip"))
        resources.ApplyResources(Me.Label151, "Label151")
        Me.Label151.Name = "Label151"
        Me.ToolTip1.SetToolTip(Me.Label151, resources.GetString("Label151.ToolTip"))
        resources.ApplyResources(Me.Label152, "Label152")
        Me.Label152.Name = "Label152"
        Me.ToolTip1.SetToolTip(Me.Label152, resources.GetString("Label152.ToolTip"))
        resources.ApplyResources(Me.UseTelnet6, "UseTelnet6")
        Me.UseTelnet6.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseTelnet6.Name = "UseTelnet6"
        Me.ToolTip1.SetToolTip(Me.UseTelnet6, resources.GetString("UseTelnet6.ToolTip"))
        Me.UseTelnet6.UseVisualStyleBackColor = True
        resources.ApplyResources(Me.UseScript6, "UseScript6")
        Me.UseScript6.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseScript6.Name = "UseScript6"
        Me.ToolTip1.SetToolTip(Me.UseScript6, resources.GetString("UseScript6.ToolTip"))
        Me.UseScript6.UseVisualStyleBackColor = True
        resources.ApplyResources(Me.ScriptBox6, "ScriptBox6")
        Me.ScriptBox6.Controls.Add(Me.Label153)
        Me.ScriptBox6.Controls.Add(Me.Label154)
        Me.ScriptBox6.Controls.Add(Me.ScriptsList6_2)
        Me.ScriptBox6.Controls.Add(Me.Label155)
        Me.ScriptBox6.Controls.Add(Me.Button17)
        Me.ScriptBox6.Controls.Add(Me.ScriptsList6_1)
        Me.ScriptBox6.Controls.Add(Me.Label156)
        Me.ScriptBox6.Name = "ScriptBox6"
        Me.ScriptBox6.TabStop = False
        Me.ToolTip1.SetToolTip(Me.ScriptBox6, resources.GetString("ScriptBox6.ToolTip"))
        resources.ApplyResources(Me.Label153, "Label153")
        Me.Label153.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Label153.ForeColor = System.Drawing.Color.Blue
        Me.Label153.Name = "Label153"
        Me.ToolTip1.SetToolTip(Me.Label153, resources.GetString("Label153.ToolTip"))
        resources.ApplyResources(Me.Label154, "Label154")
        Me.Label154.Name = "Label154"
        Me.ToolTip1.SetToolTip(Me.Label154, resources.GetString("Label154.ToolTip"))
        resources.ApplyResources(Me.ScriptsList6_2, "ScriptsList6_2")
        Me.ScriptsList6_2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ScriptsList6_2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ScriptsList6_2.FormattingEnabled = True
        Me.ScriptsList6_2.Name = "ScriptsList6_2"
        Me.ToolTip1.SetToolTip(Me.ScriptsList6_2, resources.GetString("ScriptsList6_2.ToolTip"))
        resources.ApplyResources(Me.Label155, "Label155")
        Me.Label155.Name = "Label155"
        Me.ToolTip1.SetToolTip(Me.Label155, resources.GetString("Label155.ToolTip"))
        resources.ApplyResources(Me.Button17, "Button17")
        Me.Button17.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button17.Image = My.Resources.Resources.edit_add_12
        Me.Button17.Name = "Button17"
        Me.ToolTip1.SetToolTip(Me.Button17, resources.GetString("Button17.ToolTip"))
        Me.Button17.UseVisualStyleBackColor = True
        resources.ApplyResources(Me.ScriptsList6_1, "ScriptsList6_1")
        Me.ScriptsList6_1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ScriptsList6_1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ScriptsList6_1.FormattingEnabled = True
        Me.ScriptsList6_1.Name = "ScriptsList6_1"
        Me.ToolTip1.SetToolTip(Me.ScriptsList6_1, resources.GetString("ScriptsList6_1.ToolTip"))
        resources.ApplyResources(Me.Label156, "Label156")
        Me.Label156.Name = "Label156"
        Me.ToolTip1.SetToolTip(Me.Label156, resources.GetString("Label156.ToolTip"))
        Me.FriendlyAccessLength.AcceptsTab = True
        resources.ApplyResources(Me.FriendlyAccessLength, "FriendlyAccessLength")
        Me.FriendlyAccessLength.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.FriendlyAccessLength.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.FriendlyAccessLength.Name = "FriendlyAccessLength"
        Me.ToolTip1.SetToolTip(Me.FriendlyAccessLength, resources.GetString("FriendlyAccessLength.ToolTip"))
        resources.ApplyResources(Me.Label120, "Label120")
        Me.Label120.Name = "Label120"
        Me.ToolTip1.SetToolTip(Me.Label120, resources.GetString("Label120.ToolTip"))
        resources.ApplyResources(Me.Label121, "Label121")
        Me.Label121.Name = "Label121"
        Me.ToolTip1.SetToolTip(Me.Label121, resources.GetString("Label121.ToolTip"))
        resources.ApplyResources(Me.Label122, "Label122")
        Me.Label122.Name = "Label122"
        Me.ToolTip1.SetToolTip(Me.Label122, resources.GetString("Label122.ToolTip"))
        resources.ApplyResources(Me.Label133, "Label133")
        Me.Label133.Name = "Label133"
        Me.ToolTip1.SetToolTip(Me.Label133, resources.GetString("Label133.ToolTip"))
        resources.ApplyResources(Me.CreditSpeedType, "CreditSpeedType")
        Me.CreditSpeedType.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CreditSpeedType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CreditSpeedType.FormattingEnabled = True
        Me.CreditSpeedType.Items.AddRange(New Object() {resources.GetString("CreditSpeedType.Items"), resources.GetString("CreditSpeedType.Items1")})
        Me.CreditSpeedType.Name = "CreditSpeedType"
        Me.ToolTip1.SetToolTip(Me.CreditSpeedType, resources.GetString("CreditSpeedType.ToolTip"))
        resources.ApplyResources(Me.Label132, "Label132")
        Me.Label132.Name = "Label132"
        Me.ToolTip1.SetToolTip(Me.Label132, resources.GetString("Label132.ToolTip"))
        Me.Comment6.AcceptsTab = True
        resources.ApplyResources(Me.Comment6, "Comment6")
        Me.Comment6.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Comment6.Name = "Comment6"
        Me.ToolTip1.SetToolTip(Me.Comment6, resources.GetString("Comment6.ToolTip"))
        resources.ApplyResources(Me.Label126, "Label126")
        Me.Label126.Name = "Label126"
        Me.ToolTip1.SetToolTip(Me.Label126, resources.GetString("Label126.ToolTip"))
        resources.ApplyResources(Me.FriendlyAccessOnOff, "FriendlyAccessOnOff")
        Me.FriendlyAccessOnOff.Checked = True
        Me.FriendlyAccessOnOff.CheckState = System.Windows.Forms.CheckState.Checked
        Me.FriendlyAccessOnOff.Cursor = System.Windows.Forms.Cursors.Hand
        Me.FriendlyAccessOnOff.Name = "FriendlyAccessOnOff"
        Me.ToolTip1.SetToolTip(Me.FriendlyAccessOnOff, resources.GetString("FriendlyAccessOnOff.ToolTip"))
        Me.FriendlyAccessOnOff.UseVisualStyleBackColor = True
        resources.ApplyResources(Me.Label119, "Label119")
        Me.Label119.ForeColor = System.Drawing.Color.Black
        Me.Label119.Name = "Label119"
        Me.ToolTip1.SetToolTip(Me.Label119, resources.GetString("Label119.ToolTip"))
        resources.ApplyResources(Me.AdsCost, "AdsCost")
        Me.AdsCost.BackColor = System.Drawing.SystemColors.Window
        Me.AdsCost.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.AdsCost.CharacterCasing = System.Windows.Forms.CharacterCasing.Lower
        Me.AdsCost.ForeColor = System.Drawing.Color.Black
        Me.AdsCost.Name = "AdsCost"
        Me.ToolTip1.SetToolTip(Me.AdsCost, resources.GetString("AdsCost.ToolTip"))
        resources.ApplyResources(Me.AdsOnOff, "AdsOnOff")
        Me.AdsOnOff.Checked = True
        Me.AdsOnOff.CheckState = System.Windows.Forms.CheckState.Checked
        Me.AdsOnOff.Cursor = System.Windows.Forms.Cursors.Hand
        Me.AdsOnOff.Name = "AdsOnOff"
        Me.ToolTip1.SetToolTip(Me.AdsOnOff, resources.GetString("AdsOnOff.ToolTip"))
        Me.AdsOnOff.UseVisualStyleBackColor = True
        resources.ApplyResources(Me.Label118, "Label118")
        Me.Label118.Name = "Label118"
        Me.ToolTip1.SetToolTip(Me.Label118, resources.GetString("Label118.ToolTip"))
        resources.ApplyResources(Me.AdsStartCost, "AdsStartCost")
        Me.AdsStartCost.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.AdsStartCost.Name = "AdsStartCost"
        Me.ToolTip1.SetToolTip(Me.AdsStartCost, resources.GetString("AdsStartCost.ToolTip"))
        resources.ApplyResources(Me.Label117, "Label117")
        Me.Label117.Name = "Label117"
        Me.ToolTip1.SetToolTip(Me.Label117, resources.GetString("Label117.ToolTip"))
        resources.ApplyResources(Me.PayAfterDay5, "PayAfterDay5")
        Me.PayAfterDay5.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PayAfterDay5.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.PayAfterDay5.FormattingEnabled = True
        Me.PayAfterDay5.Items.AddRange(New Object() {resources.GetString("PayAfterDay5.Items"), resources.GetString("PayAfterDay5.Items1"), resources.GetString("PayAfterDay5.Items2"), resources.GetString("PayAfterDay5.Items3"), resources.GetString("PayAfterDay5.Items4"), resources.GetString("PayAfterDay5.Items5")})
        Me.PayAfterDay5.Name = "PayAfterDay5"
        Me.ToolTip1.SetToolTip(Me.PayAfterDay5, resources.GetString("PayAfterDay5.ToolTip"))
        resources.ApplyResources(Me.Label116, "Label116")
        Me.Label116.Name = "Label116"
        Me.ToolTip1.SetToolTip(Me.Label116, resources.GetString("Label116.ToolTip"))
        resources.ApplyResources(Me.Panel13, "Panel13")
        Me.Panel13.Controls.Add(Me.DayOrMonth5)
        Me.Panel13.Controls.Add(Me.Label115)
        Me.Panel13.Name = "Panel13"
        Me.ToolTip1.SetToolTip(Me.Panel13, resources.GetString("Panel13.ToolTip"))
        resources.ApplyResources(Me.DayOrMonth5, "DayOrMonth5")
        Me.DayOrMonth5.Cursor = System.Windows.Forms.Cursors.Hand
        Me.DayOrMonth5.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DayOrMonth5.FormattingEnabled = True
        Me.DayOrMonth5.Items.AddRange(New Object() {resources.GetString("DayOrMonth5.Items"), resources.GetString("DayOrMonth5.Items1")})
        Me.DayOrMonth5.Name = "DayOrMonth5"
        Me.ToolTip1.SetToolTip(Me.DayOrMonth5, resources.GetString("DayOrMonth5.ToolTip"))
        resources.ApplyResources(Me.Label115, "Label115")
        Me.Label115.Name = "Label115"
        Me.ToolTip1.SetToolTip(Me.Label115, resources.GetString("Label115.ToolTip"))
        resources.ApplyResources(Me.Label114, "Label114")
        Me.Label114.Name = "Label114"
        Me.ToolTip1.SetToolTip(Me.Label114, resources.GetString("Label114.ToolTip"))
        Me.Comment5.AcceptsTab = True
        resources.ApplyResources(Me.Comment5, "Comment5")
        Me.Comment5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Comment5.Name = "Comment5"
        Me.ToolTip1.SetToolTip(Me.Comment5, resources.GetString("Comment5.ToolTip"))
        resources.ApplyResources(Me.Label113, "Label113")
        Me.Label113.Name = "Label113"
        Me.ToolTip1.SetToolTip(Me.Label113, resources.GetString("Label113.ToolTip"))
        resources.ApplyResources(Me.Panel12, "Panel12")
        Me.Panel12.Controls.Add(Me.Label111)
        Me.Panel12.Controls.Add(Me.ServiceFeeDate5)
        Me.Panel12.Controls.Add(Me.Label112)
        Me.Panel12.Name = "Panel12"
        Me.ToolTip1.SetToolTip(Me.Panel12, resources.GetString("Panel12.ToolTip"))
        resources.ApplyResources(Me.Label111, "Label111")
        Me.Label111.Name = "Label111"
        Me.ToolTip1.SetToolTip(Me.Label111, resources.GetString("Label111.ToolTip"))
        Me.ServiceFeeDate5.AcceptsTab = True
        resources.ApplyResources(Me.ServiceFeeDate5, "ServiceFeeDate5")
        Me.ServiceFeeDate5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ServiceFeeDate5.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.ServiceFeeDate5.Name = "ServiceFeeDate5"
        Me.ToolTip1.SetToolTip(Me.ServiceFeeDate5, resources.GetString("ServiceFeeDate5.ToolTip"))
        resources.ApplyResources(Me.Label112, "Label112")
        Me.Label112.Name = "Label112"
        Me.ToolTip1.SetToolTip(Me.Label112, resources.GetString("Label112.ToolTip"))
        resources.ApplyResources(Me.PayTime5, "PayTime5")
        Me.PayTime5.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PayTime5.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.PayTime5.FormattingEnabled = True
        Me.PayTime5.Items.AddRange(New Object() {resources.GetString("PayTime5.Items"), resources.GetString("PayTime5.Items1")})
        Me.PayTime5.Name = "PayTime5"
        Me.ToolTip1.SetToolTip(Me.PayTime5, resources.GetString("PayTime5.ToolTip"))
        resources.ApplyResources(Me.Label110, "Label110")
        Me.Label110.Name = "Label110"
        Me.ToolTip1.SetToolTip(Me.Label110, resources.GetString("Label110.ToolTip"))
        resources.ApplyResources(Me.PartFee5, "PartFee5")
        Me.PartFee5.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PartFee5.Name = "PartFee5"
        Me.ToolTip1.SetToolTip(Me.PartFee5, resources.GetString("PartFee5.ToolTip"))
        Me.PartFee5.UseVisualStyleBackColor = True
        resources.ApplyResources(Me.AutoRecalculate5, "AutoRecalculate5")
        Me.AutoRecalculate5.Cursor = System.Windows.Forms.Cursors.Hand
        Me.AutoRecalculate5.Name = "AutoRecalculate5"
        Me.ToolTip1.SetToolTip(Me.AutoRecalculate5, resources.GetString("AutoRecalculate5.ToolTip"))
        Me.AutoRecalculate5.UseVisualStyleBackColor = True
        resources.ApplyResources(Me.PayIfClientStoped5, "PayIfClientStoped5")
        Me.PayIfClientStoped5.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PayIfClientStoped5.Name = "PayIfClientStoped5"
        Me.ToolTip1.SetToolTip(Me.PayIfClientStoped5, resources.GetString("PayIfClientStoped5.ToolTip"))
        Me.PayIfClientStoped5.UseVisualStyleBackColor = True
        resources.ApplyResources(Me.Label109, "Label109")
        Me.Label109.Name = "Label109"
        Me.ToolTip1.SetToolTip(Me.Label109, resources.GetString("Label109.ToolTip"))
        resources.ApplyResources(Me.AdsStopCost, "AdsStopCost")
        Me.AdsStopCost.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.AdsStopCost.Name = "AdsStopCost"
        Me.ToolTip1.SetToolTip(Me.AdsStopCost, resources.GetString("AdsStopCost.ToolTip"))
        resources.ApplyResources(Me.Label108, "Label108")
        Me.Label108.Name = "Label108"
        Me.ToolTip1.SetToolTip(Me.Label108, resources.GetString("Label108.ToolTip"))
        resources.ApplyResources(Me.Ads_CanOnlyDisable, "Ads_CanOnlyDisable")
        Me.Ads_CanOnlyDisable.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Ads_CanOnlyDisable.Name = "Ads_CanOnlyDisable"
        Me.ToolTip1.SetToolTip(Me.Ads_CanOnlyDisable, resources.GetString("Ads_CanOnlyDisable.ToolTip"))
        Me.Ads_CanOnlyDisable.UseVisualStyleBackColor = True
        resources.ApplyResources(Me.AdsTarifs4, "AdsTarifs4")
        Me.AdsTarifs4.Cursor = System.Windows.Forms.Cursors.Hand
        Me.AdsTarifs4.Image = My.Resources.Resources.templates_7276
        Me.AdsTarifs4.Name = "AdsTarifs4"
        Me.ToolTip1.SetToolTip(Me.AdsTarifs4, resources.GetString("AdsTarifs4.ToolTip"))
        Me.AdsTarifs4.UseVisualStyleBackColor = True
        resources.ApplyResources(Me.Button15, "Button15")
        Me.Button15.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button15.Image = My.Resources.Resources.NoWay16
        Me.Button15.Name = "Button15"
        Me.ToolTip1.SetToolTip(Me.Button15, resources.GetString("Button15.ToolTip"))
        Me.Button15.UseVisualStyleBackColor = True
        resources.ApplyResources(Me.Ads_DisableIfNoMoney, "Ads_DisableIfNoMoney")
        Me.Ads_DisableIfNoMoney.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Ads_DisableIfNoMoney.Name = "Ads_DisableIfNoMoney"
        Me.ToolTip1.SetToolTip(Me.Ads_DisableIfNoMoney, resources.GetString("Ads_DisableIfNoMoney.ToolTip"))
        Me.Ads_DisableIfNoMoney.UseVisualStyleBackColor = True
        resources.ApplyResources(Me.Button13, "Button13")
        Me.Button13.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button13.Name = "Button13"
        Me.Button13.Tag = "Service '{0}' has been suspended! Fund your account with #PAYSIZE# #CASHNAME#."
        Me.ToolTip1.SetToolTip(Me.Button13, resources.GetString("Button13.ToolTip"))
        Me.Button13.UseVisualStyleBackColor = True
        resources.ApplyResources(Me.AdsPanel, "AdsPanel")
        Me.AdsPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.AdsPanel.Controls.Add(Me.Button13)
        Me.AdsPanel.Controls.Add(Me.SMSafterStop6)
        Me.AdsPanel.Controls.Add(Me.Ads_DisableIfNoMoney)
        Me.AdsPanel.Controls.Add(Me.Button15)
        Me.AdsPanel.Controls.Add(Me.AdsTarifs4)
        Me.AdsPanel.Controls.Add(Me.Ads_CanOnlyDisable)
        Me.AdsPanel.Controls.Add(Me.Label108)
        Me.AdsPanel.Controls.Add(Me.AdsStopCost)
        Me.AdsPanel.Controls.Add(Me.Label109)
        Me.AdsPanel.Controls.Add(Me.PayIfClientStoped5)
        Me.AdsPanel.Controls.Add(Me.AutoRecalculate5)
        Me.AdsPanel.Controls.Add(Me.PartFee5)
        Me.AdsPanel.Controls.Add(Me.Label110)
        Me.AdsPanel.Controls.Add(Me.PayTime5)
        Me.AdsPanel.Controls.Add(Me.Panel12)
        Me.AdsPanel.Controls.Add(Me.Label113)
        Me.AdsPanel.Controls.Add(Me.Comment5)
        Me.AdsPanel.Controls.Add(Me.Label114)
        Me.AdsPanel.Controls.Add(Me.Panel13)
        Me.AdsPanel.Controls.Add(Me.Label116)
        Me.AdsPanel.Controls.Add(Me.PayAfterDay5)
        Me.AdsPanel.Controls.Add(Me.Label117)
        Me.AdsPanel.Controls.Add(Me.AdsStartCost)
        Me.AdsPanel.Controls.Add(Me.Label118)
        Me.AdsPanel.Controls.Add(Me.AdsOnOff)
        Me.AdsPanel.Controls.Add(Me.AdsCost)
        Me.AdsPanel.Controls.Add(Me.Label119)
        Me.AdsPanel.Name = "AdsPanel"
        Me.ToolTip1.SetToolTip(Me.AdsPanel, resources.GetString("AdsPanel.ToolTip"))
        resources.ApplyResources(Me.LanguageContext, "LanguageContext")
        Me.LanguageContext.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.РусскийToolStripMenuItem, Me.EnglishToolStripMenuItem, Me.УкраїнськаToolStripMenuItem, Me.ҚазақToolStripMenuItem, Me.OzbekToolStripMenuItem, Me.ΕλληνικήToolStripMenuItem, Me.RomânăToolStripMenuItem, Me.ՀայոցToolStripMenuItem, Me.ToolStripSeparator2, Me.AllLanguagesOneText})
        Me.LanguageContext.Name = "LanguageContext"
        Me.ToolTip1.SetToolTip(Me.LanguageContext, resources.GetString("LanguageContext.ToolTip"))
        resources.ApplyResources(Me.РусскийToolStripMenuItem, "РусскийToolStripMenuItem")
        Me.РусскийToolStripMenuItem.Image = My.Resources.Resources.rus_s
        Me.РусскийToolStripMenuItem.Name = "РусскийToolStripMenuItem"
        resources.ApplyResources(Me.EnglishToolStripMenuItem, "EnglishToolStripMenuItem")
        Me.EnglishToolStripMenuItem.Image = My.Resources.Resources.eng_s
        Me.EnglishToolStripMenuItem.Name = "EnglishToolStripMenuItem"
        resources.ApplyResources(Me.УкраїнськаToolStripMenuItem, "УкраїнськаToolStripMenuItem")
        Me.УкраїнськаToolStripMenuItem.Image = My.Resources.Resources.ukr_s
        Me.УкраїнськаToolStripMenuItem.Name = "УкраїнськаToolStripMenuItem"
        resources.ApplyResources(Me.ҚазақToolStripMenuItem, "ҚазақToolStripMenuItem")
        Me.ҚазақToolStripMenuItem.Image = My.Resources.Resources.kaz_s2
        Me.ҚазақToolStripMenuItem.Name = "ҚазақToolStripMenuItem"
        resources.ApplyResources(Me.OzbekToolStripMenuItem, "OzbekToolStripMenuItem")
        Me.OzbekToolStripMenuItem.Image = My.Resources.Resources.uz_s2
        Me.OzbekToolStripMenuItem.Name = "OzbekToolStripMenuItem"
        resources.ApplyResources(Me.ΕλληνικήToolStripMenuItem, "ΕλληνικήToolStripMenuItem")
        Me.ΕλληνικήToolStripMenuItem.Image = My.Resources.Resources.greek_s
        Me.ΕλληνικήToolStripMenuItem.Name = "ΕλληνικήToolStripMenuItem"
        resources.ApplyResources(Me.RomânăToolStripMenuItem, "RomânăToolStripMenuItem")
        Me.RomânăToolStripMenuItem.Image = My.Resources.Resources.rom_s
        Me.RomânăToolStripMenuItem.Name = "RomânăToolStripMenuItem"
        resources.ApplyResources(Me.ՀայոցToolStripMenuItem, "ՀայոցToolStripMenuItem")
        Me.ՀայոցToolStripMenuItem.Image = My.Resources.Resources.hay_s
        Me.ՀայոցToolStripMenuItem.Name = "ՀայոցToolStripMenuItem"
        resources.ApplyResources(Me.ToolStripSeparator2, "ToolStripSeparator2")
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        resources.ApplyResources(Me.AllLanguagesOneText, "AllLanguagesOneText")
        Me.AllLanguagesOneText.Name = "AllLanguagesOneText"
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.CButton
        Me.Controls.Add(Me.DelayedPayPanel)
        Me.Controls.Add(Me.EmailPanel)
        Me.Controls.Add(Me.AdsPanel)
        Me.Controls.Add(Me.SMSPanel)
        Me.Controls.Add(Me.FriendlyAccessPanel)
        Me.Controls.Add(Me.ServicePanel)
        Me.Controls.Add(Me.ReservingPanel)
        Me.Controls.Add(Me.MainPanel)
        Me.Controls.Add(Me.CButton)
        Me.Controls.Add(Me.OkButtonMain)
        Me.Controls.Add(Me.TurboPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AddTurboOrCredit"
        Me.ToolTip1.SetToolTip(Me, resources.GetString("$this.ToolTip"))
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
        Me.ServicePanel.ResumeLayout(False)
        Me.ServicePanel.PerformLayout()
        Me.Panel11.ResumeLayout(False)
        Me.Panel11.PerformLayout()
        Me.RADIUS_Box.ResumeLayout(False)
        Me.RADIUS_Box.PerformLayout()
        Me.ToolStrip4.ResumeLayout(False)
        Me.ToolStrip4.PerformLayout()
        Me.ContextMenuStrip3.ResumeLayout(False)
        Me.TelnetBox.ResumeLayout(False)
        Me.TelnetBox.PerformLayout()
        Me.ScriptBox.ResumeLayout(False)
        Me.ScriptBox.PerformLayout()
        Me.PoolsBox.ResumeLayout(False)
        Me.PoolsBox.PerformLayout()
        Me.Panel15.ResumeLayout(False)
        Me.Panel15.PerformLayout()
        Me.Panel14.ResumeLayout(False)
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        Me.PaySizeFromTrafficPanel.ResumeLayout(False)
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.PartPayPanel.ResumeLayout(False)
        Me.PartPayPanel.PerformLayout()
        Me.TV_Panel.ResumeLayout(False)
        Me.TV_Panel.PerformLayout()
        Me.Panel6.ResumeLayout(False)
        Me.Panel9.ResumeLayout(False)
        Me.Panel9.PerformLayout()
        Me.SelectDatePanel.ResumeLayout(False)
        Me.Panel10.ResumeLayout(False)
        Me.Panel10.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.ReservingPanel.ResumeLayout(False)
        Me.ReservingPanel.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.PoolsBox2.ResumeLayout(False)
        Me.PoolsBox2.PerformLayout()
        Me.TelnetBox5.ResumeLayout(False)
        Me.TelnetBox5.PerformLayout()
        Me.ScriptBox5.ResumeLayout(False)
        Me.ScriptBox5.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.SMSPanel.ResumeLayout(False)
        Me.SMSPanel.PerformLayout()
        Me.Panel5.ResumeLayout(False)
        Me.Panel5.PerformLayout()
        Me.Panel4.ResumeLayout(False)
        Me.Panel4.PerformLayout()
        Me.EmailPanel.ResumeLayout(False)
        Me.EmailPanel.PerformLayout()
        Me.Panel8.ResumeLayout(False)
        Me.Panel8.PerformLayout()
        Me.Panel7.ResumeLayout(False)
        Me.Panel7.PerformLayout()
        Me.MainPanel.ResumeLayout(False)
        Me.MainPanel.PerformLayout()
        Me.FriendlyAccessPanel.ResumeLayout(False)
        Me.FriendlyAccessPanel.PerformLayout()
        Me.TelnetBox6.ResumeLayout(False)
        Me.TelnetBox6.PerformLayout()
        Me.ScriptBox6.ResumeLayout(False)
        Me.ScriptBox6.PerformLayout()
        Me.Panel13.ResumeLayout(False)
        Me.Panel13.PerformLayout()
        Me.Panel12.ResumeLayout(False)
        Me.Panel12.PerformLayout()
        Me.AdsPanel.ResumeLayout(False)
        Me.AdsPanel.PerformLayout()
        Me.LanguageContext.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
