Namespace ZentaLia
''' <summary>
''' A request to an outside web service (TV providers) made on the caller's thread or on its own
''' (Go as a thread's start); the handler that makes it does not wait for the answer. With
''' WithUpdateUser set, the client Usr, changed by the handler before the request, is written to
''' the web cabinet afterwards.
''' </summary>
Friend Class BG_WEB_Reques
    Friend URL As String
    Friend Data As String
    Friend Headers As String()
    Friend Method As WEB_Request_Action
    Friend ContentType As WEB_CONTENT_TYPE
    Friend ForceTls12 As Boolean
    Friend Credentials As Net.NetworkCredential = Nothing
    Friend UserAgent As String = ""
    Friend WithUpdateUser As Boolean = False
    Friend Usr As User = Nothing
    ''' <summary>
    ''' The text the service answered ("" until then or when the request failed).
    ''' </summary>
    Friend Answer As String = ""

    Public Sub New(URL_ As String, Data_ As String, Headers_ As String(), Method_ As WEB_Request_Action, Optional ContentType_ As WEB_CONTENT_TYPE = WEB_CONTENT_TYPE.JSON, Optional ForceTls12_ As Boolean = False)
        URL = URL_
        Data = Data_
        Headers = Headers_
        Method = Method_
        ContentType = ContentType_
        ForceTls12 = ForceTls12_
    End Sub

    Friend Sub Go()
        Try
            Answer = POSTWebRequest(URL, Data, Headers, Method, ContentType, ForceTls12, Credentials, UserAgent)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Try
            If WithUpdateUser AndAlso Not IsNothing(Usr) Then UpdateUserInWEB(Usr)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
End Class
End Namespace
