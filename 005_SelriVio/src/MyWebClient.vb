Imports System.Net

''' <summary>
''' WebClient with a time limit per request.
''' </summary>
Friend Class MyWebClient
    Inherits WebClient

    Private TimeoutMs As Integer = 100000

    Protected Overrides Function GetWebRequest(address As Uri) As WebRequest
        Dim R As WebRequest = MyBase.GetWebRequest(address)
        R.Timeout = TimeoutMs
        Return R
    End Function

    ''' <summary>
    ''' GETs the URL as text (UTF-8), waiting at most Timeout ms. Errors are thrown to the caller.
    ''' </summary>
    Friend Function DownloadMyString(URL As String, Timeout As Integer) As String
        TimeoutMs = Timeout
        Encoding = System.Text.Encoding.UTF8
        Return DownloadString(URL)
    End Function
End Class
