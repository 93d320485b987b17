''' <summary>
''' The log of speed measurements, opened from the client list for the selected clients (LinkedUsers) or for all
''' clients (AllClients).
''' </summary>
Partial Friend Class SpeedLog

    ''' <summary>
    ''' The clients selected in the client list when the window was opened.
    ''' </summary>
    Friend LinkedUsers As New List(Of User)

End Class
