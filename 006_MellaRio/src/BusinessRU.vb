''' <summary>
''' A settings dialog of the settings window (MyConfig_new): the window queues GET_BUSINESS_PARAMS with a request
''' number, puts the same number in Tag and shows this dialog modally. It
''' shows the fields of the answer, SET_BUSINESS_PARAMS, and OK sends them back (ShowServerParams).
''' </summary>
Partial Friend Class BusinessRU

    Private Sub BusinessRU_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ShowServerParams(Me, "BUSINESS")
    End Sub

End Class
