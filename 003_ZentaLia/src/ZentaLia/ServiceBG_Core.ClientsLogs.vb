' Handles terminal commands that read or change client-related settings kept in the shared
' MyParams object: news display, money accounts, extra client options, ticket selection, log
' retention and restore-password text, plus a ping that starts a background Waiter_BG. Every
' handler takes the same four arguments: the connected terminal, the ServiceBG used to reply, the
' split command array, and the cashier whose permissions gate the action. GET handlers pack
' MyParams fields with AddArgsToString, send them under the matching SET command name, then send
' WAITER with the request token from MyCommand(1). SET handlers read positional fields back into
' MyParams, and most of them persist the result with WriteWEBConfig. A missing cashier or a
' missing permission gets no reply, except in the ping.
Imports System.Text

Namespace ZentaLia
Partial Module ServiceBG_Core



    ''' <summary>
    ''' Accepts the command only if it has at least three parts and the cashier may edit, view or
    ''' see personal data of clients. For API_Engine connections the client short GUID is at index 2
    ''' and an account number at index 3. For other connections the GUID is at index 1. Only
    ''' API_Engine callers get WAITER_BAD replies on failure; other terminals get no answer.
    ''' </summary>
    Friend Sub Service_GET_PING(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If MyCommand.Length > 2 Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.EditClient) Or
                                CIND.CheckPermission(CashierPermission.ShowPersonalInfo) Or
                                CIND.CheckPermission(CashierPermission.ViewClientInfo) Then

                        Dim USR As User
                        If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            ' FindUSRindexFromShortGUID is called with a second argument of 0 on
                            ' both paths. CLng throws on non-numeric text, and the Catch below
                            ' handles it.
                            USR = FindIndexCore.FindUSRindexFromShortGUID(CLng(MyCommand(2)), 0)
                        Else
                            USR = FindIndexCore.FindUSRindexFromShortGUID(CLng(MyCommand(1)), 0)
                        End If
                        If Not IsNothing(USR) Then
                            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                                ' The account number must lie between 0 and the count of IP_MAC
                                ' entries, inclusive. Example: with 2 entries, the values 0, 1 and
                                ' 2 pass, while 3 or -1 are rejected. Index 3 is read even though
                                ' only Length > 2 was checked, so a three-part API command ends in
                                ' the Catch.
                                If USR.Autorize.IP_MAC.Count < CInt(MyCommand(3)) Or CInt(MyCommand(3)) < 0 Then
                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Bad client account number!"})
                                    Exit Sub
                                End If
                            End If
                            ' The actual work runs in Waiter_BG.Go on its own thread, so this
                            ' handler returns at once and sends no reply itself on this path.
                            ' Waiter_BG gets the whole command array.
                            Dim SSH1 As New Waiter_BG(ConnectedTerminal, MyCommand)
                            Dim StarterTHR As New System.Threading.Thread(AddressOf SSH1.Go)
                            StarterTHR.Start()
                        Else
                            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Client not found!"})
                            End If
                        End If
                    Else
                        If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            ' The rejection text is Strings(1125) with the cashier login put in
                            ' its placeholder.
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                ' API_Engine callers get the exception message and stack trace, joined by
                ' NewLineConst, as the failure text.
                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Reads two booleans from MyCommand(1) and MyCommand(2), records the change in the action log,
    ''' then persists it with WriteWEBConfig. No WAITER reply is sent. If a CBool fails, the Catch
    ''' only logs, and any flag assigned before the failure stays changed in memory without being
    ''' written.
    ''' </summary>
    Friend Sub Service_SET_NEWS_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    With MyParams
                        .ShowNews = CBool(MyCommand(1))
                        .LKStartWithNews = CBool(MyCommand(2))
                        WriteActionLog(InitiatorAction.NewsConfigChanged, InitiatorType.Cashier, CIND.GUID, 0L, 0L)
                        WriteWEBConfig()
                    End With
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Replies with ShowNews and LKStartWithNews, passed through Int so they travel as numbers. The
    ''' setter turns them back into flags with CBool. The data message goes first and the WAITER
    ''' confirmation second. If anything throws, the caller gets WAITER_BAD with "False" for its
    ''' token.
    ''' </summary>
    Friend Sub Service_GET_NEWS_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try

            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then

                    Dim SBuild As New StringBuilder
                    With MyParams
                        AddArgsToString(SBuild, {
                                        Int(.ShowNews),
                                        Int(.LKStartWithNews)
                                        })
                        SBG.Send(ConnectedTerminal, "SET_NEWS_PARAMS", {SBuild.ToString})
                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), CStr(True)})
                        ' The web config is written again here even though nothing was changed.
                        WriteWEBConfig()
                    End With
                End If
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), CStr(False)})
            ErrorToLog(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Sets the two money-account flags from positions 1 and 2 and persists them. Unlike the news
    ''' setter, it writes no action log and sends no reply.
    ''' </summary>
    Friend Sub Service_SET_MONEY_ACCOUNTS_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try

            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then

                    With MyParams
                        .CashFromUsersToMoneyAcc = CBool(MyCommand(1))
                        .FullPayRecomendationOnMoneyAcc = CBool(MyCommand(2))
                    End With
                    WriteWEBConfig()
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors Service_GET_NEWS_PARAMS for the two money-account flags: data message, then WAITER,
    ''' then a config write. Any exception results in WAITER_BAD.
    ''' </summary>
    Friend Sub Service_GET_MONEY_ACCOUNTS_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then

                    Dim SBuild As New StringBuilder
                    With MyParams
                        AddArgsToString(SBuild, {
                                        Int(.CashFromUsersToMoneyAcc),
                                        Int(.FullPayRecomendationOnMoneyAcc)
                                        })
                        SBG.Send(ConnectedTerminal, "SET_MONEY_ACCOUNTS_PARAMS", {SBuild.ToString})
                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), CStr(True)})
                        WriteWEBConfig()
                    End With
                End If
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), CStr(False)})
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The positions read here follow the field order that Service_GET_CLIENTS_EXTRA_PARAMS sends.
    ''' Positions 8 to 12 (HTTP_Back and the old-ticket fields in that payload) are skipped and left
    ''' unchanged. Fields are assigned one by one, so an exception part way through leaves the
    ''' earlier ones changed in memory, and WriteWEBConfig is skipped.
    ''' </summary>
    Friend Sub Service_SET_CLIENTS_EXTRA_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try

            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then

                    Dim ChangeLng As Boolean
                    With MyParams
                        .AllowAutoCredit = CBool(MyCommand(1))
                        .UserCanStartAt1st = CBool(MyCommand(2))
                        .TicketsToEmail = CBool(MyCommand(3))
                        .EmailsToTickets = CStr(MyCommand(4))
                        .ClientCanReadTickets = CBool(MyCommand(5))
                        .ArchiveWEBLogin = CBool(MyCommand(6))
                        .UsePhpTime = CBool(MyCommand(7))
                        .NoAccessWithoutPassport = CBool(MyCommand(13))
                        ' Only the text before the first " (" is kept. Example: "English (EN)"
                        ' becomes "English". A value with no " (" is kept whole.
                        Dim NewLng As String = Split(MyCommand(14), " (")(0)
                        ' A stored "RUS" or an empty value is treated as "Русский" before the
                        ' comparison. That way, choosing "Русский" when "RUS" is stored does not
                        ' count as a language change.
                        If MyParams.Language = "RUS" Or MyParams.Language.Length = 0 Then
                            MyParams.Language = "Русский"
                        End If
                        If MyParams.Language = "RUS" Or MyParams.Language.Length = 0 Then
                            MyParams.Language = "Русский"
                        End If
                        ' ChangeLng is computed before the new value overwrites Language. It later
                        ' decides whether SLC.SaveCFG runs.
                        ChangeLng = (MyParams.Language <> NewLng)
                        MyParams.Language = NewLng
                        Try
                            ' A failure to write the base parameter is logged with the extra flag
                            ' and then ignored. The rest of the settings still apply.
                            Core_Win.WriteBaseParam("language", NewLng)
                        Catch ex As Exception
                            ErrorToLog(ex, "", True)
                        End Try
                        .NoInternetWithoutOferta = CBool(MyCommand(15))
                        .BookmarkMessage = CBool(MyCommand(16))
                        ' The list is cleared before position 17 is read. If that read throws, the
                        ' list stays empty in memory.
                        .NoInternetWithoutOfertaObjects.Clear()
                        Dim Arr() As String = MyCommand(17).Split(";")
                        For Each C In Arr
                            ' Entries of two characters or fewer, text that is not numeric, and
                            ' values that CLng cannot convert are all skipped without error.
                            ' Example: "12345;7;abc;67890;" adds 12345 and 67890 only. The empty
                            ' piece after the trailing ';' is dropped by the length check.
                            If C.Length > 2 Then
                                Try
                                    If IsNumeric(C) Then
                                        .NoInternetWithoutOfertaObjects.Add(CLng(C))
                                    End If
                                Catch ex As Exception

                                End Try
                            End If
                        Next
                    End With
                    WriteWEBConfig()
                    WriteActionLog(InitiatorAction.ClientsPrefsChanged, InitiatorType.Cashier, CIND.GUID, 0L, 0L)
                    ' SLC.SaveCFG(True) runs only when the language actually changed, and only
                    ' after the web config and the action log have been written.
                    If ChangeLng Then
                        SLC.SaveCFG(True)
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Updates SelectOldTickets and DefaultTicketMaster in MyParams only. This handler calls no
    ''' WriteWEBConfig, writes no action log and sends no reply.
    ''' </summary>
    Friend Sub Service_SET_SELECT_TICKETS_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try

            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then

                    With MyParams
                        .SelectOldTickets = CBool(MyCommand(1))
                        .DefaultTicketMaster = CLng(MyCommand(2))
                    End With
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' NoWaiter = True sends only the SET_CLIENTS_EXTRA_PARAMS data, without a WAITER confirmation.
    ''' This lets the settings be pushed without an open request. The error path still sends
    ''' WAITER_BAD.
    ''' </summary>
    Friend Sub Service_GET_CLIENTS_EXTRA_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo, Optional ByVal NoWaiter As Boolean = False)
        Try

            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim SBuild As New StringBuilder
                    With MyParams
                        Dim Sbuild2 As New StringBuilder
                        For Each lng In MyParams.NoInternetWithoutOfertaObjects
                            ' Each object ID is followed by ';', including the last one. The
                            ' setter splits on ';' and ignores the empty last piece, so the list
                            ' round-trips.
                            Sbuild2.Append(lng & ";")
                        Next
                        ' The position of each value in this array is what the setter's MyCommand
                        ' indices rely on. Reordering or inserting items shifts every later field
                        ' on the SET side.
                        AddArgsToString(SBuild, {
                                        Int(.AllowAutoCredit),
                                        Int(.UserCanStartAt1st),
                                        Int(.TicketsToEmail),
                                        .EmailsToTickets,
                                        Int(.ClientCanReadTickets),
                                        Int(.ArchiveWEBLogin),
                                        Int(.UsePhpTime),
                                        .HTTP_Back,
                                        Int(.SelectOldTickets),
                                        CStr(.OldTicketsRemontTime),
                                        CStr(.OldTicketsConnectTime),
                                        CStr(.OldTicketsOtherTime),
                                        Int(.NoAccessWithoutPassport),
                                        .Language,
                                        Int(.NoInternetWithoutOferta),
                                        Int(.BookmarkMessage),
                                        Sbuild2.ToString
                                        })
                    End With
                    SBG.Send(ConnectedTerminal, "SET_CLIENTS_EXTRA_PARAMS", {SBuild.ToString})
                    If NoWaiter = False Then
                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), CStr(True)})
                    End If
                End If
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), CStr(False)})
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Reads six flags, the caller-ID log source and six retention periods. Each period is compared
    ''' with its stored value before being saved. When a period changes, its Drop timestamp is set
    ''' to Now and a DELETE for rows older than today minus that many months is handed to
    ''' AddToSQLStack. The action log is written, but no config write and no reply happen here.
    ''' </summary>
    Friend Sub Service_SET_CLIENTS_LOGS_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try

            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then

                    With MyParams
                        .SaveSpeeds = CBool(MyCommand(1))
                        .SaveChangeOnOfflineStatus = CBool(MyCommand(2))
                        .SavePPP_IPs = CBool(MyCommand(3))
                        .SaveTrafOfDay = CBool(MyCommand(4))
                        .ActionsLog = CBool(MyCommand(5))
                        .UseCallerIDlogin = CBool(MyCommand(6))
                        ' The number at position 7 is converted to the CallerIDlogType enum
                        ' without any range check.
                        Dim NEW_I As Settings.CallerIDlogType = CInt(MyCommand(7))
                        .CallerIDlogFrom = NEW_I
                        ' The comparison uses CDbl, while CInt(-CDbl(...)) turns the period into
                        ' whole months, rounding half to even. Example: "2.5" gives AddMonths(-2).
                        ' A period of 0 gives AddMonths(0), which deletes every row dated before
                        ' today's midnight.
                        If .SaveSpeedsInterval <> CDbl(MyCommand(8)) Then
                            .DropSaveSpeedsInterval = Now
                            ' trafstat is the only table cut off by a formatted date-time string.
                            ' The other tables below are compared against DateToUNIXtime values.
                            AddToSQLStack("DELETE FROM `trafstat` WHERE `traftime` < '" & Today.AddMonths(CInt(-CDbl(MyCommand(8)))).ToString("yyyy-MM-dd HH:mm:ss") & "';" & NewLineConst)
                        End If
                        If .SaveChangeOnOfflineStatusInterval <> CDbl(MyCommand(9)) Then
                            .DropSaveChangeOnOfflineStatusInterval = Now
                            AddToSQLStack("DELETE FROM `logons` WHERE `actiondate` < " & DateToUNIXtime(Today.AddMonths(CInt(-CDbl(MyCommand(9))))) & ";" & NewLineConst)
                        End If
                        If .SavePPP_IPsInterval <> CDbl(MyCommand(10)) Then
                            .DropSavePPP_IPsInterval = Now
                            AddToSQLStack("DELETE FROM `users_ip` WHERE `actiondate` < " & DateToUNIXtime(Today.AddMonths(CInt(-CDbl(MyCommand(10))))) & ";" & NewLineConst)
                        End If
                        If .SaveTrafOfDayInterval <> CDbl(MyCommand(11)) Then
                            .DropSaveTrafOfDayInterval = Now
                            AddToSQLStack("DELETE FROM `trafofday` WHERE `day` < " & DateToUNIXtime(Today.AddMonths(CInt(-CDbl(MyCommand(11))))) & ";" & NewLineConst)
                        End If
                        If .ActionsLogInterval <> CDbl(MyCommand(12)) Then
                            .DropActionsLogInterval = Now
                            AddToSQLStack("DELETE FROM `actionslog2` WHERE `timeval` < " & DateToUNIXtime(Today.AddMonths(CInt(-CDbl(MyCommand(12))))) & ";" & NewLineConst)
                        End If
                        If .UseCallerIDloginInterval <> CDbl(MyCommand(13)) Then
                            .DropUseCallerIDloginInterval = Now
                            AddToSQLStack("DELETE FROM `users_caller_id` WHERE `actiondate` < " & DateToUNIXtime(Today.AddMonths(CInt(-CDbl(MyCommand(13))))) & ";" & NewLineConst)
                        End If
                        ' These assignments must come after every comparison above. If they were
                        ' moved earlier, the stored and new values would always be equal and no
                        ' cleanup would be queued.
                        .SaveSpeedsInterval = CInt(MyCommand(8))
                        .SaveChangeOnOfflineStatusInterval = CInt(MyCommand(9))
                        .SavePPP_IPsInterval = CInt(MyCommand(10))
                        .SaveTrafOfDayInterval = CInt(MyCommand(11))
                        .ActionsLogInterval = CInt(MyCommand(12))
                        .UseCallerIDloginInterval = CInt(MyCommand(13))
                        WriteActionLog(InitiatorAction.ClientsLogPrefsChanged, InitiatorType.Cashier, CIND.GUID, 0L, 0L)
                    End With
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Booleans are sent as CStr text ("True"/"False"), except UseCallerIDlogin, which goes through
    ''' Int first, like the other getters. The field order matches the MyCommand positions 1 to 13
    ''' read by the setter.
    ''' </summary>
    Friend Sub Service_GET_CLIENTS_LOGS_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try

            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim SBuild As New StringBuilder
                    With MyParams
                        AddArgsToString(SBuild, {
                                        CStr(.SaveSpeeds),
                                        CStr(.SaveChangeOnOfflineStatus),
                                        CStr(.SavePPP_IPs),
                                        CStr(.SaveTrafOfDay),
                                        CStr(.ActionsLog),
                                        CStr(Int(.UseCallerIDlogin)),
                                        CStr(.CallerIDlogFrom),
                                        CStr(.SaveSpeedsInterval),
                                        CStr(.SaveChangeOnOfflineStatusInterval),
                                        CStr(.SavePPP_IPsInterval),
                                        CStr(.SaveTrafOfDayInterval),
                                        CStr(.ActionsLogInterval),
                                        CStr(.UseCallerIDloginInterval)
                                        })
                    End With
                    SBG.Send(ConnectedTerminal, "SET_CLIENTS_LOGS_PARAMS", {SBuild.ToString})
                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), CStr(True)})
                End If
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), CStr(False)})
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Hands the text at MyCommand(1) and SMSInformer.RestorePassEmailText3 to FillIntegerArr, then
    ''' persists the config. No action log and no reply follow.
    ''' </summary>
    Friend Sub Service_SET_CLIENTS_RESTORE_WITH_EMAIL_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try

            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then

                    With MyParams
                        FillIntegerArr(.SMSInformer.RestorePassEmailText3, MyCommand(1))
                    End With
                    WriteWEBConfig()
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

End Module
End Namespace
