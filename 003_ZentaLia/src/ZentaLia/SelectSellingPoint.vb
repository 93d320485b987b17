' Lets the user pick a selling point by name from MyParams.SellingPoints, with OldSelPoint
' preselected. OK and Cancel report the result only through DialogResult before closing.
Namespace ZentaLia
Friend Class SelectSellingPoint
    Friend OldSelPoint As String = ""
    Private Sub SelectSellingPoint_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        Me.Enabled = Not Locked
    End Sub
    Private Sub SelectSellingPoint_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error Resume Next
        Dim SellPListStr As New List(Of String)
        ' The empty first entry lets the user choose no selling point, and it matches the default
        ' empty OldSelPoint.
        SellPListStr.Add("")
        For BUI As Integer = 0 To MyParams.SellingPoints.Count - 1
            SellPListStr.Add(MyParams.SellingPoints(BUI).Name)
        Next
        SellPointsBOX.Items.AddRange(SellPListStr.ToArray)
        ' Set after the items are filled, so a name present in the list shows as the current
        ' choice.
        SellPointsBOX.Text = OldSelPoint
    End Sub

    Private Sub Button1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button1.Click
        DialogResult = System.Windows.Forms.DialogResult.OK
        Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button2.Click
        DialogResult = System.Windows.Forms.DialogResult.Cancel
        Close()
    End Sub
End Class
End Namespace
