Partial Friend Class MainForm
    ''' <summary>
    ''' The separator pass of the client-list menu for an item's sub-menu: a leading separator, one
    ''' that follows another visible separator and a trailing one are hidden; sub-menus likewise.
    ''' </summary>
    Private Sub CheckSeparators(Item As ToolStripMenuItem)
        Dim Count1 As Integer = 0, Pos1 As Integer = (-1), sP As ToolStripSeparator = Nothing
        For Each M As ToolStripItem In Item.DropDownItems
            If TypeOf M Is ToolStripSeparator AndAlso (Count1 = Pos1 Or Count1 = 0) Then M.Available = False
            If TypeOf M Is ToolStripMenuItem AndAlso M.Available Then CheckSeparators(M)
            If M.Available Then
                Count1 += 1
                If TypeOf M Is ToolStripSeparator Then Pos1 = Count1 : sP = M
            End If
        Next
        If Pos1 = Count1 AndAlso Not IsNothing(sP) Then sP.Available = False
    End Sub
End Class
