' Edits payment preferences in a modal dialog. It has two virtual list views: merchant entries
' backed by MyParams.Liqpays, and allowed IP addresses backed by MyParams.LiqPayAllowedIP. Each
' add, edit or delete changes the in-memory list first, and merchant changes also queue a matching
' SQL statement through AddToSQLStack. VirtualListSize is then reset so the list asks for its rows
' again through RetrieveVirtualItem, and after merchant changes the NeeedToUpdate_LiqPays flag is
' raised on SVCc when it exists. Toolbar buttons, context menu items, double-clicks and keys all
' route to the same few handlers, and a 10 ms timer polls the global Ctrl and Enter flags so
' Ctrl+Enter confirms the dialog.
Option Explicit On
Namespace ZentaLia
Friend Class LiqPayPrefences
    ''' <summary>
    ''' Setting DialogResult before Close gives the caller of ShowDialog an OK result. Timer1_Tick
    ''' calls this same handler for the Ctrl+Enter shortcut.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        MsgBox(Strings(559), MsgBoxStyle.Information)
    End Sub

    Private Sub ActivatePayModule_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        StartActivation(1, False)
    End Sub

    Private Sub ActivatePicture_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        MsgBox(Strings(560), MsgBoxStyle.Information)
    End Sub

    ''' <summary>
    ''' Keystrokes are screened by CheckMyInt here, and the resulting text is rechecked by CheckInt
    ''' on TextChanged with bounds -32000 to 32000.
    ''' </summary>
    Private Sub MinPlat_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MinPlat.KeyPress
        CheckMyInt(sender, e)
    End Sub
    Private Sub MinPlat_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MinPlat.TextChanged
        ' This field passes the control itself and True, while both commission fields pass sender
        ' and False. The meaning of that flag is decided inside CheckInt.
        CheckInt(MinPlat, True, -32000, 32000)
    End Sub
    ''' <summary>
    ''' On Error Resume Next lets each remaining step run even if an earlier one fails. Sizing the
    ''' virtual list to MyParams.Liqpays.Count gives exactly one row per merchant entry.
    ''' CitypayUA_Activated handles the same event for the IP list and the lock state.
    ''' </summary>
    Private Sub LiqPayPrefences_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        On Error Resume Next
        LiqpaysList.VirtualListSize = MyParams.Liqpays.Count

        Curr.Text = MyParams.CurrencyName
        EnableDoubleBuffer(IPsList)
        Timer1.Enabled = True
    End Sub

    Private Sub LiqPayPrefences_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error Resume Next
        ' The flag is cleared before the timer starts, so an Enter pressed before the dialog
        ' opened cannot confirm it on the first tick.
        Me.Timer1.Interval = 10
        GlobalEnterDown = False
        Me.Timer1.Enabled = True

    End Sub

    Private Sub LiqPayPrefences_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Stopping the timer keeps ticks from reaching a form that is closing.
        Timer1.Stop()
    End Sub
    Private Sub OnlinePayComm_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles OnlinePayComm.KeyPress
        CheckMyInt(sender, e)
    End Sub
    Private Sub OnlinePayComm_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OnlinePayComm.TextChanged
        CheckInt(sender, False, -32000, 32000)
    End Sub
    Public Sub New()
        MyBase.New()

        SLC.ReadTranslation(Me)

        'Этот вызов является обязательным для конструктора форм Windows Form.
        InitializeComponent()

    End Sub
    ''' <summary>
    ''' Created by the field initializer, so the timer already exists when Load sets its interval.
    ''' Its Tick is wired through WithEvents.
    ''' </summary>
    Friend WithEvents Timer1 As New System.Windows.Forms.Timer
    ''' <summary>
    ''' Runs every 10 ms. It returns at once if the form is disposed or is not the foreground
    ''' window, so Ctrl+Enter only confirms the dialog the user is looking at.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        On Error Resume Next
        If Me.IsDisposed Then Exit Sub
        If GetForegroundWindow() <> Me.Handle Then Exit Sub
        If GlobalCtrlDown = True And GlobalEnterDown = True Then
            ' The Enter flag is cleared before confirming, so the next tick cannot confirm a
            ' second time while Ctrl is still held.
            GlobalEnterDown = False
            Button1_Click(Me, Nothing)
        End If
    End Sub
    Private Sub LiqPayPrefences_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Fills the merchant list once the form is visible. Any exception is logged instead of
        ' rethrown, so the dialog still opens.
        Try
            'REFRESH lIST OF LIQPAYs+
            ReadLiqpays(LiqpaysList)

            LiqpaysList.Refresh()
            EnableDoubleBuffer(LiqpaysList)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try

    End Sub
    Private Sub ToolStripMenuItem17_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem17.Click
        Try
            ' On OK, a new entry is built from the four dialog fields with 0 as its first
            ' argument, appended to MyParams.Liqpays, and inserted into the database using the
            ' GUID the entry carries after construction.
            Dim AddLiqpayF As New AddLiqpay

            If AddLiqpayF.ShowDialog() = Windows.Forms.DialogResult.OK Then
                Dim li As New Settings.LiqpayInfo(0, AddLiqpayF.NameText.Text, AddLiqpayF.MerchantTel.Text, AddLiqpayF.MerchantID.Text, AddLiqpayF.MerchantKey.Text)
                MyParams.Liqpays.Add(li)

                ' Backslashes are doubled before quotes are escaped. In the other order, the
                ' backslash added for a quote would itself be doubled. With this order O'Neil
                ' becomes O\'Neil and a\b becomes a\\b.
                AddToSQLStack("INSERT INTO `liqpay_params` VALUES(" & li.GUID & ", '" & li.Name.Replace("\", "\\").Replace("'", "\'") & "', '" & li.MerchantTel.Replace("\", "\\").Replace("'", "\'") & "', '" & li.Key1.Replace("\", "\\").Replace("'", "\'") & "', '" & li.Key2.Replace("\", "\\").Replace("'", "\'") & "');", False)

                ' Growing VirtualListSize by one makes the list request the new last row through
                ' RetrieveVirtualItem.
                LiqpaysList.VirtualListSize = MyParams.Liqpays.Count
                If Not IsNothing(SVCc) Then SVCc.NeeedToUpdate_LiqPays = True
            End If

            ' A form shown with ShowDialog is not disposed when it closes, so it is disposed here
            ' explicitly.
            AddLiqpayF.Dispose()
            AddLiqpayF = Nothing
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Private Sub ToolStripButton15_Click(sender As Object, e As EventArgs) Handles ToolStripButton15.Click
        ToolStripMenuItem17_Click(Me, Nothing)
    End Sub

    Private Sub ToolStripMenuItem18_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem18.Click
        Try
            If LiqpaysList.SelectedIndices.Count = 0 Then
                Exit Sub
            End If
            ' MsgBox returns 1 for the OK button, so deletion only happens when the user confirms.
            If MsgBox(Strings(236), MsgBoxStyle.OkCancel) = 1 Then
                ' The selected indices are copied first, because removing entries and resizing the
                ' list changes the live selection.
                Dim indexes(LiqpaysList.SelectedIndices.Count - 1) As Integer
                LiqpaysList.SelectedIndices.CopyTo(indexes, 0)
                LiqpaysList.BeginUpdate()
                ' Entries are removed from the last copied index back to the first. For selected
                ' rows 1 and 3, removing 3 first leaves row 1 pointing at the same entry, whereas
                ' removing 1 first would shift the old row 3 to index 2.
                For i = indexes.Length - 1 To 0 Step -1

                    ' The GUID for the DELETE statement is read before RemoveAt, while the entry
                    ' is still at that index.
                    AddToSQLStack("DELETE FROM `liqpay_params` WHERE `guid`=" & MyParams.Liqpays(indexes(i)).GUID & ";", False)

                    MyParams.Liqpays.RemoveAt(indexes(i))
                Next
                LiqpaysList.VirtualListSize = MyParams.Liqpays.Count
                LiqpaysList.EndUpdate()
                LiqpaysList.Refresh()
                If Not IsNothing(SVCc) Then SVCc.NeeedToUpdate_LiqPays = True
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Private Sub ToolStripButton33_Click(sender As Object, e As EventArgs) Handles ToolStripButton33.Click
        ToolStripMenuItem18_Click(Me, Nothing)
    End Sub

    Private Sub ToolStripMenuItem19_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem19.Click
        Try
            If LiqpaysList.SelectedIndices.Count = 0 Then
                Exit Sub
            End If
            Dim AddLiqpayF As New AddLiqpay

            ' Only the first selected row is edited. Its subitems hold Name, MerchantTel, Key1 and
            ' Key2 in the order RetrieveVirtualItem adds them, so MerchantID maps to Key1 and
            ' MerchantKey maps to Key2.
            Dim LI As ListViewItem = LiqpaysList.Items(LiqpaysList.SelectedIndices(0))
            AddLiqpayF.NameText.Text = LI.SubItems(0).Text
            AddLiqpayF.MerchantTel.Text = LI.SubItems(1).Text
            AddLiqpayF.MerchantID.Text = LI.SubItems(2).Text
            AddLiqpayF.MerchantKey.Text = LI.SubItems(3).Text


            If AddLiqpayF.ShowDialog() = Windows.Forms.DialogResult.OK Then
                Dim IndexLiqpay As Integer = -1
                ' The entry is found by the GUID stored in the row's Tag, not by row index. If no
                ' entry matches, nothing is changed and no SQL is queued.
                IndexLiqpay = FindLiqpayFromGUID(LI.Tag)
                If IndexLiqpay > -1 Then
                    MyParams.Liqpays(IndexLiqpay).Name = AddLiqpayF.NameText.Text
                    MyParams.Liqpays(IndexLiqpay).MerchantTel = AddLiqpayF.MerchantTel.Text
                    MyParams.Liqpays(IndexLiqpay).Key1 = AddLiqpayF.MerchantID.Text

                    MyParams.Liqpays(IndexLiqpay).Key2 = AddLiqpayF.MerchantKey.Text

                    AddToSQLStack(String.Format("UPDATE `liqpay_params` SET `name`='{0}', `merchant_tel`='{1}', `key_1`='{2}', `key_2`='{3}' WHERE `guid`={4};", AddLiqpayF.NameText.Text.Replace("\", "\\").Replace("'", "\'"), AddLiqpayF.MerchantTel.Text.Replace("\", "\\").Replace("'", "\'"), AddLiqpayF.MerchantID.Text.Replace("\", "\\").Replace("'", "\'"), AddLiqpayF.MerchantKey.Text.Replace("\", "\\").Replace("'", "\'"), MyParams.Liqpays(IndexLiqpay).GUID), False)
                    If Not IsNothing(SVCc) Then SVCc.NeeedToUpdate_LiqPays = True
                End If
                ' Resetting the size makes the list fetch the edited values again.
                LiqpaysList.VirtualListSize = MyParams.Liqpays.Count
            End If

            AddLiqpayF.Dispose()
            AddLiqpayF = Nothing
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Private Sub ToolStripButton32_Click(sender As Object, e As EventArgs) Handles ToolStripButton32.Click
        ToolStripMenuItem19_Click(Me, Nothing)
    End Sub

    Private Sub LiqpaysList_DoubleClick(sender As Object, e As EventArgs) Handles LiqpaysList.DoubleClick
        ToolStripMenuItem19_Click(Me, Nothing)
    End Sub
    ''' <summary>
    ''' Shared by the key handlers of both lists. It is set when Ctrl goes down and cleared when
    ''' Ctrl comes up.
    ''' </summary>
    Friend CtrlDown As Boolean
    Private Sub LiqpaysList_KeyDown(sender As Object, e As KeyEventArgs) Handles LiqpaysList.KeyDown
        If e.KeyData = Keys.Return Then
            ToolStripMenuItem19_Click(Me, Nothing)
        End If
        If e.KeyCode = Keys.ControlKey Then CtrlDown = True

    End Sub

    Private Sub LiqpaysList_KeyUp(sender As Object, e As KeyEventArgs) Handles LiqpaysList.KeyUp
        ' On the merchant list, Ctrl+A is acted on at key-up of A while Ctrl is still held. The IP
        ' list acts on key-down instead.
        If e.KeyCode = Keys.A And CtrlDown = True Then
            Dim LVITEM_ As New LVITEM ' Create a new LVITEM Structure 
            ' stateMask limits the message to the selected bit, so focus and other item states are
            ' left as they are.
            LVITEM_.stateMask = LVIS_Consts.LVIS_SELECTED
            LVITEM_.state = LVIS_Consts.LVIS_SELECTED
            ' Passing item index -1 with LVM_SETITEMSTATE applies the state to every item in one
            ' call, without touching virtual rows one by one.
            SendMessageLVI(LiqpaysList.Handle, LVM_SETITEMSTATE, -1, LVITEM_) ' Select All items in the ListView control.
            LiqpaysList.EndUpdate()
        End If
        If e.KeyCode = Keys.ControlKey Then CtrlDown = False

    End Sub

    ''' <summary>
    ''' The list calls this for each row it needs to draw. It builds four columns and stores the
    ''' entry's GUID in Tag, which the edit handler uses to find the entry again. A virtual list
    ''' must always get an item, so on any failure, such as an index past the end of the list,
    ''' RetrieveVirtualItem falls back to RetGoodItem.
    ''' </summary>
    Private Sub LiqpaysList_RetrieveVirtualItem(sender As Object, e As RetrieveVirtualItemEventArgs) Handles LiqpaysList.RetrieveVirtualItem
        Try
            Dim LI As New ListViewItem(MyParams.Liqpays.Item(e.ItemIndex).Name)
            LI.ImageIndex = 0

            LI.Tag = MyParams.Liqpays.Item(e.ItemIndex).GUID

            LI.SubItems.AddRange(New ListViewItem.ListViewSubItem() {New ListViewItem.ListViewSubItem(LI, MyParams.Liqpays.Item(e.ItemIndex).MerchantTel), New ListViewItem.ListViewSubItem(LI, MyParams.Liqpays.Item(e.ItemIndex).Key1), New ListViewItem.ListViewSubItem(LI, MyParams.Liqpays.Item(e.ItemIndex).Key2)})

            e.Item = LI
        Catch ex As Exception
            e.Item = RetGoodItem(LiqpaysList)
        End Try
    End Sub

    Private Sub LiqpaysList_SelectedIndexChanged(sender As Object, e As EventArgs) Handles LiqpaysList.SelectedIndexChanged
        ' Delete and edit are enabled only while something is selected, and edit simply mirrors
        ' delete.
        ToolStripButton33.Enabled = (LiqpaysList.SelectedIndices.Count > 0)

        ToolStripButton32.Enabled = ToolStripButton33.Enabled
    End Sub

    Private Sub LiqpaysContext_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles LiqpaysContext.Opening
        ' The same rule is applied to the context menu, evaluated each time the menu opens.
        ToolStripMenuItem18.Enabled = (LiqpaysList.SelectedIndices.Count > 0)

        ToolStripMenuItem19.Enabled = ToolStripMenuItem18.Enabled
    End Sub
    Private Sub OnlinePayComm2_KeyPress(sender As Object, e As KeyPressEventArgs) Handles OnlinePayComm2.KeyPress
        CheckMyInt(sender, e)
    End Sub

    Private Sub OnlinePayComm2_TextChanged(sender As Object, e As EventArgs) Handles OnlinePayComm2.TextChanged
        CheckInt(sender, False, -32000, 32000)
    End Sub

    Private Sub CheckBox1_CheckedChanged(sender As Object, e As EventArgs) Handles UseIPFilter.CheckedChanged
        AllowIPGroup.Enabled = UseIPFilter.Checked
    End Sub

    Private Sub IPsList_SelectedIndexChanged(sender As Object, e As EventArgs) Handles IPsList.SelectedIndexChanged
        Try
            Dim vl As Boolean = IPsList.SelectedIndices.Count <> 0
            ToolStripButton8.Enabled = vl
            ToolStripButton9.Enabled = vl
            ToolStripMenuItem8.Enabled = vl
            ToolStripMenuItem7.Enabled = vl
        Catch ex As Exception

        End Try
    End Sub
    Private Sub IPsList_ColumnClick(sender As Object, e As ColumnClickEventArgs) Handles IPsList.ColumnClick
        EnableDoubleBuffer(IPsList)
    End Sub

    Private Sub IPsList_RetrieveVirtualItem(sender As Object, e As RetrieveVirtualItemEventArgs) Handles IPsList.RetrieveVirtualItem
        Try
            ' Each row shows the address string stored at that index.
            Dim LI As New ListViewItem(MyParams.LiqPayAllowedIP.Item(e.ItemIndex))
            e.Item = LI
        Catch ex As Exception
            e.Item = RetGoodItem(IPsList)
        End Try
    End Sub

    Private Sub ToolStripButton7_Click(sender As Object, e As EventArgs) Handles ToolStripButton7.Click
        Try
            Dim IP3F As New IP3
            IP3F.NoFillIPRange = True
            If IP3F.ShowDialog() = Windows.Forms.DialogResult.OK Then

                ' The start and end addresses are split on dots, and a range is expanded only when
                ' both have exactly four parts. A part that is not a number makes CInt throw, and
                ' that exception is logged by the Catch below.
                Dim begin() As String = Split(IP3F.IpText.Text.Trim(" "), ".")
                Dim endof() As String = Split(IP3F.IpText2.Text.Trim(" "), ".")
                If begin.Length = 4 And endof.Length = 4 Then
                    For i = CInt(begin(0)) To CInt(endof(0))
                        Dim MyEndOf2 As Integer = CInt(endof(1))
                        If i <> CInt(endof(0)) Then MyEndOf2 = 255
                        For ii = CInt(begin(1)) To MyEndOf2
                            Dim MyEndOf3 As Integer = CInt(endof(2))
                            If i <> CInt(endof(0)) Or ii <> CInt(endof(1)) Then MyEndOf3 = 255
                            For iii = CInt(begin(2)) To MyEndOf3
                                Dim MyEndOf4 As Integer = CInt(endof(3))
                                If i <> CInt(endof(0)) Or ii <> CInt(endof(1)) Or iii <> CInt(endof(2)) Then MyEndOf4 = 255
                                For iiii = CInt(begin(3)) To MyEndOf4
                                    Dim IP As String = ""


                                    IP = CStr(i) & "." & CStr(ii) & "." & CStr(iii) & "." & CStr(iiii)
                                    ' IndexOf skips addresses already present, so overlapping
                                    ' ranges add no duplicates. Each check is a linear search of
                                    ' the whole list.
                                    If MyParams.LiqPayAllowedIP.IndexOf(IP) < 0 Then
                                        MyParams.LiqPayAllowedIP.Add(IP)
                                    End If
                                Next
                                ' After the first pass, each later run of an octet starts at 0, not
                                ' at the value typed.
                                begin(3) = "0"
                            Next
                            begin(2) = "0"
                        Next
                        begin(1) = "0"
                    Next
                End If

                ' The list is resized even when nothing was added, such as input without four
                ' parts.
                IPsList.VirtualListSize = MyParams.LiqPayAllowedIP.Count
                IPsList.Refresh()
            End If

            IP3F.Dispose()
            IP3F = Nothing
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Private Sub ToolStripMenuItem6_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem6.Click
        ToolStripButton7_Click(Me, Nothing)
    End Sub

    Private Sub ToolStripButton8_Click(sender As Object, e As EventArgs) Handles ToolStripButton8.Click
        Try
            If IPsList.SelectedIndices.Count = 0 Then Exit Sub

            Dim IP3F As New IP3
            IP3F.NoFillIPRange = True
            Dim IPI As ListViewItem = IPsList.Items(IPsList.SelectedIndices(0))
            ' The dialog is prefilled with the first selected address, and on OK that same index
            ' is overwritten.
            IP3F.IpText.Text = MyParams.LiqPayAllowedIP(IPsList.SelectedIndices(0))
            If IP3F.ShowDialog() = Windows.Forms.DialogResult.OK Then

                MyParams.LiqPayAllowedIP(IPsList.SelectedIndices(0)) = IP3F.IpText.Text
            End If

            For i = MyParams.LiqPayAllowedIP.Count - 1 To 0 Step -1
                If MyParams.LiqPayAllowedIP(i).Length <= 6 Then
                    MyParams.LiqPayAllowedIP.RemoveAt(i)
                End If
            Next

            IPsList.VirtualListSize = MyParams.LiqPayAllowedIP.Count
            IPsList.Refresh()

            IP3F.Dispose()
            IP3F = Nothing
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try

    End Sub

    Private Sub ToolStripMenuItem8_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem8.Click
        ToolStripButton8_Click(Me, Nothing)
    End Sub

    Private Sub ToolStripButton9_Click(sender As Object, e As EventArgs) Handles ToolStripButton9.Click
        On Error Resume Next
        ' If nothing is selected, the array is created with bound -1 and is empty, so the loop
        ' does nothing after the prompt. IP changes only alter MyParams.LiqPayAllowedIP and queue
        ' no SQL.
        If MsgBox(Strings(247), MsgBoxStyle.OkCancel) = 1 Then

            Dim indexes(IPsList.SelectedIndices.Count - 1) As Integer
            IPsList.SelectedIndices.CopyTo(indexes, 0)

            IPsList.BeginUpdate()
            For i = indexes.Length - 1 To 0 Step -1
                MyParams.LiqPayAllowedIP.RemoveAt(indexes(i))
            Next
            IPsList.VirtualListSize = MyParams.LiqPayAllowedIP.Count
            IPsList.EndUpdate()

        End If
    End Sub

    Private Sub ToolStripMenuItem7_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem7.Click
        ToolStripButton9_Click(Me, Nothing)
    End Sub

    Private Sub IPsList_KeyDown(sender As Object, e As KeyEventArgs) Handles IPsList.KeyDown
        ' Return and Space edit, Delete removes, Insert adds a range, and Ctrl+A selects all,
        ' using the shared CtrlDown flag.
        Select Case e.KeyCode
            Case Keys.Return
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
                    Dim LVITEM_ As New LVITEM ' Create a new LVITEM Structure 
                    LVITEM_.stateMask = LVIS_Consts.LVIS_SELECTED
                    LVITEM_.state = LVIS_Consts.LVIS_SELECTED
                    SendMessageLVI(IPsList.Handle, LVM_SETITEMSTATE, -1, LVITEM_) ' Select All items in the ListView control.
                    IPsList.EndUpdate()
                End If

        End Select
    End Sub

    Private Sub IPsList_KeyUp(sender As Object, e As KeyEventArgs) Handles IPsList.KeyUp
        If e.KeyCode = Keys.ControlKey Then CtrlDown = False
    End Sub

    Private Sub IPsList_DoubleClick(sender As Object, e As EventArgs) Handles IPsList.DoubleClick
        ToolStripButton8_Click(Me, Nothing)
    End Sub

    ''' <summary>
    ''' A second Activated handler. It disables the whole form while Core.Locked is set and resizes
    ''' the IP list to its backing collection.
    ''' </summary>
    Private Sub CitypayUA_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        Me.Enabled = Not Core.Locked
        EnableDoubleBuffer(IPsList)
        IPsList.VirtualListSize = MyParams.LiqPayAllowedIP.Count
    End Sub

    Private Sub UseIPFilter_Click(sender As Object, e As EventArgs) Handles UseIPFilter.Click

        ' Click fires after Checked has toggled. Turning the filter on while the list is empty
        ' opens the add-range dialog at once.
        If UseIPFilter.Checked = True And IPsList.VirtualListSize = 0 Then
            ToolStripButton7_Click(Me, Nothing)
        End If

    End Sub

    Private Sub ToolStripMenuItem1_Click(sender As Object, e As EventArgs)
        ToolStripButton7_Click(Me, Nothing)
    End Sub


    Private Sub ToolStripMenuItem3_Click(sender As Object, e As EventArgs)
        ToolStripButton8_Click(Me, Nothing)
    End Sub

    Private Sub ToolStripMenuItem2_Click(sender As Object, e As EventArgs)
        ToolStripButton9_Click(Me, Nothing)
    End Sub

    Private Sub IPsContext_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles IPsContext.Opening
        Try
            ' Recomputes the same enabled states as IPsList_SelectedIndexChanged whenever the
            ' context menu opens.
            Dim vl As Boolean = IPsList.SelectedIndices.Count <> 0
            ToolStripButton8.Enabled = vl
            ToolStripButton9.Enabled = vl
            ToolStripMenuItem8.Enabled = vl
            ToolStripMenuItem7.Enabled = vl
        Catch ex As Exception

        End Try
    End Sub
End Class
End Namespace
