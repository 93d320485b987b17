' Event handlers for a settings dialog: they send numeric text boxes through CheckMyInt/CheckInt,
' rearrange dependent panels when combo boxes and check boxes change, and open popup checklists.
' Layout changes cascade through direct handler calls, for example PayAfterDay2 →
' UseScript2_CheckedChanged → UseTelnet2_CheckedChanged → TypeText_SelectedIndexChanged. Each step
' places controls from the Top values set by the step before, then resizes its containing panel.
' Two popup pickers share one pattern: show a MenuForm non-modally, pump messages until it hides,
' then rebuild LinkedGUIDs or MyRootService2 from the checked items. SetTime and
' TimePanel2_VisibleChanged keep the date and time fields on a five-minute grid and move them
' forward when the stored time has already passed.
Namespace ZentaLia
Partial Friend Class AddTurboOrCredit
    Inherits System.Windows.Forms.Form

    Private Sub MaxReservingDays_TextChanged(sender As Object, e As System.EventArgs) Handles MaxReservingDays.TextChanged
        ' KeyPress handlers pair CheckMyInt with a TextChanged handler that calls CheckInt on the
        ' same box; the range arguments differ per field and are passed exactly as written.
        CheckInt(sender, True, -32000, 32000)
    End Sub

    Private Sub MinReservingDays_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles MinReservingDays.KeyPress
        CheckMyInt(sender, e)
    End Sub

    Private Sub MinReservingDays_TextChanged(sender As Object, e As System.EventArgs) Handles MinReservingDays.TextChanged
        CheckInt(sender, True, -32000, 32000)
    End Sub

    ''' <summary>
    ''' Index 3 shows the time panel and index 0 shows the date panel. Index 0 also narrows the
    ''' combo to 96 pixels so the date panel fits beside it; every other index uses 204.
    ''' </summary>
    Private Sub PayAfterDay2_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PayAfterDay2.SelectedIndexChanged
        TimePanel2.Visible = PayAfterDay2.SelectedIndex = 3
        DatePanel.Visible = PayAfterDay2.SelectedIndex = 0
        PayAfterDay2.Width = If(PayAfterDay2.SelectedIndex = 0, 96, 204)

        ' For indexes 0 to 2 the tariff button sits one row (26 px) under the combo. For index 3
        ' and above it drops below the now visible time panel with a 6 px gap.
        SMSTarifs2.Top = If(PayAfterDay2.SelectedIndex < 3, PayAfterDay2.Top + 26, TimePanel2.Top + TimePanel2.Height + 6)

        ' Re-runs the script/telnet layout so those controls move with the new panel visibility;
        ' TimePanel2.Visible must already be set here because that layout reads it.
        UseScript2_CheckedChanged(Me, Nothing)
    End Sub


    Private Sub TarifFeeDate_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles GetoutAfterPeriod2.KeyPress
        CheckMyInt(sender, e)
    End Sub

    Private Sub TarifFeeDate_TextChanged(sender As Object, e As System.EventArgs) Handles GetoutAfterPeriod2.TextChanged
        CheckInt(sender, False, -32000, 1)
    End Sub

    ''' <summary>
    ''' Fills the calendar and the HH/MM boxes from a date string, or from the current moment when
    ''' the string is not a date; errors are skipped.
    ''' </summary>
    Friend Sub SetTime(ByVal MyTime As String)
        On Error Resume Next

        'Установка времени
        If IsDate(MyTime) Then 'MyTime = "30.12.99 6:20"
            Dim UseD As Date = CDate(MyTime)
            MonthCalendar1.SetDate(UseD)

            Dim MyHour As String = UseD.Hour
            Dim MyMinute As String = UseD.Minute

            ' Integer division rounds the minute down to a multiple of five, e.g. 23 \ 5 = 4, and
            ' 4 * 5 = 20.
            MyMinute = (CInt(MyMinute) \ 5) * 5

            ' Pads to two digits, so hour 6 becomes "06" and a rounded minute of 0 becomes "00".
            If MyHour.Length = 1 Then MyHour = "0" & MyHour
            If MyMinute.Length = 1 Then MyMinute = "0" & MyMinute

            HH.Text = MyHour
            MM.Text = MyMinute
        Else
            MonthCalendar1.SetDate(Today)

            Dim MyHour As String = Now.Hour
            Dim MyMinute As String = Now.Minute

            MyMinute = (CInt(MyMinute) \ 5) * 5

            If MyHour.Length = 1 Then MyHour = "0" & MyHour
            If MyMinute.Length = 1 Then MyMinute = "0" & MyMinute

            HH.Text = MyHour
            MM.Text = MyMinute
        End If

    End Sub

    Private Sub TimePanel2_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimePanel2.VisibleChanged
        If TimePanel2.Visible Then
            ' Adds the HH and MM text (converted implicitly from string) to the selected calendar
            ' day; if that moment is already past, the picker is reset to the same clock time
            ' tomorrow.
            If Now > MonthCalendar1.SelectionRange.Start _
                    .AddHours(HH.Text) _
                    .AddMinutes(MM.Text) Then
                SetTime(CStr(Now.AddDays(1)))
            End If
        End If
    End Sub

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        On Error Resume Next
        ' A tick can still arrive while the form is being torn down, so a disposed form does
        ' nothing.
        If Me.IsDisposed Then Exit Sub

        ' Responds only while this form has focus. The Enter flag is cleared before calling OK so
        ' that one held key press confirms once, not on every tick.
        If GetForegroundWindow = Me.Handle Then
            If GlobalCtrlDown And GlobalEnterDown Then
                GlobalEnterDown = False

                OKButton_Click(Me, Nothing)
            End If
        End If
    End Sub

    Private Sub CashFromDaysMin_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles CashFromDaysMin.KeyPress
        CheckMyInt(sender, e)
    End Sub

    Private Sub CashFromDaysMin_TextChanged(sender As Object, e As System.EventArgs) Handles CashFromDaysMin.TextChanged
        CheckInt(sender, False, 0, 32000)
    End Sub

    Private Sub TextBox1_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs)
        CheckMyInt(sender, e)
    End Sub

    Private Sub TextBox1_TextChanged(sender As Object, e As System.EventArgs)
        CheckInt(sender, True, -32000, 32000)
    End Sub

    Private Sub TextBox3_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles SMSInformCost.KeyPress
        CheckMyInt(sender, e)
    End Sub

    Private Sub TextBox3_TextChanged(sender As Object, e As System.EventArgs) Handles SMSInformCost.TextChanged
        CheckInt(sender, True, -32000, 32000)
    End Sub

    ''' <summary>
    ''' Shows the script box only when checked and stacks the telnet check box and box below it.
    ''' Offsets: +12 for the check box and +30 for the box, plus the script box height when it is
    ''' shown.
    ''' </summary>
    Friend Sub UseScript_CheckedChanged(sender As Object, e As System.EventArgs) Handles UseScript.CheckedChanged
        ScriptBox.Enabled = UseScript.Checked

        If ScriptBox.Enabled Then
            UseTelnet.Top = UseScript.Top + UseScript.Height + ScriptBox.Height + 12
            TelnetBox.Top = UseScript.Top + UseScript.Height + ScriptBox.Height + 30
            ScriptBox.Visible = True
        Else
            UseTelnet.Top = UseScript.Top + UseScript.Height + 12
            TelnetBox.Top = UseScript.Top + UseScript.Height + 30
            ScriptBox.Visible = False
        End If

        ' Passes the new telnet positions on to the telnet handler, which sizes its panel from
        ' them.
        UseTelnet_CheckedChanged(Me, Nothing)
    End Sub

    Private Sub AddScript2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles AddScript2.Click
        On Error Resume Next

        ' The current combo texts are captured before the modal editor opens, so both lists can be
        ' refilled around the previous choices when it closes.
        Dim MyCount As Integer = MyParams.ScriptsList.Count
        Dim LastText1 As String = ScriptsList1.Text
        Dim LastText2 As String = ScriptsList2.Text
        ' Opens the shared group form on tab index 5, preselecting the first combo's text;
        ' ShowDialog blocks until the user closes it.
        MyGroupForm.TabControl1.SelectTab(5)
        MyGroupForm.SelectAfeterShow = ScriptsList1.Text
        MyGroupForm.ShowDialog()

        FillScriptsLists(ScriptsList1, LastText1, True)
        FillScriptsLists(ScriptsList2, LastText2, True)
    End Sub

    ''' <summary>
    ''' Label2, Label38 and Label74 all show the same Strings(237) message.
    ''' </summary>
    Private Sub Label2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label2.Click
        MsgBox(Strings(237), MsgBoxStyle.Information)
    End Sub

    Private Sub Label38_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label38.Click
        MsgBox(Strings(237), MsgBoxStyle.Information)
    End Sub

    ''' <summary>
    ''' Same flow as AddScript2_Click, but for the second pair of script combos.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        On Error Resume Next

        Dim MyCount As Integer = MyParams.ScriptsList.Count
        Dim LastText1 As String = ScriptsList2_1.Text
        Dim LastText2 As String = ScriptsList2_2.Text
        MyGroupForm.TabControl1.SelectTab(5)
        MyGroupForm.SelectAfeterShow = ScriptsList2_1.Text
        MyGroupForm.ShowDialog()

        FillScriptsLists(ScriptsList2_1, LastText1, True)
        FillScriptsLists(ScriptsList2_2, LastText2, True)
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        ' The telnet editor runs modally and is disposed before the combo is refilled with the
        ' previous text passed in.
        Dim LastText As String = TelnetConnectionsList2.Text
        Dim MyForm As New TelnetsForm
        MyForm.ShowDialog()
        MyForm.Dispose()
        MyForm = Nothing
        FillTelnetConnections(TelnetConnectionsList2, LastText)
    End Sub

    Private Sub UseScript2_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles UseScript2.CheckedChanged
        ' Enabled is set first because the branch below tests ScriptBox2.Enabled rather than the
        ' check box.
        ScriptBox2.Enabled = UseScript2.Checked

        If ScriptBox2.Enabled Then
            ' Places the check box below PayAfterDay2, plus the time panel and its 6 px gap when
            ' shown, plus one 26 px row. Example with Top 10, Height 21 and the time panel hidden:
            ' 10+21+12+0+26 = 69 for the check box and 10+21+30+26 = 87 for the script box.
            UseScript2.Top = PayAfterDay2.Top + PayAfterDay2.Height + 12 + If(TimePanel2.Visible, TimePanel2.Height + 6, 0) + 26
            ScriptBox2.Top = PayAfterDay2.Top + PayAfterDay2.Height + 30 + If(TimePanel2.Visible, TimePanel2.Height + 6, 0) + 26

            ' UseScript2.Top must be assigned before these lines, since the telnet controls are
            ' placed relative to it.
            UseTelnet2.Top = UseScript2.Top + UseScript2.Height + ScriptBox2.Height + 12
            TelnetBox2.Top = UseScript2.Top + UseScript2.Height + ScriptBox2.Height + 30
        Else
            UseScript2.Top = PayAfterDay2.Top + PayAfterDay2.Height + 12 + If(TimePanel2.Visible, TimePanel2.Height + 6, 0) + 26
            ScriptBox2.Top = PayAfterDay2.Top + PayAfterDay2.Height + 30 + If(TimePanel2.Visible, TimePanel2.Height + 6, 0) + 26

            UseTelnet2.Top = UseScript2.Top + UseScript2.Height + 12
            TelnetBox2.Top = UseScript2.Top + UseScript2.Height + 30
        End If

        ScriptBox2.Visible = UseScript2.Checked

        UseTelnet2_CheckedChanged(Me, Nothing)
    End Sub

    Private Sub UseTelnet2_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles UseTelnet2.CheckedChanged
        TelnetBox2.Enabled = UseTelnet2.Checked
        TelnetBox2.Visible = TelnetBox2.Enabled
        ' The panel grows to the bottom of the telnet box (+12) when it is shown, or just past its
        ' top (+6) when hidden, plus the bottom strip. Example: Top 150, Height 60, DownPanel 40
        ' gives 262 shown and 196 hidden.
        PayPanel.Height = (If(TelnetBox2.Enabled, TelnetBox2.Top + 12 + TelnetBox2.Height, TelnetBox2.Top + 6)) + DownPanel.Height

        TypeText_SelectedIndexChanged(Me, Nothing)
    End Sub

    Private Sub Button3_Click(sender As System.Object, e As System.EventArgs)
        MsgBox(ScriptBox2.Location.ToString & " " & ScriptBox2.Visible)
    End Sub

    ''' <summary>
    ''' Shared picker for SMSTarifs, SMSTarifs2, SMSTarifs3 and EmailTarifs3: all four edit the same
    ''' LinkedGUIDs list. The sender must be a control, because its Width and Left are read
    ''' late-bound.
    ''' </summary>
    Private Sub SMSTarifs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SMSTarifs.Click
        On Error Resume Next

        Dim ItemHeight As Integer
        Dim ScrollWidth As Integer

        Dim MenuFrom2 As New MenuForm
        Dim MyList As New List(Of ListViewItem)

        MenuFrom2.CustomPos = True

        MenuFrom2.MenuList.BeginUpdate()

        ' Archived tariffs are left out. Each entry is pre-checked when its GUID is already
        ' linked, and its ImageIndex (8 tariff, 9 group, 41 fixed entry) is what later tells the
        ' read-back loop how to treat it.
        For i = 0 To MyParams.Tarifs.Count - 1
            If Not MyParams.Tarifs(i).Archive Then
                Dim MyItem As New ListViewItem(MyParams.Tarifs(i).Name)
                MyItem.Checked = LinkedGUIDs.IndexOf(MyParams.Tarifs(i).GUID) > -1
                MyItem.ImageIndex = 8
                MyItem.Tag = MyParams.Tarifs(i).GUID
                MyList.Add(MyItem)
            End If
        Next

        For i = 0 To MyParams.Groups.Count - 1
            Dim MyItem As New ListViewItem(MyParams.Groups(i).Name)
            MyItem.Checked = LinkedGUIDs.IndexOf(MyParams.Groups(i).GUID) > -1
            MyItem.Tag = MyParams.Groups(i).GUID
            MyItem.ImageIndex = 9
            MyList.Add(MyItem)
        Next

        ' One fixed extra entry is tagged with the literal 12211221122112 instead of a GUID, and
        ' is re-added under that same value when checked.
        Dim MyItem2 As New ListViewItem(Strings(1188))
        MyItem2.Checked = LinkedGUIDs.IndexOf(12211221122112) > -1
        MyItem2.Tag = 12211221122112
        MyItem2.ImageIndex = 41
        MyList.Add(MyItem2)

        MenuFrom2.Items.AddRange(MyList)
        MenuFrom2.MenuList.EndUpdate()

        ItemHeight = GetSystemMetrics(4)
        ScrollWidth = GetSystemMetrics(33)
        ItemHeight = ItemHeight + (ScrollWidth + 2)

        ' The popup matches the button's width. Its height is 18 px per item plus 28, capped at
        ' 600: 10 items give 208, and 40 items would give 748 and are cut to 600.
        Dim NewSize As Point = New Point(sender.Width, 18 * MenuFrom2.Items.Count + 28)
        If NewSize.Y > 600 Then NewSize.Y = 600

        ' Horizontally it sits at the form's left plus the button's left plus a margin; vertically
        ' it sits 10 px below the cursor.
        Dim NewLoc As Size = New Size(Me.Left + sender.Left + (ScrollWidth * 2) + 12, Cursor.Position.Y + 10)

        MenuFrom2.Size = NewSize
        MenuFrom2.Location = NewLoc

        MenuFrom2.MenuList.Columns(0).Width = MenuFrom2.Width - 24

        MenuFrom2.Show()
        ' A random 10-digit caption gives AppActivate a unique window title to bring the popup to
        ' the front.
        MenuFrom2.Text = GetRandomString(10, "0", "1", "2", "3", "4", "5", "6", "7", "8", "9")
        AppActivate(MenuFrom2.Text)
        ' Sleeping and pumping messages until the popup hides makes it act modally while this
        ' method waits to read its check marks.
        Do While MenuFrom2.Visible
            Threading.Thread.Sleep(1)
            Application.DoEvents()
        Loop

        ' The link list is rebuilt from scratch, so unchecking an entry removes it. Tariffs and
        ' groups are looked up again by GUID, and only those still found are added.
        LinkedGUIDs.Clear()
        For i = 0 To MenuFrom2.Items.Count - 1
            Dim MyItem As ListViewItem = MenuFrom2.Items(i)
            If MyItem.Checked Then
                Select Case MyItem.ImageIndex
                    Case 8
                        Dim MyTarif As Settings.TarifInfo = FindTarifIndexFromGUID(MyItem.Tag)
                        If Not IsNothing(MyTarif) Then LinkedGUIDs.Add(MyTarif.GUID)
                    Case 9
                        Dim MyGroup As Settings.GroupInfo = FindGroupIndexFromGUID(MyItem.Tag)
                        If Not IsNothing(MyGroup) Then LinkedGUIDs.Add(MyGroup.GUID)
                    Case 41
                        LinkedGUIDs.Add(12211221122112)
                End Select
            End If
        Next

        MenuFrom2.Dispose()
    End Sub

    ''' <summary>
    ''' SMSTarifs2 reuses the shared picker with itself as sender, so the popup is sized and placed
    ''' from this button.
    ''' </summary>
    Private Sub Button3_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SMSTarifs2.Click
        SMSTarifs_Click(sender, Nothing)
    End Sub

    Private Sub SMSTarifs3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SMSTarifs3.Click
        SMSTarifs_Click(sender, Nothing)
    End Sub

    Private Sub AsTarifCost_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AsTarifCost.CheckedChanged
        ' Checking AsTarifCost locks MinBalPanel.
        MinBalPanel.Enabled = Not AsTarifCost.Checked
    End Sub

    Private Sub SMSInformStartCost_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles SMSInformStartCost.KeyPress
        CheckMyInt(sender, e)
    End Sub

    Private Sub SMSInformStartCost_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SMSInformStartCost.TextChanged
        CheckInt(sender, True, -32000, 32000)
    End Sub

    Private Sub DisableAfterNpays_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DisableAfterNpays.CheckedChanged
        ' The payment limit box is editable only while the matching option is checked.
        PaysLimit.Enabled = DisableAfterNpays.Checked
    End Sub

    Private Sub PaysLimit_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles PaysLimit.KeyPress
        CheckMyInt(sender, e)
    End Sub

    Private Sub PaysLimit_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PaysLimit.TextChanged
        CheckInt(sender, True, -32000, 32000)
    End Sub

    Private Sub TextBox1_KeyPress1(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles FastReturn_NoFee_Size.KeyPress
        CheckMyInt(sender, e)
    End Sub

    Private Sub TextBox1_TextChanged_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FastReturn_NoFee_Size.TextChanged
        On Error Resume Next
        ' Validation runs only when DelayedFeeLen holds a number once its decimal separator is
        ' normalised. That value, converted with CLng (rounding to a whole number), becomes the
        ' third argument to CheckInt for this box.
        If IsNumeric(DelayedFeeLen.Text.Replace(BadDecimalSeparator, GoodDecimalSeparator)) Then CheckInt(sender, False, CLng(DelayedFeeLen.Text.Replace(BadDecimalSeparator, GoodDecimalSeparator)), 1)
    End Sub

    Private Sub FastReturn_NoFee_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FastReturn_NoFee.CheckedChanged
        ' The size box is editable only while the option is checked.
        FastReturn_NoFee_Size.Enabled = FastReturn_NoFee.Checked
    End Sub

    Private Sub ServiceFeeDate_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles ServiceFeeDate.KeyPress
        CheckMyInt(sender, e)
    End Sub

    Private Sub ServiceFeeDate_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ServiceFeeDate.TextChanged
        CheckInt(sender, False, 31, 1)
    End Sub

    Friend Sub PayAfterDay_SelectedIndexChanged(sender As Object, e As EventArgs) Handles PayAfterDay.SelectedIndexChanged
        ' Panel3 must be updated before DayOrMonth2's handler runs, because that handler reads
        ' Panel3.Visible to place Panel1 and Panel2.
        Panel3.Visible = PayAfterDay.SelectedIndex = 1
        DayOrMonth2_SelectedIndexChanged(Me, Nothing)

        ' PartFee needs both PayAfterDay index 1 and DayOrMonth2 index 0; the same rule sits in
        ' both handlers so a change to either combo updates it.
        PartFee.Enabled = (PayAfterDay.SelectedIndex = 1) And (DayOrMonth2.SelectedIndex = 0)

    End Sub

    Private Sub DayOrMonth2_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DayOrMonth2.SelectedIndexChanged
        ' Panel1 appears only when both conditions hold; in WinForms, Visible reads false while
        ' any parent is hidden.
        Panel1.Visible = (DayOrMonth2.SelectedIndex = 0) And Panel3.Visible

        ' Panel2 stacks under the lowest visible block: 2 px under Panel1, 5 px under Panel3, or 5
        ' px under the combo when neither is shown.
        If Panel1.Visible Then
            Panel2.Top = Panel1.Top + Panel1.Height + 2
        ElseIf Panel3.Visible Then
            Panel2.Top = Panel3.Top + Panel3.Height + 5
        Else
            Panel2.Top = PayAfterDay.Top + PayAfterDay.Height + 5
        End If

        ' Passes the new Panel2 position on to the telnet layout handler.
        UseTelnet_CheckedChanged(Me, Nothing)

        PartFee.Enabled = (PayAfterDay.SelectedIndex = 1) And (DayOrMonth2.SelectedIndex = 0)
    End Sub

    Private Sub TextBox1_KeyPress2(sender As Object, e As KeyPressEventArgs) Handles ServiceFeeDate0.KeyPress
        CheckMyInt(sender, e)
    End Sub

    Private Sub TextBox1_TextChanged_2(sender As Object, e As EventArgs) Handles ServiceFeeDate0.TextChanged
        CheckInt(sender, False, 31, 1)
    End Sub


    Friend Sub SMSInformPayAfterDay_SelectedIndexChanged(sender As Object, e As EventArgs) Handles SMSInformPayAfterDay.SelectedIndexChanged
        ' Panel4 appears only for index 1, and must be set before DayOrMonth0 runs because that
        ' handler reads it.
        Panel4.Visible = SMSInformPayAfterDay.SelectedIndex = 1
        DayOrMonth0_SelectedIndexChanged(Me, Nothing)
    End Sub

    Friend Sub DayOrMonth0_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DayOrMonth0.SelectedIndexChanged
        Dim ShowD As Boolean = (SMSInformPayAfterDay.SelectedIndex = 0) And Panel4.Visible

        ' Panel5 appears only for DayOrMonth0 index 0 while Panel4 is visible.
        Panel5.Visible = (DayOrMonth0.SelectedIndex = 0) And Panel4.Visible

        ' SMSTarifs3 goes under the lowest shown block: flush under Panel5, 5 px under Panel4, or
        ' 5 px under the combo.
        If ShowD Then
            SMSTarifs3.Top = Panel5.Top + Panel5.Height + 2
        ElseIf Panel5.Visible Then
            SMSTarifs3.Top = Panel5.Top + Panel5.Height
        ElseIf Panel4.Visible Then
            SMSTarifs3.Top = Panel4.Top + Panel4.Height + 5
        Else
            SMSTarifs3.Top = SMSInformPayAfterDay.Top + SMSInformPayAfterDay.Height + 5
        End If

        ' The SMS panel ends 6 px below the button, e.g. Top 80 and Height 23 give 109.
        SMSPanel.Height = SMSTarifs3.Top + SMSTarifs3.Height + 6

        ' The unified layout pass runs last so it sees the new SMS panel height.
        TypeText_SelectedIndexChanged(Me, Nothing)
    End Sub

    Private Sub EmailTarifs3_Click(sender As System.Object, e As System.EventArgs) Handles EmailTarifs3.Click
        SMSTarifs_Click(sender, Nothing)
    End Sub

    Private Sub EmailInformPayAfterDay_SelectedIndexChanged(sender As Object, e As EventArgs) Handles EmailInformPayAfterDay.SelectedIndexChanged
        ' Panel7 appears only for index 1, and is set before DayOrMonth3 reads it.
        Panel7.Visible = EmailInformPayAfterDay.SelectedIndex = 1
        DayOrMonth3_SelectedIndexChanged(Me, Nothing)
    End Sub

    Private Sub DayOrMonth3_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DayOrMonth3.SelectedIndexChanged
        Dim ShowD As Boolean = (EmailInformPayAfterDay.SelectedIndex = 0) And Panel7.Visible

        ' Panel8 appears only for DayOrMonth3 index 0 while Panel7 is visible.
        Panel8.Visible = (DayOrMonth3.SelectedIndex = 0) And Panel7.Visible

        If ShowD Then
            EmailTarifs3.Top = Panel8.Top + Panel8.Height + 2
        ElseIf Panel8.Visible Then
            EmailTarifs3.Top = Panel8.Top + Panel8.Height
        ElseIf Panel7.Visible Then
            EmailTarifs3.Top = Panel7.Top + Panel7.Height + 5
        Else
            EmailTarifs3.Top = EmailInformPayAfterDay.Top + EmailInformPayAfterDay.Height + 5
        End If

        ' The email panel ends 6 px below the tariff button, and EmailConfig is kept on the same
        ' row as that button.
        EmailPanel.Height = EmailTarifs3.Top + EmailTarifs3.Height + 6
        EmailConfig.Top = EmailTarifs3.Top

        TypeText_SelectedIndexChanged(Me, Nothing)
    End Sub

    Private Sub EmailInformStartCost_KeyPress(sender As Object, e As KeyPressEventArgs) Handles EmailInformStartCost.KeyPress
        CheckMyInt(sender, e)
    End Sub

    Private Sub EmailInformStartCost_TextChanged(sender As Object, e As EventArgs) Handles EmailInformStartCost.TextChanged
        CheckInt(sender, True, -32000, 32000)
    End Sub

    Private Sub EmailInformCost_KeyPress(sender As Object, e As KeyPressEventArgs) Handles EmailInformCost.KeyPress
        CheckMyInt(sender, e)
    End Sub

    Private Sub EmailInformCost_TextChanged(sender As Object, e As EventArgs) Handles EmailInformCost.TextChanged
        CheckInt(sender, True, -32000, 32000)
    End Sub

    Private Sub ServiceFeeDate3_KeyPress(sender As System.Object, e As System.Windows.Forms.KeyPressEventArgs) Handles ServiceFeeDate3.KeyPress
        CheckMyInt(sender, e)
    End Sub

    Private Sub ServiceFeeDate3_TextChanged(sender As System.Object, e As System.EventArgs) Handles ServiceFeeDate3.TextChanged
        CheckInt(sender, True, 31, 1)
    End Sub

    Private Sub EmailConfig_Click(sender As System.Object, e As System.EventArgs) Handles EmailConfig.Click
        ' The mail settings editor runs modally and is disposed once it closes.
        Dim MyForm As New MailConfig
        MyForm.ShowDialog()
        MyForm.Dispose()
        MyForm = Nothing
    End Sub

    Private Sub Label70_Click(sender As System.Object, e As System.EventArgs) Handles Label70.Click

    End Sub

    Private Sub Label70_TextChanged(sender As System.Object, e As System.EventArgs) Handles Label70.TextChanged

    End Sub

    Private Sub PayOnEnable_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles PayOnEnable.CheckedChanged

    End Sub

    Private Sub CurrLBL2_Click(sender As System.Object, e As System.EventArgs)

    End Sub

    Private Sub CurrLBL2_TextChanged(sender As System.Object, e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' Picker for the services in MyRootService2, using the same popup pattern as SMSTarifs_Click;
    ''' any exception is logged instead of shown.
    ''' </summary>
    Private Sub RootService2_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles RootService2.LinkClicked
        Try
            Dim ItemHeight As Integer
            Dim ScrollWidth As Integer

            Dim MenuForm2 As New MenuForm
            Dim MyList As New List(Of ListViewItem)

            MenuForm2.CustomPos = True

            MenuForm2.MenuList.BeginUpdate()

            For i = 0 To MyParams.ClientServices.Count - 1
                ' The service whose GUID equals OnOff.Tag is left out. An entry is pre-checked
                ' when its GUID is already chosen or its name matches RootService's text.
                If MyParams.ClientServices(i).GUID <> OnOff.Tag Then
                    Dim MyItem As New ListViewItem(MyParams.ClientServices(i).Name)
                    MyItem.Checked = (MyRootService2.IndexOf(MyParams.ClientServices(i).GUID) > -1) Or (MyParams.ClientServices(i).Name = RootService.Text)
                    MyItem.ImageIndex = 10
                    MyItem.Tag = MyParams.ClientServices(i).GUID
                    MyList.Add(MyItem)
                End If
            Next

            MenuForm2.Items.AddRange(MyList)
            MenuForm2.MenuList.EndUpdate()

            ItemHeight = GetSystemMetrics(4)
            ScrollWidth = GetSystemMetrics(33)
            ItemHeight = ItemHeight + (ScrollWidth + 2)

            Dim NewSize As Point = New Point(sender.Width, 18 * MenuForm2.Items.Count + 28)
            If NewSize.Y > 600 Then NewSize.Y = 600

            Dim NewLoc As Size = New Size(Me.Left + sender.Left + (ScrollWidth * 2) + 12, Cursor.Position.Y + 10)

            MenuForm2.Size = NewSize
            MenuForm2.Location = NewLoc

            MenuForm2.MenuList.Columns(0).Width = MenuForm2.Width - 24

            MenuForm2.Show()
            MenuForm2.Text = GetRandomString(10, "0", "1", "2", "3", "4", "5", "6", "7", "8", "9")
            AppActivate(MenuForm2.Text)
            Do While MenuForm2.Visible
                Threading.Thread.Sleep(1)
                Application.DoEvents()
            Loop

            ' The selection is rebuilt in list order, so the first checked service becomes the one
            ' named on the link.
            MyRootService2.Clear()

            For i = 0 To MenuForm2.Items.Count - 1
                Dim MyItem As ListViewItem = MenuForm2.Items(i)
                If MyItem.Checked Then
                    MyRootService2.Add(MyItem.Tag)
                End If
            Next

            MenuForm2.Dispose()

            ' With several picks the link shows the first name plus a count, e.g. three services
            ' give "Name   (+ 2)". With none it shows Strings(1245), and if the first GUID is not
            ' found the text stays as it was.
            If MyRootService2.Count > 0 Then
                Dim MyService As Settings.CustomServiceInfo = FindServiceIndexFromGUID(MyRootService2(0))
                If Not IsNothing(MyService) Then
                    RootService2.Text = MyService.Name
                    If MyRootService2.Count > 1 Then RootService2.Text = RootService2.Text & "   (+ " & CStr(MyRootService2.Count - 1) & ")"
                End If
            Else
                RootService2.Text = Strings(1245)
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Private Sub Label74_Click(sender As System.Object, e As System.EventArgs) Handles Label74.Click
        MsgBox(Strings(237), MsgBoxStyle.Information)
    End Sub

    Private Sub UseScript3_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles UseScript3.CheckedChanged
        ' Same stacking as UseScript_CheckedChanged: the telnet controls move down by the script
        ' box height when it is shown.
        ScriptBox3.Enabled = UseScript3.Checked

        If ScriptBox3.Enabled Then
            UseTelnet3.Top = UseScript3.Top + UseScript3.Height + ScriptBox3.Height + 12
            TelnetBox3.Top = UseScript3.Top + UseScript3.Height + ScriptBox3.Height + 30
            ScriptBox3.Visible = True
        Else
            UseTelnet3.Top = UseScript3.Top + UseScript3.Height + 12
            TelnetBox3.Top = UseScript3.Top + UseScript3.Height + 30
            ScriptBox3.Visible = False
        End If

        UseTelnet3_CheckedChanged(Me, Nothing)
    End Sub

    Private Sub UseTelnet3_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles UseTelnet3.CheckedChanged
        TelnetBox3.Enabled = UseTelnet3.Checked
        TelnetBox3.Visible = UseTelnet3.Checked

        ' Unlike PayPanel, DelayedPayPanel has no bottom strip added: it ends 12 px under the
        ' shown telnet box, or 6 px past its top when hidden.
        DelayedPayPanel.Height = If(TelnetBox3.Enabled, TelnetBox3.Top + 12 + TelnetBox3.Height, TelnetBox3.Top + 6)

        TypeText_SelectedIndexChanged(Me, Nothing)
    End Sub
End Class
End Namespace
