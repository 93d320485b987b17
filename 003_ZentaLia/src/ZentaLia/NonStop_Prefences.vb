' Dialog that edits an integer field and a list of allowed IP addresses held in the shared
' collection Core.MyParams.NonStopAllowedIP. The address list is a virtual ListView that reads its
' rows from that collection by index, so every add, edit and remove changes the collection first
' and then sets VirtualListSize to its Count. Toolbar buttons, menu items, double-click and the
' Enter, Space, Delete and Insert keys all lead to the same three add, edit and remove handlers.
' OK and Cancel only set DialogResult and close, while list changes go into the collection as they
' are made.
Namespace ZentaLia
Public Class NonStop_Prefences
    ''' <summary>
    ''' Set while the Control key is held down in the list and cleared on its key-up, so that
    ''' KeyDown can recognise Ctrl+A.
    ''' </summary>
    Dim CtrlDown As Boolean
    Private Sub Button1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button1.Click
        ' After ShowDialog returns, the caller reads DialogResult to tell OK from Cancel.
        DialogResult = DialogResult.OK
        Close()
    End Sub
    Private Sub Button2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button2.Click
        DialogResult = DialogResult.Cancel
        Close()
    End Sub
    Private Sub OnlinePayComm_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles OnlinePayComm.KeyPress
        ' Filters each typed character, and TextChanged then checks the whole text against the
        ' range -32000 to 32000.
        Core.CheckMyInt(sender, e)
    End Sub
    Private Sub OnlinePayComm_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles OnlinePayComm.TextChanged
        InputCore.CheckInt(sender, False, -32000, 32000)
    End Sub

    Private Sub OnlinePayComm2_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
        Core.CheckMyInt(sender, e)
    End Sub

    Private Sub OnlinePayComm2_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
        InputCore.CheckInt(sender, False, -32000, 32000)
    End Sub

    Private Sub NonStop_Prefences_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
    End Sub

    Private Sub NonStop_Prefences_Activated(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Activated
        ' The form is disabled whenever Core.Locked is set, and this is checked again each time
        ' the form is activated.
        Enabled = Not Core.Locked
        Call Core.EnableDoubleBuffer(Me.IPsList)
    End Sub

    Private Sub CheckBox1_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles UseIPFilter.CheckedChanged
        ' The group of allowed addresses can only be edited while the filter is switched on.
        AllowIPGroup.Enabled = UseIPFilter.Checked
    End Sub
    Private Sub IPsList_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles IPsList.SelectedIndexChanged
        Try
            ' Edit and remove need a selection, so their buttons and menu items follow whether any
            ' row is selected.
            Dim HasItems As Boolean = IPsList.SelectedIndices.Count <> 0
            Me.ToolStripButton8.Enabled = HasItems
            Me.ToolStripButton9.Enabled = HasItems
            Me.ToolStripMenuItem8.Enabled = HasItems
            Me.ToolStripMenuItem7.Enabled = HasItems
        Catch ex As Exception

        End Try
    End Sub

    Private Sub IPsList_ColumnClick(ByVal sender As Object, ByVal e As ColumnClickEventArgs) Handles IPsList.ColumnClick
        Call Core.EnableDoubleBuffer(Me.IPsList)
    End Sub

    Private Sub IPsList_RetrieveVirtualItem(ByVal sender As Object, ByVal e As RetrieveVirtualItemEventArgs) Handles IPsList.RetrieveVirtualItem
        Try
            ' In virtual mode the list asks for each row by index, and the row shows the entry at
            ' that index in the shared collection.
            Dim lst As New ListViewItem(Core.MyParams.NonStopAllowedIP(e.ItemIndex))
            e.Item = lst
        Catch ex As Exception
            ' If the index is past the end of the collection, for example when VirtualListSize is
            ' out of date, a fallback item is supplied so the list can still draw.
            e.Item = Core.RetGoodItem(Me.IPsList)
        End Try
    End Sub
    Private Sub ToolStripButton7_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ToolStripButton7.Click 'add IP

        Try
            Dim f As New IP3
            f.NoFillIPRange = True
            If f.ShowDialog() = Windows.Forms.DialogResult.OK Then
                Dim ips() As String = Split(f.IpText.Text.Trim(" "), ".")
                Dim ips2() As String = Split(f.IpText2.Text.Trim(" "), ".")
                ' Both ends of the range must split into exactly four parts. If they don't,
                ' nothing is added, but the list is still resized below.
                If ips.Length = 4 And ips2.Length = 4 Then
                    For c1 As Integer = ips(0) To ips2(0) 'цикл перебора всей добавляемой подсети
                        Dim d1 As Integer = ips2(1)
                        ' An octet runs up to the second end's value only while all the higher
                        ' octets equal the second end. Otherwise it runs up to 255.
                        If c1 <> ips2(0) Then d1 = 255
                        For c2 As Integer = ips(1) To d1
                            Dim d2 As Integer = ips2(2)
                            If c1 <> ips2(0) Or c2 <> ips2(1) Then d2 = 255
                            For c3 As Integer = ips(2) To d2
                                Dim d3 As Integer = ips2(3)
                                If c1 <> ips2(0) Or c2 <> ips2(1) Or c3 <> ips2(2) Then d3 = 255
                                For c4 As Integer = ips(3) To d3
                                    Dim ipa As String = "" ' проверяем нет ли дубликатов в настройках
                                    ipa = c1 & "." & c2 & "." & c3 & "." & c4
                                    ' An address that is already in the collection is skipped, so
                                    ' overlapping ranges add nothing twice.
                                    If Core.MyParams.NonStopAllowedIP.IndexOf(ipa) < 0 Then
                                        Call Core.MyParams.NonStopAllowedIP.Add(ipa)
                                    End If
                                Next
                                ' Once the first pass is done, the lower octets start from 0,
                                ' because only the first subnet begins partway through.
                                ips(3) = "0"
                            Next
                            ips(2) = "0"
                        Next
                        ips(1) = "0"
                    Next
                End If
                Me.IPsList.VirtualListSize = Core.MyParams.NonStopAllowedIP.Count
                Me.IPsList.Refresh()
            End If
            f.Dispose()
        Catch ex As Exception
            Call Core.ErrorToLog(ex, "", False, False)
        End Try
    End Sub
    Private Sub ToolStripMenuItem6_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ToolStripMenuItem6.Click
        ToolStripButton7_Click(Me, Nothing)
    End Sub
    Private Sub ToolStripButton8_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ToolStripButton8.Click 'edit IP
        Try
            ' Without a selection there is nothing to edit. Only the first selected row is edited.
            If IPsList.SelectedIndices.Count = 0 Then Exit Sub
            Dim f As New IP3
            f.NoFillIPRange = True
            Dim lst As ListViewItem = IPsList.Items.Item(IPsList.SelectedIndices(0))
            f.IpText.Text = Core.MyParams.NonStopAllowedIP(IPsList.SelectedIndices(0))
            If f.ShowDialog() = Windows.Forms.DialogResult.OK Then
                Core.MyParams.NonStopAllowedIP(IPsList.SelectedIndices(0)) = f.IpText.Text
            End If
            For c = Core.MyParams.NonStopAllowedIP.Count - 1 To 0 Step -1
                If Len(Core.MyParams.NonStopAllowedIP(c)) <= 6 Then Core.MyParams.NonStopAllowedIP.RemoveAt(c)
            Next
            Me.IPsList.VirtualListSize = Core.MyParams.NonStopAllowedIP.Count
            Me.IPsList.Refresh()
            f.Dispose()
            f = Nothing
        Catch ex As Exception
            Call Core.ErrorToLog(ex, "", False, False)
        End Try
    End Sub
    Private Sub ToolStripMenuItem8_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ToolStripMenuItem8.Click
        ToolStripButton8_Click(Me, Nothing)
    End Sub
    Private Sub ToolStripButton9_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ToolStripButton9.Click 'remove IP
        ' If a step fails, it is skipped and execution goes on with the next line.
        On Error Resume Next
        If MsgBox(Core.Strings(247), MsgBoxStyle.OkCancel) = MsgBoxResult.Ok Then
            Dim Items(IPsList.SelectedIndices.Count - 1) As Integer
            IPsList.SelectedIndices.CopyTo(Items, 0)
            IPsList.BeginUpdate()
            ' Entries are removed from the last copied index back to the first. With the indices
            ' in ascending order, each removal leaves the rows still to be removed at their
            ' original positions.
            For a = Items.Length - 1 To 0 Step -1
                Core.MyParams.NonStopAllowedIP.RemoveAt(Items(a))
            Next
            Me.IPsList.VirtualListSize = Core.MyParams.NonStopAllowedIP.Count
            IPsList.EndUpdate()
        End If
    End Sub
    Private Sub ToolStripMenuItem7_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ToolStripMenuItem7.Click
        ToolStripButton9_Click(Me, Nothing)
    End Sub
    Private Sub IPsList_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles IPsList.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                Call Me.ToolStripButton8_Click(Me, Nothing)
            Case Keys.Space
                Call Me.ToolStripButton8_Click(Me, Nothing)
            Case Keys.Delete
                Call Me.ToolStripButton9_Click(Me, Nothing)
            Case Keys.Insert
                Call Me.ToolStripButton7_Click(Me, Nothing)
            Case Keys.ControlKey
                CtrlDown = True
            Case Keys.A
                ' Selects every row in one message to the list's window, with index -1.
                ' Begin/EndUpdate suspends drawing while this runs.
                If CtrlDown = True Then
                    IPsList.BeginUpdate()
                    Dim lvi As New Core.LVITEM
                    lvi.stateMask = 2
                    lvi.state = 2
                    Core.SendMessageLVI(IPsList.Handle.ToInt32, 4139, -1, lvi)
                    IPsList.EndUpdate()
                End If
        End Select
    End Sub

    Private Sub IPsList_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles IPsList.KeyUp
        If e.KeyCode = Keys.ControlKey Then CtrlDown = False
    End Sub
    Private Sub IPsList_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles IPsList.DoubleClick
        ToolStripButton8_Click(Me, Nothing)
    End Sub


    ''' <summary>
    ''' Runs on every activation alongside the other Activated handler, and keeps the row count in
    ''' step with the collection.
    ''' </summary>
    Private Sub CitypayUA_Activated(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Activated
        Call Core.EnableDoubleBuffer(Me.IPsList)
        Me.IPsList.VirtualListSize = Core.MyParams.NonStopAllowedIP.Count
    End Sub

    Private Sub UseIPFilter_Click(ByVal sender As Object, ByVal e As EventArgs) Handles UseIPFilter.Click
        ' Switching the filter on while the list is empty opens the add dialog straight away.
        If UseIPFilter.Checked = True And Me.IPsList.VirtualListSize = 0 Then
            ToolStripButton7_Click(Me, Nothing)
        End If
    End Sub
End Class
End Namespace
