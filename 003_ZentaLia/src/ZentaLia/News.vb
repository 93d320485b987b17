' Lists rows of the `news` table in a virtual ListView and lets the user filter, sort, add, edit,
' delete, hide, show and link them, all compiled only when AppSilent is False.
' ToolStripButton1_Click is the reload hub: it queries by date range and search text, rebuilds
' MyNews, and calls FillList to compute the display order in NewsIndixes. RetrieveVirtualItem then
' maps each screen row through NewsIndixes into MyNews. Every editing action writes through
' SQLobj2 and finishes by calling the reload, while reads go through SQLobj. Both connections, and
' any COM object held in MyWord, are released when the form closes.
#If AppSilent = False Then
Imports ZedGraph
Imports System.ServiceModel
#End If

Namespace ZentaLia
Partial Public Class News
#If AppSilent = False Then

    ''' <summary>
    ''' Every row from the last query, in the order the query returned them; screen rows reach it
    ''' only through NewsIndixes.
    ''' </summary>
    Friend MyNews As New List(Of ListViewItem)
    ''' <summary>
    ''' Display order: entry N holds the MyNews index shown at screen row N, so selected indices
    ''' must go through this list before indexing MyNews.
    ''' </summary>
    Friend NewsIndixes As New List(Of Integer)
    Public NowClosing As Boolean = False
    Private CtrlDown As Boolean = False
    ''' <summary>
    ''' Time of the last search keystroke; Date.MaxValue means no reload is pending, because Now
    ''' minus MaxValue is never above 1000 ms.
    ''' </summary>
    Private FilterTime As Date = Date.MaxValue
    ''' <summary>
    ''' Set when the search box gains focus and consumed by FilterTimer_Tick, which selects the
    ''' box's text on the next tick.
    ''' </summary>
    Public NeedSelectFilter As Boolean
    ''' <summary>
    ''' Index of the column FillList sorts by; the column's Tag chooses the comparison.
    ''' </summary>
    Private ColSort As Integer = 0
    ''' <summary>
    ''' Sort direction: -1 or below gives ascending order, above 0 reverses it; a second click on
    ''' the same column flips the sign.
    ''' </summary>
    Private DirectionSort As Integer = -1
    ''' <summary>
    ''' Connection used for the list query; SQLobj2 is a separate connection used by every write
    ''' action.
    ''' </summary>
    Private SQLobj As SQL
    Private SQLobj2 As SQL
    ''' <summary>
    ''' Makes sure the empty-list prompt in the reload is asked at most once per form instance.
    ''' </summary>
    Private Alert1 As Boolean = False
    Friend MyWord
    Friend LoadCompleate As Boolean = False
    Private Sub News_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' The form stays disabled while Locked is True, and this is rechecked each time the form
        ' is activated.
        Enabled = Not Locked
    End Sub
    Private Sub News_ClientSizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ClientSizeChanged

    End Sub

    Private Sub News_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        On Error Resume Next
        MainFRM.NewsVisible = False
    End Sub

    ''' <summary>
    ''' Releases the COM object and both database connections; On Error Resume Next lets the close
    ''' go on even if one release throws.
    ''' </summary>
    Private Sub News_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        On Error Resume Next
        If Not IsNothing(MyWord) Then
            FreeWORD()
            CleanWordUp()
        End If
        If Not IsNothing(SQLobj) Then
            If SQLobj.isConnected Then
                SQLobj.ConnectionClose()
            End If
        End If
        If Not IsNothing(SQLobj2) Then
            If SQLobj2.isConnected Then
                SQLobj2.ConnectionClose()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Turns off alerts before Quit(False) so the COM application can close without a prompt.
    ''' FinalReleaseComObject then drops the runtime wrapper's reference, and MyWord is set to
    ''' Nothing so the closing check will not run again.
    ''' </summary>
    Sub FreeWORD()
        On Error Resume Next

        MyWord.Application.DisplayAlerts = False
        MyWord.Quit(False)
        System.Runtime.InteropServices.Marshal.FinalReleaseComObject(MyWord)
        MyWord = Nothing
    End Sub
    ''' <summary>
    ''' The first collection queues finalizers for unreachable COM wrappers, the wait lets them run,
    ''' and the second collection reclaims what those finalizers freed.
    ''' </summary>
    Sub CleanWordUp()
        On Error Resume Next

        GC.Collect()
        GC.WaitForPendingFinalizers()
        GC.Collect()
    End Sub
    Private Sub News_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        EnableDoubleBuffer(NewsList)
    End Sub

    Private Sub News_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        LastRowFullSize(NewsList, 0)
    End Sub

    ''' <summary>
    ''' Reloads the list. It reconnects SQLobj if needed, builds the date and text filter, and runs
    ''' the query in the background through WaitBGsql. It then rebuilds MyNews, re-sorts through
    ''' FillList and restores the previous selection. The button stays disabled for the whole run,
    ''' so repeated clicks are ignored until it finishes.
    ''' </summary>
    Friend Sub ToolStripButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton1.Click
        Try
            ToolStripButton1.Enabled = False
            If IsNothing(SQLobj) OrElse Not SQLobj.isConnected Then
                SQLobj = GetNewSQLConnection(False, MyProgress)
                If Not SQLobj.isConnected Then
                    ToolStripButton1.Enabled = True
                    MsgBox(Strings(770), vbExclamation)
                    Exit Sub
                End If
            End If
            Cursor = Cursors.WaitCursor : My.Application.DoEvents()
            ' Selection is copied before VirtualListSize is reset to 0, because the reset clears
            ' it.
            Dim SelIdx(NewsList.SelectedIndices.Count - 1) As Integer
            NewsList.SelectedIndices.CopyTo(SelIdx, 0)
            ' The default start is the first day of the month twelve months back: on the 20th,
            ' AddDays(-19) lands on the 1st, and AddMonths(-12) goes back a year.
            Dim dt1 As Date = Today.AddDays(0 - Today.Day + 1).AddMonths(-12)
            If IsDate(Date1.Text) Then
                dt1 = CDate(Date1.Text)
            ElseIf Date1.Text.Length < 2 Then
                Date1.Text = dt1
            End If
            Dim dt2 As Date = Today.AddMonths(1)
            If IsDate(Date2.Text) Then
                dt2 = CDate(Date2.Text)
            End If
            ' Reversed bounds are swapped, so a start later than the end still returns the rows in
            ' between.
            If dt1 > dt2 Then
                Dim TmpDate As Date = dt1
                dt1 = dt2
                dt2 = TmpDate
            End If
            ' Only year, month and day are used, written without zero padding. Any time of day in
            ' the fields is dropped, and the range always covers whole days from 00:00:00 to
            ' 23:59:59.
            Dim d1 As String = " '" & dt1.Year & "-" & dt1.Month & "-" & dt1.Day & " 00:00:00' "
            Dim d2 As String = " '" & dt2.Year & "-" & dt2.Month & "-" & dt2.Day & " 23:59:59' "
            Dim x As String = ""
            ' The grey placeholder Strings(127) counts as no search. Backslashes and single quotes
            ' in the typed text are backslash-escaped before being placed in the LIKE patterns for
            ' header and plain text.
            If (SearchBox.Text <> Strings(127)) And (SearchBox.Text <> "") Then
                Dim SearchText As String = SearchBox.Text.Replace("\", "\\").Replace("'", "\'")
                x = " AND (`newsheader` LIKE '%" & SearchText & "%' or `planetext` LIKE '%" & SearchText & "%')"
            End If
            MyProgress.Visible = False : Application.DoEvents()
            Dim NewsArr As List(Of Object()) = WaitBGsql(New SQL_BG(SQLobj, "SELECT * FROM `news` WHERE (`actiondate` BETWEEN " & d1 & " AND " & d2 & ") " & x), False, Me, MyProgress)
            NewsList.BeginUpdate()
            ' Setting the virtual size to 0 before clearing MyNews keeps the list from asking for
            ' items that no longer exist during the rebuild.
            NewsList.VirtualListSize = 0
            MyNews.Clear()
            If Not IsNothing(NewsArr) Then
                Dim Newstr As String
                Dim Tmp1 As ListViewItem
                For I As Integer = 0 To NewsArr.Count - 1
                    ' Column 1 of the result, shown in the first column, has its last three
                    ' characters cut off, so a value ending in "12:30:45" shows as "12:30".
                    Newstr = Mid(NewsArr(I)(1).ToString, 1, NewsArr(I)(1).ToString.Length - 3)
                    Tmp1 = New ListViewItem(Newstr)
                    ' Row layout: result column 2 goes to sub-item 1 and column 4 to sub-item 2.
                    ' Column 0 becomes the item Tag (the id used by every write). Column 5 goes to
                    ' sub-item 1's Tag (reused as the file name on edit). Columns 3 and 7 form
                    ' sub-item 2's Tag array, whose second entry is the linked-objects string.
                    Tmp1.SubItems.AddRange(New ListViewItem.ListViewSubItem() {New ListViewItem.ListViewSubItem(Tmp1, CStr(NewsArr(I)(2))), New ListViewItem.ListViewSubItem(Tmp1, CStr(NewsArr(I)(4)))})
                    Tmp1.Tag = NewsArr(I)(0)
                    Tmp1.SubItems(1).Tag = NewsArr(I)(5)
                    Tmp1.SubItems(2).Tag = {NewsArr(I)(3), NewsArr(I)(7)}
                    ' Column 6 equal to 1 draws the row black; any other value draws it dark grey.
                    Tmp1.ForeColor = If(NewsArr(I)(6) = 1, Color.Black, Color.DarkGray)
                    MyNews.Add(Tmp1)
                Next
                FillList()
                ' The virtual size is set only after FillList has filled NewsIndixes, so every
                ' index the list asks for already has a mapping.
                NewsList.VirtualListSize = NewsArr.Count
            End If
            ' Old selected positions are re-applied by screen position, not by id. Positions past
            ' the new row count are dropped, so after a re-sort the same positions may point at
            ' different news.
            For Each x2 As Integer In SelIdx
                If x2 < NewsList.VirtualListSize Then
                    NewsList.SelectedIndices.Add(x2)
                End If
            Next
            ' Only when the result is empty, MyParams.ShowNews is off, and the prompt has not been
            ' asked yet, the user's Yes/No answer is stored in ShowNews.
            If (NewsList.VirtualListSize = 0) And (Not MyParams.ShowNews) And (Not Alert1) Then
                Alert1 = True
                MyParams.ShowNews = (MsgBox(Strings(482), vbYesNo) = vbYes)
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
        ' Runs after the Try block, so the list update is closed and the controls are restored
        ' even when the reload threw.
        NewsList.EndUpdate()
        MyProgress.Visible = False
        Cursor = Cursors.Default : My.Application.DoEvents()
        ToolStripButton1.Enabled = True
    End Sub
    ''' <summary>
    ''' Rebuilds NewsIndixes as the sorted order of MyNews. It fills a SortArr per row with the key
    ''' chosen by the sort column's Tag, sorts the array, and copies the ids back, reversed when
    ''' DirectionSort is positive. If the column Tag matches no case, FieldType stays empty, no sort
    ''' runs, and query order is kept.
    ''' </summary>
    Sub FillList()
        On Error Resume Next

        NewsIndixes.Clear()
        For I As Integer = 0 To MyNews.Count - 1
            NewsIndixes.Add(I)
        Next
        Dim Arr(NewsIndixes.Count - 1) As SortArr
        Dim FieldType As String = ""
        For I As Integer = 0 To NewsIndixes.Count - 1
            Arr(I) = New SortArr
            Arr(I).id = NewsIndixes(I)
            Select Case NewsList.Columns(ColSort).Tag
                Case "Header"
                    Arr(I).val_str = MyNews(I).SubItems(1).Text
                    FieldType = "STR"
                Case "PlaneText"
                    Arr(I).val_str = MyNews(I).SubItems(2).Text
                    FieldType = "STR"
                Case "ActivationDate"
                    ' A first-column text that does not parse as a date sorts as Date.MinValue,
                    ' ahead of every real date in ascending order.
                    Arr(I).val_date = If(IsDate(MyNews(I).SubItems(0).Text), CDate(MyNews(I).SubItems(0).Text), Date.MinValue)
                    FieldType = "DAT"
            End Select
        Next
        Select Case FieldType
            Case "STR"
                Array.Sort(Arr, Function(a As SortArr, b As SortArr) (String.Compare(a.val_str, b.val_str)))
            Case "INT"
                Array.Sort(Arr, Function(a As SortArr, b As SortArr) (Decimal.Compare(a.val_int, b.val_int)))
            Case "DAT"
                Array.Sort(Arr, Function(a As SortArr, b As SortArr) (CompareDate(a.val_date, b.val_date)))
        End Select
        ' Reversal example with sorted ids [2,0,1]: I=2 writes Arr(2).id=1 into slot 0, I=1 writes
        ' 0 into slot 1, and I=0 writes 2 into slot 2. The result is [1,0,2].
        If DirectionSort > 0 Then
            For I As Integer = NewsIndixes.Count - 1 To 0 Step -1
                NewsIndixes(NewsIndixes.Count - I - 1) = Arr(I).id
            Next
        Else
            For I As Integer = 0 To NewsIndixes.Count - 1
                NewsIndixes(I) = Arr(I).id
            Next
        End If
    End Sub
    Public Sub New()
        SLC.ReadTranslation(Me)
        ' Этот вызов является обязательным для конструктора форм Windows Form.
        InitializeComponent()
        ' Добавьте все инициализирующие действия после вызова InitializeComponent().
    End Sub
    Private Sub Date1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Date1.Click
    End Sub
    ''' <summary>
    ''' Enter in a date field reloads immediately, the same as pressing the reload button.
    ''' </summary>
    Private Sub Date1_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Date1.KeyDown
        If e.KeyCode = Keys.Enter Then
            ToolStripButton1_Click(Me, Nothing)
        End If
    End Sub
    Private Sub Date1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Date1.KeyPress
        CheckMyDate(sender, e)
    End Sub
    Private Sub Date2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Date2.Click
    End Sub
    Private Sub Date2_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Date2.KeyDown
        If e.KeyCode = Keys.Enter Then
            ToolStripButton1_Click(Me, Nothing)
        End If
    End Sub
    Private Sub Date2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Date2.KeyPress
        CheckMyDate(sender, e)
    End Sub
    Private Sub Date2_TextBoxTextAlignChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Date2.TextBoxTextAlignChanged
        Core.CheckDate(sender)
    End Sub
    Private Sub Date2_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Date2.TextChanged
        Core.CheckDate(sender)
    End Sub
    ''' <summary>
    ''' Opens a date-only calendar seeded from Date1, or today if Date1 is not a date. On OK it sets
    ''' Date1, and fills an empty Date2 with the same day one month later. The list is reloaded even
    ''' when the dialog is cancelled.
    ''' </summary>
    Private Sub ToolStripButton10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton10.Click
        On Error Resume Next
        Dim CForm As New CelendarFRM
        CForm.ShowTime = False
        If IsDate(Date1.Text) Then
            CForm.MonthCalendar1.SetDate(CDate(Date1.Text))
        Else
            CForm.MonthCalendar1.SetDate(Today)
        End If
        If CForm.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Date1.Text = CForm.MonthCalendar1.SelectionRange.Start
            If Date2.Text.Length = 0 Then
                Date2.Text = CForm.MonthCalendar1.SelectionRange.Start.AddMonths(1)
            End If
        End If
        ToolStripButton1_Click(Me, Nothing)
    End Sub
    ''' <summary>
    ''' Same as the start-date picker but for Date2 only, also reloading whether or not the dialog
    ''' returned OK.
    ''' </summary>
    Private Sub ToolStripButton11_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton11.Click
        Dim CForm As New CelendarFRM
        CForm.ShowTime = False
        If IsDate(Date2.Text) Then
            CForm.MonthCalendar1.SetDate(CDate(Date2.Text))
        Else
            CForm.MonthCalendar1.SetDate(Today)
        End If
        If CForm.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Date2.Text = CForm.MonthCalendar1.SelectionRange.Start
        End If
        ToolStripButton1_Click(Me, Nothing)
    End Sub

    Private Sub SelectTimeInterval_ButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelectTimeInterval.ButtonClick
        SelectTimeInterval.ShowDropDown()
    End Sub

    Private Sub ЗаЧасToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ЗаЧасToolStripMenuItem.Click
        Dim tmp = Now
        Dim tmp2 = Today
        ' Sets today at the current hour to one hour later. The reload keeps only the date parts,
        ' so the query still covers the whole day.
        Date1.Text = tmp2.AddHours(tmp.Hour)
        Date2.Text = tmp2.AddHours(tmp.Hour + 1)
        ToolStripButton1_Click(Me, Nothing)
    End Sub

    Private Sub ЗаСуткиToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ЗаСуткиToolStripMenuItem.Click
        ' Today to tomorrow; because the end day is inclusive to 23:59:59, tomorrow's rows are
        ' included too.
        Date1.Text = Today
        Date2.Text = Today.AddDays(1)
        ToolStripButton1_Click(Me, Nothing)
    End Sub

    Private Sub ЗаГодToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ЗаГодToolStripMenuItem.Click
        ' Start is 1 January of this year. The end works like this in month 3, day 10, with 31
        ' days: adding 22 days gives day 1 of month 4, and adding 9 months gives 1 January of next
        ' year.
        Date1.Text = Today.AddMonths(-Today.Month + 1).AddDays(-Today.Day + 1)
        Date2.Text = Today.AddDays(Date.DaysInMonth(Today.Year, Today.Month) - Today.Day + 1).AddMonths(12 - Today.Month)
        ToolStripButton1_Click(Me, Nothing)
    End Sub

    Private Sub ЗаМесяцToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ЗаМесяцToolStripMenuItem.Click
        ' First day of this month to the first day of next month, both whole days included by the
        ' reload.
        Date1.Text = Today.AddDays(-Today.Day + 1)
        Date2.Text = Today.AddDays(-Today.Day + 1).AddMonths(1)
        ToolStripButton1_Click(Me, Nothing)
    End Sub

    Private Sub ЗаПредыдущийГодToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ЗаПредыдущийГодToolStripMenuItem.Click
        ' The same January-to-January span as the current-year preset, moved back one year.
        Date1.Text = Today.AddMonths(-Today.Month + 1).AddDays(-Today.Day + 1).AddYears(-1)
        Date2.Text = Today.AddDays(Date.DaysInMonth(Today.Year, Today.Month) - Today.Day + 1).AddMonths(12 - Today.Month).AddYears(-1)
        ToolStripButton1_Click(Me, Nothing)
    End Sub

    Private Sub ЗаВсёВремяToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ЗаВсёВремяToolStripMenuItem.Click
        ' AddYears(2010 - Today.Year) pins the start to 1 January of that fixed year. The end is 1
        ' January of next year plus one more year.
        Date1.Text = Today.AddMonths(-Today.Month + 1).AddDays(-Today.Day + 1).AddYears(2010 - Today.Year)
        Date2.Text = Today.AddDays(Date.DaysInMonth(Today.Year, Today.Month) - Today.Day + 1).AddMonths(12 - Today.Month).AddYears(1)
        ToolStripButton1_Click(Me, Nothing)
    End Sub
    ''' <summary>
    ''' Adds a news item. When NEW_NEWS is set, it first inserts an empty, hidden row with a random
    ''' .html file name, so the web editor gets an id from LastInsertID. On OK it updates that row
    ''' to visible with the chosen date, header, trimmed body and linked objects, then reloads the
    ''' list.
    ''' </summary>
    Private Sub ToolStripButton5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton5.Click
        Try
            If IsNothing(SQLobj2) OrElse Not SQLobj2.isConnected Then
                SQLobj2 = GetNewSQLConnection(False, Nothing)
                If Not SQLobj2.isConnected Then
                    MsgBox(Strings(770), vbExclamation)
                    Exit Sub
                End If
            End If
            Dim AddForm As New Add_News
            AddForm.Tag = 0
            AddForm.Text = Strings(483)
            AddForm.Tag = 0
            AddForm.ParentSQL = SQLobj2
            AddForm.NewsHeader.Focus()
            ' Six random characters drawn from MyParams.CharsToLogin0, plus ".html", become the
            ' row's file name.
            Dim FileName As String = GetRandomString(6, MyParams.CharsToLogin0) & ".html"
            If NEW_NEWS Then
                ' A failed insert is swallowed here, and the dialog still opens.
                Try
                    If NEW_NEWS Then
                        SQLobj2.ExecuteSQL("INSERT INTO `news` (`newsheader`, `newstext`, `planetext`, `filename`, `linkedobjects`, `isvisible`) VALUES ('', '', '', '" & FileName.Replace("\", "\\").Replace("'", "\'") & "', '', 0);", False)
                    End If
                Catch ex As Exception
                End Try
                ' A placeholder page is shown and messages are pumped before navigating, so the
                ' text is visible while the editor page loads.
                AddForm.NewsBrowser.DocumentText = "<center><br><br>" & Strings(1173)
                My.Application.DoEvents()
                ' The Tag keeps the editor path without the site prefix or the final "&bill=1"
                ' parameter that the navigated address adds.
                AddForm.NewsBrowser.Tag = "/kassa/newseditor/index.php?isnew=1&secret=" & MyParams.MikroBILL_Secret & "&id=" & SQLobj2.LastInsertID
                AddForm.NewsBrowser.Navigate(MyParams.PaySite.TrimEnd("/"c) & "/kassa/newseditor/index.php?isnew=1&secret=" & MyParams.MikroBILL_Secret & "&id=" & SQLobj2.LastInsertID & "&bill=1")
            End If
            If AddForm.ShowDialog = Windows.Forms.DialogResult.OK Then
                ' The action date falls back to the current time when the dialog's date field does
                ' not parse.
                Dim NewID As Date = Now
                If IsDate(AddForm.DataText1.Text) Then
                    NewID = CDate(AddForm.DataText1.Text)
                End If
                If Not IsNothing(AddForm.BodyText) Then
                    ' Plain text is cut to its first 254 characters after escaping, so escape
                    ' backslashes count toward the limit. No update runs when the dialog returns
                    ' Nothing for BodyText.
                    SQLobj2.ExecuteSQL("UPDATE `news` SET `isvisible` = 1, `actiondate` = '" & NewID.ToString("yyyy-MM-dd HH:mm:ss") & "', `newsheader` = '" & AddForm.NewsHeader.Text.Replace("\", "\\").Replace("'", "\'") & "', `planetext` = '" & Mid(AddForm.BodyText.Trim.Replace("\", "\\").Replace("'", "\'"), 1, 254) & "' , `filename` = '" & FileName.Replace("\", "\\").Replace("'", "\'") & "', `linkedobjects` = '" & CStr(AddForm.LinkedObjects).Replace("\", "\\").Replace("'", "\'") & "' WHERE `id` = '" & SQLobj2.LastInsertID & "';", False)
                End If
                Application.DoEvents()
                ToolStripButton1_Click(Me, Nothing)
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub
    Private Sub CButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CButton.Click
        Close()
    End Sub
    Private Sub НоваяКарточкаToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles НоваяКарточкаToolStripMenuItem.Click
        ToolStripButton5_Click(Me, Nothing)
    End Sub
    ''' <summary>
    ''' Edits the first selected news item. It fills the Add_News dialog from the row, opens the web
    ''' editor on the row's id, and on OK writes date, header, trimmed body, the file name kept in
    ''' sub-item 1's Tag, and the linked objects. Unlike the add path, it leaves `isvisible`
    ''' unchanged.
    ''' </summary>
    Private Sub РедактироватьToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles РедактироватьToolStripMenuItem.Click
        Try
            If NewsList.SelectedIndices.Count < 1 Then
                Exit Sub
            End If
            If IsNothing(SQLobj2) OrElse Not SQLobj2.isConnected Then
                SQLobj2 = GetNewSQLConnection(False, MyProgress)
                If Not SQLobj2.isConnected Then
                    MsgBox(Strings(770), vbExclamation)
                    Exit Sub
                End If
            End If
            Dim AddForm As New Add_News
            AddForm.Tag = 1
            ' NewsList.Items goes through RetrieveVirtualItem, so this reads the MyNews entry
            ' shown at that screen position.
            AddForm.LinkedObjects = CStr(NewsList.Items(NewsList.SelectedIndices(0)).SubItems(2).Tag(1))
            Dim CFG As ListViewItem = NewsList.Items(NewsList.SelectedIndices(0))
            AddForm.Text = Strings(484) & " - " & CFG.SubItems(2).Text
            AddForm.Tag = 1
            AddForm.NewsHeader.Text = CFG.SubItems(1).Text
            AddForm.NewsHeader.Focus()
            AddForm.DataText1.Text = CFG.SubItems(0).Text
            Dim FileName As String = CStr(CFG.SubItems(1).Tag)
            AddForm.NewsBrowser.DocumentText = "<center><br><br>" & Strings(1174)
            My.Application.DoEvents()
            AddForm.NewsBrowser.Tag = "/kassa/newseditor/index.php?id=" & CFG.Tag & "&secret=" & MyParams.MikroBILL_Secret
            AddForm.NewsBrowser.Navigate(MyParams.PaySite.TrimEnd("/"c) & "/kassa/newseditor/index.php?id=" & CFG.Tag & "&secret=" & MyParams.MikroBILL_Secret & "&bill=1")
            If AddForm.ShowDialog = Windows.Forms.DialogResult.OK Then
                Dim newid As Date = Now
                If IsDate(AddForm.DataText1.Text) Then
                    newid = CDate(AddForm.DataText1.Text)
                End If
                ' A failing update is logged by the inner handler, and the list is still reloaded
                ' afterwards.
                Try
                    If Not IsNothing(AddForm.BodyText) Then
                        SQLobj2.ExecuteSQL("UPDATE `news` SET `actiondate` = '" & newid.ToString("yyyy-MM-dd HH:mm:ss") & "', `newsheader` = '" & AddForm.NewsHeader.Text.Replace("\", "\\").Replace("'", "\'") & "', `planetext` = '" & Mid(AddForm.BodyText.Trim.Replace("\", "\\").Replace("'", "\'"), 1, 254) & "' , `filename` = '" & CStr(FileName).Replace("\", "\\").Replace("'", "\'") & "', `linkedobjects` = '" & CStr(AddForm.LinkedObjects).Replace("\", "\\").Replace("'", "\'") & "' WHERE `id` = '" & CStr(CFG.Tag).Replace("\", "\\").Replace("'", "\'") & "';", False)
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False)
                End Try
                Application.DoEvents()
                ToolStripButton1_Click(Me, Nothing)
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub
    ''' <summary>
    ''' After confirmation, deletes every selected row. It builds one DELETE per row,
    ''' newline-separated, and sends them in a single ExecuteSQL call before reloading.
    ''' </summary>
    Private Sub УдалитьToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles УдалитьToolStripMenuItem.Click
        Try

            If NewsList.SelectedIndices.Count < 1 Then
                Exit Sub
            End If

            If IsNothing(SQLobj2) OrElse Not SQLobj2.isConnected Then
                SQLobj2 = GetNewSQLConnection(False, MyProgress)
                If Not SQLobj2.isConnected Then
                    MsgBox(Strings(770), vbExclamation)
                    Exit Sub
                End If
            End If

            If MsgBox(Strings(236), vbOKCancel) = vbOK Then
                Dim SelIdx(NewsList.SelectedIndices.Count - 1) As Integer
                NewsList.SelectedIndices.CopyTo(SelIdx, 0)

                Dim MyCom As New System.Text.StringBuilder
                For I As Integer = 0 To SelIdx.Length - 1
                    ' Each selected screen position is mapped through NewsIndixes to its MyNews
                    ' item, whose Tag holds the row id.
                    MyCom.Append("DELETE FROM `news` WHERE `id` =" & MyNews(NewsIndixes(SelIdx(I))).Tag & ";" & vbCrLf)
                Next
                SQLobj2.ExecuteSQL(MyCom.ToString, False)
                Application.DoEvents()
                ToolStripButton1_Click(Me, Nothing)
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub

    Private Sub News_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        NewsList.Focus()
    End Sub

    ''' <summary>
    ''' A click on the current sort column flips the direction; a new column keeps the current
    ''' direction. The full reload is what re-runs FillList with the new settings.
    ''' </summary>
    Private Sub NewsList_ColumnClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles NewsList.ColumnClick
        On Error Resume Next

        If ColSort = e.Column Then
            DirectionSort = -DirectionSort
        End If
        ColSort = e.Column
        ToolStripButton1_Click(Me, Nothing)
    End Sub

    Private Sub NewsList_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NewsList.DoubleClick
        РедактироватьToolStripMenuItem_Click(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Enter and Space open the editor, and F5 reloads. Ctrl is only recorded here, and the A key
    ''' is handled on key-up.
    ''' </summary>
    Private Sub NewsList_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles NewsList.KeyDown
        If e.KeyCode = Keys.Enter Or e.KeyCode = Keys.Space Then
            РедактироватьToolStripMenuItem_Click(Me, Nothing)
        End If
        If e.KeyCode = Keys.F5 Then
            ToolStripButton1_Click(Me, Nothing)
        End If

        If e.KeyCode = Keys.ControlKey Then
            CtrlDown = True
        End If
    End Sub
    Private Sub NewsList_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles NewsList.KeyUp
        ' With Ctrl recorded as down, releasing A sends a window message that applies the state in
        ' MyLvi to item index -1. It is wrapped in BeginUpdate/EndUpdate so the list repaints
        ' once.
        If e.KeyCode = Keys.A And CtrlDown Then
            NewsList.BeginUpdate()
            Dim MyLvi As New Core.LVITEM
            MyLvi.stateMask = 2
            MyLvi.state = 2
            Core.SendMessageLVI(CInt(NewsList.Handle), 4139, -1, MyLvi)
            NewsList.EndUpdate()
        End If
    End Sub
    Private Sub NewsList_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles NewsList.MouseMove
        ClearFilter2.Visible = False
    End Sub
    ''' <summary>
    ''' Called by the virtual list for each visible row; the screen index is translated through
    ''' NewsIndixes into MyNews.
    ''' </summary>
    Private Sub NewsList_RetrieveVirtualItem(ByVal sender As System.Object, ByVal e As System.Windows.Forms.RetrieveVirtualItemEventArgs) Handles NewsList.RetrieveVirtualItem
        e.Item = MyNews(NewsIndixes(e.ItemIndex))
    End Sub
    ''' <summary>
    ''' The hide and show menu items follow the Enabled state of the split button that holds them.
    ''' </summary>
    Private Sub NewsList_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NewsList.SelectedIndexChanged
        СкрытьНовостьToolStripMenuItem.Enabled = ToolStripSplitButton1.Enabled
        ПоказатьНовостьToolStripMenuItem.Enabled = ToolStripSplitButton1.Enabled
    End Sub
    ''' <summary>
    ''' Debounces typing in the search box. Once more than 1000 ms have passed since the last
    ''' keystroke, the list reloads and FilterTime goes back to MaxValue so it fires once. For
    ''' example, a key at time t followed by a tick at t+1.2 s triggers a single reload.
    ''' </summary>
    Private Sub FilterTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FilterTimer.Tick
        On Error Resume Next

        Dim tmp = Now - FilterTime
        If tmp.TotalMilliseconds > 1000 Then
            FilterTime = Date.MaxValue
            ToolStripButton1_Click(Me, Nothing)
        End If
        If NeedSelectFilter Then
            NeedSelectFilter = False
            SearchBox.SelectAll()
        End If
    End Sub
    Private Sub SearchBox_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SearchBox.Click
    End Sub
    Private Sub SearchBox_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles SearchBox.GotFocus
        On Error Resume Next

        ' Select-all is deferred to the next timer tick rather than done here.
        NeedSelectFilter = True
        ' Strings(127) is the grey placeholder; it is cleared and the text colour set back to
        ' black when the box gains focus.
        If sender.text = Strings(127) Then
            sender.text = ""
            sender.forecolor = Color.Black
        End If
    End Sub
    Private Sub SearchBox_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles SearchBox.KeyDown
        ' Down and Enter reload at once and cancel any pending debounce. Every other key, Escape
        ' included, restarts the one-second countdown.
        If e.KeyCode = Keys.Down Then
            FilterTime = Date.MaxValue
            ToolStripButton1_Click(Me, Nothing)
        ElseIf e.KeyCode = Keys.Enter Then
            FilterTime = Date.MaxValue
            ToolStripButton1_Click(Me, Nothing)
        Else
            FilterTime = Now
        End If
        ' Escape also clears the box and reloads immediately.
        If e.KeyCode = Keys.Escape Then
            SearchBox.Text = ""
            ToolStripButton1_Click(Me, Nothing)
        End If
    End Sub
    Private Sub SearchBox_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles SearchBox.LostFocus
        On Error Resume Next

        ' An empty box gets the placeholder text back, drawn in the dark control colour, which the
        ' reload ignores as a search term.
        If sender.text = "" Then
            sender.text = Strings(127)
            sender.forecolor = Color.FromKnownColor(KnownColor.ControlDarkDark)
        End If
    End Sub
    Private Sub ClearFilter2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ClearFilter2.Click
        SearchBox.Text = ""
        ToolStripButton1_Click(Me, Nothing)
    End Sub
    Private Sub SearchBox_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles SearchBox.MouseMove
        ' The clear-filter button shows only while a real search term is present; moving over the
        ' list hides it again.
        If (SearchBox.Text <> Strings(127)) And (SearchBox.Text <> "") Then
            ClearFilter2.Visible = True
        Else
            ClearFilter2.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' After confirmation, sets `isvisible` to 0 for each selected row in one batched call and then
    ''' reloads. It is the counterpart of the show action below, which sets 1.
    ''' </summary>
    Private Sub СкрытьНовостьToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles СкрытьНовостьToolStripMenuItem.Click

        Try
            If IsNothing(SQLobj2) OrElse Not SQLobj2.isConnected Then
                SQLobj2 = GetNewSQLConnection(False, Nothing)
                If Not SQLobj2.isConnected Then
                    MsgBox(Strings(770), vbExclamation)
                    Exit Sub
                End If
            End If

            If MsgBox(Strings(487), vbOKCancel) = vbOK Then
                Dim SelIdx(NewsList.SelectedIndices.Count - 1) As Integer
                NewsList.SelectedIndices.CopyTo(SelIdx, 0)

                Dim MyCom As New System.Text.StringBuilder
                For I As Integer = 0 To SelIdx.Length - 1
                    ' Rows are addressed by the id in the MyNews Tag reached through NewsIndixes,
                    ' not by screen position.
                    MyCom.Append("UPDATE `news` SET `isvisible` = 0 WHERE `id` =" & MyNews(NewsIndixes(SelIdx(I))).Tag & ";" & vbCrLf)
                Next
                SQLobj2.ExecuteSQL(MyCom.ToString, False)
                Application.DoEvents()
                ToolStripButton1_Click(Me, Nothing)
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try

        If NewsList.SelectedIndices.Count < 1 Then
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' After confirmation, sets `isvisible` to 1 for every selected row in one batched call, then
    ''' reloads.
    ''' </summary>
    Private Sub ПоказатьНовостьToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ПоказатьНовостьToolStripMenuItem.Click
        Try
            If IsNothing(SQLobj2) OrElse Not SQLobj2.isConnected Then
                SQLobj2 = GetNewSQLConnection(False, Nothing)
                If Not SQLobj2.isConnected Then
                    MsgBox(Strings(770), vbExclamation)
                    Exit Sub
                End If
            End If

            If MsgBox(Strings(488), vbOKCancel) = vbOK Then
                Dim SelIdx(NewsList.SelectedIndices.Count - 1) As Integer
                NewsList.SelectedIndices.CopyTo(SelIdx, 0)

                Dim MyCom As New System.Text.StringBuilder
                For I As Integer = 0 To SelIdx.Length - 1
                    MyCom.Append("UPDATE `news` SET `isvisible` = 1 WHERE `id` =" & MyNews(NewsIndixes(SelIdx(I))).Tag & ";" & vbCrLf)
                Next
                SQLobj2.ExecuteSQL(MyCom.ToString, False)
                Application.DoEvents()
                ToolStripButton1_Click(Me, Nothing)
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
        If NewsList.SelectedIndices.Count < 1 Then
            Exit Sub
        End If
    End Sub

    Private Sub ToolStrip1_ItemClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles ToolStrip1.ItemClicked

    End Sub

    Private Sub ToolStripSplitButton1_ButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripSplitButton1.ButtonClick
        ToolStripSplitButton1.ShowDropDown()
    End Sub

    ''' <summary>
    ''' Edits the linked objects of the selected rows through a popup checklist. The list holds
    ''' named non-archived tariffs, a null-tariff entry, named groups and a null-group entry. Checks
    ''' are pre-set from the first selected row only. When the popup reports a click, the checked
    ''' GUIDs are joined and written to every selected row.
    ''' </summary>
    Private Sub ToolStripSplitButton1_DropDownOpening(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripSplitButton1.DropDownOpening
        If NewsList.SelectedIndices.Count < 1 Then
            MsgBox(Strings(489), vbInformation)
            Exit Sub
        End If

        If IsNothing(SQLobj2) OrElse Not SQLobj2.isConnected Then
            SQLobj2 = GetNewSQLConnection(False, MyProgress)
            If Not SQLobj2.isConnected Then
                MsgBox(Strings(770), vbExclamation)
                Exit Sub
            End If
        End If
        Dim Menu As New MenuForm
        Dim ListItems As New List(Of ListViewItem)
        Dim tmp1 As ListViewItem
        Dim NewsLinks As New List(Of Long)
        Dim SelIdx(NewsList.SelectedIndices.Count - 1) As Integer
        NewsList.SelectedIndices.CopyTo(SelIdx, 0)
        ' Linked objects are stored as GUIDs joined by "||"; empty or non-numeric pieces are
        ' skipped.
        For Each x As String In Split(CStr(NewsList.Items(SelIdx(0)).SubItems(2).Tag(1)), "||")
            If (x.Length > 0) AndAlso (IsNumeric(x)) Then
                NewsLinks.Add(CLng(x))
            End If
        Next
        Menu.CustomPos = True
        Menu.MenuList.BeginUpdate()

        For Each Tarif As TarifInfo In MyParams.Tarifs
            If (Tarif.Name.Length > 0) And (Not Tarif.Archive) Then
                tmp1 = New ListViewItem(Tarif.Name)
                tmp1.Checked = NewsLinks.IndexOf(Tarif.GUID) > -1
                tmp1.ImageIndex = 8
                tmp1.Tag = Tarif.GUID
                ListItems.Add(tmp1)
            End If
        Next
        tmp1 = New ListViewItem(Strings(1179))
        tmp1.Checked = NewsLinks.IndexOf(NullTarif.GUID) > -1
        tmp1.ImageIndex = 37
        tmp1.Tag = NullTarif.GUID
        ListItems.Add(tmp1)
        For Each Group As GroupInfo In MyParams.Groups
            If Group.Name.Length > 0 Then
                tmp1 = New ListViewItem(Group.Name)
                tmp1.Checked = NewsLinks.IndexOf(Group.GUID) > -1
                tmp1.ImageIndex = 9
                tmp1.Tag = Group.GUID
                ListItems.Add(tmp1)
            End If
        Next
        tmp1 = New ListViewItem(Strings(1180))
        tmp1.Checked = NewsLinks.IndexOf(NullGroup.GUID) > -1
        tmp1.ImageIndex = 38
        tmp1.Tag = NullGroup.GUID
        ListItems.Add(tmp1)
        Menu.Items.AddRange(ListItems)
        Menu.MenuList.EndUpdate()

        ' The two system metrics plus 2 form the vertical offset added below the form's top edge
        ' so the popup lands under the toolbar.
        Dim CaptH As Integer = GetSystemMetrics(4)
        Dim BorderH As Integer = GetSystemMetrics(33)
        CaptH = CaptH + BorderH + 2

        Dim MouseLoc As Point

        Dim xpos As Integer = 0
        ' The popup's x position is the summed widths, plus 1 each, of the first nine toolbar
        ' items; this needs at least nine items on ToolStrip1.
        For i2 As Integer = 0 To 8
            xpos = xpos + ToolStrip1.Items(i2).Width + 1
        Next
        MouseLoc = New Point(Me.Left + xpos + 2, Me.Top + ToolStrip1.Height + CaptH)

        ' Height is 18 pixels per entry plus 28, capped at 600: ten entries give 208.
        Dim MySize As Point = New Point(200, 18 * Menu.Items.Count + 28)
        Dim MyScreen As Screen = Screen.PrimaryScreen
        If MySize.Y > 600 Then
            MySize.Y = 600
        End If
        ' The popup is pulled back inside the primary screen's working area horizontally, then
        ' vertically at the bottom edge.
        If MouseLoc.X + MySize.X > MyScreen.WorkingArea.Width Then
            MouseLoc.X = MyScreen.WorkingArea.Width - MySize.X
        End If
        If MouseLoc.X < MyScreen.WorkingArea.X Then
            MouseLoc.X = MyScreen.WorkingArea.X
        End If

        If MouseLoc.Y + MySize.Y > MyScreen.WorkingArea.Height Then
            MouseLoc.Y = MyScreen.WorkingArea.Height - MySize.Y
        End If
        Menu.Size = MySize
        Menu.Location = MouseLoc
        Menu.MenuList.Columns(0).Width = Menu.Width - 24
        Menu.Show()
        ' A random ten-digit title gives AppActivate a unique window title to find and bring to
        ' the front.
        Menu.Text = GetRandomString(10, "0", "1", "2", "3", "4", "5", "6", "7", "8", "9")
        AppActivate(Menu.Text)
        ' Loops on message pumping until the popup hides itself, which makes the non-modal popup
        ' behave like a blocking dialog.
        While Menu.Visible
            System.Threading.Thread.Sleep(1)
            My.Application.DoEvents()
        End While
        If Not Menu.Clicked Then
            Exit Sub
        End If

        ' Checked tags are joined with "||" and the trailing pipes trimmed, so "5||7||" is stored
        ' as "5||7". With nothing checked, an empty string is stored.
        Dim NewLOB As New System.Text.StringBuilder
        Dim MyCom As New System.Text.StringBuilder
        For i2 As Integer = 0 To Menu.Items.Count - 1
            If Menu.Items(i2).Checked Then
                NewLOB.Append(Menu.Items(i2).Tag & "||")
            End If
        Next
        For I As Integer = 0 To SelIdx.Length - 1
            MyCom.Append("UPDATE `news` SET `linkedobjects` = '" & NewLOB.ToString.TrimEnd("|"c).Replace("\", "\\").Replace("'", "\'") & "' WHERE `id` =" & MyNews(NewsIndixes(SelIdx(I))).Tag & ";" & vbCrLf)
        Next
        SQLobj2.ExecuteSQL(MyCom.ToString, False)
        ToolStripButton1_Click(Me, Nothing)
    End Sub
    ''' <summary>
    ''' Pumps messages 26 times with 1 ms sleeps after a page finishes loading, then sets
    ''' LoadCompleate.
    ''' </summary>
    Private Sub WebBrowser1_DocumentCompleted(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs)
        For i2 As Integer = 0 To 25
            My.Application.DoEvents()
            System.Threading.Thread.Sleep(1)
        Next
        LoadCompleate = True
    End Sub

    ''' <summary>
    ''' Opens a BrowseTec window pointed at a fixed local page.
    ''' </summary>
    Private Sub ToolStripButton2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton2.Click
        Dim t As New BrowseTec
        t.WebBrowser1.Navigate("localhost/test4.php")
        t.Show()
    End Sub
#End If
End Class
End Namespace
