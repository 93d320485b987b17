' The activity window's code, one copy for both consoles: the server program (003_ZentaLia)
' links these files, where the class stands in the ZentaLia namespace (Mikrotik).
#If Mikrotik Then
Namespace ZentaLia
#End If
Partial Friend Class Activity
    Inherits System.Windows.Forms.Form

#Region "Перемещение элементов"

    Private Sub ActivityList_DragEnter(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles ActivityList.DragEnter
        ' Only string payloads are accepted, as a copy; any other data gets DragDropEffects.None,
        ' so a drop on the list can only arrive with string data.
        If e.Data.GetDataPresent("System.String") Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    Private Sub ActivityList_DragDrop(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles ActivityList.DragDrop
        ' A drop on the list is handled by the same routine as a drop on ToolStrip3.
        ToolStrip3_DragDrop(sender, e)
    End Sub
#End Region

    Private Sub ActivityList_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles ActivityList.ColumnClick
        On Error Resume Next
        Dim tx As Boolean = False
        ' Clicking the sorted column again flips DirectionSort2's sign (1 becomes -1); a different
        ' column keeps the current direction.
        If ColSort2 = e.Column Then tx = True
        ColSort2 = e.Column
        If tx = True Then DirectionSort2 = -DirectionSort2
        ' The list is rebuilt with the new sort, and On Error Resume Next lets errors from the
        ' refill pass silently.
        FillList()
        EnableDoubleBuffer(ActivityList)
    End Sub

#Region "Reactions"
    Private Sub ActivityList_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ActivityList.KeyDown
        ' F5 runs ToolStripButton6's click handler with no event arguments.
        If e.KeyCode = Windows.Forms.Keys.F5 Then ToolStripButton6_Click(Me, Nothing)
        If e.KeyCode = Windows.Forms.Keys.Up Or e.KeyCode = Windows.Forms.Keys.Down Or e.KeyCode = Windows.Forms.Keys.Left Or e.KeyCode = Windows.Forms.Keys.Right Then MainFRM.ArrowPressed = True
        If e.KeyCode = Windows.Forms.Keys.ControlKey Then CtrlDown = True
    End Sub
#End Region

End Class
#If Mikrotik Then
End Namespace
#End If
