' Records one traffic flow: address, port, packed protocol-and-direction byte, in and out byte
' counts, action time and host. The constructor also builds a FlowUNIQ key from the address, port
' and protocol byte.
Namespace ZentaLia
Class LastMinuteFlowInfo2
    'Время создания элемента
    Public CreateTime As Date = Now


    Public IP As Integer

    Public TrafSizeIN As Long


    ''' <summary>
    ''' 11-я битЫ определяют направление и 15-ть определяют протокол пакета
    ''' </summary>
    Public ProtocolAndDirection As Byte

    Public TrafSizeOUT As Long

    Public Port As Int16

    Public ActionTime As Date

    Public Host As Core_Base.HostItem

    Public Finished As Boolean = False

    Public FlowUNIQ As Long

    Sub New(ByVal IP_ As Integer,
            ByVal TrafSizeIN_ As Long,
            ByVal TrafSizeOUT_ As Long,
            ByVal Port_ As Int16,
            ByVal ProtocolAndDirection_ As Byte,
            ByVal ActionTime_ As Date,
            ByVal Host_ As Core_Base.HostItem)

        IP = IP_
        Port = Port_
        ProtocolAndDirection = ProtocolAndDirection_
        TrafSizeIN = TrafSizeIN_
        TrafSizeOUT = TrafSizeOUT_
        ActionTime = ActionTime_
        Host = Host_
        ' Adding 32768 widens the Int16 port to 0..65535 so no minus sign enters the text. For
        ' example, IP 5, port -1 and byte 6 give "5"+"32767"+"6", which converts to the Long
        ' 5327676.
        FlowUNIQ = IP_.ToString + (Port + 32768).ToString + ProtocolAndDirection_.ToString
    End Sub
End Class
End Namespace
