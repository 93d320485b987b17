' Filters and sorts the data behind the activity window's lists and handles the filter toolbar.
' AcceptFilter builds FlowDATA2 from FlowDATA through FlowSorter workers on background threads.
' FillList2 then orders FlowDATA2 into FlowIndixes using FlowSorter2 workers and a final sort.
' FillList and FillList3 do the same single-threaded for ActivityDATA into ActivityIndixes and
' FastDATA into FastIndixes. The waiting loops poll the shared MemAlert flag to abort with a
' message. Closing the filter bar runs SetFilter, AcceptFilter and FillList2 in that order, and
' only then sizes FlowList from FlowIndixes.
Imports OpenPop.Mime
Imports System.Net
Imports OpenPop.Pop3
Imports ZentaLia.Core
Imports System.Drawing.Drawing2D

' The activity window's code, one copy for both consoles: the server program (003_ZentaLia)
' links these files, where the class stands in the ZentaLia namespace (Mikrotik).
#If Mikrotik Then
Namespace ZentaLia
#End If
Partial Friend Class Activity
    Inherits Form

    ''' <summary>
    ''' Rebuilds FlowDATA2 from FlowDATA under the current Filter. The toolbar buttons, FilterButton
    ''' and the wait cursor are switched off for the run, and each exit path below turns them back
    ''' on. With On Error Resume Next, a failing statement such as a DNS lookup is skipped and the
    ''' method goes on.
    ''' </summary>
    Private Sub AcceptFilter()
        On Error Resume Next
        StatusLabel1.Text = Strings(356)
        ToolStripButton3.Enabled = False
        ToolStripButton4.Enabled = False
        ToolStripButton5.Enabled = False
        FilterButton.Enabled = False
        Cursor = Cursors.WaitCursor
        ' Lets the form repaint the status text and disabled buttons before the long work starts.
        Application.DoEvents()

        FlowDATA2 = New List(Of Core.FlowStruct2)
        Dim date1 As DateTime = Now
        FlowList.BeginUpdate()
        ' With no flow data loaded, FlowDATA2 stays the empty list created above and the controls
        ' are restored.
        If IsNothing(FlowDATA) Then
            StatusLabel1.Text = ""
            ToolStripButton5.Enabled = True
            ToolStripButton4.Enabled = True
            ToolStripButton3.Enabled = True
            FilterButton.Enabled = True
            Cursor = Cursors.Default
            FlowList.EndUpdate()
            Exit Sub
        ElseIf Not Filter.UseFilter Then
            GC.Collect(GC.MaxGeneration)
            FlowDATA2 = FlowDATA
            StatusLabel1.Text = ""
            ToolStripButton5.Enabled = True
            ToolStripButton4.Enabled = True
            ToolStripButton3.Enabled = True
            FilterButton.Enabled = True
            Cursor = Cursors.Default
            FlowList.EndUpdate()
            Exit Sub
        End If
        FlowDATA2 = New List(Of Core.FlowStruct2)
        '### проверяем по ip с помощью dns
        ' Единый список хостов, фильтруемых по Yes или No
        Dim HostIPs As List(Of Long) = New List(Of Long)
        ' Each ';'-separated name is resolved through DNS. Every returned address has its first
        ' four bytes read as a machine-order Int32, which goes into HostIPs. For example, "a;b"
        ' gives the addresses of both hosts in one list.
        If Filter.UseHostFilter Then ' провекра по символьному имени
            Dim hosts As String() = Split(Filter.Host, ";")
            For Each host As String In hosts ' проходим по имени хостов
                Dim myIPHostEntry As IPHostEntry = Dns.GetHostEntry(host)
                For Each ipadress As IPAddress In myIPHostEntry.AddressList
                    HostIPs.Add(System.BitConverter.ToInt32(IPAddress.Parse(ipadress.ToString).GetAddressBytes(), 0))
                Next
            Next
        End If
        ' Entries of FilterListYes that FindLanIndex cannot match (-1) are dropped, so only known
        ' indexes reach the workers. FiltersIntListNo below follows the same rule.
        Dim FiltersIntListYes As List(Of Integer) = New List(Of Integer)
        Dim x As Integer
        For Each tmpstr As String In FilterListYes
            x = FindLanIndex(tmpstr)
            If x > -1 Then
                FiltersIntListYes.Add(x)
            End If
        Next

        Dim FiltersIntListNo As List(Of Integer) = New List(Of Integer)
        Dim y As Integer
        For Each tmpstr As String In FilterListNo
            y = FindLanIndex(tmpstr)
            If y > -1 Then
                FiltersIntListNo.Add(y)
            End If
        Next
        ' reset
        FlowDATA2.Clear()
        ' Reserves room for the worst case, where every record passes the filter, so the list does
        ' not regrow while workers add to it.
        FlowDATA2.Capacity = FlowDATA.Count
        Dim Count As Integer = System.Environment.ProcessorCount
        ' The worker count is fixed at one here, so a single FlowSorter gets the whole range 0 to
        ' FlowDATA.Count - 1.
        Count = 1
        Dim Sorters As List(Of FlowSorter) = New List(Of FlowSorter)
        ' Perc is the width of each worker's slice minus one. With one worker and 500 records it
        ' is 499, so the slice is 0..499.
        Dim Perc As Integer = (FlowDATA.Count - 1) \ Count
        Dim tmpVal As Integer = -1
        Dim tmpThread As Threading.Thread

        For x = 0 To Count - 1
            Dim StartIndex As Integer = tmpVal + 1
            Dim tmpSort As FlowSorter = New FlowSorter
            Sorters.Add(tmpSort)
            ' Every worker shares the same Filter, lists, HostIPs and output list FlowDATA2. Only
            ' StartIndex and StopIndex differ between them.
            tmpSort.Filter = Filter
            tmpSort.FilterListNo = FilterListNo
            tmpSort.FilterListYes = FilterListYes
            tmpSort.FiltersIntListNo = FiltersIntListNo
            tmpSort.FiltersIntListYes = FiltersIntListYes
            tmpSort.FlowDATA = FlowDATA
            tmpSort.FlowDATA2 = FlowDATA2
            tmpSort.HostIPs = HostIPs
            tmpSort.MoreLessTriger = MoreLessTriger
            tmpSort.UseNoFilter = UseNoFilter
            tmpSort.UseYesFilter = UseYesFilter
            tmpSort.StartIndex = StartIndex
            tmpSort.StopIndex = StartIndex + Perc
            ' Caps the last slice at the final record. tmpVal then carries the end forward so the
            ' next slice starts just after it.
            If tmpSort.StopIndex > FlowDATA.Count - 1 Then tmpSort.StopIndex = FlowDATA.Count - 1
            tmpVal = tmpSort.StopIndex
            tmpThread = New Threading.Thread(AddressOf tmpSort.GoSort)
            tmpThread.SetApartmentState(Threading.ApartmentState.STA)
            tmpThread.Start()
        Next
        ' Polls the workers while pumping UI messages, sleeping 1 ms per pass so the form stays
        ' responsive without a busy spin. A raised MemAlert ends the wait early, and ShowMemAlert
        ' then resets the cursor.
        While AllThreadFinished(Sorters) = False
            If MemAlert Then
                MemAlert = False
                ShowMemAlert(Nothing)
                ToolStripButton5.Enabled = True
                ToolStripButton4.Enabled = True
                ToolStripButton3.Enabled = True
                FilterButton.Enabled = True
                FlowList.EndUpdate()
                Exit Sub
            End If
            Application.DoEvents()
            System.Threading.Thread.Sleep(1)
        End While
        Dim date2 As DateTime = Now
        Dim ElapsetMilliSec As Integer = (date2 - date1).TotalMilliseconds
        StatusLabel1.Text = ""
        ToolStripButton5.Enabled = True
        ToolStripButton4.Enabled = True
        ToolStripButton3.Enabled = True
        FilterButton.Enabled = True
        Cursor = Cursors.Default
        FlowList.EndUpdate()
    End Sub

#Region "First Sort"
    ''' <summary>
    ''' Sorts ActivityDATA by column ColSort2 and writes the resulting row order into
    ''' ActivityIndixes. Each row gets a SortArr holding its original position (id) and one key. The
    ''' key is numeric (val_int) for columns 0, 2, 4 and 5 and text (val_str) for the others.
    ''' </summary>
    Private Sub FillList()
        On Error Resume Next
        Dim Arr(ActivityDATA.Count - 1) As Core.SortArr
        Dim tmp_str As String = ""
        ' Picks the comparison kind per column. It must match which key field the loop below
        ' fills, or rows would sort on empty keys.
        Select Case ColSort2
            Case 0
                tmp_str = "INT"
            Case 1
                tmp_str = "STR"
            Case 2
                tmp_str = "INT"
            Case 3
                tmp_str = "STR"
            Case 4
                tmp_str = "INT"
            Case 5
                tmp_str = "INT"
            Case 6
                tmp_str = "STR"
            Case 7
                tmp_str = "STR"
            Case 8
                tmp_str = "STR"
        End Select
        For x = 0 To Arr.Length - 1
            Arr(x) = New Core.SortArr
            Arr(x).id = x
            Select Case ColSort2
                Case 0
                    Arr(x).val_int = ActivityDATA(x)(0)
                Case 1
                    Arr(x).val_str = CType(ActivityDATA(x)(1), MTRI).Protocol
                Case 2
                    Dim str() As String = Split(CType(ActivityDATA(x)(1), MTRI).src_address.ToString, ":")
                    Dim addressBytes(3) As Byte
                    addressBytes = IPAddress.Parse(str(0)).GetAddressBytes()
                    Arr(x).val_int = CLng(addressBytes(0)) * 16777216 + CLng(addressBytes(1)) * 65536 + addressBytes(2) * 256 + CLng(addressBytes(3))
                Case 3
                    Arr(x).val_str = CType(ActivityDATA(x)(1), MTRI).Tag
                Case 4
                    Dim str() As String = Split(CType(ActivityDATA(x)(1), MTRI).dst_address.ToString, ":")
                    Dim addressBytes(3) As Byte
                    addressBytes = IPAddress.Parse(str(0)).GetAddressBytes()
                    Arr(x).val_int = CLng(addressBytes(0)) * 16777216 + CLng(addressBytes(1)) * 65536 + addressBytes(2) * 256 + CLng(addressBytes(3))
                Case 5
                    Dim str() As String = Split(CType(ActivityDATA(x)(1), MTRI).dst_address.ToString, ":")
                    If str.Length > 1 Then Arr(x).val_int = str(1)
                Case 6
                    Arr(x).val_str = CType(ActivityDATA(x)(1), MTRI).TCP_State
                Case 7
                    Arr(x).val_str = CType(ActivityDATA(x)(1), MTRI).Timeout
                Case 8
                    Arr(x).val_str = CType(ActivityDATA(x)(1), MTRI).Ret
            End Select


            ' Past one million rows, a 32-bit process (IntPtr.Size <> 8) with MemUsage above 1400
            ' drops the key array, collects garbage and stops. ActivityIndixes then keeps its
            ' previous order.
            If x > 1000000 Then
                If MemUsage > 1400 And IntPtr.Size <> 8 Then
                    Arr = Nothing
                    GC.Collect(GC.MaxGeneration)
                    MsgBox(Strings(358), MsgBoxStyle.Information) 'При сортироывке использовано слишком много памяти. Сортировка остановлена. Используйте 64-битную версию Windows для увеличения доступной памяти.
                    Me.Cursor = Cursors.Default
                    Exit Sub
                End If
            End If
        Next
        Select Case tmp_str
            Case "STR"
                ' Comparer(Of String).Default puts Nothing before any text, so rows with no key
                ' come first in ascending order.
                Array.Sort(Of Core.SortArr)(Arr, Function(x, y)
                                                     Return Comparer(Of String).Default.Compare(x.val_str, y.val_str)
                                                 End Function)
            Case "INT"
                Array.Sort(Of Core.SortArr)(Arr, Function(x, y)
                                                     Return Comparer(Of Decimal).Default.Compare(x.val_int, y.val_int)
                                                 End Function)
            Case "DAT"
                Array.Sort(Of Core.SortArr)(Arr, Function(x, y)
                                                     Return Comparer(Of Date).Default.Compare(x.val_date, y.val_date)
                                                 End Function)
        End Select
        ActivityIndixes = New Long(Arr.Length - 1) {}
        ' A positive direction fills ActivityIndixes back to front, giving descending order. With
        ' three sorted rows, x=2 goes to slot 0 and x=0 goes to slot 2. Otherwise the sorted ids
        ' are copied in order.
        If DirectionSort2 > 0 Then
            For x = ActivityIndixes.Length - 1 To 0 Step -1
                ActivityIndixes(ActivityIndixes.Length - x - 1) = Arr(x).id
            Next
        Else
            For x = 0 To ActivityIndixes.Length - 1
                ActivityIndixes(x) = Arr(x).id
            Next
        End If
        ' Redraws the list after ActivityIndixes has been replaced. The key array is then released
        ' and collected.
        ActivityList.Refresh()
        Arr = Nothing
        GC.Collect(GC.MaxGeneration)
    End Sub
#End Region

#Region "Fast Sort"
    ''' <summary>
    ''' Sorts FastDATA by column ColSort3 into FastIndixes, using the same key and direction scheme
    ''' as FillList.
    ''' </summary>
    Private Sub FillList3()
        On Error Resume Next
        GC.Collect(GC.MaxGeneration)
        ' Column 0 in direction 1 needs no key building. The indexes are simply reversed, so 3
        ' rows give 2, 1, 0.
        If ColSort3 = 0 And DirectionSort3 = 1 Then
            FastIndixes = New Long(FastDATA.Count - 1) {}
            For x = 0 To FastDATA.Count - 1
                FastIndixes(x) = FastDATA.Count - x - 1
            Next
            FastList.Refresh()
            Exit Sub
        End If
        Dim Arr(FastDATA.Count - 1) As Core.SortArr
        Dim tmp_str As String = ""
        Select Case ColSort3
            Case 0
                tmp_str = "INT"
            Case 1
                tmp_str = "STR"
            Case 2
                tmp_str = "INT"
            Case 3
                tmp_str = "INT"
        End Select
        For x = 0 To Arr.Length - 1
            Arr(x) = New Core.SortArr
            Arr(x).id = x
            Select Case ColSort3
                Case 0
                    Arr(x).val_int = FastDATA(x)(1)
                Case 1
                    ' Column 1 sorts by client name, found by the user id in field 0. When no user
                    ' matches, val_str stays Nothing and the row sorts first.
                    Dim t As User = FindUSRindexFromShortGUID3(CType(FastDATA(x)(0), Long), 0)
                    If Not IsNothing(t) Then Arr(x).val_str = t.Autorize.Client
                Case 2
                    Arr(x).val_int = FastDATA(x)(2)
                Case 3
                    Arr(x).val_int = FastDATA(x)(3)
            End Select
            ' Uses the same memory guard as FillList, with its own message. FastIndixes keeps its
            ' old order on this exit.
            If x > 1000000 Then
                If MemUsage > 1400 And IntPtr.Size <> 8 Then
                    Arr = Nothing
                    GC.Collect(GC.MaxGeneration)
                    MsgBox(Strings(357), MsgBoxStyle.Information)
                    Me.Cursor = Cursors.Default
                    Exit Sub
                End If
            End If
        Next
        Select Case tmp_str
            Case "STR"
                Array.Sort(Of Core.SortArr)(Arr, Function(x, y)
                                                     Return Comparer(Of String).Default.Compare(x.val_str, y.val_str)
                                                 End Function)
            Case "INT"
                Array.Sort(Of Core.SortArr)(Arr, Function(x, y)
                                                     Return Comparer(Of Decimal).Default.Compare(x.val_int, y.val_int)
                                                 End Function)
            Case "DAT"
                Array.Sort(Of Core.SortArr)(Arr, Function(x, y)
                                                     Return Comparer(Of Date).Default.Compare(x.val_date, y.val_date)
                                                 End Function)
        End Select
        FastIndixes = New Long(Arr.Length - 1) {}
        ' A positive DirectionSort3 reverses the sorted ids into FastIndixes, and any other value
        ' keeps them ascending.
        If DirectionSort3 > 0 Then
            For x = FastIndixes.Length - 1 To 0 Step -1
                FastIndixes(FastIndixes.Length - x - 1) = Arr(x).id
            Next
        Else
            For x = 0 To FastIndixes.Length - 1
                FastIndixes(x) = Arr(x).id
            Next
        End If
        FastList.Refresh()
        Arr = Nothing
        GC.Collect(GC.MaxGeneration)
    End Sub
#End Region

#Region "Sort by First Col"
    ''' <summary>
    ''' Orders FlowDATA2 by column ColSort into FlowIndixes. FlowSorter2 workers, one per processor,
    ''' fill the shared key array Arr2, and this thread then sorts it. It expects AcceptFilter to
    ''' have built FlowDATA2 first.
    ''' </summary>
    Private Sub FillList2()
        On Error Resume Next
        Dim date1 As DateTime = Now
        FlowList.BeginUpdate()
        GC.Collect(GC.MaxGeneration)
        ' When the filtered set exceeds MAX_FILTERED_RECORDS, or the no-filter option is on,
        ' sorting is skipped and the records are shown in reverse order. For example, 3 records
        ' give 2, 1, 0.
        If FlowDATA2.Count > MAX_FILTERED_RECORDS Or MyParams.NoFilterNetFlowResult = True Then
            FlowIndixes = New Long(FlowDATA2.Count - 1) {}
            For x = 0 To FlowDATA2.Count - 1
                FlowIndixes(x) = FlowDATA2.Count - x - 1
            Next
            FlowList.EndUpdate()
            FlowList.Refresh()
            Exit Sub
        End If


        Dim Arr2(FlowDATA2.Count - 1) As Core.SortStruct
        Dim tmp_str As String = ""
        ' Columns 0 to 5 compare numerically on val_int3 and column 6 compares on val_str. Any
        ' other column leaves tmp_str empty, so Arr2 is left unsorted.
        Select Case ColSort
            Case 0
                tmp_str = "INT"
            Case 1
                tmp_str = "INT"
            Case 2
                tmp_str = "INT"
            Case 3
                tmp_str = "INT"
            Case 4
                tmp_str = "INT"
            Case 5
                tmp_str = "INT"
            Case 6
                tmp_str = "STR"
        End Select
        Dim Count As Integer = System.Environment.ProcessorCount


        Dim Sorters As List(Of FlowSorter2) = New List(Of FlowSorter2)
        ' Splits the records into one slice per processor. With 10 records and 4 processors, Perc
        ' = 9 \ 4 = 2, so the slices are 0-2, 3-5, 6-8 and 9-9 after capping. With fewer records
        ' than processors, later slices start past the end.
        Dim Perc As Integer = (FlowDATA2.Count - 1) \ Count
        Dim tmpVal As Integer = -1
        Dim tmpThread As Threading.Thread
        Dim ThetithAR As List(Of System.Threading.Thread) = New List(Of Threading.Thread)
        For x = 0 To Count - 1
            Dim StartIndex As Integer = tmpVal + 1

            Dim tmpSort As FlowSorter2 = New FlowSorter2
            Sorters.Add(tmpSort)
            tmpSort.ColSort = ColSort
            tmpSort.FlowDATA2 = FlowDATA2
            ' All workers write into the same Arr2. Their slices do not overlap, so each slot is
            ' filled by a single worker.
            tmpSort.TmpArr = Arr2
            tmpSort.StartIndex = StartIndex
            tmpSort.StopIndex = StartIndex + Perc
            If tmpSort.StopIndex > FlowDATA2.Count - 1 Then tmpSort.StopIndex = FlowDATA2.Count - 1
            tmpVal = tmpSort.StopIndex
            tmpThread = New Threading.Thread(AddressOf tmpSort.GoSort)

            tmpThread.Start()
            ThetithAR.Add(tmpThread)

        Next
        ' Waits for every worker as AcceptFilter does. On MemAlert, each started thread is aborted
        ' and interrupted before the alert is shown, and FlowIndixes keeps its old value.
        While AllThreadFinished(Sorters) = False
            If MemAlert Then
                MemAlert = False
                For x = 0 To Sorters.Count - 1
                    ThetithAR(x).Abort()
                    ThetithAR(x).Interrupt()
                Next
                ShowMemAlert(Nothing)
                FlowList.EndUpdate()
                Exit Sub
            End If
            Application.DoEvents()
            System.Threading.Thread.Sleep(1)
        End While
        Dim date2 As DateTime = Now
        Dim ElapsetMilliSec As Integer = (date2 - date1).TotalMilliseconds
        ' The sort runs only after every worker has finished, because it reads every slot of Arr2.
        Select Case tmp_str
            Case "STR"
                Array.Sort(Of Core.SortStruct)(Arr2, Function(x, y)
                                                         Return Comparer(Of String).Default.Compare(x.val_str, y.val_str)
                                                     End Function)
            Case "INT"
                Array.Sort(Of Core.SortStruct)(Arr2, Function(x, y)
                                                         Return Comparer(Of Long).Default.Compare(x.val_int3, y.val_int3)
                                                     End Function)
            Case "DAT"
                Array.Sort(Of Core.SortStruct)(Arr2, Function(x, y)
                                                         Return Comparer(Of Date).Default.Compare(x.val_date, y.val_date)
                                                     End Function)
        End Select
        FlowIndixes = New Long(Arr2.Length - 1) {}
        ' A positive DirectionSort writes the sorted ids back to front, giving descending order.
        ' Any other value keeps them ascending.
        If DirectionSort > 0 Then
            For x = FlowIndixes.Length - 1 To 0 Step -1
                FlowIndixes(FlowIndixes.Length - x - 1) = Arr2(x).id
            Next
        Else
            For x = 0 To FlowIndixes.Length - 1
                FlowIndixes(x) = Arr2(x).id
            Next
        End If
        ' EndUpdate pairs with the BeginUpdate at the start, just as in the early-exit branches.
        FlowList.EndUpdate()
        FlowList.Refresh()
        Arr2 = Nothing
        GC.Collect(GC.MaxGeneration)
    End Sub
#End Region

#Region "Show Mem Alert"
    ''' <summary>
    ''' Forces a full garbage collection before telling the user that sorting stopped for lack of
    ''' memory, then restores the normal cursor.
    ''' </summary>
    Private Sub ShowMemAlert(ByVal TmpArr As Object)
        TmpArr = Nothing
        GC.Collect(GC.MaxGeneration)
        MsgBox(Strings(358), MsgBoxStyle.Information) 'При сортироывке использовано слишком много памяти. Сортировка остановлена. Используйте 64-битную версию Windows для увеличения доступной памяти.
        Cursor = Cursors.Default
    End Sub
#End Region

    Private Sub DataText1_Click(sender As Object, e As EventArgs) Handles DataText1.Click

    End Sub

    ''' <summary>
    ''' Enter in the field acts like clicking ToolStripButton3. The Enabled check blocks a repeat
    ''' while AcceptFilter has the button switched off.
    ''' </summary>
    Private Sub DataText1_KeyDown(sender As Object, e As KeyEventArgs) Handles DataText1.KeyDown

        If e.KeyCode <> Keys.Enter OrElse ToolStripButton3.Enabled = False Then Exit Sub
        ToolStripButton3_Click(Me, Nothing)
    End Sub

    Private Sub DataText2_Click(sender As Object, e As EventArgs) Handles DataText2.Click

    End Sub

    ''' <summary>
    ''' Same Enter shortcut as DataText1, with the same guard against running while the button is
    ''' disabled.
    ''' </summary>
    Private Sub DataText2_KeyDown(sender As Object, e As KeyEventArgs) Handles DataText2.KeyDown

        If e.KeyCode <> Keys.Enter OrElse ToolStripButton3.Enabled = False Then Exit Sub
        ToolStripButton3_Click(Me, Nothing)
    End Sub

    Private Sub ActivityList_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ActivityList.SelectedIndexChanged

    End Sub

    ''' <summary>
    ''' Hides the filter bar at start and marks the period menu item matching
    ''' MyParams.FastTrafPeriod. Only values 0 and 1 change the menu.
    ''' </summary>
    Private Sub Activity_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        FilterBar.Visible = False
        ProtocolText.SelectedIndex = 0
        Select Case MyParams.FastTrafPeriod
            ' Period 0 checks and bolds the day item, unchecks the month item and shows the day
            ' icon on the Period button.
            Case 0
                ДеньToolStripMenuItem.Checked = True
                ДеньToolStripMenuItem.Font = New Font(ДеньToolStripMenuItem.Font, FontStyle.Bold)
                МесяцToolStripMenuItem.Checked = False
                МесяцToolStripMenuItem.Font = New Font(МесяцToolStripMenuItem.Font, FontStyle.Regular)
                Period.Image = ДеньToolStripMenuItem.Image
            ' Period 1 is the reverse: the month item is checked, bold and shown on Period.
            Case 1
                ДеньToolStripMenuItem.Checked = False
                ДеньToolStripMenuItem.Font = New Font(ДеньToolStripMenuItem.Font, FontStyle.Regular)
                МесяцToolStripMenuItem.Checked = True
                МесяцToolStripMenuItem.Font = New Font(МесяцToolStripMenuItem.Font, FontStyle.Bold)
                Period.Image = МесяцToolStripMenuItem.Image
        End Select
    End Sub

#Region "Flow Filter"
    ''' <summary>
    ''' Toggles the filter bar, swapping FilterButton's icon and background to match, and disables
    ''' Top10 while the work runs. When FirstFilter is set, only the toggle happens.
    ''' </summary>
    Private Sub ToolStripButton4_Click(sender As Object, e As EventArgs) Handles FilterButton.Click
        On Error Resume Next
        Top10.Enabled = False
        Application.DoEvents()
        FilterBar.Visible = Not FilterBar.Visible
        FilterButton.Image = If(FilterBar.Visible, My.Resources.filter_enabled, My.Resources.Filter_disabled)
        FilterButton.BackColor = If(FilterBar.Visible, Color.LightGray, Color.Transparent)
        If FirstFilter Then
            Top10.Enabled = True
            Exit Sub
        End If
        If FilterBar.Visible Then
            Application.DoEvents()
            ' Opening the bar runs ToolStripButton4_Click_1 with the values already in the fields.
            ToolStripButton4_Click_1(Me, Nothing)
        Else
            ' Closing the bar reapplies the filter. SetFilter prepares Filter, AcceptFilter builds
            ' FlowDATA2 from it, and FillList2 orders FlowDATA2. Only then can the virtual list
            ' size and record count be taken from FlowIndixes.
            SetFilter()
            AcceptFilter()
            FillList2()
            FlowList.VirtualListSize = FlowIndixes.Length
            Status0.Text = Strings(340) & " " & FlowIndixes.Length  '"Всего записей в таблице:"
        End If
        Top10.Enabled = True
    End Sub

    Private Sub FilterBar_ItemClicked(sender As Object, e As ToolStripItemClickedEventArgs) Handles FilterBar.ItemClicked

    End Sub

    ''' <summary>
    ''' Hides the four clear buttons that the filter fields show on mouse move.
    ''' </summary>
    Private Sub FilterBar_MouseLeave(sender As Object, e As EventArgs) Handles FilterBar.MouseLeave
        ClearFilter1.Visible = False
        ClearFilter2.Visible = False
        ClearFilter3.Visible = False
        ClearFilter4.Visible = False
    End Sub

    ''' <summary>
    ''' Showing or hiding the bar changes the space left for FlowList, so the layout is redone. A
    ''' hidden bar also hides its clear buttons.
    ''' </summary>
    Private Sub FilterBar_VisibleChanged(sender As Object, e As EventArgs) Handles FilterBar.VisibleChanged
        Activity_Resize(Me, Nothing)
        If FilterBar.Visible Then Exit Sub
        ClearFilter1.Visible = False
        ClearFilter2.Visible = False
        ClearFilter3.Visible = False
        ClearFilter4.Visible = False
    End Sub

    ''' <summary>
    ''' Lays out the form. FlowList starts below ToolStrip2, plus the filter bar when it is visible,
    ''' and the wait panel is centred. The graphs are laid out only once Zg1_Rx exists.
    ''' </summary>
    Private Sub Activity_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        On Error Resume Next
        FlowList.Top = ToolStrip2.Height + If(FilterBar.Visible = True, FilterBar.Height, 0) + 4
        FlowList.Height = Me.Height - ToolStrip1.Height - ToolStrip2.Height - If(FilterBar.Visible = True, FilterBar.Height, 0) - 67
        WaitPanel.Location = New Point((Me.Width - WaitPanel.Width) \ 2, (Me.Height - WaitPanel.Height) \ 2)

        If IsNothing(Zg1_Rx) Then Exit Sub

        ' With both Rx and Tx shown, each tab is split into two stacked graphs. For a
        ' 414-pixel-high tab, each graph is (414 - 14) \ 2 = 200 pixels high, and Tx starts at 6 +
        ' 200 + 6 = 212.
        If ShowRx.Checked = True And ShowTx.Checked = True Then
            Zg1_Rx.Top = 6
            Zg1_Rx.Size = New Point(TabPage5.Width - 2, (TabPage5.Height - 14) \ 2)
            Zg1_Tx.Top = Zg1_Rx.Top + Zg1_Rx.Height + 6
            Zg1_Tx.Size = Zg1_Rx.Size

            Zg2_Rx.Top = 6
            Zg2_Rx.Size = New Point(TabPage6.Width - 2, (TabPage6.Height - 14) \ 2)
            Zg2_Tx.Top = Zg2_Rx.Top + Zg2_Rx.Height + 6
            Zg2_Tx.Size = Zg2_Rx.Size
        ElseIf ShowRx.Checked = True And ShowTx.Checked = False Then
            Zg1_Rx.Top = 6
            Zg1_Rx.Size = New Point(TabPage5.Width - 2, TabPage5.Height - 8)
            Zg2_Rx.Top = 6
            Zg2_Rx.Size = New Point(TabPage6.Width - 2, TabPage6.Height - 8)
        Else
            Zg1_Tx.Top = 6
            Zg1_Tx.Size = New Point(TabPage5.Width - 2, TabPage5.Height - 8)

            Zg2_Tx.Top = 6
            Zg2_Tx.Size = New Point(TabPage6.Width - 2, TabPage6.Height - 8)

        End If
        LastRowFullSize(ActivityList, 0)
        LastRowFullSize(FlowList, 0)
    End Sub

    ''' <summary>
    ''' Double buffering is applied to both lists once a resize drag finishes.
    ''' </summary>
    Private Sub Activity_ResizeEnd(sender As Object, e As EventArgs) Handles Me.ResizeEnd
        On Error Resume Next
        EnableDoubleBuffer(FlowList)
        EnableDoubleBuffer(ActivityList)
    End Sub

    Private Sub БольшеToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles БольшеToolStripMenuItem.Click
        MoreLess.Image = БольшеToolStripMenuItem.Image
        MoreLess.ToolTipText = Strings(359)
        ' MoreLessTriger 1 is passed to FlowSorter by AcceptFilter as the "more" comparison
        ' choice. The handler below sets it to -1 for "less".
        MoreLessTriger = 1
    End Sub

    Private Sub МеньшеToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles МеньшеToolStripMenuItem.Click
        MoreLess.Image = МеньшеToolStripMenuItem.Image
        MoreLess.ToolTipText = Strings(360)
        MoreLessTriger = -1
    End Sub

#Region "Filter Ctrls"

    Private Sub MoreLess_Click(sender As Object, e As EventArgs) Handles MoreLess.Click
        MoreLess.ShowDropDown()
    End Sub

    Private Sub PortText_Click(sender As Object, e As EventArgs) Handles PortText.Click

    End Sub

    Private Sub PortText_KeyDown(sender As Object, e As KeyEventArgs) Handles PortText.KeyDown
        If Not e.KeyCode = Keys.Enter Then Exit Sub
        ' Enter in the port field starts the same filter action as opening the filter bar.
        ToolStripButton4_Click_1(Me, Nothing)
    End Sub

    Private Sub PortText_KeyPress(sender As Object, e As KeyPressEventArgs) Handles PortText.KeyPress
        CheckMyInt(sender, e)
    End Sub

    ''' <summary>
    ''' Hovering over the field shows its clear button on top. FilterBar_MouseLeave hides it again.
    ''' </summary>
    Private Sub PortText_MouseMove(sender As Object, e As MouseEventArgs) Handles PortText.MouseMove
        ClearFilter2.Visible = True
        ClearFilter2.BringToFront()
    End Sub

    Private Sub PortText_TextChanged(sender As Object, e As EventArgs) Handles PortText.TextChanged
        ' The port text is checked against the range 1 to 65535.
        CheckInt(sender, False, 65535, 1)
    End Sub

    Private Sub SizeText_Click(sender As Object, e As EventArgs) Handles SizeText.Click

    End Sub

    Private Sub SizeText_KeyDown(sender As Object, e As KeyEventArgs) Handles SizeText.KeyDown
        If Not e.KeyCode = Keys.Enter Then Exit Sub
        ' Enter in the size field starts the filter action, as the other fields do.
        ToolStripButton4_Click_1(Me, Nothing)
    End Sub

    Private Sub SizeText_MouseMove(sender As Object, e As MouseEventArgs) Handles SizeText.MouseMove
        ClearFilter3.Visible = True
        ClearFilter3.BringToFront()
    End Sub

    Private Sub SizeText_TextChanged(sender As Object, e As EventArgs) Handles SizeText.TextChanged
        CheckInt(sender, True, -32000, 32000)
    End Sub

    Private Sub IPText_Click(sender As Object, e As EventArgs) Handles IPText.Click

    End Sub

    ''' <summary>
    ''' Enter in the IP field starts the filter action. Key presses are first screened by CheckMyIP.
    ''' </summary>
    Private Sub IPText_KeyDown(sender As Object, e As KeyEventArgs) Handles IPText.KeyDown
        If Not e.KeyCode = Keys.Enter Then Exit Sub
        ToolStripButton4_Click_1(Me, Nothing)
    End Sub

    Private Sub IPText_KeyPress(sender As Object, e As KeyPressEventArgs) Handles IPText.KeyPress
        CheckMyIP(sender, e)
    End Sub

#End Region

#End Region

End Class
#If Mikrotik Then
End Namespace
#End If
