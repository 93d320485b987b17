''' <summary>
''' The lists window's page of client groups: the groups the server sent, with their client counts;
''' add and edit open the group window (AddUserGroup), whose OK sends the group to the server.
''' </summary>
Partial Class GRPForm

    Private Sub GroupsList_RetrieveVirtualItem(sender As Object, e As RetrieveVirtualItemEventArgs) Handles GroupsList.RetrieveVirtualItem
        Dim G As Settings.GroupInfo = MyParams.Groups(e.ItemIndex)
        e.Item = New ListViewItem(New String() {G.Name, CStr(G.UsersCount)}, 0) With {.Tag = e.ItemIndex}
        If UsrsList.Count = 1 AndAlso G.GUID = UsrsList(0).Billing.Group.GUID Then e.Item.Font = New Font(GroupsList.Font, FontStyle.Bold)
    End Sub

    Private Sub GroupsList_VisibleChanged(sender As Object, e As EventArgs) Handles GroupsList.VisibleChanged
        GroupsList.VirtualListSize = MyParams.Groups.Count
    End Sub

    Private Sub ToolStripButton15_Click(sender As Object, e As EventArgs) Handles ToolStripButton15.Click
        ShowGroup(Nothing)
    End Sub

    Private Sub ToolStripButton32_Click(sender As Object, e As EventArgs) Handles ToolStripButton32.Click, GroupsList.DoubleClick
        If GroupsList.SelectedIndices.Count > 0 Then ShowGroup(MyParams.Groups(GroupsList.SelectedIndices(0)))
    End Sub

    ''' <summary>
    ''' The group window on group G (Nothing: a new group).
    ''' </summary>
    Private Sub ShowGroup(G As Settings.GroupInfo)
        Using Frm As New AddUserGroup
            Frm.FillFromGroup(G)
            Frm.ShowDialog()
        End Using
        GroupsList.VirtualListSize = MyParams.Groups.Count
        GroupsList.Invalidate()
    End Sub

End Class
