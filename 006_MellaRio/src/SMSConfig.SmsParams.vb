' The SMS settings window's work, one copy for both consoles (003_ZentaLia links this file). The
' settings are the server's: the window reads them at its opening (ReadSMSParams) and OK sends
' them as SET_SMS_PARAMS through the console's SVC_Connector, in the fields SMSParamsText gives.
Partial Class SMSConfig

    ''' <summary>
    ''' The combo boxes that name a web template (by its name), per language.
    ''' </summary>
    Private Function TemplateBoxes() As ComboBox()
        Return {SMSAlarmText3, SMSAlarmText3_2, AddPaySMSText3, AddPaySMSText3_2, DelayedFeeSMSText3, DelayedFeeSMSText3_2, DelayedFeeEndSMSText3, DelayedFeeEndSMSText3_2, RestorePassSMSText3, StartClientSMSText3, StartClientSMSText3_2, StopClientSMSText3, StopClientSMSText3_2}
    End Function

    ''' <summary>
    ''' The boxes of numbers OK refuses while their check shows them bad.
    ''' </summary>
    Private Function NumberBoxes() As TextBox()
        Return {NoSendSMSHour1, NoSendSMSHour2, SMSAlarmTime, SMSAlarmTime2, SMSAlarmCash, SMSAlarmCash2, MinSMSsumm, SMS_Send_Interval, AutoRecheckUsersMobTelInterval}
    End Function

    ''' <summary>
    ''' Shows the server's SMS settings: the texts of the first language, the switches, the send
    ''' hours (no SMS from NoSendSMSHour1 to NoSendSMSHour2) and the sums.
    ''' </summary>
    Private Sub SMSConfig_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            ReadSMSParams()
            For Each Box In TemplateBoxes()
                Box.Items.Clear()
                Box.Items.Add("")
                Box.Items.AddRange(MyParams.WEB_Templates.Select(Function(T) CObj(T.CleanFileName)).ToArray)
            Next
            With MyParams.SMSInformer
                UseSMSAlarm.Checked = .UseSMSInformer
                UseDateAlarmCheck.Checked = .UseDateAlarmCheck
                UseMoneyAlarmCheck.Checked = .UseMoneyAlarmCheck
                AddPaySMS.Checked = .UseSMSInformerWithAddCash
                DelayedFeeSMS.Checked = .UseDelayedFeeSMS
                DelayedFeeEndSMS.Checked = .UseDelayedFeeEndSMS
                DelayedFeeEndSMSifNoMoney.Checked = .DelayedFeeEndSMSifNoMoney
                SendInSleepTime.Checked = .SendInSleepTime
                NoSMSifAgent.Checked = .NoSMSifAgent
                AllLanguagesOneText.Checked = .AllLanguagesOneText
                SMSAlarmTime.Text = CStr(.SMSSendPeriod)
                SMSAlarmTime2.Text = CStr(.SMSSendPeriod2)
                NoSendSMSHour1.Text = CStr(.SendStopHour)
                NoSendSMSHour2.Text = CStr(.SendStartHour)
                SMSAlarmCash.Text = CStr(.MinBal)
                SMSAlarmCash2.Text = CStr(.MinBal2)
                MinSMSsumm.Text = CStr(.MinSMSsumm)
            End With
            With MyParams
                SMS_ToArchive.Checked = .SMS_ToArchive
                AllSMSTranslit.Checked = .AllSMSTranslit
                SMS_Send_Interval.Text = CStr(.SMS_Send_Interval)
                AutoRecheckUsersMobTel.Checked = .AutoRecheckUsersMobTel
                AutoRecheckUsersMobTelInterval.Text = CStr(.AutoRecheckUsersMobTelInterval)
                UseTelegramMessages.Checked = .UseTelegramMessages
                SMSOnlyToMessangers.Checked = .SMSOnlyToMessangers
            End With
            InitLanguages()
            LoadLanguage(User.BillingInfo.UserWEBlanguageInfo.RUS)
            UseSMSAlarm_CheckedChanged(Me, Nothing)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Sends the settings to the server and closes; a number its check shows bad is refused.
    ''' </summary>
    Private Sub OkButtonMain_Click(sender As Object, e As EventArgs) Handles OkButtonMain.Click
        Dim Bad As TextBox = NumberBoxes.FirstOrDefault(Function(B) B.ForeColor = Bad_Data_Color)
        If Not IsNothing(Bad) Then
            MsgBox(Strings(1065), MsgBoxStyle.Exclamation)
            Bad.Focus()
            Exit Sub
        End If
        Try
            SaveLanguage()
            With MyParams.SMSInformer
                .UseSMSInformer = UseSMSAlarm.Checked
                .UseDateAlarmCheck = UseDateAlarmCheck.Checked
                .UseMoneyAlarmCheck = UseMoneyAlarmCheck.Checked
                .UseSMSInformerWithAddCash = AddPaySMS.Checked
                .UseDelayedFeeSMS = DelayedFeeSMS.Checked
                .UseDelayedFeeEndSMS = DelayedFeeEndSMS.Checked
                .DelayedFeeEndSMSifNoMoney = DelayedFeeEndSMSifNoMoney.Checked
                .SendInSleepTime = SendInSleepTime.Checked
                .NoSMSifAgent = NoSMSifAgent.Checked
                .AllLanguagesOneText = AllLanguagesOneText.Checked
                .SMSSendPeriod = CInt(SMSAlarmTime.Text)
                .SMSSendPeriod2 = CInt(SMSAlarmTime2.Text)
                .SendStopHour = CInt(NoSendSMSHour1.Text)
                .SendStartHour = CInt(NoSendSMSHour2.Text)
                .MinBal = CInt(SMSAlarmCash.Text)
                .MinBal2 = CInt(SMSAlarmCash2.Text)
                .MinSMSsumm = CSng(MinSMSsumm.Text)
            End With
            With MyParams
                .SMS_ToArchive = SMS_ToArchive.Checked
                .AllSMSTranslit = AllSMSTranslit.Checked
                .SMS_Send_Interval = CInt(SMS_Send_Interval.Text)
                .AutoRecheckUsersMobTel = AutoRecheckUsersMobTel.Checked
                .AutoRecheckUsersMobTelInterval = CInt(AutoRecheckUsersMobTelInterval.Text)
                .UseTelegramMessages = UseTelegramMessages.Checked
                .SMSOnlyToMessangers = SMSOnlyToMessangers.Checked
            End With
            SVC_Connector.CMD_Stack.Add("SET_SMS_PARAMS" & Chr(1) & SMSParamsText())
            DialogResult = DialogResult.OK
            Close()
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub

    Private Sub CButton_Click(sender As Object, e As EventArgs) Handles CButton.Click
        DialogResult = DialogResult.Cancel
        Close()
    End Sub

#Region "Switches"
    ''' <summary>
    ''' Each switch enables the settings it governs.
    ''' </summary>
    Private Sub UseSMSAlarm_CheckedChanged(sender As Object, e As EventArgs) Handles UseSMSAlarm.CheckedChanged, UseDateAlarmCheck.CheckedChanged, UseMoneyAlarmCheck.CheckedChanged, AddPaySMS.CheckedChanged, DelayedFeeSMS.CheckedChanged, DelayedFeeEndSMS.CheckedChanged
        SMSBox.Enabled = UseSMSAlarm.Checked
        UseDaysAlarm.Enabled = UseDateAlarmCheck.Checked
        UseMoneyAlarm.Enabled = UseMoneyAlarmCheck.Checked
        AddPaySMSBox.Enabled = AddPaySMS.Checked
        GroupBox3.Enabled = DelayedFeeSMS.Checked
        GroupBox4.Enabled = DelayedFeeEndSMS.Checked
    End Sub

    Private Sub SMS_ToArchive_CheckedChanged(sender As Object, e As EventArgs) Handles SMS_ToArchive.CheckedChanged
    End Sub

    ''' <summary>
    ''' Ticking the archive SMS opens their texts.
    ''' </summary>
    Private Sub SMS_ToArchive_Click(sender As Object, e As EventArgs) Handles SMS_ToArchive.Click
        If Not SMS_ToArchive.Checked Then Exit Sub
        Using F As New SMS_ToArchivePrefs
            F.ShowDialog()
        End Using
    End Sub

    ''' <summary>
    ''' The language button opens the languages; a language shows its texts (the button its flag).
    ''' Texts are kept for the languages RUS to HAY; a language without a place for texts changes
    ''' nothing.
    ''' </summary>
    Private Sub LanguageButton_Click(sender As Object, e As EventArgs) Handles LanguageButton.Click
        LanguageContext.Show(LanguageButton, New Point(0, LanguageButton.Height))
    End Sub

    Private Sub OzbekToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OzbekToolStripMenuItem.Click, РусскийToolStripMenuItem.Click, EnglishToolStripMenuItem.Click, УкраїнськаToolStripMenuItem.Click, ҚазақToolStripMenuItem.Click, ΕλληνικήToolStripMenuItem.Click, RomânăToolStripMenuItem.Click, ՀայոցToolStripMenuItem.Click
        Dim Languages As New Dictionary(Of ToolStripMenuItem, User.BillingInfo.UserWEBlanguageInfo) From {
            {РусскийToolStripMenuItem, User.BillingInfo.UserWEBlanguageInfo.RUS}, {EnglishToolStripMenuItem, User.BillingInfo.UserWEBlanguageInfo.ENG},
            {УкраїнськаToolStripMenuItem, User.BillingInfo.UserWEBlanguageInfo.UKR}, {ҚазақToolStripMenuItem, User.BillingInfo.UserWEBlanguageInfo.KAZ},
            {OzbekToolStripMenuItem, User.BillingInfo.UserWEBlanguageInfo.UZ}, {ΕλληνικήToolStripMenuItem, User.BillingInfo.UserWEBlanguageInfo.GREEK},
            {RomânăToolStripMenuItem, User.BillingInfo.UserWEBlanguageInfo.ROM}, {ՀայոցToolStripMenuItem, User.BillingInfo.UserWEBlanguageInfo.HAY}}
        Dim Lng = Languages(sender)
        If Lng >= LocalSMSInformerTextCash.Length Then Exit Sub
        LoadLanguage(Lng)
        LanguageButton.Image = CType(sender, ToolStripMenuItem).Image
    End Sub

    Private Sub AllLanguagesOneText_Click(sender As Object, e As EventArgs) Handles AllLanguagesOneText.Click
        AllLanguagesOneText.Checked = Not AllLanguagesOneText.Checked
    End Sub
#End Region

#Region "Texts"
    ''' <summary>
    ''' A text box of a message takes the caret at the end of its text.
    ''' </summary>
    Private Sub SMSAlarmText_GotFocus(sender As Object, e As EventArgs) Handles SMSAlarmText.GotFocus, AddPaySMSText.GotFocus, DelayedFeeSMSText.GotFocus, DelayedFeeEndSMSText.GotFocus, Signature.GotFocus
        Dim Box As TextBox = sender
        Box.SelectionStart = Box.Text.Length
        Box.SelectionLength = 0
    End Sub

    ''' <summary>
    ''' Ctrl+A selects the whole text (a box of many lines has no such key of its own).
    ''' </summary>
    Private Sub AddPaySMSText_KeyDown(sender As Object, e As KeyEventArgs) Handles AddPaySMSText.KeyDown
        If e.Control And e.KeyCode = Keys.A Then AddPaySMSText.SelectAll()
    End Sub

    ''' <summary>
    ''' The texts are taken by OK (and by a change of the language shown).
    ''' </summary>
    Private Sub SMSAlarmText_TextChanged(sender As Object, e As EventArgs) Handles SMSAlarmText.TextChanged, DelayedFeeEndSMSText.TextChanged
    End Sub

    Private Sub SMSAlarmText3_2_SelectedIndexChanged(sender As Object, e As EventArgs) Handles SMSAlarmText3_2.SelectedIndexChanged, AddPaySMSText3_2.SelectedIndexChanged, DelayedFeeSMSText3_2.SelectedIndexChanged, DelayedFeeEndSMSText3_2.SelectedIndexChanged
    End Sub

    Private Sub SMSAlarmText3_2_MouseWheel(sender As Object, e As MouseEventArgs) Handles SMSAlarmText3_2.MouseWheel, AddPaySMSText3_2.MouseWheel, DelayedFeeSMSText3_2.MouseWheel
        StopComboScroll(TabControl1.Height + 70, e)
    End Sub
#End Region

#Region "Numbers"
    ''' <summary>
    ''' The hours (0 to 23), days and the interval take digits only.
    ''' </summary>
    Private Sub NoSendSMSHour1_KeyPress(sender As Object, e As KeyPressEventArgs) Handles NoSendSMSHour1.KeyPress, NoSendSMSHour2.KeyPress, SMSAlarmTime.KeyPress, SMS_Send_Interval.KeyPress
        CheckMyInt(sender, e)
    End Sub

    ''' <summary>
    ''' The sums take a sign and decimals.
    ''' </summary>
    Private Sub SMSAlarmCash_KeyPress(sender As Object, e As KeyPressEventArgs) Handles SMSAlarmCash.KeyPress, SMSAlarmCash2.KeyPress, MinSMSsumm.KeyPress
        CheckMyInt2(sender, e)
    End Sub

    Private Sub NoSendSMSHour1_TextChanged(sender As Object, e As EventArgs) Handles NoSendSMSHour1.TextChanged, NoSendSMSHour2.TextChanged
        CheckInt(CType(sender, Control), True, 23, 0)
    End Sub

    Private Sub SMSAlarmTime_TextChanged(sender As Object, e As EventArgs) Handles SMSAlarmTime.TextChanged, SMSAlarmTime2.TextChanged, SMS_Send_Interval.TextChanged, MinSMSsumm.TextChanged
        CheckInt(CType(sender, Control), True)
    End Sub

    Private Sub SMSAlarmCash_TextChanged(sender As Object, e As EventArgs) Handles SMSAlarmCash.TextChanged, SMSAlarmCash2.TextChanged
        CheckInt(CType(sender, Control))
    End Sub

    ''' <summary>
    ''' A click on the interval's labels goes to its box.
    ''' </summary>
    Private Sub Label27_Click(sender As Object, e As EventArgs) Handles Label27.Click, Label28.Click
        SMS_Send_Interval.Focus()
    End Sub
#End Region

End Class
