' Drives a ticket list form whose virtual ListView `MsgsList` maps each row through
' `TicketsLayoutList` into `TicketsList`. Context menu actions on the selected row send an SMS to
' the ticket's master, open the selected clients' tickets in a new window, or print a ticket
' through a web page. A client filter dialog rebuilds `UsersFilter` from `Usr`, and `Calculate`
' counts tickets by status into the status strip. Column layout is saved on closing as
' "ID||width||displayIndex||" triples in `MyParams.TicketColumnsParams`. `ProcessColumns` reads
' that text back once, guarded by `InitializedColumns`; after that it only rebuilds the columns.
#If Mikrotik Then
Namespace ZentaLia
#End If
Partial Friend Class UsrMessages
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The master is looked up from column 4's text and needs a phone of at least 3 characters, the
    ''' same checks that enable this item in `ContextMenuStrip1_Opening`. Under Resume Next a
    ''' failing step does not stop the handler; any error is logged once at the end.
    ''' </summary>
    Private Sub SMSМастеруСТекстомЗаявкиToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SMSМастеруСТекстомЗаявкиToolStripMenuItem.Click
        On Error Resume Next
        If MsgsList.SelectedIndices.Count = 0 Then Exit Sub
        Dim SelectedItem As ListViewItem = MsgsList.Items(MsgsList.SelectedIndices(0))
        Dim i As Integer = FindIndexCore.FindMasterIndex(SelectedItem.SubItems(4).Text)
        If i < 0 Then Exit Sub
        If MyParams.TicketsMasters(i).Tel.Length < 3 Then Exit Sub
        If MsgBox(Strings(1006), MsgBoxStyle.OkCancel) = MsgBoxResult.Ok Then
            Dim SMSText As String = ""
            Dim MasterSMS As String = ""
            Dim st As String = SelectedItem.SubItems(10).Text   'адрес
            Dim tl As String = SelectedItem.SubItems(5).Text       'номер телефона из заявки
            Dim tl2 As String = SelectedItem.SubItems(6).Text     'номер телефона 2
            If Not IsNothing(SelectedItem.SubItems(9).Tag) Then
                ' Each personal field is appended on its own line only when its `MyParams` switch
                ' is on and the field is non-empty, in fixed order: FIO2, contract, address,
                ' address2, mobile, home phone, email.
                If MyParams.SMS_To_Master_FIO And SelectedItem.SubItems(10).Tag.PersonalInfo.FIO2.Length > 0 Then
                    MasterSMS &= SelectedItem.SubItems(10).Tag.PersonalInfo.FIO2 & vbCrLf
                End If
                If MyParams.SMS_To_Master_Contract And SelectedItem.SubItems(10).Tag.PersonalInfo.Contract.Length > 0 Then
                    MasterSMS &= SelectedItem.SubItems(10).Tag.PersonalInfo.Contract & vbCrLf
                End If
                If MyParams.SMS_To_Master_Address And SelectedItem.SubItems(10).Tag.PersonalInfo.Address.Length > 0 Then
                    MasterSMS &= SelectedItem.SubItems(10).Tag.PersonalInfo.Address & vbCrLf
                End If
                If MyParams.SMS_To_Master_Address2 And SelectedItem.SubItems(10).Tag.PersonalInfo.Address2.Length > 0 Then
                    MasterSMS &= SelectedItem.SubItems(10).Tag.PersonalInfo.Address2 & vbCrLf
                End If
                If MyParams.SMS_To_Master_MobTel And SelectedItem.SubItems(10).Tag.PersonalInfo.MobileTel.Length > 0 Then
                    MasterSMS &= SelectedItem.SubItems(10).Tag.PersonalInfo.MobileTel & vbCrLf
                End If
                If MyParams.SMS_To_Master_HomeTel And SelectedItem.SubItems(10).Tag.PersonalInfo.HomeTel.Length > 0 Then
                    MasterSMS &= SelectedItem.SubItems(10).Tag.PersonalInfo.HomeTel & vbCrLf
                End If
                If MyParams.SMS_To_Master_Email And SelectedItem.SubItems(10).Tag.PersonalInfo.Mail.Length > 0 Then
                    MasterSMS &= SelectedItem.SubItems(10).Tag.PersonalInfo.Mail & vbCrLf
                End If
                ' This assigns rather than appends, so the client's login becomes the first line,
                ' ahead of the phones and the personal block added below.
                SMSText = CType(SelectedItem.SubItems(9).Tag, User).Autorize.Login & vbCrLf
            Else
                ' Without a client object in column 9's Tag, only the address text from column 10
                ' is used, and only when it is non-blank after trimming.
                If MyParams.SMS_To_Master_Address And st.Trim.Length > 0 Then MasterSMS &= st & vbCrLf
            End If
            If tl.Length > 0 Then SMSText &= tl & vbCrLf
            If tl2.Length > 0 Then SMSText &= tl2 & vbCrLf
            If MasterSMS.Length > 0 Then SMSText &= MasterSMS & vbCrLf
            If MyParams.MastersSMStranslit Then SMSText = Translit(SMSText)
            ' Trims one trailing line break. For example, "...Addr\r\n\r\n": the first
            ' TrimEnd(vbCr) removes nothing because the text ends in LF, TrimEnd(vbLf) leaves
            ' "...Addr\r\n\r", and the last TrimEnd leaves "...Addr\r\n".
            SMSText = SMSText.TrimEnd(vbCr).TrimEnd(vbLf).TrimEnd(vbCr)
            SendSMSToMaster(MyParams.TicketsMasters(i), SMSText)
        End If
        ' A non-empty description means some step under Resume Next failed; only the last error is
        ' passed to the log.
        If Err.Description.Length > 0 Then ErrorToLog(Err.GetException)
    End Sub

    ''' <summary>
    ''' Both SMS items start disabled and are re-enabled only after the same master and phone checks
    ''' the SMS handler makes. The client items need exactly one selected row whose column 2 text is
    ''' longer than one character.
    ''' </summary>
    Private Sub ContextMenuStrip1_Opening(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ContextMenuStrip1.Opening
        SMSМастеруСТекстомЗаявкиToolStripMenuItem.Enabled = False
        SMSМастеруToolStripMenuItem.Enabled = False
        Dim enb As Boolean = MsgsList.SelectedIndices.Count = 1
        If enb Then
            Dim SelectedItem As ListViewItem = MsgsList.Items(MsgsList.SelectedIndices(0))
            enb = SelectedItem.SubItems(2).Text.Length > 1
        End If
        ВсеЗаявкиКлиентаToolStripMenuItem.Enabled = enb
        РедактироватьКлиентаToolStripMenuItem.Enabled = enb
        If MsgsList.SelectedIndices.Count = 0 Then Exit Sub
        Dim SelectedItem2 As ListViewItem = MsgsList.Items(MsgsList.SelectedIndices(0))
        Dim i As Integer = FindIndexCore.FindMasterIndex(SelectedItem2.SubItems(4).Text)
        If i < 0 Then Exit Sub
        If MyParams.TicketsMasters(i).Tel.Length < 3 Then Exit Sub
        SMSМастеруСТекстомЗаявкиToolStripMenuItem.Enabled = True
        SMSМастеруToolStripMenuItem.Enabled = True
        НапечататьToolStripMenuItem.Enabled = MsgsList.SelectedIndices.Count > 0
    End Sub

    ''' <summary>
    ''' Clearing the text and calling `AcceptFilter` again drops the search restriction at once.
    ''' </summary>
    Private Sub ClearFilter2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ClearFilter2.Click
        SearchBox.Text = ""
        AcceptFilter()
    End Sub

    Private Sub SearchBox_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles SearchBox.MouseMove
        ' Re-evaluated on every mouse move. The clear button shows only when the box holds real
        ' text, meaning non-empty and different from `Strings(127)`.
        If SearchBox.Text <> Strings(127) And SearchBox.Text <> "" Then ClearFilter2.Visible = True Else ClearFilter2.Visible = False
    End Sub

    ''' <summary>
    ''' After the modal client dialog closes, `UsersFilter` is rebuilt from the `UsersArray` indices
    ''' in `Usr` as ShortGUIDs. An empty `Usr` forces `AllClients`. The button turns light yellow
    ''' only while a real client restriction is active.
    ''' </summary>
    Private Sub ToolStripButton7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton7.Click
        On Error Resume Next
        Dim Frm As New UsersDragDrop
        Frm.UsersInIndixes = True
        Frm.BackLink = Me
        Frm.AllClients.Checked = AllClients
        Frm.ShowDialog()
        UsersFilter.Clear()
        If Usr.Count = 0 Then AllClients = True
        Dim ind As Integer
        For Each ind In Usr
            UsersFilter.Add(UsersArray(ind).Autorize.ShortGUID)
        Next
        AcceptFilter()
        Frm.Dispose()
        ' Resets the default `My.Forms` instance so a later use of the default form does not reuse
        ' this disposed dialog.
        My.Forms.UsersDragDrop = Nothing
        If UsersFilter.Count = 0 Or AllClients Then
            ToolStripButton7.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Control)
        Else
            ToolStripButton7.BackColor = System.Drawing.Color.LightYellow
        End If
    End Sub

    ''' <summary>
    ''' Builds a new `UsrMessages` restricted to the clients of the selected rows. Column 8's Tag
    ''' holds an index into `UsersArray`, so two rows of the same client add that client twice. The
    ''' window is registered in `MainFRM.TicketsWindows`, which `FormClosing` later removes it from.
    ''' </summary>
    Private Sub ВсеЗаявкиКлиентаToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ВсеЗаявкиКлиентаToolStripMenuItem.Click
        On Error Resume Next
        Dim HFRM As New UsrMessages
        If MsgsList.SelectedIndices.Count > 0 Then
            MainFRM.TicketsWindows.Add(HFRM)
            Dim SIndxs(MsgsList.SelectedIndices.Count - 1) As Integer
            ' The selected indices are copied to an array before the loop, so the loop works from
            ' a fixed list.
            MsgsList.SelectedIndices.CopyTo(SIndxs, 0)
            For Each i As Integer In SIndxs
                Dim lvSelected As ListViewItem = MsgsList.Items(i)
                HFRM.Usr.Add(lvSelected.SubItems(8).Tag)
                HFRM.UsersFilter.Add(UsersArray(lvSelected.SubItems(8).Tag).Autorize.ShortGUID)
            Next
            HFRM.AllClients = False
            HFRM.ShowAllTickets = True

            ' `Loader` runs on its own thread set to STA, the apartment state Windows Forms
            ' components require.
            Dim Trd As New System.Threading.Thread(AddressOf HFRM.Loader)
            Trd.SetApartmentState(System.Threading.ApartmentState.STA)
            Trd.Start()
        End If
    End Sub

    Private Sub ToolStripSplitButton1_DropDownOpening(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripSplitButton1.DropDownOpening
        ВсеКартыToolStripMenuItem.Checked = False
        НеиспользованныеToolStripMenuItem.Checked = False
        ИспользованныеToolStripMenuItem.Checked = False
        ' `FilterState` values 0, 1 and 2 check the matching item; any other value leaves all
        ' three unchecked.
        Select Case FilterState
            Case 0 : ВсеКартыToolStripMenuItem.Checked = True
            Case 1 : НеиспользованныеToolStripMenuItem.Checked = True
            Case 2 : ИспользованныеToolStripMenuItem.Checked = True
        End Select
    End Sub

    Private Sub UsrMessages_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        On Error Resume Next
        TicketsList.Clear()
        TicketsList = Nothing
        MyParams.TicketSizeW = Me.Width
        MyParams.TicketSizeH = Me.Height
        Dim tmpstr As New System.Text.StringBuilder
        ' Only columns from index 12 onward are saved. For example, a column with Tag 3, width 80
        ' and display index 12 adds "3||80||12||", and the trailing "||" becomes an empty last
        ' element when `ProcessColumns` splits it.
        For i As Integer = 12 To MsgsList.Columns.Count - 1
            tmpstr.Append(MsgsList.Columns.Item(i).Tag & "||" & MsgsList.Columns(i).Width & "||" & MsgsList.Columns(i).DisplayIndex & "||")
        Next
        MyParams.TicketColumnsParams = tmpstr.ToString
        tmpstr.Length = 0
        ' Each SQL object is closed only when it exists and reports a live connection.
        If Not IsNothing(SQLobj1) Then If SQLobj1.isConnected = True Then SQLobj1.ConnectionClose()
        If Not IsNothing(SQLobj2) Then If SQLobj2.isConnected = True Then SQLobj2.ConnectionClose()
        If Not HFRMStart Then ShowWorkDirs()
        If MainFRM.TicketsWindows.Contains(Me) Then MainFRM.TicketsWindows.Remove(Me)
    End Sub

    ''' <summary>
    ''' The ticket value is field 7 of the first selected row, mapped through `TicketsLayoutList`.
    ''' Trailing slashes are trimmed from `PaySite` so joining it to the path starting with "/"
    ''' gives a single slash.
    ''' </summary>
    Private Sub НапечататьToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles НапечататьToolStripMenuItem.Click
        On Error Resume Next
        Dim Frm As New BrowseTec()
        If MsgsList.SelectedIndices.Count = 0 Then Exit Sub
        Frm.Text = Strings(1142)
        Frm.PrintTicket = True
        Frm.AdrNavigate = MyParams.PaySite.TrimEnd(CType("/", Char))
        Frm.Usr = "/kassa/api.php?action=PRINT_TICKET&value=" & _
                  TicketsList(TicketsLayoutList(MsgsList.SelectedIndices(0)))(7) & _
                  "&secret=" & MyParams.EldaTor_Secret
        Frm.WebBrowser1.Navigate(MyParams.PaySite.TrimEnd(CType("/", Char)) & Frm.Usr)
        Frm.Show()
    End Sub

    Private Sub UsrMessages_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        Dim scrWidth As Integer = 0
        ' Estimates visible rows as (height − 28) / 17 and reserves 20 px for a scrollbar when
        ' more rows exist. For example, height 368 gives 20 rows, so 25 tickets give scrWidth 20
        ' and the column button sits clear of the scrollbar.
        If (MsgsList.Height - 28) / 17 < MsgsList.VirtualListSize Then scrWidth = 20
        SelectColumnBTN.Location = New System.Drawing.Point(MsgsList.Left + MsgsList.Width - SelectColumnBTN.Width - 2 - scrWidth, MsgsList.Top + 2)
        ' Centers the status labels. For example, width 800 with Status1 width 95 and Status4
        ' hidden gives (800 − 400 + 25) \ 2 = 212.
        Dim xmargin As Integer = (Me.Size.Width - (Status1.Width - 15) * 5 + 25 - If(Status4.Visible, 105, 0)) \ 2
        Status1.Margin = New System.Windows.Forms.Padding(xmargin, 3, 0, 2)
    End Sub

    Public Sub Calculate()
        Try
            Status4.Visible = (MsgsList.SelectedIndices.Count > 1)
            S4.Visible = Status4.Visible
            ToolStripSeparator10.Visible = S4.Visible

            Dim tmp1 As Integer
            Dim tmp2 As Integer
            Dim tmp3 As Integer
            tmp1 = 0
            tmp2 = 0
            tmp3 = 0

            ' Counts tickets in the current layout by field 5 of each ticket: 0 goes to S2, 1 to
            ' S1 and 2 to S3. S5 totals only these three, so other status values are left out of
            ' the total. The selection count is shown only when more than one row is selected.
            For i As Integer = MsgsList.VirtualListSize - 1 To 0 Step -1
                Dim T As Object = TicketsList(TicketsLayoutList(i))
                Select Case CInt(T(5))
                    Case 0 : tmp1 += 1
                    Case 1 : tmp2 += 1
                    Case 2 : tmp3 += 1
                End Select
            Next
            S1.Text = CStr(tmp2)
            S2.Text = CStr(tmp1)
            S3.Text = CStr(tmp3)
            S4.Text = CStr(MsgsList.SelectedIndices.Count)
            S5.Text = CStr(tmp1 + tmp2 + tmp3)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    Private Sub SelectColumnBTN_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelectColumnBTN.Click
        ' The cursor position is read at click time, before `FillColumns` and `DoEvents` run, so
        ' the menu opens where the click happened.
        Dim x As Integer = System.Windows.Forms.Cursor.Position.X
        Dim y As Integer = System.Windows.Forms.Cursor.Position.Y
        FillColumns()
        Application.DoEvents()
        ColumnsMenu.Show(New System.Drawing.Point(x, y))
    End Sub

    ''' <summary>
    ''' Rebuilds the menu on each opening as a disabled header, a separator, and one checkable item
    ''' per `TicketColumns` entry. Each item's Tag holds the entry's ColumnID, which
    ''' `MenuColumnClick` uses to find the column again.
    ''' </summary>
    Public Sub FillColumns()
        On Error Resume Next
        ColumnsMenu.Items.Clear()
        ColumnsMenu.Items.Add(Strings(674) & ":")
        ColumnsMenu.Items.Add("-")
        ColumnsMenu.Items(0).Enabled = False
        Dim i As Integer = 0
        For Each C As ColumnInfo In MyParams.TicketColumns
            Dim toolbtn As New ToolStripMenuItem(C.Text) With {.Checked = C.ShowColumn, .Tag = CType(C.ColumnID, Object)}
            AddHandler toolbtn.Click, AddressOf MenuColumnClick
            ColumnsMenu.Items.Add(toolbtn)
            i += 1
        Next
    End Sub

    Public Sub MenuColumnClick(ByVal sender As Object, ByVal e As System.EventArgs)
        On Error Resume Next
        ' Finds the setting by the ColumnID stored in the menu item's Tag. A newly shown column
        ' gets display index Columns.Count − 2, read before the columns are rebuilt. After
        ' rebuilding, that index is applied by column name, and the resize handler repositions the
        ' column button.
        Dim FPCol As Integer = FindColIndex(MyParams.TicketColumns, CType(sender.tag, Byte))
        If FPCol <= -1 Then Exit Sub
        MyParams.TicketColumns(FPCol).ShowColumn = Not MyParams.TicketColumns(FPCol).ShowColumn
        MyParams.TicketColumns(FPCol).ShownFromBILL = False
        If MyParams.TicketColumns(FPCol).ShowColumn Then MyParams.TicketColumns(FPCol).DisplayIndex = MsgsList.Columns.Count - 2
        sender.checked = MyParams.TicketColumns(FPCol).ShowColumn
        ProcessColumns()
        InitializeColumns()
        MsgsList.Columns.Item(MyParams.TicketColumns(FPCol).ColumnName).DisplayIndex = MyParams.TicketColumns(FPCol).DisplayIndex
        UsrMessages_Resize(Me, Nothing)
    End Sub

    Friend Sub ProcessColumns()
        On Error Resume Next
        MsgsList.BeginUpdate()
        ' Restores the saved layout only on the first call. When at least one saved triple exists
        ' (Mx.Length > 3), every column except index 0 is hidden first, and only the listed IDs
        ' are shown again with their saved width and order. With no saved text the loops do
        ' nothing and the defaults stand.
        If Not InitializedColumns Then
            Dim Mx() As String = Split(MyParams.TicketColumnsParams, "||")
            If Mx.Length > 3 Then
                For i1 As Integer = 1 To MyParams.TicketColumns.Count - 1
                    MyParams.TicketColumns(i1).ShowColumn = False
                Next
            End If
            For i As Integer = 0 To Mx.Length - 2 Step 3
                Dim FPCol As Integer = FindColIndex(MyParams.TicketColumns, CType(Mx(i), Byte))
                If FPCol > -1 Then
                    MyParams.TicketColumns(FPCol).ShowColumn = True
                    MyParams.TicketColumns(FPCol).Width = CType(Mx(i + 1), Integer)
                    MyParams.TicketColumns(FPCol).DisplayIndex = CType(Mx(i + 2), Integer)
                End If
            Next
            InitializedColumns = True
            InitializeColumns()
            ' After `InitializeColumns` builds the ListView, the saved width and display index are
            ' applied to each built column found by its ID. Columns that were not built are
            ' skipped.
            For i As Integer = 0 To Mx.Length - 2 Step 3
                Dim FPCol As Integer = FindColIndex(MyParams.TicketColumns, CType(Mx(i), Byte))
                Dim aaa As Integer = -1
                If FPCol > -1 Then aaa = FindColIndex2(MsgsList, CType(Mx(i), Byte))
                If aaa > -1 Then
                    MsgsList.Columns(aaa).Width = CType(Mx(i + 1), Integer)
                    MsgsList.Columns(aaa).DisplayIndex = CType(Mx(i + 2), Integer)
                End If
            Next
        Else
            InitializeColumns()
        End If
        ' Pairs with `BeginUpdate` above so the list redraws once after all column changes.
        MsgsList.EndUpdate()
    End Sub

End Class
#If Mikrotik Then
End Namespace
#End If
