Partial Class AddTurboOrCredit
    Inherits System.Windows.Forms.Form

    'Примечание: следующая процедура является обязательной для конструктора форм Windows Forms
    'Для ее изменения используйте конструктор форм Windows Form. 
    'Не изменяйте ее в редакторе исходного кода.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponentPart3()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AddTurboOrCredit))
        Me.PayIfUserBlocked.FormattingEnabled = True
        Me.PayIfUserBlocked.Items.AddRange(New Object() {resources.GetString("PayIfUserBlocked.Items"), resources.GetString("PayIfUserBlocked.Items1"), resources.GetString("PayIfUserBlocked.Items2"), resources.GetString("PayIfUserBlocked.Items3"), resources.GetString("PayIfUserBlocked.Items4")})
        Me.PayIfUserBlocked.Name = "PayIfUserBlocked"
        Me.ToolTip1.SetToolTip(Me.PayIfUserBlocked, resources.GetString("PayIfUserBlocked.ToolTip"))
        resources.ApplyResources(Me.Label137, "Label137")
        Me.Label137.Name = "Label137"
        Me.ToolTip1.SetToolTip(Me.Label137, resources.GetString("Label137.ToolTip"))
        resources.ApplyResources(Me.PaySizeFromTraffic, "PaySizeFromTraffic")
        Me.PaySizeFromTraffic.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PaySizeFromTraffic.Name = "PaySizeFromTraffic"
        Me.ToolTip1.SetToolTip(Me.PaySizeFromTraffic, resources.GetString("PaySizeFromTraffic.ToolTip"))
        Me.PaySizeFromTraffic.UseVisualStyleBackColor = True
        resources.ApplyResources(Me.AutoRecalculate, "AutoRecalculate")
        Me.AutoRecalculate.Cursor = System.Windows.Forms.Cursors.Hand
        Me.AutoRecalculate.Name = "AutoRecalculate"
        Me.ToolTip1.SetToolTip(Me.AutoRecalculate, resources.GetString("AutoRecalculate.ToolTip"))
        Me.AutoRecalculate.UseVisualStyleBackColor = True
        resources.ApplyResources(Me.Label31, "Label31")
        Me.Label31.Name = "Label31"
        Me.ToolTip1.SetToolTip(Me.Label31, resources.GetString("Label31.ToolTip"))
        resources.ApplyResources(Me.Label98, "Label98")
        Me.Label98.Name = "Label98"
        Me.ToolTip1.SetToolTip(Me.Label98, resources.GetString("Label98.ToolTip"))
        resources.ApplyResources(Me.Label99, "Label99")
        Me.Label99.Name = "Label99"
        Me.ToolTip1.SetToolTip(Me.Label99, resources.GetString("Label99.ToolTip"))
        resources.ApplyResources(Me.PayIfClientStoped, "PayIfClientStoped")
        Me.PayIfClientStoped.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PayIfClientStoped.Name = "PayIfClientStoped"
        Me.ToolTip1.SetToolTip(Me.PayIfClientStoped, resources.GetString("PayIfClientStoped.ToolTip"))
        Me.PayIfClientStoped.UseVisualStyleBackColor = True
        resources.ApplyResources(Me.PartFee, "PartFee")
        Me.PartFee.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PartFee.Name = "PartFee"
        Me.ToolTip1.SetToolTip(Me.PartFee, resources.GetString("PartFee.ToolTip"))
        Me.PartFee.UseVisualStyleBackColor = True
        resources.ApplyResources(Me.Label51, "Label51")
        Me.Label51.Name = "Label51"
        Me.ToolTip1.SetToolTip(Me.Label51, resources.GetString("Label51.ToolTip"))
        resources.ApplyResources(Me.Label39, "Label39")
        Me.Label39.Name = "Label39"
        Me.ToolTip1.SetToolTip(Me.Label39, resources.GetString("Label39.ToolTip"))
        resources.ApplyResources(Me.Label42, "Label42")
        Me.Label42.Name = "Label42"
        Me.ToolTip1.SetToolTip(Me.Label42, resources.GetString("Label42.ToolTip"))
        resources.ApplyResources(Me.CurrencuName8, "CurrencuName8")
        Me.CurrencuName8.Name = "CurrencuName8"
        Me.ToolTip1.SetToolTip(Me.CurrencuName8, resources.GetString("CurrencuName8.ToolTip"))
        resources.ApplyResources(Me.StopCost, "StopCost")
        Me.StopCost.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.StopCost.Name = "StopCost"
        Me.ToolTip1.SetToolTip(Me.StopCost, resources.GetString("StopCost.ToolTip"))
        resources.ApplyResources(Me.Label47, "Label47")
        Me.Label47.Name = "Label47"
        Me.ToolTip1.SetToolTip(Me.Label47, resources.GetString("Label47.ToolTip"))
        resources.ApplyResources(Me.TV_Panel, "TV_Panel")
        Me.TV_Panel.Controls.Add(Me.NewGUID)
        Me.TV_Panel.Controls.Add(Me.Label35)
        Me.TV_Panel.Name = "TV_Panel"
        Me.ToolTip1.SetToolTip(Me.TV_Panel, resources.GetString("TV_Panel.ToolTip"))
        resources.ApplyResources(Me.Label28, "Label28")
        Me.Label28.Name = "Label28"
        Me.ToolTip1.SetToolTip(Me.Label28, resources.GetString("Label28.ToolTip"))
        resources.ApplyResources(Me.PayTime, "PayTime")
        Me.PayTime.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PayTime.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.PayTime.FormattingEnabled = True
        Me.PayTime.Items.AddRange(New Object() {resources.GetString("PayTime.Items"), resources.GetString("PayTime.Items1")})
        Me.PayTime.Name = "PayTime"
        Me.ToolTip1.SetToolTip(Me.PayTime, resources.GetString("PayTime.ToolTip"))
        resources.ApplyResources(Me.Panel6, "Panel6")
        Me.Panel6.Controls.Add(Me.Panel9)
        Me.Panel6.Controls.Add(Me.SelectDatePanel)
        Me.Panel6.Name = "Panel6"
        Me.ToolTip1.SetToolTip(Me.Panel6, resources.GetString("Panel6.ToolTip"))
        resources.ApplyResources(Me.Panel9, "Panel9")
        Me.Panel9.Controls.Add(Me.Label73)
        Me.Panel9.Controls.Add(Me.GetoutAfterPeriod2)
        Me.Panel9.Controls.Add(Me.Label100)
        Me.Panel9.Name = "Panel9"
        Me.ToolTip1.SetToolTip(Me.Panel9, resources.GetString("Panel9.ToolTip"))
        resources.ApplyResources(Me.Label73, "Label73")
        Me.Label73.Name = "Label73"
        Me.ToolTip1.SetToolTip(Me.Label73, resources.GetString("Label73.ToolTip"))
        resources.ApplyResources(Me.Label100, "Label100")
        Me.Label100.Name = "Label100"
        Me.ToolTip1.SetToolTip(Me.Label100, resources.GetString("Label100.ToolTip"))
        resources.ApplyResources(Me.SelectDatePanel, "SelectDatePanel")
        Me.SelectDatePanel.Controls.Add(Me.MonthCalendar1)
        Me.SelectDatePanel.Controls.Add(Me.Panel10)
        Me.SelectDatePanel.Name = "SelectDatePanel"
        Me.ToolTip1.SetToolTip(Me.SelectDatePanel, resources.GetString("SelectDatePanel.ToolTip"))
        resources.ApplyResources(Me.MonthCalendar1, "MonthCalendar1")
        Me.MonthCalendar1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.MonthCalendar1.MaxSelectionCount = 1
        Me.MonthCalendar1.Name = "MonthCalendar1"
        Me.MonthCalendar1.ShowTodayCircle = False
        Me.ToolTip1.SetToolTip(Me.MonthCalendar1, resources.GetString("MonthCalendar1.ToolTip"))
        resources.ApplyResources(Me.Panel10, "Panel10")
        Me.Panel10.Controls.Add(Me.MM)
        Me.Panel10.Controls.Add(Me.HH)
        Me.Panel10.Controls.Add(Me.Label101)
        Me.Panel10.Controls.Add(Me.Label102)
        Me.Panel10.Name = "Panel10"
        Me.ToolTip1.SetToolTip(Me.Panel10, resources.GetString("Panel10.ToolTip"))
        resources.ApplyResources(Me.MM, "MM")
        Me.MM.Cursor = System.Windows.Forms.Cursors.Hand
        Me.MM.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.MM.FormattingEnabled = True
        Me.MM.Items.AddRange(New Object() {resources.GetString("MM.Items"), resources.GetString("MM.Items1"), resources.GetString("MM.Items2"), resources.GetString("MM.Items3"), resources.GetString("MM.Items4"), resources.GetString("MM.Items5"), resources.GetString("MM.Items6"), resources.GetString("MM.Items7"), resources.GetString("MM.Items8"), resources.GetString("MM.Items9"), resources.GetString("MM.Items10"), resources.GetString("MM.Items11")})
        Me.MM.Name = "MM"
        Me.ToolTip1.SetToolTip(Me.MM, resources.GetString("MM.ToolTip"))
        resources.ApplyResources(Me.HH, "HH")
        Me.HH.Cursor = System.Windows.Forms.Cursors.Hand
        Me.HH.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.HH.FormattingEnabled = True
        Me.HH.Items.AddRange(New Object() {resources.GetString("HH.Items"), resources.GetString("HH.Items1"), resources.GetString("HH.Items2"), resources.GetString("HH.Items3"), resources.GetString("HH.Items4"), resources.GetString("HH.Items5"), resources.GetString("HH.Items6"), resources.GetString("HH.Items7"), resources.GetString("HH.Items8"), resources.GetString("HH.Items9"), resources.GetString("HH.Items10"), resources.GetString("HH.Items11"), resources.GetString("HH.Items12"), resources.GetString("HH.Items13"), resources.GetString("HH.Items14"), resources.GetString("HH.Items15"), resources.GetString("HH.Items16"), resources.GetString("HH.Items17"), resources.GetString("HH.Items18"), resources.GetString("HH.Items19"), resources.GetString("HH.Items20"), resources.GetString("HH.Items21"), resources.GetString("HH.Items22"), resources.GetString("HH.Items23")})
        Me.HH.Name = "HH"
        Me.ToolTip1.SetToolTip(Me.HH, resources.GetString("HH.ToolTip"))
        resources.ApplyResources(Me.Label101, "Label101")
        Me.Label101.Name = "Label101"
        Me.ToolTip1.SetToolTip(Me.Label101, resources.GetString("Label101.ToolTip"))
        resources.ApplyResources(Me.Label102, "Label102")
        Me.Label102.Name = "Label102"
        Me.ToolTip1.SetToolTip(Me.Label102, resources.GetString("Label102.ToolTip"))
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.Controls.Add(Me.Label55)
        Me.Panel1.Controls.Add(Me.ServiceFeeDate)
        Me.Panel1.Controls.Add(Me.Label56)
        Me.Panel1.Name = "Panel1"
        Me.ToolTip1.SetToolTip(Me.Panel1, resources.GetString("Panel1.ToolTip"))
        resources.ApplyResources(Me.Label55, "Label55")
        Me.Label55.Name = "Label55"
        Me.ToolTip1.SetToolTip(Me.Label55, resources.GetString("Label55.ToolTip"))
        Me.ServiceFeeDate.AcceptsTab = True
        resources.ApplyResources(Me.ServiceFeeDate, "ServiceFeeDate")
        Me.ServiceFeeDate.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ServiceFeeDate.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.ServiceFeeDate.Name = "ServiceFeeDate"
        Me.ToolTip1.SetToolTip(Me.ServiceFeeDate, resources.GetString("ServiceFeeDate.ToolTip"))
        resources.ApplyResources(Me.Label56, "Label56")
        Me.Label56.Name = "Label56"
        Me.ToolTip1.SetToolTip(Me.Label56, resources.GetString("Label56.ToolTip"))
        resources.ApplyResources(Me.Label13, "Label13")
        Me.Label13.Name = "Label13"
        Me.ToolTip1.SetToolTip(Me.Label13, resources.GetString("Label13.ToolTip"))
        resources.ApplyResources(Me.Panel3, "Panel3")
        Me.Panel3.Controls.Add(Me.OnetimePaymentType)
        Me.Panel3.Controls.Add(Me.DayOrMonth2)
        Me.Panel3.Controls.Add(Me.Label54)
        Me.Panel3.Name = "Panel3"
        Me.ToolTip1.SetToolTip(Me.Panel3, resources.GetString("Panel3.ToolTip"))
        resources.ApplyResources(Me.Label54, "Label54")
        Me.Label54.Name = "Label54"
        Me.ToolTip1.SetToolTip(Me.Label54, resources.GetString("Label54.ToolTip"))
        Me.Comment2.AcceptsTab = True
        resources.ApplyResources(Me.Comment2, "Comment2")
        Me.Comment2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Comment2.Name = "Comment2"
        Me.ToolTip1.SetToolTip(Me.Comment2, resources.GetString("Comment2.ToolTip"))
        resources.ApplyResources(Me.Label52, "Label52")
        Me.Label52.Name = "Label52"
        Me.ToolTip1.SetToolTip(Me.Label52, resources.GetString("Label52.ToolTip"))
        resources.ApplyResources(Me.CurrencuName6, "CurrencuName6")
        Me.CurrencuName6.Name = "CurrencuName6"
        Me.ToolTip1.SetToolTip(Me.CurrencuName6, resources.GetString("CurrencuName6.ToolTip"))
        resources.ApplyResources(Me.Label10, "Label10")
        Me.Label10.Name = "Label10"
        Me.ToolTip1.SetToolTip(Me.Label10, resources.GetString("Label10.ToolTip"))
        resources.ApplyResources(Me.OnOff, "OnOff")
        Me.OnOff.Checked = True
        Me.OnOff.CheckState = System.Windows.Forms.CheckState.Checked
        Me.OnOff.Cursor = System.Windows.Forms.Cursors.Hand
        Me.OnOff.Name = "OnOff"
        Me.OnOff.Tag = "0"
        Me.ToolTip1.SetToolTip(Me.OnOff, resources.GetString("OnOff.ToolTip"))
        Me.OnOff.UseVisualStyleBackColor = True
        resources.ApplyResources(Me.PayAfterDay, "PayAfterDay")
        Me.PayAfterDay.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PayAfterDay.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.PayAfterDay.FormattingEnabled = True
        Me.PayAfterDay.Items.AddRange(New Object() {resources.GetString("PayAfterDay.Items"), resources.GetString("PayAfterDay.Items1"), resources.GetString("PayAfterDay.Items2"), resources.GetString("PayAfterDay.Items3"), resources.GetString("PayAfterDay.Items4"), resources.GetString("PayAfterDay.Items5"), resources.GetString("PayAfterDay.Items6")})
        Me.PayAfterDay.Name = "PayAfterDay"
        Me.ToolTip1.SetToolTip(Me.PayAfterDay, resources.GetString("PayAfterDay.ToolTip"))
        resources.ApplyResources(Me.CurrencuName5, "CurrencuName5")
        Me.CurrencuName5.Name = "CurrencuName5"
        Me.ToolTip1.SetToolTip(Me.CurrencuName5, resources.GetString("CurrencuName5.ToolTip"))
        resources.ApplyResources(Me.PaySize, "PaySize")
        Me.PaySize.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PaySize.Name = "PaySize"
        Me.ToolTip1.SetToolTip(Me.PaySize, resources.GetString("PaySize.ToolTip"))
        resources.ApplyResources(Me.Label15, "Label15")
        Me.Label15.Name = "Label15"
        Me.ToolTip1.SetToolTip(Me.Label15, resources.GetString("Label15.ToolTip"))
        resources.ApplyResources(Me.Label16, "Label16")
        Me.Label16.Name = "Label16"
        Me.ToolTip1.SetToolTip(Me.Label16, resources.GetString("Label16.ToolTip"))
        resources.ApplyResources(Me.Label20, "Label20")
        Me.Label20.ForeColor = System.Drawing.Color.Black
        Me.Label20.Name = "Label20"
        Me.ToolTip1.SetToolTip(Me.Label20, resources.GetString("Label20.ToolTip"))
        resources.ApplyResources(Me.MinReservingDays, "MinReservingDays")
        Me.MinReservingDays.BackColor = System.Drawing.SystemColors.Window
        Me.MinReservingDays.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.MinReservingDays.CharacterCasing = System.Windows.Forms.CharacterCasing.Lower
        Me.MinReservingDays.ForeColor = System.Drawing.Color.Black
        Me.MinReservingDays.Name = "MinReservingDays"
        Me.ToolTip1.SetToolTip(Me.MinReservingDays, resources.GetString("MinReservingDays.ToolTip"))
        resources.ApplyResources(Me.Label21, "Label21")
        Me.Label21.Name = "Label21"
        Me.ToolTip1.SetToolTip(Me.Label21, resources.GetString("Label21.ToolTip"))
        resources.ApplyResources(Me.Label26, "Label26")
        Me.Label26.Name = "Label26"
        Me.ToolTip1.SetToolTip(Me.Label26, resources.GetString("Label26.ToolTip"))
        resources.ApplyResources(Me.CurrLBL, "CurrLBL")
        Me.CurrLBL.ForeColor = System.Drawing.Color.Black
        Me.CurrLBL.Name = "CurrLBL"
        Me.ToolTip1.SetToolTip(Me.CurrLBL, resources.GetString("CurrLBL.ToolTip"))
        resources.ApplyResources(Me.ReservingCost, "ReservingCost")
        Me.ReservingCost.BackColor = System.Drawing.SystemColors.Window
        Me.ReservingCost.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ReservingCost.CharacterCasing = System.Windows.Forms.CharacterCasing.Lower
        Me.ReservingCost.ForeColor = System.Drawing.Color.Black
        Me.ReservingCost.Name = "ReservingCost"
        Me.ToolTip1.SetToolTip(Me.ReservingCost, resources.GetString("ReservingCost.ToolTip"))
        resources.ApplyResources(Me.Label27, "Label27")
        Me.Label27.ForeColor = System.Drawing.Color.Black
        Me.Label27.Name = "Label27"
        Me.ToolTip1.SetToolTip(Me.Label27, resources.GetString("Label27.ToolTip"))
        resources.ApplyResources(Me.MaxReservingDays, "MaxReservingDays")
        Me.MaxReservingDays.BackColor = System.Drawing.SystemColors.Window
        Me.MaxReservingDays.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.MaxReservingDays.CharacterCasing = System.Windows.Forms.CharacterCasing.Lower
        Me.MaxReservingDays.ForeColor = System.Drawing.Color.Black
        Me.MaxReservingDays.Name = "MaxReservingDays"
        Me.ToolTip1.SetToolTip(Me.MaxReservingDays, resources.GetString("MaxReservingDays.ToolTip"))
        resources.ApplyResources(Me.ReservingPanel, "ReservingPanel")
        Me.ReservingPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ReservingPanel.Controls.Add(Me.Comment7)
        Me.ReservingPanel.Controls.Add(Me.Label136)
        Me.ReservingPanel.Controls.Add(Me.MaxStartsPerYear5)
        Me.ReservingPanel.Controls.Add(Me.Label41)
        Me.ReservingPanel.Controls.Add(Me.GroupBox3)
        Me.ReservingPanel.Controls.Add(Me.CurrLBL3)
        Me.ReservingPanel.Controls.Add(Me.PaySize2)
        Me.ReservingPanel.Controls.Add(Me.StartIfBlocked)
        Me.ReservingPanel.Controls.Add(Me.Label44)
        Me.ReservingPanel.Controls.Add(Me.PoolsBox2)
        Me.ReservingPanel.Controls.Add(Me.UsePools2)
        Me.ReservingPanel.Controls.Add(Me.TelnetBox5)
        Me.ReservingPanel.Controls.Add(Me.UseTelnet5)
        Me.ReservingPanel.Controls.Add(Me.UseScript5)
        Me.ReservingPanel.Controls.Add(Me.ScriptBox5)
        Me.ReservingPanel.Controls.Add(Me.ReservingOnOff)
        Me.ReservingPanel.Controls.Add(Me.GroupBox1)
        Me.ReservingPanel.Controls.Add(Me.ReservingCost)
        Me.ReservingPanel.Controls.Add(Me.CurrLBL)
        Me.ReservingPanel.Controls.Add(Me.Label21)
        Me.ReservingPanel.Name = "ReservingPanel"
        Me.ToolTip1.SetToolTip(Me.ReservingPanel, resources.GetString("ReservingPanel.ToolTip"))
        Me.Comment7.AcceptsTab = True
        resources.ApplyResources(Me.Comment7, "Comment7")
        Me.Comment7.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Comment7.Name = "Comment7"
        Me.ToolTip1.SetToolTip(Me.Comment7, resources.GetString("Comment7.ToolTip"))
        resources.ApplyResources(Me.Label136, "Label136")
        Me.Label136.Name = "Label136"
        Me.ToolTip1.SetToolTip(Me.Label136, resources.GetString("Label136.ToolTip"))
        resources.ApplyResources(Me.Label41, "Label41")
        Me.Label41.Name = "Label41"
        Me.ToolTip1.SetToolTip(Me.Label41, resources.GetString("Label41.ToolTip"))
        resources.ApplyResources(Me.GroupBox3, "GroupBox3")
        Me.GroupBox3.Controls.Add(Me.ReservOption3)
        Me.GroupBox3.Controls.Add(Me.ReservOption2)
        Me.GroupBox3.Controls.Add(Me.ReservOption1)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.TabStop = False
        Me.ToolTip1.SetToolTip(Me.GroupBox3, resources.GetString("GroupBox3.ToolTip"))
        resources.ApplyResources(Me.ReservOption3, "ReservOption3")
        Me.ReservOption3.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ReservOption3.Name = "ReservOption3"
        Me.ToolTip1.SetToolTip(Me.ReservOption3, resources.GetString("ReservOption3.ToolTip"))
        Me.ReservOption3.UseVisualStyleBackColor = True
        resources.ApplyResources(Me.ReservOption2, "ReservOption2")
        Me.ReservOption2.Checked = True
        Me.ReservOption2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ReservOption2.Name = "ReservOption2"
        Me.ReservOption2.TabStop = True
        Me.ToolTip1.SetToolTip(Me.ReservOption2, resources.GetString("ReservOption2.ToolTip"))
        Me.ReservOption2.UseVisualStyleBackColor = True
        resources.ApplyResources(Me.ReservOption1, "ReservOption1")
        Me.ReservOption1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ReservOption1.Name = "ReservOption1"
        Me.ToolTip1.SetToolTip(Me.ReservOption1, resources.GetString("ReservOption1.ToolTip"))
        Me.ReservOption1.UseVisualStyleBackColor = True
        resources.ApplyResources(Me.CurrLBL3, "CurrLBL3")
        Me.CurrLBL3.Name = "CurrLBL3"
        Me.ToolTip1.SetToolTip(Me.CurrLBL3, resources.GetString("CurrLBL3.ToolTip"))
        resources.ApplyResources(Me.StartIfBlocked, "StartIfBlocked")
        Me.StartIfBlocked.Checked = True
        Me.StartIfBlocked.CheckState = System.Windows.Forms.CheckState.Checked
        Me.StartIfBlocked.Cursor = System.Windows.Forms.Cursors.Hand
        Me.StartIfBlocked.Name = "StartIfBlocked"
        Me.ToolTip1.SetToolTip(Me.StartIfBlocked, resources.GetString("StartIfBlocked.ToolTip"))
        Me.StartIfBlocked.UseVisualStyleBackColor = True
        resources.ApplyResources(Me.Label44, "Label44")
        Me.Label44.Name = "Label44"
        Me.ToolTip1.SetToolTip(Me.Label44, resources.GetString("Label44.ToolTip"))
        resources.ApplyResources(Me.PoolsBox2, "PoolsBox2")
        Me.PoolsBox2.Controls.Add(Me.PoolCombo2_2)
        Me.PoolsBox2.Controls.Add(Me.Label36)
        Me.PoolsBox2.Controls.Add(Me.Button9)
        Me.PoolsBox2.Controls.Add(Me.PoolCombo2_0)
        Me.PoolsBox2.Controls.Add(Me.Label37)
        Me.PoolsBox2.Name = "PoolsBox2"
        Me.PoolsBox2.TabStop = False
        Me.ToolTip1.SetToolTip(Me.PoolsBox2, resources.GetString("PoolsBox2.ToolTip"))
        resources.ApplyResources(Me.PoolCombo2_2, "PoolCombo2_2")
        Me.PoolCombo2_2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PoolCombo2_2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.PoolCombo2_2.FormattingEnabled = True
        Me.PoolCombo2_2.Items.AddRange(New Object() {resources.GetString("PoolCombo2_2.Items"), resources.GetString("PoolCombo2_2.Items1")})
        Me.PoolCombo2_2.Name = "PoolCombo2_2"
        Me.ToolTip1.SetToolTip(Me.PoolCombo2_2, resources.GetString("PoolCombo2_2.ToolTip"))
        resources.ApplyResources(Me.Label36, "Label36")
        Me.Label36.Name = "Label36"
        Me.ToolTip1.SetToolTip(Me.Label36, resources.GetString("Label36.ToolTip"))
        resources.ApplyResources(Me.Button9, "Button9")
        Me.Button9.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button9.Image = My.Resources.Resources.edit_add_12
        Me.Button9.Name = "Button9"
        Me.ToolTip1.SetToolTip(Me.Button9, resources.GetString("Button9.ToolTip"))
        Me.Button9.UseVisualStyleBackColor = True
        resources.ApplyResources(Me.PoolCombo2_0, "PoolCombo2_0")
        Me.PoolCombo2_0.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PoolCombo2_0.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.PoolCombo2_0.FormattingEnabled = True
        Me.PoolCombo2_0.Items.AddRange(New Object() {resources.GetString("PoolCombo2_0.Items"), resources.GetString("PoolCombo2_0.Items1")})
        Me.PoolCombo2_0.Name = "PoolCombo2_0"
        Me.ToolTip1.SetToolTip(Me.PoolCombo2_0, resources.GetString("PoolCombo2_0.ToolTip"))
        resources.ApplyResources(Me.Label37, "Label37")
        Me.Label37.Name = "Label37"
        Me.ToolTip1.SetToolTip(Me.Label37, resources.GetString("Label37.ToolTip"))
        resources.ApplyResources(Me.UsePools2, "UsePools2")
        Me.UsePools2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UsePools2.Name = "UsePools2"
        Me.ToolTip1.SetToolTip(Me.UsePools2, resources.GetString("UsePools2.ToolTip"))
        Me.UsePools2.UseVisualStyleBackColor = True
        resources.ApplyResources(Me.TelnetBox5, "TelnetBox5")
        Me.TelnetBox5.Controls.Add(Me.Label90)
        Me.TelnetBox5.Controls.Add(Me.OffCommands5)
        Me.TelnetBox5.Controls.Add(Me.Label91)
        Me.TelnetBox5.Controls.Add(Me.OnCommands5)
        Me.TelnetBox5.Controls.Add(Me.Label92)
        Me.TelnetBox5.Controls.Add(Me.Button7)
        Me.TelnetBox5.Controls.Add(Me.TelnetConnectionsList5)
        Me.TelnetBox5.Controls.Add(Me.Label93)
        Me.TelnetBox5.Controls.Add(Me.Label94)
        Me.TelnetBox5.Name = "TelnetBox5"
        Me.TelnetBox5.TabStop = False
        Me.ToolTip1.SetToolTip(Me.TelnetBox5, resources.GetString("TelnetBox5.ToolTip"))
        resources.ApplyResources(Me.Label90, "Label90")
        Me.Label90.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Label90.ForeColor = System.Drawing.Color.Blue
        Me.Label90.Name = "Label90"
        Me.ToolTip1.SetToolTip(Me.Label90, resources.GetString("Label90.ToolTip"))
        resources.ApplyResources(Me.OffCommands5, "OffCommands5")
        Me.OffCommands5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.OffCommands5.Name = "OffCommands5"
        Me.ToolTip1.SetToolTip(Me.OffCommands5, resources.GetString("OffCommands5.ToolTip"))
        resources.ApplyResources(Me.Label91, "Label91")
        Me.Label91.Name = "Label91"
        Me.ToolTip1.SetToolTip(Me.Label91, resources.GetString("Label91.ToolTip"))
        resources.ApplyResources(Me.OnCommands5, "OnCommands5")
        Me.OnCommands5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.OnCommands5.Name = "OnCommands5"
        Me.ToolTip1.SetToolTip(Me.OnCommands5, resources.GetString("OnCommands5.ToolTip"))
        resources.ApplyResources(Me.Label92, "Label92")
        Me.Label92.Name = "Label92"
        Me.ToolTip1.SetToolTip(Me.Label92, resources.GetString("Label92.ToolTip"))
        resources.ApplyResources(Me.TelnetConnectionsList5, "TelnetConnectionsList5")
        Me.TelnetConnectionsList5.Cursor = System.Windows.Forms.Cursors.Hand
        Me.TelnetConnectionsList5.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TelnetConnectionsList5.FormattingEnabled = True
        Me.TelnetConnectionsList5.Items.AddRange(New Object() {resources.GetString("TelnetConnectionsList5.Items"), resources.GetString("TelnetConnectionsList5.Items1")})
        Me.TelnetConnectionsList5.Name = "TelnetConnectionsList5"
        Me.ToolTip1.SetToolTip(Me.TelnetConnectionsList5, resources.GetString("TelnetConnectionsList5.ToolTip"))
        resources.ApplyResources(Me.Label93, "Label93")
        Me.Label93.Name = "Label93"
        Me.ToolTip1.SetToolTip(Me.Label93, resources.GetString("Label93.ToolTip"))
        resources.ApplyResources(Me.Label94, "Label94")
        Me.Label94.Name = "Label94"
        Me.ToolTip1.SetToolTip(Me.Label94, resources.GetString("Label94.ToolTip"))
        resources.ApplyResources(Me.UseTelnet5, "UseTelnet5")
        Me.UseTelnet5.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseTelnet5.Name = "UseTelnet5"
        Me.ToolTip1.SetToolTip(Me.UseTelnet5, resources.GetString("UseTelnet5.ToolTip"))
        Me.UseTelnet5.UseVisualStyleBackColor = True
        resources.ApplyResources(Me.UseScript5, "UseScript5")
        Me.UseScript5.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseScript5.Name = "UseScript5"
        Me.ToolTip1.SetToolTip(Me.UseScript5, resources.GetString("UseScript5.ToolTip"))
        Me.UseScript5.UseVisualStyleBackColor = True
        resources.ApplyResources(Me.ScriptBox5, "ScriptBox5")
        Me.ScriptBox5.Controls.Add(Me.Label43)
        Me.ScriptBox5.Controls.Add(Me.Label95)
        Me.ScriptBox5.Controls.Add(Me.ScriptsList5_2)
        Me.ScriptBox5.Controls.Add(Me.Label96)
        Me.ScriptBox5.Controls.Add(Me.Button8)
        Me.ScriptBox5.Controls.Add(Me.ScriptsList5_1)
        Me.ScriptBox5.Controls.Add(Me.Label97)
        Me.ScriptBox5.Name = "ScriptBox5"
        Me.ScriptBox5.TabStop = False
        Me.ToolTip1.SetToolTip(Me.ScriptBox5, resources.GetString("ScriptBox5.ToolTip"))
        resources.ApplyResources(Me.Label43, "Label43")
        Me.Label43.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Label43.ForeColor = System.Drawing.Color.Blue
        Me.Label43.Name = "Label43"
        Me.ToolTip1.SetToolTip(Me.Label43, resources.GetString("Label43.ToolTip"))
        resources.ApplyResources(Me.Label95, "Label95")
        Me.Label95.Name = "Label95"
        Me.ToolTip1.SetToolTip(Me.Label95, resources.GetString("Label95.ToolTip"))
        resources.ApplyResources(Me.ScriptsList5_2, "ScriptsList5_2")
        Me.ScriptsList5_2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ScriptsList5_2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ScriptsList5_2.FormattingEnabled = True
        Me.ScriptsList5_2.Items.AddRange(New Object() {resources.GetString("ScriptsList5_2.Items"), resources.GetString("ScriptsList5_2.Items1")})
        Me.ScriptsList5_2.Name = "ScriptsList5_2"
        Me.ToolTip1.SetToolTip(Me.ScriptsList5_2, resources.GetString("ScriptsList5_2.ToolTip"))
        resources.ApplyResources(Me.Label96, "Label96")
        Me.Label96.Name = "Label96"
        Me.ToolTip1.SetToolTip(Me.Label96, resources.GetString("Label96.ToolTip"))
        resources.ApplyResources(Me.Button8, "Button8")
        Me.Button8.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button8.Image = My.Resources.Resources.edit_add_12
        Me.Button8.Name = "Button8"
        Me.ToolTip1.SetToolTip(Me.Button8, resources.GetString("Button8.ToolTip"))
        Me.Button8.UseVisualStyleBackColor = True
        resources.ApplyResources(Me.ScriptsList5_1, "ScriptsList5_1")
        Me.ScriptsList5_1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ScriptsList5_1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ScriptsList5_1.FormattingEnabled = True
        Me.ScriptsList5_1.Name = "ScriptsList5_1"
        Me.ToolTip1.SetToolTip(Me.ScriptsList5_1, resources.GetString("ScriptsList5_1.ToolTip"))
        resources.ApplyResources(Me.Label97, "Label97")
        Me.Label97.Name = "Label97"
        Me.ToolTip1.SetToolTip(Me.Label97, resources.GetString("Label97.ToolTip"))
        resources.ApplyResources(Me.ReservingOnOff, "ReservingOnOff")
        Me.ReservingOnOff.Checked = True
        Me.ReservingOnOff.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ReservingOnOff.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ReservingOnOff.Name = "ReservingOnOff"
        Me.ToolTip1.SetToolTip(Me.ReservingOnOff, resources.GetString("ReservingOnOff.ToolTip"))
        Me.ReservingOnOff.UseVisualStyleBackColor = True
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Controls.Add(Me.MaxReservingDays)
        Me.GroupBox1.Controls.Add(Me.Label26)
        Me.GroupBox1.Controls.Add(Me.Label16)
        Me.GroupBox1.Controls.Add(Me.MinReservingDays)
        Me.GroupBox1.Controls.Add(Me.Label27)
        Me.GroupBox1.Controls.Add(Me.Label20)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        Me.ToolTip1.SetToolTip(Me.GroupBox1, resources.GetString("GroupBox1.ToolTip"))
        resources.ApplyResources(Me.SMSPanel, "SMSPanel")
        Me.SMSPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.SMSPanel.Controls.Add(Me.Label147)
        Me.SMSPanel.Controls.Add(Me.ParentTelegramCard)
        Me.SMSPanel.Controls.Add(Me.Label146)
        Me.SMSPanel.Controls.Add(Me.ParentSMSCard)
        Me.SMSPanel.Controls.Add(Me.Label123)
        Me.SMSPanel.Controls.Add(Me.Label124)
        Me.SMSPanel.Controls.Add(Me.SMSInformCost2)
        Me.SMSPanel.Controls.Add(Me.SMS_DisableIfNoMoney)
        Me.SMSPanel.Controls.Add(Me.SMS_CanOnlyDisable)
        Me.SMSPanel.Controls.Add(Me.SMS_AddressList)
        Me.SMSPanel.Controls.Add(Me.Label45)
        Me.SMSPanel.Controls.Add(Me.SMSInformStopCost)
        Me.SMSPanel.Controls.Add(Me.Label53)
        Me.SMSPanel.Controls.Add(Me.PayIfClientStoped2)
        Me.SMSPanel.Controls.Add(Me.AutoRecalculate2)
        Me.SMSPanel.Controls.Add(Me.PartFee2)
        Me.SMSPanel.Controls.Add(Me.Label29)
        Me.SMSPanel.Controls.Add(Me.PayTime2)
        Me.SMSPanel.Controls.Add(Me.Panel5)
        Me.SMSPanel.Controls.Add(Me.Label5)
        Me.SMSPanel.Controls.Add(Me.Comment3)
        Me.SMSPanel.Controls.Add(Me.Label70)
        Me.SMSPanel.Controls.Add(Me.Panel4)
        Me.SMSPanel.Controls.Add(Me.Label46)
        Me.SMSPanel.Controls.Add(Me.SMSInformPayAfterDay)
        Me.SMSPanel.Controls.Add(Me.Label49)
        Me.SMSPanel.Controls.Add(Me.SMSInformStartCost)
        Me.SMSPanel.Controls.Add(Me.Label50)
        Me.SMSPanel.Controls.Add(Me.SMSTarifs3)
        Me.SMSPanel.Controls.Add(Me.SMSInformOnOff)
        Me.SMSPanel.Controls.Add(Me.SMSInformCost)
        Me.SMSPanel.Controls.Add(Me.CurrLBL2)
        Me.SMSPanel.Name = "SMSPanel"
        Me.ToolTip1.SetToolTip(Me.SMSPanel, resources.GetString("SMSPanel.ToolTip"))
        resources.ApplyResources(Me.Label147, "Label147")
        Me.Label147.Name = "Label147"
        Me.ToolTip1.SetToolTip(Me.Label147, resources.GetString("Label147.ToolTip"))
        resources.ApplyResources(Me.ParentTelegramCard, "ParentTelegramCard")
        Me.ParentTelegramCard.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ParentTelegramCard.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ParentTelegramCard.FormattingEnabled = True
        Me.ParentTelegramCard.Name = "ParentTelegramCard"
        Me.ToolTip1.SetToolTip(Me.ParentTelegramCard, resources.GetString("ParentTelegramCard.ToolTip"))
        resources.ApplyResources(Me.Label146, "Label146")
        Me.Label146.Name = "Label146"
        Me.ToolTip1.SetToolTip(Me.Label146, resources.GetString("Label146.ToolTip"))
        resources.ApplyResources(Me.ParentSMSCard, "ParentSMSCard")
        Me.ParentSMSCard.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ParentSMSCard.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ParentSMSCard.FormattingEnabled = True
        Me.ParentSMSCard.Name = "ParentSMSCard"
        Me.ToolTip1.SetToolTip(Me.ParentSMSCard, resources.GetString("ParentSMSCard.ToolTip"))
        resources.ApplyResources(Me.Label123, "Label123")
        Me.Label123.Name = "Label123"
        Me.ToolTip1.SetToolTip(Me.Label123, resources.GetString("Label123.ToolTip"))
        resources.ApplyResources(Me.Label124, "Label124")
        Me.Label124.Name = "Label124"
        Me.ToolTip1.SetToolTip(Me.Label124, resources.GetString("Label124.ToolTip"))
        resources.ApplyResources(Me.SMS_DisableIfNoMoney, "SMS_DisableIfNoMoney")
        Me.SMS_DisableIfNoMoney.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SMS_DisableIfNoMoney.Name = "SMS_DisableIfNoMoney"
        Me.ToolTip1.SetToolTip(Me.SMS_DisableIfNoMoney, resources.GetString("SMS_DisableIfNoMoney.ToolTip"))
        Me.SMS_DisableIfNoMoney.UseVisualStyleBackColor = True
        resources.ApplyResources(Me.SMS_CanOnlyDisable, "SMS_CanOnlyDisable")
        Me.SMS_CanOnlyDisable.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SMS_CanOnlyDisable.Name = "SMS_CanOnlyDisable"
        Me.ToolTip1.SetToolTip(Me.SMS_CanOnlyDisable, resources.GetString("SMS_CanOnlyDisable.ToolTip"))
        Me.SMS_CanOnlyDisable.UseVisualStyleBackColor = True
        resources.ApplyResources(Me.Label45, "Label45")
        Me.Label45.Name = "Label45"
        Me.ToolTip1.SetToolTip(Me.Label45, resources.GetString("Label45.ToolTip"))
        resources.ApplyResources(Me.SMSInformStopCost, "SMSInformStopCost")
        Me.SMSInformStopCost.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.SMSInformStopCost.Name = "SMSInformStopCost"
        Me.ToolTip1.SetToolTip(Me.SMSInformStopCost, resources.GetString("SMSInformStopCost.ToolTip"))
        resources.ApplyResources(Me.Label53, "Label53")
        Me.Label53.Name = "Label53"
        Me.ToolTip1.SetToolTip(Me.Label53, resources.GetString("Label53.ToolTip"))
        resources.ApplyResources(Me.PayIfClientStoped2, "PayIfClientStoped2")
        Me.PayIfClientStoped2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PayIfClientStoped2.Name = "PayIfClientStoped2"
        Me.ToolTip1.SetToolTip(Me.PayIfClientStoped2, resources.GetString("PayIfClientStoped2.ToolTip"))
        Me.PayIfClientStoped2.UseVisualStyleBackColor = True
        resources.ApplyResources(Me.AutoRecalculate2, "AutoRecalculate2")
        Me.AutoRecalculate2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.AutoRecalculate2.Name = "AutoRecalculate2"
        Me.ToolTip1.SetToolTip(Me.AutoRecalculate2, resources.GetString("AutoRecalculate2.ToolTip"))
        Me.AutoRecalculate2.UseVisualStyleBackColor = True
        resources.ApplyResources(Me.PartFee2, "PartFee2")
        Me.PartFee2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PartFee2.Name = "PartFee2"
        Me.ToolTip1.SetToolTip(Me.PartFee2, resources.GetString("PartFee2.ToolTip"))
        Me.PartFee2.UseVisualStyleBackColor = True
        resources.ApplyResources(Me.Label29, "Label29")
        Me.Label29.Name = "Label29"
        Me.ToolTip1.SetToolTip(Me.Label29, resources.GetString("Label29.ToolTip"))
        resources.ApplyResources(Me.PayTime2, "PayTime2")
        Me.PayTime2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PayTime2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.PayTime2.FormattingEnabled = True
        Me.PayTime2.Items.AddRange(New Object() {resources.GetString("PayTime2.Items"), resources.GetString("PayTime2.Items1")})
        Me.PayTime2.Name = "PayTime2"
        Me.ToolTip1.SetToolTip(Me.PayTime2, resources.GetString("PayTime2.ToolTip"))
        resources.ApplyResources(Me.Panel5, "Panel5")
        Me.Panel5.Controls.Add(Me.Label59)
        Me.Panel5.Controls.Add(Me.Label58)
        Me.Panel5.Controls.Add(Me.ServiceFeeDate0)
        Me.Panel5.Name = "Panel5"
        Me.ToolTip1.SetToolTip(Me.Panel5, resources.GetString("Panel5.ToolTip"))
        resources.ApplyResources(Me.Label59, "Label59")
        Me.Label59.Name = "Label59"
        Me.ToolTip1.SetToolTip(Me.Label59, resources.GetString("Label59.ToolTip"))
        resources.ApplyResources(Me.Label58, "Label58")
        Me.Label58.Name = "Label58"
        Me.ToolTip1.SetToolTip(Me.Label58, resources.GetString("Label58.ToolTip"))
        Me.ServiceFeeDate0.AcceptsTab = True
        resources.ApplyResources(Me.ServiceFeeDate0, "ServiceFeeDate0")
        Me.ServiceFeeDate0.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ServiceFeeDate0.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.ServiceFeeDate0.Name = "ServiceFeeDate0"
        Me.ToolTip1.SetToolTip(Me.ServiceFeeDate0, resources.GetString("ServiceFeeDate0.ToolTip"))
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        Me.ToolTip1.SetToolTip(Me.Label5, resources.GetString("Label5.ToolTip"))
        Me.Comment3.AcceptsTab = True
        resources.ApplyResources(Me.Comment3, "Comment3")
        Me.Comment3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Comment3.Name = "Comment3"
        Me.ToolTip1.SetToolTip(Me.Comment3, resources.GetString("Comment3.ToolTip"))
        resources.ApplyResources(Me.Label70, "Label70")
        Me.Label70.Name = "Label70"
        Me.ToolTip1.SetToolTip(Me.Label70, resources.GetString("Label70.ToolTip"))
        resources.ApplyResources(Me.Panel4, "Panel4")
        Me.Panel4.Controls.Add(Me.DayOrMonth0)
        Me.Panel4.Controls.Add(Me.Label57)
        Me.Panel4.Name = "Panel4"
        Me.ToolTip1.SetToolTip(Me.Panel4, resources.GetString("Panel4.ToolTip"))
        resources.ApplyResources(Me.DayOrMonth0, "DayOrMonth0")
        Me.DayOrMonth0.Cursor = System.Windows.Forms.Cursors.Hand
        Me.DayOrMonth0.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DayOrMonth0.FormattingEnabled = True
        Me.DayOrMonth0.Items.AddRange(New Object() {resources.GetString("DayOrMonth0.Items"), resources.GetString("DayOrMonth0.Items1")})
        Me.DayOrMonth0.Name = "DayOrMonth0"
        Me.ToolTip1.SetToolTip(Me.DayOrMonth0, resources.GetString("DayOrMonth0.ToolTip"))
        resources.ApplyResources(Me.Label57, "Label57")
        Me.Label57.Name = "Label57"
        Me.ToolTip1.SetToolTip(Me.Label57, resources.GetString("Label57.ToolTip"))
        resources.ApplyResources(Me.Label46, "Label46")
        Me.Label46.Name = "Label46"
        Me.ToolTip1.SetToolTip(Me.Label46, resources.GetString("Label46.ToolTip"))
        resources.ApplyResources(Me.SMSInformPayAfterDay, "SMSInformPayAfterDay")
        Me.SMSInformPayAfterDay.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SMSInformPayAfterDay.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.SMSInformPayAfterDay.FormattingEnabled = True
        Me.SMSInformPayAfterDay.Items.AddRange(New Object() {resources.GetString("SMSInformPayAfterDay.Items"), resources.GetString("SMSInformPayAfterDay.Items1"), resources.GetString("SMSInformPayAfterDay.Items2"), resources.GetString("SMSInformPayAfterDay.Items3"), resources.GetString("SMSInformPayAfterDay.Items4"), resources.GetString("SMSInformPayAfterDay.Items5")})
        Me.SMSInformPayAfterDay.Name = "SMSInformPayAfterDay"
        Me.ToolTip1.SetToolTip(Me.SMSInformPayAfterDay, resources.GetString("SMSInformPayAfterDay.ToolTip"))
        resources.ApplyResources(Me.Label49, "Label49")
        Me.Label49.Name = "Label49"
        Me.ToolTip1.SetToolTip(Me.Label49, resources.GetString("Label49.ToolTip"))
        resources.ApplyResources(Me.SMSInformStartCost, "SMSInformStartCost")
        Me.SMSInformStartCost.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.SMSInformStartCost.Name = "SMSInformStartCost"
        Me.ToolTip1.SetToolTip(Me.SMSInformStartCost, resources.GetString("SMSInformStartCost.ToolTip"))
        resources.ApplyResources(Me.Label50, "Label50")
        Me.Label50.Name = "Label50"
        Me.ToolTip1.SetToolTip(Me.Label50, resources.GetString("Label50.ToolTip"))
        resources.ApplyResources(Me.SMSTarifs3, "SMSTarifs3")
        Me.SMSTarifs3.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SMSTarifs3.Image = My.Resources.Resources.templates_7276
        Me.SMSTarifs3.Name = "SMSTarifs3"
        Me.ToolTip1.SetToolTip(Me.SMSTarifs3, resources.GetString("SMSTarifs3.ToolTip"))
        Me.SMSTarifs3.UseVisualStyleBackColor = True
        resources.ApplyResources(Me.SMSInformOnOff, "SMSInformOnOff")
        Me.SMSInformOnOff.Checked = True
        Me.SMSInformOnOff.CheckState = System.Windows.Forms.CheckState.Checked
        Me.SMSInformOnOff.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SMSInformOnOff.Name = "SMSInformOnOff"
        Me.ToolTip1.SetToolTip(Me.SMSInformOnOff, resources.GetString("SMSInformOnOff.ToolTip"))
        Me.SMSInformOnOff.UseVisualStyleBackColor = True
        resources.ApplyResources(Me.SMSInformCost, "SMSInformCost")
        Me.SMSInformCost.BackColor = System.Drawing.SystemColors.Window
        Me.SMSInformCost.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.SMSInformCost.CharacterCasing = System.Windows.Forms.CharacterCasing.Lower
        Me.SMSInformCost.ForeColor = System.Drawing.Color.Black
        Me.SMSInformCost.Name = "SMSInformCost"
        Me.ToolTip1.SetToolTip(Me.SMSInformCost, resources.GetString("SMSInformCost.ToolTip"))
        resources.ApplyResources(Me.CurrLBL2, "CurrLBL2")
        Me.CurrLBL2.ForeColor = System.Drawing.Color.Black
        Me.CurrLBL2.Name = "CurrLBL2"
        Me.ToolTip1.SetToolTip(Me.CurrLBL2, resources.GetString("CurrLBL2.ToolTip"))
        resources.ApplyResources(Me.EmailPanel, "EmailPanel")
        Me.EmailPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.EmailPanel.Controls.Add(Me.Email_DisableIfNoMoney)
        Me.EmailPanel.Controls.Add(Me.Email_CanOnlyDisable)
        Me.EmailPanel.Controls.Add(Me.Panel8)
        Me.EmailPanel.Controls.Add(Me.Email_AddressList)
        Me.EmailPanel.Controls.Add(Me.Label64)
        Me.EmailPanel.Controls.Add(Me.EmailInformStopCost)
        Me.EmailPanel.Controls.Add(Me.Label107)
        Me.EmailPanel.Controls.Add(Me.PayIfClientStoped3)
        Me.EmailPanel.Controls.Add(Me.AutoRecalculate3)
        Me.EmailPanel.Controls.Add(Me.PartFee3)
        Me.EmailPanel.Controls.Add(Me.Label30)
        Me.EmailPanel.Controls.Add(Me.PayTime3)
        Me.EmailPanel.Controls.Add(Me.Label7)
        Me.EmailPanel.Controls.Add(Me.Comment4)
        Me.EmailPanel.Controls.Add(Me.Label71)
        Me.EmailPanel.Controls.Add(Me.EmailConfig)
        Me.EmailPanel.Controls.Add(Me.Panel7)
        Me.EmailPanel.Controls.Add(Me.Label63)
        Me.EmailPanel.Controls.Add(Me.EmailInformPayAfterDay)
        Me.EmailPanel.Controls.Add(Me.Label65)
        Me.EmailPanel.Controls.Add(Me.EmailInformStartCost)
        Me.EmailPanel.Controls.Add(Me.Label66)
        Me.EmailPanel.Controls.Add(Me.EmailTarifs3)
        Me.EmailPanel.Controls.Add(Me.EmailInformOnOff)
        Me.EmailPanel.Controls.Add(Me.EmailInformCost)
        Me.EmailPanel.Controls.Add(Me.Label69)
        Me.EmailPanel.Name = "EmailPanel"
        Me.ToolTip1.SetToolTip(Me.EmailPanel, resources.GetString("EmailPanel.ToolTip"))
        resources.ApplyResources(Me.Email_DisableIfNoMoney, "Email_DisableIfNoMoney")
        Me.Email_DisableIfNoMoney.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Email_DisableIfNoMoney.Name = "Email_DisableIfNoMoney"
        Me.ToolTip1.SetToolTip(Me.Email_DisableIfNoMoney, resources.GetString("Email_DisableIfNoMoney.ToolTip"))
        Me.Email_DisableIfNoMoney.UseVisualStyleBackColor = True
        resources.ApplyResources(Me.Email_CanOnlyDisable, "Email_CanOnlyDisable")
        Me.Email_CanOnlyDisable.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Email_CanOnlyDisable.Name = "Email_CanOnlyDisable"
        Me.ToolTip1.SetToolTip(Me.Email_CanOnlyDisable, resources.GetString("Email_CanOnlyDisable.ToolTip"))
        Me.Email_CanOnlyDisable.UseVisualStyleBackColor = True
        resources.ApplyResources(Me.Panel8, "Panel8")
        Me.Panel8.Controls.Add(Me.Label61)
        Me.Panel8.Controls.Add(Me.ServiceFeeDate3)
        Me.Panel8.Controls.Add(Me.Label62)
        Me.Panel8.Name = "Panel8"
        Me.ToolTip1.SetToolTip(Me.Panel8, resources.GetString("Panel8.ToolTip"))
        resources.ApplyResources(Me.Label61, "Label61")
        Me.Label61.Name = "Label61"
        Me.ToolTip1.SetToolTip(Me.Label61, resources.GetString("Label61.ToolTip"))
        Me.ServiceFeeDate3.AcceptsTab = True
        resources.ApplyResources(Me.ServiceFeeDate3, "ServiceFeeDate3")
        Me.ServiceFeeDate3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ServiceFeeDate3.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.ServiceFeeDate3.Name = "ServiceFeeDate3"
        Me.ToolTip1.SetToolTip(Me.ServiceFeeDate3, resources.GetString("ServiceFeeDate3.ToolTip"))
        resources.ApplyResources(Me.Label62, "Label62")
        Me.Label62.Name = "Label62"
        Me.ToolTip1.SetToolTip(Me.Label62, resources.GetString("Label62.ToolTip"))
        resources.ApplyResources(Me.Label64, "Label64")
        Me.Label64.Name = "Label64"
        Me.ToolTip1.SetToolTip(Me.Label64, resources.GetString("Label64.ToolTip"))
        resources.ApplyResources(Me.EmailInformStopCost, "EmailInformStopCost")
        Me.EmailInformStopCost.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.EmailInformStopCost.Name = "EmailInformStopCost"
        Me.ToolTip1.SetToolTip(Me.EmailInformStopCost, resources.GetString("EmailInformStopCost.ToolTip"))
        resources.ApplyResources(Me.Label107, "Label107")
        Me.Label107.Name = "Label107"
        Me.ToolTip1.SetToolTip(Me.Label107, resources.GetString("Label107.ToolTip"))
        resources.ApplyResources(Me.PayIfClientStoped3, "PayIfClientStoped3")
        Me.PayIfClientStoped3.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PayIfClientStoped3.Name = "PayIfClientStoped3"
        Me.ToolTip1.SetToolTip(Me.PayIfClientStoped3, resources.GetString("PayIfClientStoped3.ToolTip"))
        Me.PayIfClientStoped3.UseVisualStyleBackColor = True
        resources.ApplyResources(Me.AutoRecalculate3, "AutoRecalculate3")
        Me.AutoRecalculate3.Cursor = System.Windows.Forms.Cursors.Hand
        Me.AutoRecalculate3.Name = "AutoRecalculate3"
        Me.ToolTip1.SetToolTip(Me.AutoRecalculate3, resources.GetString("AutoRecalculate3.ToolTip"))
        Me.AutoRecalculate3.UseVisualStyleBackColor = True
        resources.ApplyResources(Me.PartFee3, "PartFee3")
        Me.PartFee3.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PartFee3.Name = "PartFee3"
        Me.ToolTip1.SetToolTip(Me.PartFee3, resources.GetString("PartFee3.ToolTip"))
        Me.PartFee3.UseVisualStyleBackColor = True
        resources.ApplyResources(Me.Label30, "Label30")
        Me.Label30.Name = "Label30"
        Me.ToolTip1.SetToolTip(Me.Label30, resources.GetString("Label30.ToolTip"))
        resources.ApplyResources(Me.PayTime3, "PayTime3")
        Me.PayTime3.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PayTime3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.PayTime3.FormattingEnabled = True
        Me.PayTime3.Items.AddRange(New Object() {resources.GetString("PayTime3.Items"), resources.GetString("PayTime3.Items1")})
        Me.PayTime3.Name = "PayTime3"
        Me.ToolTip1.SetToolTip(Me.PayTime3, resources.GetString("PayTime3.ToolTip"))
        resources.ApplyResources(Me.Label7, "Label7")
        Me.Label7.Name = "Label7"
        Me.ToolTip1.SetToolTip(Me.Label7, resources.GetString("Label7.ToolTip"))
        Me.Comment4.AcceptsTab = True
        resources.ApplyResources(Me.Comment4, "Comment4")
        Me.Comment4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Comment4.Name = "Comment4"
        Me.ToolTip1.SetToolTip(Me.Comment4, resources.GetString("Comment4.ToolTip"))
        resources.ApplyResources(Me.Label71, "Label71")
        Me.Label71.Name = "Label71"
        Me.ToolTip1.SetToolTip(Me.Label71, resources.GetString("Label71.ToolTip"))
        resources.ApplyResources(Me.EmailConfig, "EmailConfig")
        Me.EmailConfig.Cursor = System.Windows.Forms.Cursors.Hand
        Me.EmailConfig.Image = My.Resources.Resources.configure1
        Me.EmailConfig.Name = "EmailConfig"
        Me.ToolTip1.SetToolTip(Me.EmailConfig, resources.GetString("EmailConfig.ToolTip"))
        Me.EmailConfig.UseVisualStyleBackColor = True
        resources.ApplyResources(Me.Panel7, "Panel7")
        Me.Panel7.Controls.Add(Me.DayOrMonth3)
        Me.Panel7.Controls.Add(Me.Label60)
        Me.Panel7.Name = "Panel7"
        Me.ToolTip1.SetToolTip(Me.Panel7, resources.GetString("Panel7.ToolTip"))
        resources.ApplyResources(Me.DayOrMonth3, "DayOrMonth3")
        Me.DayOrMonth3.Cursor = System.Windows.Forms.Cursors.Hand
        Me.DayOrMonth3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DayOrMonth3.FormattingEnabled = True
        Me.DayOrMonth3.Items.AddRange(New Object() {resources.GetString("DayOrMonth3.Items"), resources.GetString("DayOrMonth3.Items1")})
        Me.DayOrMonth3.Name = "DayOrMonth3"
        Me.ToolTip1.SetToolTip(Me.DayOrMonth3, resources.GetString("DayOrMonth3.ToolTip"))
        resources.ApplyResources(Me.Label60, "Label60")
        Me.Label60.Name = "Label60"
        Me.ToolTip1.SetToolTip(Me.Label60, resources.GetString("Label60.ToolTip"))
        resources.ApplyResources(Me.Label63, "Label63")
        Me.Label63.Name = "Label63"
        Me.ToolTip1.SetToolTip(Me.Label63, resources.GetString("Label63.ToolTip"))
        resources.ApplyResources(Me.EmailInformPayAfterDay, "EmailInformPayAfterDay")
        Me.EmailInformPayAfterDay.Cursor = System.Windows.Forms.Cursors.Hand
        Me.EmailInformPayAfterDay.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.EmailInformPayAfterDay.FormattingEnabled = True
        Me.EmailInformPayAfterDay.Items.AddRange(New Object() {resources.GetString("EmailInformPayAfterDay.Items"), resources.GetString("EmailInformPayAfterDay.Items1"), resources.GetString("EmailInformPayAfterDay.Items2"), resources.GetString("EmailInformPayAfterDay.Items3"), resources.GetString("EmailInformPayAfterDay.Items4"), resources.GetString("EmailInformPayAfterDay.Items5")})
        Me.EmailInformPayAfterDay.Name = "EmailInformPayAfterDay"
        Me.ToolTip1.SetToolTip(Me.EmailInformPayAfterDay, resources.GetString("EmailInformPayAfterDay.ToolTip"))
        resources.ApplyResources(Me.Label65, "Label65")
        Me.Label65.Name = "Label65"
        Me.ToolTip1.SetToolTip(Me.Label65, resources.GetString("Label65.ToolTip"))
        resources.ApplyResources(Me.EmailInformStartCost, "EmailInformStartCost")
        Me.EmailInformStartCost.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.EmailInformStartCost.Name = "EmailInformStartCost"
        Me.ToolTip1.SetToolTip(Me.EmailInformStartCost, resources.GetString("EmailInformStartCost.ToolTip"))
        resources.ApplyResources(Me.Label66, "Label66")
        Me.Label66.Name = "Label66"
        Me.ToolTip1.SetToolTip(Me.Label66, resources.GetString("Label66.ToolTip"))
        resources.ApplyResources(Me.EmailInformOnOff, "EmailInformOnOff")
        Me.EmailInformOnOff.Checked = True
        Me.EmailInformOnOff.CheckState = System.Windows.Forms.CheckState.Checked
        Me.EmailInformOnOff.Cursor = System.Windows.Forms.Cursors.Hand
        Me.EmailInformOnOff.Name = "EmailInformOnOff"
        Me.ToolTip1.SetToolTip(Me.EmailInformOnOff, resources.GetString("EmailInformOnOff.ToolTip"))
        Me.EmailInformOnOff.UseVisualStyleBackColor = True
        resources.ApplyResources(Me.EmailInformCost, "EmailInformCost")
        Me.EmailInformCost.BackColor = System.Drawing.SystemColors.Window
        Me.EmailInformCost.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.EmailInformCost.CharacterCasing = System.Windows.Forms.CharacterCasing.Lower
        Me.EmailInformCost.ForeColor = System.Drawing.Color.Black
        Me.EmailInformCost.Name = "EmailInformCost"
        Me.ToolTip1.SetToolTip(Me.EmailInformCost, resources.GetString("EmailInformCost.ToolTip"))
        resources.ApplyResources(Me.Label69, "Label69")
    End Sub

End Class
