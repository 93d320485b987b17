''' <summary>
''' A message dialog that sizes itself to fit its label text, can show a Cancel button, and can
''' close itself after a countdown. The caller sets Counter, OkCancel and DefAction before showing
''' it. Load moves the button panel when OkCancel is set, and the first change to the label text
''' resizes the form. Shown starts a one-second timer when Counter is positive, and each tick
''' updates the default button's caption until the form closes with DefAction. The buttons set
''' DialogResult and close the form.
''' </summary>
Public Class CustomMSG

    ''' <summary>
    ''' Seconds left before the form closes itself. A countdown runs only when this is above zero
    ''' when the form is shown, so the default of -1 disables it.
    ''' </summary>
    Friend Counter As Integer = -1
    Friend OkCancel As Boolean = False
    Friend DefAction As DialogResult = DialogResult.OK
    ''' <summary>
    ''' Set by the first text change so that later changes, including the line breaks that handler
    ''' inserts into the text, do not run the sizing again.
    ''' </summary>
    Dim FirstProcess As Boolean = False


    Private Function GetEdgeSize() As Integer
        Try

            Dim c As Integer = 10
            Dim maxWidth As Integer = My.Computer.Screen.WorkingArea.Width / 2
            ' Widens a run of "H" characters, starting at 10, until it reaches half the screen
            ' width. The count becomes the line length used for wrapping, and 55 is returned if
            ' measuring fails.
            While TextRenderer.MeasureText(New String("H"c, c), LblMsg.Font).Width < maxWidth
                c += 1
            End While
            Return c
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return 55
    End Function

    Private Sub LblMsg_TextChanged(sender As Object, e As EventArgs) Handles LblMsg.TextChanged
        Try
            If FirstProcess Then Exit Sub
            FirstProcess = True
            Dim msgsize As Size, maxWidth As Integer, msgw As Integer, msgh As Integer
            msgsize = TextRenderer.MeasureText(LblMsg.Text, LblMsg.Font)
            LblMsg.Size = New Size(msgsize.Width + 10, msgsize.Height + 10)
            maxWidth = My.Computer.Screen.WorkingArea.Width / 2
            If msgsize.Width > maxWidth Then
                Dim edgsize As Integer = GetEdgeSize()
                Dim ac As Integer = edgsize
                While ac < LblMsg.Text.Length
                    ' InStr is 1-based, so inserting at the 0-based index ap puts the line break
                    ' just after the space. For example, a space found at position 63 gets the
                    ' break at index 63, right behind it.
                    Dim ap As Integer = InStr(ac, LblMsg.Text, " ")
                    If ap > 0 Then
                        LblMsg.Text = LblMsg.Text.Insert(ap, vbCrLf)
                    End If
                    ac += edgsize
                End While
                msgsize = TextRenderer.MeasureText(LblMsg.Text, LblMsg.Font)
                LblMsg.Size = New Size(msgsize.Width + 10, msgsize.Height + 10)
            End If
            ' Pads the measured text with a minimum height of 200, and a minimum width of 290 when
            ' the Cancel button is shown.
            msgh = msgsize.Height + 70
            If msgh < 200 Then msgh = 200
            msgw = msgsize.Width + 130
            If OkCancel And msgw < 290 Then msgw = 290
            Me.Size = New Size(msgw, msgh)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    Private Sub CustomMSG_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Try
            If Counter > 0 Then
                Dim aTimer As Timer = New Timer()
                aTimer.Interval = 1000
                AddHandler aTimer.Tick, Sub(a, b) aTimer_Tick()
                ' Stops and disposes the timer when the form closes, whether it closed on a click
                ' or by the countdown.
                AddHandler Me.FormClosed, Sub(a, b)
                                              aTimer.Stop()
                                              aTimer.Dispose()
                                          End Sub
                aTimer.Enabled = True
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try

    End Sub

    Private Sub aTimer_Tick()
        Try
            Counter -= 1
            ' Closing happens on the tick after 0 is displayed, so Counter 3 shows (2), (1), (0)
            ' and closes on the fourth tick.
            If Counter < 0 Then
                Me.DialogResult = DefAction
                Me.Close()
            Else
                Dim ctr As Button = If(DefAction = DialogResult.OK, OKButton, CancelButton2)
                ' Replaces the text after the last space with "(n)". "OK" has no space, so the
                ' first tick gives "OK (2)", and later ticks swap only the number.
                Dim txp As Integer = InStrRev(ctr.Text, " ")
                If txp > 0 Then
                    ctr.Text = ctr.Text.Substring(0, txp) + "(" + CStr(Counter) + ")"
                Else
                    ctr.Text += " (" + CStr(Counter) + ")"
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub


    Private Sub CancelButton2_Click(sender As Object, e As EventArgs) Handles CancelButton2.Click
        Try
            Me.DialogResult = DialogResult.Cancel
            Me.Close()
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try

    End Sub
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles cButton.Click
        ' This second cancel button shares the Cancel path.
        CancelButton2_Click(Me, Nothing)
    End Sub
    Private Sub OKButton_Click(sender As Object, e As EventArgs) Handles OKButton.Click
        Try
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    Private Sub CustomMSG_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            If OkCancel Then
                CancelButton2.Visible = True
                ' Shifts the panel left to make room for the Cancel button, then keeps it inside
                ' the form with a 20-pixel margin.
                Me.Panel1.Left -= 65
                If Me.Panel1.Left + Panel1.Width > Me.Width Then Panel1.Left = Me.Width - Panel1.Width - 20
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
End Class
