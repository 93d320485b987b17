' Holds the controller state that its partial parts share: the Parent router object, sync
' timestamps and check timers. LastSyncStarted is MaxValue when idle, and a LastSyncStatesTime of
' MinValue makes a timed sync due. PrevCheckLeases and LastPingTime start in the past, so their
' periodic checks come due sooner.
Namespace ZentaLia
Partial Class MT_Controller
    Friend PrevAliveTime As Date = Date.MaxValue
    Friend MyThread As Threading.Thread
    Friend StartTime As Date = Now
    Public Property Parent As MikroTikObjects
    Friend WaitSyncQueueStartAt As Date = Date.MinValue
    Friend Property LastSyncStatesTime As Date = Date.MinValue
    Friend LastSyncStatesTimeQuick As Date = Date.MinValue

    Friend LastSyncStarted As Date = Date.MaxValue

    Private PrevLeases As New List(Of MTRI)
    Private PrevCheckLeases As Date = Now.AddMinutes(-5)
    Private PrevCheckBadLease As Date = Now
    Private CleanedStackSize As Long = 0
    Friend LansListToEdit As New List(Of String())
    Private ThrowThisLoop As Boolean = False

    Private LastReadSQ As Date = Now
    Private LastCheckPPPactiveIPcollisions As Date = Now
    Private RA_Middle_Time As Single = 0
    Private PPP_Middle_Time As Single = 0
    Private FirstSendMTAnswer As Boolean
    Friend LastPingTime As Date = Now.AddMinutes(-25)
    Friend GUID As Long = -1
    Sub New(_Parent As MikroTikObjects)
        Parent = _Parent
        If Not IsNothing(Parent) Then GUID = Parent.MyConnection.GUID
    End Sub

End Class
End Namespace
