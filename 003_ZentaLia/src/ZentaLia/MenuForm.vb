' A pop-up check list: the caller fills Items, the form fits itself to them and opens at the mouse
' pointer, and the user ticks entries until the menu is hidden. MenuList is a virtual list view,
' so its rows are built on demand from Items, or from Items2 once there are more than 30 items and
' the search box holds text. Items2 holds the same item objects as Items, so a tick made while
' filtered lands in Items too. The menu hides on Enter, a right press, the close label or button,
' Ctrl+Enter, or when another window takes the foreground, and Clicked records that the user has
' acted on it.
Namespace ZentaLia
Friend Class MenuForm
    ''' <summary>
    ''' When True, Layout keeps the caller's size and location instead of fitting the height to the
    ''' item count and moving to the pointer; the width and the bottom-edge clamp still apply.
    ''' </summary>
    Friend CustomPos As Boolean = False
    Friend MenuItems As New List(Of ListViewItem)
    Public Clicked As Boolean = False
    Public Items As New List(Of ListViewItem)
    ''' <summary>
    ''' Filled by SearchText_TextChanged with references to the entries of Items that match the
    ''' search text, so changing Checked here also changes Items.
    ''' </summary>
    Public Items2 As New List(Of ListViewItem)
    ''' <summary>
    ''' Hides the menu whenever any other window is in the foreground, which closes the borderless
    ''' pop-up when it loses focus.
    ''' </summary>
    Private Sub HideTimer_Tick(sender As System.Object, e As System.EventArgs) Handles HideTimer.Tick
        On Error Resume Next
        Dim H As IntPtr
        H = GetForegroundWindow
        If Me.Handle <> H Then
            Me.Visible = False
        End If
    End Sub

    Private Sub MenuForm_Activated(sender As Object, e As System.EventArgs) Handles Me.Activated, Me.Shown
        ' The virtual list size must match the item count, or rows past the count are never
        ' requested. Shown too: a window manager may not activate the borderless menu (Mono).
        If Items.Count > 30 And SearchText.Text.Length > 0 Then MenuList.VirtualListSize = Items2.Count Else MenuList.VirtualListSize = Items.Count
    End Sub

    Private Sub MenuForm_Layout(sender As Object, e As System.Windows.Forms.LayoutEventArgs) Handles Me.Layout
        Try
            If CustomPos = False Then
                Dim p As Point = Cursor.Position
                Dim s As Screen
                s = Screen.PrimaryScreen
                Dim sz As New Point
                sz.X = Me.Width
                ' Height is 18 pixels a row plus 28, capped at 600: 10 items give 208, while 40
                ' items would give 748 and are cut to 600.
                sz.Y = 18 * (Items.Count) + 28
                If sz.Y > 600 Then sz.Y = 600
                Me.Size = sz
                ' Pulls the pointer position back so the menu stays inside the primary screen's
                ' working area, e.g. a 200-wide menu at X 1800 on a 1920-wide area moves to X
                ' 1720.
                If p.X + Me.Size.Width > s.WorkingArea.Width Then
                    p.X = s.WorkingArea.Width - Me.Width
                End If
                If p.X < s.WorkingArea.X Then
                    p.X = s.WorkingArea.X
                End If
                If p.Y + Me.Size.Height > s.WorkingArea.Height Then
                    p.Y = s.WorkingArea.Height - Me.Height
                End If
                Me.Location = p
                MenuList.Columns(0).Width = Me.Width - 24
            End If

            Dim mz As Integer = 1
            For i = 0 To Items.Count - 1
                ' sender is the form here, so each text is measured in the form's font.
                Dim m As Integer = TextRenderer.MeasureText(Items(i).Text, sender.Font).Width
                If m > mz Then mz = m
            Next
            ' Width is the widest item text plus 65 pixels of room for the check box, icon and
            ' margins, at least the system's smallest window: a window made narrower is widened
            ' back (Mono), which lays the form out again, without end, each time at the pointer.
            Me.Width = Math.Max(mz + 65, SystemInformation.MinimumWindowSize.Width)

            ' Checked again after the width change, in both CustomPos cases, so the bottom edge
            ' never falls below the working area.
            If Me.Top + Me.Height > Screen.PrimaryScreen.WorkingArea.Height Then Me.Top = Screen.PrimaryScreen.WorkingArea.Height - Me.Height
            Try
                EnableDoubleBuffer(Me.MenuList)
            Catch ex As Exception

            End Try

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Starts True and is cleared in Shown only when the menu has items to show.
    ''' </summary>
    Friend NoReFill As Boolean = True
    Private Sub MenuList_DoubleClick(sender As Object, e As System.EventArgs) Handles MenuList.DoubleClick
        On Error Resume Next
        If OnlyRead = False Then
            If MenuList.SelectedIndices.Count = 1 Then
                Dim index As ListViewItem = Items(MenuList.SelectedIndices(0))
                Dim MyItems As List(Of ListViewItem)
                ' Uses the filtered list under exactly the condition RetrieveVirtualItem uses, so
                ' a row index refers to the same entry the user sees.
                If Items.Count > 30 And SearchText.Text.Length > 0 Then MyItems = Items2 Else MyItems = Items
                If Not IsNothing(index) Then
                    MyItems(index.Index).Checked = Not MyItems(index.Index).Checked
                End If
                MenuList.Refresh()

                ' A double-click toggles the row and then closes the menu.
                Label2_Click(Me, Nothing)

            End If

        End If
        Clicked = True
    End Sub
    ''' <summary>
    ''' Refits the height to the item count and pulls the current location back on screen, like
    ''' Layout but without moving to the pointer.
    ''' </summary>
    Sub ProcessSize()
        On Error Resume Next
        Dim sz As New Point
        With Me.Size
            sz.X = .Width
            sz.Y = 18 * (Items.Count) + 28
        End With
        Dim p As New Point(Me.Location)
        Dim s As Screen
        s = Screen.PrimaryScreen
        If sz.Y > 600 Then sz.Y = 600
        If p.X + sz.X > s.WorkingArea.Width Then
            p.X = s.WorkingArea.Width - sz.X
        End If
        If p.X < s.WorkingArea.X Then
            p.X = s.WorkingArea.X
        End If
        If p.Y + sz.Y > s.WorkingArea.Height Then
            p.Y = s.WorkingArea.Height - sz.Y
        End If
        Me.Size = sz
        Me.Location = p
    End Sub
    ''' <summary>
    ''' Tracked by KeyDown and KeyUp so Ctrl+A can be told apart from A alone.
    ''' </summary>
    Private CtrlDown As Boolean = False
    Private Sub MenuList_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles MenuList.KeyDown
        Dim Val As Boolean
        Dim i As Integer
        With e
            Select Case .KeyCode
                Case Keys.Enter
                    Me.Visible = False
                Case Keys.ControlKey
                    CtrlDown = True
                Case Keys.A
                    If CtrlDown AndAlso Items.Count > 0 Then
                        MenuList.BeginUpdate()
                        ' The new state is the opposite of the first row's: if row 0 is ticked,
                        ' every entry of Items is unticked, and otherwise all are ticked.
                        Val = Not MenuList.Items(0).Checked
                        For i = 0 To Items.Count - 1
                            Items(i).Checked = Val
                        Next
                        MenuList.EndUpdate()
                        MenuList.Refresh()
                    End If
            End Select
        End With
        Clicked = True
    End Sub
    ''' <summary>
    ''' Releasing Ctrl clears the flag, so a later A without Ctrl does nothing.
    ''' </summary>
    Private Sub MenuList_KeyUp(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles MenuList.KeyUp

        With e
            Select Case .KeyCode
                Case Keys.ControlKey
                    CtrlDown = False
            End Select
        End With
        Clicked = True
    End Sub
    Friend PosFilters() As Integer = {0, 1, 2, 3}
    Private Sub MenuList_Layout(sender As Object, e As System.Windows.Forms.LayoutEventArgs) Handles MenuList.Layout

    End Sub
    Friend OnlyRead As Boolean = False
    ''' <summary>
    ''' Wired to MouseDown, so a row toggles on the press itself rather than on release.
    ''' </summary>
    Private Sub MenuList_MouseClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles MenuList.MouseDown
        On Error Resume Next
        If OnlyRead Then Exit Sub
        Dim handled As Boolean = False
        Dim MyItems As List(Of ListViewItem)
        If Items.Count > 30 And SearchText.Text.Length > 0 Then MyItems = Items2 Else MyItems = Items
        ' A press on a row's box or text toggles the row under the pointer (under Mono a click on
        ' the box raises no MouseClick, and the selection may not have moved yet).
        If e.Button = MouseButtons.Left Then
            ' The row's Index is a position in the same list the virtual rows are built from, so
            ' it picks the entry the user pressed.
            Dim index As ListViewItem = MenuList.GetItemAt(e.X, e.Y)
            If Not IsNothing(index) Then
                MyItems(index.Index).Checked = Not MyItems(index.Index).Checked
            End If
            MenuList.Refresh()
        End If

        ' handled is never set, so any right press hides the menu.
        If e.Button = MouseButtons.Right And handled = False Then Me.Visible = False
        Clicked = True

    End Sub
    Private ItemsEtalonState() As Boolean
    ''' <summary>
    ''' Builds a fresh row for each index the list view asks for, copying the text, image index and
    ''' check state from the active list.
    ''' </summary>
    Private Sub MenuList_RetrieveVirtualItem(sender As Object, e As System.Windows.Forms.RetrieveVirtualItemEventArgs) Handles MenuList.RetrieveVirtualItem
        Try
            Dim MyItems As List(Of ListViewItem)
            If Items.Count > 30 And SearchText.Text.Length > 0 Then MyItems = Items2 Else MyItems = Items
            Dim itm As New ListViewItem(MyItems(e.ItemIndex).Text, MyItems(e.ItemIndex).ImageIndex)
            itm.Checked = True
            itm.Checked = MyItems(e.ItemIndex).Checked
            e.Item = itm
        Catch exp As Exception
            ErrorToLog(exp, "", False, False)
            ' A virtual list must receive an item for every requested index, so on failure (such
            ' as an index past a list that just shrank) the error is logged and RetGoodItem's item
            ' is returned instead.
            e.Item = RetGoodItem(MenuList)
        End Try
    End Sub

    Private Sub MenuForm_Shown(sender As Object, e As System.EventArgs) Handles Me.Shown
        On Error Resume Next
        ' An empty menu shows a message and closes instead of opening blank.
        If Items.Count = 0 Then
            MsgBox(Strings(546), MsgBoxStyle.Information)
            Me.Close()
        Else
            NoReFill = False
        End If
    End Sub

    Private Sub Label12_Click(sender As System.Object, e As System.EventArgs) Handles Label12.Click
        On Error Resume Next

        Clicked = True
        ' Ticks every entry in the current view, only the matches while a filter is active.
        MenuList.BeginUpdate()
        Dim MyItems As List(Of ListViewItem)
        If Items.Count > 30 And SearchText.Text.Length > 0 Then MyItems = Items2 Else MyItems = Items

        For i = 0 To MyItems.Count - 1
            MyItems(i).Checked = True
        Next
        MenuList.EndUpdate()
    End Sub

    Private Sub Label1_Click(sender As System.Object, e As System.EventArgs) Handles Label1.Click

        On Error Resume Next

        Clicked = True
        ' Unticks every entry in the current view, only the matches while a filter is active.
        MenuList.BeginUpdate()
        Dim MyItems As List(Of ListViewItem)
        If Items.Count > 30 And SearchText.Text.Length > 0 Then MyItems = Items2 Else MyItems = Items
        For i = 0 To MyItems.Count - 1
            MyItems(i).Checked = False
        Next
        MenuList.EndUpdate()
    End Sub

    Private Sub Label2_Click(sender As Object, e As System.EventArgs) Handles Label2.Click
        Me.Visible = False
    End Sub

    Friend Sub MenuForm_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        On Error Resume Next
        ' Polls every 10 ms for the global Ctrl+Enter; GlobalEnterDown is reset first so an Enter
        ' pressed before the menu opened does not close it at once.
        Timer1.Interval = 10

        GlobalEnterDown = False
        Timer1.Enabled = True
    End Sub

    Sub New()

        ' Translation is read before InitializeComponent builds the controls.
        SLC.ReadTranslation(Me)
        ' This call is required by the designer.
        InitializeComponent()

    End Sub
    Friend WithEvents Timer1 As New System.Windows.Forms.Timer
    Private Sub Timer1_Tick(sender As Object, e As System.EventArgs) Handles Timer1.Tick
        On Error Resume Next
        If Me.IsDisposed Then Exit Sub
        Dim hwnd As IntPtr
        hwnd = GetForegroundWindow
        If hwnd = Me.Handle Then
            ' Acts only while this menu is the foreground window, and clears GlobalEnterDown so
            ' one press of Ctrl+Enter hides it once.
            If GlobalCtrlDown And GlobalEnterDown Then
                GlobalEnterDown = False
                Label2_Click(Me, Nothing)
            End If
        End If
    End Sub

    Private Sub MenuForm_Resize(sender As Object, e As System.EventArgs) Handles Me.Resize
        Try
            ' The search panel appears only for lists of more than 30 items, and only once,
            ' because it then stays visible; the list is moved below it and the search box gets
            ' focus.
            If SearchPanel.Visible = False AndAlso Items.Count > 30 Then
                SearchPanel.Visible = True
                MenuList.Top = SearchPanel.Height - 1
                MenuList.Height = Panel2.Top - SearchPanel.Height + 2
                MenuList.Width = Me.Width
                Me.SearchText.Focus()
                SearchText.Select()
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Private Sub SearchText_TextChanged(sender As Object, e As System.EventArgs) Handles SearchText.TextChanged
        MenuList.BeginUpdate()
        Try
            Items2.Clear()
            ' Matching is a case-insensitive substring test, and an empty search text matches
            ' every item.
            Dim txt As String = SearchText.Text.ToUpper
            Dim ct As Integer = 0
            Do
                For Each m In Items
                    If m.Text.ToUpper.Contains(txt) Then Items2.Add(m)
                Next
                ' At most two passes: if the first finds nothing, the search text is rewritten
                ' once through the pairs of ReplacerArray, first character to second, and searched
                ' again, after which the loop ends whatever the result.
                If Items2.Count <> 0 OrElse ct >= 1 Then Exit Do
                ct += 1
                Dim layout() As String = ReplacerArray
                If ct < 2 Then
                    For i = 0 To layout.Length - 1
                        txt = txt.Replace(layout(i)(0), layout(i)(1))
                    Next
                Else
                    For i = 0 To layout.Length - 1
                        txt = txt.Replace(layout(i)(1), layout(i)(0))
                    Next
                End If
            Loop
            ' The virtual size must follow the filtered count, or the list would ask for rows past
            ' the end of Items2.
            MenuList.VirtualListSize = Items2.Count
            Me.ClearFilter2.Visible = SearchText.Text.Length > 0
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
        MenuList.EndUpdate()
    End Sub

    Private Sub ClearFilter2_Click(sender As Object, e As System.EventArgs) Handles ClearFilter2.Click
        Me.SearchText.Text = ""
    End Sub

    Private Sub ClearFilter2_VisibleChanged(sender As Object, e As System.EventArgs) Handles ClearFilter2.VisibleChanged
        ' When ConfigureFilter's Tag is 1, it shows only while the clear button is hidden, so the
        ' two share one spot; otherwise it stays hidden.
        If Me.ConfigureFilter.Tag = 1 Then
            ConfigureFilter.Visible = Not sender.visible
        Else
            ConfigureFilter.Visible = False
        End If
    End Sub

    Private Sub ConfigureFilter_Click(sender As Object, e As System.EventArgs) Handles ConfigureFilter.Click
        ConfigureFilters()
    End Sub

    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        Me.Visible = False
    End Sub

    Private Sub MenuList_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles MenuList.SelectedIndexChanged

    End Sub

End Class
End Namespace
