' Settings dialog with an integer commission field and an IP filter, returning OK or Cancel
' through DialogResult to whoever opened it. The allowed addresses live only in
' MyParams.OSMPAllowedIP, and IPsList shows them in virtual mode. Toolbar buttons, context-menu
' items, keys and double-click all lead to three handlers (add, edit, remove). Each handler
' changes that shared list and then resets VirtualListSize so the view matches it. Adding takes a
' start and end address from an IP3 dialog and expands the range into single dotted addresses.
Namespace ZentaLia
Public Class OSMP_Prefences

    Private CtrlDown As Boolean

    ''' <summary>
    ''' Every keystroke in the commission box goes through CheckMyInt before the text changes.
    ''' </summary>
    Private Sub OnlinePayComm_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles OnlinePayComm.KeyPress
        CheckMyInt(sender, e)
    End Sub

    Private Sub OnlinePayComm_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OnlinePayComm.TextChanged
        ' The commission must stay an integer between -32000 and 32000.
        CheckInt(sender, True, -32000, 32000)
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Button1 is the accept button but carries a Cancel result from the designer, so OK is set
        ' here explicitly.
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        ' Cancel is set explicitly so the caller can tell a rejected dialog from an accepted one.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseIPFilter.CheckedChanged

        ' The group of allowed addresses can be used only while the filter checkbox is ticked.
        AllowIPGroup.Enabled = UseIPFilter.Checked
    End Sub

    Private Sub IPsList_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles IPsList.SelectedIndexChanged
        Try
            ' Edit and remove need at least one selected address.
            Dim eb As Boolean = Not (IPsList.SelectedIndices.Count = 0)
            ' The edit pair (ToolStripButton8, ToolStripMenuItem8) and the remove pair
            ' (ToolStripButton9, ToolStripMenuItem7) are enabled together.
            ToolStripButton8.Enabled = eb
            ToolStripButton9.Enabled = eb
            ToolStripMenuItem8.Enabled = eb
            ToolStripMenuItem7.Enabled = eb
        Catch ex As Exception

        End Try
    End Sub

    Private Sub IPsList_ColumnClick(sender As Object, e As System.Windows.Forms.ColumnClickEventArgs) Handles IPsList.ColumnClick
        EnableDoubleBuffer(IPsList)
    End Sub

    ''' <summary>
    ''' In virtual mode items come only from OSMPAllowedIP, so VirtualListSize must be reset after
    ''' every change to that list.
    ''' </summary>
    Private Sub IPsList_RetrieveVirtualItem(sender As Object, e As System.Windows.Forms.RetrieveVirtualItemEventArgs) Handles IPsList.RetrieveVirtualItem
        Try
            ' The virtual index maps straight to the list position. If the lookup throws, the
            ' catch still hands the control an item from RetGoodItem.
            Dim j As New ListViewItem(MyParams.OSMPAllowedIP(e.ItemIndex))
            e.Item = j


        Catch ex As Exception
            e.Item = RetGoodItem(IPsList)
        End Try
    End Sub

    Private Sub ToolStripButton7_Click(sender As Object, e As System.EventArgs) Handles ToolStripButton7.Click
        Try
            Dim rip As New IP3
            rip.NoFillIPRange = True

            If rip.ShowDialog = Windows.Forms.DialogResult.OK Then
                ' Both fields are split on dots, and each octet string becomes an Integer in the
                ' loops below. Text that is not numeric throws and is sent to ErrorToLog.
                Dim dip() As String = Split(rip.IpText.Text.Trim(" "c), ".")
                Dim dip2() As String = Split(rip.IpText2.Text.Trim(" "c), ".")

                If dip.Length = 4 And dip2.Length = 4 Then

                    For i As Integer = dip(0) To dip2(0)
                        Dim top2 As Integer = dip2(1)
                        If i <> dip2(0) Then top2 = 255
                        For j As Integer = dip(1) To top2
                            Dim top3 As Integer = dip2(2)
                            ' Only the block that ends the range stops at the end address's octet;
                            ' every earlier block runs to 255.
                            If i <> dip2(0) Or j <> dip2(1) Then top3 = 255

                            For z As Integer = dip(2) To top3
                                Dim top4 As Integer = dip2(3)

                                If i <> dip2(0) Or j <> dip2(1) Or z <> dip2(2) Then top4 = 255
                                For f As Integer = dip(3) To top4
                                    Dim ips As String = ""


                                    ips = i & "." & j & "." & z & "." & f

                                    ' Skipping existing addresses keeps overlapping ranges from
                                    ' adding duplicates.
                                    If MyParams.OSMPAllowedIP.IndexOf(ips) < 0 Then

                                        MyParams.OSMPAllowedIP.Add(ips)

                                    End If
                                Next
                                ' Once the first partial block is done, the start octet is reset
                                ' to 0 so that every later block begins at its lowest value.
                                dip(3) = "0"
                            Next
                            dip(2) = "0"
                        Next
                        dip(1) = "0"
                    Next


                End If

                ' The size is reset even when the fields were not four-part addresses and nothing
                ' was added.
                IPsList.VirtualListSize = MyParams.OSMPAllowedIP.Count
                IPsList.Refresh()

            End If
            rip.Dispose()

        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try

    End Sub

    Private Sub ToolStripMenuItem6_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripMenuItem6.Click
        ' The context-menu item reuses the toolbar handler. Nothing is passed for the event
        ' arguments because the handler does not read them.
        ToolStripButton7_Click(Me, Nothing)
    End Sub

    Private Sub ToolStripButton8_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripButton8.Click
        Try
            If IPsList.SelectedIndices.Count = 0 Then Exit Sub

            Dim rip As New IP3
            rip.NoFillIPRange = True

            Dim Item As ListViewItem = IPsList.Items(IPsList.SelectedIndices(0))
            ' Only the first selected address is edited, and its current value is preloaded into
            ' the dialog's first field.
            rip.IpText.Text = MyParams.OSMPAllowedIP(IPsList.SelectedIndices(0))

            If rip.ShowDialog = Windows.Forms.DialogResult.OK Then
                ' The edited text is stored as typed, with no range expansion and no duplicate
                ' check.
                MyParams.OSMPAllowedIP(IPsList.SelectedIndices(0)) = rip.IpText.Text

            End If

            For i = MyParams.OSMPAllowedIP.Count - 1 To 0 Step -1
                If Len(MyParams.OSMPAllowedIP(i)) <= 6 Then
                    MyParams.OSMPAllowedIP.RemoveAt(i)
                End If
            Next

            IPsList.VirtualListSize = MyParams.OSMPAllowedIP.Count
            IPsList.Refresh()
            rip.Dispose()
            rip = Nothing
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Private Sub ToolStripMenuItem8_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripMenuItem8.Click
        ToolStripButton8_Click(Me, Nothing)
    End Sub

    Private Sub ToolStripButton9_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripButton9.Click
        On Error Resume Next

        ' A result of 1 is OK; Cancel leaves the list untouched.
        If MsgBox(Strings(247), MsgBoxStyle.OkCancel) = 1 Then
            ' The selected indexes are copied into an array before anything is removed. With no
            ' selection, the array is sized -1, which makes it empty, so nothing is removed.
            Dim vRetArray(IPsList.SelectedIndices.Count - 1) As Integer
            IPsList.SelectedIndices.CopyTo(vRetArray, 0)
            IPsList.BeginUpdate()
            ' Removing from the highest index down keeps the lower indexes valid while the list
            ' shrinks.
            For i = vRetArray.Length - 1 To 0 Step -1
                MyParams.OSMPAllowedIP.RemoveAt(vRetArray(i))

            Next
            ' The shorter list is pushed to the virtual view before EndUpdate repaints it.
            IPsList.VirtualListSize = MyParams.OSMPAllowedIP.Count

            IPsList.EndUpdate()
        End If


    End Sub

    Private Sub ToolStripMenuItem7_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripMenuItem7.Click
        ToolStripButton9_Click(Me, Nothing)
    End Sub

    Private Sub IPsList_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles IPsList.KeyDown
        ' Enter and Space edit the selection, Delete removes it, Insert adds, and Ctrl+A selects
        ' every row.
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
                ' KeyDown cannot see the modifier when A arrives, so the Ctrl state is tracked in
                ' CtrlDown between KeyDown and KeyUp.
                CtrlDown = True
            Case Keys.A
                If CtrlDown Then
                    IPsList.BeginUpdate()

                    Dim lvi As New LVITEM
                    lvi.stateMask = 2
                    lvi.state = 2
                    ' using sendmessage we set all the items to be selected (highlighted)
                    SendMessageLVI(IPsList.Handle.ToInt32, 4139, -1, lvi)

                    IPsList.EndUpdate()
                End If
        End Select
    End Sub


    Private Sub IPsList_KeyUp(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles IPsList.KeyUp
        Select Case e.KeyCode
            Case Keys.ControlKey
                ' Clearing the flag here means a later plain A press does not select everything.
                CtrlDown = False
        End Select
    End Sub

    Private Sub IPsList_DoubleClick(sender As Object, e As System.EventArgs) Handles IPsList.DoubleClick
        ' Double-clicking an address opens the same edit dialog as Enter.
        ToolStripButton8_Click(Me, Nothing)
    End Sub

    Private Sub CitypayUA_Activated(sender As Object, e As System.EventArgs) Handles Me.Activated
        ' The form stays disabled while Locked is set, and the list size is resynchronised on each
        ' activation.
        Me.Enabled = Not Locked
        EnableDoubleBuffer(IPsList)
        ' Resyncing here picks up changes made to OSMPAllowedIP while the form was inactive.
        IPsList.VirtualListSize = MyParams.OSMPAllowedIP.Count


    End Sub

    Private Sub UseIPFilter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseIPFilter.Click
        ' Turning the filter on with an empty list opens the add dialog at once.
        If UseIPFilter.Checked And IPsList.VirtualListSize = 0 Then
            ToolStripButton7_Click(Me, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' The load handler does nothing. The list is first sized in the Activated handler.
    ''' </summary>
    Private Sub OSMP_Prefences_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

End Class
End Namespace
