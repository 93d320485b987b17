' The client list (UsersList, a virtual list): which clients it shows (UsersIndixes, by the filter
' box and the filter panel's FilterData), the row of each, the selection count and the refresh.
Partial Class MainForm

    ''' <summary>
    ''' The filter box keeps the width of its resources (KeepResourceWidth).
    ''' </summary>
    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        KeepResourceWidth(Filter_777, GetType(MainForm))
    End Sub

    ''' <summary>
    ''' Typing in the filter box: the list is filtered again once a second passes with no key, as
    ''' the other windows' filter boxes do (RefTimer_Tick).
    ''' </summary>
    Private Sub Filter_777_TextChanged(sender As Object, e As EventArgs) Handles Filter_777.TextChanged
        FilterTime = Now
    End Sub

    ''' <summary>
    ''' The window's refresh: the headers are built once; the list is filled again a second after
    ''' FilterTime (the filter box; a new client list from the server sets it a minute back) or
    ''' when ForceRefillList is set (new clients in the state records), and FilterTime goes back to
    ''' Date.MaxValue; otherwise the rows are drawn again every second, so the state records the
    ''' server pushes show.
    ''' </summary>
    Private Sub RefTimer_Tick(sender As Object, e As EventArgs) Handles RefTimer.Tick
        Try
            If Not InitializedColumns Then ProcessColumns()
            If (Now - FilterTime).TotalMilliseconds > 1000 Or ForceRefillList Then
                FilterTime = Date.MaxValue
                ForceRefillList = False
                FillUsersList()
            ElseIf (Now - LastRefMainList).TotalMilliseconds > 1000 Then
                LastRefMainList = Now
                UsersList.Invalidate()
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds UsersIndixes, the UsersArray indexes of the clients the filter box and FilterData
    ''' accept (AcceptFilter), in UsersArray order, and sizes the list to them; S0 shows how many.
    ''' </summary>
    Friend Sub FillUsersList()
        Dim FilterArr As String() = GetFilterVarianArray(Filter_777.Text.ToUpper, False)
        Dim FilterByChk(FilterArr.Length - 1) As Boolean
        Dim Indexes As New List(Of Integer)
        SyncLock UsersArray
            For i = 0 To UsersArray.Count - 1
                If AcceptFilter(UsersArray(i), "", "", FilterArr, FilterByChk, FilterData, True) Then Indexes.Add(i)
            Next
        End SyncLock
        UsersIndixes = Indexes
        UsersList.VirtualListSize = Indexes.Count
        S0.Text = CStr(Indexes.Count)
        UsersList.Invalidate()
    End Sub

    ''' <summary>
    ''' The row of a client: one cell per header (its Tag is the column's ColumnID, GetSubitemText),
    ''' the icon and colour of its state (GetIconIndex), and its UsersArray index as the Tag the
    ''' menus read.
    ''' </summary>
    Private Sub UsersList_RetrieveVirtualItem(sender As Object, e As RetrieveVirtualItemEventArgs) Handles UsersList.RetrieveVirtualItem
        Try
            Dim i As Integer = UsersIndixes(e.ItemIndex)
            Dim U As User = UsersArray(i)
            Dim IDs(UsersList.Columns.Count - 1) As Long
            For c = 0 To IDs.Length - 1
                IDs(c) = CLng(UsersList.Columns(c).Tag)
            Next
            Dim Item As New ListViewItem(GetSubitemText(IDs, U, U.Billing.Tarif, False, False), -1) With {.Tag = i}
            GetIconIndex(U, Item)
            e.Item = Item
        Catch ex As Exception
            ' A virtual list needs an item for every index.
            e.Item = RetGoodItem(UsersList)
        End Try
    End Sub

    ''' <summary>
    ''' The status strip shows how many clients are selected.
    ''' </summary>
    Private Sub UsersList_SelectedIndexChanged(sender As Object, e As EventArgs) Handles UsersList.SelectedIndexChanged
        SelectedSum.Text = CStr(UsersList.SelectedIndices.Count)
    End Sub

End Class
