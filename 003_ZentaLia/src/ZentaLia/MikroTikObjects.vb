' Groups the objects kept per router connection: up to three MikroTik API sessions, a controller,
' sync and delayed-action state, logs, hang and cleanup flags, and display fields. MyConnection is
' resolved lazily; when it is unset, the getter looks it up from MTik.ParentGUID.
Namespace ZentaLia
Partial Class MikroTikObjects
    ''' <summary>
    ''' StateObj is created during field initialization and receives Me, so it gets this instance
    ''' before the rest of either constructor body runs.
    ''' </summary>
    Friend StateObj As New MT_Connect_Info(0, New List(Of String), -1, Me)
    Friend MTik As MikroTik
    Friend Property MTik2 As MikroTik

    Friend Property MTik4 As MikroTik

    Friend Property Logs As List(Of String) = New List(Of String)
    Friend Mikro As MT_Controller
    Friend MT_Sync As SyncStates
    Friend DelayedActionsObj As ProcessDelayedActions
    Friend NeedReconnect As Boolean = False
    Friend _MyConnection As Settings.Connection
    Public Property MyConnection As Settings.Connection
        Get
            ' When _MyConnection is Nothing, MTik must already be assigned, because its ParentGUID
            ' is read for the lookup.
            If IsNothing(_MyConnection) Then
                _MyConnection = FindTikIndexFromGUID2(MTik.ParentGUID)
            End If
            Return _MyConnection
        End Get
        Set(value As Settings.Connection)
            _MyConnection = value
        End Set
    End Property
    Friend DelayedActions As List(Of System.Text.StringBuilder)

    Friend DelayedActions2 As New List(Of DelayedAction2)
    Friend DelayedActions3 As New List(Of List(Of String))
    Friend ActionStack As New List(Of String)

    Friend Property NeedToSync As Boolean
    Get
        Return _NeedToSync
    End Get
    Set(value As Boolean)
      _NeedToSync = value
    End Set
  End Property
  Private _NeedToSync As Boolean
    Friend Property QuickSync As Boolean

    Friend HangStatus As Boolean = False
    Friend NeedFullClean As Boolean = False
    Friend Ico As Integer = -1
    Friend Text As String = ""
    Friend ToolTipText As String = ""
    Friend HangStart As DateTime = DateTime.MinValue
    Public Sub New(_MyConnection As Settings.Connection)
        MyBase.New()
        ' The setter only stores the value, so passing Nothing postpones the lookup until the
        ' first read of MyConnection.
        MyConnection = _MyConnection
  End Sub
    Friend ServerIPList As New List(Of String)
    Friend SimpleQueuesGlobalData As New List(Of MTRI)
    ''' <summary>
    ''' This constructor supplies the API sessions and the controller. DelayedActions refers to the
    ''' caller's list rather than to a copy.
    ''' </summary>
    Public Sub New(MTik_ As MikroTik, MTik2_ As MikroTik, MTik4_ As MikroTik, Mikro_ As MT_Controller, DelayedActions_ As List(Of System.Text.StringBuilder), _MyConnection As Settings.Connection)
        MyBase.New()
        MTik = MTik_
        MTik2 = MTik2_
        MTik4 = MTik4_
        Mikro = Mikro_
        DelayedActions = DelayedActions_
        MyConnection = _MyConnection
  End Sub
End Class
End Namespace
