' Preferences dialog with a numeric field, an on/off IP filter and an editable list of allowed
' addresses. The list is a virtual ListView whose rows are read on demand from
' MyParams.EasyPayAllowedIP. Each add, edit or delete changes that collection first, then resets
' VirtualListSize and refreshes the view. Toolbar buttons hold the list logic, and menu items,
' keys and double-click call the same handlers. The collection is changed immediately, so pressing
' Cancel does not undo list edits.
Namespace ZentaLia
Public Partial Class EasyPay_Prefences
    ''' <summary>
    ''' Set by a Control key-down and cleared by its key-up, so the KeyDown handler can tell when A
    ''' is pressed with Control held.
    ''' </summary>
    Private CtrlDown As Boolean
    Private Sub OnlinePayComm_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles OnlinePayComm.KeyPress
        CheckMyInt(sender, e)
    End Sub

    Private Sub OnlinePayComm_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OnlinePayComm.TextChanged
        ' Any change to the text is checked by CheckInt against the range -32000 to 32000.
        CheckInt(sender, False, -32000, 32000)
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()

    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub EasyPay_Prefences_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub EasyPay_Prefences_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' The whole form is disabled while Locked is set and enabled again on the next activation
        ' after it clears.
        Me.Enabled = Not Locked
        EnableDoubleBuffer(IPsList)
    End Sub

    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseIPFilter.CheckedChanged

        AllowIPGroup.Enabled = UseIPFilter.Checked

    End Sub

    Private Sub IPsList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles IPsList.SelectedIndexChanged


        Try
            ' The edit and delete commands are usable only while at least one row is selected, and
            ' any error here is ignored.
            Dim ENA As Boolean = IPsList.SelectedIndices.Count <> 0
            ToolStripButton8.Enabled = ENA
            ToolStripButton9.Enabled = ENA
            ToolStripMenuItem8.Enabled = ENA
            ToolStripMenuItem7.Enabled = ENA
        Catch ex As Exception
        End Try
    End Sub

    Private Sub IPsList_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles IPsList.ColumnClick
        EnableDoubleBuffer(IPsList)
    End Sub

    Private Sub IPsList_RetrieveVirtualItem(ByVal sender As Object, ByVal e As System.Windows.Forms.RetrieveVirtualItemEventArgs) Handles IPsList.RetrieveVirtualItem
        ' populate ListView with data items
        Try
            ' A virtual list view asks for each row by index, so the item is built straight from
            ' the collection entry at that position. If the lookup fails, RetGoodItem supplies a
            ' fallback so the request still gets an item.
            Dim lvi As New ListViewItem(MyParams.EasyPayAllowedIP(e.ItemIndex))
            e.Item = lvi
        Catch ex As Exception
            e.Item = RetGoodItem(IPsList)
        End Try

    End Sub

    Private Sub ToolStripButton7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton7.Click
        Try
            Dim AddIP As New IP3
            AddIP.NoFillIPRange = True
            If AddIP.ShowDialog() = Windows.Forms.DialogResult.OK Then
                ' Both ends of the range are split on dots. Only two four-part addresses are
                ' expanded. Any other input adds nothing, but the list size is still refreshed.
                Dim IPs() As String = Split(AddIP.IpText.Text.Trim(" "), ".")
                Dim ipS2() As String = Split(AddIP.IpText2.Text.Trim(" "), ".")
                If IPs.Length = 4 And ipS2.Length = 4 Then
                    For o As Integer = IPs(0) To ipS2(0)
                        Dim endz0 As Integer = ipS2(1)
                        If o <> ipS2(0) Then endz0 = 255
                        For n As Integer = IPs(1) To endz0
                            Dim endz1 As Integer = ipS2(2)
                            If n <> ipS2(1) Or o <> ipS2(0) Then endz1 = 255
                            For m As Integer = IPs(2) To endz1
                                Dim endz2 As Integer = ipS2(3)
                                If m <> ipS2(2) Or n <> ipS2(1) Or o <> ipS2(0) Then endz2 = 255
                                For i As Integer = IPs(3) To endz2
                                    Dim r As String = ""
                                    r = CStr(o) & "." & CStr(n) & "." & CStr(m) & "." & CStr(i)

                                    ' Addresses already in the collection are skipped, so
                                    ' overlapping ranges add no duplicates.
                                    If MyParams.EasyPayAllowedIP.IndexOf(r) < 0 Then MyParams.EasyPayAllowedIP.Add(r)
                                Next
                                ' After the first pass, the inner octets restart at 0 rather than
                                ' at the start address's value.
                                IPs(3) = "0"
                            Next
                            IPs(2) = "0"
                        Next
                        IPs(1) = "0"
                    Next
                End If
                IPsList.VirtualListSize = MyParams.EasyPayAllowedIP.Count
                IPsList.Refresh()
            End If
            AddIP.Dispose()
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    Private Sub ToolStripMenuItem6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem6.Click
        ToolStripButton7_Click(Me, Nothing)
    End Sub

    Private Sub ToolStripButton8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton8.Click
        Try
            If IPsList.SelectedIndices.Count = 0 Then Exit Sub

            Dim AddIP As New IP3
            AddIP.NoFillIPRange = True
            Dim It As ListViewItem = IPsList.Items(IPsList.SelectedIndices(0))
            ' Only the first address field is prefilled and read back, so an edit replaces one
            ' entry with one address.
            AddIP.IpText.Text = MyParams.EasyPayAllowedIP(IPsList.SelectedIndices(0))
            If AddIP.ShowDialog() = Windows.Forms.DialogResult.OK Then
                MyParams.EasyPayAllowedIP(IPsList.SelectedIndices(0)) = AddIP.IpText.Text
            End If
            ' This runs whether or not the dialog was confirmed, and drops every entry of six
            ' characters or fewer. A full dotted address is at least seven characters long, as in
            ' 0.0.0.0. Walking backwards keeps the indices still to be visited from shifting as
            ' entries are removed.
            For i As Integer = MyParams.EasyPayAllowedIP.Count - 1 To 0 Step -1
                If Len(MyParams.EasyPayAllowedIP(i)) <= 6 Then MyParams.EasyPayAllowedIP.RemoveAt(i)
            Next

            IPsList.VirtualListSize = MyParams.EasyPayAllowedIP.Count
            IPsList.Refresh()
            AddIP.Dispose()
            AddIP = Nothing
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    Private Sub ToolStripMenuItem8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem8.Click
        ToolStripButton8_Click(Me, Nothing)
    End Sub

    Private Sub ToolStripButton9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton9.Click
        On Error Resume Next
        If MsgBox(Strings(247), MsgBoxStyle.OkCancel) = MsgBoxResult.Ok Then

            ' The selected indices are copied before anything is removed, because removing entries
            ' changes the list the selection refers to.
            Dim inds(IPsList.SelectedIndices.Count - 1) As Integer
            IPsList.SelectedIndices.CopyTo(inds, 0)

            IPsList.BeginUpdate()
            ' Removal goes from the last copied index to the first, so that with indices in
            ' ascending order, removing a later entry never moves an earlier one.
            For i As Integer = inds.Length - 1 To 0 Step -1
                MyParams.EasyPayAllowedIP.RemoveAt(inds(i))

            Next
            IPsList.VirtualListSize = MyParams.EasyPayAllowedIP.Count
            IPsList.EndUpdate()
        End If
    End Sub

    Private Sub ToolStripMenuItem7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem7.Click
        ToolStripButton9_Click(Me, Nothing)
    End Sub

    Private Sub IPsList_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles IPsList.KeyDown
        Dim it As Core.LVITEM
        Select Case e.KeyCode
            Case Windows.Forms.Keys.Enter
                ToolStripButton8_Click(Me, Nothing)
            Case Windows.Forms.Keys.Space
                ToolStripButton8_Click(Me, Nothing)
            Case Keys.Delete
                ToolStripButton9_Click(Me, Nothing)
            Case Keys.Insert
                ToolStripButton7_Click(Me, Nothing)
            ' Control only sets the flag here, and the A case below acts only while the flag is
            ' set.
            Case Keys.ControlKey
                CtrlDown = True
            Case Keys.A
                If CtrlDown Then
                    IPsList.BeginUpdate()
                    it = New LVITEM

                    ' The message is sent with item index -1, so the same state change is applied
                    ' across the list at once; this is how Ctrl+A selects every row.
                    it.stateMask = &H2
                    it.state = &H2
                    SendMessageLVI(IPsList.Handle.ToInt32, &H102B, -1, it)
                    IPsList.EndUpdate()
                End If
        End Select

    End Sub

    Private Sub IPsList_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles IPsList.KeyUp
        If e.KeyCode = Keys.ControlKey Then CtrlDown = False
    End Sub

    Private Sub IPsList_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles IPsList.DoubleClick
        ToolStripButton8_Click(Me, Nothing)
    End Sub

    Private Sub CitypayUA_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated

        EnableDoubleBuffer(Me.IPsList)
        ' The row count is reset from the collection on every activation, so the view matches the
        ' data even if it changed while the form was inactive.
        IPsList.VirtualListSize = MyParams.EasyPayAllowedIP.Count
    End Sub

    Private Sub UseIPFilter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseIPFilter.Click
        ' Turning the filter on while the list is empty opens the add dialog at once.
        If UseIPFilter.Checked And IPsList.VirtualListSize = 0 Then ToolStripButton7_Click(Me, Nothing)
    End Sub
End Class
End Namespace
