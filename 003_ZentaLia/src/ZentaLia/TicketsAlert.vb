' A notification form that slides in from the left edge of the primary screen's working area. A 10
' ms timer moves the form in and watches the cursor so it can switch the picture between its
' normal and enlarged looks. The form can be dragged by its labels and panel. Clicking Label3
' opens the messages dialog on its own thread, then fades this form out. Closing clears the shared
' alert flags and stops the timer.
Imports System.Windows.Forms
Imports System.Threading
Imports ZentaLia.Core

Namespace ZentaLia
Public Class TicketsAlert

    Private WithEvents MyTimer As New System.Windows.Forms.Timer
    ''' <summary>
    ''' Remembers whether the enlarged look is applied, so each tick changes the look only when the
    ''' cursor crosses the picture's edge.
    ''' </summary>
    Friend Oversized As Boolean = False
    ''' <summary>
    ''' -1 means no drag has started, so MouseMove ignores the mouse until a left press records a
    ''' grip point.
    ''' </summary>
    Private Px As Single = -1
    Private Py As Single = -1

    Private Sub Label12_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label12.Click
        Me.Close()
    End Sub

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyTimer.Tick
        Try
            ' Load places the form at Left = -Width, and each tick adds 10. A 300 px wide form
            ' reaches 0 after 30 ticks. A 305 px form stops at 5.
            If Left < 0 Then
                Left += 10
                Application.DoEvents()
            End If

            ' Compares the screen cursor position with the form's position plus the picture's
            ' offset, using exclusive bounds.
            If (MousePosition.X > Left + PictureBox1.Left And
                MousePosition.X < Left + PictureBox1.Left + PictureBox1.Width And
                MousePosition.Y > Top + PictureBox1.Top And
                MousePosition.Y < Top + PictureBox1.Top + PictureBox1.Height) Then
                If Oversized = False Then
                    PictureBox1_MouseMove()
                    Oversized = True
                End If
            Else
                If Oversized = True Then
                    PictureBox1_MouseLeave()
                    Oversized = False
                End If
            End If


        Catch ex As Exception
        End Try
    End Sub

    Private Sub TicketsAlert_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        TicketAlertShown = False
        NeedToInformAboutTickets = False
        MyTimer.Stop()
        MyTimer.Dispose()
    End Sub

    Private Sub TicketsAlert_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        Me.Location = New Point(0 - Me.Width, Screen.PrimaryScreen.WorkingArea.Height - Me.Height)
        MyTimer.Interval = 10
        MyTimer.Enabled = True
    End Sub

    Private Sub Label3_Click(sender As System.Object, e As System.EventArgs) Handles Label3.Click
        Try
            Dim ufr As New UsrMessages
            ufr.FilterState = 2

            ' ShowDialog runs on its own STA thread, so this form can keep fading and close
            ' without closing the dialog.
            Dim NewThread As New Threading.Thread(Sub() ufr.ShowDialog())
            NewThread.SetApartmentState(ApartmentState.STA)
            NewThread.Start()

            ' Opacity starts at 0.95 and drops by 0.05 every 15 ms until it falls below 0.1, which
            ' takes roughly 18 steps.
            Dim tempOpacity As Single = 0.95
            Do
                Me.Opacity = tempOpacity
                Application.DoEvents()
                Thread.Sleep(15)
                tempOpacity -= 0.05
            Loop While tempOpacity >= 0.1
            Me.Close()
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Private Sub Label1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Label1.MouseDown, Label2.MouseDown, Panel1.MouseDown
        If e.Button = System.Windows.Forms.MouseButtons.Left Then
            Px = e.X
            Py = e.Y
        End If
    End Sub

    Private Sub Label1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Label1.MouseMove, Label2.MouseMove, Panel1.MouseMove
        ' The pressed control moves with the form, so the cursor's offset from the grip point
        ' stays relative and moves the form by that amount.
        If e.Button = System.Windows.Forms.MouseButtons.Left And Px > -1 Then
            Left = Left + (e.X - Px)
            Top = Top + (e.Y - Py)
        End If
    End Sub

    Private Sub PictureBox1_MouseLeave()
        Label3.ForeColor = Color.Black
        Label3.Font = New Font(Label3.Font.Name, 9, FontStyle.Bold)
        Me.Panel2.Width = 66
        Me.Panel2.Left = 68
        Me.PictureBox1.Size = Me.PictureBox1.Image.Size
        Me.PictureBox1.Location = New Point(37, 39)
    End Sub

    Private Sub PictureBox1_MouseMove()
        Label3.ForeColor = Color.Maroon
        Label3.Font = New Font(Label3.Font.Name, 10, FontStyle.Bold)
        Me.Panel2.Width = 70
        Me.Panel2.Left = 66
        ' Grows the image by 3%, rounded, so 64x64 becomes 66x66. The picture also shifts 2 px up
        ' and left.
        Me.PictureBox1.Size = New Point(Me.PictureBox1.Image.Size.Width * 1.03, Me.PictureBox1.Image.Size.Height * 1.03)
        Me.PictureBox1.Location = New Point(35, 37)

    End Sub

End Class
End Namespace
