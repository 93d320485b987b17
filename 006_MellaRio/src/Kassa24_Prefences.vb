''' <summary>
''' A settings dialog of the settings window (MyConfig_new): the window queues GET_ONLINE_PAYMENT_KASSA24_PARAMS with a request
''' number, puts the same number in Tag and shows this dialog modally. It
''' shows the fields of the answer, SET_ONLINE_PAYMENT_KASSA24_PARAMS, and OK sends them back (ShowServerParams).
''' </summary>
Partial Friend Class Kassa24_Prefences

    Private Sub Kassa24_Prefences_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ShowServerParams(Me, "ONLINE_PAYMENT_KASSA24")
    End Sub

End Class
