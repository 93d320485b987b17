' Adds a toggle button for TopMost to the title bar and date-range presets that reload the message
' list. When desktop composition is on, an ActiveButton is hosted through ActiveMenu. Otherwise
' WndProc handles the non-client messages and DrawButton paints a 16x16 image straight into the
' window DC. WndProc and DrawButton share _buttPosition and _buttState. DrawButton sets the
' button's location and Form1_Load sets its size, so hit-testing only works after both have run.
' Each date preset fills Date1 and Date2, then calls ToolStripButton1_Click to reload.
Imports TheCodeKing.ActiveButtons.Controls
#If Mikrotik Then
Namespace ZentaLia
#End If
Partial Class UsrMessages
    Inherits System.Windows.Forms.Form

#Region "ПЕРЕТАСКИВАНИЕ ФОРМЫ"
    ''' <summary>
    ''' Used by DrawButton to choose between the hosted ActiveButton and painting the button
    ''' directly.
    ''' </summary>
    <Runtime.InteropServices.DllImport("dwmapi.dll", CharSet:=Runtime.InteropServices.CharSet.Auto, SetLastError:=True)> Public Shared Function DwmIsCompositionEnabled(ByRef pfEnabled As Boolean) As Int32
    End Function
    <Runtime.InteropServices.DllImport("dwmapi.dll", EntryPoint:="DwmEnableComposition")>
    Shared Protected Function Win32DwmEnableComposition(ByVal uCompositionAction As UInteger) As UInteger
    End Function
#End Region

#Region "MENU BUTTONS"
    ''' <summary>
    ''' Both are created on the first DrawButton call that finds composition on, and stay Nothing
    ''' otherwise.
    ''' </summary>
    Private MenuButtons As IActiveMenu
    Private HeaderButton As ActiveButton
#End Region

    Private TicketType As String() = {Core.Strings(812), Core.Strings(1057), Core.Strings(1058)}

    Public Sub New()
        SLC.ReadTranslation(Me)
        InitializeComponent()
    End Sub

#Region " TopMost Functions: "

    ''' <summary>
    ''' Pushed from a caption mouse-down inside the button until the mouse-up, or until the mouse
    ''' moves off the button.
    ''' </summary>
    Private _buttState As ButtonState = ButtonState.Normal
    Private _buttPosition As New Rectangle

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        On Error Resume Next
        Dim caption_rect As New Rectangle()
        ' Fills caption_rect with the window's screen rectangle, used to turn LParam screen
        ' coordinates into the window-relative ones that _buttPosition uses.
        GetWindowRect(m.HWnd, caption_rect)
        Select Case m.Msg
            ' WM_NCPAINT and 0x0A: the default frame is painted first, then the button is drawn
            ' over it so the frame does not erase it.
            Case &H85, &HA
                MyBase.WndProc(m)
                DrawButton(m.HWnd)
                m.Result = IntPtr.Zero
            ' WM_NCACTIVATE repaints the caption when activation changes, so the button is drawn
            ' again afterwards.
            Case &H86
                MyBase.WndProc(m)
                DrawButton(m.HWnd)
            Case &HA0
                Dim x, y As Integer
                ' Shifting left then arithmetically right sign-extends the low word. For LParam
                ' &H00C8FFF6 this gives x = -10 and y = 200.
                x = m.LParam.ToInt32 << 16 >> 16
                y = m.LParam.ToInt32 >> 16
                ' A screen x of 1200 with the window's Left at 1000 becomes x = 200.
                x -= caption_rect.Left
                y -= caption_rect.Top
                MyBase.WndProc(m)
                If _buttPosition.Contains(New Point(x, y)) Then
                    ' The flag lets the tooltip be shown once per timer cycle. The timer sets it
                    ' again after 3330 ms, just before the 3333 ms tooltip ends, so continuous
                    ' hovering shows it again about every 3.3 s.
                    If NeedToReShowToolTip Then
                        ToolTip1.Show(Core.Strings(363), ButtonForCaptionTool, New Point(x, 20), 3333)
                        ToolTipTimer.Interval = 3330
                        NeedToReShowToolTip = False
                        ToolTipTimer.Enabled = True
                    End If
                End If
                ' Moving off the button while it is pressed cancels the press, so a mouse-up
                ' elsewhere does not toggle TopMost.
                If Not _buttPosition.Contains(New Point(x, y)) Then
                    If _buttState = ButtonState.Pushed Then
                        _buttState = ButtonState.Normal
                        DrawButton(m.HWnd)
                        Exit Sub
                    End If
                End If

            ' WM_NCLBUTTONDOWN inside the button is not passed to the base class, so Windows does
            ' not start a caption drag.
            Case &HA1
                Dim x, y As Integer

                x = m.LParam.ToInt32 << 16 >> 16
                y = m.LParam.ToInt32 >> 16
                x -= caption_rect.Left
                y -= caption_rect.Top

                If _buttPosition.Contains(New Point(x, y)) Then
                    _buttState = ButtonState.Pushed
                    DrawButton(m.HWnd)
                    Exit Sub

                End If

                MyBase.WndProc(m)

            Case &HA2
                Dim x, y As Integer

                x = m.LParam.ToInt32 << 16 >> 16
                y = m.LParam.ToInt32 >> 16
                x -= caption_rect.Left
                y -= caption_rect.Top

                ' TopMost toggles only when both the press and the release happened inside the
                ' button.
                If _buttPosition.Contains(New Point(x, y)) AndAlso _buttState = ButtonState.Pushed Then
                    _buttState = ButtonState.Normal
                    TopMost = Not TopMost
                    DrawButton(m.HWnd)
                    Exit Sub
                End If

                MyBase.WndProc(m)

            ' For WM_NCHITTEST inside the button, the code returns 18 (HTBORDER) instead of the
            ' caption code. This keeps that spot out of caption drag handling while the non-client
            ' mouse messages above still arrive.
            Case &H84
                Dim x, y As Integer

                x = m.LParam.ToInt32 << 16 >> 16
                y = m.LParam.ToInt32 >> 16
                x -= caption_rect.Left
                y -= caption_rect.Top

                If _buttPosition.Contains(New Point(x, y)) Then
                    m.Result = New IntPtr(18)
                    Exit Sub
                End If

                MyBase.WndProc(m)

            Case Else
                ' Every other message redraws the button before default processing, so this runs
                ' very often.
                DrawButton(m.HWnd)
                MyBase.WndProc(m)
        End Select

    End Sub

    Private Sub DrawButton(ByVal hwnd As IntPtr)
        Dim X, Y As Integer
        Dim hdc As IntPtr
        ' GetWindowDC covers the whole window including the frame, so the coordinates are relative
        ' to the window's top-left corner.
        hdc = GetWindowDC(hwnd)


        Dim btn_wid As Integer = 3
        Using g As Graphics = Graphics.FromHdc(hdc)
            Dim caption_ht As Integer = Me.Bounds.Height - Me.ClientRectangle.Height

            Dim side_margin As Integer = (Me.Bounds.Width - Me.ClientRectangle.Width) \ 2

            Dim img_size As Size = New Point(16, 16)

            ' The button sits left of three caption-button widths. For example, with Bounds.Width
            ' 600, client width 584 (margin 8) and button width 36: X = 600 - 108 - 16 - 8 = 468.
            X = Me.Bounds.Width - btn_wid * SystemInformation.CaptionButtonSize.Width - img_size.Width - side_margin
            ' The height difference also includes the bottom border. The / division is floating,
            ' so 39 gives (39 - 16) / 2 = 11.5, which rounds to 12 when stored.
            Y = (caption_ht - img_size.Height) / 2

            _buttPosition.Location = New Point(X, Y)

            Dim Aero As Boolean = False
            Try
                ' dwmapi only exists from OS major version 6. If the version fails to parse or the
                ' call fails, Aero stays False and the button is painted directly.
                If Int(Split(My.Computer.Info.OSVersion, ".")(0)) > 5 Then DwmIsCompositionEnabled(Aero)
            Catch ex As Exception
            End Try
            If Aero Then
                If IsNothing(HeaderButton) Then
                    HeaderButton = New TheCodeKing.ActiveButtons.Controls.ActiveButton
                    HeaderButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
                    HeaderButton.FlatAppearance.BorderSize = 0
                    HeaderButton.FlatAppearance.MouseDownBackColor = Color.Transparent
                    HeaderButton.FlatAppearance.MouseOverBackColor = Color.Transparent
                    MenuButtons = TheCodeKing.ActiveButtons.Controls.ActiveMenu.GetInstance(Me)
                End If
                If Not IsNothing(MenuButtons) Then
                    If TopMost = True Then
                        HeaderButton.Image = My.Resources.top3
                    Else
                        HeaderButton.Image = My.Resources.top
                    End If

                    ' Items and handlers are added only while the menu is empty, so repeated
                    ' redraws do not attach duplicate handlers.
                    If MenuButtons.Items.Count = 0 Then
                        MenuButtons.ToolTip.SetToolTip(HeaderButton, Core.Strings(363))
                        MenuButtons.Items.Add(HeaderButton)
                        AddHandler HeaderButton.Click, AddressOf TopMostButton_Click
                        AddHandler HeaderButton.MouseDown, AddressOf TopMostButton_MouseDown
                        AddHandler HeaderButton.MouseUp, AddressOf TopMostButton_MouseUp
                        HeaderButton.Size = New Point(17, 17)
                        HeaderButton.Location = New Point(7, 1)
                    End If
                End If
            Else
                ' Four images cover the combinations of pressed or not with TopMost on or off.
                If _buttState = ButtonState.Pushed Then

                    If TopMost = True Then
                        g.DrawImage(My.Resources.top4, X, Y, 16, 16)
                    Else
                        g.DrawImage(My.Resources.top2, X, Y, 16, 16)
                    End If

                Else
                    If TopMost = True Then
                        g.DrawImage(My.Resources.top3, X, Y, 16, 16)
                    Else
                        g.DrawImage(My.Resources.top, X, Y, 16, 16)
                    End If
                End If
            End If
        End Using
        ' The Graphics is disposed by the end of Using before the DC it wraps is released.
        ReleaseDC(hwnd, hdc)
    End Sub
#End Region

#Region "SetTooltip"
    ''' <summary>
    ''' Its Tick handler is attached in Form1_Load.
    ''' </summary>
    Private ToolTipTimer As New Timer
    Private NeedToReShowToolTip As Boolean = True
    Private Sub ToolTipTimer_Tick()
        NeedToReShowToolTip = True
        ToolTipTimer.Enabled = False
    End Sub
#End Region

    Private Sub Form1_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        ' Until this runs the rectangle has zero size, so no point is inside it.
        _buttPosition.Size = New Point(16, 16)
        AddHandler ToolTipTimer.Tick, AddressOf ToolTipTimer_Tick
    End Sub
    Private Sub TopMostButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        TopMost = Not TopMost
    End Sub
    Private Sub TopMostButton_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
        On Error Resume Next
        If TopMost Then
            ' Late-bound property set. Errors, such as a sender without Image, are skipped by On
            ' Error.
            sender.image = My.Resources.top4
        Else
            sender.image = My.Resources.top2
        End If
    End Sub

    Private Sub TopMostButton_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
        If TopMost Then
            HeaderButton.Image = My.Resources.top3
        Else
            HeaderButton.Image = My.Resources.top
        End If
    End Sub

    Private Sub ЗаЧасToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ЗаЧасToolStripMenuItem.Click
        ' Covers the current whole hour: at 14:37 the range is 14:00 to 15:00.
        Date1.Text = Date.Today.AddHours(Now.Hour)
        Date2.Text = Date.Today.AddHours(Now.Hour + 1)
        ToolStripButton1_Click(Me, Nothing)
    End Sub

    Private Sub ЗаСуткиToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ЗаСуткиToolStripMenuItem.Click
        Date1.Text = Date.Today
        Date2.Text = Date.Today.AddDays(1)
        ToolStripButton1_Click(Me, Nothing)
    End Sub

    Private Sub ЗаМесяцToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ЗаМесяцToolStripMenuItem.Click
        ' On the 17th of March, AddDays(-16) gives March 1, and Date2 becomes April 1.
        Date1.Text = (Date.Today.AddDays(-(Date.Today.Day - 1)))
        Date2.Text = (Date.Today.AddDays(-Date.Today.Day + 1).AddMonths(1))
        ToolStripButton1_Click(Me, Nothing)
    End Sub

    Private Sub ЗаГодToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ЗаГодToolStripMenuItem.Click
        ' On March 17: AddMonths(-2) gives January 17, then AddDays(-16) gives January 1. Date2
        ' adds 31 - 17 + 1 = 15 days to reach April 1, then 9 months to reach January 1 of next
        ' year.
        Date1.Text = (Date.Today.AddMonths(-(Date.Today.Month - 1))).AddDays(-(Date.Today.Day - 1))
        Date2.Text = (Date.Today.AddDays(Date.DaysInMonth(Date.Today.Year, Date.Today.Month) - Date.Today.Day + 1).AddMonths(12 - Date.Today.Month))
        ToolStripButton1_Click(Me, Nothing)
    End Sub

    Public Sub ЗаВсёВремяToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ЗаВсёВремяToolStripMenuItem.Click
        ' Runs from January 1, 2010 to January 1 of the year after next.
        Date1.Text = (Date.Today.AddMonths(-(Date.Today.Month - 1))).AddDays(-(Date.Today.Day - 1)).AddYears(2010 - Date.Today.Year)
        Date2.Text = (Date.Today.AddDays(Date.DaysInMonth(Date.Today.Year, Date.Today.Month) - Date.Today.Day + 1).AddMonths(12 - Date.Today.Month)).AddYears(1)
        ToolStripButton1_Click(Me, Nothing)
    End Sub

    Private Sub ЗаПредыдущийГодToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ЗаПредыдущийГодToolStripMenuItem.Click
        ' Covers last year exactly: from last January 1 to this January 1.
        Date1.Text = (Date.Today.AddMonths(-(Date.Today.Month - 1))).AddDays(-(Date.Today.Day - 1)).AddYears(-1)
        Date2.Text = (Date.Today.AddDays(Date.DaysInMonth(Date.Today.Year, Date.Today.Month) - Date.Today.Day + 1).AddMonths(12 - Date.Today.Month)).AddYears(-1)
        ToolStripButton1_Click(Me, Nothing)
    End Sub

    Private Sub Date1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Date1.Click

    End Sub

    Private Sub Date1_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Date1.KeyDown
        ' Enter reloads with the typed range.
        If e.KeyCode = Keys.Enter Then ToolStripButton1_Click(Me, Nothing)
    End Sub

    Private Sub Date1_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles Date1.KeyPress
        CheckMyDate(sender, e)
    End Sub

    Private Sub Date2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Date2.Click

    End Sub

    Private Sub Date2_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Date2.KeyDown
        If e.KeyCode = Keys.Enter Then ToolStripButton1_Click(Me, Nothing)
    End Sub

    Private Sub Date2_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles Date2.KeyPress
        CheckMyDate(sender, e)
    End Sub

    Private Sub Button1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cButton.Click
        Me.Close()
    End Sub

    Private Sub UsrMessages_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        On Error Resume Next
        ' Removes this form from MainFRM.TicketsWindows. Any error, such as the form not being in
        ' the list, is ignored.
        MainFRM.TicketsWindows.Remove(Me)
        GC.Collect(GC.MaxGeneration)
    End Sub

    ''' <summary>
    ''' Opens AddSMS filled in with the phone number of the master named in the first selected row.
    ''' It does nothing if no row is selected or the master or phone cannot be found.
    ''' </summary>
    Private Sub SMSМастеруToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles SMSМастеруToolStripMenuItem.Click
        On Error Resume Next
        If MsgsList.SelectedIndices.Count = 0 Then Exit Sub

        Dim NextCli As ListViewItem
        Dim MasterIndex As Integer


        Dim AddSmsFRM As New AddSMS
        Dim FoundMessageToSend As Boolean = False
        Dim MessageToSendIsMany As Boolean = False
        AddSmsFRM.IWillSend = True
        AddSmsFRM.Text = Core.Strings(979)
        Dim ltm As Date = Now
        ' Steps forward hour by hour, up to 24 times, to the first time IsSMStime accepts. If none
        ' is found, ltm ends 24 hours ahead.
        For i As Integer = 0 To 23
            If Not IsSMStime(ltm) Then
                ltm = ltm.AddHours(1)
            Else
                Exit For
            End If
        Next

        ' When sending is not allowed now, the found time is cut back to the start of its hour:
        ' 22:40 moved to 08:40 becomes 08:00.
        If Not IsSMStime(Now) Then ltm = ltm.AddMinutes(-ltm.Minute)
        AddSmsFRM.SetTime(ltm)


        NextCli = MsgsList.Items.Item(MsgsList.SelectedIndices(0))
        ' The master is found by the text of the fifth column. A negative index means no match,
        ' and the dialog is thrown away.
        MasterIndex = FindMasterIndex(NextCli.SubItems(4).Text)

        If MasterIndex < 0 Then
            AddSmsFRM.Dispose()
            Exit Sub
        End If

        ' A phone number shorter than 3 characters is treated as missing.
        If MyParams.TicketsMasters(MasterIndex).Tel.Length < 3 Then AddSmsFRM.Dispose() : Exit Sub

        AddSmsFRM.ClientsBOX.Text = MyParams.TicketsMasters(MasterIndex).Tel
        AddSmsFRM.ManyUsersPanel.Visible = True
        AddSmsFRM.Label5.Text = Core.Strings(519) & ": " & MyParams.TicketsMasters(MasterIndex).FIO
        AddSmsFRM.ShowDialog()

        ' Because of On Error Resume Next, the last error raised anywhere in the method is logged
        ' once here.
        If Err.Description.Length > 0 Then ErrorToLog(Err.GetException, "", False, False)
        AddSmsFRM.Dispose()
    End Sub



End Class
#If Mikrotik Then
End Namespace
#End If
