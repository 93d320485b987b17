Imports System.Runtime.InteropServices

' Global state of the server: its settings, its clients and the background workers that the
' start creates.
Partial Module Core

#Region "Globals"
    Friend MyParams As Settings
    Friend UsersArray As List(Of User)
    Friend MainFRM As MainForm
    Friend Locked As Boolean
    Friend BILLstartTime As DateTime 'Время последнего перезапуска
    Friend LastMoneyChange As DateTime 'Время последнего изменения AllBal
    Friend ExitInitialized As Boolean 'Выход из программы уже начат
    Friend DBCharset As String
    Friend NO_READ_DHCP_LEASE As Boolean
    Friend NO_SYNC As Boolean
    Friend UNLOCK_V180 As Boolean
    Friend NullTarif As Settings.TarifInfo
    Friend NullGroup As Settings.GroupInfo
    Friend OldTarifGuids As List(Of String())
    Friend PluginsList As List(Of Plugin)
    Friend Good_Data_Color As Color = Color.Black
    Friend Bad_Data_Color As Color = Color.Red
    Friend GlobalCtrlDown As Boolean
    Friend GlobalEnterDown As Boolean
    Friend NowMB1Presssed_Long As Boolean
    Friend BreakFillClinetsList As Boolean
    Friend TimerToDropDown As Object
#End Region

#Region "Background workers"
    ''' <summary>
    ''' Configuration load and save (SaveLoadCore).
    ''' </summary>
    Friend SLC As SaveLoadCore
    ''' <summary>
    ''' Fee processing (FeeMonitor).
    ''' </summary>
    Friend BG_Fee As FeeMonitor
    ''' <summary>
    ''' The database writer threads (DBExport.Go0/Go2); Reconnect asks them to reconnect.
    ''' </summary>
    Friend DB_Background As DBExport
    ''' <summary>
    ''' The SQL stack workers (SQL_BG2.ProcessSQL, ProcessSQL1, ProcessSQL2).
    ''' </summary>
    Friend BG_SQL_Worker As SQL_BG2
    ''' <summary>
    ''' The configuration saver and backup thread (SaveCFG_BG).
    ''' </summary>
    Friend SaveCFGcore As SaveCFG_BG
    ''' <summary>
    ''' One entry per running router thread.
    ''' </summary>
    Friend MT_ThreadController As List(Of MT_ControllerObject)
    ''' <summary>
    ''' The licence device engine.
    ''' </summary>
    Friend DevEngine As DevInfo_New
    ''' <summary>
    ''' The web cabinet writer (NewWeb).
    ''' </summary>
    Friend NW As NewWeb
    ''' <summary>
    ''' The TrafInspector link (TIBG_Class).
    ''' </summary>
    Friend BG_TI As TIBG_Class
#End Region

#Region "Win32"
    Friend Declare Function LockWindowUpdate Lib "user32" (ByVal hWnd As Integer) As Integer
    Private Declare Function GetForegroundWindowWin Lib "user32.dll" Alias "GetForegroundWindow" () As IntPtr
    Friend Declare Function SetSystemCursor Lib "user32.dll" (ByVal hCursor As IntPtr, ByVal id As Integer) As Boolean
    Friend Declare Function SendMessageLVI Lib "user32.dll" Alias "SendMessageA" (ByVal hWnd As Integer, ByVal msg As Integer, ByVal wParam As Integer, ByRef lvi As LVITEM) As Integer
    <DllImport("user32.dll", EntryPoint:="GetWindowDC")> Friend Function GetWindowDC(ByVal hWnd As IntPtr) As IntPtr
    End Function
    <DllImport("user32.dll", EntryPoint:="ReleaseDC")> Friend Function ReleaseDC(ByVal hWnd As IntPtr, ByVal hDC As IntPtr) As Integer
    End Function
    ''' <summary>
    ''' The native RECT is left, top, right, bottom: Width and Height receive the right and bottom
    ''' coordinates.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="GetWindowRect")> Private Function GetWindowRectWin(ByVal hWnd As IntPtr, ByRef lpRect As Rectangle) As Integer
    End Function
#End Region

End Module
