' Shows the removed clients in a virtual list that can be sorted, and lets the user restore them
' or delete them for good. FillList builds UserIndixes, which maps each display row to an index in
' MyParams.RemovedUsers, and RetrieveVirtualItem reads that map to build each row on demand. It
' stores the real index in the row's Tag, and both the restore and delete handlers read it from
' there. After either action changes RemovedUsers, FillList must run again so the map and the list
' size match the shortened collection.
Namespace ZentaLia
Friend Class RemovedClients
    ''' <summary>
    ''' Index of the column the list is sorted by; 0 to 4 pick a field in FillList, and any other
    ''' value leaves the list in collection order.
    ''' </summary>
    Private ColSort As Integer = 0
    ''' <summary>
    ''' Sort direction as a sign: each column click negates it, so the first click turns the
    ''' starting 1 into -1, which gives ascending order.
    ''' </summary>
    Private DirectionSort As Integer = 1
    ''' <summary>
    ''' Maps a display row to its index in MyParams.RemovedUsers; it is rebuilt by every FillList
    ''' call.
    ''' </summary>
    Private UserIndixes() As Integer
    ''' <summary>
    ''' Set on Control key-down and cleared on key-up, so KeyUp can detect Ctrl+A.
    ''' </summary>
    Private CtrlDown As Boolean
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' The list is refilled on every activation so that changes made in other windows show up. The
    ''' form is disabled while Locked is set.
    ''' </summary>
    Private Sub RemovedClients_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        On Error Resume Next
        EnableDoubleBuffer(UsersList)
        FillList()
        UsersList.VirtualListSize = MyParams.RemovedUsers.Count
        Me.Enabled = Not Locked
    End Sub

    Private Sub RemovedClients_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error Resume Next
    End Sub

    Private Sub UsersList_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles UsersList.ColumnClick
        On Error Resume Next
        EnableDoubleBuffer(UsersList)
        ' Clicking any column, including the one already sorted, flips the direction.
        ColSort = e.Column
        DirectionSort = -DirectionSort
        UsersList.BeginUpdate()
        Me.FillList()
        UsersList.EndUpdate()
        UsersList.Refresh()
    End Sub

    ''' <summary>
    ''' Builds SortArr with one entry per removed user, keeping its original index in id and the key
    ''' from the chosen column. It sorts by that key and then writes the ids into UserIndixes in the
    ''' chosen direction. With no removed users, both arrays are declared as (0 To -1), which makes
    ''' them empty.
    ''' </summary>
    Sub FillList()
        On Error Resume Next
        UsersList.VirtualListSize = MyParams.RemovedUsers.Count
        ReDim UserIndixes(0 To MyParams.RemovedUsers.Count - 1)
        For i = 0 To MyParams.RemovedUsers.Count - 1
            UserIndixes(MyParams.RemovedUsers.Count - i - 1) = i
        Next
        Dim SortArr(0 To MyParams.RemovedUsers.Count - 1) As SortArr
        Dim TypeArr As String = ""
        For i = 0 To SortArr.Length - 1
            SortArr(i) = New SortArr
            SortArr(i).id = i
            ' Only one value field is filled per entry, so TypeArr decides which comparer reads
            ' it. For columns outside 0 to 4, TypeArr stays empty and nothing is sorted.
            Select Case ColSort
                Case 0
                    SortArr(i).val_str = MyParams.RemovedUsers(i).Autorize.Client
                    TypeArr = "STR"
                Case 1
                    SortArr(i).val_str = MyParams.RemovedUsers(i).Billing.Tarif.Name
                    TypeArr = "STR"
                Case 2
                    SortArr(i).val_str = MyParams.RemovedUsers(i).Billing.Group.Name
                    TypeArr = "STR"
                Case 3
                    SortArr(i).val_int = MyParams.RemovedUsers(i).Billing.Money
                    TypeArr = "INT"
                Case 4
                    SortArr(i).val_date = MyParams.RemovedUsers(i).Billing.RemovedDate
                    TypeArr = "DAT"
            End Select
        Next
        Select Case TypeArr
            Case "STR"
                Array.Sort(Of SortArr)(SortArr, Function(x, y) String.Compare(x.val_str, y.val_str))
            Case "INT"
                Array.Sort(Of SortArr)(SortArr, Function(x, y) Decimal.Compare(x.val_int, y.val_int))
            Case "DAT"
                Array.Sort(Of SortArr)(SortArr, Function(x, y) CompareDate(x.val_date, y.val_date))
        End Select
        ' This replaces the array filled above, so only the sorted ids end up in use.
        ReDim UserIndixes(0 To SortArr.Length - 1)
        ' Positive means descending: if the sorted ids are [2,0,1], the loop writes UserIndixes =
        ' [1,0,2]; otherwise it keeps [2,0,1].
        If DirectionSort > 0 Then
            For i = UserIndixes.Length - 1 To 0 Step -1
                UserIndixes(UserIndixes.Length - i - 1) = SortArr(i).id
            Next
        Else
            For i = 0 To UserIndixes.Length - 1
                UserIndixes(i) = SortArr(i).id
            Next
        End If
    End Sub

    Private Sub UsersList_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles UsersList.DoubleClick

        ВосстановитьКлиентаToolStripMenuItem_Click(Me, Nothing)
    End Sub

    Private Sub UsersList_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles UsersList.KeyDown
        If e.KeyCode = Keys.Enter Then
            ВосстановитьКлиентаToolStripMenuItem_Click(Me, Nothing)
            Exit Sub
        End If
        If e.KeyCode = Keys.ControlKey Then
            CtrlDown = True
        End If
    End Sub

    Private Sub UsersList_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles UsersList.KeyUp
        ' Key-up of A while Control is still held selects every row.
        If e.KeyCode = Keys.A And CtrlDown Then
            Const LVIS_SELECTED As Integer = 2
            Const LVM_SETITEMSTATE As Integer = &H102B
            UsersList.BeginUpdate()
            Dim nLPVITEM As New Core.LVITEM
            nLPVITEM.stateMask = LVIS_SELECTED
            nLPVITEM.state = LVIS_SELECTED
            ' Sending LVM_SETITEMSTATE with item index -1 applies the state to all items, so a
            ' virtual list does not have to select rows one by one.
            SendMessageLVI(UsersList.Handle.ToInt32, LVM_SETITEMSTATE, -1, nLPVITEM)
            UsersList.EndUpdate()
        End If
        If e.KeyCode = Keys.ControlKey Then
            CtrlDown = False
        End If
    End Sub

    Private Sub UsersList_RetrieveVirtualItem(ByVal sender As Object, ByVal e As System.Windows.Forms.RetrieveVirtualItemEventArgs) Handles UsersList.RetrieveVirtualItem
        Try
            ' The row's real collection index is put in Tag, and the restore and delete handlers
            ' use it instead of the display position.
            Dim i As Integer = UserIndixes(e.ItemIndex)
            Dim litem As New ListViewItem(MyParams.RemovedUsers(i).Autorize.Client, 0)
            litem.Tag = i
            litem.SubItems.AddRange(New ListViewItem.ListViewSubItem() {New ListViewItem.ListViewSubItem(litem, MyParams.RemovedUsers(i).Billing.Tarif.Name), _
                                                                     New ListViewItem.ListViewSubItem(litem, MyParams.RemovedUsers(i).Billing.Group.Name), _
                                                                     New ListViewItem.ListViewSubItem(litem, Math.Round(CDbl(MyParams.RemovedUsers(i).Billing.Money), 2, MidpointRounding.AwayFromZero).ToString), _
                                                                     New ListViewItem.ListViewSubItem(litem, CStr(MyParams.RemovedUsers(i).Billing.RemovedDate))})
            e.Item = litem
        Catch ex As Exception
            ' If building the row fails for any reason, such as a stale index, a substitute item
            ' is returned so the virtual list still gets an item.
            e.Item = RetGoodItem(UsersList)
        End Try
    End Sub

    Private Sub UsersList_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UsersList.SelectedIndexChanged

    End Sub

    Private Sub RemovedClients_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' The currency name is added to the money column's header each time the form is shown.
        UsersList.Columns(3).Text &= ", " & MyParams.CurrencyName
    End Sub

    Private Sub ВосстановитьКлиентаToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ВосстановитьКлиентаToolStripMenuItem.Click
        On Error Resume Next
        ' Nothing happens unless at least one row is selected.
        If UsersList.SelectedIndices.Count < 1 Then
            Exit Sub
        End If
        If MsgBox(Strings(1087), MsgBoxStyle.OkCancel) = MsgBoxResult.Ok Then
            Dim ind(0 To UsersList.SelectedIndices.Count - 1) As Integer
            UsersList.SelectedIndices.CopyTo(ind, 0)
            Dim incLimit As Boolean = False
            ' The whole batch is refused if it could reach the limit. For example, with a limit of
            ' 100, 98 active users and 2 selected, the check 100 <= 100 stops the restore.
            If MyParams.Activation.USR_LIM <= UsersArray.Count + ind.Length Then
                MsgBox(Strings(99) & " " & MyParams.Activation.USR_LIM & " " & Strings(100), MsgBoxStyle.Information)
                Exit Sub
            End If
            UsersList.BeginUpdate()
            Dim usersDeleted As New List(Of Integer)
            For Each i In ind
                Dim FindedClient As User = Nothing
                Dim FindedClient2 As User = Nothing
                Dim nLVI As ListViewItem = UsersList.Items(i)
                ' A client is skipped if an active user already matches it, first by login and
                ' then by client name. Skipped clients stay in the removed list and set incLimit,
                ' which brings up the warning at the end.
                FindedClient = FindUSRindex2(MyParams.RemovedUsers(nLVI.Tag).Autorize.Login, Nothing, False, 0, -1)
                If IsNothing(FindedClient) Then
                    FindedClient2 = FindUSRindex(MyParams.RemovedUsers(nLVI.Tag).Autorize.Client, False, -1, False)
                End If
                If Not IsNothing(FindedClient) Or Not IsNothing(FindedClient2) Then
                    incLimit = True
                Else
                    ' Date.MaxValue marks the client as no longer removed, and the fee timestamp
                    ' is set to the moment of restoring.
                    MyParams.RemovedUsers(nLVI.Tag).Billing.RemovedDate = Date.MaxValue
                    MyParams.RemovedUsers(nLVI.Tag).Billing.LastProcessSubscriptionFee = Now()
                    AddSMSServiceForClient(MyParams.RemovedUsers(nLVI.Tag))
                    UsersArray.Add(MyParams.RemovedUsers(nLVI.Tag))
                    usersDeleted.Add(nLVI.Tag)
                End If
            Next
#If Not Mikrotik Then
            ' The remote console restores them on the server too (RESTORE_REMOVED_USER).
            If usersDeleted.Count > 0 Then SVC_Connector.CMD_Stack.Add(String.Join(ChrW(1), {"RESTORE_REMOVED_USER"}.Concat(usersDeleted.Select(Function(i) CStr(MyParams.RemovedUsers(i).Autorize.ShortGUID)))))
#End If
            ' Indices are removed from highest to lowest so earlier removals don't shift the ones
            ' still to come. For example, [5,2] is sorted to [2,5], and 5 is removed before 2. The
            ' command above reads RemovedUsers by these indices, so it must be built before this
            ' step.
            usersDeleted.Sort()
            For i As Integer = usersDeleted.Count - 1 To 0 Step -1
                MyParams.RemovedUsers.RemoveAt(usersDeleted(i))
            Next
            FillList()
            UsersList.EndUpdate()
            ' The main window lists them again.
            If Not IsNothing(MainFRM) Then MainFRM.RefreshList()
            If incLimit Then
                MsgBox(Strings(1088), MsgBoxStyle.Exclamation)
            End If
        End If
    End Sub

    Private Sub УдалитьОкончательноToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles УдалитьОкончательноToolStripMenuItem.Click
        On Error Resume Next
        If UsersList.SelectedIndices.Count < 1 Then
            Exit Sub
        End If
        If MsgBox(Strings(236), MsgBoxStyle.OkCancel) = MsgBoxResult.Ok Then
            ' Each selected row's ShortGUID is collected first, and removal later goes by
            ' ShortGUID lookup rather than by index, so the shrinking collection does not shift
            ' the targets.
            Dim ind(0 To UsersList.SelectedIndices.Count - 1) As Integer
            UsersList.SelectedIndices.CopyTo(ind, 0)
            UsersList.BeginUpdate()
            Dim userForDelete As New List(Of Long)
            Dim builderMessLog As New Text.StringBuilder
            For Each i As Integer In ind
                Dim nLVI As ListViewItem = UsersList.Items(i)
                AddArgsToString(builderMessLog, CStr(MyParams.RemovedUsers(nLVI.Tag).Autorize.ShortGUID))
                userForDelete.Add(MyParams.RemovedUsers(nLVI.Tag).Autorize.ShortGUID)
            Next
            For i As Integer = userForDelete.Count - 1 To 0 Step -1
                ' A database delete is queued for each client along with its removal from memory.
                ' If a client is not found by ShortGUID, only the SQL is queued.
                AddToSQLStack("DELETE from `users_list` WHERE `shortguid`=" & userForDelete(i) & ";", True)
                Dim client As User = FindRemovedUSRindexFromShortGUID(userForDelete(i))
                If Not IsNothing(client) Then
                    MyParams.RemovedUsers.Remove(client)
                End If
            Next
            ' The list is refilled so UserIndixes and the list size match the shortened
            ' collection.
            FillList()
            UsersList.EndUpdate()

        End If
    End Sub


End Class
End Namespace
