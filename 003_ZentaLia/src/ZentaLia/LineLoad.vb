' Shows incoming and outgoing traffic speed as two ZedGraph curves. The data comes either live
' from the shared SpeedIn/SpeedOut values or from the trafstat table, for one hour (a point per
' minute) or one day (a point per hour) of a chosen date. The trackbar, the calendar and the mode
' buttons go through Mzoom_ValueChanged, which only updates titles and stamps LastChangeSpdTime;
' Timer1_Tick then calls ReDrawValues once the slider has rested for over a second. NowCreateGraph
' and BreakCreationGraph let a new choice stop a build that is still running. A caption button
' toggles TopMost: with desktop composition it is an ActiveButton added to the caption, otherwise
' WndProc paints it into the frame and tracks non-client mouse messages.
Imports ZedGraph
Imports TheCodeKing.ActiveButtons.Controls

Namespace ZentaLia
Friend Class LineLoad
    ''' <summary>
    ''' Hour last shown in hour mode; -1 means none yet, so entering hour mode starts at the current
    ''' hour.
    ''' </summary>
    Private PrevHour As Integer = -1
    ''' <summary>
    ''' Day picked when day mode was last entered; Nothing means none yet, so Mday_CheckedChanged
    ''' falls back to today's day number.
    ''' </summary>
    Private PrevDay As Date = Nothing
    ''' <summary>
    ''' Base date for both history modes, starting at today's midnight; hour mode adds Mzoom hours
    ''' to it and day mode replaces its day of month with Mzoom.
    ''' </summary>
    Private MyData As Date = Today
    ''' <summary>
    ''' Debounce stamp read by Timer1_Tick. Date.MaxValue (nothing pending) and Date.MinValue
    ''' (already redrawn) both fail its checks, so only a real timestamp set by Mzoom_ValueChanged
    ''' can start a redraw.
    ''' </summary>
    Private LastChangeSpdTime As Date = Date.MaxValue
    ''' <summary>
    ''' True while ReDrawValues builds curves; a slider change during that time sets
    ''' BreakCreationGraph, which the row loops check and clear to stop early.
    ''' </summary>
    Private NowCreateGraph As Boolean = False
    Private BreakCreationGraph As Boolean = False
    Private CancelDrawGraph As Boolean = False
    Private NoRedraw As Boolean = False
    ''' <summary>
    ''' Set by Button1 instead of closing while the progress panel is visible.
    ''' </summary>
    Public NowClosing As Boolean
    ''' <summary>
    ''' Ids picked in the device menu; ReDrawValues turns them into a user_name filter, and an empty
    ''' list selects rows with user_name below 1.
    ''' </summary>
    Public SelectedMikroTik As List(Of Long) = New List(Of Long)
    ''' <summary>
    ''' Pushed from a non-client button-down on the painted button until the button-up or until the
    ''' mouse leaves it; picks which image DrawButton paints.
    ''' </summary>
    Private _buttState As ButtonState = ButtonState.Normal
    ''' <summary>
    ''' Button rectangle in window coordinates (origin at the window's top-left, as for
    ''' GetWindowDC); size set on Load, location recomputed by every DrawButton.
    ''' </summary>
    Private _buttPosition As Rectangle = New Rectangle
    ''' <summary>
    ''' Together with NeedToReShowToolTip, keeps the caption tooltip from being shown again on every
    ''' mouse move: once shown, it is re-armed only when this timer ticks about 3.3 seconds later.
    ''' </summary>
    Private ToolTipTimer As New Timer
    Private NeedToReShowToolTip As Boolean = True

    ''' <summary>
    ''' Used only when desktop composition is on; created once by DrawButton. HeaderButton2 is a
    ''' narrow spacer added before the TopMost button.
    ''' </summary>
    Private MenuButtons As IActiveMenu
    Private HeaderButton As ActiveButton
    Private HeaderButton2 As ActiveButton

    ''' <summary>
    ''' X position for the next live point of each curve; grows by one per tick up to 60, then stays
    ''' there while older points slide left.
    ''' </summary>
    Private DivX1 As Long = 0
    Private DivX2 As Long = 0

    ''' <summary>
    ''' Opened on demand by ReDrawValues, reused across redraws and closed in FormClosing.
    ''' </summary>
    Private SQLobj As SQL

    ''' <summary>
    ''' Tells DrawButton whether desktop composition is on, which selects ActiveMenu buttons over
    ''' painting into the frame.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("dwmapi.dll", EntryPoint:="DwmIsCompositionEnabled", CharSet:=System.Runtime.InteropServices.CharSet.Auto, SetLastError:=True)> _
    Public Shared Function DwmIsCompositionEnabled(ByRef pfEnabled As Boolean) As Integer
    End Function

    <System.Runtime.InteropServices.DllImport("dwmapi.dll", EntryPoint:="DwmEnableComposition")> _
    Protected Shared Function Win32DwmEnableComposition(ByVal uCompositionAction As UInteger) As UInteger
    End Function

    ''' <summary>
    ''' Handles the non-client messages the painted caption button needs. Mouse messages carry
    ''' screen coordinates, so the window rectangle is read first to convert them to the coordinates
    ''' of _buttPosition. Errors in any step are skipped so message handling carries on.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        On Error Resume Next

        Dim rc = New Rectangle
        GetWindowRect(m.HWnd, rc)

        Dim x As Integer
        Dim y As Integer
        Select Case m.Msg
            ' WM_NCPAINT and WM_ENABLE: the base class draws the frame first, then the button is
            ' painted over it.
            Case &H85, &HA
                MyBase.WndProc(m)
                Call DrawButton(m.HWnd)
                ' A zero result reports the message as handled after the base processing.
                m.Result = IntPtr.Zero
            Case &H86
                MyBase.WndProc(m)
                Call DrawButton(m.HWnd)
            Case &HA0
                ' Операции при наведении мышки
                x = CInt(m.LParam) << 16 >> 16
                y = CInt(m.LParam) >> 16
                ' With the window's left edge at 300 and a mouse x of 760, x becomes 460, which is
                ' then compared with _buttPosition.
                x -= rc.Left
                y -= rc.Top

                MyBase.WndProc(m)
                ' Operations Mouse over
                If _buttPosition.Contains(New Point(x, y)) Then
                    If NeedToReShowToolTip Then
                        ' Shown for 3333 ms while the timer fires at 3330 ms, so the flag re-arms
                        ' just as the tooltip disappears.
                        ToolTip2.Show(Strings(363), ButtonForCaptionTool, New Point(x, 20), 3333)
                        ToolTipTimer.Interval = 3330
                        NeedToReShowToolTip = False
                        ToolTipTimer.Enabled = True
                    End If
                End If
                ' Leaving the button while it is held down returns it to the normal image, so a
                ' later release elsewhere does not toggle TopMost.
                If Not _buttPosition.Contains(New Point(x, y)) Then
                    ' Mouse not here
                    If _buttState = ButtonState.Pushed Then
                        ' Windows down. user over, then mouse down, then move from... 
                        ' from caption. Restore button
                        _buttState = ButtonState.Normal
                        Call DrawButton(m.HWnd)
                    End If
                End If
            ' WM_NCLBUTTONDOWN: on the button the message is swallowed (no base call), so the
            ' caption does not start a drag, and the button is shown pressed.
            Case &HA1
                x = CInt(m.LParam) << 16 >> 16
                y = CInt(m.LParam) >> 16
                x -= rc.Left
                y -= rc.Top
                ' Mouse down from Caption
                If _buttPosition.Contains(New Point(x, y)) Then
                    ' Mouse over the button
                    _buttState = ButtonState.Pushed
                    Call DrawButton(m.HWnd)
                Else
                    'Default processing
                    MyBase.WndProc(m)
                End If
            ' WM_NCLBUTTONUP: TopMost flips only when both the press and the release happened on
            ' the button.
            Case &HA2
                ' Mouse unclick
                x = CInt(m.LParam) << 16 >> 16
                y = CInt(m.LParam) >> 16
                x -= rc.Left
                y -= rc.Top

                If _buttPosition.Contains(New Point(x, y)) AndAlso _buttState = ButtonState.Pushed Then
                    ' Mouse unclick from button and before this mouse pressed in button - toggle TopMost
                    _buttState = ButtonState.Normal
                    Me.TopMost = Not Me.TopMost
                    Call DrawButton(m.HWnd)
                Else
                    ' Default processing
                    MyBase.WndProc(m)
                End If
            ' WM_NCHITTEST: points on the button return 18 (HTBORDER) instead of the default
            ' caption hit, so the point is not treated as caption while non-client button messages
            ' still arrive.
            Case &H84
                x = CInt(m.LParam) << 16 >> 16
                y = CInt(m.LParam) >> 16
                x -= rc.Left
                y -= rc.Top
                If _buttPosition.Contains(New Point(x, y)) Then
                    m.Result = New IntPtr(18)
                Else
                    ' Default processing
                    MyBase.WndProc(m)
                End If
            ' Every other message repaints the button before default processing, keeping it
            ' visible over frame redraws the cases above do not cover.
            Case Else
                Call DrawButton(m.HWnd)
                MyBase.WndProc(m)

        End Select
    End Sub

    ''' <summary>
    ''' Places the button from the difference between window and client sizes, then either sets up
    ''' the ActiveMenu buttons (composition on) or paints one of four images straight into the
    ''' window DC.
    ''' </summary>
    Private Sub DrawButton(ByVal hwnd As IntPtr)

        ' The window DC covers the whole window, frame included, which is why the button can be
        ' drawn in the caption.
        Dim dc As IntPtr = GetWindowDC(hwnd)
        ' Number of system caption button widths reserved to the right of the custom button.
        Dim cntButtons As Integer = 1

        Using g As Graphics = Graphics.FromHdc(dc)

            ' Draw Custom Caption Buttons
            Dim titleHeight As Integer = Me.Bounds.Height - Me.ClientRectangle.Height
            ' Width of one side border.
            Dim diffWidth As Integer = (Me.Bounds.Width - Me.ClientRectangle.Width) \ 2
            Dim buttSize As Size = New Size(16, 16)
            ' Example: window width 500, client width 484 (diffWidth 8), caption button width 25
            ' gives 500 - 25 - 16 + 8 - 10 = 457.
            Dim buttX As Integer = Me.Bounds.Width - cntButtons * SystemInformation.CaptionButtonSize.Width - buttSize.Width + diffWidth - 10
            ' "/" divides as floating point and the result is rounded on assignment: a titleHeight
            ' of 39 gives 11.5, stored as 12.
            Dim buttY As Integer = (titleHeight - buttSize.Height) / 2

            _buttPosition.Location = New Point(buttX, buttY)

            Dim dwmOK = False
            Try
                ' Only queried when the major OS version is above 5; a parse or call error leaves
                ' dwmOK False, which falls back to painting.
                If Int(Split(My.Computer.Info.OSVersion, ".")(0)) > 5 Then
                    DwmIsCompositionEnabled(dwmOK)
                End If
            Catch ex As Exception
            End Try

            If dwmOK Then
                ' Desktop composition is enabled, then Use ActiveMenu
                If IsNothing(HeaderButton) Then
                    HeaderButton = New ActiveButton
                    HeaderButton.FlatStyle = Windows.Forms.FlatStyle.Flat
                    HeaderButton.FlatAppearance.BorderSize = 0
                    HeaderButton.FlatAppearance.MouseDownBackColor = Color.Transparent
                    HeaderButton.FlatAppearance.MouseOverBackColor = Color.Transparent

                    HeaderButton2 = New ActiveButton
                    HeaderButton2.FlatStyle = Windows.Forms.FlatStyle.Flat
                    HeaderButton2.FlatAppearance.BorderSize = 0
                    HeaderButton2.FlatAppearance.MouseDownBackColor = Color.Transparent
                    HeaderButton2.FlatAppearance.MouseOverBackColor = Color.Transparent

                    MenuButtons = ActiveMenu.GetInstance(Me)
                End If

                If Not IsNothing(MenuButtons) Then

                    ' Image is set on every call so it follows TopMost however it was changed.
                    If Me.TopMost Then
                        HeaderButton.Image = My.Resources.top3
                    Else
                        HeaderButton.Image = My.Resources.top
                    End If

                    ' Because DrawButton runs on nearly every message, the empty Items check makes
                    ' the buttons, tooltip and handlers get added only once.
                    If MenuButtons.Items.Count = 0 Then

                        With MenuButtons.ToolTip
                            .SetToolTip(HeaderButton, Strings(363))
                        End With

                        With MenuButtons.Items
                            .Add(HeaderButton2)
                            .Add(HeaderButton)
                        End With

                        AddHandler HeaderButton.Click, AddressOf TopMostButton_Click
                        AddHandler HeaderButton.MouseDown, AddressOf TopMostButton_MouseDown
                        AddHandler HeaderButton.MouseUp, AddressOf TopMostButton_MouseUp

                        ' 5-pixel spacer in front of the 17x17 TopMost button.
                        HeaderButton2.Size = New Point(5, 17)
                        HeaderButton.Size = New Point(17, 17)
                        HeaderButton.Location = New Point(14, 1)
                    End If

                End If
            Else
                ' Four images: pressed or normal, each with a TopMost-on and a TopMost-off
                ' variant.
                If _buttState = ButtonState.Pushed Then
                    If Me.TopMost Then
                        g.DrawImage(My.Resources.top4, buttX, buttY, 16, 16)
                    Else
                        g.DrawImage(My.Resources.top2, buttX, buttY, 16, 16)
                    End If

                Else
                    If Me.TopMost Then
                        g.DrawImage(My.Resources.top3, buttX, buttY, 16, 16)
                    Else
                        g.DrawImage(My.Resources.top, buttX, buttY, 16, 16)
                    End If

                End If
            End If
        End Using
        ' The Using block has already disposed the Graphics, so the DC is released only after
        ' drawing on it has finished.
        ReleaseDC(hwnd, dc)
    End Sub

    ''' <summary>
    ''' One-shot: re-arms the tooltip and stops the timer.
    ''' </summary>
    Private Sub ToolTipTimer_Tick()
        NeedToReShowToolTip = True
        ToolTipTimer.Enabled = False
    End Sub
    ''' <summary>
    ''' The form is disabled whenever it is activated while the global Locked is set.
    ''' </summary>
    Private Sub LineLoad_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        Me.Enabled = Not Locked
    End Sub

    Private Sub LineLoad_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        On Error Resume Next
        ' Clears MainFRM.LineLoadVisible when the form closes; errors are ignored.
        MainFRM.LineLoadVisible = False
    End Sub

    ''' <summary>
    ''' One of two Load handlers; sets the 16x16 button size used by hit testing and hooks the
    ''' tooltip timer.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        _buttPosition.Size = New Point(16, 16)
        AddHandler ToolTipTimer.Tick, AddressOf ToolTipTimer_Tick
    End Sub

    Private Sub TopMostButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Toggles TopMost; the image follows in TopMostButton_MouseUp and DrawButton.
        Me.TopMost = Not Me.TopMost
    End Sub

    Private Sub TopMostButton_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Late-bound access to the sender's image shows the pressed variant; errors are skipped.
        On Error Resume Next ' to XP operation system error
        If Me.TopMost Then
            sender.image = My.Resources.top4
        Else
            sender.image = My.Resources.top2
        End If
    End Sub
    ''' <summary>
    ''' Restores the normal image for the current TopMost state.
    ''' </summary>
    Private Sub TopMostButton_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If Me.TopMost Then
            HeaderButton.Image = My.Resources.top3
        Else
            HeaderButton.Image = My.Resources.top
        End If
    End Sub
    ''' <summary>
    ''' Pane of zg1. CurveList(0) is incoming (red) and CurveList(1) outgoing (blue); every other
    ''' method relies on these indices.
    ''' </summary>
    Dim myPane As GraphPane

    Private Sub LineLoad_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error Resume Next

        myPane = zg1.GraphPane
        ' Set the titles
        myPane.XAxis.Title.Text = Strings(410)
        myPane.YAxis.Title.Text = Strings(411)
        ' X values are minute or hour indexes or sliding positions, so the axis is hidden.
        myPane.XAxis.IsVisible = False

        Dim list1 As PointPairList = New PointPairList
        Dim list2 As PointPairList = New PointPairList

        ' Added order sets the curve indices: the first curve takes SpeedIn or column 1, the
        ' second SpeedOut or column 2.
        Dim lineItem2 As LineItem = myPane.AddCurve(Strings(412), list1, Color.Red, SymbolType.None)
        Dim lineItem3 As LineItem = myPane.AddCurve(Strings(413), list2, Color.Blue, SymbolType.None)

        ' Fill the axis background with a gradient
        myPane.Chart.Fill = New Fill(Color.White, Color.LightGoldenrodYellow, 45.0F)

        ' Fill the pane background with a gradient
        myPane.Fill = New Fill(Color.White, Color.FromArgb(220, 220, 255), 45.0F)

        ' Recalculate the axis ranges
        zg1.AxisChange()

    End Sub

    Private Sub LineLoad_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        On Error Resume Next
        ' Keeps LoadPanel centred in ProgressBox and ChoisePanel centred horizontally in
        ' ChoiseBox.
        LoadPanel.Location = New Point((ProgressBox.Width - LoadPanel.Width) \ 2, (ProgressBox.Height - LoadPanel.Height) \ 2)


        ChoisePanel.Left = (ChoiseBox.Width - ChoisePanel.Width) \ 2

    End Sub

    ''' <summary>
    ''' In live mode, appends one point per curve per tick; otherwise runs the debounced redraw
    ''' after slider changes.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        If Mnow.Checked Then

            ' Trimming happens before the append and only above 60 points, so each curve holds at
            ' most 61.
            If myPane.CurveList(0).Points.Count > 60 Then
                myPane.CurveList(0).RemovePoint(0)
            End If
            ' Every point moves left by one. Tick 1 puts a point at 0; tick 2 moves it to -1 and
            ' adds one at 1. Once DivX1 reaches 60, new points land at 60 and the window settles
            ' on 0..60.
            For i As Integer = 0 To myPane.CurveList(0).Points.Count - 1
                myPane.CurveList(0).Points(i).X -= 1
            Next

            ' SpeedIn is divided by 1024 before plotting.
            myPane.CurveList(0).AddPoint(DivX1, SpeedIn / 1024)
            If DivX1 < 60 Then
                DivX1 += 1
            End If

            If myPane.CurveList(1).Points.Count > 60 Then
                myPane.CurveList(1).RemovePoint(0)
            End If
            For i As Integer = 0 To myPane.CurveList(1).Points.Count - 1
                myPane.CurveList(1).Points(i).X -= 1
            Next
            myPane.CurveList(1).AddPoint(DivX2, SpeedOut / 1024)
            If DivX2 < 60 Then
                DivX2 += 1
            End If

            zg1.AxisChange()
            zg1.Refresh()
        Else
            ' Moving the slider at t stamps t, and the first tick after t plus one second redraws
            ' and sets MinValue. MaxValue gives a negative span (passes the first test, fails the
            ' second); MinValue gives about 700,000 days and fails the first test.
            If (Now - LastChangeSpdTime).TotalDays < 3333 Then
                If (Now - LastChangeSpdTime).TotalSeconds > 1 Then
                    LastChangeSpdTime = Date.MinValue
                    ReDrawValues()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs no query: updates the tooltip and title, stamps LastChangeSpdTime for Timer1_Tick and
    ''' stops a running build. Other handlers also call it with a Nothing argument.
    ''' </summary>
    Private Sub Mzoom_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles Mzoom.ValueChanged
        On Error Resume Next


        LastChangeSpdTime = Now


        ' Nothing is updated before the form is visible; LineLoad_Shown calls this again once it
        ' is.
        If Not Me.Visible Then
            Exit Sub
        End If


        If Mhour.Checked Then
            'coord in hour
            ProgressBox.Visible = True
            ' DoEvents lets the progress panel paint now; ReDrawValues hides it when the redraw
            ' ends.
            Application.DoEvents()
            Dim xt As String = ""
            ' Example: MyData at midnight and a value of 14 give 14:00 of that date.
            xt = CDate((MyData.AddHours(Mzoom.Value))).ToString
            ' Remembered so that re-entering hour mode returns to this hour.
            PrevHour = Mzoom.Value
            ToolTip1.SetToolTip(Mzoom, xt)
            ToolTip1.IsBalloon = False
            ToolTip1.Show(xt, Mzoom, New Point(Mzoom.Width \ 4, 20), 1500)
            myPane.Title.Text = Strings(414) & " - " & CDate(MyData.AddHours(Mzoom.Value)).ToString
            zg1.Refresh()
        End If

        If Mday.Checked Then
            'coord in day
            ProgressBox.Visible = True
            Application.DoEvents()
            Dim xt As String = ""
            ' Example: MyData on the 15th and a value of 3 give AddDays(-15 + 3), the 3rd of the
            ' same month.
            xt = CDate(MyData.AddDays(-MyData.Day + Mzoom.Value)).ToString
            ToolTip1.SetToolTip(Mzoom, xt)
            ToolTip1.IsBalloon = False
            ToolTip1.Show(xt, Mzoom, New Point(Mzoom.Width \ 4, 20), 1500)
            ' Only the text before the first space of the date string goes into the title.
            myPane.Title.Text = Strings(415) & " - " & Split(xt.ToString, " ")(0)
            zg1.Refresh()
        End If
        If Mnow.Checked Then
            'only last on grid
            myPane.Title.Text = Strings(416)
            zg1.Refresh()
        End If

        ' A build in progress is stopped; the debounced redraw then rebuilds for the new value.
        If NowCreateGraph Then
            BreakCreationGraph = True
        End If
    End Sub

    ''' <summary>
    ''' Day mode: the slider range is the day count of the current month, taken from Now rather than
    ''' MyData.
    ''' </summary>
    Private Sub Mday_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Mday.CheckedChanged
        If Mday.Checked Then
            NoRedraw = True
            Mzoom.Minimum = 1
            Mzoom.Maximum = DateTime.DaysInMonth(Now.Year, Now.Month)
            ' If the value does not change, ValueChanged does not fire and no debounced redraw is
            ' armed, so ReDrawValues is called directly below.
            Dim z As Integer = Mzoom.Value
            Mzoom.Value = If(PrevDay <> Nothing, PrevDay.Day, Now.Day)
            Dim xt As String = ""
            xt = CDate(MyData.AddDays(-MyData.Day + Mzoom.Value)).ToString
            ' The date string is converted back to a Date when stored.
            PrevDay = xt
            ToolTip1.SetToolTip(Mzoom, xt)
            ToolTip1.IsBalloon = False
            ToolTip1.Show(xt, Mzoom, New Point(Mzoom.Width \ 4, 20), 1500)
            ' History modes read saved speeds, so with SaveSpeeds off the user is told and the
            ' settings window opens on a specific tab path.
            If Not MyParams.SaveSpeeds Then
                MsgBox(Strings(417), vbInformation)
                Dim qq As New MyConfig()
                qq.Show()
                qq.TabControl1.SelectTab(1)
                qq.TabControl3.SelectTab(4)
                qq.TabControl4.SelectTab(2)
            End If
            If z = Mzoom.Value Then
                ReDrawValues()
            End If
            NoRedraw = False
        End If
    End Sub

    ''' <summary>
    ''' Hour mode: the same restore-or-now logic as day mode, with range 0..23.
    ''' </summary>
    Private Sub Mhour_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Mhour.CheckedChanged
        On Error Resume Next
        If Mhour.Checked Then
            NoRedraw = True
            Mzoom.Minimum = 0
            ' Same unchanged-value check as day mode; here the direct redraw happens only when
            ' SaveSpeeds is on.
            Dim z As Integer = Mzoom.Value
            Mzoom.Value = If(PrevHour <> -1, PrevHour, Now.Hour)
            ' Set after the value, so a day above 23 is not clamped into PrevHour.
            Mzoom.Maximum = 23
            If Not MyParams.SaveSpeeds Then
                MsgBox(Strings(417), vbInformation)
                Dim qq As New MyConfig()
                qq.Show()
                qq.TabControl1.SelectTab(1)
                qq.TabControl3.SelectTab(4)
                qq.TabControl4.SelectTab(2)
            Else
                If z = Mzoom.Value Then
                    ReDrawValues()
                End If
                NoRedraw = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens the connection if needed, builds the device filter, queries one hour or one day,
    ''' reduces the rows to one speed per minute or hour and refills both curves. Every path past
    ''' the connection check ends at label 777, which restores the UI.
    ''' </summary>
    Public Sub ReDrawValues()
        On Error Resume Next


        ' A connection is made when none exists or the old one is closed; on failure a message is
        ' shown and the graph is left untouched.
        If IsNothing(SQLobj) OrElse Not SQLobj.isConnected Then

            Me.Cursor = Cursors.WaitCursor
            SQLobj = GetNewSQLConnection(False, Label1)
            If Not SQLobj.isConnected Then
                Me.Cursor = Cursors.Default
                MsgBox(Strings(770), vbExclamation)
                Exit Sub
            End If
        End If
        ' Without saved speeds there is nothing to query, so only the cleanup runs.
        If Not MyParams.SaveSpeeds Then
            GoTo 777
        End If

        Me.Cursor = Cursors.WaitCursor

        ProgressBox.BringToFront()
        ' ChoiseBox stays disabled until cleanup so the mode cannot be changed mid-build.
        ChoiseBox.Enabled = False
        Application.DoEvents()
        NowCreateGraph = True

        Dim PrevTime As Date
        Dim PrevTime2 As Date
        ' -1 means no previous row yet, so the first used row only sets the baseline.
        Dim PrevIn As Single = -1
        Dim PrevOut As Single = -1
        Dim SpeedInNow As Single = 0
        Dim SpeedOutNow As Single = 0
        ' rows45 marks slots (minutes or hours) already filled; rowsY1 and rowsY2 hold per-slot
        ' speeds and stay 0 where no row exists. Day mode uses only the first 24 entries.
        Dim rows45(59) As Boolean
        Dim rowsY1(59) As Single
        Dim rowsY2(59) As Single
        Dim SS As New Text.StringBuilder
        If SelectedMikroTik.Count = 0 Then
            SS.Append("(user_name < 1)")
        Else
            For i As Integer = SelectedMikroTik.Count - 1 To 0 Step -1
                ' Ids are negated and joined with "or" in reverse order: {5, 7} gives "(user_name
                ' = -7) or (user_name = -5) ".
                SS.Append("(user_name = " & -SelectedMikroTik(i) & ") " & If(i > 0, "or ", ""))

            Next

        End If

        If Mhour.Checked Then
            Mzoom.Maximum = 23
            Mzoom.Minimum = 0
            ProgressBox.Visible = True
            Application.DoEvents()
            myPane.CurveList(0).Clear()
            myPane.CurveList(1).Clear()

            ' One-hour range starting at MyData plus the slider hour; BETWEEN includes both ends.
            Dim TimeFrom As Date = MyData.AddHours(Mzoom.Value)
            ' Literal is year-month-day then hh:mm:ss, with month and day not zero-padded.
            Dim QQl As String = " '" & TimeFrom.Year & "-" & TimeFrom.Month & _
                "-" & TimeFrom.Day & " " & TimeFrom.TimeOfDay.ToString & "' "
            Dim TimeTo As Date = MyData.AddHours(Mzoom.Value).AddHours(1)
            Dim QQm As String = " '" & TimeTo.Year & "-" & TimeTo.Month & _
                "-" & TimeTo.Day & " " & TimeTo.TimeOfDay.ToString & "' "

            Dim q As String = "SELECT * FROM trafstat WHERE (traftime BETWEEN " & _
            QQl & " and " & QQm & ") and (" & SS.ToString & ");"



            ' Runs the query in the background and waits. Column 1 holds bytes in, 2 bytes out, 3
            ' the time. Nothing skips to cleanup.
            Dim temp = WaitBGsql(New SQL_BG(SQLobj, q), True, Me, Label1)
            If IsNothing(temp) Then
                GoTo 777
            End If

            For j As Integer = 0 To temp.Count - 1
                ' A break request jumps past point filling and leaves the already cleared curves
                ' empty.
                If BreakCreationGraph Then
                    BreakCreationGraph = False
                    GoTo 666
                End If
                ' Only the first row seen in each minute is used; later rows in the same minute
                ' are ignored.
                Dim xx As Date = temp.Item(j)(3)
                Dim yy As Integer = xx.Minute
                If Not rows45(yy) Then
                    rows45(yy) = True
                    ' The decimal separator is swapped before CSng so the stored text parses in
                    ' the current locale.
                    Dim BytesIn As Single = CSng(temp.Item(j)(1).ToString.Replace(BadDecimalSeparator, GoodDecimalSeparator))
                    Dim BytesOut As Single = CSng(temp.Item(j)(2).ToString.Replace(BadDecimalSeparator, GoodDecimalSeparator))
                    If PrevIn >= 0 Then
                        ' Speed is bits per second since the previous used row: 600,000 bytes more
                        ' after 60 s gives 600,000 * 8 / 60 = 80,000. Gaps of 120 s or more count
                        ' as 60 s, so rows at 10:00 and 10:05 divide by 60, not 300.
                        Dim timeDif As Long = (xx - PrevTime).TotalSeconds
                        If timeDif >= 120 Then timeDif = 60
                        SpeedInNow = ((BytesIn - PrevIn) * 8 / timeDif)
                        ' A falling counter gives a negative delta, which is shown as 0.
                        If SpeedInNow < 0 Then SpeedInNow = 0
                        rowsY1(yy) = SpeedInNow
                        PrevIn = BytesIn
                        PrevTime = temp.Item(j)(3)
                    Else
                        ' The first row sets the baseline, and its slot shows 0.
                        PrevIn = BytesIn
                        PrevTime = temp.Item(j)(3)
                        rowsY1(yy) = 0
                    End If
                    If PrevOut >= 0 Then
                        Dim timeDif As Long = (xx - PrevTime2).TotalSeconds
                        If timeDif >= 120 Then timeDif = 60
                        SpeedOutNow = ((BytesOut - PrevOut) * 8 / timeDif)
                        If SpeedOutNow < 0 Then SpeedOutNow = 0
                        rowsY2(yy) = SpeedOutNow
                        PrevOut = BytesOut
                        PrevTime2 = temp.Item(j)(3)
                    Else
                        PrevOut = BytesOut
                        PrevTime2 = temp.Item(j)(3)
                        rowsY2(yy) = 0
                    End If

                End If
            Next
            ' All 60 minutes get a point, zero where no row was used.
            For i As Integer = 0 To 59
                myPane.CurveList(0).AddPoint(i, rowsY1(i))
                myPane.CurveList(1).AddPoint(i, rowsY2(i))
            Next
            If CancelDrawGraph Then CancelDrawGraph = False
666:
            zg1.AxisChange()
            zg1.Refresh()

        End If

        ' Day mode: the same reduction per hour over the day from midnight to the next midnight.
        If Mday.Checked Then
            Mzoom.Maximum = 31
            Mzoom.Minimum = 1
            ProgressBox.Visible = True
            Application.DoEvents()
            ' DayFrom is midnight of day Mzoom.Value in MyData's month.
            Dim DayFrom As Date = MyData.AddDays(-MyData.Day + Mzoom.Value)
            Dim DayTo As Date = DayFrom.AddDays(1)
            Dim QQl As String = " '" & DayFrom.Year & "-" & DayFrom.Month & _
                "-" & DayFrom.Day & " " & DayFrom.TimeOfDay.ToString & "' "

            Dim QQm As String = " '" & DayTo.Year & "-" & DayTo.Month & _
                "-" & DayTo.Day & " " & DayTo.TimeOfDay.ToString & "' "

            Dim q As String = "SELECT * FROM trafstat WHERE (traftime BETWEEN " & _
            QQl & " and " & QQm & ") and (" & SS.ToString & ");"

            myPane.CurveList(0).Clear()
            myPane.CurveList(1).Clear()
            Dim temp = WaitBGsql(New SQL_BG(SQLobj, q), True, Me, Label1)
            If IsNothing(temp) Then
                GoTo 777
            End If
            ' Unlike hour mode, the time gap is not capped here.
            For j As Integer = 0 To temp.Count - 1
                If BreakCreationGraph Then
                    BreakCreationGraph = False
                    GoTo 667
                End If
                Dim xx As Date = temp.Item(j)(3)
                Dim yy As Integer = xx.Hour
                If Not rows45(yy) Then
                    rows45(yy) = True
                    Dim BytesIn As Single = CSng(temp.Item(j)(1).ToString.Replace(BadDecimalSeparator, GoodDecimalSeparator))
                    Dim BytesOut As Single = CSng(temp.Item(j)(2).ToString.Replace(BadDecimalSeparator, GoodDecimalSeparator))
                    If PrevIn >= 0 Then
                        ' Rows used at 10:00 and 13:00 give 10,800 s, so hour 13 shows the
                        ' three-hour average and hours 11 and 12 stay 0.
                        Dim timeDif As Long = (xx - PrevTime).TotalSeconds
                        SpeedInNow = ((BytesIn - PrevIn) * 8 / timeDif)
                        If SpeedInNow < 0 Then SpeedInNow = 0
                        rowsY1(yy) = SpeedInNow
                        PrevIn = BytesIn
                        PrevTime = temp.Item(j)(3)
                    Else
                        PrevIn = BytesIn
                        PrevTime = temp.Item(j)(3)
                        rowsY1(yy) = 0
                    End If
                    If PrevOut >= 0 Then
                        Dim timeDif As Long = (xx - PrevTime2).TotalSeconds
                        SpeedOutNow = ((BytesOut - PrevOut) * 8 / timeDif)
                        If SpeedOutNow < 0 Then SpeedOutNow = 0
                        rowsY2(yy) = SpeedOutNow
                        PrevOut = BytesOut
                        PrevTime2 = temp.Item(j)(3)
                    Else
                        PrevOut = BytesOut
                        PrevTime2 = temp.Item(j)(3)
                        rowsY2(yy) = 0
                    End If
                End If
            Next
            ' All 24 hours get a point.
            For i As Integer = 0 To 23
                myPane.CurveList(0).AddPoint(i, rowsY1(i))
                myPane.CurveList(1).AddPoint(i, rowsY2(i))
            Next
667:
            zg1.AxisChange()
            zg1.Refresh()
        End If
777:
        ' Cleanup reached by every path except a failed connection: repaint, hide progress, clear
        ' NowCreateGraph and re-enable choices.
        zg1.AxisChange()
        zg1.Refresh()
        Application.DoEvents()
        ProgressBox.Visible = False
        NowCreateGraph = False
        Me.Cursor = Cursors.Default
        ChoiseBox.Enabled = True
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Live mode on or off. Ignored before the form is shown.
    ''' </summary>
    Private Sub Mnow_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Mnow.CheckedChanged
        On Error Resume Next

        If Not Me.Visible Then
            Exit Sub
        End If

        NoRedraw = True
        ' Live mode disables the slider, calendar and refresh button.
        Mzoom.Enabled = Not Mnow.Checked
        ChoiseTime.Enabled = Mzoom.Enabled
        RefBox.Visible = Not Mnow.Checked
        ' DivX1 and DivX2 are not reset, so after a return to live mode new points start at the x
        ' they had reached.
        myPane.CurveList(0).Clear()
        myPane.CurveList(1).Clear()
        ' Only when live mode is switched on does ReDrawValues run, opening the connection if
        ' needed.
        If sender.checked Then
            ReDrawValues()
        End If
        ' Refreshes the title and stamps LastChangeSpdTime, so leaving live mode redraws the
        ' history about a second later.
        Mzoom_ValueChanged(Me, Nothing)
        NoRedraw = False
        ' The device chooser is available only outside live mode.
        Button2.Enabled = Not Mnow.Checked
    End Sub

    Private Sub RefBox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RefBox.Click
        ReDrawValues()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyCancelButton.Click
        Me.Close()
    End Sub

    Private Sub ChoiseTime_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChoiseTime.Click


        On Error Resume Next
        Dim z As New CelendarFRM
        ' Date only; on OK the new base date goes through Mzoom_ValueChanged, which arms the
        ' debounced redraw.
        z.ShowTime = False
        z.MonthCalendar1.SetDate(MyData)
        If z.ShowDialog() = Windows.Forms.DialogResult.OK Then
            MyData = z.MonthCalendar1.SelectionRange.Start
            Mzoom_ValueChanged(Me, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' The progress panel shows while the slider moves and hides when the redraw finishes.
    ''' </summary>
    Private Sub Mzoom_Scroll(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles Mzoom.Scroll
        If Not Mnow.Checked Then
            ProgressBox.Visible = True
            Application.DoEvents()
        End If
    End Sub


    Public Sub New()

        SLC.ReadTranslation(Me)
        ' Этот вызов является обязательным для конструктора форм Windows Forms.
        InitializeComponent()

        ' Добавьте все инструкции инициализации после вызова InitializeComponent().
    End Sub

    ''' <summary>
    ''' First point at which the form is visible, so Mzoom_ValueChanged passes its check, sets the
    ''' title and arms the first redraw.
    ''' </summary>
    Private Sub LineLoad_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        Mzoom_ValueChanged(Me, Nothing)
    End Sub


    ''' <summary>
    ''' Lists each connection in a MenuForm with the current selection ticked; on confirmation,
    ''' replaces SelectedMikroTik and redraws.
    ''' </summary>
    Private Sub Button2_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        On Error Resume Next
        Dim menuTMP As New MenuForm
        menuTMP.MenuList.BeginUpdate()
        For i As Integer = 0 To MyParams.ConnectParams.Count - 1

            Dim item As New ListViewItem(MyParams.ConnectParams.Item(i).IP, 13)
            ' The port is appended straight to the text, with no separator, when it differs from
            ' 8728.
            If MyParams.ConnectParams.Item(i).Port <> 8728 Then
                item.Text &= MyParams.ConnectParams.Item(i).Port
            End If
            item.Tag = MyParams.ConnectParams.Item(i).GUID
            ' Tag holds the GUID, which is also what SelectedMikroTik stores.
            item.Checked = SelectedMikroTik.IndexOf(item.Tag) > -1
            menuTMP.Items.Add(item)
        Next
        menuTMP.ProcessSize()
        menuTMP.MenuList.EndUpdate()
        menuTMP.Show()
        ' A random 10-digit title lets AppActivate find this window by title and bring it to the
        ' front.
        menuTMP.Text = GetRandomString(10, "0", "1", "2", "3", "4", "5", "6", "7", "8", "9")
        AppActivate(menuTMP.Text)

        ' Polls with DoEvents until the menu hides, so the form keeps processing messages while
        ' waiting.
        Do While menuTMP.Visible
            Threading.Thread.Sleep(1)
            Application.DoEvents()
        Loop
        ' If the menu closed without confirmation, the selection stays as it was.
        If menuTMP.Clicked = False Then Exit Sub
        SelectedMikroTik.Clear()
        ' The selection is rebuilt from the ticked items only.
        For i As Integer = 0 To menuTMP.Items.Count - 1
            If menuTMP.Items.Item(i).Checked Then
                SelectedMikroTik.Add(menuTMP.Items.Item(i).Tag)
            End If
        Next
        Mzoom_Scroll(Me, Nothing)
        ReDrawValues()
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        On Error Resume Next
        ' While a build is running, only NowClosing is set instead of closing.
        If ProgressBox.Visible Then
            NowClosing = True
        Else
            Me.Close()
        End If
    End Sub

    Private Sub ProgressBox_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles ProgressBox.Enter

    End Sub

    Private Sub ProgressBox_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ProgressBox.VisibleChanged

    End Sub

    Private Sub ChoiseBox_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChoiseBox.Enter

    End Sub

    Private Sub LineLoad_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        On Error Resume Next
        ' Closes the connection that ReDrawValues opened, if it is still open.
        If Not IsNothing(SQLobj) Then
            If SQLobj.isConnected Then
                SQLobj.ConnectionClose()
            End If
        End If

    End Sub
End Class
End Namespace
