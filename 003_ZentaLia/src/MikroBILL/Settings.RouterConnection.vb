' Holds one router connection's settings and live state: credentials and addresses, feature
' switches, traffic counters and lists read from the router. Most members are plain fields, and
' the property setters carry the logic. Setting IP rebuilds ConnectionArray from the
' semicolon-separated text, GUID replaces values below 10000 with a random number, and disabling
' the connection marks it Inited. SlowMode moves the connection between the shared
' MT_ThreadController threads, once MyParams is initialized, either onto a dedicated new thread or
' onto the least loaded one. FirstSyncProcessed calls DevEngine.EnumDev once, when the connection
' chosen for activation finishes its first sync.
Namespace ZentaLia
Partial Friend Class Settings

    Partial Friend Class Connection : Implements ICloneable

        ''' <summary>
        ''' SlowMode matches this value against each thread object's MyConnection.GUID and passes it
        ''' to FindIndexCore.FindTikIndexFromGUID3, so changing it while threads hold the connection
        ''' makes that search miss it.
        ''' </summary>
        Friend Property GUID As Long
            Get
                Return _GUID
            End Get
            Set(value As Long)
                ' Any value below 10000, including 0 and negatives, is replaced by the result of
                ' GetRandomString with length 14 over the ten digit characters, converted
                ' implicitly to Long. For example, 42 is discarded while 123456 is kept as is.
                If value < 10000 Then
                    _GUID = GetRandomString(14, "0", "1", "2", "3", "4", "5", "6", "7", "8", "9")
                Else
                    _GUID = value
                End If
            End Set
        End Property
        ''' <summary>
        ''' The Long constructor writes this field directly and skips the setter's check, so small
        ''' values can be held here.
        ''' </summary>
        Friend _GUID As Long = 0
        Friend IP_UP As String = ""
        Friend Property IP As String ''циклический IP адрес с разделителями - точка с запятой
            Get
                Return _IP
            End Get
            Set(value As String)
                _IP = value
                IP_UP = value.ToUpper
                ' The setter stores the raw text and an upper-case copy in IP_UP. ConnectionArray
                ' is cleared first so a new value replaces the old parts rather than adding to
                ' them. For example, "a;b" gives two entries, an empty string gives one empty
                ' entry, and "a;;b" keeps its empty middle entry.
                ConnectionArray.Clear()
                For Each SS In value.Split(";")
                    ConnectionArray.Add(SS)
                Next
            End Set
        End Property
        Dim _IP As String = ""
        ''' <summary>
        ''' Only the IP setter rebuilds this list, so direct edits are overwritten the next time IP
        ''' is assigned.
        ''' </summary>
        Friend ConnectionArray As New List(Of String)
        Friend PrevGoodIPind As Integer = 0
        Friend ConnectionName As String = ""
        Friend MakedDHCPstatic As New List(Of String)

        Friend NoBillSimpleQueue As New List(Of String)

        ''' <summary>
        ''' The extreme defaults keep these two timestamps apart from any real read time until one
        ''' is recorded.
        ''' </summary>
        Friend ConnectionStartRead As Date = Date.MaxValue 'время начала чтения данных
        Friend Property TMP As Long = 0
        Friend LastReadActivity As Date = Date.MinValue 'время окончания чтения данных
        Friend UsedIPs As New List(Of Integer)
        Friend LocationInfo As String = ""
        Friend Port As Integer = 8728
        Friend Login As String = ""
        Friend Pass As String = ""
        ''' <summary>
        ''' Kept as text with its leading colon, unlike Port, which is an Integer.
        ''' </summary>
        Friend FTP_Port As String = ":21"
        Friend ApiVer As Integer = 1
        Friend Property GetTrafficAndSpeedFrom As Integer
            '0-simplequeue include other
            '1-queuetree
            '2-firewall
            Get
                Return _GetTrafficAndSpeedFrom
            End Get
            Set(value As Integer)
                ' Out-of-range values fall back to 0 rather than being rejected; for example, 3
                ' and -1 both store 0.
                If value < 0 Or value > 2 Then value = 0
                _GetTrafficAndSpeedFrom = value
            End Set
        End Property
        Dim _GetTrafficAndSpeedFrom As Integer = 0
        Friend Pools As New List(Of String)
        Friend PPPprofiles As New List(Of String)
        Friend PPPprofilesWithPool As New List(Of String)
        Friend InterfacesList As New List(Of String)

        Friend ObjectsForBallancing As New List(Of Long)
        Friend LinkedTarifs As New List(Of Long)
        Friend LinkedTarifs_old As New List(Of String)
        Friend DHCP_Servers As New List(Of String)
        Friend DHCP_Servers_UP As New List(Of String)
        Friend DeletedAdressListIDsInLastCycle As New List(Of String)
        Friend DropLans As New List(Of Long)
        Friend Property FirstSyncStatesEnded As Boolean
            Get
                Return _FirstSyncStatesEnded
            End Get
            Set(value As Boolean)
                _FirstSyncStatesEnded = value
            End Set
        End Property

        Dim _FirstSyncStatesEnded As Boolean = False
        Friend LastReadDNScache As Date = Date.MinValue
        Friend UseHotSpotRedirect As Boolean = False
        Friend Property BlockTarifGUID As Long
            Get
                Return _BlockTarifGUID
            End Get
            Set(value As Long)
                _BlockTarifGUID = value
            End Set
        End Property
        Friend _BlockTarifGUID As Long = 0

        Friend ImportFromDHCP As Boolean = False

        Friend Property HotSpotIP As String = ""
        Friend PingHosts As String = "8.8.8.8, 8.8.4.4"
        Friend MaxPing As Integer = 1500
        Friend CheckInterval As Integer = 120
        Friend PingPacketSize As Integer = 1024
        Friend RebootedAfterDeleteFasttrack As Boolean = False
        Friend FasttrackAlert As Boolean = False
        Friend ConnectedGUIDS As New List(Of Long) 'из-за неточностей поиска

        Friend _FlowPort As Integer = 0
        Friend Property FlowPort As Integer
            Get
                Return _FlowPort
            End Get
            Set(value As Integer)
                _FlowPort = value
            End Set
        End Property
        Friend UseQueueTree As Boolean = False

        Friend UsePCQforSimpleQueues As Boolean = False
        Friend NeedToCleanQueueTree As Boolean = False
        Friend NeedToCleanWebProxy As Boolean = False
        Friend AlwaysDynamicAdrLists As Boolean = True
        Friend AfterPayGetOutFromBlockTariff As Boolean = False
        Friend RemoveArchivePPP As Boolean = True
        Friend UserManagerCustomers As New List(Of String)
        Friend UserManagerProfiles As New List(Of String)

        Friend FirstErrorDetected As Boolean = False
        Friend AlertWhenWANdown As Boolean = False
        Friend NotificationToMaster As Long = 0
        Friend Property Inited As Boolean
            Get
                Return _Inited
            End Get
            Set(value As Boolean)
                ' Enabled's setter also writes this property, setting it to True whenever a
                ' connection is disabled.
                If value = _Inited Then Exit Property
                _Inited = value
            End Set
        End Property
        Friend _Inited As Boolean = False
        Friend AlreadyChangedToSlow As Boolean = False
        Friend Property SlowMode As Boolean
            Get
                Return _SlowMode
            End Get
            Set(value As Boolean)
                ' Assigning the value already held does nothing, so the thread rebalancing below
                ' runs only on a real change.
                If value = _SlowMode Then Exit Property
                ' Threads are rearranged only when MyParams is initialized and the global
                ' SlowConnectionMode is off. Otherwise, and also after any exception caught below,
                ' the flag is simply stored at the end.
                If MyParams.Initialized And MyParams.SlowConnectionMode = False Then
                    Try
                        ' MaxPlus is the cap: MyParams.MaxSlowThreads when UseManualSlowThreads is
                        ' set, otherwise THREADS_CPU_COUNT.
                        Dim MaxPlus = If(MyParams.UseManualSlowThreads, MyParams.MaxSlowThreads, THREADS_CPU_COUNT) 'если дофига то отключаем
                        Dim ActCount As Integer = 0
                        ' The cap is checked only when turning slow mode on with at least MaxPlus
                        ' connections. The loop sums Int(CC.SlowMode) over every connection in
                        ' MyParams.ConnectParams; once the sum exceeds MaxPlus, it refuses the
                        ' request by leaving _SlowMode False without touching any thread. When
                        ' turning slow mode off, ActCount stays 0.
                        If MyParams.ConnectParams.Count >= MaxPlus And value = True Then
                            For i = MyParams.ConnectParams.Count - 1 To 0 Step -1
                                Dim CC = MyParams.ConnectParams(i)
                                ActCount += Int(CC.SlowMode)
                                If ActCount > MaxPlus Then
                                    _SlowMode = False
                                    Exit Property
                                End If
                            Next
                        End If
                        'find this class
                        Dim Found As Boolean = False
                        Dim Alone As Boolean = False
                        ' Searches every controller, last to first, for the thread object whose
                        ' MyConnection has this GUID, skipping objects with no MyConnection. If
                        ' that thread also carries other objects, the match is removed and the
                        ' outer loop stops. If the match is the thread's only object, Alone is set
                        ' and the object stays where it is.
                        For i = MT_ThreadController.Count - 1 To 0 Step -1
                            With MT_ThreadController(i)
                                For II = .MT_Base_Obj.MT_Objs.Count - 1 To 0 Step -1
                                    With .MT_Base_Obj.MT_Objs(II)
                                        If IsNothing(.MyConnection) = False Then
                                            If Me.GUID = .MyConnection.GUID Then
                                                If MT_ThreadController(i).MT_Base_Obj.MT_Objs.Count > 1 Then
                                                    MT_ThreadController(i).MT_Base_Obj.MT_Objs.Remove(MT_ThreadController(i).MT_Base_Obj.MT_Objs(II))
                                                    Found = True
                                                    Exit For
                                                Else
                                                    Alone = True
                                                End If
                                            End If
                                        End If
                                    End With
                                Next
                            End With
                            If Found Then Exit For
                        Next
                        ' Turning slow mode off for a connection that already runs alone on its
                        ' own thread keeps it there rather than adding it to a second one.
                        If value = False AndAlso Alone AndAlso Not Found Then
                            _SlowMode = value
                            Exit Property
                        End If
                        ' ttt is looked up by GUID after the removal above and is what gets placed
                        ' on the chosen thread below.
                        Dim ttt = FindIndexCore.FindTikIndexFromGUID3(Me.GUID)
                        If value = True Then
                            WriteToLog("[dbg] MikroTik " & Me.IP & ":" & Me.Port & " changed to Slow mode!", False)
                            ' Turning on gives the connection its own new MT_Base on a new
                            ' below-normal-priority thread. The object is added to MT_Objs and the
                            ' controller registered in MT_ThreadController before Start, so the
                            ' list already holds it when the thread starts running Go and later
                            ' searches can find it.
                            Dim NewMTBase As New MT_Base
                            Dim CThread As New Threading.Thread(AddressOf NewMTBase.Go)
                            ' Any failure to set the thread name is swallowed, so naming never
                            ' stops the thread from starting.
                            Try
                                CThread.Name = "MT_Base_" & GetRandomString(8, "0", "1", "2", "3", "4", "5", "6", "7", "8", "9")
                            Catch ex As Exception
                            End Try
                            CThread.Priority = Threading.ThreadPriority.BelowNormal
                            NewMTBase.MT_Objs.Add(ttt)
                            Dim NewController As New MT_ControllerObject(NewMTBase, CThread)
                            MT_ThreadController.Add(NewController)
                            CThread.Start()
                        Else
                            ' When turning off, ActCount is 0 on this path, so a new thread is
                            ' made when GetMinLoadedMT_Thread returns Nothing or there are fewer
                            ' controllers than THREADS_CPU_COUNT. Otherwise the connection joins
                            ' LMT. Example: with 4 CPUs and 3 controllers a new thread is made;
                            ' with 4 controllers the connection joins LMT.
                            Dim LMT = GetMinLoadedMT_Thread()
                            If IsNothing(LMT) OrElse MT_ThreadController.Count - ActCount < THREADS_CPU_COUNT Then
                                Try
                                    ' A disabled connection gets no thread. Having been removed
                                    ' above, or never found, it ends up on none.
                                    If Enabled Then
                                        Dim NewMTBase As New MT_Base
                                        Dim CThread As New Threading.Thread(AddressOf NewMTBase.Go)
                                        Try
                                            CThread.Name = "MT_Base_" & GetRandomString(8, "0", "1", "2", "3", "4", "5", "6", "7", "8", "9")
                                        Catch ex As Exception
                                        End Try
                                        CThread.Priority = Threading.ThreadPriority.BelowNormal
                                        NewMTBase.MT_Objs.Add(ttt)
                                        Dim NewController As New MT_ControllerObject(NewMTBase, CThread)
                                        MT_ThreadController.Add(NewController)
                                        CThread.Start()
                                    End If
                                Catch ex As Exception
                                    ErrorToLog(ex, "", True, False, False)
                                End Try
                            Else
                                Try
                                    ' The same rule applies here: only an enabled connection is
                                    ' added to the least loaded thread.
                                    If Enabled Then LMT.MT_Base_Obj.MT_Objs.Add(ttt)
                                Catch ex As Exception
                                    ErrorToLog(ex, "", True, False, False)
                                End Try
                            End If
                        End If

                    Catch ex As Exception
                        ErrorToLog(ex, "", True, False, False)
                    End Try
                End If
                ' Reached after every rebalance and after caught errors, so the flag can change
                ' even when thread placement failed.
                _SlowMode = value
            End Set
        End Property
        Friend _SlowMode As Boolean = False
        Friend CycleIntervals As New List(Of Single)
        Friend PrevAllTrafIn As Decimal
        Friend PrevAllTrafOut As Decimal
        Friend AllTrafIn As Decimal
        Friend AllTrafOut As Decimal
        Friend AllTrafIn2 As Decimal
        Friend AllTrafOut2 As Decimal
        Friend SpeedIn As Decimal
        Friend SpeedOut As Decimal
        Friend SpeedIn2 As Decimal
        Friend SpeedOut2 As Decimal
        Friend MaxLineRX As Decimal
        Friend MaxLineTX As Decimal
        Friend MaxLineRX2 As Decimal
        Friend MaxLineTX2 As Decimal
        Friend CurLoadRX2 As Decimal
        Friend CurLoadTX2 As Decimal
        Friend CurLoadRX As Decimal
        Friend CurLoadTX As Decimal
        Friend Property Enabled As Boolean
            Get
                Return _Enabled
            End Get
            Set(value As Boolean)
                _Enabled = value
                ' Disabling also marks the connection Inited; re-enabling leaves Inited as it is.
                If value = False Then Inited = True
            End Set
        End Property
        Friend _Enabled As Boolean = True
        Friend USB_Tick_Validated As Boolean = False
        Friend Property FirstSyncProcessed As Boolean
            Get
                Return _FirstSyncProcessed
            End Get
            Set(value As Boolean)
                ' Only the False to True transition runs the hook; later True assignments and
                ' resets to False just store the value. If this connection's GUID equals
                ' MyParams.TikForActivation and DevEngine exists, EnumDev runs. Errors are logged,
                ' and the flag is still set.
                If _FirstSyncProcessed = False And value = True Then 'запустили только что

                    Try
                        If MyParams.TikForActivation = Me.GUID Then
                            If Not IsNothing(DevEngine) Then DevEngine.EnumDev()
                        End If

                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try

                End If
                _FirstSyncProcessed = value
            End Set
        End Property
        Dim _FirstSyncProcessed As Boolean = False
        Friend UseSimpleQueues As Boolean = True
        Friend SimpleQueuesWithOnlyConnectedUsers As Boolean = False

        Friend ProcessPPP As Boolean = True
        Friend ProcessPPP2 As Boolean = True
        Friend NoSendOthersLimitsDown As Boolean = False
        Friend CreateNATrules As Boolean = True
        Friend OtherNAT As Boolean = False
        Friend OtherMangle As Boolean = False
        Friend OtherFirewall As Boolean = False
        Friend CreatePPPserv As Boolean = True
        Friend PoolsInMikroTik As Boolean = True
        Friend UseFirewall As Boolean = True

        Friend ReadIPFromDHCP As Boolean = True
        Friend ReadARPFromList As Boolean = True
        Friend ProcessRoutes As Boolean = True
        Friend ProcessMangle As Boolean = True
        Friend Comment As String = ""
        Friend NowCleanPPPGateway As Boolean = False
        Friend ReadHotspot As Boolean = False
        Friend OnlyStaticPortNetFlow As Boolean = False
        Friend ProcessUserManager As Boolean = True
        Friend WriteMACtoHotSpot As Boolean = True
        Friend UseNetFlow As Boolean = False
        Friend NetFlowStatMode As Integer = 0
        Friend NoCreateNetFlowTarget As Boolean = False
        ''' <summary>
        ''' Starts with the single entry "all" rather than an empty list.
        ''' </summary>
        Friend NetFlowInterface As New List(Of String) From {"all"}
        Friend NoWriteGetway As Boolean = False
        Friend UseOutBalance As Boolean = False
        Dim _CheckAliveOnBallance As Boolean = False
        Public Property CheckAliveOnBallance As Boolean
            Get
                Return _CheckAliveOnBallance
            End Get
            Set(value As Boolean)
                ' Only a change to True acts: every InterfaceBallance entry is marked Alive,
                ' walking the list from the end. Turning the property off leaves the Alive flags
                ' as they are, and a caught error still lets the new value be stored.
                If value = _CheckAliveOnBallance Then Exit Property
                If value = True Then
                    Try
                        For i = InterfaceBallance.Count - 1 To 0 Step -1
                            InterfaceBallance(i).Alive = True
                        Next
                    Catch ex As Exception
                        ErrorToLog(ex, "", True, False, False)
                    End Try
                End If
                _CheckAliveOnBallance = value
            End Set
        End Property
        Friend InterfaceBallance As New List(Of InterfaceBallanceInfo)
        Friend Address_Lists_CreateFor_Tarifs As Boolean = True 'сохраняют в базе если включены все, без записи, например, для блокирующих не перезаписано состояние
        Friend Address_Lists_CreateFor_Tarifs_OFF As Boolean = True 'сохраняют в базе если включены все, без записи, например, для блокирующих не перезаписано состояние
        Friend Address_Lists_CreateFor_Tarifs_Credit As Boolean = True 'сохраняют в базе если включены все, без записи, например, для блокирующих не перезаписано состояние
        Friend Address_Lists_CreateFor_Groups As Boolean = True
        Friend Address_Lists_CreateFor_Services As Boolean = False
        Friend Address_Lists_CreateFor_Turbo As Boolean = True
        Friend Address_Lists_CreateFor_DelayedFee As Boolean = False
        Friend Address_Lists_CreateFor_OFFClients As Boolean = True
        Friend NeedToSync As Boolean = False


        ''' <summary>
        ''' Assigns each argument through the setters, so their rules apply. IP fills
        ''' ConnectionArray, Enabled_ False sets Inited, and GUID_, a String, is converted to Long
        ''' and replaced with a random number if below 10000. The InterfaceBallance and LinkedTarifs
        ''' lists are stored as the caller's own instances, so the caller's later changes show here.
        ''' </summary>
        Public Sub New(IP_ As String, Port_ As Integer, Login_ As String, Pass_ As String, LinkedTarifs_ As List(Of Long), Enabled_ As Boolean, UseSimpleQueues_ As Boolean, SimpleQueuesWithOnlyConnectedUsers_ As Boolean, ProcessPPP_ As Boolean, NoSendOthersLimitsDown_ As Boolean, CreateNATrules_ As Boolean, UseFirewall_ As Boolean, ReadIPFromDHCP_ As Boolean, ReadARPFromList_ As Boolean, OtherNAT_ As Boolean, GUID_ As String, Comment_ As String, FlowPort_ As Integer, _Address_Lists_CreateFor_Tarifs As Boolean, _Address_Lists_CreateFor_Groups As Boolean, _Address_Lists_CreateFor_Services As Boolean, _Address_Lists_CreateFor_Turbo As Boolean, _Address_Lists_CreateFor_DelayedFee As Boolean, _Address_Lists_CreateFor_OFFClients As Boolean, _UseQueueTree As Boolean, _Address_Lists_CreateFor_Tarifs_OFF As Boolean, _Address_Lists_CreateFor_Tarifs_Credit As Boolean, _ProcessPPP2 As Boolean, OtherMangle_ As Boolean, CreatePPPserv_ As Boolean, PoolsInMikroTik_ As Boolean, ProcessRoutes_ As Boolean, ProcessMangle_ As Boolean, OtherFirewall_ As Boolean, InterfaceBallance_ As List(Of InterfaceBallanceInfo), RemoveArchivePPP_ As Boolean, HotSpotIP_ As String, ProcessUserManager_ As Boolean)
            IP = IP_
            Port = Port_
            Login = Login_
            Pass = Pass_
            InterfaceBallance = InterfaceBallance_
            LinkedTarifs = LinkedTarifs_
            Enabled = Enabled_
            UseSimpleQueues = UseSimpleQueues_
            SimpleQueuesWithOnlyConnectedUsers = SimpleQueuesWithOnlyConnectedUsers_
            ProcessPPP = ProcessPPP_
            ProcessPPP2 = _ProcessPPP2
            NoSendOthersLimitsDown = NoSendOthersLimitsDown_
            CreateNATrules = CreateNATrules_
            OtherNAT = OtherNAT_
            OtherMangle = OtherMangle_
            OtherFirewall = OtherFirewall_
            CreatePPPserv = CreatePPPserv_
            PoolsInMikroTik = PoolsInMikroTik_
            UseFirewall = UseFirewall_
            ReadIPFromDHCP = ReadIPFromDHCP_
            ReadARPFromList = ReadARPFromList_
            Comment = Comment_
            GUID = GUID_
            FlowPort = FlowPort_
            UseQueueTree = _UseQueueTree
            ProcessMangle = ProcessMangle_
            ProcessRoutes = ProcessRoutes_
            RemoveArchivePPP = RemoveArchivePPP_
            HotSpotIP = HotSpotIP_
            ProcessUserManager = ProcessUserManager_
            Address_Lists_CreateFor_Tarifs = _Address_Lists_CreateFor_Tarifs
            Address_Lists_CreateFor_Tarifs_OFF = _Address_Lists_CreateFor_Tarifs_OFF
            Address_Lists_CreateFor_Tarifs_Credit = _Address_Lists_CreateFor_Tarifs_Credit
            Address_Lists_CreateFor_Groups = _Address_Lists_CreateFor_Groups
            Address_Lists_CreateFor_Services = _Address_Lists_CreateFor_Services
            Address_Lists_CreateFor_Turbo = _Address_Lists_CreateFor_Turbo
            Address_Lists_CreateFor_DelayedFee = _Address_Lists_CreateFor_DelayedFee
            Address_Lists_CreateFor_OFFClients = _Address_Lists_CreateFor_OFFClients
        End Sub

        ''' <summary>
        ''' Sets only the identifier, writing _GUID directly so values below 10000 are kept. Every
        ''' other member keeps its default, including an empty IP and an empty ConnectionArray.
        ''' </summary>
        Public Sub New(GUID_ As Long)
            _GUID = GUID_
        End Sub

    End Class

End Class
End Namespace
