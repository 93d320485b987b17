' Provides a dialog for email-payment settings: a POP3 server, port and SSL choice with provider
' presets, a connection test, numeric fields, and a list of parameter strings, each with replaced
' and removed characters. The list is a virtual ListView backed by ParamsList. Load fills
' ParamsList from the parallel MyParams.EmailPaymentParams, EmailPaymentReplacedChars and
' EmailPaymentRemovedChars arrays, and RetrieveVirtualItem serves rows from it. Add, edit and
' delete change ParamsList and then reset VirtualListSize so the view matches. Shown picks the
' preset matching the current server, and the NoChangePreset flag stops that choice from prompting
' the user.
Namespace ZentaLia
Public Class MailPay_Prefences
    ''' <summary>
    ''' Holds one row per parameter with the parameter, replaced-chars and removed-chars columns.
    ''' Being Friend, it can be read from outside the form within the assembly.
    ''' </summary>
    Friend ParamsList As New List(Of ListViewItem)
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        DialogResult = System.Windows.Forms.DialogResult.OK
        Close()
    End Sub
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        DialogResult = System.Windows.Forms.DialogResult.Cancel
        Close()
    End Sub

    Private Sub MailPay_Prefences_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' The form is disabled on every activation while Locked is true, not only on the first
        ' one.
        Me.Enabled = Not Locked
    End Sub
    Private Sub MailPay_Prefences_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            Dim i, j As Integer
            Dim lvitem As ListViewItem
            i = 0
            ' Entries with an empty parameter are skipped, so Tag keeps the source array index
            ' while the list position may differ. For example, params "a", "", "b" give two rows
            ' tagged 0 and 2.
            For j = 0 To MyParams.EmailPaymentParams.Count - 1
                Try
                    If MyParams.EmailPaymentParams(j).Length > 0 Then
                        lvitem = New ListViewItem(MyParams.EmailPaymentParams(j))
                        lvitem.Tag = j
                        lvitem.SubItems.AddRange(New ListViewItem.ListViewSubItem() {New ListViewItem.ListViewSubItem(lvitem, MyParams.EmailPaymentReplacedChars(j)), New ListViewItem.ListViewSubItem(lvitem, MyParams.EmailPaymentRemovedChars(j))})
                        ParamsList.Add(lvitem)
                        i += 1
                    End If
                Catch ex As Exception
                    ' A row that throws is logged and skipped without incrementing i, so the
                    ' virtual size still matches the rows actually added.
                    ErrorToLog(ex, "", False, False)
                End Try
            Next
            ' i equals the number of rows added here, which is the virtual size only while
            ' ParamsList started empty.
            EmailParamsList.VirtualListSize = i
            EmailParamsList.Refresh()
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub
    Private Sub OnlinePayComm_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles OnlinePayComm.KeyPress
        CheckMyInt(sender, e)
    End Sub
    Private Sub OnlinePayComm_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OnlinePayComm.TextChanged
        CheckInt(sender, True, -32000, 32000)
    End Sub
    Private Sub ToolStripMenuItem6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem6.Click
        Dim ParamForm As New AddEmailParamStrings
        If ParamForm.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            ' Rows added here get no Tag, unlike loaded rows whose Tag holds their index in the
            ' MyParams arrays.
            Dim lvitem As New ListViewItem(ParamForm.ParamText.Text)
            lvitem.SubItems.AddRange(New ListViewItem.ListViewSubItem() {New ListViewItem.ListViewSubItem(lvitem, ParamForm.ReplaceText.Text), New ListViewItem.ListViewSubItem(lvitem, ParamForm.RemoveText.Text)})
            ParamsList.Add(lvitem)
            EmailParamsList.VirtualListSize = ParamsList.Count
            EmailParamsList.Refresh()
        End If
        ParamForm.Dispose()
        ParamForm = Nothing
    End Sub

    Private Sub MailPay_Prefences_SystemColorsChanged(sender As Object, e As EventArgs) Handles Me.SystemColorsChanged

    End Sub
    Private Sub MailPay_Prefences_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        EnableDoubleBuffer(EmailParamsList)
        ' Setting SelectedIndex below raises ComboBox1_SelectedIndexChanged, which sees this flag,
        ' clears it and exits, so the preset prompt is not shown. The reset afterward covers the
        ' case where no server matched.
        NoChangePreset = True
        ' The match is a case-insensitive substring test, so a host such as pop3.mail.ru selects
        ' preset 1.
        If EmailPaymentPOP3_Srv.Text.ToUpper.Contains("MAIL.RU") Then
            ComboBox1.SelectedIndex = 1
        ElseIf EmailPaymentPOP3_Srv.Text.ToUpper.Contains("YANDEX.RU") Then
            ComboBox1.SelectedIndex = 2
        ElseIf EmailPaymentPOP3_Srv.Text.ToUpper.Contains("GMAIL.COM") Then
            ComboBox1.SelectedIndex = 3
        End If
        NoChangePreset = False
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
        Dim i As Integer
        If EmailParamsList.SelectedIndices.Count = 0 Then Exit Sub
        i = EmailParamsList.SelectedIndices(0)
        ' In virtual mode this item comes from RetrieveVirtualItem, that is ParamsList(i), so its
        ' subitems hold the current values.
        Dim lvitem As ListViewItem = EmailParamsList.Items(i)
        Dim ParamForm As New AddEmailParamStrings
        ParamForm.ParamText.Text = lvitem.SubItems(0).Text
        ParamForm.ReplaceText.Text = lvitem.SubItems(1).Text
        ParamForm.RemoveText.Text = lvitem.SubItems(2).Text
        If ParamForm.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            ' A new item replaces the old one at the same index and copies its Tag, which keeps
            ' the link to the source array position.
            lvitem = New ListViewItem(ParamForm.ParamText.Text)
            lvitem.SubItems.AddRange(New ListViewItem.ListViewSubItem() {New ListViewItem.ListViewSubItem(lvitem, ParamForm.ReplaceText.Text), New ListViewItem.ListViewSubItem(lvitem, ParamForm.RemoveText.Text)})
            lvitem.Tag = ParamsList(i).Tag
            ParamsList(i) = lvitem
            EmailParamsList.VirtualListSize = ParamsList.Count
            EmailParamsList.Refresh()
        End If
        ParamForm.Dispose()
        ParamForm = Nothing
    End Sub
    Private Sub ToolStripMenuItem7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem7.Click
        If EmailParamsList.SelectedIndices.Count = 0 Then Exit Sub
        Try
            If MsgBox(Core.Strings(193), MsgBoxStyle.OkCancel) = MsgBoxResult.Ok Then
                Dim ItemIndex(EmailParamsList.SelectedIndices.Count - 1) As Integer
                EmailParamsList.SelectedIndices.CopyTo(ItemIndex, 0)
                EmailParamsList.BeginUpdate()
                ' Indices are removed from last to first, so removing one does not shift the ones
                ' still to come. With 2 and 5 selected in ascending order, removing 5 first leaves
                ' index 2 on the same row.
                For i As Integer = ItemIndex.Length - 1 To 0 Step -1
                    Try
                        ' A failure while removing the stored copy is ignored, and the row is
                        ' still dropped from ParamsList on the next line.
                        RemoveStoredRow(ParamsList, ParamsList(ItemIndex(i)), MyParams.EmailPaymentParams, MyParams.EmailPaymentReplacedChars, MyParams.EmailPaymentRemovedChars)
                    Catch ex As Exception
                    End Try
                    ParamsList.RemoveAt(ItemIndex(i))
                Next
                EmailParamsList.VirtualListSize = ParamsList.Count
                EmailParamsList.EndUpdate()
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Private Sub EmailParamsList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles EmailParamsList.SelectedIndexChanged
        ' Edit and delete are available only while at least one row is selected.
        ToolStripButton8.Enabled = (EmailParamsList.SelectedIndices.Count > 0)
        ToolStripButton9.Enabled = (EmailParamsList.SelectedIndices.Count > 0)
    End Sub

    Private Sub EmailParamsList_RetrieveVirtualItem(ByVal sender As Object, ByVal e As System.Windows.Forms.RetrieveVirtualItemEventArgs) Handles EmailParamsList.RetrieveVirtualItem
        Try
            e.Item = ParamsList(e.ItemIndex)
        Catch ex As Exception
            ' An index outside ParamsList throws, and the row then comes from RetGoodItem instead.
            e.Item = RetGoodItem(CType(sender, ListView))
        End Try
    End Sub

    Private Sub EmailParamsList_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles EmailParamsList.DoubleClick
        ToolStripMenuItem8_Click(Me, Nothing)
    End Sub
    ''' <summary>
    ''' Set on Ctrl key-down and cleared on key-up, this lets the A key tell Ctrl+A apart from a
    ''' plain A.
    ''' </summary>
    Dim CtrlDown As Boolean
    Private Sub EmailParamsList_KeyDown(sender As Object, e As KeyEventArgs) Handles EmailParamsList.KeyDown
        If e.KeyCode = Windows.Forms.Keys.Enter Then
            ToolStripMenuItem8_Click(Me, Nothing)
        ElseIf e.KeyCode = Keys.ControlKey Then
            CtrlDown = True
        ElseIf e.KeyCode = Keys.A Then
            If CtrlDown Then
                EmailParamsList.BeginUpdate()
                Dim itemState As New LVITEM
                itemState.stateMask = 2
                itemState.state = 2
                ' With Ctrl held, A sends this native message to the list handle with index -1 and
                ' the state and mask set to 2.
                SendMessageLVI(EmailParamsList.Handle, 4139, -1, itemState)
                EmailParamsList.EndUpdate()
            End If
        ElseIf e.KeyCode = Keys.Delete Then
            ToolStripMenuItem7_Click(Me, Nothing)
        End If
    End Sub
    Private Sub EmailParamsList_KeyUp(sender As Object, e As KeyEventArgs) Handles EmailParamsList.KeyUp
        If e.KeyCode = Keys.ControlKey Then CtrlDown = False
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        Dim EmailPaymentPOP3_Login_ As String = EmailPaymentPOP3_Login.Text
        Dim EmailPaymentPOP3_Pass_ As String = EmailPaymentPOP3_Pass.Text
        ' The port falls back to 995 when the text is not numeric.
        Dim EmailPaymentPOP3_Port_ As Integer = 995
        If IsNumeric(EmailPaymentPOP3_Port.Text) Then EmailPaymentPOP3_Port_ = CInt(EmailPaymentPOP3_Port.Text)
        Dim EmailPaymentPOP3_Srv_ As String = EmailPaymentPOP3_Srv.Text
        Dim EmailPaymentPOP3_SSL_ As Boolean = EmailPaymentPOP3_SSL.Checked
        Try
            ' The Using block disposes the client whether the test succeeds or throws.
            Using client As New OpenPop.Pop3.Pop3Client()
            client.Connect(EmailPaymentPOP3_Srv_, EmailPaymentPOP3_Port_, EmailPaymentPOP3_SSL_)
            ' Connect or Authenticate failures throw and reach the Catch, so the Connected check
            ' only sees connections that got through login.
            client.Authenticate(EmailPaymentPOP3_Login_, EmailPaymentPOP3_Pass_)
            If client.Connected Then
                MsgBox(Core.Strings(286), MsgBoxStyle.Information)
            Else
                MsgBox(Core.Strings(611), MsgBoxStyle.Exclamation)
            End If
            End Using
        Catch ex As Exception
            Dim t As String = ""
            ' For yandex.ru or ya.ru hosts, Russian instructions for enabling POP3 access in the
            ' mailbox settings are added after the exception text.
            If EmailPaymentPOP3_Srv_.ToLower.Contains("yandex.ru") Or EmailPaymentPOP3_Srv_.ToLower.Contains("ya.ru") Then
                'YANDEX
                t = ControlChars.NewLine & ControlChars.NewLine & "Для Yandex почты необходимо разрешить соединение по POP3:" & ControlChars.NewLine & _
                "Зайдите в почту яндекса под логином/паролем." & ControlChars.NewLine & "Почта → Настройка → Почтовые программы" & ControlChars.NewLine & _
                "Установите галочку: 'С сервера pop.yandex.ru по протоколу POP3'"
            End If
            MsgBox(ex.Message & t, MsgBoxStyle.Exclamation)
        End Try

    End Sub

    Private Sub EmailPaymentPOP3_Port_TextChanged(sender As Object, e As EventArgs) Handles EmailPaymentPOP3_Port.TextChanged
        CheckInt(sender, False, 65550, 1)
    End Sub

    Private Sub EmailPaymentPOP3_Port_KeyPress(sender As Object, e As KeyPressEventArgs) Handles EmailPaymentPOP3_Port.KeyPress
        CheckMyInt2(sender, e)
    End Sub
    Dim NoChangePreset As Boolean = False
    Private Sub ComboBox1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBox1.SelectedIndexChanged
        ' This single-shot guard consumes the flag on the first change it sees, so only one
        ' programmatic index change is passed over.
        If NoChangePreset Then NoChangePreset = False : Exit Sub
        If ComboBox1.SelectedIndex > 0 Then
            ' Index 0 means no preset. Any other index asks for confirmation before the server,
            ' port 995 and SSL are overwritten.
            If MsgBox(Core.Strings(965), MsgBoxStyle.OkCancel) = MsgBoxResult.Ok Then
                Select Case ComboBox1.SelectedIndex
                    Case 1
                        EmailPaymentPOP3_Srv.Text = "pop3.mail.ru"
                        EmailPaymentPOP3_Port.Text = 995
                        EmailPaymentPOP3_SSL.Checked = True
                    Case 2
                        EmailPaymentPOP3_Srv.Text = "pop3.yandex.ru"
                        EmailPaymentPOP3_Port.Text = 995
                        EmailPaymentPOP3_SSL.Checked = True
                    Case 3
                        EmailPaymentPOP3_Srv.Text = "pop.gmail.com"
                        EmailPaymentPOP3_Port.Text = 995
                        EmailPaymentPOP3_SSL.Checked = True
                End Select
            Else
                ' On cancel, resetting to 0 re-enters this handler. Index 0 skips the prompt and
                ' re-enables the panel there.
                ComboBox1.SelectedIndex = 0
            End If
        End If
        ' The manual server fields stay editable only while no preset is chosen.
        PresetPanel.Enabled = (ComboBox1.SelectedIndex = 0)
    End Sub

    Private Sub ComboBox1_TextChanged(sender As Object, e As EventArgs) Handles ComboBox1.TextChanged
        ' This keeps the panel state in step when the combo text changes without a
        ' SelectedIndexChanged event.
        PresetPanel.Enabled = (ComboBox1.SelectedIndex = 0)
    End Sub

    Private Sub TextBox1_TextChanged(sender As Object, e As EventArgs) Handles EmailPaymentReadInterval.TextChanged
        CheckInt(sender, True, -32000, 32000)
    End Sub

    Private Sub TextBox1_KeyPress(sender As Object, e As KeyPressEventArgs) Handles EmailPaymentReadInterval.KeyPress
        CheckMyInt2(sender, e)
    End Sub

    Private Sub EmailPaymentLimit_KeyPress(sender As Object, e As KeyPressEventArgs) Handles EmailPaymentLimit.KeyPress
        CheckMyInt(sender, e)
    End Sub

    Private Sub EmailPaymentLimit_TextChanged(sender As Object, e As EventArgs) Handles EmailPaymentLimit.TextChanged
        CheckInt(sender, False, -32000, 32000)
    End Sub

    Private Sub Button5_Click(sender As System.Object, e As System.EventArgs) Handles Button5.Click
        Try
            Dim LogForm As New EmailPayLog
            ' The log window is modal, and it is disposed once it closes. Any exception is logged
            ' instead of shown.
            LogForm.ShowDialog()
            LogForm.Dispose()
            LogForm = Nothing
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub
End Class
End Namespace
