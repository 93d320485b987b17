''' <summary>
''' A request to the support service: the subscriber writes the text; OK closes with DialogResult.OK and the
''' caller sends it ("i_need_help").
''' </summary>
Public Class MikroHelpMe
    Public ParentFRM As Form

    Private Sub MikroHelpMe_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.TopMost = FRMsTopMost
        CenterMe(Me)
    End Sub

    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub CancelBTN_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelBTN.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
End Class
