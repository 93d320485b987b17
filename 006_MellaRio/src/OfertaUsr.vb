''' <summary>
''' The offer state of the selected clients: Button1 accepts the offer, Button2 declines it (Result).
''' For one client the Selector marks the button of the current state.
''' </summary>
Partial Friend Class OfertaUsr

    ''' <summary>
    ''' True when the offer is accepted.
    ''' </summary>
    Friend Result As Boolean

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Result = True
        DialogResult = DialogResult.OK
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Result = False
        DialogResult = DialogResult.OK
    End Sub

End Class
