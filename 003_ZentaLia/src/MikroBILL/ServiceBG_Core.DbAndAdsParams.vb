' Handles administrator commands from connected terminals that read or change the shared MyParams
' settings for the database and web link, ad blocking, the Chatra widget and the bad-hosts import.
' Each SET handler copies positional fields of MyCommand into MyParams, then clears caches or
' raises flags so the background workers pick up the change. Each GET handler packs the same
' fields, in the same order, into a reply named after the matching SET command, so the terminal
' can edit the values and send them back. Every handler does nothing and sends no reply when CIND
' is Nothing or lacks the Administration permission.
Imports System.Text
Imports MikroBILL.Settings
Imports System.Threading
Imports System.Timers
Imports Newtonsoft.Json

Namespace ZentaLia
Partial Module ServiceBG_Core


    ''' <summary>
    ''' Applies the database and web settings. MyCommand(1) to MyCommand(22) follow the order in
    ''' which Service_GET_DB_PARAMS packs them. Boolean settings take the string fields by implicit
    ''' conversion, so numeric text such as "0" gives False and any non-zero number gives True. A
    ''' missing or badly typed field throws inside the inner Try. Fields assigned before that point
    ''' stay changed, and the invalidation steps after it are skipped. No reply is sent on success
    ''' or failure.
    ''' </summary>
    Friend Sub Service_SET_DB_PARAMS(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Try
                        Dim ResendString2 As New StringBuilder
                        With MyParams
                            .MySQLSrv = MyCommand(1)
                            .MySQL_Port = MyCommand(2)
                            .MySQL_Login = MyCommand(3)
                            .MySQL_Pass = MyCommand(4)
                            .MySQL_DB_Name = MyCommand(5)
                            .WEB_FTP = MyCommand(6)
                            ' This has to be computed before WEBFolder is overwritten on the next
                            ' line. Once the new value is stored, the comparison would always be
                            ' equal and personalization would never rerun.
                            Dim FolderChanged As Boolean = Not (.WEBFolder = MyCommand(7))
                            .WEBFolder = MyCommand(7)
                            .DBsyncTime = MyCommand(8)
                            .WEB_FTP_Login = MyCommand(9)
                            .WEB_FTP_Pass = MyCommand(10)
                            .AutoUpdateWEB = MyCommand(11)
                            NeedToResend_Activation = True

                            Dim I As Integer
                            ' The loops below drop every cached SQL row for tariffs, groups,
                            ' services and cashiers. With the server or database changed, the next
                            ' pass has to read the rows again from the new connection instead of
                            ' comparing against stale data.
                            For I = MyParams.Tarifs.Count - 1 To 0 Step -1
                                MyParams.Tarifs(I).SQL_tarifs_list_Data = Nothing 'для обновления
                            Next
                            For I = MyParams.Groups.Count - 1 To 0 Step -1
                                MyParams.Groups(I).SQL_groups_list_Data = Nothing 'для обновления
                            Next
                            For I = MyParams.ClientServices.Count - 1 To 0 Step -1
                                MyParams.ClientServices(I).SQL_services_list_Data = Nothing 'для обновления
                            Next
                            For I = MyParams.CashiersList.Count - 1 To 0 Step -1
                                MyParams.CashiersList(I).SQL_cashiers_list_Data = Nothing 'для обновления
                            Next
                            ' For each user this also clears the traffic-stat cache and sets the
                            ' six _SQL_users_Data* markers back to 0, which the existing comments
                            ' treat as "not yet checked".
                            For I = UsersArray.Count - 1 To 0 Step -1
                                With UsersArray(I)
                                    .ActiveState.SQL_trafstat_Data = Nothing
                                    .ActiveState._SQL_users_Data_Full = 0 '0 значит проверка не произведена
                                    .ActiveState._SQL_users_Data_Clear = 0 '0 значит проверка не произведена
                                    .ActiveState._SQL_users_Data_Active = 0 '0 значит проверка не произведена
                                    .ActiveState._SQL_users_Data2_Full = 0 '0 значит проверка не произведена
                                    .ActiveState._SQL_users_Data2_Clear = 0 '0 значит проверка не произведена
                                    .ActiveState._SQL_users_Data2_Active = 0 '0 значит проверка не произведена
                                End With
                            Next
                            ' The HTTP configuration is rewritten only when the full-log setting
                            ' actually changes, with the current capture port passed as both the
                            ' old and the new port. An unchanged value leaves the HTTP config
                            ' alone.
                            If MyCommand(12) <> .FullHTTPlogs Then
                                .FullHTTPlogs = MyCommand(12)
                                ChangeHTTPconf(.WEB_CapPort, .WEB_CapPort, "")
                            End If

                            .WEB_FTP_PassiveMode = MyCommand(13)
                            .ConfigPathType = MyCommand(14)
                            .SFTP_Path = MyCommand(15)
                            .MySQL_SSL = MyCommand(16)
                            .UseMySQLpooling = MyCommand(17)
                            ' Indexes 18 to 20 are read out of order here, but they still map
                            ' IntegrityCheck to 18, IntegrityStopApache to 19 and EvristicAnaliz
                            ' to 20. This matches the order used by the GET handler.
                            .IntegrityStopApache = MyCommand(19)
                            .EvristicAnaliz = MyCommand(20)
                            .IntegrityCheck = MyCommand(18)
                            .WEBDebug = MyCommand(21)
                            .AdditionalWEBconfig = MyCommand(22)
                            ' CheckDBVer is raised here and raised again at the end of the block.
                            ' ReCheckDBconnection asks for the connection to be tested again.
                            ' WriteWEBConfig then runs with all the new values already stored.
                            CheckDBVer = True
                            WriteActionLog(InitiatorAction.MySQLRemoteConfigured, InitiatorType.Cashier, CIND.GUID)
                            ReCheckDBconnection = True
                            WriteWEBConfig()
                            ' With integrity checking on, clearing LastWriteWEBconfig makes the
                            ' worker treat the web config as not yet written. With it off, the
                            ' IntegrityCheckFiled flag is simply cleared.
                            If MyParams.IntegrityCheck Then
                                BG_Worker.LastWriteWEBconfig = Nothing
                            Else
                                IntegrityCheckFiled = False
                            End If
                            ' Only a real change of the web folder resets the uploaded flag and
                            ' starts personalization again.
                            If FolderChanged Then
                                MikroREMOTECurUploaded = False
                                StartPersonalization(False, True)
                            End If
                            ' These final flags request a config sync, treat the next SQL connect
                            ' as the first one, and ask both DB_Background links to reconnect.
                            MyParams.NeedToSync_Config_DbPref = True
                            BG_Worker.FirstSQLConnect = True
                            DB_Background.Reconnect = True
                            DB_Background.Reconnect2 = True
                            CheckDBVer = True
                        End With
                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Replies with the current database and web settings. Boolean values go through Int so they
    ''' travel as numbers. The reply includes the stored MySQL and FTP passwords.
    ''' </summary>
    Friend Sub Service_GET_DB_PARAMS(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim Stringtosend As New StringBuilder
                    With MyParams
                        ' The argument order is the contract with Service_SET_DB_PARAMS: position
                        ' n here is MyCommand(n) there, from MySQLSrv at 1 to AdditionalWEBconfig
                        ' at 22.
                        AddArgsToString(Stringtosend, .MySQLSrv, .MySQL_Port, .MySQL_Login, .MySQL_Pass, .MySQL_DB_Name, Int(.WEB_FTP), .WEBFolder, .DBsyncTime, .WEB_FTP_Login,
                        .WEB_FTP_Pass, Int(.AutoUpdateWEB), Int(.FullHTTPlogs), Int(.WEB_FTP_PassiveMode), .ConfigPathType, .SFTP_Path, Int(.MySQL_SSL), Int(.UseMySQLpooling),
                        Int(.IntegrityCheck), Int(.IntegrityStopApache), Int(.EvristicAnaliz), Int(.WEBDebug), .AdditionalWEBconfig)
                        ' The data message goes out first, followed by WAITER, which echoes
                        ' MyCommand(1) back to the terminal.
                        SBG.Send(ConnectedTerminal, "SET_DB_PARAMS", Stringtosend.ToString)
                        SBG.Send(ConnectedTerminal, "WAITER", MyCommand(1), True)
                    End With
                End If
            End If
        Catch ex As Exception
            ' Any failure, including a missing MyCommand(1), is logged and answered with
            ' WAITER_BAD. If MyCommand(1) itself is missing, this Send throws again outside the
            ' Try.
            ErrorToLog(ex)
            SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), True)
        End Try
    End Sub

    ''' <summary>
    ''' Applies the ad-blocking settings and then either starts processing ads or tears down the ad
    ''' lists on the routers. Fields 6 and 7 are ID lists joined with ";", matching what
    ''' Service_GET_ADS_PARAMS sends.
    ''' </summary>
    Friend Sub Service_SET_ADS_PARAMS(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Try
                        With MyParams
                            ' Parsing has its own Try, so a short or malformed command is logged
                            ' with the third argument True and the handler still goes on. It
                            ' continues with whatever fields were already assigned.
                            Try
                                .StopAds = MyCommand(1)
                                .AdsToFW = MyCommand(2)
                                .AdsToDNS = MyCommand(3)
                                .ADsInterval = MyCommand(4)
                                .ADhost = MyCommand(5).ToLower
                                .AdsMikroTiks.Clear()
                                ' Non-numeric pieces are dropped. For "3;7;" the split gives "3",
                                ' "7" and an empty string, so only 3 and 7 are added.
                                For Each ID In MyCommand(6).Split(";")
                                    If IsNumeric(ID) Then
                                        .AdsMikroTiks.Add(ID)
                                    End If
                                Next
                                .AdsMikroTiks2.Clear()
                                For Each ID In MyCommand(7).Split(";")
                                    If IsNumeric(ID) Then
                                        .AdsMikroTiks2.Add(ID)
                                    End If
                                Next

                            Catch ex As Exception
                                ErrorToLog(ex, , True)
                            End Try
                            ' Clearing the last download time forces a fresh ad download whatever
                            ' the new settings are.
                            .LastADsDownload = Nothing
                            ' When StopAds is True, the ADs_List LAN entry, if it exists, is
                            ' linked to exactly the routers in AdsMikroTiks.
                            If .StopAds = True Then
                                Dim I = FindLanIndex("ADs_List")
                                If I > -1 Then
                                    .LansList(I).LinkedToTik.Clear()
                                    .LansList(I).LinkedToTik.AddRange(.AdsMikroTiks)
                                End If
                                ' ProcessADs runs on its own thread, so the command handler
                                ' returns without waiting for the download and apply.
                                Dim TTH As New Thread(AddressOf BG_Worker.ProcessADs)
                                TTH.Start()
                            Else
                                ' When ads are no longer blocked, both ADs_Deny entries are
                                ' disabled and the ADs_List text is emptied. Each index is checked
                                ' against -1 because the entries may not exist.
                                Dim I = FindDenyIndex("ADs_Deny")
                                If I > -1 Then
                                    .DenyList(I).Enabled = False
                                End If
                                Dim J = FindDenyIndex("ADs_Deny2")
                                If J > -1 Then
                                    .DenyList(J).Enabled = False
                                End If
                                Dim K = FindLanIndex("ADs_List")
                                If K > -1 Then
                                    .LansList(K).LanText = ""
                                End If
                                ' These script lines are queued on the routers, not run here. Each
                                ' router with a live connection gets the DNS list removal.
                                Dim ScriptRem1 = "REMOVE_LAN_LIST=ADs_List"
                                Dim ScriptRem2 = "REMOVE_DNS_LIST=MikroBILL_ADs_List"
                                For I = .MTikObjects.Count - 1 To 0 Step -1
                                    With .MTikObjects(I)
                                        Dim Con = .MyConnection
                                        If IsNothing(Con) = False Then
                                            ' The LAN list removal goes only to routers linked to
                                            ' ADs_List, or to every connected router when the list
                                            ' is linked to none.
                                            If K > -1 Then 'LAN
                                                If MyParams.LansList.Item(K).LinkedToTik.IndexOf(Con.GUID) > -1 Or MyParams.LansList.Item(K).LinkedToTik.Count = 0 Then
                                                    .ActionStack.Add(ScriptRem1)
                                                End If
                                            End If
                                            .ActionStack.Add(ScriptRem2)
                                        End If
                                    End With
                                Next
                                ' Every router object is then marked for sync, including those
                                ' without a connection.
                                For I = MyParams.MTikObjects.Count - 1 To 0 Step -1
                                    MyParams.MTikObjects(I).NeedToSync = True
                                Next
                            End If
                        End With
                        ' This runs after either branch. It relinks ADs_List to AdsMikroTiks
                        ' through FindLanIndex2, which returns the entry itself rather than an
                        ' index.
                        Try
                            Dim Las2 = FindLanIndex2("ADs_List")
                            If IsNothing(Las2) = False Then
                                Las2.LinkedToTik.Clear()
                                Las2.LinkedToTik.AddRange(MyParams.AdsMikroTiks)
                            End If
                        Catch ex As Exception
                            ErrorToLog(ex, , True)
                        End Try
                        WriteActionLog(InitiatorAction.ADsBlockingConfigured, InitiatorType.Cashier, CIND.GUID)
                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Replies with the ad-blocking settings. Each router ID list is joined with a trailing ";",
    ''' which the SET handler's numeric filter ignores when it reads the list back.
    ''' </summary>
    Friend Sub Service_GET_ADS_PARAMS(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As CashierInfo)

        Try

            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim ResendString2 As New StringBuilder
                    Try
                        With MyParams
                            Dim IDs As New StringBuilder

                            For Each ID In .AdsMikroTiks
                                IDs.Append(ID & ";")
                            Next
                            Dim IDs2 As New StringBuilder
                            For Each ID In .AdsMikroTiks2
                                IDs2.Append(ID & ";")
                            Next

                            ' The field order matches MyCommand(1) to MyCommand(7) in
                            ' Service_SET_ADS_PARAMS.
                            AddArgsToString(ResendString2, Int(.StopAds), Int(.AdsToFW), Int(.AdsToDNS), .ADsInterval, .ADhost, IDs.ToString, IDs2.ToString)
                            SBG.Send(ConnectedTerminal, "SET_ADS_PARAMS", ResendString2.ToString)
                            SBG.Send(ConnectedTerminal, "WAITER", MyCommand(1), True)
                            IDs.Length = 0
                        End With
                    Catch ex As Exception
                        ' A failure here sends WAITER_BAD without logging, unlike the outer
                        ' handler.
                        SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1))
                    End Try
                End If

            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Stores the Chatra settings and rewrites the web config so the web side sees the new key and
    ''' window option.
    ''' </summary>
    Friend Sub Service_SET_CHATRA_PARAMS(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Try
                        With MyParams
                            ' A parse error is only logged. WriteWEBConfig and the action log
                            ' still run with whatever values were stored.
                            Try
                                .UseChatra = MyCommand(1)
                                .OpenChatraWindowOnHelpPage = MyCommand(2)
                                .ChatraKEY = MyCommand(3)
                            Catch ex As Exception
                                ErrorToLog(ex, , True)
                            End Try
                            WriteWEBConfig()
                        End With
                        WriteActionLog(InitiatorAction.ChatraConfigured, InitiatorType.Cashier, CIND.GUID)

                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Replies with the three Chatra fields in the order the SET handler reads them, followed by
    ''' WAITER echoing MyCommand(1).
    ''' </summary>
    Friend Sub Service_GET_CHATRA_PARAMS(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim ResendString2 As New StringBuilder
                    Try
                        With MyParams
                            AddArgsToString(ResendString2, Int(.UseChatra), Int(.OpenChatraWindowOnHelpPage), .ChatraKEY)
                            SBG.Send(ConnectedTerminal, "SET_CHATRA_PARAMS", ResendString2.ToString)
                            SBG.Send(ConnectedTerminal, "WAITER", MyCommand(1), True)
                        End With
                    Catch ex As Exception
                        SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1))
                    End Try
                End If

            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Only raises IgnoreBadHostsTime on the background worker. Judged by the flag name, the
    ''' bad-hosts list is reread on the worker's next pass instead of waiting for its timer. No
    ''' reply is sent.
    ''' </summary>
    Friend Sub Service_REREAD_BADHOSTS(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Try
                        BG_Worker.IgnoreBadHostsTime = True
                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Same as the bad-hosts reread, but raises IgnoreGoodHostsTime.
    ''' </summary>
    Friend Sub Service_REREAD_GOODHOSTS(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Try
                        BG_Worker.IgnoreGoodHostsTime = True
                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Stores the bad-hosts import settings. The flags use CBool, so text that is neither a number
    ''' nor True/False throws. The handler then logs the error and keeps the fields assigned before
    ''' the failing one.
    ''' </summary>
    Friend Sub Service_SET_BADHOSTS_PARAMS(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Try
                        With MyParams
                            .ImportBadHosts = CBool(MyCommand(1))
                            .BadHost_Operator = MyCommand(2)
                            .BadHost_INN = MyCommand(3)
                            .BadHost_OGRN = MyCommand(4)
                            .BadHost_Email = MyCommand(5)
                            .OpenSSL_Path = MyCommand(6)
                            .PEM_FilePath = MyCommand(7)
                            .NewBadHostsWithoutDomains = CBool(MyCommand(8))
                            .NewBadHostsWithoutIPs = CBool(MyCommand(9))
                            .NewBadHostsAlgoritm = CBool(MyCommand(10))
                            .CombineBadHostIPs = CBool(MyCommand(11))
                            ' Clearing the error flag and both timestamps makes the next check
                            ' treat the list as never read, so the new settings take effect at
                            ' once.
                            MyParams.BadHostError = False
                            MyParams.LastBadHostsReadTime = Nothing
                            BG_Worker.PrevCheckBadHosts = Nothing
                        End With
                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Replies with the eleven bad-hosts fields in the order Service_SET_BADHOSTS_PARAMS reads
    ''' them, with the Boolean fields sent through Int.
    ''' </summary>
    Friend Sub Service_GET_BADHOSTS_PARAMS(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim ResendString2 As New StringBuilder
                    Try
                        With MyParams
                            AddArgsToString(ResendString2, Int(.ImportBadHosts), .BadHost_Operator, .BadHost_INN, .BadHost_OGRN, .BadHost_Email, .OpenSSL_Path, .PEM_FilePath, Int(.NewBadHostsWithoutDomains), Int(.NewBadHostsWithoutIPs), Int(.NewBadHostsAlgoritm), Int(.CombineBadHostIPs))
                            SBG.Send(ConnectedTerminal, "SET_BADHOSTS_PARAMS", ResendString2.ToString)
                            SBG.Send(ConnectedTerminal, "WAITER", MyCommand(1), True)
                        End With
                    Catch ex As Exception
                        SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1))
                    End Try
                End If

            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
End Module
End Namespace
