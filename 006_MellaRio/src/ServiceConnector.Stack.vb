' The command record of the consoles' connectors: the remote console's and the API library's
' (ServiceConnector.vb) and the local console's (003_ZentaLia ServiceConnector.Local.vb).
Partial Friend Class ServiceConnector

    ''' <summary>
    ''' A queued command whose answer is awaited under GUID.
    ''' </summary>
    Friend Class CMD_Stack_info
        Friend CMD As String
        Friend GUID As Long
        Friend Sub New(CMD As String, GUID As Long)
            Me.CMD = CMD
            Me.GUID = GUID
        End Sub
    End Class

End Class
