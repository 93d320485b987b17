' Dialog for editing an allowed-IP list kept in MyParams.ComepayAllowedIP, plus a numeric field
' and a filter checkbox, returning OK or Cancel. IPsList is a virtual ListView that holds no items
' of its own: it builds each row on demand from ComepayAllowedIP. Every handler that changes that
' list must therefore reset VirtualListSize to the new count. Add, edit and delete can be reached
' from toolbar buttons, menu items, the keyboard and a double-click, and all of them route to
' three handlers. A 10 ms timer polls global key flags so that Ctrl+Enter acts as OK.
Namespace ZentaLia
Public Class ComepayPrefences

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub OnlinePayComm_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles OnlinePayComm.KeyPress
        Core.CheckMyInt(sender, e)
    End Sub

    Private Sub OnlinePayComm_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OnlinePayComm.TextChanged
        InputCore.CheckInt(sender, False, -32000, 32000)
    End Sub

    ''' <summary>
    ''' SLC.ReadTranslation runs before InitializeComponent, so the designer-created controls do not
    ''' yet exist when it is called.
    ''' </summary>
    Sub New()
        MyBase.New()
        SLC.ReadTranslation(Me)
        '
        '     Вызов конструктора для конструктора форм.
        InitializeComponent()
    End Sub

    Private Sub ComepayPrefences_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        On Error Resume Next
        ' GlobalEnterDown is cleared before the timer starts, so an Enter still flagged from
        ' before the dialog opened cannot close it on the first tick.
        Timer1.Interval = 10
        GlobalEnterDown = False
        Timer1.Enabled = True
    End Sub

    Friend WithEvents Timer1 As New System.Windows.Forms.Timer

    ''' <summary>
    ''' Polls every 10 ms. The foreground-window check means only the active window reacts to the
    ''' shared Ctrl/Enter flags.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As System.EventArgs) Handles Timer1.Tick
        On Error Resume Next
        If Me.IsDisposed Then Exit Sub
        If GetForegroundWindow = Handle Then 'Эта строка добавлена для предотвращения одновременного нажатия двух кнопок
            If GlobalCtrlDown And GlobalEnterDown Then
                ' The Enter flag is cleared before clicking OK, so a following tick cannot fire OK
                ' a second time.
                GlobalEnterDown = False
                Button1_Click(Me, Nothing)
            End If
        End If
    End Sub

    Private Sub OnlinePayComm2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Core.CheckMyInt(sender, e)
    End Sub

    Private Sub OnlinePayComm2_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        InputCore.CheckInt(sender, False, -32000, 32000)
    End Sub

    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseIPFilter.CheckedChanged
        AllowIPGroup.Enabled = UseIPFilter.Checked
    End Sub

    Private Sub IPsList_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IPsList.SelectedIndexChanged
        Try
            ' Edit and delete are enabled only while at least one row is selected.
            Dim boo As Boolean = IPsList.SelectedIndices.Count <> 0

            ToolStripButton8.Enabled = boo
            ToolStripButton9.Enabled = boo
            ToolStripMenuItem8.Enabled = boo
            ToolStripMenuItem7.Enabled = boo
        Catch ex As Exception
        End Try
    End Sub

    Private Sub IPsList_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles IPsList.ColumnClick
        Core.EnableDoubleBuffer(IPsList)
    End Sub

    ''' <summary>
    ''' Each row is built from the entry at the same index in ComepayAllowedIP. If the index is no
    ''' longer valid, for example when VirtualListSize has not yet been shrunk after a removal, the
    ''' row falls back to RetGoodItem.
    ''' </summary>
    Private Sub IPsList_RetrieveVirtualItem(ByVal sender As Object, ByVal e As System.Windows.Forms.RetrieveVirtualItemEventArgs) Handles IPsList.RetrieveVirtualItem
        Try
            Dim item = New ListViewItem(MyParams.ComepayAllowedIP(e.ItemIndex))
            e.Item = item
        Catch ex As Exception
            e.Item = RetGoodItem(IPsList)
        End Try
    End Sub

    Private Sub ToolStripButton7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton7.Click
        Try

            ' Expands the dotted start..end range from the dialog into individual addresses, one
            ' per step of the last octet, skipping any already in the list. Non-numeric octets
            ' make CInt throw, and the error is logged. If either text does not split into exactly
            ' four parts, nothing is added.
            Dim Ip3 As New IP3
            Ip3.NoFillIPRange = True
            If Ip3.ShowDialog() = Windows.Forms.DialogResult.OK Then
                Dim startIp2() As String, endIp2() As String
                startIp2 = Split(Ip3.IpText.Text.Trim(" "c), ".")
                endIp2 = Split(Ip3.IpText2.Text.Trim(" "c), ".")
                If startIp2.Length = 4 And endIp2.Length = 4 Then
                    For i4 As Integer = CInt(startIp2(0)) To CInt(endIp2(0))
                        Dim ie3 As Integer = endIp2(1)
                        If i4 <> endIp2(0) Then ie3 = 255
                        For i3 As Integer = CInt(startIp2(1)) To ie3
                            Dim ie2 As Integer = endIp2(2)
                            If i4 <> endIp2(0) Or i3 <> endIp2(1) Then ie2 = 255
                            For i2 As Integer = CInt(startIp2(2)) To ie2
                                Dim ie1 As Integer = endIp2(3)
                                If i4 <> endIp2(0) Or i3 <> endIp2(1) Or i2 <> endIp2(2) Then ie1 = 255
                                For i1 As Integer = CInt(startIp2(3)) To ie1
                                    Dim outVal As String = ""
                                    outVal = i4 & "." & i3 & "." & i2 & "." & i1
                                    ' The IndexOf check is a linear search, so adding a large
                                    ' range costs time quadratic in the list size.
                                    If MyParams.ComepayAllowedIP.IndexOf(outVal) < 0 Then MyParams.ComepayAllowedIP.Add(outVal)
                                Next i1
                                ' Each inner loop's bounds were already fixed when that loop was
                                ' entered. Resetting the start octet to 0 only affects the next
                                ' pass, so every block after the first one begins at 0.
                                startIp2(3) = "0"
                            Next i2
                            startIp2(2) = "0"
                        Next i3
                        startIp2(1) = "0"
                    Next i4
                End If
                IPsList.VirtualListSize = MyParams.ComepayAllowedIP.Count
                IPsList.Refresh()
            End If
            Ip3.Dispose()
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
            Dim Ip3 As New IP3
            Ip3.NoFillIPRange = True
            Dim selIt As ListViewItem = IPsList.Items(IPsList.SelectedIndices(0))
            ' The dialog opens pre-filled with the first selected entry. Only that entry is
            ' replaced, even if several rows are selected.
            Ip3.IpText.Text = MyParams.ComepayAllowedIP.Item(IPsList.SelectedIndices(0))
            If Ip3.ShowDialog() = Windows.Forms.DialogResult.OK Then
                MyParams.ComepayAllowedIP.Item(IPsList.SelectedIndices(0)) = Ip3.IpText.Text
            End If
            For i As Integer = MyParams.ComepayAllowedIP.Count - 1 To 0 Step -1
                If Len(MyParams.ComepayAllowedIP(i)) <= 6 Then
                    MyParams.ComepayAllowedIP.RemoveAt(i)
                End If
            Next
            IPsList.VirtualListSize = MyParams.ComepayAllowedIP.Count
            IPsList.Refresh()
            Ip3.Dispose()
            Ip3 = Nothing
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Private Sub ToolStripMenuItem8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem8.Click
        ToolStripButton8_Click(Me, Nothing)
    End Sub

    Private Sub ToolStripButton9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton9.Click
        On Error Resume Next
        If MsgBox(Core.Strings(247), MsgBoxStyle.OkCancel) = MsgBoxResult.Ok Then
            ' The selected indices are copied into an array before any removal changes the list.
            ' With no selection the array is empty and nothing is removed.
            Dim AE(IPsList.SelectedIndices.Count - 1) As Integer
            IPsList.SelectedIndices.CopyTo(AE, 0)
            IPsList.BeginUpdate()
            ' Removes from the last copied index down. With ascending indices, each removal leaves
            ' the positions still to be removed unchanged.
            For I As Integer = AE.Length - 1 To 0 Step -1
                MyParams.ComepayAllowedIP.RemoveAt(AE(I))
            Next
            IPsList.VirtualListSize = MyParams.ComepayAllowedIP.Count
            IPsList.EndUpdate()
        End If
    End Sub

    Private Sub ToolStripMenuItem7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem7.Click
        ToolStripButton9_Click(Me, Nothing)
    End Sub

    Private Sub IPsList_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles IPsList.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                ToolStripButton8_Click(Me, Nothing)
            Case Keys.Space
                ToolStripButton8_Click(Me, Nothing)
            Case Keys.Delete
                ToolStripButton9_Click(Me, Nothing)
            Case Keys.Insert
                ToolStripButton7_Click(Me, Nothing)
            ' CtrlDown is tracked locally from this list's own KeyDown/KeyUp, separately from the
            ' global flags the timer reads.
            Case Keys.ControlKey
                CtrlDown = True
            Case Keys.A
                If CtrlDown Then
                    IPsList.BeginUpdate()
                    Dim LVI As New LVITEM
                    With LVI
                        .stateMask = 2
                        .state = 2
                    End With
                    ' The message goes straight to the native list handle with index -1 and the
                    ' state values set above. BeginUpdate/EndUpdate wrap it to hold off redraw.
                    SendMessageLVI(CInt(IPsList.Handle), 4139, -1, LVI)
                    IPsList.EndUpdate()
                End If
        End Select
    End Sub

    Private CtrlDown As Boolean

    Private Sub IPsList_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles IPsList.KeyUp
        If e.KeyCode = Keys.ControlKey Then
            CtrlDown = False
        End If
    End Sub

    Private Sub IPsList_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles IPsList.DoubleClick
        ToolStripButton8_Click(Me, Nothing)
    End Sub

    Private Sub CitypayUA_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' On each activation, the form is disabled while Locked is set, and the virtual size is
        ' resynced in case the list changed while the form was inactive.
        Me.Enabled = Not Locked
        EnableDoubleBuffer(IPsList)
        IPsList.VirtualListSize = MyParams.ComepayAllowedIP.Count
    End Sub

    Private Sub UseIPFilter_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles UseIPFilter.Click
        ' Turning the filter on while the list is empty opens the add dialog at once.
        If UseIPFilter.Checked And IPsList.VirtualListSize = 0 Then
            ToolStripButton7_Click(Me, Nothing)
        End If
    End Sub
End Class
End Namespace
