' Builds a network traffic report from the flow records held by the owning Activity. Flows are
' grouped by IP address, the addresses are ranked once by total traffic and once by record count,
' and traffic is also totalled per user. The results go into ItemsList, which backs a virtual list
' view, and into three bar charts. Button1_Click does all the computing, and the Shown handler
' runs it once automatically. Rows can then be resolved, exported or opened, while the WndProc
' override and DrawButton paint a caption button that toggles TopMost.
Imports ZedGraph
Imports System.Net
Imports System.Text
Imports System.Globalization
Imports System.Threading
Imports System.Runtime.InteropServices
Imports TheCodeKing.ActiveButtons.Controls

Namespace ZentaLia
Friend Class NetReport
    ''' <summary>
    ''' Supplies FlowDATA2, Usr and AllClients, which the report reads; it must be set before the
    ''' form is shown.
    ''' </summary>
    Friend BackLink As Activity

    ''' <summary>
    ''' Reset to False at the start of each Excel export; a True value ends the export loop after
    ''' the current row.
    ''' </summary>
    Public BreakCreation As Boolean


    Friend USR As New List(Of String)

    ''' <summary>
    ''' Tracked across KeyDown and KeyUp because the Ctrl+A check runs on the A key's KeyUp, when
    ''' Ctrl may be the only thing still held.
    ''' </summary>
    Private CtrlDown As Boolean

    ''' <summary>
    ''' Holds one entry per distinct IP, in ascending IP order; the ranking arrays built later refer
    ''' to entries by their position here.
    ''' </summary>
    Friend FindMax As New List(Of FindMaxInfo)
    ''' <summary>
    ''' Backing store for the virtual ResultList; VirtualListSize must not exceed its count, or
    ''' RetrieveVirtualItem is asked for rows that do not exist.
    ''' </summary>
    Friend ItemsList As New List(Of ListViewItem)
    Friend StopAll As Boolean

    Public myPane As GraphPane

    ''' <summary>
    ''' Number of dots in the busy text on Button1, cycled from 1 to 16 by Timer1_Tick_1.
    ''' </summary>
    Private TikInd As Integer = 1
    ''' <summary>
    ''' Created in Load and disposed in FormClosing; each tick repaints ResultList.
    ''' </summary>
    Private MyTimer As System.Windows.Forms.Timer

    Public Sub New()
        SLC.ReadTranslation(Me)
        InitializeComponent()
    End Sub

    Private Sub NetReport_Activated(sender As Object, e As EventArgs) Handles MyBase.Activated
        ' Re-evaluated on every activation, so the form stays greyed out while Locked is set
        ' elsewhere.
        Enabled = Not Locked
    End Sub

    Private Sub NetReport_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        StopAll = True
        If MyTimer IsNot Nothing Then MyTimer.Dispose()
    End Sub

    Private Sub NetReport_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        MyTimer = New System.Windows.Forms.Timer
        ' Ticks about three times a second.
        MyTimer.Interval = 333
        MyTimer.Enabled = True

        AddHandler MyTimer.Tick, AddressOf Me.MyTimer_Tick
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Any failing statement is skipped and the next one runs; for example, a non-numeric Num1
        ' leaves NetReportSize1 at its old value.
        On Error Resume Next
        GC.Collect(GC.MaxGeneration)
        Button1.Enabled = False
        Button1.Text = ""
        TikInd = 1
        Timer1.Enabled = True
        ' Shrinking the virtual size before ItemsList is cleared keeps the list view from
        ' requesting rows that are about to vanish.
        ResultList.VirtualListSize = 0
        Cursor = Cursors.WaitCursor
        Application.DoEvents()


        MyParams.NetReportSize1 = CInt(Num1.Text)
        MyParams.NetReportSize2 = CInt(Num2.Text)
        FindMax.Clear()
        ResultList.Items.Clear()
        ItemsList.Clear()

        ClearGUIDBuffer()

        Dim Traf As Decimal
        Dim BC As New PointPairList
        Dim BC2 As New PointPairList
        Dim LabeliP As New List(Of String)
        Dim LabeliP2 As New List(Of String)

        ' Per-user totals are indexed by position in BackLink.Usr, or by position in UsersArray
        ' when AllClients is set.
        Dim UsersTraf(BackLink.Usr.Count - 1) As Decimal
        Dim UsersLogins(UsersArray.Count - 1) As String
        If BackLink.AllClients Then
            ReDim UsersTraf(UsersArray.Count - 1)
        End If
        Dim DATA() As SortArr
        Dim Dt As Date = Now
        ReDim DATA(BackLink.FlowDATA2.Count - 1)

        ' Builds one sort record per flow, with the IP as the key and the traffic size as the
        ' payload, while accumulating per-user and overall traffic.
        For X = 0 To DATA.Length - 1
            DATA(X) = New SortArr
            DATA(X).id = X

            DATA(X).val_int = CDec(BackLink.FlowDATA2(X).IP)
            DATA(X).val_int2 = CDec(BackLink.FlowDATA2(X).TrafSize)
            ' Maps the flow's user GUID to a position in UsersArray; -1 means the user was not
            ' found, so that flow adds to no user total and not to Traf.
            Dim id As Integer = UsersArray.IndexOf(FindIndexCore.FindUSRindexFromShort2GUID2(BackLink.FlowDATA2(X).UsrGuid, 0))

            If id > -1 Then
                If Not BackLink.AllClients Then
                    ' With a client subset, the user's short GUID is looked up in BackLink.Usr,
                    ' and only users in that subset get a total.
                    Dim ID7 As Integer = BackLink.Usr.IndexOf(UsersArray(id).Autorize.ShortGUID.ToString)
                    If ID7 > -1 Then
                        UsersTraf(ID7) += CDec(BackLink.FlowDATA2(X).TrafSize)
                    End If
                Else
                    UsersTraf(id) += CDec(BackLink.FlowDATA2(X).TrafSize)
                End If

                ' Grows for every flow whose user exists in UsersArray, whether or not that user
                ' is in BackLink.Usr.
                Traf += CDec(BackLink.FlowDATA2(X).TrafSize)
            End If
            If X Mod 1000 = 0 Then
                Application.DoEvents()
            End If
            ' Past one million flows in a 32-bit process, memory use above 1400 aborts the report
            ' and jumps to Star, which restores the button.
            If X > 1000000 Then
                If MemUsage > 1400 And (IntPtr.Size <> 8) Then
                    DATA = Nothing
                    GC.Collect(GC.MaxGeneration)
                    MsgBox(Strings(470), MsgBoxStyle.Information)
                    Cursor = Cursors.Default
                    GoTo Star
                End If
            End If

        Next

        Dim TD As Integer

        Dim Span As TimeSpan = Now - Dt
        TD = CInt(Span.TotalMilliseconds)
        Dt = Now
        ' Logins are filled only for all clients; for a subset, CH3 is later overwritten with
        ' client names from CH2.
        If BackLink.AllClients Then
            For X = 0 To UsersArray.Count - 1
                UsersLogins(X) = UsersArray.Item(X).Autorize.Login
            Next
        End If
        Dim UserTraf2(UsersTraf.Length - 1) As Object

        For X = 0 To UsersTraf.Length - 1
            UserTraf2(X) = New SortArr
            UserTraf2(X).id = X
            UserTraf2(X).val_int = UsersTraf(X)
        Next
        ' Sorted ascending, so the largest users sit at the end and the next loop walks backwards
        ' from there.
        Array.Sort(UserTraf2, Function(A1 As Object, B1 As Object) Decimal.Compare(CDec(A1.val_int), CDec(B1.val_int)))
        Dim BCI As New List(Of Decimal)
        Dim CHI As New List(Of String)
        For X = UsersTraf.Length - 1 To 0 Step -1
            BCI.Add(CDec(UserTraf2(X).val_int))
            CHI.Add(UsersLogins(CInt(UserTraf2(X).id)))
            ' The check runs after each add, so with NetReportSize1 = 10 and 30 users the loop
            ' stops at 11 entries; it never collects more than 51.
            If BCI.Count > 50 Or BCI.Count > MyParams.NetReportSize1 Then Exit For
        Next

        Dim CH3(CHI.Count - 1) As String
        For X = 0 To CHI.Count - 1
            CH3(X) = CHI(X)
        Next

        Span = Now - Dt
        TD = CInt(Span.TotalMilliseconds)
        Dt = Now

        Dim Size1, Size2 As Integer
        ' A box's text is used only when its ForeColor shows Good_Data_Color; otherwise the size
        ' falls back to 10.
        Size1 = CInt(If(Num1.ForeColor = Good_Data_Color, Num1.Text, 10))
        Size2 = CInt(If(Num2.ForeColor = Good_Data_Color, Num2.Text, 10))

        ' Sorting by IP puts equal addresses next to each other, so one pass can group them.
        Array.Sort(DATA, Function(A1 As SortArr, B1 As SortArr) Decimal.Compare(A1.val_int, B1.val_int))


        Dim ID1 As Integer = 0
        Dim ID2 As Integer = -1
        For X = 0 To DATA.Length - 1

            ' Starts a new group when the IP changes and otherwise adds to the current one; sorted
            ' IPs A, A, B give FindMax entries (A, 2, tA1+tA2) and (B, 1, tB).
            If ID1 <> DATA(X).val_int Then
                ID1 = CInt(DATA(X).val_int)

                FindMax.Add(New FindMaxInfo(CLng(DATA(X).val_int), 1, DATA(X).val_int2))
                ID2 += 1
            Else
                FindMax(ID2).Cnt += 1
                FindMax(ID2).Cnt2 += DATA(X).val_int2
            End If
        Next
        Span = Now - Dt
        TD = CInt(Span.TotalMilliseconds)


        ' DATA is reused as a ranking table: id points into FindMax, val_int holds the record
        ' count and val_int2 holds the summed traffic.
        ReDim DATA(FindMax.Count - 1)
        For X = 0 To DATA.Length - 1
            DATA(X) = New SortArr
            DATA(X).id = X
            DATA(X).val_int = CDec(FindMax.Item(X).Cnt)
            DATA(X).val_int2 = FindMax.Item(X).Cnt2
        Next


        Dim SV11 As New ListViewItem("")
        Dim SV As New ListViewItem.ListViewSubItem(SV11, "")
        SV11.SubItems.AddRange(New ListViewItem.ListViewSubItem() {SV, SV, SV})

        ' Sorting ascending by summed traffic puts the busiest addresses at the end for the
        ' following top-Size2 loop.
        Array.Sort(DATA, Function(A1 As SortArr, B1 As SortArr) Decimal.Compare(A1.val_int2, B1.val_int2))
        SV11 = New ListViewItem(Strings(471))
        SV11.Font = New Font(SV11.Font, FontStyle.Bold)
        SV11.SubItems.AddRange(New ListViewItem.ListViewSubItem() {New ListViewItem.ListViewSubItem(SV11, ""), New ListViewItem.ListViewSubItem(SV11, ""), New ListViewItem.ListViewSubItem(SV11, "")})
        ItemsList.Add(SV11)

        Dim ShortList As New List(Of Decimal)

        Dt = Now
        ' Takes the top Size2 IPs by traffic from the end of the ascending sort. With 500 IPs and
        ' Size2 = 10, X runs from 499 down to 490, giving 10 rows. With 11 IPs and Size2 = 10, X
        ' runs from 10 down to 1, again 10 rows. A size of 0 or below gives no rows.
        For X = DATA.Length - 1 To If(DATA.Length > Size2, DATA.Length - Size2, 0) Step -1
            Dim ID As Integer = CInt(DATA(X).id)
            ' The stored integer's little-endian bytes become the address octets in order;
            ' 0x0100007F gives bytes 7F 00 00 01, which is 127.0.0.1.
            Dim IPP As String = New IPAddress(BitConverter.GetBytes(CInt(FindMax(ID).MyValue))).ToString
            Dim SV1 As New ListViewItem
            Dim Val1 As String = TrueDecimal(CStr(FindMax.Item(ID).Cnt2))
            SV1.SubItems.AddRange(New ListViewItem.ListViewSubItem() {New ListViewItem.ListViewSubItem(SV1, IPP), New ListViewItem.ListViewSubItem(SV1, Val1), New ListViewItem.ListViewSubItem()})
            ItemsList.Add(SV1)
            ' The check comes before the add, so the chart list holds up to 101 addresses while
            ' the table can hold more.
            If ShortList.Count <= 100 Then
                ShortList.Add(CDec(Val1))
                LabeliP.Add(IPP)
            End If
            If X Mod 1000 = 0 Then
                Application.DoEvents()
            End If
        Next

        Span = Now - Dt

        TD = CInt(Span.TotalMilliseconds)

        For X = ShortList.Count - 1 To 0 Step -1
            BC.Add(ShortList(X) / 1048576, BC.Count + 1)
        Next


        SV11 = New ListViewItem("")
        SV11.SubItems.AddRange(New ListViewItem.ListViewSubItem() {New ListViewItem.ListViewSubItem(SV11, ""), New ListViewItem.ListViewSubItem(SV11, ""), New ListViewItem.ListViewSubItem(SV11, "")})
        ItemsList.Add(SV11)
        SV11 = New ListViewItem(Strings(472))
        SV = New ListViewItem.ListViewSubItem(SV11, "")
        SV11.Font = New Font(SV11.Font, FontStyle.Bold)
        SV11.SubItems.AddRange(New ListViewItem.ListViewSubItem() {New ListViewItem.ListViewSubItem(SV11, ""), New ListViewItem.ListViewSubItem(SV11, ""), New ListViewItem.ListViewSubItem(SV11, "")})
        ItemsList.Add(SV11)
        ' Sorted again, this time by record count, for the top-Size1 section.
        Array.Sort(DATA, Function(A1 As SortArr, B1 As SortArr) Decimal.Compare(A1.val_int, B1.val_int))
        Dt = Now

        Dim ShortList2 As New List(Of Decimal)
        ' Same bounds logic as the traffic loop, using Size1; 500 addresses and Size1 = 10 give X
        ' from 499 down to 490.
        For X = DATA.Length - 1 To If(DATA.Length > Size1, DATA.Length - Size1, 0) Step -1
            Dim ID As Integer = CInt(DATA(X).id)
            Dim IPP As String = New IPAddress(BitConverter.GetBytes(CInt(FindMax(ID).MyValue))).ToString
            Dim SV1 As New ListViewItem
            Dim Val1 As String = TrueDecimal(CStr(FindMax.Item(ID).Cnt))
            SV1.SubItems.AddRange(New ListViewItem.ListViewSubItem() {New ListViewItem.ListViewSubItem(SV1, IPP), New ListViewItem.ListViewSubItem(SV1, Val1), New ListViewItem.ListViewSubItem()})
            ItemsList.Add(SV1)

            If ShortList2.Count <= 100 Then
                ShortList2.Add(CDec(FindMax(ID).Cnt))
                LabeliP2.Add(IPP)
            End If

            If X Mod 1000 = 0 Then
                Application.DoEvents()
            End If
        Next

        Span = Now - Dt
        TD = CInt(Span.TotalMilliseconds)

        For X = ShortList2.Count - 1 To 0 Step -1
            BC2.Add(ShortList2(X), BC2.Count + 1)
        Next

        SV11 = New ListViewItem("")
        SV11.SubItems.AddRange(New ListViewItem.ListViewSubItem() {SV, New ListViewItem.ListViewSubItem(SV11, ""), New ListViewItem.ListViewSubItem(SV11, "")})
        ItemsList.Add(SV11)
        SV11 = New ListViewItem(Strings(473))
        ' The grand total is rounded to whole units, with halves going away from zero, before
        ' formatting.
        SV = New ListViewItem.ListViewSubItem(SV11, TrueDecimal(CStr(Math.Round(Traf, 0, MidpointRounding.AwayFromZero))))
        SV11.Font = New Font(SV11.Font, FontStyle.Bold)
        SV11.SubItems.AddRange(New ListViewItem.ListViewSubItem() {SV, New ListViewItem.ListViewSubItem(SV11, Strings(474)), New ListViewItem.ListViewSubItem(SV11, "")})
        ItemsList.Add(SV11)

        ' Publishing the count makes the list view pull rows through RetrieveVirtualItem.
        ResultList.VirtualListSize = ItemsList.Count
        ResultList.Refresh()

        Cursor = Cursors.Default

        ResultList.Focus()

        ' The traffic chart passes 1048576 (1024 × 1024) and the count chart passes 1, matching
        ' the units of each list.
        FillGraphBar(zg1, ShortList.ToArray, GetRNDColor(0), Strings(475), 1048576, LabeliP.ToArray, Me, "")
        FillGraphBar(zg2, ShortList2.ToArray, GetRNDColor(1), Strings(476), 1, LabeliP2.ToArray, Me, "")

        Dim ids As Integer
        Dim SS As String
        Dim Us As User
        Dim CH2(BackLink.Usr.Count - 1) As String
        ' CH2 lines up with the positions in BackLink.Usr; a slot stays Nothing when its GUID
        ' resolves to no user.
        For Each SS In BackLink.Usr
            Us = FindUSRindexFromShortGUID(CLng(SS), 0, Nothing)
            If Not IsNothing(Us) Then
                CH2(ids) = Us.Autorize.Client
            End If
            ids += 1
        Next

        If Not BackLink.AllClients Then
            For X = 0 To CH3.Length - 1
                ' The X-th label uses the same UserTraf2 element that gave BCI its X-th value, so
                ' labels and bars stay paired; its id is a position in BackLink.Usr.
                CH3(X) = CH2(CInt(UserTraf2(UsersTraf.Length - 1 - X).id))
            Next
        End If
        FillGraphBar(zg3, BCI.ToArray, GetRNDColor(2), Strings(477), 1048576, CH3, Me, "")
' Both the normal path and the memory abort end here, so the button and busy timer are always
' restored.
Star:
        Timer1.Enabled = False

        Button1.Enabled = True
        Button1.Text = "   " + Strings(478)

        If AutoResolveHosts.Checked Then
            ' Covers every row, including headers and blank separators, by passing indices 0 to
            ' VirtualListSize − 1.
            Dim ResolveThis(ResultList.VirtualListSize - 1) As Integer
            For X = 0 To ResolveThis.Length - 1
                ResolveThis(X) = X
            Next

            Resolve(ResolveThis)
        End If

        ' Drops the large working arrays and forces a full collection before returning.
        DATA = Nothing
        UsersTraf = Nothing
        USR = Nothing
        GC.Collect(GC.MaxGeneration)


    End Sub

    Private Sub Num1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Num1.KeyPress
        CheckMyInt(sender, e)
    End Sub
    Private Sub Num1_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Num1.TextChanged
        ' Each size box is checked against the range −32000 to 32000 after every edit.
        CheckInt(sender, True, -32000, 32000)
    End Sub

    Private Sub Num2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Num2.KeyPress
        CheckMyInt(sender, e)
    End Sub
    Private Sub Num2_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Num2.TextChanged
        CheckInt(sender, True, -32000, 32000)
    End Sub

    Private Sub ResultList_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ResultList.DoubleClick
        If ResultList.SelectedIndices.Count = 0 Then Exit Sub
        On Error Resume Next
        ' Column 1 holds the IP text for ranked rows; header rows hold an empty string there.
        Dim S As String = ResultList.Items(ResultList.SelectedIndices(0)).SubItems(1).Text

        ' The cell text is prefixed with a web scheme and handed to the shell, so the default
        ' handler opens it.
        Process.Start("http://" & S)
    End Sub

    Private Sub ResultList_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ResultList.KeyDown
        ' Enter reuses the double-click action, and the arrow keys raise MainFRM.ArrowPressed
        ' while held.
        If e.KeyCode = Keys.ControlKey Then CtrlDown = True

        If e.KeyCode = Keys.Enter Then ResultList_DoubleClick(Me, Nothing)
        If e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Or e.KeyCode = Keys.Left Or e.KeyCode = Keys.Right Then MainFRM.ArrowPressed = True
    End Sub

    Private Sub ResultList_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ResultList.KeyUp
        On Error Resume Next
        If e.KeyCode = Keys.A And CtrlDown Then
            Dim VARI As New LVITEM
            VARI.stateMask = 2
            VARI.state = 2
            ' Index −1 applies the state to every item at once, setting the bit given by mask 2,
            ' which the virtual list cannot do through its Items collection.
            SendMessageLVI(CInt(ResultList.Handle), &H102B, -1, VARI) ' LVM_SETITEMSTATE
        End If
        If e.KeyCode = Keys.ControlKey Then CtrlDown = False
        If e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Or e.KeyCode = Keys.Left Or e.KeyCode = Keys.Right Then _
        MainFRM.ArrowPressed = False
    End Sub
    Private Sub ResultList_RetrieveVirtualItem(ByVal sender As Object, ByVal e As System.Windows.Forms.RetrieveVirtualItemEventArgs) Handles ResultList.RetrieveVirtualItem
        On Error Resume Next
        ' Builds a fresh item on each request by copying the text, sub-items 1 to 3 and font from
        ' ItemsList, so bold headers keep their style.
        Dim RetVar As New ListViewItem(ItemsList(e.ItemIndex).Text)
        RetVar.SubItems.AddRange(New ListViewItem.ListViewSubItem() {ItemsList.Item(e.ItemIndex).SubItems(1), ItemsList.Item(e.ItemIndex).SubItems(2), ItemsList.Item(e.ItemIndex).SubItems(3)})
        RetVar.Font = ItemsList.Item(e.ItemIndex).Font
        e.Item = RetVar
    End Sub

    Private Sub ResultList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ResultList.SelectedIndexChanged

    End Sub

    Private Sub РаспознатьХостToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles РаспознатьХостToolStripMenuItem.Click
        On Error Resume Next
        ' A selection of zero items gives an empty array.
        Dim V(ResultList.SelectedIndices.Count - 1) As Integer
        ResultList.SelectedIndices.CopyTo(V, 0)
        Resolve(V)
    End Sub

    Private Sub ПередатьВExcelToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ПередатьВExcelToolStripMenuItem.Click
        ' Cleanup runs after the export returns, whether it finished or bailed out early.
        WriteExcel()
        CleanExcelUp()
    End Sub

    Private Sub ToolStripMenuItem3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem3.Click
        ExportToTXT(Me, ResultList)
    End Sub

    Private Sub CleanExcelUp()
        ' Collect, wait for finalizers, then collect again, so wrappers left by the late-bound
        ' Excel calls are finalized.
        GC.Collect()
        GC.WaitForPendingFinalizers()
        GC.Collect()
    End Sub

    Private Sub WriteExcel()
        ' Exports only the selected rows, and asks the user to confirm the count first.
        If ResultList.SelectedIndices.Count = 0 Then MsgBox(Strings(184), MsgBoxStyle.Information) : Exit Sub
        If MsgBox(String.Format(Strings(346), ResultList.SelectedIndices.Count), MsgBoxStyle.OkCancel) <> MsgBoxResult.Ok Then Exit Sub

        Dim xlobj As Object = Nothing
        Dim VV(ResultList.SelectedIndices.Count - 1) As Integer
        ResultList.SelectedIndices.CopyTo(VV, 0)
        Dim cultures As CultureInfo = Nothing
        Dim F As ProgressForm = Nothing

        Try
            Dim Pos As Integer
            Dim RowPosition As Integer
            Dim I As Long
            F = New ProgressForm
            BreakCreation = False
            F.ShowMe(Strings(347), Me)

            F.ProgressBar1.Maximum = ResultList.SelectedIndices.Count
            Cursor = Cursors.WaitCursor
            Application.DoEvents()

            Try

                ' Late binding creates Excel at run time; when it cannot be created, the progress
                ' form closes and a message ends the export.
                xlobj = CreateObject("Excel.Application")
            Catch ex As Exception
                Cursor = Cursors.Default
                F.Close()
                MsgBox(Strings(348), MsgBoxStyle.Information)
                Exit Sub
            End Try


            Try

                ' The thread culture is switched to Excel's language setting so the written values
                ' are parsed that way; the old culture is restored at the end.
                Dim LangID As Integer = xlobj.LanguageSettings.LanguageID(2)

                cultures = Thread.CurrentThread.CurrentCulture
                Dim newculture As New CultureInfo(LangID)
                Thread.CurrentThread.CurrentCulture = newculture
            Catch exs As Exception
                ErrorToLog(exs, "", False, False)

            End Try
            xlobj.Visible = False
            xlobj.DisplayAlerts = False
            xlobj.workbooks.add()
            Pos = 1

            xlobj.ActiveSheet.Range("A1:F1").Font.Bold = True


            ' Rows are buffered 100 at a time by 4 columns and written as one range, rather than
            ' cell by cell.
            Dim ArrVal(99, 3) As Object

            RowPosition = 1

            ArrVal(0, 0) = ""
            ArrVal(0, 1) = Strings(479)
            ArrVal(0, 2) = Strings(480)
            ArrVal(0, 3) = Strings(481)
            Pos += 1
            For I = 0 To VV.Length - 1
                Dim SV As ListViewItem = ResultList.Items.Item(VV(I))
                ArrVal(Pos, 0) = SV.SubItems(0).Text
                ArrVal(Pos, 1) = SV.SubItems(1).Text
                ArrVal(Pos, 2) = SV.SubItems(2).Text
                ArrVal(Pos, 3) = SV.SubItems(3).Text
                Pos += 1
                If BreakCreation Then Exit For

                ' A full buffer is flushed; the first flush puts the header in sheet row 1 and
                ' buffer slot 2 in row 3, writing A1:D100, and later flushes fill A101:D200 and so
                ' on.
                If Pos Mod 100 = 0 Then
                    F.ProgressBar1.Value = I
                    Try
                        RowPosition += Pos
                        xlobj.ActiveSheet.Range("A" & (RowPosition - Pos) & ":D" & (RowPosition - 1)).value = ArrVal
                        Pos = 0
                    Catch exp As Exception

                        MsgBox(Strings(355), MsgBoxStyle.Exclamation)
                        Exit For

                    End Try
                    Application.DoEvents()
                End If
            Next
            ' Writes the partly filled last buffer; only as many rows as the range spans are
            ' written, so stale slots beyond Pos are not.
            If Pos > 0 Then
                Try
                    RowPosition += Pos
                    xlobj.ActiveSheet.Range("A" & (RowPosition - Pos) & ":D" & (RowPosition - 1)).value = ArrVal
                    Pos = 0
                Catch ex As Exception
                    MsgBox(Strings(355), MsgBoxStyle.Exclamation)
                End Try
            End If
            ' Puts the window title, which names the clients, next to the header in cell E1.
            xlobj.ActiveSheet.Cells(1, 5) = Text
            CreateExcelBorder(xlobj, RowPosition - 1, 4, False)

            Try
                ' Columns B and C are given a plain integer format.
                xlobj.ActiveSheet.Range("B:B").NumberFormat = "0" : xlobj.ActiveSheet.Range("C:C").NumberFormat = "0"

            Catch ex As Exception
                ErrorToLog(ex, "", False, False)
            End Try
            F.Close()
            F.Dispose()
            F = Nothing
            Cursor = Cursors.Default

        Catch ex As Exception
            If F IsNot Nothing Then
                F.Close()
                F.Dispose()
            End If
            Cursor = Cursors.Default
            ErrorToLog(ex, "", False, True)
        End Try
        ' Excel is made visible and brought to the front even after an error; any failure here is
        ' ignored.
        Try
            xlobj.Visible = True
            Application.DoEvents()
            AppActivate(xlobj.Caption)

        Catch ex As Exception

        End Try

        Try
            xlobj.Visible = True
            xlobj = Nothing
        Catch ex As Exception

        End Try
        ' Runs after every path through the export, so the thread culture changed above is put
        ' back.
        Try
            If Not IsNothing(cultures) Then
                Thread.CurrentThread.CurrentCulture = cultures
            End If
        Catch exs As Exception
            ErrorToLog(exs, "", False, False)

        End Try
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        zg1.Refresh()

    End Sub

    Private Sub NetReport_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        On Error Resume Next
        Num1.Text = CStr(MyParams.NetReportSize1)
        Num2.Text = CStr(MyParams.NetReportSize2)

        EnableDoubleBuffer(ResultList)

        ' The saved sizes are loaded into the boxes first so the automatic first run uses them;
        ' the report is built before the title and auto-resolve setting are applied.
        Button1_Click(Me, Nothing)

        ' Changing Checked here raises CheckedChanged, which resolves every row of the report just
        ' built.
        AutoResolveHosts.Checked = MyParams.AutoResolveHostsInReport
        Dim BU As New StringBuilder
        For Each SS As String In BackLink.Usr
            Dim User1 As User = FindUSRindexFromShortGUID(CLng(SS), 0, Nothing)
            If Not IsNothing(User1) Then
                BU.Append(User1.Autorize.Client & ", ")
            End If
        Next
        ' The trailing ", " is trimmed from the joined client names; with all clients selected, a
        ' fixed string is shown instead.
        Text = If(Not BackLink.AllClients, Text & " - " & BU.ToString.TrimEnd(" "c).TrimEnd(","c), Text & " - " + Strings(442))
    End Sub

    Private Sub AutoResolveHosts_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles AutoResolveHosts.CheckedChanged
        ' Turning the box on resolves all current rows right away, and the choice is saved either
        ' way.
        If AutoResolveHosts.Checked Then
            Dim ResolveThis(ResultList.VirtualListSize - 1) As Integer
            For X = 0 To ResolveThis.Length - 1
                ResolveThis(X) = X
            Next
            Resolve(ResolveThis)
        End If

        MyParams.AutoResolveHostsInReport = AutoResolveHosts.Checked

    End Sub

    Private Sub CButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CButton.Click
        Me.Close()
    End Sub

    Private Sub ПерейтиToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ПерейтиToolStripMenuItem.Click
        ResultList_DoubleClick(Me, Nothing)
    End Sub

    Private Sub Timer1_Tick_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        On Error Resume Next
        ' The dot count cycles 1 to 16 while a report is being built.
        Button1.Text = Strings(206) & " " & New String("."c, TikInd)

        TikInd += 1
        If TikInd > 16 Then TikInd = 1


    End Sub
    ''' <summary>
    ''' One per distinct address: MyValue is the IP as an integer, Cnt is the number of flow records
    ''' and Cnt2 is their summed traffic.
    ''' </summary>
    Public Class FindMaxInfo
        Friend MyValue As Long
        Friend Cnt As Long
        Friend Cnt2 As Decimal
        Public Sub New(ByVal MyValue_ As Long, ByVal Cnt_ As Long, ByVal Cnt2_ As Decimal)
            MyValue = MyValue_
            Cnt = Cnt_
            Cnt2 = Cnt2_

        End Sub
    End Class
    Private Sub MyTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Repainting on a timer lets rows filled in later, for example by Resolve, show up without
        ' any other trigger.
        ResultList.Refresh()
    End Sub

    ''' <summary>
    ''' Handles the non-client messages that draw the caption button, track presses on it and toggle
    ''' TopMost when it is released inside its rectangle.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        On Error Resume Next


        Dim rect As New Rectangle
        GetWindowRect(m.HWnd, rect)
        Select Case m.Msg
            ' The default frame is painted first and the button is drawn on top of it.
            Case &H85, 10 'WM_NCPAINT, WM_ENABLE
                MyBase.WndProc(m)
                DrawButton(m.HWnd)
                m.Result = IntPtr.Zero
            Case 134 'WM_NCACTIVATE
                MyBase.WndProc(m)
                DrawButton(m.HWnd)
            Case 160 'WM_NCMOUSEMOVE
                ' Shifting left and then arithmetically right sign-extends the low word, so
                ' negative screen coordinates survive; x = 1000 and y = 200 with the window at
                ' (900, 150) give (100, 50).
                Dim X As Integer = CInt(m.LParam) << 16 >> 16 'LoWord
                Dim Y As Integer = CInt(m.LParam) >> 16 ' HiWord
                X -= rect.Left
                Y -= rect.Top
                MyBase.WndProc(m)
                If _buttPosition.Contains(New Point(X, Y)) Then
                    ' The tooltip is shown once per roughly 3.3-second window; ToolTipTimer sets
                    ' the flag again so it can show once more.
                    If NeedToReShowToolTip Then
                        ToolTip2.Show(Strings(363), ButtonForCaptionTool, New Point(X, 20), 3333)
                        ToolTipTimer.Interval = 3333 - 3
                        NeedToReShowToolTip = False
                        ToolTipTimer.Enabled = True
                    End If


                End If
                ' Leaving the button while it is pressed cancels the press, so releasing elsewhere
                ' does not toggle TopMost.
                If Not _buttPosition.Contains(New Point(X, Y)) Then
                    If _buttState = ButtonState.Pushed Then
                        _buttState = ButtonState.Normal
                        DrawButton(m.HWnd)
                    End If
                End If


            Case 161 'WM_NCLBUTTONDOWN
                Dim X As Integer = CInt(m.LParam) << 16 >> 16 'LoWord
                Dim Y As Integer = CInt(m.LParam) >> 16 ' HiWord
                X -= rect.Left
                Y -= rect.Top
                ' A press on the button is kept from the base procedure, so it does not start a
                ' caption drag.
                If _buttPosition.Contains(New Point(X, Y)) Then
                    _buttState = ButtonState.Pushed
                    DrawButton(m.HWnd)

                Else
                    MyBase.WndProc(m)
                End If
            Case 162 'WM_NCLBUTTONUP
                Dim X As Integer = CInt(m.LParam) << 16 >> 16 'LoWord
                Dim Y As Integer = CInt(m.LParam) >> 16 ' HiWord
                X -= rect.Left
                Y -= rect.Top
                ' TopMost is toggled only when the press also started on the button.
                If _buttPosition.Contains(New Point(X, Y)) AndAlso _buttState = ButtonState.Pushed Then
                    _buttState = ButtonState.Normal
                    TopMost = Not (TopMost)
                    DrawButton(m.HWnd)
                Else
                    MyBase.WndProc(m)
                End If
            Case 132 'WM_NCHITTEST
                Dim X As Integer = CInt(m.LParam) << 16 >> 16 'LoWord
                Dim Y As Integer = CInt(m.LParam) >> 16 ' HiWord
                X -= rect.Left
                Y -= rect.Top
                ' Inside the button the base hit-test is bypassed and a fixed result is returned
                ' instead.
                If _buttPosition.Contains(New Point(X, Y)) Then
                    m.Result = CType(18, IntPtr)
                Else
                    MyBase.WndProc(m)
                End If
            Case Else
                ' The button is redrawn before every other message is passed on, keeping it
                ' visible after the frame repaints.
                DrawButton(m.HWnd)
                MyBase.WndProc(m)

        End Select
    End Sub

    ''' <summary>
    ''' Places a 16×16 button left of the caption buttons and records its rectangle for the hit
    ''' tests in WndProc.
    ''' </summary>
    Private Sub DrawButton(ByVal hwnd As IntPtr)
        On Error Resume Next
        Dim hDC = GetWindowDC(hwnd)
        Dim BorderThickness As Integer = 1

        Using g As Graphics = Graphics.FromHdc(hDC)


            ' A height of 600 with a client height of 562 gives a caption height of 38, so yPos =
            ' (38 − 16) / 2 = 11; a caption height of 37 gives 10.5, which CInt rounds to 10.
            Dim captionHeight As Integer = Me.Bounds.Height - Me.ClientRectangle.Height
            Dim borderWidth As Integer = (Me.Bounds.Width - Me.ClientRectangle.Width) \ 2

            Dim sz As Size = New Point(16, 16)
            ' Width 800 with client width 784 gives borderWidth 8, and a caption button width of
            ' 36 gives xPos = 800 − 36 − 16 + 8 − 10 = 746.
            Dim xPos As Integer = Me.Bounds.Width - (BorderThickness * SystemInformation.CaptionButtonSize.Width) - sz.Width + borderWidth - 10
            Dim yPos As Integer = CInt((captionHeight - sz.Height) / 2.0)

            Me._buttPosition.Location = New Point(xPos, yPos)
            Dim b As Boolean = False

            ' Composition is queried only when the major OS version is above 5; otherwise b stays
            ' False and the button is painted directly.
            If Int(Split(My.Computer.Info.OSVersion, ".")(0)) > 5 Then
                DwmIsCompositionEnabled(b)

            End If

            If b Then


                ' The library buttons and menu are created once, and the Items.Count check below
                ' adds them and wires their handlers only once.
                If IsNothing(HeaderButton) Then
                    HeaderButton = New ActiveButton()
                    With HeaderButton
                        .FlatStyle = FlatStyle.Flat
                        .FlatAppearance.BorderSize = 0
                        .FlatAppearance.MouseDownBackColor = Color.Transparent
                        .FlatAppearance.MouseOverBackColor = Color.Transparent
                    End With

                    HeaderButton2 = New ActiveButton()
                    With HeaderButton2
                        .FlatStyle = FlatStyle.Flat
                        .FlatAppearance.BorderSize = 0
                        .FlatAppearance.MouseDownBackColor = Color.Transparent
                        .FlatAppearance.MouseOverBackColor = Color.Transparent
                    End With


                    MenuButtons = TheCodeKing.ActiveButtons.Controls.ActiveMenu.GetInstance(Me)
                End If
                If Not IsNothing(MenuButtons) Then
                    If TopMost Then
                        HeaderButton.Image = My.Resources.top3
                    Else
                        HeaderButton.Image = My.Resources.top

                    End If

                    If MenuButtons.Items.Count = 0 Then
                        MenuButtons.ToolTip.SetToolTip(HeaderButton, Strings(363))

                        MenuButtons.Items.Add(HeaderButton)

                        MenuButtons.Items.Add(HeaderButton2)


                        AddHandler HeaderButton.Click, AddressOf TopMostButton_Click

                        AddHandler HeaderButton.MouseDown, AddressOf TopMostButton_MouseDown
                        AddHandler HeaderButton.MouseUp, AddressOf TopMostButton_MouseUp
                        HeaderButton2.Size = New Point(5, 17)
                        HeaderButton.Size = New Point(17, 17)
                        HeaderButton.Location = New Point(14, 1)


                    End If
                End If
            Else


                ' Without composition, the image is picked from the pressed state and from
                ' TopMost.
                If _buttState = ButtonState.Pushed Then
                    If TopMost Then
                        g.DrawImage(My.Resources.top4, xPos, yPos, 16, 16)
                    Else
                        g.DrawImage(My.Resources.top2, xPos, yPos, 16, 16)

                    End If
                Else
                    If TopMost Then

                        g.DrawImage(My.Resources.top3, xPos, yPos, 16, 16)
                    Else
                        g.DrawImage(My.Resources.top, xPos, yPos, 16, 16)
                    End If
                End If
            End If
        End Using
        ' The window DC from GetWindowDC is released after the Graphics is disposed.
        ReleaseDC(hwnd, hDC)

    End Sub


    ''' <summary>
    ''' Fills pfEnabled with whether desktop composition is on, which decides how DrawButton shows
    ''' the button.
    ''' </summary>
    <DllImport("dwmapi.dll", EntryPoint:="DwmIsCompositionEnabled", _
           CharSet:=CharSet.Auto, SetLastError:=True)> _
    Public Shared Function DwmIsCompositionEnabled(ByRef pfEnabled As Boolean) As Integer

    End Function

    <DllImport("dwmapi.dll", EntryPoint:="DwmEnableComposition")> _
    Protected Shared Function Win32DwmEnableComposition(ByVal uCompositionAction As UInteger) As UInteger

    End Function


    Dim MenuButtons As IActiveMenu

    Dim HeaderButton As ActiveButton
    Dim HeaderButton2 As ActiveButton
    Private _buttState As ButtonState = ButtonState.Normal
    Private _buttPosition As New Rectangle
    Private ToolTipTimer As New System.Windows.Forms.Timer
    ''' <summary>
    ''' Ends the tooltip quiet period and stops itself, so the next hover over the button shows the
    ''' tooltip again.
    ''' </summary>
    Private Sub ToolTipTimer_Tick()
        NeedToReShowToolTip = True
        ToolTipTimer.Enabled = False
    End Sub
    Private NeedToReShowToolTip As Boolean = True
    ''' <summary>
    ''' Sets the button rectangle's size that DrawButton positions, and wires the tooltip timer.
    ''' </summary>
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        _buttPosition.Size = New Point(16, 16)

        AddHandler ToolTipTimer.Tick, AddressOf ToolTipTimer_Tick

    End Sub

    ''' <summary>
    ''' The click from the composited caption button toggles TopMost, as the non-client path does.
    ''' </summary>
    Private Sub TopMostButton_Click(sender As Object, e As EventArgs)
        TopMost = Not (TopMost)
    End Sub

    ''' <summary>
    ''' Shows the pressed image for the current TopMost state.
    ''' </summary>
    Private Sub TopMostButton_MouseDown(sender As Object, e As MouseEventArgs)
        On Error Resume Next
        If TopMost Then
            sender.image = My.Resources.top4
        Else
            sender.image = My.Resources.top2
        End If


    End Sub

    ''' <summary>
    ''' Restores the normal image for the current TopMost state.
    ''' </summary>
    Private Sub TopMostButton_MouseUp(sender As Object, e As MouseEventArgs)
        If TopMost Then
            HeaderButton.Image = My.Resources.top3
        Else
            HeaderButton.Image = My.Resources.top
        End If
    End Sub
End Class
End Namespace
