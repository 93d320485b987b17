''' <summary>
''' A settings dialog of the settings window (MyConfig_new): the window queues GET_ONLINE_PAYMENT_OSMP_SBRF_PARAMS with a request
''' number, puts the same number in Tag and shows this dialog modally. It
''' shows the fields of the answer, SET_ONLINE_PAYMENT_OSMP_SBRF_PARAMS, and OK sends them back (ShowServerParams).
''' </summary>
Partial Friend Class OSMP_SBRF_Prefences

    Private Sub OSMP_SBRF_Prefences_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ShowServerParams(Me, "ONLINE_PAYMENT_OSMP_SBRF")
    End Sub

End Class
