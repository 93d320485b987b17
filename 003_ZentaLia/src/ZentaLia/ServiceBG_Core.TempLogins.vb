' Handlers for commands that arrive from connected terminals. Each one receives the terminal, the
' ServiceBG used for replies, the split command array and the cashier info, and does nothing when
' the cashier info is Nothing. Most also require an Administration or EditClient permission. The
' handlers change shared state (MyParams, UsersArray, the RecentlyAdded lists, background
' threads), and some reply through SBG.Send with a "WAITER" or "WAITER_BAD" message whose first
' element is MyCommand(1). Exceptions are caught inside each handler and logged, so a bad command
' never reaches the caller.
Imports MikroTikMod.MTProcs
Imports System.IO
Imports System.Net.WebRequestMethods
Imports MikroTikMod.RemoteControl
Imports MikroTikMod.WebControl
Imports ZentaLia.DictionaryCore
Imports ZentaLia.FindIndexCore
Imports ZentaLia.MikBillCore
Imports ZentaLia.UserCore
Imports ZentaLia.Settings

Namespace ZentaLia
Partial Module ServiceBG_Core

    ''' <summary>
    ''' Sets a user's Megogo TV id and credentials. The fields are MyCommand(1) = ShortGUID,
    ''' MyCommand(2) = Megogo id, MyCommand(3) = login and MyCommand(4) = password. When the
    ''' credentials change, they are pushed to the Megogo partner API in the background.
    ''' </summary>
    Friend Sub Service_SET_MEGOGO_TV_USER_PARAMS(ByVal ConnectedTerminal As ConnectedTerminalInfo, _
                                                     ByVal SBG As ServiceBG, _
                                                     ByVal MyCommand As String(), _
                                                     ByVal CIND As CashierInfo)
        Try
            If MyCommand.Length > 2 Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.Administration) Or _
                        CIND.CheckPermission(CashierPermission.EditClient) Then
                        ' API-engine terminals skip the whole update. Only other terminals get the
                        ' "WAITER" reply below, while only API-engine terminals get the
                        ' permission-denied reply.
                        If Not ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                        Dim ShortGUID As Long = CType(MyCommand(1), Long)

                        Dim U As User = FindUSRindexFromShortGUID(ShortGUID, 0, Nothing, -1)
                        If Not IsNothing(U) Then
                            If IsNumeric(MyCommand(2)) Then
                                ' Any negative value is normalised to -1, which marks the user as
                                ' having no Megogo id. For example, "-5" becomes -1 and takes the
                                ' Else branch.
                                Dim MTV_ID As Integer = CType(MyCommand(2), Integer)
                                If MTV_ID < 0 Then
                                    MTV_ID = -1 'empty
                                End If
                                If Not (MTV_ID < 0) Then
                                    ' A non-negative id is stored only if no user already holds
                                    ' it, so two users never share an id. If the id is a
                                    ' duplicate, the user's previous id stays unchanged without
                                    ' any error.
                                    If IsNothing(FindUsrIndexFromMegogoID(CType(MyCommand(2), Integer))) Then
                                        U.Billing.MegogoTV_UserID = CType(MyCommand(2), Integer)
                                    End If
                                Else
                                    U.Billing.MegogoTV_UserID = -1
                                End If
                                ' The API call and web update happen only when the login or the
                                ' password differs from the stored value. A call with unchanged
                                ' credentials does nothing beyond the id update above.
                                If U.Billing.MegogoLogin <> MyCommand(3) Or _
                                U.Billing.MegogoPassword <> MyCommand(4) Then
                                    ' When both credentials are blank and the user has no Megogo
                                    ' id, credentials are generated instead. The login is
                                    ' ShortGUID2 followed by "@" and the transliterated
                                    ' MegogoSuffix with its spaces removed. The password is taken
                                    ' from GetRandomString with length 6 over the ten digit
                                    ' characters.
                                    If MyCommand(3).Length = 0 And MyCommand(4).Length = 0 And U.Billing.MegogoTV_UserID = -1 Then
                                        Dim Megogo_Suffix As String = MyParams.MegogoSuffix
                                        Dim New_Megogo_Login As String = U.Autorize.ShortGUID2 & "@" & Translit(Megogo_Suffix).Replace(" ", "")
                                        Dim New_Megogo_Password As String = GetRandomString(6, "0", "1", "2", "3", "4", "5", "6", "7", "8", "9")
                                        ' The generated values are written back into MyCommand so
                                        ' the lines below store and send them exactly like
                                        ' caller-supplied credentials.
                                        MyCommand(3) = New_Megogo_Login
                                        MyCommand(4) = New_Megogo_Password
                                    End If
                                    U.Billing.MegogoLogin = MyCommand(3)
                                    U.Billing.MegogoPassword = MyCommand(4)
                                    ' The JSON body carries ShortGUID2 as "isdn" and the new login
                                    ' as "email". It is built by string concatenation, not by a
                                    ' serializer.
                                    Dim PostData As String = "{""isdn"":""" & U.Autorize.ShortGUID2 & _
                                        """,""email"":""" & MyCommand(3) & """,""password"": """ & MyCommand(4) & """}"
                                    Dim URL As String = MegogoAPI_URL & "/partners/" & _
                                                    MyParams.MegogoPartnerID & "/user/changeCredentials"
                                    WriteToLog("[Dbg] Megogo: URL = " & URL, False)
                                    Dim BG_WEB_Reques_Job As New BG_WEB_Reques(URL, _
                                                                               PostData, Nothing, _
                                                                               WEB_Request_Action.rPOST, _
                                                                               WEB_CONTENT_TYPE.JSON, False)
                                    ' The POST runs on its own thread and is not joined. The reply
                                    ' below is therefore sent without waiting for the Megogo
                                    ' result, and a failure of that request does not reach this
                                    ' Catch.
                                    Dim BG_WEB_Reques_Thr As New System.Threading.Thread(AddressOf BG_WEB_Reques_Job.Go)
                                    BG_WEB_Reques_Thr.Start()
                                    ' Runs right after the thread starts, so the web copy of the
                                    ' user reflects the locally stored credentials regardless of
                                    ' how the Megogo request ends.
                                    UpdateUserInWEB(U)
                                End If
                            End If
                        End If
                            ' Acknowledges with MyCommand(1), which in this command is also the
                            ' ShortGUID. It is sent even when the user was not found or the id was
                            ' not numeric.
                            SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), True}, False)
                        End If
                    Else
                        If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)}, False)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            ' Error details, including the stack trace, go only to API-engine terminals. Other
            ' terminals get no reply after an exception.
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace}, False)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Returns two lists of day dates for a user, with MyCommand(1) as the reply key and
    ''' MyCommand(2) as the ShortGUID. The first list holds the user's days with a positive balance
    ''' and the second the days with a negative balance.
    ''' </summary>
    Friend Sub Service_GET_USER_DAYS(ByVal ConnectedTerminal As ConnectedTerminalInfo, _
                                                     ByVal SBG As ServiceBG, _
                                                     ByVal MyCommand As String(), _
                                                     ByVal CIND As CashierInfo)
        Try
            If MyCommand.Length > 2 Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.Administration) Or _
                        CIND.CheckPermission(CashierPermission.ShowPersonalInfo) Then
                        If Not ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                        Dim ShortGUID As Long = CType(MyCommand(2), Long)

                        Dim U As User = FindUSRindexFromShortGUID(ShortGUID, 0, Nothing, -1)
                        Dim sb As New Text.StringBuilder
                        Dim sb_m As New Text.StringBuilder
                        If Not IsNothing(U) Then
                            ' Each date is converted with DateToBinary and followed by ";". For
                            ' two dates the result is "a;b;", and with no dates it is an empty
                            ' string.
                            For i As Integer = 0 To U.Billing.DaysInLastMonthWithPositiveBallance2.Count - 1
                                sb.Append(DateToBinary(U.Billing.DaysInLastMonthWithPositiveBallance2(i)) & ";")
                            Next
                            For i As Integer = 0 To U.Billing.DaysInLastMonthWithNegativeBallance2.Count - 1
                                sb_m.Append(DateToBinary(U.Billing.DaysInLastMonthWithNegativeBallance2(i)) & ";")
                            Next

                        End If
                            ' Sent even when the user is not found, in which case both lists are
                            ' empty strings. Like the Megogo handler, only non-API-engine
                            ' terminals reach this line.
                            SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), sb.ToString(), sb_m.ToString}, False)
                            sb.Clear()
                            sb = Nothing
                            sb_m.Clear()
                            sb_m = Nothing
                        End If
                    Else
                        If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)}, False)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            ' Unlike the Megogo handler, the error reply here goes to every terminal type.
            SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace}, False)
        End Try
    End Sub

    ''' <summary>
    ''' Reports whether an ACME client is available, together with MyParams.EmailsForACME. There is
    ''' no permission-denied or error reply; failures are only logged.
    ''' </summary>
    Friend Sub Service_GET_WINACME_STATE(ByVal ConnectedTerminal As ConnectedTerminalInfo, _
                                                     ByVal SBG As ServiceBG, _
                                                     ByVal MyCommand As String(), _
                                                     ByVal CIND As CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    If IsWin Then
                        ' On Windows, availability means wacs.exe exists in the WinACME folder
                        ' under ConfPath.
                        SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), Int(IO.File.Exists(ConfPath & "\WinACME\wacs.exe")), MyParams.EmailsForACME}, False)
                    Else
                        ' Elsewhere the flag is whether the version output contains
                        ' "acme.sh", so it is true when acme.sh is installed, as on Windows.
                        SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), Int(Core_Win.UnixShell("acme.sh --version").Contains("acme.sh")), MyParams.EmailsForACME}, False)
                    End If
                End If
            End If

        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the NetFlowWideStatForLAW flag from MyCommand(1) and persists it with WriteWEBConfig.
    ''' No reply is sent; if the conversion to Boolean throws, the flag and the configuration are
    ''' left untouched.
    ''' </summary>
    Friend Sub Service_NAT_MASTERS_WIDE_STAT(ByVal ConnectedTerminal As ConnectedTerminalInfo, _
                                        ByVal SBG As ServiceBG, _
                                        ByVal MyCommand As String(), _
                                        ByVal CIND As CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    MyParams.NetFlowWideStatForLAW = CType(MyCommand(1), Boolean)
                    WriteWEBConfig()
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Zeroes SpentMoney and PaysInCurMonth for every user in UsersArray. It sends no reply, and an
    ''' exception partway leaves the users after that point in their earlier state.
    ''' </summary>
    Friend Sub Service_RESET_SPENT_MONEY(ByVal ConnectedTerminal As ConnectedTerminalInfo, _
                                        ByVal SBG As ServiceBG, _
                                        ByVal MyCommand As String(), _
                                        ByVal CIND As CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    ' The loops run from the last index down to 0, and the two counters are
                    ' cleared in separate passes.
                    For i = UsersArray.Count - 1 To 0 Step -1
                        UsersArray(i).Billing.SpentMoney = 0
                    Next i
                    For i = UsersArray.Count - 1 To 0 Step -1
                        UsersArray(i).Billing.PaysInCurMonth = 0
                    Next i
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Requires Administration permission. Its only action is the SLC.SaveCFG call, and errors are
    ''' logged without any reply to the terminal.
    ''' </summary>
    Friend Sub Service_RESTART_SERVICE(ByVal ConnectedTerminal As ConnectedTerminalInfo, _
                                        ByVal SBG As ServiceBG, _
                                        ByVal MyCommand As String(), _
                                        ByVal CIND As CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    SLC.SaveCFG(True, True, False, False, "")
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Adds the numeric login in MyCommand(1) to RecentlyAddedLogins and then refreshes the work
    ''' parameters. A value already in the list causes neither an add nor a refresh.
    ''' </summary>
    Friend Sub Service_ADD_TEMP_LOGIN(ByVal ConnectedTerminal As ConnectedTerminalInfo, _
                                        ByVal SBG As ServiceBG, _
                                        ByVal MyCommand As String(), _
                                        ByVal CIND As CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.EditClient) Then
                    If RecentlyAddedLogins.IndexOf(CType(MyCommand(1), Long)) < 0 Then
                        RecentlyAddedLogins.Add(MyCommand(1))
                        ' The refresh has its own Try, so its failure is logged while the added
                        ' login stays in the list.
                        Try
                            RefreshWorkparams(NullTarif, NullGroup)
                        Catch ex_exgp As Exception
                            ErrorToLog(ex_exgp, "", False, False, False)
                        End Try
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Removes the login in MyCommand(1) from RecentlyAddedLogins. The refresh runs whether or not
    ''' the value was present, but a non-numeric value throws at the conversion and skips the
    ''' refresh.
    ''' </summary>
    Friend Sub Service_FREE_TEMP_LOGIN(ByVal ConnectedTerminal As ConnectedTerminalInfo, _
                                        ByVal SBG As ServiceBG, _
                                        ByVal MyCommand As String(), _
                                        ByVal CIND As CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.EditClient) Then
                    RecentlyAddedLogins.Remove(CType(MyCommand(1), Long))
                    Try
                        RefreshWorkparams(NullTarif, NullGroup)
                    Catch ex_exgp As Exception
                        ErrorToLog(ex_exgp, "", False, False, False)
                    End Try
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Records the user in MyCommand(1) as recently used by this terminal, stamped with the current
    ''' Unix time. Only a non-null cashier is needed, with no permission check, and a missing or
    ''' non-numeric value is ignored.
    ''' </summary>
    Friend Sub Service_ADD_TEMP_USER(ByVal ConnectedTerminal As ConnectedTerminalInfo, _
                                    ByVal SBG As ServiceBG, _
                                    ByVal MyCommand As String(), _
                                    ByVal CIND As CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If MyCommand.Length > 1 Then
                    If IsNumeric(MyCommand(1)) Then
                        AddOrUpdateRecentlyUser(CType(MyCommand(1), Long), DateToUNIXtime(Now), CType(ConnectedTerminal.TerminalGUID, String))
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Reverses the entry made above for the same user and the same terminal GUID. A missing or
    ''' non-numeric value is ignored.
    ''' </summary>
    Friend Sub Service_FREE_TEMP_USER(ByVal ConnectedTerminal As ConnectedTerminalInfo, _
                                    ByVal SBG As ServiceBG, _
                                    ByVal MyCommand As String(), _
                                    ByVal CIND As CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If MyCommand.Length > 1 Then
                    If IsNumeric(MyCommand(1)) Then
                        RemoveRecentlyUser(CType(MyCommand(1), Long), CType(ConnectedTerminal.TerminalGUID, String))
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as the temp-login handler, applied to RecentlyAddedContracts. A non-numeric
    ''' MyCommand(1) is skipped before any conversion, and a duplicate is neither added nor
    ''' refreshed.
    ''' </summary>
    Friend Sub Service_ADD_TEMP_CONTRACT(ByVal ConnectedTerminal As ConnectedTerminalInfo, _
                                        ByVal SBG As ServiceBG, _
                                        ByVal MyCommand As String(), _
                                        ByVal CIND As CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.EditClient) Then
                    If IsNumeric(MyCommand(1)) Then
                        If RecentlyAddedContracts.IndexOf(CType(MyCommand(1), Long)) < 0 Then
                            RecentlyAddedContracts.Add(MyCommand(1))
                            Try
                                RefreshWorkparams(NullTarif, NullGroup)
                            Catch ex_exgp As Exception
                                ErrorToLog(ex_exgp, "", False, False, False)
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
    ''' Removes the contract in MyCommand(1) from RecentlyAddedContracts and refreshes whether or
    ''' not it was present. Non-numeric input is skipped.
    ''' </summary>
    Friend Sub Service_FREE_TEMP_CONTRACT(ByVal ConnectedTerminal As ConnectedTerminalInfo, _
                                        ByVal SBG As ServiceBG, _
                                        ByVal MyCommand As String(), _
                                        ByVal CIND As CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.EditClient) Then
                    If IsNumeric(MyCommand(1)) Then
                        RecentlyAddedContracts.Remove(CType(MyCommand(1), Long))
                        Try
                            RefreshWorkparams(NullTarif, NullGroup)
                        Catch ex_exgp As Exception
                            ErrorToLog(ex_exgp, "", False, False, False)
                        End Try
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Applies the Skat settings. The fields are 1 SSH IP, 2 port, 3 login, 4 password, 5 sync
    ''' enabled, 6 uses login, 7 new algorithm and 8 logs. The fields are assigned one by one, so a
    ''' failed conversion leaves the earlier fields already changed. No reply is sent.
    ''' </summary>
    Friend Sub Service_SET_SKAT_PARAMS(ByVal ConnectedTerminal As ConnectedTerminalInfo, _
                                    ByVal SBG As ServiceBG, _
                                    ByVal MyCommand As String(), _
                                    ByVal CIND As CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Try
                        Dim sb As New Text.StringBuilder
                        With MyParams
                            .SkatSSH_IP = MyCommand(1)
                            .SkatSSH_Port = CType(MyCommand(2), Integer)
                            .SkatSSH_Login = MyCommand(3)
                            .SkatSSH_Pass = MyCommand(4)

                            .SkatUsesLogin = CType(MyCommand(6), Boolean)
                            .NewSkatAlgoritm = CType(MyCommand(7), Boolean)
                            .UseSkatLogs = CType(MyCommand(8), Boolean)

                            ' Any open SSH session is closed so later connections use the new
                            ' settings. A failure while disconnecting is logged and does not stop
                            ' the rest of the update.
                            Try
                                If Not IsNothing(Skat.Skat_SSH) Then
                                    If Skat.Skat_SSH.IsConnected Then
                                        Skat.SkatDisconnect()
                                    End If
                                End If
                            Catch ex_dics As Exception
                                ErrorToLog(ex_dics, "", True, False, False)
                            End Try
                            Dim BG_Thr_Start As Boolean = False
                            ' This compares against the old SkatSyncEnabled before the next
                            ' assignment overwrites it, so the order matters. The thread starts
                            ' only when sync turns from off to on and no Skat_Thread exists. For
                            ' example, old False with "True" starts it, while old True with "True"
                            ' does not.
                            If Not (.SkatSyncEnabled = CType(MyCommand(5), Boolean)) And _
                            (CType(MyCommand(5), Boolean)) And _
                            IsNothing(Skat_Thread) Then 'изменилась
                                If IsNothing(Skat) Then
                                    Skat = New Skat_BG
                                End If
                                Skat_Thread = New Threading.Thread(AddressOf Skat.Go)
                                Skat_Thread.Start()
                                BG_Thr_Start = True
                            End If
                            .SkatSyncEnabled = CType(MyCommand(5), Boolean)
                            ' The full resync runs only when the thread was just started here.
                            ' Each user is removed from Skat under its tariff's DPI name and then
                            ' added back.
                            If .SkatSyncEnabled Then
                                If BG_Thr_Start Then
                                    For i = UsersArray.Count - 1 To 0 Step -1
                                        RemoveUserFromSkat(UsersArray(i), UsersArray(i).Billing.Tarif.SKAT_DPI_Name)
                                        UpdateUserInSkat(UsersArray(i))
                                    Next i
                                End If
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
    ''' Sends the Skat settings back as one packed "SET_SKAT_PARAMS" message, followed by the
    ''' "WAITER" acknowledgement. The port comes after the password here, an order that differs from
    ''' the one SET_SKAT_PARAMS reads.
    ''' </summary>
    Friend Sub Service_GET_SKAT_PARAMS(ByVal ConnectedTerminal As ConnectedTerminalInfo, _
                                    ByVal SBG As ServiceBG, _
                                    ByVal MyCommand As String(), _
                                    ByVal CIND As CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim sb As New Text.StringBuilder
                    With MyParams
                        AddArgsToString(sb, _
                            .SkatSSH_IP, _
                            .SkatSSH_Login, _
                            .SkatSSH_Pass, _
                            CStr(.SkatSSH_Port), _
                            Int(.SkatSyncEnabled), _
                            Int(.SkatUsesLogin), _
                            Int(.NewSkatAlgoritm), _
                            Int(.UseSkatLogs))
                        SBG.Send(ConnectedTerminal, "SET_SKAT_PARAMS", New String() {sb.ToString}, False)
                        SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), True}, False)
                    End With
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            ' On failure "WAITER_BAD" carries True instead of an error text.
            SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), True}, False)
        End Try
    End Sub


    ''' <summary>
    ''' Applies the freeRADIUS settings. The fields are 1 enable, 2 MySQL server, 3 port, 4
    ''' database, 5 login, 6 password, 7 always-PPP and 8 attributes. No reply is sent on success.
    ''' </summary>
    Friend Sub Service_SET_RADIUS_PARAMS(ByVal ConnectedTerminal As ConnectedTerminalInfo, _
                                    ByVal SBG As ServiceBG, _
                                    ByVal MyCommand As String(), _
                                    ByVal CIND As CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim sb As New Text.StringBuilder
                    With MyParams
                        .MySQLSrv_RADIUS = MyCommand(2)
                        .MySQL_Port_RADIUS = CType(MyCommand(3), Integer)
                        .MySQL_DB_Name_RADIUS = MyCommand(4)
                        .MySQL_Login_RADIUS = MyCommand(5)
                        .MySQL_Pass_RADIUS = MyCommand(6)
                        .freeRADIUS_AlwaysPPP = CType(MyCommand(7), Boolean)
                        Try
                            ' The attribute list is cleared before parsing, so an exception
                            ' partway leaves only the attributes parsed so far.
                            .RADIUS_Attributes.Clear()
                            ' Entries are separated by "**" and their parts by "||". Only entries
                            ' with exactly three parts and a numeric first part are added. For
                            ' example, "26||a||b**bad" yields one attribute and skips "bad".
                            Dim splitted() As String = Split(MyCommand(8), "**")
                            For Each sat As String In splitted
                                Dim pair() As String = Split(sat, "||")
                                If pair.Length = 3 Then
                                    If IsNumeric(pair(0)) Then
                                        Dim new_rad_attrib As New Settings.RADIUS_Attribute_Info(CType(pair(0), Integer), _
                                                                                                 pair(1), pair(2))
                                        If Not IsNothing(new_rad_attrib) Then
                                            .RADIUS_Attributes.Add(new_rad_attrib)
                                        End If
                                    End If
                                End If
                            Next
                        Catch ex_st As Exception
                            ErrorToLog(ex_st, "", True, False, False)
                        End Try
                        ' The check reads the old UseFreeRADIUS before the assignment below, so
                        ' the order matters. The thread starts only when the flag turns from off
                        ' to on and no RADIUS_Thread exists. Unlike the Skat handler, no per-user
                        ' resync follows.
                        If Not (.UseFreeRADIUS = CType(MyCommand(1), Boolean)) And _
                        CType(MyCommand(1), Boolean) And _
                        IsNothing(RADIUS_Thread) Then 'изменилась
                            If IsNothing(RADIUS_BG) Then
                                RADIUS_BG = New RADIUS_BG_Class
                            End If
                            RADIUS_Thread = New Threading.Thread(AddressOf RADIUS_BG.Go)
                            RADIUS_Thread.Start()
                        End If
                        .UseFreeRADIUS = CType(MyCommand(1), Boolean)
                    End With
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
            ' The error reply echoes MyCommand(1), which in this command is the enable flag.
            SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), True}, False)
        End Try
    End Sub

End Module
End Namespace
