Imports System.IO

''' <summary>
''' The library's side of the connector (006's ServiceConnector, linked): the API object it
''' serves, its error log, and the time each answer came, so that answers read as WaiterInfo and
''' left queued are dropped once no caller waits for them any more.
''' </summary>
Partial Friend Class ServiceConnector

    Friend API_Parent As API

    ''' <summary>
    ''' The library's Close ends the connector's thread (Abort); that is no error.
    ''' </summary>
    Private Sub LogError(ex As Exception)
        If Not TypeOf ex Is Threading.ThreadAbortException Then ErrorToLog(ex)
    End Sub

    Friend ReadOnly Property Thread As Threading.Thread
        Get
            Return ConnectorThread
        End Get
    End Property

    Partial Friend Class WaiterInfo
        ''' <summary>
        ''' The answer's payload (the fields after the GUID, joined again by Chr(1)) as UTF-8,
        ''' for the answers that carry a list or an XML document.
        ''' </summary>
        Friend MS As MemoryStream
        Friend Received As Date = Now
    End Class

End Class
