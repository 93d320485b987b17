' Preferences dialog that keeps an allowed-IP list in MyParams.KrasplatAllowedIP and shows it
' through the virtual ListView IPsList, which builds each row from that list on demand. Commands
' from the toolbar, the context menu, the keyboard, a double-click and the filter checkbox all go
' through the add, edit and delete handlers (ToolStripButton7, 8 and 9). Each of these handlers
' resets IPsList.VirtualListSize after changing the list, so the view keeps the list's count. A 10
' ms timer polls the shared GlobalCtrlDown and GlobalEnterDown flags and treats Ctrl+Enter as OK.
' Button1 and Button2 close the dialog with an OK or Cancel result for the caller to act on.
Namespace ZentaLia
Public Class Krasplat_Prefences
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' The OK result is also what the timer's Ctrl+Enter shortcut produces, because it calls
        ' this handler.
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub Krasplat_Prefences_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error Resume Next
        Timer1.Interval = 10
        ' Clearing the Enter flag before the timer starts stops an Enter press made before the
        ' dialog opened from confirming it at once.
        GlobalEnterDown = False
        Timer1.Enabled = True
    End Sub

    Private Sub Krasplat_Prefences_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Stopping the timer keeps it from polling the shared key flags after the form has closed.
        Timer1.Stop()
    End Sub

    Friend WithEvents Timer1 As System.Windows.Forms.Timer = New System.Windows.Forms.Timer()
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        On Error Resume Next
        If Me.IsDisposed Then
            Exit Sub
        End If
        ' Only the foreground form reacts, so Ctrl+Enter typed into another window does not
        ' confirm this dialog.
        If GetForegroundWindow() = Me.Handle Then
            If GlobalCtrlDown And GlobalEnterDown Then
                ' The flag is cleared before the OK handler is called, so one Enter press confirms
                ' only once.
                GlobalEnterDown = False
                Call Button1_Click(Me, Nothing)
            End If
        End If
    End Sub

    Private Sub OnlinePayComm_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles OnlinePayComm.KeyPress
        Call CheckMyInt(sender, e)
    End Sub

    Private Sub OnlinePayComm_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OnlinePayComm.TextChanged
        Call InputCore.CheckInt(sender, True, -32000, 32000)
    End Sub

    Private Sub Krasplat_Prefences_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' While the shared Locked flag is set, the whole form is disabled each time it is
        ' activated.
        Me.Enabled = Not Locked
        Timer1.Enabled = True
        EnableDoubleBuffer(Me.IPsList)
    End Sub

    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseIPFilter.CheckedChanged
        AllowIPGroup.Enabled = UseIPFilter.Checked
    End Sub

    Private Sub IPsList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles IPsList.SelectedIndexChanged
        Try
            ' The edit and delete commands are enabled only while at least one row is selected.
            Dim myCheck = Not (IPsList.SelectedIndices.Count = 0)
            ToolStripButton8.Enabled = myCheck
            ToolStripButton9.Enabled = myCheck
            ToolStripMenuItem8.Enabled = myCheck
            ToolStripMenuItem7.Enabled = myCheck
        Catch ex As Exception

        End Try
    End Sub

    Private Sub IPsList_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles IPsList.ColumnClick
        EnableDoubleBuffer(Me.IPsList)
    End Sub

    Private Sub IPsList_RetrieveVirtualItem(ByVal sender As Object, ByVal e As System.Windows.Forms.RetrieveVirtualItemEventArgs) Handles IPsList.RetrieveVirtualItem
        Try
            Dim lvi As New ListViewItem(MyParams.KrasplatAllowedIP.Item(e.ItemIndex))
            e.Item = lvi
        Catch ex As Exception
            e.Item = RetGoodItem(IPsList)
        End Try
    End Sub

    Private Sub ToolStripButton7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton7.Click
        Try

            Using FormIP3 As New IP3
            FormIP3.NoFillIPRange = True

            If FormIP3.ShowDialog() = Windows.Forms.DialogResult.OK Then


                ' Both endpoints are split into octets. Only a pair with exactly four parts each
                ' adds addresses, but the view is still refreshed afterwards.
                Dim myIPstr As String() = Split(FormIP3.IpText.Text.Trim(" "), ".")
                Dim myIPstr2 As String() = Split(FormIP3.IpText2.Text.Trim(" "), ".")

                If myIPstr.Length = 4 And myIPstr2.Length = 4 Then
                    For myIPsrc1 As Integer = myIPstr(0) To myIPstr2(0)
                        Dim MaxV2 As Integer = myIPstr2(1)
                        If myIPsrc1 <> myIPstr2(0) Then MaxV2 = 255
                        For myIPsrc2 As Integer = myIPstr(1) To MaxV2
                            Dim MaxV3 As Integer = myIPstr2(2)
                            If myIPsrc2 <> myIPstr2(1) Or myIPsrc1 <> myIPstr2(0) Then MaxV3 = 255
                            For myIPsrc3 As Integer = myIPstr(2) To MaxV3
                                Dim MaxV4 As Integer = myIPstr2(3)
                                If myIPsrc3 <> myIPstr2(2) Or myIPsrc2 <> myIPstr2(1) Or myIPsrc1 <> myIPstr2(0) Then MaxV4 = 255
                                For myIPsrc4 As Integer = myIPstr(3) To MaxV4
                                    Dim MyIP As String = ""

                                    MyIP = myIPsrc1 & "." & myIPsrc2 & "." & myIPsrc3 & "." & myIPsrc4
                                    ' Addresses already in the list are skipped, so adding ranges
                                    ' that overlap creates no duplicates.
                                    If MyParams.KrasplatAllowedIP.IndexOf(MyIP) < 0 Then
                                        MyParams.KrasplatAllowedIP.Add(MyIP)
                                    End If
                                Next
                                ' After the first pass, an inner octet restarts at 0 instead of
                                ' the start address's octet, so later blocks are covered in full.
                                myIPstr(3) = "0"
                            Next
                            myIPstr(2) = "0"
                        Next
                        myIPstr(1) = "0"
                    Next
                End If

                IPsList.VirtualListSize = MyParams.KrasplatAllowedIP.Count
                IPsList.Refresh()
            End If
            End Using

        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Private Sub ToolStripMenuItem6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem6.Click
        ToolStripButton7_Click(Me, Nothing)
    End Sub

    Private Sub ToolStripButton8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton8.Click
        Try
            If IPsList.SelectedIndices.Count = 0 Then Exit Sub
            Dim FormIP3 As New IP3
            FormIP3.NoFillIPRange = True
            Dim lvi As ListViewItem = IPsList.Items(IPsList.SelectedIndices.Item(0))
            ' Only the first selected entry is edited, and the dialog opens already filled with
            ' its current text.
            FormIP3.IpText.Text = MyParams.KrasplatAllowedIP(IPsList.SelectedIndices.Item(0))
            If FormIP3.ShowDialog() = Windows.Forms.DialogResult.OK Then
                MyParams.KrasplatAllowedIP(IPsList.SelectedIndices.Item(0)) = FormIP3.IpText.Text
            End If
            For aa = MyParams.KrasplatAllowedIP.Count - 1 To 0 Step -1
                If Len(MyParams.KrasplatAllowedIP.Item(aa)) <= 6 Then
                    MyParams.KrasplatAllowedIP.RemoveAt(aa)
                End If
            Next
            IPsList.VirtualListSize = MyParams.KrasplatAllowedIP.Count
            IPsList.Refresh()
            ' This form is disposed by hand because, unlike the add handler, it is not created in
            ' a Using block.
            FormIP3.Dispose()
            FormIP3 = Nothing

        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Private Sub ToolStripMenuItem8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem8.Click
        ToolStripButton8_Click(Me, Nothing)
    End Sub

    Private Sub ToolStripButton9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton9.Click

        On Error Resume Next
        If MsgBox(Strings.Item(247), MsgBoxStyle.OkCancel) = MsgBoxResult.Ok Then


            ' The selected indices are copied first because each RemoveAt changes the list under
            ' the selection. Removing from the end of the copy means that, with the indices
            ' ascending, earlier positions stay valid.
            Dim xIndices(IPsList.SelectedIndices.Count - 1) As Integer
            IPsList.SelectedIndices.CopyTo(xIndices, 0)
            IPsList.BeginUpdate()
            For i As Integer = xIndices.Length - 1 To 0 Step -1
                MyParams.KrasplatAllowedIP.RemoveAt(xIndices(i))
            Next
            IPsList.VirtualListSize = MyParams.KrasplatAllowedIP.Count
            IPsList.EndUpdate()
        End If
    End Sub

    ''' <summary>
    ''' Set by KeyDown and cleared by KeyUp, this flag lets Ctrl+A be recognised as select-all.
    ''' </summary>
    Private CtrlDown As Boolean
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
            Case Keys.ControlKey
                CtrlDown = True
            Case Keys.A
                If CtrlDown Then
                    IPsList.BeginUpdate()
                    Dim normItem As New LVITEM
                    normItem.stateMask = LVIS_SELECTED
                    normItem.state = LVIS_SELECTED
                    ' Index -1 in LVM_SETITEMSTATE applies the state to every item, so all virtual
                    ' rows are selected with one message instead of one by one.
                    SendMessageLVI(Me.IPsList.Handle, LVM_SETITEMSTATE, -1, normItem)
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
        Call ToolStripButton8_Click(Me, Nothing)
    End Sub

    ''' <summary>
    ''' This second Activated handler resyncs the virtual size, picking up any change made to the
    ''' shared list while the form was inactive.
    ''' </summary>
    Private Sub CitypayUA_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        EnableDoubleBuffer(Me.IPsList)
        IPsList.VirtualListSize = MyParams.KrasplatAllowedIP.Count
    End Sub

    Private Sub UseIPFilter_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles UseIPFilter.Click
        ' Turning the filter on while the list is empty opens the add-range dialog at once.
        If UseIPFilter.Checked And IPsList.VirtualListSize = 0 Then
            Call ToolStripButton7_Click(Me, Nothing)
        End If
    End Sub

    Private Sub ToolStripMenuItem7_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem7.Click
        Call ToolStripButton9_Click(Me, Nothing)
    End Sub

    Private Sub ContextMenuStrip1_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)

    End Sub
End Class
End Namespace
