Imports System.IO
Imports System.Text
Imports System.Threading

' Router objects and their threads, router API log, login/contract generation for new clients,
' and the switches that turn parts of the router sync off.
Partial Module Core

#Region "Switches and shared state of the router sync"
    ' Each switch turns one part of the router sync off; all are off unless something sets them.
    Friend NO_ADDRESS_LISTS As Boolean
    Friend NO_NAT As Boolean
    Friend NO_FIREWALL As Boolean
    Friend NO_DELAYED_SEND As Boolean
    Friend NO_ACL As Boolean
    Friend NEW_BALLANCE_MODE As Boolean
    Friend TESTBALANCE As Boolean
    ''' <summary>
    ''' Set while a BadHosts/GoodHosts register is being read, so a second reading is not started.
    ''' </summary>
    Friend NowBadHostReading As Boolean
    Friend NowGoodHostReading As Boolean
    ''' <summary>
    ''' GUIDs of the routers the BadHosts list is being loaded to right now.
    ''' </summary>
    Friend BadHostsNowLoadToTiks As New List(Of Long)
    ''' <summary>
    ''' Traffic rate of a flow (in the flow monitor's speed units, about kbit/s) above which the
    ''' client counts as active on the router.
    ''' </summary>
    Friend ActivityThreshold2 As Long = 1
#End Region

    ''' <summary>
    ''' What happened to a router connection: ReFillMikroTiks brings the router objects in line.
    ''' </summary>
    Friend Enum TikActionInfo
        Add
        Edit
        Remove
    End Enum

    ''' <summary>
    ''' The short pause taken before each write to a router or a terminal.
    ''' </summary>
    Friend Sub SomeDelay()
        Thread.Sleep(1)
    End Sub

    ''' <summary>
    ''' Queues a command sent to a router for its API log (written by ProcessDelayedActions).
    ''' </summary>
    Friend Sub WriteToAPILog(MTObj As MikroTikObjects, Msg As String)
        Try
            If IsNothing(MTObj) Then Exit Sub
            If Not MyParams.UseFullLogs And Not FULL_LOG Then Exit Sub
            SyncLock MTObj.Logs
                MTObj.Logs.Add(Date.Now & " || " & Msg)
            End SyncLock
        Catch ex As Exception
            ErrorToLog(ex, "", True)
        End Try
    End Sub

    ''' <summary>
    ''' Errors of the start sequence go to the log like any other error.
    ''' </summary>
    Friend Sub WriteToStartLog(ex As Exception)
        ErrorToLog(ex, "", True)
    End Sub

    ''' <summary>
    ''' Brings MyParams.MTikObjects in line with MyParams.ConnectParams (one object per
    ''' connection, in the same order), hands each enabled router to a router thread and
    ''' starts or stops the routers' NetFlow listeners.
    ''' Remove drops the objects whose connection is gone; Edit reconnects the router with this
    ''' GUID (0: all routers) with its current settings; Add creates the missing objects.
    ''' </summary>
    Friend Sub ReFillMikroTiks(GUID As Long, Action As TikActionInfo)
        Try
            If IsNothing(MT_ThreadController) Then MT_ThreadController = New List(Of MT_ControllerObject)
            SyncLock MyParams.MTikObjects
                Dim NewList As New List(Of MikroTikObjects)
                For C = 0 To MyParams.ConnectParams.Count - 1
                    Dim Conn As Settings.Connection = MyParams.ConnectParams(C)
                    Dim Obj As MikroTikObjects = FindIndexCore.FindTikIndexFromGUID3(Conn.GUID)
                    If IsNothing(Obj) Then
                        Obj = New MikroTikObjects(New MikroTik(Conn.GUID), New MikroTik(Conn.GUID), New MikroTik(Conn.GUID), New MT_Controller(Nothing), New List(Of StringBuilder), Conn)
                        Obj.Mikro.Parent = Obj
                    ElseIf Action = TikActionInfo.Edit And (GUID = 0 Or GUID = Conn.GUID) Then
                        Obj.MyConnection = Conn
                        If Obj.MTik.Connected Then Obj.MTik.Close()
                    End If
                    NewList.Add(Obj)
                Next
                ' Objects whose connection is gone (or that a configuration read replaced) leave
                ' their threads and close.
                Dim Gone As New List(Of MikroTikObjects)(MyParams.MTikObjects)
                For Each TC In MT_ThreadController
                    Gone.AddRange(TC.MT_Base_Obj.MT_Objs)
                Next
                For Each Obj In Gone
                    If NewList.IndexOf(Obj) < 0 Then
                        For Each TC In MT_ThreadController
                            SyncLock TC.MT_Base_Obj.MT_Objs
                                TC.MT_Base_Obj.MT_Objs.Remove(Obj)
                            End SyncLock
                        Next
                        Obj.MTik.Close()
                    End If
                Next
                MyParams.MTikObjects.Clear()
                MyParams.MTikObjects.AddRange(NewList)
                If MyParams.MTikObjects.Count > 0 Then MyParams.MTikObjects(0).MTik.IamaFirstTik = True
                ' Each router's controller gets its helpers (delayed actions, state sync) before
                ' a router thread runs its Go.
                For Each Obj In MyParams.MTikObjects
                    Obj.Mikro.INIT()
                Next
            End SyncLock
            ' Each enabled router not served by a thread joins the least loaded one, or gets a new
            ' thread while there are fewer threads than Get_THREADS_CPU_COUNT.
            For Each Obj In MyParams.MTikObjects
                If Not Obj.MyConnection.Enabled Then Continue For
                Dim Served As Boolean = False
                For Each TC In MT_ThreadController
                    If TC.MT_Base_Obj.MT_Objs.IndexOf(Obj) > -1 Then Served = True
                Next
                If Served Then Continue For
                Dim LMT = GetMinLoadedMT_Thread()
                If IsNothing(LMT) OrElse MT_ThreadController.Count < Get_THREADS_CPU_COUNT(1) Then
                    Dim NewMTBase As New MT_Base
                    Dim CThread As New Thread(AddressOf NewMTBase.Go)
                    CThread.Name = "MT_Base_" & GetRandomString(8, "0", "1", "2", "3", "4", "5", "6", "7", "8", "9")
                    CThread.IsBackground = True
                    NewMTBase.MT_Objs.Add(Obj)
                    MT_ThreadController.Add(New MT_ControllerObject(NewMTBase, CThread))
                    CThread.Start()
                Else
                    SyncLock LMT.MT_Base_Obj.MT_Objs
                        LMT.MT_Base_Obj.MT_Objs.Add(Obj)
                    End SyncLock
                End If
            Next
            ' Each router taking NetFlow gets its listener on its flow port (and a removed one
            ' loses it).
            CheckFlowThreads()
        Catch ex As Exception
            ErrorToLog(ex, "", True)
        End Try
    End Sub

#Region "New clients: contract, login and password"
    ''' <summary>
    ''' A free contract number (without prefix) for a new client. Fast gives the number after the
    ''' highest one in use; otherwise the numbers are counted from 1 and the first free one is
    ''' taken. N skips that many free numbers, so repeated calls can step through them.
    ''' </summary>
    Friend Function GetFirstFreeContract(Optional Fast As Boolean = True, Optional N As Integer = 0) As String
        Try
            Dim Used As New HashSet(Of Long)
            Dim MaxUsed As Long = 0
            SyncLock UsersArray
                For Each Usr As User In UsersArray
                    If IsNothing(Usr) Then Continue For
                    If Usr.Billing.IsMaster Then Continue For
                    Dim ConStr As String = Usr.PersonalInfo.ContractWithoutPreffix
                    If ConStr.Length > 0 AndAlso ConStr.Length < 19 AndAlso IsNumeric(ConStr) Then
                        Dim ConNum As Long = CLng(ConStr)
                        Used.Add(ConNum)
                        If ConNum > MaxUsed Then MaxUsed = ConNum
                    End If
                Next
            End SyncLock
            If Fast Then Return CStr(MaxUsed + 1 + N)
            Dim Num As Long = 0
            Dim Skipped As Integer = 0
            Do
                Num += 1
                If Used.Contains(Num) Then Continue Do
                If Skipped >= N Then Return CStr(Num)
                Skipped += 1
            Loop
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' With generated logins of the "contract and prefix" kind, the client's login starts with
    ''' its contract prefix; the prefix is added only when the login does not start with it yet.
    ''' </summary>
    Friend Sub CheckLoginPrefix(Usr As User)
        Try
            If MyParams.BillParams.GenCrendals = True And MyParams.GenLoginType = Settings.LoginTypeInfo.LoginEqContractAndPrefix Then
                Dim Prefix As String = Usr.Billing.MyContractPreffix
                If Usr.Autorize.Login.StartsWith(Prefix) = False Then Usr.Autorize.Login = Prefix & Usr.Autorize.Login
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' A new login (unused by any client) and a password, both of random characters from
    ''' CharsToLogin: {login, password}.
    ''' </summary>
    Friend Function GenNewCrendals2() As String()
        Dim Login As String = ""
        Dim Pass As String = ""
        Try
            Do
                Login = GetRandomString(MyParams.LoginLenght, MyParams.CharsToLogin)
            Loop While Not IsNothing(FindUSRindex2(Login))
            Pass = GetRandomString(MyParams.PassLenght, MyParams.CharsToLogin)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return {Login, Pass}
    End Function

    ''' <summary>
    ''' Puts the client into UsersArray once: it leaves the removed clients and a second entry of
    ''' it is dropped. A client not yet listed is added only below the licence's client limit, and
    ''' not at all with OnlyClean. True when the client stands in UsersArray afterwards.
    ''' </summary>
    Friend Function CleanUserAndAdd(Usr As User, Optional OnlyClean As Boolean = False) As Boolean
        Try
            If IsNothing(Usr) Then Return False
            If Not IsNothing(RemovedUsers) Then
                SyncLock RemovedUsers
                    RemovedUsers.Remove(Usr)
                End SyncLock
            End If
            SyncLock UsersArray
                Dim Found As Boolean = False
                For I As Integer = UsersArray.Count - 1 To 0 Step -1
                    Dim Obj As User = UsersArray(I)
                    If IsNothing(Obj) Then Continue For
                    If Obj Is Usr Then
                        If Found Then UsersArray.RemoveAt(I) Else Found = True
                    End If
                Next
                If Found Then Return True
                If OnlyClean Then Return False
                If UsersArray.Count >= MyParams.Activation.USR_LIM Then Return False
                UsersArray.Add(Usr)
            End SyncLock
            Return True
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return False
    End Function
#End Region

    ''' <summary>
    ''' Copies the folder Src with its subfolders into Dst (files overwritten). CurrentFile names
    ''' the file being copied.
    ''' </summary>
    Friend Sub CopyFilesRecursively(Src As String, Dst As String, ByRef CurrentFile As String)
        Try
            Dim SrcDir As New DirectoryInfo(Src)
            If Not Directory.Exists(Dst) Then Directory.CreateDirectory(Dst)
            For Each Dir As DirectoryInfo In SrcDir.GetDirectories()
                CopyFilesRecursively(Dir.FullName, Path.Combine(Dst, Dir.Name), CurrentFile)
            Next
            For Each F As FileInfo In SrcDir.GetFiles()
                CurrentFile = F.FullName
                F.CopyTo(Path.Combine(Dst, F.Name), True)
            Next
            CurrentFile = ""
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Runs a console program (e.g. openssl) in WorkingDir, waits for it and returns what it
    ''' wrote. ShowWindow gives it a window.
    ''' </summary>
    Friend Function BG_CMD_Worker(FileName As String, Args As String, WorkingDir As String, Optional ShowWindow As Boolean = False) As String
        Dim Result As String = ""
        Try
            Dim PI As New ProcessStartInfo
            PI.UseShellExecute = False
            PI.RedirectStandardOutput = True
            PI.Arguments = Args
            PI.FileName = FileName
            PI.WorkingDirectory = WorkingDir
            PI.CreateNoWindow = Not ShowWindow
            Using P As Process = Process.Start(PI)
                Result = P.StandardOutput.ReadToEnd
                P.WaitForExit()
            End Using
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Result
    End Function

#Region "Client addresses on the router"
    ''' <summary>
    ''' The DHCP server a client's static lease goes to on this router: the server of the
    ''' client's group when the router has it, otherwise "all".
    ''' </summary>
    Friend Function GetDHCP_Server(Usr As User, MyConnection As Settings.Connection) As String
        Try
            Dim Srv As String = Usr.Billing.Group.DHCP_Server
            If Srv.ToUpper <> "ALL" And MyConnection.DHCP_Servers_UP.IndexOf(Srv.ToUpper) > -1 Then Return Srv
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return "all"
    End Function

    ''' <summary>
    ''' True when the client's address lies in a pool marked as white (public addresses).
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

    ''' <summary>
    ''' The gateway written as a PPP client's local address: the first host (.1) of the /24
    ''' network of the client's address.
    ''' </summary>
    Friend Function GetGatewayIP(IP_Obj As Settings.IP_MAC_Info) As String
        Try
            Dim IP As String = If(IP_Obj.RealIP.Length > 6, IP_Obj.RealIP, IP_Obj.IP)
            Dim Octets() As String = IP.Split("."c)
            If Octets.Length = 4 Then Return Octets(0) & "." & Octets(1) & "." & Octets(2) & ".1"
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' True when an address-list entry stands for this client address: the same single address,
    ''' or for a range the same text.
    ''' </summary>
    Friend Function CompareIPwithMTRI(IP_Obj As Settings.IP_MAC_Info, Row As MTRI) As Boolean
        Try
            If IP_Obj.IsRangeIP Then Return Row.address = IP_Obj.IP
            Return Row.address2 <> 0 And Row.address2 = IP_Obj.IP_INT
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return False
    End Function
#End Region

#Region "Host names of the flows"
    ''' <summary>
    ''' The host name of an address by reverse lookup (PTR record); "" when there is none. The web
    ''' client of the caller is not needed for it.
    ''' </summary>
    Friend Function ReverseIPLookup2(IP As String, WC As MyWebClient) As String
        Try
            Return If(Core_Unix.ReverseIPLookup(IP), "")
        Catch ex As Exception
            ErrorToLog(ex, "", True)
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' The cache item of a flow's remote address. An address not in ResolveCache yet gets an item
    ''' at once, and its host name is looked up in the background (the item is Finished then).
    ''' </summary>
    Friend Function AddToResolve(IP As Integer, IP_arr As Byte(), Flow As LastMinuteFlowInfo2) As HostItem
        Try
            Dim Item As HostItem
            SyncLock ResolveCache
                Item = FindInResolveCache(ResolveCache, IP, ResolveCache.Count / 2, ResolveCache.Count / 2, ResolveCache.Count - 1, 0, 0)
                If Not IsNothing(Item) Then Return Item
                Item = New HostItem(IP, New Byte() {IP_arr(0), IP_arr(1), IP_arr(2), IP_arr(3)}, Nothing)
                Item.InsertInCache(True)
            End SyncLock
            Dim NewItem As HostItem = Item
            Dim IPText As String = CStr(IP_arr(3)) & "." & CStr(IP_arr(2)) & "." & CStr(IP_arr(1)) & "." & CStr(IP_arr(0))
            ThreadPool.QueueUserWorkItem(Sub(State As Object)
                                             NewItem.Host = ReverseIPLookup2(IPText, Nothing)
                                             NewItem.Finished = True
                                         End Sub)
            Return Item
        Catch ex As Exception
            ErrorToLog(ex, "", True)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Reads the DNS cache of a router that answers its clients' DNS requests and puts the names it
    ''' holds into ResolveCache, so the flows get host names without lookups of their own. It reads
    ''' once a minute over its own API session while the router stays enabled.
    ''' </summary>
    Friend Class MTdnsReader
        Private ReadOnly MyConnection As Settings.Connection

        Friend Sub New(Connection As Settings.Connection)
            MyConnection = Connection
        End Sub

        Friend Sub Go()
            Dim MT As New MikroTik(MyConnection.GUID)
            MT.ParentGUID = MyConnection.GUID
            Try
                Do While Not ExitInitialized And MyConnection.Enabled And FindTikIndexFromGUID(MyConnection.GUID) > -1
                    Try
                        If Not MT.LogedIn Then
                            If IsNothing(MT.ConnectToMikroTik) Then GoTo Wait
                            If Not MT.Login(MyConnection.Login, MyConnection.Pass) Then GoTo Wait
                        End If
                        MT.TemporaryNoWriteAPIlogs = True
                        MT.Send("/ip/dns/cache/print", True)
                        MT.TemporaryNoWriteAPIlogs = False
                        Dim Rows = MTstackF.GetMTRI(MT.ReadToEnd(False, 0, False, False), FindIndexCore.FindTikIndexFromGUID3(MyConnection.GUID))
                        For Each Row As MTRI In Rows
                            Dim Addr As Net.IPAddress = Nothing
                            If Row.Name.Length = 0 OrElse Not Net.IPAddress.TryParse(Row.address, Addr) Then Continue For
                            If Addr.AddressFamily <> Net.Sockets.AddressFamily.InterNetwork Then Continue For
                            Dim Bytes As Byte() = Addr.GetAddressBytes
                            Array.Reverse(Bytes)
                            Dim Item As New HostItem(BitConverter.ToInt32(Bytes, 0), Bytes, Row.Name)
                            Item.Finished = True
                            Item.InsertInCache(False)
                        Next
                    Catch ex As Exception
                        ErrorToLog(ex, "", True)
                    End Try
Wait:
                    For i = 1 To 60
                        If ExitInitialized Then Exit Do
                        Thread.Sleep(1000)
                    Next
                Loop
            Catch ex As Exception
                ErrorToLog(ex, "", True)
            End Try
            MT.Close()
        End Sub
    End Class
#End Region

#Region "Installation language"
    ''' <summary>
    ''' The language chosen at installation (culture name, e.g. ru-RU).
    ''' </summary>
    Friend InstallLanguage As String = ""

    ''' <summary>
    ''' Switches the user interface to the language chosen at installation.
    ''' </summary>
    Friend Sub InitLanguage()
        Try
            If InstallLanguage.Length = 0 Then Exit Sub
            Thread.CurrentThread.CurrentUICulture = New Globalization.CultureInfo(InstallLanguage)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
#End Region

#Region "Debug counters of the router sync"
    ''' <summary>
    ''' Counters the debug build keeps about the sync threads.
    ''' </summary>
    Friend Class AnyThreadSyncClass
        Friend Shared DebugInputSUB_A_Time As Integer
    End Class

    ''' <summary>
    ''' Debug build: logs how long a step of the sync took for how many items.
    ''' </summary>
    Friend Sub AddDebinInfo(StepName As String, Count1 As Integer, Count2 As Integer, Seconds As Single, Important As Boolean, WriteIt As Boolean)
        If WriteIt Then WriteToLog(String.Format("[dbg] {0}: {1} / {2}, {3} s", StepName, Count1, Count2, Seconds), Important)
    End Sub
#End Region

    ''' <summary>
    ''' Colours each line of an address-list text box: an address, range or network, or a host
    ''' name, is good; a line of address characters that reads as none of them is bad. The caret
    ''' and selection stay where they were.
    ''' </summary>
    Friend Sub CheckLanList(sender As Object)
        Try
            Dim Box As RichTextBox = TryCast(sender, RichTextBox)
            If IsNothing(Box) Then Exit Sub
            Dim SelStart As Integer = Box.SelectionStart
            Dim SelLength As Integer = Box.SelectionLength
            Dim Pos As Integer = 0
            For Each Line As String In Box.Lines
                Dim Entry As String = Line.Trim
                Dim Good As Boolean = True
                If Entry.Length > 0 AndAlso Not IsHost(Entry) Then
                    Dim Ranges = GetAddressesRangeFromLanList(Entry)
                    Good = Ranges.Count = 1 AndAlso Not Ranges(0).IsHost
                End If
                Box.Select(Pos, Line.Length)
                Box.SelectionColor = If(Good, Good_Data_Color, Bad_Data_Color)
                Pos += Line.Length + 1
            Next
            Box.Select(SelStart, SelLength)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

End Module
