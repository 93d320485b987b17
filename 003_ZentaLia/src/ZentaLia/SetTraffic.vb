' Dialog whose six Rx/Tx fields have their input checked on each keystroke and text change, and
' whose two buttons close it with OK or Cancel.
Namespace ZentaLia
Public Class SetTraffic

    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        ' Setting DialogResult before Close lets the ShowDialog caller tell cancel from confirm.
        DialogResult = Windows.Forms.DialogResult.Cancel
        Close()
    End Sub

    Private Sub Button7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button7.Click
        DialogResult = Windows.Forms.DialogResult.OK
        Close()
    End Sub

    ''' <summary>
    ''' One handler serves all six boxes, passing each keystroke to Core.CheckMyInt.
    ''' </summary>
    Private Sub DayRx_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles MonthRx.KeyPress, MonthTx.KeyPress, DayTx.KeyPress, DayRx.KeyPress, AllTx.KeyPress, AllRx.KeyPress
        Core.CheckMyInt(sender, e)
    End Sub

    Private Sub DayRx_TextChanged(sender As Object, e As System.EventArgs) Handles MonthRx.TextChanged, MonthTx.TextChanged, DayTx.TextChanged, DayRx.TextChanged, AllTx.TextChanged, AllRx.TextChanged
        ' Each change passes the -32000 to 32000 bounds as floats.
        InputCore.CheckInt(sender, True, -32000.0F, 32000.0F)
    End Sub
    Private Sub SetTraffic_Activated(sender As Object, e As System.EventArgs) Handles Me.Activated
        ' Rechecked whenever the form is activated, so the whole form, buttons included, stays
        ' disabled while Core.Locked is true.
        Enabled = Not Core.Locked
    End Sub
    Private Sub SetTraffic_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load

    End Sub
End Class
End Namespace
