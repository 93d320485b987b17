' Stand-in for the blocked-sites register operator's SOAP service (OperatorRequest), for
' 003_ZentaLia's register request (ZentaLia/NewBadHost.vb, the WCF client of ZentaLia/BadHosts):
' SOAP 1.1 over HTTP as the client's basicHttpBinding sends it, the operations and messages named
' as the client's contracts name them. sendRequest takes the request file and its signature (both
' must be there) and answers a code; getResult with that code answers the register as a ZIP
' archive holding dump.xml (a register element with one content element per entry, each with its
' domain and ip elements), made from the entries the stand-in holds. Any other code, or an empty
' request, is answered with result false and a comment.
Imports System.IO
Imports System.IO.Compression
Imports System.Net
Imports System.Text
Imports System.Xml

Public Class OperatorRequestService

    Private Const Ns As String = "http://vigruzki.rkn.gov.ru/OperatorRequest/"
    Private Const SoapNs As String = "http://schemas.xmlsoap.org/soap/envelope/"

    ''' <summary>
    ''' The register's entries: a domain and its address (either may be empty).
    ''' </summary>
    Public ReadOnly Entries As New List(Of KeyValuePair(Of String, String))
    ''' <summary>
    ''' The request files received, as text (code page 1251).
    ''' </summary>
    Public ReadOnly Requests As New List(Of String)
    Private ReadOnly Codes As New List(Of String)
    Private Listener As HttpListener

    ''' <summary>
    ''' Listens on http://127.0.0.1:Port/services/OperatorRequest/; returns that address.
    ''' </summary>
    Public Function Start(Port As Integer) As String
        Dim Url As String = "http://127.0.0.1:" & Port & "/services/OperatorRequest/"
        Listener = New HttpListener
        Listener.Prefixes.Add(Url)
        Listener.Start()
        Listener.BeginGetContext(AddressOf Serve, Nothing)
        Return Url
    End Function

    Public Sub [Stop]()
        Try
            Listener.Close()
        Catch
        End Try
    End Sub

    Private Sub Serve(ar As IAsyncResult)
        Dim C As HttpListenerContext
        Try
            C = Listener.EndGetContext(ar)
            Listener.BeginGetContext(AddressOf Serve, Nothing)
        Catch
            Return
        End Try
        Try
            Dim Doc As New XmlDocument
            Doc.Load(C.Request.InputStream)
            Dim NsM As New XmlNamespaceManager(Doc.NameTable)
            NsM.AddNamespace("s", SoapNs)
            Dim Op As XmlElement = CType(Doc.SelectSingleNode("/s:Envelope/s:Body/*", NsM), XmlElement)
            Dim Fields As New Dictionary(Of String, String)
            For Each F As XmlNode In Op.ChildNodes
                If TypeOf F Is XmlElement Then Fields(F.LocalName) = F.InnerText
            Next
            Dim Answer As New List(Of KeyValuePair(Of String, String))
            Select Case Op.LocalName
                Case "sendRequest"
                    If Field(Fields, "requestFile").Length > 0 And Field(Fields, "signatureFile").Length > 0 Then
                        Dim Code As String = Guid.NewGuid.ToString("N")
                        SyncLock Codes
                            Codes.Add(Code)
                            Requests.Add(Encoding.GetEncoding(1251).GetString(Convert.FromBase64String(Fields("requestFile"))))
                        End SyncLock
                        Answer.Add(Pair("result", "true"))
                        Answer.Add(Pair("resultComment", "request taken"))
                        Answer.Add(Pair("code", Code))
                    Else
                        Answer.Add(Pair("result", "false"))
                        Answer.Add(Pair("resultComment", "no request or no signature"))
                    End If
                Case "getResult"
                    If Codes.Contains(Field(Fields, "code")) Then
                        Answer.Add(Pair("result", "true"))
                        Answer.Add(Pair("resultComment", "register ready"))
                        Answer.Add(Pair("registerZipArchive", Convert.ToBase64String(RegisterZip())))
                        Answer.Add(Pair("resultCode", "1"))
                        Answer.Add(Pair("dumpFormatVersion", "2.2"))
                    Else
                        Answer.Add(Pair("result", "false"))
                        Answer.Add(Pair("resultComment", "unknown code"))
                        Answer.Add(Pair("resultCode", "0"))
                    End If
                Case Else
                    Answer.Add(Pair("result", "false"))
                    Answer.Add(Pair("resultComment", "unknown operation"))
            End Select
            Dim Out As New StringBuilder
            Out.Append("<s:Envelope xmlns:s=""" & SoapNs & """><s:Body><" & Op.LocalName & "Response xmlns=""" & Ns & """>")
            For Each A In Answer
                Out.Append("<" & A.Key & " xmlns="""">" & EscapeXml(A.Value) & "</" & A.Key & ">")
            Next
            Out.Append("</" & Op.LocalName & "Response></s:Body></s:Envelope>")
            Dim Bytes As Byte() = Encoding.UTF8.GetBytes(Out.ToString)
            C.Response.ContentType = "text/xml; charset=utf-8"
            C.Response.OutputStream.Write(Bytes, 0, Bytes.Length)
        Catch ex As Exception
            C.Response.StatusCode = 500
        Finally
            C.Response.Close()
        End Try
    End Sub

    ''' <summary>
    ''' The register as the operator hands it out: dump.xml packed in a ZIP archive.
    ''' </summary>
    Private Function RegisterZip() As Byte()
        Dim Dump As New StringBuilder("<?xml version=""1.0"" encoding=""utf-8""?>" & vbLf & "<reg:register xmlns:reg=""http://rsoc.ru"" updateTime=""" & Now.ToString("yyyy-MM-ddTHH:mm:sszzz") & """ formatVersion=""2.2"">" & vbLf)
        Dim Id As Integer = 1
        For Each E In Entries
            Dump.Append("<content id=""" & Id & """ includeTime=""" & Now.ToString("yyyy-MM-ddTHH:mm:ss") & """>")
            If E.Key.Length > 0 Then Dump.Append("<domain><![CDATA[" & E.Key & "]]></domain>")
            If E.Value.Length > 0 Then Dump.Append("<ip>" & E.Value & "</ip>")
            Dump.Append("</content>" & vbLf)
            Id += 1
        Next
        Dump.Append("</reg:register>")
        Using Mem As New MemoryStream
            Using Zip As New ZipArchive(Mem, ZipArchiveMode.Create, True)
                Using W As New StreamWriter(Zip.CreateEntry("dump.xml").Open(), New UTF8Encoding(False))
                    W.Write(Dump.ToString)
                End Using
            End Using
            Return Mem.ToArray
        End Using
    End Function

    Private Shared Function Field(Fields As Dictionary(Of String, String), Name As String) As String
        Dim V As String = Nothing
        Return If(Fields.TryGetValue(Name, V), V, "")
    End Function

    Private Shared Function Pair(Name As String, Value As String) As KeyValuePair(Of String, String)
        Return New KeyValuePair(Of String, String)(Name, Value)
    End Function

    Private Shared Function EscapeXml(Text As String) As String
        Return Text.Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;")
    End Function

End Class
