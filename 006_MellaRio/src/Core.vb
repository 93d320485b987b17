Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports System.Threading

Partial Module Core
#Region "Globals"
    Friend ConfigFormObj As MyConfig_new
    Friend LogAPI As Boolean 'Сохранять информацию о активности в файле лога
    Friend LogSQL As Boolean 'Сохранять информацию о активности БД
    Friend TestBallance As Boolean 'Тестировать стоимость ppp сервера
    Friend LogTelnet As Boolean 'Сохранять информацию о активности Telnet в файле лога
    Friend EditActBallance As Boolean 'Редактирование стоимости в активностях
    Friend NowReadNewBadHosts As Boolean 'Читаем новые блокируемые хосты
    Friend NowReadFlowTables As Boolean 'Сейчас читать таблицы потокв
    Friend LastDBconnectionTime As DateTime 'Время последнего коннекта БД
    Friend BILLstartTime As DateTime 'Время последнего перезапуска
    Friend LastMoneyChange As DateTime 'Время последнего изменения AllBal - для очистки флажка GLOBAL_NO_SAVE
    Friend LastReadCFG As DateTime 'Последнее время сохранения настроек
    Friend FirstTableNotExist As Boolean 'Первая таблица не существует - после присвоения идет обновление структуры БД

    Friend ThreadPool_Flow As List(Of Thread) ' Пул потоков для чтения таблиц потоков на основе этих структур
    Friend HlpO As HelpProvider ' Помощник всплывающих подсказок
    Friend LOCAL_DB As Boolean ' - Для создания локальных тестовых баз для отладки
    Friend DBG As Boolean ' - Для отладки
    Friend TestMode As Boolean ' - Для ввода отладочных данных
    Friend SVC_Connector_Thread3 As Thread 'Поток ожидания ответа от сервера
    Friend IsActTest As Boolean ' - Активация проведена тестовыми ключами
    Friend EndLicDate As Date ' - До какого времени режим лицензии мы можем работать без проверки лицензии на сервере

    Friend DPI_Scale As Single 'Масштаб окружения на случай высоких разрешений экрана
    Friend DPI_Scale_R As Single 'Обратный масштаб

    Friend IsFirstConnect As Boolean ' Если запуск программы первый, а не сразу после закрытия окна ввода серийников

    ''' <summary>
    ''' An AutoResetEvent releases one waiting thread per Set and then resets itself. Several Sets
    ''' before a wait collapse into a single write.
    ''' </summary>
    Friend Event_WriteDB As Threading.AutoResetEvent 'Сигнал записать БД из фоновых инструментов

    Friend FirstInit As Boolean 'Проводился ли первичный сбор обновлений или синхронизаций
    Friend FirstInitColumns As Boolean 'Инициализировались ли первые колонки
    Friend DownloadStart As Date 'Время начала скачивания обновления
    Friend NeedInitColumns As Boolean 'Инициализция пользовательских колонок
    Friend CancelMain As Boolean 'Отменить всё
    Friend NO_SKLAD_UPDATE As Boolean 'Не принимаем обновлений склада с сервера
    ''' <summary>
    ''' 2^27.
    ''' </summary>
    Friend Const MAX_FILTERED_RECORDS As Long = 134217728
    Friend TopInformer_ToolStripSplitButton1_777_Index As Integer '777 иконки для увеличения производительности при замене иконок
    Friend ULOCKED_p500_LIC As Boolean 'Выключен ключ пополнения на пользователя
    Friend GlobalLanguageChange As String 'Глобальная информация о смене языка в сеансах
    Friend DHCP_POOL2 As List(Of DHCP) 'Глобальная информация о сетевом окружении, открытом в DHCPForm
    Friend NoUseWaiterPack As Boolean 'Не использовать таблицу ожидания обработки
    Friend ChangedServiceGUID As Boolean 'Был ли изменен GUID Сервиса
    Friend NowImport As Boolean 'Сейчас идет импорт
#End Region

#Region "Подключение к базам данных (SQL, DBF, AR)"
    Friend MainLoginForm As MainLogin
    Friend ChatAI As ChatMain
    Friend SplashShown As Boolean
    Friend NeedShowSplash As Boolean
    Friend PPP_Auth As List(Of String) ' Пул авторизаций для PPPoE
    Friend NullTarif As Settings.TarifInfo
    Friend NullGroup As Settings.GroupInfo
    Friend NoGenNewGUIDs As Boolean
    Friend H777Checked As Boolean
#End Region

    ''' <summary>
    ''' ReadOnly so the lock reference cannot be replaced while a thread is inside a SyncLock on it.
    ''' </summary>
    Friend ReadOnly DoEventsLock As Object
    Friend BaseLNG() As String
    Friend MinDate As Date
    Friend Year2000 As Date

#Region "Globals"
    Friend LastTopWindow As IntPtr
#End Region
    Friend AddUsrOnTop As Boolean

#Region "Globals"
    Friend mNewICON As Icon
    Friend mNewICON_BW As Icon
    Friend mNavigator As Bitmap
    Friend mNavigatorBW As Bitmap
    Friend mNavigatorRED As Bitmap
#End Region
    Friend IconsAndExtensions As List(Of IconsAndExtensionsInfo)

    Friend RecentlyLock As New Object
    Friend RecentlyEdited As New List(Of RecentlyEditedInfo)

    Friend IGNORE_VERSION_CHECK As Boolean
    Friend CUSTOM_TIMER As Date

    Friend DirectMessageShown As List(Of Long)
    Friend LastGoodIP As String

    Friend HIDE_TICKETS_DATA As Boolean

    Friend SlowForms_AddUsr As AddUsr
    Friend SlowForms_AddTariff As ADD_Tarif
    Friend SlowForms_AddUserGroup As AddUserGroup
    Friend SlowForms_GRPForm As GRPForm
    Friend SlowForms_SkladMain As SkladMain
    Friend LoadMain_Thread As Thread

    Friend BillWords() As String
    Friend CiticalTables() As String

    ''' <summary>
    ''' StreamWriter is not thread-safe. Writes to one log file from several threads need a lock.
    ''' </summary>
    Friend Main_Log_File As StreamWriter
    Friend API_Log_File As StreamWriter
    Friend SQL_Log_File As StreamWriter
    Friend Telnet_Log_File As StreamWriter

    ''' <summary>
    ''' List(Of T) is not thread-safe. Threads adding and removing records need a lock.
    ''' </summary>
    Friend Flow_Stack As List(Of String) 'Пул записей для БД

#Region "MT_Sync"
    Friend API_Thread As Thread 'Поток подключения к MikroTik
    Friend Agent_Connector As Thread 'Поток соединения с сервером агентов
    Friend Agent_Transport As Thread 'Поток передачи и получения данных

#End Region

    Friend GRPForm_BG As List(Of GRP_BG_info)
    Friend CurGRPForm As Integer

    Friend Const IP_Octet_0 As Long = 16777216
    ''' <summary>
    ''' Weight of the second octet, 2^16. The third octet weighs 256 and the last weighs 1.
    ''' </summary>
    Friend Const IP_Octet_1 As Long = 65536

    Friend LoadingPercentage As Integer 'Процентная готовность загрузки

    Friend DisableSyncDelay As Boolean
    Friend UpdShown As Boolean
#Region "Globals"
    Friend MyGUID As Long
#End Region
    Friend TicketAlertShown As Boolean

    Friend Locked As Boolean
    Friend NeedInformAboutPurchaseUpdates As Boolean
    Friend GLOBAL_M As Integer
    Friend UPTIME As Long
    Friend BILLconnectTime As DateTime
    Friend SelectWEBpersonalizeHTTPback As Boolean
    Friend OldTarifGuids As List(Of String())
    Friend ALERT_SUBSCRIPTION As Boolean
    Friend TerminalSessionID As Long
    Friend NeedToShowPrintDialog As Boolean
    Friend NoUpdateUsers As Boolean
    Friend OUT_OF_MEMORY_ERROR As Boolean
    Friend SoundPlayer_AIchatAlert As System.Media.SoundPlayer
    Friend RecentlyEditedUsers As List(Of RecentlyUsers)
    Friend FULL_LOG As Boolean
    Friend WEB_20 As Boolean
    Friend TEST_SVC As Boolean
    Friend NO_DIAGNOSE As Boolean
    Friend NO_READ_ACTIVE As Boolean
    Friend NO_SET_LIMITS As Boolean
    Friend NO_PROCESS_STACK As Boolean
    Friend NO_RECHECK_LANS As Boolean
    Friend NO_CHECK_LAN_BALANCE As Boolean
    Friend NO_READ_DHCP_LEASE As Boolean
    Friend NO_CALCULATE_LIMITS As Boolean
    Friend NO_READ_BAD_HOSTS As Boolean
    Friend NO_CHECK_FIREWALL As Boolean
    Friend NO_SYNC As Boolean
    Friend NO_TRAFFIC_FLOW As Boolean
    Friend NO_START_MT As Boolean
    Friend NO_START_BG As Boolean
    Friend NO_LICESE As Boolean
    Friend NO_TRAFFIC_INSPECTOR As Boolean
    Friend NO_PROCESS_FEE As Boolean
    Friend NO_HELP_WORKER As Boolean
    Friend NO_FILL_CLIENTS_LIST As Boolean
    Friend NA_ACCEPT_FILTER As Boolean
    Friend SUNC_MONEY_IN_DB_AND_CONFIG As Boolean
    Friend GLOBAL_NO_SAVE As Boolean
    Friend FORCED_SYNC As Boolean
    Friend FORCED_TRAF_AND_SPEED_FROM_SIMPLE_QUEUES As Boolean
    Friend NO_MONEY_OF_DAY As Boolean
    Friend NO_TRAF_OF_DAY As Boolean
    Friend NEW_FLOW_ALGORITM As Boolean
    Friend NEW_NEWS As Boolean
    Friend UNLOCK_V180 As Boolean
    Friend NEW_PAY_ENGINE As Boolean
    Friend USE_SKLAD As Boolean
    Friend NO_ALERTS As Boolean
    Friend UNLOCK_BUSINESS As Boolean
    Friend UNLOCK_USER_LENGHT As Boolean
    Friend HIDE_ALL_USERS_COUNTER As Boolean
    Friend I_AM_UKRAINIAN As Boolean
    Friend NoFirstExportConfigToSQL As Object
    Friend NowCleanFlow As Boolean
    Friend Dns_Chache As List(Of DNS_Cache_Info)
    Friend ActionStack As List(Of String)
    Friend ClientsReadEnded As Boolean
    Friend DBCharset As String
    Friend CurrServiceSrvIP As String
    Friend Service_Login As String
    Friend Service_Password As String
    Friend SrvAddresses As String
    Friend NeedChangeToolTipState As Boolean
    Friend SelectHTTP_Back As Boolean
    Friend FirstUserState As Boolean
    Friend FilesToUpload As List(Of FilesToUploadInfo)
    Friend DirectMessage As DirectMesageInfo
    Friend PluginsList As List(Of Plugin)
    Friend ActualConfigPath As String
    Friend LastSaveConfig As DateTime
    Friend GlobalStopDB As Boolean
    Friend ConfigInTik As Boolean
    Friend MemUsage As Integer
    Friend NoProcessDHCPLease30seconds As DateTime
    Friend VirtualMachineDetected As Boolean
    Friend ErrorVMI As Boolean
    Friend NeedRefreshTickets As Boolean
    Friend NeedToShoowLicense As Boolean
    Friend NowMB1Presssed As Boolean
    Friend NowMB1Presssed_Long As Boolean
    Friend NowF5Presssed_Long As Boolean
    Friend NowMB2Presssed As Boolean
    Friend NowMB3Presssed As Boolean
    Friend NowF5Presssed As Boolean
    Friend GlobalCtrlDown As Boolean
    Friend GlobalEnterDown As Boolean
    Friend prevGlobalEnterDown As Boolean
    Friend LastPayDay As DateTime
    Friend TodayPayCount As Integer
    Friend BadLicenseChecks As Integer
    Friend ShortMessageAboutDB As DateTime
    Friend PrevMaxTicket As Long
    Friend ConfName As String
    Friend ConfPath As String
    Friend ExitAfterSave As Boolean
    Friend MainFRM_ColSort As Integer
    Friend MainFRM_DirectionSort As Integer
    Friend NoCreateConnectionTracking As Boolean
    Friend UseLocalConfig As Boolean
    Friend GlobalFirstRun As Boolean
    Friend NeedAutoAgentUpdate As Boolean
    Friend TestData As DateTime
    Friend IsWin10 As Boolean
    Friend Stat_OnLine As String
    Friend Stat_On As String
    Friend Stat_OffClients As String
    Friend Stat_Archived As String
    Friend Stat_All As String
    Friend Stat_Reserved As String
    Friend Stat_Masters As String
    Private MyPerm() As Boolean
    Private _MyPermissions As String
    Friend PrevInd As Integer
    Friend PrevInd2 As Integer
    Friend SessionID As String

    ''' <summary>
    ''' Standard system cursor IDs. They select which system cursor SetSystemCursor replaces.
    ''' </summary>
    Friend Const IDC_APPSTARTING As UInteger = 32650
    Friend Const IDC_ARROW As UInteger = 32512
    Friend Const IDC_HAND As UInteger = 32649
    Friend Const IDC_CROSS As UInteger = 32515
    Friend Const IDC_HELP As UInteger = 32651
    Friend Const IDC_IBEAM As UInteger = 32513
    Friend Const IDC_NO As UInteger = 32648
    Friend Const IDC_SIZEALL As UInteger = 32646
    Friend Const IDC_SIZENESW As UInteger = 32643
    Friend Const IDC_SIZENS As UInteger = 32645
    Friend Const IDC_SIZENWSE As UInteger = 32642
    Friend Const IDC_SIZEWE As UInteger = 32644
    Friend Const IDC_UP As UInteger = 32516
    Friend Const IDC_WAIT As UInteger = 32514

    ''' <summary>
    ''' Separator of a message's fields; the handlers rejoin payloads split on it.
    ''' </summary>
    Friend StartParams As Char = ChrW(1)
    Friend EndLine As Char
    Friend NextKeyOffset As Integer

    ''' <summary>
    ''' Takes effect only if called before the first window is created.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="SetProcessDPIAware")> Private Function SetProcessDPIAware() As Boolean
    End Function

    Public Declare Function SetForegroundWindow Lib "user32.dll" (ByVal hwnd As Integer) As Integer
    ''' <summary>
    ''' Hiding is counted, so each HideCaret needs its own ShowCaret. It only affects a caret owned
    ''' by a window of the calling thread.
    ''' </summary>
    Friend Declare Function HideCaret Lib "user32.dll" (ByVal hWnd As IntPtr) As Boolean
    ''' <summary>
    ''' DestIP is in network byte order, as inet_addr returns it. Before the call PhyAddrLen must
    ''' hold the buffer length in bytes, at least 6. After the call it holds the MAC length. A
    ''' return of 0 means success.
    ''' </summary>
    <DllImport("iphlpapi.dll", EntryPoint:="SendARP")> Friend Function SendARP(ByVal DestIP As Integer, ByVal SrcIP As Integer, <Out()> ByVal pMacAddr As Byte(), ByRef PhyAddrLen As Integer) As Integer 'Свединия о MAC адресах
    End Function
    ''' <summary>
    ''' The attributes string is a list of key=value pairs separated by null characters and ended by
    ''' two of them. hwndParent 0 runs without a dialog. A non-zero return means success.
    ''' </summary>
    Friend Declare Function SQLConfigDataSource Lib "ODBCCP32.DLL" (ByVal hwndParent As Integer, ByVal fRequest As Integer, ByVal ByVallpszDriver As String, ByVal ByVallpszAttributes As String) As Integer

    ''' <summary>
    ''' Passing 0 releases the lock. Only one window can be locked at a time, so a second lock fails
    ''' until the first is released.
    ''' </summary>
    Friend Declare Function LockWindowUpdate Lib "user32" (ByVal hWnd As Integer) As Integer

    Friend Declare Function GetCursorPos Lib "user32" (ByRef lpPoint As POINTAPI) As Boolean

    ''' <summary>
    ''' Each DC from GetWindowDC must be returned through ReleaseDC with the same hWnd.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="GetWindowDC")> Friend Function GetWindowDC(ByVal hWnd As IntPtr) As IntPtr
    End Function
    <DllImport("user32.dll", EntryPoint:="ReleaseDC")> Friend Function ReleaseDC(ByVal hWnd As IntPtr, ByVal hDC As IntPtr) As Integer
    End Function
    ''' <summary>
    ''' The native RECT is left, top, right, bottom. The Rectangle's Width and Height fields
    ''' therefore receive the right and bottom screen coordinates, not sizes. Subtract X and Y to
    ''' get the size.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="GetWindowRect")> Private Function GetWindowRectWin(ByVal hWnd As IntPtr, ByRef lpRect As Rectangle) As Integer
    End Function

    ''' <summary>
    ''' The system takes ownership of hCursor and destroys it, so a handle passed here must not be
    ''' reused or freed. The replacement applies to every program in the session until the system
    ''' cursors are reloaded.
    ''' </summary>
    Friend Declare Function SetSystemCursor Lib "user32.dll" (ByVal hCursor As IntPtr, ByVal id As Integer) As Boolean
    Friend Declare Function LoadCursorFromFile Lib "user32.dll" Alias "LoadCursorFromFileA" (ByVal lpFileName As String) As IntPtr
    Friend Declare Function SendMessage Lib "user32.dll" Alias "SendMessageA" (ByVal hwnd As IntPtr, ByVal wMsg As UInt32, ByVal wParam As Int32, ByVal lParam As Int32) As IntPtr

#Region "SetThreadExecutionState"

    ''' <remarks>Prevent Windows shutdown by monitor, or put into sleep.</remarks>
    <System.Runtime.InteropServices.DllImportAttribute("kernel32.dll", EntryPoint:="SetThreadExecutionState", ExactSpelling:=True, CharSet:=Runtime.InteropServices.CharSet.Unicode)> Friend Function SetThreadExecutionState(ByVal esFlags As Integer) As Boolean
    End Function
#End Region

#Region "QueryFullProcessImageName"

    ''' <summary>
    ''' size goes in as the StringBuilder capacity in characters. It comes back as the number of
    ''' characters written, without the terminating null.
    ''' </summary>
    <DllImport("kernel32.dll")> Private Function QueryFullProcessImageName(hprocess As IntPtr, dwFlags As Integer, lpExeName As System.Text.StringBuilder, ByRef size As Integer) As Boolean
    End Function

    ''' <summary>
    ''' A non-zero handle from here must be released with the IntPtr CloseHandle below. Zero means
    ''' the process could not be opened.
    ''' </summary>
    <DllImport("kernel32.dll")> Private Function OpenProcess(dwDesiredAccess As ProcessAccessFlags, bInheritHandle As Boolean, dwProcessId As Integer) As IntPtr
    End Function

    <DllImport("kernel32.dll")> Private Function CloseHandle(hHandle As IntPtr) As Boolean
    End Function

#End Region

    ''' <summary>
    ''' lvi is passed as a pointer. For LVM_SETITEMSTATE, wParam is the item index, and -1 applies
    ''' state and stateMask to every item.
    ''' </summary>
    Friend Declare Function SendMessageLVI Lib "user32.dll" Alias "SendMessageA" (ByVal hWnd As Integer, ByVal msg As Integer, ByVal wParam As Integer, ByRef lvi As LVITEM) As Integer
    <DllImport("Ws2_32.dll", EntryPoint:="inet_addr")> Friend Function inet_addr(ByVal ipAddress As String) As Integer 'Convert IP -> Integer
    End Function
    ''' <summary>
    ''' Stops the thread at once. Its Finally blocks do not run, and any locks it holds stay taken.
    ''' </summary>
    <DllImport("kernel32.dll", EntryPoint:="TerminateThread")> Friend Function TerminateThread(ByVal hThread As IntPtr, ByVal exitcode As Integer) As UInt32
    End Function
    Friend Declare Function CloseHandle Lib "Kernel32.dll" (ByVal hObject As Integer) As Integer

    ''' <summary>
    ''' A non-zero result is a thread handle that must be closed with CloseHandle.
    ''' </summary>
    Friend Declare Function OpenThread Lib "kernel32" (ByVal dwDesiredAccess As Integer, ByVal bInheritHandle As Integer, ByVal dwThreadId As Integer) As Integer
    Friend Declare Function GetSystemMetrics Lib "user32" (ByVal nIndex As Integer) As Integer

    Friend Declare Function LockWindowUpdate Lib "user32.dll" (ByVal ByValhWndLock As Long) As Boolean
    Private Declare Function GetForegroundWindowWin Lib "user32.dll" Alias "GetForegroundWindow" () As IntPtr

    Private Declare Function GetWindowLong Lib "user32" Alias "GetWindowLongA" (ByVal hwnd As IntPtr, ByVal nIndex As Integer) As Integer
    <DllImport("user32.dll", EntryPoint:="SetWindowLong")> Private Function SetWindowLong(ByVal hWnd As IntPtr, ByVal nIndex As Integer, ByVal dwNewLong As Integer) As Integer
    End Function
    ''' <summary>
    ''' The window calls the delegate through a native pointer, so the delegate must stay referenced
    ''' in a field for as long as the window is subclassed. Once it is collected, the next message
    ''' crashes the process.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="SetWindowLongPtr", SetLastError:=True)> Private Function SetWindowLongPtr(hWnd As IntPtr, nIndex As Integer, newProc As WndProcDelegate) As IntPtr
    End Function
    <DllImport("user32.dll", EntryPoint:="CallWindowProc", SetLastError:=True)> Private Function CallWindowProc(lpPrevWndFunc As IntPtr, hWnd As IntPtr, Msg As UInteger, wParam As IntPtr, lParam As IntPtr) As IntPtr
    End Function

    ''' <summary>
    ''' countBytesFileInfo must be the marshalled size of SHFILEINFO. When the flags ask for an
    ''' icon, the returned hIcon must be freed with DestroyIcon.
    ''' </summary>
    <DllImport("Shell32.dll", EntryPoint:="SHGetFileInfo")> Friend Function SHGetFileInfo(ByVal drivePath As String, ByVal attributes As FileAttributes, ByRef fileInfo As SHFILEINFO, ByVal countBytesFileInfo As UInteger, ByVal flags As ShellFileInfoFlags) As IntPtr
    End Function

#Region "Globals"
    ''' <summary>
    ''' Index of the window style for GetWindowLong and SetWindowLong. GWL_EXSTYLE (-20) reads the
    ''' extended style.
    ''' </summary>
    Friend Const GWL_STYLE As Integer = -16
    Friend Const GW_CHILD As Integer = 5
    Friend Const LVS_EX_THEME As Integer = &H2000000
    ''' <summary>
    ''' LVM_FIRST + 54. wParam is the mask of style bits to change and lParam holds their new
    ''' values. Bits outside the mask stay as they are.
    ''' </summary>
    Friend Const LVM_SETEXTENDEDLISTVIEWSTYLE = 4150
    ''' <summary>
    ''' LVM_FIRST + 55.
    ''' </summary>
    Friend Const LVM_GETEXTENDEDLISTVIEWSTYLE = 4151
    Friend Const LVS_EX_GRIDLINES As Integer = 1
    ''' <summary>
    ''' &amp;H10000. The list view paints off-screen, which removes flicker during frequent redraws.
    ''' </summary>
    Friend Const LVS_EX_DOUBLEBUFFER As Integer = 65536

    Friend Const LVBKIF_SOURCE_HBITMAP = &H1
    ''' <summary>
    ''' LVM_FIRST + 138. lParam points to an LVBKIMAGE structure.
    ''' </summary>
    Friend Const LVM_SETBKIMAGE = 4234

#End Region

    ''' <summary>
    ''' Column numbers in the user table. Every constant here must track the column order the table
    ''' is built with. ClientRx and ClientTx (50, 51) are separate from the current-speed columns 58
    ''' and 59.
    ''' </summary>
    Friend Const ClientRx As Integer = 50 ' Скорость скачивания
    Friend Const ClientTx As Integer = 51 ' Скорость загрузки
    Friend Const User_BillTraffic As Integer = 45
    Friend Const ClientDate_1 As Integer = 11
    Friend Const ClientDate_2 As Integer = 12

    Friend Const User_RxCurrSpeed As Integer = 58 ' Колонка обновления
    Friend Const User_TxCurrSpeed As Integer = 59 ' Колонка обновления
    Friend Const User_InBandwidth As Integer = 31
    Friend Const User_OutBandwidth As Integer = 32

    Friend Const User_ClientGroup As Integer = 8
    Friend Const User_BillBall As Integer = 48 'Состояние
    Friend Const User_BillState As Integer = 25 'Состояние

    Friend Const User_IsDialIn As Integer = 75 'Dial In

    ''' <summary>
    ''' Same index as User_ClientGroup (8), so both names address one column.
    ''' </summary>
    Friend Const User_GroupName As Integer = 8

    Friend Const User_IPAddr As Integer = 2
    Friend Const User_ClientIP As Integer = 61

    Friend Const User_LastTraffActive As Integer = 68
    Friend Const User_LastAnyTraffActive As Integer = 78

    Friend Const User_Currency As Integer = 63

    Friend Const User_Group As Integer = 7
    Friend Const User_Credit As Integer = 65
    Friend Const User_AttrPart As Integer = 77

    Friend Const User_BandwidthDef As Integer = 30

    Friend Const User_Cash0 As Integer = 22
    Friend Const User_Cash As Integer = 23
    Friend Const User_Note As Integer = 1
    Friend Const User_Active As Integer = 44
    Friend Const User_Blocked As Integer = 43
    Friend Const User_MAC As Integer = 4
    Friend Const User_Login As Integer = 5
    Friend Const User_Password As Integer = 6

    Friend ONUsers As Integer
    Friend ONLineUsers As Integer
    Friend SpeedIn As Long
    Friend SpeedOut As Long
    Friend CurLoadRX As Long
    Friend CurLoadTX As Long
    Friend MaxLineRX As Long
    Friend MaxLineTX As Long
    Friend AllTrafIn As Decimal
    Friend AllTrafOut As Decimal
    Friend AllBal As Decimal
    Friend Dolg As Decimal
    Friend PaysInCurMonth As Decimal
    Friend CurPayMonth As Date
    Friend SpentMoney As Decimal
    Friend Archived As Integer
    Friend MastersCount As Integer
    ''' <summary>
    ''' Double-quote character, Chr(34).
    ''' </summary>
    Private Const Sep34 As Char = ControlChars.Quote

    Friend LastTryDBConnetc As Date 'Последнее время пробы авторизаци в БД Radius
    Friend LastSuccessDBConnect As Boolean 'Последняя попытка вседда остается в этом бите
    Friend GlobalBrakeCurAction As Boolean 'Истекло время завиcшего действия - все фоновые процессы желательно отменить
    Private FNT As System.Drawing.Font

    Friend ReReadTypesOnMap As Boolean 'Необходимо перечитать всё оборудование
    Friend ReReadTemplate As Boolean 'Необходимо перечитать Шаблоны
    Private Const My_TAB As Char = Chr(9)
    Friend SLC3 As New SaveLoadCore3

    ' The privilege of each row of the cashier window's two permission lists (AddKassir), in
    ' the order of the privileges' IDs.
    Friend Cashiers_PrivIDs1() As Integer = Enumerable.Range(0, 14).ToArray 'Касса - привелегии
    Friend Cashiers_PrivIDs2() As Integer = Enumerable.Range(14, 13).ToArray 'Аккаунтс - привелегии

    Friend HostIPCache As List(Of HostCacheItem)
    Friend BadHostsToResolve As List(Of Long)

#Region "Константы"


    Friend Const LVM_FIRST As Integer = &H1000
    ''' <summary>
    ''' LVM_FIRST + 43 = 4139.
    ''' </summary>
    Friend Const LVM_SETITEMSTATE As Integer = LVM_FIRST + 43
    Friend Const LVIS_SELECTED As Integer = &H2
#End Region


    Friend ReadConfigFromTik As Boolean
    Friend LastStartTime As DateTime
    Friend NeedReBalance As Boolean 'Требуется ребалансировка на сервере после сохранения конфига на Микротик
    Friend NoLoadTranslation As Boolean

    Friend NeedToStartTISVC As Boolean
    Friend PrevExtractToDB As DateTime
    Friend NoSave As Boolean 'Делаем «горячее» изменение лога, ибо commit при пошаговом логе тормозит систему!

    Friend BreakSyncOneTime As Boolean 'Пропустить загрузку параметров из Active
    Friend BreakSyncOneTime2 As Boolean 'Пропустить загрузку параметров из Active
    Friend BreakSyncOneTime3 As Boolean 'Пропустить загрузку параметров из Active
    Friend MbillCounter As Integer 'Счетчик длительности услуг - чтобы не создавались таблицы услуг каждый раз
    Friend NeedToInformAboutTickets As Boolean 'Требуется известить о новых тикетах

    Friend ResolvedMAC As String 'Для поиска MAC по устройству
    Friend QIWI_Enabled As Boolean

    Friend NeedToRefresh As Boolean

    Friend OneNoSendToFTP As Boolean 'Только файлы, а не базы
    Friend NowShiftDown As Boolean ' Клавиша Shift в Select
    Friend NowEscaped As Boolean ' Мы уже знаем, что была нажата кнопка ESCAPE

    Friend LastFlowRecieved As Date 'Время последнего отделения данных потока - для проверки ошибок потока

    Friend TemporaruStopActions As Boolean 'делаем запрос в Main на Tick WorkerForm.Show()


    Friend Good_Data_Color As Color = Color.Black
    Friend Bad_Data_Color As Color = Color.Red

    Friend Users_SleepGane As Integer 'Статистика «Засыпающих» пользователей — код включается в свойствах «Дополнительные функции»
    Friend DHCP_POOL As List(Of DHCP)
    Friend ExitInitialized As Boolean 'Выход из программного обеспечения проведен повторно - что бы не делать этого более одного раза
    Friend SMSkeysInitialized As Boolean

    Friend UsersArray As List(Of User)
    Friend MyParams As Settings

    Friend Fee_Thread As Thread
    Friend BG_SQL_Worker As SQL_BG2 'Объявление фоновой задачи
    Friend DB_Thread As Thread 'Поток подключения к БД

    Friend MT_OnOffMonitor As Threading.Thread
    Friend LastCreatedUserTime As Date
    Friend ActivityWindows As List(Of Activity)
    Friend MainFRM As MainForm

    Friend SVC_Connector As ServiceConnector 'Коннектор Службы Agent-to-Agent

    Friend NowSaving As Boolean
    Friend MakeBackUpBeforeUpdate As Boolean

    Friend _TrafItemsCount As Integer
    Friend zCHANCE_Local As String
    Friend TMP_NoReport As Boolean
    Friend _LastCP As Date
    Friend PrevCP As Point
    Friend NowScrolling As Boolean
    Friend BaseTicketTypeCount() As Integer
    Friend DeletedTest As Integer
    Friend LastUpdateUsersStates As DateTime
    Friend USERS_TOTAL As Integer
    Friend UsrParamsParse_BG As List(Of UsrParamsParse)
    Friend UsrsGUID As List(Of Long)
    Friend CREATE_DB_Q() As String
    Friend NeedRefillList As Boolean
    Friend RecentlyDeletedList As New List(Of RecentlyDeleted)
    Private _MyCashier As Settings.CashierInfo

    Friend GlobalArchiveIndex As Integer

    Friend GoodConnections As List(Of Long) 'Список хороших соединений - что бы не делать проверку много раз
    Friend TiksRecalc As Integer

    Private Const GWL_EXSTYLE As Integer = -20
    Private Const WS_EX_TRANSPARENT As Integer = &H20
    Private Const GWL_WNDPROC As Integer = -4
    ''' <summary>
    ''' Returning non-zero for this message skips the background erase, which avoids flicker when
    ''' the control paints its whole area itself.
    ''' </summary>
    Private Const WM_ERASEBKGND As Integer = &H14
    ''' <summary>
    ''' Window procedure that SetWindowLongPtr replaced. Messages that are not handled go to it
    ''' through CallWindowProc, and writing it back ends the subclass.
    ''' </summary>
    Private oldProc As IntPtr
    Friend AutorizedID As String
    Friend AutorizedLogin As String
    Friend ActivatedOnUSB As Boolean 'Активирован на флэш-карту
    Friend LicenseChecked As Boolean
    Friend TimerToDropDown As Object
    Friend BreakFillClinetsList As Boolean
    Friend BaseDate As DateTime
    Private ShowPersonalInfo As Boolean
    Private ShowMoneyStat As Boolean
    ''' <summary>
    ''' An MD5 instance keeps state while hashing, so one shared hasher must not be used by two
    ''' threads at once.
    ''' </summary>
    Private md5Hasher As System.Security.Cryptography.MD5 = System.Security.Cryptography.MD5.Create()
    Friend OptionalNoClearAddUserForm As Boolean

    ''' <summary>
    ''' wParam 0 stops a control from redrawing and 1 resumes it. The control must be invalidated
    ''' after resuming, or the changes do not appear.
    ''' </summary>
    Private Const WM_SETREDRAW As Integer = 11
    Private Const ES_DISABLENOSCROLL As Integer = 8192
    Private Const SPI_SETCLIENTAREAANIMATION As Integer = 4163
    ''' <summary>
    ''' With SB_BOTTOM as wParam, this scrolls a control to its last line.
    ''' </summary>
    Friend Const WM_VSCROLL As Integer = 277
    Friend Const SB_BOTTOM As Integer = 7

    ''' <summary>
    ''' fWinIni 0 changes the setting without writing it to the user profile.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="SystemParametersInfo", SetLastError:=True)> Private Function SystemParametersInfo(ByVal uiAction As Int32, ByVal uiParam As Int32, ByRef pvParam As Int32, ByVal fWinIni As Int32) As Boolean
    End Function

#Region "Регулярное выражение для проверки URL"

    ''' <summary>
    ''' ReadOnly, so the pattern object is shared and never replaced.
    ''' </summary>
    Private ReadOnly UrlRegex As Regex

#End Region
End Module
