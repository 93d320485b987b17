' Handlers for commands from connected terminals. Each takes the split command array, returns
' early unless a cashier object is present, and most also check a cashier permission. They then
' read or change shared process state: the user objects, the MyParams settings, the recently-added
' login and contract lists, and the Skat and RADIUS worker threads. Handlers that reply use
' SBG.Send with "WAITER" or "WAITER_BAD", and the reply echoes MyCommand(1) so the terminal can
' match it to its request. Several handlers send nothing on success or failure and only log errors
' through ErrorToLog.
Namespace ZentaLia
Partial Module ServiceBG_Core
    ''' <summary>
    ''' Sets a user's Megogo ID, login and password, and pushes the new credentials to the Megogo
    ''' partner API. MyCommand(1) is the user's short GUID and is also echoed in the reply.
    ''' MyCommand(2) is the Megogo ID, and MyCommand(3) and MyCommand(4) are the login and password.
    ''' </summary>
    Friend Sub Service_SET_MEGOGO_TV_USER_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If MyCommand.Length > 2 Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.Administration) Or CIND.CheckPermission(CashierPermission.EditClient) Then
                        ' Only non-API_Engine terminals get this branch. An API_Engine terminal
                        ' that passes the permission check gets no change and no reply.
                        If ConnectedTerminal.ConnectionType <> Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            Dim U_ID As Long = CLng(MyCommand(1))
                            Dim Userr As User = FindIndexCore.FindUSRindexFromShortGUID(U_ID, 0, Nothing, -1)
                            If IsNothing(Userr) = False Then
                                If IsNumeric(MyCommand(2)) Then
                                    Dim Val As Integer = CInt(MyCommand(2))
                                    ' Any negative input collapses to -1, so "-5" and "-1" both
                                    ' clear the ID in the Else branch below.
                                    If Val < 0 Then Val = -1
                                    If Val >= 0 Then
                                        ' A non-negative ID is stored only when no user is found
                                        ' for it. For example, "12" is stored only if the lookup
                                        ' for 12 returns Nothing; otherwise the user's current ID
                                        ' is left unchanged.
                                        If IsNothing(FindUsrIndexFromMegogoID(CInt(MyCommand(2)))) = True Then Userr.Billing.MegogoTV_UserID = CInt(MyCommand(2))
                                    Else
                                        Userr.Billing.MegogoTV_UserID = -1
                                    End If
                                    ' Nothing is sent to Megogo or the web side unless the login
                                    ' or the password actually differs from what is stored.
                                    If Userr.Billing.MegogoLogin <> MyCommand(3) Or Userr.Billing.MegogoPassword <> MyCommand(4) Then
                                        ' Credentials are generated only when both fields are
                                        ' empty and the user has no Megogo ID. The login becomes
                                        ' ShortGUID2 "@" the transliterated suffix with spaces
                                        ' removed, and the password becomes six random digits.
                                        If MyCommand(3).Length = 0 And MyCommand(4).Length = 0 And Userr.Billing.MegogoTV_UserID = -1 Then
                                            Dim MegoGoSfx As String = MyParams.MegogoSuffix
                                            Dim NuMegoEmail As String = Userr.Autorize.ShortGUID2 & "@" & Translit(MegoGoSfx).Replace(" ", "")
                                            Dim NuMegoPass As String = GetRandomString(6, {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9"})
                                            ' The generated values are written back into MyCommand
                                            ' so the stores and the JSON body below use them the
                                            ' same way as typed values.
                                            MyCommand(3) = NuMegoEmail
                                            MyCommand(4) = NuMegoPass
                                        End If
                                        Userr.Billing.MegogoLogin = MyCommand(3)
                                        Userr.Billing.MegogoPassword = MyCommand(4)
                                        ' JSON body with isdn set to the user's ShortGUID2 and the
                                        ' chosen email and password, built by plain string
                                        ' concatenation.
                                        Dim JSON As String = "{" & Chr(34) & "isdn" & Chr(34) & ":" & Chr(34) & Userr.Autorize.ShortGUID2 & Chr(34) & "," &
                                            Chr(34) & "email" & Chr(34) & ":" & Chr(34) & MyCommand(3) & Chr(34) & "," &
                                            Chr(34) & "password" & Chr(34) & ": " & Chr(34) & MyCommand(4) & Chr(34) & "}"
                                        Dim URL As String = MegogoAPI_URL & "/partners/" & MyParams.MegogoPartnerID & "/user/changeCredentials"
                                        WriteToLog("[Dbg] Megogo: URL = " & URL, False)
                                        ' The POST runs on its own thread and nothing waits for
                                        ' it. The user's stored credentials are already changed
                                        ' whatever the API answers.
                                        Dim BGR As New BG_WEB_Reques(URL, JSON, Nothing, WEB_Request_Action.rPOST, WEB_CONTENT_TYPE.JSON, False)
                                        Dim RTH As New Threading.Thread(AddressOf BGR.Go)
                                        RTH.Start()
                                        UpdateUserInWEB(Userr)
                                    End If
                                End If
                            End If
                            ' The success reply is sent even when no user matched the GUID or
                            ' MyCommand(2) was not numeric.
                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                        End If
                    Else
                        ' When the permission check fails, only API_Engine terminals are told why,
                        ' using message 1125 with the cashier's login. Other terminals get no
                        ' reply.
                        If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            ' As with the permission reply, only API_Engine terminals receive the failure details.
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub

    ''' <summary>
    ''' Returns the dates on which a user had a positive balance and the dates with a negative
    ''' balance in the last month. MyCommand(2) is the user's short GUID and MyCommand(1) is the
    ''' request tag.
    ''' </summary>
    Friend Sub Service_GET_USER_DAYS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If MyCommand.Length > 2 Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.Administration) Or CIND.CheckPermission(CashierPermission.ShowPersonalInfo) Then
                        If ConnectedTerminal.ConnectionType <> Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            Dim U_ID As Long = CLng(MyCommand(2))
                            Dim Userr As User = FindIndexCore.FindUSRindexFromShortGUID(U_ID, 0, Nothing, -1)
                            ' Both builders stay empty when the user is not found, so an unknown
                            ' GUID still gets a WAITER reply with two empty lists.
                            Dim SB As New System.Text.StringBuilder
                            Dim SB2 As New System.Text.StringBuilder
                            If IsNothing(Userr) = False Then
                                For I3 As Integer = 0 To Userr.Billing.DaysInLastMonthWithPositiveBallance2.Count - 1
                                    ' Each date is converted by DateToBinary and followed by ";",
                                    ' so two dates give "a;b;" with a trailing separator.
                                    SB.Append(DateToBinary(Userr.Billing.DaysInLastMonthWithPositiveBallance2(I3)) & ";")
                                Next
                                For I3 As Integer = 0 To Userr.Billing.DaysInLastMonthWithNegativeBallance2.Count - 1
                                    SB2.Append(DateToBinary(Userr.Billing.DaysInLastMonthWithNegativeBallance2(I3)) & ";")
                                Next
                            End If
                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), SB.ToString, SB2.ToString})
                            SB.Clear() : SB = Nothing
                            SB2.Clear() : SB2 = Nothing
                        End If
                    Else
                        If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            ' Unlike the Megogo handler, this failure reply goes to every connection type.
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub

    ''' <summary>
    ''' Reports whether an ACME client is installed, plus the configured ACME emails. Only
    ''' administrators get a reply; a failure is only logged.
    ''' </summary>
    Friend Sub Service_GET_WINACME_STATE(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    If IsWin Then
                        ' On Windows the flag comes from Int on File.Exists of wacs.exe under
                        ' ConfPath\WinACME, giving -1 when the file exists and 0 when it does not.
                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), Int(IO.File.Exists(ConfPath & "\WinACME\wacs.exe")), MyParams.EmailsForACME})
                    Else
                        Dim ACMEState As String = UnixShell("/root/.acme.sh/acme.sh --version", True, False)
                        ' On Unix the flag is -1 when the version output contains
                        ' "acme.sh", and 0 when it does not.
                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), Int(ACMEState.Contains("acme.sh")), MyParams.EmailsForACME})
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Stores the wide NetFlow statistics switch from MyCommand(1) and rewrites the web config.
    ''' CBool accepts "True"/"False" or numeric text, where any non-zero number means True. Other
    ''' text throws and is only logged, and no reply is sent.
    ''' </summary>
    Friend Sub Service_NAT_MASTERS_WIDE_STAT(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    MyParams.NetFlowWideStatForLAW = CBool(MyCommand(1))
                    WriteWEBConfig(True)
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Zeroes SpentMoney and PaysInCurMonth on every user in UsersArray. Nothing here saves the
    ''' change or replies to the terminal.
    ''' </summary>
    Friend Sub Service_RESET_SPENT_MONEY(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    For I As Integer = UsersArray.Count - 1 To 0 Step -1
                        UsersArray(I).Billing.SpentMoney = 0
                    Next
                    For I As Integer = UsersArray.Count - 1 To 0 Step -1
                        UsersArray(I).Billing.PaysInCurMonth = 0
                    Next
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Saves the configuration for an administrator. Only with a custom config directory is
    ''' RestartMe called, after a SaveCFG call whose second argument is False. With the default
    ''' directory the only call is SaveCFG with that argument True.
    ''' </summary>
    Friend Sub Service_RESTART_SERVICE(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    If CustomConfDir = False Then
                        SLC.SaveCFG(True, True, False, False, "")
                    Else
                        SLC.SaveCFG(True, False, False, False, "")
                        RestartMe()
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Marks the login number in MyCommand(1) as recently added, then recomputes work parameters.
    ''' </summary>
    Friend Sub Service_ADD_TEMP_LOGIN(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.EditClient) Then
                    ' The IndexOf check keeps the list free of duplicates, and a repeated add
                    ' skips the refresh as well. Non-numeric text makes CLng throw into the outer
                    ' handler.
                    If RecentlyAddedLogins.IndexOf(CLng(MyCommand(1))) < 0 Then
                        RecentlyAddedLogins.Add(CLng(MyCommand(1)))
                        ' The refresh has its own Try, so a failure there is logged apart from a
                        ' failure to parse or add the number.
                        Try
                            RefreshWorkparams(NullTarif, NullGroup)
                        Catch ex As Exception
                            ErrorToLog(ex, "", False, False, False)
                        End Try
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Removes the login number from the recent list and always refreshes work parameters, even
    ''' when the number was not in the list.
    ''' </summary>
    Friend Sub Service_FREE_TEMP_LOGIN(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.EditClient) Then
                    RecentlyAddedLogins.Remove(CLng(MyCommand(1)))
                    Try
                        RefreshWorkparams(NullTarif, NullGroup)
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Records the user number in MyCommand(1) as recently used by this terminal, with the current
    ''' Unix time cast to Integer. This needs only a non-null cashier, with no permission check, and
    ''' non-numeric input is silently ignored.
    ''' </summary>
    Friend Sub Service_ADD_TEMP_USER(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If MyCommand.Length > 1 Then
                    If IsNumeric(MyCommand(1)) Then
                        AddOrUpdateRecentlyUser(CLng(MyCommand(1)), CInt(DateToUNIXtime(Now)), ConnectedTerminal.TerminalGUID)
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Drops the recent-use record for the user number and this terminal's GUID. It has the same
    ''' cashier-only check as adding.
    ''' </summary>
    Friend Sub Service_FREE_TEMP_USER(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If MyCommand.Length > 1 Then
                    If IsNumeric(MyCommand(1)) Then
                        RemoveRecentlyUser(CLng(MyCommand(1)), ConnectedTerminal.TerminalGUID)
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Contract counterpart of the login add. IsNumeric filters bad input before CLng, so
    ''' non-numeric text is ignored instead of thrown and logged.
    ''' </summary>
    Friend Sub Service_ADD_TEMP_CONTRACT(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.EditClient) Then
                    If IsNumeric(MyCommand(1)) Then
                        If RecentlyAddedContracts.IndexOf(CLng(MyCommand(1))) < 0 Then
                            RecentlyAddedContracts.Add(CLng(MyCommand(1)))
                            Try
                                RefreshWorkparams(NullTarif, NullGroup)
                            Catch ex As Exception
                                ErrorToLog(ex, "", False, False, False)
                            End Try
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Removes the contract number and refreshes work parameters even if the number was not listed.
    ''' </summary>
    Friend Sub Service_FREE_TEMP_CONTRACT(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.EditClient) Then
                    If IsNumeric(MyCommand(1)) Then
                        RecentlyAddedContracts.Remove(CLng(MyCommand(1)))
                        Try
                            RefreshWorkparams(NullTarif, NullGroup)
                        Catch ex As Exception
                            ErrorToLog(ex, "", False, False, False)
                        End Try
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Applies Skat settings from the command. MyCommand(1) is the SSH IP and MyCommand(2) the
    ''' port, MyCommand(3) and MyCommand(4) the login and password, MyCommand(5) the sync switch,
    ''' and MyCommand(6) to MyCommand(8) the login-use, new-algorithm and logging flags. No reply is
    ''' sent.
    ''' </summary>
    Friend Sub Service_SET_SKAT_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Try
                        Dim SendStr As New Text.StringBuilder
                        With MyParams
                            ' Fields are assigned one by one, so if a conversion throws partway,
                            ' the earlier fields keep their new values and the later ones stay as
                            ' they were.
                            .SkatSSH_IP = MyCommand(1)
                            .SkatSSH_Port = CInt(MyCommand(2))
                            .SkatSSH_Login = MyCommand(3)
                            .SkatSSH_Pass = MyCommand(4)
                            .SkatUsesLogin = CBool(MyCommand(6))
                            .NewSkatAlgoritm = CBool(MyCommand(7))
                            .UseSkatLogs = CBool(MyCommand(8))
                            Try
                                ' Any live SSH session is disconnected after the new connection
                                ' settings are stored. A failure here is logged and does not stop
                                ' the rest of the update.
                                If IsNothing(Skat.Skat_SSH) = False Then
                                    If Skat.Skat_SSH.IsConnected = True Then
                                        Skat.SkatDisconnect()
                                    End If
                                End If
                            Catch ex As Exception
                                ErrorToLog(ex, "", True, False, False)
                            End Try
                            Dim NeedStartThread As Boolean = False
                            ' The worker thread starts only when sync goes from off to on and no
                            ' Skat_Thread exists yet. `And` evaluates every operand, so
                            ' MyCommand(5) must parse even when a thread already exists.
                            If .SkatSyncEnabled <> CBool(MyCommand(5)) And CBool(MyCommand(5)) = True And IsNothing(Skat_Thread) = True Then
                                If IsNothing(Skat) Then Skat = New Skat_BG
                                Skat_Thread = New Threading.Thread(AddressOf Skat.Go)
                                Skat_Thread.Start()
                                NeedStartThread = True
                            End If
                            .SkatSyncEnabled = CBool(MyCommand(5))
                            ' Only a fresh start resyncs all users, removing each from Skat under
                            ' its tariff's DPI name and then re-adding it. Re-enabling while a
                            ' thread object already exists skips this.
                            If .SkatSyncEnabled = True And NeedStartThread = True Then
                                For I As Integer = UsersArray.Count - 1 To 0 Step -1
                                    RemoveUserFromSkat(UsersArray(I), UsersArray(I).Billing.Tarif.SKAT_DPI_Name)
                                    UpdateUserInSkat(UsersArray(I))
                                Next
                            End If
                        End With
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Sends the Skat settings back as one SET_SKAT_PARAMS message, followed by a WAITER for
    ''' request tag MyCommand(1).
    ''' </summary>
    Friend Sub Service_GET_SKAT_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim SendStr As New Text.StringBuilder
                    With MyParams
                        ' The order here is IP, login, password, port, then the four flags. This
                        ' differs from the order SET_SKAT_PARAMS reads them from the command. The
                        ' Boolean flags become "-1" for True and "0" for False through Int.
                        AddArgsToString(SendStr, New String() {.SkatSSH_IP,
                            .SkatSSH_Login,
                            .SkatSSH_Pass,
                            CStr(.SkatSSH_Port),
                            CStr(Int(.SkatSyncEnabled)),
                            CStr(Int(.SkatUsesLogin)),
                            CStr(Int(.NewSkatAlgoritm)),
                            CStr(Int(.UseSkatLogs))})
                        SBG.Send(ConnectedTerminal, "SET_SKAT_PARAMS", {SendStr.ToString})
                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                    End With
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), True})
        End Try
    End Sub

    ''' <summary>
    ''' Applies RADIUS settings. MyCommand(1) is the enable switch, MyCommand(2) to MyCommand(6) are
    ''' the MySQL server, port, database, login and password, MyCommand(7) is the always-PPP flag,
    ''' and MyCommand(8) is the attribute list.
    ''' </summary>
    Friend Sub Service_SET_RADIUS_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim SendStr As New Text.StringBuilder
                    With MyParams
                        .MySQLSrv_RADIUS = MyCommand(2)
                        .MySQL_Port_RADIUS = CInt(MyCommand(3))
                        .MySQL_DB_Name_RADIUS = MyCommand(4)
                        .MySQL_Login_RADIUS = MyCommand(5)
                        .MySQL_Pass_RADIUS = MyCommand(6)
                        .freeRADIUS_AlwaysPPP = CBool(MyCommand(7))
                        Try
                            ' The attribute list is cleared before parsing. If parsing throws, the
                            ' list keeps only the entries added before the failure.
                            .RADIUS_Attributes.Clear()
                            ' Entries are separated by "**" and fields by "||". An entry is kept
                            ' only with exactly three fields and a numeric first field. For
                            ' example, "26||a||b**x||y||z**5||c" keeps only the first entry.
                            Dim RadAttrList() As String = Split(MyCommand(8), "**")
                            For Each item As String In RadAttrList
                                Dim RadAtr() As String = Split(item, "||")
                                If RadAtr.Length = 3 Then
                                    If IsNumeric(RadAtr(0)) Then
                                        Dim NewRadAtr As New Settings.RADIUS_Attribute_Info(CInt(RadAtr(0)), RadAtr(1), RadAtr(2))
                                        If IsNothing(NewRadAtr) = False Then .RADIUS_Attributes.Add(NewRadAtr)
                                    End If
                                End If
                            Next
                        Catch ex As Exception
                            ErrorToLog(ex, "", True, False, False)
                        End Try
                        ' As with Skat, the RADIUS worker starts only on an off-to-on change with
                        ' no existing RADIUS_Thread. The flag is stored after the thread has
                        ' started.
                        If .UseFreeRADIUS <> CBool(MyCommand(1)) And CBool(MyCommand(1)) = True And IsNothing(RADIUS_Thread) = True Then
                            If IsNothing(RADIUS_BG) Then RADIUS_BG = New RADIUS_BG_Class
                            RADIUS_Thread = New Threading.Thread(AddressOf RADIUS_BG.Go)
                            RADIUS_Thread.Start()
                        End If
                        .UseFreeRADIUS = CBool(MyCommand(1))
                    End With
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
            ' Success sends no reply. The failure reply echoes MyCommand(1), which in this command
            ' is the enable switch text.
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), True})
        End Try
    End Sub

End Module
End Namespace
