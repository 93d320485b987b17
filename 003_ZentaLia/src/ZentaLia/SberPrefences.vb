' A dialog for editing the allowed-IP list kept in Core.MyParams.SberAllowedIP, with OK and Cancel
' setting DialogResult before closing. The list is shown in a virtual ListView that asks for each
' row by index, so every add, edit or delete ends by setting VirtualListSize to the list's count.
' Adding expands a start-to-end address range from an IP3 dialog into individual dotted addresses,
' editing reopens IP3 for one entry, and deleting removes the selected indices. Menu items, keys
' and double-click all route to the same three toolbar handlers, and activation re-syncs the list
' size and disables the form while Core.Locked is set.
Imports System.Windows.Forms
Namespace ZentaLia
Public Class SberPrefences
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseIPFilter.CheckedChanged
        AllowIPGroup.Enabled = UseIPFilter.Checked
    End Sub
#Region "WLIP"

    Private Sub IPsList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles IPsList.SelectedIndexChanged
        Try
            ' Edit and delete controls are enabled whenever at least one row is selected, not just
            ' exactly one.
            Dim onlyOne As Boolean = IPsList.SelectedIndices.Count <> 0
            Me.ToolStripButton8.Enabled = onlyOne
            Me.ToolStripButton9.Enabled = onlyOne
            Me.ToolStripMenuItem8.Enabled = onlyOne
            Me.ToolStripMenuItem7.Enabled = onlyOne
        Catch ex As Exception
        End Try
    End Sub

    Private Sub IPsList_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles IPsList.ColumnClick
        ' Column clicks only re-apply double buffering; nothing is sorted here.
        Core.EnableDoubleBuffer(Me.IPsList)
    End Sub

    Private Sub IPsList_RetrieveVirtualItem(ByVal sender As Object, ByVal e As System.Windows.Forms.RetrieveVirtualItemEventArgs) Handles IPsList.RetrieveVirtualItem
        Try
            ' The row text is the stored address at the requested index; if that lookup throws,
            ' for example when the list has shrunk, Core.RetGoodItem supplies a fallback item.
            Dim ss As New ListViewItem(Core.MyParams.SberAllowedIP(e.ItemIndex))
            e.Item = ss
            ss = Nothing
        Catch ex As Exception
            e.Item = Core.RetGoodItem(Me.IPsList)
        End Try
    End Sub

    Private Sub ToolStripButton7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton7.Click
        Try
            Dim elemform As New IP3
            elemform.NoFillIPRange = True
            If elemform.ShowDialog = DialogResult.OK Then
                ' Both addresses are split on dots, and a range is expanded only when each yields
                ' exactly four parts; otherwise nothing is added, but the list is still resized
                ' and refreshed.
                Dim ipA() As String = Split(elemform.IpText.Text.Trim(" "), ".")
                Dim ipB() As String = Split(elemform.IpText2.Text.Trim(" "), ".")
                If ipA.Length = 4 And ipB.Length = 4 Then
                    Dim ip_1 As Integer
                    Dim ip_2_int As Integer
                    Dim ip_2 As Integer
                    Dim ip_3 As Integer
                    Dim ip_3_int As Integer
                    Dim ip_4 As Integer
                    Dim ip_4_int As Integer
                    For ip_1 = CInt(ipA(0)) To CInt(ipB(0))
                        ip_2_int = CInt(ipB(1))
                        ' While the first part is below its end value, the second part may run
                        ' through 255.
                        If ip_1 <> CDbl(ipB(0)) Then ip_2_int = 255
                        For ip_2 = CInt(ipA(1)) To ip_2_int
                            ip_3_int = CInt(ipB(2))
                            ' The third part runs up to 255 while the first or second part is short
                            ' of its end value. Only at the end values is it limited by the upper
                            ' address.
                            If ip_1 <> CDbl(ipB(0)) Or ip_2 <> CDbl(ipB(1)) Then
                                ip_3_int = 255
                            End If
                            For ip_3 = CInt(ipA(2)) To ip_3_int
                                ip_4_int = CInt(ipB(3))
                                ' The fourth part stops at the end address's fourth part only when
                                ' all three higher parts equal the end values.
                                If ip_1 <> CDbl(ipB(0)) Or ip_2 <> CDbl(ipB(1)) Or ip_3 <> CDbl(ipB(2)) Then
                                    ip_4_int = 255
                                End If
                                For ip_4 = CInt(ipA(3)) To ip_4_int
                                    Dim ipAddr As String = ""
                                    ipAddr = ip_1 & "." & ip_2 & "." & ip_3 & "." & ip_4
                                    ' The IndexOf check skips addresses already in the list, so
                                    ' overlapping ranges add nothing twice.
                                    If Core.MyParams.SberAllowedIP.IndexOf(ipAddr) < 0 Then
                                        Core.MyParams.SberAllowedIP.Add(ipAddr)
                                    End If
                                Next
                                ' After the first pass, lower parts restart at 0 rather than at
                                ' the start address's value, because each inner For reads its
                                ' start from ipA when it is entered again.
                                ipA(3) = "0"
                            Next
                            ipA(2) = "0"
                        Next
                        ipA(1) = "0"
                    Next
                End If
                Me.IPsList.VirtualListSize = Core.MyParams.SberAllowedIP.Count
                Me.IPsList.Refresh()
            End If
            elemform.Dispose()
        Catch ex As Exception
            Core.ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Menu items and keys call the toolbar handlers directly, so behaviour stays in one place.
    ''' </summary>
    Private Sub ToolStripMenuItem6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem6.Click
        Me.ToolStripButton7_Click(Me, Nothing)
    End Sub

    Private Sub ToolStripButton8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton8.Click
        Dim ocard As IP3
        Dim i As Integer
        Dim Item As ListViewItem
        Try
            If Me.IPsList.SelectedIndices.Count = 0 Then
                Exit Sub
            End If
            ocard = New IP3
            ocard.NoFillIPRange = True
            Item = Me.IPsList.Items(Me.IPsList.SelectedIndices(0))
            ' Only the first selected index is edited, even when several rows are selected.
            ocard.IpText.Text = Core.MyParams.SberAllowedIP(Me.IPsList.SelectedIndices(0))
            If ocard.ShowDialog = DialogResult.OK Then
                Core.MyParams.SberAllowedIP(Me.IPsList.SelectedIndices(0)) = ocard.IpText.Text
            End If
            For i = Core.MyParams.SberAllowedIP.Count - 1 To 0 Step -1
                If Len(Core.MyParams.SberAllowedIP(i)) <= 6 Then
                    Core.MyParams.SberAllowedIP.RemoveAt(i)
                End If
            Next
            Me.IPsList.VirtualListSize = Core.MyParams.SberAllowedIP.Count
            Me.IPsList.Refresh()
            ocard.Dispose()
            ocard = Nothing
        Catch ex As Exception
            Core.ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Private Sub ToolStripMenuItem8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem8.Click
        Me.ToolStripButton8_Click(Me, Nothing)
    End Sub

    Private Sub ToolStripButton9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton9.Click
        Dim items(), ItemIndex As Integer
        Dim i As Integer
        ' Any error skips only the failing statement and execution continues.
        On Error Resume Next
        If MsgBox(Core.Strings(247), MsgBoxStyle.OkCancel) = MsgBoxResult.Ok Then
            ' With no selection the array is empty and the loop below does nothing.
            ReDim items(Me.IPsList.SelectedIndices.Count - 1)
            ItemIndex = 0
            Me.IPsList.SelectedIndices.CopyTo(items, ItemIndex)
            Me.IPsList.BeginUpdate()
            ' Removing from the last copied index to the first keeps the remaining indices
            ' pointing at the same entries, provided the indices are in ascending order.
            For i = items.Length - 1 To 0 Step -1
                Core.MyParams.SberAllowedIP.RemoveAt(items(i))
            Next
            Me.IPsList.VirtualListSize = Core.MyParams.SberAllowedIP.Count
            Me.IPsList.EndUpdate()
        End If
    End Sub

    Private Sub ToolStripMenuItem7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem7.Click
        Me.ToolStripButton9_Click(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Set on Control key-down and cleared on key-up, so a later A key-down can be recognised as
    ''' Ctrl+A.
    ''' </summary>
    Private CtrlDown As Boolean
    Private Sub IPsList_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles IPsList.KeyDown
        Select Case e.KeyCode
            ' Return and Space edit, Delete removes and Insert adds, matching the toolbar.
            Case Keys.Return
                Me.ToolStripButton8_Click(Me, Nothing)
            Case Keys.Space
                Me.ToolStripButton8_Click(Me, Nothing)
            Case Keys.Delete
                Me.ToolStripButton9_Click(Me, Nothing)
            Case Keys.Insert
                Me.ToolStripButton7_Click(Me, Nothing)
            Case Keys.ControlKey
                Me.CtrlDown = True
            Case Keys.A
                If Me.CtrlDown Then
                    ' Ctrl+A sends an LVITEM to the list's window handle through
                    ' Core.SendMessageLVI, inside BeginUpdate/EndUpdate so the list redraws once.
                    Me.IPsList.BeginUpdate()
                    Dim lvI As New Core.LVITEM
                    lvI.stateMask = 2
                    lvI.state = 2
                    Core.SendMessageLVI(Me.IPsList.Handle.ToInt32, 4139, -1, lvI)
                    Me.IPsList.EndUpdate()
                End If
        End Select
    End Sub

    Private Sub IPsList_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles IPsList.KeyUp
        If e.KeyCode = Keys.ControlKey Then
            Me.CtrlDown = False
        End If
    End Sub

    Private Sub IPsList_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles IPsList.DoubleClick
        Me.ToolStripButton8_Click(Me, Nothing)
    End Sub
#End Region

    Private Sub UseIPFilter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseIPFilter.Click
        ' Turning the filter on while the list is empty opens the add dialog at once.
        If UseIPFilter.Checked And Me.IPsList.VirtualListSize = 0 Then
            Me.ToolStripButton7_Click(Me, Nothing)
        End If
    End Sub

    Private Sub SberPrefences_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' Each activation re-reads the count, so changes made to the list while the form was
        ' inactive appear when it regains focus.
        Me.Enabled = Not Core.Locked
        Me.IPsList.VirtualListSize = Core.MyParams.SberAllowedIP.Count
        Core.EnableDoubleBuffer(Me.IPsList)
    End Sub

    Private Sub OnlinePayComm_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles OnlinePayComm.KeyPress

        ' Key presses are checked by Core.CheckMyInt before they reach the box.
        Core.CheckMyInt(sender, e)
    End Sub

    Private Sub OnlinePayComm_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OnlinePayComm.TextChanged
        ' Pasted text raises no KeyPress, so each text change is also passed to InputCore.CheckInt
        ' with bounds -32000 to 32000.
        InputCore.CheckInt(sender, False, -32000.0F, 32000.0F)
    End Sub

    Private Sub Label2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label2.Click

    End Sub
End Class
End Namespace
