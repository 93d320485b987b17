' Stand-in for the Smotreshka TV operator's subscriptions API (http://<operator>.lfstrm.tv/v2/subscriptions),
' for 003_ZentaLia's TV settings (Smotreshka_Prefences, the packages list TV_List). It is an HTTP
' proxy on 127.0.0.1: the program reaches it through its HTTP proxy setting (http_proxy, .NET's
' default proxy) and asks for the operator's address in full. GET of /v2/subscriptions on any
' *.lfstrm.tv host answers the packages the stand-in holds as JSON: a list of {id, name, channels:
' [{name, image}]}; any other address is answered 404. Each requested address is noted.
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Public Class TVProviderProxy
    Inherits LoopbackServer

    ''' <summary>
    ''' The packages: id, name and its channels' names.
    ''' </summary>
    Public ReadOnly Packages As New List(Of Tuple(Of String, String, String()))
    ''' <summary>
    ''' The addresses asked, as the request line names them.
    ''' </summary>
    Public ReadOnly Asked As New List(Of String)

    ''' <summary>
    ''' Listens on 127.0.0.1 (Port 0: one the system picks); returns the proxy's address.
    ''' </summary>
    Public Function Start(Optional Port As Integer = 0) As String
        Return "http://127.0.0.1:" & Listen(Port) & "/"
    End Function

    Protected Overrides Sub Serve(C As TcpClient)
        Try
            Using C
                Dim S As NetworkStream = C.GetStream
                Dim Reader As New IO.StreamReader(S, Encoding.ASCII)
                Dim RequestLine As String = Reader.ReadLine()
                Do
                    Dim H As String = Reader.ReadLine()
                    If String.IsNullOrEmpty(H) Then Exit Do
                Loop
                Dim Parts As String() = RequestLine.Split(" "c)
                SyncLock Asked
                    Asked.Add(Parts(1))
                End SyncLock
                Dim Target As New Uri(Parts(1))
                Dim Status As String = "404 Not Found", Body As String = ""
                If Parts(0) = "GET" And Target.Host.EndsWith(".lfstrm.tv") And Target.AbsolutePath = "/v2/subscriptions" Then
                    Status = "200 OK"
                    Body = "[" & String.Join(",", Packages.Select(Function(P) "{""id"":""" & P.Item1 & """,""name"":""" & P.Item2 & """,""channels"":[" &
                                                                     String.Join(",", P.Item3.Select(Function(N) "{""name"":""" & N & """,""image"":""http://" & Target.Host & "/logo/" & Uri.EscapeDataString(N) & ".png""}")) & "]}")) & "]"
                End If
                Dim Bytes As Byte() = Encoding.UTF8.GetBytes(Body)
                Dim Head As Byte() = Encoding.ASCII.GetBytes("HTTP/1.1 " & Status & vbCrLf & "Content-Type: application/json; charset=utf-8" & vbCrLf & "Content-Length: " & Bytes.Length & vbCrLf & "Connection: close" & vbCrLf & vbCrLf)
                S.Write(Head, 0, Head.Length)
                S.Write(Bytes, 0, Bytes.Length)
            End Using
        Catch
        End Try
    End Sub

End Class
