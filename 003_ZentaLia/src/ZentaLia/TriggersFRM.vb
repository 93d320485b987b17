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


            Dim CNF As New AddTrigger
            CNF.Text = Strings(1025)
            If CNF.ShowDialog = Windows.Forms.DialogResult.OK Then

                Dim scriptguid As Long = 0, telnetguid As Long = 0
                Dim TrigType As Integer

                If CNF.ScriptsList.SelectedIndex > -1 Then
                    scriptguid = MyParams.ScriptsList(CNF.ScriptsList.SelectedIndex).GUID
                End If


                TrigType = CNF.TypeText.SelectedIndex

                ' Combo index and stored TriggerType differ. Index 2 maps to type 14, index 3 to
                ' type 15, and indexes 4 to 15 shift down by 2 (index 5 becomes type 3). Indexes
                ' 0, 1 and 16 or more are stored unchanged. The edit handler applies the reverse
                ' map, so both places must change together.
                If TrigType >= 16 Then
                Else
                    If TrigType = 2 Then
                        TrigType = 14
                    ElseIf TrigType = 3 Then
                        TrigType = 15
                    ElseIf TrigType > 1 Then
                        TrigType -= 2
                    End If
                End If


                Dim telnetindex As Integer = -1
                ' Type index 0 edits the connection in the first control set. Every other type
                ' edits it in the second set.
                telnetindex = FindTelnetIndex(If(CNF.TypeText.SelectedIndex = 0, _
                                                 CNF.TelnetConnectionsList.Text, _
                                                 CNF.TelnetConnectionsList2.Text))
                If telnetindex > -1 Then
                    telnetguid = MyParams.MyTelnetConnections(telnetindex).GUID
                End If

                ' Choosing the first entry of the connection list stores the marker GUID
                ' 77777777777 instead of a real connection GUID. The edit handler checks for this
                ' value to reselect that entry.
                If CNF.TypeText.SelectedIndex = 0 Then
                    If CNF.TelnetConnectionsList.SelectedIndex = 0 Then
                        telnetguid = 77777777777
                    End If
                Else
                    If CNF.TelnetConnectionsList2.SelectedIndex = 0 Then
                        telnetguid = 77777777777
                    End If
                End If

                Dim TRIG As New Settings.TriggerInfo(0, CNF.NameText.Text, _
                                            TrigType, CNF.TriggerEnabled.Checked, _
                                            telnetguid, CNF.TelnetCommands.Text, scriptguid, _
                                            CNF.TrafficLimit.Text, CNF.UseScript.Checked, _
                                            CNF.TrafType.SelectedIndex, _
                                            CNF.TrafCalculationType.SelectedIndex, 0, 0)

                ' A trigger with TrafType 10 is stored with TicksWithoutPing set to -1. Edits
                ' apply the same rule.
                If TRIG.TrafType = 10 Then TRIG.TicksWithoutPing = -1

                MyParams.Triggers.Add(TRIG)

                Dim sav As New SaveLoadCore3()
                sav = Nothing

                TriggersList.VirtualListSize = MyParams.Triggers.Count

            End If

            CNF.Dispose()
            CNF = Nothing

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

            Dim CNF As New AddTrigger
            ' Only the first selected row is edited.
            Dim I As Integer = TriggersList.Items(TriggersList.SelectedIndices(0)).Tag
            Dim TrigType As Integer = MyParams.Triggers(I).TriggerType

            ' Reverse of the add mapping: type 14 shows as index 2, type 15 as index 3, and types
            ' 2 to 13 shift up by 2 (type 3 shows as index 5).
            If TrigType >= 16 Then
            Else
                If TrigType = 14 Then
                    TrigType = 2
                ElseIf TrigType = 15 Then
                    TrigType = 3
                ElseIf TrigType > 1 Then
                    TrigType += 2
                End If
            End If
            CNF.TypeText.SelectedIndex = TrigType

            CNF.Text = Strings(1027) & " - " & MyParams.Triggers(I).Name
            ' The original name is kept in Tag, apart from the editable text.
            CNF.NameText.Tag = MyParams.Triggers(I).Name
            CNF.NameText.Text = MyParams.Triggers(I).Name
            ' Both control sets get the same values, so the fields are filled whichever set the
            ' trigger type shows.
            CNF.TriggerEnabled.Checked = MyParams.Triggers(I).Enabled
            CNF.TriggerEnabled2.Checked = MyParams.Triggers(I).Enabled

            Dim scr As Integer = FindScriptFromGUID(MyParams.Triggers(I).ScriptGUID)
            CNF.ScriptsList.Text = If(scr > -1, MyParams.ScriptsList(scr).Name, "")
            CNF.ScriptsList2.Text = If(scr > -1, MyParams.ScriptsList(scr).Name, "")

            CNF.TelnetCommands.Text = MyParams.Triggers(I).TelnetCommands
            CNF.TelnetCommands2.Text = MyParams.Triggers(I).TelnetCommands
            Dim T As Integer = FindTelnetIndexFromGUID(MyParams.Triggers(I).TelnetGUID)

            CNF.TelnetConnectionsList.Text = If(T > -1, MyParams.MyTelnetConnections(T).IP & ":" & MyParams.MyTelnetConnections(T).Port, "")
            CNF.TelnetConnectionsList2.Text = If(T > -1, MyParams.MyTelnetConnections(T).IP & ":" & MyParams.MyTelnetConnections(T).Port, "")
            ' The marker GUID has no matching connection, so the combo text would be empty.
            ' Restore the first entry explicitly.
            If MyParams.Triggers(I).TelnetGUID = 77777777777 Then
                CNF.TelnetConnectionsList.SelectedIndex = 0
                CNF.TelnetConnectionsList2.SelectedIndex = 0
            End If

            CNF.TrafficLimit.Text = MyParams.Triggers(I).TrafLimit
            CNF.TrafType.SelectedIndex = MyParams.Triggers(I).TrafType
            CNF.TrafCalculationType.SelectedIndex = MyParams.Triggers(I).TrafCalculationType

            If I > -1 Then
                If MyParams.Triggers(I).UseScript Then
                    CNF.UseScript.Checked = True
                Else
                    CNF.UseTelnet.Checked = True
                End If
            End If

            If CNF.ShowDialog = Windows.Forms.DialogResult.OK Then

                Dim scriptguid As Long = 0, telnetguid As Long = 0

                If CNF.ScriptsList.SelectedIndex > 0 Then
                    scriptguid = MyParams.ScriptsList(CNF.ScriptsList.SelectedIndex).GUID
                End If


                Dim telnetindex As Integer = -1
                telnetindex = FindTelnetIndex(If(CNF.TypeText.SelectedIndex = 0, _
                                                 CNF.TelnetConnectionsList.Text, _
                                                 CNF.TelnetConnectionsList2.Text))
                If telnetindex > -1 Then
                    telnetguid = MyParams.MyTelnetConnections(telnetindex).GUID
                End If

                If CNF.TypeText.SelectedIndex = 0 Then
                    If CNF.TelnetConnectionsList.SelectedIndex = 0 Then
                        telnetguid = 77777777777
                    End If
                Else
                    If CNF.TelnetConnectionsList2.SelectedIndex = 0 Then
                        telnetguid = 77777777777
                    End If
                End If


                TrigType = CNF.TypeText.SelectedIndex
                If TrigType >= 16 Then
                Else
                    If TrigType = 2 Then
                        TrigType = 14
                    ElseIf TrigType = 3 Then
                        TrigType = 15
                    ElseIf TrigType > 1 Then
                        TrigType -= 2
                    End If
                End If

                MyParams.Triggers(I).Enabled = CNF.TriggerEnabled.Checked
                MyParams.Triggers(I).Name = CNF.NameText.Text
                MyParams.Triggers(I).ScriptGUID = scriptguid
                MyParams.Triggers(I).TelnetCommands = CNF.TelnetCommands.Text
                MyParams.Triggers(I).TelnetGUID = telnetguid
                MyParams.Triggers(I).TrafLimit = CNF.TrafficLimit.Text
                MyParams.Triggers(I).TrafType = CNF.TrafType.SelectedIndex
                MyParams.Triggers(I).TrafCalculationType = CNF.TrafCalculationType.SelectedIndex
                MyParams.Triggers(I).TriggerType = TrigType
                MyParams.Triggers(I).UseScript = CNF.UseScript.Checked

                If MyParams.Triggers(I).TrafType = 10 Then MyParams.Triggers(I).TicksWithoutPing = -1

                TriggersList.VirtualListSize = MyParams.Triggers.Count

            End If

            CNF.Dispose()
            CNF = Nothing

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

        Dim LI As ListViewItem

        Try

            LI = New ListViewItem(MyParams.Triggers(e.ItemIndex).Name, 0)
            ' Disabled triggers are drawn grey.
            LI.ForeColor = If(MyParams.Triggers(e.ItemIndex).Enabled, _
                          System.Drawing.Color.Black, _
                          System.Drawing.Color.FromKnownColor( _
                          KnownColor.ControlDarkDark))

        Catch ex As Exception
            ' A virtual list must always receive an item, so a failed lookup gets a substitute row
            ' instead.
            LI = RetGoodItem(TriggersList)
        End Try

        ' The Tag holds the row index, and the edit handler uses it as the index into
        ' MyParams.Triggers.
        LI.Tag = e.ItemIndex
        e.Item = LI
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
