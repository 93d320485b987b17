' Loads the card table into memory when the form is shown, then builds the display order of the
' virtual card list from it. The shown handler opens or reuses the SQL connection, runs one of
' three queries chosen by the menu, stores the rows in Cards and calls MakeFilter. MakeFilter
' fills CardsIndixes with the row indexes that pass the search text and the series and sell point
' filters, spreading the search across threads. It then sorts those indexes by the column in
' ColSort and the sign of DirectionSort. Column clicks, keyboard shortcuts and the cancel button
' feed back into this shared state.
Imports System.Threading
Imports System.Text.RegularExpressions 
Imports Microsoft.VisualBasic.CallType
Namespace ZentaLia
Partial Class CardsFRM
    Inherits System.Windows.Forms.Form

    Private Sub CardsFRM_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        On Error Resume Next
        ' Nothing is loaded while the list is disabled; the cancel handler below is what
        ' re-enables it.
        If CardsList.Enabled = False Then Exit Sub

        Cursor = Cursors.WaitCursor

        SearchBOX.Enabled = False

        FilterTime = Date.MaxValue 'Таймер фильтрации
        ToolStripButton2.Enabled = False
        ' An existing connection is reused only while isConnected holds; otherwise one new
        ' connection is tried, and on failure the search box and refresh button are re-enabled
        ' before leaving, since they were disabled above.
        If IsNothing(SQLobj) = True Then
            SQLobj = Core.GetNewSQLConnection(False, ToolStripStatusLabel3)
            If SQLobj.isConnected = False Then
                MsgBox(Core.Strings(770), MsgBoxStyle.Exclamation)
                Cursor = Cursors.Default
                SearchBOX.Enabled = True
                ToolStripButton2.Enabled = True
                Exit Sub
            End If
        Else
            If SQLobj.isConnected = False Then
                SQLobj = Core.GetNewSQLConnection(False, ToolStripStatusLabel3)
                If SQLobj.isConnected = False Then
                    MsgBox(Core.Strings(770), MsgBoxStyle.Exclamation)
                    Cursor = Cursors.Default
                    SearchBOX.Enabled = True
                    ToolStripButton2.Enabled = True
                    Exit Sub
                End If
            End If
        End If

        ToolStripStatusLabel1.Text = Core.Strings(125)
        Application.DoEvents()
        CardsList.BeginUpdate()

        Dim SQLq As String = ""

        ' If several modes are checked, the later line wins, and if none is, SQLq stays empty. All
        ' three queries select the same 14 columns, whose positions 0 to 13 are what MakeFilter
        ' indexes into; used and unused cards are told apart by comparing activatedate with the
        ' zero date.
        If ВсеКартыToolStripMenuItem.Checked = True Then SQLq = "SELECT cardno, cardlogin, cardpassword, cardpar, cardpar2, moneytype, createdate, `activatedate`, activator, params, isenabled, selling_point, series, `group` FROM cards"
        If ИспользованныеToolStripMenuItem.Checked = True Then SQLq = "SELECT cardno, cardlogin, cardpassword, cardpar, cardpar2, moneytype, createdate, `activatedate`, activator, params, isenabled, selling_point, series, `group` FROM cards WHERE activatedate > '0001-01-01 00:00:00'"
        If НеиспользованныеToolStripMenuItem.Checked = True Then SQLq = "SELECT cardno, cardlogin, cardpassword, cardpar, cardpar2, moneytype, createdate, `activatedate`, activator, params, isenabled, selling_point, series, `group` FROM cards WHERE activatedate ='0001-01-01 00:00:00'"

        Dim SendTime As Date = Now
        ' The rows returned through SQL_BG replace any earlier load in Cards.
        Cards = Core.WaitBGsql(New SQL_BG(SQLobj, SQLq), False, Me, ToolStripStatusLabel3)


        ' Records whether Cards now holds every card rather than the used or unused subset.
        AllCardsReaded = ВсеКартыToolStripMenuItem.Checked

        Dim ResTime As Integer = (Now - SendTime).TotalMilliseconds
        ToolStripStatusLabel3.Text = SQLobj.SQL_Status
        Application.DoEvents()

        ' MakeFilter's own BeginUpdate/EndUpdate pair nests inside the one opened above.
        MakeFilter()
        ToolStripStatusLabel1.Text = Core.Strings(126) & CardsList.Items.Count
        CardsList.Refresh()

        CardsList.Select() 'Вроде фикс для тарагона. Фокус притормаживает его.
        CardsList.EndUpdate()
        SearchBOX.Enabled = True
        ToolStripButton2.Enabled = True
        CardsFRM_Resize(Me, Nothing)

        Cursor = Cursors.Default

        ' A second, narrower query over cardno, cardlogin and series runs after the cursor is
        ' reset, with its result kept in Ret; the search box becomes visible only afterwards.
        Ret = SQLobj.ReadSQLQuery("SELECT `cardno`, `cardlogin`, `series` FROM `cards`;")
        Application.DoEvents()
        SearchBOX.Visible = True
    End Sub

    ''' <summary>
    ''' Works only on rows already in Cards and runs no query; it rebuilds CardsIndixes, the row
    ''' positions the virtual list shows, in display order.
    ''' </summary>
    Sub MakeFilter() 'Фильтр списка. Это то что происходит, когда жмешь на заголовки столбцов
        On Error Resume Next
        ' Re-entry guard: Application.DoEvents in the wait loop below lets column clicks and other
        ' events run mid-pass, and they would otherwise start a second pass over the same
        ' CardsIndixes.
        If NowFiltering = True Then
            Exit Sub
        End If


        ToolStripButton2.Enabled = False
        ToolStripProgressBar1.Value = 0
        ToolStripProgressBar1.Maximum = Cards.Count
        ToolStripProgressBar1.Visible = True

        CardsList.BeginUpdate()

        NowFiltering = True

        CardsIndixes.Clear()


        ' With no loaded rows, every UI change made above is undone before returning.
        If IsNothing(Cards) = True Then ToolStripButton2.Enabled = True : ToolStripProgressBar1.Visible = False : CardsList.EndUpdate() : NowFiltering = False : Exit Sub
        Dim startFiltering As Date = Now

        Dim FieldType As String = ""
        Dim FieldID As Byte = 0
        ' FieldID is not always the row position: SelPoint reads field 11, Series field 12 and
        ' ToGroup field 13, as the fill loop shows. An unknown Tag leaves FieldType empty, so no
        ' sort runs and the indexes keep their filter order.
        Select Case CardsList.Columns.Item(ColSort).Tag

            Case "No" : FieldID = 0 : FieldType = "INT"
            Case "LoginText" : FieldID = 1 : FieldType = "STR"
            Case "PassText" : FieldID = 2 : FieldType = "STR"
            Case "Par" : FieldID = 3 : FieldType = "INT"
            Case "Par2" : FieldID = 4 : FieldType = "INT"
            Case "Currency" : FieldID = 5 : FieldType = "STR"
            Case "CreationDate" : FieldID = 6 : FieldType = "DAT"
            Case "ActivationDate" : FieldID = 7 : FieldType = "DAT"
            Case "Activator" : FieldID = 8 : FieldType = "STR"
            Case "ToTariff" : FieldID = 9 : FieldType = "INT"
            Case "ToGroup" : FieldID = 13 : FieldType = "INT"
            Case "SelPoint" : FieldID = 10 : FieldType = "INT"
            Case "Series" : FieldID = 11 : FieldType = "INT"

        End Select


        ' Searching runs only when the box holds something other than the placeholder text from
        ' Core.Strings(127).
        If SearchBOX.Text <> Core.Strings(127) And SearchBOX.Text <> "" Then
            Err.Description = ""
            Dim Search_Str As String = "*" & SearchBOX.Text & "*"
            ' A trial match against a dummy string: a pattern that Like cannot parse, such as one
            ' with an unclosed bracket, raises an error that On Error Resume Next turns into a
            ' non-empty Err.Description, which sets AlternativeSearch for the sorters.
            Dim chk = "a" Like Search_Str
            Dim AlternativeSearch As Boolean = Err.Description.Length > 0

            'Параллельный алгоритм сортировки
            Dim CPUcount As Integer = Environment.ProcessorCount
            Dim Sorters As New List(Of CardsSorter)
            ' Splits row indexes into contiguous ranges, one per processor. For 10 cards and 4
            ' processors, CardsPerCPU is 9 \ 4 = 2, giving 0-2, 3-5, 6-8 and 9-11, which is
            ' clipped to 9. With fewer cards than processors, the later ranges start past their
            ' StopIndex.
            Dim CardsPerCPU As Integer = (Cards.Count - 1) \ CPUcount
            Dim index As Integer = -1
            For i = 0 To CPUcount - 1
                Dim s As New CardsSorter
                Sorters.Add(s)

                s.Search_Str = Search_Str
                s.AlternativeSearch = AlternativeSearch
                s.SearchBOX = SearchBOX.Text
                s.SeriesFilter = SeriesFilter
                ' All sorters share one Cards list but each gets its own CardsIndixes, so the
                ' results are merged only after every thread ends.
                s.Cards = Cards

                s.CardsIndixes = New List(Of Integer)
                s.StartIndex = index + 1
                s.StopIndex = s.StartIndex + CardsPerCPU
                If s.StopIndex > Cards.Count - 1 Then s.StopIndex = Cards.Count - 1 'Ограничение максимальным числом
                index = s.StopIndex

                Dim t As New Thread(AddressOf s.GoSort)
                t.Start()
            Next

            ' The UI thread polls instead of joining. It sums each sorter's Result into the bar,
            ' whose Maximum is Cards.Count, and pumps messages so the form stays responsive.
            Do While AllThreadFinished(Sorters) = False 'Нужно ожидание с обновлением индикаторов
                Dim Completed As Integer = 0
                For i = 0 To CPUcount - 1
                    Completed = Completed + Sorters(i).Result
                Next
                ToolStripProgressBar1.Value = Completed
                Application.DoEvents()
                Threading.Thread.Sleep(1)
            Loop


            ' Appending in sorter order follows the ascending ranges.
            For i = 0 To CPUcount - 1
                CardsIndixes.AddRange(Sorters(i).CardsIndixes)
            Next
            ' The series filter is handed to the sorters, but the sell point filter is applied
            ' here, walking backwards so that RemoveAt never shifts entries not yet checked.
            If SellPointsFilter.Count > 0 Then
                For i = CardsIndixes.Count - 1 To 0 Step -1
                    If SellPointsFilter.IndexOf(Cards(CardsIndixes(i))(11)) = -1 Then CardsIndixes.RemoveAt(i)
                Next
            End If

        Else
            ' Without search text, only the series (field 12) and sell point (field 11) filters
            ' apply, and an empty filter list lets every row through.
            For i = 0 To Cards.Count - 1
                If SeriesFilter.Count > 0 Then If SeriesFilter.IndexOf(Cards(i)(12)) = -1 Then Continue For
                If SellPointsFilter.Count > 0 Then If SellPointsFilter.IndexOf(Cards(i)(11)) = -1 Then Continue For
                CardsIndixes.Add(i)
            Next

        End If

        'Сортируем индексы

        Dim ARR(CardsIndixes.Count - 1) As Core.SortStruct2

        ' Pairs each kept row index with its sort value, so Array.Sort reorders the indexes
        ' without touching Cards.
        For i = 0 To CardsIndixes.Count - 1
            ARR(i) = New Core.SortStruct2
            ARR(i).id = CardsIndixes(i)

            Select Case FieldID
                Case 0 : ARR(i).val_int = Cards(CardsIndixes(i))(0)
                Case 1 : ARR(i).val_str = Cards(CardsIndixes(i))(1)
                Case 2 : ARR(i).val_str = Cards(CardsIndixes(i))(2)
                Case 3 : ARR(i).val_int = Cards(CardsIndixes(i))(3)
                Case 4 : ARR(i).val_int = Cards(CardsIndixes(i))(4)
                Case 5 : ARR(i).val_str = Cards(CardsIndixes(i))(5)

                ' A value that is not a date sorts as Nothing, which is Date.MinValue.
                Case 6 : If IsDate(Cards(CardsIndixes(i))(6)) = False Then ARR(i).val_date = Nothing : Else : ARR(i).val_date = Cards(CardsIndixes(i))(6)
                Case 7 : If IsDate(Cards(CardsIndixes(i))(7)) = False Then ARR(i).val_date = Nothing : Else : ARR(i).val_date = Cards(CardsIndixes(i))(7)

                Case 8 : ARR(i).val_str = Cards(CardsIndixes(i))(8)
                Case 9 : ARR(i).val_int = Cards(CardsIndixes(i))(9)
                Case 10 : ARR(i).val_int = Cards(CardsIndixes(i))(11)
                Case 11 : ARR(i).val_int = Cards(CardsIndixes(i))(12)
                Case 13 : ARR(i).val_int = Cards(CardsIndixes(i))(13)
            End Select
        Next

        Select Case FieldType
            Case "STR" : System.Array.Sort(ARR, New Comparison(Of Core.SortStruct2)(AddressOf Core.SortStruct2_CompareSTR))
            Case "INT" : System.Array.Sort(ARR, New Comparison(Of Core.SortStruct2)(AddressOf Core.SortStruct2_CompareINT))
            Case "DAT" : System.Array.Sort(ARR, New Comparison(Of Core.SortStruct2)(AddressOf Core.SortStruct2_CompareDAT))
        End Select


        ' A positive DirectionSort writes the array back reversed: with 3 entries, i = 2 fills
        ' position 0 and i = 0 fills position 2.
        If DirectionSort > 0 Then
            'Разворачиваем на 180й
            For i = CardsIndixes.Count - 1 To 0 Step -1
                CardsIndixes(CardsIndixes.Count - i - 1) = ARR(i).id
            Next
        Else
            For i = 0 To CardsIndixes.Count - 1
                CardsIndixes(i) = ARR(i).id
            Next
        End If

        ' The list is virtual, so its length comes directly from CardsIndixes.
        CardsList.VirtualListSize = CardsIndixes.Count

        ToolStripButton2.Enabled = True
        ToolStripProgressBar1.Visible = False
        ToolStripProgressBar1.Value = 0
        CardsList.EndUpdate()
        NowFiltering = False

        Dim FilteringTime As Integer = (Now - startFiltering).TotalMilliseconds
    End Sub

    Private Sub ToolStripButton3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton3.Click
        ' Escape on the list reaches here through the KeyUp handler.
        BreakSQL = True
        CardsList.Enabled = True

    End Sub


    Private Sub CardsList_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles CardsList.ColumnClick
        On Error Resume Next
        ' Clicking the current sort column flips the direction, while a new column keeps the
        ' current direction.
        If ColSort = e.Column Then DirectionSort = -DirectionSort
        ColSort = e.Column
        MakeFilter()
        CardsList.Refresh()
    End Sub

    Private Sub CardsList_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles CardsList.KeyDown
        On Error Resume Next
        Select Case e.KeyCode
            ' Ctrl is tracked in CtrlDown because the Ctrl+A, Ctrl+N and Ctrl+P shortcuts are
            ' checked on KeyUp.
            Case Keys.ControlKey : CtrlDown = True : Exit Sub
            Case Keys.Delete : УдалитьToolStripMenuItem_Click(Me, Nothing) : Exit Sub
            Case Keys.Enter : ИзменитьToolStripMenuItem_Click(Me, Nothing) : Exit Sub
            Case Keys.Space : ИзменитьToolStripMenuItem_Click(Me, Nothing) : Exit Sub
            Case Keys.F5 : ToolStripButton2_Click_1(Me, Nothing) : Exit Sub
            ' Pressing Up on the first item moves focus to the search box with its text selected.
            Case Keys.Up
                If CardsList.Items.Count > 0 Then
                    If CardsList.Items(0).Focused = True Then
                        SearchBOX.Focus()
                        SearchBOX.SelectAll()
                    End If
                End If

        End Select
    End Sub

    Private Sub CardsList_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles CardsList.KeyUp
        On Error Resume Next


        ' Selects every item with one LVM_SETITEMSTATE message, where index -1 applies the state
        ' to all items, instead of setting items one by one in the virtual list.
        If e.KeyCode = Keys.A And CtrlDown = True Then
            CardsList.BeginUpdate()
            Dim lvItem As New LVITEM

            lvItem.stateMask = 2  ' LVIS_SELECTED
            lvItem.state = 2      ' LVIS_SELECTED
            SendMessageLVI(CardsList.Handle.ToInt32, LVM_SETITEMSTATE, -1, lvItem)
            CardsList.EndUpdate()
        End If


        ' CtrlDown is cleared only when Ctrl itself is released, and only after the Ctrl+A check
        ' above.
        If e.KeyCode = Keys.ControlKey Then CtrlDown = False
        If e.KeyCode = Keys.N And CtrlDown = True Then NewCard_Click(Me, Nothing)
        If e.KeyCode = Keys.P And CtrlDown = True Then ToolStripButton4_Click(Me, Nothing)
        If e.KeyCode = Keys.Escape Then ToolStripButton3_Click(Me, Nothing)

        ' Refreshes the selected-item count after every key, as MouseUp does for the mouse.
        If CardsList.SelectedIndices.Count > 0 Then
            ToolStripStatusLabel2.Visible = True
            ToolStripStatusLabel2.Text = Core.Strings(128) & CardsList.SelectedIndices.Count
        Else
            ToolStripStatusLabel2.Visible = False
        End If
        CardsList_MouseClick(Me, Nothing)

    End Sub

    Private Sub CardsList_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles CardsList.MouseUp
        If CardsList.SelectedIndices.Count > 0 Then
            ToolStripStatusLabel2.Visible = True
            ToolStripStatusLabel2.Text = Core.Strings(128) & CardsList.SelectedIndices.Count
        Else
            ToolStripStatusLabel2.Visible = False
        End If
    End Sub

End Class
End Namespace
