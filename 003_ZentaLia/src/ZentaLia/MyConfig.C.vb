Namespace ZentaLia
Partial Class MyConfig

    ''' <summary>
    ''' The money transfer between clients: its price and commission.
    ''' </summary>
    Private Sub Button8_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button8.Click
        Try
            Dim dlg As New SendMoneyPrefances
            dlg.SendMoneyCost.Text = MyParams.SendMoneyPrice
            dlg.SendMoneyCommission.Text = MyParams.SendMoneyCommission

            ' Values are copied back only on OK.
            If dlg.ShowDialog = Windows.Forms.DialogResult.OK Then
                MyParams.SendMoneyPrice = dlg.SendMoneyCost.Text
                MyParams.SendMoneyCommission = dlg.SendMoneyCommission.Text
            End If

            dlg.Dispose()
            dlg = Nothing
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The authorisation of the clients by the web cabinet: its timeout and the automatic
    ''' authorisation.
    ''' </summary>
    Private Sub Button22_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button22.Click
        Try
            Dim dlg As New WebAuthParams
            dlg.Timeout.Text = MyParams.WebAuthorityTimeout
            dlg.AutoWEBAuth.Checked = MyParams.AutoWEBAuth
            dlg.WEBAuthAutoAdd.Checked = MyParams.WEBAuthAutoAdd
            dlg.WEBAuthAutoAddMaxNums.Text = MyParams.WEBAuthAutoAddMaxNums

            If dlg.ShowDialog = Windows.Forms.DialogResult.OK Then
                MyParams.WebAuthorityTimeout = dlg.Timeout.Text
                MyParams.AutoWEBAuth = dlg.AutoWEBAuth.Checked
                MyParams.WEBAuthAutoAdd = dlg.WEBAuthAutoAdd.Checked
                MyParams.WEBAuthAutoAddMaxNums = dlg.WEBAuthAutoAddMaxNums.Text
            End If

            dlg.Dispose()
            dlg = Nothing
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The LiqPay merchants and addresses; the dialog edits MyParams itself.
    ''' </summary>
    Friend Sub LipPayPreference_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LipPayPreference.Click
        Try
            Dim dlg As New LiqPayPrefences
            dlg.ShowDialog()
            dlg.Dispose()
            dlg = Nothing
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The routers of the settings window: address, port, ticked when enabled.
    ''' </summary>
    Private Sub FillTiks(Frm As MyConfig)
        Try
            Frm.TiksList.BeginUpdate()
            Frm.TiksList.Items.Clear()
            For Each C As Settings.Connection In MyParams.ConnectParams
                Dim Item As New ListViewItem(C.IP)
                Item.SubItems.Add(CStr(C.Port))
                Item.Checked = C.Enabled
                Item.Tag = C.GUID
                Frm.TiksList.Items.Add(Item)
            Next
            Frm.TiksList.EndUpdate()
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

End Class
End Namespace
