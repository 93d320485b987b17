''' <summary>
''' The lists window's groups page in the remote console: add and edit open the group window
''' (AddUserGroup), whose OK sends the group to the server, which sends the groups back.
''' </summary>
Partial Class GRPForm

    Private Sub ToolStripButton15_Click(sender As Object, e As EventArgs) Handles ToolStripButton15.Click
        ShowGroup(Nothing)
    End Sub

    Private Sub ToolStripButton32_Click(sender As Object, e As EventArgs) Handles ToolStripButton32.Click, GroupsList.DoubleClick
        If GroupsList.SelectedIndices.Count > 0 Then ShowGroup(MyParams.Groups(GroupsLayoutList(GroupsList.SelectedIndices(0))))
    End Sub

    ''' <summary>
    ''' The group window on group G (Nothing: a new group).
    ''' </summary>
    Private Sub ShowGroup(G As Settings.GroupInfo)
        Using Frm As New AddUserGroup
            Frm.FillFromGroup(G)
            Frm.ShowDialog()
        End Using
        FillLists()
    End Sub

End Class
