''' <summary>
''' A settings dialog of the settings window (MyConfig_new): the window queues GET_RADIUS_PARAMS with a request
''' number, puts the same number in Tag and shows this dialog modally. It
''' shows the fields of the answer, SET_RADIUS_PARAMS, and OK sends them back (ShowServerParams).
''' </summary>
Partial Friend Class RADIUS_Pref

    Private Sub RADIUS_Pref_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ShowServerParams(Me, "RADIUS")
    End Sub

End Class
