' Handlers for administrative terminal commands that read or change groups of service settings:
' the MySQL and web-publishing connection, ad blocking, the Chatra widget, and bad/good host list
' import. Every handler does nothing unless a cashier is supplied and that cashier holds the
' Administration permission. The SET handlers read positional string fields from MyCommand
' starting at index 1 and write them into the shared MyParams. They then raise flags or reset
' timestamps so background workers such as BG_Worker and DB_Background act on the new values
' later. The GET handlers serialize the same fields with AddArgsToString, send them back under the
' matching SET command name, and follow with WAITER echoing MyCommand(1), or WAITER_BAD on
' failure.
Imports System.Text
Imports Newtonsoft.Json
Imports MySql.Data.MySqlClient
Imports Renci.SshNet

Namespace ZentaLia
Partial Module ServiceBG_Core
    ''' <summary>
    ''' Applies the database and web-publishing settings from fields 1 to 21 of MyCommand. CInt and
    ''' CBool throw on a missing or unconvertible field. The inner Try logs that error, but any
    ''' assignments made before the failing field stay in MyParams, and none of the follow-up flags
    ''' further down are raised.
    ''' </summary>
    Friend Sub Service_SET_DB_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(Core_Base.CashierPermission.Administration) Then
                    Try
                        Dim SB As New StringBuilder()
                        With MyParams
                            .MySQLSrv = MyCommand(1)
                            .MySQL_Port = CInt(MyCommand(2))
                            .MySQL_Login = MyCommand(3)
                            .MySQL_Pass = MyCommand(4)
                            .MySQL_DB_Name = MyCommand(5)
                            .WEB_FTP = CBool(MyCommand(6))
                            ' This is compared before WEBFolder is overwritten on the next line,
                            ' so it holds whether the folder really changed. It later decides
                            ' whether personalization is restarted.
                            Dim PersonUpdate As Boolean = .WEBFolder <> MyCommand(7)
                            .WEBFolder = MyCommand(7)
                            .DBsyncTime = CInt(MyCommand(8))
                            .WEB_FTP_Login = MyCommand(9)
                            .WEB_FTP_Pass = MyCommand(10)
                            .AutoUpdateWEB = CBool(MyCommand(11))
                            NeedToResend_Activation = True
                            'Сбрасываем значения аккаунтов и таблиц
                            For i = Core_Base.MyParams.Tarifs.Count - 1 To 0 Step -1
                                Core_Base.MyParams.Tarifs(i).SQL_tarifs_list_Data = Nothing
                            Next
                            For i = Core_Base.MyParams.Groups.Count - 1 To 0 Step -1
                                Core_Base.MyParams.Groups(i).SQL_groups_list_Data = Nothing
                            Next
                            For i = Core_Base.MyParams.ClientServices.Count - 1 To 0 Step -1
                                Core_Base.MyParams.ClientServices(i).SQL_services_list_Data = Nothing
                            Next
                            For i = Core_Base.MyParams.CashiersList.Count - 1 To 0 Step -1
                                Core_Base.MyParams.CashiersList(i).SQL_cashiers_list_Data = Nothing
                            Next
                            For i = Core_Base.UsersArray.Count - 1 To 0 Step -1
                                Dim Usr As User = Core_Base.UsersArray(i)

                                Usr.ActiveState.SQL_trafstat_Data = Nothing
                                ' The user-level SQL marker is numeric, so it is reset to 0 rather
                                ' than Nothing like the other cached fields.
                                Usr.ActiveState._SQL_users_Data = 0
                            Next

                            ' HTTP logging is compared with the stored value so ChangeHTTPconf
                            ' runs only when the flag actually flips. Resending the same value
                            ' leaves the HTTP configuration untouched.
                            If CBool(MyCommand(12)) <> Core_Base.MyParams.FullHTTPlogs Then
                                Core_Base.MyParams.FullHTTPlogs = CBool(MyCommand(12))
                                Core_Base.ChangeHTTPconf(Core_Base.MyParams.WEB_CapPort, Core_Base.MyParams.WEB_CapPort, "")
                            End If

                            .WEB_FTP_PassiveMode = CBool(MyCommand(13))

                            .ConfigPathType = MyCommand(14)
                            .SFTP_Path = MyCommand(15)
                            .MySQL_SSL = CBool(MyCommand(16))
                            .UseMySQLpooling = CBool(MyCommand(17))

                            ' Fields 19 and 20 are read before field 18. The order is irrelevant
                            ' here, since these are plain assignments. The positions match the GET
                            ' reply, which sends IntegrityCheck, IntegrityStopApache and
                            ' EvristicAnaliz in that order.
                            .IntegrityStopApache = CBool(MyCommand(19))
                            .EvristicAnaliz = CBool(MyCommand(20))
                            .IntegrityCheck = CBool(MyCommand(18))

                            .WEBDebug = CBool(MyCommand(21))

                            ' Everything from here on runs only after all fields have been stored.
                            ' WriteWEBConfig and the reconnect flags therefore see the complete
                            ' new configuration.
                            CheckDBVer = True
                            WriteActionLog(Core_Base.InitiatorAction.MySQLRemoteConfigured, Core_Base.InitiatorType.Cashier, CIND.GUID)
                            ReCheckDBconnection = True
                            WriteWEBConfig()
                            ' With integrity checking on, LastWriteWEBconfig is moved to
                            ' Date.MinValue, so the last config write looks as old as possible to
                            ' BG_Worker. With it off, the stored integrity-failure flag is
                            ' cleared.
                            If Core_Base.MyParams.IntegrityCheck Then
                                BG_Worker.LastWriteWEBconfig = Date.MinValue
                            Else
                                IntegrityCheckFiled = False
                            End If

                            ' Changing the web folder marks the remote upload as not done and
                            ' restarts personalization against the new folder.
                            If PersonUpdate Then
                                MikroREMOTECurUploaded = False
                                StartPersonalization()
                            End If

                            ' The reconnect flags are raised last so the background database code
                            ' reconnects with the settings written above rather than a partial
                            ' set.
                            BG_Worker.FirstSQLConnect = True
                            DB_Background.Reconnect = True
                            DB_Background.Reconnect2 = True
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
    ''' Sends the current database and web settings to the terminal. The field order matches the
    ''' indexes that the SET handler reads, 1 to 20. Booleans go through Int so they travel as
    ''' numbers. CBool on the SET side turns "0" back into False and any nonzero number into True.
    ''' </summary>
    Friend Sub Service_GET_DB_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(Core_Base.CashierPermission.Administration) Then
                    Dim SB As New StringBuilder()
                    With MyParams
                        AddArgsToString(SB,
                        .MySQLSrv, .MySQL_Port, .MySQL_Login, .MySQL_Pass, .MySQL_DB_Name,
                                     Int(.WEB_FTP), .WEBFolder, .DBsyncTime, .WEB_FTP_Login, .WEB_FTP_Pass, Int(.AutoUpdateWEB),
                                     Int(.FullHTTPlogs), Int(.WEB_FTP_PassiveMode), .ConfigPathType, .SFTP_Path, Int(.MySQL_SSL),
                                     Int(.UseMySQLpooling), Int(.IntegrityCheck), Int(.IntegrityStopApache), Int(.EvristicAnaliz))
                        ' The reply reuses the SET_DB_PARAMS command name, so the terminal
                        ' receives the values in the same layout it would send back.
                        SBG.Send(ConnectedTerminal, "SET_DB_PARAMS", {SB.ToString})
                        ' WAITER echoes MyCommand(1) to the terminal after the data, so the
                        ' terminal can end its wait for this request.
                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                    End With
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            ' On failure the terminal still gets WAITER_BAD with the same echoed MyCommand(1).
            ' Unlike the other GET handlers, this one also logs the error and adds True.
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), True})
        End Try
    End Sub

    ''' <summary>
    ''' Applies the ad-blocking settings from fields 1 to 7. A parse error is logged by the inner
    ''' Try, but the handler still goes on to apply whatever was stored before the failure.
    ''' </summary>
    Friend Sub Service_SET_ADS_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(Core_Base.CashierPermission.Administration) Then
                    Try
                        With MyParams
                            Try
                                .StopAds = CBool(MyCommand(1))
                                .AdsToFW = CBool(MyCommand(2))
                                .AdsToDNS = CBool(MyCommand(3))
                                .ADsInterval = CInt(MyCommand(4))
                                ' The host is lowercased once here, so values that differ only in
                                ' letter case end up stored the same way.
                                .ADhost = MyCommand(5).ToLower()
                                .AdsMikroTiks.Clear()
                                ' Router IDs arrive joined by ";", usually with a trailing
                                ' separator, as the GET handler produces. Anything that is not
                                ' numeric is dropped. For example, "12;7;" splits into "12", "7"
                                ' and "", and only 12 and 7 are added.
                                Dim ADsIDS() As String = MyCommand(6).Split(";")
                                For Each S As String In ADsIDS
                                    If IsNumeric(S) Then
                                        .AdsMikroTiks.Add(S)
                                    End If
                                Next

                                ' The second router list is rebuilt the same way from field 7,
                                ' after being cleared, so IDs no longer sent are removed.
                                .AdsMikroTiks2.Clear()
                                Dim ADsIDS2() As String = MyCommand(7).Split(";")
                                For Each S As String In ADsIDS2
                                    If IsNumeric(S) Then
                                        .AdsMikroTiks2.Add(S)
                                    End If
                                Next
                            Catch ex As Exception
                                ErrorToLog(ex, "", True)
                            End Try
                        End With
                        ' Resetting the last download time means no earlier download is carried
                        ' over after the settings change.
                        MyParams.LastADsDownload = Nothing

                        ' When blocking is on, the ADs_List LAN entry is linked to the chosen
                        ' routers. ProcessADs then starts on its own thread, so the handler
                        ' returns without waiting for the ad processing to finish.
                        If MyParams.StopAds Then
                            Dim LanInd As Integer = FindLanIndex("ADs_List")
                            If LanInd > -1 Then
                                MyParams.LansList(LanInd).LinkedToTik.Clear()
                                MyParams.LansList(LanInd).LinkedToTik.AddRange(MyParams.AdsMikroTiks)
                            End If

                            Dim ThrADs As Threading.Thread = New Threading.Thread(AddressOf BG_Worker.ProcessADs)
                            ThrADs.Start()
                        Else
                            ' When blocking is off, both ad deny entries are disabled, the
                            ' ADs_List text is emptied, and removal commands are queued for the
                            ' routers.
                            Dim DenyIndex As Integer = FindDenyIndex("ADs_Deny")
                            If DenyIndex > -1 Then
                                MyParams.DenyList(DenyIndex).Enabled = False
                            End If
                            Dim DenyIndex2 As Integer = FindDenyIndex("ADs_Deny2")
                            If DenyIndex2 > -1 Then
                                MyParams.DenyList(DenyIndex2).Enabled = False
                            End If
                            Dim LanInd As Integer = FindLanIndex("ADs_List")
                            If LanInd > -1 Then
                                MyParams.LansList(LanInd).LanText = ""
                            End If

                            Dim RemoveLan As String = "REMOVE_LAN_LIST=ADs_List"
                            Dim RemoveRules As String = "REMOVE_DNS_LIST=MikroBILL_ADs_List"
                            ' Every router object with a connection gets REMOVE_DNS_LIST queued.
                            ' REMOVE_LAN_LIST is queued only if the router's connection GUID is
                            ' linked to ADs_List or that link list is empty, and an empty list
                            ' covers all routers. Routers without a connection are skipped.
                            For i2 = MyParams.MTikObjects.Count - 1 To 0 Step -1
                                Dim TikOBJ As MikroTikObjects = MyParams.MTikObjects(i2)
                                Dim TikCon As Settings.Connection = TikOBJ.MyConnection

                                If Not IsNothing(TikCon) Then
                                    If LanInd > -1 Then
                                        If MyParams.LansList(LanInd).LinkedToTik.IndexOf(TikCon.GUID) > -1 Or
                                            MyParams.LansList(LanInd).LinkedToTik.Count = 0 Then

                                            TikOBJ.ActionStack.Add(RemoveLan)
                                        End If
                                    End If

                                    TikOBJ.ActionStack.Add(RemoveRules)
                                End If
                            Next
                            ' Every router object, including those without a connection, is marked
                            ' for synchronization so that queued actions and changed entries are
                            ' picked up.
                            For i = MyParams.MTikObjects.Count - 1 To 0 Step -1
                                MyParams.MTikObjects(i).NeedToSync = True
                            Next
                        End If

                        Try
                            ' After either branch, the ADs_List links are replaced with the new
                            ' router list. In the blocking-off branch this happens after the
                            ' removals were queued, so the membership test above used the old
                            ' links. In the blocking-on branch it repeats the earlier relinking.
                            Dim MyLand As Settings.LanListInfo = FindLanIndex2("ADs_List")
                            If Not IsNothing(MyLand) Then
                                MyLand.LinkedToTik.Clear()
                                MyLand.LinkedToTik.AddRange(MyParams.AdsMikroTiks)
                            End If
                        Catch ex As Exception
                            ErrorToLog(ex, "", True)
                        End Try

                        WriteActionLog(Core_Base.InitiatorAction.ADsBlockingConfigured, Core_Base.InitiatorType.Cashier, CIND.GUID)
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
    ''' Sends the ad-blocking settings in the field order read by the SET handler. Each router ID is
    ''' followed by ";". For example, IDs 12 and 7 become "12;7;".
    ''' </summary>
    Friend Sub Service_GET_ADS_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(Core_Base.CashierPermission.Administration) Then
                    Dim SB As New StringBuilder()
                    Try
                        With MyParams
                            Dim TikList As New StringBuilder()
                            For Each ID In .AdsMikroTiks
                                TikList.Append(ID & ";")
                            Next
                            Dim TikList2 As New StringBuilder()
                            For Each ID In .AdsMikroTiks2
                                TikList2.Append(ID & ";")
                            Next

                            AddArgsToString(SB, Int(.StopAds), Int(.AdsToFW), Int(.AdsToDNS), .ADsInterval, .ADhost, TikList.ToString, TikList2.ToString)
                            SBG.Send(ConnectedTerminal, "SET_ADS_PARAMS", {SB.ToString})
                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})

                            TikList.Length = 0
                            TikList = Nothing
                        End With
                    Catch ex As Exception
                        ' Errors here are not logged; the terminal only receives WAITER_BAD with
                        ' the echoed MyCommand(1).
                        SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1)})
                    End Try
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Stores the Chatra settings from fields 1 to 3 and rewrites the web configuration.
    ''' WriteWEBConfig and the action log still run if parsing fails partway, since the inner Try
    ''' only logs that failure.
    ''' </summary>
    Friend Sub Service_SET_CHATRA_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(Core_Base.CashierPermission.Administration) Then
                    Try
                        With MyParams
                            Try
                                .UseChatra = CBool(MyCommand(1))
                                .OpenChatraWindowOnHelpPage = CBool(MyCommand(2))
                                .ChatraKEY = MyCommand(3)
                            Catch ex As Exception
                                ErrorToLog(ex, "", True)
                            End Try
                        End With
                        WriteWEBConfig()

                        WriteActionLog(Core_Base.InitiatorAction.ChatraConfigured, Core_Base.InitiatorType.Cashier, CIND.GUID)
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
    ''' Sends the three Chatra fields in the order the SET handler reads them, with booleans as
    ''' numbers.
    ''' </summary>
    Friend Sub Service_GET_CHATRA_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(Core_Base.CashierPermission.Administration) Then
                    Dim SB As New StringBuilder()
                    Try
                        With MyParams
                            AddArgsToString(SB, Int(.UseChatra), Int(.OpenChatraWindowOnHelpPage), .ChatraKEY)
                            SBG.Send(ConnectedTerminal, "SET_CHATRA_PARAMS", {SB.ToString})
                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                        End With
                    Catch ex As Exception
                        SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1)})
                    End Try
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Only raises IgnoreBadHostsTime for BG_Worker to act on. No reply is sent to the terminal,
    ''' and MyCommand is not read.
    ''' </summary>
    Friend Sub Service_REREAD_BADHOSTS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(Core_Base.CashierPermission.Administration) Then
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
    ''' Same as the bad-hosts reread, but for the good-hosts flag on BG_Worker.
    ''' </summary>
    Friend Sub Service_REREAD_GOODHOSTS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(Core_Base.CashierPermission.Administration) Then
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
    ''' Stores the bad-hosts import settings from fields 1 to 11. A field that fails CBool stops the
    ''' handler before the error flag and timestamps below are reset, while the earlier fields stay
    ''' stored.
    ''' </summary>
    Friend Sub Service_SET_BADHOSTS_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(Core_Base.CashierPermission.Administration) Then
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

                            ' The error flag is cleared, and both the last read time and the last
                            ' check time are set to Date.MinValue. Measured from these times, the
                            ' previous read and check look as long ago as possible, and no earlier
                            ' error carries over.
                            MyParams.BadHostError = False
                            MyParams.LastBadHostsReadTime = Date.MinValue
                            BG_Worker.PrevCheckBadHosts = Date.MinValue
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
    ''' Sends the bad-hosts settings in the same order as the SET handler's indexes 1 to 11, with
    ''' booleans as numbers.
    ''' </summary>
    Friend Sub Service_GET_BADHOSTS_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(Core_Base.CashierPermission.Administration) Then
                    Dim SB As New StringBuilder()
                    Try
                        With MyParams
                            AddArgsToString(SB, Int(.ImportBadHosts), .BadHost_Operator, .BadHost_INN, .BadHost_OGRN,
                                            .BadHost_Email, .OpenSSL_Path, .PEM_FilePath, Int(.NewBadHostsWithoutDomains),
                                            Int(.NewBadHostsWithoutIPs), Int(.NewBadHostsAlgoritm), Int(.CombineBadHostIPs))
                            SBG.Send(ConnectedTerminal, "SET_BADHOSTS_PARAMS", {SB.ToString})
                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                        End With
                    Catch ex As Exception
                        SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1)})
                    End Try
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Stores the good-hosts import settings. Index 6 is never read, so the remaining fields keep
    ''' the same positions as in the bad-hosts command, where 6 carries OpenSSL_Path.
    ''' </summary>
    Friend Sub Service_SET_GOODHOSTS_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(Core_Base.CashierPermission.Administration) Then
                    Try
                        With MyParams
                            .ImportGoodHosts = CBool(MyCommand(1))
                            .GoodHost_Operator = MyCommand(2)
                            .GoodHost_INN = MyCommand(3)
                            .GoodHost_OGRN = MyCommand(4)
                            .GoodHost_Email = MyCommand(5)
                            .GoodHosts_PEM_FilePath = MyCommand(7)
                            .NewGoodHostsWithoutDomains = CBool(MyCommand(8))
                            .NewGoodHostsWithoutIPs = CBool(MyCommand(9))
                            .NewGoodHostsAlgoritm = CBool(MyCommand(10))

                            ' As with bad hosts, the error flag is cleared and both times are set
                            ' to Date.MinValue. The previous good-hosts read and check then appear
                            ' as long ago as possible.
                            MyParams.GoodHostError = False
                            MyParams.LastGoodHostsReadTime = Date.MinValue
                            BG_Worker.PrevCheckGoodHosts = Date.MinValue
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

End Module
End Namespace
