' Settings dialog for a list of allowed IP addresses plus two numeric fields, shown as a modal
' dialog that returns OK or Cancel. The address list lives in MyParams.TinkoffAllowedIP, and
' IPsList is a virtual ListView that only mirrors it, so every add, edit or delete changes that
' list first and then resets VirtualListSize. A 10 ms timer watches the shared GlobalCtrlDown and
' GlobalEnterDown flags, so Ctrl+Enter confirms the dialog while it is the foreground window.
' Keyboard shortcuts, menu items and toolbar buttons all route to the same add, edit and delete
' handlers.
Namespace ZentaLia
Friend Class Tinkoff_prefences

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub Tinkoff_Prefences_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' GlobalEnterDown is cleared before the timer starts so that an Enter still flagged from
        ' an earlier window does not close this dialog at once.
        On Error Resume Next
        Timer1.Interval = 10
        GlobalEnterDown = False
        Timer1.Enabled = True
        Icon = My.Resources.MyIco_1
    End Sub

    Private Sub Tinkoff_Prefences_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Stops the polling so the timer does not fire on a closed form.
        Timer1.Enabled = False
    End Sub


    Friend WithEvents Timer1 As New Timer()
    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        On Error Resume Next
        If Me.IsDisposed Then Exit Sub
        ' The foreground check keeps a Ctrl+Enter aimed at another window from confirming this
        ' one; clearing GlobalEnterDown first makes one keypress fire OK only once.
        If GetForegroundWindow() = Me.Handle Then
            If GlobalCtrlDown And GlobalEnterDown Then
                GlobalEnterDown = False
                Button1_Click(Me, Nothing)
            End If
        End If
    End Sub

    Private Sub OnlinePayComm_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles OnlinePayComm.KeyPress
        CheckMyInt(sender, e)
    End Sub

    Private Sub OnlinePayComm_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OnlinePayComm.TextChanged
        InputCore.CheckInt(sender, True, -32000, 32000)
    End Sub

    Private Sub Tinkoff_Prefences_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' The form is disabled while the shared Locked flag is set; the timer is re-armed here
        ' because FormClosed turns it off.
        Me.Enabled = Not Locked
        Timer1.Enabled = True
        EnableDoubleBuffer(IPsList)
    End Sub

    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseIPFilter.CheckedChanged
        AllowIPGroup.Enabled = UseIPFilter.Checked
    End Sub

    Private Sub IPsList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles IPsList.SelectedIndexChanged
        Try
            ' Edit and delete, on both toolbar and menu, make sense only when at least one row is
            ' selected.
            Dim b As Boolean = (IPsList.SelectedIndices.Count <> 0)
            ToolStripButton8.Enabled = b
            ToolStripButton9.Enabled = b
            ToolStripMenuItem8.Enabled = b
            ToolStripMenuItem7.Enabled = b
        Catch ex As Exception

        End Try
    End Sub

    Private Sub IPsList_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles IPsList.ColumnClick
        Call EnableDoubleBuffer(IPsList)
    End Sub

    Private Sub IPsList_RetrieveVirtualItem(ByVal sender As Object, ByVal e As System.Windows.Forms.RetrieveVirtualItemEventArgs) Handles IPsList.RetrieveVirtualItem
        Try
            ' A virtual list asks for rows by index, so each row is built from the backing list on
            ' demand; an index past its end throws and RetGoodItem supplies a placeholder row.
            Dim lst As New ListViewItem(MyParams.TinkoffAllowedIP.Item(e.ItemIndex))
            e.Item = lst
        Catch ex As Exception
            e.Item = RetGoodItem(IPsList)
        End Try
    End Sub

    Private Sub ToolStripButton7_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripButton7.Click
        Try
            Dim IP As New IP3
            IP.NoFillIPRange = True
            Dim res As DialogResult = IP.ShowDialog()
            If res = Windows.Forms.DialogResult.OK Then
                ' Both ends are taken as dotted text; anything other than four parts per end skips
                ' the loops but still refreshes the list. A non-numeric octet throws on conversion
                ' and goes to the log.
                Dim RangeStart() As String = Split(IP.IpText.Text.Trim(" "), ".")
                Dim RangeStop() As String = Split(IP.IpText2.Text.Trim(" "), ".")
                If RangeStart.Length = 4 And RangeStop.Length = 4 Then
                    For i As Integer = RangeStart(0) To RangeStop(0)
                        Dim cStop As Integer = RangeStop(1)
                        If i <> RangeStop(0) Then cStop = 255
                        For ii As Integer = RangeStart(1) To cStop
                            Dim iStop As Integer = RangeStop(2)
                            If i <> RangeStop(0) Or ii <> RangeStop(1) Then iStop = 255
                            For iii As Integer = RangeStart(2) To iStop
                                Dim jStop As Integer = RangeStop(3)
                                If i <> RangeStop(0) Or ii <> RangeStop(1) Or iii <> RangeStop(2) Then jStop = 255
                                For jjj As Integer = RangeStart(3) To jStop
                                    Dim text_ As String = ""
                                    text_ = i & "." & ii & "." & iii & "." & jjj
                                    ' Addresses already in the list are skipped, so overlapping
                                    ' ranges add no duplicates.
                                    If MyParams.TinkoffAllowedIP.IndexOf(text_) < 0 Then
                                        MyParams.TinkoffAllowedIP.Add(text_)
                                    End If
                                Next
                                RangeStart(3) = "0"
                            Next
                            RangeStart(2) = "0"
                        Next
                        RangeStart(1) = "0"
                    Next
                End If
                IPsList.VirtualListSize = MyParams.TinkoffAllowedIP.Count
                IPsList.Refresh()
            End If
            IP.Dispose()
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Private Sub ToolStripMenuItem6_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem6.Click
        ToolStripButton7_Click(Me, Nothing)
    End Sub

    Private Sub ToolStripButton8_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripButton8.Click
        Try
            If IPsList.SelectedIndices.Count = 0 Then Exit Sub
            Dim IP As New IP3
            IP.NoFillIPRange = True
            Dim x As ListViewItem = IPsList.Items.Item(IPsList.SelectedIndices.Item(0))
            ' Only the first selected row is edited, even when several are selected.
            IP.IpText.Text = MyParams.TinkoffAllowedIP.Item(IPsList.SelectedIndices.Item(0))
            Dim res As DialogResult = IP.ShowDialog()
            If res = Windows.Forms.DialogResult.OK Then
                MyParams.TinkoffAllowedIP.Item(IPsList.SelectedIndices.Item(0)) = IP.IpText.Text
            End If
            For i As Integer = MyParams.TinkoffAllowedIP.Count - 1 To 0 Step -1
                If Len(MyParams.TinkoffAllowedIP.Item(i)) <= 6 Then MyParams.TinkoffAllowedIP.RemoveAt(i)
            Next
            IPsList.VirtualListSize = MyParams.TinkoffAllowedIP.Count
            IPsList.Refresh()
            IP.Dispose()
            IP = Nothing
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Private Sub ToolStripMenuItem8_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem8.Click
        ToolStripButton8_Click(Me, Nothing)
    End Sub

    Private Sub ToolStripButton9_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripButton9.Click
        On Error Resume Next
        Dim res As MsgBoxResult = MsgBox(Strings(247), MsgBoxStyle.OkCancel)
        If res = MsgBoxResult.Ok Then
            ' The selected indices are copied before any removal, because shrinking the list
            ' changes the selection. With no selection the array is empty and nothing is removed.
            Dim itms(IPsList.SelectedIndices.Count - 1) As Integer
            IPsList.SelectedIndices.CopyTo(itms, 0)
            IPsList.BeginUpdate()
            ' The loop goes from the last copied index down. With indices in ascending order, each
            ' RemoveAt then leaves the lower indices still to be removed pointing at the same
            ' entries.
            For i As Integer = itms.Length - 1 To 0 Step -1
                MyParams.TinkoffAllowedIP.RemoveAt(itms(i))
            Next
            IPsList.VirtualListSize = MyParams.TinkoffAllowedIP.Count
            IPsList.EndUpdate()
        End If
    End Sub

    ''' <summary>
    ''' Set on Ctrl key-down and cleared on key-up, so Ctrl+A can be told apart from a plain A.
    ''' </summary>
    Private CtrlDown As Boolean
    Private Sub IPsList_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles IPsList.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                ToolStripButton8_Click(Me, Nothing)
            Case Keys.Space
                ToolStripButton8_Click(Me, Nothing)
            Case Keys.Delete
                ToolStripButton9_Click(Me, Nothing)
            Case Keys.Insert
                ToolStripButton7_Click(Me, Nothing)
            Case Keys.ControlKey
                CtrlDown = True
            Case Keys.A
                If CtrlDown Then
                    IPsList.BeginUpdate()
                    Dim lviItem As LVITEM
                    lviItem.stateMask = CInt(LVIS_SELECTED)
                    lviItem.state = CInt(LVIS_SELECTED)
                    ' An item index of -1 applies the state to all items. This selects every row
                    ' of the virtual list in one message instead of one per item.
                    SendMessageLVI(CInt(IPsList.Handle), CInt(LVM_SETITEMSTATE), -1, lviItem)
                    IPsList.EndUpdate()
                End If
        End Select
    End Sub

    Private Sub IPsList_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles IPsList.KeyUp
        If e.KeyCode = Keys.ControlKey Then
            CtrlDown = False
        End If
    End Sub

    Private Sub IPsList_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles IPsList.DoubleClick
        ToolStripButton8_Click(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Also runs on activation. It resyncs the row count with the backing list and shows the
    ''' configured currency name.
    ''' </summary>
    Private Sub CitypayUA_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        EnableDoubleBuffer(IPsList)
        IPsList.VirtualListSize = MyParams.TinkoffAllowedIP.Count
        Curr.Text = MyParams.CurrencyName
    End Sub

    Private Sub UseIPFilter_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles UseIPFilter.Click
        ' Turning the filter on while the list is empty opens the add-range dialog at once.
        If UseIPFilter.Checked And IPsList.VirtualListSize = 0 Then
            ToolStripButton7_Click(Me, Nothing)
        End If
    End Sub

    Private Sub ToolStripMenuItem7_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem7.Click
        ToolStripButton9_Click(Me, Nothing)
    End Sub

    Private Sub MinPlat_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MinPlat.KeyPress
        CheckMyInt(sender, e)
    End Sub

    Private Sub MinPlat_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MinPlat.TextChanged
        ' The same bounds, -32000 and 32000, apply to both numeric fields.
        InputCore.CheckInt(sender, True, -32000, 32000)
    End Sub
  
End Class
End Namespace
