' Loads per-user daily traffic rows from the trafofday table for a chosen date range and shows
' them in the virtual FastList and in four bar graphs. The reload handler builds the user filter
' and date bounds, fetches rows into FastDATA and, if the setting asks for it, merges them into
' monthly rows. It then stores the range in MyDate_1 and MyDate_2 and calls FillGraph3 once for
' received and once for sent traffic. FillGraph3 reads FastDATA and those two dates, so it must
' run after a load. The date pickers, F5 and column clicks all lead back into the reload or
' FillList3.
Imports MySqlHelper = MySql.Data.MySqlClient.MySqlHelper

' The activity window's code, one copy for both consoles: the server program (003_ZentaLia)
' links these files, where the class stands in the ZentaLia namespace (Mikrotik).
#If Mikrotik Then
Namespace ZentaLia
#End If
Partial Class Activity
    Inherits System.Windows.Forms.Form

    Private Sub ToolStripButton11_Click(sender As Object, e As EventArgs) Handles ToolStripButton11.Click
        On Error Resume Next
        FastList.VirtualListSize = 0 'обязательно очищать список, т.к. если там неприлично много строк - лист не сможет перерисоваться
        FastDATA.Clear() 'очищаем быстрые данные
        GC.Collect(GC.MaxGeneration)
        ToolStripButton11.Enabled = False
        StatusLabel3.Text = Strings(338) '«Загрузка»
        Me.Cursor = Cursors.WaitCursor
        WaitPanel.Visible = True
        Application.DoEvents()
        EnableDoubleBuffer(FastList)
        If Processing3 Then Exit Sub
        Processing3 = True
        FlowList.VirtualListSize = 0
        ' Defaults to the first of the current month: on the 17th, 17 - 1 = 16 days are
        ' subtracted.
        Dim Date1 As DateTime = DateAdd(DateInterval.Day, -Today.Day + 1, Today)
        If IsDate(MyDate1.Text) Then Date1 = MyDate1.Text
        ' Tomorrow at 00:00 is the default end, so the upper bound still covers the whole of
        ' today.
        Dim Date2 As DateTime = DateAdd(DateInterval.Day, +1, Today)
        If IsDate(MyDate2.Text) Then Date2 = MyDate2.Text
        If Date1 > Date2 Then
            Dim tmp As DateTime = Date1
            Date1 = Date2
            Date2 = tmp
        End If
        Dim mydate3 As DateTime = Now
        ' For each selected user, a condition is added with the name escaped for MySQL, joined
        ' with "or", for example "(user_name='a' or user_name='b') and ".
        Dim WhereClient As String = "" : If Not AllClients Then
            Dim UsrList = New List(Of String)
            For Each usr_name As String In Usr
                UsrList.Add("user_name='" & MySqlHelper.EscapeString(usr_name) & "'")
            Next
            WhereClient = "(" & Join(UsrList.ToArray, " or ") & ") and "
        End If : If WhereClient.Length < 10 Then WhereClient = ""
        ' FillGraph3 reads these two fields later, to size and fill its time slots.
        MyDate_1 = Date1
        MyDate_2 = Date2
        FlowDATA = Nothing
        ' A fresh connection is made only when there is none, or when it is neither open nor still
        ' connecting.
        If IsNothing(SQLObj2) OrElse (Not (SQLObj2.con.State = ConnectionState.Open) And Not (SQLObj2.con.State = ConnectionState.Connecting)) Then 'конект не открыт
            SQLObj2 = GetNewSQLConnection(False, WaitLBL)
        End If
        If IsNothing(SQLObj2) Then
            MsgBox(Strings(770), MsgBoxStyle.Exclamation)
        ElseIf Not SQLObj2.isConnected Then
            MsgBox(Strings(770), MsgBoxStyle.Exclamation)
        Else
            ' The `day` column is compared as UNIX time, so both ends are converted and put into
            ' the query as plain numbers.
            Dim unx1 As Integer = DateToUNIXtime(Date1)
            Dim unx2 As Integer = DateToUNIXtime(Date2)

            Dim Query As String = _
                "SELECT * FROM trafofday WHERE {0} (`day` >= {1} and `day` <= {2}) GROUP BY `user_name`, `day`;"

            Query = String.Format(Query, WhereClient, unx1, unx2)
            Dim Rows As List(Of Object()) = WaitBGsql(New SQL_BG(SQLObj2, Query), False, Me, WaitLBL)
            FastDATA = If(IsNothing(Rows), Nothing, New List(Of Object)(Rows))

            ' Monthly merge: the loop keeps one open run (user, first date seen, rx and tx sums)
            ' and flushes it when the user changes or the month or year changes. It relies on each
            ' user's rows coming together in day order.
            If MyParams.FastTrafPeriod = 1 Then ' Объединяем по месяцам
                Dim CashStr As Object
                Dim MyList As New List(Of Object)

                ' FastUID = 0 means that no run is open yet.
                Dim FastUID As Int64 = 0, rx As Single = 0, tx As Single = 0, CashDate As DateTime = Nothing

                For x = 0 To FastDATA.Count - 1
                    CashStr = FastDATA(x)
                    ' A new user closes the current run. Its timestamp is the first day seen in
                    ' that run, not the first of the month.
                    If CashStr(0) <> FastUID And FastUID <> 0 Then 'Сброс и новый UID
                        MyList.Add({FastUID, DateToUNIXtime(CashDate), Math.Round(rx, 2, MidpointRounding.AwayFromZero), Math.Round(tx, 2, MidpointRounding.AwayFromZero)})
                        rx = 0 : tx = 0
                        CashStr = FastDATA(x) : CashDate = DateFromUNIXtime(CLng(CashStr(1)))
                        CashStr = FastDATA(x) : FastUID = CLng(CashStr(0))
                    Else
                        If FastUID = 0 Then 'первый запуск
                            CashStr = FastDATA(x) : FastUID = CLng(CashStr(0))
                            CashStr = FastDATA(x) : CashDate = DateFromUNIXtime(CLng(CashStr(1)))
                        Else
                            ' Same user in another month, for example rows on 3 Jan (rx 1.5) and
                            ' 20 Jan (rx 2.25) followed by 2 Feb: the January run flushes with rx
                            ' 3.75 and the 3 Jan timestamp.
                            If (DateFromUNIXtime(CLng(FastDATA(x)(1))).Month <> CashDate.Month) Or (DateFromUNIXtime(CLng(FastDATA(x)(1))).Year <> CashDate.Year) Then
                                MyList.Add({FastUID, DateToUNIXtime(CashDate), Math.Round(rx, 2, MidpointRounding.AwayFromZero), Math.Round(tx, 2, MidpointRounding.AwayFromZero)})
                                rx = 0 : tx = 0
                                CashStr = FastDATA(x) : CashDate = DateFromUNIXtime(CLng(CashStr(1)))
                                CashStr = FastDATA(x) : FastUID = CLng(CashStr(0))
                            End If
                        End If
                    End If
                    'суммируем
                    rx += FastDATA(x)(2)
                    tx += FastDATA(x)(3)
                Next
                ' The last run is never closed inside the loop, so it is flushed here.
                If FastUID <> 0 Then MyList.Add({FastUID, DateToUNIXtime(CashDate), Math.Round(rx, 2, MidpointRounding.AwayFromZero), Math.Round(tx, 2, MidpointRounding.AwayFromZero)})
                FastDATA.Clear()
                FastDATA = MyList
            End If

            ' The virtual list size is set only after FillList3, so row requests run against the
            ' rebuilt data.
            FillList3() : FastList.VirtualListSize = FastDATA.Count
        End If
        Processing3 = False
        ToolStripButton11.Enabled = True
        Me.Cursor = Cursors.Default
        StatusLabel3.Text = ""
        WaitPanel.Visible = False
        GC.Collect(GC.MaxGeneration)
        Processing3 = False
        Application.DoEvents()
        ' Graph pair 0 sums column 2 (received); pair 1 sums column 3 (sent).
        FillGraph3(0, 0, Strings(364))
        FillGraph3(1, 1, Strings(365))
        Activity_Resize(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Sums the column 2 + TrafIdent of FastDATA per client and per day or month slot. It draws the
    ''' per-client totals on the first graph of the pair chosen by MyZG, and the per-slot totals on
    ''' the second graph.
    ''' </summary>
    Friend Sub FillGraph3(ByVal MyZG As Integer, ByVal TrafIdent As Integer, ByVal Title As String)
        On Error Resume Next
        Dim UserList As New List(Of String)
        If AllClients Then
            For x = 0 To UsersArray.Count - 1
                UserList.Add(UsersArray.Item(x).Autorize.Client)
            Next
        Else
            Dim Str As New System.Text.StringBuilder
            For Each MyUSR As String In Usr
                Dim U As User = FindUSRindexFromShortGUID3(MyUSR, 0)
                If Not IsNothing(U) Then UserList.Add(U.Autorize.Client)
            Next
        End If
        '***********************Подсчет объемов***************************
        Dim cashint As Integer
        Dim CashStr As Object
        Dim UsrIndex As Integer
        Dim ListIndex As Integer
        Dim StepIndex As Integer = 0 'количество колонок в динамике - по дням или месяцам

        If Me.ДеньToolStripMenuItem.Checked Then '***ПО ДНЯМ
            Dim myT As TimeSpan = MyDate_2 - MyDate_1
            ' This is the upper array bound, not the count. A span from the 1st 00:00 to the 16th
            ' 00:00 is 15 days, giving slots 0..15, since the end date is inclusive.
            StepIndex = myT.TotalDays
        Else '***ПО МЕСЯЦАМ
            ' DateDiff counts month boundaries: 15 Jan to 3 Mar gives 2, so slots 0..2.
            StepIndex = DateDiff("m", MyDate_1, MyDate_2)
        End If

        ' One total per client, in UserList order. Rows whose user is not in UserList are skipped.
        Dim AmountList(UserList.Count - 1) As Decimal ' AmountList массив для хранения информации об объеме по клиентам в кол-ве UserList.Count
        Dim AmountListByStep(StepIndex) As Decimal ' AmountListByStep массив для хранения общего объема по времени

        For cashint = 0 To FastDATA.Count - 1
            UsrIndex = -1
            ' Only numeric first columns are looked up, and UsrIndex stays -1 for unknown users.
            CashStr = FastDATA(cashint) : If IsNumeric(CashStr(0)) Then UsrIndex = FindUSRindexFromShortGUID2(CashStr(0))
            If UsrIndex > -1 Then 'брать ли этот объект в расчет?
                ' Matching is by client name, so users sharing a client name add into the first
                ' such slot.
                ListIndex = UserList.IndexOf(UsersArray.Item(UsrIndex).Autorize.Client) ' находим индекс в массиве
                '***НАЙДЕН НУЖНЫЙ ИНДЕКС ***
                If ListIndex > -1 Then
                    AmountList(ListIndex) += FastDATA(cashint)(2 + TrafIdent) ' подсчет объема
                    Dim StepIndexLocal As Integer = -1
                    If Me.ДеньToolStripMenuItem.Checked Then
                        Dim myT As TimeSpan = DateFromUNIXtime(CLng(FastDATA(cashint)(1))) - MyDate_1
                        ' Converting the Double to Integer rounds rather than truncates. Midnight
                        ' rows give whole days, so the slot is exact.
                        StepIndexLocal = myT.TotalDays
                    Else ' по месяцам
                        Dim tmp_d As DateTime = DateFromUNIXtime(CLng(FastDATA(cashint)(1)))
                        StepIndexLocal = DateDiff("m", MyDate_1, tmp_d)
                    End If
                    AmountListByStep(StepIndexLocal) += FastDATA(cashint)(2 + TrafIdent)
                End If
            End If
        Next
        'Сортировка массивов
        Dim br(AmountList.Length - 1) As SortArr
        ' Each total is paired with its UserList index, so the labels can follow the values
        ' through the sort.
        For x = 0 To AmountList.Length - 1
            br(x) = New SortArr
            br(x).id = x
            br(x).val_int = AmountList(x)
        Next
        ' The order comes from the comparer mx. Reading the result backwards fills the values from
        ' the last element to the first.
        Array.Sort(br, AddressOf mx)
        Dim MySmallList As New List(Of Decimal)
        Dim ClientsList(AmountList.Length - 1) As String
        ' Value i comes from br(Count - 1 - i), and its label is written to the same index i, so
        ' each label stays next to its value.
        For x = AmountList.Length - 1 To 0 Step -1
            MySmallList.Add(br(x).val_int)
            ClientsList(UserList.Count - 1 - x) = UserList(CInt(br(x).id))
        Next
        Dim ZC As ZedGraph.ZedGraphControl
        ' MyZG 0 picks the Rx controls, and any other value picks Tx.
        If MyZG = 0 Then ZC = Zg1_Rx Else ZC = Zg1_Tx
        '*************Заполнение первого графика***************
        FillGraphBar(ZC, MySmallList.ToArray, GetRNDColor(0), Strings(366), 1, ClientsList, Me, Title)
        '******************************************************
        MySmallList.Clear() : UserList.Clear()
        ClientsList = Nothing
        br = Nothing
        GC.Collect(GC.MaxGeneration)
        ' All four graphs get a Y scale maximum of 25 and a vertical scroll bar, whichever pair
        ' was just drawn.
        Zg1_Rx.GraphPane.YAxis.Scale.Max = 25
        Zg1_Tx.GraphPane.YAxis.Scale.Max = 25
        Zg1_Rx.IsShowVScrollBar = True
        Zg1_Tx.IsShowVScrollBar = True
        Zg2_Rx.GraphPane.YAxis.Scale.Max = 25
        Zg2_Tx.GraphPane.YAxis.Scale.Max = 25
        Zg2_Rx.IsShowVScrollBar = True
        Zg2_Tx.IsShowVScrollBar = True


        ' The slot totals are not sorted, so br2(k).id always equals k and the timeline stays in
        ' order.
        Dim br2(AmountListByStep.Length - 1) As SortArr
        For x = 0 To AmountListByStep.Length - 1
            br2(x) = New SortArr
            br2(x).id = x
            br2(x).val_int = AmountListByStep(x)
        Next

        Dim MySmallList2 As New List(Of Decimal)
        Dim ClientsList2(AmountListByStep.Length - 1) As String
        ' Values and labels both run from the latest slot back to the first. With 3 slots the
        ' values are [s2, s1, s0] and the labels [d+2, d+1, d+0]. The date is turned into text
        ' through an implicit conversion.
        For x = AmountListByStep.Length - 1 To 0 Step -1
            MySmallList2.Add(br2(x).val_int)
            If Me.ДеньToolStripMenuItem.Checked Then  ' по дням
                ClientsList2(x) = MyDate_1.AddDays(br2(br2.Length - x - 1).id)
            Else ' по месяцам
                ' The month label is built from the slot number, again in reverse order.
                Dim meNOW As DateTime = MyDate_1.AddMonths(AmountListByStep.Length - 1 - x)
                ClientsList2(x) = GetMonthName(meNOW.Month) & " " & meNOW.Year
            End If
        Next

        If MyZG = 0 Then ZC = Zg2_Rx Else ZC = Zg2_Tx
        '*************Заполнение второго графика***************
        FillGraphBar(ZC, MySmallList2.ToArray, GetRNDColor(0), Strings(366), 1, ClientsList2, Me, Title)
        '******************************************************
        MySmallList2.Clear()
        ClientsList2 = Nothing
        br2 = Nothing
        GC.Collect(GC.MaxGeneration)
    End Sub

    ''' <summary>
    ''' Clicking the sorted column again flips the sign of DirectionSort3. A new column keeps the
    ''' current direction.
    ''' </summary>
    Private Sub FastList_ColumnClick(sender As Object, e As ColumnClickEventArgs) Handles FastList.ColumnClick
        On Error Resume Next
        If ColSort3 = e.Column Then
            DirectionSort3 = -DirectionSort3
        Else
            ColSort3 = e.Column
        End If
        FillList3()
        EnableDoubleBuffer(FastList)
    End Sub

    Private Sub FastList_DragDrop(sender As Object, e As DragEventArgs) Handles FastList.DragDrop
        ToolStrip3_DragDrop(sender, e)
    End Sub

    ''' <summary>
    ''' Only string data is accepted, and the drop is handled by the toolbar's own drop handler.
    ''' </summary>
    Private Sub FastList_DragEnter(sender As Object, e As DragEventArgs) Handles FastList.DragEnter
        If e.Data.GetDataPresent("System.String") Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    ''' <summary>
    ''' F5 reloads. Ctrl is tracked here because KeyUp for A must know whether Ctrl is still held.
    ''' </summary>
    Private Sub FastList_KeyDown(sender As Object, e As KeyEventArgs) Handles FastList.KeyDown
        If e.KeyCode = Keys.F5 Then ToolStripButton11_Click(Me, Nothing)
        If e.KeyCode = Keys.ControlKey Then CtrlDown = True
    End Sub

    Private Sub FastList_KeyUp(sender As Object, e As KeyEventArgs) Handles FastList.KeyUp
        If e.KeyCode = Keys.ControlKey Then CtrlDown = False
        ' Ctrl+A sends a state message to the native list with item index -1 and state and mask 2,
        ' covering every virtual row without building ListViewItems.
        If e.KeyCode = Keys.A And CtrlDown Then
            Dim SelItem As New LVITEM
            SelItem.stateMask = 2
            SelItem.state = 2
            SendMessageLVI(CInt(FastList.Handle), 4139, -1, SelItem)
        End If
    End Sub

    ''' <summary>
    ''' The display row index goes through FastIndixes before GetFastItem, so the on-screen order
    ''' follows that array, not FastDATA.
    ''' </summary>
    Private Sub FastList_RetrieveVirtualItem(sender As Object, e As RetrieveVirtualItemEventArgs) Handles FastList.RetrieveVirtualItem
        e.Item = GetFastItem(FastIndixes(e.ItemIndex))
    End Sub

    Private Sub FastList_SelectedIndexChanged(sender As Object, e As EventArgs) Handles FastList.SelectedIndexChanged
    End Sub

    ''' <summary>
    ''' Start-date picker: on OK it sets the start, sets the end to one month later, and reloads.
    ''' </summary>
    Private Sub ToolStripButton9_Click(sender As Object, e As EventArgs) Handles ToolStripButton9.Click
        On Error Resume Next
        Dim myform As New CelendarFRM
        myform.ShowTime = True
        If IsDate(MyDate1.Text) Then
            myform.MonthCalendar1.SetDate(CDate(MyDate1.Text))
            Dim HH As String = CDate(MyDate1.Text).Hour, MM As String = CDate(MyDate1.Text).Minute
            ' Minutes are rounded down to a multiple of 5 and both fields padded to two digits, so
            ' 9:07 shows as "09" and "05".
            MM = CInt(MM) \ 5 * 5
            If HH.Length = 1 Then HH = "0" & HH
            If MM.Length = 1 Then MM = "0" & MM
            myform.HH.Text = HH : myform.MM.Text = MM
        Else
            myform.MonthCalendar1.SetDate(Today)
        End If
        If myform.ShowDialog = Windows.Forms.DialogResult.OK Then
            MyDate1.Text = myform.MonthCalendar1.SelectionRange.Start & " " & myform.HH.Text & ":" & myform.MM.Text
            ' The end gets only the date one month after the chosen day, with no time part.
            MyDate2.Text = myform.MonthCalendar1.SelectionRange.Start.AddMonths(1)

            ToolStripButton11_Click(Me, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' End-date picker: same rounding and padding as the start picker, but only MyDate2 changes
    ''' before the reload.
    ''' </summary>
    Private Sub ToolStripButton10_Click(sender As Object, e As EventArgs) Handles ToolStripButton10.Click
        Dim myform As New CelendarFRM
        myform.ShowTime = True
        If IsDate(MyDate2.Text) Then
            myform.MonthCalendar1.SetDate(CDate(MyDate2.Text))
            Dim HH As String = CDate(MyDate2.Text).Hour, MM As String = CDate(MyDate2.Text).Minute
            MM = CInt(MM) \ 5 * 5
            If HH.Length = 1 Then HH = "0" & HH
            If MM.Length = 1 Then MM = "0" & MM
            myform.HH.Text = HH : myform.MM.Text = MM

        Else
            myform.MonthCalendar1.SetDate(Today)
        End If
        If myform.ShowDialog = Windows.Forms.DialogResult.OK Then
            MyDate2.Text = myform.MonthCalendar1.SelectionRange.Start & " " & myform.HH.Text & ":" & myform.MM.Text
            ToolStripButton11_Click(Me, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Each check box shows or hides both graphs of its direction, then the layout is recomputed.
    ''' </summary>
    Private Sub ShowRx_CheckedChanged(sender As Object, e As EventArgs) Handles ShowRx.CheckedChanged
        On Error Resume Next
        Zg1_Rx.Visible = ShowRx.Checked
        Zg2_Rx.Visible = ShowRx.Checked
        Activity_Resize(Me, Nothing)
    End Sub

    Private Sub ShowTx_CheckedChanged(sender As Object, e As EventArgs) Handles ShowTx.CheckedChanged
        On Error Resume Next
        Zg1_Tx.Visible = ShowTx.Checked
        Zg2_Tx.Visible = ShowTx.Checked
        Activity_Resize(Me, Nothing)
    End Sub

    ''' <summary>
    ''' The Excel export runs first, then CleanExcelUp.
    ''' </summary>
    Private Sub ToolStripButton12_Click(sender As Object, e As EventArgs) Handles ToolStripButton12.Click
        WriteExcel2()
        CleanExcelUp()
    End Sub
End Class
#If Mikrotik Then
End Namespace
#End If
