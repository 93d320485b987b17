' Drives the billing form's two virtual lists: UsrList2 holds the clients in the report, and
' BillingList holds their payment rows. The Shown handler sets the default date, sizes the client
' list and triggers the first ToolStripButton3 run. Editing and deleting rows goes through a
' dialog or a confirmation box, then reuses the shared SQLobj2 connection, opening a new one only
' when it is missing or disconnected, and ends by running the ToolStripButton3 handler again.
' Clients can be removed from the report by dragging them out of UsrList2; a 25 ms RemoveTimer
' watches for the button release and restores the system cursor. NowClosing is shared state that
' lets BreakCalc stop a running delete loop.
Namespace ZentaLia
Partial Public Class MoneyBilling
    Inherits System.Windows.Forms.Form

#Region "ListView"

#Region "DragOverList"

#End Region

    Private Sub MoneyBilling_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown
        On Error Resume Next
        ' Several clients, or the all-clients mode, read the stored range-2 date and a single
        ' client reads the range-1 date; a stored year of 1970 means that date is ignored.
        If AllClients.Checked = True Or ClientsList.Count > 1 Then
            ' Today.AddDays(1 - Today.Day) is the first of the current month, and AddMonths(-1)
            ' moves it back one month, so on the 17th of any month the fallback is the 1st of the
            ' preceding month.
            DataText1.Text = If(MyParams.MoneyStatDefDataRange2_1.Year <> 1970, MyParams.MoneyStatDefDataRange2_1, Today.AddDays(0 - Today.Day + 1).AddMonths(-1))
        Else
            DataText1.Text = If(MyParams.MoneyStatDefDataRange1_1.Year <> 1970, MyParams.MoneyStatDefDataRange1_1, Today.AddDays(0 - Today.Day + 1).AddMonths(-1))
        End If
        EnableDoubleBuffer(UsrList2)
        EnableDoubleBuffer(BillingList)
        Application.DoEvents()
        ' Leaving the box unticked raises no CheckedChanged, so the client list is sized here.
        AllClients_CheckedChanged(AllClients, EventArgs.Empty)
        ' An empty client list would leave nothing to report on, so the form switches to all
        ' clients; ticking the box raises CheckedChanged, which resizes UsrList2 to one row before
        ' the handler runs.
        If UsrList2.VirtualListSize > 0 Then
            ToolStripButton3_Click(Me, Nothing)
        Else
            AllClients.Checked = True
            ToolStripButton3_Click(Me, Nothing)
        End If
        LastRowFullSize(BillingList, 1)
        ' Starts the drag-out watcher; RemoveTimer_Tick polls the mouse button state every 25 ms
        ' while the form is open.
        RemoveTimer.Interval = 25
        RemoveTimer.Enabled = True
    End Sub

    Private Sub ConnectOrDisconnect_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub K1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ToolStripButton3_Click(Me, Nothing)
    End Sub


    Private Sub УдалитьИзОтчётаToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles УдалитьИзОтчётаToolStripMenuItem.Click
        ' In all-clients mode UsrList2 shows a single synthetic row, so there is no individual
        ' client to remove.
        If AllClients.Checked Then Exit Sub
        If UsrList2.SelectedIndices.Count > 0 Then
            UsrList2.BeginUpdate()
            ' Walks the selected indices from last to first so each RemoveAt leaves the positions
            ' of the still-unprocessed, lower indices unchanged.
            For x = UsrList2.SelectedIndices.Count - 1 To 0 Step -1
                ClientsList.RemoveAt(UsrList2.SelectedIndices.Item(x))
            Next
            MakeCap()
            UsrList2.EndUpdate()

            ' The old indices no longer point at the same clients after removal, so the selection
            ' is cleared before the handler reruns.
            UsrList2.SelectedIndices.Clear()
            ToolStripButton3_Click(Me, Nothing)
        End If
    End Sub

    Private Sub BreakCalc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BreakCalc.Click
        ' The delete loop in ToolStripMenuItem2_Click checks this flag after each row and stops
        ' collecting statements once it is set.
        NowClosing = True
    End Sub

    Private Sub BillingList_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BillingList.DoubleClick
        ToolStripMenuItem1_Click(Me, Nothing)
    End Sub

    Private Sub BillingList_DragDrop(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles BillingList.DragDrop
        ' Drops onto the payments list are handled exactly like drops onto the client list.
        UsrList2_DragDrop(sender, e)
    End Sub

    Private Sub BillingList_DragEnter(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles BillingList.DragEnter
        ' Only plain string data is accepted, and it is offered as a copy.
        If e.Data.GetDataPresent(DataFormats.StringFormat) = True Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    Private Sub BillingList_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles BillingList.KeyDown
        If (e.KeyCode = Keys.Return) Or (e.KeyCode = Keys.Space) Then
            ToolStripMenuItem1_Click(Me, Nothing)
        End If
        ' Ctrl is tracked by hand in CtrlDown, which is set here and cleared in BillingList_KeyUp,
        ' and the Ctrl+E and Ctrl+F shortcuts below depend on it.
        If e.KeyCode = Keys.ControlKey Then
            CtrlDown = True
        End If
        If e.KeyCode = Keys.F5 Then
            ' F5 follows the button's Enabled state, so it does nothing while that button is
            ' disabled.
            If ToolStripButton3.Enabled Then
                ToolStripButton3_Click(Me, Nothing)
            End If
        End If

        If (e.KeyCode = Keys.Up) Or (e.KeyCode = Keys.Down) Or (e.KeyCode = Keys.Left) Or (e.KeyCode = Keys.Right) Then
            MainFRM.ArrowPressed = True
        End If
        If (e.KeyCode = Keys.Delete) Then
            ToolStripMenuItem2_Click(Me, Nothing)
        End If
        If (e.KeyCode = Keys.Insert) Then
            ДобавитьПлатёжToolStripMenuItem_Click(Me, Nothing)
        End If
        If (e.KeyCode = Keys.E) And (CtrlDown = True) Then
            ToExcel_Click(Me, Nothing)
        End If
        If (e.KeyCode = Keys.F) And (CtrlDown = True) Then
            SearchBOX.Focus()
        End If


    End Sub

    ''' <summary>
    ''' Edits one payment row through the EditMoneyStat dialog and writes the change with
    ''' CorrectPayment. The row's Tag must be non-empty and SubItems(5).Tag must hold the User; a
    ''' selection of more than one row is refused with a message.
    ''' </summary>
    Private Sub ToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem1.Click
        Try
            If BillingList.SelectedIndices.Count > 1 Then
                MsgBox(Strings(452), MsgBoxStyle.Information)
                Exit Sub
            End If
            If BillingList.SelectedIndices.Count > 0 Then
                If Not IsNothing(BillingList.Items(BillingList.SelectedIndices.Item(0)).Tag) Then
                    If BillingList.Items(BillingList.SelectedIndices.Item(0)).Tag.ToString.Length > 0 Then
                        Dim AllModalWnd As EditMoneyStat = New EditMoneyStat
                        Dim MywillChanged As ListViewItem = BillingList.Items(BillingList.SelectedIndices.Item(0))
                        AllModalWnd.Summ.Width = AllModalWnd.Data1.Width

                        ' When the amount subitem's Tag is "1" or "2" and its text differs from
                        ' SubItems(3).Tag, Button9 is shown carrying that value, and the GoTo
                        ' skips setting Label3's caption; with a matching amount the Summ box is
                        ' widened to the Comment width instead.
                        If Not IsNothing(MywillChanged.SubItems(2).Tag) Then
                            If (MywillChanged.SubItems(2).Tag = "1") Or (MywillChanged.SubItems(2).Tag = "2") Then
                                If MywillChanged.SubItems(2).Text <> MywillChanged.SubItems(3).Tag Then
                                    AllModalWnd.Button9.Visible = True
                                    AllModalWnd.Button9.Tag = MywillChanged.SubItems(3).Tag
                                    GoTo CaptionSet
                                Else
                                    AllModalWnd.Summ.Width = AllModalWnd.Comment.Width
                                End If
                            End If
                        End If
                        AllModalWnd.Label3.Text = Strings(448) & ", " & MyParams.CurrencyName & ":"
CaptionSet:
                        AllModalWnd.Data1.Tag = MywillChanged.Text
                        AllModalWnd.Data1.Text = MywillChanged.Text
                        AllModalWnd.Summ.Text = MywillChanged.SubItems(2).Text
                        AllModalWnd.Summ.Tag = MywillChanged.SubItems(2).Text
                        AllModalWnd.Comment.Text = MywillChanged.SubItems(4).Text
                        ' The comment box and the rebalance checkbox apply only to rows from the
                        ' moneys table, not to moneyofday rows.
                        AllModalWnd.Comment.Visible = (MywillChanged.Tag = "moneys")
                        AllModalWnd.ReCalcBallance.Visible = (MywillChanged.Tag = "moneys")
                        Dim cMUser As User = MywillChanged.SubItems(5).Tag
                        If IsNothing(cMUser) Then Exit Sub
                        ' Shows the dialog again until the amount is numeric; Cancel disposes the
                        ' dialog and abandons the edit, and an empty amount is treated as 0.
                        Do
                            If AllModalWnd.ShowDialog <> Windows.Forms.DialogResult.OK Then
                                AllModalWnd.Dispose()
                                Exit Sub
                            End If

                            If AllModalWnd.Summ.Text.ToString.Length = 0 Then
                                AllModalWnd.Summ.Text = 0
                            End If
                            ' Summ.Tag keeps the amount as it was before editing, and
                            ' CorrectPayment receives it next to the new amount.
                            If AllModalWnd.Summ.Tag.ToString.Length = 0 Then
                                AllModalWnd.Summ.Tag = 0
                            End If
                            If IsNumeric(AllModalWnd.Summ.Text) Then
                                Exit Do
                            Else
                                MsgBox(Strings(453), MsgBoxStyle.Exclamation)
                            End If
                        Loop
                        If Not IsNumeric(AllModalWnd.Summ.Tag) Then AllModalWnd.Summ.Tag = 0
                        ' Reuses the shared SQLobj2 when it is still connected; otherwise a new
                        ' connection is opened, and a failure re-enables ToolStripButton3 and
                        ' aborts the edit.
                        If Not IsNothing(SQLobj2) Then
                            If SQLobj2.isConnected = True Then GoTo sQlokSimple
                        End If
                        SQLobj2 = GetNewSQLConnection(False, MyProgress)
                        If SQLobj2.isConnected = False Then
                            ToolStripButton3.Enabled = True
                            MsgBox(Strings(770), MsgBoxStyle.Exclamation)
                            Exit Sub
                        End If
sQlokSimple:
                        ' Passes old and new values together: the new and old amounts, the balance
                        ' from SubItems(5) with its decimal separator normalised, the old and new
                        ' dates, the old and new comments, and the row ids kept in the subitem
                        ' Tags.
                        CorrectPayment(MywillChanged.SubItems(1).Tag, cMUser, New Object() {AllModalWnd.Summ.Text, AllModalWnd.Summ.Tag, CSng(MywillChanged.SubItems(5).Text.Replace(BadDecimalSeparator, GoodDecimalSeparator)),
                                       MywillChanged.SubItems(4).Tag, CDate(MywillChanged.Text), CDate(AllModalWnd.Data1.Text), CDate(AllModalWnd.Data1.Tag), MywillChanged.SubItems(4).Text, AllModalWnd.Comment.Text, MywillChanged.SubItems(3).Tag},
                                       SQLobj2, AllModalWnd.ReCalcBallance.Checked, CStr(MywillChanged.Tag), False, 0L, False)
                        ' The visible row is patched right away, and the ToolStripButton3 handler
                        ' then runs again.
                        MywillChanged.Text = AllModalWnd.Data1.Text
                        MywillChanged.SubItems.Item(2).Text = AllModalWnd.Summ.Text
                        MywillChanged.SubItems.Item(4).Text = AllModalWnd.Comment.Text
                        AllModalWnd.Dispose()
                        AllModalWnd = Nothing
                        ToolStripButton3_Click(Me, Nothing)
                        BillingList.Refresh()
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the selected payment rows. Yes also reverses their effect on the client balance, No
    ''' deletes the rows only, and Cancel does nothing. The SQL statements are collected first and
    ''' sent afterwards in batches.
    ''' </summary>
    Private Sub ToolStripMenuItem2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem2.Click
        On Error Resume Next
        If BillingList.SelectedIndices.Count = 0 Then Exit Sub

        ' With exactly one row selected, the delete exits when that row's amount column is not a
        ' number.
        If BillingList.SelectedIndices.Count = 1 Then
            Dim item = BillingList.Items.Item(BillingList.SelectedIndices.Item(0))
            If Not IsNumeric(item.SubItems(2).Text.Replace(BadDecimalSeparator, GoodDecimalSeparator)) Then Exit Sub
        End If

        Dim TABLE1 As List(Of String) = New List(Of String)
        Dim msg As MsgBoxResult = MsgBox(Strings(454), MsgBoxStyle.YesNoCancel)
        If msg = MsgBoxResult.Yes Or msg = MsgBoxResult.No Then
            Dim AllModalWnd As ProgressForm = New ProgressForm
            NowClosing = False
            AllModalWnd.ShowMe(Strings(455), Me)
            Cursor = Cursors.WaitCursor
            ' Reuses SQLobj2 when it is connected and jumps to open a fresh connection when it is
            ' disconnected or missing; on failure the cursor and progress window are restored
            ' before exiting.
            If Not IsNothing(SQLobj2) Then
                If SQLobj2.isConnected = False Then GoTo sQlok

            Else
sQlok:
                SQLobj2 = GetNewSQLConnection(False, MyProgress)
                If SQLobj2.isConnected = False Then
                    ToolStripButton3.Enabled = True
                    Cursor = Cursors.Default
                    AllModalWnd.Close()
                    AllModalWnd.Dispose()
                    MsgBox(Strings(770), MsgBoxStyle.Exclamation)
                    Exit Sub
                End If
            End If
            BillingList.BeginUpdate()
            ' The selected indices are copied into an array because the loop reads them by
            ' position while rows are processed.
            Dim SelectedItems(BillingList.SelectedIndices.Count - 1) As Integer
            BillingList.SelectedIndices.CopyTo(SelectedItems, 0)
            For x = BillingList.SelectedIndices.Count - 1 To 0 Step -1
                Dim index As Integer = SelectedItems(x)
                Dim item = BillingList.Items.Item(index)
                Dim curUser As User = item.SubItems(5).Tag
                If Not IsNothing(curUser) Then
                    Select Case item.Tag
                        Case "moneys"
                            TABLE1.Add("DELETE FROM moneys WHERE uid = " & item.SubItems(1).Tag & ";")
                            If msg = MsgBoxResult.Yes Then
                                ' With Yes, the amount is subtracted from the client's balance
                                ' through SetCash; a balance of 500 and a payment of 150.5 give
                                ' 349.5.
                                Dim MoneyToTake As Single = curUser.Billing.Money - CSng(item.SubItems(2).Text.Replace(BadDecimalSeparator, GoodDecimalSeparator))
                                SetCash(curUser, MoneyToTake, False, Nothing)
                                ' The negated amount is rounded to two places and formatted with a
                                ' point, so 150.5 becomes "-150.50", and the UPDATE lowers actball
                                ' by that much on every later moneys row of the client; a zero
                                ' amount skips the UPDATE.
                                Dim SummStr As String = Math.Round(-CSng(item.SubItems(2).Text.Replace(BadDecimalSeparator, GoodDecimalSeparator)), 2, MidpointRounding.AwayFromZero).ToString("0.00").Replace(",", ".")
                                Dim moneytime = CDate(item.SubItems(0).Text)
                                If SummStr <> "0.00" Then TABLE1.Add("UPDATE moneys SET actball = round(actball + " & SummStr & ",2) WHERE user_name = " & curUser.Autorize.ShortGUID & " and moneytime > " & DateToUNIXtime2(moneytime) & ";")
                            End If
                        Case "moneyofday"
                            ' moneyofday rows have no uid here, so they are matched by client and
                            ' by the row's date, formatted as a full date-time string.
                            TABLE1.Add("DELETE FROM moneyofday WHERE user_name = " & curUser.Autorize.ShortGUID & " and day = '" & CDate(item.SubItems(0).Text).ToString("yyyy-MM-dd HH:mm:ss") & "';")
                    End Select
                End If
                ' DoEvents keeps the progress window responsive and lets a BreakCalc click set
                ' NowClosing during the loop.
                Application.DoEvents()
                If NowClosing Then Exit For
            Next
            If TABLE1.Count > 0 Then
                AllModalWnd.ProgressBar1.Maximum = TABLE1.Count
                Dim sb = New System.Text.StringBuilder()
                ' Each batch holds maxi + 1 statements joined by newlines. With maxi 2 and 5
                ' statements, the first pass sends statements 0 to 2, and the second sends 3 and 4
                ' and sets i to 5, which ends the outer loop; every statement is sent exactly
                ' once.
                Dim maxi As Integer = (MyParams.MAX_QUERY_SIZE \ 3)
                Dim i As Long = 0
                For i = 0 To TABLE1.Count - 1
                    Dim j As Long = 0
                    For j2 = 0 To maxi
                        j = i + j2
                        If j >= TABLE1.Count Then
                            i = j
                            Exit For
                        Else
                            sb.Append(TABLE1(j) & vbNewLine)
                        End If
                    Next
                    SQLobj2.ExecuteSQL(sb.ToString, True)
                    sb.Length = 0
                    ' Jumping i to the last appended index lets the outer For's increment start
                    ' the next batch right after it.
                    i = j
                    AllModalWnd.ProgressBar1.Value = i
                    Application.DoEvents()
                Next
            End If


            Cursor = Cursors.Default
            Threading.Thread.Sleep(123)
            ToolStripButton3_Click(Me, Nothing)

            BillingList.Refresh()
            BillingList.EndUpdate()
            AllModalWnd.Close()
            AllModalWnd.Dispose()
            AllModalWnd = Nothing
        End If
    End Sub

    Private Sub BillingList_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles BillingList.KeyUp
        ' Pressing Up on the first row while this form is in the foreground moves focus to the
        ' search box.
        If (e.KeyCode = Keys.Up) And BillingList.SelectedIndices.Count > 0 Then
            If (BillingList.SelectedIndices.Item(0) = 0) And (GetForegroundWindow = Me.Handle) Then
                SearchBOX.Focus()
            End If
        End If
        If e.KeyCode = Keys.ControlKey Then CtrlDown = False
        If (e.KeyCode = Keys.A) And (CtrlDown = True) Then

            ' Ctrl+A sends message 4139 for item index -1 to the native list control, with
            ' LVIS_SELECTED in both the mask and the state of IETM.
            BillingList.BeginUpdate()
            Dim IETM As LVITEM = Nothing
            IETM.stateMask = LVIS_SELECTED
            IETM.state = LVIS_SELECTED
            SendMessageLVI(BillingList.Handle, 4139, -1, IETM)
            BillingList.EndUpdate()
        End If
        If (e.KeyCode = Keys.Up) Or (e.KeyCode = Keys.Down) Or (e.KeyCode = Keys.Left) Or (e.KeyCode = Keys.Right) Then
            MainFRM.ArrowPressed = False
        End If
    End Sub

    ''' <summary>
    ''' Supplies BillingList rows on demand. Display positions below MoneyBillingItems.Count are
    ''' mapped through MoneyBillingIndixies, so the display order can differ from storage order;
    ''' later positions come from MoneyBillingItems2.
    ''' </summary>
    Private Sub BillingList_RetrieveVirtualItem(ByVal sender As Object, ByVal e As System.Windows.Forms.RetrieveVirtualItemEventArgs) Handles BillingList.RetrieveVirtualItem
        Try
            If e.ItemIndex < MoneyBillingItems.Count Then
                e.Item = MoneyBillingItems(MoneyBillingIndixies(e.ItemIndex))
                ' Columns from index 7 onward carry a column code in their Tag; with 10 columns
                ' the array has three entries, for columns 7, 8 and 9.
                Dim MyCols(BillingList.Columns.Count - 8) As Byte
                For i2 = 7 To BillingList.Columns.Count - 1
                    MyCols(i2 - 7) = BillingList.Columns(i2).Tag
                Next
                Dim index = UsersArray.IndexOf(DirectCast(e.Item.SubItems(5).Tag, User))
                ' Rows are padded with empty subitems up to the column count so the loops below
                ' can index every column.
                For i2 = e.Item.SubItems.Count To BillingList.Columns.Count - 1
                    e.Item.SubItems.Add(New ListViewItem.ListViewSubItem(e.Item, ""))
                Next
                If index > -1 Then
                    If MyCols.Length > 0 Then
                        ' The extra columns are filled from GetSubitemText for the row's user,
                        ' found by looking that user up in UsersArray; a user not found there
                        ' leaves them empty.
                        Dim tmp As ListViewItem.ListViewSubItem() = GetSubitemText(MyCols, UsersArray(index), UsersArray(index).Billing.Tarif, False)
                        For i = 7 To BillingList.Columns.Count - 1
                            e.Item.SubItems(i).Text = tmp(i - 7).Text
                        Next
                    End If
                End If

                ' SubItems(6).Tag is an array whose first element is a state flag. With 0, the
                ' cashier named by the GUID in element 1 is looked up once and the flag is set to
                ' 1, so later calls keep the text already stored; with 2, a fixed Strings(1122)
                ' text is shown.
                If e.Item.SubItems(6).Tag(0) = 0 Then
                    e.Item.SubItems(6).Tag(0) = 1
                    If IsNumeric(e.Item.SubItems(6).Tag(0)) Then
                        Dim curi = FindCashierIndexFromGUID(e.Item.SubItems(6).Tag(1))
                        If Not IsNothing(curi) Then
                            ' The cashier's full name is used when it is longer than two
                            ' characters after trimming; otherwise the login is shown.
                            If curi.CashierFIO.Trim.Length > 2 Then
                                e.Item.SubItems(6).Text = curi.CashierFIO
                            Else
                                e.Item.SubItems(6).Text = curi.CashierLogin
                            End If
                        End If
                    End If
                ElseIf e.Item.SubItems(6).Tag(0) = 2 Then
                    e.Item.SubItems(6).Text = Strings(1122)
                End If
            Else
                ' With 10 primary items, display index 12 maps to MoneyBillingItems2(2).
                e.Item = MoneyBillingItems2(e.ItemIndex - MoneyBillingItems.Count)
                For i2 = e.Item.SubItems.Count To BillingList.Columns.Count - 1
                    e.Item.SubItems.Add(New ListViewItem.ListViewSubItem(e.Item, ""))
                Next
            End If
        Catch ex As Exception
            ' The virtual list must always get an item back, so any failure yields the RetGoodItem
            ' placeholder.
            e.Item = RetGoodItem(BillingList)
        End Try
    End Sub

    Private Sub BillingList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles BillingList.SelectedIndexChanged
        Try
            Dim IsSingleItem As Boolean = (BillingList.SelectedIndices.Count = 1)
            ' Printing a receipt is enabled only for a single selected row whose amount parses as
            ' greater than zero.
            If IsSingleItem Then
                Dim item = BillingList.Items.Item(BillingList.SelectedIndices.Item(0))
                Dim Summ As Single = 0
                If IsNumeric(item.SubItems(2).Text.Replace(BadDecimalSeparator, GoodDecimalSeparator)) Then Summ = CSng(item.SubItems(2).Text.Replace(BadDecimalSeparator, GoodDecimalSeparator))
                If Summ > 0 Then
                    РаспечататьКвитанциюToolStripMenuItem.Enabled = True
                Else
                    РаспечататьКвитанциюToolStripMenuItem.Enabled = False
                End If
            Else
                РаспечататьКвитанциюToolStripMenuItem.Enabled = False
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

#End Region
    Private Sub ВExcelToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ВExcelToolStripMenuItem.Click
        ToExcel_Click(Me, Nothing)
    End Sub

#Region "UsrList"

    Private Sub UsrList2_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles UsrList2.KeyDown
        If e.KeyCode = Keys.Delete Then УдалитьИзОтчётаToolStripMenuItem_Click(Me, Nothing)
        If e.KeyCode = Keys.Enter Then ПополнитьБалансToolStripMenuItem_Click(Me, Nothing)
        If e.KeyCode = Keys.Space Then РедактироватьToolStripMenuItem_Click(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Records where the left button went down; MouseMove measures drag distance from this point.
    ''' </summary>
    Private Sub UsrList2_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles UsrList2.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Left Then
            DragStartedX = e.X
            DragStartedY = e.Y
        End If
    End Sub

    Private Sub UsrList2_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles UsrList2.MouseHover
        ' Hover means the pointer is over the list, and leaving sets the flag, so a release after
        ' MouseLeave counts as a drop outside the list.
        DragOverList = False
    End Sub

    Private Sub UsrList2_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles UsrList2.MouseLeave
        DragOverList = True
    End Sub

    Private Sub UsrList2_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles UsrList2.MouseMove
        ' A left-button move of more than 10 pixels on either axis starts a drag-out.
        ' SetSystemCursor replaces the arrow cursor for the whole system, so the original is saved
        ' once in SavedCursor and put back when the selection is empty or the drag ends.
        If (e.Button = Windows.Forms.MouseButtons.Left) AndAlso ((Math.Abs(DragStartedX - e.X) > 10) Or (Math.Abs(DragStartedY - e.Y) > 10)) Then
            Btn1Down = True
            If UsrList2.SelectedIndices.Count > 0 Then
                If IsNothing(SavedCursor) Then
                    Dim MyCursorIcon As System.IntPtr = My.Resources.remove_cur2.GetHicon()
                    SavedCursor = System.Drawing.Icon.FromHandle(Cursors.Arrow.CopyHandle)
                    Core.SetSystemCursor(MyCursorIcon, SYSTEM_IDC.IDC_ARROW_)
                End If
            Else
                If Not IsNothing(SavedCursor) Then
                    Core.SetSystemCursor(SavedCursor.Handle, SYSTEM_IDC.IDC_ARROW_)
                    SavedCursor = Nothing
                End If
            End If
        Else
            If Not IsNothing(SavedCursor) Then
                Core.SetSystemCursor(SavedCursor.Handle, SYSTEM_IDC.IDC_ARROW_)
                SavedCursor = Nothing
            End If
        End If
    End Sub

    Private Sub RemoveTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RemoveTimer.Tick
        ' Acts once per drag, when Btn1Down is set and NowMB1Presssed shows the button has been
        ' released.
        If Not NowMB1Presssed And Btn1Down Then
            ' Moves the stored start point far away, so the drag state from this gesture is not
            ' reused.
            DragStartedX = 9999
            DragStartedY = 9999
            Btn1Down = False
            ' Releasing outside the list with clients selected restores the cursor and removes
            ' those clients from the report.
            If DragOverList And UsrList2.SelectedIndices.Count > 0 Then
                SetSystemCursor(SavedCursor.Handle, SYSTEM_IDC.IDC_ARROW_)
                SavedCursor = Nothing
                УдалитьИзОтчётаToolStripMenuItem_Click(Me, Nothing)
            End If
            DragOverList = False
        End If

    End Sub

    Private Sub UsrList2_RetrieveVirtualItem(ByVal sender As Object, ByVal e As System.Windows.Forms.RetrieveVirtualItemEventArgs) Handles UsrList2.RetrieveVirtualItem
        Dim LI As ListViewItem
        Try
            ' All-clients mode shows one row with the text "Все клиенты" and image 1; otherwise
            ' each row is a client with image 0.
            If AllClients.Checked = True Then
                LI = New ListViewItem("Все клиенты", 1)
            Else
                LI = New ListViewItem(ClientsList.Item(e.ItemIndex).Autorize.Client, 0)
            End If
            ' The row Tag holds the client's position in UsersArray.
            If ClientsList.Count > 0 Then LI.Tag = UsersArray.IndexOf(ClientsList(e.ItemIndex))
        Catch ex As Exception
            ' A failed lookup still returns a blank item with image 0 and Tag 0, because the list
            ' needs an item for every index.
            LI = New ListViewItem
            LI.ImageIndex = 0
            LI.Tag = 0
        End Try
        e.Item = LI
    End Sub

    Private Sub AllClients_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AllClients.CheckedChanged
        ' The virtual size must match what RetrieveVirtualItem can serve: one synthetic row in
        ' all-clients mode, otherwise one row per client.
        UsrList2.VirtualListSize = If(AllClients.Checked, 1, ClientsList.Count)
        UsrList2.Refresh()
        MakeCap()
    End Sub

#End Region

    Private Sub AllClients_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles AllClients.Click
        ToolStripButton3_Click(Me, Nothing)
    End Sub

    Private Sub HideTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HideTimer.Tick
        ' One-shot timer: it disables itself, hides the progress display and shows the search box
        ' again.
        HideTimer.Enabled = False
        MyProgress.Visible = False
        MyProgress.Text = ""
        SearchBOX.Visible = True
        ' A search is repeated from CurFindedPos - 1 when the box is not empty and does not hold
        ' the Strings(127) text.
        If (SearchBOX.Text <> Strings(127)) And (SearchBOX.Text.ToString.Length > 0) Then
            MakeSearch(CurFindedPos - 1)
        End If
    End Sub

    Private Sub ContextMenuStrip1_Opening(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ContextMenuStrip1.Opening
        ' The client context menu is disabled while all clients are shown, since the single
        ' synthetic row has no client to edit or remove.
        ContextMenuStrip1.Enabled = Not AllClients.Checked
    End Sub
End Class
End Namespace
