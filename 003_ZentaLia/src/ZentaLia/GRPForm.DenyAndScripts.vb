Namespace ZentaLia
Partial Friend Class GRPForm
    Inherits System.Windows.Forms.Form

    Private Sub DenyList_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles DenyList.ColumnClick
        ' This only sets the flag; sorting and redraw are not done here.
        NeedDoubleBuffer = True
    End Sub
    Private Sub DenyList_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles DenyList.DoubleClick
        EditDenyList()
    End Sub
    Private Sub DenyList_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles DenyList.DragDrop
        On Error Resume Next
        Dim str() As String = e.Data.GetData("System.String")
        Dim rect As New Rectangle
        ' GetWindowRect returns screen coordinates, so the cursor minus the window's corner gives
        ' a point inside the list. The window border is not subtracted.
        GetWindowRect(DenyList.Handle, rect)
        Dim l As Single = Cursor.Position.X - rect.X
        Dim t As Single = Cursor.Position.Y - rect.Y
        Dim item As ListViewItem = DenyList.GetItemAt(l, t)
        If IsNothing(item) = False Then
            Dim selitem As Integer = DenyList.SelectedIndices(0)
            Dim shag As Integer = 0
            ' The step is measured from the first selected index. Dragging from index 5 onto item
            ' 2 gives -3. Dropping outside any item moves nothing.
            shag = item.Index - selitem
            MoveDeny(shag)
        End If
    End Sub
    Private Sub DenyList_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles DenyList.DragEnter
        If e.Data.GetDataPresent("System.String") Then e.Effect = DragDropEffects.Copy Else e.Effect = DragDropEffects.None
    End Sub
    Private Sub DenyList_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles DenyList.ItemDrag
        ' создаем строку для перетаскивания
        On Error Resume Next
        Dim data As String = ""
        Dim strarr(DenyList.SelectedIndices.Count - 1) As String
        Dim x As Integer = 0
        Dim str(DenyList.SelectedIndices.Count - 1) As Integer
        DenyList.SelectedIndices.CopyTo(str, 0)
        Dim id As Integer
        For Each id In str
            ' The payload is the Tag of each selected item (the rule GUID), in SelectedIndices
            ' order. DragEnter accepts only this string format.
            strarr(x) = DenyList.Items(id).Tag
            x += 1
        Next
        sender.DoDragDrop(New DataObject("System.String", strarr), DragDropEffects.Copy)
    End Sub
    Private Sub ToolStripMenuItem11_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem11.Click
        EditDenyList()
    End Sub
    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel2.LinkClicked, LinkLabel1.LinkClicked
        On Error Resume Next
        ' The label's own text is passed to cmd's start command with a hidden window, so it opens
        ' with whatever handler the system has for it.
        Shell(Environ("SystemRoot") & "\System32\cmd.exe /C Start " & sender.text, AppWinStyle.Hide)
    End Sub
    Private Sub ToolStripButton14_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub
    Private Sub ToolStripButton15_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub
    Private Sub ToolStripMenuItem12_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem12.Click
        AddNewScript()
    End Sub
    Private Sub ToolStripMenuItem13_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem13.Click
        RemoveScripts()
    End Sub
    Private Sub ToolStripMenuItem14_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem14.Click
        EditScript()
    End Sub
    Private Sub ScriptsList_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles ScriptsList.ColumnClick
        NeedDoubleBuffer = True
    End Sub
    Private Sub ScriptsList_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ScriptsList.DoubleClick
        ToolStripMenuItem14_Click(Me, Nothing)
    End Sub
    Private Sub ScriptsList_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles ScriptsList.DragDrop
        On Error Resume Next
        Dim str() As String = e.Data.GetData("System.String")
        Dim rect As New Rectangle
        GetWindowRect(ScriptsList.Handle, rect)
        Dim l As Single = Cursor.Position.X - rect.X
        Dim t As Single = Cursor.Position.Y - rect.Y
        Dim item As ListViewItem = ScriptsList.GetItemAt(l, t)
        If IsNothing(item) = False Then
            Dim selitem As Integer = ScriptsList.SelectedIndices(0)
            Dim shag As Integer = 0
            shag = item.Index - selitem
            MoveScript(shag)
        End If
    End Sub
    Private Sub ScriptsList_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles ScriptsList.DragEnter
        If e.Data.GetDataPresent("System.String") Then e.Effect = DragDropEffects.Copy Else e.Effect = DragDropEffects.None
    End Sub
    Private Sub ScriptsList_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles ScriptsList.ItemDrag
        'создаем строку для перетаскивания
        On Error Resume Next
        Dim data As String = ""
        Dim strarr(ScriptsList.SelectedIndices.Count - 1) As String
        Dim x As Integer = 0
        Dim str(ScriptsList.SelectedIndices.Count - 1) As Integer
        ScriptsList.SelectedIndices.CopyTo(str, 0)
        Dim id As Integer
        For Each id In str
            strarr(x) = ScriptsList.Items(id).Tag
            x += 1
        Next
        sender.DoDragDrop(New DataObject("System.String", strarr), DragDropEffects.Copy)
    End Sub
    Private Sub ScriptsList_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ScriptsList.KeyDown
        If e.KeyCode = Keys.Enter Then ToolStripMenuItem14_Click(Me, Nothing)
        If e.KeyCode = Keys.ControlKey Then CtrlDown = True
        If e.KeyCode = Keys.Delete Then RemoveScripts()
        If e.KeyCode = Keys.Insert Then ToolStripButton17_Click(Me, Nothing)
        ' Unlike Enter, Space edits only when something is selected.
        If e.KeyCode = Keys.Space And ScriptsList.SelectedIndices.Count > 0 Then EditScript()
        ' From the scripts tab only Left is handled, to tab 4.
        If e.KeyCode = Keys.Left Then TabControl1.SelectTab(4)
    End Sub
    Private Sub ScriptsList_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ScriptsList.KeyUp
        If e.KeyCode = Keys.A And CtrlDown Then
            ScriptsList.BeginUpdate()
            Dim Item As New LVITEM
            Item.stateMask = 2
            Item.state = 2
            SendMessageLVI(ScriptsList.Handle, 4139, -1, Item)
            ScriptsList.EndUpdate()
        End If
        If e.KeyCode = Keys.ControlKey Then CtrlDown = False
    End Sub
    Private Sub ScriptsList_RetrieveVirtualItem(ByVal sender As System.Object, ByVal e As System.Windows.Forms.RetrieveVirtualItemEventArgs) Handles ScriptsList.RetrieveVirtualItem
        Try
            Dim sch As ScriptInfo = MyParams.ScriptsList(e.ItemIndex)
            Dim item As New System.Windows.Forms.ListViewItem(sch.Name)
            Dim SI As New System.Windows.Forms.ListViewItem.ListViewSubItem(item, sch.RunsCount)
            item.SubItems.Add(SI)
            Dim shedless As String = "-"
            If sch.Sheduler.Enabled = True Then
                ' An unset LastRun (the Date default) is replaced with the current time before its
                ' minute is used below.
                If sch.LastRun = Nothing Then sch.LastRun = Now
                ' NextRun starts at the current hour with minutes and seconds cut off, e.g.
                ' 14:37:20 becomes 14:00:00. Only these two parts are cleared, so any fraction of
                ' a second stays.
                Dim NextRun As Date = Now.AddMinutes(0 - Now.Minute).AddSeconds(0 - Now.Second)
                Dim days As Integer = 0
                Dim findday As Boolean = False
                ' This counts how many day slots are passed before the first flagged one, from
                ' index Today.Day up to the month's last index. On day 10 of a 30-day month, if
                ' Days(12) is the first set flag, days = 2. Days must hold at least DaysInMonth
                ' entries, or the exception sends the row to the placeholder item.
                For a = Today.Day To Date.DaysInMonth(Today.Year, Today.Month) - 1
                    If sch.Sheduler.Days(a) = True Then findday = True : Exit For
                    days += 1
                Next
                If findday = False Then
                    ' If nothing is flagged to the end of the month, counting wraps to index 0 and
                    ' keeps adding. The result can therefore land in the next month.
                    For a = 0 To Today.Day - 2
                        If sch.Sheduler.Days(a) = True Then findday = True : Exit For
                        days += 1
                    Next
                End If
                If findday = True Then
                    NextRun = NextRun.AddDays(days)
                    Dim hours As Integer = 0
                    Dim findhour As Boolean = False
                    For a = Now.Hour To 23
                        If sch.Sheduler.Hours(a) = True Then findhour = True : Exit For
                        hours += 1
                    Next
                    If findhour = False Then
                        ' This scan wraps to the early hours of the day. At 22:xx with 22, 23, 0,
                        ' 1 and 2 unflagged and 3 flagged, hours reaches 5, so 22:00 + 5 h gives
                        ' 03:00 the next day.
                        For a = 0 To Now.Hour - 1
                            If sch.Sheduler.Hours(a) = True Then findhour = True : Exit For
                            hours += 1
                        Next
                        ' If no hour is flagged at all, NextRun stays on the truncated day and
                        ' hour with nothing added.
                        If findhour = True Then NextRun = NextRun.AddHours(hours)
                    Else
                        ' If a later hour is flagged, the hour count is added. If the current hour
                        ' itself is flagged, the time becomes the truncated hour plus Period plus
                        ' LastRun's minute: at 14:37 with Period 60 and LastRun minute 15 this
                        ' gives 15:15.
                        If hours > 0 Then NextRun = NextRun.AddHours(hours) Else NextRun = NextRun.AddMinutes(sch.Sheduler.Period).AddMinutes(sch.LastRun.Minute)
                    End If
                End If
                ' The date is turned into text in the current culture's format. With the scheduler
                ' off, the column keeps "-".
                shedless = NextRun
            End If
            SI = New System.Windows.Forms.ListViewItem.ListViewSubItem(item, shedless)
            item.SubItems.Add(SI)
            item.Tag = sch.GUID
            item.ImageIndex = 0
            item.ForeColor = If(sch.Sheduler.Enabled = True, Color.Black, Color.DarkGray)
            e.Item = item
        Catch ex As Exception
            ' In virtual mode the list must always get an item, so any failure here, such as a
            ' short Days or Hours array, yields a placeholder instead.
            e.Item = RetGoodItem(sender)
        End Try
    End Sub
    Private Sub ScriptsList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ScriptsList.SelectedIndexChanged
        On Error Resume Next
        If ScriptsList.SelectedIndices.Count > 0 Then
            ToolStripButton18.Enabled = True
            ToolStripButton19.Enabled = True
            ToolStripButton26.Enabled = True
            ToolStripButton27.Enabled = True
            ToolStripButton28.Enabled = True
        Else
            ToolStripButton18.Enabled = False
            ToolStripButton19.Enabled = False
            ToolStripButton26.Enabled = False
            ToolStripButton27.Enabled = False
            ToolStripButton28.Enabled = False
        End If
    End Sub
    Private Sub ScriptsContext_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ScriptsContext.Opening
        ToolStripMenuItem13.Enabled = If(ScriptsList.SelectedIndices.Count = 0, False, True)
        ToolStripMenuItem14.Enabled = If(ScriptsList.SelectedIndices.Count = 0, False, True)
    End Sub
    Private Sub LinkLabel3_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel3.LinkClicked
        On Error Resume Next
        Shell(Environ("SystemRoot") & "\System32\cmd.exe /C Start " & sender.text, AppWinStyle.Hide)
    End Sub
    ''' <summary>
    ''' Switches the rule on or off in the settings. Refresh is needed because virtual items are
    ''' rebuilt only on redraw.
    ''' </summary>
    Private Sub SwitchDeny(Index As Integer)
        MyParams.DenyList(Index).Enabled = Not MyParams.DenyList(Index).Enabled : DenyList.Refresh()
    End Sub
End Class
End Namespace
