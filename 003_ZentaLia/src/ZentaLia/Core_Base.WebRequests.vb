Imports System.IO
Imports System.Net
Imports System.Text

' Requests to outside web services (payment, SMS and TV providers) and their event log.
Partial Module Core

    ''' <summary>
    ''' Sends a request and returns the answer's text. Headers holds name and value pairs one
    ''' after another; Data is the body of POST, PUT and PATCH. A failed request throws
    ''' (WebException), so the caller can log it.
    ''' </summary>
    Friend Function POSTWebRequest(URL As String, Data As String, Optional Headers As String() = Nothing, Optional Method As WEB_Request_Action = WEB_Request_Action.rPOST, Optional ContentType As WEB_CONTENT_TYPE = WEB_CONTENT_TYPE.JSON, Optional ForceTls12 As Boolean = False, Optional Credentials As NetworkCredential = Nothing, Optional UserAgent As String = "") As String
        If ForceTls12 Then ServicePointManager.SecurityProtocol = ServicePointManager.SecurityProtocol Or SecurityProtocolType.Tls12
        Dim Req As HttpWebRequest = CType(WebRequest.Create(URL), HttpWebRequest)
        Select Case Method
            Case WEB_Request_Action.rGET : Req.Method = "GET"
            Case WEB_Request_Action.rPUT : Req.Method = "PUT"
            Case WEB_Request_Action.rDELETE : Req.Method = "DELETE"
            Case WEB_Request_Action.rPATCH : Req.Method = "PATCH"
            Case Else : Req.Method = "POST"
        End Select
        Select Case ContentType
            Case WEB_CONTENT_TYPE.JSON : Req.ContentType = "application/json; charset=utf-8"
            Case WEB_CONTENT_TYPE.XML : Req.ContentType = "text/xml; charset=utf-8"
            Case Else : Req.ContentType = "application/x-www-form-urlencoded"
        End Select
        If Not String.IsNullOrEmpty(UserAgent) Then Req.UserAgent = UserAgent
        If Not IsNothing(Credentials) Then Req.Credentials = Credentials
        If Not IsNothing(Headers) Then
            For i = 0 To Headers.Length - 2 Step 2
                Req.Headers.Add(Headers(i), Headers(i + 1))
            Next
        End If
        Req.Timeout = 30000
        If Req.Method <> "GET" And Req.Method <> "DELETE" And Not IsNothing(Data) Then
            Dim Body As Byte() = Encoding.UTF8.GetBytes(Data)
            Req.ContentLength = Body.Length
            Using S As Stream = Req.GetRequestStream()
                S.Write(Body, 0, Body.Length)
            End Using
        End If
        Using Resp As WebResponse = Req.GetResponse()
            Using R As New StreamReader(Resp.GetResponseStream(), Encoding.UTF8)
                Return R.ReadToEnd()
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Escapes a text for a JSON string value.
    ''' </summary>
    Friend Function EncodeJSON(S As String) As String
        If IsNothing(S) Then Return ""
        Dim SB As New StringBuilder(S.Length + 8)
        For Each C As Char In S
            Select Case C
                Case """"c : SB.Append("\""")
                Case "\"c : SB.Append("\\")
                Case ControlChars.Cr : SB.Append("\r")
                Case ControlChars.Lf : SB.Append("\n")
                Case ControlChars.Tab : SB.Append("\t")
                Case Else
                    If AscW(C) < 32 Then SB.Append("\u" & AscW(C).ToString("x4")) Else SB.Append(C)
            End Select
        Next
        Return SB.ToString
    End Function

    ''' <summary>
    ''' Records an event of an outside service (Hub: the service, Action: what was done) in the
    ''' log, whether or not logging is on.
    ''' </summary>
    Friend Sub SendToActionHub(Hub As String, Action As String, Text As String)
        WriteToLog("[" & Hub & "] " & Action & ": " & Text, True)
    End Sub


    ''' <summary>
    ''' Runs a command over an SSH connection (connecting it first when needed) and returns its
    ''' output, or its error text when it wrote nothing else.
    ''' </summary>
    Friend Function SendToSSH(Client As Renci.SshNet.SshClient, Command As String) As String
        Try
            If Not Client.IsConnected Then Client.Connect()
            Using C = Client.RunCommand(Command)
                If String.IsNullOrEmpty(C.Result) AndAlso Not String.IsNullOrEmpty(C.Error) Then Return C.Error
                Return C.Result
            End Using
        Catch ex As Exception
            ErrorToLog(ex, Command, True, False, False)
            Return ex.Message
        End Try
    End Function


    ''' <summary>
    ''' Escapes a text for a double-quoted string of a JSON answer or a provider's query:
    ''' a"b\ becomes a\"b\\.
    ''' </summary>
    Friend Function EscapeString2(S As String) As String
        If IsNothing(S) Then Return ""
        Return S.Replace("\", "\\").Replace("""", "\""")
    End Function

End Module
