' Keeps the global options of the Settings partial class, with setters that clamp, normalize or
' pass changes on to running objects. Once MyParams.Initialized is true, several setters act on
' live state: they queue NAT and address-list syncs on MikroTik devices, flag users for billing
' recomputation, re-send users to RADIUS, or queue a LAN list removal. Before initialization, most
' of them only store the value. Connection strings are split on semicolons into connection lists.
' The getter of AutoResolveHostsInFlow also does one-time work: a DNS probe, reading resolver
' settings from files, and resizing the resolver thread pool.
Imports System.IO

Namespace ZentaLia
Partial Class Settings

    Friend Property GlobalVAT As Single
        Get
            Return _GlobalVAT
        End Get
        Set(value As Single)
            ' The stored VAT is clamped to the range 0 to 99.5, so -5 is stored as 0 and 120 is
            ' stored as 99.5.
            If value < 0 Then
                value = 0
            ElseIf value > 99.5 Then
                value = 99.5
            End If

            _GlobalVAT = value
        End Set
    End Property

    Friend Property HTTPS_CertType As HTTPS_CertTypeInfo
        Get
            Return _HTTPS_CertType
        End Get
        Set(ByVal value As HTTPS_CertTypeInfo)
            _HTTPS_CertType = value
            If Initialized = True Then
                If ConfigPathType = ConfigPathTypeInfo.Direct And WEBFolder.Trim.StartsWith("\\") = False Then
                    If value = HTTPS_CertTypeInfo.HTTP Then
                        HTTP_Back = HTTP_Back.ToLower.Replace("https://", "http://")
                    Else
                        HTTP_Back = HTTP_Back.ToLower.Replace("http://", "https://")
                    End If
                End If
            End If
        End Set
    End Property

    Friend Property UseAccidentMode As Boolean
        Get
            Return _UseAccidentMode
        End Get
        Set(value As Boolean)
            ' The loop runs only on a real change once params are initialized. It walks the
            ' devices backwards and queues NAT and address-list actions only on devices whose sync
            ' object exists and has not started. Each device has its own Try, so one failing
            ' device does not stop the rest.
            If value <> _UseAccidentMode And MyParams.Initialized Then
                _UseAccidentMode = value
                NeedToUpdate_Params = True
                Try
                    For i = MyParams.MTikObjects.Count - 1 To 0 Step -1
                        Try
                            Dim Device As MikroTikObjects = MyParams.MTikObjects(i)
                            If IsNothing(Device.MT_Sync) = False Then
                                If Device.MT_Sync.SyncStarted = False Then
                                    Device.MT_Sync.OnlyActionList.Add(SyncStates.SyncActions.OnlyNAT)
                                    Device.MT_Sync.OnlyActionList.Add(SyncStates.SyncActions.OnlyAdrList)
                                    Device.NeedToSync = True
                                End If
                            End If
                        Catch ex As Exception
                            ErrorToLog(ex)
                        End Try
                    Next
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
            End If

            ' The value is stored on every call, including before initialization, and
            ' WriteWEBConfig(True) is called even when the value did not change.
            _UseAccidentMode = value
            WriteWEBConfig(True)
        End Set
    End Property

    Friend Property AccidentSpeedType As AccidentSpeedTypeInfo
        Get
            Return _AccidentSpeedType
        End Get
        Set(value As AccidentSpeedTypeInfo)

            ' This uses the same per-device queueing as UseAccidentMode, but it neither sets
            ' NeedToUpdate_Params nor writes the web config.
            If value <> _AccidentSpeedType And MyParams.Initialized Then
                _AccidentSpeedType = value
                Try
                    For i = MyParams.MTikObjects.Count - 1 To 0 Step -1
                        Try
                            Dim Device As MikroTikObjects = MyParams.MTikObjects(i)
                            If IsNothing(Device.MT_Sync) = False Then
                                If Device.MT_Sync.SyncStarted = False Then
                                    Device.MT_Sync.OnlyActionList.Add(SyncStates.SyncActions.OnlyNAT)
                                    Device.MT_Sync.OnlyActionList.Add(SyncStates.SyncActions.OnlyAdrList)
                                    Device.NeedToSync = True
                                End If
                            End If
                        Catch ex As Exception
                            ErrorToLog(ex)
                        End Try
                    Next
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
            End If
            _AccidentSpeedType = value

        End Set
    End Property

    Friend Property Kbit_SizeExt As Boolean
        Get
            Return _Kbit_SizeExt
        End Get
        Set(value As Boolean)
            ' True selects decimal kilobits (1000) and False selects binary kilobits (1024).
            If value = True Then
                Kbit_Size = 1000
            Else
                Kbit_Size = 1024
            End If
            _Kbit_SizeExt = value
        End Set
    End Property

    Friend Property DebugLogMode As Boolean
        Get
            Return _DebugLogMode
        End Get
        Set(value As Boolean)
            ' The comparison reads the property getter. A separate path also changes the field:
            ' turning WriteLogs off clears _DebugLogMode directly, without going through this
            ' setter.
            If DebugLogMode <> value Then
                _DebugLogMode = value
            End If
        End Set
    End Property
    Friend Property ConfigPathType As ConfigPathTypeInfo
        Get
            Return _ConfigPathType
        End Get
        Set(value As ConfigPathTypeInfo)
            _ConfigPathType = value
        End Set
    End Property
    Friend Property UseInitPRO As Boolean
    Friend Property UseTelegramMessages As Boolean
        Get
            Return _UseTelegramMessages
        End Get
        Set(value As Boolean)
            ' UpdateSMSservicePayment runs only on a real change and only once params are
            ' initialized, so values loaded earlier do not trigger it.
            If value <> _UseTelegramMessages Then
                _UseTelegramMessages = value
                If MyParams.Initialized = True Then
                    UpdateSMSservicePayment()
                End If
            End If
        End Set
    End Property
    Friend Property MySLQ_Update_Errors As New System.Text.StringBuilder


    Friend Property AutoResolveHostsInFlow As Boolean
        Get
            Try
                ' CheckedDNS guards a one-time setup. Only the first read made after
                ' initialization, with the option on, runs the block. While the option is off,
                ' CheckedDNS stays False, so the setup can still run later.
                If MyParams.Initialized = True And CheckedDNS = False Then
                    If _AutoResolveHostsInFlow = True Then
                        CheckedDNS = True
                        Try
                            Using ProbeClient As New MyWebClient
                                With ProbeClient
                                    ' The response is discarded; only a failure of this request
                                    ' matters to the code below.
                                    .DownloadMyString("https://dns.google/resolve?name=8.8.8.8.in-addr.arpa", 10000)
                                    .Dispose()
                                End With
                            End Using
                        Catch ex As Exception
                            ' A failure whose message contains "SSL/TLS." switches to legacy host
                            ' resolving, and the log line is written only on the first switch. Any
                            ' other failure is only logged.
                            If ex.Message.Contains("SSL/TLS.") Then
                                If MyParams.UseLegacyHostResolve = False Then
                                    WriteToLog("Slow resolve mode enabled!", False)
                                End If
                                MyParams.UseLegacyHostResolve = True
                            End If
                            ErrorToLog(ex, , False)
                        End Try

                        ' The 64 cap applies to the value held before the file is read; a number
                        ' read from the file replaces it as it is.
                        If RESOLVER_THREAD_COUNT > 64 Then RESOLVER_THREAD_COUNT = 64
                        Try
                            ' Only the first line is used, and a non-numeric line is ignored. An
                            ' empty file makes the index fail, which is caught and logged, so the
                            ' current count stays.
                            If File.Exists(PreparePath(ConfPath & "\RESOLVER_THREAD_COUNT")) = True Then
                                Dim Line As String = File.ReadAllLines(PreparePath(ConfPath & "\RESOLVER_THREAD_COUNT"))(0)
                                If IsNumeric(Line) Then RESOLVER_THREAD_COUNT = CInt(Line)
                            End If

                        Catch ex As Exception
                            ErrorToLog(ex, , False)
                        End Try

                        Try
                            If File.Exists(PreparePath(ConfPath & "\RESOLVER_THREAD_DEEP")) = True Then
                                Dim Line As String = File.ReadAllLines(PreparePath(ConfPath & "\RESOLVER_THREAD_DEEP"))(0)
                                If IsNumeric(Line) Then RESOLVER_THREAD_DEEP = CInt(Line)
                            End If

                        Catch ex As Exception
                            ErrorToLog(ex, , False)
                        End Try
                        ' Growing starts one background, lowest-priority thread per new
                        ' ResolverClass, each running Go. For example, with a count of 3 and a
                        ' target of 8, indices 3 to 7 are added. Shrinking sets StopThis on the
                        ' surplus from the end without removing those entries from the pool, so a
                        ' count of 10 and a target of 6 flags indices 9 down to 6.
                        If ResolverThreadsPool.Count < RESOLVER_THREAD_COUNT Then
                            For i As Integer = ResolverThreadsPool.Count To RESOLVER_THREAD_COUNT - 1
                                Dim NewResolver As New ResolverClass
                                Dim Trd As Threading.Thread = New Threading.Thread(AddressOf NewResolver.Go)
                                Trd.IsBackground = True
                                Trd.Priority = Threading.ThreadPriority.Lowest
                                Trd.Start()
                                NewResolver.ParentThread = Trd
                                ResolverThreadsPool.Add(NewResolver)
                            Next
                        ElseIf ResolverThreadsPool.Count > RESOLVER_THREAD_COUNT Then
                            For i = ResolverThreadsPool.Count - 1 To RESOLVER_THREAD_COUNT Step -1
                                ResolverThreadsPool(i).StopThis = True
                            Next
                        End If
                    End If
                End If

            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            ' The flag is returned whether or not the setup above ran or failed.
            Return _AutoResolveHostsInFlow
        End Get
        Set(value As Boolean)
            Try
                _AutoResolveHostsInFlow = value
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
        End Set
    End Property
    Friend Property ClientContractLen As Integer
        Get
            Return _ClientContractLen
        End Get
        Set(ByVal value As Integer)
            _ClientContractLen = value
        End Set
    End Property

    Friend Property FeeTime As String
        Get
            Return _FeeTime
        End Get
        Set(value As String)
            _FeeTime = value

            ' The stored _FeeTime keeps the raw text, while the derived seconds use the first two
            ' colon-separated parts. A missing, non-numeric or out-of-range hour or minute becomes
            ' "00".
            Dim FeeSplit As String() = _FeeTime.Split(":"c)
            If FeeSplit.Length < 2 Then
                ReDim FeeSplit(1)
                FeeSplit(0) = "00"
                FeeSplit(1) = "00"
            End If
            If IsNumeric(FeeSplit(0)) = False Then FeeSplit(0) = "00"
            If IsNumeric(FeeSplit(1)) = False Then FeeSplit(1) = "00"
            If Int(FeeSplit(0)) > 23 Then FeeSplit(0) = "00"
            If Int(FeeSplit(1)) > 59 Then FeeSplit(1) = "00"
            ' FeeDivSecs is the number of seconds from midnight to the fee time. For "18:30" it is
            ' 3600*18 + 60*30 = 66600.
            FeeDivSecs = 3600 * Int(FeeSplit(0)) + 60 * Int(FeeSplit(1))

            ' FeeDivSecs2 is the number of seconds from the fee time to the next midnight. For
            ' "18:30" it is 3600*5 + 60*30 = 19800, and 66600 + 19800 = 86400. For "00:00" it
            ' would be 86400, so it is reset to 0.
            FeeDivSecs2 = (3600 * (23 - Int(FeeSplit(0)))) + (60 * (60 - Int(FeeSplit(1))))
            If FeeDivSecs2 = 86400 Then FeeDivSecs2 = 0
        End Set
    End Property
    Friend Property ToArchiveAfter As Integer
        Get
            Return _ToArchiveAfter
        End Get
        Set(value As Integer)

            ' On a real change after initialization, each user's billing is flagged to recompute
            ' recommendations. Each user has its own Try so one bad entry does not stop the loop.
            If value <> _ToArchiveAfter Then
                If MyParams.Initialized = True Then
                    For i = UsersArray.Count - 1 To 0 Step -1
                        Try
                            Dim User As User = UsersArray(i)
                            User.Billing.NeedToUpdateRecomendations = True
                        Catch ex As Exception
                            ErrorToLog(ex, , False)
                        End Try
                    Next
                End If
                _ToArchiveAfter = value
            End If
        End Set
    End Property

    Friend Property ImportBadHosts As Boolean
        Get
            Return _ImportBadHosts
        End Get
        Set(value As Boolean)
            If MyParams.Initialized = True Then
                ' Only turning the option off after initialization queues
                ' "REMOVE_LAN_LIST=BadHosts" on each device that has a connection. Turning it on
                ' queues nothing here.
                If value <> _ImportBadHosts And value = False Then
                    Try
                        For i = MyParams.MTikObjects.Count - 1 To 0 Step -1
                            Dim DevObj As MikroTikObjects = MyParams.MTikObjects(i)
                            Dim MyConn As Settings.Connection = DevObj.MyConnection
                            If IsNothing(MyConn) = False Then
                                DevObj.ActionStack.Add("REMOVE_LAN_LIST=BadHosts")
                            End If
                        Next
                    Catch ex As Exception
                        ErrorToLog(ex, , False)
                    End Try
                End If
            End If
            _ImportBadHosts = value
        End Set
    End Property
    Friend Property FlowPort As Integer
    Friend Property StateCrendals As StateCrendals_

    Friend Property MySQLSrv As String
        Get
            Return _MySQLSrv
        End Get
        Set(ByVal value As String)
            ' The list is rebuilt only when the string changes. "a;b" gives two entries, and a
            ' trailing semicolon adds an empty entry, so "a;" gives "a" and "".
            Dim Update As Boolean = (_MySQLSrv <> value)
            If Update = True Then
                _MySQLSrv = value
                MySQLSrv_ConnectionArray.Clear()
                MySQLSrv_ConnectionArray.AddRange(value.Split(";"c))
            End If
        End Set
    End Property

    Friend Property MySQLSrv_NetFlow As String
        Get
            Return _MySQLSrv_NetFlow
        End Get
        Set(ByVal value As String)
            ' This follows the same change-only split rule as MySQLSrv, for the NetFlow connection
            ' list.
            Dim Update As Boolean = (_MySQLSrv_NetFlow <> value)
            If Update = True Then
                _MySQLSrv_NetFlow = value
                MySQLSrv_NetFlow_ConnectionArray.Clear()
                MySQLSrv_NetFlow_ConnectionArray.AddRange(value.Split(";"c))
            End If
        End Set
    End Property

    Friend Property MySQLSrv_RADIUS As String
        Get
            Return _MySQLSrv_RADIUS
        End Get
        Set(ByVal value As String)
            ' This follows the same change-only split rule as MySQLSrv, for the RADIUS connection
            ' list.
            Dim Update As Boolean = (_MySQLSrv_RADIUS <> value)
            If Update = True Then
                _MySQLSrv_RADIUS = value
                MySQLSrv_RADIUS_ConnectionArray.Clear()
                MySQLSrv_RADIUS_ConnectionArray.AddRange(value.Split(";"c))
            End If
        End Set
    End Property

    Friend Property UseFreeRADIUS As Boolean
        Get
            Return _UseFreeRADIUS
        End Get
        Set(value As Boolean)
            If value <> _UseFreeRADIUS Then
                _UseFreeRADIUS = value
                ' Only enabling after initialization re-sends every user; disabling just stores
                ' the flag. The lock is held per user, so the clear and the insert for one user
                ' happen as a pair with respect to other holders of freeRADIUS_Stack_Commands.
                If _UseFreeRADIUS = True And MyParams.Initialized = True Then
                    Try
                        For i = UsersArray.Count - 1 To 0 Step -1
                            Dim User As User = UsersArray(i)
                            SyncLock MyParams.freeRADIUS_Stack_Commands
                                ClearUserInRADIUS(User)
                                InsertUserToRADIUS(User)
                            End SyncLock
                        Next
                    Catch ex As Exception
                        ErrorToLog(ex, , False)
                    End Try
                End If
            End If
        End Set
    End Property
    Friend Property RefreshTime As Long
        Get
            Return _RefreshTime
        End Get
        Set(value As Long)
            ' Values below 10000 are raised to 10000, so 5000 is stored as 10000.
            If value < 10000 Then value = 10000
            _RefreshTime = value
        End Set
    End Property
    Friend Property WriteLogs As Boolean
        Get
            Return _WriteLogs
        End Get
        Set(value As Boolean)
            ' Turning logs off also forces debug mode off. Turning logs back on does not restore
            ' debug mode.
            If value = False Then _DebugLogMode = False
            _WriteLogs = value
        End Set
    End Property

    Friend Property Initialized As Boolean
        Get
            Return _Initialized
        End Get
        Set(value As Boolean)
            ' InitUsersForSearch runs only on a False to True transition. Setting True again does
            ' nothing, while setting False first lets the next True run it again.
            If _Initialized <> value And value = True Then
                InitUsersForSearch()
            End If
            _Initialized = value
        End Set
    End Property

    Friend Property TIver As Integer


    Friend Property WEB_CapIP As String

    Friend Property EtalonB As List(Of Integer)

End Class

End Namespace
