' A form whose only behavior is closing itself when CButton is clicked; its load handler does
' nothing.
Namespace ZentaLia
Public Class MoneyLegend

    Private Sub CButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CButton.Click
        Me.Close()
    End Sub

    Private Sub MoneyLegend_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub
End Class
End Namespace
