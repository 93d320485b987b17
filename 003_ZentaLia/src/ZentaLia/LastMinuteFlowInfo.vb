' Pairs an Integer IP with its inbound and outbound traffic sizes, all set through the
' constructor.
Namespace ZentaLia
Class LastMinuteFlowInfo
    Public IP As Integer
    Public TrafSizeIN As Long
    Public TrafSizeOUT As Long

    Public Sub New(ByVal IP_ As Integer, ByVal TrafSizeIN_ As Long, ByVal TrafSizeOUT_ As Long)
        IP = IP_
        TrafSizeIN = TrafSizeIN_
        TrafSizeOUT = TrafSizeOUT_
    End Sub
End Class
End Namespace
