' A Windows Forms window that lists payment-log rows from either the email table or the SMS table,
' picked by SMS_Log, for a chosen date range and result filter, and lets the user delete rows or
' send them for processing again. ToolStripButton3_Click is the central reload: date pickers,
' range presets, filter items, deletion and the Shown event all end by calling it. It fills
' RetMails, FillList turns the current sort into EmailsIndixes, and the virtual ListView reads
' rows through that index map in RetrieveVirtualItem. Each row's Tag carries the database id that
' deletion and reprocessing act on.
Option Explicit On
Imports System.Text

Namespace ZentaLia
Friend Class EmailPayLog
    ''' <summary>
    ''' Column index the list is sorted by; on the first load it is 0, the date column.
    ''' </summary>
    Private ColSort As Integer = 0
    ''' <summary>
    ''' Positive means the sorted order is reversed into descending when EmailsIndixes is built, so
    ''' the first load shows the newest rows first; a click on the same column flips the sign.
    ''' </summary>
    Private DirectionSort As Integer = 1

    ''' <summary>
    ''' Maps each visible list position to a row index in RetMails, rebuilt by FillList after every
    ''' reload or sort change.
    ''' </summary>
    Friend EmailsIndixes() As Long
    ''' <summary>
    ''' Result filter for the query: 0 shows all rows, 1 only rows with result 1, 2 only rows with
    ''' result 0.
    ''' </summary>
    Friend SuccessOptions As Integer = 0
    Private SQLObj As SQL
    Private MB1 As Mail_BG
    Private MB2 As SMS_BG_Read
    ''' <summary>
    ''' Must be set before the form loads, because Load adds the sender column only once and every
    ''' query, sort and item layout branches on it.
    ''' </summary>
    Friend SMS_Log As Boolean = False

    ''' <summary>
    ''' Query result indexed as row then column: 0 id, 1 actiondate in UNIX time, 2 message text, 3
    ''' tags, 4 result, and for SMS also 5 sender.
    ''' </summary>
    Private RetMails
    Private NowClosing As Boolean = False
    ''' <summary>
    ''' Seeds the calendar with the start-date text, or with today if that text is not a date,
    ''' writes the pick back on OK, and reloads even when the dialog is cancelled; any exception is
    ''' swallowed.
    ''' </summary>
    Private Sub ToolStripButton1_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripButton1.Click
        Try
            If IsDate(DataText1.Text) Then
                CelendarForm.MonthCalendar1.SetDate(CDate(DataText1.Text))
            Else
                CelendarForm.MonthCalendar1.SetDate(DateAndTime.Today)
            End If
            If CelendarForm.ShowDialog() = Windows.Forms.DialogResult.OK Then
                DataText1.Text = CelendarForm.MonthCalendar1.SelectionRange.Start
            End If
            ToolStripButton3_Click(Me, Nothing)
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Same as the start-date picker, but edits the end-date text.
    ''' </summary>
    Private Sub ToolStripButton2_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripButton2.Click
        Try
            If IsDate(DataText2.Text) Then
                CelendarForm.MonthCalendar1.SetDate(CDate(DataText2.Text))
            Else
                CelendarForm.MonthCalendar1.SetDate(DateAndTime.Today)
            End If
            If CelendarForm.ShowDialog() = Windows.Forms.DialogResult.OK Then
                DataText2.Text = CelendarForm.MonthCalendar1.SelectionRange.Start
            End If
            ToolStripButton3_Click(Me, Nothing)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Reloads the list: reconnects if needed, builds a half-open [Time1, Time2) range in UNIX
    ''' time, applies the result filter and picks the email or SMS table.
    ''' </summary>
    Private Sub ToolStripButton3_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripButton3.Click
        Try
            Cursor = Cursors.WaitCursor
            ToolStripButton3.Enabled = False
            Application.DoEvents()
            If IsNothing(SQLObj) OrElse Not SQLObj.isConnected Then
                SQLObj = GetNewSQLConnection(False, MyProgress)
                If Not SQLObj.isConnected Then
                    ToolStripButton3.Enabled = True
                    MsgBox(Strings(770), MsgBoxStyle.Exclamation)
                    Cursor = Cursors.Default
                    Exit Sub
                End If
            End If
            ' Default start when the text is not a date: the first of the current month minus one
            ' month, so on the 15th of a month it is the first of the previous month.
            Dim Time1 = DateAndTime.Today.AddDays(-DateAndTime.Today.Day + 1).AddMonths(-1)
            ' Default end: today plus (day - 1) days plus one month, so on the 15th it is the 29th
            ' of the next month.
            Dim Time2 = DateAndTime.Today.AddDays(DateAndTime.Today.Day - 1).AddMonths(1)
            If IsDate(DataText1.Text) Then
                Time1 = CDate(DataText1.Text)
            End If
            If IsDate(DataText2.Text) Then
                Time2 = CDate(DataText2.Text)
            End If
            ' Swapping keeps the range non-empty when the user enters the dates in reverse order.
            If Time1 > Time2 Then
                Dim tmp As Date = Time1
                Time1 = Time2
                Time2 = tmp
            End If
            Dim ss = ""
            If SuccessOptions = 1 Then
                ss = " AND `result` = 1 "
            ElseIf SuccessOptions = 2 Then
                ss = " AND `result` = 0 "
            End If
            If Not SMS_Log Then
                RetMails = SQLObj.ReadSQLQuery("SELECT `id`, `actiondate`, `email_text`, `finded_tags`, `result` FROM `emailpay_log` WHERE `actiondate` >= " & DateToUNIXtime(Time1) & " AND `actiondate` < " & DateToUNIXtime(Time2) & ss)
            Else
                RetMails = SQLObj.ReadSQLQuery("SELECT `id`, `actiondate`, `sms_text`, `finded_tags`, `result`, `sender` FROM `smspay_log` WHERE `actiondate` >= " & DateToUNIXtime(Time1) & " AND `actiondate` < " & DateToUNIXtime(Time2) & ss)
            End If
            ' FillList must run before VirtualListSize is set, because setting the size makes the
            ' list ask for items through EmailsIndixes.
            If Not IsNothing(RetMails) Then
                FillList()
                EmailsList.VirtualListSize = RetMails.count
            Else
                EmailsList.VirtualListSize = 0
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
            MsgBox3(ex)
        End Try
        Cursor = Cursors.Default
        ToolStripButton3.Enabled = True
    End Sub

    ''' <summary>
    ''' Sets the range to the current clock hour, e.g. 14:37 gives 14:00 to 15:00; the minutes
    ''' format keeps the hour in the text so the reload parses it back.
    ''' </summary>
    Private Sub ЗаЧасToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ЗаЧасToolStripMenuItem.Click
        Dim n As DateTime = Now
        Dim t As DateTime = Today
        DataText1.Text = t.AddHours(n.Hour).ToString("dd.MM.yyyy HH:mm")
        DataText2.Text = t.AddHours(n.Hour + 1).ToString("dd.MM.yyyy HH:mm")
        ToolStripButton3_Click(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Sets the range from today's midnight to tomorrow's midnight.
    ''' </summary>
    Private Sub ЗаСуткиToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ЗаСуткиToolStripMenuItem.Click
        DataText1.Text = CStr(Today)
        DataText2.Text = CStr(Today.AddDays(1))
        ToolStripButton3_Click(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Sets the range from the first of this month to the first of next month; on the 15th,
    ''' subtracting 14 days gives the first.
    ''' </summary>
    Private Sub ЗаМесяцToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ЗаМесяцToolStripMenuItem.Click
        DataText1.Text = CStr(DateAndTime.Today.AddDays(-DateAndTime.Today.Day + 1))
        DataText2.Text = CStr(DateAndTime.Today.AddDays(-DateAndTime.Today.Day + 1).AddMonths(1))
        ToolStripButton3_Click(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Sets the range to the current calendar year: the start goes back (month - 1) months and (day
    ''' - 1) days to January 1.
    ''' </summary>
    Private Sub ЗаГодToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ЗаГодToolStripMenuItem.Click
        DataText1.Text = CStr(DateAndTime.Today.AddMonths(-DateAndTime.Today.Month + 1).AddDays(-DateAndTime.Today.Day + 1))
        ' The end first moves to the first of next month, e.g. on the 15th of a 31-day month 31 -
        ' 15 + 1 = 17 days, then adds (12 - month) months, which lands on January 1 of next year.
        DataText2.Text = CStr(DateAndTime.Today.AddDays(DateTime.DaysInMonth(DateAndTime.Today.Year, DateAndTime.Today.Month) - DateAndTime.Today.Day + 1).AddMonths(12 - DateAndTime.Today.Month))
        ToolStripButton3_Click(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Starts on January 1 of the year 2010 through AddYears(2010 - year), and ends one year after
    ''' next January 1.
    ''' </summary>
    Private Sub ЗаВсёВремяToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ЗаВсёВремяToolStripMenuItem.Click
        DataText1.Text = CStr(DateAndTime.Today.AddMonths(-DateAndTime.Today.Month + 1).AddDays(-DateAndTime.Today.Day + 1).AddYears(2010 - DateAndTime.Today.Year))
        DataText2.Text = CStr(DateAndTime.Today.AddDays(DateTime.DaysInMonth(DateAndTime.Today.Year, DateAndTime.Today.Month) - DateAndTime.Today.Day + 1).AddMonths(12 - DateAndTime.Today.Month).AddYears(1))
        ToolStripButton3_Click(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Same year arithmetic as the current-year preset, shifted back one year, so it runs from
    ''' January 1 of last year to January 1 of this year.
    ''' </summary>
    Private Sub ЗаПрошлыйГодToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ЗаПрошлыйГодToolStripMenuItem.Click
        DataText1.Text = CStr(DateAndTime.Today.AddMonths(-DateAndTime.Today.Month + 1).AddDays(-DateAndTime.Today.Day + 1).AddYears(-1))
        DataText2.Text = CStr(DateAndTime.Today.AddDays(DateTime.DaysInMonth(DateAndTime.Today.Year, DateAndTime.Today.Month) - DateAndTime.Today.Day + 1).AddMonths(12 - DateAndTime.Today.Month).AddYears(-1))
        ToolStripButton3_Click(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Releases the lazily created processors; the next use creates them again.
    ''' </summary>
    Private Sub EmailPayLog_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        MB1 = Nothing
        MB2 = Nothing
    End Sub

    ''' <summary>
    ''' Layout can fire many times, but after the first replace no " Email" is left, so later calls
    ''' change nothing.
    ''' </summary>
    Private Sub EmailPayLog_Layout(sender As Object, e As System.Windows.Forms.LayoutEventArgs) Handles Me.Layout
        If SMS_Log Then
            Text = Text.Replace(" Email", " SMS")
        End If
    End Sub


    ''' <summary>
    ''' In SMS mode a sender column goes in at index 1 and takes its 100 pixels from the text
    ''' column, which has moved to index 2; this matches the subitem order in RetrieveVirtualItem.
    ''' </summary>
    Private Sub EmailPayLog_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load
        If SMS_Log Then
            EmailsList.Columns.Insert(1, Strings(1203)) 'Для Number
            EmailsList.Columns(1).Width = 100
            EmailsList.Columns(2).Width -= 100
            EmailsList.Columns(1).DisplayIndex = 1
        End If
    End Sub

    ''' <summary>
    ''' Errors here are skipped so that a failure to enable double buffering still lets the first
    ''' load run.
    ''' </summary>
    Private Sub EmailPayLog_Shown(sender As System.Object, e As System.EventArgs) Handles Me.Shown
        On Error Resume Next
        EnableDoubleBuffer(EmailsList)
        ToolStripButton3_Click(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Clicking the sorted column again flips the direction; clicking another column keeps the
    ''' current direction.
    ''' </summary>
    Private Sub EmailsList_ColumnClick(sender As System.Object, e As System.Windows.Forms.ColumnClickEventArgs) Handles EmailsList.ColumnClick
        Dim Predicat As Boolean = (ColSort = e.Column)
        ColSort = e.Column
        If Predicat Then DirectionSort = -DirectionSort
        FillList()
        EnableDoubleBuffer(EmailsList)
    End Sub

    ''' <summary>
    ''' Builds a key for every RetMails row from the sort column, sorts the keys, and writes the row
    ''' ids into EmailsIndixes; with On Error Resume Next, a failing conversion skips only that
    ''' statement.
    ''' </summary>
    Public Sub FillList()
        On Error Resume Next
        If IsNothing(RetMails) Then Exit Sub
        ' An empty result gives Count - 1 = -1, which declares an empty array, so the loops below
        ' do nothing.
        Dim ColumnSort(RetMails.Count - 1) As SortArr
        Dim StrType As String = ""

        If Not SMS_Log Then
            ' Email column order is date, text, tags; a column index outside these cases leaves
            ' StrType empty, and the keys stay in query order.
            Select Case ColSort
                Case 0
                    StrType = "INT" 'INT
                Case 1
                    StrType = "STR"
                Case 2
                    StrType = "STR"
            End Select
            For i = 0 To ColumnSort.Length - 1
                ColumnSort(i) = New SortArr()
                ColumnSort(i).id = i
                Select Case ColSort
                    Case 0
                        ColumnSort(i).val_int = CDec(RetMails(i)(1)) ' email date action 
                    Case 1
                        ColumnSort(i).val_str = CStr(RetMails(i)(2)) ' email body
                    Case 2
                        ColumnSort(i).val_str = CStr(RetMails(i)(3)) ' email tags
                End Select
            Next
        Else
            ' SMS column order is date, sender, text, tags, following the column added in Load.
            Select Case ColSort
                Case 0
                    StrType = "INT" 'INT
                Case 1
                    StrType = "STR"
                Case 2
                    StrType = "STR"
                Case 3
                    StrType = "STR"
            End Select
            For i = 0 To ColumnSort.Length - 1
                ColumnSort(i) = New SortArr()
                ColumnSort(i).id = i
                Select Case ColSort
                    Case 0
                        ColumnSort(i).val_int = CDec(RetMails(i)(1)) ' email date action 
                    Case 1
                        ColumnSort(i).val_str = CStr(RetMails(i)(5)) ' Sender
                    Case 2
                        ColumnSort(i).val_str = CStr(RetMails(i)(2)) ' SMS text
                    Case 3
                        ColumnSort(i).val_str = CStr(RetMails(i)(3)) ' email tags
                End Select
            Next
        End If

        Select Case StrType
            Case "STR"
                Array.Sort(ColumnSort, Function(x As SortArr, y As SortArr) String.Compare(x.val_str, y.val_str))
            Case "INT"
                Array.Sort(ColumnSort, Function(x As SortArr, y As SortArr) Decimal.Compare(x.val_int, y.val_int))
            Case "DAT"
                Array.Sort(ColumnSort, Function(x As SortArr, y As SortArr) CompareDate(x.val_date, y.val_date))
        End Select
        ' With DirectionSort positive the sorted keys are copied back to front: ids sorted as 2,
        ' 0, 1 become EmailsIndixes 1, 0, 2.
        ReDim EmailsIndixes(ColumnSort.Length - 1)
        If DirectionSort > 0 Then
            For i = EmailsIndixes.Length - 1 To 0 Step -1
                EmailsIndixes(EmailsIndixes.Length - i - 1) = ColumnSort(i).id
            Next
        Else
            For i = 0 To EmailsIndixes.Length - 1
                EmailsIndixes(i) = ColumnSort(i).id
            Next
        End If
        ' The virtual list holds no items of its own, so Refresh makes it ask again for every
        ' visible row in the new order.
        EmailsList.Refresh()
        ColumnSort = Nothing
        GC.Collect(GC.MaxGeneration)
    End Sub

    ''' <summary>
    ''' Shows the text of the first selected row read-only; the text is subitem 1 for email and
    ''' subitem 2 for SMS, where sender is subitem 1. OK runs the reprocessing command, which asks
    ''' for its own confirmation.
    ''' </summary>
    Private Sub EmailsList_DoubleClick(sender As Object, e As System.EventArgs) Handles EmailsList.DoubleClick
        If EmailsList.SelectedIndices.Count > 0 Then
            Dim MS As New MsgConfirm

            Dim tmp As ListViewItem = EmailsList.Items.Item(EmailsList.SelectedIndices(0))
            MS.RichTextBox1.Text = tmp.SubItems(If(SMS_Log, 2, 1)).Text
            MS.OKButton.Text = Strings(1191)
            MS.RichTextBox1.ReadOnly = True
            MS.RichTextBox1.ShortcutsEnabled = True
            If MS.ShowDialog() = Windows.Forms.DialogResult.OK Then
                ДобавитьПлатёжToolStripMenuItem_Click(Me, Nothing)
            End If
            MS.Dispose()
            MS = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Turns a display position into a RetMails row through EmailsIndixes. The image index is 1 -
    ''' result, so result 0 gets image 1 and the light red background.
    ''' </summary>
    Private Sub EmailsList_RetrieveVirtualItem(sender As Object, e As System.Windows.Forms.RetrieveVirtualItemEventArgs) Handles EmailsList.RetrieveVirtualItem
        Try
            Dim i As Integer = CInt(EmailsIndixes(e.ItemIndex))
            e.Item = New ListViewItem(CStr(DateFromUNIXtime(CLng(RetMails(i)(1)))), 1 - CInt(RetMails(i)(4)))
            If Not SMS_Log Then
                e.Item.SubItems.AddRange(New ListViewItem.ListViewSubItem() {New ListViewItem.ListViewSubItem(e.Item, CStr(RetMails(i)(2))), New ListViewItem.ListViewSubItem(e.Item, CStr(RetMails(i)(3)))})
            Else
                e.Item.SubItems.AddRange(New ListViewItem.ListViewSubItem() {New ListViewItem.ListViewSubItem(e.Item, CStr(RetMails(i)(5))), New ListViewItem.ListViewSubItem(e.Item, CStr(RetMails(i)(2))), New ListViewItem.ListViewSubItem(e.Item, CStr(RetMails(i)(3)))})
            End If
            ' The database id kept here is what deletion and reprocessing read back.
            e.Item.Tag = RetMails(i)(0)
            e.Item.BackColor = If(e.Item.ImageIndex = 1, Color.FromArgb(255, 235, 235), Color.Transparent)
        Catch ex As Exception
            ' A virtual ListView needs e.Item set on every call, so any failure falls back to the
            ' item RetGoodItem returns.
            e.Item = RetGoodItem(CType(sender, ListView))
        End Try
    End Sub

    Private Sub EmailsList_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles EmailsList.SelectedIndexChanged

    End Sub

    'Delete from list
    Private Sub ToolStripMenuItem2_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripMenuItem2.Click
        ' After confirmation, builds one DELETE per selected row from its Tag id and runs them in
        ' batches, then reloads the list.
        Try
            Dim a = MsgBox(Strings(193), MsgBoxStyle.OkCancel)
            If a = MsgBoxResult.Ok Then
                Dim BeginWork As New ProgressForm
                Dim SQLQuery As New List(Of String)
                NowClosing = False
                BeginWork.ShowMe(Strings(455), Me) 'Удаление....
                Cursor = Cursors.WaitCursor
                ' This exit comes before BeginUpdate and the inner Try, so the progress form has
                ' to be closed here by hand.
                If IsNothing(SQLObj) OrElse Not SQLObj.isConnected Then
                    SQLObj = GetNewSQLConnection(False, MyProgress)
                    If Not SQLObj.isConnected Then
                        ToolStripButton3.Enabled = True
                        Cursor = Cursors.Default
                        BeginWork.Close()
                        BeginWork.Dispose()
                        MsgBox(Strings(770), MsgBoxStyle.Exclamation)
                        Exit Sub
                    End If
                End If
                EmailsList.BeginUpdate()
                Try
                ' The selected indices are copied to an array before the loop, so the loop reads a
                ' fixed list of positions.
                Dim Arr(EmailsList.SelectedIndices.Count - 1) As Integer
                EmailsList.SelectedIndices.CopyTo(Arr, 0)
                For i = EmailsList.SelectedIndices.Count - 1 To 0 Step -1
                    Dim Index = Arr(i)
                    Dim o As ListViewItem = EmailsList.Items(Index)
                    If Not SMS_Log Then
                        SQLQuery.Add("DELETE FROM `emailpay_log` WHERE `id` = " & CLng(o.Tag) & ";")
                    Else
                        SQLQuery.Add("DELETE FROM `smspay_log` WHERE `id` = " & CLng(o.Tag) & ";")
                    End If
                Next
                If SQLQuery.Count > 0 Then
                    BeginWork.ProgressBar1.Maximum = SQLQuery.Count
                    Dim SSB As New StringBuilder
                    ' Each batch holds up to MaxCount + 1 statements, since j runs from 0 to
                    ' MaxCount inclusive.
                    Dim MaxCount As Integer = MyParams.MAX_QUERY_SIZE \ 3
                    For i As Long = 0 To SQLQuery.Count - 1
                        Dim EndS As Long = 0
                        ' Example with MaxCount 2 and five statements: the first batch adds 0 to 2
                        ' and leaves i at 2; Next moves i to 3, the second batch adds 3 and 4, and
                        ' EndS reaches 5, which ends both loops.
                        For j = 0 To MaxCount
                            EndS = i + j
                            If EndS >= SQLQuery.Count Then
                                i = EndS : Exit For
                            End If
                            SSB.Append(SQLQuery(EndS) + vbNewLine)
                        Next
                        SQLObj.ExecuteSQL(SSB.ToString(), True)
                        SSB.Length = 0 ' Очищаем строки от 0-го, до длины строковой переменной
                        ' Setting i to the last index used lets the outer Next start the next
                        ' batch right after it; EndS never passes Count, so the progress value
                        ' stays within Maximum.
                        i = EndS
                        BeginWork.ProgressBar1.Value = i
                        Application.DoEvents()
                    Next
                End If
                Cursor = Cursors.Default
                ' The reload re-queries the table, so deleted rows leave RetMails and
                ' EmailsIndixes together.
                ToolStripButton3_Click(Me, Nothing)
                EmailsList.Refresh()
                Finally
                    EmailsList.EndUpdate()
                    BeginWork.Close()
                    BeginWork.Dispose()
                End Try
                BeginWork = Nothing
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
            MsgBox3(ex)
        End Try
    End Sub

    ''' <summary>
    ''' After confirmation, sends each selected row back to the email or SMS processor with its
    ''' database id; the processors are created on first use and kept until the form closes.
    ''' </summary>
    Private Sub ДобавитьПлатёжToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ДобавитьПлатёжToolStripMenuItem.Click
        Try
            Dim a = MsgBox(Strings(1190), MsgBoxStyle.OkCancel)
            If a = MsgBoxResult.Ok Then
                If Not SMS_Log Then
                    If IsNothing(MB1) Then MB1 = New Mail_BG
                Else
                    If IsNothing(MB2) Then MB2 = New SMS_BG_Read
                End If
                Cursor = Cursors.WaitCursor
                Application.DoEvents()
                If IsNothing(SQLObj) OrElse Not SQLObj.isConnected Then
                    SQLObj = GetNewSQLConnection(False, MyProgress)
                    If Not SQLObj.isConnected Then
                        Cursor = Cursors.Default
                        MsgBox(Strings(770), MsgBoxStyle.Exclamation)
                        Exit Sub
                    End If
                End If
                Dim Arr(EmailsList.SelectedIndices.Count - 1) As Integer
                EmailsList.SelectedIndices.CopyTo(Arr, 0)
                For i = EmailsList.SelectedIndices.Count - 1 To 0 Step -1
                    Dim Index = Arr(i)
                    Dim Item As ListViewItem = EmailsList.Items(Index)
                    If Not SMS_Log Then
                        ' Subitem 1 holds the email text in email mode.
                        MB1.ProcessMail(Item.SubItems(1).Text, CInt(Item.Tag))
                    Else
                        ' In SMS mode subitem 1 is the sender and subitem 2 the text, matching the
                        ' column layout set in Load.
                        Dim rSMS As New SMS_BG_Read.SMS_INFO(Item.SubItems(1).Text, Now, -1, Item.SubItems(2).Text, "", 0)
                        MB2.ProcessSms(rSMS, CInt(Item.Tag), SQLObj)
                    End If
                Next
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
            MsgBox3(ex)
        End Try
        Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Clicking the button part of the split button opens the same preset menu as its arrow.
    ''' </summary>
    Private Sub SelectTimeInterval_ButtonClick(sender As Object, e As System.EventArgs) Handles SelectTimeInterval.ButtonClick
        SelectTimeInterval.ShowDropDown()
    End Sub

    ''' <summary>
    ''' The three filter items act as a radio group: each one sets SuccessOptions, checks only
    ''' itself and reloads.
    ''' </summary>
    Private Sub ВсеКартыToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ВсеКартыToolStripMenuItem.Click
        SuccessOptions = 0
        ВсеКартыToolStripMenuItem.Checked = True
        SuccessfullyToolStripMenuItem.Checked = False
        UnsuccessfullyToolStripMenuItem.Checked = False
        ToolStripButton3_Click(Me, Nothing)
    End Sub

    Private Sub SuccessfullyToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles SuccessfullyToolStripMenuItem.Click
        SuccessOptions = 1
        ВсеКартыToolStripMenuItem.Checked = False
        SuccessfullyToolStripMenuItem.Checked = True
        UnsuccessfullyToolStripMenuItem.Checked = False
        ToolStripButton3_Click(Me, Nothing)
    End Sub

    Private Sub UnsuccessfullyToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles UnsuccessfullyToolStripMenuItem.Click
        SuccessOptions = 2
        ВсеКартыToolStripMenuItem.Checked = False
        SuccessfullyToolStripMenuItem.Checked = False
        UnsuccessfullyToolStripMenuItem.Checked = True
        ToolStripButton3_Click(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Clicking the button part opens the drop-down, as with the interval button.
    ''' </summary>
    Private Sub ToolStripSplitButton1_ButtonClick(sender As Object, e As System.EventArgs) Handles ToolStripSplitButton1.ButtonClick
        ToolStripSplitButton1.ShowDropDown()
    End Sub

End Class
End Namespace
