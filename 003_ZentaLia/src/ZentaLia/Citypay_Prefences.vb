' Provides a preferences dialog with a numeric field, an IP filter switch and a list of allowed
' addresses kept in MyParams.CitypayAllowedIP. The list view holds no items of its own and reads
' each row from that shared list on demand. For that reason, every handler that changes the list
' afterwards resets VirtualListSize and refreshes. Adding expands a start-to-end range into single
' addresses, editing replaces one entry, and deleting removes the selection. Menu items, keys and
' double click all route to the same three toolbar handlers.
Namespace ZentaLia
Public Class Citypay_Prefences
    
#Region "Initializations"
#End Region

    
#Region "Events"


    Private Sub OnlinePayComm_KeyPress(sender As Object, e As KeyPressEventArgs) Handles OnlinePayComm.KeyPress
        CheckMyInt(sender, e)
    End Sub

    Private Sub OnlinePayComm_TextChanged(sender As Object, e As EventArgs) Handles OnlinePayComm.TextChanged
        ' The bounds passed here are -32000 to 32000.
        CheckInt(sender, False, -32000, 32000)

    End Sub

#End Region


    
#Region "Buttons"
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' Setting DialogResult before closing lets the code that opened the dialog tell OK apart
        ' from Cancel.
        DialogResult = Windows.Forms.DialogResult.OK
        Close()
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
        Close()
    End Sub
#End Region

    
    Private Sub Citypay_Prefences_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub

    Private Sub Citypay_Prefences_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Shown

    End Sub

#Region "Events handling"
    Private Sub Citypay_Prefences_Activated(sender As Object, e As EventArgs) Handles MyBase.Activated
        ' The address count is re-read on every activation, so the list matches any change made to
        ' the shared list while the form was inactive.
        Enabled = Not Locked
        IPsList.VirtualListSize = MyParams.CitypayAllowedIP.Count

        EnableDoubleBuffer(IPsList)

    End Sub

    Private Sub CheckBox1_CheckedChanged(sender As Object, e As EventArgs) Handles UseIPFilter.CheckedChanged
        AllowIPGroup.Enabled = UseIPFilter.Checked
    End Sub

    Private Sub IPsList_SelectedIndexChanged(sender As Object, e As EventArgs) Handles IPsList.SelectedIndexChanged
        Try
            ' The edit and delete buttons and menu items are enabled only while at least one row
            ' is selected.
            Dim vis As Boolean = Not (IPsList.SelectedIndices.Count = 0)
            ToolStripButton8.Enabled = vis
            ToolStripButton9.Enabled = vis
            ToolStripMenuItem8.Enabled = vis
            ToolStripMenuItem7.Enabled = vis
        Catch ex As Exception
        End Try
    End Sub

    Private Sub IPsList_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles IPsList.ColumnClick
        EnableDoubleBuffer(IPsList)
    End Sub


    Private Sub IPsList_RetrieveVirtualItem(ByVal sender As System.Object, ByVal e As System.Windows.Forms.RetrieveVirtualItemEventArgs) Handles IPsList.RetrieveVirtualItem
        Try
            Dim lvi As ListViewItem
            ' A virtual list view must receive an item for each index it asks for. The row text is
            ' the address string stored at that index.
            lvi = New ListViewItem(MyParams.CitypayAllowedIP.Item(e.ItemIndex))
            e.Item = lvi
        Catch ex As Exception
            ' If the index can't be read, RetGoodItem still supplies an item so the list view gets
            ' one.
            e.Item = RetGoodItem(IPsList)
        End Try
    End Sub

#End Region


    Private Sub ToolStripButton7_Click(sender As Object, e As EventArgs) Handles ToolStripButton7.Click
        Try
            Using IPPicker As New IP3 With {.NoFillIPRange = True}
            If IPPicker.ShowDialog = Windows.Forms.DialogResult.OK Then
                Dim IP1 = Split(IPPicker.IpText.Text.Trim(" "c), ".")
                Dim IP2 = Split(IPPicker.IpText2.Text.Trim(" "c), ".")
                ' Nothing is added unless both texts split into four dotted parts, but the list is
                ' still resized below. A part that isn't a number makes CInt throw, and the error
                ' is logged.
                If IP1.Length = 4 And IP2.Length = 4 Then
                    For i = CInt(IP1(0)) To CInt(IP2(0))
                        Dim jMax As Integer = CInt(IP2(1))
                        If i <> CInt(IP2(0)) Then jMax = 255
                        For j = CInt(IP1(1)) To jMax
                            Dim kMax As Integer = CInt(IP2(2))
                            ' The inner octet runs to 255 except when all outer octets are at
                            ' their end values, where it stops at the end address.
                            If i <> CInt(IP2(0)) Or j <> CDbl(IP2(1)) Then kMax = 255
                            For k = CInt(IP1(2)) To kMax
                                Dim lMax = CInt(IP2(3))
                                If i <> CInt(IP2(0)) Or j <> CDbl(IP2(1)) Or k <> CDbl(IP2(2)) Then lMax = 255
                                For l = CInt(IP1(3)) To lMax
                                    Dim CurIP = ""
                                    CurIP = CStr(i & "." & j & "." & k & "." & l)
                                    ' An address already in the list is skipped, so overlapping
                                    ' ranges add no duplicates.
                                    If MyParams.CitypayAllowedIP.IndexOf(CurIP) < 0 Then MyParams.CitypayAllowedIP.Add(CurIP)
                                Next
                                ' After the first pass, each lower octet is reset to 0, so later
                                ' passes start from the bottom and not from the start address.
                                IP1(3) = "0"
                            Next
                            IP1(2) = "0"
                        Next
                        IP1(1) = "0"
                    Next
                End If


                IPsList.VirtualListSize = MyParams.CitypayAllowedIP.Count
                IPsList.Refresh()
            End If
            End Using
            
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try

    End Sub

    Private Sub ToolStripMenuItem6_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem6.Click
        ToolStripButton7_Click(Me, Nothing)
    End Sub

    Private Sub ToolStripButton8_Click(sender As Object, e As EventArgs) Handles ToolStripButton8.Click
        Try
            If IPsList.SelectedIndices.Count = 0 Then
                Exit Sub
            End If
            Dim IPPicker As New IP3 With {.NoFillIPRange = True}
            Dim foundone As ListViewItem = IPsList.Items(IPsList.SelectedIndices(0))
            ' Only the first selected row is edited, and the picker's first address text is used
            ' both to seed the dialog and to read the result.
            IPPicker.IpText.Text = CStr(MyParams.CitypayAllowedIP(IPsList.SelectedIndices(0)))


            If IPPicker.ShowDialog = Windows.Forms.DialogResult.OK Then
                MyParams.CitypayAllowedIP(IPsList.SelectedIndices(0)) = CStr(IPPicker.IpText.Text)
            End If

            '' Clear Empty items
            For i = MyParams.CitypayAllowedIP.Count - 1 To 0 Step -1
                If Len(MyParams.CitypayAllowedIP(i)) <= 6 Then
                    MyParams.CitypayAllowedIP.RemoveAt(i)
                End If
            Next


            IPsList.VirtualListSize = MyParams.CitypayAllowedIP.Count
            IPsList.Refresh()
            ' The picker is disposed here by hand, because this method does not use a Using block.
            IPPicker.Dispose() : IPPicker = Nothing
            

        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Private Sub ToolStripMenuItem8_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem8.Click
        ToolStripButton8_Click(Me, Nothing)
    End Sub

    Private Sub ToolStripButton9_Click(sender As Object, e As EventArgs) Handles ToolStripButton9.Click
        ' With On Error Resume Next, a failing step is skipped and the remaining steps still run.
        On Error Resume Next
        If MsgBox(Strings(247), MsgBoxStyle.OkCancel) = MsgBoxResult.Ok Then
            Dim mySelected(IPsList.SelectedIndices.Count - 1) As Integer
            ' The selected indices are copied first, because the selection collection changes as
            ' entries are removed.
            IPsList.SelectedIndices.CopyTo(mySelected, 0)
            IPsList.BeginUpdate()
            ' Working from the last copied index to the first keeps the positions still to be
            ' removed valid, as long as the indices are ascending.
            For i = mySelected.Length - 1 To 0 Step -1
                MyParams.CitypayAllowedIP.RemoveAt(mySelected(i))
            Next
            IPsList.VirtualListSize = MyParams.CitypayAllowedIP.Count
            IPsList.EndUpdate()
        End If
        
    End Sub

    Private Sub ToolStripMenuItem7_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem7.Click
        ToolStripButton9_Click(Me, Nothing)
    End Sub

    Private Sub IPsList_KeyDown(sender As Object, e As KeyEventArgs) Handles IPsList.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter : ToolStripButton8_Click(Me, Nothing)
            Case Keys.Space : ToolStripButton8_Click(Me, Nothing)
            Case Keys.Delete : ToolStripButton9_Click(Me, Nothing)
            Case Keys.Insert : ToolStripButton7_Click(Me, Nothing)
            ' CtrlDown is set here and cleared in KeyUp, so the A key below only acts while Ctrl
            ' is held.
            Case Keys.ControlKey : CtrlDown = True
            Case Keys.A
                If CtrlDown = True Then
                    IPsList.BeginUpdate()
                    Dim objItem As New LVITEM()
                    objItem.stateMask = &H2
                    objItem.state = &H2
                    ' With Ctrl+A, one native message is sent to the list's window handle with
                    ' index -1 and the state bits set above.
                    SendMessageLVI(CInt(IPsList.Handle), &H102B, -1, objItem)
                    IPsList.EndUpdate()
                End If
        End Select


    End Sub


    Private Sub IPsList_KeyUp(sender As Object, e As KeyEventArgs) Handles IPsList.KeyUp
        If e.KeyCode = Keys.ControlKey Then CtrlDown = False
    End Sub

    Private Sub IPsList_DoubleClick(sender As Object, e As EventArgs) Handles IPsList.DoubleClick
        ToolStripButton8_Click(Me, Nothing)
    End Sub

    Private CtrlDown As Boolean

    Private Sub UseIPFilter_Click(sender As Object, e As EventArgs) Handles UseIPFilter.Click
        ' Ticking the filter while no addresses exist opens the range dialog straight away, so
        ' that an address can be added right after the filter is turned on.
        If UseIPFilter.Checked = True And IPsList.VirtualListSize = 0 Then
            ToolStripButton7_Click(Me, Nothing)

        End If

    End Sub
End Class
End Namespace
