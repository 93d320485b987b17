' Edits a pool's list of IP ranges in a dialog. MyIPRanges holds the ranges and is the only data
' source for the virtual list IPsList, so each add, edit or delete resets VirtualListSize and
' redraws, while RetrieveVirtualItem builds each row on demand. Add and edit open an IP3 dialog
' and copy its two text boxes into a range. Toolbar buttons, Insert, Enter and double-click all
' route to the same menu handlers. A 10 ms timer accepts the dialog when the shared Ctrl and Enter
' flags are both set while this form is in the foreground.
Namespace ZentaLia
Friend Class AddPool
    ''' <summary>
    ''' The caller reads this list after OK. The index of each entry matches its row index in
    ''' IPsList.
    ''' </summary>
    Friend MyIPRanges As New List(Of IPRange)
    Dim CtrlDown As Boolean

    Private Sub CButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CButton.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub PoolName_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles PoolName.KeyDown
        If e.KeyCode = Keys.Insert Then
            ToolStripButton4_Click(Me, Nothing)
        End If
    End Sub

    Private Sub PoolName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PoolName.TextChanged
        CheckPoolName(DirectCast(sender, TextBox))
    End Sub
    Private Sub IP1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        CheckIP(sender, True, -1, -1, False, -1)
    End Sub

    ''' <summary>
    ''' Resetting VirtualListSize here keeps the rows in step with MyIPRanges if the list was filled
    ''' or changed while the form was inactive. The form is disabled whenever Locked is set.
    ''' </summary>
    Private Sub AddPool_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        On Error Resume Next
        IPsList.VirtualListSize = MyIPRanges.Count
        Me.Enabled = (Not Locked)
        Timer1.Enabled = True
    End Sub

    Private Sub AddPool_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Timer1.Stop()
    End Sub

    Private Sub AddPool_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        On Error Resume Next
        ' Clearing GlobalEnterDown before the timer starts stops an Enter press left over from
        ' earlier from accepting the dialog on the first tick.
        Timer1.Interval = 10
        GlobalEnterDown = False
        Timer1.Enabled = True
    End Sub

    Private Sub ДобавитьКарточкуToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ДобавитьКарточкуToolStripMenuItem.Click
        Try
            Dim newb As New IP3()
            newb.Text = Strings(253)
            If newb.ShowDialog = Windows.Forms.DialogResult.OK Then
                ' New ranges are trimmed and created with 0 as the third argument. The list size
                ' is then raised by one, so the list shows the new last row.
                MyIPRanges.Add(New IPRange(newb.IpText.Text.Trim, newb.IpText2.Text.Trim, 0))
                IPsList.VirtualListSize = MyIPRanges.Count
                IPsList.Refresh()
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub
    Private Sub ToolStripButton4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton4.Click
        ДобавитьКарточкуToolStripMenuItem_Click(Me, Nothing)
    End Sub
    Private Sub ИзменитьToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ИзменитьToolStripMenuItem.Click
        Try
            ' Only the first selected row is edited, even when several rows are selected.
            If IPsList.SelectedIndices.Count = 0 Then Exit Sub
            Dim editipf As New IP3
            editipf.Text = Strings(254)
            editipf.IpText.Text = MyIPRanges(IPsList.SelectedIndices(0)).StartIP
            editipf.IpText2.Text = MyIPRanges(IPsList.SelectedIndices(0)).StopIP
            If editipf.ShowDialog = Windows.Forms.DialogResult.OK Then
                MyIPRanges(IPsList.SelectedIndices(0)).StartIP = editipf.IpText.Text
                MyIPRanges(IPsList.SelectedIndices(0)).StopIP = editipf.IpText2.Text
                IPsList.VirtualListSize = MyIPRanges.Count
                IPsList.Refresh()
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub
    Private Sub ToolStripButton5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton5.Click
        ИзменитьToolStripMenuItem_Click(Me, Nothing)
    End Sub

    Private Sub УдалитьКарточкуToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles УдалитьКарточкуToolStripMenuItem.Click
        On Error Resume Next
        If IPsList.SelectedIndices.Count > 0 Then
            If MsgBox(Strings(236), MsgBoxStyle.OkCancel) = MsgBoxResult.Ok Then
                IPsList.BeginUpdate()
                ' The selection is walked from its last entry back, so each RemoveAt leaves the
                ' lower indices still to be removed unchanged when they are ascending. For
                ' example, with rows 1 and 3 selected, row 3 goes first, so index 1 still names
                ' the same range.
                For i = IPsList.SelectedIndices.Count - 1 To 0 Step -1
                    MyIPRanges.RemoveAt(IPsList.SelectedIndices(i))
                Next i
                IPsList.VirtualListSize = MyIPRanges.Count
                IPsList.EndUpdate()
            End If
        End If
    End Sub
    Private Sub ToolStripButton6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton6.Click
        УдалитьКарточкуToolStripMenuItem_Click(Me, Nothing)
    End Sub

    Private Sub IPsList_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles IPsList.DoubleClick
        ИзменитьToolStripMenuItem_Click(Me, Nothing)
    End Sub
    Private Sub IPsList_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles IPsList.KeyDown
        ' Enter alone opens the editor. With Ctrl held, Enter is left to the timer, which accepts
        ' the whole dialog instead.
        If e.KeyCode = Keys.Enter And Not GlobalCtrlDown Then
            ИзменитьToolStripMenuItem_Click(Me, Nothing)
        End If
        If e.KeyCode = Keys.ControlKey Then
            CtrlDown = True
        End If
    End Sub
    Private Sub IPsList_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles IPsList.KeyUp
        If e.KeyCode = Keys.ControlKey Then
            CtrlDown = False
        End If
    End Sub
    ''' <summary>
    ''' For an index past the end of MyIPRanges, the else branch returns a blank row rather than
    ''' throwing, for example while VirtualListSize is still larger than the list after a removal.
    ''' </summary>
    Private Sub IPsList_RetrieveVirtualItem(ByVal sender As Object, ByVal e As System.Windows.Forms.RetrieveVirtualItemEventArgs) Handles IPsList.RetrieveVirtualItem
        If MyIPRanges.Count > e.ItemIndex Then
            Dim itm As New ListViewItem(MyIPRanges(e.ItemIndex).StartIP)
            itm.ImageIndex = 0
            itm.SubItems.Add(New ListViewItem.ListViewSubItem(itm, MyIPRanges(e.ItemIndex).StopIP))
            e.Item = itm
        Else
            Dim itm As New ListViewItem("")
            itm.ImageIndex = 0
            itm.SubItems.Add(New ListViewItem.ListViewSubItem(itm, ""))
            e.Item = itm
        End If
    End Sub
    Private Sub IPsList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles IPsList.SelectedIndexChanged
        ' Edit and delete are enabled only while at least one row is selected.
        ToolStripButton5.Enabled = (IPsList.SelectedIndices.Count > 0)
        ToolStripButton6.Enabled = (IPsList.SelectedIndices.Count > 0)
        УдалитьКарточкуToolStripMenuItem.Enabled = (IPsList.SelectedIndices.Count > 0)
        ИзменитьToolStripMenuItem.Enabled = (IPsList.SelectedIndices.Count > 0)
    End Sub

    Private Sub AddPool_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        On Error Resume Next
        EnableDoubleBuffer(IPsList)
    End Sub


    Public Sub New()
        MyBase.New()

        SLC.ReadTranslation(Me)
        ' Добавьте все инициализирующие действия после вызова InitializeComponent().
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' The timer runs for the form's lifetime. It is restarted on each activation and stopped in
    ''' FormClosed.
    ''' </summary>
    Friend WithEvents Timer1 As Windows.Forms.Timer = New Windows.Forms.Timer
    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        On Error Resume Next
        If Me.IsDisposed Then Exit Sub
        ' Only the foreground window reacts, so the shared key flags cannot close this dialog
        ' while another window has focus. GlobalEnterDown is cleared before OK so that one key
        ' press accepts the dialog only once.
        If GetForegroundWindow() <> Me.Handle Then Exit Sub
        If GlobalCtrlDown And GlobalEnterDown Then
            GlobalEnterDown = False
            OKButton_Click(Me, Nothing)
        End If
    End Sub
End Class
End Namespace
