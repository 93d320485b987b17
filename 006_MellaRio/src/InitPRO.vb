''' <summary>
''' A settings dialog of the settings window (MyConfig_new): the window queues GET_INITPRO_PARAMS with a request
''' number, puts the same number in Tag and shows this dialog modally. It
''' shows the fields of the answer, SET_INITPRO_PARAMS, and OK sends them back (ShowServerParams).
''' </summary>
Partial Friend Class InitPRO

    Private Sub InitPRO_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ShowServerParams(Me, "INITPRO")
    End Sub

End Class
