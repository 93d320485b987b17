' Handles cashier-terminal commands that enable a paid service for a client, start or stop
' temporary access, start or stop a reservation, move clients into or out of the archive, and set
' traffic values. Each handler takes the split command array, gets the terminal's ParentCashier
' and checks one permission. It then branches on whether the terminal connects through API_Engine.
' Ordinary terminals pass client short GUIDs from index 1 and mostly get no reply. API terminals
' put a request id in MyCommand(1) and the client in MyCommand(2), and get a "WAITER" or
' "WAITER_BAD" reply with Chr(1)-separated fields that echo that id.
Imports System.Net.Sockets
Imports MikroTikHosting

Namespace ZentaLia
Partial Module ServiceBG_Core
#Region "Waiter"

    ''' <summary>
    ''' Expects MyCommand(1) to be a numeric request id. On ordinary terminals MyCommand(2) is the
    ''' service GUID and MyCommand(3) is the client short GUID. On API terminals the client and
    ''' service swap places: MyCommand(2) is the client and MyCommand(3) is the service.
    ''' </summary>
    Friend Sub Waiter_START_SERVICE(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal WBG As Waiter_BG, ByVal MyCommand() As String)
        Try
            ' Only index 1 is guaranteed here. Any later index that is missing throws
            ' IndexOutOfRangeException, which the Catch block logs.
            If MyCommand.Length > 1 Then
                Dim PrevCashier As Settings.CashierInfo = ConnectedTerminal.ParentCashier
                If IsNothing(PrevCashier) = False Then
                    ' VB evaluates the comparisons left to right, as (ConnectionType = API_Engine)
                    ' = False, so this branch is for ordinary terminals.
                    If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine = False Then
                        If PrevCashier.CheckPermission(CashierPermission.ProcessServices) Then
                            ' CheckedGUID stays False when the request id is not numeric, so
                            ' nothing runs and no reply is sent.
                            Dim CheckedGUID As Boolean = False
                            If IsNumeric(MyCommand(1)) Then
                                ' The request counts as new only when its id is not already in the
                                ' cashier's LastGuids history. A repeated id is dropped silently,
                                ' with no acknowledgement.
                                CheckedGUID = PrevCashier.LastGuids.IndexOf(CLng(MyCommand(1))) < 0
                                ' Trimming happens before the new id is added, so the list can
                                ' reach 10001 entries. The next call then removes the 1000 oldest,
                                ' leaving 9001 before the add.
                                If PrevCashier.LastGuids.Count > 10000 Then
                                    PrevCashier.LastGuids.RemoveRange(0, 1000)
                                End If
                            End If
                            If CheckedGUID = True Then

                                ' The id is recorded before the work is done, so a retransmission
                                ' of the same request is ignored even if the work fails below.
                                PrevCashier.LastGuids.Add(CLng(MyCommand(1)))

                                Dim CurUser As User = FindUSRindexFromShortGUID(CLng(MyCommand(3)))
                                If IsNothing(CurUser) = False Then
                                    ' On this path the administration flag comes from the
                                    ' cashier's Administration permission. The API path always
                                    ' passes True instead.
                                    ProcessServiceEnable(FindServiceIndexFromGUID(CLng(MyCommand(2))), CurUser, False, PrevCashier.CheckPermission(CashierPermission.Administration), InitiatorType.Cashier, PrevCashier.GUID)
                                End If
                                ' The acknowledgement sits outside the client check, so it is sent
                                ' even when the client short GUID matched no one.
                                WBG.Send(ConnectedTerminal, "WAITER" & Chr(1) & MyCommand(1) & Chr(1) & True)
                            End If
                        End If
                    Else
                        ' The API path keeps no LastGuids history, so repeated request ids are
                        ' processed again.
                        If PrevCashier.CheckPermission(CashierPermission.ProcessServices) Then
                            Dim CurUser As User = FindIndexCore.FindUSRindexFromShortGUID(CLng(MyCommand(2)))
                            If IsNothing(CurUser) = False Then
                                ' The string converts to Long implicitly. A non-numeric value
                                ' throws and is reported through the Catch block.
                                Dim TargetGUID As Long = MyCommand(3)
                                ' Walks the client's current services from last to first. Any
                                ' entry whose DstGUID equals the requested service rejects the
                                ' request before the service is looked up.
                                Dim PrevServicesCount As Integer = CurUser.Billing.CurServices.Count - 1
                                For z As Integer = PrevServicesCount To 0 Step -1
                                    If CurUser.Billing.CurServices(z).DstGUID = TargetGUID Then
                                        WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & "Service already used by client!")
                                        Exit Sub
                                    End If
                                Next

                                ' MyCommand(3) is parsed again here. A GUID that matches no
                                ' service yields Nothing and the "Service not found" reply.
                                Dim CurService As Settings.CustomServiceInfo = FindServiceIndexFromGUID(CLng(MyCommand(3)))


                                If IsNothing(CurService) = False Then
                                    ProcessServiceEnable(CurService, CurUser, False, True, InitiatorType.CashierAPI, PrevCashier.GUID)
                                    WBG.Send(ConnectedTerminal, "WAITER" & Chr(1) & MyCommand(1) & Chr(1) & True)
                                Else
                                    WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & "Service not found!")
                                End If
                            Else
                                WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & "Client not found!")
                            End If
                        Else
                            ' Builds the permission-denied reply from the message template at
                            ' index 1125, formatted with the cashier's login.
                            WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & String.Format(Strings(1125), PrevCashier.CashierLogin))
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' Logs the exception with the optional second argument left out.
            ErrorToLog(ex, )
            ' Only API terminals get the failure text, which includes the message and the stack
            ' trace.
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & ex.Message & NewLineConst & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Requires the PromisePayment permission, which is checked before the connection type.
    ''' Ordinary terminals send the client in MyCommand(1) and get no reply. API terminals send the
    ''' client in MyCommand(2).
    ''' </summary>
    Friend Sub Waiter_START_FRIENDLY_ACCESS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal WBG As Waiter_BG, ByVal MyCommand() As String)
        Try
            If MyCommand.Length > 1 Then
                Dim PrevCashier As Settings.CashierInfo = ConnectedTerminal.ParentCashier
                If IsNothing(PrevCashier) = False Then
                    If PrevCashier.CheckPermission(CashierPermission.PromisePayment) = True Then
                        If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine = False Then
                            ' An unknown client on an ordinary terminal is ignored without a
                            ' reply.
                            Dim CurUser As User = FindIndexCore.FindUSRindexFromShortGUID(CLng(MyCommand(1)))

                            If IsNothing(CurUser) = False Then
                                StartFriendlyAccess(CurUser, True, PrevCashier.GUID, InitiatorType.Cashier)
                            End If
                        Else
                            Dim CurUser As User = FindIndexCore.FindUSRindexFromShortGUID(CLng(MyCommand(2)))
                            If IsNothing(CurUser) = False Then
                                ' The API path refuses to start when IsPromisedPay already reports
                                ' the client as being on promised payment or temporary access. The
                                ' ordinary path calls StartFriendlyAccess without this check.
                                If IsPromisedPay(CurUser) = True Then
                                    WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & "Client is already using the promised payment or temporary access!")
                                Else
                                    ' Whatever StartFriendlyAccess returns is converted to text
                                    ' and sent as the reply payload.
                                    WBG.Send(ConnectedTerminal, "WAITER" & Chr(1) & MyCommand(1) & Chr(1) & StartFriendlyAccess(CurUser, True, PrevCashier.GUID, InitiatorType.CashierAPI))
                                End If
                            Else
                                WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & "Client not found!")
                            End If
                        End If
                    Else
                        ' A denied ordinary terminal gets no feedback. Only API terminals receive
                        ' the permission message.
                        If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & String.Format(Strings(1125), PrevCashier.CashierLogin))
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, )
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & ex.Message & NewLineConst & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors the start handler. The client is in MyCommand(1) on ordinary terminals and in
    ''' MyCommand(2) on API terminals, and both paths need PromisePayment.
    ''' </summary>
    Friend Sub Waiter_STOP_FRIENDLY_ACCESS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal WBG As Waiter_BG, ByVal MyCommand() As String)
        Try
            If MyCommand.Length > 1 Then
                Dim PrevCashier As Settings.CashierInfo = ConnectedTerminal.ParentCashier
                If IsNothing(PrevCashier) = False Then
                    If PrevCashier.CheckPermission(CashierPermission.PromisePayment) Then
                        If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine = False Then
                            Dim CurUser As User = FindIndexCore.FindUSRindexFromShortGUID(CLng(MyCommand(1)))
                            If IsNothing(CurUser) = False Then
                                StopFriendlyAccess(CurUser, True, PrevCashier.GUID, InitiatorType.Cashier)
                            End If
                        Else
                            ' Unlike the start handler, the API path does not check the client's
                            ' current access state before stopping it.
                            Dim CurUser As User = FindIndexCore.FindUSRindexFromShortGUID(CLng(MyCommand(2)))
                            If IsNothing(CurUser) = False Then
                                StopFriendlyAccess(CurUser, True, PrevCashier.GUID, InitiatorType.CashierAPI)
                                WBG.Send(ConnectedTerminal, "WAITER" & Chr(1) & MyCommand(1) & Chr(1) & True)
                            Else
                                WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & "Client not found!")
                            End If
                        End If

                        ' Runs after either branch whenever the permission check passes, even when
                        ' no client was found. The cached PrevProcessFee in BG_Fee is therefore
                        ' cleared on every permitted stop request.
                        BG_Fee.PrevProcessFee = Nothing

                    Else
                        If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & String.Format(Strings(1125), PrevCashier.CashierLogin))
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, )
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & ex.Message & NewLineConst & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Needs ProcessServices. On ordinary terminals MyCommand(1) is a reservation GUID,
    ''' MyCommand(2) the client, MyCommand(3) a mode and, for mode "3", MyCommand(4) a date. On API
    ''' terminals MyCommand(3) is the reservation GUID.
    ''' </summary>
    Friend Sub Waiter_START_RESERV(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal WBG As Waiter_BG, ByVal MyCommand() As String)
        Try

            If MyCommand.Length > 1 Then
                Dim PrevCashier As Settings.CashierInfo = ConnectedTerminal.ParentCashier
                If IsNothing(PrevCashier) = False Then
                    If PrevCashier.CheckPermission(CashierPermission.ProcessServices) Then
                        If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine = False Then
                            ' A reservation GUID that matches nothing leaves ReservingGUID at 0,
                            ' and that 0 is passed on to StartReservation.
                            Dim PrevReservingInfo As Settings.ReservingInfo = FindIndexCore.FindReservationFromGUID(CLng(MyCommand(1)))
                            Dim ReservingGUID As Long = 0
                            If IsNothing(PrevReservingInfo) = False Then ReservingGUID = PrevReservingInfo.GUID
                            Dim CurUser As User = FindIndexCore.FindUSRindexFromShortGUID(CLng(MyCommand(2)))
                            If IsNothing(CurUser) = False Then
                                ' Modes "0" and "1" start the reservation now. Mode "2" schedules
                                ' it for the next tariff fee date and mode "3" for a date sent by
                                ' the terminal. Any other mode does nothing.
                                Select Case MyCommand(3)
                                    Case "0", "1"
                                        StartReservation(CurUser, ReservingGUID, PrevCashier.GUID, InitiatorType.Cashier)
                                    Case "2"
                                        ' The change time is computed from now and the client's
                                        ' tariff by BG_Fee.GetNextTariffFeeDateFromDate.
                                        CurUser.Billing.ReservationChangeTime = BG_Fee.GetNextTariffFeeDateFromDate(CurUser, CurUser.Billing.Tarif, Now)
                                        ' Scheduled modes only set the pending state to 1 and take
                                        ' the reservation GUID from the tariff's Reserving,
                                        ' ignoring the one looked up from MyCommand(1).
                                        CurUser.Billing.ReservationNextState = 1
                                        CurUser.Billing.NextReservationGUID = CurUser.Billing.Tarif.Reserving.GUID

                                        ' The zero amount goes into both the cash and basevalue
                                        ' columns, so the row records the event without changing
                                        ' money.
                                        Dim TempCash As String = "0"
                                        ' Queues a money-log row with actionid 18. Its description
                                        ' is template 848 with the change time, where "00:00:00"
                                        ' is removed before "0:00:00"; in the reverse order
                                        ' "00:00:00" would leave a stray "0". The balance is
                                        ' rounded to 2 places away from zero (12.345 becomes
                                        ' 12.35) and a comma separator is replaced with a dot.
                                        AddToSQLStack("INSERT INTO `moneys` (`user_name`,`moneytime`,`cash`,`cash_name`,`value1`,`actball`,`client_login`,`actionid`,`actionsubid`,`corrected`,`basevalue`,`actionsubsubid`,`moneytype`) VALUES ('" & EscapeString(CStr(CurUser.Autorize.MoneyAccountOrShortGUID)) & "','" & DateToUNIXtime2(Now()) & "', '" & TempCash & "','" & EscapeString(MyParams.CurrencyName) & "','" & EscapeString(String.Format(Strings(848), CurUser.Billing.ReservationChangeTime.ToString.Replace("00:00:00", "").Replace("0:00:00", ""))) & "','" & Math.Round(CDec(CurUser.Billing.Money), 2, MidpointRounding.AwayFromZero).ToString.Replace(",", ".") & "','" & EscapeString(CurUser.Autorize.ShortGUID) & "',18, '1', 0, '" & TempCash & "', '', 0);", True)

                                    Case "3"
                                        ' The terminal sends the date as a Long, which
                                        ' DateFromBinary turns back into the change time.
                                        CurUser.Billing.ReservationChangeTime = DateFromBinary(CLng(MyCommand(4)))
                                        CurUser.Billing.ReservationNextState = 1
                                        CurUser.Billing.NextReservationGUID = CurUser.Billing.Tarif.Reserving.GUID

                                        Dim TempCash As String = "0"
                                        ' Writes the same money-log row as mode "2", with the
                                        ' description built from the terminal-supplied date.
                                        AddToSQLStack("INSERT INTO `moneys` (`user_name`,`moneytime`,`cash`,`cash_name`,`value1`,`actball`,`client_login`,`actionid`,`actionsubid`,`corrected`,`basevalue`,`actionsubsubid`,`moneytype`) VALUES ('" & EscapeString(CStr(CurUser.Autorize.MoneyAccountOrShortGUID)) & "','" & DateToUNIXtime2(Now()) & "', '" & TempCash & "','" & EscapeString(MyParams.CurrencyName) & "','" & EscapeString(String.Format(Strings(848), CurUser.Billing.ReservationChangeTime.ToString.Replace("00:00:00", "").Replace("0:00:00", ""))) & "','" & Math.Round(CDec(CurUser.Billing.Money), 2, MidpointRounding.AwayFromZero).ToString.Replace(",", ".") & "','" & EscapeString(CurUser.Autorize.ShortGUID) & "',18, '1', 0, '" & TempCash & "', '', 0);", True)

                                End Select
                            End If
                        Else
                            Dim CurUser As User = FindIndexCore.FindUSRindexFromShortGUID(CLng(MyCommand(2)))
                            If IsNothing(CurUser) = False Then
                                ' API terminals are refused when IsReserving reports the client as
                                ' already reserved. The ordinary path has no such check.
                                If IsReserving(CurUser) = True Then
                                    WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & "Client is already using the reservation!")
                                Else
                                    Dim ReservingGUID As Long = 0
                                    ' The reservation is looked up only when its text is longer
                                    ' than 4 characters. A short value such as "0" starts the
                                    ' reservation with GUID 0.
                                    If MyCommand(3).Length > 4 Then
                                        Dim ReservingInfo As Settings.ReservingInfo = FindReservationFromGUID(CLng(MyCommand(3)))
                                        If IsNothing(ReservingInfo) Then
                                            ' Exits right after the error reply, so no reservation
                                            ' is started for an unknown reservation GUID.
                                            WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & "Reservation service not found!")
                                            Exit Sub
                                        Else
                                            ReservingGUID = ReservingInfo.GUID
                                        End If
                                    End If

                                    ' The reply payload is the text form of StartReservation's
                                    ' return value.
                                    WBG.Send(ConnectedTerminal, "WAITER" & Chr(1) & MyCommand(1) & Chr(1) & StartReservation(CurUser, ReservingGUID, PrevCashier.GUID, InitiatorType.Cashier))
                                End If
                            Else
                                WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & "Client not found!")
                            End If
                        End If
                    Else
                        If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & String.Format(Strings(1125), PrevCashier.CashierLogin))
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, )
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & ex.Message & NewLineConst & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Needs ProcessServices. Ordinary terminals may list several client short GUIDs from index 1
    ''' onward, while API terminals give one client in MyCommand(2).
    ''' </summary>
    Friend Sub Waiter_STOP_RESERV(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal WBG As Waiter_BG, ByVal MyCommand() As String)
        Try

            If MyCommand.Length > 1 Then
                Dim PrevCashier As Settings.CashierInfo = ConnectedTerminal.ParentCashier
                If IsNothing(PrevCashier) = False Then
                    If PrevCashier.CheckPermission(CashierPermission.ProcessServices) Then
                        If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine = False Then
                            ' Each listed client is stopped in turn. Unknown ids are skipped, but
                            ' a non-numeric id throws and stops the rest of the loop.
                            For z As Integer = 1 To MyCommand.Length - 1
                                Dim CurUser As User = FindIndexCore.FindUSRindexFromShortGUID(CLng(MyCommand(z)))
                                If IsNothing(CurUser) = False Then
                                    StopReservation(CurUser, PrevCashier.GUID, InitiatorType.Cashier)
                                End If
                            Next
                        Else
                            Dim CurUser As User = FindIndexCore.FindUSRindexFromShortGUID(CLng(MyCommand(2)))
                            If IsNothing(CurUser) = False Then
                                ' A reply is sent only on the API path, after StopReservation
                                ' returns.
                                StopReservation(CurUser, PrevCashier.GUID, InitiatorType.Cashier)
                                WBG.Send(ConnectedTerminal, "WAITER" & Chr(1) & MyCommand(1) & Chr(1) & True)
                            Else
                                WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & "Client not found!")
                            End If
                        End If
                    Else
                        If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & String.Format(Strings(1125), PrevCashier.CashierLogin))
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, )
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & ex.Message & NewLineConst & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Allowed when the cashier has either EditClient or ChangeBallance. VB's Or evaluates both
    ''' permission checks.
    ''' </summary>
    Friend Sub Waiter_MOVE_TO_ARCHIVE(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal WBG As Waiter_BG, ByVal MyCommand() As String)
        Try

            If MyCommand.Length > 1 Then
                Dim PrevCashier As Settings.CashierInfo = ConnectedTerminal.ParentCashier
                If IsNothing(PrevCashier) = False Then
                    If PrevCashier.CheckPermission(CashierPermission.EditClient) Or PrevCashier.CheckPermission(CashierPermission.ChangeBallance) Then
                        If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine = False Then
                            ' Ordinary terminals archive every client listed from index 1 onward
                            ' and skip ids that match no one, with no reply.
                            For z As Integer = 1 To MyCommand.Length - 1
                                Dim CurUser As User = FindIndexCore.FindUSRindexFromShortGUID(CLng(MyCommand(z)))
                                If IsNothing(CurUser) = False Then
                                    MoveToArchive(CurUser, InitiatorType.Cashier, PrevCashier.GUID)
                                End If
                            Next
                        Else
                            Dim CurUser As User = FindIndexCore.FindUSRindexFromShortGUID(CLng(MyCommand(2)))
                            If IsNothing(CurUser) = False Then
                                ' The API path archives a single client from MyCommand(2) and
                                ' records it as a CashierAPI action.
                                MoveToArchive(CurUser, InitiatorType.CashierAPI, PrevCashier.GUID)
                                WBG.Send(ConnectedTerminal, "WAITER" & Chr(1) & MyCommand(1) & Chr(1) & True)
                            Else
                                WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & "Client not found!")
                            End If
                        End If

                    Else
                        If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & String.Format(Strings(1125), PrevCashier.CashierLogin))
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, )
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & ex.Message & NewLineConst & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Same permission rule and batch or single layout as the archive handler, in the opposite
    ''' direction.
    ''' </summary>
    Friend Sub Waiter_REMOVE_FROM_ARCHIVE(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal WBG As Waiter_BG, ByVal MyCommand() As String)
        Try

            If MyCommand.Length > 1 Then
                Dim PrevCashier As Settings.CashierInfo = ConnectedTerminal.ParentCashier
                If IsNothing(PrevCashier) = False Then
                    If PrevCashier.CheckPermission(CashierPermission.EditClient) Or PrevCashier.CheckPermission(CashierPermission.ChangeBallance) Then
                        If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine = False Then
                            For z As Integer = 1 To MyCommand.Length - 1
                                Dim CurUser As User = FindIndexCore.FindUSRindexFromShortGUID(CLng(MyCommand(z)))
                                If IsNothing(CurUser) = False Then
                                    ' The second argument is passed as False on both paths.
                                    RemoveFromArchive(CurUser, False, InitiatorType.Cashier, PrevCashier.GUID)
                                End If
                            Next
                        Else
                            Dim CurUser As User = FindIndexCore.FindUSRindexFromShortGUID(CLng(MyCommand(2)))
                            If IsNothing(CurUser) = False Then
                                ' Records the restore as a CashierAPI action, then acknowledges
                                ' with True.
                                RemoveFromArchive(CurUser, False, InitiatorType.CashierAPI, PrevCashier.GUID)
                                WBG.Send(ConnectedTerminal, "WAITER" & Chr(1) & MyCommand(1) & Chr(1) & True)
                            Else
                                WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & "Client not found!")
                            End If
                        End If
                    Else
                        If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & String.Format(Strings(1125), PrevCashier.CashierLogin))
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, )
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & ex.Message & NewLineConst & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Needs ChangeBallance. MyCommand(1) through MyCommand(6) are six decimal values, MyCommand(7)
    ''' is the client short GUID and MyCommand(8) is a Long passed as the second argument. Only
    ''' ordinary terminals are handled, and they get no reply.
    ''' </summary>
    Friend Sub Waiter_USERS_SET_TRAFFIC2(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal WBG As Waiter_BG, ByVal MyCommand() As String)
        Try

            If MyCommand.Length > 7 Then
                Dim PrevCashier As Settings.CashierInfo = ConnectedTerminal.ParentCashier
                If IsNothing(PrevCashier) = False Then
                    If PrevCashier.CheckPermission(CashierPermission.ChangeBallance) Then
                        If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine = False Then
                            ' Each of the six values has BadDecimalSeparator swapped for
                            ' GoodDecimalSeparator so CDec parses them in the current culture. The
                            ' change is made in the caller's array.
                            For z As Integer = 1 To 6
                                MyCommand(z) = MyCommand(z).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                            Next
                            Dim CurUser As User = FindIndexCore.FindUSRindexFromShortGUID(CLng(MyCommand(7)))
                            If IsNothing(CurUser) = False Then
                                ' The terminal itself is passed along with the cashier GUID, so
                                ' SetUserTraffic2 gets the whole connection and not only the ids.
                                SetUserTraffic2(CurUser, CLng(MyCommand(8)), CDec(MyCommand(1)), CDec(MyCommand(2)), CDec(MyCommand(3)), CDec(MyCommand(4)), CDec(MyCommand(5)), CDec(MyCommand(6)), InitiatorType.Cashier, PrevCashier.GUID, ConnectedTerminal)
                            End If

                        End If
                    Else
                        ' Permission failures are reported only to API terminals, in the same
                        ' format as the other handlers.
                        If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & String.Format(Strings(1125), PrevCashier.CashierLogin))
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, )
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & ex.Message & NewLineConst & ex.StackTrace)
        End Try
    End Sub

#End Region

End Module
End Namespace
