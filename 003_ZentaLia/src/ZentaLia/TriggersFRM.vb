Namespace ZentaLia
Friend Class TriggersFRM

    Friend CtrlDown As Boolean = False

    Private Sub TriggersFRM_Activated(sender As Object, e As System.EventArgs) Handles Me.Activated

        ' Triggers may have changed while another window was active, so resync the virtual size
        ' here. The whole dialog is disabled while Locked is set.
        TriggersList.VirtualListSize = MyParams.Triggers.Count
        Me.Enabled = Not Locked

    End Sub


    Private Sub TriggersFRM_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        On Error Resume Next

        Timer1.Interval = 10
        ' Clear any Enter press left over from before, so the dialog is not confirmed as soon as
        ' it opens.
        GlobalEnterDown = False
        Timer1.Enabled = True

        EnableDoubleBuffer(TriggersList)

    End Sub


    Friend WithEvents Timer1 As New Timer
    Private Sub Timer1_Tick(sender As Object, e As System.EventArgs) Handles Timer1.Tick

        On Error Resume Next
        If Me.IsDisposed Then Exit Sub
        ' Ctrl+Enter is read from global key flags every 10 ms. It only counts while this window
        ' is in the foreground. Clearing GlobalEnterDown makes one press confirm once.
        If GetForegroundWindow() = Me.Handle Then
            If GlobalCtrlDown And GlobalEnterDown Then
                GlobalEnterDown = False
                OKButton_Click(Me, Nothing)
            End If
        End If

    End Sub

 
    Private Sub ToolStripButton1_Click(sender As Object, e As EventArgs) Handles ToolStripButton1.Click
        Try
            Dim TRIG As Settings.TriggerInfo = AskTrigger(Nothing)
            If Not IsNothing(TRIG) Then
                ' This window links a trigger to no tariff, group or service: its triggers apply
                ' to all of them, as triggers of configurations before the links are read
                ' (SaveLoadCore2's trigger reader).
                TRIG.LinkedObjects.Add(TRIGGER_ALL_OBJECTS)
                MyParams.Triggers.Add(TRIG)
                TriggersList.VirtualListSize = MyParams.Triggers.Count
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub

    Private Sub ДобавитьКарточкуToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ДобавитьКарточкуToolStripMenuItem.Click
        ToolStripButton1_Click(Me, Nothing)
    End Sub

    Private Sub ToolStripButton3_Click(sender As Object, e As EventArgs) Handles ToolStripButton3.Click
        Try
            If TriggersList.SelectedIndices.Count = 0 Then Exit Sub
            ' Only the first selected row is edited.
            Dim I As Integer = TriggersList.Items(TriggersList.SelectedIndices(0)).Tag
            If Not IsNothing(AskTrigger(MyParams.Triggers(I))) Then TriggersList.VirtualListSize = MyParams.Triggers.Count
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub

    Private Sub ИзменитьToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ИзменитьToolStripMenuItem.Click
        ToolStripButton3_Click(Me, Nothing)
    End Sub

    Private Sub ToolStripButton2_Click(sender As Object, e As EventArgs) Handles ToolStripButton2.Click

        On Error Resume Next

        If TriggersList.SelectedIndices.Count = 0 Then Exit Sub

        If GetYesOrNo() Then

            TriggersList.BeginUpdate()

            ' Removes from the highest selected index down, so each RemoveAt leaves the lower
            ' indexes still to be removed in place.
            For i As Integer = TriggersList.SelectedIndices.Count - 1 To 0 Step -1
                MyParams.Triggers.RemoveAt(TriggersList.SelectedIndices(i))
            Next

            ' The list runs in virtual mode, so its size must be reset by hand after every change
            ' to MyParams.Triggers, or it will ask for rows that no longer exist.
            TriggersList.VirtualListSize = MyParams.Triggers.Count
            TriggersList.EndUpdate()

        End If

        TriggersList.VirtualListSize = MyParams.Triggers.Count

    End Sub

    Private Sub УдалитьКарточкуToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles УдалитьКарточкуToolStripMenuItem.Click
        ToolStripButton2_Click(Me, Nothing)
    End Sub

    Private Sub TriggersList_DoubleClick(sender As Object, e As EventArgs) Handles TriggersList.DoubleClick
        ToolStripButton3_Click(Me, Nothing)
    End Sub

    Private Sub TriggersList_KeyDown(sender As Object, e As KeyEventArgs) Handles TriggersList.KeyDown
        Select Case e.KeyCode

            Case Keys.Enter
                ToolStripButton3_Click(Me, Nothing)

            Case Keys.Space
                ToolStripButton3_Click(Me, Nothing)

            Case Keys.ControlKey
                CtrlDown = True

            Case Keys.A
                ' Ctrl+A depends on CtrlDown, which is set and cleared by this list's own key
                ' events.
                If CtrlDown Then
                    TriggersList.BeginUpdate()

                    Dim SOI As LVITEM = Nothing
                    SOI.stateMask = 2
                    SOI.state = 2
                    SendMessageLVI(TriggersList.Handle, 4139, -1, SOI)

                    TriggersList.EndUpdate()
                End If
        End Select
    End Sub

    Private Sub TriggersList_KeyUp(sender As Object, e As KeyEventArgs) Handles TriggersList.KeyUp
        If e.KeyCode = Keys.ControlKey Then
            CtrlDown = False
        End If
    End Sub

    Private Sub TriggersList_RetrieveVirtualItem(sender As Object, e As RetrieveVirtualItemEventArgs) Handles TriggersList.RetrieveVirtualItem
        e.Item = GetTriggerLVI(e.ItemIndex, TriggersList)
    End Sub

    Private Sub TriggersList_SelectedIndexChanged(sender As Object, e As EventArgs) Handles TriggersList.SelectedIndexChanged
        ' Edit and delete stay disabled while nothing is selected.
        Dim c As Boolean = TriggersList.SelectedIndices.Count > 0

        ToolStripButton3.Enabled = c
        ToolStripButton2.Enabled = c
        УдалитьКарточкуToolStripMenuItem.Enabled = c
        ИзменитьToolStripMenuItem.Enabled = c
    End Sub

    Private Sub OKButton_Click(sender As Object, e As EventArgs) Handles OKButton.Click
        DialogResult = Windows.Forms.DialogResult.OK
        Close()
    End Sub

    Private Sub CButton_Click(sender As Object, e As EventArgs) Handles CButton.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
        Close()
    End Sub

    Private Sub TriggersFRM_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Focus the list so Enter, Space and Ctrl+A work at once.
        TriggersList.Focus()
    End Sub
End Class
End Namespace
