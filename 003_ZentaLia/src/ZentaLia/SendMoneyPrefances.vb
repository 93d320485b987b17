' Dialog for editing the send-money cost and commission, with the currency name from MyParams
' shown beside them. Both fields pass keystrokes through CheckMyInt and text changes through
' CheckInt with bounds -32000 to 32000. OK and Cancel only set DialogResult and close, so the
' caller reads the field values afterwards.
Namespace ZentaLia
Public Class SendMoneyPrefances

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        DialogResult = Windows.Forms.DialogResult.OK
        Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
        Close()
    End Sub

    Private Sub SendMoneyCost_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles SendMoneyCost.KeyPress
        CheckMyInt(sender, e)
    End Sub

    Private Sub SendMoneyCost_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles SendMoneyCost.TextChanged
        ' Same -32000 to 32000 bounds as the commission field; the True argument is passed
        ' unchanged to CheckInt.
        CheckInt(sender, True, -32000, 32000)
    End Sub

    Private Sub SendMoneyCommission_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles SendMoneyCommission.KeyPress
        CheckMyInt(sender, e)
    End Sub

    Private Sub SendMoneyCommission_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles SendMoneyCommission.TextChanged
        CheckInt(sender, True, -32000, 32000)
    End Sub

    Private Sub SendMoneyPrefances_CausesValidationChanged(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.CausesValidationChanged
        ' Disables the whole dialog while Locked is true, rechecked only when CausesValidation
        ' changes.
        Me.Enabled = Not Locked
    End Sub

    Private Sub SendMoneyPrefances_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' Shows the configured currency name next to the amounts.
        Curr.Text = MyParams.CurrencyName
    End Sub
End Class
End Namespace
