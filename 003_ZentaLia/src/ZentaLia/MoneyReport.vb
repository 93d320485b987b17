' Builds a per-client money report for a chosen number of recent months, shown on two tabs of
' virtual list views: one sums positive amounts and the other sums negative ones, each followed by
' a bold totals row and backed by a bar chart of the per-client totals. ToolStripButton3_Click
' drives each refresh. It rebuilds the month headers, reads the moneys table in batches, buckets
' each amount into a client row and a month column, and then passes the grids to MyCalculete,
' which turns them into list items. FillList then orders those items into the index arrays that
' the RetrieveVirtualItem handlers read. ReportItems/ReportIndixies and their "2" twins are the
' state shared by building, sorting and display, and they must be rebuilt together. The list on
' the active tab can be exported to Excel through COM automation or to text.
Imports System.ComponentModel
Imports ZedGraph
Namespace ZentaLia
Friend Class MoneyReport
    ''' <summary>
    ''' When True, every entry of UsersArray gets a report row and no user_name filter is added to
    ''' the query. When False, only users from Usr that are found in UsersArray are queried.
    ''' </summary>
    Public AllClients As Boolean
    ''' <summary>
    ''' In subset mode MyCalculete takes row names from this list by position, so the row order
    ''' follows Usr.
    ''' </summary>
    Public Property Usr As New List(Of User)

    Private Sub ReportSize_Click(sender As Object, e As EventArgs) Handles ReportSize.Click

    End Sub

    ''' <summary>
    ''' With no clients in Usr, the length passed to Mid is negative and the call fails; On Error
    ''' Resume Next then skips it, leaving the caption as the prefix and " - ". With clients "A" and
    ''' "B" the builder holds "A, B, " (6 characters), and Mid keeps the first 4, giving "A, B".
    ''' </summary>
    Public Sub SetCap()
        On Error Resume Next


        Me.Text = Strings(461) & " - "

        If AllClients Then

            Me.Text &= Strings(442)
            Return
        End If


        Dim Client_string As New Text.StringBuilder()

        For Q As Integer = 0 To Usr.Count - 1

            Client_string.Append(Usr(Q).Autorize.Client & ", ")

        Next

        Me.Text &= Mid(Client_string.ToString, 1, Client_string.ToString.Length - 2)

    End Sub

    ''' <summary>
    ''' Adds a 120-pixel name column, then one column per month for the number of months in
    ''' ReportSize.Text, then a 70-pixel totals column. The first month column is the current month
    ''' and each later one is a month earlier, so month column k shows grid index k - 1. Each month
    ''' column is tagged with a date in its month. Its width is 6.5 pixels per header character, so
    ''' a 20-character header gets 130 pixels.
    ''' </summary>
    Private Sub MakeHeaders(ByVal LVO As ListView)
        LVO.BeginUpdate()
        LVO.Columns.Clear()

        LVO.Columns.Add(Strings(447), 120)

        Dim MidDate As Date = Today
        Dim nowMW As Integer

        For Q As Integer = 1 To Int(ReportSize.Text)
            nowMW = CInt((GetMonthName(MidDate.Month) & ", " & CStr(MidDate.Year) & " " & Strings(501)).Length * 6.5)
            LVO.Columns.Add(GetMonthName(MidDate.Month) & ", " & CStr(MidDate.Year) & " " & Strings(501), nowMW)
            LVO.Columns(LVO.Columns.Count - 1).Tag = MidDate
            LVO.Columns(LVO.Columns.Count - 1).TextAlign = HorizontalAlignment.Center
            MidDate = MidDate.AddMonths(-1)

        Next

        LVO.Columns.Add(Strings(463), 70)

        ' This uses ResultList's column count even when LVO is ResultList2. It matches only
        ' because both lists receive identical headers and ResultList is rebuilt first.
        LVO.Columns(ResultList.Columns.Count - 1).TextAlign = HorizontalAlignment.Center

        LVO.EndUpdate()

    End Sub

    Private Sub ToolStripButton3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton3.Click
        Try

            ' ReportSize_TextChanged sets this colour from CheckInt. Any other colour means the
            ' typed text did not pass the check, so no report is built.
            If ReportSize.ForeColor <> Good_Data_Color Then
                MsgBox(Strings(462), vbExclamation)
                ReportSize.SelectAll()
                ReportSize.Focus()
                Return
            End If

            ' This value is saved so that MoneyReport_Load can restore the same month count when
            ' the form next opens.
            MyParams.LastMoneyReportSize = Int(ReportSize.Text)


            MakeHeaders(ResultList)
            MakeHeaders(ResultList2)

            ' The connection kept in SQLobj is reused across refreshes, and a new one is opened
            ' only when there is none or it has dropped.
            If IsNothing(SQLobj) OrElse Not SQLobj.isConnected Then

                SQLobj = GetNewSQLConnection(False, Nothing)
                If Not SQLobj.isConnected Then
                    MsgBox(Strings(770), vbExclamation)
                    Return

                End If
            End If

            If Not SQLobj.isConnected Then Return

            ' The chart toggle stays disabled while the report is built. The statement after the
            ' Try block re-enables it on both the normal and the exception path.
            ToolStripButton2.Enabled = False

            ' These are parallel lists with one entry per report row: the user's ShortGUID and
            ' that user's index in UsersArray. A money record's row is the position of its
            ' user_name in ClientsShortGUID.
            Dim ClientsShortGUID As New List(Of Int64)
            Dim ClientsLV_ID As New List(Of Integer)

            If AllClients Then
                For Q As Integer = 0 To UsersArray.Count - 1
                    ClientsShortGUID.Add(UsersArray(Q).Autorize.ShortGUID)
                    ClientsLV_ID.Add(Q)

                Next
            Else

                For Q As Integer = 0 To Usr.Count - 1
                    Dim nval As Integer = -1
                    nval = UsersArray.IndexOf(Usr(Q))
                    If nval > -1 Then
                        ClientsShortGUID.Add(UsersArray(nval).Autorize.ShortGUID)
                        ClientsLV_ID.Add(nval)
                    End If
                    If Q Mod 100 = 0 Then Application.DoEvents()
                Next

            End If

            Dim nowTime As Date = Now

            ' This goes back the chosen number of months and then to day 1 of that month. With 3
            ' months, the 15th of May becomes the 15th of February and then the 1st of February.
            ' The query covers that instant up to nowTime.
            Dim StartDate As Date = CDate(Today).AddMonths(-Int(ReportSize.Text))
            StartDate = StartDate.AddDays(-StartDate.Day + 1)

            Dim Client_string As New Text.StringBuilder()

            ' A user_name filter is built only for a subset of fewer than 256 clients; otherwise
            ' the time range alone limits the query. Three clients give "user_name=a or
            ' user_name=b or user_name=c or ", and Mid drops the trailing " or " (4 characters).
            If Not AllClients AndAlso ClientsShortGUID.Count < 256 Then
                For X As Integer = 0 To ClientsShortGUID.Count - 1


                    Client_string.Append("user_name=" & ClientsShortGUID(X) & " or ")


                Next
            End If

            Dim MySQLString As String = "SELECT `user_name`, `moneytime`, `cash`, `cash_name`, `value1`, `actball`, `client_login`, `uid`, `actionid`, `actionsubid`, `corrected`, `basevalue`, `actionsubsubid`, `moneytype` FROM moneys WHERE " & If(Client_string.ToString.Length > 0, "( " & Mid(Client_string.ToString, 1, Client_string.ToString.Length - 4) & ") and ", "") & " (moneytime >= " & DateToUNIXtime2(StartDate) & " and moneytime <" & DateToUNIXtime2(nowTime) & ")"

            GC.Collect(GC.MaxGeneration)

            ResultList.BeginUpdate()
            ResultList2.BeginUpdate()

            Cursor = Cursors.WaitCursor


            ToolStripButton3.Enabled = False
            Application.DoEvents()
            ' The old items are cleared and both virtual sizes are set to zero, so the lists do
            ' not ask for items from collections that are being rebuilt.
            ReportItems.Clear()
            ResultList.VirtualListSize = 0
            ReportItems2.Clear()
            ResultList2.VirtualListSize = 0
            ' Clears the flag that BreakCalc_Click sets; WriteToExcel also checks this flag to
            ' stop.
            NowClosing = False




            'Кол-во юзеров, считая узлы
            Dim Users_Count As Integer = UsersArray.Count - 1
            ' Users_Count is the upper bound of the row dimension. With all clients it is
            ' UsersArray.Count - 1, giving one row per user. In subset mode it is the count
            ' itself, so one extra row exists, which MyCalculete never reaches because it stops at
            ' Usr.Count.
            If Not AllClients Then
                Users_Count = ClientsLV_ID.Count
            End If
            'Кол-во строк - это кол-во юзеров
            'колонки, кол-во месяцев + итого
            Dim ResArr(Users_Count, ResultList.Columns.Count - 1) As Decimal
            ' Rows are clients and columns are month offsets from the current month; ResArr
            ' collects positive amounts and ResArr2 collects the rest. MyCalculete later
            ' overwrites column Columns.Count - 2 with each row's rounded total.
            Dim ResArr2(Users_Count, ResultList.Columns.Count - 1) As Decimal

            ' These four arrays are reallocated to the real row count before the chart code uses
            ' them.
            Dim DataArr_Result(Users_Count) As Decimal
            Dim DataArr_Result2(Users_Count) As Decimal


            Dim DataArr_Name(Users_Count) As String
            Dim DataArr_Name2(Users_Count) As String


            'теперь нам нужно проитерировать по всей БД, рассортировав данные по Месяцам - таким образом и найдём остатки.

            Dim Start_Pos As Integer = 0
            ' This is the batch size for the LIMIT paging. With 250000 matching rows the batches
            ' are 100000, 100000 and 50000, and the short last batch ends the loop. With exactly
            ' 200000 rows, a third query returns 0 rows and the loop also ends.
            Dim Iters As Integer = 100000


            Dim LineMoneys As List(Of Object())

            Do
                ' The ORDER BY on uid keeps the LIMIT pages stable between queries. A Nothing
                ' result restores the button and cursor and ends the loop, but the code after the
                ' loop still builds the report from whatever was already summed.
                LineMoneys = WaitBGsql(New SQL_BG(SQLobj,
                             MySQLString & " ORDER BY `uid` LIMIT " & Start_Pos & ", " & Iters), False, Me, MyProgress)

                Start_Pos += Iters

                If IsNothing(LineMoneys) Then

                    ToolStripButton3.Enabled = True
                    Cursor = Cursors.Default
                    MyProgress.Text = String.Format(Strings(421), 0)

                Else


                    ' Only batches of fewer than 9999 rows are passed to RemoveDoubleMoneyRecords;
                    ' larger batches are summed as returned.
                    If LineMoneys.Count < 9999 Then RemoveDoubleMoneyRecords(LineMoneys, False)


                    ' The cash value (field 2) passes through this Single before it is added to
                    ' the Decimal grids.
                    Dim nowval As Single
                    For QM As Long = 0 To LineMoneys.Count - 1
                        nowval = 0
                        nowval = LineMoneys(QM)(2)

                        ' Field 0 (user_name) is compared with the ShortGUIDs. Rows of users that
                        ' are not in the report give -1 and are skipped, which also filters the
                        ' unfiltered all-clients query.
                        Dim nowPosition As Integer = ClientsShortGUID.IndexOf(LineMoneys(QM)(0))

                        If nowPosition > -1 Then
                            ' A record counts only when moneytype (field 13) is 0 and actionid
                            ' (field 8) is none of the seven listed values.
                            If LineMoneys(QM)(13) = 0 AndAlso (LineMoneys(QM)(8) <> 8 And LineMoneys(QM)(8) <> 16 And LineMoneys(QM)(8) <> 20 And LineMoneys(QM)(8) <> 21 And LineMoneys(QM)(8) <> 23 And LineMoneys(QM)(8) <> 5 And LineMoneys(QM)(8) <> 7) Then

                                Dim MonthFromNow As Integer
                                Dim nowdate As Date = DateFromUNIXtime2(LineMoneys(QM)(1))
                                ' This is the whole-month distance from now to the record. If now
                                ' is March of year Y and the record is from December of year Y-1,
                                ' the result is (12Y+3) - (12(Y-1)+12) = 3.
                                MonthFromNow = (nowTime.Year * 12 + nowTime.Month) - (nowdate.Year * 12 + nowdate.Month)

                                ' Amounts above zero go to the first list. Zero and negative
                                ' amounts go to the second list, where zero adds nothing.
                                If nowval > 0 Then
                                    ResArr(nowPosition, MonthFromNow) += nowval
                                Else
                                    ResArr2(nowPosition, MonthFromNow) += nowval

                                End If

                            End If
                        End If
                        ' Each row is released as soon as it is summed, so a batch of up to 100000
                        ' rows does not stay fully in memory.
                        LineMoneys(QM) = Nothing
                    Next

                End If

                'Теперь мы нашли часть остатка
            Loop Until IsNothing(LineMoneys) OrElse LineMoneys.Count <> Iters
            LineMoneys = Nothing


            ' Besides building the items, MyCalculete writes each row's rounded total back into
            ' the grid, and the chart code below reads those totals.
            MyCalculete(ResArr, ReportItems, Users_Count)
            MyCalculete(ResArr2, ReportItems2, Users_Count)


            ' Each list keeps the sort column and direction from its last header click, so a
            ' refresh keeps the user's ordering.
            FillList(ColSort, DirectionSort, ReportIndixies, ReportItems)
            FillList(ColSort2, DirectionSort2, ReportIndixies2, ReportItems2)


            ' The virtual size includes the totals row, which FillList always maps to the last
            ' position.
            ResultList.VirtualListSize = ReportItems.Count
            ResultList2.VirtualListSize = ReportItems2.Count


            ' The status text reports the item count of the list on the visible tab, totals row
            ' included.
            MyProgress.Text = String.Format(Strings(421), If(TabControl1.SelectedIndex = 0, ReportItems.Count, ReportItems2.Count))

            ToolStripButton3.Enabled = True

            Cursor = Cursors.Default

            MyProgress.Visible = True

            ResultList.EndUpdate()
            ResultList2.EndUpdate()
            HideTimer.Enabled = True

            Application.DoEvents()

            ' The length is ReportItems.Count - 1, so the totals row is left out. Both arrays use
            ' ReportItems because both lists have the same row count.
            Dim SortData As SortArr() = New SortArr(ReportItems.Count - 2) {}
            Dim SortData2 As SortArr() = New SortArr(ReportItems.Count - 2) {}
            ReDim DataArr_Result(SortData.Length - 1), DataArr_Name(SortData.Length - 1), DataArr_Result2(SortData.Length - 1), DataArr_Name2(SortData.Length - 1)

            For X As Integer = 0 To SortData.Length - 1
                SortData(X) = New SortArr
                SortData(X).id = X
                SortData(X).val_int = ResArr(X, ResultList.Columns.Count - 2)

                SortData2(X) = New SortArr
                SortData2(X).id = X
                ' Outflow totals are negated so that an ascending sort orders them by size, the
                ' same way as the inflow totals.
                SortData2(X).val_int = -ResArr2(X, ResultList.Columns.Count - 2)

            Next

            ' Both sorts are ascending, so each chart lists clients from the smallest total to the
            ' largest.
            Array.Sort(SortData, Function(a As SortArr, b As SortArr) Decimal.Compare(a.val_int, b.val_int))
            Array.Sort(SortData2, Function(a As SortArr, b As SortArr) Decimal.Compare(a.val_int, b.val_int))


            For Y As Integer = 0 To SortData.Length - 1
                Dim IndX As Integer = SortData(Y).id
                Dim IndX2 As Integer = SortData2(Y).id

                DataArr_Result(Y) = ResArr(IndX, ResultList.Columns.Count - 2)
                DataArr_Name(Y) = ReportItems(IndX).Text
                ' The value is negated back, so the second chart shows outflows as positive
                ' magnitudes.
                DataArr_Result2(Y) = -ResArr2(IndX2, ResultList2.Columns.Count - 2)
                DataArr_Name2(Y) = ReportItems2(IndX2).Text
            Next

            FillGraphBar(Zg1, DataArr_Result, GetRNDColor(0), Strings(464) + ", " & MyParams.CurrencyName, 1, DataArr_Name, Me, Strings(466))
            FillGraphBar(Zg2, DataArr_Result2, GetRNDColor(1), Strings(465) + ", " & MyParams.CurrencyName, 1, DataArr_Name2, Me, Strings(467))

        Catch ex As Exception

            ' This restores the same UI state as the normal end of the refresh, so the form is not
            ' left with a disabled button, a wait cursor or lists stuck in BeginUpdate.
            ToolStripButton3.Enabled = True
            Cursor = Cursors.Default
            MyProgress.Visible = True
            ResultList.EndUpdate()
            ResultList2.EndUpdate()

            HideTimer.Enabled = True

            ErrorToLog(ex, "", False, True)

        End Try

        ToolStripButton2.Enabled = True

    End Sub

    ''' <summary>
    ''' For each row up to N, the user is taken from Usr or UsersArray by position, and an item is
    ''' made with the client name and one subitem per month, each rounded to 2 places away from
    ''' zero. A bold total subitem is added, and the rounded total is also stored in grid column
    ''' Columns.Count - 2. A bold totals row is then appended as the last item.
    ''' </summary>
    Private Sub MyCalculete(ByRef Res(,) As Decimal, ByRef Out As List(Of ListViewItem), ByVal N As Integer)

        For X As Integer = 0 To N
            Dim User As User

            If Not AllClients Then
                If X >= Usr.Count Then Exit For
                User = Usr(X)
            Else
                If X >= UsersArray.Count Then Exit For
                User = UsersArray(X)
            End If


            Dim nowitem As New ListViewItem(User.Autorize.Client, 0)

            Dim NewItems(ResultList.Columns.Count - 1) As ListViewItem.ListViewSubItem
            Dim nowTotal As Decimal = 0

            For Y As Integer = 1 To ResultList.Columns.Count - 2
                NewItems(Y - 1) = New ListViewItem.ListViewSubItem(nowitem, CStr(Math.Round(Res(X, Y - 1), 2, MidpointRounding.AwayFromZero)))
                nowTotal += Res(X, Y - 1)

            Next

            Res(X, ResultList.Columns.Count - 2) = Math.Round(nowTotal, 2, MidpointRounding.AwayFromZero)

            NewItems(ResultList.Columns.Count - 1) = New ListViewItem.ListViewSubItem(nowitem, Res(X, ResultList.Columns.Count - 2))
            Dim nowfont As New Font(nowitem.Font, FontStyle.Bold)
            NewItems(ResultList.Columns.Count - 1).Font = nowfont

            nowitem.SubItems.AddRange(NewItems)
            Out.Add(nowitem)

        Next

        Dim nowSumitem As New ListViewItem(Strings(463), 1)

        Dim nowSumFont As New Font(nowSumitem.Font, FontStyle.Bold)

        nowSumitem.Font = nowSumFont


        ' Each column of the totals row sums the rounded cell values, not the raw ones. For
        ' example, 1.005 and 2.004 round to 1.01 and 2.00, giving 3.01. The last column sums the
        ' row totals.
        For Y As Integer = 1 To ResultList.Columns.Count - 1
            Dim nowSum As Decimal = 0
            For X2 As Integer = 0 To Out.Count - 1
                nowSum += Math.Round(Res(X2, Y - 1), 2, MidpointRounding.AwayFromZero)
            Next
            Dim Nowsubitem As New ListViewItem.ListViewSubItem(nowSumitem, Math.Round(nowSum, 2, MidpointRounding.AwayFromZero))
            Nowsubitem.Font = nowSumFont
            nowSumitem.SubItems.Add(Nowsubitem)

        Next

        Out.Add(nowSumitem)

    End Sub


    ''' <summary>
    ''' Sorts every item except the last one (the totals row) by column SortCol, using text order
    ''' for column 0 and Decimal order for other columns. It then writes Out with one more slot,
    ''' which always points to the totals row. When SortDirection is above 0 the order is reversed.
    ''' For values 5, 2 and 9, the ascending ids are 1, 0, 2; a reversed order gives Out = 2, 0, 1,
    ''' 3.
    ''' </summary>
    Friend Sub FillList(ByVal SortCol As Integer, ByVal SortDirection As Integer, ByRef Out As Integer(), ByVal ReportItemsExt As List(Of ListViewItem))


        Dim SortData As SortArr() = New SortArr(ReportItemsExt.Count - 2) {}
        Dim SortStr As String = ""


        For Q As Integer = 0 To SortData.Length - 1
            SortData(Q) = New SortArr
            SortData(Q).id = Q
            If SortCol = 0 Then
                SortData(Q).val_str = ReportItemsExt(Q).SubItems(0).Text
                SortStr = "STR"

            Else
                ' Month and total cells hold numbers formatted in the current culture, so CDec
                ' parses them back in the same culture.
                SortData(Q).val_int = CDec(ReportItemsExt(Q).SubItems(SortCol).Text)
                SortStr = "INT"
            End If

        Next

        Select Case SortStr
            Case "STR"
                Array.Sort(SortData, Function(a As SortArr, b As SortArr) String.Compare(a.val_str, b.val_str))

            Case "INT"
                Array.Sort(SortData, Function(a As SortArr, b As SortArr) Decimal.Compare(a.val_int, b.val_int))

            Case "DAT"
                Array.Sort(SortData, Function(a As SortArr, b As SortArr) CompareDate(a.val_date, b.val_date))

        End Select

        ' ReDim sizes Out to SortData.Length + 1 elements, leaving the final slot for the totals
        ' row.
        ReDim Out(SortData.Length)

        If SortDirection > 0 Then
            For Q As Integer = Out.Length - 2 To 0 Step -1
                Out(Out.Length - Q - 2) = CInt(SortData(Q).id)
            Next

        Else
            For Q As Integer = 0 To Out.Length - 2
                Out(Q) = CInt(SortData(Q).id)
            Next
        End If


        Out(Out.Length - 1) = Out.Length - 1


    End Sub

    Private Sub MoneyReport_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        Try
            ' The form is disabled while Locked is set and re-enabled when the form is activated
            ' again.
            Enabled = Not Locked

            EnableDoubleBuffer(ResultList)
            EnableDoubleBuffer(ResultList2)

        Catch ex As Exception
            ErrorToLog(ex, "", False, False)

        End Try

    End Sub

    Private Sub MoneyReport_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The last report's month count; before the first one the box keeps its own (its resources).
        If MyParams.LastMoneyReportSize > 0 Then ReportSize.Text = MyParams.LastMoneyReportSize
        KeepResourceWidth(ReportSize, GetType(MoneyReport))

    End Sub

    Private Sub MoneyReport_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
        ' Errors are ignored from here on, so a chart setting that fails does not stop the first
        ' refresh at the end.
        On Error Resume Next
        EnableDoubleBuffer(ResultList)

        SetCap()

        ' Both charts are created here, hidden and filling their tab pages, before the first
        ' refresh, because the refresh draws into them. Pan and zoom are turned off.
        Zg2 = New ZedGraph.ZedGraphControl
        Zg1 = New ZedGraph.ZedGraphControl

        Zg1.Dock = DockStyle.Fill
        Zg2.Dock = DockStyle.Fill

        'Zg1
        Zg1.EditButtons = System.Windows.Forms.MouseButtons.Left
        Zg1.IsAutoScrollRange = True
        Zg1.IsEnableHPan = False
        Zg1.IsEnableHZoom = False
        Zg1.IsEnableVPan = False
        Zg1.IsEnableVZoom = False
        Zg1.IsPrintFillPage = False
        Zg1.IsPrintKeepAspectRatio = False
        Zg1.IsPrintScaleAll = False
        Zg1.IsShowCopyMessage = False
        Zg1.IsSynchronizeYAxes = True
        Zg1.Name = "zg1"
        Zg1.PanModifierKeys = System.Windows.Forms.Keys.Shift
        Zg1.ScrollGrace = 0R
        Zg1.ScrollMaxX = 0R
        Zg1.ScrollMaxY = 0R
        Zg1.ScrollMaxY2 = 0R
        Zg1.ScrollMinX = 0R
        Zg1.ScrollMinY = 0R
        Zg1.ScrollMinY2 = 0R
        'Zg2
        Zg2.EditButtons = System.Windows.Forms.MouseButtons.Left
        Zg2.IsAutoScrollRange = True
        Zg2.IsEnableHPan = False
        Zg2.IsEnableHZoom = False
        Zg2.IsEnableVPan = False
        Zg2.IsEnableVZoom = False
        Zg2.IsPrintFillPage = False
        Zg2.IsPrintKeepAspectRatio = False
        Zg2.IsPrintScaleAll = False
        Zg2.IsShowCopyMessage = False
        Zg2.IsSynchronizeYAxes = True
        Zg2.Name = "Zg2"
        Zg2.PanModifierKeys = System.Windows.Forms.Keys.Shift
        Zg2.ScrollGrace = 0R
        Zg2.ScrollMaxX = 0R
        Zg2.ScrollMaxY = 0R
        Zg2.ScrollMaxY2 = 0R
        Zg2.ScrollMinX = 0R
        Zg2.ScrollMinY = 0R
        Zg2.ScrollMinY2 = 0R

        Zg1.Size = TabPage1.Size
        Zg2.Size = TabPage2.Size

        Zg1.Visible = False
        Zg2.Visible = False

        TabPage1.Controls.Add(Zg1)
        TabPage2.Controls.Add(Zg2)

        Zg1.BringToFront()
        Zg2.BringToFront()

        AddHandler Zg1.ZoomEvent, AddressOf Zg_ZoomEvent
        AddHandler Zg2.ZoomEvent, AddressOf Zg_ZoomEvent

        ' The first report is built as soon as the form is shown.
        ToolStripButton3_Click(Me, Nothing)

        ResultList.Focus()
    End Sub

    Private Sub ToolStripButton2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton2.Click

        ' Shows or hides both charts together. The Y-axis maximum is set to 25 with a vertical
        ' scroll bar, matching the limit that Zg_ZoomEvent enforces.
        ZgVisibleState = Not ZgVisibleState
        Zg1.Visible = ZgVisibleState
        Zg2.Visible = ZgVisibleState

        Zg1.GraphPane.YAxis.Scale.Max = 25
        Zg2.GraphPane.YAxis.Scale.Max = 25


        Zg1.IsShowVScrollBar = True
        Zg2.IsShowVScrollBar = True

        ToolStripButton2.Text = If(ZgVisibleState, Strings(468), Strings(469))

    End Sub
    ''' <summary>
    ''' After any zoom, the Y axis of the chart that raised the event is clamped to the range -25 to
    ''' 25.
    ''' </summary>
    Public Sub Zg_ZoomEvent(ByVal sender As ZedGraphControl, ByVal oldState As ZoomState, ByVal newState As ZoomState)
        Dim pane As GraphPane = sender.GraphPane

        If (pane.YAxis.Scale.Min <= (-25)) Then pane.YAxis.Scale.Min = (-25)
        If (pane.YAxis.Scale.Max >= 25) Then pane.YAxis.Scale.Max = 25

    End Sub

    Private Sub ToolStripButton7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton7.Click
        On Error Resume Next

        Dim MyForm As New UsersDragDrop

        MyForm.BackLink = Me
        MyForm.AllClients.Checked = AllClients
        MyForm.ShowDialog()
        ' A refresh runs when NeedToUpdate is set, and the statement after Dispose runs another
        ' refresh in every case.
        If MyForm.NeedToUpdate Then ToolStripButton3_Click(Me, Nothing)
        MyForm.Dispose()
        MyForm = Nothing
        ToolStripButton3_Click(Me, Nothing)


    End Sub

    Private Sub BreakCalc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BreakCalc.Click
        NowClosing = True

    End Sub


    Private Sub ResultList_ColumnClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles ResultList.ColumnClick
        On Error Resume Next

        ColSort = e.Column
        ' The direction flips on every click, even when a different column is clicked. Since it
        ' starts at -1, the first click sorts in descending order.
        DirectionSort = -DirectionSort
        EnableDoubleBuffer(ResultList)
        FillList(ColSort, DirectionSort, ReportIndixies, ReportItems)
        ' Invalidate is needed because a virtual list only asks for items again when it repaints.
        ResultList.Invalidate()
    End Sub

    Private Sub ResultList_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ResultList.KeyDown
        ' The Ctrl state is tracked here because the Ctrl+A check is made in KeyUp.
        If e.KeyCode = Keys.ControlKey Then CtrlDown = True

        If e.KeyCode = Keys.F5 Then
            If ToolStripButton3.Enabled Then

                ToolStripButton3_Click(Me, Nothing)
            End If

        End If


    End Sub

    Private Sub ResultList_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ResultList.KeyUp
        If e.KeyCode = Keys.ControlKey Then CtrlDown = False
        ' Passing index -1 to LVM_SETITEMSTATE applies the selected state to every item, which
        ' also works for a virtual list.
        If e.KeyCode = Keys.A And CtrlDown Then
            ResultList.BeginUpdate()
            Dim lvi As New LVITEM
            lvi.stateMask = LVIS_SELECTED
            lvi.state = LVIS_SELECTED

            ' Select all items
            SendMessageLVI(ResultList.Handle.ToInt32, LVM_SETITEMSTATE, -1, lvi)
            ResultList.EndUpdate()
        End If
    End Sub

    Private Sub ResultList_RetrieveVirtualItem(ByVal sender As System.Object, ByVal e As System.Windows.Forms.RetrieveVirtualItemEventArgs) Handles ResultList.RetrieveVirtualItem
        Try
            ' The display position is mapped through the sorted index array. If the arrays are
            ' missing or out of range, for example while closing or rebuilding, RetGoodItem
            ' supplies the item instead.
            e.Item = ReportItems(ReportIndixies(e.ItemIndex))


        Catch ex As Exception
            e.Item = RetGoodItem(ResultList)
        End Try


    End Sub

    Private Sub ReportSize_KeyPress(sender As Object, e As KeyPressEventArgs) Handles ReportSize.KeyPress
        CheckMyInt(sender, e)
    End Sub

    Private Sub ReportSize_TextChanged(sender As Object, e As EventArgs) Handles ReportSize.TextChanged
        ' The colour returned by CheckInt is the validity flag that the refresh handler tests.
        ReportSize.ForeColor = CheckInt(sender, False, -32000, 1)
    End Sub

    ''' <summary>
    ''' Exports only the selected rows, after a confirmation. Excel is late-bound through COM. Rows
    ''' are written in blocks through the TempStr array: the first block holds the header and 99
    ''' rows (A1 to row 100), and each later block holds 100 rows (A101 to row 200, and so on). The
    ''' thread culture is changed while writing and restored at the end.
    ''' </summary>
    Public Sub WriteToExcel(ByRef ResL As ListView)
        'кнопка выгрузки в эксель

        If ResL.SelectedIndices.Count = 0 Then
            MsgBox(Strings(443), MsgBoxStyle.Information)

        ElseIf Not MsgBox(Strings(444), MsgBoxStyle.OkCancel) = MsgBoxResult.Cancel Then
            Dim FPC As New ProgressForm()
            NowClosing = False
            Dim IDs(ResL.SelectedIndices.Count - 1) As Integer
            ResL.SelectedIndices.CopyTo(IDs, 0)
            Dim objExcel As Object = Nothing
            Dim RusCult As System.Globalization.CultureInfo = Nothing
            Dim LastСulture As Globalization.CultureInfo = Nothing

            Try

                FPC.ShowMe(Strings(347), Me)
                FPC.ProgressBar1.Maximum = ResultList.Items.Count - 1
                Cursor = Cursors.WaitCursor
                Application.DoEvents()
                Try
                    objExcel = CreateObject("Excel.Application")
                Catch ex As Exception
                    MsgBox(Strings(348), vbInformation)
                    GoTo LastEstimate
                End Try

                'создаём эксель в его дефолтной формации
                Try

                    ' The language ID comes from Excel and becomes the thread culture while
                    ' writing. The previous culture is saved so that LastEstimate can restore it.
                    Dim LangID As Integer = objExcel.LanguageSettings.LanguageID(2)
                    LastСulture = System.Threading.Thread.CurrentThread.CurrentCulture
                    RusCult = New Globalization.CultureInfo(LangID)

                    System.Threading.Thread.CurrentThread.CurrentCulture = RusCult


                Catch ex As Exception
                    ErrorToLog(ex, "", False, False)

                End Try


                objExcel.Visible = False
                objExcel.DisplayAlerts = False

                objExcel.workbooks.add

                ' This is the column letter of the last column, used in every block's range
                ' address.
                Dim MyLets As String = MyParams.USLetters(ResL.Columns.Count - 1)
                Dim TempStr(99, ResL.Columns.Count - 1) As Object
                Dim PartCount As Integer = 1, SummCount As Integer = 1

                objExcel.ActiveSheet.Range("A1:" & MyParams.USLetters(ResL.Columns.Count) & "1").Font.Bold = True

                For X As Integer = 0 To ResL.Columns.Count - 1

                    TempStr(0, X) = ResL.Columns(X).Text


                Next

                For Q As Integer = 0 To IDs.Length - 1

                    ' IDs holds selected positions, and Items returns the same virtual items that
                    ' RetrieveVirtualItem supplies in display order.
                    If Q < ResL.VirtualListSize Then
                        Dim nowItem As ListViewItem = ResL.Items(IDs(Q))
                        For X As Integer = 0 To ResL.Columns.Count - 1
                            TempStr(PartCount, X) = nowItem.SubItems(X).Text
                        Next

                    End If


                    PartCount += 1
                    'Можно и меньше. Пример - 100
                    If PartCount Mod 100 = 0 Then

                        FPC.ProgressBar1.Value = Q

                        SummCount += PartCount

                        ' Err.Description is cleared before the block write. If it is set
                        ' afterwards, the progress form is closed, a message is shown, and
                        ' execution skips to FastEstimate to format what was already written.
                        Err.Description = ""

                        'объявление массива и передача его в Excel
                        objExcel.ActiveSheet.Range("A" & CStr(SummCount - PartCount) & ":" & MyLets & CStr(SummCount - 1)).value = TempStr
                        '2й раз на новый круг
                        If Err.Description.Length > 0 Then
                            Try
                                FPC.Close()
                                FPC.Dispose()
                                FPC = Nothing
                            Catch ex As Exception
                            End Try

                            MsgBox(Strings(355), MsgBoxStyle.Exclamation)
                            SummCount = SummCount - 100
                            GoTo FastEstimate

                        End If


                        PartCount = 0

                        Application.DoEvents()

                    End If

                    ' Setting NowClosing from BreakCalc jumps straight to cleanup, skipping the
                    ' formatting, but Excel is still shown.
                    If NowClosing Then
                        GoTo LastEstimate
                    End If

                Next

                If PartCount > 0 Then
                    SummCount += PartCount
                    objExcel.ActiveSheet.Range("A" & CStr(SummCount - PartCount) & ":" & MyLets & CStr(SummCount - 1)).value = TempStr
                    PartCount = 0

                End If
FastEstimate:
                ' Writes the form caption into row 1 of the column right after the last list
                ' column.
                objExcel.ActiveSheet.Cells(1, ResL.Columns.Count + 1) = Text


                Try
                    For QL As Integer = 1 To ResL.Columns.Count - 1
                        ' Month and total columns get a two-decimal number format using
                        ' GoodDecimalSeparator and a width of 35.
                        objExcel.ActiveSheet.Range(MyParams.USLetters(QL) & ":" & MyParams.USLetters(QL)).NumberFormat = "0" & GoodDecimalSeparator & "00"
                        objExcel.ActiveSheet.Columns(QL).ColumnWidth = 35
                    Next

                Catch ex As Exception
                    ErrorToLog(ex, "", False, False)

                End Try

                CreateExcelBorder(objExcel, ResL.SelectedIndices.Count + 1, ResL.Columns.Count, True)

            Catch ex As Exception
                ErrorToLog(ex, "", False, True)
            End Try

' Cleanup runs on the finished, failed and cancelled paths. It closes the progress form, shows and
' activates Excel, and restores the culture only if it was replaced.
LastEstimate:
            Try
                FPC.Close()
                FPC.Dispose()
                FPC = Nothing
            Catch ex As Exception

            End Try
            Cursor = Cursors.Default

            Try

                objExcel.Visible = True
                AppActivate(objExcel.Caption)

            Catch ex As Exception

            End Try

            MyProgress.Text = Strings(187)

            MyProgress.Visible = True
            HideTimer.Enabled = True

            Try
                If Not IsNothing(RusCult) Then

                    System.Threading.Thread.CurrentThread.CurrentCulture = LastСulture

                End If

            Catch ex As Exception
                ErrorToLog(ex, "", False, False)

            End Try


        End If


    End Sub

    Private Sub ПередатьВExcelToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ПередатьВExcelToolStripMenuItem.Click
        ' Exports whichever list is on the active tab.
        WriteToExcel(If(TabControl1.SelectedIndex = 0, ResultList, ResultList2))

    End Sub

    Private Sub ToolStripButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton1.Click
        ПередатьВExcelToolStripMenuItem_Click(Me, Nothing)

    End Sub

    Private Sub HideTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HideTimer.Tick
        ' This is a one-shot timer: the first tick disables it and clears the status label.
        HideTimer.Enabled = False
        MyProgress.Visible = False
        MyProgress.Text = ""

    End Sub

    ''' <summary>
    ''' ReportItems holds every built item with the totals row last, and ReportIndixies holds the
    ''' display order produced by FillList. The fields ending in 2 play the same roles for
    ''' ResultList2.
    ''' </summary>
    Friend ReportItems As New List(Of ListViewItem)
    Friend ReportIndixies() As Integer
    Private ColSort As Integer = 0
    ''' <summary>
    ''' Only the sign of the direction matters: it is negated on each header click, and FillList
    ''' reverses the order when it is positive.
    ''' </summary>
    Private DirectionSort As Integer = -1
    Friend CtrlDown As Boolean = False

    Friend ReportItems2 As New List(Of ListViewItem)
    Friend ReportIndixies2() As Integer
    Private ColSort2 As Integer = 0
    Private DirectionSort2 As Integer = -1
    Friend CtrlDown2 As Boolean = False

    Private Sub ResultList2_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles ResultList2.ColumnClick
        On Error Resume Next

        ColSort2 = e.Column
        DirectionSort2 = -DirectionSort2
        EnableDoubleBuffer(ResultList2)
        FillList(ColSort2, DirectionSort2, ReportIndixies2, ReportItems2)
        ResultList2.Invalidate()

    End Sub

    Private Sub ResultList2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ResultList2.KeyDown
        If e.KeyCode = Keys.ControlKey Then CtrlDown2 = True
        If e.KeyCode = Keys.F5 AndAlso ToolStripButton3.Enabled Then ToolStripButton3_Click(Me, Nothing)

    End Sub

    Private Sub ResultList2_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ResultList2.KeyUp
        If e.KeyCode = Keys.ControlKey Then CtrlDown2 = False
        If e.KeyCode = Keys.A And CtrlDown2 Then
            ResultList2.BeginUpdate()
            Dim lvi As New LVITEM
            lvi.stateMask = LVIS_SELECTED
            lvi.state = LVIS_SELECTED

            ' Select all items
            SendMessageLVI(ResultList2.Handle.ToInt32, LVM_SETITEMSTATE, -1, lvi)
            ResultList2.EndUpdate()
        End If

    End Sub

    Private Sub ResultList2_RetrieveVirtualItem(ByVal sender As Object, ByVal e As System.Windows.Forms.RetrieveVirtualItemEventArgs) Handles ResultList2.RetrieveVirtualItem
        Try
            e.Item = ReportItems2(ReportIndixies2(e.ItemIndex))

        Catch ex As Exception

            e.Item = RetGoodItem(ResultList2)

        End Try

    End Sub


    ''' <summary>
    ''' One connection is kept across refreshes and closed in MoneyReport_FormClosing.
    ''' </summary>
    Private SQLobj As SQL
    Private Zg1 As ZedGraphControl
    Private Zg2 As ZedGraphControl

    ''' <summary>
    ''' Both charts start hidden, and ToolStripButton2_Click toggles this flag.
    ''' </summary>
    Private ZgVisibleState As Boolean = False

    Public Sub New()

        ' Вызов, обязательный для конструктора форм Windows Forms.
        SLC.ReadTranslation(Me)

        InitializeComponent()

        ' Добавьте все инициализирующие действия после вызова InitializeComponent().

    End Sub

    Private Sub ToolStripButton4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton4.Click
        ' Exports the list on the active tab to text.
        ExportToTXT(Me, If(TabControl1.SelectedIndex = 0, ResultList, ResultList2))

    End Sub

    Private Sub ContextMenuStrip1_Opening(sender As Object, e As CancelEventArgs) Handles ContextMenuStrip1.Opening

    End Sub

    Private Sub ToolStripMenuItem1_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripMenuItem1.Click
        ToolStripButton4_Click(Me, Nothing)

    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles CButton.Click
        Me.Close()

    End Sub

    Private Sub ResultList_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ResultList.SelectedIndexChanged


    End Sub

    Private Sub ResultList2_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ResultList2.SelectedIndexChanged

    End Sub

    Private Sub MoneyReport_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        On Error Resume Next

        ' Besides closing the connection, the report data is released, so any late
        ' RetrieveVirtualItem call falls back to RetGoodItem.
        If Not IsNothing(SQLobj) Then
            If SQLobj.isConnected Then
                SQLobj.ConnectionClose()


            End If
        End If
        ReportItems.Clear()
        ReportItems2.Clear()

        ReportItems = Nothing
        ReportItems2 = Nothing
        ReportIndixies = Nothing
        ReportIndixies2 = Nothing

        GC.Collect(GC.MaxGeneration)

    End Sub

    Private Sub MoneyReport_Resize(sender As Object, e As EventArgs) Handles Me.Resize

    End Sub

    Private Sub MoneyReport_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.F5 Then
            ' The button's Enabled state works as a busy flag: it is off during a refresh, so F5
            ' cannot start a second one while the first is running.
            If ToolStripButton3.Enabled Then

                ToolStripButton3_Click(Me, Nothing)
            End If

        End If

    End Sub

    Private Sub TabControl1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles TabControl1.SelectedIndexChanged
        ' Focus moves to the list on the new tab, so F5 and Ctrl+A reach that list's key handlers.
        If TabControl1.SelectedIndex = 0 Then
            ResultList.Focus()
        Else
            ResultList2.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Set by BreakCalc_Click and cleared before each refresh and export. The Excel export loop
    ''' checks it to stop early.
    ''' </summary>
    Public NowClosing As Boolean = False

    Public myPane As GraphPane

    Public BreakCreation As Boolean


    Private Sub MoneyReport_DragLeave(sender As Object, e As EventArgs) Handles Me.DragLeave
        ' Re-applies the Locked rule from MoneyReport_Activated when a drag leaves the form.
        Enabled = Not Locked

    End Sub

    Private Sub MoneyReport_DragOver(sender As Object, e As DragEventArgs) Handles Me.DragOver

    End Sub
End Class
End Namespace
