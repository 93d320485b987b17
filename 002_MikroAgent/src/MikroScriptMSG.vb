''' <summary>
''' The agent's message box: a state picture, the text, OK (or Yes/No with YesNo) and a Diagnose button that
''' repairs the network (ChangeToDHCP). OK closes with DialogResult.OK.
''' </summary>
Public Class MikroScriptMSG
    Public ParentFRM As Form
    Public YesNo As Boolean = False

    Private Sub MikroScriptMSG_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If YesNo Then
            OKButton.Text = "Да"
            FRMCancelButton.Text = "Нет"
        End If
        Me.TopMost = FRMsTopMost
        CenterMe(Me)
    End Sub

    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub FRMCancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FRMCancelButton.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub Diagnose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Diagnose.Click
        Me.Close()
        ChangeToDHCP()
    End Sub
End Class
