Namespace ZentaLia
Friend Class TelnetsForm

    Private CtrlDown As Boolean

    Friend SelectAfterShow As Long = 0 'показываем сразу выбранного клиента

    Private Sub TelnetsForm_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        On Error Resume Next
        ' SelectAfterShow holds a GUID; zero means there is nothing to select.
        If SelectAfterShow > 0 Then
            Dim I As Int32
            For I = 0 To MyParams.MyTelnetConnections.Count - 1
                If MyParams.MyTelnetConnections(I).GUID = SelectAfterShow Then
                    TelnetsList.Focus()
                    TelnetsList.Items(I).Selected = True
                    TelnetsList.Items(I).Focused = True
                    TelnetsList.EnsureVisible(I)
                    ' Reset so later activations do not move the selection again.
                    SelectAfterShow = 0
                End If
            Next
        End If
        ' Runs on every activation, so the form follows the current Locked state.
        Me.Enabled = Not Locked
    End Sub

    Private Sub TelnetsForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error Resume Next
        EnableDoubleBuffer(TelnetsList)

        TelnetsList.VirtualListSize = MyParams.MyTelnetConnections.Count

        ' Ctrl+Enter is polled every 10 ms instead of being handled by a key event.
        Timer1.Interval = 10
        ' Cleared first so an Enter press from before the form opened does not close it at once.
        GlobalEnterDown = False
        Timer1.Enabled = True
    End Sub

    Private Sub CButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CButton.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub TelnetsList_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TelnetsList.DoubleClick
        ToolStripButton3_Click(Me, Nothing)
    End Sub

    Private Sub TelnetsList_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TelnetsList.KeyDown
        If e.KeyCode = Keys.Enter Then
            ToolStripButton3_Click(Me, Nothing)
        End If
        If e.KeyCode = Keys.ControlKey Then
            CtrlDown = True
        End If
    End Sub

    Private Sub TelnetsList_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TelnetsList.KeyUp
        ' CtrlDown is set in KeyDown and cleared in KeyUp, because Ctrl and A arrive as separate
        ' events.
        If e.KeyCode = Keys.A And CtrlDown Then 'Выделить Всё
            TelnetsList.BeginUpdate()
            Dim LI As New LVITEM
            LI.stateMask = 2
            LI.state = 2
            SendMessageLVI(TelnetsList.Handle.ToInt32, 4139, -1, LI)

            TelnetsList.EndUpdate()
        End If
        If e.KeyCode = Keys.ControlKey Then
            CtrlDown = False
        End If
    End Sub

    Private Sub TelnetsList_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TelnetsList.MouseDown
        Dim Wrect As New Rectangle
        ' The hit test uses the screen cursor relative to the list's window rectangle, not the
        ' event's own coordinates.
        GetWindowRect(TelnetsList.Handle, Wrect)
        Dim GX As Single = Cursor.Position.X - Wrect.X
        Dim GY As Single = Cursor.Position.Y - Wrect.Y

        Dim LVI As ListViewItem = TelnetsList.GetItemAt(CInt(GX), CInt(GY))
        If Not IsNothing(LVI) Then
            ' Clicks in the leftmost 22 pixels toggle Enabled in the collection; Refresh then
            ' re-reads the check state through RetrieveVirtualItem.
            If GX < 22 Then
                MyParams.MyTelnetConnections(LVI.Index).Enabled = Not MyParams.MyTelnetConnections(LVI.Index).Enabled
                TelnetsList.Refresh()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Virtual mode builds each row on demand from MyTelnetConnections at the same index, so list
    ''' index and collection index must stay equal.
    ''' </summary>
    Private Sub TelnetsList_RetrieveVirtualItem(ByVal sender As System.Object, ByVal e As System.Windows.Forms.RetrieveVirtualItemEventArgs) Handles TelnetsList.RetrieveVirtualItem
        Try
            Dim LI As New ListViewItem(MyParams.MyTelnetConnections(e.ItemIndex).Name, 0)
            LI.Tag = MyParams.MyTelnetConnections(e.ItemIndex).GUID
            LI.SubItems.AddRange(New System.Windows.Forms.ListViewItem.ListViewSubItem() {New System.Windows.Forms.ListViewItem.ListViewSubItem(LI, MyParams.MyTelnetConnections(e.ItemIndex).IP), New System.Windows.Forms.ListViewItem.ListViewSubItem(LI, CStr(MyParams.MyTelnetConnections(e.ItemIndex).Port)), New System.Windows.Forms.ListViewItem.ListViewSubItem(LI, MyParams.MyTelnetConnections(e.ItemIndex).Comment)})
            LI.Checked = True
            LI.Checked = MyParams.MyTelnetConnections(e.ItemIndex).Enabled
            e.Item = LI
        Catch ex As Exception
            ' A virtual list must always get an item back, so any failure here returns RetGoodItem
            ' in place of a row.
            e.Item = RetGoodItem(TelnetsList)
        End Try
    End Sub

    Private Sub TelnetsList_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TelnetsList.SelectedIndexChanged
        ' Edit and delete are enabled only while at least one row is selected.
        ToolStripButton2.Enabled = TelnetsList.SelectedIndices.Count > 0
        ToolStripButton3.Enabled = TelnetsList.SelectedIndices.Count > 0
        УдалитьКарточкуToolStripMenuItem.Enabled = TelnetsList.SelectedIndices.Count > 0
        ИзменитьToolStripMenuItem.Enabled = TelnetsList.SelectedIndices.Count > 0
    End Sub

    Private Sub ToolStripButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton1.Click
        Try
            Dim F As New AddTelnet
            F.Text = Strings(504)
            F.NameText.Tag = "" 'при добавлении Tag пустой
            If F.ShowDialog = Windows.Forms.DialogResult.OK Then
                ' A non-numeric port makes CInt throw, so the entry is not added and the error is
                ' logged.
                Dim TS As New Settings.TelnetConnectionInfo(F.IPText.Text, CInt(F.PortText.Text), F.LoginText.Text, F.PassText.Text, 0L, F.CommentText.Text, F.OnOff.Checked, F.NameText.Text, True, False, 10)
                MyParams.MyTelnetConnections.Add(TS)
                ' SVCc may be Nothing; the flag is set only when it exists, so the service resends
                ' the list.
                If Not IsNothing(SVCc) Then SVCc.NeeedToResend_Telnets = True
                TelnetsList.VirtualListSize = MyParams.MyTelnetConnections.Count
            End If
            F.Dispose()
            F = Nothing
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub

    Private Sub ДобавитьКарточкуToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ДобавитьКарточкуToolStripMenuItem.Click
        ToolStripButton1_Click(Me, Nothing)
    End Sub

    Private Sub ToolStripButton3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton3.Click
        Try
            ' Editing works on the first selected row only.
            If TelnetsList.SelectedIndices.Count = 0 Then Exit Sub
            Dim F As New AddTelnet
            F.Text = Strings(505)
            Dim KNum As Int32 = FindTelnetIndexFromGUID(CLng(TelnetsList.Items(TelnetsList.SelectedIndices(0)).Tag))
            If KNum < 0 Then Exit Sub
            F.NameText.Tag = MyParams.MyTelnetConnections(KNum).Name 'при редактировании сохраняем старый Name
            F.NameText.Text = MyParams.MyTelnetConnections(KNum).Name
            F.IPText.Text = MyParams.MyTelnetConnections(KNum).IP
            F.PortText.Text = CStr(MyParams.MyTelnetConnections(KNum).Port)
            F.LoginText.Text = MyParams.MyTelnetConnections(KNum).Login
            F.PassText.Text = MyParams.MyTelnetConnections(KNum).Pass
            F.CommentText.Text = MyParams.MyTelnetConnections(KNum).Comment
            F.OnOff.Checked = MyParams.MyTelnetConnections(KNum).Enabled

            If F.ShowDialog = Windows.Forms.DialogResult.OK Then
                ' The index is looked up again by GUID after the dialog closes, and nothing is
                ' saved if the entry is gone.
                KNum = FindTelnetIndexFromGUID(CLng(TelnetsList.Items(TelnetsList.SelectedIndices(0)).Tag))
                If KNum < 0 Then Exit Sub
                MyParams.MyTelnetConnections(KNum).Name = F.NameText.Text
                MyParams.MyTelnetConnections(KNum).IP = F.IPText.Text
                MyParams.MyTelnetConnections(KNum).Port = CInt(F.PortText.Text)
                MyParams.MyTelnetConnections(KNum).Login = F.LoginText.Text
                MyParams.MyTelnetConnections(KNum).Pass = F.PassText.Text
                MyParams.MyTelnetConnections(KNum).Comment = F.CommentText.Text
                MyParams.MyTelnetConnections(KNum).Enabled = F.OnOff.Checked
                If Not IsNothing(SVCc) Then SVCc.NeeedToResend_Telnets = True
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub

    Private Sub ИзменитьToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ИзменитьToolStripMenuItem.Click
        ToolStripButton3_Click(Me, Nothing)
    End Sub

    Private Sub ToolStripButton2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton2.Click
        Try
            If TelnetsList.SelectedIndices.Count = 0 Then Exit Sub

            If MsgBox(Strings(236), MsgBoxStyle.OkCancel) = MsgBoxResult.Ok Then
                TelnetsList.BeginUpdate()
                Dim I As Int32
                ' Reading the selection back to front keeps the lower indices still to be read
                ' pointing at the same entries, because Items(i) is rebuilt from the collection
                ' after each RemoveAt.
                For I = TelnetsList.SelectedIndices.Count - 1 To 0 Step -1
                    Dim KNum As Int32 = FindTelnetIndexFromGUID(CLng(TelnetsList.Items(TelnetsList.SelectedIndices(I)).Tag))
                    If KNum > -1 Then
                        MyParams.MyTelnetConnections.RemoveAt(KNum)
                    End If
                Next
                ' Must shrink after removals, or the list asks RetrieveVirtualItem for indices
                ' past the end of the collection.
                TelnetsList.VirtualListSize = MyParams.MyTelnetConnections.Count
                TelnetsList.EndUpdate()
                If Not IsNothing(SVCc) Then SVCc.NeeedToResend_Telnets = True
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub

    Private Sub УдалитьКарточкуToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles УдалитьКарточкуToolStripMenuItem.Click
        ToolStripButton2_Click(Me, Nothing)
    End Sub

    Private Sub TelnetsContext_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TelnetsContext.Opening

    End Sub

    Public Sub New()
        SLC.ReadTranslation(Me)
        InitializeComponent()
    End Sub

    Friend WithEvents Timer1 As New System.Windows.Forms.Timer
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        On Error Resume Next
        ' A tick can still arrive after the form is disposed.
        If Me.IsDisposed Then Exit Sub

        'проверка фокуса и канала
        If GetForegroundWindow() = Me.Handle Then

            If GlobalCtrlDown And GlobalEnterDown Then
                ' Cleared before OKButton_Click so one key press closes the form only once.
                GlobalEnterDown = False
                OKButton_Click(Me, Nothing)
            End If
        End If

    End Sub

    Private Sub TelnetsForm_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        If NoTik Then Me.Enabled = False
    End Sub

End Class
End Namespace
