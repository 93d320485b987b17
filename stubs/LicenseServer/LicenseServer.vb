' Stands in for the licence server that 005_SelriVio asks (check_lic.php, buy/): it refuses every licence check (answer "0") and notes each request in a log file.
Imports System.Net

Module LicenseServer

    ''' <summary>
    ''' LicenseServer.exe [prefix [logfile]]; prefix defaults to http://127.0.0.1:8790/ (the
    ''' LicenseServer setting of SelriVio.exe.config).
    ''' </summary>
    Function Main(args As String()) As Integer
        Dim Prefix As String = If(args.Length > 0, args(0), "http://127.0.0.1:8790/")
        Dim LogFile As String = If(args.Length > 1, args(1), "")
        Dim L As New HttpListener
        L.Prefixes.Add(Prefix)
        L.Start()
        Console.WriteLine("Licence server stand-in on " & Prefix)
        Serve(L, LogFile)
        Return 0
    End Function

    ''' <summary>
    ''' Answers requests until the listener is stopped.
    ''' </summary>
    Sub Serve(L As HttpListener, LogFile As String)
        While L.IsListening
            Dim C As HttpListenerContext
            Try
                C = L.GetContext()
            Catch ex As Exception
                Exit While
            End Try
            Answer(C, LogFile)
        End While
    End Sub

    Sub Answer(C As HttpListenerContext, LogFile As String)
        Dim Req As HttpListenerRequest = C.Request
        Dim Body As String = ""
        Dim Line As String
        If Req.Url.AbsolutePath.EndsWith("/check_lic.php") Then
            ' Every key is refused.
            Body = "0"
            Line = "check_lic id=" & Req.QueryString("id") & " filedate=" & Req.QueryString("filedate") & " -> " & Body
        ElseIf Req.Url.AbsolutePath.Contains("/buy/") Then
            Line = "buy " & Req.Url.AbsolutePath
        Else
            C.Response.StatusCode = 404
            Line = "unknown " & Req.Url.PathAndQuery & " -> 404"
        End If
        Console.WriteLine(Line)
        If LogFile.Length > 0 Then
            SyncLock LogLock
                IO.File.AppendAllText(LogFile, Line & vbLf)
            End SyncLock
        End If
        Dim Bytes As Byte() = Text.Encoding.UTF8.GetBytes(Body)
        C.Response.ContentLength64 = Bytes.Length
        C.Response.OutputStream.Write(Bytes, 0, Bytes.Length)
        C.Response.Close()
    End Sub
    Private ReadOnly LogLock As New Object

End Module
