' Edits preference settings: an integer field checked while typing, a checkbox that enables the
' allowed-address group, and a virtual list view that shows the allowed-address list in MyParams
' row by row. The add, edit and delete handlers change that shared list first and then set
' VirtualListSize to its count, after which RetrieveVirtualItem builds the visible rows from it.
' Toolbar buttons, context menu items, keys and double-click all route into those same three
' handlers. The OK and Cancel buttons set DialogResult and close, so the caller decides what to
' keep.
Namespace ZentaLia
Public Class Privat24_Prefences

    ''' <summary>
    ''' Every key press goes to Core.CheckMyInt with the event arguments, before the TextChanged
    ''' handler checks the range of the whole text.
    ''' </summary>
    Private Sub OnlinePayComm_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles OnlinePayComm.KeyPress
        Core.CheckMyInt(sender, e)
    End Sub

    Private Sub OnlinePayComm_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OnlinePayComm.TextChanged
        ' Accepts whole numbers from -32000 to 32000.
        InputCore.CheckInt(sender, True, -32000, 32000)
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Button1 has DialogResult Cancel in the designer, so OK is set here explicitly.
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' The allowed-address group is usable only while the filter checkbox is ticked.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseIPFilter.CheckedChanged
        AllowIPGroup.Enabled = UseIPFilter.Checked
    End Sub

    ''' <summary>
    ''' Edit and delete, on both the toolbar and the menu, are enabled only when at least one row is
    ''' selected; any exception here is swallowed.
    ''' </summary>
    Private Sub IPsList_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IPsList.SelectedIndexChanged
        Try
            Dim Enab = IPsList.SelectedIndices.Count <> 0
            ToolStripButton8.Enabled = Enab
            ToolStripButton9.Enabled = Enab
            ToolStripMenuItem8.Enabled = Enab
            ToolStripMenuItem7.Enabled = Enab
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Clicking a column header only re-applies double buffering; no sorting happens here.
    ''' </summary>
    Private Sub IPsList_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles IPsList.ColumnClick

        Core.EnableDoubleBuffer(IPsList)
    End Sub

    Private Sub IPsList_RetrieveVirtualItem(ByVal sender As System.Object, ByVal e As System.Windows.Forms.RetrieveVirtualItemEventArgs) Handles IPsList.RetrieveVirtualItem
        Try
            ' Builds each row on demand from the entry at the same index in
            ' MyParams.Privat24AllowedIP.
            Dim aItem As New ListViewItem(MyParams.Privat24AllowedIP(e.ItemIndex))
            e.Item = aItem
        Catch ex As Exception
            ' On any exception, such as an index past the end of a list that has just shrunk, the
            ' row comes from Core.RetGoodItem, so e.Item is still set.
            e.Item = Core.RetGoodItem(IPsList)
        End Try
    End Sub

    ''' <summary>
    ''' Adds every address from a start address to an end address, both inclusive, counting through
    ''' the octets like the digits of a number.
    ''' </summary>
    Private Sub ToolStripButton7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton7.Click
        Try
            Dim NewIP As New IP3
            NewIP.NoFillIPRange = True
            If NewIP.ShowDialog() = Windows.Forms.DialogResult.OK Then
                ' Spaces are trimmed from each end before the text is split on dots into octets.
                Dim arr() As String = Split(NewIP.IpText.Text.Trim(" "c), ".")
                Dim arr2() As String = Split(NewIP.IpText2.Text.Trim(" "c), ".")
                ' Input that does not split into four parts adds nothing. A non-numeric octet
                ' throws, and the addresses added before the throw are kept.
                If arr.Length = 4 And arr2.Length = 4 Then
                    For i As Integer = CInt(arr(0)) To CInt(arr2(0))
                        Dim ipart2f As Integer = CInt(arr2(1))
                        ' Only on the end address's first octet does the second octet stop at the
                        ' end's value; for earlier first octets it runs to 255.
                        If i <> CDbl(arr2(0)) Then ipart2f = 255
                        For ipart2 As Integer = CInt(arr(1)) To ipart2f
                            Dim ipart3f As Integer = CInt(arr2(2))
                            ' The same rule one level down: the third octet stops at the end's
                            ' value only while all higher octets equal the end's.
                            If i <> CDbl(arr2(0)) Or ipart2 <> CDbl(arr2(1)) Then
                                ipart3f = 255
                            End If
                            For ipart3 As Integer = CInt(arr(2)) To ipart3f
                                Dim ipart4f As Integer = CInt(arr2(3))
                                If i <> CDbl(arr2(0)) Or ipart2 <> CDbl(arr2(1)) Or ipart3 <> CDbl(arr2(2)) Then
                                    ipart4f = 255
                                End If
                                For ipart4 As Integer = CInt(arr(3)) To ipart4f
                                    Dim NewIPText As String = ""
                                    NewIPText = CStr(i) + "." + CStr(ipart2) + "." + CStr(ipart3) + "." + CStr(ipart4)
                                    ' Existing addresses are skipped, so overlapping ranges add no
                                    ' duplicates.
                                    If MyParams.Privat24AllowedIP.IndexOf(NewIPText) < 0 Then
                                        MyParams.Privat24AllowedIP.Add(NewIPText)
                                    End If
                                Next
                                ' Once the start address's tail has been used, later passes of the
                                ' outer loops begin this octet at 0, so only the first pass starts
                                ' mid-range.
                                arr(3) = "0"
                            Next
                            arr(2) = "0"
                        Next
                        arr(1) = "0"
                    Next
                End If
                ' In virtual mode the list view holds no items, so its size must follow
                ' MyParams.Privat24AllowedIP after every change.
                IPsList.VirtualListSize = MyParams.Privat24AllowedIP.Count
                ' Refresh repaints the control, so the visible rows are requested again from the
                ' list.
                IPsList.Refresh()
            End If
            NewIP.Dispose()

        Catch ex As Exception
            Core.ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Private Sub ToolStripMenuItem6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem6.Click
        ' Menu items reuse the toolbar handlers, which read neither argument, so Nothing is
        ' passed.
        ToolStripButton7_Click(Me, Nothing)
    End Sub

    Private Sub ToolStripButton8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton8.Click
        Try


            ' Editing works on the first selected row only; with no selection nothing happens.
            If IPsList.SelectedIndices.Count = 0 Then Exit Sub
            Dim EditIP As New IP3
            EditIP.NoFillIPRange = True
            Dim Card As ListViewItem = IPsList.Items(IPsList.SelectedIndices(0))

            EditIP.IpText.Text = MyParams.Privat24AllowedIP(IPsList.SelectedIndices(0))

            If EditIP.ShowDialog = Windows.Forms.DialogResult.OK Then

                ' A confirmed edit replaces the entry at the selected index; the text is stored as
                ' typed, with no split or range expansion.
                MyParams.Privat24AllowedIP(IPsList.SelectedIndices(0)) = EditIP.IpText.Text
            End If
            For i As Integer = MyParams.Privat24AllowedIP.Count - 1 To 0 Step -1
                If Len(MyParams.Privat24AllowedIP(i)) <= 6 Then
                    MyParams.Privat24AllowedIP.RemoveAt(i)
                End If
            Next
            IPsList.VirtualListSize = MyParams.Privat24AllowedIP.Count
            IPsList.Refresh()

            EditIP.Dispose()
            EditIP = Nothing
        Catch ex As Exception
            Core.ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Private Sub ToolStripMenuItem8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem8.Click
        ToolStripButton8_Click(Me, Nothing)
    End Sub

    Private Sub ToolStripButton9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton9.Click
        ' With On Error Resume Next, a failing statement is skipped and the handler carries on.
        On Error Resume Next

        ' The confirmation text is Core.Strings(247); Cancel leaves the list unchanged.
        If MsgBox(Core.Strings(247), MsgBoxStyle.OkCancel) = MsgBoxResult.Ok Then
            ' Indices are copied before removal because shrinking VirtualListSize changes the
            ' selection.
            Dim selindex(IPsList.SelectedIndices.Count - 1) As Integer
            IPsList.SelectedIndices.CopyTo(selindex, 0)

            ' Updates are suspended so the list redraws once after all removals.
            IPsList.BeginUpdate()

            ' Removes from the last copied index down so that each removal leaves the remaining
            ' indices valid.
            For i As Integer = selindex.Length - 1 To 0 Step -1
                MyParams.Privat24AllowedIP.RemoveAt(selindex(i))

            Next
            IPsList.VirtualListSize = MyParams.Privat24AllowedIP.Count
            IPsList.EndUpdate()
        End If
    End Sub

    Private Sub ToolStripMenuItem7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem7.Click
        ToolStripButton9_Click(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Set while Ctrl is held over the list and cleared in IPsList_KeyUp. Used to recognise Ctrl+A.
    ''' </summary>
    Dim CtrlDown As Boolean
    
    ''' <summary>
    ''' Enter, Space and double-click edit, Delete removes and Insert adds, all through the toolbar
    ''' handlers.
    ''' </summary>
    Private Sub IPsList_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles IPsList.KeyDown
        With e
            Select Case .KeyCode
                Case Windows.Forms.Keys.Enter
                    ToolStripButton8_Click(Me, Nothing)
                Case Windows.Forms.Keys.Space
                    ToolStripButton8_Click(Me, Nothing)
                Case Keys.Delete
                    ToolStripButton9_Click(Me, Nothing)
                Case Windows.Forms.Keys.Insert
                    ToolStripButton7_Click(Me, Nothing)
                Case Windows.Forms.Keys.ControlKey
                    CtrlDown = True
                Case Windows.Forms.Keys.A
                    ' Ctrl+A sends one message through SendMessageLVI with item index -1 rather
                    ' than touching each virtual row, and BeginUpdate/EndUpdate hold repainting
                    ' until it returns.
                    If CtrlDown Then
                        IPsList.BeginUpdate()
                        Dim lvi As New LVITEM
                        lvi.stateMask = 2
                        lvi.state = 2
                        SendMessageLVI(IPsList.Handle, 4139, -1, lvi)
                        IPsList.EndUpdate()
                    End If

            End Select

        End With
    End Sub

    Private Sub IPsList_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles IPsList.KeyUp
        ' Releasing Ctrl ends the Ctrl+A window opened in IPsList_KeyDown.
        If e.KeyCode = Keys.ControlKey Then CtrlDown = False
    End Sub

    Private Sub IPsList_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles IPsList.DoubleClick
        ToolStripButton8_Click(Me, Nothing)
    End Sub

    Private Sub CitypayUA_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' The form stays disabled while Core.Locked is set. The list size is resynced on every
        ' activation.
        Me.Enabled = Not Core.Locked
        Core.EnableDoubleBuffer(IPsList)
        IPsList.VirtualListSize = MyParams.Privat24AllowedIP.Count
    End Sub

    Private Sub UseIPFilter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseIPFilter.Click
        ' Turning the filter on with an empty list opens the add dialog at once.
        If UseIPFilter.Checked = True And IPsList.VirtualListSize = 0 Then ToolStripButton7_Click(Me, Nothing)
    End Sub

    Private Sub Privat24_Prefences_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
End Class
End Namespace
