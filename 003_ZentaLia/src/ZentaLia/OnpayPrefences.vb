' Edits the Onpay payment preferences in a modal dialog. It has three numeric boxes, a currency
' label and an optional IP filter whose addresses live in MyParams.OnpayAllowedIP and are shown
' through the virtual list IPsList. The list view holds no items of its own: every add, edit and
' delete changes MyParams.OnpayAllowedIP, then resets VirtualListSize so RetrieveVirtualItem
' rebuilds the rows from it. Toolbar buttons, menu items, keys and double-click all lead to the
' same three handlers for add, edit and delete. IP list changes go into MyParams as they happen,
' whether the dialog then ends with OK or Cancel, and a timer lets Ctrl+Enter act as OK.
Namespace ZentaLia
Public Class OnpayPrefences
    ''' <summary>
    ''' OK path; the Ctrl+Enter timer also calls this handler directly.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        MsgBox(Strings(561), MsgBoxStyle.Information)
    End Sub

    ''' <summary>
    ''' All three numeric boxes use the same pair: CheckMyInt screens each keystroke, and CheckInt
    ''' is given the range -32000 to 32000 on every text change.
    ''' </summary>
    Private Sub OnlinePayComm_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles OnlinePayComm.KeyPress
        CheckMyInt(sender, e)
    End Sub
    Private Sub OnlinePayComm_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OnlinePayComm.TextChanged
        CheckInt(sender, False, -32000, 32000)
    End Sub

    Sub New()
        ' ReadTranslation receives the form before InitializeComponent has built its controls.
        SLC.ReadTranslation(Me)
        ' Этот вызов является обязательным для конструктора форм Windows Forms.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Both this and CitypayUA_Activated handle Me.Activated, so both run each time the form is
    ''' activated.
    ''' </summary>
    Private Sub OnpayPrefences_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        CurrencyLBL.Text = MyParams.CurrencyName
        EnableDoubleBuffer(Me.IPsList)
    End Sub
    Private Sub OnpayPrefences_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        On Error Resume Next
        ' Polls every 10 ms. GlobalEnterDown is cleared first so an Enter still flagged from
        ' before the form opened cannot fire OK on the first tick.
        Timer1.Interval = 10
        GlobalEnterDown = False
        Timer1.Enabled = True
    End Sub
    Friend WithEvents Timer1 As New System.Windows.Forms.Timer
    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        On Error Resume Next
        ' Ticks can still arrive after disposal, hence the check. The shortcut acts only while
        ' this form is the foreground window, so Ctrl+Enter in another window is ignored.
        If IsDisposed Then Exit Sub
        If (GetForegroundWindow() = Me.Handle) Then
            If GlobalCtrlDown And GlobalEnterDown Then
                ' Cleared before clicking so one Enter press fires OK once instead of on every
                ' tick while the flag stays set.
                GlobalEnterDown = False
                Button1_Click(Me, Nothing)
            End If
        End If
    End Sub
    Private Sub OnlinePayComm2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles OnlinePayComm2.KeyPress
        CheckMyInt(sender, e)
    End Sub
    Private Sub OnlinePayComm2_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OnlinePayComm2.TextChanged
        CheckInt(sender, False, -32000, 32000)
    End Sub
    Private Sub TextBox2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Onpay_MinPlat.KeyPress
        CheckMyInt(sender, e)
    End Sub
    Private Sub TextBox2_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Onpay_MinPlat.TextChanged
        CheckInt(sender, False, -32000, 32000)
    End Sub
    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseIPFilter.CheckedChanged
        AllowIPGroup.Enabled = UseIPFilter.Checked
    End Sub
    Private Sub IPsList_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles IPsList.SelectedIndexChanged
        Try
            ' Edit and delete, on both the toolbar and the menu, are enabled only while at least
            ' one row is selected.
            Dim selectedSms As Boolean = If(IPsList.SelectedIndices.Count = 0, False, True)
            ToolStripButton8.Enabled = selectedSms
            ToolStripButton9.Enabled = selectedSms
            ToolStripMenuItem8.Enabled = selectedSms
            ToolStripMenuItem7.Enabled = selectedSms
        Catch ex As Exception
        End Try
    End Sub
    Private Sub IPsList_ColumnClick(ByVal sender As Object, ByVal e As ColumnClickEventArgs) Handles IPsList.ColumnClick
        EnableDoubleBuffer(IPsList)
    End Sub
    Private Sub IPsList_RetrieveVirtualItem(ByVal sender As Object, ByVal e As RetrieveVirtualItemEventArgs) Handles IPsList.RetrieveVirtualItem
        Try
            ' In virtual mode the row text comes from OnpayAllowedIP at the requested index.
            Dim NewLVI As New ListViewItem(MyParams.OnpayAllowedIP(e.ItemIndex))
            e.Item = NewLVI
        Catch ex As Exception
            ' Any failure, such as an index past the end of the list, still hands the list the
            ' item that RetGoodItem returns.
            e.Item = RetGoodItem(IPsList)
        End Try
    End Sub
    Private Sub ToolStripButton7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton7.Click
        Try
            ' Adds every address from the start to the end of the range entered in IP3, both ends
            ' included, and skips any address already present.
            Dim View = New IP3
            View.NoFillIPRange = True
            If View.ShowDialog = Windows.Forms.DialogResult.OK Then

                Dim arrIP() As String = Split(View.IpText.Text.Trim(" "c), ".")
                Dim arrIP2() As String = Split(View.IpText2.Text.Trim(" "c), ".")
                ' Both ends must split into exactly four dot-separated parts. Otherwise nothing is
                ' added, but the list is still resized and refreshed.
                If arrIP.Length = 4 And arrIP2.Length = 4 Then
                    For A As Integer = arrIP(0) To arrIP2(0)
                        Dim mipf As Integer = CInt(arrIP2(1))
                        If A <> arrIP2(0) Then mipf = 255
                        ' Read anew on each A pass, so after the first pass it is the reset "0".
                        Dim mips As Integer = CInt(arrIP(1))
                        For B As Integer = mips To mipf
                            Dim mipff As Integer = CInt(arrIP2(2))
                            ' A first or second octet below its end value lets the third octet run
                            ' up to 255. The same rule applies one level down at the next check.
                            If A <> arrIP2(0) Or B <> arrIP2(1) Then mipff = 255
                            Dim mipss As Integer = CInt(arrIP(2))
                            For C As Integer = mipss To mipff
                                Dim mipfff As Integer = CInt(arrIP2(3))
                                If A <> arrIP2(0) Or B <> arrIP2(1) Or C <> arrIP2(2) Then mipfff = 255
                                Dim mipsss As Integer = CInt(arrIP(3))
                                For D As Integer = mipsss To mipfff
                                    Dim curIP As String = ""
                                    curIP &= A
                                    curIP &= "."
                                    curIP &= B
                                    curIP &= "."
                                    curIP &= C
                                    curIP &= "."
                                    curIP &= D
                                    ' IndexOf keeps duplicates out, but each insert scans the
                                    ' whole list.
                                    If MyParams.OnpayAllowedIP.IndexOf(curIP) < 0 Then
                                        MyParams.OnpayAllowedIP.Add(curIP)
                                    End If
                                Next D
                                ' After the first C pass, D starts from 0 for every later C.
                                arrIP(3) = "0"
                            Next C
                            arrIP(2) = "0"
                        Next B
                        arrIP(1) = "0"
                    Next A
                End If
                ' Runs after any OK, even when the range was rejected.
                IPsList.VirtualListSize = MyParams.OnpayAllowedIP.Count
                IPsList.Refresh()
            End If
            View.Dispose()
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
            Dim ip As IP3 = New IP3
            ip.NoFillIPRange = True
            Dim item As ListViewItem = IPsList.Items(IPsList.SelectedIndices(0))
            ' Only the first selected row is edited.
            ip.IpText.Text = MyParams.OnpayAllowedIP(IPsList.SelectedIndices(0))
            If ip.ShowDialog = Windows.Forms.DialogResult.OK Then
                MyParams.OnpayAllowedIP(IPsList.SelectedIndices(0)) = ip.IpText.Text

            End If
            For q As Integer = MyParams.OnpayAllowedIP.Count - 1 To 0 Step -1
                If Len(MyParams.OnpayAllowedIP(q)) <= 6 Then
                    MyParams.OnpayAllowedIP.RemoveAt(q)
                End If
            Next q

            IPsList.VirtualListSize = MyParams.OnpayAllowedIP.Count
            IPsList.Refresh()
            ip.Dispose()
            ip = Nothing
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub
    Private Sub ToolStripMenuItem8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem8.Click
        ToolStripButton8_Click(Me, Nothing)
    End Sub
    Private Sub ToolStripButton9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton9.Click
        On Error Resume Next
        ' Asks for confirmation with Strings(247); Cancel leaves the list untouched.
        If MsgBox(Strings(247), MsgBoxStyle.OkCancel) = MsgBoxResult.Ok Then
            Dim delitems(IPsList.SelectedIndices.Count - 1) As Integer
            ' The indices are copied before anything is removed, because removals change what the
            ' selection refers to. Working backwards from the last copied index keeps the earlier
            ' indices on their original entries when the copies are in ascending order.
            IPsList.SelectedIndices.CopyTo(delitems, 0)
            IPsList.BeginUpdate()
            For q As Integer = delitems.Length - 1 To 0 Step -1
                MyParams.OnpayAllowedIP.RemoveAt(delitems(q))
            Next q
            IPsList.VirtualListSize = MyParams.OnpayAllowedIP.Count
            IPsList.EndUpdate()

        End If
    End Sub
    Private Sub ToolStripMenuItem7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem7.Click
        ToolStripButton9_Click(Me, Nothing)
    End Sub
    ''' <summary>
    ''' Set on ControlKey down and cleared in IPsList_KeyUp, so Ctrl+A is recognised while the list
    ''' has focus.
    ''' </summary>
    Dim CtrlDown As Boolean
    Private Sub IPsList_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles IPsList.KeyDown
        Select Case e.KeyCode
            ' Enter and Space edit, Delete removes and Insert adds, through the same handlers as
            ' the toolbar.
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
                    ' For Ctrl+A, an LVITEM with state and mask 2 is sent straight to the native
                    ' list control with item index -1, inside BeginUpdate/EndUpdate.
                    IPsList.BeginUpdate()
                    Dim lvi As New LVITEM
                    lvi.stateMask = 2
                    lvi.state = 2
                    SendMessageLVI(IPsList.Handle.ToInt32, 4139, -1, lvi)
                    IPsList.EndUpdate()
                End If
        End Select
    End Sub

    Private Sub IPsList_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles IPsList.KeyUp
        If e.KeyCode = Keys.ControlKey Then CtrlDown = False
    End Sub

    Private Sub IPsList_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IPsList.DoubleClick
        ToolStripButton8_Click(Me, Nothing)
    End Sub
    Private Sub CitypayUA_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' The form stays disabled while Locked is set. VirtualListSize is resynced on every
        ' activation, so changes to OnpayAllowedIP made elsewhere show up.
        Me.Enabled = Not Locked
        Core.EnableDoubleBuffer(IPsList)
        IPsList.VirtualListSize = MyParams.OnpayAllowedIP.Count
    End Sub

    Private Sub UseIPFilter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseIPFilter.Click
        ' Turning the filter on while the list is empty opens the add dialog right away.
        If UseIPFilter.Checked And IPsList.VirtualListSize = 0 Then
            ToolStripButton7_Click(Me, Nothing)
        End If
    End Sub
End Class
End Namespace
