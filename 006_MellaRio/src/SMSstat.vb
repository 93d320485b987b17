Imports System.Threading

' The log of the messages sent to the clients: SMS and Telegram messages (table sms), e-mails
' (mails) and agent messages (agent_msgs), for a period, with a search, resend and delete. One
' copy for both consoles (003_ZentaLia links this file); each reads the database itself.
Partial Class SMSstat

    ''' <summary>
    ''' The rows of the period: (0) id, (1) time, (2) client, (3) telephone or address, (4) text,
    ''' (5) the sender's answer, (6) the client's short GUID, (7) the SMS provider type (0 for an
    ''' SMS, a messenger otherwise; the RTF text of an agent message).
    ''' </summary>
    Private SMSRows, MailRows, AgentRows As New List(Of Object())
    ''' <summary>
    ''' The rows each list shows (the period's rows the search lets through), by list.
    ''' </summary>
    Private ReadOnly ListRows As New Dictionary(Of ListView, List(Of Object()))
    Private SQLObj As SQL
    Private CtrlDown As Boolean
    ''' <summary>
    ''' Read by the text export (ExportToTXT) to stop it.
    ''' </summary>
    Public BreakCreation As Boolean

#Region "Reading"
    Private Sub SMSstat_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        KeepResourceWidth(SearchText, GetType(SMSstat))
        SearchText_LostFocus(SearchText, Nothing)
        ToolStripButton3_Click(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Reads the messages of the period (DataText1 to DataText2; without dates the last month
    ''' and this one) from the three tables, newest first.
    ''' </summary>
    Private Sub ToolStripButton3_Click(sender As Object, e As EventArgs) Handles ToolStripButton3.Click
        Try
            Cursor = Cursors.WaitCursor
            ToolStripButton3.Enabled = False
            Application.DoEvents()
            If IsNothing(SQLObj) OrElse Not SQLObj.isConnected Then
                SQLObj = GetNewSQLConnection(False, MyProgress)
                If IsNothing(SQLObj) OrElse Not SQLObj.isConnected Then
                    MsgBox(Strings(770), MsgBoxStyle.Exclamation)
                    Exit Try
                End If
            End If
            Dim Time1 As Date = Today.AddDays(-Today.Day + 1).AddMonths(-1)
            Dim Time2 As Date = Today.AddDays(-Today.Day + 1).AddMonths(1)
            If IsDate(DataText1.Text) Then Time1 = CDate(DataText1.Text)
            If IsDate(DataText2.Text) Then Time2 = CDate(DataText2.Text)
            If Time1 > Time2 Then Dim T As Date = Time1 : Time1 = Time2 : Time2 = T
            SMSRows = ReadRows("SELECT `id`, `smstime`, `user_name`, `tel`, `smstext`, `srvret`, `user_guid`, `provider_type` FROM `sms` WHERE `smstime` >= @p0 AND `smstime` < @p1 ORDER BY `smstime` DESC, `id` DESC", Time1, Time2)
            MailRows = ReadRows("SELECT `id`, `mailtime`, `user_name`, `email`, `mailtext`, `srvret`, `user_guid`, 0 FROM `mails` WHERE `mailtime` >= @p0 AND `mailtime` < @p1 ORDER BY `mailtime` DESC, `id` DESC", Time1, Time2)
            AgentRows = ReadRows("SELECT `msg_guid`, `action_time`, `user_name`, '', `short_msg`, '', `user_guid`, `msg` FROM `agent_msgs` WHERE `action_time` >= @p0 AND `action_time` < @p1 ORDER BY `action_time` DESC", Time1, Time2)
            FillLists()
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
        Cursor = Cursors.Default
        ToolStripButton3.Enabled = True
    End Sub

    ''' <summary>
    ''' The rows of a query for the period, an empty value (NULL) as "" (as 0 for the client).
    ''' </summary>
    Private Function ReadRows(Query As String, Time1 As Date, Time2 As Date) As List(Of Object())
        Dim Rows As List(Of Object()) = If(SQLObj.ReadSQLQueryParams(Query, False, Time1, Time2), New List(Of Object()))
        For Each R In Rows
            For i = 0 To R.Length - 1
                If IsDBNull(R(i)) Then R(i) = If(i = 6, CObj(0L), "")
            Next
        Next
        Return Rows
    End Function

    ''' <summary>
    ''' Gives each list the rows of its kind that hold the search text (in the client, the
    ''' address or the text).
    ''' </summary>
    Private Sub FillLists()
        Dim Search As String = If(SearchText.ForeColor = Color.Black, SearchText.Text.Trim.ToUpper, "")
        Dim Found As Func(Of Object(), Boolean) = Function(R) Search.Length = 0 OrElse (CStr(R(2)) & " " & CStr(R(3)) & " " & CStr(R(4))).ToUpper.Contains(Search)
        ListRows(SMSlist) = SMSRows.FindAll(Function(R) CInt(R(7)) = 0 And Found(R))
        ListRows(TgList) = SMSRows.FindAll(Function(R) CInt(R(7)) <> 0 And Found(R))
        ListRows(EmailList) = MailRows.FindAll(Function(R) Found(R))
        ListRows(AgentList) = AgentRows.FindAll(Function(R) Found(R))
        For Each L In ListRows.Keys
            L.SelectedIndices.Clear()
            L.VirtualListSize = ListRows(L).Count
            L.Refresh()
        Next
        MyProgress.Text = CStr(ListRows(CurrentList).Count)
    End Sub

    ''' <summary>
    ''' The list of the tab shown (the push messages have no table: the SMS list then).
    ''' </summary>
    Private Function CurrentList() As ListView
        Dim L As ListView = TabControl1.SelectedTab.Controls.OfType(Of ListView).FirstOrDefault
        Return If(Not IsNothing(L) AndAlso ListRows.ContainsKey(L), L, SMSlist)
    End Function

    ''' <summary>
    ''' The selected rows of the list shown.
    ''' </summary>
    Private Function SelectedRows() As List(Of Object())
        Dim L As ListView = CurrentList()
        Return L.SelectedIndices.Cast(Of Integer).Select(Function(I) ListRows(L)(I)).ToList
    End Function

    ''' <summary>
    ''' A row: time, client, telephone or address (SMS and e-mail), text, answer (not for agent
    ''' messages); the client's short GUID in Tag.
    ''' </summary>
    Private Sub SMSlist_RetrieveVirtualItem(sender As Object, e As RetrieveVirtualItemEventArgs) Handles SMSlist.RetrieveVirtualItem, EmailList.RetrieveVirtualItem, AgentList.RetrieveVirtualItem, TgList.RetrieveVirtualItem
        Try
            Dim R As Object() = ListRows(sender)(e.ItemIndex)
            Dim Cells As New List(Of String) From {CStr(R(1)), CStr(R(2))}
            If sender Is SMSlist Or sender Is EmailList Then Cells.Add(CStr(R(3)))
            Cells.Add(CStr(R(4)).Replace(vbCrLf, " "))
            If Not sender Is AgentList Then Cells.Add(CStr(R(5)))
            e.Item = New ListViewItem(Cells.ToArray) With {.Tag = R(6), .ToolTipText = CStr(R(4))}
        Catch ex As Exception
            e.Item = RetGoodItem(sender)
        End Try
    End Sub

    Private Sub TabControl1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles TabControl1.SelectedIndexChanged
        If ListRows.Count > 0 Then MyProgress.Text = CStr(ListRows(CurrentList).Count)
    End Sub

    Private Sub TabControl1_KeyDown(sender As Object, e As KeyEventArgs) Handles TabControl1.KeyDown
        If e.KeyCode = Keys.F5 Then ToolStripButton3_Click(Me, Nothing)
    End Sub
#End Region

#Region "Period"
    Private Sub ToolStripButton1_Click(sender As Object, e As EventArgs) Handles ToolStripButton1.Click
        PickDate(DataText1)
    End Sub

    Private Sub ToolStripButton2_Click(sender As Object, e As EventArgs) Handles ToolStripButton2.Click
        PickDate(DataText2)
    End Sub

    ''' <summary>
    ''' The calendar, at the box's date (today without one); the list is read again.
    ''' </summary>
    Private Sub PickDate(Box As ToolStripTextBox)
        Try
            CelendarForm.MonthCalendar1.SetDate(If(IsDate(Box.Text), CDate(Box.Text), Today))
            If CelendarForm.ShowDialog() = DialogResult.OK Then Box.Text = CelendarForm.MonthCalendar1.SelectionRange.Start
            ToolStripButton3_Click(Me, Nothing)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the period and reads the list.
    ''' </summary>
    Private Sub SetPeriod(Time1 As Date, Time2 As Date)
        DataText1.Text = Time1.ToString("dd.MM.yyyy HH:mm")
        DataText2.Text = Time2.ToString("dd.MM.yyyy HH:mm")
        ToolStripButton3_Click(Me, Nothing)
    End Sub

    Private Sub ЗаЧасToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ЗаЧасToolStripMenuItem.Click
        SetPeriod(Today.AddHours(Now.Hour), Today.AddHours(Now.Hour + 1))
    End Sub

    Private Sub ЗаСуткиToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ЗаСуткиToolStripMenuItem.Click
        SetPeriod(Today, Today.AddDays(1))
    End Sub

    Private Sub ЗаМесяцToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ЗаМесяцToolStripMenuItem.Click
        SetPeriod(Today.AddDays(-Today.Day + 1), Today.AddDays(-Today.Day + 1).AddMonths(1))
    End Sub

    Private Sub ЗаГодToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ЗаГодToolStripMenuItem.Click
        SetPeriod(New Date(Today.Year, 1, 1), New Date(Today.Year + 1, 1, 1))
    End Sub

    Private Sub ЗаПрошлыйГодToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ЗаПрошлыйГодToolStripMenuItem.Click
        SetPeriod(New Date(Today.Year - 1, 1, 1), New Date(Today.Year, 1, 1))
    End Sub

    Private Sub ЗаВсёВремяToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ЗаВсёВремяToolStripMenuItem.Click
        SetPeriod(New Date(2010, 1, 1), New Date(Today.Year + 2, 1, 1))
    End Sub

    Private Sub DataText1_Click(sender As Object, e As EventArgs) Handles DataText1.Click, DataText2.Click
    End Sub

    ''' <summary>
    ''' Enter in a date box reads the list for the dates typed.
    ''' </summary>
    Private Sub DataText1_KeyDown(sender As Object, e As KeyEventArgs) Handles DataText1.KeyDown, DataText2.KeyDown
        If e.KeyCode = Keys.Enter Then ToolStripButton3_Click(Me, Nothing)
    End Sub

    Private Sub DataText1_KeyPress(sender As Object, e As KeyPressEventArgs) Handles DataText1.KeyPress, DataText2.KeyPress
        CheckMyDate(sender, e)
    End Sub
#End Region

#Region "Search"
    Private Sub SearchText_Click(sender As Object, e As EventArgs) Handles SearchText.Click
    End Sub

    Private Sub SearchText_GotFocus(sender As Object, e As EventArgs) Handles SearchText.GotFocus
        If SearchText.ForeColor <> Color.Black Then
            SearchText.Text = ""
            SearchText.ForeColor = Color.Black
        End If
    End Sub

    ''' <summary>
    ''' An empty search shows the hint in grey.
    ''' </summary>
    Private Sub SearchText_LostFocus(sender As Object, e As EventArgs) Handles SearchText.LostFocus
        If SearchText.Text = "" Then
            SearchText.ForeColor = Color.FromKnownColor(KnownColor.ControlDarkDark)
            SearchText.Text = Strings(127)
        End If
    End Sub

    ''' <summary>
    ''' Escape clears the search, Enter and Down go to the list.
    ''' </summary>
    Private Sub SearchText_KeyDown(sender As Object, e As KeyEventArgs) Handles SearchText.KeyDown
        If e.KeyCode = Keys.Escape Then
            SearchText.Text = ""
        ElseIf e.KeyCode = Keys.Enter Or e.KeyCode = Keys.Down Then
            CurrentList.Focus()
        End If
    End Sub

    Private Sub SearchText_TextChanged(sender As Object, e As EventArgs) Handles SearchText.TextChanged
        If ListRows.Count > 0 Then FillLists()
    End Sub

    Private Sub SearchText_MouseMove(sender As Object, e As MouseEventArgs) Handles SearchText.MouseMove
        ClearFilter2.Visible = True
        ClearFilter2.BringToFront()
    End Sub

    Private Sub ClearFilter2_Click(sender As Object, e As EventArgs) Handles ClearFilter2.Click
        SearchText.Text = ""
        SearchText_LostFocus(SearchText, Nothing)
        FillLists()
    End Sub
#End Region

#Region "The lists"
    Private Sub SMSlist_MouseMove(sender As Object, e As MouseEventArgs) Handles SMSlist.MouseMove, EmailList.MouseMove, AgentList.MouseMove
        ClearFilter2.Visible = False
    End Sub

    Private Sub SMSlist_SelectedIndexChanged(sender As Object, e As EventArgs) Handles SMSlist.SelectedIndexChanged, EmailList.SelectedIndexChanged, AgentList.SelectedIndexChanged
    End Sub

    ''' <summary>
    ''' F5 reads the list again; Delete deletes the selected records.
    ''' </summary>
    Private Sub SMSlist_KeyDown(sender As Object, e As KeyEventArgs) Handles SMSlist.KeyDown, EmailList.KeyDown, AgentList.KeyDown
        If e.KeyCode = Keys.F5 Then ToolStripButton3_Click(Me, Nothing)
        If e.KeyCode = Keys.Delete Then УдалитьЗаписиToolStripMenuItem_Click(Me, Nothing)
        If e.KeyCode = Keys.ControlKey Then CtrlDown = True
    End Sub

    ''' <summary>
    ''' Ctrl+A selects every row of the list.
    ''' </summary>
    Private Sub SMSlist_KeyUp(sender As Object, e As KeyEventArgs) Handles SMSlist.KeyUp, EmailList.KeyUp, AgentList.KeyUp
        If e.KeyCode = Keys.ControlKey Then CtrlDown = False
        If e.KeyCode = Keys.A And CtrlDown Then
            Dim L As ListView = sender
            For i = 0 To L.VirtualListSize - 1
                L.SelectedIndices.Add(i)
            Next
        End If
    End Sub

    ''' <summary>
    ''' The items that work on rows need a selection.
    ''' </summary>
    Private Sub ContextMenuStrip1_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles ContextMenuStrip1.Opening
        Dim Any As Boolean = CurrentList.SelectedIndices.Count > 0
        For Each Item In {КопироватьToolStripMenuItem, ЭкспортВТекстовыйФайлToolStripMenuItem, ЭкпортВExcelToolStripMenuItem, ОтправитьПовторноToolStripMenuItem, УдалитьЗаписиToolStripMenuItem}
            Item.Enabled = Any
        Next
    End Sub

    ''' <summary>
    ''' The selected rows to the clipboard, one a line, their columns split by tabs.
    ''' </summary>
    Private Sub КопироватьToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles КопироватьToolStripMenuItem.Click
        Dim L As ListView = CurrentList()
        Dim Lines = L.SelectedIndices.Cast(Of Integer).Select(Function(I) String.Join(vbTab, L.Items(I).SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(S) S.Text)))
        CopyToClipboard(String.Join(vbCrLf, Lines))
    End Sub

    Private Sub ЭкспортВТекстовыйФайлToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ЭкспортВТекстовыйФайлToolStripMenuItem.Click
        ExportToTXT(Me, CurrentList)
    End Sub

    ''' <summary>
    ''' The selected rows to a new Excel sheet, under the column names.
    ''' </summary>
    Private Sub ЭкпортВExcelToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ЭкпортВExcelToolStripMenuItem.Click
        Dim L As ListView = CurrentList()
        If L.SelectedIndices.Count = 0 Then MsgBox(Strings(184), MsgBoxStyle.Information) : Exit Sub
        Dim xlApp As Object
        Try
            xlApp = CreateObject("Excel.Application")
        Catch ex As Exception
            MsgBox(Strings(348), MsgBoxStyle.Exclamation)
            Exit Sub
        End Try
        Try
            Dim Sheet As Object = xlApp.Workbooks.Add().Worksheets(1)
            For c = 0 To L.Columns.Count - 1
                Sheet.Cells(1, c + 1).Value = L.Columns(c).Text
            Next
            Dim Row As Integer = 2
            For Each I As Integer In L.SelectedIndices
                Dim Item As ListViewItem = L.Items(I)
                For c = 0 To Item.SubItems.Count - 1
                    Sheet.Cells(Row, c + 1).Value = Item.SubItems(c).Text
                Next
                Row += 1
            Next
            xlApp.Visible = True
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub

    ''' <summary>
    ''' Sends the selected messages again: an SMS or messenger message is queued for sending, an
    ''' e-mail sent, an agent message sent to the client's agent.
    ''' </summary>
    Private Sub ОтправитьПовторноToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ОтправитьПовторноToolStripMenuItem.Click
        Dim L As ListView = CurrentList()
        For Each R In SelectedRows()
            Dim Usr As User = FindUSRindexFromShortGUID(CLng(R(6)), 0)
            If L Is EmailList Then
                Dim M As New Mail(CStr(R(3)), CStr(R(4)), Usr) With {.Yell = False}
                Call New Thread(AddressOf M.SendMail).Start()
            ElseIf L Is AgentList Then
                If Not IsNothing(Usr) Then SendMessageToAgent(Usr, CStr(R(7)))
            Else
                QueueSMS(New Settings.SMS_SEND_INFO(0, CStr(R(4)), Usr, 0, CStr(R(3)), True, Now, True, -1, CInt(R(7)) <> 0))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Deletes the selected records from their table, after a question, and reads the list again.
    ''' </summary>
    Private Sub УдалитьЗаписиToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles УдалитьЗаписиToolStripMenuItem.Click
        Dim Rows = SelectedRows()
        If Rows.Count = 0 OrElse IsNothing(SQLObj) Then Exit Sub
        If MsgBox(Strings(193), MsgBoxStyle.OkCancel) <> MsgBoxResult.Ok Then Exit Sub
        Dim L As ListView = CurrentList()
        Dim Query As String = If(L Is EmailList, "DELETE FROM `mails` WHERE `id` = @p0", If(L Is AgentList, "DELETE FROM `agent_msgs` WHERE `msg_guid` = @p0", "DELETE FROM `sms` WHERE `id` = @p0"))
        For Each R In Rows
            SQLObj.ExecuteSQLparams(Query, False, R(0))
        Next
        ToolStripButton3_Click(Me, Nothing)
    End Sub

    Private Sub CButton_Click(sender As Object, e As EventArgs) Handles CButton.Click
        Close()
    End Sub
#End Region

End Class
