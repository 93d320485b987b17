Namespace ZentaLia
Partial Class Settings

    Partial Friend Class SQL_Delayed_RequestsInfo
        ''' <summary>
        ''' The values of a statement written with @p0, @p1, …; Nothing for a statement given as
        ''' plain text. The SQL workers run such a statement alone, through ExecuteSQLparams.
        ''' </summary>
        Friend Values As Object() = Nothing

        Public Sub New(_SQLtext As String, _Values As Object())
            SQLtext = _SQLtext
            Values = _Values
        End Sub
    End Class

    Friend Class ConnectSettingsInfo
        ''' <summary>
        ''' Where a router's traffic and speed are read from (Connection.GetTrafficAndSpeedFrom);
        ''' from 2 on the router sends flows (traffic-flow is enabled for it).
        ''' </summary>
        Friend Enum FlowProtocol
            SimpleQueues = 0
            QueueTree = 1
            SNMP_V2 = 2
        End Enum
    End Class

End Class
End Namespace
