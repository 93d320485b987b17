' The TCP listener of the stand-ins (stubs/RouterOS, stubs/TVProvider): it listens on 127.0.0.1
' and serves each connection on a thread of its own.
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Public MustInherit Class LoopbackServer

    Private Listener As TcpListener

    ''' <summary>
    ''' Listens on 127.0.0.1 (Port 0: one the system picks); returns the port.
    ''' </summary>
    Public Function Listen(Optional Port As Integer = 0) As Integer
        Listener = New TcpListener(IPAddress.Loopback, Port)
        Listener.Start()
        Dim T As New Thread(AddressOf AcceptLoop) With {.IsBackground = True}
        T.Start()
        Return CType(Listener.LocalEndpoint, IPEndPoint).Port
    End Function

    Public Sub [Stop]()
        Try
            Listener.Stop()
        Catch
        End Try
    End Sub

    Private Sub AcceptLoop()
        Try
            Do
                Dim C As TcpClient = Listener.AcceptTcpClient()
                Dim T As New Thread(Sub() Serve(C)) With {.IsBackground = True}
                T.Start()
            Loop
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' A stand-in run as a program: prints the lines as the server adds them, until the process is killed.
    ''' </summary>
    Public Shared Sub PrintForever(Lines As List(Of String))
        Dim Shown As Integer = 0
        Do
            Thread.Sleep(500)
            SyncLock Lines
                For i = Shown To Lines.Count - 1
                    Console.WriteLine(Lines(i))
                Next
                Shown = Lines.Count
            End SyncLock
        Loop
    End Sub

    ''' <summary>
    ''' One connection, until its end.
    ''' </summary>
    Protected MustOverride Sub Serve(C As TcpClient)

End Class
