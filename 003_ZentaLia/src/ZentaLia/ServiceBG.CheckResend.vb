' Keeps connected terminals in sync with server-side data and carries each terminal's outgoing
' commands. CheckResend looks at a set of pending-change flags; for each one that is set, it
' pushes a refresh to the terminals and then clears the flag. Send builds a Chr(1)-delimited
' command and adds it to the terminal's CMD_Stack under a lock, or hands it straight to Send2 if
' the handshake has not finished. ProcessStack takes the head of that queue and sends it through
' Send2 (text) or Send4 (raw bytes). It then drops the head on success or empties the whole queue
' on failure. CheckInterfaces keeps a cached list of local IPv4 addresses, refreshed at most about
' once a minute.
Imports System.Net.Sockets
Imports System.Text
Imports ZentaLia.Core_Base
Imports System.Net.NetworkInformation


Namespace ZentaLia
Partial Friend Class ServiceBG

#Region "Main"


    ''' <summary>
    ''' Each block below follows the same shape: test a flag, visit terminals from the last index
    ''' down to 0, call a sender, then reset the flag. The loop bounds are read once when each For
    ''' starts. A flag is reset only after its loop finishes. If an exception escapes a block, the
    ''' rest of CheckResend is skipped and the error is logged; that block's flag stays set, so it
    ''' runs again on the next call.
    ''' </summary>
    Sub CheckResend()
        Try



            If NeedToUpdate_LiqPays Then


                ' The per-terminal Try lets a failure for one terminal go by without stopping the
                ' loop for the others.
                For i1 As Integer = SVCc.ConnectedTerminals.Count - 1 To 0 Step -1
                    Try
                        Send(SVCc.ConnectedTerminals(i1), "UPDATE_LIQPAYS", {})
                    Catch ex As Exception

                    End Try

                Next
                NeedToUpdate_LiqPays = False
                ' For LiqPays and Yandexes the Initialized marker is reset after the terminals are
                ' told; for payment params it is reset before the loop.
                MyParams.LiqpaysInitialized = False
            End If

            If NeedToUpdate_Yandexes Then


                For i1 As Integer = SVCc.ConnectedTerminals.Count - 1 To 0 Step -1
                    Try
                        Send(SVCc.ConnectedTerminals(i1), "UPDATE_YANDEXES", {})
                    Catch ex As Exception

                    End Try

                Next
                NeedToUpdate_Yandexes = False
                MyParams.YandexesInitialized = False
            End If


            If NeedToUpdate_PaymentParams Then
                MyParams.PaymentParamsInitialized = False
                For i1 As Integer = SVCc.ConnectedTerminals.Count - 1 To 0 Step -1
                    Try
                        Send(SVCc.ConnectedTerminals(i1), "UPDATE_PAYMENT_PARAMS", {})
                    Catch ex As Exception

                    End Try

                Next

                NeedToUpdate_PaymentParams = False
            End If
            ' Cashiers are checked again further down. That second block does something only if
            ' the flag was set again after this block cleared it.
            If NeedToResend_Cashiers Then
                For i1 As Integer = SVCc.ConnectedTerminals.Count - 1 To 0 Step -1
                    SendCashiers(SVCc.ConnectedTerminals(i1), {})
                Next

                NeedToResend_Cashiers = False
            End If


            If NeedToResend_MikroTiks Then
                For i1 As Integer = SVCc.ConnectedTerminals.Count - 1 To 0 Step -1
                    GetMikrotiks(SVCc.ConnectedTerminals(i1), {}, "")
                Next
                NeedToResend_MikroTiks = False
            End If

            If NeedToResend_Tarifs Then
                For i1 As Integer = SVCc.ConnectedTerminals.Count - 1 To 0 Step -1
                    ' Terminals connected as API_Engine are skipped for tariffs, services, turbos,
                    ' reservations and delayed fees, but not for the other data sets.
                    If SVCc.ConnectedTerminals(i1).ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then Continue For

                    GetTarifs(SVCc.ConnectedTerminals(i1), {})
                Next
                NeedToResend_Tarifs = False
            End If

            If NeedToResend_Groups Then
                For i1 As Integer = SVCc.ConnectedTerminals.Count - 1 To 0 Step -1


                    GetGroups(SVCc.ConnectedTerminals(i1), {})
                Next
                NeedToResend_Groups = False
            End If

            If NeedToResend_Services Then
                For i1 As Integer = SVCc.ConnectedTerminals.Count - 1 To 0 Step -1
                    If SVCc.ConnectedTerminals(i1).ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then Continue For

                    GetServices(SVCc.ConnectedTerminals(i1), "")
                Next
                NeedToResend_Services = False
            End If
            If NeedToResend_Scripts Then
                For i1 As Integer = SVCc.ConnectedTerminals.Count - 1 To 0 Step -1


                    GetScripts(SVCc.ConnectedTerminals(i1), {}, "")
                Next
                NeedToResend_Scripts = False
            End If

            If NeedToResend_Cashiers Then
                For i1 As Integer = SVCc.ConnectedTerminals.Count - 1 To 0 Step -1


                    SendCashiers(SVCc.ConnectedTerminals(i1), {})
                Next

                NeedToResend_Cashiers = False
            End If


            If NeedToResend_Lans Then
                For i1 As Integer = SVCc.ConnectedTerminals.Count - 1 To 0 Step -1


                    GetLans2(SVCc.ConnectedTerminals(i1), Nothing)
                Next

                NeedToResend_Lans = False
            End If


            If NeedToResend_Denys Then
                For i1 As Integer = SVCc.ConnectedTerminals.Count - 1 To 0 Step -1


                    GetDeny(SVCc.ConnectedTerminals(i1))
                Next

                NeedToResend_Denys = False
            End If

            If NeedToResend_Turbos Then
                For i1 As Integer = SVCc.ConnectedTerminals.Count - 1 To 0 Step -1
                    If SVCc.ConnectedTerminals(i1).ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then Continue For

                    SendTurbos(SVCc.ConnectedTerminals(i1), "")
                Next

                NeedToResend_Turbos = False
            End If

            If NeedToResend_Reservs Then
                For i1 As Integer = SVCc.ConnectedTerminals.Count - 1 To 0 Step -1
                    If SVCc.ConnectedTerminals(i1).ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then Continue For

                    SendReserv(SVCc.ConnectedTerminals(i1), "")
                Next

                NeedToResend_Reservs = False
            End If

            If NeedToResend_DelayedFees Then
                For i1 As Integer = SVCc.ConnectedTerminals.Count - 1 To 0 Step -1
                    If SVCc.ConnectedTerminals(i1).ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then Continue For

                    SendDelayedFee(SVCc.ConnectedTerminals(i1), "")
                Next

                NeedToResend_DelayedFees = False
            End If


            If NeedToResend_Pools Then
                For i1 As Integer = SVCc.ConnectedTerminals.Count - 1 To 0 Step -1


                    SendPools(SVCc.ConnectedTerminals(i1), {}, "")
                Next

                NeedToResend_Pools = False
            End If


            If NeedToResend_Discounts Then
                For i1 As Integer = SVCc.ConnectedTerminals.Count - 1 To 0 Step -1


                    SendDiscounts(SVCc.ConnectedTerminals(i1))
                Next

                NeedToResend_Discounts = False
            End If


            If NeedToResend_MoneyAccounts Then
                For i1 As Integer = SVCc.ConnectedTerminals.Count - 1 To 0 Step -1


                    SendMoneyAccounts(SVCc.ConnectedTerminals(i1))
                Next

                NeedToResend_MoneyAccounts = False
            End If

            If NeedToResend_MoneyAccounts2 Then
                For i1 As Integer = SVCc.ConnectedTerminals.Count - 1 To 0 Step -1
                    ' Only MikroREMOTE terminals get RECALCULATE_MONEY_USERS. No Params are
                    ' passed, so Send turns Nothing into an empty array and the command goes out
                    ' with no trailing separator.
                    If SVCc.ConnectedTerminals(i1).ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.MikroREMOTE Then Send(SVCc.ConnectedTerminals(i1), "RECALCULATE_MONEY_USERS")
                Next

                NeedToResend_MoneyAccounts2 = False
            End If

            If NeedToResend_Bonuses Then
                For i1 As Integer = SVCc.ConnectedTerminals.Count - 1 To 0 Step -1


                    SendBonuses(SVCc.ConnectedTerminals(i1))
                Next

                NeedToResend_Bonuses = False
            End If
            If NeedToResend_Masters Then
                For i1 As Integer = SVCc.ConnectedTerminals.Count - 1 To 0 Step -1


                    SendMasters(SVCc.ConnectedTerminals(i1))
                Next

                NeedToResend_Masters = False
            End If


            If NeedToResend_NetActivityMasters Then
                For i1 As Integer = SVCc.ConnectedTerminals.Count - 1 To 0 Step -1


                    SendNetActivityMasters(SVCc.ConnectedTerminals(i1))
                Next

                NeedToResend_NetActivityMasters = False
            End If


            If NeedToResend_Telnets Then
                For i1 As Integer = SVCc.ConnectedTerminals.Count - 1 To 0 Step -1
                    SendTelnet(SVCc.ConnectedTerminals(i1), Nothing, "")
                Next

                NeedToResend_Telnets = False
            End If
            If NeedToResend_Statuses Then
                For i1 As Integer = SVCc.ConnectedTerminals.Count - 1 To 0 Step -1
                    SendStatuses(SVCc.ConnectedTerminals(i1))
                Next

                NeedToResend_Statuses = False
            End If

            If NeedToResend_Fields Then
                For i1 As Integer = SVCc.ConnectedTerminals.Count - 1 To 0 Step -1
                    SendFields(SVCc.ConnectedTerminals(i1))
                Next

                NeedToResend_Fields = False
            End If

            If NeedToResend_StockTypes Then
                For i1 As Integer = SVCc.ConnectedTerminals.Count - 1 To 0 Step -1
                    SendStocksTypes(SVCc.ConnectedTerminals(i1))
                Next

                NeedToResend_StockTypes = False
            End If

            If NeedToResend_Stock Then
                For i1 As Integer = SVCc.ConnectedTerminals.Count - 1 To 0 Step -1
                    Send(SVCc.ConnectedTerminals(i1), "REFRESH_STOCK", {})
                Next

                NeedToResend_Stock = False
            End If


            If NeedToResend_SMStemplates Then
                For i1 As Integer = SVCc.ConnectedTerminals.Count - 1 To 0 Step -1
                    Send(SVCc.ConnectedTerminals(i1), "REFRESH_SMS_TEMPLATES", {})
                Next

                NeedToResend_SMStemplates = False
            End If
            If NeedToResend_Toponyms Then
                For i1 As Integer = SVCc.ConnectedTerminals.Count - 1 To 0 Step -1
                    Send(SVCc.ConnectedTerminals(i1), "REFRESH_TOPONYMS", {})
                Next

                NeedToResend_Toponyms = False
            End If
            If NeedToResend_Templates Then
                For i1 As Integer = SVCc.ConnectedTerminals.Count - 1 To 0 Step -1
                    ' GetFilesStr(MyParams.Templates) is evaluated again for each terminal, so
                    ' every terminal gets the file list as it stands at that moment.
                    Send(SVCc.ConnectedTerminals(i1), "REFRESH_TEMPLATES", {GetFilesStr(MyParams.Templates)})
                Next

                NeedToResend_Templates = False
            End If

            If NeedToResend_WEB_Templates Then
                For i1 As Integer = SVCc.ConnectedTerminals.Count - 1 To 0 Step -1
                    Send_WEB_Templates(SVCc.ConnectedTerminals(i1))
                Next

                NeedToResend_WEB_Templates = False
            End If


            If NeedToResend_Shortcuts Then
                For i1 As Integer = SVCc.ConnectedTerminals.Count - 1 To 0 Step -1
                    SendShortcuts(SVCc.ConnectedTerminals(i1))
                Next

                NeedToResend_Shortcuts = False
            End If
            If NeedToResend_CreateUsersParams Then
                For i1 As Integer = SVCc.ConnectedTerminals.Count - 1 To 0 Step -1
                    SendCreateUsersParams(SVCc.ConnectedTerminals(i1))
                Next

                NeedToResend_CreateUsersParams = False
            End If
            If NeedToResend_AgentParams Then
                For i1 As Integer = SVCc.ConnectedTerminals.Count - 1 To 0 Step -1
                    SendAgentParams(SVCc.ConnectedTerminals(i1))
                Next

                NeedToResend_AgentParams = False
            End If


            If NeedToResend_Activation Then
                For i1 As Integer = SVCc.ConnectedTerminals.Count - 1 To 0 Step -1
                    SendActivationInfo(SVCc.ConnectedTerminals(i1))
                Next

                NeedToResend_Activation = False
            End If


            If NeedToUpdate_SpeedTests Then
                For i1 As Integer = SVCc.ConnectedTerminals.Count - 1 To 0 Step -1
                    GetSpeedTest(SVCc.ConnectedTerminals(i1), Nothing)
                Next

                NeedToUpdate_SpeedTests = False
            End If

            If NeedToUpdate_Params Then
                For i1 As Integer = SVCc.ConnectedTerminals.Count - 1 To 0 Step -1
                    SendParams(SVCc.ConnectedTerminals(i1))
                Next

                NeedToUpdate_Params = False
            End If


            If NeedToResend_TempUsers Then
                For i1 As Integer = SVCc.ConnectedTerminals.Count - 1 To 0 Step -1
                    SendRecentlyUsers(SVCc.ConnectedTerminals(i1))
                Next

                NeedToResend_TempUsers = False
            End If


            ' NeedToResend_Permissions holds a cashier id, and -1 means nothing is pending. With a
            ' value of 42, only terminals whose ParentCashierGUID is 42 get SendPermissions; the
            ' field then goes back to -1.
            If NeedToResend_Permissions > -1 Then
                For i1 As Integer = SVCc.ConnectedTerminals.Count - 1 To 0 Step -1
                    If SVCc.ConnectedTerminals(i1).ParentCashierGUID = NeedToResend_Permissions Then SendPermissions(SVCc.ConnectedTerminals(i1))
                Next

                NeedToResend_Permissions = -1
            End If


            ' Works like the permissions block, but calls SendParams for the terminals of the
            ' single cashier id held in NeedToResend_Params2.
            If NeedToResend_Params2 > -1 Then
                For i1 As Integer = SVCc.ConnectedTerminals.Count - 1 To 0 Step -1
                    If SVCc.ConnectedTerminals(i1).ParentCashierGUID = NeedToResend_Params2 Then SendParams(SVCc.ConnectedTerminals(i1))
                Next

                NeedToResend_Params2 = -1
            End If

            If NeedToResend_Integrity Then
                For i1 As Integer = SVCc.ConnectedTerminals.Count - 1 To 0 Step -1
                    ' Every terminal gets SET_INTEGRITY_STATE with the numeric form of
                    ' IntegrityCheckFiled and the bad file name. When IntegrityCheckFiled is True,
                    ' an ALERT_BAD message naming IntegrityBadFile is queued ahead of it.
                    If IntegrityCheckFiled Then Send(SVCc.ConnectedTerminals(i1), "ALERT_BAD" & Chr(1) & "#STRINGS_1765#" & Environment.NewLine & Environment.NewLine & IntegrityBadFile)
                    Send(SVCc.ConnectedTerminals(i1), "SET_INTEGRITY_STATE" & Chr(1) & Int(IntegrityCheckFiled) & Chr(1) & IntegrityBadFile)
                Next

                NeedToResend_Integrity = False
            End If



            ' The count is read outside the lock. The ids are then copied and the shared list is
            ' cleared inside the lock, so ids added while sending is in progress wait for the next
            ' call.
            If NeedToRemove_Users.Count > 0 Then

                Dim tmpSend As New StringBuilder

                Dim sTmp As New List(Of Long)


                SyncLock NeedToRemove_Users
                    sTmp.AddRange(NeedToRemove_Users)
                    NeedToRemove_Users.Clear()
                End SyncLock

                Dim iCount = sTmp.Count - 1
                For i = 0 To iCount

                    ' Every id gets a leading Chr(1). Since the command name at 425 adds its own
                    ' Chr(1), ids 5 and 9 produce REMOVE_USERS_LIST, an empty field, 5, 9.
                    tmpSend.Append(Chr(1) & sTmp(i))

                Next

                For i1 As Integer = SVCc.ConnectedTerminals.Count - 1 To 0 Step -1
                    Send(SVCc.ConnectedTerminals(i1), "REMOVE_USERS_LIST" & Chr(1) & tmpSend.ToString)
                Next
            End If

        Catch ex As Exception
            ' Errors are logged, not rethrown, so the caller keeps polling; flags still set are
            ' tried again next time.
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub


    ''' <summary>
    ''' Builds one parameter from RecentlyEditedUsers, newest index first, as GUID|TimeVal|SessionID
    ''' followed by an asterisk for each entry. Two entries give "g2|t2|s2*g1|t1|s1*", with the
    ''' trailing asterisk kept.
    ''' </summary>
    Sub SendRecentlyUsers(ConnectedTerminal As Settings.ConnectedTerminalInfo)
        Try
            Dim tmpS = New Text.StringBuilder
            For i = RecentlyEditedUsers.Count - 1 To 0 Step -1
                Dim item = RecentlyEditedUsers(i)
                tmpS.Append(item.GUID & "|" & item.TimeVal & "|" & item.SessionID & "*")
            Next

            Send(ConnectedTerminal, "SET_TEMP_USERS", {tmpS.ToString})
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Throttled: the scan runs only if more than one minute has gone by since LastCheckInterfaces.
    ''' If the scan throws, the timestamp is not updated, so it is tried again on the next call.
    ''' </summary>
    Friend Sub CheckInterfaces()
        Try
            If (Now - LastCheckInterfaces).TotalMinutes > 1 Then
                Dim sB As New StringBuilder

                For Each NI As NetworkInterface In System.Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces
                    For Each ipX As UnicastIPAddressInformation In NI.GetIPProperties.UnicastAddresses

                        ' Only IPv4 addresses are kept, and any address whose text starts with
                        ' "169." or "127." is dropped. The prefix test is on the whole first
                        ' octet, so every 169.x address is excluded.
                        If ipX.Address.AddressFamily = System.Net.Sockets.AddressFamily.InterNetwork And Not ipX.Address.ToString.StartsWith("169.") And Not ipX.Address.ToString.StartsWith("127.") Then

                            sB.Append(ipX.Address.ToString & ";")

                        End If
                    Next
                Next

                InterfacesList = sB.ToString.TrimEnd(";")

                LastCheckInterfaces = Now
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Non-API terminals get the parent cashier's permission string, or a fixed all-False list when
    ''' there is no parent cashier. API_Engine terminals instead get SET_PERMISSIONS2 with the
    ''' cashier's LinkedObjects.
    ''' </summary>
    Sub SendPermissions(ConnectedTerminal As Settings.ConnectedTerminalInfo)
        Try
            Dim CInfo As Settings.CashierInfo = ConnectedTerminal.ParentCashier
            If ConnectedTerminal.ConnectionType <> Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                If Not IsNothing(CInfo) Then

                    ' This call passes ImmediatelySend as True, while the fallback below uses the
                    ' default.
                    Send(ConnectedTerminal, "SET_PERMISSIONS", {CInfo.CashierPermissions}, True)


                Else
                    Send(ConnectedTerminal, "SET_PERMISSIONS", {"False||False||False||False||False||False||False||False||False||False||False||False||False||False||False||False||False||False||False||False||False||False||False||False||False||False||False||False||False||False"})
                End If
            Else


                Dim str As New StringBuilder
                ' Linked objects are added from the last index to the first, each followed by
                ' "||". So [a, b] becomes "b||a||". If the API terminal has no parent cashier, the
                ' exception is caught at 499 and nothing is sent.
                For is1 As Integer = CInfo.LinkedObjects.Count - 1 To 0 Step -1
                    str.Append(CInfo.LinkedObjects(is1) & "||")

                Next

                Send(ConnectedTerminal, "SET_PERMISSIONS2", {str.ToString})

            End If

        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Handles at most one command per call, always the head of the queue. Text commands go to
    ''' Send2 and byte commands go to Send4.
    ''' </summary>
    Sub ProcessStack(RemoteTerminal As Settings.ConnectedTerminalInfo)
        Try
            If RemoteTerminal.CMD_Stack.Count > 0 Then
                If Not IsNothing(RemoteTerminal.CMD_Stack(0)) Then
                    Dim cmStack = RemoteTerminal.CMD_Stack(0)

                    Dim ResultOK As Boolean

                    ' The head is read and sent without the lock. Send never inserts before index
                    ' 1, so index 0 stays the same command while this send runs.
                    ResultOK = If(Not IsNothing(cmStack.CMD), Send2(RemoteTerminal, cmStack.CMD, Nothing, True), Send4(RemoteTerminal, cmStack.byteCMD))

                    ' The queue is changed under the lock Send takes; the send above runs
                    ' outside it.
                    SyncLock RemoteTerminal.CMD_Stack
                        If ResultOK Then
                            RemoteTerminal.CMD_Stack.RemoveAt(0)
                        Else
                            ' On a failed send the whole queue is dropped, not just the head.
                            ' Commands after it are discarded, not retried.
                            RemoteTerminal.CMD_Stack.Clear()
                        End If
                    End SyncLock

                Else
                    SyncLock RemoteTerminal.CMD_Stack
                        ' A Nothing entry at the head is just removed.
                        RemoteTerminal.CMD_Stack.RemoveAt(0)
                    End SyncLock
                End If
                ' FullStack is set whenever the queue had at least one entry on entry, whether the
                ' send worked or not.
                FullStack = True
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Before the handshake the command skips the queue and goes straight to Send2. After the
    ''' handshake it is queued. Cmd "X" with {"a","b"} becomes "X" Chr(1) "a" Chr(1) "b"; with no
    ''' params it is just "X".
    ''' </summary>
    Friend Sub Send(ConnectedAgent As Settings.ConnectedTerminalInfo, Cmd As String, Optional Params() As String = Nothing, Optional ImmediatelySend As Boolean = False)
        Try
            If Not IsNothing(ConnectedAgent) Then
                If ConnectedAgent.HandShake Then
                    If IsNothing(Params) Then ReDim Params(-1)
                    Dim tmpCMD As New Settings.ConnectedTerminalInfo.ActionCommand(Cmd & If(Params.Length > 0, Chr(1) & Join(Params, Chr(1)), ""), Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Unknown, -1)
                    If Not IsNothing(tmpCMD) Then
                        SyncLock ConnectedAgent.CMD_Stack
                            ' Short queues and API_Engine terminals get plain first-in, first-out
                            ' appending.
                            If ConnectedAgent.CMD_Stack.Count < 2 Or ConnectedAgent.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                                ConnectedAgent.CMD_Stack.Add(tmpCMD)
                            Else

                                ' In all other cases the new command jumps ahead of older queued
                                ' ones. It goes in at index 2, or at index 1 when the command at
                                ' index 1 is text of 1024 or more characters and the new one does
                                ' not start with WAITER. With [A,B,C] and a short B the result is
                                ' [A,B,new,C]; with a long B it is [A,new,B,C].
                                Dim iPos As Integer = If((IsNothing(ConnectedAgent.CMD_Stack(1).CMD) OrElse ConnectedAgent.CMD_Stack(1).CMD.Length < 1024) Or Cmd.StartsWith("WAITER"), 2, 1)
                                Try
                                    ConnectedAgent.CMD_Stack.Insert(iPos, tmpCMD)
                                Catch ex As Exception
                                    Try
                                        ConnectedAgent.CMD_Stack.Add(tmpCMD)
                                    Catch

                                    End Try
                                End Try

                            End If
                        End SyncLock
                    End If

                Else
                    Send2(ConnectedAgent, Cmd, Params, True)

                End If


            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Writes a raw buffer to the terminal's client stream and returns True once the write and the
    ''' flush complete. It returns False if the client reports not connected, or if reading the
    ''' client or getting its stream throws.
    ''' </summary>
    Friend Function Send4(ConnectedAgent As Settings.ConnectedTerminalInfo, Bbuf() As Byte, Optional SendEndChar As Boolean = True) As Boolean

        Dim networkStream As System.Net.Sockets.NetworkStream = Nothing

        Try


            If ConnectedAgent.Tclient.Connected Then
                networkStream = ConnectedAgent.Tclient.GetStream()
            Else
                networkStream = Nothing
                Return False
            End If


        Catch ex As Exception
            Return False
        End Try


        Try
            If Not IsNothing(networkStream) Then


                networkStream.Write(Bbuf, 0, Bbuf.Length)


                Dim tmpResend = Bbuf(Bbuf.Length - 1)

                networkStream.Flush()
                Return True 'done

            Else
                Return False
            End If


        Catch ex As Exception
            ' A failed write or flush closes and disposes both the stream and the client, and sets
            ' Tclient to Nothing. Later calls then hit the exception at 581 and return False, and
            ' ProcessStack clears the queue.
            Try
                ConnectedAgent.Tclient.GetStream.Close()
                ConnectedAgent.Tclient.GetStream.Dispose()
            Catch
            End Try


            Try
                ConnectedAgent.Tclient.Close()
                ConnectedAgent.Tclient.Dispose()
                ConnectedAgent.Tclient = Nothing
            Catch
            End Try

            Return False


        End Try

    End Function
#End Region

End Class
End Namespace
