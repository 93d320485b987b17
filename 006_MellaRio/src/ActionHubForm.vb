''' <summary>
''' The actions window the main window's ActionHUB button opens at the mouse pointer.
''' </summary>
Partial Friend Class ActionHubForm

End Class
