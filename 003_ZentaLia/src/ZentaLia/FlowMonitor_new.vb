' Receives flow datagrams over UDP asynchronously and hands each one to a FlowMonitor for
' processing. Each UdpState owns its client, endpoint and monitor, and starts the first receive in
' its constructor. After a successful receive, the callback starts the next one, so the loop
' continues. The monitor's IP ranges are refilled when more than 60 seconds have passed, and
' errors are logged rather than rethrown.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports ZentaLia.Common_Static
Imports ZentaLia.NetFlowPacket

Namespace ZentaLia
  Friend Class FlowMonitor_new

    Friend Class UdpState
      Friend MyFlowMonitorCore As New FlowMonitor
      Friend UDP As UdpClient = Nothing
      Friend EP As IPEndPoint = Nothing
      Friend TikObject As MikroTikObjects
      Friend BreakMe As Boolean = False

      Public Sub New(ByVal _UDP As UdpClient, ByVal _EP As IPEndPoint, ByVal _TikObject As MikroTikObjects)
        UDP = _UDP
        EP = _EP
        TikObject = _TikObject
        MyFlowMonitorCore.Parent = TikObject
        UDP.DontFragment = True
        ' The timestamp is set before the first fill so the callback measures the refresh interval
        ' from construction.
        MyFlowMonitorCore.LastRefUsrIPRanges = DateAndTime.Now
        MyFlowMonitorCore.FillIPRange()
        UDP.BeginReceive(New AsyncCallback(AddressOf Me.ReceiveCallback), Me)
      End Sub

      Friend Sub ReceiveCallback(ByVal ar As IAsyncResult)
        Dim secondssincelast As Single
        Dim data() As Byte
        Dim usr, usrIP, path As Boolean
        Try
          secondssincelast = CSng((Now() - MyFlowMonitorCore.LastRefUsrIPRanges).TotalSeconds)
          UDP.DontFragment = True
          data = UDP.EndReceive(ar, EP)
          ' For example, 61.5 seconds since the last fill triggers a refill and resets the
          ' timestamp, while exactly 60 does not.
          If secondssincelast > 60 Then
            MyFlowMonitorCore.LastRefUsrIPRanges = Now()
            MyFlowMonitorCore.FillIPRange()
          End If

          Try
            MyFlowMonitorCore.ProcessPacket(data)
          Catch ex As Exception
            Core_Base.ErrorToLog(ex, "", False, False, False)
          End Try
          ' The next receive is started even when a packet fails to process, so one such
          ' packet does not end this listener's receive loop.
          UDP.BeginReceive(New AsyncCallback(AddressOf Me.ReceiveCallback), Me)
        Catch e As Exception
          Core_Base.ErrorToLog(e, "", False, False, False)
        End Try
      End Sub

    End Class

    Friend States As New List(Of UdpState)

  End Class
End Namespace
