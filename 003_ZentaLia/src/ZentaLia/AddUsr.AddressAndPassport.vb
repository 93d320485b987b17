' Partial form code that wires the address boxes, date buttons, scan buttons, name fields and
' passport date of the user form to shared helpers. Key events on ADR2 track a modifier flag and
' pass every other key release to ProcessAddress. Clicks on the month buttons replay their
' MouseDown handlers, and both feed ManipulateWithDate with the common LastManipulate state. The
' files button opens UserFilesForm modally for the first selected user.
Option Explicit On

Namespace ZentaLia
Partial Friend Class AddUsr
    Inherits System.Windows.Forms.Form

    Private Sub TimeGroup_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimeGroup.Click
        ' A click on the group runs the address box's lost-focus handler, passing Me and no event
        ' data.
        ADR_LostFocus(Me, Nothing)
    End Sub

    Private Sub TimeGroup_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimeGroup.Enter

    End Sub

    Private Sub ADR2_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ADR2.DoubleClick
        ' A double-click is treated like a Back key release, with the box itself as both sender
        ' and target.
        ProcessAddress(sender, New KeyEventArgs(Keys.Back), sender)
    End Sub


    Private Sub ADR2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ADR2.KeyDown
        On Error Resume Next
        ' The Ctrl and Shift keys both set the same CtrlDown flag.
        If e.KeyCode = Keys.ControlKey Or e.KeyCode = Keys.ShiftKey Then
            CtrlDown = True
        End If
        ' A single-line box moves the caret one step on Up and Down. As for ADR, these lines shift
        ' the caret of ADR2 the other way so the keys only drive the list; at the start Down is
        ' left alone, as the caret cannot go below zero.
        If e.KeyCode = Keys.Up And ADR2.SelectionStart > 0 Then ADR2.SelectionStart += 1
        If e.KeyCode = Keys.Down And ADR2.SelectionStart > 0 And ADR2.SelectionStart <> ADR2.Text.Length - 1 Then ADR2.SelectionStart -= 1
    End Sub


    Private Sub ADR2_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ADR2.KeyUp
        ' Releasing Ctrl or Shift only clears the flag and returns, so modifier releases never
        ' reach ProcessAddress.
        If e.KeyCode = Keys.ControlKey Or e.KeyCode = Keys.ShiftKey Then
            CtrlDown = False
            Exit Sub
        End If
        ProcessAddress(sender, e, ADR2)
    End Sub

    Private Sub ADR2_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles ADR2.LostFocus
        ' Losing focus on ADR2 runs the same handler as ADR.
        ADR_LostFocus(sender, e)
    End Sub

    Private Sub ADR2_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ADR2.TextChanged
    End Sub


    Private Sub Interfaces_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Interfaces.SelectedIndexChanged

    End Sub

    Private Sub AddMonth_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles AddMonth.Click
        ' The click replays the MouseDown handler with a synthetic left-button event at zero
        ' coordinates, acting on DataText2.
        AddMonth_MouseDown(sender, New MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0))
    End Sub
    Private Sub AddMonth0_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles AddMonth0.Click
        ' This replays the handler acting on DataText1; the passed sender is ignored there, and
        ' both buttons share LastManipulate.
        AddMonth0_MouseDown(DataText1, New MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0))
    End Sub
    Private Sub AddMonth0_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles AddMonth0.MouseDown
        ManipulateWithDate(DataText1, e, LastManipulate)
    End Sub

    Private Sub AddMonth_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles AddMonth.MouseDown
        ManipulateWithDate(DataText2, e, LastManipulate)
    End Sub

    Private Sub Button22_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button22.Click
        EditScan(Button22, Me.Text)
    End Sub

    Private Sub Button23_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button23.Click
        EditScan(Button23, Me.Text)
    End Sub
    ''' <summary>
    ''' Wired to FilesAndObjects despite its name; Button21 is handled by Button21_Click_1.
    ''' </summary>
    Private Sub Button21_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FilesAndObjects.Click
        Try
            Dim FRM As UserFilesForm = New UserFilesForm
            ' With nothing selected, a blank User is added and stays in SelectedUsers, so the
            ' dialog always receives a user.
            If SelectedUsers.Count = 0 Then SelectedUsers.Add(New User)
            FRM.Usr = SelectedUsers(0)
            FRM.ShowDialog()
            ' ShowDialog blocks until the form closes, so disposing here happens only after the
            ' user is done.
            FRM.Dispose()
            FRM = Nothing
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub
    Private Sub FIO1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles FIO1.KeyPress
    End Sub
    Private Sub FIO1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FIO1.TextChanged
        CheckEtalon(sender, True, -1)
    End Sub
    Private Sub FIO2_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FIO2.TextChanged
        CheckEtalon(sender, True, -1)
    End Sub

    Private Sub PassportDate_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles PassportDate.KeyPress
        ' KeyPress filters the typed characters, while TextChanged below checks the resulting
        ' text.
        Call CheckMyDate(sender, e)
    End Sub
    Private Sub PassportDate_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles PassportDate.TextChanged
        Core.CheckDate(sender)
    End Sub

    Private Sub Button21_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button21.Click
        PickPastDate(PassportDate)
    End Sub

End Class
End Namespace
