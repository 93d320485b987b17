' Drives the tariff editing window's controls: check boxes enable their panels, numeric text boxes
' pass each key press to CheckMyInt and each edit to CheckInt, and toolbar buttons share handlers
' with menu items. Client address ranges live in MyIPRanges and reach the screen only through the
' virtual IPsList, so each add, edit or delete resets VirtualListSize. Linked connections and
' cashiers are chosen in a MenuForm popup that is polled until hidden, after which LinkedTiks or
' LinkedCashiers is rebuilt from the checked rows. FillDefInterfaces refills the interface and
' profile lists from the connections in MyParams linked to the tariff named by MyGroup, and
' FillTurbosAndCredit fills the turbo and credit lists, whose selection later loads a record by
' name.
Imports ZentaLia.Enums

Namespace ZentaLia
Partial Class ADD_Tarif
    Inherits System.Windows.Forms.Form

    Private Sub TimeList_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TimeList.MouseDoubleClick
        On Error Resume Next

        ' Opens the interval editor only for a left double click with at least one row selected;
        ' because of On Error Resume Next, a failure inside EditTimeSpan is ignored here rather
        ' than reported.
        If e.Button = MouseButtons.Left Then If TimeList.SelectedIndices.Count > 0 Then EditTimeSpan(TimeList, False)
    End Sub
    Private Sub TimeList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimeList.SelectedIndexChanged
        ' Toolbar items at positions 1 and 2 act on a selected interval, so they follow the
        ' selection; position 0 is not touched by this handler.
        If TimeList.SelectedIndices.Count > 0 Then
            ToolStrip1.Items(1).Enabled = True
            ToolStrip1.Items(2).Enabled = True
        Else
            ToolStrip1.Items(1).Enabled = False
            ToolStrip1.Items(2).Enabled = False
        End If
    End Sub
    Private Sub LinkedList_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LinkedList.TextChanged
        CheckLanName(sender)
    End Sub
    Private Sub AutoAddClients_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles AutoAddClients.CheckedChanged
        ipRange.Enabled = AutoAddClients.Checked
    End Sub
    Private Sub CallerID_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CallerID.CheckedChanged
        CallerIdPanel.Enabled = CallerID.Checked
    End Sub

    Private Sub TrafCostOut_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TrafCostOut.KeyPress
        CheckMyInt(sender, e)
    End Sub
    Private Sub TrafCostOut_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TrafCostOut.TextChanged
        CheckInt(sender, True, -32000, 32000)
    End Sub

    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        On Error Resume Next

        ' The tariff is looked up from the tag of NameText, and GIND receives its position in
        ' MyParams.Tarifs. UseTimePay changes only when the dialog returns OK, so Cancel keeps the
        ' previous setting.
        Dim tInf As Settings.TarifInfo = FindTarifIndex(NameText.Tag, False, Nothing)
        Dim form As New TimeTrafficCost
        form.UseVariableCost.Checked = UseTimePay
        form.GIND = MyParams.Tarifs.IndexOf(tInf)
        If form.ShowDialog = DialogResult.OK Then
            UseTimePay = form.UseVariableCost.Checked
        End If
    End Sub

    ''' <summary>
    ''' Toolbar buttons 1 to 3 call the matching menu item handlers, so toolbar and menu run the
    ''' same code.
    ''' </summary>
    Private Sub ToolStripButton1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripButton1.Click
        ДобавитьИнтервалToolStripMenuItem_Click(Me, Nothing)
    End Sub
    Private Sub ToolStripButton3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripButton3.Click
        УдалитьИнтервалToolStripMenuItem_Click(Me, Nothing)
    End Sub
    Private Sub ToolStripButton2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripButton2.Click
        ОграниченияСкоростиToolStripMenuItem_Click(Me, Nothing)
    End Sub
    ''' <summary>
    ''' Each radio button's Tag holds the tab index it opens (MarkSideTab).
    ''' </summary>
    Private Sub CheckBox2_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButton1.CheckedChanged, RadioButton2.CheckedChanged, RadioButton3.CheckedChanged, RadioButton4.CheckedChanged, RadioButton5.CheckedChanged, RadioButton6.CheckedChanged, RadioButton7.CheckedChanged
        MarkSideTab(sender, TabControl1)
    End Sub

    Private Sub TabControl1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabControl1.SelectedIndexChanged
        ' Maps tab index n to the form control named RadioButton(n+1); for example, tab 2 checks
        ' RadioButton3. That control must sit directly in Me.Controls, or the lookup yields
        ' Nothing and setting Checked throws. Checking it raises the radio handler above, which
        ' calls MarkSideTab, keeping radios and tabs in step.
        CType(Me.Controls(("RadioButton" & CStr(TabControl1.SelectedIndex + 1))), RadioButton).Checked = True
    End Sub
    Private Sub DelayedFeeEnable_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DelayedFeeEnable.CheckedChanged
        CreditPanel.Enabled = DelayedFeeEnable.Checked
    End Sub

    Private Sub ChangeTarifCost_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles ChangeTarifCost.KeyPress
        CheckMyInt(sender, e)
    End Sub
    Private Sub ChangeTarifCost_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChangeTarifCost.TextChanged
        CheckInt(sender, True, -32000, 32000)
    End Sub
    Private Sub ThisIsBlocker_Click(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub
    Private Sub ChangeTarifTerms2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ChangeTarifTerms2.KeyDown
    End Sub
    Private Sub ChangeTarifTerms2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles ChangeTarifTerms2.KeyPress
        CheckMyInt(sender, e)
    End Sub
    Private Sub ChangeTarifTerms2_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChangeTarifTerms2.TextChanged
        CheckInt(sender, True, -32000, 32000)
    End Sub

    Private Sub PortPay_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles PortPay.KeyPress
        CheckMyInt(sender, e)
    End Sub
    Private Sub PortPay_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles PortPay.TextChanged
        CheckInt(sender, True, -32000, 32000)
    End Sub

    Private Sub DelayedFeeCost_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles DelayedFeeCost.KeyPress
        CheckMyInt(sender, e)
    End Sub
    Private Sub DelayedFeeCost_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DelayedFeeCost.TextChanged
        CheckInt(sender, True, -32000, 32000)
    End Sub

    Public Sub FillLinkedTiks()
        Try
            ' Collects each connection whose LinkedTarifs contains ParentTarifGUID, walking
            ' ConnectParams from last to first, so GUIDs are appended in reverse list order.
            ' LinkedTiks is not cleared first, so entries already present are kept. Any exception
            ' goes to ErrorToLog, and the remaining connections are skipped.
            For i As Integer = MyParams.ConnectParams.Count - 1 To 0 Step -1
                If MyParams.ConnectParams(i).LinkedTarifs.IndexOf(ParentTarifGUID) > -1 Then LinkedTiks.Add(MyParams.ConnectParams(i).GUID)
            Next
        Catch ex As Exception : ErrorToLog(ex, "", False, False) : End Try
    End Sub

    Private Sub Button2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button2.Click
        On Error Resume Next
        ' When MyGroup names no known tariff, NoShowTikSelect is raised and ParentTarifGUID is
        ' taken as the fallback GUID.
        Dim tInf As Settings.TarifInfo = FindTarifIndex(MyGroup, False, Nothing)
        Dim tGUID As Long = 0
        If Not IsNothing(tInf) Then
            tGUID = tInf.GUID
        Else
            tGUID = ParentTarifGUID
            NoShowTikSelect = True
        End If
        Dim form As New MenuForm, FrmItmes As New List(Of ListViewItem)
        Dim maxWidth As Integer = 1
        Dim charWidth As Single = 8.5F
        form.CustomPos = True : form.MenuList.BeginUpdate()
        For i As Integer = 0 To MyParams.ConnectParams.Count - 1
            ' Row text is the address, plus ":port" only when the port differs from 8728, plus the
            ' comment in brackets when it is not empty. A row starts checked when its GUID is
            ' already in LinkedTiks, and its Tag keeps the GUID for the read-back after the popup
            ' closes.
            Dim itm As New ListViewItem(MyParams.ConnectParams(i).IP & If(MyParams.ConnectParams(i).Port <> 8728, ":" & CStr(MyParams.ConnectParams(i).Port), ""))
            If MyParams.ConnectParams(i).Comment.Length > 0 Then itm.Text &= "  [" & MyParams.ConnectParams(i).Comment & "]"
            ' Popup width is estimated at 8.5 pixels per character of the longest row: a
            ' 20-character row gives 170. Because maxWidth starts at 1 and only grows, it never
            ' drops below 1.
            If itm.Text.Length * charWidth > maxWidth Then maxWidth = CInt(itm.Text.Length * charWidth)
            itm.Checked = LinkedTiks.IndexOf(MyParams.ConnectParams(i).GUID) > -1
            itm.ImageIndex = 13
            itm.Tag = MyParams.ConnectParams(i).GUID
            FrmItmes.Add(itm)
        Next
        form.Items.AddRange(FrmItmes) : form.MenuList.EndUpdate()
        ' The offset w is the caption height plus the frame height plus 2, and it is added to the
        ' popup's vertical position.
        Dim w As Integer = GetSystemMetrics(SystemMetric.SM_CYCAPTION)
        Dim h As Integer = GetSystemMetrics(SystemMetric.SM_CYFRAME)
        w += (h + 2)

        ' Height is 18 per row plus 28, capped at 600: 10 rows give 208, while 40 rows would give
        ' 748 and are cut to 600.
        Dim frmSize As New Point(maxWidth, (18 * form.Items.Count) + 28)
        If frmSize.Y > 600 Then frmSize.Y = 600
        ' The popup sits 497 pixels right of this window's left edge. Vertically, it sits 137
        ' pixels plus the SelectCashiers button height plus w below this window's top.
        Dim frmPoint As New Size(Left + 497, 137 + SelectCashiers.Height + Top + w)
        form.Size = frmSize : form.Location = frmPoint : form.MenuList.Columns(0).Width = form.Width - 24
        ' The title is set to a random ten-digit string so that AppActivate, which finds a window
        ' by its title, brings this popup to the front and not another window.
        form.Show() : form.Text = GetRandomString(10, "0", "1", "2", "3", "4", "5", "6", "7", "8", "9") : AppActivate(form.Text)
        ' Waits for the popup to hide by sleeping 1 ms and pumping messages. Other events of this
        ' form can still be handled during the wait, and the code below runs only after the popup
        ' closes.
        Do While form.Visible
            Threading.Thread.Sleep(1) : Application.DoEvents()
        Loop

        ' LinkedTiks is rebuilt from scratch from the checked rows, and a GUID that
        ' FindTikIndexFromGUID2 cannot resolve is dropped.
        LinkedTiks.Clear()

        For i As Integer = 0 To form.Items.Count - 1
            If form.Items(i).Checked = True Then
                Dim tik As Settings.Connection = FindTikIndexFromGUID2(CLng(form.Items(i).Tag))
                If Not IsNothing(tik) Then LinkedTiks.Add(tik.GUID)
            End If
        Next
        ' ADDGRP_Activated is run as if the window had been reactivated, and then the interface
        ' and profile lists are rebuilt.
        ADDGRP_Activated(Me, Nothing)
        FillDefInterfaces()
    End Sub

    Public Sub FillDefInterfaces()
        On Error Resume Next
        Dim tGUID As Long
        ' The typed texts are saved first because clearing Items would lose them; they are written
        ' back after the refill.
        Dim defText As String = DefInterface.Text
        Dim outText As String = OutInterface2.Text
        DefInterface.BeginUpdate()
        OutInterface2.BeginUpdate()
        PPPprofile.BeginUpdate()
        PPPprofile2.BeginUpdate()
        DefInterface.Items.Clear()
        OutInterface2.Items.Clear()
        PPPprofile.Items.Clear()
        PPPprofile2.Items.Clear()
        ' Each list starts with an empty entry, so choosing no interface or profile stays
        ' possible.
        PPPprofile.Items.Add("")
        PPPprofile2.Items.Add("")
        DefInterface.Items.Add("")
        OutInterface2.Items.Add("")
        ' tGUID stays 0 when MyGroup matches no tariff, and the test below then takes interfaces
        ' from every connection rather than only the linked ones.
        Dim tInf As Settings.TarifInfo = FindTarifIndex(MyGroup, False, Nothing)
        tGUID = 0
        If Not IsNothing(tInf) Then tGUID = tInf.GUID
        For i As Integer = 0 To MyParams.ConnectParams.Count - 1
            If MyParams.ConnectParams(i).LinkedTarifs.IndexOf(tGUID) > -1 Or tGUID = 0 Then
                ' Each interface is added once: empty names are skipped, and IndexOf stops
                ' duplicates across connections.
                For Each intf As String In MyParams.ConnectParams(i).InterfacesList.ToArray
                    If intf.Length > 0 Then
                        If DefInterface.Items.IndexOf(intf) < 0 Then DefInterface.Items.Add(intf)
                    End If
                Next
                For Each ib As InterfaceBallanceInfo In MyParams.ConnectParams(i).InterfaceBallance
                    ' Only balance entries marked both WAN and visible are added to OutInterface2.
                    If ib.IsWAN And ib.IsVisible Then
                        If OutInterface2.Items.IndexOf(ib.InterfaceName) < 0 Then OutInterface2.Items.Add(ib.InterfaceName)
                    End If
                Next
            End If
            ' PPP profiles sit outside the link test, so they are gathered from every connection
            ' whatever tGUID is, and each name goes into both profile lists.
            For Each prof As String In MyParams.ConnectParams(i).PPPprofiles.ToArray
                If prof.Length > 0 Then
                    If PPPprofile.Items.IndexOf(prof) < 0 Then PPPprofile.Items.Add(prof)
                    If PPPprofile2.Items.IndexOf(prof) < 0 Then PPPprofile2.Items.Add(prof)
                End If
            Next
        Next
        DefInterface.Text = defText
        OutInterface2.Text = outText
        PPPprofile.EndUpdate()
        PPPprofile2.EndUpdate()
        DefInterface.EndUpdate()
        OutInterface2.EndUpdate()
    End Sub

    Private Sub AutoAddClients_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles AutoAddClients.Click
        IPsList.Focus()
        ' A CheckBox updates Checked before raising Click, so this handler sees the new state.
        ' Turning auto-add on with no ranges opens the add-range dialog at once; cancelling that
        ' dialog leaves the list empty.
        If AutoAddClients.Checked AndAlso MyIPRanges.Count = 0 Then
            Call ToolStripButton4_Click(Me, Nothing)
        End If
    End Sub
    Private Sub FreeTraf_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles FreeTraf.KeyPress
        CheckMyInt(sender, e)
    End Sub
    Private Sub FreeTraf_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles FreeTraf.TextChanged
        CheckInt(sender, False, -32000, 0)
    End Sub

    Private Sub BlockedSpeed_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles BlockedSpeed.KeyPress
        CheckMyInt(sender, e)
    End Sub
    Private Sub BlockedSpeed_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles BlockedSpeed.TextChanged
        CheckInt(sender, True, -32000, 32000)
    End Sub

    Private Sub CallerID_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CallerID.Click
        ' Any click with no caller ID mode chosen selects the first mode.
        If CallerIDMode.SelectedIndex = -1 Then CallerIDMode.SelectedIndex = 0
    End Sub

    Private Sub ToolStripMenuItem9_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem9.Click
        Call ToolStripButton4_Click(Me, Nothing)
    End Sub
    Private Sub ToolStripButton4_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripButton4.Click
        Dim form As New IP3
        If form.ShowDialog = DialogResult.OK Then
            If form.IpText.Text.Trim.Length > 6 Then
                MyIPRanges.Add(New IPRange(form.IpText.Text.Trim, form.IpText2.Text.Trim, 0))
                ' IPsList is virtual, so rows come only from RetrieveVirtualItem. VirtualListSize
                ' must match MyIPRanges.Count after each change, or rows go missing or point past
                ' the end.
                IPsList.VirtualListSize = MyIPRanges.Count : IPsList.Refresh()
            End If
        End If
    End Sub
    Private Sub ToolStripButton5_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripButton5.Click
        If IPsList.SelectedIndices.Count = 0 Then Exit Sub
        Dim form As New IP3
        ' Only the first selected range is edited, even when several are selected.
        form.IpText.Text = MyIPRanges(IPsList.SelectedIndices(0)).StartIP : form.IpText2.Text = MyIPRanges(IPsList.SelectedIndices(0)).StopIP
        If form.ShowDialog = DialogResult.OK Then
            ' The replacement IPRange reuses the old GUID, so the range keeps its identity across
            ' the edit.
            MyIPRanges(IPsList.SelectedIndices(0)) = New IPRange(form.IpText.Text.Trim, form.IpText2.Text.Trim, MyIPRanges(IPsList.SelectedIndices(0)).GUID)
            IPsList.VirtualListSize = MyIPRanges.Count : IPsList.Refresh()
        End If
    End Sub
    Private Sub ToolStripMenuItem11_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem11.Click
        Call ToolStripButton5_Click(Me, Nothing)
    End Sub
    Private Sub ToolStripButton6_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripButton6.Click
        On Error Resume Next
        If IPsList.SelectedIndices.Count = 0 Then Exit Sub
        ' Nothing is removed unless the user confirms with OK.
        If MsgBox(Strings(236), MsgBoxStyle.DefaultButton1 + MsgBoxStyle.OkCancel) = MsgBoxResult.Ok Then
            IPsList.BeginUpdate()
            ' Removes from the last selected index to the first so earlier removals do not shift
            ' later ones. With rows 2 and 5 selected, 5 goes first and then 2; in ascending order,
            ' the old row 5 would have moved to 4 before its removal.
            For i As Integer = IPsList.SelectedIndices.Count - 1 To 0 Step -1
                MyIPRanges.RemoveAt(IPsList.SelectedIndices(i))
            Next
            IPsList.VirtualListSize = MyIPRanges.Count : IPsList.EndUpdate() : IPsList.Refresh()
        End If
    End Sub
    Private Sub ToolStripMenuItem10_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem10.Click
        Call ToolStripButton6_Click(Me, Nothing)
    End Sub

    Private Sub IPsList_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles IPsList.DoubleClick
        ToolStripButton5_Click(Me, Nothing)
    End Sub
    Private Sub IPsList_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles IPsList.KeyDown
        If e.KeyCode = Keys.Enter Then ToolStripButton5_Click(Me, Nothing)
    End Sub
    Private Sub IPsList_RetrieveVirtualItem(ByVal sender As Object, ByVal e As System.Windows.Forms.RetrieveVirtualItemEventArgs) Handles IPsList.RetrieveVirtualItem
        On Error Resume Next
        ' Builds each row on demand from MyIPRanges at e.ItemIndex: the start address as text, the
        ' stop address as the second column, the range GUID as Tag, and no image.
        Dim itm As New ListViewItem(MyIPRanges(e.ItemIndex).StartIP)
        Dim sb As New ListViewItem.ListViewSubItem(itm, MyIPRanges(e.ItemIndex).StopIP)
        itm.SubItems.Add(sb)
        itm.Tag = MyIPRanges(e.ItemIndex).GUID
        itm.ImageIndex = -1
        e.Item = itm
    End Sub
    Private Sub IPsList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles IPsList.SelectedIndexChanged
        ' Edit and delete, in both the toolbar and the menu, are enabled only while a range is
        ' selected.
        If IPsList.SelectedIndices.Count = 0 Then
            ToolStripMenuItem10.Enabled = False
            ToolStripMenuItem11.Enabled = False
            ToolStripButton5.Enabled = False
            ToolStripButton6.Enabled = False
        Else
            ToolStripMenuItem10.Enabled = True
            ToolStripMenuItem11.Enabled = True
            ToolStripButton5.Enabled = True
            ToolStripButton6.Enabled = True
        End If
    End Sub
    Private Sub IPContext_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles IPContext.Opening

    End Sub

    ''' <summary>
    ''' What selects the list to refill: -1 both, 0 turbos, 1 credits. ReservingBOX is cleared and
    ''' refilled on every call, whatever What is.
    ''' </summary>
    Public Sub FillTurbosAndCredit(Optional ByVal What As Integer = -1)
        On Error Resume Next
        If What = -1 Or What = 0 Then
            TurbosBOX.Items.Clear()
            For i As Integer = 0 To MyParams.Turbos.Count - 1
                ' Names are added in list order, and a selection is later resolved back to its
                ' record by name, not by position.
                TurbosBOX.Items.Add(MyParams.Turbos(i).Name)
            Next
        End If
        If What = -1 Or What = 1 Then
            CreditsBOX.Items.Clear()
            For i As Integer = 0 To MyParams.DelayedPays.Count - 1
                CreditsBOX.Items.Add(MyParams.DelayedPays(i).Name)
            Next
        End If
        ReservingBOX.Items.Clear()
        For i As Integer = 0 To MyParams.Reservings.Count - 1
            ReservingBOX.Items.Add(MyParams.Reservings(i).Name)
        Next
    End Sub

    Private Sub ADD_Tarif_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error Resume Next
        ' Timer2 ticks every 10 ms once the form has loaded.
        Timer2.Interval = 10
        GlobalEnterDown = False : GlobalEnterDown = False
        Timer2.Enabled = True
    End Sub

    Private Sub ADD_Tarif_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Timer2 (started on Load) and the two limit dialogs belong to this window but are not in
        ' components, so they are stopped and disposed here.
        Timer2.Enabled = False
        DL.Dispose()
        ML.Dispose()
    End Sub

    Private Sub TurboGroup_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles TurboGroup.Enter

    End Sub

    Private Sub PayTime_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles PayTime.SelectedIndexChanged
        ' Reuses the day/month handler with no event arguments, then enables the default balance
        ' panel only for the pay-time option at index 1.
        DayOrMonth_SelectedIndexChanged(Me, Nothing)
        DefaultBallancePanel.Enabled = PayTime.SelectedIndex = 1
    End Sub

    Private Sub SelectCashiers_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SelectCashiers.Click
        On Error Resume Next
        Dim form As New MenuForm, FrmItmes As New List(Of ListViewItem)
        form.CustomPos = True : form.MenuList.BeginUpdate()
        For Each csh As Settings.CashierInfo In MyParams.CashiersList
            ' Each row's Tag is a two-element array of a kind marker and the cashier login, read
            ' back after the popup closes. Rows start checked for cashiers already in
            ' LinkedCashiers.
            Dim itm As New ListViewItem(csh.PublicName) With {.Checked = LinkedCashiers.IndexOf(csh.GUID) > -1, .ImageIndex = 0, .Tag = {"cashier", csh.CashierLogin}}
            FrmItmes.Add(itm)
        Next
        form.Items.AddRange(FrmItmes) : form.MenuList.EndUpdate()
        Dim w As Integer = GetSystemMetrics(SystemMetric.SM_CYCAPTION)
        Dim h As Integer = GetSystemMetrics(SystemMetric.SM_CYFRAME)
        w += (h + 2)

        ' Sizing matches the connection popup, except that the width equals the SelectCashiers
        ' button and the vertical base is 171 instead of 137.
        Dim frmSize As New Point(SelectCashiers.Width, (18 * form.Items.Count) + 28)
        If frmSize.Y > 600 Then frmSize.Y = 600
        Dim frmPoint As New Size(Left + 497, 171 + SelectCashiers.Height + Top + w)
        form.Size = frmSize : form.Location = frmPoint : form.MenuList.Columns(0).Width = form.Width - 24
        form.Show() : form.Text = GetRandomString(10, "0", "1", "2", "3", "4", "5", "6", "7", "8", "9") : AppActivate(form.Text)
        Do While form.Visible
            Threading.Thread.Sleep(1) : Application.DoEvents()
        Loop

        ' LinkedCashiers is rebuilt from the checked rows marked "cashier". Each login is resolved
        ' through FindCashierIndex, and logins that no longer resolve are dropped.
        LinkedCashiers.Clear()

        For i As Integer = 0 To form.Items.Count - 1
            If form.Items(i).Checked = True Then
                Select Case form.Items(i).Tag(0)
                    Case "cashier"
                        Dim csh As Settings.CashierInfo = FindCashierIndex(CStr(form.Items(i).Tag(1)))
                        If Not IsNothing(csh) Then LinkedCashiers.Add(csh.GUID)
                End Select
            End If
        Next
    End Sub

    Private Sub TarifFeeDate_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TarifFeeDate.KeyPress
        CheckMyInt(sender, e)
    End Sub
    Private Sub TarifFeeDate_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TarifFeeDate.TextChanged
        CheckInt(sender, True, 31, 1)
    End Sub
    Private Sub UseTelnet_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles UseTelnet.CheckedChanged
        TelnetBox.Enabled = UseTelnet.Checked
    End Sub

    Private Sub Label37_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Label37.Click
        Dim st As String = Strings(237)
        MsgBox(st, MsgBoxStyle.Information)
    End Sub
    Private Sub PersButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PersButton.Click
        ' The current selection text is kept and handed to FillTelnetConnections after the dialog
        ' closes, so the refilled list can keep the earlier choice.
        Dim cText As String = TelnetConnectionsList.Text
        Dim frm As New TelnetsForm : frm.ShowDialog() : frm.Dispose() : frm = Nothing
        FillTelnetConnections(TelnetConnectionsList, cText)
    End Sub

    Private Sub PayOptions_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles PayOptions.SelectedIndexChanged

    End Sub

    Private Sub TurboClear_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        TurbosBOX.Text = "" : TurbosBOX.Tag = 0 : TurboType.SelectedIndex = 0 : TurboLen.Text = "" : TurboCost.Text = "" : TurboPause.Text = "" : TurboOnOff.Checked = False : TurboProz.Text = "" : TurboProzTx.Text = ""
    End Sub
    Private Sub TurbosBOX_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TurbosBOX.SelectedIndexChanged
        ' The turbo is found by the combo text, not by the index. On a match, its GUID goes into
        ' Tag and its settings fill the fields; otherwise Tag becomes 0 and the fields keep their
        ' old values.
        Dim tInf As Integer = MyParams.Turbos.IndexOf(FindTurboFromName(TurbosBOX.Text))
        If tInf > -1 Then
            TurbosBOX.Tag = MyParams.Turbos(tInf).GUID
            TurboType.SelectedIndex = MyParams.Turbos(tInf).TurboType
            TurboLen.Text = MyParams.Turbos(tInf).TurboLen
            TurboCost.Text = MyParams.Turbos(tInf).TurboCost
            TurboPause.Text = MyParams.Turbos(tInf).TurboPause
            TurboProz.Text = MyParams.Turbos(tInf).TurboProzRx
            TurboProzTx.Text = MyParams.Turbos(tInf).TurboProzTx
            TurboOnOff.Checked = MyParams.Turbos(tInf).Enabled
            PayWithSubscriptionFee.Checked = MyParams.Turbos(tInf).PayWithSubscriptionFee
        Else
            TurbosBOX.Tag = 0
        End If
    End Sub

    Private Sub DelayedFeeClear_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        CreditsBOX.Text = "" : CreditsBOX.Tag = 0 : DelayedFeeAddDays.Text = "" : DelayedFeeAddMoney.Text = "" : DelayedFeeCost.Text = "" : DelayedFeeLen.Text = ""
        DelayedFeeOnOff.Checked = False : DelayedFeeOnlyNegative.Checked = False
    End Sub
    Private Sub CreditsBOX_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CreditsBOX.SelectedIndexChanged
        ' AutoPanel is hidden first and shown again only when the matched credit has CashFromDays
        ' set. A name with no match therefore leaves the panel hidden, Tag at 0 and the other
        ' fields unchanged.
        Dim tInf As Integer = MyParams.DelayedPays.IndexOf(FindDelayedPayFromName(CreditsBOX.Text)) : AutoPanel.Visible = False
        If tInf > -1 Then
            CreditsBOX.Tag = MyParams.DelayedPays(tInf).GUID
            DelayedFeeAddDays.Text = MyParams.DelayedPays(tInf).DelayedFeeAddDays
            DelayedFeeAddMoney.Text = MyParams.DelayedPays(tInf).DelayedFeeAddMoney
            DelayedFeeCost.Text = MyParams.DelayedPays(tInf).DelayedFeeCost
            DelayedFeeLen.Text = MyParams.DelayedPays(tInf).DelayedFeeLen
            DelayedFeeOnlyNegative.Checked = MyParams.DelayedPays(tInf).DelayedFeeOnlyNegative
            DelayedFeeOnlyOnInMonth.Checked = MyParams.DelayedPays(tInf).DelayedFeeOnlyOneInMonth
            AutoPanel.Visible = MyParams.DelayedPays(tInf).CashFromDays
            DelayedFeeOnOff.Checked = MyParams.DelayedPays(tInf).Enabled
        Else
            CreditsBOX.Tag = 0
        End If
    End Sub
End Class
End Namespace
