Imports System.Threading

' Names from the server's core that the settings model shared with the server (linked from 003:
' Settings*, SQL*, SQL_BG2, SaveLoadCore3, TelnetConnections, MikroTikObjects.ConnectState.vb) uses. The
' console is a client: it holds no router connections, runs no billing and writes neither the
' web cabinet's configuration nor RADIUS. Its settings are never Initialized and its router list
' (MyParams.MTikObjects) stays empty, so the model's router work does not run here; the server's
' switches below keep their defaults, and the router objects (MikroTikObjects, SyncStates)
' are declared with the members the model names and never created by the console. So are the
' server's fee worker (BG_Fee), its terminal server (SVCc), its router and resolver threads
' and its device engine (DevEngine): the model uses them only once the settings are Initialized
' or when they exist, and the console neither initializes its settings nor creates them.
Partial Module Core
    ''' <summary>
    ''' The text encoding of the XML the console writes for the server (SaveLoadCore3).
    ''' </summary>
    Friend Enc As New Text.UTF8Encoding(False)
    ''' <summary>
    ''' The characters an IP address may hold.
    ''' </summary>
    Friend Const IPGoods As String = "0123456789./"

    ' The server's switches the model reads
    Friend NO_SQL_POOLING As Boolean
    Friend NO_SYNC_BALLANCE As Boolean
    Friend UpdateFirstFree As Boolean
    Friend NeedToUpdate_Params As Boolean
    Friend THREADS_CPU_COUNT As Integer = Environment.ProcessorCount

    ''' <summary>
    ''' The removed clients (MyParams.RemovedUsers), as the server sends them.
    ''' </summary>
    Friend RemovedUsers As New List(Of User)
    ''' <summary>
    ''' The server's unattended-install parameters (Settings.InitInstallParams).
    ''' </summary>
    Friend SILENT_INSTALL_DICT As Dictionary(Of Object, Object)

    ''' <summary>
    ''' A word of the RouterOS API: the word's length in the API's variable-length prefix (one to
    ''' five bytes), then the word, both as code page 1251 characters.
    ''' </summary>
    Friend Function ReturnWithLen(Word As String) As String
        Try
            Dim Enc1251 As Text.Encoding = Text.Encoding.GetEncoding(1251)
            Dim L As Integer = Enc1251.GetByteCount(Word)
            Dim Prefix As Byte()
            If L < &H80 Then
                Prefix = {CByte(L)}
            ElseIf L < &H4000 Then
                Prefix = {CByte((L >> 8) Or &H80), CByte(L And &HFF)}
            ElseIf L < &H200000 Then
                Prefix = {CByte((L >> 16) Or &HC0), CByte((L >> 8) And &HFF), CByte(L And &HFF)}
            ElseIf L < &H10000000 Then
                Prefix = {CByte((L >> 24) Or &HE0), CByte((L >> 16) And &HFF), CByte((L >> 8) And &HFF), CByte(L And &HFF)}
            Else
                Prefix = {&HF0, CByte((L >> 24) And &HFF), CByte((L >> 16) And &HFF), CByte((L >> 8) And &HFF), CByte(L And &HFF)}
            End If
            Return Enc1251.GetString(Prefix) & Word
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' The client's address record with the MAC (as a number), and its index in AccIndex.
    ''' </summary>
    Friend Function FindMACIndex(USR As User, MAC As Long, Optional ByRef AccIndex As Integer = -1) As Settings.IP_MAC_Info
        Try
            For i = USR.Autorize.IP_MAC.Count - 1 To 0 Step -1
                Dim ForIP = USR.Autorize.IP_MAC(i)
                If IsNothing(ForIP) Then Continue For
                If ForIP.MAC_INT = MAC Then AccIndex = i : Return ForIP
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Whether the address lies in one of the pools marked white.
    ''' </summary>
    Friend Function CheckIsWhiteIP(IP_Obj As Settings.IP_MAC_Info) As Boolean
        Try
            If Not IP_Obj.IsCorrectIP Then Return False
            Dim IP_Long As Long = ConvertIPtoINT2(IP_Obj.IP)
            For Each Pool As DHCPpool In MyParams.DHCPPools
                If IsNothing(Pool) OrElse Not Pool.IsWhitePool Then Continue For
                For Each Range As IPRange In Pool.Ranges
                    If IP_Long >= Range.IP1 And IP_Long <= Range.IP2 Then Return True
                Next
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return False
    End Function

    Friend Function IsWin() As Boolean
        Return Environment.OSVersion.Platform = PlatformID.Win32NT
    End Function

    ''' <summary>
    ''' The short pause between two telnet reads or writes.
    ''' </summary>
    Friend Sub SomeDelay()
        Thread.Sleep(1)
    End Sub

    ''' <summary>
    ''' Queues a command for a router: a priority command goes before the first ordinary one.
    ''' </summary>
    Friend Sub AddToActionStack(Action As DelayedAction2, MTikObj As MikroTikObjects)
        Try
            If IsNothing(Action) Or IsNothing(MTikObj) Then Exit Sub
            SyncLock MTikObj.DelayedActions2
                Dim At As Integer = If(Action.Priority, MTikObj.DelayedActions2.FindIndex(Function(A) Not A.Priority), -1)
                If At < 0 Then MTikObj.DelayedActions2.Add(Action) Else MTikObj.DelayedActions2.Insert(At, Action)
            End SyncLock
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    ''' <summary>
    ''' The web cabinet's configuration is written by the server when its settings change; the
    ''' console has none to write.
    ''' </summary>
    Friend Sub WriteWEBConfig(Optional WaitForEnd As Boolean = False)
    End Sub
    ''' <summary>
    ''' Runs a command over the SSH session (connecting it first) and returns its output, or its
    ''' error text when it wrote nothing else.
    ''' </summary>
    Friend Function SendToSSH(Client As Renci.SshNet.SshClient, Command As String) As String
        Try
            If Not Client.IsConnected Then Client.Connect()
            Using C = Client.RunCommand(Command)
                If String.IsNullOrEmpty(C.Result) AndAlso Not String.IsNullOrEmpty(C.Error) Then Return C.Error
                Return C.Result
            End Using
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
        Return ""
    End Function

#Region "The server's work on clients"
    ' The server turns clients' TV services on and off (its service worker, WorkWithServicesInfo),
    ' writes them to RADIUS, writes fees off and runs the money accounts' triggers and messages.
    ' The model calls these when a client's or a money account's state changes; on the console
    ' that state arrives from the server, which has done this work already, and the console asks
    ' the server for such work by command, so these do nothing here.
    Friend Sub ProcessSmotreshkaEnable(Usr As User, SVC As Settings.CustomServiceInfo, FromSync As Boolean)
    End Sub
    Friend Sub ProcessSmotreshkaDisable(Usr As User, SVC As Settings.CustomServiceInfo, FromSync As Boolean, Quiet As Boolean)
    End Sub
    Friend Sub ProcessOmegaEnable(Usr As User, SVC As Settings.CustomServiceInfo, FromSync As Boolean)
    End Sub
    Friend Sub ProcessOmegaDisable(Usr As User, SVC As Settings.CustomServiceInfo, FromSync As Boolean)
    End Sub
    Friend Sub ProcessTV24hEnable(Usr As User, SVC As Settings.CustomServiceInfo, Handler As CurServiceInfo)
    End Sub
    Friend Sub ProcessTV24hDisable(Usr As User, SVC As Settings.CustomServiceInfo, Handler As CurServiceInfo)
    End Sub
    Friend Sub ProcessTrinityEnable(Usr As User, SVC As Settings.CustomServiceInfo, ServiceType As Settings.CustomServiceInfo.ServiceTypeInfo)
    End Sub
    Friend Sub ProcessTrinityDisable(Usr As User, SVC As Settings.CustomServiceInfo, ServiceType As Settings.CustomServiceInfo.ServiceTypeInfo)
    End Sub
    Friend Sub ProcessProstoEnable(Usr As User, SVC As Settings.CustomServiceInfo, FromSync As Boolean)
    End Sub
    Friend Sub ProstoEnableUser(Usr As User)
    End Sub
    Friend Sub ProstoDisableUser(Usr As User)
    End Sub
    Friend Sub ProcessMegogoEnable(Usr As User, SVC As Settings.CustomServiceInfo, FromSync As Boolean)
    End Sub
    Friend Sub MegogoEnableUser(Usr As User, SVC As Settings.CustomServiceInfo)
    End Sub
    Friend Sub MegogoDisableUser(Usr As User, SVC As Settings.CustomServiceInfo)
    End Sub
    Friend Sub Process_IPTVPORTAL_Enable(Usr As User, SVC As Settings.CustomServiceInfo, FromSync As Boolean)
    End Sub
    Friend Sub Process_IPTVPORTAL_Disable(Usr As User, SVC As Settings.CustomServiceInfo, FromSync As Boolean)
    End Sub
    Friend Sub ProcessZajzevEnable(Usr As User, SVC As Settings.CustomServiceInfo, Upload As Boolean)
    End Sub
    Friend Sub ProcessZajzevDisable(Usr As User)
    End Sub
    Friend Sub ProcessWinkEnable(Usr As User, SVC As Settings.CustomServiceInfo, Tel As String)
    End Sub
    Friend Sub ProcessWinkDisable(Usr As User, SVC As Settings.CustomServiceInfo, Tel As String)
    End Sub
    Friend Sub InsertUserToRADIUS(Usr As User)
    End Sub
    Friend Sub ClearUserInRADIUS(Usr As User)
    End Sub
    Friend Sub InitFee(Usr As User, Reason As Integer)
    End Sub
    Friend Sub AddCheckUnblock(Usr As User)
    End Sub
    Friend Sub SendMoneyAccInfo(MoneyAcc As Settings.MoneyAccountInfo)
    End Sub
    Friend Sub Trigger_MoneyAccReplanish(MoneyAcc As Settings.MoneyAccountInfo)
    End Sub
    Friend Sub UpdateSMSservicePayment(Optional Usrs As List(Of User) = Nothing)
    End Sub
    ' The server's form of a service's enable and disable (its service worker,
    ' WorkWithServicesInfo.Go); the console's own form (by the service's GUID) asks the server.
    Friend Sub ProcessServiceEnable(SVC As Settings.CustomServiceInfo, Usr As User, NoPay As Boolean, Forced As Boolean, Initiator As InitiatorType, InitiatorGUID As Long, ForceScripts As Boolean, Quantity As Decimal, NoWaitCash As Boolean, StartCost As Single, FromTariff As Settings.TarifInfo)
    End Sub
    Friend Sub ProcessServiceDisable(SVC As Settings.CustomServiceInfo, Usr As User, ForceScripts As Boolean, WithLog As Boolean, Initiator As InitiatorType, InitiatorGUID As Long, NoReturnMoney As Boolean, Quiet As Boolean, NoWaitCash As Boolean, NoWaitCash2 As Boolean)
    End Sub
#End Region

#Region "The server's workers"
    ''' <summary>
    ''' The server's fee worker; Nothing on the console.
    ''' </summary>
    Friend BG_Fee As FeeMonitor
    ''' <summary>
    ''' The server's end of the terminals' protocol and the terminals connected to it; the console
    ''' is a terminal itself (SVC_Connector).
    ''' </summary>
    Friend SVCc As ServiceBG
    Friend ConnectedTerminals As New List(Of Settings.ConnectedTerminalInfo)
    ''' <summary>
    ''' The server's router threads; Nothing on the console.
    ''' </summary>
    Friend MT_ThreadController As List(Of MT_ControllerObject)
    ''' <summary>
    ''' The server's device engine; Nothing on the console.
    ''' </summary>
    Friend DevEngine As DevInfo_New
    ''' <summary>
    ''' The server's threads that look up the host names of flow addresses, and their cache.
    ''' </summary>
    Friend ResolverThreadsPool As New List(Of ResolverClass)
    Friend ResolveCache As New List(Of HostItem)

    ''' <summary>
    ''' The router thread that serves the fewest routers, or Nothing when there is none.
    ''' </summary>
    Friend Function GetMinLoadedMT_Thread() As MT_ControllerObject
        Dim Result As MT_ControllerObject = Nothing
        If IsNothing(MT_ThreadController) Then Return Nothing
        For Each TC As MT_ControllerObject In MT_ThreadController.ToArray
            If IsNothing(TC) OrElse IsNothing(TC.MT_Base_Obj) Then Continue For
            If IsNothing(Result) OrElse TC.MT_Base_Obj.MT_Objs.Count < Result.MT_Base_Obj.MT_Objs.Count Then Result = TC
        Next
        Return Result
    End Function

    Friend MustInherit Class FeeMonitor
        Friend Enum AddSubscrFeeOptionsInfo
            StandartFee = 0
            PortFee = 1
            Service = 2
        End Enum
        Friend MustOverride Function AddNextTariffSubscrFee(Usr As User, MyTariff As Settings.TarifInfo, LastFeeDate As Date, AddOptions() As AddSubscrFeeOptionsInfo, RealAdd As Boolean, DaysInLastMonthWithNegativeBallance2 As List(Of Date), DaysInLastMonthWithPositiveBallance2 As List(Of Date)) As User.BillingInfo.ScheduledPayingInfo()
        Friend MustOverride Function GetPrevServiceFeeDateFromDate(Usr As User, MyService As Settings.CustomServiceInfo, LastFeeDate As Date, Optional AlwaysPrevMonth As Boolean = False) As Date
        ''' <summary>
        ''' A service's next fee date and its fee entry, as the client record's reader asks for
        ''' them while it builds a client (BG_Fee is Nothing here): the console's own schedule
        ''' functions answer and add no fee.
        ''' </summary>
        Friend Shared Function GetNextServiceFeeDateFromDate(Usr As User, MyService As Settings.CustomServiceInfo, LastFeeDate As Date, DaysInLastMonthWithNegativeBallance2 As List(Of Date), DaysInLastMonthWithPositiveBallance2 As List(Of Date), Optional ForceNextDate As Boolean = False, Optional TIND As Settings.TarifInfo = Nothing) As Date
            Return Core.GetNextServiceFeeDateFromDate(Usr, MyService, LastFeeDate)
        End Function
        Friend Shared Function CheckServiceFeeExist(Usr As User, SVC As Settings.CustomServiceInfo, DaysInLastMonthWithNegativeBallance2 As List(Of Date), DaysInLastMonthWithPositiveBallance2 As List(Of Date), Optional NoAdd As Boolean = False, Optional ReturnRealPaySize As Boolean = False, Optional PersonalFeeDate As Date = Nothing, Optional SVC_Handler As CurServiceInfo = Nothing) As User.BillingInfo.ScheduledPayingInfo
            Return Core.CheckServiceFeeExist(Usr, SVC)
        End Function
    End Class

    Friend MustInherit Class ServiceBG
        Friend MustOverride Sub Send(ConnectedAgent As Settings.ConnectedTerminalInfo, Cmd As String, ParamArray Params() As String)
        Friend Property NeeedToResend_Templates As Boolean
    End Class

    Friend MustInherit Class DevInfo_New
        Friend MustOverride Sub EnumDev()
    End Class

    ''' <summary>
    ''' A router thread: the MT_Base that serves the routers and its thread.
    ''' </summary>
    Friend Class MT_ControllerObject
        Friend MT_Base_Obj As MT_Base
        Friend MT_Base_Thread As Threading.Thread

        Friend Sub New(MT_Base_Obj_ As MT_Base, MT_Base_Thread_ As Threading.Thread)
            MT_Base_Obj = MT_Base_Obj_
            MT_Base_Thread = MT_Base_Thread_
        End Sub
    End Class

    ''' <summary>
    ''' The routers one router thread serves. The console polls no router.
    ''' </summary>
    Friend Class MT_Base
        Friend MT_Objs As New List(Of MikroTikObjects)
        Friend Sub Go()
        End Sub
    End Class

    ''' <summary>
    ''' A thread that looks up host names. The console starts none.
    ''' </summary>
    Friend Class ResolverClass
        Friend ParentThread As Thread
        Friend StopThis As Boolean
        Friend Sub Go()
        End Sub
    End Class
#End Region
End Module

''' <summary>
''' Free memory in MiB (SQL's memory check while reading large results): -1 when unknown.
''' </summary>
Module Core_Win
    Friend Function GetWinFreeMem() As Single
        Try
            Return CSng(CLng(New Microsoft.VisualBasic.Devices.ComputerInfo().AvailablePhysicalMemory) \ 1048576)
        Catch ex As Exception
        End Try
        Return -1
    End Function
End Module

Module Core_Unix
    Friend Function GetUnixFreeMem() As Single
        Try
            For Each Line As String In IO.File.ReadAllLines("/proc/meminfo")
                If Line.StartsWith("MemAvailable:") Then Return CSng(CLng(Line.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)(1)) \ 1024)
            Next
        Catch ex As Exception
        End Try
        Return -1
    End Function

    ''' <summary>
    ''' Sets a thread's apartment state before it starts; a failure is logged.
    ''' </summary>
    Friend Sub WinSetApartmentState(CurThread As Thread, ApartmentState As ApartmentState)
        Try
            CurThread.SetApartmentState(ApartmentState)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
End Module

Namespace ZentaLia
    Partial Class MikroTikObjects
        Friend MyConnection As Settings.Connection
        Friend MT_Sync As SyncStates
        Friend NeedToSync As Boolean
        Friend DelayedActions As New List(Of Text.StringBuilder)
        Friend DelayedActions2 As New List(Of DelayedAction2)
        Friend ActionStack As New List(Of String)
        Friend ServerIPList As New List(Of String)
        ''' <summary>
        ''' The server's API session with the router; Nothing on the console.
        ''' </summary>
        Friend MTik As MikroTik
    End Class

    ''' <summary>
    ''' A router's API session on the server: whether it is logged in, and the router's version.
    ''' </summary>
    Friend MustInherit Class MikroTik
        Friend Class VerInfo
            Friend MajorVer As Integer
            Friend MinorVer As Integer
        End Class
        Friend Ver As VerInfo
        Friend MustOverride ReadOnly Property LogedIn As Boolean
    End Class

    ''' <summary>
    ''' A router's synchronisation on the server: whether it runs, and the parts a partial run
    ''' limits itself to.
    ''' </summary>
    Friend Class SyncStates
        Friend Enum SyncActions
            OnlyQueueTree
            OnlyFirewallFilters
            OnlyNAT
            OnlyAdrList
            OnlyPools
            OnlyLansLists
        End Enum
        Friend SyncStarted As Boolean
        Friend OnlyActionList As New List(Of SyncActions)
    End Class
End Namespace
