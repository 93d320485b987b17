' Handles administrative commands from connected terminals that read or change payment and
' TV-provider settings held in the shared MyParams object. Each handler takes the terminal, the
' ServiceBG sender, the split command array and the cashier, and does nothing unless the cashier
' is present and holds the required permission. GET handlers pack settings with AddArgsToString,
' send them under the matching SET_ command name, then answer the waiter ID in MyCommand(1) with
' WAITER, or with WAITER_BAD from the catch. SET handlers read positional fields from MyCommand,
' write them into MyParams, may re-key services and user billing entries, and persist with
' WriteWEBConfig without sending a reply. The UPDATE and REFRESH handlers only set flags or clear
' stored references.
Namespace ZentaLia
Partial Module ServiceBG_Core
    ''' <summary>
    ''' Sends the Payeer settings back to an administrator's terminal. MyCommand(1) is the waiter
    ''' ID, echoed in both the success and the failure reply. If the cashier is missing or lacks
    ''' Administration permission, nothing is sent at all.
    ''' </summary>
    Friend Sub Service_GET_ONLINE_PAYMENT_PAYEER_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim resp As New Text.StringBuilder
                    With MyParams
                        ' Joins the allowed IP list with ";". An empty list gives an empty string.
                        Dim AllowedIPs As String = Join(.PayeerAllowedIP.ToArray, ";")
                        If IsNothing(AllowedIPs) Then AllowedIPs = ""

                        Dim ZonesGUIDS As New Text.StringBuilder
                        ' Each GUID is followed by ";", and the trailing one is trimmed when
                        ' packed, so GUIDs 5 and 7 become "5;7".
                        For Each z In MyParams.Payeer_LinkedGUIDs
                            ZonesGUIDS.Append(z & ";")
                        Next
                        ' The field order here is the wire format the terminal reads.
                        ' EnablePayWithPayeer, PayInIframe and UsePayeerIPFilter go as CStr of a
                        ' Boolean ("True"/"False"), while UsePayeerStdTitle goes through Int as a
                        ' number, so one message mixes both encodings. Trim on the IP list removes
                        ' ";" from both ends.
                        AddArgsToString(resp, {CStr(.EnablePayWithPayeer), .PayeerShopID, .PayeerShopKey, CStr(.PayInIframe), CStr(.PayeerMinPlat), CStr(.OnlinePayComm_Payeer), CStr(.OnlinePayComm_Payeer2), CStr(.UsePayeerIPFilter), AllowedIPs.Trim(";"c), ZonesGUIDS.ToString.TrimEnd(";"c), CStr(Int(.UsePayeerStdTitle)), .PayeerTitle})
                        SBG.Send(ConnectedTerminal, "SET_ONLINE_PAYMENT_PAYEER_PARAMS", {resp.ToString}, False)
                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), CStr(True)}, False)
                    End With
                End If
            End If
        Catch ex As Exception
            ' Sent from the catch so the waiting terminal is told the request failed. It indexes
            ' MyCommand(1) again, so if that element is missing this line throws, and an exception
            ' raised inside a Catch block is not handled by the same Try.
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), CStr(False)}, False)
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Only raises NeedToUpdate_Yandexes for an administrator, and only when SVCc exists. This
    ''' handler performs no update itself and sends no reply.
    ''' </summary>
    Friend Sub Service_UPDATE_YANDEXES(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    If Not IsNothing(SVCc) Then NeedToUpdate_Yandexes = True
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Follows the same pattern as the Yandex handler, for NeedToUpdate_LiqPays.
    ''' </summary>
    Friend Sub Service_UPDATE_LIQPAYS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    If Not IsNothing(SVCc) Then NeedToUpdate_LiqPays = True
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Requires EditClient rather than Administration. The whole command array is handed to a
    ''' Waiter_BG on a new thread, so this returns at once. Exceptions thrown inside Go happen on
    ''' that thread and are not caught by this Try, so the WAITER_BAD below covers only failures
    ''' while creating or starting the thread.
    ''' </summary>
    Friend Sub Service_REFRESH_OMEGA_TV_CODE(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.EditClient) Then
                    Dim w = New Waiter_BG(ConnectedTerminal, MyCommand, Nothing)
                    Dim thrd = New Threading.Thread(AddressOf w.Go)
                    thrd.Start()
                End If
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), CStr(False)}, False)
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Positional fields: 1 enable flag, 2 private key, 3 public key, 4 by-client flag, 5 FIO flag,
    ''' 6 logs flag, 7 API URL. CBool accepts "True"/"False" or numeric text where nonzero means
    ''' True, which matches what GET_TV_OMEGA_PARAMS sends. Fields are assigned one by one, so an
    ''' exception part-way leaves the earlier ones changed in MyParams without WriteWEBConfig
    ''' running.
    ''' </summary>
    Friend Sub Service_SET_TV_OMEGA_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim resp As New Text.StringBuilder
                    With MyParams
                        ' This must run before UseOmegaTV is overwritten, because it compares the
                        ' stored flag with the incoming one. Going from True to "False" sets
                        ' Refresh_OmegaTV_Services True, while resending the same value sets it
                        ' False.
                        MyParams.Refresh_OmegaTV_Services = (.UseOmegaTV <> CBool(MyCommand(1)))

                        .UseOmegaTV = CBool(MyCommand(1))
                        .OmegaTV_PrivateKey = MyCommand(2)
                        .OmegaTV_PublicKey = MyCommand(3)
                        .OmegaTV_By_Client = CBool(MyCommand(4))
                        .OmegaTVNeedFIO = CBool(MyCommand(5))
                        .Omega_Logs = CBool(MyCommand(6))
                        ' Surrounding spaces and every trailing slash are removed, so a value
                        ' ending in "api// " is stored ending in "api".
                        .OmegaTV_API_URL = MyCommand(7).Trim.TrimEnd("/"c)
                        ' Both MD5 values and LastOmegaTVRef are cleared whenever these settings
                        ' are saved, whether or not anything changed.
                        .OmegaTVChannelsMD5 = ""
                        .OmegaTVSubscriptionsMD5 = ""
                        .LastOmegaTVRef = Nothing

                        ' Persists MyParams. It is reached only if every field above converted
                        ' without an exception.
                        WriteWEBConfig()
                    End With
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Returns the Omega TV settings in the same order SET_TV_OMEGA_PARAMS reads them, with
    ''' booleans sent through Int as numbers.
    ''' </summary>
    Friend Sub Service_GET_TV_OMEGA_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim resp As New Text.StringBuilder
                    With MyParams
                        AddArgsToString(resp, {CStr(Int(.UseOmegaTV)), .OmegaTV_PrivateKey, .OmegaTV_PublicKey, CStr(Int(.OmegaTV_By_Client)), CStr(Int(.OmegaTVNeedFIO)), CStr(Int(.Omega_Logs)), .OmegaTV_API_URL})
                        SBG.Send(ConnectedTerminal, "SET_TV_OMEGA_PARAMS", {resp.ToString}, False)
                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), CStr(True)}, False)
                    End With
                End If
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), CStr(False)}, False)
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Forces Refresh_OmegaTV_Services on and clears LastOmegaTVRef. It touches no other setting,
    ''' does not write the config and sends no reply.
    ''' </summary>
    Friend Sub Service_REFRESH_TV_OMEGA_CHANNELS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    MyParams.Refresh_OmegaTV_Services = True
                    MyParams.LastOmegaTVRef = Nothing
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Positional fields: 1 enable, 2 by-client, 3 FIO flag, 4 salt, 5 partner ID, 6 partner list,
    ''' 7 service re-key list. Sweet_Logs is not read here, although GET_TV_SWEET_PARAMS sends it.
    ''' </summary>
    Friend Sub Service_SET_TV_SWEET_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim resp As New Text.StringBuilder
                    With MyParams
                        .UseSweetTV = CBool(MyCommand(1))
                        .Sweet_By_Client = CBool(MyCommand(2))
                        .SweetTVNeedFIO = CBool(MyCommand(3))
                        .Sweet_Salt = MyCommand(4)
                        .Sweet_PartnerID = MyCommand(5)

                        ' The partner list is replaced, not merged. Entries are "name~id"
                        ' separated by "^", and an entry is kept only when it has a "~" and a
                        ' numeric id. For "A~1^B~x^" only A is kept: "B~x" fails IsNumeric, and
                        ' the empty text after the last "^" has no "~".
                        MyParams.SweetYBase.Clear()
                        Dim pars() As String = MyCommand(6).Split("^"c)
                        For i = 0 To pars.Length - 1
                            Dim tpar As String = pars(i)
                            Dim param() As String = tpar.Split("~"c)
                            If param.Length > 1 Then
                                If IsNumeric(param(1)) Then
                                    Dim tr As New Settings.TrinitYBaseInfo(param(0), param(1))
                                    If Not IsNothing(tr) Then
                                        MyParams.SweetYBase.Add(tr)
                                    End If
                                End If
                            End If
                        Next

                        ' Each "old~new" pair re-keys one existing service. Both parts must be
                        ' numeric, and the GUID is the fixed prefix followed by the digits, so
                        ' "42~57" looks up GUID 12850642 and renames it to 12850657. A pair whose
                        ' old GUID matches no service is skipped.
                        For Each muTr In MyCommand(7).Split("^"c)
                            Dim muTvPars() As String = muTr.Split("~"c)
                            If muTvPars.Length > 1 Then
                                If IsNumeric(muTvPars(0)) And IsNumeric(muTvPars(1)) Then
                                    Dim serv = FindServiceIndexFromGUID(CLng("128506" & muTvPars(0)))
                                    If Not IsNothing(serv) Then
                                        ' oldG is captured before any change. Every user's current
                                        ' services and scheduled payments that point at it are
                                        ' redirected to newG, and the service's own GUID is
                                        ' changed only after all users are done.
                                        Dim oldG = serv.GUID
                                        Dim newG = CLng("128506" & muTvPars(1))
                                        For i = UsersArray.Count - 1 To 0 Step -1
                                            Dim u = UsersArray(i)
                                            For j = u.Billing.CurServices.Count - 1 To 0 Step -1
                                                Dim srv = u.Billing.CurServices(j)
                                                If srv.DstGUID = oldG Then srv.DstGUID = newG
                                            Next
                                            For j = u.Billing.ScheduledPaying.Count - 1 To 0 Step -1
                                                Dim sp = u.Billing.ScheduledPaying(j)
                                                If Not IsNothing(sp) Then
                                                    If sp.DstGUID = oldG Then sp.DstGUID = newG
                                                End If
                                            Next
                                        Next
                                        serv.GUID = newG
                                    End If
                                End If
                            End If
                        Next

                        ' Cleared after re-keying, then everything is persisted in a single write.
                        MyParams.LastSweetTVRef = Nothing
                        WriteWEBConfig()
                    End With
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds the partner list in the "name~id^" form that SET_TV_SWEET_PARAMS parses. The
    ''' trailing "^" yields an empty entry, which the parser skips. Sweet_Logs is sent last.
    ''' </summary>
    Friend Sub Service_GET_TV_SWEET_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim resp As New Text.StringBuilder
                    With MyParams
                        Dim Partners As New Text.StringBuilder
                        For i = 0 To .SweetYBase.Count - 1
                            Dim t = .SweetYBase(i)
                            Partners.Append(t.Name & "~" & t.ID & "^")
                        Next
                        AddArgsToString(resp, {CStr(Int(.UseSweetTV)), CStr(Int(.Sweet_By_Client)), CStr(Int(.SweetTVNeedFIO)), .Sweet_Salt, .Sweet_PartnerID, Partners.ToString, CStr(Int(.Sweet_Logs))})
                        SBG.Send(ConnectedTerminal, "SET_TV_SWEET_PARAMS", {resp.ToString}, False)
                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), CStr(True)}, False)
                    End With
                End If
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), CStr(False)}, False)
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Uses the same field layout and parsing as SET_TV_SWEET_PARAMS, but fills TrinitYBase and
    ''' builds service GUIDs with the 128503 prefix. Trinity_Logs is not read.
    ''' </summary>
    Friend Sub Service_SET_TV_TRINITY_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim resp As New Text.StringBuilder
                    With MyParams
                        .UseTrinityTV = CBool(MyCommand(1))
                        .TrinitY_By_Client = CBool(MyCommand(2))
                        .TrinityTVNeedFIO = CBool(MyCommand(3))
                        .TrinitY_Salt = MyCommand(4)
                        .TrinitY_PartnerID = MyCommand(5)

                        MyParams.TrinitYBase.Clear()
                        Dim pars() As String = MyCommand(6).Split("^"c)
                        For i = 0 To pars.Length - 1
                            Dim tpar As String = pars(i)
                            Dim param() As String = tpar.Split("~"c)
                            If param.Length > 1 Then
                                If IsNumeric(param(1)) Then
                                    Dim tr As New Settings.TrinitYBaseInfo(param(0), param(1))
                                    If Not IsNothing(tr) Then
                                        MyParams.TrinitYBase.Add(tr)
                                    End If
                                End If
                            End If
                        Next

                        For Each muTr In MyCommand(7).Split("^"c)
                            Dim muTvPars() As String = muTr.Split("~"c)
                            If muTvPars.Length > 1 Then
                                If IsNumeric(muTvPars(0)) And IsNumeric(muTvPars(1)) Then
                                    ' With this prefix, the pair "3~4" turns service 1285033 into
                                    ' 1285034.
                                    Dim serv = FindServiceIndexFromGUID(CLng("128503" & muTvPars(0)))
                                    If Not IsNothing(serv) Then
                                        Dim oldG = serv.GUID
                                        Dim newG = CLng("128503" & muTvPars(1))
                                        For i = UsersArray.Count - 1 To 0 Step -1
                                            Dim u = UsersArray(i)
                                            For j = u.Billing.CurServices.Count - 1 To 0 Step -1
                                                Dim srv = u.Billing.CurServices(j)
                                                If Not IsNothing(srv) Then
                                                    If srv.DstGUID = oldG Then srv.DstGUID = newG
                                                End If
                                            Next
                                            For j = u.Billing.ScheduledPaying.Count - 1 To 0 Step -1
                                                Dim sp = u.Billing.ScheduledPaying(j)
                                                If Not IsNothing(sp) Then
                                                    If sp.DstGUID = oldG Then sp.DstGUID = newG
                                                End If
                                            Next
                                        Next
                                        serv.GUID = newG
                                    End If
                                End If
                            End If
                        Next

                        ' Persisted once, after both the partner list and every re-key pair are
                        ' applied.
                        MyParams.LastTrinityTVRef = Nothing
                        WriteWEBConfig()
                    End With
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Mirrors GET_TV_SWEET_PARAMS for the Trinity settings and TrinitYBase, in the order
    ''' SET_TV_TRINITY_PARAMS reads them.
    ''' </summary>
    Friend Sub Service_GET_TV_TRINITY_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim resp As New Text.StringBuilder
                    With MyParams
                        Dim Partners As New Text.StringBuilder
                        For i = 0 To .TrinitYBase.Count - 1
                            Dim t = .TrinitYBase(i)
                            Partners.Append(t.Name & "~" & t.ID & "^")
                        Next
                        AddArgsToString(resp, {CStr(Int(.UseTrinityTV)), CStr(Int(.TrinitY_By_Client)), CStr(Int(.TrinityTVNeedFIO)), .TrinitY_Salt, .TrinitY_PartnerID, Partners.ToString, CStr(Int(.Trinity_Logs))})
                        SBG.Send(ConnectedTerminal, "SET_TV_TRINITY_PARAMS", {resp.ToString}, False)
                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), CStr(True)}, False)
                    End With
                End If
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), CStr(False)}, False)
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Field order is enable, partner ID, by-client, FIO, partner list, test flag, suffix, logs.
    ''' This matches indexes 1 to 5 and 7 to 9 read by SET_TV_MEGOGO_PARAMS, whose index 6 is the
    ''' re-key list.
    ''' </summary>
    Friend Sub Service_GET_TV_MEGOGO_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim resp As New Text.StringBuilder
                    With MyParams
                        Dim Partners As New Text.StringBuilder
                        For i = 0 To .MegogoBase.Count - 1
                            Dim t = .MegogoBase(i)
                            Partners.Append(t.Name & "~" & t.ID & "^")
                        Next
                        AddArgsToString(resp, {CStr(Int(.UseMegogoTV)), .MegogoPartnerID, CStr(Int(.MegogoTV_By_Client)), CStr(Int(.MegogoTVNeedFIO)), Partners.ToString, CStr(Int(.MegogoIsTest)), .MegogoSuffix, CStr(Int(.Megogo_Logs))})
                        SBG.Send(ConnectedTerminal, "SET_TV_MEGOGO_PARAMS", {resp.ToString}, False)
                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), CStr(True)}, False)
                    End With
                End If
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), CStr(False)}, False)
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Positional fields: 1 enable, 2 partner ID, 3 by-client, 4 FIO, 5 partner list, 6 re-key
    ''' list, 7 test flag, 8 suffix, 9 logs.
    ''' </summary>
    Friend Sub Service_SET_TV_MEGOGO_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim resp As New Text.StringBuilder
                    With MyParams
                        .UseMegogoTV = CBool(MyCommand(1))
                        .MegogoPartnerID = MyCommand(2)
                        .MegogoTV_By_Client = CBool(MyCommand(3))
                        .MegogoTVNeedFIO = CBool(MyCommand(4))
                        MyParams.MegogoBase.Clear()
                        ' Unlike the Sweet and Trinity parsers, this one does not check the id
                        ' part with IsNumeric. Any "name~id" entry containing at least one "~" is
                        ' kept.
                        For Each par In MyCommand(5).Split("^"c)
                            Dim pars() As String = par.Split("~"c)
                            If pars.Length > 1 Then
                                Dim tr As New Settings.TrinitYBaseInfo(pars(0), pars(1))
                                If Not IsNothing(tr) Then
                                    MyParams.MegogoBase.Add(tr)
                                End If
                            End If
                        Next

                        For Each muTr In MyCommand(6).Split("^"c)
                            Dim muTvPars() As String = muTr.Split("~"c)
                            If muTvPars.Length > 1 Then
                                ' Megogo pairs are not numeric IDs. Each side is hashed with
                                ' GetInt64HashCode, the first ten characters of the hash's decimal
                                ' text are appended to the 128505 prefix, and the result is parsed
                                ' as the GUID. Old and new go through the same rule, so the same
                                ' text always maps to the same GUID.
                                Dim oldM = CLng("128505" & GetInt64HashCode(muTvPars(0)).ToString.Substring(0, 10))
                                Dim serv = FindServiceIndexFromGUID(oldM)
                                If Not IsNothing(serv) Then
                                    Dim oldG = serv.GUID
                                    ' From here the re-key follows the same user-wide redirect of
                                    ' current services and scheduled payments as the Sweet and
                                    ' Trinity handlers, renaming the service last.
                                    Dim newG = CLng("128505" & GetInt64HashCode(muTvPars(1)).ToString.Substring(0, 10))
                                    For i = UsersArray.Count - 1 To 0 Step -1
                                        Dim u = UsersArray(i)
                                        For j = u.Billing.CurServices.Count - 1 To 0 Step -1
                                            Dim srv = u.Billing.CurServices(j)
                                            If Not IsNothing(srv) Then
                                                If srv.DstGUID = oldG Then srv.DstGUID = newG
                                            End If
                                        Next
                                        For j = u.Billing.ScheduledPaying.Count - 1 To 0 Step -1
                                            Dim sp = u.Billing.ScheduledPaying(j)
                                            If Not IsNothing(sp) Then
                                                If sp.DstGUID = oldG Then sp.DstGUID = newG
                                            End If
                                        Next
                                    Next
                                    serv.GUID = newG
                                End If
                            End If
                        Next
                        ' These are read after the re-key loop. An exception here therefore leaves
                        ' the partner list and GUID changes applied in memory, while these three
                        ' fields and the config write are skipped.
                        .MegogoIsTest = CBool(MyCommand(7))
                        .MegogoSuffix = MyCommand(8)
                        .Megogo_Logs = CBool(MyCommand(9))
                        MyParams.LastMegogoTVRef = Nothing
                        WriteWEBConfig()
                    End With
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
End Module
End Namespace
