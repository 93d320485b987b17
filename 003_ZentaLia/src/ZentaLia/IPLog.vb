' Shows a date-filtered log of IP records from the `users_ip` table, either for a chosen set of
' users or for all clients, in two virtual list views. ToolStripButton3_Click is the single
' refresh path. It connects if needed, builds the query from the date boxes and LinkedUsers, and
' stores the rows in IP_Ret. It then calls FillList, which writes IP_Indixes so
' IPList_RetrieveVirtualItem can map each visible row to a stored row in sort order. Users are
' added by dropping keys onto either list and removed by key, menu or dragging them out of
' UsrList2. The mouse handlers and RemoveTimer track that drag through shared fields, and most
' actions that change users, dates or balances end by calling ToolStripButton3_Click.
Namespace ZentaLia
Class IPLog

    Public NowClosing As Boolean = False
    Friend WithEvents RemoveTimer As New Timer
    ''' <summary>
    ''' Users whose records are queried while AllClients is unchecked. UsrList2 shows one row per
    ''' entry and keeps the User in the row Tag, which removal and the menu actions use to find it
    ''' again.
    ''' </summary>
    Friend LinkedUsers As New List(Of User)

    ''' <summary>
    ''' ColSort picks the key in FillList: 0 date, 1 client name, 2 IP. DirectionSort is +1 or -1
    ''' and is negated on each header click.
    ''' </summary>
    Private ColSort As Integer = 0
    Private DirectionSort As Integer = 1
    ''' <summary>
    ''' Maps a display position in IPList to a row index in IP_Ret. It needs at least
    ''' VirtualListSize entries, or IPList_RetrieveVirtualItem falls into its catch branch.
    ''' </summary>
    Private IP_Indixes(0) As Integer

    ''' <summary>
    ''' IPList.VirtualListSize must already be set before this runs, because it sizes every array
    ''' here.
    ''' </summary>
    Public Sub FillList()
        On Error Resume Next

        ' Above 999999 rows sorting is skipped. The map is the reverse of query order, so 3 rows
        ' give {2, 1, 0}. Header clicks are disabled, so ColumnClick cannot ask for a sort.
        If IPList.VirtualListSize > 999999 Then
            ReDim IP_Indixes(IPList.VirtualListSize - 1)
            For i As Integer = 0 To IP_Indixes.Length - 1
                IP_Indixes(IP_Indixes.Length - i - 1) = i
            Next
            If IP_Indixes.Length > 999999 Then IPList.HeaderStyle = ColumnHeaderStyle.Nonclickable
            Exit Sub
        Else
            IPList.HeaderStyle = ColumnHeaderStyle.Clickable
        End If

        ' With zero rows the arrays are empty and StringType stays blank, so no sort runs and
        ' IP_Indixes ends up empty.
        Dim SortIT(IPList.VirtualListSize - 1) As SortArr
        Dim StringType As String = ""

        For i As Integer = 0 To SortIT.Length - 1
            SortIT(i) = New SortArr
            SortIT(i).id = i

            ' Each row gets only the key for the current column. The other fields of its SortArr
            ' stay unset.
            Select Case ColSort
                Case Is = 0
                    SortIT(i).val_date = DateFromUNIXtime(IP_Ret(i)(1))
                    StringType = "DAT"

                Case Is = 1
                    ' Index 3 caches the client name. A missing value is resolved once by short
                    ' GUID. It becomes an empty string when no user matches, so the lookup is not
                    ' repeated on the next sort.
                    If IsNothing(IP_Ret(i)(3)) Then
                        IP_Ret(i)(3) = ""
                        Dim UsrInd As User = FindUSRindexFromShortGUID(IP_Ret(i)(0), 0, Nothing)
                        If Not IsNothing(UsrInd) Then IP_Ret(i)(3) = UsrInd.Autorize.Client
                    End If
                    SortIT(i).val_str = IP_Ret(i)(3)
                    StringType = "STR"

                Case Is = 2
                    ' The stored integer becomes bytes in machine order and is read back as an
                    ' address. The numeric key comes from ConvertIPtoINT2 on that dotted text, not
                    ' from the stored integer itself.
                    Dim IP_TMP As Net.IPAddress = New Net.IPAddress(BitConverter.GetBytes(CInt(IP_Ret(i)(2))))
                    SortIT(i).val_int = ConvertIPtoINT2(IP_TMP.ToString)
                    StringType = "INT"

            End Select
        Next

        Select Case StringType
            ' Array.Sort is not stable, so rows with equal keys may come out in any relative
            ' order.
            Case Is = "STR" : Array.Sort(SortIT, Function(a As SortArr, b As SortArr) String.Compare(a.val_str, b.val_str))
            Case Is = "INT" : Array.Sort(SortIT, Function(a As SortArr, b As SortArr) Decimal.Compare(a.val_int, b.val_int))
            Case Is = "DAT" : Array.Sort(SortIT, Function(a As SortArr, b As SortArr) CompareDate(a.val_date, b.val_date))
        End Select

        ReDim IP_Indixes(SortIT.Length - 1)

        ' A positive direction reads the sorted array from its end. Sorted ids {4, 0, 2} give
        ' IP_Indixes {2, 0, 4}. A negative direction copies them in comparer order.
        If DirectionSort > 0 Then
            For i As Integer = IP_Indixes.Length - 1 To 0 Step -1
                IP_Indixes(IP_Indixes.Length - i - 1) = SortIT(i).id
            Next
        Else
            For i As Integer = 0 To IP_Indixes.Length - 1 Step 1
                IP_Indixes(i) = SortIT(i).id
            Next
        End If

    End Sub

    Private Sub IPLog_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' One row stands for all clients, otherwise there is one row per linked user. The form is
        ' also disabled while the global Locked flag is set.
        UsrList2.VirtualListSize = If(AllClients.Checked, 1, LinkedUsers.Count)
        Enabled = Not Locked
    End Sub

    Private Sub IPLog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Polls every 25 ms for the end of a drag-out started in UsrList2 (see RemoveTimer_Tick).
        RemoveTimer.Interval = 25
        RemoveTimer.Enabled = True
    End Sub

    Private Sub UsrList2_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles UsrList2.DoubleClick
        ПополнитьБалансToolStripMenuItem_Click(Me, Nothing)
    End Sub


    ''' <summary>
    ''' The payload is a string array of keys into UsersArray. Each key is appended to LinkedUsers
    ''' without a duplicate check, so a user dropped twice is listed twice. Under On Error Resume
    ''' Next, a key that fails skips only that Add.
    ''' </summary>
    Private Sub UsrList2_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles UsrList2.DragDrop
        On Error Resume Next
        Dim Moving As String() = e.Data.GetData("System.String")
        Dim Position As Integer = 0
        Dim VItms As New List(Of ListViewItem)
        For Each obj In Moving
            LinkedUsers.Add(UsersArray(obj))
        Next

        MakeCap()

        ' Unchecking AllClients switches the report to the linked users. Both branches then re-run
        ' the query so dropped users show at once.
        If AllClients.Checked Then
            AllClients.Checked = False
            ToolStripButton3_Click(Me, Nothing)
        Else
            ToolStripButton3_Click(Me, Nothing)
        End If
    End Sub

    Private Sub UsrList2_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles UsrList2.DragEnter
        ' Only string data is accepted, matching what DragDrop reads. IPList forwards its drag
        ' events here, so drops work on either list.
        If e.Data.GetDataPresent("System.String") Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub


    ''' <summary>
    ''' Keys mirror the context menu for the selected rows: Delete removes, Enter runs the balance
    ''' action, Space opens the editor.
    ''' </summary>
    Private Sub UsrList2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles UsrList2.KeyDown
        If e.KeyCode = Keys.Delete Then
            УдалитьИзОтчётаToolStripMenuItem_Click(Me, Nothing)
        End If
        If e.KeyCode = Keys.Enter Then
            ПополнитьБалансToolStripMenuItem_Click(Me, Nothing)
        End If
        If e.KeyCode = Keys.Space Then
            РедактироватьToolStripMenuItem_Click(Me, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Drag-out state: the start point, reset to 9999 after each drag; whether the pointer left
    ''' UsrList2; whether a drag is running; and the system arrow saved while the remove cursor
    ''' shows.
    ''' </summary>
    Private DragStartedX As Single = 9999
    Private DragStartedY As Single = 9999
    Private DragOverList As Boolean = False
    Private Btn1Down As Boolean = False
    Private SavedCursor As Icon

    Private Sub UsrList2_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles UsrList2.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Left Then
            DragStartedX = e.X
            DragStartedY = e.Y
        End If
    End Sub

    ''' <summary>
    ''' Resting inside the list again clears the flag, so a release there removes nothing.
    ''' </summary>
    Private Sub UsrList2_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles UsrList2.MouseHover
        DragOverList = False
    End Sub

    ''' <summary>
    ''' RemoveTimer_Tick removes the selected users only when this flag is true at release.
    ''' </summary>
    Private Sub UsrList2_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles UsrList2.MouseLeave
        DragOverList = True
    End Sub

    Private Sub UsrList2_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles UsrList2.MouseMove
        ' A drag starts once the left button has moved more than 10 pixels on either axis from the
        ' MouseDown point, for example from (50, 50) to (50, 62).
        If ((e.Button = Windows.Forms.MouseButtons.Left) AndAlso ((Math.Abs(DragStartedX - e.X) > 10) Or (Math.Abs(DragStartedY - e.Y) > 10))) Then
            Btn1Down = True

            If UsrList2.SelectedIndices.Count > 0 Then
                ' SetSystemCursor replaces the arrow for the whole system and takes over the
                ' handle it receives. So a copy of the arrow is kept in SavedCursor and put back
                ' when the selection is empty or the drag condition ends.
                If IsNothing(SavedCursor) Then
                    Dim MyHandle As IntPtr = My.Resources.remove_cur2.GetHicon
                    SavedCursor = Icon.FromHandle(Cursors.Arrow.CopyHandle)
                    SetSystemCursor(MyHandle, OCR_NORMAL)
                End If
            Else
                If Not IsNothing(SavedCursor) Then
                    SetSystemCursor(SavedCursor.Handle, OCR_NORMAL)
                    SavedCursor = Nothing
                End If
            End If

        Else
            If Not IsNothing(SavedCursor) Then
                SetSystemCursor(SavedCursor.Handle, OCR_NORMAL)
                SavedCursor = Nothing
            End If
        End If
    End Sub

    Private Sub UsrList2_RetrieveVirtualItem(ByVal sender As Object, ByVal e As System.Windows.Forms.RetrieveVirtualItemEventArgs) Handles UsrList2.RetrieveVirtualItem
        Try

            ' The all-clients row has no Tag. Any exception, such as an index beyond LinkedUsers,
            ' falls back to the item from RetGoodItem.
            If AllClients.Checked Then
                e.Item = New ListViewItem("Все клиенты", 1)
            Else
                e.Item = New ListViewItem(LinkedUsers(e.ItemIndex).Autorize.Client, 0)
            End If
            e.Item.Tag = If(Not AllClients.Checked, LinkedUsers(e.ItemIndex), Nothing)
        Catch ex As Exception
            e.Item = RetGoodItem(UsrList2)
        End Try


    End Sub

    Private Sub UsrList2_RightToLeftChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles UsrList2.RightToLeftChanged

    End Sub

    Private Sub UsrList2_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles UsrList2.SelectedIndexChanged

    End Sub


    ''' <summary>
    ''' Builds the caption from two Strings entries, or from the comma-joined client names with the
    ''' trailing ", " cut by Mid. With no linked users Mid gets length -2 and fails. On Error Resume
    ''' Next skips that append but still resizes the list.
    ''' </summary>
    Friend Sub MakeCap()
        On Error Resume Next
        Me.Text = Strings(1086) & " - "
        If AllClients.Checked Then
            Me.Text &= Strings(442)
        Else
            Dim UsrList As New Text.StringBuilder
            For i As Integer = 0 To LinkedUsers.Count - 1
                UsrList.Append(LinkedUsers(i).Autorize.Client & ", ")
            Next
            Me.Text &= Mid(UsrList.ToString, 1, UsrList.ToString.Length - 2)

            UsrList2.VirtualListSize = LinkedUsers.Count
            ' Re-applies the size rule and the Locked state through the Activated handler.
            IPLog_Activated(Me, Nothing)
        End If
    End Sub

    Private Sub AllClients_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles AllClients.CheckedChanged
        UsrList2.VirtualListSize = If(AllClients.Checked, 1, If(LinkedUsers.Count - 1 >= 0, LinkedUsers.Count - 1, 0))
        UsrList2.Refresh()
        MakeCap()
    End Sub

    Dim SQLObj As SQL
    Dim IP_Ret As List(Of Object())

    ''' <summary>
    ''' Reuses SQLObj while it is connected and opens a new connection otherwise. The button stays
    ''' disabled during the query so it cannot start twice. A failed connect shows a message and
    ''' leaves IPList unchanged.
    ''' </summary>
    Private Sub ToolStripButton3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton3.Click
        On Error Resume Next
        ToolStripButton3.Enabled = False
        If IsNothing(SQLObj) Then
        ElseIf Not SQLObj.isConnected Then
        Else
            GoTo SkipConnect
        End If

        Me.Cursor = Cursors.WaitCursor
        SQLObj = GetNewSQLConnection(False, MyProgress)
        If Not SQLObj.isConnected Then
            ToolStripButton3.Enabled = True
            Me.Cursor = Cursors.Default
            MsgBox(Strings(770), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly)
            Exit Sub
        End If
SkipConnect:

        If Not SQLObj.isConnected Then Exit Sub

        ' Without a parsable date the range runs from one hour before now to one minute after, in
        ' whole minutes: at 14:25:40 it is 13:25 to 14:26. Reversed boxes are swapped, so D1 is
        ' the earlier bound.
        Dim D1 As Date = Today.AddHours(Now.Hour).AddMinutes(Now.Minute - 60)
        If IsDate(DataText1.Text) Then D1 = CDate(DataText1.Text)

        Dim D2 As Date = Today.AddHours(Now.Hour).AddMinutes(Now.Minute + 1)
        If IsDate(DataText2.Text) Then D2 = CDate(DataText2.Text)

        If D1 > D2 Then
            Dim tmp As Date = D1
            D1 = D2
            D2 = tmp
        End If
        Dim StartD As Long = DateToUNIXtime(D1)
        Dim EndD As Long = DateToUNIXtime(D2)

        Dim AdditionalSql As New Text.StringBuilder

        ' For linked users the filter is "( `user_id` = a or `user_id` = b) and ", placed before
        ' the date condition. With AllClients only the date condition applies.
        If Not AllClients.Checked Then
            AdditionalSql.Append("(")
            Dim AddOR As Boolean = False
            For i As Integer = 0 To LinkedUsers.Count - 1
                AdditionalSql.Append(If(AddOR, " or ", "") & " `user_id` = " & LinkedUsers(i).Autorize.ShortGUID)
                AddOR = True
            Next
            AdditionalSql.Append(") and ")
        End If

        IPList.BeginUpdate()
        SQLObj.AddFreeColumn = True

        ' Both bounds are inclusive UNIX times. Rows are read by index: 0 user short GUID, 1
        ' action time, 2 IP as integer. Index 3 is written by FillList and
        ' IPList_RetrieveVirtualItem as the client-name cache.
        IP_Ret = WaitBGsql(New SQL_BG(SQLObj, String.Format("SELECT * FROM `users_ip` WHERE {0} `actiondate`>={1} and `actiondate`<={2};", AdditionalSql.ToString, StartD, EndD)), False, Me, MyProgress)

        ToolStripButton3.Enabled = True
        ' A failed query gives zero rows. The size is set before FillList because FillList sizes
        ' its arrays from it.
        IPList.VirtualListSize = If(IsNothing(IP_Ret), 0, IP_Ret.Count)
        FillList()

        IPList.EndUpdate()

        MyProgress.Text = ""
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Selected rows are visited from the last index down, and each Tag's User is removed from
    ''' LinkedUsers. MakeCap then shrinks UsrList2 before the selection is cleared and the query
    ''' re-runs.
    ''' </summary>
    Private Sub УдалитьИзОтчётаToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles УдалитьИзОтчётаToolStripMenuItem.Click
        If AllClients.Checked Then Exit Sub
        If UsrList2.SelectedIndices.Count > 0 Then
            UsrList2.BeginUpdate()
            For i As Integer = UsrList2.SelectedIndices.Count - 1 To 0 Step -1
                LinkedUsers.Remove(UsrList2.Items.Item(UsrList2.SelectedIndices.Item(i)).Tag)
            Next
            MakeCap()
            UsrList2.EndUpdate()
            UsrList2.SelectedIndices.Clear()
            ToolStripButton3_Click(Me, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Selected row indices are replaced in place by each row User's position in UsersArray before
    ''' going to MainFRM.AddCashLocal. Messages are then pumped for about one second (101 × 10 ms)
    ''' before the refresh.
    ''' </summary>
    Private Sub ПополнитьБалансToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ПополнитьБалансToolStripMenuItem.Click
        Try
            If AllClients.Checked Then Exit Sub

            Dim ints(UsrList2.SelectedIndices.Count - 1) As Integer
            UsrList2.SelectedIndices.CopyTo(ints, 0)
            For i As Integer = 0 To ints.Length - 1
                ints(i) = UsersArray.IndexOf(UsrList2.Items.Item(ints(i)).Tag)
            Next
            MainFRM.AddCashLocal(ints)

            For i As Integer = 0 To 100
                Threading.Thread.Sleep(10)
                Application.DoEvents()
            Next

            ToolStripButton3_Click(Me, Nothing)
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub

    ''' <summary>
    ''' Same index translation as the balance action, passed to MainFRM.EditUSR. The report is not
    ''' refreshed afterwards.
    ''' </summary>
    Private Sub РедактироватьToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles РедактироватьToolStripMenuItem.Click
        Try
            Dim ints(UsrList2.SelectedIndices.Count - 1) As Integer
            UsrList2.SelectedIndices.CopyTo(ints, 0)
            For i As Integer = 0 To ints.Length - 1
                ints(i) = UsersArray.IndexOf(UsrList2.Items.Item(ints(i)).Tag)
            Next
            MainFRM.EditUSR(ints, True, True)
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub

    Private Sub IPLog_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        On Error Resume Next
        ' Double buffering is set before the first query, which runs once the form is visible.
        EnableDoubleBuffer(IPList)
        EnableDoubleBuffer(UsrList2)

        ToolStripButton3_Click(Me, Nothing)
    End Sub


    Private Sub IPList_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles IPList.ColumnClick
        On Error Resume Next
        EnableDoubleBuffer(IPList)
        ' Any header click flips the direction, even a click on a new column. From the initial +1,
        ' the first click gives comparer order and the next reverses it.
        ColSort = e.Column
        DirectionSort = 0 - DirectionSort
        IPList.BeginUpdate()
        FillList()
        IPList.EndUpdate()
        IPList.Refresh()
    End Sub

    Private Sub IPList_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles IPList.DragDrop
        UsrList2_DragDrop(sender, e)
    End Sub

    Private Sub IPList_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles IPList.DragEnter
        UsrList2_DragEnter(sender, e)
    End Sub

    ''' <summary>
    ''' Each visible row goes through IP_Indixes. The client name is looked up again and written to
    ''' index 3, keeping the sort cache current. The IP text uses the same byte conversion as
    ''' FillList.
    ''' </summary>
    Private Sub IPList_RetrieveVirtualItem(ByVal sender As Object, ByVal e As System.Windows.Forms.RetrieveVirtualItemEventArgs) Handles IPList.RetrieveVirtualItem
        Try

            Dim ReturnIndex As Integer = IP_Indixes(e.ItemIndex)

            Dim UsrInd As User = FindUSRindexFromShortGUID(IP_Ret(ReturnIndex)(0), 0, Nothing)
            Dim UsrName As String = ""
            If Not IsNothing(UsrInd) Then
                UsrName = UsrInd.Autorize.Client
                IP_Ret(ReturnIndex)(3) = UsrInd.Autorize.Client
            End If
            Dim IP_TMP As Net.IPAddress = New Net.IPAddress(BitConverter.GetBytes(CInt(IP_Ret(ReturnIndex)(2))))

            Dim LI As New ListViewItem(DateFromUNIXtime(IP_Ret(ReturnIndex)(1)).ToString, imageIndex:=2)

            LI.SubItems.AddRange(New ListViewItem.ListViewSubItem() {New ListViewItem.ListViewSubItem(LI, UsrName),
                                                                     New ListViewItem.ListViewSubItem(LI, IP_TMP.ToString)})

            e.Item = LI
        Catch ex As Exception
            e.Item = RetGoodItem(IPList)
        End Try
    End Sub


    Private Sub IPList_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles IPList.SelectedIndexChanged

    End Sub

    Private Sub ToolStripButton1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripButton1.Click
        On Error Resume Next
        ' The calendar opens on the current start date, or today if the box does not parse. The
        ' query re-runs even if the dialog is cancelled.
        If IsDate(DataText1.Text) Then
            CelendarForm.MonthCalendar1.SetDate(DataText1.Text)
        Else
            CelendarForm.MonthCalendar1.SetDate(Today)
        End If
        If CelendarForm.ShowDialog = Windows.Forms.DialogResult.OK Then
            DataText1.Text = CelendarForm.MonthCalendar1.SelectionRange.Start
        End If
        ToolStripButton3_Click(Me, Nothing)
    End Sub

    Private Sub ToolStripButton2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripButton2.Click
        If IsDate(DataText2.Text) Then
            CelendarForm.MonthCalendar1.SetDate(DataText2.Text)
        Else
            CelendarForm.MonthCalendar1.SetDate(Today)
        End If
        If CelendarForm.ShowDialog = Windows.Forms.DialogResult.OK Then
            DataText2.Text = CelendarForm.MonthCalendar1.SelectionRange.Start
        End If
        ToolStripButton3_Click(Me, Nothing)
    End Sub

    ''' <summary>
    ''' The whole current hour: at 14:25 the range is 14:00 to 15:00 today.
    ''' </summary>
    Private Sub ЗаЧасToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ЗаЧасToolStripMenuItem.Click
        Dim stm As Date = Now
        Dim dtm As Date = Today
        DataText1.Text = dtm.AddHours(stm.Hour).ToString("dd.MM.yyyy HH:mm")
        DataText2.Text = dtm.AddHours(stm.Hour + 1).ToString("dd.MM.yyyy HH:mm")
        ToolStripButton3_Click(Me, Nothing)
    End Sub

    Private Sub ЗаСуткиToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ЗаСуткиToolStripMenuItem.Click
        ' Midnight today to midnight tomorrow. The Date values become text through the current
        ' culture and are parsed back by IsDate and CDate.
        DataText1.Text = Today
        DataText2.Text = Today.AddDays(1)
        ToolStripButton3_Click(Me, Nothing)
    End Sub

    Private Sub ЗаМесяцToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ЗаМесяцToolStripMenuItem.Click
        ' First of this month to first of next. On the 17th, AddDays(-16) gives the 1st.
        DataText1.Text = Today.AddDays(0 - Today.Day + 1)
        DataText2.Text = Today.AddDays(0 - Today.Day + 1).AddMonths(1)
        ToolStripButton3_Click(Me, Nothing)
    End Sub

    Private Sub ЗаГодToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ЗаГодToolStripMenuItem.Click
        ' Start is 1 January of this year. The end adds the days left in the month plus one, then
        ' the months up to January. On 17 March, 31-17+1 = 15 days gives 1 April, and 9 more
        ' months gives 1 January.
        DataText1.Text = Today.AddMonths(0 - Today.Month + 1).AddDays(0 - Today.Day + 1)
        DataText2.Text = Today.AddDays(System.DateTime.DaysInMonth(Today.Year, Today.Month) - Today.Day + 1).AddMonths(12 - Today.Month)
        ToolStripButton3_Click(Me, Nothing)
    End Sub

    Private Sub ЗаПрошлыйГодToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ЗаПрошлыйГодToolStripMenuItem.Click
        ' Same bounds as ЗаГод, moved back one year.
        DataText1.Text = Today.AddMonths(0 - Today.Month + 1).AddDays(0 - Today.Day + 1).AddYears(-1)
        DataText2.Text = Today.AddDays(System.DateTime.DaysInMonth(Today.Year, Today.Month) - Today.Day + 1).AddMonths(12 - Today.Month).AddYears(-1)
        ToolStripButton3_Click(Me, Nothing)
    End Sub

    Private Sub ЗаВсёВремяToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ЗаВсёВремяToolStripMenuItem.Click
        ' Start is 1 January of a fixed year. The end is 1 January two years after the current
        ' one.
        DataText1.Text = Today.AddMonths(0 - Today.Month + 1).AddDays(0 - Today.Day + 1).AddYears(2010 - Today.Year)
        DataText2.Text = Today.AddDays(System.DateTime.DaysInMonth(Today.Year, Today.Month) - Today.Day + 1).AddMonths(12 - Today.Month).AddYears(1)
        ToolStripButton3_Click(Me, Nothing)
    End Sub


    Private Sub SelectTimeInterval_ButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles SelectTimeInterval.ButtonClick
        Me.SelectTimeInterval.ShowDropDown()
    End Sub

    ''' <summary>
    ''' A drag ends once NowMB1Presssed is false after MouseMove set Btn1Down. The drag state is
    ''' then reset, and selected users are removed only if the pointer had left UsrList2.
    ''' </summary>
    Private Sub RemoveTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RemoveTimer.Tick
        If Not NowMB1Presssed And Btn1Down Then
            DragStartedX = 9999
            DragStartedY = 9999
            Btn1Down = False
            If DragOverList And (UsrList2.SelectedIndices.Count > 0) Then
                ' MouseMove saves the arrow cursor when a drag starts with a selection, but may
                ' already have restored it and cleared SavedCursor.
                If Not IsNothing(SavedCursor) Then SetSystemCursor(SavedCursor.Handle, OCR_NORMAL)
                SavedCursor = Nothing
                УдалитьИзОтчётаToolStripMenuItem_Click(Me, Nothing)
            End If

            ' Cleared after every finished drag, so a later drag must leave the list again to
            ' remove anything.
            DragOverList = False
        End If
    End Sub


    Private Sub AllClients_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles AllClients.Click
        ' Clicking re-runs the query, while CheckedChanged adjusts the list size and caption.
        ToolStripButton3_Click(Me, Nothing)
    End Sub

    Private Sub CButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CButton.Click
        Close()
    End Sub
End Class
End Namespace
