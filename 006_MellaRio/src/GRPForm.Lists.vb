' The lists window's code that both consoles share: the lists' rows, keys and menus. The server
' program (003_ZentaLia) links this file, where the class stands in the ZentaLia namespace
' (Mikrotik); each console keeps its own jobs the handlers call (AddTarif, RemoveLans, RefreshCards …).
#If Mikrotik Then
Namespace ZentaLia
#End If
Partial Friend Class GRPForm
    Inherits System.Windows.Forms.Form

    Private Sub УдалитьКарточкуToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles УдалитьКарточкуToolStripMenuItem.Click
        RemoveTarif()
    End Sub

    Friend Sub ДобавитьКарточкуToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ДобавитьКарточкуToolStripMenuItem.Click
        AddTarif()
    End Sub

    Private Sub ИзменитьToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ИзменитьToolStripMenuItem.Click
        EditTarif()
    End Sub

    ''' <summary>
    ''' Opening disables items but re-enables only some of them. Re-enabling every item here keeps a
    ''' disabled state from carrying into the next opening.
    ''' </summary>
    Private Sub GroupsContext_Closing(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripDropDownClosingEventArgs) Handles TarifsContext.Closing
        On Error Resume Next
        For i As Int32 = 0 To TarifsContext.Items.Count - 1
            sender.Items(i).Enabled = True
        Next
    End Sub

    Private Sub GroupsContext_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TarifsContext.Opening
        If TarifsList.SelectedIndices.Count = 0 Then
            ' Items 1 to 3 need a selection; item 0 stays available with none.
            For i As Int32 = 1 To 3
                sender.Items(i).Enabled = False
            Next
        Else
            For i As Int32 = 1 To 3
                sender.Items(i).Enabled = True
            Next
        End If
        ' Editing works on one tariff only, so it is disabled for a multiple selection.
        If TarifsList.SelectedIndices.Count > 1 Then
            Me.ИзменитьToolStripMenuItem.Enabled = False
        End If

    End Sub

    Private Sub CardsContext_Closing(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripDropDownClosingEventArgs) Handles CardsContext.Closing
        On Error Resume Next
        For i As Int32 = 0 To CardsContext.Items.Count - 1
            sender.Items(i).Enabled = True
        Next
    End Sub

    Private Sub CardsContext_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles CardsContext.Opening
        On Error Resume Next
        If CardsList.SelectedIndices.Count = 0 Then
            ' In the cards menu every item after the first needs a selection.
            For i As Int32 = 1 To sender.items.count - 1
                sender.Items(i).Enabled = False
            Next
        Else
            For i As Int32 = 1 To sender.items.count - 1
                sender.Items(i).Enabled = True
            Next
        End If
        If CardsList.SelectedIndices.Count > 1 Then
            Me.ToolStripMenuItem1.Enabled = False
        End If
        If CardsList.SelectedIndices.Count > 0 Then

            Dim Raz As Int32 = FindIndexCore.FindSMSCardIndex("", CardsList.Items(CardsList.SelectedIndices(0)).Tag)
            If Raz > -1 Then

                ' Balance, test and delivery status work only for smspilot_ru cards, so those
                ' items are disabled for other types.
                If Core.MyParams.SMSCards(Raz).CardType <> SMScard.smspilot_ru Then

                    Me.ОбновитьБалансToolStripMenuItem.Enabled = False
                    Me.ПротестироватьКарточкуToolStripMenuItem.Enabled = False
                    Me.СтатусОтправленыхSMSToolStripMenuItem.Enabled = False

                End If
            End If

        End If
    End Sub

    Private Sub ОбновитьБалансToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ОбновитьБалансToolStripMenuItem.Click

        Me.RefreshCards()
    End Sub

    Private Sub ОтправитьSMSToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ОтправитьSMSToolStripMenuItem.Click
        On Error Resume Next
        ' This card is found by Tag. The delete handler looks cards up by Text instead.
        Dim IDX As Int32 = FindIndexCore.FindSMSCardIndex("", CardsList.Items(CardsList.SelectedIndices(0)).Tag)
        Dim Fe As New AddSMS
        Fe.IWillSend = True
        Fe.SendWithCard = IDX
        Fe.Text = Strings(979)
        Dim NewD As Date = Now
        ' Steps forward an hour at a time, at most 24 times, to the first allowed time. If no hour
        ' passes, NewD ends 24 hours ahead.
        For i As Int32 = 0 To 23
            If IsSMStime(NewD) = False Then
                NewD = NewD.AddHours(1)
            Else
                Exit For
            End If
        Next
        ' Only when now is outside the allowed hours are the minutes dropped. For example, 22:37
        ' moved to 09:37 next day becomes 09:00. An allowed current time is kept as is.
        If IsSMStime(Now) = False Then NewD = NewD.AddMinutes(-NewD.Minute)
        Fe.SetTime(NewD)
        Fe.Tag = IDX
        Fe.Show()
        Fe.ClientsBOX.Focus()
    End Sub

    Private Sub ToolStripMenuItem6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem6.Click
        AddLan()
    End Sub

    Private Sub ToolStripMenuItem7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem7.Click
        RemoveLans()
    End Sub

    Private Sub LansContext_Closing(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripDropDownClosingEventArgs) Handles LansContext.Closing
        On Error Resume Next
        For i As Int32 = 0 To LansContext.Items.Count - 1
            sender.Items(i).Enabled = True
        Next
    End Sub

    Private Sub LansContext_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles LansContext.Opening
        If LansList.SelectedIndices.Count = 0 Then
            For i As Int32 = 1 To 3
                sender.Items(i).Enabled = False
            Next
        Else
            For i As Int32 = 1 To 3
                sender.Items(i).Enabled = True
            Next
        End If
        If LansList.SelectedIndices.Count > 1 Then
            Me.ToolStripMenuItem8.Enabled = False
        End If
    End Sub

    Private Sub ToolStripMenuItem8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem8.Click
        EditLan(Nothing)
    End Sub

    Private Sub LansList_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles LansList.KeyDown
        If e.KeyCode = Keys.Enter Then
            ToolStripMenuItem8_Click(ToolStripMenuItem8, Nothing)
        End If
        If e.KeyCode = Keys.Insert Then
            ToolStripMenuItem6_Click(Me, Nothing)
        End If
        If e.KeyCode = Keys.Delete Then
            ToolStripMenuItem7_Click(Me, Nothing)
        End If
        If e.KeyCode = Keys.Space Then
            ToolStripMenuItem8_Click(Me, Nothing)
        End If
        ' CtrlDown is set here and cleared in KeyUp; Ctrl+A detection relies on this shared flag.
        If e.KeyCode = Keys.ControlKey Then
            CtrlDown = True
        End If
        ' Arrow keys switch tabs: this tab sits between tab 2 and tab 4.
        If e.KeyCode = Keys.Right Then

            Me.TabControl1.SelectTab(4)

        End If
        If e.KeyCode = Keys.Left Then
            Me.TabControl1.SelectTab(2)
        End If
    End Sub

    Private Sub GroupsList_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TarifsList.KeyDown
        If e.KeyCode = Keys.Enter Then
            ИзменитьToolStripMenuItem_Click(ИзменитьToolStripMenuItem, Nothing)
        End If
        If e.KeyCode = Keys.Insert Then
            ДобавитьКарточкуToolStripMenuItem_Click(Me, Nothing)
        End If
        If e.KeyCode = Keys.Delete Then
            УдалитьКарточкуToolStripMenuItem_Click(Me, Nothing)
        End If
        If e.KeyCode = Keys.Space Then
            EditTarif()
        End If

        If e.KeyCode = Keys.ControlKey Then
            CtrlDown = True

        End If
        ' The tariffs tab sits between tab 0 and tab 2.
        If e.KeyCode = Keys.Left Then

            Me.TabControl1.SelectTab(0)

        End If
        If e.KeyCode = Keys.Right Then
            Me.TabControl1.SelectTab(2)
        End If

    End Sub

    Private Sub TarifsList_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TarifsList.KeyUp
        ' Ctrl+A is detected on key release, using CtrlDown from KeyDown rather than the event's
        ' modifiers.
        If e.KeyCode = Keys.A And CtrlDown = True Then

            With Me.TarifsList

                .BeginUpdate()
                Dim lvi As New LVITEM()
                ' Mask and state are both 2, so only that state bit changes. Item index -1 applies
                ' it to every row in one message instead of one call per virtual item.
                lvi.stateMask = 2
                lvi.state = 2
                SendMessageLVI(.Handle.ToInt32(), 4139, CInt(-1), lvi)
                .EndUpdate()
            End With
        End If
        If e.KeyCode = Keys.ControlKey Then
            CtrlDown = False
        End If
    End Sub

    ''' <summary>
    ''' The three toolbar buttons follow whether any tariff is selected.
    ''' </summary>
    Private Sub GroupsList_SelectedIndexChanged_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TarifsList.SelectedIndexChanged
        On Error Resume Next
        If TarifsList.SelectedIndices.Count > 0 Then
            Me.ToolStripButton3.Enabled = True
            Me.ToolStripButton2.Enabled = True
            Me.ToolStripButton22.Enabled = True

        Else
            Me.ToolStripButton3.Enabled = False
            Me.ToolStripButton2.Enabled = False
            Me.ToolStripButton22.Enabled = False
        End If
    End Sub

    Private Sub LansList_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles LansList.KeyUp
        ' Same select-all as the tariffs list.
        If e.KeyCode = Keys.A And CtrlDown = True Then
            With Me.LansList
                .BeginUpdate()
                Dim lvi As New LVITEM()
                lvi.stateMask = 2
                lvi.state = 2
                SendMessageLVI(.Handle.ToInt32(), 4139, CInt(-1), lvi)
                .EndUpdate()
            End With
        End If
        If e.KeyCode = Keys.ControlKey Then
            CtrlDown = False
        End If
    End Sub

    Public Function GetLanListLVI(ByVal LanList As Settings.LanListInfo)        ' получаем Iтем для ЛАН листов
        On Error Resume Next
        Dim item As New System.Windows.Forms.ListViewItem(LanList.Name)
        item.ImageIndex = 0
        item.Tag = LanList.LanText
        item.Name = LanList.Name
        Dim SI As New System.Windows.Forms.ListViewItem.ListViewSubItem(item, 0)
        ' Five settings are packed into this subitem's Tag, joined by "||". Whatever splits it
        ' must use the same order: UseTrafCost, TrafCostCorrectionRx, TrafCostCorrectionTx,
        ' RxTrafCorrection, TxTrafCorrection.
        SI.Tag = LanList.UseTrafCost & "||" & LanList.TrafCostCorrectionRx & "||" & LanList.TrafCostCorrectionTx & "||" & LanList.RxTrafCorrection & "||" & LanList.TxTrafCorrection
        item.SubItems.Add(SI)
        Return item
    End Function

    Private Sub LansList_RetrieveVirtualItem(ByVal sender As System.Object, ByVal e As System.Windows.Forms.RetrieveVirtualItemEventArgs) Handles LansList.RetrieveVirtualItem
        On Error Resume Next
        Dim x As Integer = e.ItemIndex
        ' Items are built on demand from MyParams.LansList by index, so the list's VirtualListSize
        ' must match that collection's count.
        e.Item = GetLanListLVI(MyParams.LansList(x))
    End Sub

    Private Sub LansList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LansList.SelectedIndexChanged
        On Error Resume Next
        ' The buttons that act on a rule are usable only while at least one row is selected.
        If LansList.SelectedIndices.Count > 0 Then
            ToolStripButton6.Enabled = True
            ToolStripButton5.Enabled = True
        Else
            ToolStripButton6.Enabled = False
            ToolStripButton5.Enabled = False
        End If
    End Sub

    Private Sub DenyList_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles DenyList.KeyDown
        ' Enter and Space both open the selected rule for editing.
        If e.KeyCode = Keys.Enter Then ToolStripMenuItem11_Click(ToolStripMenuItem8, Nothing)
        If e.KeyCode = Keys.Insert Then ToolStripMenuItem9_Click(Me, Nothing)
        If e.KeyCode = Keys.Delete Then ToolStripMenuItem10_Click(Me, Nothing)
        If e.KeyCode = Keys.Space Then ToolStripMenuItem11_Click(Me, Nothing)
        If e.KeyCode = Keys.ControlKey Then CtrlDown = True
        ' Left and Right jump by fixed tab index, so reordering TabControl1's pages changes where
        ' these keys lead.
        If e.KeyCode = Keys.Left Then TabControl1.SelectTab(2)
        If e.KeyCode = Keys.Right Then TabControl1.SelectTab(4)
    End Sub

    Private Sub DenyList_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles DenyList.KeyUp
        ' Ctrl+A is caught on the A key-up while the shared CtrlDown flag is set. All three lists
        ' use this same flag, which KeyUp of Ctrl clears.
        If e.KeyCode = Keys.A And CtrlDown Then
            DenyList.BeginUpdate()
            Dim Item As New LVITEM
            Item.stateMask = 2
            Item.state = 2
            ' Select-all is one native message on the list handle with index -1, so virtual items
            ' do not have to be walked one by one. BeginUpdate and EndUpdate hold back repaints
            ' meanwhile.
            SendMessageLVI(DenyList.Handle, 4139, -1, Item)
            DenyList.EndUpdate()
        End If
        If e.KeyCode = Keys.ControlKey Then CtrlDown = False
    End Sub

    Private Sub DenyList_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DenyList.MouseDown
        On Error Resume Next
        Dim rect As New Rectangle
        GetWindowRect(DenyList.Handle, rect)
        Dim l As Single = Cursor.Position.X - rect.X
        Dim t As Single = Cursor.Position.Y - rect.Y
        Dim item As ListViewItem = DenyList.GetItemAt(l, t)
        ' A click within 22 pixels of the window's left edge switches the rule on or off.
        If IsNothing(item) = False Then If l < 22 Then SwitchDeny(item.Index)
    End Sub

    Private Sub DenyList_RetrieveVirtualItem(ByVal sender As System.Object, ByVal e As System.Windows.Forms.RetrieveVirtualItemEventArgs) Handles DenyList.RetrieveVirtualItem
        On Error Resume Next
        Dim DL As Settings.DenyListInfo = MyParams.DenyList(e.ItemIndex)
        Dim FromText As String = ""
        ' Tariffs are shown in [ ] and groups in { }. An address list is shown as typed, and "all
        ' addresses" uses a localized string. A GUID that no longer resolves leaves the cell
        ' empty.
        Select Case DL.AtType
            Case Settings.DenyListInfo.TargetType.Tarif
                Dim TT As Settings.TarifInfo = FindTarifIndexFromGUID(DL.AtAddr)
                If IsNothing(TT) = False Then FromText = "[" & TT.Name & "]"
            Case Settings.DenyListInfo.TargetType.Group
                Dim TT As Settings.GroupInfo = FindGroupIndexFromGUID(DL.AtAddr)
                If IsNothing(TT) = False Then FromText = "{" & TT.Name & "}"
            Case Settings.DenyListInfo.TargetType.AdrList
                FromText = DL.AtAddr
            Case Settings.DenyListInfo.TargetType.AllAdr
                FromText = Strings(591)
        End Select
        Dim ToText As String = ""
        Select Case DL.ToType
            Case Settings.DenyListInfo.TargetType.Tarif
                Dim TT As Settings.TarifInfo = FindTarifIndexFromGUID(DL.ToAddr)
                If IsNothing(TT) = False Then ToText = "[" & TT.Name & "]"
            Case Settings.DenyListInfo.TargetType.Group
                Dim TT As Settings.GroupInfo = FindGroupIndexFromGUID(DL.ToAddr)
                If IsNothing(TT) = False Then ToText = "{" & TT.Name & "}"
            Case Settings.DenyListInfo.TargetType.AdrList
                ToText = DL.ToAddr
            Case Settings.DenyListInfo.TargetType.AllAdr
                ToText = Strings(591)
        End Select
        Dim lvi As New System.Windows.Forms.ListViewItem(DL.Name)
        Dim LVSI As New System.Windows.Forms.ListViewItem.ListViewSubItem(lvi, FromText)
        ' The From subitem carries the whole rule record, while the item Tag carries only its
        ' GUID.
        LVSI.Tag = DL
        lvi.SubItems.Add(LVSI)
        LVSI = New System.Windows.Forms.ListViewItem.ListViewSubItem(lvi, ToText)
        lvi.SubItems.Add(LVSI)
        lvi.Tag = DL.GUID
        lvi.Checked = True
        lvi.Checked = DL.Enabled
        ' VB converts True to -1, so the negation picks image 1 for allow rules and image 0 for
        ' deny rules.
        lvi.ImageIndex = -CInt(DL.AllowAction)
        e.Item = lvi
    End Sub

    Private Sub DenyList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DenyList.SelectedIndexChanged
        On Error Resume Next
        If DenyList.SelectedIndices.Count > 0 Then
            ToolStripButton9.Enabled = True
            ToolStripButton8.Enabled = True
        Else
            ToolStripButton9.Enabled = False
            ToolStripButton8.Enabled = False
        End If
    End Sub

    Private Sub DenyContext_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles DenyContext.Opening
        On Error Resume Next
        If DenyList.SelectedIndices.Count = 0 Then
            ' Only menu entries 1 to 3 depend on a selection; entry 0 always stays enabled.
            For a = 1 To 3
                sender.Items(a).Enabled = False
            Next
        Else
            For a = 1 To 3
                sender.Items(a).Enabled = True
            Next
        End If
    End Sub

    Private Sub ToolStripButton3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton3.Click
        УдалитьКарточкуToolStripMenuItem_Click(Me, Nothing)
        ' Forms.Activated is re-run after the delete and edit actions so the lists show the
        ' changed data.
        GRPForm_Activated(Me, Nothing)
    End Sub

    Private Sub ToolStripButton2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton2.Click
        ИзменитьToolStripMenuItem_Click(Me, Nothing)
        GRPForm_Activated(Me, Nothing)
    End Sub

    Private Sub ToolStripButton4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton4.Click
        ToolStripMenuItem6_Click(Me, Nothing)
    End Sub

    Private Sub ToolStripButton6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton6.Click
        ToolStripMenuItem7_Click(Me, Nothing)
    End Sub

    Private Sub ToolStripButton5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton5.Click
        ToolStripMenuItem8_Click(Me, Nothing)
    End Sub

    Private Sub ToolStripButton7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton7.Click
        ToolStripMenuItem9_Click(Me, Nothing)
    End Sub

    Private Sub ToolStripButton9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton9.Click
        ToolStripMenuItem10_Click(Me, Nothing)
    End Sub

    Private Sub ToolStripButton8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton8.Click
        ToolStripMenuItem11_Click(Me, Nothing)
    End Sub

    Private Sub ToolStripButton10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton10.Click
        ToolStripMenuItem3_Click(Me, Nothing)
    End Sub

    Private Sub ToolStripButton12_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton12.Click
        ToolStripMenuItem4_Click(Me, Nothing)
    End Sub

    Private Sub ToolStripButton11_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton11.Click
        ToolStripMenuItem1_Click(Me, Nothing)
    End Sub

    Private Sub ToolStripButton13_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton13.Click
        ОбновитьБалансToolStripMenuItem_Click(Me, Nothing)
    End Sub

    Private Sub CardsList_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles CardsList.KeyDown
        If e.KeyCode = Keys.Insert Then ToolStripMenuItem3_Click(Me, Nothing)
        If e.KeyCode = Keys.Delete Then ToolStripMenuItem4_Click(Me, Nothing)
        If e.KeyCode = Keys.Space Then ToolStripMenuItem1_Click(Me, Nothing)
        If e.KeyCode = Keys.ControlKey Then CtrlDown = True
        ' These are fixed tab indexes as well: the cards tab sits between tabs 3 and 5.
        If e.KeyCode = Keys.Right Then TabControl1.SelectTab(5)
        If e.KeyCode = Keys.Left Then TabControl1.SelectTab(3)
    End Sub

    Private Sub CardsList_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles CardsList.KeyUp
        If e.KeyCode = Keys.A And CtrlDown Then
            CardsList.BeginUpdate()
            Dim Item As New LVITEM
            Item.stateMask = 2
            Item.state = 2
            SendMessageLVI(CardsList.Handle, 4139, -1, Item)
            CardsList.EndUpdate()
        End If
        If e.KeyCode = Keys.ControlKey Then CtrlDown = False
    End Sub

    Private Sub CardsList_RetrieveVirtualItem(ByVal sender As System.Object, ByVal e As System.Windows.Forms.RetrieveVirtualItemEventArgs) Handles CardsList.RetrieveVirtualItem
        On Error Resume Next
        Dim x As Integer = e.ItemIndex
        ' This writes back into MyParams, not just the display. Every card that is not smspilot_ru
        ' is forced to balance 1 and alive, so it always shows green and can get the active
        ' background.
        If MyParams.SMSCards(x).CardType <> SMScard.smspilot_ru Then
            MyParams.SMSCards(x).Ballance = 1
            MyParams.SMSCards(x).NotAlive = False
            If MyParams.SMSCards(x).CardType = SMScard.usbmodem Then
                Dim k As Integer = FindTikIndexFromGUID(MyParams.SMSCards(x).TikID)
                ' USB modem names are rebuilt from the port and the linked connection's IP:Port on
                ' every redraw. If the connection GUID is not found (k = -1), the stored name is
                ' kept.
                If k > -1 Then MyParams.SMSCards(x).CardName = MyParams.SMSCards(x).USB_PORT & " MODEM - " & MyParams.ConnectParams(k).IP & ":" & MyParams.ConnectParams(k).Port
            ElseIf MyParams.SMSCards(x).CardType = SMScard.usbmodem2 Then
                Dim k As Integer = FindTikIndexFromGUID(MyParams.SMSCards(x).TikID)
                If k > -1 Then MyParams.SMSCards(x).CardName = MyParams.SMSCards(x).USB_PORT & " MODEM"
            End If
        End If
        Dim item As New System.Windows.Forms.ListViewItem(MyParams.SMSCards(x).CardName)
        ' Only smspilot_ru cards show their real balance; the others show "-".
        Dim SI As New System.Windows.Forms.ListViewItem.ListViewSubItem(item, If(MyParams.SMSCards(x).CardType = SMScard.smspilot_ru, MyParams.SMSCards(x).Ballance, "-"))
        item.Name = MyParams.SMSCards(x).CardName
        item.SubItems.Add(SI)
        item.ImageIndex = If(MyParams.SMSCards(x).IsDefault = True, 2, 0)
        item.Tag = MyParams.SMSCards(x).ID
        Dim a As Color
        If MyParams.SMSCards(x).Ballance > 0 Then a = Color.Green Else a = Color.Red
        item.ForeColor = a
        ' The light-green background needs both Active and a positive balance.
        If MyParams.SMSCards(x).Active = True And MyParams.SMSCards(x).Ballance > 0 Then item.BackColor = Color.FromArgb(225, 255, 225) Else item.BackColor = Color.Transparent
        e.Item = item
    End Sub

    Private Sub CardsList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CardsList.SelectedIndexChanged
        On Error Resume Next
        If CardsList.SelectedIndices.Count > 0 Then
            ' All four card buttons follow the selection together.
            ToolStripButton13.Enabled = True
            ToolStripButton12.Enabled = True
            ToolStripButton11.Enabled = True
            ToolStripButton25.Enabled = True
        Else
            ToolStripButton25.Enabled = False
            ToolStripButton13.Enabled = False
            ToolStripButton12.Enabled = False
            ToolStripButton11.Enabled = False
        End If
    End Sub

    Private Sub ToolStripButton17_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton17.Click
        AddNewScript()
    End Sub

    Private Sub ToolStripButton19_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton19.Click
        RemoveScripts()
    End Sub

    Private Sub ToolStripButton18_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton18.Click
        EditScript()
    End Sub

    ''' <summary>
    ''' Tab order: 0 groups, 1 tariffs, 2 services, 3 networks, 4 SMS cards, 5 scripts.
    ''' </summary>
    Friend Sub TabControl1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TabControl1.SelectedIndexChanged
        On Error Resume Next
        Select Case TabControl1.SelectedIndex
            Case 0
                GroupsList.Select()
            Case 1
                TarifsList.Select()
            Case 2
                ServicesList.Select()
                ' With exactly one client, each client service that client already has is marked.
                ' SVC_TMP uses the same indexes as MyParams.ClientServices.
                If UsrsList.Count = 1 Then
                    For i = 0 To MyParams.ClientServices.Count - 1
                        For j = 0 To UsrsList(0).Billing.CurServices.Count - 1
                            If UsrsList(0).Billing.CurServices(j).DstGUID = MyParams.ClientServices(i).GUID Then
                                SVC_TMP(i) = True
                                Exit For
                            End If
                        Next
                    Next
                    ServicesList.Refresh()
                End If
            Case 3
                LansList.Select()
            Case 4
                CardsList.Select()
                Dim Intr As TimeSpan
                ' LastRefCards starts as Date.MinValue, so the first visit always refreshes. After
                ' that, cards refresh at most once every five minutes.
                Intr = Now - LastRefCards
                If Intr.TotalMinutes > 5 Then
                    RefreshCards()
                End If
            Case 5
                ScriptsList.Select()
        End Select
        ' Saves the open tab.
        MyParams.LastGRP_Window = TabControl1.SelectedIndex
    End Sub

    Private Sub ToolStripButton26_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton26.Click
        ЗадействоватьСкриптToolStripMenuItem_Click(Me, Nothing)
    End Sub

    Private Sub ToolStripButton27_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton27.Click
        ОтключитьСкриптToolStripMenuItem_Click(Me, Nothing)
    End Sub

    Private Sub ToolStripButton28_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton28.Click
        ВыполнитьСкпритToolStripMenuItem_Click(Me, Nothing)
    End Sub

    Private Sub ToolStripDropDownButton1_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripDropDownButton1.Click
        ToolStripDropDownButton1.ShowDropDown()
    End Sub
    ''' <summary>
    ''' The tariffs list's row of this tariff.
    ''' </summary>
    Friend Function GetTarifLVI(Tarif As Settings.TarifInfo) As ListViewItem
        On Error Resume Next
        Dim LISTITEM As New ListViewItem(Tarif.Name)
        LISTITEM.ImageIndex = 0
        LISTITEM.Name = Tarif.Name

        Dim SB As New Text.StringBuilder
        For Each GUID As Long In Tarif.TarifsToChange

            SB.Append(GUID & "/|\")
        Next
        Dim LVI As New ListViewItem.ListViewSubItem(LISTITEM, Tarif.TrafficCost)
        LISTITEM.SubItems.Add(LVI)
        LVI = New ListViewItem.ListViewSubItem(LISTITEM, Tarif.DayCost)
        ' The day-cost cell's Tag holds the absolute DayOrMonthCost.
        LVI.Tag = Math.Abs(Tarif.DayOrMonthCost)

        LISTITEM.SubItems.Add(LVI)
        Dim S As String = ""

        If Tarif.LimitsOnOFF Then
            Dim TopRX As Int64
            Dim TopTX As Int64
            ' With time billing the limits for the current hour are shown, so a row may differ
            ' when redrawn in another hour.
            If Tarif.UseTimeBilling Then
                TopRX = HourLimit(Tarif.TimeBilling.TopRx24h, Now)
                TopTX = HourLimit(Tarif.TimeBilling.TopTx24h, Now)
                ' A zero hourly limit falls back to the base limit. For example, TopRx24h(14) = 0
                ' with TopRx = 512 shows 512.
                If TopRX = 0 Then TopRX = Tarif.TopRx
                If TopTX = 0 Then TopTX = Tarif.TopTx

            Else
                TopRX = Tarif.TopRx
                TopTX = Tarif.TopTx
            End If

            ' A zero limit is shown as "-".
            S = (If(TopRX = 0, "-", TopRX) & " / " & If(TopTX = 0, "-", TopTX))
        Else
            S = "- / -"
        End If
        LVI = New ListViewItem.ListViewSubItem(LISTITEM, S)
        ' The limits cell's Tag carries the tariff GUID.
        LVI.Tag = Tarif.GUID
        LISTITEM.SubItems.Add(LVI)

        LVI = New ListViewItem.ListViewSubItem(LISTITEM, Tarif.UsersFromTarif.Count)

        LISTITEM.SubItems.Add(LVI)

        ' Archived tariffs are grey and bold with image 1, and every column after the name is
        ' blanked.
        If Tarif.Archive Then
            LISTITEM.BackColor = Color.LightGray
            LISTITEM.Font = New Font(LISTITEM.Font, FontStyle.Bold)
            LISTITEM.ImageIndex = 1
            For i As Int32 = 1 To LISTITEM.SubItems.Count - 1

                LISTITEM.SubItems(i).Text = ""
            Next

        Else
            ' Tariffs with a negative FindLinkedTikIndex are tinted pink.
            If Tarif.FindLinkedTikIndex < 0 Then
                LISTITEM.BackColor = Color.FromArgb(255, 222, 222)

            End If
        End If
        ' Only when exactly one user is listed is that user's tariff row shown in bold.
        If UsrsList.Count = 1 Then
            If Tarif.GUID = UsrsList(0).Billing.Tarif.GUID Then LISTITEM.Font = New Font(LISTITEM.Font, FontStyle.Bold)

        End If

        Return LISTITEM
    End Function

    ''' <summary>
    ''' The groups list's row of the group at this index of the groups.
    ''' </summary>
    Friend Function GetGroupLVI(Index As Integer) As ListViewItem
        Try
            Dim Lst As New ListViewItem(MyParams.Groups(Index).Name, 0)
            Dim li As New ListViewItem.ListViewSubItem(Lst, FindIndexCore.FindUSRsIndexFromGroup(MyParams.Groups(Index).Name, 0 - 1).Count)
            Lst.SubItems.Add(li)
            ' Tag holds the row's index into MyParams.Groups. Deleting and dragging read it back
            ' as that index.
            Lst.Tag = Index
            ' Bold marks the group of the single user being edited. With zero or several users, no
            ' row is bold.
            If UsrsList.Count = 1 Then
                If MyParams.Groups(Index).GUID = UsrsList(0).Billing.Group.GUID Then Lst.Font = New Drawing.Font(Lst.Font, FontStyle.Bold)
            End If

            Return Lst
        Catch ex As Exception
            ' In virtual mode every request must get an item, so any failure yields a blank row
            ' with an empty Tag.
            Dim Lst As New ListViewItem("", 0)
            Dim li As New ListViewItem.ListViewSubItem(Lst, "")
            Lst.SubItems.Add(li)
            Lst.Tag = ""
            Return Lst
        End Try
        Return Nothing
    End Function

    Private Sub FillDeny(ByVal DF As DenyFRM)
        On Error Resume Next
        ' The all-addresses entry must be added first. CreateDeny treats index 0 as all addresses.
        DF.AtAddr.Items.Add(Strings(591))
        DF.ToAddr.Items.Add(Strings(591))

        For n1 = 0 To MyParams.LansList.Count - 1
            ' LANs with an empty name are not offered as targets.
            If MyParams.LansList(n1).Name.Length > 0 Then
                DF.AtAddr.Items.Add(MyParams.LansList(n1).Name)
                DF.ToAddr.Items.Add(MyParams.LansList(n1).Name)
            End If
        Next
        ' Tariffs are wrapped in [ ] and groups in { }. CreateDeny and EditDenyList use these
        ' marks to tell the target types apart.
        For Each T In MyParams.Tarifs
            DF.AtAddr.Items.Add("[" & T.Name & "]")
            DF.ToAddr.Items.Add("[" & T.Name & "]")
        Next
        For Each G In MyParams.Groups
            DF.AtAddr.Items.Add("{" & G.Name & "}")
            DF.ToAddr.Items.Add("{" & G.Name & "}")
        Next
        DF.AtAddr.SelectedIndex = 0
        DF.ToAddr.SelectedIndex = 0
        DF.ActionBox.SelectedIndex = 0
    End Sub

    Private Function CreateDeny(ByVal DF As DenyFRM) As DenyListInfo
        On Error Resume Next
        Dim AtAddr As String
        Dim AtType As DenyListInfo.TargetType = DenyListInfo.TargetType.AdrList
        Dim ToAddr As String
        Dim ToType As DenyListInfo.TargetType = DenyListInfo.TargetType.AdrList
        Dim TempString As String
        TempString = DF.AtAddr.Text
        ' Trim removes the bracket characters from both ends of the text. For example, "[Home]"
        ' becomes "Home", which is then looked up by name.
        AtAddr = TempString.Trim("[").Trim("{").Trim("]").Trim("}")
        TempString = DF.ToAddr.Text
        ToAddr = TempString.Trim("[").Trim("{").Trim("]").Trim("}")

        ' The entry type is taken from the untrimmed text. A name wrapped in [ ] is a tariff and
        ' one wrapped in { } is a group. These checks run before the index 0 test, so a bracketed
        ' entry is never read as all addresses.
        If DF.AtAddr.Text.StartsWith("[") And DF.AtAddr.Text.EndsWith("]") Then
            AtType = DenyListInfo.TargetType.Tarif
            Dim TGroup = FindTarifIndex(AtAddr, True, Nothing)
            ' If no tariff matches the name, AtAddr keeps the trimmed name instead of a GUID.
            If Not (IsNothing(TGroup)) Then AtAddr = TGroup.GUID

        ElseIf DF.AtAddr.Text.StartsWith("{") And DF.AtAddr.Text.EndsWith("}") Then
            AtType = DenyListInfo.TargetType.Group
            Dim TGroup = FindGroupIndex(AtAddr)
            If Not (IsNothing(TGroup)) Then AtAddr = TGroup.GUID

        ElseIf DF.AtAddr.SelectedIndex = 0 Then
            AtType = DenyListInfo.TargetType.AllAdr
            AtAddr = ""

        Else
            AtType = DenyListInfo.TargetType.AdrList
        End If

        If DF.ToAddr.Text.StartsWith("[") And DF.ToAddr.Text.EndsWith("]") Then
            ToType = DenyListInfo.TargetType.Tarif
            Dim TGroup = FindTarifIndex(ToAddr, True, Nothing)
            If Not (IsNothing(TGroup)) Then ToAddr = TGroup.GUID

        ElseIf DF.ToAddr.Text.StartsWith("{") And DF.ToAddr.Text.EndsWith("}") Then
            ToType = DenyListInfo.TargetType.Group
            Dim TGroup = FindGroupIndex(ToAddr)
            If Not (IsNothing(TGroup)) Then ToAddr = TGroup.GUID

        ElseIf DF.ToAddr.SelectedIndex = 0 Then
            ToType = DenyListInfo.TargetType.AllAdr
            ToAddr = ""

        Else
            ToType = DenyListInfo.TargetType.AdrList
        End If

        Dim Ticks As New List(Of Long)
        For n = 0 To DF.TiksList.CheckedIndices.Count - 1
            Ticks.Add(DF.TiksList.Items(DF.TiksList.CheckedIndices(n)).Tag)
        Next

        ' The action comes from the box position. Index 0 gives False and any other index gives
        ' True, so index 1 gives 0 - 1 = -1, which is not 0, so the value is True.
        Return New DenyListInfo(AtAddr, AtType, ToAddr, ToType, If(0 - DF.ActionBox.SelectedIndex = 0, False, True), DF.OnOff.Checked, DF.AtPort.Text, DF.ToPort.Text, 0, GetProtocolInd(DF.ProtoBox.Text), Ticks, DF.NameText.Text, 0, False)
    End Function


    ''' <summary>
    ''' The firewall rule window (DenyFRM) for this rule, or for a new one when D is Nothing. After
    ''' OK it returns the rule it describes (with D's GUID); Nothing when it is cancelled.
    ''' </summary>
    Private Function AskDeny(D As DenyListInfo) As DenyListInfo
        On Error Resume Next
        Dim DF As New DenyFRM
        ' A new rule opens with Tag 0 and the first protocol preselected.
        DF.Tag = If(IsNothing(D), 0, 1)
        If IsNothing(D) Then DF.ProtoBox.SelectedIndex = 0
        FillDeny(DF)
        If Not IsNothing(D) Then
            DF.ParentDeny = D
            DF.OnOff.Checked = DF.ParentDeny.Enabled
            DF.NameText.Tag = DF.ParentDeny.Name
            DF.NameText.Text = DF.ParentDeny.Name

            DF.OKButton.Text = Strings(592)
            DF.CButton.Text = Strings(87)

            Dim AtAdr As String = ""
            Dim ToAdr As String = ""

            Select Case DF.ParentDeny.AtType
                Case DenyListInfo.TargetType.AdrList
                    AtAdr = DF.ParentDeny.AtAddr
                Case DenyListInfo.TargetType.Tarif
                    Dim T = FindTarifIndexFromGUID(DF.ParentDeny.AtAddr)
                    If Not (IsNothing(T)) Then AtAdr = "[" & T.Name & "]"
                Case DenyListInfo.TargetType.Group
                    Dim G = FindGroupIndexFromGUID(DF.ParentDeny.AtAddr)
                    If Not (IsNothing(G)) Then AtAdr = "{" & G.Name & "}"
                Case DenyListInfo.TargetType.AllAdr
                    AtAdr = Strings(591)
            End Select

            Select Case DF.ParentDeny.ToType
                Case DenyListInfo.TargetType.AdrList
                    ToAdr = DF.ParentDeny.ToAddr
                Case DenyListInfo.TargetType.Tarif
                    Dim T = FindTarifIndexFromGUID(DF.ParentDeny.ToAddr)
                    If Not (IsNothing(T)) Then ToAdr = "[" & T.Name & "]"
                Case DenyListInfo.TargetType.Group
                    Dim G = FindGroupIndexFromGUID(DF.ParentDeny.ToAddr)
                    If Not (IsNothing(G)) Then ToAdr = "{" & G.Name & "}"
                Case DenyListInfo.TargetType.AllAdr
                    ToAdr = Strings(591)
            End Select

            DF.AtPort.Text = DF.ParentDeny.AtPorts
            DF.ToPort.Text = DF.ParentDeny.ToPorts
            DF.ProtoBox.Text = GetProtocolFromIND2(DF.ParentDeny.Proto)
            ' The action box lists the actions in the order of the rows' images.
            DF.ActionBox.SelectedIndex = -CInt(D.AllowAction)

            DF.AtAddr.Text = AtAdr
            DF.ToAddr.Text = ToAdr

            ' For the rule named BadHosts, only the address boxes and the name are locked.
            If DF.NameText.Text = "BadHosts" Then
                DF.GroupBox1.Enabled = False
                DF.GroupBox2.Enabled = False
                DF.NameText.Enabled = False
            End If

        End If
        ' NowBlockedWindow is held for the whole modal dialog and cleared whatever the result.
        NowBlockedWindow = True
        Dim Result As DialogResult = DF.ShowDialog
        NowBlockedWindow = False
        Dim DI As DenyListInfo = Nothing
        If Result = DialogResult.OK Then
            DI = CreateDeny(DF)
            If Not IsNothing(D) AndAlso Not IsNothing(DI) Then DI.GUID = D.GUID
        End If
        DF.Dispose()
        Return DI
    End Function

End Class
#If Mikrotik Then
End Namespace
#End If
