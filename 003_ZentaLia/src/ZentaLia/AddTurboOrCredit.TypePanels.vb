' Edits one entry of seven kinds (turbo, delayed pay, pay, service, reservation, SMS, email) in a
' single dialog. Each kind has its own panel, and TypeText picks which panel is shown.
' TypeText_SelectedIndexChanged lays out that panel and resizes the form. NameText_TextChanged
' colors the name as good or bad, and FormClosing reads that color to refuse an OK close. OK first
' gives default values to non-numeric fields, then closes with DialogResult.OK, which triggers the
' FormClosing checks. Shown calls the dependent change handlers directly so the linked controls
' match whatever values were loaded before display.
Namespace ZentaLia
Partial Class AddTurboOrCredit
    Inherits System.Windows.Forms.Form

  Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
    ' With On Error Resume Next, a failing assignment is skipped and the remaining defaults are
    ' still applied.
    On Error Resume Next
    ' Defaults apply to every panel's fields, hidden or not: TurboLen falls back to 60,
    ' DelayedFeeLen to 10, and all others to 0, so "abc" in TurboLen becomes "60".
    If Not IsNumeric(TurboLen.Text) Then TurboLen.Text = "60"
    If Not IsNumeric(TurboProz.Text) Then TurboProz.Text = "0"
    If Not IsNumeric(TurboCost.Text) Then TurboCost.Text = "0"

    If Not IsNumeric(TurboPause.Text) Then TurboPause.Text = "0"

    If Not IsNumeric(DelayedFeeAddMoney.Text) Then DelayedFeeAddMoney.Text = "0"
    If Not IsNumeric(DelayedFeeAddDays.Text) Then DelayedFeeAddDays.Text = "0"
    If Not IsNumeric(DelayedFeeLen.Text) Then DelayedFeeLen.Text = "10"
    If Not IsNumeric(DelayedFeeCost.Text) Then DelayedFeeCost.Text = "0"

    If Not IsNumeric(StartCost.Text) Then StartCost.Text = "0"
    If Not IsNumeric(PaySize.Text) Then PaySize.Text = "0"
    If Not IsNumeric(ChangeServiceTerms.Text) Then ChangeServiceTerms.Text = "0"

    If Not IsNumeric(SMSInformStartCost.Text) Then SMSInformStartCost.Text = "0"
    If Not IsNumeric(SMSInformCost.Text) Then SMSInformCost.Text = "0"

    If Not IsNumeric(SMSInformCost.Text) Then SMSInformCost.Text = "0"

    ' DialogResult is set before Close so that FormClosing sees OK and runs the duplicate-name
    ' check, which may cancel this close.
    DialogResult = System.Windows.Forms.DialogResult.OK
    Close()
  End Sub

  Private Sub CButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CButton.Click
    ' Cancel skips the numeric defaults; FormClosing still runs, but its name check only acts when
    ' the result is OK.
    DialogResult = System.Windows.Forms.DialogResult.Cancel
    Close()
  End Sub

  Private Sub TypeText_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TypeText.SelectedIndexChanged
    ' Each index moves one panel to (12, 65), hides the other six and sets the form height to that
    ' panel's height plus 145, so a 300-high panel gives a 445-high form. Index -1 or any value
    ' above 6 matches no case and leaves the layout unchanged.
    Select Case TypeText.SelectedIndex
      Case 0
        TurboPanel.Location = New System.Drawing.Point(12, 65)
        TurboPanel.Visible = True
        EmailPanel.Visible = False
        SMSPanel.Visible = False
        ReservingPanel.Visible = False
        ServicePanel.Visible = False
        DelayedPayPanel.Visible = False
        PayPanel.Visible = False
        Me.Height = TurboPanel.Height + 145
      Case 1
        DelayedPayPanel.Location = New System.Drawing.Point(12, 65)
        DelayedPayPanel.Visible = True
        EmailPanel.Visible = False
        SMSPanel.Visible = False
        ReservingPanel.Visible = False
        ServicePanel.Visible = False
        TurboPanel.Visible = False
        PayPanel.Visible = False
        Me.Height = DelayedPayPanel.Height + 145

      Case 2
        PayPanel.Location = New System.Drawing.Point(12, 65)
        PayPanel.Visible = True
        EmailPanel.Visible = False
        SMSPanel.Visible = False
        ReservingPanel.Visible = False
        ServicePanel.Visible = False
        TurboPanel.Visible = False
        DelayedPayPanel.Visible = False
        Me.Height = PayPanel.Height + 145


      Case 3
        ServicePanel.Location = New System.Drawing.Point(12, 65)
        ServicePanel.Visible = True
        EmailPanel.Visible = False
        SMSPanel.Visible = False
        ReservingPanel.Visible = False
        PayPanel.Visible = False
        TurboPanel.Visible = False
        DelayedPayPanel.Visible = False
        Me.Height = ServicePanel.Height + 145

      Case 4
        ReservingPanel.Location = New System.Drawing.Point(12, 65)
        ReservingPanel.Visible = True
        EmailPanel.Visible = False
        SMSPanel.Visible = False
        ServicePanel.Visible = False
        PayPanel.Visible = False
        TurboPanel.Visible = False
        DelayedPayPanel.Visible = False
        Me.Height = ReservingPanel.Height + 145

      Case 5
        SMSPanel.Location = New System.Drawing.Point(12, 65)
        SMSPanel.Visible = True
        EmailPanel.Visible = False
        ReservingPanel.Visible = False
        ServicePanel.Visible = False
        PayPanel.Visible = False
        TurboPanel.Visible = False
        DelayedPayPanel.Visible = False
        Me.Height = SMSPanel.Height + 145

      Case 6
        EmailPanel.Location = New System.Drawing.Point(12, 65)
        EmailPanel.Visible = True
        SMSPanel.Visible = False
        ReservingPanel.Visible = False
        ServicePanel.Visible = False
        PayPanel.Visible = False
        TurboPanel.Visible = False
        DelayedPayPanel.Visible = False
        Me.Height = EmailPanel.Height + 145

    End Select
    ' Name coloring is rerun because the duplicate lookup depends on the selected type, so the
    ' same name can be free for one type and taken for another.
    NameText_TextChanged(Me, Nothing)
    ' If the form's bottom passes the working-area height, it moves up so its bottom edge meets
    ' that height. With an area 768 high and a form 900 high, tp is -132 and is clamped to 0.
    If Me.Top + Me.Height > My.Computer.Screen.WorkingArea.Height Then
      Dim tp As Integer = My.Computer.Screen.WorkingArea.Height - Me.Height
      If tp < 0 Then tp = 0
      Me.Top = tp
    End If
  End Sub
  Private Sub AddTurboOrCredit_BackgroundImageChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.BackgroundImageChanged
    ' Enabled is refreshed from Locked each time the background image changes.
    Me.Enabled = Not Locked

  End Sub
  Private Sub AddTurboOrCredit_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
    ' CashFromDaysMin always ends up zero or negative on close, Cancel included: non-numeric text
    ' becomes -500, a positive value is negated, and zero or negative values are kept.
    If Not IsNumeric(CashFromDaysMin.Text) Then
      CashFromDaysMin.Text = -500
    Else
      ' The text is converted to Single, so "12.5" becomes "-12.5" and "25" becomes "-25".
      If CType(CashFromDaysMin.Text, Single) > 0 Then CashFromDaysMin.Text = -CType(CashFromDaysMin.Text, Single)
    End If

    ' An empty name never blocks closing. Only a non-empty name that NameText_TextChanged colored
    ' Bad_Data_Color does, and e.Cancel then keeps the dialog open with focus on the name.
    If (DialogResult = System.Windows.Forms.DialogResult.OK) And (NameText.Text.Length > 0) And (NameText.ForeColor = Bad_Data_Color) Then
      MsgBox(Strings(294), MsgBoxStyle.Exclamation)
      NameText.Focus()
      e.Cancel = True
    End If
  End Sub
  Private Sub AddTurboOrCredit_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    On Error Resume Next
    ' The configured currency name is copied into every currency label across all panels.
    CurrencyLBL4.Text = MyParams.CurrencyName
    CurrencuName.Text = MyParams.CurrencyName
    CurrencuName2.Text = MyParams.CurrencyName
    CurrencuName3.Text = MyParams.CurrencyName
    CurrencuName6.Text = MyParams.CurrencyName
    CurrencuName5.Text = MyParams.CurrencyName
    CurrencuName7.Text = MyParams.CurrencyName
    Label49.Text = MyParams.CurrencyName
    CurrLBL.Text = MyParams.CurrencyName
    Label72.Text = MyParams.CurrencyName
    Label65.Text = MyParams.CurrencyName
    Label69.Text = MyParams.CurrencyName

    ' The form is centered as if it were 342 by 500. On a 1920 by 1040 area it lands at (789,
    ' 270); the later layout may change its height and move Top.
    Me.Width = 338
    Me.Location = New System.Drawing.Point((My.Computer.Screen.WorkingArea.Width - 342) / 2, (My.Computer.Screen.WorkingArea.Height - 500) / 2)

    ' MinDate set to Today stops the calendar from offering earlier dates.
    MonthCalendar1.MinDate = Today
    HH.SelectedIndex = 0
    MM.SelectedIndex = 0
    ' GlobalEnterDown is reset before Timer1 starts with a 10 ms interval.
    Timer1.Interval = 10
    GlobalEnterDown = False
    Timer1.Enabled = True

  End Sub
  Private Sub AddTurboOrCredit_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
  End Sub

  Private Sub AddTurboOrCredit_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
    ' Type 0 is chosen only when the caller selected none. Setting it raises
    ' TypeText_SelectedIndexChanged, which lays out the turbo panel.
    If TypeText.SelectedIndex = -1 Then TypeText.SelectedIndex = 0
    ' These handlers are called directly with Nothing so their dependent controls reflect the
    ' current values even when no change event fired while loading.
    PayAfterDay_SelectedIndexChanged(Me, Nothing)

    UseScript5_CheckedChanged(Me, Nothing)

    UseScript4_CheckedChanged(Me, Nothing)
    UseScript3_CheckedChanged(Me, Nothing)
    UseScript2_CheckedChanged(Me, Nothing)
    UseScript_CheckedChanged(Me, Nothing)


    ' Defaults are set only for unset combos, so a caller's preselected values are kept.
    If DayOrMonth2.SelectedIndex = -1 Then DayOrMonth2.SelectedIndex = 1
    If DayOrMonth0.SelectedIndex = -1 Then DayOrMonth0.SelectedIndex = 2
    If DayOrMonth3.SelectedIndex = -1 Then DayOrMonth3.SelectedIndex = 2

    SMSInformPayAfterDay_SelectedIndexChanged(Me, Nothing)
    EmailInformPayAfterDay_SelectedIndexChanged(Me, Nothing)

  End Sub

  ''' <summary>
  ''' Each numeric field pairs a KeyPress filter, CheckMyInt, with a TextChanged check, CheckInt.
  ''' Most fields pass True with bounds -32000 and 32000.
  ''' </summary>
  Private Sub TurboLen_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TurboLen.KeyPress
    CheckMyInt(sender, e)
  End Sub
  Private Sub TurboLen_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TurboLen.TextChanged
    CheckInt(sender, True, -32000, 32000)
  End Sub
  Private Sub TurboProz_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TurboProz.KeyPress
    CheckMyInt(sender, e)
  End Sub
  Private Sub TurboProz_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TurboProz.TextChanged
    CheckInt(sender, True, -32000, 32000)
  End Sub
  Private Sub TurboPause_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TurboPause.KeyPress
    CheckMyInt(sender, e)
  End Sub
  Private Sub TurboPause_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TurboPause.TextChanged
    CheckInt(sender, True, -32000, 32000)
  End Sub
  Private Sub TurboCost_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TurboCost.KeyPress
    CheckMyInt(sender, e)
  End Sub
  Private Sub TurboCost_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TurboCost.TextChanged
    CheckInt(sender, True, -32000, 32000)
  End Sub
  Private Sub DelayedFeeLen_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles DelayedFeeLen.KeyPress
    CheckMyInt(sender, e)
  End Sub
  Private Sub DelayedFeeLen_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DelayedFeeLen.TextChanged
    ' DelayedFeeLen passes False and an upper bound of 1, unlike the cost fields.
    CheckInt(sender, False, -32000, 1)
  End Sub
  Private Sub DelayedFeeCost_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles DelayedFeeCost.KeyPress
    CheckMyInt(sender, e)
  End Sub
  Private Sub DelayedFeeCost_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DelayedFeeCost.TextChanged
    CheckInt(sender, True, -32000, 32000)
  End Sub
  Private Sub DelayedFeeAddMoney_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles DelayedFeeAddMoney.KeyPress
    CheckMyInt(sender, e)
  End Sub
  Private Sub DelayedFeeAddMoney_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DelayedFeeAddMoney.TextChanged
    ' DelayedFeeAddMoney and DelayedFeeAddDays both pass False with an upper bound of 0.
    CheckInt(sender, False, -32000, 0)
  End Sub
  Private Sub DelayedFeeAddDays_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles DelayedFeeAddDays.KeyPress
    CheckMyInt(sender, e)
  End Sub
  Private Sub DelayedFeeAddDays_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DelayedFeeAddDays.TextChanged
    CheckInt(sender, False, -32000, 0)
  End Sub
  Private Sub NameText_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NameText.TextChanged
    ' A name equal to Tag always counts as good, so an entry keeping its own name is not flagged
    ' as a duplicate. Types 5 and 6 have no duplicate check and always count as good.
    If NameText.Text = NameText.Tag Then
      NameText.ForeColor = Good_Data_Color
    Else
      ' The selected index decides which collection is searched. Bad_Data_Color marks a name
      ' already present there, and FormClosing uses that color to block OK.
      Select Case TypeText.SelectedIndex
        Case 0 'Turbo
          ' Each Find function returns Nothing when the name is absent.
          NameText.ForeColor = If(IsNothing(FindTurboFromName(NameText.Text)), Good_Data_Color, Bad_Data_Color)
        Case 1 'DelayedPay
          NameText.ForeColor = If(IsNothing(FindDelayedPayFromName(NameText.Text)), Good_Data_Color, Bad_Data_Color)
        Case 2
          ' Index 2 uses the same service lookup as index 3.
          NameText.ForeColor = If(IsNothing(FindServiceIndex(NameText.Text)) Or (NameText.Text = NameText.Tag), Good_Data_Color, Bad_Data_Color)
        Case 3 'Servise
          NameText.ForeColor = If(IsNothing(FindServiceIndex(NameText.Text)) Or (NameText.Text = NameText.Tag), Good_Data_Color, Bad_Data_Color)
        Case 4 'Reserve
          NameText.ForeColor = If(IsNothing(FindReservationIndex(NameText.Text)) Or (NameText.Text = NameText.Tag), Good_Data_Color, Bad_Data_Color)
        Case Else
          NameText.ForeColor = Good_Data_Color
      End Select
    End If
  End Sub
  Private Sub CashFromDays_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CashFromDays.CheckedChanged
    ' Exactly one of the dynamic and static sum panels is visible at any time.
    DynamicSumPanel.Visible = CashFromDays.Checked
    StaticSumPanel.Visible = Not CashFromDays.Checked
  End Sub
  Private Sub TurboPanel_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles TurboPanel.Paint
  End Sub
  Private Sub TurboPanel_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles TurboPanel.Resize
  End Sub
  Friend Sub UseTelnet_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles UseTelnet.CheckedChanged
    TelnetBox.Enabled = UseTelnet.Checked
    TelnetBox.Visible = UseTelnet.Checked
    ' Height ends 12 below the telnet box when it is shown, or 6 below its top when hidden. With
    ' Panel2.Top 40, TelnetBox.Top 100 and height 80, that gives 232 against 146.
    ServicePanel.Height = If(TelnetBox.Enabled, Panel2.Top + TelnetBox.Top + 12 + TelnetBox.Height, Panel2.Top + TelnetBox.Top + 6)
    ' Layout is rerun so that the form height follows the new ServicePanel height when the service
    ' type is selected.
    TypeText_SelectedIndexChanged(Me, Nothing)
  End Sub

  Private Sub SVCName_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
    CheckName(sender, e)
  End Sub

  Private Sub TextBox2_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles PaySize2.KeyPress
    CheckMyInt(sender, e)
  End Sub
  Private Sub TextBox2_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PaySize2.TextChanged
    ' PaySize2 passes False but keeps the full -32000 to 32000 range.
    CheckInt(sender, False, -32000, 32000)
  End Sub
  Private Sub PaySize_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles PaySize.KeyPress
    CheckMyInt(sender, e)
  End Sub
  Private Sub PaySize_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PaySize.TextChanged
    CheckInt(sender, True, -32000, 32000)
  End Sub
  Private Sub ChangeServiceTerms_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles ChangeServiceTerms.KeyPress
    CheckMyInt(sender, e)
  End Sub
  Private Sub ChangeTarifTerms2_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChangeServiceTerms.TextChanged
    CheckInt(sender, True, -32000, 32000)
  End Sub
  Private Sub StartCost_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles StartCost.KeyPress
    CheckMyInt(sender, e)
  End Sub
  Private Sub StartCost_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StartCost.TextChanged
    CheckInt(sender, True, -32000, 32000)
  End Sub
  Private Sub Label12_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label12.Click
    MsgBox(Strings(237), MsgBoxStyle.Information)
  End Sub
  Private Sub PersButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PersButton.Click
    ' The current selection is saved before the dialog so the refilled list can restore it after
    ' the telnet connections have been edited.
    Dim ts As String = TelnetConnectionsList.Text
    Dim rFrm As New TelnetsForm
    rFrm.ShowDialog()
    ' A form shown with ShowDialog is not disposed on close, so it is disposed here.
    rFrm.Dispose()
    rFrm = Nothing
    FillTelnetConnections(TelnetConnectionsList, ts)
  End Sub
  ''' <summary>
  ''' LinkedGUIDs starts empty and is reachable from elsewhere in the assembly; nothing in this
  ''' class reads it.
  ''' </summary>
  Friend LinkedGUIDs As New List(Of Int64)
  Public Sub New()
    ' ReadTranslation is called before InitializeComponent creates the controls.
    SLC.ReadTranslation(Me)

    InitializeComponent()
    ' Add any initialization after the InitializeComponent() call.
    FillTelnetConnections(TelnetConnectionsList, "")
    ' Every telnet list starts with an empty selection, and every script list is filled with ""
    ' and True.
    FillTelnetConnections(TelnetConnectionsList2, "")
    FillTelnetConnections(TelnetConnectionsList3, "")
    FillTelnetConnections(TelnetConnectionsList4, "")
    FillTelnetConnections(TelnetConnectionsList5, "")

    FillScriptsLists(ScriptsList1, "", True)
    FillScriptsLists(ScriptsList2, "", True)
    FillScriptsLists(ScriptsList2_1, "", True)
    FillScriptsLists(ScriptsList2_2, "", True)
    FillScriptsLists(ScriptsList3_1, "", True)
    FillScriptsLists(ScriptsList3_2, "", True)
    FillScriptsLists(ScriptsList4_1, "", True)
    FillScriptsLists(ScriptsList4_2, "", True)
    FillScriptsLists(ScriptsList5_1, "", True)
    FillScriptsLists(ScriptsList5_2, "", True)
  End Sub
  Private Sub ReservingCost_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles ReservingCost.KeyPress
    ' ReservingCost uses the same filter and full-range check as the other cost fields.
    CheckMyInt(sender, e)
  End Sub
  Private Sub ReservingCost_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ReservingCost.TextChanged
    CheckInt(sender, True, -32000, 32000)
  End Sub
  Private Sub MaxReservingDays_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MaxReservingDays.KeyPress
    ' MaxReservingDays filters keys with the same CheckMyInt call as the other numeric fields.
    CheckMyInt(sender, e)
  End Sub

End Class
End Namespace
