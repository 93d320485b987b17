' Shows logon records from the `logons` table for a date range, for every client or only for users
' dropped onto UsrList2, in two virtual list views. ToolStripButton3_Click is the central reload:
' it builds the query from the date boxes and LinkedUsers and stores the rows in IP_Ret. FillList
' then computes the display order in IP_Indixes, and IPList_RetrieveVirtualItem reads that order
' for each visible row. Nearly every other handler (date presets, calendar buttons, drop, removal,
' balance top-up) changes an input and then calls the reload. Dragging selected users out of
' UsrList2 swaps the system arrow cursor, and RemoveTimer detects the release and removes them.
Imports System.Text
Namespace ZentaLia
Class AuthLog
    Public NowClosing As Boolean = False
    ''' <summary>
    ''' Polled every 25 ms once the form loads; it finishes a drag-out removal when the mouse button
    ''' is released.
    ''' </summary>
    Friend WithEvents RemoveTimer As New Timer
    ''' <summary>
    ''' Users shown in UsrList2 and used as the `user_id` filter when AllClients is unchecked; each
    ''' item's Tag holds the same User object.
    ''' </summary>
    Friend LinkedUsers As New List(Of User) ' Массив подключенных пользователей
    Private ColSort As Integer = 0 ' Колонка, по которой сортируется таблица
    ''' <summary>
    ''' Flipped on every column click. A positive value fills IP_Indixes in descending order, and a
    ''' negative value fills it in ascending order.
    ''' </summary>
    Private DirectionSort As Integer = 1 ' Направление сортировки
    ''' <summary>
    ''' Maps a visible IPList row position to a row index in IP_Ret.
    ''' </summary>
    Private IP_Indixes() As Integer = New Integer(0) {}
    ''' <summary>
    ''' 9999 marks that no drag is in progress; MouseMove measures the 10-pixel drag threshold from
    ''' these values.
    ''' </summary>
    Private DragStartedX As Single = 9999 ' Позиция курсора 
    Private DragStartedY As Single = 9999 ' при щелчке мыши по пользователю
    Private DragOverList As Boolean = False ' Курсор за пределами списка
    Private Btn1Down As Boolean = False ' М1 зажата
    ''' <summary>
    ''' Holds a copy of the standard arrow while the system cursor is replaced. A non-Nothing value
    ''' means the cursor must be restored.
    ''' </summary>
    Private SavedCursor As Icon ' Для сохранения курсора
    Private SQLObj As SQL
    ''' <summary>
    ''' Rows from the last query. The code reads column 0 as the owner id, 1 as a kind flag (0 for a
    ''' user, otherwise a cashier), 2 as Unix time, 3 as IP text and 4 as an image index, and it
    ''' writes the resolved owner name into column 5.
    ''' </summary>
    Private IP_Ret As List(Of Object())
    ' Заполняет массив сортировки id
    Public Sub FillList()
        On Error Resume Next
        Dim sType As String
        ' Above 999999 rows no sort is done: the indices are just reversed, so row 0 shows the
        ' last IP_Ret entry, and the headers stop accepting clicks.
        If IPList.VirtualListSize > 999999 Then
            ReDim IP_Indixes(IPList.VirtualListSize - 1)
            For a = 0 To IP_Indixes.Length - 1
                IP_Indixes(IP_Indixes.Length - a - 1) = a
            Next
            If IP_Indixes.Length > 999999 Then
                IPList.HeaderStyle = ColumnHeaderStyle.Nonclickable
            End If
            Exit Sub
        Else
            IPList.HeaderStyle = ColumnHeaderStyle.Clickable
        End If
        ' One entry per IP_Ret row. Each entry keeps its original index in id plus the key for the
        ' current ColSort column, so sorting the entries yields the display order.
        Dim SortArr(IPList.VirtualListSize - 1) As SortArr ' Тут будут отсортированные данные
        sType = ""
        For p = 0 To SortArr.Length - 1
            SortArr(p) = New SortArr
            SortArr(p).id = p ' Записываем индекс
            Select Case ColSort
                Case 0
                    SortArr(p).val_date = DateFromUNIXtime(IP_Ret(p)(2))
                    sType = "DAT"
                Case 1
                    ' Column 5 caches the owner name. An empty value found here is resolved
                    ' through the user or cashier lookup, chosen by the kind flag, so the sort key
                    ' matches the name IPList displays.
                    If IsNothing(IP_Ret(p)(5)) Then
                        IP_Ret(p)(5) = ""
                        If CInt(IP_Ret(p)(1)) = 0 Then
                            Dim UID As User = FindIndexCore.FindUSRindexFromShortGUID(IP_Ret(p)(0), 0, Nothing) ' Ищем UID
                            If Not IsNothing(UID) Then ' Нашли
                                IP_Ret(p)(5) = UID.Autorize.Client
                            End If
                        Else
                            Dim CIndex As Settings.CashierInfo = FindIndexCore.FindCashierIndexFromGUID(IP_Ret(p)(0))
                            If Not IsNothing(CIndex) Then
                                IP_Ret(p)(5) = CIndex.CashierFIO
                            End If
                        End If
                    End If
                    SortArr(p).val_str = IP_Ret(p)(5)
                    sType = "STR"

                Case 2
                    SortArr(p).val_int = ConvertIPtoINT2(IP_Ret(p)(3))
                    sType = "INT"
            End Select
        Next
        ' sType keeps the value set by the last row's Case. For an empty result or an unhandled
        ' column it stays "", and the entries remain in query order.
        Select Case sType
            Case "STR"
                Array.Sort(SortArr, Function(a, b) String.Compare(a.val_str, b.val_str))
            Case "INT" ' Сортируем по интовому значению
                Array.Sort(SortArr, Function(a, b) Decimal.Compare(a.val_int, b.val_int))
            Case "DAT"
                Array.Sort(SortArr, Function(a, b) Core.CompareDate(a.val_date, b.val_date))
        End Select
        ReDim IP_Indixes(SortArr.Length - 1)
        ' Example: if sorted ids are 7,2,5, a positive direction walks i from 2 down to 0 and
        ' gives IP_Indixes 5,2,7, while a negative direction copies 7,2,5.
        If DirectionSort > 0 Then
            For i = IP_Indixes.Length - 1 To 0 Step -1
                IP_Indixes(IP_Indixes.Length - i - 1) = SortArr(i).id
            Next
        Else
            For i = 0 To IP_Indixes.Length - 1
                IP_Indixes(i) = SortArr(i).id
            Next
        End If
    End Sub

    Private Sub AuthLog_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        ' Re-synchronises the user list size with the current mode each time the form gains focus,
        ' and the form stays disabled while Locked is set.
        If AllClients.Checked Then
            UsrList2.VirtualListSize = 1 ' Отчет для всех клиентов
        Else
            UsrList2.VirtualListSize = LinkedUsers.Count ' Список клиентов в отчёте 
        End If
        Enabled = Not Locked
    End Sub

    Private Sub AuthLog_Load(sender As Object, e As EventArgs) Handles Me.Load
        RemoveTimer.Interval = 25
        RemoveTimer.Enabled = True
    End Sub

    Private Sub UsrList2_DoubleClick(sender As Object, e As EventArgs) Handles UsrList2.DoubleClick
        ПополнитьБалансToolStripMenuItem_Click(Me, Nothing)
    End Sub

    Private Sub UsrList2_DragDrop(sender As Object, e As DragEventArgs) Handles UsrList2.DragDrop
        On Error Resume Next
        ' The drop carries string keys into UsersArray. With On Error Resume Next, a key that
        ' fails to resolve just skips its Add.
        Dim UStrArr() As String = e.Data.GetData("System.String")
        Dim Index As Integer = 0
        Dim NewItems As New List(Of ListViewItem)
        For Each s As String In UStrArr
            LinkedUsers.Add(UsersArray(s))
        Next
        MakeCap()
        ' Dropping users switches the report from all clients to the linked users before
        ' reloading.
        If AllClients.Checked Then
            AllClients.Checked = False
            ToolStripButton3_Click(Me, Nothing)
            Exit Sub
        End If
        ToolStripButton3_Click(Me, Nothing) ' Обновляем таблицу по старым параметрам
    End Sub

    Private Sub UsrList2_DragEnter(sender As Object, e As DragEventArgs) Handles UsrList2.DragEnter
        If e.Data.GetDataPresent("System.String") Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    Private Sub UsrList2_KeyDown(sender As Object, e As KeyEventArgs) Handles UsrList2.KeyDown
        If e.KeyCode = Keys.Delete Then УдалитьИзОтчётаToolStripMenuItem_Click(Me, Nothing)
        If e.KeyCode = Keys.Return Then ПополнитьБалансToolStripMenuItem_Click(Me, Nothing)
        If e.KeyCode = Keys.Space Then РедактироватьToolStripMenuItem_Click(Me, Nothing)
    End Sub

    Private Sub UsrList2_MouseDown(sender As Object, e As MouseEventArgs) Handles UsrList2.MouseDown
        If e.Button = MouseButtons.Left Then ' Включили режим перетаскивания
            DragStartedX = e.X
            DragStartedY = e.Y
        End If
    End Sub

    Private Sub UsrList2_MouseHover(sender As Object, e As EventArgs) Handles UsrList2.MouseHover
        DragOverList = False
    End Sub

    Private Sub UsrList2_MouseLeave(sender As Object, e As EventArgs) Handles UsrList2.MouseLeave
        DragOverList = True
    End Sub

    Private Sub UsrList2_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles UsrList2.MouseMove

        ' A drag counts only after the pointer moves more than 10 pixels on either axis from the
        ' MouseDown point with the left button held.
        If e.Button = Windows.Forms.MouseButtons.Left AndAlso ((Math.Abs(DragStartedX - e.X) > 10) Or (Math.Abs(DragStartedY - e.Y) > 10)) Then
            Btn1Down = True
            If UsrList2.SelectedIndices.Count > 0 Then ' В списке что-то выделено
                If Not IsNothing(SavedCursor) Then Exit Sub ' Курсор уже менялся ранее
                ' Меняем курсор
                Dim BagCursor As IntPtr = My.Resources.remove_cur2.GetHicon
                Dim ArrowCursor As IntPtr = Cursors.Arrow.CopyHandle
                SavedCursor = Icon.FromHandle(ArrowCursor)
                SetSystemCursor(BagCursor, 32512) ' OCR_NORMAL = 32512
            Else
                If Not IsNothing(SavedCursor) Then ' Курсор уже менялся ранее - вернём его обратно
                    SetSystemCursor(SavedCursor.Handle, 32512)
                    SavedCursor = Nothing
                End If
            End If
        Else
            If Not IsNothing(SavedCursor) Then
                SetSystemCursor(SavedCursor.Handle, 32512)
                SavedCursor = Nothing
            End If
        End If
    End Sub
    ' Сюда направляю все вызовы подготовки элемента
    Private Sub UsrList2_RetrieveVirtualItem(sender As Object, e As RetrieveVirtualItemEventArgs) Handles UsrList2.RetrieveVirtualItem
        Try
            ' In all-clients mode the list has a single placeholder row with image 3 and no Tag,
            ' so the handlers that read Tag exit early in that mode.
            If AllClients.Checked Then
                e.Item = New ListViewItem("Все клиенты", 3)
            Else
                e.Item = New ListViewItem(LinkedUsers(e.ItemIndex).Autorize.Client, 2)
            End If
            e.Item.Tag = If(Not AllClients.Checked, LinkedUsers(e.ItemIndex), Nothing)
        Catch ex As Exception
            ' A virtual list needs an item for every index, so a failed lookup (for example an
            ' index beyond LinkedUsers) still returns a placeholder.
            e.Item = RetGoodItem(UsrList2)
        End Try
    End Sub

    Private Sub UsrList2_RightToLeftChanged(sender As Object, e As System.EventArgs) Handles UsrList2.RightToLeftChanged

    End Sub

    Private Sub UsrList2_SelectedIndexChanged(sender As Object, e As EventArgs) Handles UsrList2.SelectedIndexChanged

    End Sub

    Friend Sub MakeCap()
        On Error Resume Next
        ' Builds the title as the caption text, " - ", and then the client names joined by ", ".
        ' Mid drops the final ", "; with no linked users that call fails and execution continues
        ' past it.
        Text = Strings(1107) + " - "
        If AllClients.Checked Then
            Text += Strings(442)
            Exit Sub
        End If
        ' Определяем количество клиентов и их имена
        Dim Aggreg As New Text.StringBuilder
        For a = 0 To LinkedUsers.Count - 1
            Aggreg.Append(LinkedUsers(a).Autorize.Client + ", ")
        Next
        Text += Mid(Aggreg.ToString, 1, Aggreg.ToString.Length - 2) ' Убираем лишнюю запятую после имени
        ' Обновляем таблицу
        UsrList2.VirtualListSize = LinkedUsers.Count
        AuthLog_Activated(Me, Nothing)
    End Sub

    Private Sub AllClients_CheckedChanged(sender As Object, e As EventArgs) Handles AllClients.CheckedChanged
        If AllClients.Checked Then
            UsrList2.VirtualListSize = 1 ' Список клиентов в отчёте 
        Else
            ' Sizes the user list when all-clients mode is turned off.
            UsrList2.VirtualListSize = If((LinkedUsers.Count - 1) >= 0, LinkedUsers.Count - 1, 0) ' Список клиентов в отчёте 
        End If
        UsrList2.Refresh()
        MakeCap()
    End Sub

    Private Sub ToolStripButton3_Click(sender As Object, e As EventArgs) Handles ToolStripButton3.Click
        On Error Resume Next
        ' Проверяем - если соединение живо, то не пересоздаём объект
        If IsNothing(SQLObj) Then
            SQLObj = New SQL("", False, True, False, True, False, False, False)
        Else
            If Not (SQLObj.con.State = ConnectionState.Open) And Not (SQLObj.con.State = ConnectionState.Connecting) Then
                SQLObj = New SQL("", False, True, False, True, False, False, False)
            End If
        End If
        If Not SQLObj.isConnected Then Exit Sub
        ' Загружаем список условий для запроса
        Dim TimeDiff As TimeSpan = Now - DateTime.UtcNow
        Dim HourDif As Single = TimeDiff.TotalHours
        ' Default range when a box holds no valid date: from one hour before the current minute to
        ' one minute after it.
        Dim Date1 As DateTime = Today.AddHours(Now.Hour).AddMinutes(Now.Minute - 60)
        If IsDate(DataText1.Text) Then
            Date1 = DataText1.Text
        End If
        Dim Date2 As DateTime = Today.AddHours(Now.Hour).AddMinutes(Now.Minute + 1)
        If IsDate(DataText2.Text) Then
            Date2 = DataText2.Text
        End If
        ' Swaps the bounds, so a reversed range still selects records.
        If Date1 > Date2 Then Dim TmpDate As DateTime : TmpDate = Date1 : Date1 = Date2 : Date2 = TmpDate
        ' Entered dates are local; subtracting the offset turns them into UTC before they become
        ' Unix seconds. For example, 12:00 at UTC+3 is queried as 09:00 UTC.
        Date1 = Date1.AddHours(-HourDif)
        Date2 = Date2.AddHours(-HourDif)
        Dim DateFrom As Long = DateToUNIXtime(Date1)
        Dim DateTo As Long = DateToUNIXtime(Date2)
        ' Теперь здесь загрузка данных
        Dim StbQ As New StringBuilder
        ' For linked users this produces "( `user_id` = a or `user_id` = b) and ", which is placed
        ' before the date conditions.
        If Not AllClients.Checked Then ' Конкретные пользователи
            StbQ.Append("(")
            Dim NeedOR As Boolean = False
            For p = 0 To LinkedUsers.Count - 1
                StbQ.Append(If(NeedOR, " or ", "") & " `user_id` = " & LinkedUsers(p).Autorize.ShortGUID)
                NeedOR = True
            Next
            StbQ.Append(") and ")
        End If
        IPList.BeginUpdate()
        SQLObj.AddFreeColumn = True
        ' The button stays disabled while WaitBGsql runs the query in the background and reports
        ' progress in MyProgress.
        ToolStripButton3.Enabled = False
        IP_Ret = WaitBGsql(New SQL_BG(SQLObj, "SELECT * FROM `logons` WHERE " + StbQ.ToString + " `actiondate`>=" + DateFrom.ToString + " and `actiondate`<=" + DateTo.ToString + ";"), False, Me, MyProgress)
        ToolStripButton3.Enabled = True
        ' VirtualListSize must be set before FillList, because FillList sizes its arrays from it.
        ' A null result gives an empty list.
        IPList.VirtualListSize = If(IsNothing(IP_Ret), 0, IP_Ret.Count)
        FillList() ' Обновляем порядок сортировки
        IPList.EndUpdate()
        MyProgress.Text = ""
    End Sub

    Private Sub УдалитьИзОтчётаToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles УдалитьИзОтчётаToolStripMenuItem.Click
        ' The single all-clients row has no user behind it to remove.
        If AllClients.Checked Then ' Не позволим удалить из таблицы
            Exit Sub
        End If
        If UsrList2.SelectedIndices.Count > 0 Then ' Сработает, если в списке что-то хоть выделено
            UsrList2.BeginUpdate() ' Отключаем обновление элементов
            ' Each selected row's Tag is removed from LinkedUsers; MakeCap then shrinks the list
            ' and the log is reloaded without those users.
            For s = UsrList2.SelectedIndices.Count - 1 To 0 Step -1
                LinkedUsers.Remove(UsrList2.Items(UsrList2.SelectedIndices(s)).Tag)
            Next
            MakeCap()
            UsrList2.EndUpdate() ' Включаем обновление элементов
            UsrList2.SelectedIndices.Clear()
            ToolStripButton3_Click(Me, Nothing)
        End If
    End Sub

    Private Sub ПополнитьБалансToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ПополнитьБалансToolStripMenuItem.Click
        Try
            If AllClients.Checked Then Exit Sub
            ' Selected positions in UsrList2 are translated into positions in UsersArray, the form
            ' MainFRM.AddCashLocal works with.
            Dim IND(UsrList2.SelectedIndices.Count - 1) As Integer
            UsrList2.SelectedIndices.CopyTo(IND, 0) ' Передаём список выделенных элементов
            For s = 0 To IND.Length - 1 ' Получаем реальные индексы, зная выделенные
                IND(s) = UsersArray.IndexOf(UsrList2.Items(IND(s)).Tag)
            Next
            MainFRM.AddCashLocal(IND)
            ' Pumps messages for about one second (101 steps of 10 ms) before reloading the log.
            For a = 0 To 100
                Threading.Thread.Sleep(10)
                Application.DoEvents()
            Next
            ToolStripButton3_Click(Me, Nothing)
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub

    Private Sub РедактироватьToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles РедактироватьToolStripMenuItem.Click
        Try
            If AllClients.Checked Then Exit Sub
            ' Uses the same index translation as the balance handler, but passes the result to
            ' MainFRM.EditUSR.
            Dim IND(UsrList2.SelectedIndices.Count - 1) As Integer
            UsrList2.SelectedIndices.CopyTo(IND, 0) ' Передаём список выделенных элементов
            For s = 0 To IND.Length - 1 ' Получаем реальные индексы, зная выделенные
                IND(s) = UsersArray.IndexOf(UsrList2.Items(IND(s)).Tag)
            Next
            MainFRM.EditUSR(IND, True, True)
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub

    Private Sub AuthLog_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        On Error Resume Next
        EnableDoubleBuffer(IPList)
        EnableDoubleBuffer(UsrList2)
        ' The first load runs once the form is visible, using the default one-hour range.
        ToolStripButton3_Click(Me, Nothing)
    End Sub

    Private Sub IPList_ColumnClick(sender As Object, e As ColumnClickEventArgs) Handles IPList.ColumnClick
        On Error Resume Next
        EnableDoubleBuffer(IPList)
        ' Any column click also flips the direction, so the first click sorts ascending, and a
        ' second click on the same column reverses it.
        ColSort = e.Column
        DirectionSort = -DirectionSort
        IPList.BeginUpdate()
        FillList()
        IPList.EndUpdate()
        IPList.Refresh()
    End Sub

    Private Sub IPList_DragDrop(sender As Object, e As DragEventArgs) Handles IPList.DragDrop
        UsrList2_DragDrop(sender, e)
    End Sub

    Private Sub IPList_DragEnter(sender As Object, e As DragEventArgs) Handles IPList.DragEnter
        UsrList2_DragEnter(sender, e)
    End Sub

    Private Sub IPList_RetrieveVirtualItem(sender As Object, e As RetrieveVirtualItemEventArgs) Handles IPList.RetrieveVirtualItem
        Try
            ' The row position goes through IP_Indixes, so the sort order applies without
            ' reordering IP_Ret.
            Dim indx As Integer = IP_Indixes(e.ItemIndex)
            Dim UserName As String = ""
            If CInt(IP_Ret(indx)(1)) = 0 Then
                Dim UID As User = FindIndexCore.FindUSRindexFromShortGUID(IP_Ret(indx)(0), 0, Nothing) ' Ищем UID
                If Not IsNothing(UID) Then ' Нашли
                    UserName = UID.Autorize.Client
                    ' Stores the resolved name in column 5, so a later name sort uses it without
                    ' another lookup.
                    IP_Ret(indx)(5) = UID.Autorize.Client
                End If
            Else
                Dim CIndex As Settings.CashierInfo = FindIndexCore.FindCashierIndexFromGUID(IP_Ret(indx)(0))
                If Not IsNothing(CIndex) Then
                    UserName = CIndex.CashierFIO
                    IP_Ret(indx)(5) = UserName
                End If
            End If
            Dim TimeDiff As TimeSpan = Now - DateTime.UtcNow
            Dim HourDif As Single = TimeDiff.TotalHours
            ' Adds the UTC offset back in seconds, so times display in local time, the inverse of
            ' the shift done when querying.
            Dim mtime As String = DateFromUNIXtime(CLng(IP_Ret(indx)(2)) + 3600 * HourDif).ToString
            ' Cashier rows (non-zero kind flag) use the image index from column 4 plus 4; user
            ' rows use column 4 as stored.
            Dim Item As New ListViewItem(mtime, If(CInt(IP_Ret(indx)(1)) > 0, CInt(IP_Ret(indx)(4)) + 4, CInt(IP_Ret(indx)(4))))
            Item.SubItems.AddRange(New ListViewItem.ListViewSubItem() {New ListViewItem.ListViewSubItem(Item, UserName), New ListViewItem.ListViewSubItem(Item, IP_Ret(indx)(3))})
            e.Item = Item
        Catch ex As Exception
            e.Item = RetGoodItem(IPList)
        End Try
    End Sub

    Private Sub IPList_SelectedIndexChanged(sender As Object, e As EventArgs) Handles IPList.SelectedIndexChanged

    End Sub

    Private Sub ToolStripButton1_Click(sender As Object, e As EventArgs) Handles ToolStripButton1.Click
        On Error Resume Next
        If IsDate(DataText1.Text) Then
            CelendarForm.MonthCalendar1.SetDate(DataText1.Text)
        Else
            CelendarForm.MonthCalendar1.SetDate(Date.Today)
        End If
        Dim dlg1 As DialogResult = CelendarForm.ShowDialog()
        If dlg1 = Windows.Forms.DialogResult.OK Then
            DataText1.Text = CelendarForm.MonthCalendar1.SelectionRange.Start
        End If
        ' The log reloads even when the calendar dialog is cancelled.
        ToolStripButton3_Click(Me, Nothing)
    End Sub

    Private Sub ToolStripButton2_Click(sender As Object, e As EventArgs) Handles ToolStripButton2.Click
        If IsDate(DataText2.Text) Then
            CelendarForm.MonthCalendar1.SetDate(DataText2.Text)
        Else
            CelendarForm.MonthCalendar1.SetDate(Date.Today)
        End If
        Dim dlg1 As DialogResult = CelendarForm.ShowDialog()
        If dlg1 = Windows.Forms.DialogResult.OK Then
            DataText2.Text = CelendarForm.MonthCalendar1.SelectionRange.Start
        End If
        ToolStripButton3_Click(Me, Nothing)
    End Sub

    Private Sub ЗаЧасToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ЗаЧасToolStripMenuItem.Click
        Dim NowTime As DateTime = Now
        Dim CurrentDay As Date = Today
        ' From the start of the current hour to the start of the next hour.
        DataText1.Text = CurrentDay.AddHours(NowTime.Hour).ToString("dd.MM.yyyy HH:mm")
        DataText2.Text = CurrentDay.AddHours(NowTime.Hour + 1).ToString("dd.MM.yyyy HH:mm")
        ToolStripButton3_Click(Me, Nothing)
    End Sub

    Private Sub ЗаСуткиToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ЗаСуткиToolStripMenuItem.Click
        DataText1.Text = Today
        DataText2.Text = Today.AddDays(1)
        ToolStripButton3_Click(Me, Nothing)
    End Sub

    Private Sub ЗаМесяцToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ЗаМесяцToolStripMenuItem.Click
        ' Example: on 17 March, AddDays(-16) gives 1 March and AddMonths(1) gives 1 April as the
        ' end.
        DataText1.Text = Today.AddDays(0 - Today.Day + 1)
        DataText2.Text = Today.AddDays(0 - Today.Day + 1).AddMonths(1)
        ToolStripButton3_Click(Me, Nothing)
    End Sub

    Private Sub ЗаГодToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ЗаГодToolStripMenuItem.Click
        DataText1.Text = Today.AddMonths(0 - Today.Month + 1).AddDays(0 - Today.Day + 1)
        ' Example on 17 March: AddDays(31-17+1) gives 1 April, and AddMonths(12-3) gives 1 January
        ' of next year.
        DataText2.Text = Today.AddDays(DateTime.DaysInMonth(Today.Year, Today.Month) - Today.Day + 1).AddMonths(12 - Today.Month)
        ToolStripButton3_Click(Me, Nothing)
    End Sub

    Private Sub ЗаПрошлыйГодToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ЗаПрошлыйГодToolStripMenuItem.Click
        DataText1.Text = Today.AddMonths(0 - Today.Month + 1).AddDays(0 - Today.Day + 1).AddYears(-1)
        ' The same year range as above, shifted back one year.
        DataText2.Text = Today.AddDays(DateTime.DaysInMonth(Today.Year, Today.Month) - Today.Day + 1).AddMonths(12 - Today.Month).AddYears(-1)
        ToolStripButton3_Click(Me, Nothing)
    End Sub

    Private Sub ЗаВсёВремяToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ЗаВсёВремяToolStripMenuItem.Click
        ' From 1 January 2010 to 1 January two years after the current year.
        DataText1.Text = Today.AddMonths(0 - Today.Month + 1).AddDays(0 - Today.Day + 1).AddYears(2010 - Today.Year)
        DataText2.Text = Today.AddDays(DateTime.DaysInMonth(Today.Year, Today.Month) - Today.Day + 1).AddMonths(12 - Today.Month).AddYears(1)
        ToolStripButton3_Click(Me, Nothing)
    End Sub

    Private Sub SelectTimeInterval_ButtonClick(sender As Object, e As EventArgs) Handles SelectTimeInterval.ButtonClick
        SelectTimeInterval.ShowDropDown()
    End Sub

    Private Sub RemoveTimer_Tick(sender As Object, e As EventArgs) Handles RemoveTimer.Tick
        ' NowMB1Presssed reports the live button state. A drag that is marked but no longer held
        ' is finished here, and its origin reset.
        If (NowMB1Presssed = False) And (Btn1Down = True) Then
            DragStartedX = 9999
            DragStartedY = 9999
            Btn1Down = False
            ' Selected users are removed only when the release happens after the pointer left
            ' UsrList2. The swapped cursor is restored before the removal reloads the log.
            If (DragOverList = True) And (UsrList2.SelectedIndices.Count > 0) Then
                SetSystemCursor(SavedCursor.Handle, 32512)
                SavedCursor = Nothing
                УдалитьИзОтчётаToolStripMenuItem_Click(Me, Nothing)
            End If
            DragOverList = False
        End If
    End Sub

    Private Sub AllClients_Click(sender As Object, e As EventArgs) Handles AllClients.Click
        ToolStripButton3_Click(Me, Nothing)
    End Sub

    Private Sub CButton_Click(sender As Object, e As EventArgs) Handles CButton.Click
        Me.Close()
    End Sub
End Class
End Namespace
