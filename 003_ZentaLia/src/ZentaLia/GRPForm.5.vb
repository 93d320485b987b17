Namespace ZentaLia
Partial Friend Class GRPForm
    Inherits System.Windows.Forms.Form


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
    Private Sub DenyList_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles DenyList.ColumnClick
        ' This only sets the flag; sorting and redraw are not done here.
        NeedDoubleBuffer = True
    End Sub
    Private Sub DenyList_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles DenyList.DoubleClick
        EditDenyList()
    End Sub
    Private Sub DenyList_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles DenyList.DragDrop
        On Error Resume Next
        Dim str() As String = e.Data.GetData("System.String")
        Dim rect As New Rectangle
        ' GetWindowRect returns screen coordinates, so the cursor minus the window's corner gives
        ' a point inside the list. The window border is not subtracted.
        GetWindowRect(DenyList.Handle, rect)
        Dim l As Single = Cursor.Position.X - rect.X
        Dim t As Single = Cursor.Position.Y - rect.Y
        Dim item As ListViewItem = DenyList.GetItemAt(l, t)
        If IsNothing(item) = False Then
            Dim selitem As Integer = DenyList.SelectedIndices(0)
            Dim shag As Integer = 0
            ' The step is measured from the first selected index. Dragging from index 5 onto item
            ' 2 gives -3. Dropping outside any item moves nothing.
            shag = item.Index - selitem
            MoveDeny(shag)
        End If
    End Sub
    Private Sub DenyList_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles DenyList.DragEnter
        If e.Data.GetDataPresent("System.String") Then e.Effect = DragDropEffects.Copy Else e.Effect = DragDropEffects.None
    End Sub
    Private Sub DenyList_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles DenyList.ItemDrag
        ' создаем строку для перетаскивания
        On Error Resume Next
        Dim data As String = ""
        Dim strarr(DenyList.SelectedIndices.Count - 1) As String
        Dim x As Integer = 0
        Dim str(DenyList.SelectedIndices.Count - 1) As Integer
        DenyList.SelectedIndices.CopyTo(str, 0)
        Dim id As Integer
        For Each id In str
            ' The payload is the Tag of each selected item (the rule GUID), in SelectedIndices
            ' order. DragEnter accepts only this string format.
            strarr(x) = DenyList.Items(id).Tag
            x += 1
        Next
        sender.DoDragDrop(New DataObject("System.String", strarr), DragDropEffects.Copy)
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
        ' A click within 22 pixels of the window's left edge toggles the rule's Enabled flag in
        ' MyParams. Refresh is needed because virtual items are rebuilt only on redraw.
        If IsNothing(item) = False Then If l < 22 Then MyParams.DenyList(item.Index).Enabled = Not MyParams.DenyList(item.Index).Enabled : DenyList.Refresh()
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
    Private Sub ToolStripMenuItem11_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem11.Click
        EditDenyList()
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
    Private Sub ToolStripButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ДобавитьКарточкуToolStripMenuItem_Click(Me, Nothing)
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
    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel2.LinkClicked, LinkLabel1.LinkClicked
        On Error Resume Next
        ' The label's own text is passed to cmd's start command with a hidden window, so it opens
        ' with whatever handler the system has for it.
        Shell(Environ("SystemRoot") & "\System32\cmd.exe /C Start " & sender.text, AppWinStyle.Hide)
    End Sub
    Private Sub ToolStripButton14_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub
    Private Sub ToolStripButton15_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub
    Private Sub ToolStripMenuItem12_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem12.Click
        AddNewScript()
    End Sub
    Private Sub ToolStripMenuItem13_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem13.Click
        RemoveScripts()
    End Sub
    Private Sub ToolStripMenuItem14_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem14.Click
        EditScript()
    End Sub
    Private Sub ScriptsList_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles ScriptsList.ColumnClick
        NeedDoubleBuffer = True
    End Sub
    Private Sub ScriptsList_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ScriptsList.DoubleClick
        ToolStripMenuItem14_Click(Me, Nothing)
    End Sub
    Private Sub ScriptsList_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles ScriptsList.DragDrop
        On Error Resume Next
        Dim str() As String = e.Data.GetData("System.String")
        Dim rect As New Rectangle
        GetWindowRect(ScriptsList.Handle, rect)
        Dim l As Single = Cursor.Position.X - rect.X
        Dim t As Single = Cursor.Position.Y - rect.Y
        Dim item As ListViewItem = ScriptsList.GetItemAt(l, t)
        If IsNothing(item) = False Then
            Dim selitem As Integer = ScriptsList.SelectedIndices(0)
            Dim shag As Integer = 0
            shag = item.Index - selitem
            MoveScript(shag)
        End If
    End Sub
    Private Sub ScriptsList_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles ScriptsList.DragEnter
        If e.Data.GetDataPresent("System.String") Then e.Effect = DragDropEffects.Copy Else e.Effect = DragDropEffects.None
    End Sub
    Private Sub ScriptsList_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles ScriptsList.ItemDrag
        'создаем строку для перетаскивания
        On Error Resume Next
        Dim data As String = ""
        Dim strarr(ScriptsList.SelectedIndices.Count - 1) As String
        Dim x As Integer = 0
        Dim str(ScriptsList.SelectedIndices.Count - 1) As Integer
        ScriptsList.SelectedIndices.CopyTo(str, 0)
        Dim id As Integer
        For Each id In str
            strarr(x) = ScriptsList.Items(id).Tag
            x += 1
        Next
        sender.DoDragDrop(New DataObject("System.String", strarr), DragDropEffects.Copy)
    End Sub
    Private Sub ScriptsList_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ScriptsList.KeyDown
        If e.KeyCode = Keys.Enter Then ToolStripMenuItem14_Click(Me, Nothing)
        If e.KeyCode = Keys.ControlKey Then CtrlDown = True
        If e.KeyCode = Keys.Delete Then RemoveScripts()
        If e.KeyCode = Keys.Insert Then ToolStripButton17_Click(Me, Nothing)
        ' Unlike Enter, Space edits only when something is selected.
        If e.KeyCode = Keys.Space And ScriptsList.SelectedIndices.Count > 0 Then EditScript()
        ' From the scripts tab only Left is handled, to tab 4.
        If e.KeyCode = Keys.Left Then TabControl1.SelectTab(4)
    End Sub
    Private Sub ScriptsList_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ScriptsList.KeyUp
        If e.KeyCode = Keys.A And CtrlDown Then
            ScriptsList.BeginUpdate()
            Dim Item As New LVITEM
            Item.stateMask = 2
            Item.state = 2
            SendMessageLVI(ScriptsList.Handle, 4139, -1, Item)
            ScriptsList.EndUpdate()
        End If
        If e.KeyCode = Keys.ControlKey Then CtrlDown = False
    End Sub
    Private Sub ScriptsList_RetrieveVirtualItem(ByVal sender As System.Object, ByVal e As System.Windows.Forms.RetrieveVirtualItemEventArgs) Handles ScriptsList.RetrieveVirtualItem
        Try
            Dim sch As ScriptInfo = MyParams.ScriptsList(e.ItemIndex)
            Dim item As New System.Windows.Forms.ListViewItem(sch.Name)
            Dim SI As New System.Windows.Forms.ListViewItem.ListViewSubItem(item, sch.RunsCount)
            item.SubItems.Add(SI)
            Dim shedless As String = "-"
            If sch.Sheduler.Enabled = True Then
                ' An unset LastRun (the Date default) is replaced with the current time before its
                ' minute is used below.
                If sch.LastRun = Nothing Then sch.LastRun = Now
                ' NextRun starts at the current hour with minutes and seconds cut off, e.g.
                ' 14:37:20 becomes 14:00:00. Only these two parts are cleared, so any fraction of
                ' a second stays.
                Dim NextRun As Date = Now.AddMinutes(0 - Now.Minute).AddSeconds(0 - Now.Second)
                Dim days As Integer = 0
                Dim findday As Boolean = False
                ' This counts how many day slots are passed before the first flagged one, from
                ' index Today.Day up to the month's last index. On day 10 of a 30-day month, if
                ' Days(12) is the first set flag, days = 2. Days must hold at least DaysInMonth
                ' entries, or the exception sends the row to the placeholder item.
                For a = Today.Day To Date.DaysInMonth(Today.Year, Today.Month) - 1
                    If sch.Sheduler.Days(a) = True Then findday = True : Exit For
                    days += 1
                Next
                If findday = False Then
                    ' If nothing is flagged to the end of the month, counting wraps to index 0 and
                    ' keeps adding. The result can therefore land in the next month.
                    For a = 0 To Today.Day - 2
                        If sch.Sheduler.Days(a) = True Then findday = True : Exit For
                        days += 1
                    Next
                End If
                If findday = True Then
                    NextRun = NextRun.AddDays(days)
                    Dim hours As Integer = 0
                    Dim findhour As Boolean = False
                    For a = Now.Hour To 23
                        If sch.Sheduler.Hours(a) = True Then findhour = True : Exit For
                        hours += 1
                    Next
                    If findhour = False Then
                        ' This scan wraps to the early hours of the day. At 22:xx with 22, 23, 0,
                        ' 1 and 2 unflagged and 3 flagged, hours reaches 5, so 22:00 + 5 h gives
                        ' 03:00 the next day.
                        For a = 0 To Now.Hour - 1
                            If sch.Sheduler.Hours(a) = True Then findhour = True : Exit For
                            hours += 1
                        Next
                        ' If no hour is flagged at all, NextRun stays on the truncated day and
                        ' hour with nothing added.
                        If findhour = True Then NextRun = NextRun.AddHours(hours)
                    Else
                        ' If a flagged hour is found at or after the current hour, the hour count
                        ' is not added. The time becomes the truncated hour plus Period plus
                        ' LastRun's minute: at 14:37 with Period 60 and LastRun minute 15 this
                        ' gives 15:15.
                        NextRun = NextRun.AddMinutes(sch.Sheduler.Period).AddMinutes(sch.LastRun.Minute)
                    End If
                End If
                ' The date is turned into text in the current culture's format. With the scheduler
                ' off, the column keeps "-".
                shedless = NextRun
            End If
            SI = New System.Windows.Forms.ListViewItem.ListViewSubItem(item, shedless)
            item.SubItems.Add(SI)
            item.Tag = sch.GUID
            item.ImageIndex = 0
            item.ForeColor = If(sch.Sheduler.Enabled = True, Color.Black, Color.DarkGray)
            e.Item = item
        Catch ex As Exception
            ' In virtual mode the list must always get an item, so any failure here, such as a
            ' short Days or Hours array, yields a placeholder instead.
            e.Item = RetGoodItem(sender)
        End Try
    End Sub
    Private Sub ScriptsList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ScriptsList.SelectedIndexChanged
        On Error Resume Next
        If ScriptsList.SelectedIndices.Count > 0 Then
            ToolStripButton18.Enabled = True
            ToolStripButton19.Enabled = True
            ToolStripButton26.Enabled = True
            ToolStripButton27.Enabled = True
            ToolStripButton28.Enabled = True
        Else
            ToolStripButton18.Enabled = False
            ToolStripButton19.Enabled = False
            ToolStripButton26.Enabled = False
            ToolStripButton27.Enabled = False
            ToolStripButton28.Enabled = False
        End If
    End Sub
    Private Sub ScriptsContext_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ScriptsContext.Opening
        ToolStripMenuItem13.Enabled = If(ScriptsList.SelectedIndices.Count = 0, False, True)
        ToolStripMenuItem14.Enabled = If(ScriptsList.SelectedIndices.Count = 0, False, True)
    End Sub
    Private Sub LinkLabel3_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel3.LinkClicked
        On Error Resume Next
        Shell(Environ("SystemRoot") & "\System32\cmd.exe /C Start " & sender.text, AppWinStyle.Hide)
    End Sub
End Class
End Namespace
