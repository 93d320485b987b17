' A form that lists the scheduled SMS entries in MyParams.SMS_Stack in a virtual ListView and lets
' the user add, edit, delete or mark entries for immediate sending. FillList rebuilds an index
' list over the stack, and SortResult builds a sorted permutation of it. RetrieveVirtualItem maps
' each displayed row through both arrays back to a stack index and stores that index in the item
' Tag. The edit, delete and send-now handlers read the Tag to reach the entry, change the stack,
' then call FillList. A 10 ms timer rebuilds the list when the stack count differs from the list
' size, and closes the form with OK on Ctrl+Enter.
Namespace ZentaLia
Friend Class SMS_Sheduler
    ''' <summary>
    ''' ListIndixes holds stack indices with the last entry first, and ListIndixes2 holds positions
    ''' into ListIndixes in display order, so row r shows SMS_Stack(ListIndixes(ListIndixes2(r))).
    ''' </summary>
    Dim ListIndixes As New List(Of Integer)
    Dim ListIndixes2() As Integer
    ''' <summary>
    ''' ColSort selects the sort key: 0 is send time, 1 is client name and 2 is message text;
    ''' DirectionSort is 1 or -1 and flips when the same column is clicked again.
    ''' </summary>
    Dim ColSort As Integer = 0
    Dim DirectionSort As Integer = 1
    ''' <summary>
    ''' CtrlDown is set in KeyDown and cleared in KeyUp, so KeyUp can recognise Ctrl+A.
    ''' </summary>
    Dim CtrlDown As Boolean = False

    Private Sub SMS_Sheduler_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        Call FillList()
        ' The whole form is disabled while Locked is True, and it is re-evaluated on every
        ' activation.
        Me.Enabled = Not Locked
        Timer1.Enabled = True
    End Sub

    Private Sub SMS_Sheduler_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error Resume Next
        Timer1.Interval = 10
        ' Clearing GlobalEnterDown stops an Enter press made before the form opened from
        ' triggering the timer's Ctrl+Enter close.
        GlobalEnterDown = False
        Timer1.Enabled = True
    End Sub

    Public Sub FillList()
        On Error Resume Next
        SMSsList.BeginUpdate()
        ' The list is rebuilt from scratch on every call so it matches the current stack; for
        ' example, a stack of 3 gives {2,1,0}.
        ListIndixes.Clear()
        For i As Integer = MyParams.SMS_Stack.Count - 1 To 0 Step -1
            ListIndixes.Add(i)
        Next
        ' Sorting runs before VirtualListSize is set, so ListIndixes2 already has the new length
        ' when the list asks for rows.
        SortResult()
        SMSsList.VirtualListSize = ListIndixes.Count
        SMSsList.EndUpdate()
    End Sub

    Public Sub SortResult()
        On Error Resume Next
        ' Each id is a position within ListIndixes, not a stack index; with an empty stack the
        ' array has no elements and every loop below is skipped.
        Dim SortArray(ListIndixes.Count - 1) As SortArr
        Dim SortVar As String = ""
        ' For a column outside 0 to 2, SortVar stays empty, no sort is done, and rows keep the
        ' ListIndixes order.
        Select Case ColSort
            Case 0
                SortVar = "DAT"
            Case 1
                SortVar = "STR"
            Case 2
                SortVar = "STR"
        End Select

        For i As Integer = 0 To SortArray.Length - 1
            SortArray(i) = New SortArr
            SortArray(i).id = i
            Select Case ColSort
                Case 0
                    SortArray(i).val_date = MyParams.SMS_Stack(ListIndixes(i)).SendTime
                Case 1
                    ' If an entry has no Usr, this line throws, On Error Resume Next moves on, and
                    ' val_str stays Nothing, which String.Compare orders before any string.
                    SortArray(i).val_str = MyParams.SMS_Stack(ListIndixes(i)).Usr.Autorize.Client
                Case 2
                    SortArray(i).val_str = MyParams.SMS_Stack(ListIndixes(i)).Text
            End Select
        Next

        Select Case SortVar
            Case "STR"
                Array.Sort(SortArray, Function(ByVal a As SortArr, ByVal b As SortArr) String.Compare(a.val_str, b.val_str))
            Case "INT"
                Array.Sort(SortArray, Function(ByVal a As SortArr, ByVal b As SortArr) a.val_int.CompareTo(b.val_int))
            Case "DAT"
                Array.Sort(SortArray, Function(ByVal a As SortArr, ByVal b As SortArr) Core.CompareDate(a.val_date, b.val_date))
        End Select

        ReDim ListIndixes2(SortArray.Length - 1)

        ' Array.Sort gives ascending order, and a positive DirectionSort copies it reversed;
        ' sorted ids {2,0,1} become {1,0,2} for direction 1 and stay {2,0,1} for direction -1.
        If DirectionSort > 0 Then
            For i As Integer = ListIndixes2.Length - 1 To 0 Step -1
                ListIndixes2(ListIndixes2.Length - i - 1) = SortArray(i).id
            Next
        Else
            For i As Integer = 0 To ListIndixes2.Length - 1
                ListIndixes2(i) = SortArray(i).id
            Next
        End If
    End Sub

    Private Sub SMSsList_ColumnClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles SMSsList.ColumnClick
        ' Clicking the current sort column flips the direction, while clicking a new column keeps
        ' the previous direction.
        Dim ColClick As Boolean = ColSort = e.Column
        ColSort = e.Column
        If ColClick Then DirectionSort = -DirectionSort
        Call FillList()
        EnableDoubleBuffer(SMSsList)
    End Sub
    Private Sub SMSsList_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles SMSsList.DoubleClick
        Call ToolStripButton2_Click(Me, Nothing)
    End Sub

    Private Sub SMSsList_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles SMSsList.KeyDown
        If e.KeyCode = Keys.Enter Then Call ToolStripButton2_Click(Me, Nothing)
        If e.KeyCode = Keys.ControlKey Then CtrlDown = True
    End Sub

    Private Sub SMSsList_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles SMSsList.KeyUp
        ' A virtual ListView cannot select items through its Items collection, so the state is
        ' sent with LVM_SETITEMSTATE, where index -1 applies it to every item.
        If e.KeyCode = Keys.A And CtrlDown Then
            SMSsList.BeginUpdate()
            Dim LVI As New Core.LVITEM
            LVI.stateMask = 2
            LVI.state = LVIS_SELECTED
            SendMessageLVI(CType(SMSsList.Handle, Int32), LVM_SETITEMSTATE, -1, LVI)
            SMSsList.EndUpdate()
        End If
        If e.KeyCode = Keys.ControlKey Then CtrlDown = False
    End Sub

    Private Sub SMSsList_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles SMSsList.MouseClick
        ' Mouse clicks and selection changes both refresh which selection-dependent commands are
        ' enabled.
        Call TarifsContext_Opening(Me, Nothing)
    End Sub

    Private Sub SMSsList_RetrieveVirtualItem(ByVal sender As System.Object, ByVal e As System.Windows.Forms.RetrieveVirtualItemEventArgs) Handles SMSsList.RetrieveVirtualItem
        Try
            Dim lvft As ListViewItem
            Dim usr As User
            Dim tmpst As String = ""
            ' The recipient name comes from a user found by the entry's phone, then from the
            ' stored Usr, and otherwise the raw Tel is shown.
            usr = FindUsrIndexFromTelOrEmail(MyParams.SMS_Stack(ListIndixes(ListIndixes2(e.ItemIndex))).Tel)
            If IsNothing(usr) Then
                usr = MyParams.SMS_Stack(ListIndixes(ListIndixes2(e.ItemIndex))).Usr
            End If
            If Not IsNothing(usr) Then
                tmpst = usr.Autorize.Client
            Else
                tmpst = MyParams.SMS_Stack(ListIndixes(ListIndixes2(e.ItemIndex))).Tel
            End If

            lvft = New ListViewItem(MyParams.SMS_Stack(ListIndixes(ListIndixes2(e.ItemIndex))).SendTime.ToString("dd.MM.yyyy HH:mm"))
            ' The entry's IsError flag chooses the row's image.
            lvft.ImageIndex = Int(MyParams.SMS_Stack(ListIndixes(ListIndixes2(e.ItemIndex))).IsError)
            ' The Tag carries the real stack index, which the edit, delete and send-now handlers
            ' read back instead of the row number.
            lvft.Tag = ListIndixes(ListIndixes2(e.ItemIndex))
            ' The message is flattened to one line by dropping CR and turning LF into a space,
            ' while the subitem Tag keeps the original text.
            lvft.SubItems.AddRange(New System.Windows.Forms.ListViewItem.ListViewSubItem() {New System.Windows.Forms.ListViewItem.ListViewSubItem(lvft, tmpst), New System.Windows.Forms.ListViewItem.ListViewSubItem(lvft, MyParams.SMS_Stack(ListIndixes(ListIndixes2(e.ItemIndex))).Text.Replace(vbCr, "").Replace(vbLf, " "))})
            lvft.SubItems(2).Tag = MyParams.SMS_Stack(ListIndixes(ListIndixes2(e.ItemIndex))).Text
            e.Item = lvft
        Catch ex As Exception
            ' When a lookup fails, for example because the stack changed since the last fill and
            ' an index no longer exists, a blank row is returned and the list is rebuilt.
            e.Item = New ListViewItem("")
            e.Item.SubItems.AddRange(New System.Windows.Forms.ListViewItem.ListViewSubItem() {New System.Windows.Forms.ListViewItem.ListViewSubItem(e.Item, ""), New System.Windows.Forms.ListViewItem.ListViewSubItem(e.Item, "")})
            Call FillList()
        End Try
    End Sub

    Private Sub SMSsList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SMSsList.SelectedIndexChanged
        On Error Resume Next
        Call TarifsContext_Opening(Me, Nothing)
    End Sub

    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub CButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CButton.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub ToolStripButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton1.Click
        Try
            Using frmAdd As New AddSMS
            frmAdd.Text = Strings(977)
            ' The recipient is prefilled from the client column of the first selected row.
            If SMSsList.SelectedIndices.Count > 0 Then frmAdd.UserName = SMSsList.Items(SMSsList.SelectedIndices(0)).SubItems(1).Text
            frmAdd.SetTime(Now)
            If frmAdd.ShowDialog() = Windows.Forms.DialogResult.OK Then
                Dim forced As Boolean = False
                ' The send time is the chosen date plus HH hours and MM minutes taken from the
                ' text boxes; date 00:00 with "9" and "30" gives 09:30. Outside the allowed hours
                ' the user is asked: OK sets forced, and Cancel still adds the entry unforced.
                If Not IsSMStime(frmAdd.MonthCalendar1.SelectionRange.Start.AddHours(frmAdd.HH.Text).AddMinutes(frmAdd.MM.Text)) Then
                    forced = MsgBox(String.Format(Strings(971), MyParams.SMSInformer.SendStopHour, MyParams.SMSInformer.SendStartHour, frmAdd.MonthCalendar1.SelectionRange.Start.AddHours(frmAdd.HH.Text).AddMinutes(frmAdd.MM.Text).ToString("HH:mm")), MsgBoxStyle.OkCancel) = vbOK
                End If
                ' The recipient is first resolved as a user by name. Otherwise CheckTel validates
                ' the text as a phone by colouring a temporary TextBox; a valid phone is then
                ' looked up as a user, or stored bare. An invalid phone adds nothing.
                Dim FindUsr As User = FindUSRindex(frmAdd.ClientsBOX.Text, False, -1, False)
                If Not IsNothing(FindUsr) Then
forUsr:
                    Dim tmpSMS_Send As New Settings.SMS_SEND_INFO(0,
                                                         frmAdd.MessageTextBox.Text,
                                                         FindUsr,
                                                         0, 0,
                                                         True,
                                                         frmAdd.MonthCalendar1.SelectionRange.Start.AddHours(frmAdd.HH.Text).AddMinutes(frmAdd.MM.Text),
                                                         forced, -1, False)
                    MyParams.SMS_Stack.Add(tmpSMS_Send)
                    Dim sCore As New SaveLoadCore3
                Else
                    Dim NewTelBox As New TextBox
                    NewTelBox.Text = frmAdd.ClientsBOX.Text
                    CheckTel(NewTelBox, True)
                    If NewTelBox.ForeColor = Good_Data_Color Then
                        FindUsr = FindUSRindexFromTel(frmAdd.ClientsBOX.Text)
                        ' A user found by phone jumps back to forUsr, so the entry is bound to
                        ' that user rather than to the raw number.
                        If Not IsNothing(FindUsr) Then GoTo forUsr
                        Dim tmpSMS_Send As New Settings.SMS_SEND_INFO(0,
                                                             frmAdd.MessageTextBox.Text,
                                                             Nothing,
                                                             0, frmAdd.ClientsBOX.Text,
                                                             True,
                                                             frmAdd.MonthCalendar1.SelectionRange.Start.AddHours(frmAdd.HH.Text).AddMinutes(frmAdd.MM.Text),
                                                             forced, -1, False)
                        Dim sCore As New SaveLoadCore3
                        MyParams.SMS_Stack.Add(tmpSMS_Send)
                    End If
                End If
                Call FillList()
            End If
            End Using
        Catch ex As Exception
            Call ErrorToLog(ex, "", False, True)
        End Try
    End Sub

    Private Sub SMS_Sheduler_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        On Error Resume Next
        EnableDoubleBuffer(SMSsList)
    End Sub

    Private Sub ДобавитьКарточкуToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ДобавитьКарточкуToolStripMenuItem.Click
        Call ToolStripButton1_Click(Me, Nothing)
    End Sub

    Private Sub TarifsContext_Opening(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TarifsContext.Opening
        УдалитьКарточкуToolStripMenuItem.Enabled = SMSsList.SelectedIndices.Count > 0
        ИзменитьToolStripMenuItem.Enabled = УдалитьКарточкуToolStripMenuItem.Enabled
        ' Edit, delete and send-now are all enabled only while at least one row is selected.
        ToolStripButton2.Enabled = УдалитьКарточкуToolStripMenuItem.Enabled
        ToolStripButton3.Enabled = УдалитьКарточкуToolStripMenuItem.Enabled
        ОтправитьНемедленноToolStripMenuItem.Enabled = УдалитьКарточкуToolStripMenuItem.Enabled
    End Sub

    Private Sub ToolStripButton2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton2.Click
        Try
            Using frmAdd As New AddSMS
            frmAdd.Text = Strings(978)
            ' Exit Sub inside Using still disposes the dialog.
            If SMSsList.SelectedIndices.Count = 0 Then Exit Sub
            Dim ind As Integer = -1
            Try
                ' If the Tag cannot be read as a stack index, ind stays -1 and no dialog opens.
                ind = CInt(SMSsList.Items().Item(SMSsList.SelectedIndices(0)).Tag)
            Catch ex As Exception

            End Try
            If ind = -1 Then Exit Sub
            Dim usr As User = MyParams.SMS_Stack(ind).Usr
            ' The GUID is kept so the entry can be found again after the dialog closes, since the
            ' stored index may no longer point at it; if it is gone, the edit is dropped.
            Dim GUID As Long = MyParams.SMS_Stack(ind).GUID
            If Not IsNothing(usr) Then
                frmAdd.UserName = usr.Autorize.Client
            ElseIf MyParams.SMS_Stack(ind).Tel.Length > 3 Then
                frmAdd.UserName = MyParams.SMS_Stack(ind).Tel
            End If

            frmAdd.SetTime(MyParams.SMS_Stack(ind).SendTime)
            ' CR is removed and LF becomes CRLF so stored line breaks appear as lines in the text
            ' box.
            frmAdd.MessageTextBox.Text = MyParams.SMS_Stack(ind).Text.Replace(vbCr, "").Replace(vbLf, vbCrLf)

            If frmAdd.ShowDialog() = Windows.Forms.DialogResult.OK Then
                ind = FindSMSinStackFromGUID(GUID)
                If ind < 0 Then
                    Exit Sub
                End If
                Dim forced As Boolean = False
                If Not IsSMStime(frmAdd.MonthCalendar1.SelectionRange.Start.AddHours(frmAdd.HH.Text).AddMinutes(frmAdd.MM.Text)) Then
                    forced = MsgBox(String.Format(Strings(971), MyParams.SMSInformer.SendStopHour, MyParams.SMSInformer.SendStartHour, frmAdd.MonthCalendar1.SelectionRange.Start.AddHours(frmAdd.HH.Text).AddMinutes(frmAdd.MM.Text).ToString("HH:mm")), MsgBoxStyle.OkCancel) = vbOK
                End If
                Dim FindUsr As User = FindUSRindex(frmAdd.ClientsBOX.Text, False, -1, False)
                If Not IsNothing(FindUsr) Then
forUsr:
                    MyParams.SMS_Stack(ind).Text = frmAdd.MessageTextBox.Text
                    ' A user-bound entry gets Tel "0" and the user in Usr; a phone-only entry gets
                    ' the number and Usr Nothing.
                    MyParams.SMS_Stack(ind).Tel = "0"
                    MyParams.SMS_Stack(ind).Forced = forced
                    MyParams.SMS_Stack(ind).Usr = FindUsr
                    MyParams.SMS_Stack(ind).SendTime = frmAdd.MonthCalendar1.SelectionRange.Start.AddHours(frmAdd.HH.Text).AddMinutes(frmAdd.MM.Text)
                Else
                    Dim NewTelBox As New TextBox
                    NewTelBox.Text = frmAdd.ClientsBOX.Text
                    CheckTel(NewTelBox, True)
                    If NewTelBox.ForeColor = Good_Data_Color Then
                        FindUsr = FindUSRindexFromTel(frmAdd.ClientsBOX.Text)
                        If Not IsNothing(FindUsr) Then GoTo forUsr
                        MyParams.SMS_Stack(ind).Text = frmAdd.MessageTextBox.Text
                        MyParams.SMS_Stack(ind).Tel = frmAdd.ClientsBOX.Text
                        MyParams.SMS_Stack(ind).Usr = Nothing
                        MyParams.SMS_Stack(ind).Forced = forced
                        MyParams.SMS_Stack(ind).SendTime = frmAdd.MonthCalendar1.SelectionRange.Start.AddHours(frmAdd.HH.Text).AddMinutes(frmAdd.MM.Text)
                    End If
                End If
                Call FillList()
            End If
            End Using
        Catch ex As Exception
            Call ErrorToLog(ex, "", False, True)
        End Try
    End Sub

    Private Sub ИзменитьToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ИзменитьToolStripMenuItem.Click
        Call ToolStripButton2_Click(Me, Nothing)
    End Sub

    Private Sub ToolStripButton3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton3.Click
        On Error Resume Next
        If SMSsList.SelectedIndices.Count = 0 Then Exit Sub
        If Not GetYesOrNo() Then Exit Sub
        Dim SelItems(SMSsList.SelectedIndices.Count - 1) As Integer
        SMSsList.SelectedIndices.CopyTo(SelItems, 0)
        SMSsList.BeginUpdate()
        Dim Inds(SelItems.Length - 1) As Integer
        ' The Tags are stack indices, and they are sorted so removal can go from the highest down.
        ' Each lookup by index then still hits the intended entry after the earlier removals.
        For i As Integer = SelItems.Length - 1 To 0 Step -1
            Inds(i) = CInt(SMSsList.Items().Item(SelItems(i)).Tag)
        Next
        Array.Sort(Inds)
        For i As Integer = Inds.Length - 1 To 0 Step -1
            MyParams.SMS_Stack.Remove(MyParams.SMS_Stack(Inds(i)))
        Next
        Call FillList()
        SMSsList.EndUpdate()
    End Sub

    Private Sub УдалитьКарточкуToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles УдалитьКарточкуToolStripMenuItem.Click
        Call ToolStripButton3_Click(Me, Nothing)
    End Sub

    Private Sub ОтправитьНемедленноToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ОтправитьНемедленноToolStripMenuItem.Click
        On Error Resume Next
        If SMSsList.SelectedIndices.Count = 0 Then Exit Sub
        If Not MsgBox(Strings(990), MsgBoxStyle.OkCancel) = vbOK Then Exit Sub
        Dim SelItems(SMSsList.SelectedIndices.Count - 1) As Integer
        SMSsList.SelectedIndices.CopyTo(SelItems, 0)
        SMSsList.BeginUpdate()
        ' Entries are only marked forced with a send time of now; this handler sends nothing
        ' itself.
        For i As Integer = SelItems.Length - 1 To 0 Step -1
            Dim ind As Integer = CInt(SMSsList.Items().Item(SelItems(i)).Tag)
            MyParams.SMS_Stack(ind).Forced = True
            MyParams.SMS_Stack(ind).SendTime = Now()
        Next
        Call FillList()
        SMSsList.EndUpdate()
        MsgBox(Strings(991), MsgBoxStyle.Information)
    End Sub

    Friend WithEvents Timer1 As New Timer
    Private Sub SMS_Sheduler_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Timer1.Stop()
    End Sub

    Private Sub SMS_Sheduler_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ' The timer is created by this form, so it is disposed with it.
        Timer1.Dispose()
    End Sub
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        On Error Resume Next
        If Me.IsDisposed Then Exit Sub
        ' Ctrl+Enter closes with OK only while this form is the foreground window, and
        ' GlobalEnterDown is cleared first so the close fires once.
        If GetForegroundWindow() = Me.Handle Then
            If GlobalCtrlDown And GlobalEnterDown Then
                GlobalEnterDown = False
                Call OKButton_Click(Me, Nothing)
            End If
        End If
        ' A count mismatch catches entries added or removed elsewhere; edits that keep the count
        ' are not detected here.
        If MyParams.SMS_Stack.Count <> SMSsList.VirtualListSize Then Call FillList()
    End Sub
End Class
End Namespace
