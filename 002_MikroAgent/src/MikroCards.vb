''' <summary>
''' Activation of a prepaid card: OK sends the card's login and password to the server ("card"); the server
''' answers with the new balance and a message.
''' </summary>
Public Class MikroCards
    Public ParentFRM As Form

    Private Sub MikroCards_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.TopMost = FRMsTopMost
        CenterMe(Me)
    End Sub

    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        If CardLogin.Text.Trim.Length > 0 Then
            Agent.Send("card" & Chr(1) & CardLogin.Text.Trim & "||" & CardPass.Text.Trim, False)
            Me.DialogResult = Windows.Forms.DialogResult.OK
        End If
        Me.Close()
    End Sub

    Private Sub CancelBTN_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelBTN.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
End Class
