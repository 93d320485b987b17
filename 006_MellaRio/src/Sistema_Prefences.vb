''' <summary>
''' A settings dialog of the settings window (MyConfig_new): the window queues GET_ONLINE_PAYMENT_SISTEMA_PARAMS with a request
''' number, puts the same number in Tag and shows this dialog modally. It
''' shows the fields of the answer, SET_ONLINE_PAYMENT_SISTEMA_PARAMS, and OK sends them back (ShowServerParams).
''' </summary>
Partial Friend Class Sistema_Prefences

    Private Sub Sistema_Prefences_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ShowServerParams(Me, "ONLINE_PAYMENT_SISTEMA")
    End Sub

End Class
