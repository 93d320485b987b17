Namespace ZentaLia
''' <summary>
''' Holds the state of one server: its router connections, sync flags, delayed task lists and the
''' simple queue list from the last sync.
''' </summary>
Class MikroTikObjects
    ''' <summary>
    ''' StateObj receives this instance as its last argument, so it holds a reference back to this
    ''' object.
    ''' </summary>
    Friend StateObj As New Core_Base.MT_Connect_Info(0, New List(Of String), -1, Me)
    Friend MTik As MikroTik                             'Соединение для получения текущих данных
    ''' <summary>
    ''' Соединение для получения списка Queues отдельным потоком для предотвращения блокировки (мост->сервер на основной линии)
    ''' </summary>
    ''' <remarks></remarks>
    Friend Property MTik2 As MikroTik                           'Соединение для получения списка Queues отдельным потоком для предотвращения блокировки (мост->сервер на основной линии)
    Friend Property MTik4 As MikroTik                           'Соединение для добавления записей в пул/список 
    Friend Property Logs As New List(Of String)                             'Лог наших действий с аккаунтом сервера
    Friend Mikro As MT_Controller                       'Контроллер, к которому относится этот объект
    Friend MT_Sync As SyncStates                        'Состояние синхронизации
    Friend DelayedActionsObj As ProcessDelayedActions   'Стек задач для синхронизации
    Friend NeedReconnect As Boolean = False             'Требуется переподключиться
    Friend _MyConnection As Settings.Connection          'Параметры соединения для подключения к микротикам сервера
    Public Property MyConnection As Settings.Connection             'Параметры соединения для подключения к микротикам сервера
        Get
            ' On first read with no connection set, this looks the connection up from
            ' MTik.ParentGUID. MTik must be assigned before that read, or the lookup cannot run.
            ' The result is cached, so later changes to MTik are not seen.
            If IsNothing(_MyConnection) Then _MyConnection = FindIndexCore.FindTikIndexFromGUID2(MTik.ParentGUID)
            Return _MyConnection
        End Get
        Set
            _MyConnection = Value
        End Set
    End Property
    Friend DelayedActions As List(Of System.Text.StringBuilder)  'Список задач на подключение, добавление, изменение или удаление записей в очередях
    Friend DelayedActions2 As New List(Of Core_Base.DelayedAction2)  'Список задач на подключение, добавление, изменение или удаление записей в очередях
    Friend DelayedActions3 As New List(Of List(Of String))  'Список задач на подключение, добавление, изменение или удаление записей в очередях
    Friend ActionStack As New List(Of String)

    Private _NeedToSync As Boolean                       'Флаг необходимости синхронизации
    Friend Property NeedToSync As Boolean
        Get
            Return _NeedToSync
        End Get
        Set(Value As Boolean)
            _NeedToSync = Value
        End Set
    End Property
    Friend Property QuickSync As Boolean                'Флаг, что требуется принудительный расчёты, не дожидаясь окончания таймера при изменении параметров тарифа или тома пакетов
    Friend HangStatus As Boolean = False                'Статус зависания потока при попытке синхронизации
    Friend NeedFullClean As Boolean = False             'Требуется очистка при загрузке
    Friend Ico As Integer = -1                          'Индекс иконки
    Friend Text As String = ""                          'Текст для дерева главного окна
    Friend ToolTipText As String = ""                   'Текст для вызова в подсказке
    Friend HangStart As Date = Nothing                  'Время зависания потока
    Friend ServerIPList As New List(Of String)          'Список IP адресов из файла web_config
    Friend SimpleQueuesGlobalData As New List(Of MTRI)  'Глобальный список элементов SimpleQueues, запомненный при последней синхронизации
    ''' <summary>
    ''' Only the connection parameters are kept. MTik, MTik2, MTik4, Mikro and DelayedActions stay
    ''' Nothing until assigned.
    ''' </summary>
    Public Sub New(_MyConnection As Settings.Connection)
        Me.MyConnection = _MyConnection
    End Sub

    ''' <summary>
    ''' DelayedActions_ is stored by reference, so the caller and this object share one list
    ''' instance.
    ''' </summary>
    Public Sub New(MTik_ As MikroTik, MTik2_ As MikroTik, MTik4_ As MikroTik, Mikro_ As MT_Controller, DelayedActions_ As List(Of System.Text.StringBuilder), _MyConnection As Settings.Connection)    'Конструктор (подключение, контроллер, поток задач на подключение, добавление, изменение или удаление записей в очередях)
        MTik = MTik_
        Me.MTik2 = MTik2_
        Me.MTik4 = MTik4_
        Mikro = Mikro_
        Me.DelayedActions = DelayedActions_
        Me.MyConnection = _MyConnection
    End Sub
End Class
End Namespace
