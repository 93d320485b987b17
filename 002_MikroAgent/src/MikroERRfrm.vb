''' <summary>
''' A small pop-up shown just above the main window (the main window moves it along when dragged); a click
''' hides it.
''' </summary>
Public Class MikroERRfrm

    Public Sub ShowMe(ByVal Owner As Form, ByVal Text As String)
        MsgLabel.Text = Text
        Me.TopMost = True
        Dim NAMEPosX As Integer
        If Me.Width > Owner.Width Then
            NAMEPosX = Owner.Left - (Me.Width - Owner.Width) \ 2
        Else
            NAMEPosX = Owner.Left + (Owner.Width - Me.Width) \ 2
        End If
        Me.Location = New Drawing.Point(NAMEPosX, Owner.Top - Me.Height - 3)
        Me.Show()
    End Sub

    Private Sub MsgLabel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MsgLabel.Click, Me.Click
        Me.Hide()
    End Sub
End Class
