' Stand-in for the OpenPop.NET library (POP3 client and MIME message), which no package registry here serves.
' Only the members the mail-payment reader and the mail settings check call; the POP3 protocol and the MIME
' parsing are done by the MailKit/MimeKit packages. Message numbers are counted from 1, as in a POP3 session.
Imports MimeKit

Namespace OpenPop.Pop3

    ''' <summary>
    ''' A POP3 mailbox session.
    ''' </summary>
    Public Class Pop3Client
        Implements IDisposable

        Private ReadOnly Client As New MailKit.Net.Pop3.Pop3Client

        ''' <summary>
        ''' Opens the connection; with useSsl the connection is TLS from the start, else plain.
        ''' </summary>
        Public Sub Connect(hostname As String, port As Integer, useSsl As Boolean)
            Client.Timeout = 60000
            Client.Connect(hostname, port, If(useSsl, MailKit.Security.SecureSocketOptions.SslOnConnect, MailKit.Security.SecureSocketOptions.None))
        End Sub

        ''' <summary>
        ''' Logs in; a refused login throws.
        ''' </summary>
        Public Sub Authenticate(username As String, password As String)
            Client.Authenticate(username, password)
        End Sub

        Public ReadOnly Property Connected As Boolean
            Get
                Return Client.IsConnected
            End Get
        End Property

        Public Function GetMessageCount() As Integer
            Return Client.Count
        End Function

        Public Function GetMessageHeaders(messageNumber As Integer) As Mime.Header.MessageHeader
            Return New Mime.Header.MessageHeader(Client.GetMessageHeaders(ToIndex(messageNumber)))
        End Function

        Public Function GetMessage(messageNumber As Integer, Optional progress As Object = Nothing) As Mime.Message
            Return New Mime.Message(Client.GetMessage(ToIndex(messageNumber)))
        End Function

        ''' <summary>
        ''' Marks the message deleted; the server removes it when the session is closed with QUIT.
        ''' </summary>
        Public Sub DeleteMessage(messageNumber As Integer)
            Client.DeleteMessage(ToIndex(messageNumber))
        End Sub

        ''' <summary>
        ''' Ends the session with QUIT; messages marked deleted are removed then.
        ''' </summary>
        Public Sub Disconnect()
            Client.Disconnect(True)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Client.Dispose()
        End Sub

        Private Function ToIndex(messageNumber As Integer) As Integer
            If messageNumber < 1 OrElse messageNumber > Client.Count Then Throw New ArgumentOutOfRangeException("messageNumber", messageNumber, "No message with this number in the mailbox")
            Return messageNumber - 1
        End Function
    End Class

End Namespace

Namespace OpenPop.Mime.Header

    ''' <summary>
    ''' The headers of a message read without its body.
    ''' </summary>
    Public Class MessageHeader

        ''' <summary>
        ''' The Date header in UTC; DateTime.MinValue when missing or unreadable.
        ''' </summary>
        Public ReadOnly Property DateSent As DateTime = DateTime.MinValue

        ''' <summary>
        ''' The Message-ID without its angle brackets; Nothing when missing.
        ''' </summary>
        Public ReadOnly Property MessageId As String

        ''' <summary>
        ''' The first address of the From header; Nothing when missing.
        ''' </summary>
        Public ReadOnly Property From As RfcMailAddress

        Friend Sub New(Headers As HeaderList)
            Dim D = Headers(HeaderId.Date)
            Dim Sent As DateTimeOffset
            If Not IsNothing(D) AndAlso MimeKit.Utils.DateUtils.TryParse(D, Sent) Then DateSent = Sent.UtcDateTime

            Dim Id = Headers(HeaderId.MessageId)
            If Not IsNothing(Id) Then MessageId = Id.Trim.TrimStart("<"c).TrimEnd(">"c)

            Dim Idx = Headers.IndexOf(HeaderId.From)
            If Idx >= 0 Then
                Dim Addresses As InternetAddressList = Nothing
                If InternetAddressList.TryParse(ParserOptions.Default, Headers(Idx).RawValue, Addresses) Then
                    Dim Box = Addresses.Mailboxes.FirstOrDefault
                    If Not IsNothing(Box) Then From = New RfcMailAddress(Box.Address, Box.Name)
                End If
            End If
        End Sub
    End Class

    Public Class RfcMailAddress
        Public ReadOnly Property Address As String
        Public ReadOnly Property DisplayName As String

        Friend Sub New(Address As String, DisplayName As String)
            Me.Address = Address
            Me.DisplayName = If(DisplayName, "")
        End Sub
    End Class

End Namespace

Namespace OpenPop.Mime

    ''' <summary>
    ''' A whole message with its parts.
    ''' </summary>
    Public Class Message

        Private ReadOnly Mail As MimeMessage

        Friend Sub New(Mail As MimeMessage)
            Me.Mail = Mail
        End Sub

        Public Function FindFirstPlainTextVersion() As MessagePart
            Return FindFirst("plain")
        End Function

        Public Function FindFirstHtmlVersion() As MessagePart
            Return FindFirst("html")
        End Function

        ''' <summary>
        ''' Every text part of the message (plain, html, …), in the order they stand in it.
        ''' </summary>
        Public Function FindAllTextVersions() As List(Of MessagePart)
            Dim Result As New List(Of MessagePart)
            For Each P In Mail.BodyParts.OfType(Of TextPart)()
                Result.Add(New MessagePart(P))
            Next
            Return Result
        End Function

        Private Function FindFirst(SubType As String) As MessagePart
            For Each P In Mail.BodyParts.OfType(Of TextPart)()
                If P.ContentType.IsMimeType("text", SubType) Then Return New MessagePart(P)
            Next
            Return Nothing
        End Function
    End Class

    ''' <summary>
    ''' One part of a message.
    ''' </summary>
    Public Class MessagePart

        Private ReadOnly Part As MimeKit.MimePart

        Friend Sub New(Part As MimeKit.MimePart)
            Me.Part = Part
        End Sub

        ''' <summary>
        ''' The content with its transfer encoding (base64, quoted-printable) undone.
        ''' </summary>
        Public ReadOnly Property Body As Byte()
            Get
                If IsNothing(Part.Content) Then Return New Byte() {}
                Using MS As New System.IO.MemoryStream
                    Part.Content.DecodeTo(MS)
                    Return MS.ToArray
                End Using
            End Get
        End Property

        ''' <summary>
        ''' The body read in the part's charset; a part that names none (or one unknown here) is read
        ''' as US-ASCII, the MIME default.
        ''' </summary>
        Public Function GetBodyAsText() As String
            Dim Enc As System.Text.Encoding = System.Text.Encoding.ASCII
            Dim CharsetName = Part.ContentType.Charset
            If Not String.IsNullOrEmpty(CharsetName) Then
                Try
                    Enc = System.Text.Encoding.GetEncoding(CharsetName)
                Catch ex As ArgumentException
                End Try
            End If
            Return Enc.GetString(Body)
        End Function
    End Class

End Namespace
