' Dialog for reordering the ColumnsList entries by dragging one item onto another. The drag
' carries the first selected ListViewItem under the format name "ListViewItem". The drop puts a
' clone after the item under the cursor and removes the original, and OK or Cancel closes the
' dialog with a DialogResult.
Namespace ZentaLia
Public Class FilterConf


    Friend Sub FilterConf_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub FilterConf_Shown(sender As System.Object, e As System.EventArgs) Handles MyBase.Shown
        Try
            ' This runs after the list's handle exists, and any failure is swallowed so the dialog
            ' still opens.
            EnableDoubleBuffer(ColumnsList)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub ColumnsList_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles ColumnsList.DragDrop
        Dim iItem As ListViewItem
        Dim ClientPoint As Drawing.Rectangle
        Dim X As Single
        Dim Y As Single
        Try
            iItem = CType(e.Data.GetData("ListViewItem"), ListViewItem)
            ClientPoint = New Drawing.Rectangle
            ' GetWindowRect fills in the list's screen position, so subtracting it from the cursor
            ' gives a window-relative point; for example, a list at (200,150) with the cursor at
            ' (260,190) yields (60,40).
            GetWindowRect(ColumnsList.Handle, ClientPoint)
            X = Cursor.Position.X - ClientPoint.X
            Y = Cursor.Position.Y - ClientPoint.Y
            Dim hitItem As ListViewItem = ColumnsList.GetItemAt(X, Y)
            ' A drop on empty space below the last item finds no hit, so the list stays unchanged.
            If Not IsNothing(hitItem) Then
                ' The clone goes in before the original is removed. Dragging index 1 onto index 3
                ' inserts at 4, and the removal shifts it to 3. Dropping an item on itself leaves
                ' the order unchanged.
                CType(sender, ListView).Items.Insert(hitItem.Index + 1, iItem.Clone)
                iItem.Remove()
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Private Sub ColumnsList_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles ColumnsList.DragEnter
        If e.Data.GetDataPresent("ListViewItem") Then
            ' This must match the Copy effect allowed by DoDragDrop, or the drop is refused.
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    Private Sub ColumnsList_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles ColumnsList.ItemDrag
        If sender.SelectedIndices.Count = 0 Then
            Exit Sub
        End If
        ' The first selected item is dragged, not e.Item.
        Dim iItem As ListViewItem = sender.items(sender.SelectedIndices(0))
        sender.DoDragDrop(New DataObject("ListViewItem", iItem), DragDropEffects.Copy)
    End Sub

    Private Sub ColumnsList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ColumnsList.SelectedIndexChanged

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
End Class
End Namespace
