' Manages selling points and card series in two virtual list views. Showing or refreshing the form
' runs SellCards_Shown. It reads every card row, from BackLink's cached cards on the first pass
' when those are fully read and from a SQL query otherwise. It folds the rows into per-series
' totals (SeriesItemsP, with prebuilt rows in SeriesItems) and into per-selling-point counts of
' activated cards by value (Nominals), then adds one SellList column per visible value. FillList
' and FillList2 turn the current sort column and direction into index arrays, and the
' RetrieveVirtualItem handlers read those arrays to map each display row to its data. Selling
' point and comment edits change Core.MyParams, while enabling or disabling a series updates the
' cards table and reloads.
Option Explicit On
Imports ZentaLia.Settings


Namespace ZentaLia
Friend Class SellCards
    Inherits Form
    ''' <summary>
    ''' Sort column for SellList. In FillList only columns 0 to 2 (name, address, contacts) produce
    ''' a sort; any other column leaves the rows in SellingPoints order.
    ''' </summary>
    Dim ColSort As Integer = 0
    ''' <summary>
    ''' The sign picks the order: positive gives descending output from FillList and negative gives
    ''' ascending. It starts at 1 and every header click negates it, so the first click shows
    ''' ascending.
    ''' </summary>
    Dim DirectionSort As Integer = 1
    ''' <summary>
    ''' Same pair for SeriesList, read by FillList2. Columns 0 to 4 sort, and the comment column
    ''' leaves the rows in load order.
    ''' </summary>
    Dim ColSort2 As Integer = 0
    Dim DirectionSort2 As Integer = 1
    ''' <summary>
    ''' Maps a SellList display row to an index in Core.MyParams.SellingPoints and is rebuilt by
    ''' FillList. RetrieveVirtualItem also copies the value into each item's Tag, so the edit and
    ''' delete handlers reach the right selling point whatever the sort.
    ''' </summary>
    Friend SelIndixes() As Integer
    ''' <summary>
    ''' Maps a SeriesList display row to an index in SeriesItems; rebuilt by FillList2.
    ''' </summary>
    Friend SeriesIndixes() As Integer
    ''' <summary>
    ''' SeriesItems holds the prebuilt display rows and SeriesItemsP the totals behind them. Row i
    ''' gets Tag i when built, so the Tag still links a row to its totals after sorting.
    ''' </summary>
    Friend SeriesItems As New List(Of ListViewItem)
    Friend SeriesItemsP As New List(Of MySeriesInfo)
    ''' <summary>
    ''' Totals for one card series. Nominals keeps each distinct card value once. The constructor
    ''' adds the first value, so the list is never empty, and the row text builder in
    ''' SellCards_Shown relies on that.
    ''' </summary>
    Friend Class MySeriesInfo
        Friend Series As Long
        Friend CreationDate As Date
        Friend Nominals As New List(Of Single)
        Friend AllCards As Integer
        Friend ActivatedCards As Integer
        Friend Disabled As Boolean
        Public Sub New(ByVal _Series As Long, ByVal _CreationDate As Date, ByVal _Nominal As Single, ByVal _AllCards As Integer, ByVal _ActivatedCards As Integer, ByVal _Disabled As Boolean)
            Me.Series = _Series
            Me.CreationDate = _CreationDate
            Me.Nominals.Add(_Nominal)
            Me.AllCards = _AllCards
            Me.ActivatedCards = _ActivatedCards
            Me.Disabled = _Disabled
        End Sub
    End Class
    ''' <summary>
    ''' Counts activated cards of one value for one selling point GUID and money type. Count starts
    ''' at 1 because an entry is only created when its first matching card is seen. IsVisible is
    ''' true only for the first entry with a given Cash and MoneyType, so each such pair produces a
    ''' single SellList column.
    ''' </summary>
    Private Class NominalInfo
        Friend Cash As Decimal = 0
        Friend Count As Int64 = 1
        Friend ParentSellingPoint As Int64 = 0
        Friend MoneyType As Boolean
        Friend IsVisible As Boolean = True
        Public Sub New(ByVal Cash_ As Decimal, ByVal ParentSellingPoint_ As Int64, ByVal MoneyType_ As Boolean, ByVal _IsVisible As Boolean)
            Me.Cash = Cash_
            Me.ParentSellingPoint = ParentSellingPoint_
            Me.MoneyType = MoneyType_
            Me.IsVisible = _IsVisible
        End Sub
    End Class
    ''' <summary>
    ''' Adds a selling point from the AddSellCard dialog, built with 0 as the first constructor
    ''' argument. Afterwards the list is re-sorted and SellCards_Shown reloads the cards, so the
    ''' value columns and counts are rebuilt. The dialog is disposed whether or not it was
    ''' confirmed.
    ''' </summary>
    Private Sub ToolStripButton15_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton15.Click
        Try
            Dim InputForm As New AddSellCard
            InputForm.Text = Core.Strings(1014)
            If InputForm.ShowDialog() = DialogResult.OK Then
                Dim tmpSellinfo As New SellingPointInfo(0, InputForm.NameText.Text, InputForm.AddressText.Text, InputForm.ContactsText.Text)
                Core.MyParams.SellingPoints.Add(tmpSellinfo)
                Dim tmpinstance As New SaveLoadCore3
                tmpinstance = Nothing
            End If
            FillList()
            InputForm.Dispose()
            InputForm = Nothing
            SellCards_Shown(Me, Nothing)
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub

    Private Sub ToolStripMenuItem9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem9.Click
        ToolStripButton15_Click(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Edits only the first selected selling point. The index comes from the item's Tag, which
    ''' holds the SellingPoints index, because the selected index is a display row in sorted order.
    ''' </summary>
    Private Sub ToolStripButton32_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton32.Click
        Try
            If SellList.SelectedIndices.Count = 0 Then Exit Sub
            Dim InputForm As New AddSellCard
            InputForm.Text = Core.Strings(1015)
            Dim SelectedIndex As Integer = -1
            Dim tmpItem As ListViewItem = SellList.Items(SellList.SelectedIndices(0))
            SelectedIndex = CInt(tmpItem.Tag)
            InputForm.NameText.Text = Core.MyParams.SellingPoints(SelectedIndex).Name
            InputForm.AddressText.Text = Core.MyParams.SellingPoints(SelectedIndex).Address
            InputForm.ContactsText.Text = Core.MyParams.SellingPoints(SelectedIndex).Contacts
            If InputForm.ShowDialog() = DialogResult.OK Then
                Core.MyParams.SellingPoints(SelectedIndex).Name = InputForm.NameText.Text
                Core.MyParams.SellingPoints(SelectedIndex).Address = InputForm.AddressText.Text
                Core.MyParams.SellingPoints(SelectedIndex).Contacts = InputForm.ContactsText.Text
                Dim tmpinstance As New SaveLoadCore3
                tmpinstance = Nothing
                FillList()
            End If
            InputForm.Dispose()
            InputForm = Nothing
            SellCards_Shown(Me, Nothing)
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub

    Private Sub ToolStripMenuItem11_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem11.Click
        ToolStripButton32_Click(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Deletes every selected selling point after confirmation. Errors are suppressed by On Error
    ''' Resume Next.
    ''' </summary>
    Private Sub ToolStripButton33_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton33.Click
        On Error Resume Next
        If SellList.SelectedIndices.Count = 0 Then Exit Sub
        If GetYesOrNo() = True Then
            SellList.BeginUpdate()
            ' Display rows are copied first and then replaced in place with their SellingPoints
            ' indices taken from each item's Tag.
            Dim tmpindex(SellList.SelectedIndices.Count - 1) As Integer
            SellList.SelectedIndices.CopyTo(tmpindex, 0)
            Dim tmpItem As ListViewItem
            For i As Integer = 0 To tmpindex.Length - 1
                tmpItem = SellList.Items(tmpindex(i))
                tmpindex(i) = CInt(tmpItem.Tag)
            Next
            ' Sorting ascending and removing from the highest index down keeps the remaining
            ' indices valid. For example, data indices 4 and 1 become [1, 4]; 4 is removed first,
            ' so 1 still refers to the same point.
            Array.Sort(tmpindex)
            For i As Integer = tmpindex.Length - 1 To 0 Step -1
                Core.MyParams.SellingPoints.RemoveAt(tmpindex(i))
            Next
            ' The virtual size must shrink before FillList, otherwise the list could request rows
            ' past the end of SellingPoints.
            SellList.VirtualListSize = Core.MyParams.SellingPoints.Count
            FillList()
            SellList.EndUpdate()
            SellCards_Shown(Me, Nothing)
        End If
        ' Runs on both paths, so the virtual size matches SellingPoints even when the user
        ' declines.
        SellList.VirtualListSize = Core.MyParams.SellingPoints.Count
    End Sub

    Private Sub ToolStripMenuItem10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem10.Click
        ToolStripButton33_Click(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Every click on any column flips the direction. Clicking a different column therefore
    ''' continues the current direction instead of restarting at ascending.
    ''' </summary>
    Private Sub SellList_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles SellList.ColumnClick
        On Error Resume Next
        EnableDoubleBuffer(SellList)
        ColSort = e.Column
        DirectionSort = -DirectionSort
        SellList.BeginUpdate()
        FillList()
        SellList.EndUpdate()
        SellList.Refresh()
    End Sub

    Private Sub ResultList_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SellList.DoubleClick
        ToolStripButton32_Click(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Keyboard shortcuts: Space and Enter edit, Delete deletes, Insert adds and F5 reloads.
    ''' </summary>
    Private Sub ResultList_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles SellList.KeyDown
        Select Case e.KeyCode
            Case Keys.Space
                ToolStripButton32_Click(Me, Nothing)
            Case Keys.Enter
                ToolStripButton32_Click(Me, Nothing)
            Case Keys.Delete
                ToolStripButton33_Click(Me, Nothing)
            Case Keys.Insert
                ToolStripButton15_Click(Me, Nothing)
            Case Keys.F5
                ToolStripButton2_Click(Me, Nothing)
        End Select
    End Sub

    Private Sub SellList_QueryContinueDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.QueryContinueDragEventArgs) Handles SellList.QueryContinueDrag

    End Sub

    ''' <summary>
    ''' Builds a SellList row from the selling point at SelIndixes(e.ItemIndex): name, address,
    ''' contacts, then one count per value column. For each column from index 3, the loop looks for
    ''' a NominalInfo whose Cash equals the column Tag and whose ParentSellingPoint equals the
    ''' point's GUID. For example, a column tagged 100 and an entry (100, that GUID, Count 3) give
    ''' "3"; no match gives "0".
    ''' </summary>
    Private Sub SellList_RetrieveVirtualItem(ByVal sender As Object, ByVal e As System.Windows.Forms.RetrieveVirtualItemEventArgs) Handles SellList.RetrieveVirtualItem
        Try
            Dim tmpItem As New ListViewItem(Core.MyParams.SellingPoints(SelIndixes(e.ItemIndex)).Name, 0)
            tmpItem.SubItems.AddRange(New ListViewItem.ListViewSubItem() { _
                                      New ListViewItem.ListViewSubItem(tmpItem, Core.MyParams.SellingPoints(SelIndixes(e.ItemIndex)).Address), _
                                      New ListViewItem.ListViewSubItem(tmpItem, Core.MyParams.SellingPoints(SelIndixes(e.ItemIndex)).Contacts)})
            tmpItem.Tag = SelIndixes(e.ItemIndex)
            Dim i, ii As Integer
            ' The upper bound Count - 4 makes i + 3 cover every column after the first three.
            For i = 0 To SellList.Columns.Count - 4
                For ii = 0 To Nominals.Count - 1
                    If Nominals(ii).Cash = SellList.Columns(i + 3).Tag And Nominals(ii).ParentSellingPoint = Core.MyParams.SellingPoints(SelIndixes(e.ItemIndex)).GUID Then
                        tmpItem.SubItems.Add(New ListViewItem.ListViewSubItem(tmpItem, CStr(Nominals(ii).Count)))
                        ' Jumps past the "0" fallback once a count has been written for this
                        ' column.
                        GoTo ExitLoop
                    End If
                Next
                tmpItem.SubItems.Add(New ListViewItem.ListViewSubItem(tmpItem, "0"))
ExitLoop:
            Next
            e.Item = tmpItem
        Catch ex As Exception
            ' Any failure, such as a stale index during a reload, still hands the list an item
            ' from RetGoodItem.
            e.Item = RetGoodItem(SellList)
        End Try
    End Sub

    ''' <summary>
    ''' Edit and delete are only enabled while something is selected.
    ''' </summary>
    Private Sub ResultList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SellList.SelectedIndexChanged
        On Error Resume Next
        Dim i As Boolean = SellList.SelectedIndices.Count > 0
        ToolStripButton32.Enabled = i
        ToolStripButton33.Enabled = i
    End Sub

    ''' <summary>
    ''' The form is disabled while Core.Locked is set. The virtual size is reset to the current
    ''' SellingPoints count before FillList, because other code can change that list while the form
    ''' is inactive.
    ''' </summary>
    Private Sub SellCards_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        Me.Enabled = Not Core.Locked
        SellList.VirtualListSize = Core.MyParams.SellingPoints.Count
        FillList()
    End Sub

    Private Sub SellCards_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error Resume Next
        Dim tmpinstance As New SaveLoadCore3
        tmpinstance = Nothing
    End Sub
    ''' <summary>
    ''' Fills SelIndixes. Each selling point gets a SortArr holding its position as id and the text
    ''' of the sort column. The array is sorted ascending and then copied forward or reversed
    ''' according to DirectionSort.
    ''' </summary>
    Public Sub FillList()
        On Error Resume Next
        SellList.BeginUpdate()
        ' An empty SellingPoints list yields zero-length arrays and a virtual size of 0.
        Dim Arr(Core.MyParams.SellingPoints.Count - 1) As Core.SortArr
        Dim ArrActivated As String = ""
        For i = 0 To Arr.Length - 1
            Arr(i) = New Core.SortArr
            Arr(i).id = i
            Select Case ColSort
                Case 0
                    Arr(i).val_str = Core.MyParams.SellingPoints(i).Name
                    ArrActivated = "STR"
                Case 1
                    Arr(i).val_str = Core.MyParams.SellingPoints(i).Address
                    ArrActivated = "STR"
                Case 2
                    Arr(i).val_str = Core.MyParams.SellingPoints(i).Contacts
                    ArrActivated = "STR"
            End Select
        Next
        Select Case ArrActivated
            Case "STR"
                Array.Sort(Arr, Function(a As Core.SortArr, b As Core.SortArr) String.Compare(a.val_str, b.val_str))
            Case "INT"
                Array.Sort(Arr, Function(a As Core.SortArr, b As Core.SortArr) Decimal.Compare(a.val_int, b.val_int))
            Case "DAT"
                Array.Sort(Arr, Function(a As Core.SortArr, b As Core.SortArr) Core.CompareDate(a.val_date, b.val_date))
        End Select
        ReDim SelIndixes(Arr.Length - 1)
        ' Reversed copy: SelIndixes(k) = Arr(n-1-k).id. For example, ascending ids [2, 0, 1]
        ' become [1, 0, 2].
        If DirectionSort > 0 Then
            For i = SelIndixes.Length - 1 To 0 Step -1
                SelIndixes(SelIndixes.Length - i - 1) = CInt(Arr(i).id)
            Next
        Else
            For i = 0 To SelIndixes.Length - 1
                SelIndixes(i) = CInt(Arr(i).id)
            Next
        End If
        SellList.VirtualListSize = Core.MyParams.SellingPoints.Count
        SellList.EndUpdate()
    End Sub
    ''' <summary>
    ''' Fills SeriesIndixes the same way as FillList, but sorts SeriesItems, reading each row's
    ''' totals through its Tag into SeriesItemsP.
    ''' </summary>
    Public Sub FillList2()
        On Error Resume Next
        SeriesList.BeginUpdate()
        Dim Arr(SeriesItems.Count - 1) As Core.SortArr
        Dim ArrActivated As String = ""
        For i = 0 To Arr.Length - 1
            Arr(i) = New Core.SortArr
            Arr(i).id = i
            Select Case ColSort2
                Case 0
                    Arr(i).val_int = SeriesItemsP(CInt(SeriesItems(i).Tag)).Series
                    ArrActivated = "INT"
                Case 1
                    Arr(i).val_date = SeriesItemsP(CInt(SeriesItems(i).Tag)).CreationDate
                    ArrActivated = "DAT"
                Case 2
                    ' When every series has a single value, sorting is numeric on that value.
                    ' Otherwise it sorts by the joined text shown in subitem 2.
                    If OnlyOneNominal = True Then
                        Arr(i).val_int = SeriesItemsP(CInt(SeriesItems(i).Tag)).Nominals(0)
                        ArrActivated = "INT"
                    Else
                        Arr(i).val_str = SeriesItems(i).SubItems(2).Text
                        ArrActivated = "STR"
                    End If
                Case 3
                    Arr(i).val_int = SeriesItemsP(CInt(SeriesItems(i).Tag)).ActivatedCards
                    ArrActivated = "INT"
                Case 4
                    ' Remaining cards, all minus activated, match the value shown in column 4.
                    Arr(i).val_int = SeriesItemsP(CInt(SeriesItems(i).Tag)).AllCards - SeriesItemsP(CInt(SeriesItems(i).Tag)).ActivatedCards
                    ArrActivated = "INT"
            End Select
        Next
        Select Case ArrActivated
            Case "STR"
                Array.Sort(Arr, Function(a As Core.SortArr, b As Core.SortArr) String.Compare(a.val_str, b.val_str))
            Case "INT"
                Array.Sort(Arr, Function(a As Core.SortArr, b As Core.SortArr) Decimal.Compare(a.val_int, b.val_int))
            Case "DAT"
                Array.Sort(Arr, Function(a As Core.SortArr, b As Core.SortArr) Core.CompareDate(a.val_date, b.val_date))
        End Select
        ReDim SeriesIndixes(Arr.Length - 1)
        If DirectionSort2 > 0 Then
            For i = SeriesIndixes.Length - 1 To 0 Step -1
                SeriesIndixes(SeriesIndixes.Length - i - 1) = CInt(Arr(i).id)
            Next
        Else
            For i = 0 To SeriesIndixes.Length - 1
                SeriesIndixes(i) = CInt(Arr(i).id)
            Next
        End If
        SeriesList.VirtualListSize = SeriesItems.Count
        SeriesList.EndUpdate()
    End Sub
    Private Sub SellCards_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        On Error Resume Next
        LastRowFullSize(SeriesList, 0)
    End Sub

    ''' <summary>
    ''' Reloads all card data and rebuilds both lists. The two refresh buttons are disabled during
    ''' the load and re-enabled on both the failure path and the success path.
    ''' </summary>
    Private Sub SellCards_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        On Error Resume Next
        ToolStripButton2.Enabled = False
        ToolStripButton5.Enabled = False
        Core.EnableDoubleBuffer(SellList)
        Core.EnableDoubleBuffer(SeriesList)
        SellList.BeginUpdate()
        SeriesList.BeginUpdate()
        SeriesItems.Clear()
        SeriesItemsP.Clear()
        ' Columns from index 3 onward are the value columns added by the previous load; the first
        ' three stay.
        For i = SellList.Columns.Count - 1 To 3 Step -1
            SellList.Columns.RemoveAt(i)
        Next
        ' A new connection is requested when none exists or the current one reports not connected.
        If IsNothing(SQLobj) Then GoTo PingSQL
        If Not SQLobj.isConnected Then GoTo PingSQL
        GoTo Executed
PingSQL:
        SQLobj = Core.GetNewSQLConnection(False, MyProgress)
        ' If reconnecting fails, the list updates are closed and the buttons restored before the
        ' message, so the form stays usable.
        If Not SQLobj.isConnected Then
            SellList.EndUpdate()
            SeriesList.EndUpdate()
            ToolStripButton2.Enabled = True
            ToolStripButton5.Enabled = True
            MsgBox(Core.Strings(770), vbExclamation)
            Exit Sub
        End If
Executed:
        Dim mySQLSelect As String
        Dim LoadTime As Date = Now
        mySQLSelect = "SELECT cardno, cardlogin, cardpassword, cardpar, cardpar2, moneytype, createdate, activatedate, activator, params, isenabled, selling_point, series FROM cards"
        ' The first load reuses BackLink.Cards when BackLink reports all cards read. Clearing
        ' FirstRefresh below makes every later refresh query the database.
        If FirstRefresh = True And BackLink.AllCardsReaded = True Then
            Ret = BackLink.Cards
        Else
            Ret = WaitBGsql(New SQL_BG(SQLobj, mySQLSelect), False, Me, MyProgress)
        End If
        FirstRefresh = False
        ' Stays true until some series shows a second distinct value; FillList2 reads it to choose
        ' how to sort column 2.
        OnlyOneNominal = True
        Dim tmpDBItem As Object
        Dim LoadTime1, LoadTime2 As Integer
        Dim tmpSeries As Int64
        Dim Penny As Single
        Dim Activated As Single
        Dim CardIsEnabled As Boolean
        Dim tmpDate As Date
        LoadTime1 = CInt(Now.Subtract(LoadTime).TotalMilliseconds)
        Nominals.Clear()
        Dim tmpnominalsel As Int64
        If IsNothing(Ret) = False Then
            For Each tmpDBItem In CType(Ret, System.Collections.IEnumerable)
                ' Indices follow the SELECT list: 12 series, 6 createdate, 4 cardpar2 (the series
                ' value), 3 cardpar, 10 isenabled.
                tmpSeries = CLng(tmpDBItem(12))
                tmpDate = CDate(tmpDBItem(6))
                Penny = CSng(tmpDBItem(4))
                Activated = CSng(tmpDBItem(3))
                ' True when the isenabled column is 0.
                CardIsEnabled = Int(tmpDBItem(10)) = 0
                ' Linear search for the card's series. A match updates that entry and jumps past
                ' the Add below.
                For i As Integer = 0 To SeriesItemsP.Count - 1
                    If SeriesItemsP(i).Series = tmpSeries Then
                        ' Keeps the earliest creation date among the series' cards.
                        If SeriesItemsP(i).CreationDate > tmpDate Then SeriesItemsP(i).CreationDate = tmpDate
                        For ii As Byte = 0 To SeriesItemsP(i).Nominals.Count - 1
                            If SeriesItemsP(i).Nominals(ii) = Penny Then GoTo NominalIsEqualed
                        Next
                        SeriesItemsP(i).Nominals.Add(Penny)
                        OnlyOneNominal = False
NominalIsEqualed:
                        ' A series stays Disabled only while every card seen has isenabled 0. For
                        ' example, cards with 0, 0, 1 leave it not disabled.
                        If CardIsEnabled = False Then If SeriesItemsP(i).Disabled = True Then SeriesItemsP(i).Disabled = False
                        SeriesItemsP(i).AllCards += 1
                        ' ActivatedCards changes only for cards whose cardpar is 0.
                        SeriesItemsP(i).ActivatedCards += Int(Activated = 0)
                        GoTo ExitLoop
                    End If
                Next
                ' First card of a new series; the same zero test on cardpar sets the starting
                ' activated count.
                SeriesItemsP.Add(New MySeriesInfo(tmpSeries, tmpDate, Penny, 1, CInt(Int(Activated = 0)), CardIsEnabled))
ExitLoop:
                ' The series filter only limits the value counting below. Series totals above are
                ' built from every card.
                If SeriesFilter.Count > 0 Then If SeriesFilter.IndexOf(CInt(tmpDBItem(12))) = -1 Then GoTo SkipFilter
                If Activated > 0 Then
                    ' Cards are counted only when cardpar is above 0 and selling_point is above
                    ' 10000; the selling_point value is used as the point's GUID.
                    If tmpDBItem(11) > 10000 Then
                        If Activated > 0 Then
                            tmpnominalsel = tmpDBItem(11)
                            Dim MoneyType As Boolean = tmpDBItem(5) = 1
                            ' A GUID with no matching selling point is turned into 0, which skips
                            ' the card.
                            If FindIndexCore.FindSellingPointIndexFromGUID(tmpnominalsel) < 0 Then tmpnominalsel = 0
                            If tmpnominalsel <> 0 Then
                                ' An existing entry with the same value, selling point and money
                                ' type is incremented; otherwise a new entry is added.
                                For i As Integer = 0 To Nominals.Count - 1
                                    If CSng(Nominals(i).Cash) = Activated And Nominals(i).ParentSellingPoint = tmpnominalsel And Nominals(i).MoneyType = MoneyType Then
                                        Nominals(i).Count += 1
                                        GoTo AlreadyIs
                                    End If
                                Next
                                ' A new entry is hidden when another selling point already has
                                ' this value and money type, so only one column appears for it.
                                Dim tmpvisible As Boolean = True
                                For i As Integer = 0 To Nominals.Count - 1
                                    If CSng(Nominals(i).Cash) = Activated And Nominals(i).MoneyType = MoneyType Then
                                        tmpvisible = False
                                        Exit For
                                    End If
                                Next
                                Nominals.Add(New NominalInfo(Activated, tmpnominalsel, MoneyType, tmpvisible))
                            End If
                        End If
                    End If
                End If
AlreadyIs:
SkipFilter:
            Next
            ' Header text is the value rounded to 2 places away from zero, then Strings(382) or
            ' the currency name by money type, then Strings(1016). The Tag keeps the unrounded
            ' Cash for matching in RetrieveVirtualItem.
            For i As Integer = 0 To Nominals.Count - 1
                If Nominals(i).IsVisible = True Then
                    Dim tmpcol As ColumnHeader = SellList.Columns.Add(CStr(Math.Round(Nominals(i).Cash, 2, MidpointRounding.AwayFromZero)) & " " & If(Nominals(i).MoneyType = True, Core.Strings(382), Core.MyParams.CurrencyName) & ", " & Core.Strings(1016))
                    tmpcol.Tag = Nominals(i).Cash
                    tmpcol.Width = 82
                End If
            Next
        End If
        ' Builds one cached row per series. Rows are greyed when the series is disabled, and each
        ' row's Tag is its SeriesItemsP index.
        For i As Integer = 0 To SeriesItemsP.Count - 1
            Dim tmpItem As New ListViewItem(CStr(SeriesItemsP(i).Series))
            tmpItem.Tag = i
            tmpItem.ImageIndex = 0
            tmpItem.ForeColor = If(SeriesItemsP(i).Disabled = True, Color.FromKnownColor(KnownColor.ControlDark), Color.Black)
            Dim sb As New Text.StringBuilder
            ' Joins all values but the last with "; " and appends the last without a separator;
            ' this relies on Nominals never being empty.
            For ii As Integer = 0 To SeriesItemsP(i).Nominals.Count - 2
                sb.Append(CStr(SeriesItemsP(i).Nominals(ii)) & " " & Core.MyParams.CurrencyName & "; ")
            Next
            sb.Append(CStr(SeriesItemsP(i).Nominals(SeriesItemsP(i).Nominals.Count - 1)) & " " & Core.MyParams.CurrencyName)
            Dim tmpcommentstr As String = ""
            ' Takes the comment of the first SeriesComment entry for this series, or leaves it
            ' empty.
            For ii As Integer = 0 To Core.MyParams.SeriesComment.Count - 1
                If Core.MyParams.SeriesComment(ii).Series = SeriesItemsP(i).Series Then
                    tmpcommentstr = Core.MyParams.SeriesComment(ii).Comment
                    Exit For
                End If
            Next
            tmpItem.SubItems.AddRange(New ListViewItem.ListViewSubItem() { _
            New ListViewItem.ListViewSubItem(tmpItem, CStr(SeriesItemsP(i).CreationDate)), _
            New ListViewItem.ListViewSubItem(tmpItem, sb.ToString), _
            New ListViewItem.ListViewSubItem(tmpItem, CStr(SeriesItemsP(i).ActivatedCards) & " " & Core.Strings(539) & " " & CStr(SeriesItemsP(i).AllCards)), _
            New ListViewItem.ListViewSubItem(tmpItem, CStr(SeriesItemsP(i).AllCards - SeriesItemsP(i).ActivatedCards)), _
            New ListViewItem.ListViewSubItem(tmpItem, tmpcommentstr)})
            SeriesItems.Add(tmpItem)
        Next
        MyProgress.Visible = False
        ' Both index arrays are rebuilt only after SeriesItems and the value columns are complete.
        FillList()
        FillList2()
        LoadTime2 = CInt(Now.Subtract(LoadTime).TotalMilliseconds)
        SellList.EndUpdate()
        SeriesList.EndUpdate()
        ToolStripButton2.Enabled = True
        ToolStripButton5.Enabled = True
        TabControl1_SelectedIndexChanged(Me, Nothing)
    End Sub
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Close()
    End Sub

    Private Sub SellContext_Opening(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles SellContext.Opening
        Dim i As Boolean = SellList.SelectedIndices.Count > 0
        ToolStripMenuItem10.Enabled = i
        ToolStripMenuItem11.Enabled = i
    End Sub

    Private Sub ToolStripSplitButton1_ButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripSplitButton1.ButtonClick
        ToolStripSplitButton1.ShowDropDown()
    End Sub

    ''' <summary>
    ''' Rebuilds the series filter menu from the rows held in Ret, using column 12 through a
    ''' temporary ComboBox. Each entry is checked when its series is in SeriesFilter and carries the
    ''' series number in its Tag.
    ''' </summary>
    Private Sub ToolStripSplitButton1_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripSplitButton1.DropDownOpening
        On Error Resume Next
        Dim tmpCombo As New ComboBox
        Core.FillCardSeries(tmpCombo, CType(Ret, System.Collections.Generic.List(Of Object())), 12)
        ToolStripSplitButton1.DropDownItems.Clear()
        Dim tmpMenuItem As ToolStripItem
        For i As Integer = 0 To tmpCombo.Items.Count - 1
            tmpMenuItem = ToolStripSplitButton1.DropDownItems.Add(Core.Strings(1043) & " " & tmpCombo.Items(i), Nothing, AddressOf menuItem3_Click)
            CType(tmpMenuItem, ToolStripMenuItem).Checked = SeriesFilter.IndexOf(CInt(tmpCombo.Items(i))) > -1
            tmpMenuItem.Tag = CInt(tmpCombo.Items(i))
        Next
        tmpCombo.Dispose()
        tmpCombo = Nothing
    End Sub

    ''' <summary>
    ''' Toggles one series in SeriesFilter and reloads, so the value counts reflect the new filter.
    ''' </summary>
    Private Sub menuItem3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        On Error Resume Next
        sender.checked = Not sender.checked
        If sender.checked = True Then SeriesFilter.Add(CInt(sender.tag)) Else SeriesFilter.Remove(CInt(sender.tag))
        SellCards_Shown(Me, Nothing)
    End Sub

    Private Sub ToolStripButton2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton2.Click
        SellCards_Shown(Me, Nothing)
    End Sub
    Friend FirstRefresh As Boolean = True
    ''' <summary>
    ''' Series numbers whose cards are counted per selling point; an empty list counts every series.
    ''' </summary>
    Friend SeriesFilter As New List(Of Integer)
    Friend OnlyOneNominal As Boolean

    Private Sub ToolStripButton5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton5.Click
        ToolStripButton2_Click(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Like SellList_ColumnClick: each click flips DirectionSort2 and re-sorts through FillList2.
    ''' </summary>
    Private Sub SeriesList_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles SeriesList.ColumnClick
        On Error Resume Next
        EnableDoubleBuffer(SellList)
        ColSort2 = e.Column
        DirectionSort2 = -DirectionSort2
        SeriesList.BeginUpdate()
        FillList2()
        SeriesList.EndUpdate()
        SeriesList.Refresh()
    End Sub
    ''' <summary>
    ''' Returns the cached SeriesItems row, so any text changed on that object shows directly.
    ''' </summary>
    Private Sub SeriesList_RetrieveVirtualItem(ByVal sender As Object, ByVal e As System.Windows.Forms.RetrieveVirtualItemEventArgs) Handles SeriesList.RetrieveVirtualItem
        Try
            Dim tmpItem As ListViewItem = SeriesItems(SeriesIndixes(e.ItemIndex))
            e.Item = tmpItem
        Catch ex As Exception
            e.Item = RetGoodItem(SeriesList)
        End Try
    End Sub
    Private Sub SeriesList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SeriesList.SelectedIndexChanged
    End Sub
    Private SQLobj As SQL
    Public NowClosing As Boolean = False
    Public BackLink As CardsFRM
    ''' <summary>
    ''' Last loaded card rows, also read by the series filter menu.
    ''' </summary>
    Private Ret As Object
    Private Nominals As New List(Of NominalInfo)
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' After confirmation, sets isenabled to 0 for every card of each selected series and reloads.
    ''' </summary>
    Private Sub ToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem1.Click
        On Error Resume Next
        If MsgBox(Core.Strings(1054), MsgBoxStyle.OkCancel) = MsgBoxResult.Ok Then
            If IsNothing(SQLobj) Then GoTo PingSQL
            If Not SQLobj.isConnected Then GoTo PingSQL
            GoTo Executed
PingSQL:
            SQLobj = Core.GetNewSQLConnection(False, MyProgress)
            If Not SQLobj.isConnected Then
                MsgBox(Core.Strings(770), vbExclamation)
                Exit Sub
            End If
Executed:
            Dim tmpItem As ListViewItem
            For i As Integer = 0 To SeriesList.SelectedIndices.Count - 1
                tmpItem = SeriesList.Items(SeriesList.SelectedIndices(i))
                ' The series number is the row's text, converted with CLng before it goes into the
                ' statement.
                SQLobj.ExecuteSQL("UPDATE `cards` SET `isenabled`=0 WHERE `series` = " & CStr(CLng(tmpItem.Text)), False)
            Next
            ToolStripButton2_Click(Me, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' After confirmation, sets isenabled to 1 for every card of each selected series and reloads.
    ''' </summary>
    Private Sub ToolStripMenuItem2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem2.Click
        On Error Resume Next
        If MsgBox(Core.Strings(1053), MsgBoxStyle.OkCancel) = MsgBoxResult.Ok Then
            If IsNothing(SQLobj) Then GoTo PingSQL
            If Not SQLobj.isConnected Then GoTo PingSQL
            GoTo Executed
PingSQL:
            SQLobj = Core.GetNewSQLConnection(False, MyProgress)
            If Not SQLobj.isConnected Then
                MsgBox(Core.Strings(770), vbExclamation)
                Exit Sub
            End If
Executed:
            Dim tmpItem As ListViewItem
            For i As Integer = 0 To SeriesList.SelectedIndices.Count - 1
                tmpItem = SeriesList.Items(SeriesList.SelectedIndices(i))
                SQLobj.ExecuteSQL("UPDATE `cards` SET `isenabled`=1 WHERE `series` = " & CStr(CLng(tmpItem.Text)), False)
            Next
            ToolStripButton2_Click(Me, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Moves focus to the list on the active tab; it is also called at the end of each reload.
    ''' </summary>
    Private Sub TabControl1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabControl1.SelectedIndexChanged
        If TabControl1.SelectedIndex = 0 Then
            SellList.Focus()
        Else
            SeriesList.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Sets one comment on every selected series. The dialog is prefilled from the first selected
    ''' row.
    ''' </summary>
    Private Sub КомментарийToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles КомментарийToolStripMenuItem.Click
        On Error Resume Next
        If SeriesList.SelectedIndices.Count = 0 Then Exit Sub
        Dim Comm As New ChangeComment
        Comm.UseThisCommnt.Visible = False
        Comm.CommentText.Text = SeriesList.Items(SeriesList.SelectedIndices(0)).SubItems(5).Text
        If Comm.ShowDialog = Windows.Forms.DialogResult.OK Then
            For i As Integer = 0 To SeriesList.SelectedIndices.Count - 1
                ' Updates the cached row through SeriesIndixes, so the virtual list shows the new
                ' text without a reload.
                SeriesItems(SeriesIndixes(SeriesList.SelectedIndices(i))).SubItems(5).Text = Comm.CommentText.Text
                For ii As Integer = 0 To Core.MyParams.SeriesComment.Count - 1
                    ' An existing SeriesComment entry for the series is overwritten; if there is
                    ' none, a new entry is added.
                    If Core.MyParams.SeriesComment(ii).Series = SeriesList.Items(SeriesList.SelectedIndices(i)).SubItems(0).Text Then
                        Core.MyParams.SeriesComment(ii).Comment = Comm.CommentText.Text
                        GoTo IsCommentFinded
                    End If
                Next
                Core.MyParams.SeriesComment.Add(New SeriesCommentInfo(CLng(SeriesList.Items(SeriesList.SelectedIndices(i)).SubItems(0).Text), Comm.CommentText.Text))
IsCommentFinded:
            Next
            Dim tmpinstance As New SaveLoadCore3
            Dim sb As New Text.StringBuilder
            SyncLock Core.MyParams.SeriesComment
                For Each tmpItem As Settings.SeriesCommentInfo In Core.MyParams.SeriesComment
                    sb.Append(CStr(tmpItem.Series) & "||" & tmpItem.Comment & "/\")
                Next
            End SyncLock
            tmpinstance = Nothing
            SeriesList.Refresh()
        End If
        Comm.Dispose()
        Comm = Nothing
    End Sub
End Class
End Namespace
