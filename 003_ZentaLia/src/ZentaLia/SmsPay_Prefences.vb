' Edits the SMS payment settings in a modal dialog that returns OK or Cancel. Rows of parameter,
' replacement and removal strings are held in the ParamsList, which backs SmsParamsList in virtual
' mode: the list draws each row from ParamsList by index, so every add, edit or delete changes
' ParamsList first and then resets VirtualListSize. Load fills ParamsList from the MyParams
' arrays, and each row's Tag keeps its index into those arrays. A separate button sends an AT
' command over a serial port to test the modem.
Namespace ZentaLia
Public Class SmsPay_Prefences
    ''' <summary>
    ''' Backing store for the virtual SmsParamsList; item i shown in the list is ParamsList(i).
    ''' </summary>
    Friend ParamsList As New List(Of ListViewItem)
    ''' <summary>
    ''' Set by KeyDown and cleared by KeyUp of the Control key, so KeyDown can recognise Ctrl+A.
    ''' </summary>
    Dim CtrlDown As Boolean
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
    Private Sub MailPay_Prefences_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' The form stays disabled while Locked is True and is re-checked on every activation.
        Me.Enabled = (Locked = False)
    End Sub
    ''' <summary>
    ''' Entries with an empty parameter string are skipped, so a row's list position can differ from
    ''' its array index. For example, parameters "a", "", "b" give two rows tagged 0 and 2, and
    ''' VirtualListSize becomes 2.
    ''' </summary>
    Private Sub MailPay_Prefences_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Dim Cnt As Integer = 0
            For I = 0 To MyParams.SmsPaymentParams.Count - 1
                ' A failure on one entry is logged and loading goes on with the next index.
                Try
                    If MyParams.SmsPaymentParams(I).Length > 0 Then
                        Dim lvi As New ListViewItem(MyParams.SmsPaymentParams(I))
                        lvi.Tag = I
                        lvi.SubItems.AddRange(New ListViewItem.ListViewSubItem() {New System.Windows.Forms.ListViewItem.ListViewSubItem(lvi, MyParams.SmsPaymentReplacedChars(I)), New System.Windows.Forms.ListViewItem.ListViewSubItem(lvi, MyParams.SmsPaymentRemovedChars(I))})
                        ParamsList.Add(lvi)
                        Cnt += 1
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False)
                End Try
            Next
            ' Cnt equals the number of rows added, which matches ParamsList.Count because the list
            ' starts empty.
            SmsParamsList.VirtualListSize = Cnt
            SmsParamsList.Refresh()
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub
    Private Sub OnlinePayComm_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles OnlinePayComm.KeyPress
        Core.CheckMyInt(sender, e)

    End Sub

    Private Sub OnlinePayComm_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OnlinePayComm.TextChanged
        InputCore.CheckInt(sender, True, -32000, 32000)
    End Sub

    Private Sub ToolStripMenuItem6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem6.Click
        ' The three dialog fields become the parameter, replacement and removal columns of a new
        ' row at the end.
        Dim F As New AddEmailParamStrings
        If F.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Dim lvi As New ListViewItem(F.ParamText.Text)
            lvi.SubItems.AddRange(New ListViewItem.ListViewSubItem() {New System.Windows.Forms.ListViewItem.ListViewSubItem(lvi, F.ReplaceText.Text), New System.Windows.Forms.ListViewItem.ListViewSubItem(lvi, F.RemoveText.Text)})
            Me.ParamsList.Add(lvi)
            SmsParamsList.VirtualListSize = ParamsList.Count
            SmsParamsList.Refresh()
        End If
        F.Dispose()
        F = Nothing
    End Sub

    Private Sub MailPay_Prefences_SystemColorsChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SystemColorsChanged

    End Sub

    Private Sub MailPay_Prefences_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' Runs after the form is shown, when the list's window handle exists.
        EnableDoubleBuffer(SmsParamsList)
    End Sub

    Private Sub ToolStripButton7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton7.Click
        ToolStripMenuItem6_Click(Me, Nothing)
    End Sub

    Private Sub ToolStripButton8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton8.Click
        ToolStripMenuItem8_Click(Me, Nothing)
    End Sub

    Private Sub ToolStripButton9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton9.Click
        ToolStripMenuItem7_Click(Me, Nothing)
    End Sub
    Private Sub ToolStripMenuItem8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem8.Click
        ' Only the first selected row is edited.
        If SmsParamsList.SelectedIndices.Count = 0 Then Exit Sub
        Dim Index As Integer = SmsParamsList.SelectedIndices(0)

        ' In virtual mode this item comes from RetrieveVirtualItem, which means from
        ' ParamsList(Index).
        Dim Item As ListViewItem = SmsParamsList.Items(Index)
        Dim F As New AddEmailParamStrings
        F.ParamText.Text = Item.SubItems(0).Text
        F.ReplaceText.Text = Item.SubItems(1).Text
        F.RemoveText.Text = Item.SubItems(2).Text
        If F.ShowDialog = Windows.Forms.DialogResult.OK Then
            Item = New ListViewItem(F.ParamText.Text)
            Item.SubItems.AddRange(New ListViewItem.ListViewSubItem() {New System.Windows.Forms.ListViewItem.ListViewSubItem(Item, F.ReplaceText.Text), New System.Windows.Forms.ListViewItem.ListViewSubItem(Item, F.RemoveText.Text)})
            ' The new row keeps the old row's Tag, so it still points at the same entry in the
            ' MyParams arrays.
            Item.Tag = ParamsList(Index).Tag
            ParamsList(Index) = Item
            SmsParamsList.VirtualListSize = ParamsList.Count
            SmsParamsList.Refresh()
        End If
        F.Dispose()
        F = Nothing
    End Sub
    Private Sub ToolStripMenuItem7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem7.Click
        If SmsParamsList.SelectedIndices.Count = 0 Then Exit Sub
        Try
            ' Nothing is removed unless the user answers OK.
            If MsgBox(Strings(193), MsgBoxStyle.OkCancel) <> MsgBoxResult.Ok Then Exit Sub
            Dim NumsRemoved(SmsParamsList.SelectedIndices.Count - 1) As Integer
            ' The indices are copied first because removing rows changes the live selection.
            SmsParamsList.SelectedIndices.CopyTo(NumsRemoved, 0)
            SmsParamsList.BeginUpdate()
            ' Walking the copy backwards means that, when the indices are ascending, each removal
            ' leaves the positions still waiting unchanged. For example, selecting rows 1 and 3
            ' removes 3 first, then 1.
            For I = NumsRemoved.Length - 1 To 0 Step -1
                Try
                    ' A failure to remove the stored row is ignored, and the list row is still
                    ' removed on the next line.
                    RemoveStoredRow(ParamsList, ParamsList(NumsRemoved(I)), MyParams.SmsPaymentParams, MyParams.SmsPaymentReplacedChars, MyParams.SmsPaymentRemovedChars)
                Catch ex As Exception
                End Try
                ParamsList.RemoveAt(NumsRemoved(I))
            Next
            SmsParamsList.VirtualListSize = ParamsList.Count
            SmsParamsList.EndUpdate()
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub
    Private Sub EmailParamsList_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SmsParamsList.SelectedIndexChanged
        ToolStripButton8.Enabled = (SmsParamsList.SelectedIndices.Count > 0)
        ToolStripButton9.Enabled = (SmsParamsList.SelectedIndices.Count > 0)
    End Sub

    Private Sub EmailParamsList_RetrieveVirtualItem(ByVal sender As Object, ByVal e As System.Windows.Forms.RetrieveVirtualItemEventArgs) Handles SmsParamsList.RetrieveVirtualItem
        Try
            ' An index outside ParamsList throws, and the catch then supplies the item from
            ' Core.RetGoodItem, so e.Item is always assigned.
            e.Item = ParamsList(e.ItemIndex)
        Catch ex As Exception
            e.Item = Core.RetGoodItem(sender)
        End Try
    End Sub

    Private Sub EmailParamsList_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SmsParamsList.DoubleClick
        ToolStripMenuItem8_Click(Me, Nothing)
    End Sub

    Private Sub EmailParamsList_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles SmsParamsList.KeyDown
        ' Enter edits the selection, Ctrl+A selects all rows and Delete removes the selection.
        If e.KeyCode = Keys.Enter Then
            ToolStripMenuItem8_Click(Me, Nothing)
        ElseIf e.KeyCode = Keys.ControlKey Then
            CtrlDown = True
        ElseIf e.KeyCode = Keys.A Then
            If CtrlDown Then
                SmsParamsList.BeginUpdate()
                Dim LVI As New LVITEM
                LVI.stateMask = LVIS_SELECTED
                LVI.state = LVIS_SELECTED
                ' In the Win32 list-view API, an item index of -1 applies the state to every item,
                ' so this selects all rows at once.
                SendMessageLVI(SmsParamsList.Handle, LVM_SETITEMSTATE, -1, LVI)
                SmsParamsList.EndUpdate()
            End If
        ElseIf e.KeyCode = Keys.Delete Then
            ToolStripMenuItem7_Click(Me, Nothing)
        End If
    End Sub

    Private Sub EmailParamsList_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles SmsParamsList.KeyUp
        If e.KeyCode = Keys.ControlKey Then CtrlDown = False
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Dim Port As System.IO.Ports.SerialPort = Nothing
        Try
            Cursor = Cursors.WaitCursor
            Application.DoEvents()
            ' Opens the port named in the PORT box at 9600 baud, 8 data bits, no parity and one
            ' stop bit, with RTS handshaking.
            Port = New System.IO.Ports.SerialPort
            With Port
                .PortName = Me.PORT.Text
                .BaudRate = 9600
                .Parity = IO.Ports.Parity.None
                .StopBits = IO.Ports.StopBits.One
                .DataBits = 8
                .Handshake = IO.Ports.Handshake.RequestToSend
                .DtrEnable = True
                .RtsEnable = True
                .NewLine = Environment.NewLine
            End With
            Port.Open()

            With Port
                If .IsOpen Then
                    .WriteTimeout = 2000
                    .ReadTimeout = 2000

                    .Write("AT" & vbCrLf)
                    ' The pause gives the modem time to reply before one single read takes
                    ' whatever has arrived.
                    System.Threading.Thread.Sleep(333)

                    Dim rez(65536) As Byte
                    .BaseStream.Flush()
                    ' The read takes at most 65536 bytes. If nothing arrives within the 2000 ms
                    ' ReadTimeout, it throws, and the catch below logs the error and shows it.
                    Dim bc As Integer = .BaseStream.Read(rez, 0, rez.Length - 1)
                    ' Trims the buffer to the bytes actually read before it is converted to text.
                    ReDim Preserve rez(bc - 1)

                    Dim RetString As String = GetStringFromByteArray(rez, True)
                    If IsNothing(RetString) Then RetString = ""
                    ' A reply of five characters or fewer shows no message. A longer reply that
                    ' contains a line break followed by OK, in any case, shows the success string;
                    ' any other reply is shown raw.
                    If RetString.Length > 5 Then
                        If RetString.ToUpper.Contains(vbCrLf & "OK") Then
                            MsgBox(Strings(286), MsgBoxStyle.Information)
                        Else
                            MsgBox(RetString, MsgBoxStyle.Information)
                        End If
                    End If
                    .Close()
                Else
                    MsgBox("Can`t open port!", MsgBoxStyle.Exclamation)
                End If
            End With
        Catch ex As Exception
            If Port IsNot Nothing Then Port.Dispose()
            ErrorToLog(ex, "", False, False)
            MsgBox(ex.Message, MsgBoxStyle.Exclamation)
        End Try

        ' The catch does not rethrow, so the cursor is restored on both the success and the error
        ' path.
        Cursor = Cursors.Default
    End Sub

    Private Sub TextBox1_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SmsPaymentReadInterval.TextChanged
        ' SmsPaymentReadInterval and PinCode filter keys with CheckMyInt2, while OnlinePayComm and
        ' SmsPaymentLimit use CheckMyInt. All three CheckInt calls use the range -32000 to 32000.
        InputCore.CheckInt(sender, True, -32000, 32000)
    End Sub

    Private Sub TextBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles SmsPaymentReadInterval.KeyPress
        Core.CheckMyInt2(sender, e)
    End Sub

    Private Sub EmailPaymentLimit_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles SmsPaymentLimit.KeyPress
        Core.CheckMyInt(sender, e)
    End Sub

    Private Sub EmailPaymentLimit_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SmsPaymentLimit.TextChanged
        InputCore.CheckInt(sender, False, -32000, 32000)
    End Sub

    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        Try
            Dim F As New EmailPayLog
            ' SMS_Log is set before ShowDialog so the log form has it when it opens.
            F.SMS_Log = True
            F.ShowDialog()
            F.Dispose()
            F = Nothing
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Private Sub PinCode_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles PinCode.KeyPress
        Core.CheckMyInt2(sender, e)
    End Sub

    Private Sub PinCode_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles PinCode.TextChanged

    End Sub

    Public Sub New()
        ' This runs before InitializeComponent, so the form's controls do not exist yet at this
        ' call.
        SLC.ReadTranslation(Me)
        ' Этот вызов является обязательным для конструктора форм.
        InitializeComponent()

        ' Добавьте все инициализирующие действия после вызова InitializeComponent().
    End Sub
End Class
End Namespace
