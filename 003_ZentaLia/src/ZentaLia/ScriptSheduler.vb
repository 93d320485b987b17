Namespace ZentaLia
Friend Class ScriptSheduler
    ''' <summary>
    ''' 24 entries, hours 0 to 23.
    ''' </summary>
    Friend TimeArray(23) As Boolean
    ''' <summary>
    ''' 31 entries; index 0 is day 1 and index 30 is day 31.
    ''' </summary>
    Friend TimeArray2(30) As Boolean
    Friend BackLink As ScriptInfo.SheduleParams
    ''' <summary>
    ''' Cell side in pixels; the cell index is X \ BLOCK_SIZE, so X = 50 falls in cell 2.
    ''' </summary>
    Dim BLOCK_SIZE As Integer = 24
    Dim Text_WIDTH As Integer = 0
    Dim bm As Bitmap
    Dim g As Graphics
    Dim bm2 As Bitmap
    Dim g2 As Graphics


    Private Sub ScriptSheduler_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        Enabled = Not Locked
    End Sub

    Private Sub ScriptSheduler_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error Resume Next
        Timer1.Interval = 10
        ' Clears a leftover Enter press so the form does not save as soon as it opens.
        GlobalEnterDown = False
        Timer1.Enabled = True
        If IsNothing(TimeArray) Then
            ReDim TimeArray(23)
        End If
        bm = New Bitmap(TimeGrid.Width, TimeGrid.Height)
        g = Graphics.FromImage(bm)
        If IsNothing(TimeArray2) Then
            ReDim TimeArray2(30)
        End If
        bm2 = New Bitmap(TimeGrid2.Width, TimeGrid2.Height)
        g2 = Graphics.FromImage(bm2)
    End Sub

    Friend Sub WriteTimeGrid()
        Try
            ' One row plus 2 px for the border lines: 24 + 2 + 0 = 26.
            TimeGrid.Height = BLOCK_SIZE * 1 + 2 + Text_WIDTH

            For I As Integer = 0 To 23

                If TimeArray(I) Then
                    g.FillRectangle(Brushes.Lime, New Rectangle(I * BLOCK_SIZE + 1, Text_WIDTH + 1, BLOCK_SIZE - 2, BLOCK_SIZE - 2))
                Else
                    g.FillRectangle(Brushes.LightGray, New Rectangle(I * BLOCK_SIZE + 1, Text_WIDTH + 1, BLOCK_SIZE - 2, BLOCK_SIZE - 2))
                End If
                g.DrawRectangle(Pens.Black, New Rectangle(I * BLOCK_SIZE, Text_WIDTH, BLOCK_SIZE, BLOCK_SIZE))
                ' Pads to two digits: hour 5 shows "05".
                Dim tk As String = I
                If I < 10 Then tk = "0" & tk

                g.DrawString(tk, F, Brushes.Black, I * BLOCK_SIZE + BLOCK_SIZE \ 7, Text_WIDTH + 3, LineLimitFormat)
            Next
            TimeGrid.Refresh()
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub

    Friend Sub WriteTimeGrid2()
        Try
            TimeGrid2.Height = BLOCK_SIZE * 1 + 2 + Text_WIDTH

            For I As Integer = 0 To 30

                If TimeArray2(I) Then
                    g2.FillRectangle(Brushes.Lime, New Rectangle(I * BLOCK_SIZE + 1, Text_WIDTH + 1, BLOCK_SIZE - 2, BLOCK_SIZE - 2))
                Else
                    g2.FillRectangle(Brushes.LightGray, New Rectangle(I * BLOCK_SIZE + 1, Text_WIDTH + 1, BLOCK_SIZE - 2, BLOCK_SIZE - 2))
                End If
                g2.DrawRectangle(Pens.Black, New Rectangle(I * BLOCK_SIZE, Text_WIDTH, BLOCK_SIZE, BLOCK_SIZE))
                ' Labels are one-based, so index 0 shows "01".
                Dim tk As String = I + 1
                If I + 1 < 10 Then tk = "0" & tk

                g2.DrawString(tk, F, Brushes.Black, I * BLOCK_SIZE + BLOCK_SIZE \ 7, Text_WIDTH + 3, LineLimitFormat)
            Next
            TimeGrid2.Refresh()
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub


    ''' <summary>
    ''' Drawn on Shown, after Load has created both bitmaps.
    ''' </summary>
    Private Sub ScriptSheduler_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        WriteTimeGrid()
        WriteTimeGrid2()
    End Sub

    Private Sub TimeGrid_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimeGrid.Click

    End Sub
    Private Sub TimeGrid_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles TimeGrid.Paint
        On Error Resume Next
        ' Paint only copies the cached bitmap; WriteTimeGrid redraws the cells.
        e.Graphics.DrawImage(bm, 0, 0)
    End Sub
    Private Sub TimeGrid_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TimeGrid.MouseDown
        ' A click without movement still toggles the cell under the pointer.
        PrevMB1 = False
        TimeGrid_MouseMove(sender, e)
    End Sub
    Private Sub TimeGrid2_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles TimeGrid2.Paint
        On Error Resume Next
        e.Graphics.DrawImage(bm2, 0, 0)
    End Sub
    Private Sub TimeGrid2_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TimeGrid2.MouseDown
        PrevMB1 = False
        TimeGrid2_MouseMove(sender, e)
    End Sub

    Private PrevMB1 As Boolean = False
    Private CurAction As Boolean = False


    Private Sub TimeGrid_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TimeGrid.MouseMove
        ' A pointer past the last cell gives an index over 23; that write fails and is skipped.
        On Error Resume Next
        If e.Button = Windows.Forms.MouseButtons.Left Then

            If PrevMB1 Then
                ' A drag paints every cell it crosses with the state the first cell got, so one
                ' stroke turns a run of hours all on or all off instead of flipping each one back
                ' and forth. PrevMB1 and CurAction are shared with the day grid.
                TimeArray(e.Location.X \ BLOCK_SIZE) = CurAction
            Else
                ' First cell of a press: flip it and remember the new state for the rest of the
                ' drag.
                CurAction = Not TimeArray(e.Location.X \ BLOCK_SIZE)
                TimeArray(e.Location.X \ BLOCK_SIZE) = CurAction
            End If
            PrevMB1 = True
        Else
            PrevMB1 = False
        End If
        WriteTimeGrid()

    End Sub

    Private Sub TimeGrid2_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TimeGrid2.MouseMove
        On Error Resume Next
        If e.Button = Windows.Forms.MouseButtons.Left Then

            If PrevMB1 Then
                TimeArray2(e.Location.X \ BLOCK_SIZE) = CurAction
            Else
                CurAction = Not TimeArray2(e.Location.X \ BLOCK_SIZE)
                TimeArray2(e.Location.X \ BLOCK_SIZE) = CurAction
            End If
            PrevMB1 = True
        Else
            PrevMB1 = False
        End If
        WriteTimeGrid2()

    End Sub

    Private Sub IntervalText_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles IntervalText.KeyPress
        CheckMyInt(sender, e)
    End Sub


    Private Sub IntervalText_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IntervalText.TextChanged
        InputCore.CheckInt(sender, True, -32000, 32000)
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        DialogResult = DialogResult.Cancel
        Visible = False
    End Sub

    Private Sub Button1_Click_2(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        On Error Resume Next
        ' The grids are stored after the interval check, so the early return below leaves them
        ' unwritten.

        ' Empty text, or text left in Bad_Data_Color by CheckInt, blocks saving.
        If IntervalText.Text.Length = 0 Or IntervalText.ForeColor.ToArgb = Bad_Data_Color.ToArgb Then
            MsgBox(Strings(491), MsgBoxStyle.Exclamation) : IntervalText.Focus() : Return
        End If
        BackLink.Days = TimeArray2
        BackLink.Hours = TimeArray
        ' The interval is stored with GoodDecimalSeparator in place of BadDecimalSeparator.
        BackLink.Period = IntervalText.Text.Replace(BadDecimalSeparator, GoodDecimalSeparator)
        BackLink.Enabled = OnOff.Checked
        DialogResult = DialogResult.OK
        Visible = False
    End Sub

    Private Sub OnOff_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OnOff.CheckedChanged
        GroupBox2.Enabled = OnOff.Checked

    End Sub

    Private Sub GroupBox2_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles GroupBox2.EnabledChanged
        ' With the schedule off the grids are hidden as well as disabled.
        TimeGrid.Visible = GroupBox2.Enabled
        TimeGrid2.Visible = GroupBox2.Enabled
    End Sub

    Private Sub GroupBox2_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GroupBox2.Enter

    End Sub

    Sub New()

        SLC.ReadTranslation(Me)
        ' Этот вызов является обязательным для конструктора.
        InitializeComponent()

        ' Добавьте все инициализирующие действия после вызова InitializeComponent().

    End Sub
    Dim F As New Font("Microsoft Sans Serif", 9, FontStyle.Bold)
    Dim LineLimitFormat As New StringFormat(StringFormatFlags.LineLimit)
    Friend WithEvents Timer1 As New System.Windows.Forms.Timer

    Private Sub ScriptSheduler_VisibleChanged(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.VisibleChanged
        Timer1.Enabled = Visible
    End Sub

    Private Sub ScriptSheduler_Disposed(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Disposed
        Timer1.Dispose()
    End Sub

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Timer1.Tick
        On Error Resume Next
        If Me.IsDisposed Then Exit Sub
        ' Ctrl+Enter saves only while this window is in front. The flag is cleared first so one
        ' press saves once.
        If GetForegroundWindow() = Me.Handle Then
            If GlobalCtrlDown And GlobalEnterDown Then
                GlobalEnterDown = False
                Button1_Click_2(Me, Nothing)
            End If
        End If

    End Sub
End Class
End Namespace
