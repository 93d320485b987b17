' Provides a dialog for editing the MyParams.City24AllowedIP list of allowed IP addresses, shown
' in a virtual-mode ListView, along with a numeric field and a checkbox that enables the IP group.
' The add, edit and delete handlers all change the shared list directly and then set
' IPsList.VirtualListSize to its count, because the list view reads rows back through
' RetrieveVirtualItem. Menu items, keys, double-click and the filter checkbox all route to the
' same three toolbar handlers. Closing through the two buttons sets DialogResult for the caller of
' ShowDialog.
Imports System.Windows.Forms

Namespace ZentaLia
Public Class CitypayUA

    ''' <summary>
    ''' Set on Control key-down and cleared on key-up, so Ctrl+A can be told apart from a plain A.
    ''' </summary>
    Private CtrlDown As Boolean

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub OnlinePayComm_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles OnlinePayComm.KeyPress
        Call CheckMyInt(sender, e)
    End Sub

    Private Sub OnlinePayComm_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OnlinePayComm.TextChanged
        ' The text is checked through InputCore.CheckInt with the bounds -32000 and 0 passed in.
        InputCore.CheckInt(sender, False, -32000, 0)
    End Sub

    Private Sub CitypayUA_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub CheckBox1_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles UseIPFilter.CheckedChanged
        AllowIPGroup.Enabled = UseIPFilter.Checked
    End Sub

    Private Sub IPsList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles IPsList.SelectedIndexChanged
        Try
            ' Edit and delete commands are enabled only while at least one row is selected.
            Dim flg As Boolean = (IPsList.SelectedIndices.Count <> 0)
            ToolStripButton8.Enabled = flg
            ToolStripButton9.Enabled = flg
            ToolStripMenuItem8.Enabled = flg
            ToolStripMenuItem7.Enabled = flg
        Catch ex As Exception
        End Try
    End Sub

    Private Sub IPsList_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles IPsList.ColumnClick
        EnableDoubleBuffer(IPsList)
    End Sub

    Private Sub IPsList_RetrieveVirtualItem(ByVal sender As Object, ByVal e As System.Windows.Forms.RetrieveVirtualItemEventArgs) Handles IPsList.RetrieveVirtualItem
        Try
            ' Virtual mode builds each row on demand from the list entry at the same index; if
            ' that read fails, RetGoodItem supplies the row instead.
            Dim lvi As New ListViewItem(MyParams.City24AllowedIP(e.ItemIndex))
            e.Item = lvi
        Catch ex As Exception
            e.Item = RetGoodItem(IPsList)
        End Try
    End Sub

    Private Sub ToolStripButton7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton7.Click
        Try
            Dim frm As New IP3
            frm.NoFillIPRange = True
            If frm.ShowDialog = Windows.Forms.DialogResult.OK Then
                ' The start and end addresses are split into octets; only when both have exactly
                ' four parts is the range expanded.
                Dim Startarr() As String = Split(frm.IpText.Text.Trim(" "c), ".")
                Dim Endarr() As String = Split(frm.IpText2.Text.Trim(" "c), ".")
                If Startarr.Length = 4 And Endarr.Length = 4 Then
                    For i1 As Integer = Startarr(0) To Endarr(0)
                        Dim i1max As Integer = Endarr(1)
                        If i1 <> Endarr(0) Then i1max = 255
                        For i2 As Integer = Startarr(1) To i1max
                            Dim i2max As Integer = Endarr(2)
                            ' Inner octets run to 255 except when all outer octets are at their end
                            ' values, where the end address bounds them.
                            If i1 <> Endarr(0) Or i2 <> Endarr(1) Then i2max = 255
                            For i3 As Integer = Startarr(2) To i2max
                                Dim i3max As Integer = Endarr(3)
                                If i1 <> Endarr(0) Or i2 <> Endarr(1) Or i3 <> Endarr(2) Then i3max = 255
                                For i4 As Integer = Startarr(3) To i3max
                                    Dim ipaddr As String = ""
                                    ipaddr = CStr(i1) & "." & CStr(i2) & "." & CStr(i3) & "." & CStr(i4)
                                    ' Addresses already in the list are skipped, so overlapping
                                    ' ranges add no duplicates.
                                    If MyParams.City24AllowedIP.IndexOf(ipaddr) < 0 Then MyParams.City24AllowedIP.Add(ipaddr)
                                Next
                                ' After the first pass, lower octets restart at 0; only the first
                                ' pass begins at the start address's lower octets.
                                Startarr(3) = "0"
                            Next
                            Startarr(2) = "0"
                        Next
                        Startarr(1) = "0"
                    Next
                End If
                ' The row count is updated even when the range was rejected; the list view only
                ' knows the count it is given.
                IPsList.VirtualListSize = MyParams.City24AllowedIP.Count
                IPsList.Refresh()
            End If
            frm.Dispose()
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Private Sub ToolStripMenuItem6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem6.Click
        ' Menu items pass Nothing for the event arguments; the toolbar handlers don't read them.
        Call ToolStripButton7_Click(Me, Nothing)
    End Sub

    Private Sub ToolStripButton8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton8.Click
        Try
            If IPsList.SelectedIndices.Count = 0 Then Exit Sub
            Dim ipfrm As New IP3
            ipfrm.NoFillIPRange = True
            Dim CurItem As ListViewItem = IPsList.Items(IPsList.SelectedIndices(0))
            ' Only the first selected entry is edited, even when several rows are selected.
            Dim tt As String = MyParams.City24AllowedIP(IPsList.SelectedIndices(0))
            ipfrm.IpText.Text = tt
            If ipfrm.ShowDialog = Windows.Forms.DialogResult.OK Then
                MyParams.City24AllowedIP(IPsList.SelectedIndices(0)) = ipfrm.IpText.Text
            End If
            For i As Integer = MyParams.City24AllowedIP.Count - 1 To 0 Step -1
                If Len(MyParams.City24AllowedIP(i)) <= 6 Then MyParams.City24AllowedIP.RemoveAt(i)
            Next
            IPsList.VirtualListSize = MyParams.City24AllowedIP.Count
            IPsList.Refresh()
            ipfrm.Dispose()
            ipfrm = Nothing
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Private Sub ToolStripMenuItem8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem8.Click
        Call ToolStripButton8_Click(Me, Nothing)
    End Sub

    Private Sub ToolStripButton9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton9.Click
        ' Any error in this handler is ignored and execution continues with the next statement.
        On Error Resume Next
        If MsgBox(Strings(247), MsgBoxStyle.OkCancel, Nothing) = MsgBoxResult.Ok Then
            ' Selected indices are copied before removal, since removing entries changes the
            ' selection. They are removed from the last copied index to the first, so with indices
            ' in ascending order earlier removals don't shift later ones.
            Dim Inds(IPsList.SelectedIndices.Count - 1) As Integer
            IPsList.SelectedIndices.CopyTo(Inds, 0)
            IPsList.BeginUpdate()
            For i As Integer = Inds.Length - 1 To 0 Step -1
                MyParams.City24AllowedIP.RemoveAt(Inds(i))
            Next
            IPsList.VirtualListSize = MyParams.City24AllowedIP.Count
            IPsList.EndUpdate()
        End If
    End Sub

    Private Sub ToolStripMenuItem7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem7.Click
        Call ToolStripButton9_Click(Me, Nothing)
    End Sub

    Private Sub IPsList_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles IPsList.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                Call ToolStripButton8_Click(Me, Nothing)
            Case Keys.Space
                Call ToolStripButton8_Click(Me, Nothing)
            Case Keys.Delete
                Call ToolStripButton9_Click(Me, Nothing)
            Case Keys.Insert
                Call ToolStripButton7_Click(Me, Nothing)
            ' Enter, Space and double-click edit; Delete removes; Insert adds.
            Case Keys.ControlKey
                CtrlDown = True
            Case Keys.A
                ' Ctrl+A sends a native message through SendMessageLVI with item index -1, inside
                ' BeginUpdate/EndUpdate.
                If CtrlDown Then
                    IPsList.BeginUpdate()
                    Dim lvi As New LVITEM
                    lvi.stateMask = 2
                    lvi.state = 2
                    SendMessageLVI(IPsList.Handle.ToInt32, 4139, -1, lvi)
                    IPsList.EndUpdate()
                End If
        End Select
    End Sub

    Private Sub IPsList_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles IPsList.KeyUp
        If e.KeyCode = Keys.ControlKey Then CtrlDown = False
    End Sub

    Private Sub IPsList_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles IPsList.DoubleClick
        Call ToolStripButton8_Click(Me, Nothing)
    End Sub

    Private Sub CitypayUA_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' The form is disabled while Locked is set. The row count is reapplied on each activation,
        ' so changes made to the list elsewhere appear.
        Me.Enabled = Not Locked
        EnableDoubleBuffer(IPsList)
        IPsList.VirtualListSize = MyParams.City24AllowedIP.Count
    End Sub

    Private Sub UseIPFilter_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles UseIPFilter.Click
        ' Turning the filter on while the list is empty opens the add-range dialog at once.
        If UseIPFilter.Checked And IPsList.VirtualListSize = 0 Then Call ToolStripButton7_Click(Me, Nothing)
    End Sub
End Class
End Namespace
