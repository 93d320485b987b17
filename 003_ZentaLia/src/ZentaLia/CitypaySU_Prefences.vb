' Settings dialog for the CitypaySU IP filter, reading from and writing to the shared MyParams
' object. Shown copies the currency name and filter flag into the controls; OK writes the flag
' back and closes with OK, and Cancel closes with Cancel. The allowed-address list
' MyParams.CitypaySUAllowedIP is edited in place by the add, edit and delete handlers, so Cancel
' does not undo those edits. IPsList is a virtual ListView: rows are built on demand from that
' list, and VirtualListSize must be reset after every change to keep the two in step. Toolbar
' buttons, menu items, keys and double-click all route to the same three handlers.
Imports ZentaLia.InputCore

Namespace ZentaLia
Public Class CitypaySU_Prefences
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Only the filter flag is saved here, because the address list has already been changed
        ' directly in MyParams.
        MyParams.UseCityPaySUIPFilter = UseIPFilter.Checked
        DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub CitypaySU_Prefences_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub


    Private Sub CitypaySU_Prefences_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' The controls are filled on Shown; the Load handler does nothing.
        Curr.Text = MyParams.CurrencyName
        UseIPFilter.Checked = MyParams.UseCityPaySUIPFilter
        EnableDoubleBuffer(IPsList)
    End Sub

    Private Sub MinPlat_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MinPlat.KeyPress
        CheckMyInt(sender, e)
    End Sub

    Private Sub MinPlat_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MinPlat.TextChanged
        CheckInt(sender, True, -32000, 32000)
    End Sub

    Private Sub OnlinePayComm_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles OnlinePayComm.KeyPress
        CheckMyInt(sender, e)
    End Sub

    Private Sub OnlinePayComm_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OnlinePayComm.TextChanged
        CheckInt(sender, True, -32000, 32000)
    End Sub

    Private Sub CitypaySU_Prefences_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' The form is disabled while Locked is set. The row count is re-read on every activation,
        ' so list changes made while the form was inactive still show up.
        Me.Enabled = Not Locked
        IPsList.VirtualListSize = MyParams.CitypaySUAllowedIP.Count
    End Sub

    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseIPFilter.CheckedChanged
        AllowIPGroup.Enabled = UseIPFilter.Checked
    End Sub

    Private Sub IPsList_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IPsList.SelectedIndexChanged
        Try

            ' The edit and delete commands (buttons 8 and 9, menu items 8 and 7) stay enabled only
            ' while at least one row is selected.
            Dim On_ = IPsList.SelectedIndices.Count <> 0
            ToolStripButton8.Enabled = On_
            ToolStripButton9.Enabled = On_
            ToolStripMenuItem8.Enabled = On_
            ToolStripMenuItem7.Enabled = On_
        Catch ex As Exception
        End Try
    End Sub

    Private Sub IPsList_ColumnClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles IPsList.ColumnClick
        ' Double buffering is reapplied on each column click, as well as once on Shown.
        EnableDoubleBuffer(IPsList)
    End Sub

    Private Sub IPsList_RetrieveVirtualItem(sender As Object, e As RetrieveVirtualItemEventArgs) Handles IPsList.RetrieveVirtualItem
        Try
            ' In virtual mode each row is built from the list entry at the requested index. Any
            ' failure, such as an index past the end before VirtualListSize catches up, falls back
            ' to RetGoodItem.
            Dim LI As New ListViewItem(MyParams.CitypaySUAllowedIP(e.ItemIndex))
            e.Item = LI
        Catch ex As Exception
            e.Item = RetGoodItem(IPsList)
        End Try
    End Sub

    Private Sub ToolStripButton7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton7.Click
        Try
            Dim IP(), IP2() As String
            Dim IPList As IP3 = New IP3
            IPList.NoFillIPRange = True
            If IPList.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                ' Spaces are trimmed and each address is split into octets. Both addresses must
                ' have exactly four parts, or nothing is added, though the list is still
                ' refreshed.
                IP = Split(IPList.IpText.Text.Trim(" "), ".")
                IP2 = Split(IPList.IpText2.Text.Trim(" "), ".")
                If IP.Length = 4 And IP2.Length = 4 Then
                    For i As Integer = IP(0) To IP2(0)
                        Dim le1 As Integer = IP2(1)
                        If i <> IP2(0) Then le1 = 255
                        For j As Integer = IP(1) To le1
                            Dim le2 As Integer = IP2(2)
                            ' Every inner octet runs up to 255 except when all outer octets are
                            ' at their end values, where it stops at the end address.
                            If i <> IP2(0) Or j <> IP2(1) Then le2 = 255

                            For k As Integer = IP(2) To le2
                                Dim le3 As Integer = IP2(3)
                                If i <> IP2(0) Or j <> IP2(1) Or k <> IP2(2) Then le3 = 255

                                For l As Integer = IP(3) To le3
                                    Dim S As String = ""
                                    S = i & "." & j & "." & k & "." & l
                                    ' Addresses already in the list are skipped, so overlapping
                                    ' ranges add no duplicates.
                                    If MyParams.CitypaySUAllowedIP.IndexOf(S) < 0 Then
                                        MyParams.CitypaySUAllowedIP.Add(S)
                                    End If
                                Next
                                ' After the first pass, the lower octets restart at 0, so the
                                ' start address's low octets only bound the first sub-range.
                                IP(3) = "0"
                            Next
                            IP(2) = "0"
                        Next
                        IP(1) = "0"
                    Next
                End If
                IPsList.VirtualListSize = MyParams.CitypaySUAllowedIP.Count
                IPsList.Refresh()
            End If
            IPList.Dispose()
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Private Sub ToolStripMenuItem6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem6.Click
        ' The menu item reuses the toolbar handler; none of these handlers read their event
        ' arguments.
        ToolStripButton7_Click(Me, Nothing)
    End Sub

    Private Sub ToolStripButton8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton8.Click
        Try
            If IPsList.SelectedIndices.Count = 0 Then Exit Sub
            Dim IPList As New IP3
            IPList.NoFillIPRange = True
            Dim llib = IPsList.Items(IPsList.SelectedIndices(0))
            ' Only the first selected row is edited, and the dialog is preloaded with its address.
            IPList.IpText.Text = MyParams.CitypaySUAllowedIP(IPsList.SelectedIndices(0))
            If IPList.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                MyParams.CitypaySUAllowedIP(IPsList.SelectedIndices(0)) = IPList.IpText.Text
            End If


            For i As Integer = MyParams.CitypaySUAllowedIP.Count - 1 To 0 Step -1
                If Len(MyParams.CitypaySUAllowedIP(i)) <= 6 Then
                    MyParams.CitypaySUAllowedIP.RemoveAt(i)
                End If
            Next

            IPsList.VirtualListSize = MyParams.CitypaySUAllowedIP.Count
            IPsList.Refresh()
            IPList.Dispose()
            IPList = Nothing
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try

    End Sub

    Private Sub ToolStripMenuItem8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem8.Click
        ToolStripButton8_Click(Me, Nothing)
    End Sub

    Private Sub ToolStripButton9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton9.Click
        ' Any error makes execution continue with the next statement rather than stopping the
        ' handler.
        On Error Resume Next
        If MsgBox(Strings(247), MsgBoxStyle.OkCancel) = MsgBoxResult.Ok Then
            ' The selected indices are copied first because removing entries changes the list
            ' behind them. The backwards walk removes higher indices first when the copy is in
            ' ascending order.
            Dim selected(IPsList.SelectedIndices.Count - 1) As Integer
            IPsList.SelectedIndices.CopyTo(selected, 0)
            IPsList.BeginUpdate()
            For i As Integer = selected.Length - 1 To 0 Step -1
                MyParams.CitypaySUAllowedIP.RemoveAt(selected(i))
            Next
            IPsList.VirtualListSize = MyParams.CitypaySUAllowedIP.Count
            IPsList.EndUpdate()
        End If
    End Sub

    Private Sub ToolStripMenuItem7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem7.Click
        ToolStripButton9_Click(Me, Nothing)
    End Sub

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
            ' CtrlDown is set here and cleared in KeyUp, so Ctrl+A works only while the list holds
            ' focus.
            Case Keys.ControlKey
                CtrlDown = True
            Case Keys.A
                If CtrlDown Then
                    IPsList.BeginUpdate()
                    Dim item As New LVITEM
                    item.stateMask = 2
                    item.state = 2
                    ' Ctrl+A is done with one native message to the list window, inside
                    ' BeginUpdate and EndUpdate, instead of selecting each virtual row.
                    SendMessageLVI(IPsList.Handle, 4139, -1, item)
                    IPsList.EndUpdate()
                End If
        End Select
    End Sub

    Private Sub IPsList_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles IPsList.KeyUp
        If e.KeyCode = Keys.ControlKey Then CtrlDown = False
    End Sub

    ''' <summary>
    ''' CtrlDown changes only through the list's own key events, so releasing Ctrl while another
    ''' control has focus leaves it set.
    ''' </summary>
    Private CtrlDown As Boolean
    Private Sub IPsList_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IPsList.DoubleClick
        ToolStripButton8_Click(Me, Nothing)
    End Sub

    Private Sub UseIPFilter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseIPFilter.Click
        ' Click fires after the check state has flipped, so turning the filter on while the list
        ' is empty opens the add dialog at once.
        If UseIPFilter.Checked And IPsList.VirtualListSize = 0 Then ToolStripButton7_Click(Me, Nothing)
    End Sub
End Class
End Namespace
