' A dialog for editing a money entry with a date field and an amount field, both filtered as they
' are typed and colored to show whether their text is valid. Pressing OK sets the dialog result,
' and the closing handler then checks the field colors and can refuse to close. A 10 ms timer,
' started on load and on each activation, treats the shared Ctrl and Enter flags as an OK press
' while this window is in the foreground. A calendar picker, a preset amount button and a menu
' item that adds an entered amount are other ways to fill the fields.
Namespace ZentaLia
Class EditMoneyStat
    Private Sub Data1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Data1.KeyPress
        CheckMyDate(sender, e)
    End Sub
    Private Sub Data1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Data1.TextChanged
        CheckDateTime(sender)
    End Sub
    Private Sub ClientName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

        sender.forecolor = If(Not IsNothing(FindUSRindex(sender.text)), Good_Data_Color, Bad_Data_Color)
    End Sub


    Private Sub Summ_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Summ.KeyPress
        CheckMyInt(sender, e)
    End Sub
    Private Sub Summ_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Summ.TextChanged
        CheckInt(sender, False)
    End Sub
    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
    Private Sub CButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CButton.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub Comment_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Comment.TextChanged


    End Sub


    Private Sub EditMoneyStat_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' The whole form stays disabled for as long as Locked is true when it is activated.
        Me.Enabled = Not Locked
        Timer1.Enabled = True
    End Sub

    Private Sub EditMoneyStat_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Timer1.Stop()
    End Sub

    Private Sub EditMoneyStat_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Validation runs only for an OK result. If both fields are bad, both messages appear and
        ' focus ends on Summ.
        If Me.DialogResult = System.Windows.Forms.DialogResult.OK Then
            If Me.Data1.ForeColor.ToArgb = Bad_Data_Color.ToArgb Then


                MsgBox(Strings(315), MsgBoxStyle.Exclamation)
                Me.Data1.SelectAll()
                Me.Data1.Focus()
                ' Cancelling the close keeps the dialog open so the user can correct the selected
                ' field.
                e.Cancel = True
            End If
            If Me.Summ.ForeColor.ToArgb = Bad_Data_Color.ToArgb Then


                MsgBox(Strings(316), MsgBoxStyle.Exclamation)
                Me.Summ.SelectAll()
                Me.Summ.Focus()
                e.Cancel = True

            End If

        End If

    End Sub

    Private Sub Button9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button9.Click
        ' The amount is kept in Summ.Tag as well as being shown as text.
        Me.Summ.Tag = Me.Button9.Tag
        Me.Summ.Text = CStr(Me.Button9.Tag)
    End Sub

    Public Sub New()

        ' This call is required by the designer.
        SLC.ReadTranslation(Me)
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
    Private Sub EditMoneyStat_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        On Error Resume Next
        Timer1.Interval = 10
        GlobalEnterDown = False
        Timer1.Enabled = True

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        Dim MyDateFRM As New CelendarFRM
        MyDateFRM.ShowTime = True
        ' Text that is not a valid date starts the calendar at today.
        If IsDate(Me.Data1.Text) Then
            MyDateFRM.SetTime(CDate(Me.Data1.Text))
        Else
            MyDateFRM.SetTime(Today)
        End If
        If MyDateFRM.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            Me.Data1.Text = MyDateFRM.OutDate
        End If
        ' The calendar is disposed only after OutDate has been read.
        MyDateFRM.Dispose()
        MyDateFRM = Nothing
    End Sub
    Friend WithEvents Timer1 As New System.Windows.Forms.Timer
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        On Error Resume Next
        If Me.IsDisposed Then Exit Sub
        If GetForegroundWindow() = Me.Handle Then
            If GlobalCtrlDown And GlobalEnterDown Then
                ' The Enter flag is cleared before acting, so one key press cannot trigger OK
                ' again on the next tick.
                GlobalEnterDown = False

                ' This goes through the normal OK path, so the FormClosing checks still apply.
                OKButton_Click(Me, Nothing)
            End If
        End If


    End Sub

    Private Sub ДобавитьСуммуToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ДобавитьСуммуToolStripMenuItem.Click
        Try


            Dim summa As String = ""
            ' The decimal separator is replaced in both strings before IsNumeric and CDec see
            ' them. For example, an amount of 100 plus an input of 25 gives 125.
            summa = CStr(InputBox(Strings(448) & ":")).Replace(BadDecimalSeparator, GoodDecimalSeparator)
            ' Non-numeric input, a cancelled box with empty text, or a non-numeric current amount
            ' leaves Summ unchanged.
            If IsNumeric(summa) AndAlso IsNumeric(Me.Summ.Text.Replace(BadDecimalSeparator, GoodDecimalSeparator)) Then

                Me.Summ.Text = CStr(CDec(Me.Summ.Text.Replace(BadDecimalSeparator, GoodDecimalSeparator)) + CDec(summa))
            End If
        Catch ex As Exception
            ' Failures are written to the log and the user sees no message.
            ErrorToLog(ex)
        End Try
    End Sub
End Class
End Namespace
