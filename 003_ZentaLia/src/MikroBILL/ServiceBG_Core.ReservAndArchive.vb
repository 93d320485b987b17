' Handles cashier and API terminal commands that change a client's account: setting the balance,
' enabling or disabling the client, starting and stopping promised-payment ("friendly") access,
' starting and stopping reservations, and moving clients into and out of the archive. Every
' handler gets the split command array and the terminal's ParentCashier. It checks that cashier's
' permission, then picks a layout by ConnectionType. Ordinary terminals send bare client short
' GUIDs, often a list, and get no reply. API_Engine terminals put a request id in MyCommand(1),
' act on one client at a time, and get a "WAITER" or "WAITER_BAD" reply that echoes that id,
' separated by ChrW(1). Any exception is written to the error log, and API terminals also receive
' its message and stack trace.
Imports System.Data.Common
Imports System.Data.SqlTypes
Imports System.Runtime.ConstrainedExecution

Imports MikroBILL.Converter

Imports MySqlConnector


Namespace ZentaLia
Partial Module ServiceBG_Core

#Region "Command: WAITER_USERS_SET_CASH"

    ''' <summary>
    ''' Non-API layout: MyCommand(1) is the amount, (2) the Boolean flag passed to SetCash, (3) the
    ''' text passed as SetCash's last argument, and (4) onward the client short GUIDs. API layout:
    ''' (1) is the request id, (2) the amount, (3) the text and (4) the single client; the flag is
    ''' fixed to True. A missing cashier or a command with one element does nothing and sends no
    ''' reply.
    ''' </summary>
    Friend Sub Waiter_USERS_SET_CASH(ConnectedTerminal As Settings.ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand() As String)
        Try
            If MyCommand.Length > 1 Then
                Dim ChCashier As Settings.CashierInfo = ConnectedTerminal.ParentCashier

                If Not IsNothing(ChCashier) Then

                    If ChCashier.CheckPermission(CashierPermission.SetBallance) Then

                        ' The separator swap runs before the layout branch, so the non-API amount
                        ' in MyCommand(1) parses with CSng. In the API layout, index 1 is the
                        ' request id, so the API branch normalizes MyCommand(2) itself.
                        MyCommand(1) = MyCommand(1).Replace(BadDecimalSeparator, GoodDecimalSeparator)

                        If ConnectedTerminal.ConnectionType <> Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then '//v.1.0.7 Начало
                            Dim usr As User
                            ' Starts at index 4, so a command with five elements updates one
                            ' client and a shorter one updates none. Unknown clients are skipped
                            ' silently. A non-numeric GUID makes CLng throw, which ends the loop
                            ' at that entry and lands in the Catch; clients already processed keep
                            ' their new balance.
                            For i As Integer = 4 To MyCommand.Length - 1
                                usr = FindIndexCore.FindUSRindexFromShortGUID(CLng(MyCommand(i)), 0)
                                If Not IsNothing(usr) Then
                                    SetCash(usr, CSng(MyCommand(1)), CBool(MyCommand(2)), ChCashier, MyCommand(3))
                                End If
                            Next
                        Else '                                                                                 //v.1.0.7 
                            ' Reads only index 4, so a shorter API command throws IndexOutOfRange
                            ' and is answered by the Catch with the exception text, not "Client
                            ' not found!".
                            Dim usr As User = FindIndexCore.FindUSRindexFromShortGUID(CLng(MyCommand(4)), 0)
                            If Not IsNothing(usr) Then
                                SetCash(usr, CSng(MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator)), True, ChCashier, MyCommand(3))
                                WBG.Send(ConnectedTerminal, "WAITER" + ChrW(1) + MyCommand(1) + ChrW(1) + CStr(True))          '//v.1.0.7 
                            Else
                                WBG.Send(ConnectedTerminal, "WAITER_BAD" + ChrW(1) + MyCommand(1) + ChrW(1) + "Client not found!")          '//v.1.0.7 
                            End If
                        End If

                    Else
                        ' A denied permission gets a reply only on API terminals: Strings(1125)
                        ' formatted with the cashier's login. Ordinary terminals get silence.
                        If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            WBG.Send(ConnectedTerminal, "WAITER_BAD" + ChrW(1) + MyCommand(1) + ChrW(1) + String.Format(Strings(1125), ChCashier.CashierLogin))
                        End If
                    End If

                End If
            End If
        Catch ex As Exception
            ' The Catch also reads MyCommand(1) to build the reply, which is safe here only
            ' because every path that reaches it has passed the Length > 1 check.
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then WBG.Send(ConnectedTerminal, "WAITER_BAD" + ChrW(1) + MyCommand(1) + ChrW(1) + ex.Message + NewLineConst + ex.StackTrace)
        End Try
    End Sub

#End Region

#Region "Command: WAITER_SET_USERS_STATE2"

    ''' <summary>
    ''' Non-API layout: MyCommand(1) is the new state, (2) the comment, and (3) onward the client
    ''' GUIDs. API layout shifts all of these one place right, because (1) holds the request id. At
    ''' least four elements are required. With a null cashier, found clients are skipped without any
    ''' reply.
    ''' </summary>
    Friend Sub Waiter_SET_USERS_STATE2(ConnectedTerminal As Settings.ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand() As String)
        Try
            If MyCommand.Length > 3 Then
                Dim ChCashier As Settings.CashierInfo = ConnectedTerminal.ParentCashier
                ' Reads the state from index 1 or 2 depending on the layout. CBool accepts
                ' "True"/"False" or numbers, where any non-zero number is True; anything else
                ' throws and is caught below.
                Dim newstate As Boolean = CBool(If(ConnectedTerminal.ConnectionType <> Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine, MyCommand(1), MyCommand(2)))
                ' This numeric form of the state is what goes into the action log; the Boolean
                ' itself drives Enabled.
                Dim newstateint As Integer = CInt(Int(newstate))
                ' Subtracting 1 for API keeps MyCommand(i + 1) inside the array. Example: an API
                ' command of 6 elements gives legth = 6 - 1 - 1 = 4, so i runs 3..4 and reads
                ' indexes 4 and 5. A non-API command of 5 elements gives legth 4 and reads indexes
                ' 3 and 4 directly.
                Dim legth As Integer = MyCommand.Length - 1 - If(ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine, 1, 0)
                For i As Integer = 3 To legth
                    Dim usr1 As String = If(ConnectedTerminal.ConnectionType <> Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine, MyCommand(i), MyCommand(i + 1))
                    ' Non-numeric entries are skipped instead of reaching CLng, so one bad id does
                    ' not abort the remaining clients. Such an entry also gets no reply on API
                    ' terminals.
                    If IsNumeric(usr1) Then

                        Dim usr As User = FindIndexCore.FindUSRindexFromShortGUID(CLng(usr1), 0)
                        If Not IsNothing(usr) Then
                            If Not IsNothing(ChCashier) Then

                                If ChCashier.CheckPermission(CashierPermission.EnableDisableClient) Then
                                    ' Logged before the state changes. The permission is
                                    ' re-checked for every client, so a denied API request gets
                                    ' one denial reply per listed client.
                                    WriteActionLog(InitiatorAction.ClientEnableOrDisable, InitiatorType.Cashier, ChCashier.GUID, usr.Autorize.ShortGUID, newstateint, usr.Autorize.Client)

                                    ' Records who changed the state and the reason before Enabled
                                    ' flips. This keeps the author and comment matching the new
                                    ' state when other code reads them.
                                    usr.Autorize.ChangeEnabledParentGUID = ChCashier.GUID

                                    usr.Autorize.EnabledComment = If(ConnectedTerminal.ConnectionType <> Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine, MyCommand(2), MyCommand(3))
                                    usr.Autorize.Enabled = newstate

                                    ' Status flags are recomputed only after Enabled changes,
                                    ' because GetUserStatusON_NEW works from the user as it now
                                    ' stands. Element 0 goes to StatusON2 and element 1 to
                                    ' StatusON. ProcessStopDate then runs with the same Now-based
                                    ' moment.
                                    Dim SOn As Boolean() = GetUserStatusON_NEW(usr, Now)
                                    usr.Billing.StatusON2 = SOn(0)
                                    usr.Billing.StatusON = SOn(1)

                                    ProcessStopDate(usr, Now)

                                    ' Replies once per processed client, so a multi-client API
                                    ' request produces several replies that share the same request
                                    ' id.
                                    If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then WBG.Send(ConnectedTerminal, "WAITER" + ChrW(1) + MyCommand(1) + ChrW(1) + CStr(True))          '//v.1.0.7 
                                Else

                                    '//v.1.0.7 
                                    If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then WBG.Send(ConnectedTerminal, "WAITER_BAD" + ChrW(1) + MyCommand(1) + ChrW(1) + String.Format(Strings(1125), ChCashier.CashierLogin))
                                    '//v.1.0.7
                                End If

                            End If

                        Else
                            ' Each unknown but numeric client id produces its own "Client not
                            ' found!" reply. The other ids in the same request are still
                            ' processed.
                            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then WBG.Send(ConnectedTerminal, "WAITER_BAD" + ChrW(1) + MyCommand(1) + ChrW(1) + "Client not found!")          '//v.1.0.7
                        End If

                    End If
                Next
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then WBG.Send(ConnectedTerminal, "WAITER_BAD" + ChrW(1) + MyCommand(1) + ChrW(1) + ex.Message + NewLineConst + ex.StackTrace)
        End Try
    End Sub

#End Region

#Region "Command: WAITER_START_FRIENDLY_ACCESS"

    ''' <summary>
    ''' Non-API layout: MyCommand(1) is the client GUID. API layout: (1) is the request id and (2)
    ''' the client. Only cashiers with the PromisePayment permission get through. Non-API calls are
    ''' logged with InitiatorType.Cashier and API calls with InitiatorType.CashierAPI.
    ''' </summary>
    Friend Sub Waiter_START_FRIENDLY_ACCESS(ConnectedTerminal As Settings.ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand() As String)
        Try
            If MyCommand.Length > 1 Then
                Dim ChCashier As Settings.CashierInfo = ConnectedTerminal.ParentCashier

                If Not IsNothing(ChCashier) Then
                    If ChCashier.CheckPermission(CashierPermission.PromisePayment) Then

                        If ConnectedTerminal.ConnectionType <> Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then         '//v.2.0.3 Начало
                            ' The ordinary-terminal path calls StartFriendlyAccess without first
                            ' asking IsPromisedPay. Any guard against double activation on this
                            ' path is whatever StartFriendlyAccess does itself.
                            Dim usr As User = FindIndexCore.FindUSRindexFromShortGUID(CLng(MyCommand(1)), 0)
                            If Not IsNothing(usr) Then
                                StartFriendlyAccess(usr, True, ChCashier.GUID, InitiatorType.Cashier)
                            End If
                        Else
                            Dim usr As User = FindIndexCore.FindUSRindexFromShortGUID(CLng(MyCommand(2)), 0)
                            If Not IsNothing(usr) Then
                                ' On API terminals a client who already has promised payment or
                                ' temporary access is refused up front, so StartFriendlyAccess is
                                ' never reached for them.
                                If IsPromisedPay(usr) Then
                                    WBG.Send(ConnectedTerminal, "WAITER_BAD" + ChrW(1) + MyCommand(1) + ChrW(1) + "Client is already using the promised payment or temporary access!")          '//v.1.0.7
                                Else
                                    ' The reply carries StartFriendlyAccess's own return value,
                                    ' converted with CStr, rather than a fixed True. The caller
                                    ' therefore sees whether activation actually happened.
                                    WBG.Send(ConnectedTerminal, "WAITER" + ChrW(1) + MyCommand(1) + ChrW(1) + CStr(StartFriendlyAccess(usr, True, ChCashier.GUID, InitiatorType.CashierAPI)))          '//v.1.0.7 
                                End If
                            Else
                                WBG.Send(ConnectedTerminal, "WAITER_BAD" + ChrW(1) + MyCommand(1) + ChrW(1) + "Client not found!")          '//v.1.0.7
                            End If
                        End If                                                                                                               '//v.2.0.3 Конец
                    Else

                        '//v.1.0.7 
                        If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then WBG.Send(ConnectedTerminal, "WAITER_BAD" + ChrW(1) + MyCommand(1) + ChrW(1) + String.Format(Strings(1125), ChCashier.CashierLogin))
                        '//v.1.0.7
                    End If

                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then WBG.Send(ConnectedTerminal, "WAITER_BAD" + ChrW(1) + MyCommand(1) + ChrW(1) + ex.Message + NewLineConst + ex.StackTrace)
        End Try
    End Sub

#End Region

#Region "Command: WAITER_STOP_FRIENDLY_ACCESS"

    ''' <summary>
    ''' Same layouts and permission as the start command. StopFriendlyAccess gets False as its last
    ''' argument on both paths. After either branch, a permitted call resets BG_Fee.PrevProcessFee
    ''' to DateTime.MinValue, even when no client was found.
    ''' </summary>
    Friend Sub Waiter_STOP_FRIENDLY_ACCESS(ConnectedTerminal As Settings.ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand() As String)
        Try
            If MyCommand.Length > 1 Then
                Dim ChCashier As Settings.CashierInfo = ConnectedTerminal.ParentCashier

                If Not IsNothing(ChCashier) Then
                    If ChCashier.CheckPermission(CashierPermission.PromisePayment) Then
                        If ConnectedTerminal.ConnectionType <> Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then '//v.1.0.7 Начало
                            Dim usr As User = FindIndexCore.FindUSRindexFromShortGUID(CLng(MyCommand(1)), 0)
                            If Not IsNothing(usr) Then
                                StopFriendlyAccess(usr, True, ChCashier.GUID, InitiatorType.Cashier, False)
                            End If
                        Else
                            Dim usr As User = FindIndexCore.FindUSRindexFromShortGUID(CLng(MyCommand(2)), 0)
                            If Not IsNothing(usr) Then
                                ' The success reply is a fixed True sent after StopFriendlyAccess
                                ' returns, not that method's result.
                                StopFriendlyAccess(usr, True, ChCashier.GUID, InitiatorType.CashierAPI, False)
                                WBG.Send(ConnectedTerminal, "WAITER" + ChrW(1) + MyCommand(1) + ChrW(1) + CStr(True))          '//v.1.0.7 
                            Else
                                WBG.Send(ConnectedTerminal, "WAITER_BAD" + ChrW(1) + MyCommand(1) + ChrW(1) + "Client not found!")          '//v.1.0.7
                            End If                                                                                           '//v.1.0.7 Конец
                        End If
                        '//v.2.1.0 Начало
                        BG_Fee.PrevProcessFee = DateTime.MinValue
                        '//v.2.1.0 Конец
                    Else
                        '//v.1.0.7 
                        If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then WBG.Send(ConnectedTerminal, "WAITER_BAD" + ChrW(1) + MyCommand(1) + ChrW(1) + String.Format(Strings(1125), ChCashier.CashierLogin))
                        '//v.1.0.7
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then WBG.Send(ConnectedTerminal, "WAITER_BAD" + ChrW(1) + MyCommand(1) + ChrW(1) + ex.Message + NewLineConst + ex.StackTrace)
        End Try
    End Sub

#End Region

#Region "Command: WAITER_START_RESERV"

    ''' <summary>
    ''' Non-API layout: MyCommand(1) is a reservation GUID, (2) the client, (3) the mode, and (4) a
    ''' date value used by mode "3". API layout: (1) is the request id, (2) the client and (3) an
    ''' optional reservation GUID. An unknown reservation on the non-API path is not an error;
    ''' RVGGUID stays 0 and is passed on as is.
    ''' </summary>
    Friend Sub Waiter_START_RESERV(ConnectedTerminal As Settings.ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand() As String)
        Try
            If MyCommand.Length > 1 Then
                Dim ChCashier As Settings.CashierInfo = ConnectedTerminal.ParentCashier

                If Not IsNothing(ChCashier) Then
                    If ChCashier.CheckPermission(CashierPermission.ProcessServices) Then
                        If ConnectedTerminal.ConnectionType <> Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then '//v.1.0.7 Начало
                            Dim RVG As Settings.ReservingInfo = FindIndexCore.FindReservationFromGUID(CLng(MyCommand(1)))
                            Dim RVGGUID As Long = 0
                            If Not IsNothing(RVG) Then RVGGUID = RVG.GUID

                            Dim usr As User = FindIndexCore.FindUSRindexFromShortGUID(CLng(MyCommand(2)), 0)
                            If Not IsNothing(usr) Then
                                ' Modes "0" and "1" start the reservation at once. Modes "2" and
                                ' "3" only schedule it by setting the change time, the next state
                                ' and the next reservation GUID. Any other mode value changes
                                ' nothing and sends no reply.
                                Select Case MyCommand(3)
                                    Case "0", "1"
                                        StartReservation(usr, RVGGUID, ChCashier.GUID, InitiatorType.Cashier)
                                    Case "2"
                                        ' Mode "2" schedules the change for the next tariff fee
                                        ' date after Now. The scheduled reservation is the one
                                        ' configured on the client's tariff, not the RVG looked up
                                        ' from MyCommand(1).
                                        usr.Billing.ReservationChangeTime = BG_Fee.GetNextTariffFeeDateFromDate(usr, usr.Billing.Tarif, Now, False)
                                        usr.Billing.ReservationNextState = 1
                                        usr.Billing.NextReservationGUID = usr.Billing.Tarif.Reserving.GUID
                                        Dim CashValue As String = "0"
                                        ' Queues a zero-amount "moneys" record with action id 18
                                        ' so the scheduled change appears in the client's payment
                                        ' history. Its text is Strings(848) filled with the change
                                        ' time. "00:00:00" is stripped before "0:00:00", which
                                        ' removes both forms of a midnight time while keeping
                                        ' other times. The balance is rounded to 2 places away
                                        ' from zero and its comma turned into a dot; for example
                                        ' 12.345 becomes "12.35".
                                        AddToSQLStack("INSERT INTO `moneys` (`user_name`,`moneytime`,`cash`,`cash_name`,`value1`,`actball`,`client_login`,`actionid`,`actionsubid`,`corrected`,`basevalue`,`actionsubsubid`,`moneytype`) VALUES ('" + CStr(usr.Autorize.MoneyAccountOrShortGUID) + "','" + CStr(DateToUNIXtime2(Now)) + "', '" + CashValue + "','" + EscapeString(MyParams.CurrencyName) + "','" + EscapeString(String.Format(Strings(848), usr.Billing.ReservationChangeTime.ToString().Replace("00:00:00", "").Replace("0:00:00", ""))) + "','" + Math.Round(CDec(usr.Billing.Money), 2, MidpointRounding.AwayFromZero).ToString().Replace(",", ".") + "','" + EscapeString(CStr(usr.Autorize.ShortGUID)) + "',18, '1', 0, '" + CashValue + "', '', 0);", True, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
                                    Case "3"
                                        ' Mode "3" takes the change moment from MyCommand(4),
                                        ' parsed as a Long and passed to DateFromBinary. A missing
                                        ' or non-numeric value throws and nothing is scheduled.
                                        ' The history record that follows matches mode "2" except
                                        ' for this date.
                                        usr.Billing.ReservationChangeTime = DateFromBinary(CLng(MyCommand(4)))
                                        usr.Billing.ReservationNextState = 1
                                        usr.Billing.NextReservationGUID = usr.Billing.Tarif.Reserving.GUID
                                        Dim CashValue As String = "0"
                                        AddToSQLStack("INSERT INTO `moneys` (`user_name`,`moneytime`,`cash`,`cash_name`,`value1`,`actball`,`client_login`,`actionid`,`actionsubid`,`corrected`,`basevalue`,`actionsubsubid`,`moneytype`) VALUES ('" + CStr(usr.Autorize.MoneyAccountOrShortGUID) + "','" + CStr(DateToUNIXtime2(Now)) + "', '" + CashValue + "','" + EscapeString(MyParams.CurrencyName) + "','" + EscapeString(String.Format(Strings(848), usr.Billing.ReservationChangeTime.ToString().Replace("00:00:00", "").Replace("0:00:00", ""))) + "','" + Math.Round(CDec(usr.Billing.Money), 2, MidpointRounding.AwayFromZero).ToString().Replace(",", ".") + "','" + EscapeString(CStr(usr.Autorize.ShortGUID)) + "',18, '1', 0, '" + CashValue + "', '', 0);", True, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
                                End Select
                            End If
                        Else
                            Dim usr As User = FindIndexCore.FindUSRindexFromShortGUID(CLng(MyCommand(2)), 0)
                            If Not IsNothing(usr) Then
                                ' API requests for a client who already has a reservation are
                                ' refused before any reservation lookup.
                                If IsReserving(usr) Then  '//v.2.0.3 Начало
                                    WBG.Send(ConnectedTerminal, "WAITER_BAD" + ChrW(1) + MyCommand(1) + ChrW(1) + "Client is already using the reservation!")
                                Else
                                    Dim RVGGUID As Long = 0
                                    ' Only values longer than 4 characters are treated as a
                                    ' reservation GUID. A short value such as "0" leaves RVGGUID
                                    ' at 0, the same outcome as an unknown reservation on the
                                    ' ordinary path.
                                    If MyCommand(3).Length > 4 Then
                                        Dim RVG As Settings.ReservingInfo = FindIndexCore.FindReservationFromGUID(CLng(MyCommand(3)))
                                        If IsNothing(RVG) Then
                                            ' An unknown reservation GUID gets its own refusal,
                                            ' and Exit Sub ends the handler so StartReservation is
                                            ' not called.
                                            WBG.Send(ConnectedTerminal, "WAITER_BAD" + ChrW(1) + MyCommand(1) + ChrW(1) + "Reservation service not found!")
                                            Exit Sub
                                        End If
                                        RVGGUID = RVG.GUID
                                    End If

                                    ' The reply echoes StartReservation's result. This path passes
                                    ' InitiatorType.Cashier, the same value as the ordinary path.
                                    WBG.Send(ConnectedTerminal, "WAITER" + ChrW(1) + MyCommand(1) + ChrW(1) + CStr(StartReservation(usr, RVGGUID, ChCashier.GUID, InitiatorType.Cashier)))
                                End If
                            Else
                                WBG.Send(ConnectedTerminal, "WAITER_BAD" + ChrW(1) + MyCommand(1) + ChrW(1) + "Client not found!")
                            End If
                        End If
                    Else
                        '//v.1.0.7 
                        If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then WBG.Send(ConnectedTerminal, "WAITER_BAD" + ChrW(1) + MyCommand(1) + ChrW(1) + String.Format(Strings(1125), ChCashier.CashierLogin))
                        '//v.1.0.7
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then WBG.Send(ConnectedTerminal, "WAITER_BAD" + ChrW(1) + MyCommand(1) + ChrW(1) + ex.Message + NewLineConst + ex.StackTrace)
        End Try
    End Sub

#End Region

#Region "Command: WAITER_STOP_RESERV"

    ''' <summary>
    ''' Ordinary terminals list client GUIDs from index 1 to the end, and each known one has its
    ''' reservation stopped. API terminals stop only the client at index 2. Both paths pass
    ''' InitiatorType.Cashier.
    ''' </summary>
    Friend Sub Waiter_STOP_RESERV(ConnectedTerminal As Settings.ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand() As String)
        Try
            If MyCommand.Length > 1 Then
                Dim ChCashier As Settings.CashierInfo = ConnectedTerminal.ParentCashier

                If Not IsNothing(ChCashier) Then
                    If ChCashier.CheckPermission(CashierPermission.ProcessServices) Then
                        If ConnectedTerminal.ConnectionType <> Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then '//v.1.0.7 Начало
                            Dim legth As Integer = MyCommand.Length - 1
                            For i As Integer = 1 To legth
                                ' A non-numeric entry makes CLng throw, which ends the loop there.
                                ' Clients listed before it stay stopped.
                                Dim usr As User = FindIndexCore.FindUSRindexFromShortGUID(CLng(MyCommand(i)), 0)
                                If Not IsNothing(usr) Then
                                    StopReservation(usr, ChCashier.GUID, InitiatorType.Cashier)
                                End If
                            Next
                        Else '                                                                                //v.1.0.7 Начало
                            Dim usr As User = FindIndexCore.FindUSRindexFromShortGUID(CLng(MyCommand(2)), 0)
                            If Not IsNothing(usr) Then
                                StopReservation(usr, ChCashier.GUID, InitiatorType.Cashier)
                                ' The success reply is a fixed True, sent regardless of what
                                ' StopReservation did.
                                WBG.Send(ConnectedTerminal, "WAITER" + ChrW(1) + MyCommand(1) + ChrW(1) + CStr(True))          '//v.1.0.7 
                            Else
                                WBG.Send(ConnectedTerminal, "WAITER_BAD" + ChrW(1) + MyCommand(1) + ChrW(1) + "Client not found!")          '//v.1.0.7
                            End If                                                                                             '//v.1.0.7 Конец
                        End If
                    Else
                        '//v.1.0.7 
                        If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then WBG.Send(ConnectedTerminal, "WAITER_BAD" + ChrW(1) + MyCommand(1) + ChrW(1) + String.Format(Strings(1125), ChCashier.CashierLogin))
                        '//v.1.0.7
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then WBG.Send(ConnectedTerminal, "WAITER_BAD" + ChrW(1) + MyCommand(1) + ChrW(1) + ex.Message + NewLineConst + ex.StackTrace)
        End Try
    End Sub

#End Region

#Region "Command: WAITER_MOVE_TO_ARCHIVE"

    ''' <summary>
    ''' Either the EditClient or the ChangeBallance permission is enough. Or evaluates both checks,
    ''' but the outcome is the same as a short-circuit test. Ordinary terminals archive every listed
    ''' client from index 1. API terminals archive only the client at index 2, logged as CashierAPI.
    ''' </summary>
    Friend Sub Waiter_MOVE_TO_ARCHIVE(ConnectedTerminal As Settings.ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand() As String)
        Try
            If MyCommand.Length > 1 Then
                Dim ChCashier As Settings.CashierInfo = ConnectedTerminal.ParentCashier

                If Not IsNothing(ChCashier) Then
                    If ChCashier.CheckPermission(CashierPermission.EditClient) Or ChCashier.CheckPermission(CashierPermission.ChangeBallance) Then
                        If ConnectedTerminal.ConnectionType <> Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then  '//v.1.0.7 Начало
                            Dim legth As Integer = MyCommand.Length - 1
                            For i As Integer = 1 To legth
                                Dim usr As User = FindIndexCore.FindUSRindexFromShortGUID(CLng(MyCommand(i)), 0)
                                If Not IsNothing(usr) Then
                                    ' Unknown clients are skipped without notice. The remaining
                                    ' ids in the list are still handled.
                                    MoveToArchive(usr, InitiatorType.Cashier, ChCashier.GUID)
                                End If
                            Next
                        Else
                            Dim usr As User = FindIndexCore.FindUSRindexFromShortGUID(CLng(MyCommand(2)), 0)
                            If Not IsNothing(usr) Then
                                MoveToArchive(usr, InitiatorType.CashierAPI, ChCashier.GUID)
                                ' The reply reports True once MoveToArchive returns, not a result
                                ' taken from it.
                                WBG.Send(ConnectedTerminal, "WAITER" + ChrW(1) + MyCommand(1) + ChrW(1) + CStr(True))          '//v.1.0.7 
                            Else
                                WBG.Send(ConnectedTerminal, "WAITER_BAD" + ChrW(1) + MyCommand(1) + ChrW(1) + "Client not found!")          '//v.1.0.7
                            End If                                                       '//v.2.0.3 Конец
                        End If
                    Else
                        '//v.1.0.7 
                        If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then WBG.Send(ConnectedTerminal, "WAITER_BAD" + ChrW(1) + MyCommand(1) + ChrW(1) + String.Format(Strings(1125), ChCashier.CashierLogin))
                        '//v.1.0.7
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then WBG.Send(ConnectedTerminal, "WAITER_BAD" + ChrW(1) + MyCommand(1) + ChrW(1) + ex.Message + NewLineConst + ex.StackTrace)
        End Try
    End Sub

#End Region

#Region "Command: WAITER_REMOVE_FROM_ARCHIVE"

    ''' <summary>
    ''' Mirrors the archive command: same permissions, same two layouts, and initiator Cashier or
    ''' CashierAPI. RemoveFromArchive always receives False as its second argument from both paths.
    ''' </summary>
    Friend Sub Waiter_REMOVE_FROM_ARCHIVE(ConnectedTerminal As Settings.ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand() As String)
        Try
            If MyCommand.Length > 1 Then
                Dim ChCashier As Settings.CashierInfo = ConnectedTerminal.ParentCashier

                If Not IsNothing(ChCashier) Then
                    If ChCashier.CheckPermission(CashierPermission.EditClient) Or ChCashier.CheckPermission(CashierPermission.ChangeBallance) Then
                        If ConnectedTerminal.ConnectionType <> Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then    '//v.1.0.7 Начало
                            Dim legth As Integer = MyCommand.Length - 1
                            For i As Integer = 1 To legth
                                Dim usr As User = FindIndexCore.FindUSRindexFromShortGUID(CLng(MyCommand(i)), 0)
                                If Not IsNothing(usr) Then
                                    ' Each known client in the list is restored in order. An
                                    ' exception stops the loop at that client, and clients
                                    ' restored earlier stay restored.
                                    RemoveFromArchive(usr, False, InitiatorType.Cashier, ChCashier.GUID)
                                End If
                            Next
                        Else
                            Dim usr As User = FindIndexCore.FindUSRindexFromShortGUID(CLng(MyCommand(2)), 0)
                            If Not IsNothing(usr) Then
                                RemoveFromArchive(usr, False, InitiatorType.CashierAPI, ChCashier.GUID)
                                WBG.Send(ConnectedTerminal, "WAITER" + ChrW(1) + MyCommand(1) + ChrW(1) + CStr(True))          '//v.1.0.7 
                            Else
                                ' Only a client missing from the index lookup produces this reply.
                                ' A short command array is answered by the Catch instead.
                                WBG.Send(ConnectedTerminal, "WAITER_BAD" + ChrW(1) + MyCommand(1) + ChrW(1) + "Client not found!")          '//v.1.0.7
                            End If
                        End If                                        '//v.1.0.7 Конец
                    Else
                        '//v.1.0.7 
                        If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then WBG.Send(ConnectedTerminal, "WAITER_BAD" + ChrW(1) + MyCommand(1) + ChrW(1) + String.Format(Strings(1125), ChCashier.CashierLogin))
                        '//v.1.0.7
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            ' As in the other handlers, the error reply includes the stack trace, and only API
            ' terminals are told about the failure.
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then WBG.Send(ConnectedTerminal, "WAITER_BAD" + ChrW(1) + MyCommand(1) + ChrW(1) + ex.Message + NewLineConst + ex.StackTrace)
        End Try
    End Sub

#End Region

End Module
End Namespace
