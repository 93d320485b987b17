Imports System.Threading

' Flags of the server's workers: the lists the consoles must be sent again, the worker objects
' and threads that the start creates, and the state of the system checks.
Partial Module Core

#Region "Lists to send to the consoles again"
    Friend NeedToResend_Activation As Boolean
    Friend NeedToResend_AgentParams As Boolean
    Friend NeedToResend_Cashiers As Boolean
    Friend NeedToResend_CreateUsersParams As Boolean
    Friend NeedToResend_DelayedFees As Boolean
    Friend NeedToResend_Denys As Boolean
    Friend NeedToResend_Groups As Boolean
    Friend NeedToResend_Integrity As Boolean
    Friend NeedToResend_Lans As Boolean
    Friend NeedToResend_Masters As Boolean
    Friend NeedToResend_MoneyAccounts2 As Boolean
    Friend NeedToResend_NetActivityMasters As Boolean
    Friend NeedToResend_Params2 As Boolean
    Friend NeedToResend_Permissions As Boolean
    Friend NeedToResend_Pools As Boolean
    Friend NeedToResend_Reservs As Boolean
    Friend NeedToResend_SMStemplates As Boolean
    Friend NeedToResend_Scripts As Boolean
    Friend NeedToResend_Shortcuts As Boolean
    Friend NeedToResend_Statuses As Boolean
    Friend NeedToResend_Stock As Boolean
    Friend NeedToResend_StockTypes As Boolean
    Friend NeedToResend_Tarifs As Boolean
    Friend NeedToResend_Telnets As Boolean
    Friend NeedToResend_TempUsers As Boolean
    Friend NeedToResend_Templates As Boolean
    Friend NeedToResend_Toponyms As Boolean
    Friend NeedToResend_Turbos As Boolean
    Friend NeedToResend_WEB_Templates As Boolean
    Friend NeedToUpdate_LiqPays As Boolean
    Friend NeedToUpdate_Params As Boolean
    Friend NeedToUpdate_PaymentParams As Boolean
    Friend NeedToUpdate_Yandexes As Boolean
#End Region

#Region "Workers"
    Friend Agent As AgentBG
    Friend BG_Mailing As Mail_BG
    Friend BG_SMS_Read As SMS_BG_Read
    Friend Skat As Skat_BG
    Friend SVC_States_Thread_Obj As Waiter_BG
    Friend WinCore As WinCoreClass
    Friend SaveBG_Thread As Thread
    Friend POP3_Read_Thread As Thread
    Friend Skat_Thread As Thread
    Friend BG_SMS_Read_Thread As Thread
    Friend DB_Thread2 As Thread
    Friend UserSide_Thread As Thread
    Friend SVC_States_Thread As Thread
#End Region

#Region "State"
    ''' <summary>
    ''' Clients moved to the archive (removed clients).
    ''' </summary>
    Friend RemovedUsers As New List(Of User)
    Friend DirectMessages As New List(Of DirectMesageInfo)
    Friend NullConnection As Settings.Connection
    Friend NeedToRemove_Users As New List(Of Long)
    ''' <summary>
    ''' The database error of the last read of the clients, or "".
    ''' </summary>
    Friend ConnectDBerrorOnReadUsers As String = ""
    Friend IntegrityCheckFiled As Boolean
    Friend IntegrityBadFile As String = ""
    Friend ExecutablePath As String = ""
    Friend ExecutableFile As String = ""
    Friend BaseConsoleColor As ConsoleColor = ConsoleColor.Gray
    Friend LastPingState As Boolean
    Friend NowReadNewGoodHosts As Boolean
    Friend TemporaryStopNetworkAction As Boolean
    Friend CPUcoreCalculated As Boolean
    Friend NEW_ADMIN As Boolean
    Friend NO_SAVE_ON_THIS_EXIT As Boolean
    Friend NO_SYSTEM_ADRDRESS_LISTS As Boolean
    Friend DOCKER_MODE As Boolean
    Friend MODEM_LOG As Boolean
#End Region

End Module
