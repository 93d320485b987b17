' Waits on UDP port 7402 for a discovery request and answers by broadcasting an encoded list of
' local IPv4 addresses to each local subnet. Go repeatedly calls ReadWelcome, which blocks until
' the request text arrives and then runs CheckInterfaces, CheckConnection and SendWelcome in that
' order. CheckInterfaces adds one Broadcaster per newly seen subnet, CheckConnection opens a
' sender for each Broadcaster without one, and SendWelcome sends on each sender and then closes
' it. BSenders is only ever added to, so subnets found earlier keep receiving broadcasts.
Imports System.Net
Imports System.Net.NetworkInformation
Imports System.Net.Sockets
Imports System.Threading
Namespace ZentaLia

Friend Class UPD_Repeater
  Const Port As Integer = 7402
  Public Class Broadcaster
    Friend UDP_Sender As UdpClient
    Friend BroadcastLan As String = ""
    Public Sub New(_UDP_Sender As UdpClient, _BroadcastLan As String)
      UDP_Sender = _UDP_Sender
      BroadcastLan = _BroadcastLan
    End Sub
  End Class
  Private BSenders As New List(Of Broadcaster)
  Private CloseMe As Boolean = False
  Friend LastCheckInterfaces As Date = Date.MinValue
  Friend InterfacesList As String = ""
  Friend Crp As New Crypto
  Friend LastRefLists As Date = Date.MinValue
  Friend UDP_R As UdpClient
  Friend endPoint As New IPEndPoint(IPAddress.Any, Port)
  Friend ErrorInBind As Date = Date.MinValue
  Friend Sub Go()
    If NO_AGENT Then Exit Sub
    Crp.IV = New Byte(15) {}
    Crp.Key = New Byte(15) {}
    Do
      Try
        ReadWelcome()
      Catch ex As Exception
        ErrorToLog(ex)
      End Try

      ' 235 sleeps of 5 ms give roughly a 1.2 second pause between rounds while still checking
      ' CloseMe only once per round.
      For p As Integer = 0 To 234
        Thread.Sleep(5)
      Next
    Loop Until CloseMe
  End Sub
  Public Sub ReadWelcome()
    Try
      Do
        If IsNothing(UDP_R) Then
          Try
            ' A failure time in the future, for example after the clock was set back, is cleared
            ' so the bind retry cannot stall.
            If (ErrorInBind - DateAndTime.Now).TotalSeconds > 0 Then ErrorInBind = Date.MinValue
            ' Binding is retried only 30 seconds after the last failure; Date.MinValue means it is
            ' retried at once.
            If (DateAndTime.Now - ErrorInBind).TotalSeconds > 30 Then
              UDP_R = New UdpClient(Port)
              UDP_R.EnableBroadcast = True
              UDP_R.DontFragment = True
              ErrorInBind = Date.MinValue
            End If
          Catch ex As Exception
            ErrorInBind = DateAndTime.Now
            ErrorToLog(ex, , True)
          End Try
        End If


        If Not IsNothing(UDP_R) Then
          If MyParams.UseAgent Then
            Dim Received_Bytes As Byte() = Nothing
            ' Receive blocks until a datagram arrives and overwrites endPoint with the sender's
            ' address.
            Received_Bytes = UDP_R.Receive(endPoint)
            If Not IsNothing(Received_Bytes) Then
              Dim messageReceived As String = System.Text.Encoding.ASCII.GetString(Received_Bytes)
              If Not IsNothing(messageReceived) Then
                ' Only this exact ASCII text ends the wait; any other datagram is ignored and the
                ' loop keeps listening.
                If messageReceived = "MikroAgent_GET_INTERFACES" Then Exit Do
              End If
            End If
          End If
          Thread.Sleep(11)
        Else
          Thread.Sleep(999)
        End If
      Loop

      CheckInterfaces()
      CheckConnection()
      SendWelcome()
    Catch ex As Exception


      ErrorToLog(ex)
    End Try
  End Sub
  Private Sub CheckConnection()
    For p As Integer = 0 To BSenders.Count - 1
      Try
        If IsNothing(BSenders(p).UDP_Sender) Then
          If Not IsNothing(BSenders(p).BroadcastLan) Then
            ' This constructor connects the client to the broadcast address, so the later Send
            ' needs no endpoint.
            BSenders(p).UDP_Sender = New UdpClient(BSenders(p).BroadcastLan, Port)
            BSenders(p).UDP_Sender.EnableBroadcast = True
            BSenders(p).UDP_Sender.DontFragment = True
          End If
        End If
      Catch ex As Exception
        ErrorToLog(ex)
      End Try
    Next
  End Sub
  Private Sub CheckInterfaces()
    Try
      Dim UpdateMinutes As Integer = 1
      ' The rescan interval grows with the user count: 20,000 users give 10 minutes and 60,000
      ' give 30.
      If UsersArray.Count > 50000 Then UpdateMinutes = 30 Else If UsersArray.Count > 10000 Then UpdateMinutes = 10
      If (DateAndTime.Now - LastCheckInterfaces).TotalMinutes > UpdateMinutes Then

        Dim tmp1 As New Text.StringBuilder


        For Each _interface In NetworkInterface.GetAllNetworkInterfaces()
          Try
            For Each ipInfo As UnicastIPAddressInformation In _interface.GetIPProperties.UnicastAddresses
              ' Keeps IPv4 addresses only, and skips those starting with 169. or 127.
              If ipInfo.Address.AddressFamily = Net.Sockets.AddressFamily.InterNetwork And Not ipInfo.Address.ToString.StartsWith("169.") And Not ipInfo.Address.ToString.StartsWith("127.") Then


                tmp1.Append(ipInfo.Address.ToString + ";")
                Dim bc As String = GetBroadcastAddress(ipInfo)
                If Not IsNothing(bc) Then
                  For jj As Integer = 0 To BSenders.Count - 1
                    ' Jumps past the Add when this subnet already has a Broadcaster, so no subnet
                    ' is listed twice.
                    If BSenders(jj).BroadcastLan = bc Then GoTo too
                  Next
                  If bc.Length > 6 Then BSenders.Add(New Broadcaster(Nothing, bc))
                End If
too:
              End If


            Next
          Catch ex As Exception
            ErrorToLog(ex)
          End Try

        Next


        ' An AgentGoodIP of three or more characters replaces the discovered address list.
        If MyParams.AgentGoodIP.Length < 3 Then InterfacesList = tmp1.ToString.TrimEnd(";") Else InterfacesList = MyParams.AgentGoodIP


        LastCheckInterfaces = Now

      End If
    Catch ex As Exception
      ErrorToLog(ex)
    End Try

  End Sub

  Private Sub SendWelcome()
    Try

      ' No reply is sent until UsersOnAgentFinded is set, although the request has already been
      ' consumed.
      If Not UsersOnAgentFinded Then Exit Sub


      ' The list passes through Crp.Encrypt, and Chr(0) marks the end of the message.
      Dim tmp2 As String = "MikroWELCOME=" & Crp.Encrypt(InterfacesList, False) & Chr(0)
      Dim text_bytes() As Byte = GetByteArrayFromString(tmp2)


      For p As Integer = 0 To BSenders.Count - 1
        Try
          If Not IsNothing(BSenders(p).UDP_Sender) Then
            BSenders(p).UDP_Sender.Send(text_bytes, text_bytes.Length)
            ' Closing and clearing the sender makes CheckConnection open a fresh one in the next
            ' round.
            BSenders(p).UDP_Sender.Close()
            BSenders(p).UDP_Sender = Nothing
          End If
        Catch ex As Exception
          ErrorToLog(ex)
        End Try


      Next
    Catch ex As Exception
      ErrorToLog(ex)
    End Try
  End Sub




  Function GetBroadcastAddress(ByVal ip As UnicastIPAddressInformation)
    Dim ipadress() As Byte = ip.Address.GetAddressBytes()
    Dim subnet() As Byte = ip.IPv4Mask.GetAddressBytes()
    Dim broadcast(0 To ipadress.Length - 1) As Byte

    For i As Integer = 0 To broadcast.Length - 1
      broadcast(i) = ipadress(i) Or (subnet(i) Xor &HFF)
    Next

    Dim radd As New IPAddress(broadcast)
    Return radd.ToString
  End Function
End Class

End Namespace
