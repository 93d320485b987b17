''' <summary>
''' A settings dialog of the settings window (MyConfig_new): the window queues GET_TV_SWEET_PARAMS with a request
''' number, puts the same number in Tag and shows this dialog modally. It
''' shows the fields of the answer, SET_TV_SWEET_PARAMS, and OK sends them back (ShowServerParams).
''' </summary>
Partial Friend Class Sweet_Prefences

    Private Sub Sweet_Prefences_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ShowServerParams(Me, "TV_SWEET")
    End Sub

End Class
