' Declares a nested UDP state holder whose InitPort starts at -1, outside the valid port range.
Namespace ZentaLia
Partial Class FlowMonitor_new
    Partial Friend Class UdpState
        Friend InitPort As Integer = -1
    End Class
End Class
End Namespace
