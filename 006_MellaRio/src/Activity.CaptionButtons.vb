' Runs the activity window's filter bar, its client selection by dialog and drag and drop, and a
' caption button that toggles TopMost. Filter edits all end in ToolStripButton4_Click_1, which
' rebuilds FlowIndixes and resizes the virtual FlowList to match. The client dialogs and drops
' edit the shared Usr list and AllClients flag, retitle the window through SetCap, and refresh the
' list they belong to. The caption button is handled in WndProc and DrawButton: DrawButton moves
' the 16×16 hit rectangle _buttPosition that WndProc tests, and _buttState holds whether it is
' pressed. When desktop composition is on, an ActiveButton in the ActiveMenu caption menu is used
' instead of the drawn image.
Imports TheCodeKing.ActiveButtons
Imports TheCodeKing.ActiveButtons.Controls
Imports System.Runtime.InteropServices

' The activity window's code, one copy for both consoles: the server program (003_ZentaLia)
' links these files, where the class stands in the ZentaLia namespace (Mikrotik).
#If Mikrotik Then
Namespace ZentaLia
#End If
Partial Class Activity
    Inherits Form

    ''' <summary>
    ''' Caption menu for this form, obtained from ActiveMenu.GetInstance the first time DrawButton
    ''' runs with composition enabled; it stays Nothing otherwise.
    ''' </summary>
    Private MenuButtons As IActiveMenu
    ''' <summary>
    ''' The TopMost toggle shown in the caption menu; DrawButton creates it together with
    ''' HeaderButton2, so both are Nothing until composition is seen on.
    ''' </summary>
    Private HeaderButton As ActiveButton
    Private HeaderButton2 As ActiveButton

    <DllImport("dwmapi.dll", EntryPoint:="DwmEnableComposition")> _
    Protected Shared Function Win32DwmEnableComposition(ByVal uCompositionAction As UInteger) As UInteger
    End Function

    ''' <summary>
    ''' Called only from DrawButton, and only after the OS major version is above 5, because older
    ''' systems have no dwmapi.dll and the call would fail.
    ''' </summary>
    Declare Auto Function DwmIsCompositionEnabled Lib "dwmapi.dll" (ByRef pfEnabled As Boolean) As Int32


    'Таймер для вывода тултипа на кнопку


    Private Sub IPText_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles IPText.MouseMove

        ' Hovering the IP box reveals its clear button; BringToFront keeps it drawn above the text
        ' box it overlaps.
        ClearFilter1.Visible = True
        ClearFilter1.BringToFront()


    End Sub

    Private Sub IPText_TextChanged(sender As Object, e As System.EventArgs) Handles IPText.TextChanged
        CheckIP(sender, True, -1, -1, False, -1)
    End Sub

    ''' <summary>
    ''' Applies every filter and rebuilds the flow view. The Enter key, each clear button and the
    ''' LAN filter dialog all call this, so any change to the filtering steps affects all of them.
    ''' </summary>
    Private Sub ToolStripButton4_Click_1(sender As Object, e As System.EventArgs) Handles ToolStripButton4.Click
        On Error Resume Next


        FirstFilter = False

        ' Top10 is disabled while the index array is rebuilt. On Error Resume Next lets a failing
        ' step fall through, so the button is still re-enabled at the end.
        Top10.Enabled = False

        Application.DoEvents()

        ' The virtual size drops to zero before FlowIndixes is replaced, so the list never asks
        ' for rows through an index array that is being rebuilt.
        FlowList.VirtualListSize = 0

        SetFilter()

        AcceptFilter()

        FillList2()


        ' The virtual size is restored from the new array. For example, 1200 matching flows give
        ' 1200 rows, and each row reaches its data through FlowIndixes.
        FlowList.VirtualListSize = FlowIndixes.Length

        Status0.Text = Strings(340) & " " & FlowIndixes.Length

        Top10.Enabled = True


    End Sub

    Private Sub HostText_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles HostText.KeyDown

        ' Enter in the host box applies the filters; other keys only edit the text.
        If e.KeyCode = Keys.Return Then ToolStripButton4_Click_1(Me, Nothing)

    End Sub

    Private Sub HostText_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles HostText.Click


    End Sub

    Private Sub HostText_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles HostText.MouseMove


        ClearFilter4.Visible = True
        ClearFilter4.BringToFront()


    End Sub

    Private Sub ClearFilter4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ClearFilter4.Click

        ' Each clear button empties its own box, lets pending events run, then reapplies all
        ' filters. Clearing IPText also raises its TextChanged handler, which calls CheckIP before
        ' the filters are reapplied.
        HostText.Text = ""
        Application.DoEvents()
        ToolStripButton4_Click_1(Me, Nothing)

    End Sub

    Private Sub ClearFilter3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ClearFilter3.Click
        SizeText.Text = ""
        Application.DoEvents()
        ToolStripButton4_Click_1(Me, Nothing)

    End Sub


    Private Sub ClearFilter2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ClearFilter2.Click

        PortText.Text = ""
        Application.DoEvents()
        ToolStripButton4_Click_1(Me, Nothing)

    End Sub

    Private Sub ClearFilter1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ClearFilter1.Click

        IPText.Text = ""
        Application.DoEvents()
        ToolStripButton4_Click_1(Me, Nothing)

    End Sub

    ''' <summary>
    ''' Opens the report dialog for the currently chosen clients (Usr) and, after it closes, saves
    ''' the two size boxes into MyParams.
    ''' </summary>
    Private Sub ToolStripButton5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Top10.Click
        On Error Resume Next
        Dim WD As New NetReport

        WD.USR = Usr
        WD.BackLink = Me
        WD.ShowDialog()

        MyParams.NetReportSize1 = WD.Num1.Text
        MyParams.NetReportSize2 = WD.Num2.Text

        ' FindMax and ItemsList are set to Nothing before Dispose, so the full collection that
        ' follows can reclaim whatever they referenced.
        WD.FindMax = Nothing

        WD.ItemsList = Nothing

        WD.Dispose()

        GC.Collect(GC.MaxGeneration)

    End Sub


    Private Sub ПередатьВExcelToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ПередатьВExcelToolStripMenuItem.Click
        ToExcel_Click(Me, Nothing)
    End Sub


    Private Sub FlowList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles FlowList.SelectedIndexChanged

    End Sub


    ''' <summary>
    ''' Lets the user edit the client set for the activity list. ToolStripButton6_Click runs after
    ''' the dialog closes in every case, and once more before that when the dialog reports
    ''' NeedToUpdate.
    ''' </summary>
    Private Sub ToolStripButton7_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripButton7.Click
        On Error Resume Next


        Dim UDDialog As New UsersDragDrop

        UDDialog.BackLink = Me
        UDDialog.AllClients.Checked = AllClients

        UDDialog.ShowDialog()

        If UDDialog.NeedToUpdate Then
            ToolStripButton6_Click(Me, Nothing)
        End If

        UDDialog.Dispose()
        ' This resets the form's default instance; the dialog actually shown was the local
        ' UDDialog.
        UsersDragDrop = Nothing

        ToolStripButton6_Click(Me, Nothing)

    End Sub


    Private Sub ToolStripButton7_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles ToolStripButton7.DragDrop
        On Error Resume Next

        ' The drop carries an array of strings. Each one is looked up with
        ' FindUSRindexFromShortGUID3, and the found user's ShortGUID text is what goes into Usr.
        Dim DragedIndex() As String = e.Data.GetData("System.String")

        Dim itms As New List(Of ListViewItem)
        Dim IDX As String
        Dim k As Integer = 0
        Dim tmpUs As USER

        For Each IDX In DragedIndex
            ' Values already in Usr, and values the lookup cannot match, are skipped. Repeated
            ' drags therefore add nothing twice under the same text.
            If Usr.IndexOf(IDX) < 0 Then
                tmpUs = FindUSRindexFromShortGUID3(IDX, 0)
                If Not IsNothing(tmpUs) Then
                    IDX = CStr(tmpUs.Autorize.ShortGUID)
                    Usr.Add(IDX)
                    k = k + 1
                    ' The limit is checked after each add. With 254 entries, one new client makes
                    ' 255, the message shows, and the remaining dragged values are dropped.
                    If Usr.Count >= 255 Then
                        MsgBox(Strings(336), MsgBoxStyle.Information)
                        Exit For
                    End If
                End If
            End If
        Next

        SetCap()

    End Sub


    ''' <summary>
    ''' Sets the window title from the client selection: Strings(362) for all clients, otherwise
    ''' Strings(361) followed by the names of the chosen clients.
    ''' </summary>
    Sub SetCap()
        On Error Resume Next


        If Not AllClients Then

            Dim SB As New Text.StringBuilder
            Dim tmpUs As USER
            Dim IDX As String

            For Each IDX In Usr
                tmpUs = FindUSRindexFromShortGUID3(IDX, 0)
                If Not IsNothing(tmpUs) Then
                    ' Ids the lookup cannot resolve add nothing. If none resolve, the title ends
                    ' with " - " and no names.
                    SB.Append(tmpUs.Autorize.Client & ", ")
                End If
            Next

            ' The trims remove the last separator: "A, B, " loses the space, then the comma,
            ' giving "A, B".
            Me.Text = Strings(361) & If(Usr.Count <= 0, "", " - " & SB.ToString.TrimEnd(" "c).TrimEnd(","c))

        Else
            Me.Text = Strings(362)
        End If


    End Sub


    Private Sub ToolStrip3_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles ToolStrip3.DragDrop
        On Error Resume Next

        ' Here each dragged string is an index into UsersArray, not an id. A non-numeric value
        ' makes CInt fail, and On Error Resume Next moves past that statement.
        Dim DragedIndex() As String = e.Data.GetData("System.String")

        Dim itms As New List(Of ListViewItem)
        Dim IDX As String
        Dim k As Integer = 0

        For Each IDX In DragedIndex
            If Usr.IndexOf(UsersArray(CInt(IDX)).Autorize.ShortGUID.ToString) < 0 Then
                Usr.Add(CStr(UsersArray(CInt(IDX)).Autorize.ShortGUID))
                ' Dropping any new client switches off all-clients mode, so the title and the
                ' lists show only Usr.
                AllClients = False
                k += 1
                If Usr.Count >= 255 Then
                    MsgBox(Strings(336), MsgBoxStyle.Information)
                    Exit For
                End If
            End If
        Next

        SetCap()

        ' The refresh is chosen from the sender's Name, resolved late: FlowList runs
        ' ToolStripButton3_Click, ActivityList runs ToolStripButton6_Click, and the fast-list
        ' names run ToolStripButton11_Click. Any other name refreshes nothing.
        Select Case sender.name
            Case "FlowList" : ToolStripButton3_Click(Me, Nothing)
            Case "ActivityList" : ToolStripButton6_Click(Me, Nothing)
            Case "FastList", "TabPage5", "TabPage6" : ToolStripButton11_Click(Me, Nothing)
        End Select


    End Sub


    ''' <summary>
    ''' Client dialog for the flow list. It refreshes through ToolStripButton3_Click, and only when
    ''' the dialog sets NeedToUpdate.
    ''' </summary>
    Private Sub ToolStripButton5_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton5.Click
        On Error Resume Next


        Dim UDDialog As New UsersDragDrop

        UDDialog.BackLink = Me
        UDDialog.AllClients.Checked = AllClients

        UDDialog.ShowDialog()

        If UDDialog.NeedToUpdate Then
            ToolStripButton3_Click(Me, Nothing)
        End If

        UDDialog.Dispose()
        UsersDragDrop = Nothing


    End Sub

    Private Sub РаспознатьХостToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles РаспознатьХостToolStripMenuItem1.Click
        On Error Resume Next
        ' With no rows selected the bound is -1, which makes an empty array, so ResolveHosts
        ' receives zero indices.
        Dim ind(ActivityList.SelectedIndices.Count - 1) As Integer
        ActivityList.SelectedIndices.CopyTo(ind, 0)
        ResolveHosts(ind)
    End Sub

    ''' <summary>
    ''' Resolves the host names of the flow list's selected rows (the flows menu's item, joined in each console's piece).
    ''' </summary>
    Private Sub ResolveSelectedFlows()
        ' Selected indices are positions in the virtual list, so each one goes through FlowIndixes
        ' before FlowDATA2 is read.
        On Error Resume Next
        ' The flow list's rows map to FlowDATA2 through FlowIndixes.
        Dim Rows As New List(Of FlowStruct2)
        For Each I As Integer In FlowList.SelectedIndices
            Rows.Add(FlowDATA2(FlowIndixes(I)))
        Next
        ResolveHosts2(Rows.ToArray)
    End Sub

    Private Sub WaitPanel_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles WaitPanel.Paint

    End Sub

    Private Sub WaitPanel_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles WaitPanel.VisibleChanged
        On Error Resume Next

        ' The flow list takes no input while the wait panel is visible, and is enabled again when
        ' the panel hides.
        FlowList.Enabled = Not WaitPanel.Visible

    End Sub

    Private Sub ПерейтиToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ПерейтиToolStripMenuItem.Click
        FlowList_DoubleClick(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Fills the LAN filter dialog from MyParams.LansList: the first list is ticked from
    ''' FilterListYes and the second from FilterListNo, both matched by name.
    ''' </summary>
    Private Sub ToolStripButton8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LanListFilter.Click
        On Error Resume Next

        MyFiltersList.FilterList1.Items.Clear()
        MyFiltersList.FilterList2.Items.Clear()

        Dim LI As ListViewItem

        For I = 0 To MyParams.LansList.Count - 1

            LI = New ListViewItem(MyParams.LansList(I).Name, 0)
            LI.Checked = CBool(FilterListYes.IndexOf(MyParams.LansList(I).Name) > -1)
            MyFiltersList.FilterList1.Items.Add(LI)

            LI = New ListViewItem(MyParams.LansList(I).Name, 0)
            LI.Checked = CBool(FilterListNo.IndexOf(MyParams.LansList(I).Name) > -1)
            MyFiltersList.FilterList2.Items.Add(LI)

        Next

        MyFiltersList.UseFilter1.Checked = UseYesFilter
        MyFiltersList.UseFilter2.Checked = UseNoFilter

        ' The filter state changes only on OK. Cancel leaves the flags and lists as they were, and
        ' the filters are reapplied only after OK.
        If MyFiltersList.ShowDialog = DialogResult.OK Then

            UseYesFilter = MyFiltersList.UseFilter1.Checked
            UseNoFilter = MyFiltersList.UseFilter2.Checked

            FilterListYes.Clear()

            For I = 0 To MyFiltersList.FilterList1.Items.Count - 1
                If MyFiltersList.FilterList1.Items.Item(I).Checked Then
                    FilterListYes.Add(MyFiltersList.FilterList1.Items.Item(I).Text)
                End If
            Next


            FilterListNo.Clear()

            For I = 0 To MyFiltersList.FilterList2.Items.Count - 1
                If MyFiltersList.FilterList2.Items.Item(I).Checked Then
                    FilterListNo.Add(MyFiltersList.FilterList2.Items.Item(I).Text)
                End If
            Next


            ToolStripButton4_Click_1(Me, Nothing)

        End If

        ' The button shows as checked only when an enabled filter has at least one entry. For
        ' example, UseYesFilter on with an empty FilterListYes, and UseNoFilter off, leaves it
        ' unchecked.
        LanListFilter.Checked = (UseYesFilter And FilterListYes.Count > 0) Or (UseNoFilter And FilterListNo.Count > 0)

    End Sub

    Private Sub ToolStripDropDownButton1_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripDropDownButton1.DropDownOpening

        ФильтроватьРезультатыToolStripMenuItem.Checked = Not MyParams.NoFilterNetFlowResult

    End Sub

    ''' <summary>
    ''' The menu item's tick is the inverse of MyParams.NoFilterNetFlowResult; DropDownOpening sets
    ''' it the same way each time the menu opens.
    ''' </summary>
    Private Sub ФильтроватьРезультатыToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ФильтроватьРезультатыToolStripMenuItem.Click

        ФильтроватьРезультатыToolStripMenuItem.Checked = Not ФильтроватьРезультатыToolStripMenuItem.Checked

        MyParams.NoFilterNetFlowResult = Not ФильтроватьРезультатыToolStripMenuItem.Checked

        ' The window's activation handler runs again so the new setting takes effect straight
        ' away.
        Activity_Activated(Me, Nothing)

    End Sub


    ''' <summary>
    ''' This handler has no Handles clause, so it runs only where it is attached with AddHandler.
    ''' </summary>
    Private Sub MyTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs)

        FlowList.Refresh()
        ActivityList.Refresh()

    End Sub

    ''' <summary>
    ''' Draws and runs the custom caption button. Points in LParam are taken as screen coordinates
    ''' and turned into window-relative ones using the rectangle read first, so that they can be
    ''' tested against _buttPosition.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As Message)

        On Error Resume Next

        Dim WinRect As New Rectangle
        Dim MouseX As Integer
        Dim MouseY As Integer


        GetWindowRect(m.HWnd, WinRect)


        Select Case m.Msg
            ' The base procedure paints first and the button is then drawn over its result; the
            ' message result is set to zero.
            Case 133, 10
                MyBase.WndProc(m)
                DrawButton(m.HWnd)
                m.Result = IntPtr.Zero
                Return
            Case 134
                MyBase.WndProc(m)
                DrawButton(m.HWnd)
                Return

            Case 160

                ' координаты указателя мыши
                'Тут можно отображать тултип
                MouseX = CInt(m.LParam) << 16 >> 16
                MouseY = CInt(m.LParam) >> 16


                MouseX -= WinRect.Left
                MouseY -= WinRect.Top

                MyBase.WndProc(m)

                If _buttPosition.Contains(New Point(MouseX, MouseY)) Then
                    If NeedToReShowToolTip Then
                        ' The tooltip lasts 3333 ms. The timer rearms NeedToReShowToolTip after
                        ' 3330 ms, so hovering shows it at most once in that period.
                        ToolTip2.Show(Strings(363), ButtonForCaptionTool, New Point(MouseX, 20), 3333)
                        ToolTipTimer.Interval = 3330
                        NeedToReShowToolTip = False
                        ToolTipTimer.Enabled = True
                    End If
                End If

                If Not _buttPosition.Contains(New Point(MouseX, MouseY)) Then
                    ' Moving off the button while it is pressed cancels the press and redraws it
                    ' as normal, so a later release does nothing.
                    If _buttState = ButtonState.Pushed Then
                        _buttState = ButtonState.Normal
                        DrawButton(m.HWnd)
                        Return
                    End If
                End If

                Return

            Case 161

                ' Если вдруг перехватили нажатие на кнопку (Нечего ему без вести пропадать xD)
                ' Даже если кнопка действительно в этом месте,
                ' то не будем обрабатывать стандратное поведение,
                ' а лучше нарисуем свою.

                MouseX = CInt(m.LParam) << 16 >> 16
                MouseY = CInt(m.LParam) >> 16

                MouseX -= WinRect.Left
                MouseY -= WinRect.Top

                ' A press on the button never reaches the base procedure, so the default caption
                ' action does not start; the press is only recorded and drawn.
                If _buttPosition.Contains(New Point(MouseX, MouseY)) Then
                    _buttState = ButtonState.Pushed
                    DrawButton(m.HWnd)
                    Return
                End If

                MyBase.WndProc(m)

                Return

            Case 162

                MouseX = CInt(m.LParam) << 16 >> 16
                MouseY = CInt(m.LParam) >> 16

                MouseX -= WinRect.Left
                MouseY -= WinRect.Top

                ' TopMost toggles only when a press started on the button and the release is also
                ' on it.
                If _buttPosition.Contains(New Point(MouseX, MouseY)) _
                    AndAlso _buttState = ButtonState.Pushed Then
                    _buttState = ButtonState.Normal
                    ' ===============================================
                    ' В этом блоке код все нажатий именно по кнопке
                    ' ===============================================

                    TopMost = Not TopMost
                    DrawButton(m.HWnd)

                    Return
                Else
                    MyBase.WndProc(m)
                End If

                Return

            Case 132

                MouseX = CInt(m.LParam) << 16 >> 16
                MouseY = CInt(m.LParam) >> 16

                MouseX -= WinRect.Left
                MouseY -= WinRect.Top

                ' For points over the button the code returns 18 and skips the base procedure;
                ' every other point gets the base answer.
                If _buttPosition.Contains(New Point(MouseX, MouseY)) Then
                    m.Result = New IntPtr(18)
                    Return
                Else
                    MyBase.WndProc(m)
                End If

                Return

            Case Else

                ' Every other message redraws the button before default handling, so DrawButton
                ' runs very often and must stay cheap.
                DrawButton(m.HWnd)
                MyBase.WndProc(m)

        End Select

    End Sub

    ''' <summary>
    ''' Places and paints the caption button. The window DC is released at the end, and On Error
    ''' Resume Next lets a failed step still reach g.Dispose and ReleaseDC.
    ''' </summary>
    Private Sub DrawButton(ByVal hwnd As IntPtr)

        On Error Resume Next

        Dim dc As IntPtr
        Dim Posy As Integer
        Dim Posx As Integer

        Dim CapButtonsCount As Integer = 1

        dc = GetWindowDC(hwnd)

        Dim g As Graphics = Graphics.FromHdc(dc)

        Dim BorderHeight As Integer = Bounds.Height - ClientRectangle.Height
        Dim BorderWidth As Integer = (Bounds.Width - ClientRectangle.Width) \ 2

        Dim wh As New Size(16, 16)

        ' Example: with Bounds 800×600, a client area of 784×562 and caption buttons 36 wide,
        ' BorderWidth is 8 and BorderHeight 38. That gives Posx 800-36-16+8-10 = 746 and Posy
        ' (38-16)/2 = 11.
        Posx = Bounds.Width - CapButtonsCount * SystemInformation.CaptionButtonSize.Width - wh.Width + BorderWidth - 10
        Posy = CInt((BorderHeight - wh.Height) / 2)

        ' Only the location changes here; Load sets the 16×16 size, so hit tests in WndProc follow
        ' the latest draw.
        _buttPosition.Location = New Point(Posx, Posy)

        Dim dwm As Boolean = False

        ' OSVersion such as "6.1.7601" gives a major version of 6, so the composition check runs;
        ' on 5.x, dwm stays False and the image is drawn directly.
        If Int(Split(My.Computer.Info.OSVersion, ".")(0)) > 5 Then
            DwmIsCompositionEnabled(dwm)
        End If

        If dwm Then

            ' The buttons and menu are created once. Later calls only update the image to match
            ' TopMost.
            If IsNothing(HeaderButton) Then
                HeaderButton = New ActiveButton
                HeaderButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
                HeaderButton.FlatAppearance.BorderSize = 0
                HeaderButton.FlatAppearance.MouseDownBackColor = Color.Transparent
                HeaderButton.FlatAppearance.MouseOverBackColor = Color.Transparent

                HeaderButton2 = New ActiveButton
                HeaderButton2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
                HeaderButton2.FlatAppearance.BorderSize = 0
                HeaderButton2.FlatAppearance.MouseDownBackColor = Color.Transparent
                HeaderButton2.FlatAppearance.MouseOverBackColor = Color.Transparent

                MenuButtons = ActiveMenu.GetInstance(Me)
            End If

            If Not IsNothing(MenuButtons) Then

                If TopMost Then
                    HeaderButton.Image = My.Resources.top3
                Else
                    HeaderButton.Image = My.Resources.top
                End If

                ' Items are added and handlers attached only while the menu is empty, so repeated
                ' redraws never add duplicate buttons or handlers.
                If MenuButtons.Items.Count = 0 Then
                    MenuButtons.ToolTip.SetToolTip(HeaderButton, Strings(363))

                    MenuButtons.Items.Add(HeaderButton)
                    MenuButtons.Items.Add(HeaderButton2)

                    AddHandler HeaderButton.Click, AddressOf TopMostButton_Click
                    AddHandler HeaderButton.MouseDown, AddressOf TopMostButton_MouseDown
                    AddHandler HeaderButton.MouseUp, AddressOf TopMostButton_MouseUp

                    ' HeaderButton2 gets no handlers; it is only sized, at 5×17, next to the 17×17
                    ' toggle.
                    HeaderButton2.Size = New Point(5, 17)
                    HeaderButton.Size = New Point(17, 17)
                    HeaderButton.Location = New Point(14, 1)

                End If

            End If

        ElseIf _buttState = ButtonState.Pushed Then
            ' Pushed state uses top4 when TopMost is on and top2 when it is off; the normal state
            ' below uses top3 and top. The ActiveButton mouse handlers use the same pairing.
            If TopMost Then
                g.DrawImage(My.Resources.top4, Posx, Posy, 16, 16)
            Else
                g.DrawImage(My.Resources.top2, Posx, Posy, 16, 16)
            End If
        Else
            If TopMost Then
                g.DrawImage(My.Resources.top3, Posx, Posy, 16, 16)
            Else
                g.DrawImage(My.Resources.top, Posx, Posy, 16, 16)

            End If


        End If

        g.Dispose()

        ReleaseDC(hwnd, dc)

    End Sub

    ''' <summary>
    ''' Rearms the hover tooltip and stops the timer, so each hover shows the tooltip once.
    ''' </summary>
    Private Sub ToolTipTimer_Tick()
        NeedToReShowToolTip = True
        ToolTipTimer.Enabled = False
    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load


        On Error Resume Next

        'Определим стороны прямоугольника на Баре куда будет выводиться тултип при MouseOver и при Nonclick на кнопку
        _buttPosition.Size = New Point(16, 16)


        AddHandler ToolTipTimer.Tick, AddressOf ToolTipTimer_Tick


        ShowRx.Checked = MyParams.ShowActivityRx
        ShowTx.Checked = MyParams.ShowActivityTx
        ' At least one direction stays shown: if both were saved as off, Rx is turned on.
        If (Not ShowRx.Checked) And (Not ShowTx.Checked) Then ShowRx.Checked = True


        ' Saved sizes of 10 or less are ignored. A size within 50 px of the working area in both
        ' directions maximizes the window: 1900×1030 on a 1920×1040 area maximizes, while 1200×800
        ' is applied as is.
        If MyParams.TrafficBillingSizeH > 10 And MyParams.TrafficBillingSizeW > 10 Then
            If Math.Abs(Screen.PrimaryScreen.WorkingArea.Width - MyParams.TrafficBillingSizeW) < 50 _
            And Math.Abs(Screen.PrimaryScreen.WorkingArea.Height - MyParams.TrafficBillingSizeH) < 50 Then
                WindowState = FormWindowState.Maximized
            Else
                Size = New Size(MyParams.TrafficBillingSizeW, MyParams.TrafficBillingSizeH)
            End If
        End If


    End Sub

    ''' <summary>
    ''' Toggle used by the ActiveButton when composition is on; WndProc does the same toggle when
    ''' the image is drawn directly.
    ''' </summary>
    Private Sub TopMostButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        TopMost = Not TopMost
    End Sub

    Private Sub TopMostButton_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        On Error Resume Next

        If TopMost Then
            ' Sender is late-bound, so any control with an Image property gets the pressed image
            ' matching the current TopMost.
            sender.image = My.Resources.top4
        Else
            sender.image = My.Resources.top2
        End If
    End Sub

    Private Sub TopMostButton_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        If TopMost Then
            ' Restores the normal image for whatever TopMost is at that moment.
            HeaderButton.Image = My.Resources.top3
        Else
            HeaderButton.Image = My.Resources.top
        End If

    End Sub

    ''' <summary>
    ''' Client dialog for the fast lists. ToolStripButton11_Click always runs after it closes, and
    ''' once more before that when NeedToUpdate is set.
    ''' </summary>
    Private Sub ToolStripButton8_Click_1(sender As Object, e As System.EventArgs) Handles ToolStripButton8.Click
        On Error Resume Next


        Dim UDDialog As New UsersDragDrop

        UDDialog.BackLink = Me
        UDDialog.AllClients.Checked = AllClients

        UDDialog.ShowDialog()

        If UDDialog.NeedToUpdate Then
            ToolStripButton11_Click(Me, Nothing)
        End If

        UDDialog.Dispose()
        UsersDragDrop = Nothing
        ToolStripButton11_Click(Me, Nothing)
    End Sub
End Class

#If Mikrotik Then
End Namespace
#End If
