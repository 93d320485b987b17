' Settings dialog that edits two shared collections and a few numeric fields: the allowed IP list
' in Core.MyParams.YandexAllowedIP and the account list in Core.MyParams.Yandexes. Both lists are
' virtual ListViews that build each row on demand from those collections. Every add, edit or
' delete changes the collection first and then resets VirtualListSize so the view matches its
' count. Account changes are also queued as SQL through Core.AddToSQLStack. The caller reads the
' outcome from DialogResult, which Button1, Button2 and a polled Ctrl+Enter set.
Imports System.ComponentModel
Namespace ZentaLia
Public Class YaMoney_Prefences
    Private Sub YaAcc_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Call Core.CheckMyInt(sender, e)
    End Sub

    Private Sub OnlinePayComm_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' Polling timer for the Ctrl+Enter shortcut; Load sets it to 10 ms and starts it, and each
    ''' Tick reads Core's global key flags.
    ''' </summary>
    Friend WithEvents Timer1 As New System.Windows.Forms.Timer
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' Errors are suppressed so a tick that runs while the form is closing cannot raise out of
        ' the timer.
        On Error Resume Next
        If Me.IsDisposed Then Exit Sub
        ' Only reacts while this form is the foreground window, so Ctrl+Enter typed in another
        ' window cannot confirm this dialog.
        If Core.GetForegroundWindow() = Me.Handle Then
            If Core.GlobalCtrlDown And Core.GlobalEnterDown Then
                ' Clearing the Enter flag before confirming means one key press confirms once,
                ' even though the timer keeps ticking.
                Core.GlobalEnterDown = False
                Call Button1_Click(Me, Nothing)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Confirms the dialog; the timer shortcut calls this directly with Nothing as the event args.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Refreshes the currency caption from the shared parameters on every activation, so changes
    ''' made elsewhere show up when the user returns to the form.
    ''' </summary>
    Private Sub YaMoney_Prefences_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Activated
        Me.CurrencyLBL.Text = Core.MyParams.CurrencyName
        Call Core.EnableDoubleBuffer(IPsList)
    End Sub
    
    Sub New()

        Core.SLC.ReadTranslation(Me)

        ' Этот вызов является обязательным для конструктора форм Windows.
        InitializeComponent()

        ' Добавьте все инициализирующие действия после вызова InitializeComponent().

    End Sub

    Private Sub YaMoney_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        On Error Resume Next
        Timer1.Interval = 10
        ' Clears any Enter press recorded before the form opened, so it cannot confirm the dialog
        ' on the first tick.
        Core.GlobalEnterDown = False
        Timer1.Enabled = True
    End Sub
    Private Sub OnlinePayComm_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles OnlinePayComm.KeyPress
        Call Core.CheckMyInt(sender, e)
    End Sub

    ''' <summary>
    ''' Both commission fields are checked against the bounds -32000 to 32000 on every text change;
    ''' key presses are filtered separately by Core.CheckMyInt.
    ''' </summary>
    Private Sub OnlinePayComm_TextChanged_1(ByVal sender As Object, ByVal e As System.EventArgs) Handles OnlinePayComm.TextChanged
        Call InputCore.CheckInt(sender, False, -32000, 32000)
    End Sub

    Private Sub OnlinePayComm2_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles OnlinePayComm2.KeyPress
        Call Core.CheckMyInt(sender, e)
    End Sub

    Private Sub OnlinePayComm2_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OnlinePayComm2.TextChanged
        Call InputCore.CheckInt(sender, False, -32000, 32000)
    End Sub

    Private Sub Onpay_MinPlat_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles Ya_MinPlat.KeyPress
        Call Core.CheckMyInt(sender, e)
    End Sub
    ''' <summary>
    ''' Same check as the commission fields, but the upper bound passed here is 0 instead of 32000.
    ''' </summary>
    Private Sub Onpay_MinPlat_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Ya_MinPlat.TextChanged
        Call InputCore.CheckInt(sender, False, -32000, 0)
    End Sub

    ''' <summary>
    ''' The allowed-IP group is usable only while the filter checkbox is ticked.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseIPFilter.CheckedChanged
        AllowIPGroup.Enabled = UseIPFilter.Checked
    End Sub


    ''' <summary>
    ''' Edit and delete, on both the toolbar and the menu, are enabled only when at least one row is
    ''' selected.
    ''' </summary>
    Private Sub IPsList_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IPsList.SelectedIndexChanged
        Try
            Dim sel As Boolean = IPsList.SelectedIndices.Count <> 0
            ToolStripButton8.Enabled = sel
            ToolStripButton9.Enabled = sel
            ToolStripMenuItem8.Enabled = sel
            ToolStripMenuItem7.Enabled = sel

        Catch ex As Exception

        End Try
    End Sub

    Private Sub IPsList_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles IPsList.ColumnClick
        Call Core.EnableDoubleBuffer(IPsList)
    End Sub

    ''' <summary>
    ''' Rows are built from YandexAllowedIP at the requested index; a virtual list must receive an
    ''' item for every index it asks for, so a failed lookup falls back to Core.RetGoodItem.
    ''' </summary>
    Private Sub IPsList_RetrieveVirtualItem(ByVal sender As Object, ByVal e As System.Windows.Forms.RetrieveVirtualItemEventArgs) Handles IPsList.RetrieveVirtualItem
        Try
            Dim lvi As New ListViewItem(Core.MyParams.YandexAllowedIP(e.ItemIndex))
            e.Item = lvi

        Catch ex As Exception
            e.Item = Core.RetGoodItem(IPsList)

        End Try
    End Sub

    Private Sub ToolStripButton7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton7.Click
        Try

            Dim ipc As New IP3
            ' NoFillIPRange is set on the IP3 dialog before it is shown, and the same setting is
            ' used for editing.
            ipc.NoFillIPRange = True
            If ipc.ShowDialog = Windows.Forms.DialogResult.OK Then

                Dim start_value() As String = Split(ipc.IpText.Text.Trim(" "), ".")
                Dim end_value() As String = Split(ipc.IpText2.Text.Trim(" "), ".")
                ' Both ends must split into exactly four parts; otherwise nothing is added, though
                ' the view is still resynced below.
                If start_value.Length = 4 And end_value.Length = 4 Then

                    For i As Integer = CInt(start_value(0)) To CInt(end_value(0))

                        Dim k2 As Integer = CInt(end_value(1))
                        ' Unless the first octet has reached its end value, the second octet runs
                        ' through 255.
                        If i <> end_value(0) Then k2 = 255

                        For k As Integer = CInt(start_value(1)) To k2

                            Dim k3 As Integer = CInt(end_value(2))
                            ' The third octet runs up to 255 unless the first and second octets are
                            ' at their end values. Only then does the typed end value limit it.
                            If i <> end_value(0) Or k <> end_value(1) Then k3 = 255

                            For l As Integer = CInt(start_value(2)) To k3

                                Dim l2 As Integer = CInt(end_value(3))
                                ' The last octet runs up to 255 unless all earlier octets are at
                                ' their end values, where the typed end value limits it.
                                If i <> end_value(0) Or k <> end_value(1) Or l <> end_value(2) Then l2 = 255

                                For l3 As Integer = CInt(start_value(3)) To l2
                                    Dim ip As String = ""
                                    ip = i & "." & k & "." & l & "." & l3
                                    ' Addresses already in the list are skipped, so overlapping
                                    ' ranges do not create duplicates.
                                    If Core.MyParams.YandexAllowedIP.IndexOf(ip) < 0 Then _
                                    Core.MyParams.YandexAllowedIP.Add(ip)
                                Next
                                ' A For loop reads its start bound each time it is entered.
                                ' Resetting the lower octets to "0" after the first pass makes
                                ' only the very first inner run begin at the typed start value;
                                ' every later run begins at 0.
                                start_value(3) = "0"
                            Next
                            start_value(2) = "0"
                        Next
                        start_value(1) = "0"
                    Next

                End If
                ' The list view only learns the new item count through VirtualListSize, so it is
                ' reset after the collection changes.
                IPsList.VirtualListSize = Core.MyParams.YandexAllowedIP.Count
                IPsList.Refresh()
            End If
            ' The dialog is disposed whether or not it was confirmed.
            ipc.Dispose()

        Catch ex As Exception
            Call Core.ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Menu alias for adding a range.
    ''' </summary>
    Private Sub ToolStripMenuItem6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem6.Click
        ToolStripButton7_Click(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Edits the first selected address in place through the IP3 dialog, with the text box
    ''' prefilled from the collection.
    ''' </summary>
    Private Sub ToolStripButton8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton8.Click
        Try
            If IPsList.SelectedIndices.Count = 0 Then Exit Sub

            Dim ipc As New IP3
            ipc.NoFillIPRange = True
            Dim row2 As ListViewItem = IPsList.Items(IPsList.SelectedIndices(0))
            ipc.IpText.Text = Core.MyParams.YandexAllowedIP(IPsList.SelectedIndices(0))
            ' The value is written back without splitting or range expansion; only the first
            ' selected index is changed.
            If ipc.ShowDialog = Windows.Forms.DialogResult.OK Then _
            Core.MyParams.YandexAllowedIP(IPsList.SelectedIndices(0)) = ipc.IpText.Text

            For i As Integer = Core.MyParams.YandexAllowedIP.Count - 1 To 0 Step -1
                If Len(Core.MyParams.YandexAllowedIP(i)) <= 6 Then _
                Core.MyParams.YandexAllowedIP.RemoveAt(i)
            Next
            IPsList.VirtualListSize = Core.MyParams.YandexAllowedIP.Count
            IPsList.Refresh()
            ipc.Dispose()
            ipc = Nothing
        Catch ex As Exception
            Call Core.ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Private Sub ToolStripMenuItem8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem8.Click
        ToolStripButton8_Click(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Deletes every selected address after an OK/Cancel confirmation using Core.Strings(247).
    ''' </summary>
    Private Sub ToolStripButton9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton9.Click
        On Error Resume Next

        If MsgBox(Core.Strings(247), MsgBoxStyle.OkCancel) = MsgBoxResult.Ok Then
            ' The selected indices are copied out before anything is removed, because removing
            ' items and resizing the virtual list changes the selection.
            Dim t(IPsList.SelectedIndices.Count - 1) As Int32
            IPsList.SelectedIndices.CopyTo(t, 0)
            IPsList.BeginUpdate()
            ' Removing from the last copied index back to the first keeps the lower indices
            ' pointing at the same entries, as long as the copied indices are in ascending order.
            For i As Int32 = t.Length - 1 To 0 Step -1
                Core.MyParams.YandexAllowedIP.RemoveAt(t(i))
            Next
            IPsList.VirtualListSize = Core.MyParams.YandexAllowedIP.Count
            IPsList.EndUpdate()
        End If
    End Sub

    Private Sub ToolStripMenuItem7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem7.Click
        ToolStripButton9_Click(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Keyboard shortcuts for the IP list: Return and Space edit, Delete removes, Insert adds.
    ''' </summary>
    Private Sub IPsList_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles IPsList.KeyDown
        Select Case e.KeyCode
            Case Keys.Return
                Call ToolStripButton8_Click(Me, Nothing)
            Case Keys.Space
                Call ToolStripButton8_Click(Me, Nothing)
            Case Keys.Delete
                Call ToolStripButton9_Click(Me, Nothing)
            Case Keys.Insert
                Call ToolStripButton7_Click(Me, Nothing)
            Case Keys.ControlKey
                CtrlDown = True
            ' Ctrl+A relies on the CtrlDown flag tracked by KeyDown and KeyUp. It sends message
            ' 4139 with item index -1 and an LVITEM whose state and mask are 2 straight to the
            ' list's window handle, inside BeginUpdate and EndUpdate.
            Case Keys.A
                If CtrlDown Then
                    IPsList.BeginUpdate()
                    Dim lvi As New Core.LVITEM
                    lvi.stateMask = 2

                    lvi.state = 2
                    Core.SendMessageLVI(CInt(IPsList.Handle), 4139, -1, lvi)

                    IPsList.EndUpdate()
                End If
        End Select
    End Sub
    ''' <summary>
    ''' Set when Ctrl goes down over the IP list and cleared when it is released; read only by the
    ''' Ctrl+A case.
    ''' </summary>
    Private CtrlDown As Boolean
    Private Sub IPsList_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles IPsList.KeyUp
        If e.KeyCode = Keys.ControlKey Then
            CtrlDown = False
        End If
    End Sub

    Private Sub IPsList_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles IPsList.DoubleClick
        Call ToolStripButton8_Click(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Second Activated handler: it disables the whole form while Core.Locked is set and resyncs
    ''' the IP list size with the shared collection.
    ''' </summary>
    Private Sub CitypayUA_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Activated
        Me.Enabled = Not Core.Locked
        Call Core.EnableDoubleBuffer(IPsList)
        IPsList.VirtualListSize = Core.MyParams.YandexAllowedIP.Count
    End Sub
    ''' <summary>
    ''' Ticking the filter while the IP list is still empty opens the add-range dialog straight
    ''' away.
    ''' </summary>
    Private Sub UseIPFilter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseIPFilter.Click
        If UseIPFilter.Checked And IPsList.VirtualListSize = 0 Then
            ToolStripButton7_Click(Me, Nothing)
        End If
    End Sub

    Private Sub Ya_PhonePay_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Ya_PhonePay.CheckedChanged

    End Sub

    ''' <summary>
    ''' Adds an account from the AddYandex dialog, passing 0 and the name, purse and secret word to
    ''' the YandexInfo constructor, then queues a matching INSERT keyed by the entry's GUID.
    ''' </summary>
    Private Sub ToolStripMenuItem17_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem17.Click
        Try
            Dim AddYa As New AddYandex
            If AddYa.ShowDialog = Windows.Forms.DialogResult.OK Then
                Dim tmpLiqpay As New Settings.YandexInfo(0, _
                        AddYa.NameText.Text, _
                        AddYa.Purse.Text, _
                        AddYa.SecretWord.Text _
                      )
                Core.MyParams.Yandexes.Add(tmpLiqpay)
                ' When this is the only account after the add, every group in Core.MyParams.Groups
                ' is linked to its GUID.
                If Core.MyParams.Yandexes.Count = 1 Then
                    For i As Int32 = Core.MyParams.Groups.Count - 1 To 0 Step -1
                        Core.MyParams.Groups(i).LinkedYandex = tmpLiqpay.GUID
                    Next
                End If
                ' Backslashes are doubled before quotes are escaped, so the backslashes added in
                ' front of quotes are not doubled again.
                Core.AddToSQLStack("INSERT INTO `yandex_params` VALUES(" & tmpLiqpay.GUID & ", '" & tmpLiqpay.Name.Replace("\", "\\").Replace("'", "\'") & "', '" & _
                                   tmpLiqpay.Purse.Replace("\", "\\").Replace("'", "\'") & "', '" & tmpLiqpay.Key1.Replace("\", "\\").Replace("'", "\'") & "');", False)

                YandexesList.VirtualListSize = Core.MyParams.Yandexes.Count
            End If
            AddYa.Dispose()
            AddYa = Nothing
        Catch ex As Exception
            Call Core.ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Removes the selected accounts after a confirmation using Core.Strings(236), going from the
    ''' last copied index to the first, as the IP delete does.
    ''' </summary>
    Private Sub ToolStripMenuItem18_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem18.Click
        Try
            If YandexesList.SelectedIndices.Count = 0 Then Exit Sub
            If MsgBox(Core.Strings(236), MsgBoxStyle.OkCancel) = MsgBoxResult.Ok Then
                Dim sel(YandexesList.SelectedIndices.Count - 1) As Int32
                YandexesList.SelectedIndices.CopyTo(sel, 0)
                YandexesList.BeginUpdate()
                For i As Int32 = sel.Length - 1 To 0 Step -1
                    ' The DELETE is queued before RemoveAt, because the GUID is read from the
                    ' entry that is about to be removed.
                    Core.AddToSQLStack("DELETE FROM `yandex_params` WHERE `guid`=" & Core.MyParams.Yandexes(sel(i)).GUID & ";", False)
                    Core.MyParams.Yandexes.RemoveAt(sel(i))
                Next
                YandexesList.VirtualListSize = Core.MyParams.Yandexes.Count
                YandexesList.EndUpdate()
                YandexesList.Refresh()
            End If
        Catch ex As Exception
            Call Core.ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    ''' <summary>
    ''' The account list is handed to Core.ReadYandexes once the form is visible, then redrawn and
    ''' double-buffered; any failure is only logged.
    ''' </summary>
    Private Sub YaMoney_Prefences_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Try
            Call Core.ReadYandexes(YandexesList)
            YandexesList.Refresh()
            Call Core.EnableDoubleBuffer(YandexesList)
        Catch ex As Exception
            Call Core.ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Edits the first selected account. The dialog is prefilled from the row's subitems, and the
    ''' stored entry is found by the GUID kept in the row's Tag rather than by list position.
    ''' </summary>
    Private Sub ToolStripMenuItem19_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem19.Click
        Try
            If YandexesList.SelectedIndices.Count = 0 Then Exit Sub
            Dim AddYa As New AddYandex
            Dim row2 As ListViewItem = YandexesList.Items(YandexesList.SelectedIndices(0))
            AddYa.NameText.Text = row2.SubItems(0).Text
            AddYa.Purse.Text = row2.SubItems(1).Text
            AddYa.SecretWord.Text = row2.SubItems(2).Text
            If AddYa.ShowDialog = Windows.Forms.DialogResult.OK Then
                Dim ind As Int32 = -1
                ind = FindIndexCore.FindYandexFromGUID(CLng(row2.Tag))
                ' If no entry has that GUID, the index stays -1 and neither the collection nor the
                ' database queue is touched.
                If ind > -1 Then
                    Core.MyParams.Yandexes(ind).Name = AddYa.NameText.Text
                    Core.MyParams.Yandexes(ind).Purse = AddYa.Purse.Text
                    Core.MyParams.Yandexes(ind).Key1 = AddYa.SecretWord.Text
                    Core.AddToSQLStack(String.Format("UPDATE `yandex_params` SET `name`='{0}', `yandex_purse`='{1}', `key_1`='{2}' WHERE `guid`={3};", AddYa.NameText.Text.Replace("\", "\\").Replace("'", "\'"), _
                                                   AddYa.Purse.Text.Replace("\", "\\").Replace("'", "\'"), AddYa.SecretWord.Text.Replace("\", "\\").Replace("'", "\'"), Core.MyParams.Yandexes(ind).GUID), False)
                End If
                YandexesList.VirtualListSize = Core.MyParams.Yandexes.Count
            End If
            AddYa.Dispose()
            AddYa = Nothing
        Catch ex As Exception
            Call Core.ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    ''' <summary>
    ''' The toolbar buttons, the double-click and the Return key on the account list all route to
    ''' the menu handlers for add, delete and edit.
    ''' </summary>
    Private Sub ToolStripButton15_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton15.Click
        ToolStripMenuItem17_Click(Me, Nothing)
    End Sub

    Private Sub ToolStripButton33_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton33.Click
        ToolStripMenuItem18_Click(Me, Nothing)
    End Sub

    Private Sub ToolStripButton32_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton32.Click
        ToolStripMenuItem19_Click(Me, Nothing)
    End Sub

    Private Sub YandexesList_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles YandexesList.DoubleClick
        ToolStripMenuItem19_Click(Me, Nothing)
    End Sub

    Private Sub YandexesList_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles YandexesList.KeyDown
        If e.KeyCode = Keys.Return Then ToolStripMenuItem19_Click(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Builds the row as name, purse and secret word, and stores the GUID in Tag, which the edit
    ''' handler uses to find the stored entry. On failure it falls back to Core.RetGoodItem, as the
    ''' IP list does.
    ''' </summary>
    Private Sub YandexesList_RetrieveVirtualItem(ByVal sender As Object, ByVal e As System.Windows.Forms.RetrieveVirtualItemEventArgs) Handles YandexesList.RetrieveVirtualItem
        Try
            Dim tmpYa As New ListViewItem(Core.MyParams.Yandexes(e.ItemIndex).Name)
            tmpYa.ImageIndex = 0
            tmpYa.Tag = Core.MyParams.Yandexes(e.ItemIndex).GUID
            tmpYa.SubItems.AddRange(New ListViewItem.ListViewSubItem() {New ListViewItem.ListViewSubItem(tmpYa, Core.MyParams.Yandexes(e.ItemIndex).Purse), _
                                                                        New ListViewItem.ListViewSubItem(tmpYa, Core.MyParams.Yandexes(e.ItemIndex).Key1)})
            e.Item = tmpYa
        Catch ex As Exception
            e.Item = Core.RetGoodItem(YandexesList)

        End Try
    End Sub

    ''' <summary>
    ''' The toolbar's edit and delete buttons for accounts follow whether any row is selected.
    ''' </summary>
    Private Sub YandexesList_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles YandexesList.SelectedIndexChanged
        ToolStripButton32.Enabled = (YandexesList.SelectedIndices.Count > 0)
        ToolStripButton33.Enabled = ToolStripButton32.Enabled
    End Sub

    ''' <summary>
    ''' The context menu's delete and edit entries are enabled from the current selection each time
    ''' the menu opens.
    ''' </summary>
    Private Sub LiqpaysContext_Opening(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles LiqpaysContext.Opening
        ToolStripMenuItem18.Enabled = (YandexesList.SelectedIndices.Count > 0)
        ToolStripMenuItem19.Enabled = ToolStripMenuItem18.Enabled
    End Sub


End Class
End Namespace
