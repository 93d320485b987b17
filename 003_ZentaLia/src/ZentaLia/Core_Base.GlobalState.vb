Imports System.IO
Imports System.Threading

' Flags, counters and shared lists of the server: what the start and the command line set, and
' what the background workers and the windows share.
Partial Module Core

#Region "Globals"
    Friend BreakSyncOneTime As Boolean 'Пропустить загрузку параметров из Active
    Friend DHCP_POOL2 As List(Of DHCP) 'Глобальная информация о сетевом окружении, открытом в DHCPForm
    Friend Const LVM_FIRST As Integer = &H1000
    Friend Const LVM_SETITEMSTATE As Integer = LVM_FIRST + 43
    Friend Const LVIS_SELECTED As Integer = &H2
    Friend DHCP_POOL As List(Of DHCP)
    Friend GlobalStopDB As Boolean
    Friend Main_Log_File As StreamWriter
    Friend ExitAfterSave As Boolean
    Friend StartParams As Char = ChrW(1)
    Friend BreakSyncOneTime2 As Boolean 'Пропустить загрузку параметров из Active
    Friend VirtualMachineDetected As Boolean
    Friend MemUsage As Integer
    Friend TemporaruStopActions As Boolean 'делаем запрос в Main на Tick WorkerForm.Show()
    Friend TodayPayCount As Integer
    Friend NowMB1Presssed As Boolean
    Friend DB_Thread As Thread 'Поток подключения к БД
    Friend WEB_20 As Boolean
    Friend NeedToStartTISVC As Boolean
    Friend LastPayDay As DateTime
    Friend FORCED_TRAF_AND_SPEED_FROM_SIMPLE_QUEUES As Boolean
    Friend ConfName As String
    Friend NowSaving As Boolean
    Friend RecentlyEditedUsers As List(Of RecentlyUsers)
    Friend GLOBAL_M As Integer
    Friend GlobalFirstRun As Boolean
    Friend PPP_Auth As List(Of String) ' Пул авторизаций для PPPoE
    Friend ActivityWindows As List(Of ZentaLia.Activity)
    Friend BillWords() As String
    Friend BreakSyncOneTime3 As Boolean 'Пропустить загрузку параметров из Active
    Friend NowCleanFlow As Boolean
    Friend GLOBAL_NO_SAVE As Boolean
    Friend ActualConfigPath As String
    ''' <summary>
    ''' A news item is written in the web cabinet's news editor (its row made first, News/Add_News);
    ''' the consoles get it in SET_PARAMS.
    ''' </summary>
    Friend NEW_NEWS As Boolean = True
    Friend NowF5Presssed_Long As Boolean
    Friend LastDBconnectionTime As DateTime 'Время последнего коннекта БД
    Friend Agent_Connector As Thread 'Поток соединения с сервером агентов
    Friend NeedToInformAboutTickets As Boolean 'Требуется известить о новых тикетах
    Friend NO_TRAFFIC_INSPECTOR As Boolean
    Friend LastSaveConfig As DateTime
    Friend NowReadFlowTables As Boolean 'Сейчас читать таблицы потокв
    Friend FirstTableNotExist As Boolean 'Первая таблица не существует - после присвоения идет обновление структуры БД
    Friend CREATE_DB_Q() As String
    Friend NoGenNewGUIDs As Boolean
    Friend Fee_Thread As Thread
    Friend DPI_Scale As Single 'Масштаб окружения на случай высоких разрешений экрана
    Friend GRPForm_BG As List(Of GRP_BG_info)
    Friend Agent_Transport As Thread 'Поток передачи и получения данных
    Friend NeedInformAboutPurchaseUpdates As Boolean
    Friend NoProcessDHCPLease30seconds As DateTime
    Friend NO_PROCESS_STACK As Boolean
    Friend OUT_OF_MEMORY_ERROR As Boolean
    Friend Telnet_Log_File As StreamWriter
    Friend BaseDate As DateTime
    Friend EndLicDate As Date ' - До какого времени режим лицензии мы можем работать без проверки лицензии на сервере
    Friend NO_ALERTS As Boolean
    Friend LastReadCFG As DateTime 'Последнее время сохранения настроек
    ''' <summary>
    ''' The flows are kept in daily tables (trafflow2_yyyy-MM-dd, FlowWriter), which the activity
    ''' window reads by this algorithm; the consoles get it in SET_PARAMS.
    ''' </summary>
    Friend NEW_FLOW_ALGORITM As Boolean = True
    Friend NeedToShoowLicense As Boolean
    Friend PrevInd As Integer
    Friend PrevInd2 As Integer
    Friend TEST_SVC As Boolean
    Friend NO_READ_BAD_HOSTS As Boolean
    Friend NO_TRAFFIC_FLOW As Boolean
    Friend PrevExtractToDB As DateTime
    Friend DPI_Scale_R As Single 'Обратный масштаб
    Friend NoFirstExportConfigToSQL As Object
    Friend LastFlowRecieved As Date 'Время последнего отделения данных потока - для проверки ошибок потока
    Friend NowF5Presssed As Boolean
    Friend MaxLineTX As Long
    Friend MaxLineRX As Long
    Friend NoSave As Boolean 'Делаем «горячее» изменение лога, ибо commit при пошаговом логе тормозит систему!
    Friend MakeBackUpBeforeUpdate As Boolean
    Friend NO_READ_ACTIVE As Boolean
    Friend NO_CHECK_LAN_BALANCE As Boolean
    Friend LogTelnet As Boolean 'Сохранять информацию о активности Telnet в файле лога
    Friend NeedRefreshTickets As Boolean
    Friend NoCreateConnectionTracking As Boolean
    Friend NEW_PAY_ENGINE As Boolean
    Friend UNLOCK_USER_LENGHT As Boolean
    Friend UNLOCK_BUSINESS As Boolean
    Friend ULOCKED_p500_LIC As Boolean 'Выключен ключ пополнения на пользователя
    Friend NeedReBalance As Boolean 'Требуется ребалансировка на сервере после сохранения конфига на Микротик
    Friend LastCreatedUserTime As Date
    Friend NowReadNewBadHosts As Boolean 'Читаем новые блокируемые хосты
    Friend NO_CALCULATE_LIMITS As Boolean
    Friend NO_START_BG As Boolean
    Friend LastStartTime As DateTime
    Friend NO_PROCESS_FEE As Boolean
    Friend CurGRPForm As Integer
    Friend NO_HELP_WORKER As Boolean
    Friend NowShiftDown As Boolean ' Клавиша Shift в Select
    Friend NowMB2Presssed As Boolean
    Friend NowMB3Presssed As Boolean
    Friend SpeedIn As Long
    Friend SpeedOut As Long
    Friend EditActBallance As Boolean 'Редактирование стоимости в активностях
    Friend TestMode As Boolean ' - Для ввода отладочных данных
    Friend NO_TRAF_OF_DAY As Boolean
    Friend SUNC_MONEY_IN_DB_AND_CONFIG As Boolean
    Friend OneNoSendToFTP As Boolean 'Только файлы, а не базы
    Friend NeedAutoAgentUpdate As Boolean
    Friend IsActTest As Boolean ' - Активация проведена тестовыми ключами
    Friend TicketAlertShown As Boolean
    Friend UpdShown As Boolean
    Friend FilesToUpload As List(Of FilesToUploadInfo)
    Friend LoadingPercentage As Integer 'Процентная готовность загрузки
    Friend SILENT_INSTALL_DICT As Dictionary(Of Object, Object)
    Friend WEBLanguages As New List(Of String)
    ''' <summary>
    ''' Days of the balance statistics a client keeps.
    ''' </summary>
    Friend MAX_STAT_DAYS As Integer = 62
    Friend QUIET_START As Boolean
    Friend CustomConfDir As Boolean
    Friend IAM_A_LUCKY_BITCH As Boolean
    Friend FirstHostResolvingEnded As Boolean
    Friend BreakUploading As Boolean
    Friend CurSFTPFilesUploaded As Long
    Friend CurSFTPFileUploading As String = ""
    Friend NeedToResend_Services As Boolean
    Friend NeedToResend_MikroTiks As Boolean
    Friend NeedToResend_MoneyAccounts As Boolean
    Friend NeedToResend_Fields As Boolean
    Friend NeedToResend_Discounts As Boolean
    Friend NeedToResend_Bonuses As Boolean
    Friend NeedToUpdate_SpeedTests As Boolean
#End Region

#Region "Types"
    ''' <summary>
    ''' A client a console has open for editing: its ShortGUID, since when (Unix time) and the
    ''' console's session (table recently_edited).
    ''' </summary>
    Friend Class RecentlyUsers
        Friend GUID As Long
        Friend TimeVal As Long
        Friend SessionID As String = ""
    End Class

#End Region

#Region "Win32"
    Friend Declare Function GetSystemMetrics Lib "user32" (ByVal nIndex As Integer) As Integer
#End Region

End Module
