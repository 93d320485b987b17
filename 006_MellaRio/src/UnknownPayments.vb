''' <summary>
''' The unidentified payments (`unknown_payments`: the payments no client was found for), newest
''' first: the date, the sum, the payment type and the comment (the account the payment named). The
''' top strip's lost-payments button opens it in both consoles; the console's ReadUnknownPayments
''' reads the rows (the remote console over its database connection, the local one in process).
''' </summary>
Friend Class UnknownPayments
    Inherits Form

    Friend ReadOnly PaymentsList As New ListView With {.Dock = DockStyle.Fill, .View = View.Details, .FullRowSelect = True, .GridLines = True}

    ''' <summary>
    ''' Set when the window closes: the background read stops waiting (WaitBGsql_UnknownMoney).
    ''' </summary>
    Public NowClosing As Boolean = False

    Public Sub New()
        Size = New Size(640, 400)
        StartPosition = FormStartPosition.CenterScreen
        For Each W As Integer In {130, 90, 60, 330}
            PaymentsList.Columns.Add("", W)
        Next
        Controls.Add(PaymentsList)
    End Sub

    Private Sub UnknownPayments_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Dim Rows As List(Of Settings.UnknownMoney_DB) = ReadUnknownPayments(Me)
        If IsNothing(Rows) Then Exit Sub
        For Each R In Rows
            PaymentsList.Items.Add(New ListViewItem({CStr(R.MoneyTime), FormatNumber(R.Cash, 2), CStr(R.PayType), R.Comment}))
        Next
    End Sub

    Private Sub UnknownPayments_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        NowClosing = True
    End Sub

End Class
