Namespace ZentaLia
Partial Friend Class MikroTik
    ''' <summary>
    ''' When a step of a long exchange with the router (diagnosis) last ran.
    ''' </summary>
    Friend MyLastTick As Date = Now
    ''' <summary>
    ''' Whether the socket to the router is still connected.
    ''' </summary>
    Friend ReadOnly Property isSocketConnected As Boolean
        Get
            Return Connected
        End Get
    End Property
End Class
End Namespace
