' A dialog for editing preferences: a numeric commission field, an IP-filter switch and a list of
' allowed IP addresses kept in MyParams.TelCellAllowedIP. The list view runs in virtual mode, so
' every add, edit or delete changes that shared list first, then resets VirtualListSize and lets
' RetrieveVirtualItem rebuild rows on demand. Toolbar buttons hold the add, edit and delete logic,
' and the menu items, keys and double-click all call those same handlers. OK and Cancel set
' DialogResult before closing, so the caller can read the outcome after ShowDialog.
Option Explicit On
Namespace ZentaLia
Public Class TelCell_Prefences
    ''' <summary>
    ''' Set on Control key-down and cleared on key-up, so a later A key-down can tell whether it is
    ''' Ctrl+A.
    ''' </summary>
    Dim CtrlDown As Boolean
    Private Sub OnlinePayComm_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles OnlinePayComm.KeyPress
        CheckMyInt(sender, e)
    End Sub

    Private Sub OnlinePayComm_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OnlinePayComm.TextChanged
        ' Runs on every text change, passing the range -32000 to 32000 to CheckInt.
        CheckInt(sender, True, -32000, 32000)
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseIPFilter.CheckedChanged
        ' The allowed-IP group can only be used while the filter box is checked.
        AllowIPGroup.Enabled = UseIPFilter.Checked
    End Sub

    Private Sub IPsList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles IPsList.SelectedIndexChanged
        Try
            ' Edit and delete stay disabled until at least one row is selected.
            Dim enb As Boolean = Not IPsList.SelectedIndices.Count = 0
            ToolStripButton8.Enabled = enb
            ToolStripButton9.Enabled = enb
            ToolStripMenuItem8.Enabled = enb
            ToolStripMenuItem7.Enabled = enb
        Catch ex As Exception
        End Try
    End Sub

    Private Sub IPsList_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles IPsList.ColumnClick
        EnableDoubleBuffer(IPsList)
    End Sub

    Private Sub IPsList_RetrieveVirtualItem(ByVal sender As Object, ByVal e As System.Windows.Forms.RetrieveVirtualItemEventArgs) Handles IPsList.RetrieveVirtualItem
        Try
            ' In virtual mode the row for a requested index is built from the shared list; if that
            ' index no longer exists, RetrieveVirtualItem falls back to RetGoodItem so the list
            ' view still receives an item.
            Dim lvi As New ListViewItem(MyParams.TelCellAllowedIP(e.ItemIndex))
            e.Item = lvi
        Catch ex As Exception
            e.Item = RetGoodItem(IPsList)
        End Try
    End Sub

    Private Sub ToolStripButton7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton7.Click
        Try
            ' Adds every address from the start to the end address, inclusive; non-numeric octets
            ' make CInt throw, and the exception is logged.
            Dim ip3f As New IP3
            ip3f.NoFillIPRange = True
            If ip3f.ShowDialog = Windows.Forms.DialogResult.OK Then
                Dim arr1() As String
                arr1 = Split(ip3f.IpText.Text.Trim(" "), ".")
                Dim arr2() As String
                arr2 = Split(ip3f.IpText2.Text.Trim(" "), ".")
                ' Each address must split into exactly four parts; otherwise nothing is added, but
                ' the list is still resized and refreshed.
                If arr1.Length = 4 And arr2.Length = 4 Then
                    For i1 As Integer = CInt(arr1(0)) To CInt(arr2(0))
                        Dim max2 As Integer = arr2(1)
                        If i1 <> arr2(0) Then max2 = 255
                        For i2 As Integer = CInt(arr1(1)) To max2
                            Dim max3 As Integer = arr2(2)
                            ' Until the first and second octets reach the end address's values,
                            ' each block runs up to 255.
                            If i1 <> arr2(0) Or i2 <> arr2(1) Then max3 = 255
                            For i3 As Integer = CInt(arr1(2)) To CInt(max3)
                                Dim max4 As Integer = arr2(3)
                                If i1 <> arr2(0) Or i2 <> arr2(1) Or i3 <> arr2(2) Then max4 = 255
                                For i4 As Integer = CInt(arr1(3)) To CInt(max4)
                                    Dim cip As String = ""
                                    cip = i1 & "." & i2 & "." & i3 & "." & i4
                                    ' Duplicates are skipped; IndexOf scans the whole list for
                                    ' every candidate address.
                                    If MyParams.TelCellAllowedIP.IndexOf(cip) < 0 Then
                                        MyParams.TelCellAllowedIP.Add(cip)
                                    End If
                                Next
                                ' Later blocks start at 0 instead of the start address's octet.
                                arr1(3) = "0"
                            Next
                            arr1(2) = "0"
                        Next
                        arr1(1) = "0"
                    Next
                End If
                ' The virtual size must match the list count so that rows are only requested for
                ' indices that exist.
                IPsList.VirtualListSize = MyParams.TelCellAllowedIP.Count
                IPsList.Refresh()
            End If
            ip3f.Dispose()
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Private Sub ToolStripMenuItem6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem6.Click
        ToolStripButton7_Click(Me, Nothing)
    End Sub

    Private Sub ToolStripButton8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton8.Click
        Try
            ' Only the first selected row is edited.
            If IPsList.SelectedIndices.Count = 0 Then Return
            Dim ip3f As New IP3
            ip3f.NoFillIPRange = True
            Dim item1 As ListViewItem = IPsList.Items(IPsList.SelectedIndices(0))
            ' The dialog opens filled with the current address, and OK replaces that entry in
            ' place.
            ip3f.IpText.Text = MyParams.TelCellAllowedIP(IPsList.SelectedIndices(0))
            If ip3f.ShowDialog = Windows.Forms.DialogResult.OK Then
                MyParams.TelCellAllowedIP(IPsList.SelectedIndices(0)) = ip3f.IpText.Text
            End If
            ' Runs whether the dialog was confirmed or cancelled, dropping every entry of six
            ' characters or fewer (for example "1.2.3"). It walks backward so each RemoveAt leaves
            ' the indices still to be visited unchanged.
            For i1 As Integer = MyParams.TelCellAllowedIP.Count - 1 To 0 Step -1
                If MyParams.TelCellAllowedIP(i1).Length <= 6 Then
                    MyParams.TelCellAllowedIP.RemoveAt(i1)
                End If
            Next
            IPsList.VirtualListSize = MyParams.TelCellAllowedIP.Count
            IPsList.Refresh()
            ip3f.Dispose()
            ip3f = Nothing
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Private Sub ToolStripMenuItem8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem8.Click
        ToolStripButton8_Click(Me, Nothing)
    End Sub

    Private Sub ToolStripButton9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton9.Click
        ' Any failing statement below is skipped and execution continues.
        On Error Resume Next
        ' Removal happens only when the user confirms with OK.
        If MsgBox(Strings(247), MsgBoxStyle.OkCancel) = vbOK Then
            ' The selection is copied first because removing entries changes indices; with nothing
            ' selected the array is empty and the loop does nothing.
            Dim selitems(IPsList.SelectedIndices.Count - 1) As Integer
            IPsList.SelectedIndices.CopyTo(selitems, 0)
            IPsList.BeginUpdate()
            ' Removes from the last copied index back to the first.
            For i1 As Integer = selitems.Length - 1 To 0 Step -1
                MyParams.TelCellAllowedIP.RemoveAt(selitems(i1))
            Next
            IPsList.VirtualListSize = MyParams.TelCellAllowedIP.Count
            IPsList.EndUpdate()
        End If
    End Sub

    Private Sub ToolStripMenuItem7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem7.Click
        ToolStripButton9_Click(Me, Nothing)
    End Sub

    Private Sub IPsList_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles IPsList.KeyDown
        Select Case e.KeyCode
            ' Enter, Space and double-click edit, Delete removes and Insert adds.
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
                    Dim lvi As New LVITEM
                    lvi.stateMask = LVIS_SELECTED
                    lvi.state = LVIS_SELECTED
                    ' Index -1 in LVM_SETITEMSTATE applies the selected state to every item at
                    ' once.
                    SendMessageLVI(IPsList.Handle, LVM_SETITEMSTATE, -1, lvi)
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
        ' On each activation the form is disabled while Locked, and the list size is synced with
        ' the shared list.
        Me.Enabled = Not Locked
        EnableDoubleBuffer(IPsList)
        IPsList.VirtualListSize = MyParams.TelCellAllowedIP.Count
    End Sub

    Private Sub UseIPFilter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseIPFilter.Click
        ' Checking the filter while the list is empty opens the add-range dialog at once.
        If UseIPFilter.Checked And IPsList.VirtualListSize = 0 Then ToolStripButton7_Click(Me, Nothing)
    End Sub

    Sub New()
        ' ReadTranslation is called before InitializeComponent, so the form's controls do not yet
        ' exist at that point.
        SLC.ReadTranslation(Me)
        InitializeComponent()
    End Sub

    Private Sub TelCell_Prefences_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub
End Class
End Namespace
