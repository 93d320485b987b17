Namespace ZentaLia
''' <summary>
''' The cashiers of the cash desk (MyParams.CashiersList): login and name. A double click opens
''' AddKassir with the cashier's fields; OK writes them back to the cashier, and the web export
''' (NewWeb's cashier export, which compares each cashier's values) carries the change.
''' </summary>
Friend Class Kassirs

    Sub New()
        Call SLC.ReadTranslation(Me)
        InitializeComponent()
    End Sub

    Private Sub Kassirs_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        FillCashiers()
    End Sub

    Private Sub FillCashiers()
        CashiersList.BeginUpdate()
        CashiersList.Items.Clear()
        For Each C As CashierInfo In MyParams.CashiersList.ToArray
            Dim Item As New ListViewItem(C.CashierLogin)
            Item.SubItems.Add(C.CashierFIO)
            Item.Tag = C
            CashiersList.Items.Add(Item)
        Next
        CashiersList.EndUpdate()
    End Sub

    Private Sub CashiersList_DoubleClick(sender As Object, e As EventArgs) Handles CashiersList.DoubleClick
        If CashiersList.SelectedItems.Count = 0 Then Exit Sub
        Dim C As CashierInfo = CType(CashiersList.SelectedItems(0).Tag, CashierInfo)
        Dim Frm As New AddKassir
        Try
            Frm.ChaiserLogin.Text = C.CashierLogin
            Frm.ChaiserPassword.Text = C.CashierPassword
            Frm.ChaiserFIO.Text = C.CashierFIO
            Frm.CashierTel.Text = C.CashierTel
            Frm.CashierEmail.Text = C.CashierEmail
            Frm.Comment.Text = C.Comment
            Frm.OnOff.Checked = C.Enabled
            Frm.MikroRemoteCashier.Checked = C.UseMikroREMOTE
            Frm.API_EngineCashier.Checked = C.UseAPI_Engine
            If Frm.ShowDialog(Me) = DialogResult.OK Then
                C.CashierLogin = Frm.ChaiserLogin.Text
                C.CashierPassword = Frm.ChaiserPassword.Text
                C.CashierFIO = Frm.ChaiserFIO.Text
                C.CashierTel = Frm.CashierTel.Text
                C.CashierEmail = Frm.CashierEmail.Text
                C.Comment = Frm.Comment.Text
                C.Enabled = Frm.OnOff.Checked
                C.UseMikroREMOTE = Frm.MikroRemoteCashier.Checked
                C.UseAPI_Engine = Frm.API_EngineCashier.Checked
                FillCashiers()
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        Finally
            Frm.Dispose()
        End Try
    End Sub

End Class
End Namespace
