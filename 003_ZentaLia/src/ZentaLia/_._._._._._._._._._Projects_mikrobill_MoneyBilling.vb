' Keeps billing rows for a ListView, orders them and exports the selected rows to Excel.
' MoneyBillingItems holds the row items, and FillList turns ColSort and DirectionSort into
' MoneyBillingIndixies, an order of row indices; BillingList_ColumnClick changes those two fields
' and calls it again. The caption lists the entries of ClientsList, which grows when users are
' dragged onto UsrList2; ToolStripButton3_Click is then called. ToExcel_Click sends selected rows
' through late-bound COM in 100-row blocks, and NowClosing can cut that loop short. On close the
' row lists are dropped and the form removes itself from MainFRM.MoneysWindows.
Imports MikroTikLIBRARY
Imports System.ServiceModel
Imports System.Text
Namespace ZentaLia
Partial Public Class MoneyBilling
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Declared WithEvents, so handlers can bind to its Tick event.
    ''' </summary>
    Friend WithEvents RemoveTimer As New System.Windows.Forms.Timer

    Public NowClosing As Boolean = False

#Region "Поиск"

    Private UsrsFilter As String = ""
    Private GroupByClients As Boolean = False


    ''' <summary>
    ''' Source rows for FillList, which reads their SubItems 0 to 5 as sort keys; both lists are
    ''' cleared and set to Nothing in FormClosed.
    ''' </summary>
    Private MoneyBillingItems As New List(Of ListViewItem)
    Private MoneyBillingItems2 As New List(Of ListViewItem)
    ''' <summary>
    ''' Column index used by FillList: 0 to 5 pick typed keys, any other value uses that column's
    ''' Tag.
    ''' </summary>
    Private ColSort As Int32 = 0
    ''' <summary>
    ''' Starts at 1 and is negated on each header click before FillList runs, so the first click
    ''' sorts with -1.
    ''' </summary>
    Private DirectionSort As Int32 = 1
    Public KassirsList As New List(Of Int64)
    Public TarifsList As New List(Of Int64)
    Public GroupsList As New List(Of Int64)
    Friend ShowSmotreshka As Boolean = False
    Private BaseStart As Integer = 0
#End Region

    ''' <summary>
    ''' On Error Resume Next means a cell that fails to convert skips only that assignment, so the
    ''' row keeps a default key instead of stopping the sort.
    ''' </summary>
    Public Sub FillList()
        On Error Resume Next

        Dim i As Integer , j As Integer 
        Dim tItems As System.Windows.Forms.ListViewItem.ListViewSubItem()

        ' Above 999999 rows no sort runs; the indices are the stored order reversed, e.g. with
        ' 1000000 rows position 0 maps to row 999999 and the last position to row 0, and headers
        ' stop taking clicks.
        If MoneyBillingItems.Count > 999999 Then
            ReDim MoneyBillingIndixies(MoneyBillingItems.Count - 1)
            For j = 0 To MoneyBillingItems.Count - 1
                MoneyBillingIndixies(MoneyBillingItems.Count - j - 1) = j
            Next

            If MoneyBillingItems.Count > 999999 Then
                BillingList.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
            End If
            Exit Sub
        Else
            BillingList.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Clickable
        End If

        ' One SortArr per row, keeping the row's position in id so the sorted array can be turned
        ' back into row indices; an empty list gives an empty array.
        Dim SortArr2 As Core.SortArr() = New Core.SortArr(MoneyBillingItems.Count - 1) {}
        Dim Types As String = "STR"
        For j = 0 To SortArr2.Length - 1
            SortArr2(j) = New Core.SortArr()
            SortArr2(j).id = j
            ' Types is overwritten on each row, so the value set for the last row picks the
            ' comparer; with no rows it stays "STR".
            Select Case ColSort
                Case 0
                    SortArr2(j).val_date = CDate(MoneyBillingItems(j).SubItems(0).Text)
                    Types = "DAT"
                Case 1
                    SortArr2(j).val_str = MoneyBillingItems(j).SubItems(1).Text
                    Types = "STR"
                Case 2
                    SortArr2(j).val_int = MoneyBillingItems(j).SubItems(2).Text
                    Types = "INT"
                Case 3
                    SortArr2(j).val_str = MoneyBillingItems(j).SubItems(3).Text
                    Types = "STR"
                Case 4
                    SortArr2(j).val_str = MoneyBillingItems(j).SubItems(4).Text
                    Types = "STR"
                Case 5
                    SortArr2(j).val_int = MoneyBillingItems(j).SubItems(5).Text
                    Types = "INT"
                Case Else
                    Dim Coll(0) As Byte
                    ' A column's Tag goes into a one-byte array for GetSubitemText, which builds
                    ' that column's text from the User in SubItems(5).Tag and its tariff.
                    Coll(0) = BillingList.Columns.Item(ColSort).Tag

                    tItems = GetSubitemText(Coll, CType(MoneyBillingItems(j).SubItems(5).Tag, User), CType(MoneyBillingItems(j).SubItems(5).Tag, User).Billing.Tarif, False)
                    SortArr2(j).val_str = tItems(0).Text
                    Types = "STR"
            End Select
        Next

        Select Case Types
            Case "STR" : Array.Sort(SortArr2, AddressOf Core.SortByNameTextDesc)
            Case "INT" : Array.Sort(SortArr2, AddressOf Core.SortByNameIntDesc)
            Case "DAT" : Array.Sort(SortArr2, AddressOf Core.SortByNameDateDesc)
        End Select

        ReDim MoneyBillingIndixies(SortArr2.Length - 1)
        ' A positive direction reverses the sorted order: with 3 rows, position 0 gets
        ' SortArr2(2).id, position 1 gets SortArr2(1).id and position 2 gets SortArr2(0).id;
        ' otherwise the order stays as sorted.
        If DirectionSort > 0 Then
            For i = MoneyBillingIndixies.Length - 1 To 0 Step -1
                MoneyBillingIndixies(MoneyBillingIndixies.Length - i - 1) = SortArr2(i).id
            Next
        Else
            For j = 0 To MoneyBillingIndixies.Length - 1
                MoneyBillingIndixies(j) = SortArr2(j).id
            Next
        End If
    End Sub

    Friend Sub New()
        ' Called before InitializeComponent, so it runs before the designer controls are created.
        Core.SLC.ReadTranslation(Me)
        ' Этот код вызывается конструктором форм Windows Forms.
        InitializeComponent()
        ' Добавьте все инициализирующие действия после вызова InitializeComponent().
    End Sub

    ''' <summary>
    ''' The caption is Strings(441), a dash, then Strings(442) when AllClients is checked, otherwise
    ''' every client name joined with ", " and the last two characters cut off.
    ''' </summary>
    Friend Sub MakeCap()
        On Error Resume Next
        Me.Text = Strings(441) + " - "
        If AllClients.Checked Then
            Me.Text = Me.Text + Strings(442)
        Else
            Dim Temp As New System.Text.StringBuilder
            For i As Integer = 0 To ClientsList.Count - 1
                Temp.Append(ClientsList(i).Autorize.Client + ", ")
            Next
            Me.Text = Me.Text + Mid(Temp.ToString, 1, Temp.ToString.Length - 2)
            ' VirtualListSize is set only in this branch, so with AllClients checked the size
            ' UsrList2 already has is left as is.
            UsrList2.VirtualListSize = ClientsList.Count
        End If
    End Sub

    Private Sub UsrList2_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles UsrList2.DoubleClick
        ПополнитьБалансToolStripMenuItem_Click(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Expects the dropped data as strings holding indices into UsersArray; a user already in
    ''' ClientsList is not added twice.
    ''' </summary>
    Private Sub UsrList2_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles UsrList2.DragDrop
        On Error Resume Next
        Dim lst() As String = CType(e.Data.GetData(GetType(System.String)), String())
        Dim Coll As Integer = 0
        Dim users As New List(Of System.Windows.Forms.ListViewItem)
        For Each lvi As String In lst
            If ClientsList.IndexOf(UsersArray.Item(CInt(lvi))) < 0 Then ClientsList.Add(UsersArray.Item(CInt(lvi)))
        Next
        MakeCap()
        ' Both branches end with ToolStripButton3_Click; a check on AllClients is first cleared so
        ' the named clients apply.
        If AllClients.Checked Then
            AllClients.Checked = False
            ToolStripButton3_Click(Me, Nothing)
        Else
            ToolStripButton3_Click(Me, Nothing)
        End If
    End Sub

    Private Sub UsrList2_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles UsrList2.DragEnter
        If e.Data.GetDataPresent(GetType(System.String)) Then
            e.Effect = DragDropEffects.Copy    'Allow data to be copied, but not linked
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    Private Sub DataText1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles DataText1.KeyDown
        If e.KeyCode = Windows.Forms.Keys.Enter Then ToolStripButton3_Click(Me, Nothing)
    End Sub

    Private Sub DataText1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles DataText1.KeyPress
        Core.CheckMyDate(sender, e)
    End Sub

    ''' <summary>
    ''' Text equal to Strings(1185) counts as valid and gets the good color; any other text goes to
    ''' CheckDate.
    ''' </summary>
    Private Sub DataText1_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataText1.TextChanged
        If DataText1.Text = Strings(1185) Then
            DataText1.ForeColor = Good_Data_Color
        Else
            CheckDate(sender)
        End If
    End Sub

    Private Sub DataText2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataText2.Click

    End Sub

#Region "Рабочий стол"

    Private Sub MoneyBilling_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' While Locked is set, each activation disables the whole form.
        Me.Enabled = Not Locked
    End Sub

    Private Sub MoneyBilling_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' On Error Resume Next lets the later steps run even if one fails, so the form is still
        ' removed from MainFRM.MoneysWindows.
        On Error Resume Next
        MoneyBillingItems.Clear()
        MoneyBillingItems2.Clear()

        MoneyBillingItems = Nothing
        MoneyBillingItems2 = Nothing
        MainFRM.MoneysWindows.Remove(Me)
        ' Forces a collection of every generation once the row lists are released.
        GC.Collect(GC.MaxGeneration)
    End Sub

#End Region

    Private Sub ToExcel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToExcel.Click
        If BillingList.SelectedIndices.Count = 0 Then
            MsgBox(Strings(443), MsgBoxStyle.Information)
            Exit Sub
        ElseIf MsgBox(Strings(444), MsgBoxStyle.OkCancel) <> MsgBoxResult.Ok Then
            Exit Sub
        End If

        Dim MyPrg As New ProgressForm

        Dim Letters As String = "ABCDEFGHIJKLMNOPQRSTUVWXYZ"

        NowClosing = False

        ' Selected indices are copied first, so later selection changes do not affect the export.
        Dim MySelectedItems(BillingList.SelectedIndices.Count - 1) As Integer
        BillingList.SelectedIndices.CopyTo(MySelectedItems, 0)

        Dim ExcelApp As Object = Nothing
        Dim PrevCulture As Globalization.CultureInfo = Nothing
        Try
            MyPrg.ShowMe(Strings(347), Me)

            MyPrg.ProgressBar1.Maximum = BillingList.Items.Count - 1
            Me.Cursor = Cursors.WaitCursor
            Application.DoEvents()

            Try
                ' Excel is created by ProgID and used late-bound; if creation fails, a message is
                ' shown and control jumps to label 2 for cleanup.
                ExcelApp = CreateObject("Excel.Application")
            Catch ex As Exception
                MsgBox(Strings(348), MsgBoxStyle.Information)
                GoTo 2
            End Try

            Dim lngMyLocal As Integer
            Try
                ' The thread culture is switched to the language ID Excel reports and PrevCulture
                ' keeps the old one, which is restored after label 2; a failure here is only
                ' logged.
                lngMyLocal = ExcelApp.LanguageSettings.LanguageID(2)

                PrevCulture = System.Threading.Thread.CurrentThread.CurrentCulture
                Dim cultEN As New Globalization.CultureInfo(lngMyLocal)
                System.Threading.Thread.CurrentThread.CurrentCulture = cultEN
            Catch ex As Exception
                Core.ErrorToLog(ex)
            End Try

            ExcelApp.Visible = False
            ExcelApp.DisplayAlerts = False

            ExcelApp.workbooks.add

            ' Read once here; a value of 7 later chooses the localized date format for column A.
            Dim intUsedExcelProperty As Integer = ExcelApp.Application.International(2)

            Dim ItemIndex As Integer, PageID As Integer = 1

            ' A 100-row buffer with one column per list column; block writes send the whole array
            ' to a range.
            Dim worksheet(99, BillingList.Columns.Count - 1)
            Dim rowCount As Integer = 1
            ' Column letters come from a 26-letter string, so the list must have fewer than 27
            ' columns for these range names.
            ExcelApp.ActiveSheet.Range("A" & 1 & ":" & Letters.Chars(BillingList.Columns.Count - 1) & 1).Font.Bold = True
            worksheet(0, 0) = Strings(446)
            worksheet(0, 1) = Strings(447)
            worksheet(0, 2) = Strings(448)
            ' Buffer columns 3 and 4 are swapped relative to the list: index 4 takes numeric
            ' SubItems(5), index 3 takes SubItems(3) and index 5 takes SubItems(4).
            worksheet(0, 4) = Strings(449)
            worksheet(0, 3) = Strings(450)
            worksheet(0, 5) = Strings(522)

            For ColumnIndex As Integer = 6 To BillingList.Columns.Count - 1
                worksheet(0, ColumnIndex) = BillingList.Columns(ColumnIndex).Text
            Next

            For ItemIndex = 0 To MySelectedItems.Length - 1
                Dim Item As System.Windows.Forms.ListViewItem = BillingList.Items(MySelectedItems(ItemIndex))

                worksheet(PageID, 0) = Item.SubItems(0).Text
                worksheet(PageID, 1) = Item.SubItems(1).Text

                Dim str1 As String = Item.SubItems(2).Text
                Dim str2 As String = Item.SubItems(5).Text
                ' Non-numeric text becomes 0 so columns C and E hold numbers for the 0.00 format
                ' applied later.
                worksheet(PageID, 2) = CSng(IIf(IsNumeric(str1), str1, 0))
                worksheet(PageID, 4) = CSng(IIf(IsNumeric(str2), str2, 0))
                worksheet(PageID, 3) = Item.SubItems(3).Text
                worksheet(PageID, 5) = Item.SubItems(4).Text

                For sc As Integer = 6 To BillingList.Columns.Count - 1
                    worksheet(PageID, sc) = Item.SubItems(sc).Text
                Next

                PageID += 1

                ' PageID starts at 1 because buffer row 0 holds the headers, so the first flush at
                ' PageID 100 makes rowCount 101 and writes rows 1 to 100; after the reset to 0 the
                ' next flush writes rows 101 to 200.
                If PageID Mod 100 = 0 Then
                    MyPrg.ProgressBar1.Value = ItemIndex
                    rowCount += PageID
                    ' Err.Description is cleared before the write and read after it; a non-empty
                    ' text closes the progress form, shows a message, moves rowCount back 100 and
                    ' jumps to label 1 to format what was written.
                    Err.Description = ""
                    ExcelApp.ActiveSheet.Range("A" & rowCount - PageID & ":" & Letters.Chars(BillingList.Columns.Count - 1) & rowCount - 1).value = worksheet
                    If Err.Description.Length > 0 Then
                        Try
                            MyPrg.Close() : MyPrg.Dispose() : MyPrg = Nothing
                        Catch
                        End Try
                        MsgBox(Strings(355), MsgBoxStyle.Exclamation)
                        rowCount -= 100
                        GoTo 1
                    End If
                    PageID = 0
                    Application.DoEvents()
                End If

                ' NowClosing is reset to False before the export; if it becomes True during the
                ' loop, control jumps to label 2 and skips the last block and the formatting.
                If NowClosing Then GoTo 2
            Next

            ' The last partial block writes to a range only PageID rows tall, so only the top rows
            ' of the buffer are placed and leftover rows from earlier blocks are not.
            If PageID > 0 Then
                rowCount += PageID
                ExcelApp.ActiveSheet.Range("A" & rowCount - PageID & ":" & Letters.Chars(BillingList.Columns.Count - 1) & rowCount - 1).value = worksheet
                PageID = 0
            End If
1:
            ' The window caption goes to row 1 in the column just past the last data column.
            ExcelApp.ActiveSheet.Cells(1, BillingList.Columns.Count + 1) = Me.Text

            Try
                ' Columns C and E get two decimals with GoodDecimalSeparator; a failure in any
                ' format step is caught here and ignored.
                ExcelApp.ActiveSheet.Range("C:C").NumberFormat = "0" & GoodDecimalSeparator & "00"
                ExcelApp.ActiveSheet.Range("E:E").NumberFormat = "0" & GoodDecimalSeparator & "00"
                If intUsedExcelProperty = 7 Then
                    ExcelApp.ActiveSheet.Range("A:A").NumberFormat = "ДД.ММ.ГГГГГ ч:мм"
                Else
                    Dim myStringShortDatePattern As String = Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern
                    ExcelApp.ActiveSheet.Range("A:A").NumberFormat = myStringShortDatePattern + " HH:mm"
                End If
            Catch ex As Exception
            End Try

            CreateExcelBorder(ExcelApp, BillingList.Items.Count + 1, BillingList.Columns.Count, True)
            ' Column 6 is F, which holds SubItems(4).
            ExcelApp.ActiveSheet.Columns(6).ColumnWidth = 80

        Catch ex As Exception
            ErrorToLog(ex, , , True)
        End Try
2:
        ' Label 2 is reached on normal end, a failed Excel start or a stop request; each cleanup
        ' step has its own Try so one failure does not skip the rest.
        Try
            MyPrg.Close() : MyPrg.Dispose() : MyPrg = Nothing
        Catch
        End Try

        Me.Cursor = Cursors.Default

        Try
            ExcelApp.Visible = True
            AppActivate(ExcelApp.Caption)
        Catch
        End Try
        ' Shows Strings(445) in MyProgress and turns on HideTimer.
        MyProgress.Text = Strings(445)
        MyProgress.Visible = True
        HideTimer.Enabled = True

        Try
            ' PrevCulture is set only when the culture switch succeeded, so a failed switch leaves
            ' the thread culture alone.
            If Not (IsNothing(PrevCulture)) Then System.Threading.Thread.CurrentThread.CurrentCulture = PrevCulture
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

#Region "Курсор"

#End Region

#Region "Грид"

    Private Sub CButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CButton.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Each click negates DirectionSort, so clicking the same column again reverses the order;
    ''' FillList runs between BeginUpdate and EndUpdate.
    ''' </summary>
    Private Sub BillingList_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles BillingList.ColumnClick
        On Error Resume Next
        Core.EnableDoubleBuffer(BillingList)
        ColSort = e.Column
        DirectionSort = -DirectionSort

        BillingList.BeginUpdate()
        FillList()
        BillingList.EndUpdate()
        BillingList.Refresh()
    End Sub

    Private Sub ConnectOrDisconnect_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Calls ToolStripButton3_Click only when UsrList2 has items.
        If UsrList2.Items.Count > 0 Then ToolStripButton3_Click(Me, Nothing)
    End Sub

    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

#End Region

#Region "Таймер"


#End Region

    Private DragStartedX As Single = 9999
    Private DragStartedY As Single = 9999
    Private DragOverList As Boolean = False

    Private Btn1Down As Boolean = False
    Private _buttState As System.Windows.Forms.ButtonState = System.Windows.Forms.ButtonState.Normal


    Private ToolTipTimer As New Timer
    Private NeedToReShowToolTip As Boolean = True

    Private OnlyReplenishment As Boolean = False
    Private Planned As Boolean = False

    Friend ShowQIWI As Boolean = False
    Friend ShowTurbo As Boolean = False
    Friend ShowPromisedPay As Boolean = False
    Friend ShowPayplug As Boolean = False
    Friend ShowChangeTarif As Boolean = False
    Friend ShowKrasplat As Boolean = False
    Friend ShowServices As Boolean = False
    Friend ShowCitypay As Boolean = False
    Friend ShowCity24 As Boolean = False
    Friend ShowCitypaySU As Boolean = False
    Friend ShowEasyPayUA As Boolean = False
    Friend ShowEmail As Boolean = False
    Friend ShowRoboKassa As Boolean = False
    Friend ShowSMS As Boolean = False
    Friend ShowOSMP As Boolean = False
    Friend ShowTinkoff As Boolean = False
    Friend PluginsFilter As New List(Of Boolean)
    Friend ShowYandex As Boolean = False
    Friend ShowNonStop As Boolean = False
    Friend FastRefill As Boolean = False

    Private FilterTime As DateTime = Date.MaxValue
    Private CurFindedPos As Integer = 0
    Private WithEvents FilterTimer As New System.Windows.Forms.Timer

    Friend CurColumnIndex As Int32 = 7

End Class
End Namespace
