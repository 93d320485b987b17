''' <summary>
''' The choice of the device an activation request is made for (StartActivation): one row per device
''' of MyParams.Activation.DevLayout, its Tag the device's ID (0) and name (1).
''' </summary>
Partial Friend Class HDDChois

    Private Sub HDDChois_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            HDDList.Columns.Add("", 200)
            HDDList.Columns.Add("", 160)
            For Each Dev As Activation.ActDev In MyParams.Activation.DevLayout
                Dim LVI As New ListViewItem(Dev.Name)
                LVI.SubItems.Add(Dev.ID)
                LVI.Tag = New String() {Dev.ID, Dev.Name}
                HDDList.Items.Add(LVI)
            Next
            If HDDList.Items.Count > 0 Then HDDList.Items(0).Selected = True
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

End Class
