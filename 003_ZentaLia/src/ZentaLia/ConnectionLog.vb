' Shows a form that queries a database table of client connect and disconnect events for a chosen
' date range and lists them. The query covers either the users in LinkedUsers or all clients. Rows
' fetched in ToolStripButton3_Click land in Connection_Ret, and FillList turns them into the
' ConnectionIndixes order that IPList_RetrieveVirtualItem reads to draw each virtual row. The
' second virtual list, UsrList2, edits LinkedUsers. Users are added by drag and drop and removed
' with Delete or by dragging them out of the list. Each change is followed by a new query.
Imports Ionic.Zlib
Imports System.Text
Namespace ZentaLia
Public Class ConnectionLog

    Public NowClosing As Boolean = False

    ''' <summary>
    ''' Column picked for sorting: 0 is the event time, 1 is the client name, 2 is the status value.
    ''' Any other column leaves the rows in query order.
    ''' </summary>
    Dim ColSort As Integer = 0
    ''' <summary>
    ''' Sign sets the sort direction. Positive means FillList shows the rows in descending order.
    ''' Each header click flips it before sorting.
    ''' </summary>
    Dim DirectionSort As Integer = 1

    ''' <summary>
    ''' Maps each displayed row of ConnectionList to a row index in Connection_Ret. FillList
    ''' rebuilds it after every query and every header click.
    ''' </summary>
    Dim ConnectionIndixes(0) As Integer
    Friend WithEvents RemoveTimer As New System.Windows.Forms.Timer

    ''' <summary>
    ''' Users whose events are queried while AllClients is unchecked. The list order is the order of
    ''' UsrList2, and each UsrList2 item's Tag points back into this list.
    ''' </summary>
    Friend LinkedUsers As New List(Of User)

    ''' <summary>
    ''' Start point of a left-button press on UsrList2, used to detect a drag. RemoveTimer_Tick
    ''' resets it to 9999 once the button is released.
    ''' </summary>
    Dim DragStartedX As Single = 9999
    Dim DragStartedY As Single = 9999
    ''' <summary>
    ''' Set when the pointer leaves UsrList2 and cleared when it hovers over it again. A release
    ''' while this is set removes the selected users.
    ''' </summary>
    Dim DragOverList As Boolean = False
    Dim Btn1Down As Boolean = False
    ''' <summary>
    ''' Copy of the arrow cursor taken while the system cursor is replaced during a drag. A
    ''' non-Nothing value marks that the replacement is in place.
    ''' </summary>
    Dim SavedCursor As Icon
    ''' <summary>
    ''' Kept between refreshes, so a new connection is opened only when none exists or the old one
    ''' reports it is not connected.
    ''' </summary>
    Dim SQLObj As SQL
    ''' <summary>
    ''' Rows returned by the last query. Column 0 holds the user short GUID, 1 the event time and 2
    ''' the status value. Column 4 serves as a cache for the resolved client name.
    ''' </summary>
    Dim Connection_Ret As List(Of Object())

    Sub FillList()
        On Error Resume Next

        ' When the loaded log holds over 999999 rows, the index array is rebuilt as a reversed
        ' identity (3 rows give 2,1,0), header clicks are disabled and no sort runs.
        If ConnectionList.VirtualListSize > 999999 Then
            ReDim ConnectionIndixes(ConnectionList.VirtualListSize - 1)
            For i = 0 To ConnectionIndixes.Length - 1
                ConnectionIndixes(ConnectionIndixes.Length - i - 1) = i
            Next
            If ConnectionIndixes.Length > 999999 Then ConnectionList.HeaderStyle = ColumnHeaderStyle.Nonclickable
            Exit Sub
        Else
            ConnectionList.HeaderStyle = ColumnHeaderStyle.Clickable
        End If

        'сортировке
        Dim NullsArr(ConnectionList.VirtualListSize - 1) As SortArr
        ' NullsArr is sized from ConnectionList.VirtualListSize, so the caller must set that to
        ' the row count before calling.
        Dim type As String = ""

        ' Each entry keeps its original row id, so once sorted the ids give the display order.
        ' Only the field for the active column is filled.
        For i = 0 To NullsArr.Length - 1
            NullsArr(i) = New SortArr
            NullsArr(i).id = i
            Select Case ColSort
                Case 0
                    NullsArr(i).val_date = Connection_Ret(i)(1)
                    type = "DAT"
                Case 1
                    ' The client name is looked up once per row and stored back in column 4. Rows
                    ' with no matching user get an empty string, so later sorts skip the lookup.
                    If IsNothing(Connection_Ret(i)(4)) Then
                        Connection_Ret(i)(4) = ""

                        Dim IPAddrUser As User = FindUSRindexFromShortGUID(Connection_Ret(i)(0), 0, Nothing)
                        If Not IsNothing(IPAddrUser) Then
                            Connection_Ret(i)(4) = IPAddrUser.Autorize.Client
                        End If
                    End If

                    NullsArr(i).val_str = Connection_Ret(i)(4)
                    type = "STR"
                Case 2
                    NullsArr(i).val_int = Connection_Ret(i)(2)
                    type = "INT"
            End Select
        Next

        ' type stays empty when there are no rows or ColSort is outside 0 to 2, and then NullsArr
        ' keeps query order.
        Select Case type
            Case "STR"
                Array.Sort(NullsArr, Function(a, b) String.Compare(a.val_str, b.val_str))
            Case "INT"
                Array.Sort(NullsArr, Function(a, b) Decimal.Compare(a.val_int, b.val_int))
            Case "DAT"
                Array.Sort(NullsArr, Function(a, b) CompareDate(a.val_date, b.val_date))
        End Select

        ReDim ConnectionIndixes(NullsArr.Length - 1)

        ' Sorting is always ascending, and a positive direction copies it back to front. With
        ' sorted ids 5,2,8 the index array becomes 8,2,5, so the largest value shows first.
        If DirectionSort > 0 Then
            For i = ConnectionIndixes.Length - 1 To 0 Step -1
                ConnectionIndixes(ConnectionIndixes.Length - i - 1) = NullsArr(i).id
            Next
        Else
            For i = 0 To ConnectionIndixes.Length - 1
                ConnectionIndixes(i) = NullsArr(i).id
            Next
        End If
    End Sub

    ''' <summary>
    ''' Disables the form while Locked is set. Sizes UsrList2 to one row for the all-clients entry,
    ''' otherwise to one row per linked user.
    ''' </summary>
    Private Sub IPLog_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        Me.Enabled = Not Locked
        UsrList2.VirtualListSize = If(AllClients.Checked, 1, LinkedUsers.Count)
    End Sub

    Private Sub IPLog_Load(sender As Object, e As EventArgs) Handles Me.Load
        RemoveTimer.Interval = 25 'с этим таймером скорость флага будет составлять 40 раз в секунду
        RemoveTimer.Enabled = True
    End Sub

    ''' <summary>
    ''' A double-click acts like Enter and passes the selected users to AddCashLocal.
    ''' </summary>
    Private Sub UsrList2_DoubleClick(sender As Object, e As EventArgs) Handles UsrList2.DoubleClick
        ПополнитьБалансToolStripMenuItem_Click(Me, Nothing)
    End Sub

    ''' <summary>
    ''' The dropped strings are read as indices into UsersArray, and each is appended to
    ''' LinkedUsers. The caption is rebuilt and the log is queried again. If AllClients was checked
    ''' it is unchecked first, so the new query filters by the linked users.
    ''' </summary>
    Private Sub UsrList2_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles UsrList2.DragDrop
        On Error Resume Next
        Dim strarr() As String = CType(e.Data.GetData("System.String"),  _
           String())

        Dim linex As Integer = 0
        Dim lv As New List(Of System.Windows.Forms.ListViewItem)

        For Each x As String In strarr
            LinkedUsers.Add(UsersArray(CInt(x)))
        Next
        MakeCap()
        If AllClients.Checked Then
            AllClients.Checked = False
            ToolStripButton3_Click(Me, Nothing)
        Else
            ToolStripButton3_Click(Me, Nothing)
        End If

    End Sub
    ''' <summary>
    ''' Accepts only string-array payloads, the same format UsrList2_DragDrop parses.
    ''' </summary>
    Private Sub UsrList2_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles UsrList2.DragEnter
        If e.Data.GetDataPresent("System.String") Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub
    ''' <summary>
    ''' Delete removes the selected users from the report. Enter sends them to AddCashLocal. Space
    ''' opens them in EditUSR.
    ''' </summary>
    Private Sub UsrList2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles UsrList2.KeyDown
        If e.KeyCode = Keys.Delete Then УдалитьИзОтчётаToolStripMenuItem_Click(Me, Nothing)
        If e.KeyCode = Keys.Enter Then ПополнитьБалансToolStripMenuItem_Click(Me, Nothing)
        If e.KeyCode = Keys.Space Then РедактироватьToolStripMenuItem_Click(Me, Nothing)
    End Sub
    ''' <summary>
    ''' Records where the left button went down, so MouseMove can tell a drag from a click.
    ''' </summary>
    Private Sub UsrList2_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles UsrList2.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Left Then
            DragStartedX = e.X
            DragStartedY = e.Y
        End If
    End Sub
    Private Sub UsrList2_MouseHover(sender As Object, e As EventArgs) Handles UsrList2.MouseHover
        DragOverList = False
    End Sub
    Private Sub UsrList2_MouseLeave(sender As Object, e As EventArgs) Handles UsrList2.MouseLeave
        DragOverList = True
    End Sub
    ''' <summary>
    ''' A move of more than 10 pixels on either axis with the left button held counts as a drag.
    ''' Btn1Down is set so RemoveTimer_Tick can act on the release.
    ''' </summary>
    Private Sub UsrList2_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles UsrList2.MouseMove

        If e.Button = Windows.Forms.MouseButtons.Left AndAlso (Math.Abs(DragStartedX - e.X) > 10 Or Math.Abs(DragStartedY - e.Y) > 10) Then
            Btn1Down = True
            If UsrList2.SelectedIndices.Count > 0 Then
                ' The saved cursor guards against replacing the system cursor more than once per
                ' drag.
                If Not IsNothing(SavedCursor) Then Exit Sub
                Dim pasteCursor_handle As IntPtr = My.Resources.Resources.remove_cur2.GetHicon()
                SavedCursor = Icon.FromHandle(Cursors.Arrow.CopyHandle)
                ' Swaps in the removal cursor under id 32512, the same id the saved arrow copy is
                ' later restored to.
                SetSystemCursor(pasteCursor_handle, 32512)
            Else
                If Not IsNothing(SavedCursor) Then
                    SetSystemCursor(SavedCursor.Handle, 32512)
                    SavedCursor = Nothing
                End If
            End If
        Else
            ' No drag is under way, so any substituted cursor is put back.
            If Not IsNothing(SavedCursor) Then
                SetSystemCursor(SavedCursor.Handle, 32512)
                SavedCursor = Nothing
            End If
        End If

    End Sub
    ''' <summary>
    ''' In all-clients mode the single row is a fixed label with image 1 and no Tag. Otherwise each
    ''' row shows a linked user's client name with image 0 and carries the User in Tag, which the
    ''' remove, add-cash and edit handlers read.
    ''' </summary>
    Private Sub UsrList2_RetrieveVirtualItem(ByVal sender As Object, ByVal e As System.Windows.Forms.RetrieveVirtualItemEventArgs) Handles UsrList2.RetrieveVirtualItem
        Try
            e.Item = If(AllClients.Checked, _
                        New System.Windows.Forms.ListViewItem("Все клиенты", 1), _
                        New System.Windows.Forms.ListViewItem(LinkedUsers(e.ItemIndex).Autorize.Client, 0))
            e.Item.Tag = If(Not AllClients.Checked, LinkedUsers(e.ItemIndex), Nothing)
        Catch ex As Exception
            ' Any failure, such as an index past the end of LinkedUsers, falls back to the item
            ' from RetGoodItem.
            e.Item = RetGoodItem(UsrList2)
        End Try
    End Sub
    Private Sub UsrList2_RightToLeftChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles UsrList2.RightToLeftChanged

    End Sub
    Private Sub UsrList2_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UsrList2.SelectedIndexChanged

    End Sub

    ''' <summary>
    ''' Builds the caption from Strings(1089) plus either Strings(442) or the linked client names
    ''' joined by ", ". The trailing separator is cut by taking the length minus two.
    ''' </summary>
    Friend Sub MakeCap()
        On Error Resume Next
        Me.Text = Strings(1089) & " - "
        If AllClients.Checked Then
            Me.Text &= Strings(442)
        Else
            Dim strln As New StringBuilder
            For i = 0 To LinkedUsers.Count - 1
                strln.Append(LinkedUsers(i).Autorize.Client & ", ")
            Next
            Me.Text &= Mid(strln.ToString, 1, strln.ToString.Length - 2)
            ' Keeps the virtual size in step with LinkedUsers after adds and removals.
            UsrList2.VirtualListSize = LinkedUsers.Count
            IPLog_Activated(Me, Nothing)
        End If
    End Sub
    Private Sub AllClients_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles AllClients.CheckedChanged
        ' One row in all-clients mode, otherwise sized from LinkedUsers.Count, then the caption is
        ' rebuilt.
        UsrList2.VirtualListSize = If(AllClients.Checked, 1, If(LinkedUsers.Count - 1 >= 0, LinkedUsers.Count - 1, 0))
        UsrList2.Refresh()
        MakeCap()
    End Sub
    ''' <summary>
    ''' Runs the log query and refills ConnectionList. It disables its own button while working and
    ''' re-enables it when the query returns or the connection fails.
    ''' </summary>
    Private Sub ToolStripButton3_Click(sender As Object, e As EventArgs) Handles ToolStripButton3.Click
        On Error Resume Next
        ToolStripButton3.Enabled = False
        ' Jumps straight to the query when the kept connection is still connected. A missing or
        ' dropped connection is replaced first.
        If IsNothing(SQLObj) Then
        ElseIf Not (SQLObj.isConnected) Then
        Else
            GoTo cont1
        End If
        Me.Cursor = Cursors.WaitCursor
        SQLObj = GetNewSQLConnection(False, MyProgress)
        If Not (SQLObj.isConnected) Then
            ToolStripButton3.Enabled = True
            Me.Cursor = Cursors.Default
            MsgBox(Strings(770), MsgBoxStyle.Exclamation) : Exit Sub
        End If
cont1:
        If Not SQLObj.isConnected Then Exit Sub
        ' Default range when the text boxes hold no date. At 14:37 it runs from yesterday 14:00 to
        ' today 14:38.
        Dim SecondPeriod As Date = Today.AddHours(Now.Hour).AddDays(-1)
        If IsDate(DataText1.Text) Then SecondPeriod = CType(DataText1.Text, Date)
        Dim FirstPeriodPeriod As Date = Today.AddHours(Now.Hour).AddMinutes(Now.Minute + 1)
        If IsDate(DataText2.Text) Then FirstPeriodPeriod = CType(DataText2.Text, Date)


        ' Swaps the ends so the BETWEEN clause always goes from the earlier time to the later.
        If SecondPeriod > FirstPeriodPeriod Then
            Dim Dtemp As Date = SecondPeriod
            SecondPeriod = FirstPeriodPeriod
            FirstPeriodPeriod = Dtemp
        End If
        Dim DateString As String = SecondPeriod.ToString("yyyy-MM-dd HH:mm")
        Dim DateString2 As String = FirstPeriodPeriod.ToString("yyyy-MM-dd HH:mm")

        Dim SearchStr As New System.Text.StringBuilder
        ' Builds a filter such as "( `user_name` = g1 or `user_name` = g2) and ". With no linked
        ' users it becomes "(0) and ", which matches no rows.
        If Not AllClients.Checked Then
            SearchStr.Append("(")
            Dim First As Boolean = False
            For j = 0 To LinkedUsers.Count - 1
                SearchStr.Append((If(First = True, " or ", "")) & " `user_name` = " & LinkedUsers(j).Autorize.ShortGUID) : First = True
            Next
            If Not First Then SearchStr.Append("0")
            SearchStr.Append(") and ")

        End If
        SQLObj.AddFreeColumn = True
        ConnectionList.BeginUpdate()
        ToolStripButton3.Enabled = False
        ' WaitBGsql runs the query through SQL_BG with this form and MyProgress, and the rows come
        ' back as object arrays.
        Connection_Ret = WaitBGsql(New SQL_BG(SQLObj, String.Format("SELECT * FROM `onoffline` WHERE {0} `actiontime` BETWEEN '{1}' and '{2}';", SearchStr.ToString, DateString, DateString2)), False, Me, MyProgress)
        ToolStripButton3.Enabled = True
        ' The virtual size must be set before FillList, which sizes its arrays from it. A Nothing
        ' result gives an empty list.
        ConnectionList.VirtualListSize = If(IsNothing(Connection_Ret), 0, Connection_Ret.Count)
        FillList()
        ConnectionList.EndUpdate()

        MyProgress.Text = ""
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Does nothing in all-clients mode, since that single row has no User in its Tag. Otherwise
    ''' each selected row's Tag is removed from LinkedUsers, the selection is cleared and the log is
    ''' queried again.
    ''' </summary>
    Private Sub УдалитьИзОтчётаToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles УдалитьИзОтчётаToolStripMenuItem.Click
        If AllClients.Checked Then Exit Sub
        If UsrList2.SelectedIndices.Count > 0 Then
            UsrList2.BeginUpdate()

            For i As Integer = UsrList2.SelectedIndices.Count - 1 To 0 Step -1
                LinkedUsers.Remove(CType(UsrList2.Items(UsrList2.SelectedIndices(i)).Tag, User))
            Next
            MakeCap()

            UsrList2.EndUpdate()
            UsrList2.SelectedIndices.Clear()

            ToolStripButton3_Click(Me, Nothing)
        End If
    End Sub
    ''' <summary>
    ''' Converts selected UsrList2 rows into UsersArray indices through their Tag and passes them to
    ''' MainFRM.AddCashLocal. It then pumps messages for roughly a second, 101 passes of 10 ms,
    ''' before querying again.
    ''' </summary>
    Private Sub ПополнитьБалансToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ПополнитьБалансToolStripMenuItem.Click
        Try
            If AllClients.Checked Then Exit Sub
            Dim ar(UsrList2.SelectedIndices.Count - 1) As Integer
            UsrList2.SelectedIndices.CopyTo(ar, 0)
            For i = 0 To ar.Length - 1
                ar(i) = UsersArray.IndexOf(CType(UsrList2.Items(ar(i)).Tag, User))
            Next
            MainFRM.AddCashLocal(ar)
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
    ''' Maps the selected rows to UsersArray indices the same way and opens them in MainFRM.EditUSR.
    ''' This handler has no all-clients check.
    ''' </summary>
    Private Sub РедактироватьToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles РедактироватьToolStripMenuItem.Click
        Try
            Dim ar(UsrList2.SelectedIndices.Count - 1) As Integer
            UsrList2.SelectedIndices.CopyTo(ar, 0)
            For i = 0 To ar.Length - 1
                ar(i) = UsersArray.IndexOf(CType(UsrList2.Items(ar(i)).Tag, User))
            Next
            MainFRM.EditUSR(ar, True, True)

        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub

    ''' <summary>
    ''' The first query runs once the form is shown, after both lists are double-buffered.
    ''' </summary>
    Private Sub IPLog_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        On Error Resume Next
        EnableDoubleBuffer(ConnectionList)
        EnableDoubleBuffer(UsrList2)
        ToolStripButton3_Click(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Sets the sort column and flips the direction. Because the direction is shared, the first
    ''' click on a new column also reverses it.
    ''' </summary>
    Private Sub ConnectionList_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles ConnectionList.ColumnClick
        On Error Resume Next
        EnableDoubleBuffer(ConnectionList)
        ColSort = e.Column
        DirectionSort = -DirectionSort
        ConnectionList.BeginUpdate()
        FillList()
        ConnectionList.EndUpdate()

        ConnectionList.Refresh()
    End Sub

    ''' <summary>
    ''' Dropping users on the log list adds them just as a drop on UsrList2 does.
    ''' </summary>
    Private Sub ConnectionList_DragDrop(sender As Object, e As DragEventArgs) Handles ConnectionList.DragDrop
        UsrList2_DragDrop(sender, e)
    End Sub
    Private Sub ConnectionList_DragEnter(sender As Object, e As DragEventArgs) Handles ConnectionList.DragEnter
        UsrList2_DragEnter(sender, e)
    End Sub
    ''' <summary>
    ''' Reads the Connection_Ret row at ConnectionIndixes(e.ItemIndex), so rows show in the sorted
    ''' order.
    ''' </summary>
    Private Sub IPList_RetrieveVirtualItem(ByVal sender As Object, ByVal e As System.Windows.Forms.RetrieveVirtualItemEventArgs) Handles ConnectionList.RetrieveVirtualItem
        Try
            Dim tempind As Integer = ConnectionIndixes(e.ItemIndex)
            Dim li As New System.Windows.Forms.ListViewItem(CType(Connection_Ret(tempind)(1), Date).ToString("dd.MM.yyyy HH:mm"))
            Dim tempuser As String = ""

            ' The client name is resolved from the short GUID in column 0 and cached in column 4
            ' for later sorting by name.
            Dim IPAddrUser As User = FindUSRindexFromShortGUID(Connection_Ret(tempind)(0), 0, Nothing)
            If Not IsNothing(IPAddrUser) Then
                tempuser = IPAddrUser.Autorize.Client
                Connection_Ret(tempind)(4) = IPAddrUser.Autorize.Client
            End If

            ' Status value 1 selects image 3 and text Strings(422). Any other value gives image 2
            ' and Strings(423).
            li.ImageIndex = If(Connection_Ret(tempind)(2) = 1, 3, 2)
            li.SubItems.AddRange(New System.Windows.Forms.ListViewItem.ListViewSubItem() {New System.Windows.Forms.ListViewItem.ListViewSubItem(li, tempuser), _
                                                                                         New System.Windows.Forms.ListViewItem.ListViewSubItem(li, If(Connection_Ret(tempind)(2) = "1", Strings(422), Strings(423)))})
            e.Item = li
        Catch ex As Exception
            e.Item = RetGoodItem(ConnectionList)
        End Try
    End Sub
    Private Sub IPList_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ConnectionList.SelectedIndexChanged
    End Sub

    ''' <summary>
    ''' Opens the calendar at the current start date, or at today if the text is not a date. The
    ''' chosen day becomes the start, and the log is queried again even when the dialog is
    ''' cancelled.
    ''' </summary>
    Private Sub ToolStripButton1_Click(sender As Object, e As EventArgs) Handles ToolStripButton1.Click
        On Error Resume Next
        If IsDate(DataText1.Text) Then
            CelendarForm.MonthCalendar1.SetDate(CType(DataText1.Text, Date))
        Else
            CelendarForm.MonthCalendar1.SetDate(Today)
        End If
        If CelendarForm.ShowDialog() = DialogResult.OK Then
            DataText1.Text = CelendarForm.MonthCalendar1.SelectionRange.Start
        End If
        ToolStripButton3_Click(Me, Nothing)
    End Sub
    ''' <summary>
    ''' Same as the start-date picker but sets the end of the range.
    ''' </summary>
    Private Sub ToolStripButton2_Click(sender As Object, e As EventArgs) Handles ToolStripButton2.Click
        If IsDate(DataText2.Text) Then
            CelendarForm.MonthCalendar1.SetDate(CType(DataText2.Text, Date))
        Else
            CelendarForm.MonthCalendar1.SetDate(Today)
        End If
        If CelendarForm.ShowDialog() = DialogResult.OK Then
            DataText2.Text = CelendarForm.MonthCalendar1.SelectionRange.Start
        End If
        ToolStripButton3_Click(Me, Nothing)
    End Sub
    ''' <summary>
    ''' The range runs from the start of the current hour to the start of the next one.
    ''' </summary>
    Private Sub ЗаЧасToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ЗаЧасToolStripMenuItem.Click
        DataText1.Text = Today.AddHours(Now.Hour).ToString("dd.MM.yyyy HH:mm")
        DataText2.Text = Today.AddHours(Now.Hour + 1).ToString("dd.MM.yyyy HH:mm")
        ToolStripButton3_Click(Me, Nothing)
    End Sub

    ''' <summary>
    ''' The range runs from midnight today to midnight tomorrow.
    ''' </summary>
    Private Sub ЗаСуткиToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ЗаСуткиToolStripMenuItem.Click
        DataText1.Text = Today
        DataText2.Text = Today.AddDays(1)
        ToolStripButton3_Click(Me, Nothing)
    End Sub
    Private Sub ЗаМесяцToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ЗаМесяцToolStripMenuItem.Click
        ' Subtracting Day-1 days gives the first of this month. The end is the first of next
        ' month.
        DataText1.Text = Today.AddDays(0 - Today.Day + 1)
        DataText2.Text = Today.AddDays(0 - Today.Day + 1).AddMonths(1)
        ToolStripButton3_Click(Me, Nothing)
    End Sub
    Private Sub ЗаГодToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ЗаГодToolStripMenuItem.Click
        ' The start is the first of January this year. The end goes to the first of next month,
        ' then adds 12-Month months. On the 15th of May that is the first of June plus 7 months,
        ' which is the first of January next year.
        DataText1.Text = Today.AddMonths(0 - Today.Month + 1).AddDays(0 - Today.Day + 1)
        DataText2.Text = Today.AddDays(DateTime.DaysInMonth(Today.Year, Today.Month) - Today.Day + 1).AddMonths(12 - Today.Month)
        ToolStripButton3_Click(Me, Nothing)
    End Sub
    Private Sub ЗаПрошлыйГодToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ЗаПрошлыйГодToolStripMenuItem.Click
        ' Same calculation as the current-year preset, shifted back one year.
        DataText1.Text = Today.AddMonths(0 - Today.Month + 1).AddDays(0 - Today.Day + 1).AddYears(-1)
        DataText2.Text = Today.AddDays(DateTime.DaysInMonth(Today.Year, Today.Month) - Today.Day + 1).AddMonths(12 - Today.Month).AddYears(-1)
        ToolStripButton3_Click(Me, Nothing)
    End Sub
    Private Sub ЗаВсёВремяToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ЗаВсёВремяToolStripMenuItem.Click
        ' The start is the first of January 2010. The end is the first of January two years after
        ' the current one.
        DataText1.Text = Today.AddMonths(0 - Today.Month + 1).AddDays(0 - Today.Day + 1).AddYears(2010 - Today.Year)
        DataText2.Text = Today.AddDays(DateTime.DaysInMonth(Today.Year, Today.Month) - Today.Day + 1).AddMonths(12 - Today.Month).AddYears(1)
        ToolStripButton3_Click(Me, Nothing)
    End Sub
    Private Sub SelectTimeInterval_ButtonClick(sender As Object, e As EventArgs) Handles SelectTimeInterval.ButtonClick
        SelectTimeInterval.ShowDropDown()
    End Sub

    ''' <summary>
    ''' Runs every 25 ms and acts once the left button is up after a drag. It resets the drag start.
    ''' If the pointer had left UsrList2 while users were selected, it restores the cursor and
    ''' removes those users.
    ''' </summary>
    Private Sub RemoveTimer_Tick(sender As Object, e As EventArgs) Handles RemoveTimer.Tick
        If Not NowMB1Presssed And Btn1Down Then
            DragStartedX = 9999 : DragStartedY = 9999 : Btn1Down = False
            If DragOverList And UsrList2.SelectedIndices.Count > 0 Then
                SetSystemCursor(SavedCursor.Handle, 32512)
                SavedCursor = Nothing
                УдалитьИзОтчётаToolStripMenuItem_Click(Me, Nothing)
            End If
            DragOverList = False
        End If
    End Sub
    ''' <summary>
    ''' Clicking the all-clients toggle queries the log again in the new mode.
    ''' </summary>
    Private Sub AllClients_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AllClients.Click
        ToolStripButton3_Click(Me, Nothing)
    End Sub
    Private Sub CButton_Click(sender As Object, e As EventArgs) Handles CButton.Click
        Close()
    End Sub
End Class
End Namespace
