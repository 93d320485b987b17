Namespace ZentaLia
''' <summary>
''' Holds one UdpState per listening socket.
''' </summary>
Class FlowMonitor_new
    Friend States As New List(Of UdpState)

    Friend Class UdpState
        Friend MyFlowMonitorCore As New FlowMonitor
        Friend UDP As System.Net.Sockets.UdpClient = Nothing
        Friend EP As System.Net.IPEndPoint = Nothing
        Friend TikObject As MikroTikObjects
        Friend BreakMe As Boolean = False
        Friend InitPort As Integer = -1
        Public Sub New(_UDP As Net.Sockets.UdpClient, _EP As Net.IPEndPoint, _TikObject As MikroTikObjects)
            Try
                UDP = _UDP
                EP = _EP
                TikObject = _TikObject
                ' EndReceive and Receive overwrite EP with each sender's address, so the listening
                ' port is kept here.
                InitPort = _EP.Port
                MyFlowMonitorCore.Parent = TikObject
                UDP.DontFragment = True
                MyFlowMonitorCore.LastRefUsrIPRanges = Now
                MyFlowMonitorCore.FillIPRange()
                WriteToLog("Starting NetFlow UDP receiver at '" & EP.ToString & "'. Waiting...", False)
                ' Only the first datagram arrives through this callback; the callback thread then
                ' stays in the blocking Receive loop below.
                UDP.BeginReceive(AddressOf ReceiveCallback, Me)
                WriteToLog("NetFlow UDP receiver at '" & EP.ToString & "' stated successfully!", False)
            Catch ex As System.Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
        End Sub
        Friend Sub ReceiveCallback(ByVal ar As System.IAsyncResult)
            Try
                Dim Receive() As Byte = UDP.EndReceive(ar, EP)
                ' The first packet always reloads the IP ranges.
                MyFlowMonitorCore.LastRefUsrIPRanges = Now
                MyFlowMonitorCore.FillIPRange()
                MyFlowMonitorCore.ProcessPacket(Receive)
                Do
                    UDP.DontFragment = True
                    Receive = UDP.Receive(EP)
                    ' BreakMe is checked only after Receive returns, so a stop takes effect with
                    ' the next datagram.
                    If BreakMe Then Exit Do
                    ' After the first packet, ranges reload at most once per 60 seconds, and only
                    ' when a packet arrives.
                    Dim secondsSLU As Single = (Now - MyFlowMonitorCore.LastRefUsrIPRanges).TotalSeconds
                    If secondsSLU > 60 Then
                        MyFlowMonitorCore.LastRefUsrIPRanges = Now
                        MyFlowMonitorCore.FillIPRange()
                    End If
                    MyFlowMonitorCore.ProcessPacket(Receive)
                Loop
            Catch ex As System.Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
        End Sub
    End Class
End Class
End Namespace
