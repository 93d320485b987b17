''' <summary>
''' A settings dialog of the settings window (MyConfig_new): the window queues GET_TV_PROSTO_PARAMS with a request
''' number, puts the same number in Tag and shows this dialog modally. It
''' shows the fields of the answer, SET_TV_PROSTO_PARAMS, and OK sends them back (ShowServerParams).
''' </summary>
Partial Friend Class ProstoTV_Prefences

    Private Sub ProstoTV_Prefences_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ShowServerParams(Me, "TV_PROSTO")
    End Sub

End Class
