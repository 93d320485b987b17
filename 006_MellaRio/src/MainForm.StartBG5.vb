Partial Friend Class MainForm

    ''' <summary>
    ''' A background job started from the client list.
    ''' </summary>
    Friend Class StartBG5
    End Class

End Class
