Imports System.Net
Imports System.Net.NetworkInformation
Imports System.Net.Sockets

''' <summary>
''' Finds the billing server on the local networks. Go sends "MikroAgent_GET_INTERFACES" on UDP 7402 to the
''' broadcast address of every IPv4 interface (or to the one address MIKROAGENT_ASK names) and reads the server's answer, "MikroWELCOME=" and its addresses
''' (separated by ";", encrypted by Crp with the zero key and IV); the first address goes into ReadedIP.
''' The server answers on the same port by broadcast, so the port is shared with other listeners.
''' </summary>
Public Class MikroUDP_Receiver
    Const Port As Integer = 7402
    Public UDP_Reader As UdpClient

    Public Sub Go()
        Try
            UDP_Reader = New UdpClient()
            UDP_Reader.Client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, True)
            UDP_Reader.Client.Bind(New IPEndPoint(IPAddress.Any, Port))
            UDP_Reader.EnableBroadcast = True
            UDP_Reader.Client.ReceiveTimeout = 4000

            Dim Question() As Byte = Text.Encoding.ASCII.GetBytes("MikroAgent_GET_INTERFACES")
            ' MIKROAGENT_ASK names the one address to ask instead of every interface's broadcast address.
            Dim AskOnly As String = Environment.GetEnvironmentVariable("MIKROAGENT_ASK")
            If Not String.IsNullOrEmpty(AskOnly) Then UDP_Reader.Send(Question, Question.Length, New IPEndPoint(IPAddress.Parse(AskOnly), Port))
            For Each _interface In If(String.IsNullOrEmpty(AskOnly), NetworkInterface.GetAllNetworkInterfaces(), {})
                For Each ipInfo As UnicastIPAddressInformation In _interface.GetIPProperties.UnicastAddresses
                    Try
                        If ipInfo.Address.AddressFamily = AddressFamily.InterNetwork Then
                            Dim ipadress() As Byte = ipInfo.Address.GetAddressBytes()
                            Dim subnet() As Byte = ipInfo.IPv4Mask.GetAddressBytes()
                            For i As Integer = 0 To 3
                                ipadress(i) = ipadress(i) Or (subnet(i) Xor &HFF)
                            Next
                            UDP_Reader.Send(Question, Question.Length, New IPEndPoint(New IPAddress(ipadress), Port))
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try
                Next
            Next

            Dim Sender As New IPEndPoint(IPAddress.Any, 0)
            Do
                Dim Answer As String = GetStringFromByteArray(UDP_Reader.Receive(Sender), True)
                If Answer.StartsWith("MikroWELCOME=") Then
                    Dim IPs As String = Crp.Decrypt(Answer.Substring(13).TrimEnd(vbNullChar), False)
                    If Not IsNothing(IPs) AndAlso IPs.Length > 0 Then
                        ReadedIP = Split(IPs, ";")(0)
                        Exit Do
                    End If
                End If
            Loop
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Try
            UDP_Reader.Close()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>Runs for the life of the program: searches while ReadIP is set and no address was read.</summary>
    Public Sub Listen()
        Do
            If ReadIP And ReadedIP.Length = 0 Then Go()
            Threading.Thread.Sleep(99)
        Loop
    End Sub
End Class
