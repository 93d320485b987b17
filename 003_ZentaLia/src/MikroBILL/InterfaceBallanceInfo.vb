Namespace ZentaLia
''' <summary>
''' Holds one router interface's speed limits, hourly schedule, traffic counters and up/down state.
''' It also sends a notice when the link state changes.
''' </summary>
Partial Class InterfaceBallanceInfo
    Friend Address As String = "" 'локальный адрес панели

    Friend LastBalancePriority As Single = 1 'присваиваивается при последнем расчете приоритета

    Public tmAlive As Boolean = True 'контроль переполнения 30 секунд
End Class
End Namespace
