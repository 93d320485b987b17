Partial Friend Class MainForm
    ''' <summary>
    ''' The separator pass of the client-list menu, for the menu itself and each sub-menu.
    ''' </summary>
    Private Sub CheckSeparators(Items As ToolStripItemCollection)
        Dim Count1 As Integer = 0, Pos1 As Integer = (-1), sP As ToolStripSeparator = Nothing
        For Each M As ToolStripItem In Items
            If TypeOf M Is ToolStripSeparator Then
                If Count1 = Pos1 Or Count1 = 0 Then M.Available = False
            End If
            If TypeOf M Is ToolStripMenuItem And M.Available Then
                CheckSeparators(CType(M, ToolStripMenuItem).DropDownItems)
            End If
            If M.Available Then
                Count1 += 1
                If TypeOf M Is ToolStripSeparator Then Pos1 = Count1 : sP = M
            End If
        Next
        ' If the last visible item is a separator, it is hidden too. sP is never Nothing
        ' here, because Pos1 equals Count1 only after a visible separator has been
        ' recorded.
        If Pos1 = Count1 Then sP.Available = False
    End Sub
End Class
