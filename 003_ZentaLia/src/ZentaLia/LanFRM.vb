' Edits one entry of MyParams.LansList: its name, its multi-line list text, the traffic-cost
' option, four correction values, and the set of ConnectParams GUIDs it is linked to. Me.Tag picks
' the mode. With 0, a new entry is added and the dialog stays open for the next one. With 1, the
' entry whose old name is in NameText.Tag is replaced and the dialog closes. Each save stores the
' entry, resizes and refreshes the virtual ListView in BackLink, queues an EDIT_LAN_LIST action
' string and starts a HostResolver on its own STA thread for the entry's GUID. Timer2 polls so
' that Ctrl+Enter in this window runs the same save path as the OK button.
Imports ZentaLia.Settings
Namespace ZentaLia
Partial Class LanFRM
    ''' <summary>
    ''' OKButton_Click sets VirtualListSize on this ListView to MyParams.LansList.Count and
    ''' refreshes it, so the caller must assign it before a save.
    ''' </summary>
    Private _BackLink As System.Windows.Forms.ListView
    ''' <summary>
    ''' When True, the CheckLanList highlighting pass is skipped on key-up and when the form is
    ''' shown.
    ''' </summary>
    Friend NoHighLight As Boolean = False
    Public Property BackLink() As System.Windows.Forms.ListView
        Get
            Return _BackLink
        End Get
        Set(ByVal value As System.Windows.Forms.ListView)
            _BackLink = value
        End Set
    End Property
    ''' <summary>
    ''' GUIDs of the checked TiksList rows. Every LanListInfo built on save receives this list, and
    ''' FillTiks reads it to preset the checkboxes, so it must be filled before the form is shown.
    ''' </summary>
    Friend LinkedToTik As New List(Of Long)
    Friend components_ As System.ComponentModel.IContainer
    Private Sub NameText_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles NameText.KeyDown
        ' Enter in the name box only moves focus to the list box; it does not submit.
        If e.KeyCode = Keys.Enter Then LansList.Select()
    End Sub
    Private Sub NameText_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NameText.TextChanged
        ' The name is checked only while it is editable.
        If NameText.Enabled Then CheckLanName(sender)
    End Sub
    ''' <summary>
    ''' Runs every validation first, and each failed check shows a message and returns before
    ''' anything is stored. It then adds or replaces an entry according to Me.Tag.
    ''' </summary>
    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        If NameText.Text = "MikroBill_All_Drop" Or NameText.Text = "MikroBill_OFF_Users" Or NameText.Text = "MikroBill_Users" _
            Or ((NameText.Text.Trim.ToUpper = "BADHOSTS") Or (NameText.Text.Trim.ToUpper = "WHITEHOSTS")) And NameText.Enabled Then
            MsgBox(Strings(318), MsgBoxStyle.Critical) : Exit Sub
        End If
        ' A name already in use is refused unless it equals NameText.Tag, the entry's own previous
        ' name. For example, renaming "A" to "A" passes, but renaming "A" to an existing "B" is
        ' refused.
        If NameText.Text <> NameText.Tag And (FindLanIndex(NameText.Text) > -1) Then MsgBox(Strings(44), MsgBoxStyle.OkOnly) : NameText.SelectAll() : NameText.Select() : Exit Sub
        ' The name needs at least 2 characters and the list text at least 3.
        If NameText.Text.Length < 2 Then MsgBox(Strings(318), MsgBoxStyle.OkOnly) : NameText.SelectAll() : NameText.Select() : Exit Sub
        If LansList.Text.Length < 3 Then MsgBox(Strings(45), MsgBoxStyle.OkOnly) : LansList.SelectAll() : LansList.Select() : Exit Sub
        If RxCorrection.Text.Length = 0 Then RxCorrection.Text = 100 'Обработка пустых полей
        If TxCorrection.Text.Length = 0 Then TxCorrection.Text = 100 'Обработка пустых полей
        If RxTrafCorrection.Text.Length = 0.0 Then RxTrafCorrection.Text = 100 'Обработка пустых полей
        If TxTrafCorrection.Text.Length = 0 Then TxTrafCorrection.Text = 100 'Обработка пустых полей
        ' A correction box whose text is drawn in Bad_Data_Color gets the same default of 100 as
        ' an empty box. This leaves only these values or the typed text for the CInt calls below.
        If RxCorrection.ForeColor.ToArgb = Bad_Data_Color.ToArgb Then RxCorrection.Text = 100
        If TxCorrection.ForeColor.ToArgb = Bad_Data_Color.ToArgb Then TxCorrection.Text = 100
        If RxTrafCorrection.ForeColor.ToArgb = Bad_Data_Color.ToArgb Then RxTrafCorrection.Text = 100
        If TxTrafCorrection.ForeColor.ToArgb = Bad_Data_Color.ToArgb Then TxTrafCorrection.Text = 100
        'Если параметры введены корректно,создаем новый элемент
        If Me.Tag = 0 Then
            ' DoEvents lets UsrLbl paint before the save work runs; the first Timer1 tick hides
            ' the label again.
            UsrLbl.Visible = True : Application.DoEvents() : Timer1.Enabled = True
            ' Line breaks in the list text are stored as "||". The new entry gets 0 in the GUID
            ' position and zero for all six traffic counters.
            Dim New_Lantik As New LanListInfo(NameText.Text, LansList.Text.Replace(vbCrLf, "||"), UseTrafficCost.Checked, _
                                              CInt(RxCorrection.Text), CInt(TxCorrection.Text), _
                                              CInt(RxTrafCorrection.Text), CInt(TxTrafCorrection.Text), 0, LinkedToTik, 0, 0, 0, 0, 0, 0)
            ' ProcessBad runs before the entry is stored, and again on the replaced item in edit
            ' mode.
            New_Lantik.ProcessBad()
            MyParams.LansList.Add(New_Lantik)
            ' BackLink is virtual, so its VirtualListSize must grow before the new row can show.
            BackLink.VirtualListSize = MyParams.LansList.Count
            BackLink.Refresh() 'Запишем в список
            NameText.ForeColor = Bad_Data_Color
            ' Builds the action record from the new name, the old name, the raw list text (line
            ' breaks not replaced) and the GUID, joined by "||". In add mode the first two fields
            ' are the same name.
            Dim P As String = "EDIT_LAN_LIST=" & NameText.Text & "||" & NameText.Text & "||" & _
                LansList.Text & "||" & New_Lantik.GUID
            MyParams.ActionStack.Add(P)
            ' The resolver is built with Nothing, Nothing and -1, then pointed at this one GUID.
            ' Because it runs on its own thread, the save returns without waiting for it.
            Dim Resolver As New HostResolver(Nothing, Nothing, -1)
            Resolver.ResolveLanGUID = (New_Lantik.GUID)
            Dim ResolveHost__ As New Threading.ThreadStart(AddressOf Resolver.StartResolveHostCache)
            Dim ResolveHost_Tread As New Threading.Thread(ResolveHost__)
            ResolveHost_Tread.SetApartmentState(Threading.ApartmentState.STA) 'Ставим на поток методы для сокетов
            ResolveHost_Tread.Start()
            ' SVCc may be Nothing; when it exists, its NeeedToResend_Lans flag is raised.
            If Not IsNothing(SVCc) Then SVCc.NeeedToResend_Lans = True
            ' The fields are cleared so another entry can be added without reopening the form.
            NameText.Text = "" : LansList.Text = ""
            LansList.Refresh() : NameText.Focus()
        End If
        'Если open были с целью изменить лан - изменим :)
        If Me.Tag = 1 Then
            ' The lookup uses the old name from NameText.Tag because the name may have changed. If
            ' no entry is found, nothing is stored, but the form still closes with OK.
            Dim ItenIndex As Integer = FindLanIndex(NameText.Tag) 'Ищем Item
            If ItenIndex > -1 Then
                ' The replacement keeps the old item's GUID and its six traffic counters, so
                ' editing does not reset accumulated traffic.
                MyParams.LansList.Item(ItenIndex) = New LanListInfo(NameText.Text, LansList.Text.Replace(vbCrLf, "||"), UseTrafficCost.Checked, _
                                                                    CInt(RxCorrection.Text), CInt(TxCorrection.Text), _
                                                                    CInt(RxTrafCorrection.Text), CInt(TxTrafCorrection.Text), _
                                                                MyParams.LansList.Item(ItenIndex).GUID, LinkedToTik,
                                                                MyParams.LansList.Item(ItenIndex).CurDayTraffic, MyParams.LansList.Item(ItenIndex).CurMonthTraffic, MyParams.LansList.Item(ItenIndex).Traffic,
                                                                MyParams.LansList.Item(ItenIndex).CurDayTrafficOut, MyParams.LansList.Item(ItenIndex).CurMonthTrafficOut, MyParams.LansList.Item(ItenIndex).TrafficOut)
                MyParams.LansList.Item(ItenIndex).ProcessBad()
                Dim Resolver As New HostResolver(Nothing, Nothing, -1)
                Resolver.ResolveLanGUID = (MyParams.LansList.Item(ItenIndex).GUID)
                Dim ResolveHost__ As New Threading.ThreadStart(AddressOf Resolver.StartResolveHostCache)
                Dim ResolveHost_Tread As New Threading.Thread(ResolveHost__)
                ResolveHost_Tread.SetApartmentState(Threading.ApartmentState.STA) 'Ставим на поток методы для сокетов
                ResolveHost_Tread.Start()
                BackLink.VirtualListSize = MyParams.LansList.Count
                BackLink.Refresh()
                ' Unlike add mode, the second field here is the old name, which lets the record
                ' tie a rename to the previous entry.
                Dim P As String = "EDIT_LAN_LIST=" & NameText.Text & "||" & NameText.Tag & "||" & _
                    LansList.Text & "||" & MyParams.LansList.Item(ItenIndex).GUID
                MyParams.ActionStack.Add(P)
            End If
            If Not IsNothing(SVCc) Then SVCc.NeeedToResend_Lans = True
            DialogResult = Windows.Forms.DialogResult.OK : Me.Close()
        End If
    End Sub
    Private Sub CButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CButton.Click
        DialogResult = Windows.Forms.DialogResult.Cancel : Me.Close()
    End Sub
    Private Sub LansList_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles LansList.KeyPress
    End Sub
    Private Sub LansList_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles LansList.KeyUp
        ' Texts of 20000 characters or more skip CheckLanList on every key-up.
        If Not NoHighLight AndAlso CObj(sender).text.ToString.Length < 20000 Then
            CheckLanList(sender)
        End If
    End Sub
    Private Sub LansList_Layout(ByVal sender As Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles LansList.Layout
    End Sub
    Private Sub LansText1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LansList.TextChanged
    End Sub
    Private Sub LanFRM_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' The whole form is disabled while Locked is set.
        Me.Enabled = Not Locked
        ' ErrPanel shows only when traffic cost is on and at least one ConnectParams entry has
        ' GetTrafficAndSpeedFrom other than 2. GoTo jumps past the line that hides it. With no
        ' entries, the panel stays hidden.
        If UseTrafficCost.Checked Then
            For I = 0 To MyParams.ConnectParams.Count - 1
                If MyParams.ConnectParams(I).GetTrafficAndSpeedFrom <> 2 Then ErrPanel.Visible = True : GoTo Build
            Next
            ErrPanel.Visible = False
        Else : ErrPanel.Visible = False
        End If
' A height of 104 instead of 79 makes room for ErrPanel, and GroupBox4 is then placed 8 pixels
' below the box.
Build:  If ErrPanel.Visible Then TrafficBox.Height = 104 Else TrafficBox.Height = 79
        GroupBox4.Top = TrafficBox.Top + TrafficBox.Height + 8
    End Sub
    Private Sub LanFRM_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Application.DoEvents()
        ' In edit mode the list text arrives in LansList.Tag and is copied in only here, after
        ' DoEvents has let the form paint.
        If Me.Tag = 1 Then LansList.Text = LansList.Tag
        ' On show the highlighting threshold is 2000 characters, lower than the 20000 used on
        ' key-up.
        If Not NoHighLight And LansList.Text.Length < 2000 Then CheckLanList(LansList)
        EnableDoubleBuffer(LansList)
        EnableDoubleBuffer(TiksList)
        ' FillTiks runs last and reads LinkedToTik as the caller left it.
        Me.FillTiks()
    End Sub
    ''' <summary>
    ''' Has no Handles clause, so it runs only if wired elsewhere. It allows values from -32000 to
    ''' 32000.
    ''' </summary>
    Private Sub TrafCost_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        CheckInt(sender, True, -32000, 32000)
    End Sub
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' Disables itself, so the timer works as a one-shot that hides UsrLbl.
        Timer1.Enabled = False : UsrLbl.Visible = False
    End Sub
    Friend Sub New() 'Найдена ош в дизайнер, при добавлении персоны, при открытом диалоге, выпадает ош( странно)
        On Error Resume Next
        InitializeComponent() : components_ = components
        SLC.ReadTranslation(Me)
    End Sub
    Private Sub LanFRM_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        On Error Resume Next
        ' GlobalEnterDown is cleared so an Enter pressed before load cannot trigger a save on the
        ' first 10 ms Timer2 tick.
        Timer2.Interval = 10 : GlobalEnterDown = False : Timer2.Enabled = True
    End Sub
    ''' <summary>
    ''' Builds one row per ConnectParams entry, showing its IP with Port as a subitem. Tag holds the
    ''' GUID, and the row is checked when that GUID is in LinkedToTik. The list is cleared first, so
    ''' repeated calls do not duplicate rows.
    ''' </summary>
    Friend Sub FillTiks()
        TiksList.BeginUpdate() : TiksList.Items.Clear()
        For I = 0 To MyParams.ConnectParams.Count - 1
            Dim L As New ListViewItem(MyParams.ConnectParams(I).IP)
            Dim L2 As New ListViewItem.ListViewSubItem(L, MyParams.ConnectParams(I).Port)
            If Not IsNothing(LinkedToTik) Then L.Checked = LinkedToTik.IndexOf(MyParams.ConnectParams(I).GUID) > -1
            L.Tag = MyParams.ConnectParams(I).GUID : L.SubItems.Add(L2) : L.ImageIndex = 0
            TiksList.Items.Add(L)
        Next
        TiksList.EndUpdate()
    End Sub
    Private Sub UseTrafficCost_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseTrafficCost.CheckedChanged
        ' Reruns the Activated layout logic so ErrPanel and the box heights follow the checkbox at
        ' once.
        TrafficBox.Enabled = UseTrafficCost.Checked : LanFRM_Activated(Me, Nothing)
    End Sub
    Private Sub TxCorrection_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TxCorrection.KeyPress
        ' Keystrokes go through CheckMyInt, and the resulting text is range-checked by CheckInt on
        ' TextChanged.
        CheckMyInt(sender, e)
    End Sub
    Private Sub TextBox1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TxCorrection.TextChanged
        CheckInt(TxCorrection, True, -32000, 32000)
    End Sub
    Private Sub RxCorrection_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles RxCorrection.KeyPress
        CheckMyInt(sender, e)
    End Sub
    Private Sub RxCorrection_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RxCorrection.TextChanged
        CheckInt(RxCorrection, True, -32000, 32000)
    End Sub
    Private Sub UseTrafficCost_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles UseTrafficCost.Click
        ' On checking the box, the first connection whose GetTrafficAndSpeedFrom is not 2 triggers
        ' Button7_Click once. Exit For stops the loop after that.
        If UseTrafficCost.Checked Then
            For I = 0 To MyParams.ConnectParams.Count - 1
                If MyParams.ConnectParams(I).GetTrafficAndSpeedFrom <> 2 Then
                    Button7_Click(Me, Nothing) : Exit For
                End If
            Next
        End If
    End Sub
    Private Sub Button7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button7.Click
        On Error Resume Next
        MsgBox(Strings(319), MsgBoxStyle.Information)
        MainFRM.ToolStripButton1_Click(Me, Nothing)
    End Sub
    Private Sub TrafficBox_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TrafficBox.Enter
    End Sub
    Private Sub RxTrafCorrection_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles RxTrafCorrection.KeyPress
        CheckMyInt(sender, e)
    End Sub
    Private Sub RxTrafCorrection_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RxTrafCorrection.TextChanged
        CheckInt(RxTrafCorrection, True, -32000, 32000)
    End Sub
    Private Sub TxTrafCorrection_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TxTrafCorrection.KeyPress
        CheckMyInt(sender, e)
    End Sub
    Private Sub TxTrafCorrection_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TxTrafCorrection.TextChanged
        CheckInt(TxTrafCorrection, True, -32000, 32000)
    End Sub
    Friend WithEvents Timer2 As New System.Windows.Forms.Timer
    Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        On Error Resume Next
        ' The timer can still tick after the form is disposed.
        If Me.IsDisposed Then Exit Sub
        If GetForegroundWindow = Me.Handle Then 'Пользователь щелкнул в этой форме
            If GlobalCtrlDown And GlobalEnterDown Then
                ' The flag is reset before the save, so one Ctrl+Enter press saves only once.
                GlobalEnterDown = False
                OKButton_Click(Me, Nothing)
            End If
        End If
    End Sub
    Private Sub КопироватьToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles КопироватьToolStripMenuItem.Click
        LansList.Copy()
    End Sub
    Private Sub ВставитьToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ВставитьToolStripMenuItem.Click
        LansList.Paste()
    End Sub
    Private Sub ВырезатьToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ВырезатьToolStripMenuItem.Click
        LansList.Cut()
    End Sub
    Private Sub ОтменитьToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ОтменитьToolStripMenuItem.Click
        LansList.Undo()
    End Sub
    Private Sub ПовторитьToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ПовторитьToolStripMenuItem.Click
        LansList.Redo()
    End Sub
    Private Sub TiksList_ItemChecked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ItemCheckedEventArgs) Handles TiksList.ItemChecked
        Try
            ' Removing and then re-adding keeps each GUID in the list at most once, whatever the
            ' earlier state; removing an absent GUID changes nothing.
            LinkedToTik.Remove(e.Item.Tag)
            If e.Item.Checked Then LinkedToTik.Add(e.Item.Tag)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub
    Private Sub TiksList_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TiksList.SelectedIndexChanged
    End Sub

    Private Sub ВыбратьВсеТарифыToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ВыбратьВсеТарифыToolStripMenuItem.Click
        TiksList.BeginUpdate()
        ' Each check change raises ItemChecked, so LinkedToTik ends up holding every row's GUID.
        For I = TiksList.Items.Count - 1 To 0 Step -1
            TiksList.Items.Item(I).Checked = True
        Next
        TiksList.EndUpdate()
    End Sub

    Private Sub ToolStripMenuItem3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem3.Click
        TiksList.BeginUpdate()
        ' Each uncheck raises ItemChecked, which removes the row's GUID, so LinkedToTik ends up
        ' empty of listed GUIDs.
        For I = TiksList.Items.Count - 1 To 0 Step -1
            TiksList.Items.Item(I).Checked = False
        Next
        TiksList.EndUpdate()
    End Sub
End Class
End Namespace
