''' <summary>
''' A settings dialog of the settings window (MyConfig_new): the window queues GET_TV_MEGOGO_PARAMS with a request
''' number, puts the same number in Tag and shows this dialog modally. It
''' shows the fields of the answer, SET_TV_MEGOGO_PARAMS, and OK sends them back (ShowServerParams).
''' </summary>
Partial Friend Class MegogoTV_Prefences

    Private Sub MegogoTV_Prefences_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ShowServerParams(Me, "TV_MEGOGO")
    End Sub

End Class
