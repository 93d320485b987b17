' Outside service mode, Go tries to listen on loopback port 11111. A listener that starts waits
' for one connection, answers it with a fixed text and closes that client. If starting fails, for
' example because another process already holds the port, the error is swallowed and nothing more
' happens. Send turns the text into bytes through GetByteMessage and writes them to the client's
' stream.
Imports System.Windows.Forms

Namespace ZentaLia
    Class FindMyBrothers

        Private Tlister As System.Net.Sockets.TcpListener

        Sub New()

        End Sub

        Friend Sub Go()
            On Error Resume Next

            If MyParams.ServiceMode Then Return

            Dim Connected As Boolean = False

            ' The description is cleared first, so a non-empty value afterwards can only come from
            ' creating or starting the listener.
            Err.Description = ""

            Dim endpoint As Net.IPEndPoint = New Net.IPEndPoint(Net.IPAddress.Parse("127.0.0.1"), 11111)
            Tlister = New Net.Sockets.TcpListener(endpoint)

            Tlister.Start()

            If Err.Description.Length = 0 Then
                Connected = True
            Else
                Tlister = Nothing
            End If

            If Connected Then

                ' Blocks until a client connects, and only this one connection is served.
                Dim Client As Net.Sockets.TcpClient = Tlister.AcceptTcpClient
                Send(Client, "I'm your brother!")
                Client.Close()

            End If


        End Sub

        <STAThread()> _
        Public Function GetByteMessage(ByVal Msg As String, Optional ByVal ByteToByte As Boolean = False) As Byte()

            If Not ByteToByte Then

                ' Code page 1251 gives one byte per character.
                Return Text.Encoding.GetEncoding(1251).GetBytes(Msg)

            Else

                ' Raw mode also gives one byte per character, taken from Asc of that character.
                Dim Arr(Msg.Length - 1) As Byte

                For i As Integer = 0 To Msg.Length - 1
                    Arr(i) = Asc(Msg(i))
                Next

                Return Arr

            End If

        End Function

        <STAThread()> _
        Public Sub Send(ByVal Tclient As Net.Sockets.TcpClient, ByVal Msg As String)
            Dim TcpStream As Net.Sockets.NetworkStream = Tclient.GetStream()
            Dim Arr As Byte() = {}

            ' If encoding fails, Arr stays empty and zero bytes are written.
            Try

                Arr = GetByteMessage(Msg, False)

            Catch ex As Exception

            End Try

            Try

                TcpStream.Flush()
                TcpStream.Write(Arr, 0, Arr.Length)
                TcpStream.Flush()


                Core_Win.WaitALittle(1)

            Catch ex As Exception

                ' On a write error, both the stream and the client are closed.
                TcpStream.Close()
                Tclient.Close()

            End Try

        End Sub


    End Class
End Namespace
