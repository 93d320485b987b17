Namespace ZentaLia
Public Class StatusesWindow
    ''' <summary>
    ''' SelectMode switches the window between picking and editing. When True, every entry of
    ''' MyParams.UsersStatuses is listed, the toolbar and context menu are disabled, and a single
    ''' click closes the form. When False, the first five entries are left out of the list and
    ''' cannot be edited or removed from it.
    ''' </summary>
    Friend SelectMode As Boolean = False
    Private Sub StatusesWindow_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' Row count uses the same offset as RetrieveVirtualItem. For example, 12 statuses outside
        ' select mode give 7 rows, and row 0 shows entry 5. Both places must change together or
        ' item retrieval reads past the end of the collection.
        StatusesList.VirtualListSize = MyParams.UsersStatuses.Count - If(SelectMode = False, 5, 0)
        ToolStrip3.Enabled = Not SelectMode
        StatusesContext.Enabled = Not SelectMode
        If SelectMode = True Then
            ' One-click activation only changes how the list reacts to clicks. The pick itself is
            ' made in StatusesList_MouseClick.
            StatusesList.Activation = ItemActivation.OneClick
        End If

        ' Locked is checked again on every activation, so the whole form is disabled whenever it
        ' is set.
        Me.Enabled = Not Locked
    End Sub

    Private Sub StatusesWindow_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' The selected row's Tag, which holds a status GUID, is copied to the form's Tag only on
        ' OK. The caller reads that Tag after ShowDialog. On Cancel or with no selection, Tag
        ' keeps whatever value it already had.
        If Me.DialogResult = DialogResult.OK Then
            If SelectMode = True AndAlso StatusesList.SelectedIndices.Count > 0 Then
                Dim a As ListViewItem = StatusesList.Items(StatusesList.SelectedIndices(0))
                Me.Tag = a.Tag
            End If

        End If
    End Sub

    Private Sub StatusesWindow_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub StatusesWindow_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown

        EnableDoubleBuffer(StatusesList)

    End Sub

    Private Sub StatusesList_DoubleClick(sender As Object, e As EventArgs) Handles StatusesList.DoubleClick
        ' Double-click goes to the edit handler, which returns at once in select mode.
        ToolStripMenuItem8_Click(Me, Nothing)
    End Sub

    Private Sub StatusesList_KeyDown(sender As Object, e As KeyEventArgs) Handles StatusesList.KeyDown
        ' Enter or Space opens the same edit dialog as a double-click.
        If e.KeyCode = Keys.Enter Or e.KeyCode = Keys.Space Then
            ToolStripMenuItem8_Click(Me, Nothing)
        End If
    End Sub

    Private Sub StatusesList_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles StatusesList.MouseClick
        Try
            If SelectMode = True Then
                If StatusesList.SelectedIndices.Count > 0 Then
                    ' Closing with OK raises FormClosing, which stores the chosen GUID in Tag.
                    Me.DialogResult = DialogResult.OK
                    Me.Close()

                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Private Sub StatusesList_RetrieveVirtualItem(ByVal sender As Object, ByVal e As System.Windows.Forms.RetrieveVirtualItemEventArgs) Handles StatusesList.RetrieveVirtualItem
        Try
            ' Each row is built from the status at the row index plus the offset. The GUID goes
            ' into Tag so that later lookups, such as FindStatus and the caller's, do not depend
            ' on the row's position.
            e.Item = New ListViewItem(MyParams.UsersStatuses(e.ItemIndex + If(SelectMode = False, 5, 0)).StatusName)
            e.Item.BackColor = Color.FromArgb(MyParams.UsersStatuses(e.ItemIndex + If(SelectMode = False, 5, 0)).StatusColor)
            e.Item.Tag = MyParams.UsersStatuses(e.ItemIndex + If(SelectMode = False, 5, 0)).GUID


        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
            e.Item = RetGoodItem(StatusesList)
        End Try

    End Sub

    Private Sub StatusesList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles StatusesList.SelectedIndexChanged

    End Sub


    Private Sub ToolStripMenuItem6_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripMenuItem6.Click
        Try

            If SelectMode = True Then Exit Sub
            Dim c As New AddStatus
            c.Tag = 0
            If c.ShowDialog = Windows.Forms.DialogResult.OK Then
                ' The new status is appended, so it appears as the last row once the size is
                ' recomputed.
                MyParams.UsersStatuses.Add(New Settings.UsersStatusesInfo(0, c.StatusName.Text, c.Button3.BackColor.ToArgb))
                StatusesList.VirtualListSize = MyParams.UsersStatuses.Count - If(SelectMode = False, 5, 0)
                StatusesList.Refresh()
                ' The resend flag is raised only when SVCc exists.
                If Not IsNothing(SVCc) Then SVCc.NeeedToResend_Statuses = True

            End If
            ' The dialog is disposed whether or not OK was chosen.
            c.Dispose()
            c = Nothing

        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Private Sub ToolStripMenuItem8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem8.Click
        Try
            If SelectMode = True Then Exit Sub
            If StatusesList.SelectedIndices.Count = 0 Then Exit Sub
            ' Only the first selected row is edited, even when several are selected.
            Dim a As ListViewItem = StatusesList.Items(StatusesList.SelectedIndices(0))

            Dim c As New AddStatus
            c.Tag = 1
            c.Text = Strings(1166)
            c.StatusName.Text = a.Text
            c.Button3.BackColor = a.BackColor
            If c.ShowDialog = Windows.Forms.DialogResult.OK Then

                ' The status is found by the GUID in the row's Tag, not by index. If no match is
                ' found, nothing is changed and no resend is flagged.
                Dim e1 As Settings.UsersStatusesInfo = FindStatus((a.Tag))
                If Not IsNothing(e1) Then
                    e1.StatusName = c.StatusName.Text
                    e1.StatusColor = c.Button3.BackColor.ToArgb

                    StatusesList.VirtualListSize = MyParams.UsersStatuses.Count - If(SelectMode = False, 5, 0)
                    StatusesList.Refresh()
                    If Not IsNothing(SVCc) Then SVCc.NeeedToResend_Statuses = True
                End If


            End If
            c.Dispose()
            c = Nothing

        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try

    End Sub

    Private Sub ToolStripMenuItem7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem7.Click
        Try
            If SelectMode = True Then Exit Sub
            If StatusesList.SelectedIndices.Count = 0 Then Exit Sub

            ' Selected indices are copied first because removing items changes the collection that
            ' SelectedIndices reflects.
            Dim c(StatusesList.SelectedIndices.Count - 1) As Integer
            StatusesList.SelectedIndices.CopyTo(c, 0)
            StatusesList.BeginUpdate()
            ' Removal runs from the last copied index back to the first. With rows 1 and 3
            ' selected and an offset of 5, entry 8 is removed before entry 6, so the earlier
            ' removal does not shift the later one.
            For i As Integer = c.Length - 1 To 0 Step -1
                MyParams.UsersStatuses.RemoveAt(c(i) + If(SelectMode = False, 5, 0))
            Next
            ' The size is recomputed while updates are suspended, so the list never asks for rows
            ' that were removed.
            StatusesList.VirtualListSize = MyParams.UsersStatuses.Count - If(SelectMode = False, 5, 0)
            StatusesList.EndUpdate()
            StatusesList.Refresh()
            If Not IsNothing(SVCc) Then SVCc.NeeedToResend_Statuses = True

        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try

    End Sub

    Private Sub ToolStripButton7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton7.Click
        ToolStripMenuItem6_Click(Me, Nothing)
    End Sub

    Private Sub ToolStripButton8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton8.Click
        ToolStripMenuItem8_Click(Me, Nothing)
    End Sub

    Private Sub ToolStripButton9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton9.Click
        ToolStripMenuItem7_Click(Me, Nothing)
    End Sub

    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        ' OK lets FormClosing hand the selection to the caller through Tag.
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Button2_Click(sender As System.Object, e As System.EventArgs) Handles Button2.Click
        ' On Cancel, FormClosing leaves Tag untouched.
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub
End Class
End Namespace
