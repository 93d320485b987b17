' Shows a dialog that edits a 24-hour grid of boolean flags, plus numeric Rx, Tx and K fields and
' a PrimText field. Row 1 of TimeArray marks hours drawn red that the mouse cannot change; row 0
' marks hours drawn lime that mouse clicks and drags switch on or off. WriteTimeGrid paints into
' an off-screen bitmap that the Paint handler copies to TimeGrid, so Load must create that bitmap
' before Shown first draws. The OK button, or Ctrl+Enter polled by a timer, replaces non-numeric
' Rx and Tx text with "0" and closes with OK.
Imports System.Windows.Forms

Namespace ZentaLia
Class TimeAndSpeed
    'TIME GRID
    Friend Property TimeArray As Boolean(,)
    ''' <summary>
    ''' Pixel width and height of one hour cell: hour h spans x from h*24 to h*24+24, so hour 5
    ''' covers 120 to 144.
    ''' </summary>
    Dim BLOCK_SIZE As Integer = 24
    Dim Text_WIDTH As Integer = 0

    Friend Sub WriteTimeGrid()
        Try
            Dim myint As Integer
            ' Only the control grows; the bitmap keeps the size TimeGrid had in Load.
            TimeGrid.Height = BLOCK_SIZE + 2 + Text_WIDTH
            Dim sText As String

            'GRAPHIC!
            For myint = 0 To 23
                ' Row 1 takes precedence, so an hour set in both rows is drawn red.
                If TimeArray(1, myint) = True Then
                    ' The fill is inset one pixel on each side so the black outline drawn below
                    ' stays visible.
                    g.FillRectangle(Brushes.Red, New Rectangle(myint * BLOCK_SIZE + 1, Text_WIDTH + 1, BLOCK_SIZE - 2, BLOCK_SIZE - 2))
                ElseIf TimeArray(0, myint) = True Then
                    g.FillRectangle(Brushes.Lime, New Rectangle(myint * BLOCK_SIZE + 1, Text_WIDTH + 1, BLOCK_SIZE - 2, BLOCK_SIZE - 2))
                Else
                    g.FillRectangle(Brushes.LightGray, New Rectangle(myint * BLOCK_SIZE + 1, Text_WIDTH + 1, BLOCK_SIZE - 2, BLOCK_SIZE - 2))
                End If

                g.DrawRectangle(Pens.Black, New Rectangle(myint * BLOCK_SIZE, Text_WIDTH, BLOCK_SIZE, BLOCK_SIZE))
                ' The hour number is converted to text and padded to two digits, so 7 becomes
                ' "07".
                sText = myint
                If myint < 10 Then sText = "0" + sText
                Using sf As New StringFormat(StringFormatFlags.LineLimit)
                    ' The label starts BLOCK_SIZE \ 7 = 3 pixels inside its cell.
                    g.DrawString(sText, F, Brushes.Black, (myint * BLOCK_SIZE + BLOCK_SIZE \ 7), Text_WIDTH + 3, sf)
                End Using
            Next
            ' Refresh raises Paint, which copies the bitmap to the control.
            TimeGrid.Refresh()


        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub
    'GRAPHIC
    Dim PrevMB1 As Boolean = False
    ''' <summary>
    ''' The row 0 value a drag writes, fixed when the drag starts.
    ''' </summary>
    Dim CurAction As Boolean = False
    Dim bm As Bitmap, g As Graphics, F As New Font("Microsoft Sans Serif", 9, FontStyle.Bold)

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        On Error Resume Next
        Me.DialogResult = Windows.Forms.DialogResult.OK


        ' Leaves the Rx and Tx fields holding numeric text once the dialog returns OK.
        If Not IsNumeric(RxText.Text) Then RxText.Text = "0"
        If Not IsNumeric(TxText.Text) Then TxText.Text = "0"

        Me.Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub TimeAndSpeed_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        ' Re-checked on every activation, so the form stays disabled while Locked is true.
        Me.Enabled = Not Locked
    End Sub

    Private Sub TimeAndSpeed_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error Resume Next
        ' When no array was supplied, allocates indices (0 to 1, 0 to 23), all False.
        If IsNothing(TimeArray) Then ReDim TimeArray(1, 23)
        ' WriteTimeGrid and the Paint handler draw through bm and g, so they rely on this step
        ' having run.
        bm = New Bitmap(TimeGrid.Width, TimeGrid.Height)
        g = Graphics.FromImage(bm)

        Timer1.Interval = 10
        ' Clears any earlier Enter press so the timer does not fire OK right away.
        GlobalEnterDown = False
        Timer1.Enabled = True
    End Sub

    Private Sub RxText_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles RxText.KeyPress
        CheckMyInt(sender, e)
    End Sub

    Private Sub RxText_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RxText.TextChanged
        CheckInt(sender, False, -32000, +32000)
    End Sub

    Private Sub TxText_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TxText.KeyPress
        CheckMyInt(sender, e)
    End Sub

    Private Sub TxText_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TxText.TextChanged
        CheckInt(sender, False, -32000, +32000)
    End Sub

    Private Sub TimeGrid_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TimeGrid.MouseDown
        ' Marks the press as the start of a drag so MouseMove picks CurAction again.
        PrevMB1 = False
        TimeGrid_MouseMove(sender, e)
    End Sub

    Private Sub TimeGrid_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TimeGrid.MouseMove
        On Error Resume Next
        If e.Button = Windows.Forms.MouseButtons.Left Then
            ' On the first cell of a drag, CurAction becomes the inverse of that cell's row 0
            ' flag. Pressing on a lime cell therefore clears cells along the drag, and pressing on
            ' a grey cell sets them. Pressing on a red cell leaves CurAction as it was.
            If PrevMB1 = False Then
                ' The cell index is X \ 24, so X = 130 gives hour 5.
                If TimeArray(1, e.Location.X \ BLOCK_SIZE) = True Then
                Else
                    CurAction = Not TimeArray(0, e.Location.X \ BLOCK_SIZE)
                End If
            End If
            If TimeArray(1, e.Location.X \ BLOCK_SIZE) = False Then
                TimeArray(0, e.Location.X \ BLOCK_SIZE) = CurAction
            End If
            PrevMB1 = True
        Else
            PrevMB1 = False
        End If
        ' Redraws after every mouse event, even when no button is held.
        WriteTimeGrid()


    End Sub

   
    Private Sub TimeAndSpeed_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        ' This is the first drawing, and it comes after Load has created the bitmap.
        WriteTimeGrid()
        RxText.Focus()
    End Sub

    Private Sub TimeGrid_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles TimeGrid.Paint
        On Error Resume Next
        e.Graphics.DrawImage(bm, 0, 0)
    End Sub


    Friend WithEvents Timer1 As New Timer
    Friend Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        components_ = components
        SLC.ReadTranslation(Me)
    End Sub
    Friend components_ As System.ComponentModel.IContainer
    Private Sub TimeGrid_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimeGrid.Click

    End Sub


    Private Sub Ktext_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Ktext.KeyPress
        CheckMyInt(sender, e)
    End Sub

    Private Sub Ktext_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Ktext.TextChanged
        CheckInt(sender, True, -32000, +32000)
    End Sub

    Private Sub PrimText_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles PrimText.TextChanged
        ' Strips every "||", so "a||b" becomes "ab". Setting the text raises TextChanged again,
        ' but that second call finds none.
        If sender.text.ToString.Contains("||") Then
            sender.text = sender.text.ToString.Replace("||", "")
        End If
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        On Error Resume Next
        If Me.IsDisposed = True Then Exit Sub

        ' Reacts only while this form is the foreground window.
        If GetForegroundWindow() <> Me.Handle Then Exit Sub

        If GlobalCtrlDown And GlobalEnterDown Then
            ' Clears the flag before acting, so one held Ctrl+Enter triggers OK once.
            GlobalEnterDown = False
            Button1_Click(Me, Nothing)
        End If
    End Sub

    Private Sub TimeAndSpeed_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        ' Stops the ticks once the form has closed, and the Disposed handler releases the timer.
        Timer1.Enabled = False
    End Sub

    Private Sub TimeAndSpeed_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        Timer1.Dispose()
    End Sub



    Private Sub CurrencuLBL1_Click(sender As System.Object, e As System.EventArgs) Handles CurrencuLBL1.Click

    End Sub

   
    
    Private Sub CurrencuLBL1_TextChanged(sender As System.Object, e As System.EventArgs) Handles CurrencuLBL1.TextChanged

    End Sub
End Class
End Namespace
