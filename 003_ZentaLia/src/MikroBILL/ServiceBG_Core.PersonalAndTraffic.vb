' Handles cashier commands from connected terminals that change a client's traffic counters,
' creation date, last service fee date, personal credit, personal payment, personal fee day and
' per-service personal payment. Each handler checks the field count, takes the terminal's parent
' cashier, checks one permission, then resolves clients by the short GUIDs in the command fields
' and calls a billing routine for each client found. Terminals of type API_Engine use their own
' field layout in some handlers and get replies through WBG.Send, with field 1 echoed as the
' request token. The other terminals get no reply from these methods. Failures are written to the
' log, and for API_Engine terminals they are also returned with the message and stack trace.
Namespace ZentaLia
Partial Module ServiceBG_Core
    ''' <summary>
    ''' Expects decimal values in fields 1 to 6, one client short GUID in field 7, and in field 8 a
    ''' Long passed as the second argument to SetUserTraffic2. There is no API_Engine branch, so
    ''' such a terminal with the permission gets neither an action nor a reply.
    ''' </summary>
    Friend Sub Waiter_USERS_SET_TRAFFIC2(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal WBG As Waiter_BG, ByVal MyCommand() As String)
        Try
            If MyCommand.Length > 7 Then
                Dim ParentCashier As Settings.CashierInfo = ConnectedTerminal.ParentCashier
                If Not IsNothing(ParentCashier) Then
                    If ParentCashier.CheckPermission(CashierPermission.ChangeBallance) Then
                        If ConnectedTerminal.ConnectionType <> Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            ' Fields 1 to 6 are rewritten in place so that CDec parses them with
                            ' the separator the code expects. The later CDec calls depend on this
                            ' step having run first.
                            For i = 1 To 6
                                MyCommand(i) = MyCommand(i).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                            Next
                            ' Returns Nothing when no client matches the short GUID, and the
                            ' command is then dropped silently.
                            Dim MyUSR As User = FindIndexCore.FindUSRindexFromShortGUID(CLng(MyCommand(7)), 0, Nothing, -1)
                            If Not IsNothing(MyUSR) Then
                                SetUserTraffic2(MyUSR, CLng(MyCommand(8)), CDec(MyCommand(1)), CDec(MyCommand(2)), CDec(MyCommand(3)), CDec(MyCommand(4)), CDec(MyCommand(5)), CDec(MyCommand(6)), InitiatorType.Cashier, ParentCashier.GUID, ConnectedTerminal)
                            End If
                        End If
                    Else
                        ' A cashier without the permission is told so only over API_Engine, using
                        ' Strings(1125) formatted with the cashier login.
                        If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & String.Format(Strings(1125), ParentCashier.CashierLogin), False, Nothing, Nothing)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' The exception is logged first, so it is recorded even for terminals that get no
            ' reply.
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & ex.Message & NewLineConst & ex.StackTrace, False, Nothing, Nothing)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Takes two field layouts. A non-API terminal sends decimal values in fields 1 to 6 and one or
    ''' more client short GUIDs from field 7 on. An API_Engine terminal sends the request token,
    ''' then the client GUID, an account identifier, a counter selector and one value.
    ''' </summary>
    Friend Sub Waiter_USERS_SET_TRAFFIC(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal WBG As Waiter_BG, ByVal MyCommand() As String)
        Try
            If MyCommand.Length > 6 Then
                Dim ParentCashier As Settings.CashierInfo = ConnectedTerminal.ParentCashier
                If Not IsNothing(ParentCashier) Then
                    If ParentCashier.CheckPermission(CashierPermission.ChangeBallance) Then
                        If ConnectedTerminal.ConnectionType <> Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            For i = 1 To 6
                                MyCommand(i) = MyCommand(i).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                            Next
                            ' Each field from 7 to the end is a separate client, and every client
                            ' gets the same six values. For example, a length of 9 updates the
                            ' clients in fields 7 and 8, and an unknown GUID is skipped without
                            ' stopping the loop.
                            For i = 7 To MyCommand.Length - 1
                                Dim MyUSR As User = FindIndexCore.FindUSRindexFromShortGUID(CLng(MyCommand(i)), 0, Nothing, -1)
                                If Not IsNothing(MyUSR) Then
                                    SetUserTraffic(MyUSR, CDec(MyCommand(1)), CDec(MyCommand(2)), CDec(MyCommand(3)), CDec(MyCommand(4)), CDec(MyCommand(5)), CDec(MyCommand(6)), InitiatorType.Cashier, ParentCashier.GUID, ConnectedTerminal)
                                End If
                            Next
                        Else
                            ' API layout: field 2 is the client short GUID. When the client is
                            ' found, the reply is sent directly.
                            Dim MyUSR As User = FindIndexCore.FindUSRindexFromShortGUID(CLng(MyCommand(2)), 0, Nothing, -1)
                            If Not IsNothing(MyUSR) Then
                                ' Only field 5 holds a decimal in this layout, so it is the only
                                ' field normalized.
                                MyCommand(5) = MyCommand(5).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                ' Field 3 identifies one entry of MyUSR.Autorize.IP_MAC, and an
                                ' index of -1 means no such entry.
                                Dim Index As Integer = FindIndexCore.FindAccIndex2(MyUSR, CInt(MyCommand(3)))
                                If Index > -1 Then
                                    ' Field 4 selects the counter and field 5 holds the new value.
                                    ' For example, field 4 = "3" with field 5 = "1024" sets
                                    ' CurMonthTrafficOut of that entry to 1024. Values go in
                                    ' through CDbl here, while the non-API path uses CDec.
                                    Select Case Int(MyCommand(4))
                                        Case 0
                                            MyUSR.Autorize.IP_MAC(Index).CurDayTraffic = CDbl(MyCommand(5))
                                        Case 1
                                            MyUSR.Autorize.IP_MAC(Index).CurDayTrafficOut = CDbl(MyCommand(5))
                                        Case 2
                                            MyUSR.Autorize.IP_MAC(Index).CurMonthTraffic = CDbl(MyCommand(5))
                                        Case 3
                                            MyUSR.Autorize.IP_MAC(Index).CurMonthTrafficOut = CDbl(MyCommand(5))
                                        Case 4
                                            MyUSR.Autorize.IP_MAC(Index).Traffic = CDbl(MyCommand(5))
                                        Case 5
                                            MyUSR.Autorize.IP_MAC(Index).TrafficOut = CDbl(MyCommand(5))
                                        Case Else
                                            ' Exit Sub is needed here, so that an unknown selector
                                            ' does not also fall through to the success reply
                                            ' below.
                                            WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & "Unknown parameter!", False, Nothing, Nothing)
                                            Exit Sub
                                    End Select
                                    ' Success reply: the token from field 1 followed by
                                    ' CStr(True).
                                    WBG.Send(ConnectedTerminal, "WAITER" & Chr(1) & MyCommand(1) & Chr(1) & CStr(True), False, Nothing, Nothing)
                                Else
                                    ' When the entry is not found, the failure is added to the
                                    ' terminal's CMD_Stack as a Waiter action rather than sent
                                    ' through WBG.Send.
                                    Dim Action As New Settings.ConnectedTerminalInfo.ActionCommand("WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & "Unknown parameter!", Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Waiter, -1, False)
                                    If Not IsNothing(Action) Then
                                        ConnectedTerminal.CMD_Stack.Add(Action)
                                    End If
                                End If
                            Else
                                ' Sent when field 2 matches no client.
                                WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & "Client not found!", False, Nothing, Nothing)
                            End If
                        End If
                    Else
                        If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & String.Format(Strings(1125), ParentCashier.CashierLogin), False, Nothing, Nothing)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & ex.Message & NewLineConst & ex.StackTrace, False, Nothing, Nothing)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Needs the Administration permission. Field 1 is a binary date, and fields 2 to the end are
    ''' client short GUIDs. There is no API_Engine branch.
    ''' </summary>
    Friend Sub Waiter_SET_CREATION_DATE(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal WBG As Waiter_BG, ByVal MyCommand() As String)
        Try
            If MyCommand.Length > 2 Then
                Dim ParentCashier As Settings.CashierInfo = ConnectedTerminal.ParentCashier
                If Not IsNothing(ParentCashier) Then
                    If ParentCashier.CheckPermission(CashierPermission.Administration) Then
                        If ConnectedTerminal.ConnectionType <> Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            Dim NewDateC As Date = DateFromBinary(CLng(MyCommand(1)))
                            For i = 2 To MyCommand.Length - 1
                                Dim MyUSR As User = FindIndexCore.FindUSRindexFromShortGUID(CLng(MyCommand(i)), 0, Nothing, -1)
                                If Not IsNothing(MyUSR) Then
                                    ' CreationDate is set for every client found. The fee date is
                                    ' moved only for the two tariff payment types checked below,
                                    ' but services are rechecked for all tariffs.
                                    MyUSR.Billing.CreationDate = NewDateC
                                    If MyUSR.Billing.Tarif.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.FromCreationDate Or MyUSR.Billing.Tarif.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.Everymonth Then
                                        Dim CalculatedFeeDate As Date = MyUSR.Billing.FeeDate
                                        ' Moves FeeDate back to the 1st of its own month and keeps
                                        ' its time of day. For example, 17 March at 10:00 becomes
                                        ' 1 March at 10:00.
                                        CalculatedFeeDate = CalculatedFeeDate.AddDays(-MyUSR.Billing.FeeDate.Day + 1)
                                        ' Adds the new creation day minus one. A creation date on
                                        ' the 10th turns 1 March into 10 March. A day past the
                                        ' month's end rolls over: 1 April plus 30 days gives 1
                                        ' May.
                                        Dim NextFeeDateWithShift As Date = CalculatedFeeDate.AddDays(NewDateC.Day - 1)
                                        ' Called before FeeDate is overwritten, with the new date
                                        ' and the cashier GUID.
                                        JsonConversionExtensions.WriteToDBresetFeeAction(MyUSR, NextFeeDateWithShift, ParentCashier.GUID)
                                        MyUSR.Billing.FeeDate = NextFeeDateWithShift
                                        ' FeeTime gets the same value, so it carries the time of
                                        ' day of the old FeeDate.
                                        MyUSR.Billing.FeeTime = NextFeeDateWithShift
                                        ' New lists are filled from the Billing day collections,
                                        ' and it is these new lists that go to the fee check.
                                        Dim Lst1 As New List(Of Date)
                                        Dim Lst2 As New List(Of Date)
                                        Lst1.AddRange(MyUSR.Billing.DaysInLastMonthWithNegativeBallance2)
                                        Lst2.AddRange(MyUSR.Billing.DaysInLastMonthWithPositiveBallance2)
                                        ' With FeeDate now moved, the tariff fee is checked again.
                                        BG_Fee.CheckTariffFeeExist(MyUSR, Lst1, Lst2, False, False, Date.MinValue, Nothing, False, False, Nothing, False, False)
                                    End If
                                    ' Walks CurServices from the last item to the first. Each
                                    ' service that has a DstService gets its own fresh copies of
                                    ' the day lists before its fee is checked.
                                    For serv = MyUSR.Billing.CurServices.Count - 1 To 0 Step -1
                                        Dim ServiceItem As CurServiceInfo = MyUSR.Billing.CurServices.Item(serv)
                                        Dim Service As Settings.CustomServiceInfo = ServiceItem.DstService
                                        If Not IsNothing(Service) Then
                                            Dim Lst1 As New List(Of Date)
                                            Dim Lst2 As New List(Of Date)
                                            Lst1.AddRange(MyUSR.Billing.DaysInLastMonthWithNegativeBallance2)
                                            Lst2.AddRange(MyUSR.Billing.DaysInLastMonthWithPositiveBallance2)
                                            BG_Fee.CheckServiceFeeExist(MyUSR, Service, Lst1, Lst2, False, False, Date.MinValue, Nothing)
                                        End If
                                    Next
                                End If
                            Next
                        End If
                    Else
                        ' The permission-denied reply is sent only to API_Engine terminals.
                        If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & String.Format(Strings(1125), ParentCashier.CashierLogin), False, Nothing, Nothing)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & ex.Message & NewLineConst & ex.StackTrace, False, Nothing, Nothing)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' A non-API terminal sends a binary date in field 1, then pairs starting at field 2: a service
    ''' identifier in field i and a client GUID in field i + 1. For example, fields 2 to 5 give the
    ''' pairs (2,3) and (4,5).
    ''' </summary>
    Friend Sub Waiter_SET_LAST_SERVICE_FEE_DATE(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal WBG As Waiter_BG, ByVal MyCommand() As String)
        Try
            If MyCommand.Length > 3 Then
                Dim ParentCashier As Settings.CashierInfo = ConnectedTerminal.ParentCashier
                If Not IsNothing(ParentCashier) Then
                    If ParentCashier.CheckPermission(CashierPermission.ChangeBallance) Then
                        If ConnectedTerminal.ConnectionType <> Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            Dim NewDate As Date = DateFromBinary(CLng(MyCommand(1)))
                            For i = 2 To MyCommand.Length - 1 Step 2
                                ' The client is read from the second field of each pair.
                                Dim MyUser As User = FindIndexCore.FindUSRindexFromShortGUID(CLng(MyCommand(i + 1)), 0, Nothing, -1)
                                If Not IsNothing(MyUser) Then
                                    Dim Lst1 As New List(Of Date)
                                    Dim Lst2 As New List(Of Date)
                                    Lst1.AddRange(MyUser.Billing.DaysInLastMonthWithNegativeBallance2)
                                    Lst2.AddRange(MyUser.Billing.DaysInLastMonthWithPositiveBallance2)
                                    ' The service identifier, the date and the copied day lists
                                    ' are passed for this client, with Cashier as the initiator.
                                    SetLastServiceFeeDate(MyUser, CLng(MyCommand(i)), NewDate, InitiatorType.Cashier, ParentCashier.GUID, Lst1, Lst2, ConnectedTerminal)
                                End If
                            Next
                        Else
                            ' API layout: field 2 is the client, field 3 the date and field 4 the
                            ' service identifier.
                            Dim NewDateC As Date = DateFromBinary(CLng(MyCommand(3)))
                            Dim MyUser As User = FindIndexCore.FindUSRindexFromShortGUID(CLng(MyCommand(2)), 0, Nothing, -1)
                            If Not IsNothing(MyUser) Then
                                Dim Lst1 As New List(Of Date)
                                Dim Lst2 As New List(Of Date)
                                Lst1.AddRange(MyUser.Billing.DaysInLastMonthWithNegativeBallance2)
                                Lst2.AddRange(MyUser.Billing.DaysInLastMonthWithPositiveBallance2)
                                ' Recorded with InitiatorType.CashierAPI, while the loop above
                                ' uses Cashier.
                                SetLastServiceFeeDate(MyUser, CLng(MyCommand(4)), NewDateC, InitiatorType.CashierAPI, ParentCashier.GUID, Lst1, Lst2, ConnectedTerminal)
                                WBG.Send(ConnectedTerminal, "WAITER" & Chr(1) & MyCommand(1) & Chr(1) & CStr(True), False, Nothing, Nothing)
                            Else
                                WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & "Client not found!", False, Nothing, Nothing)
                            End If
                        End If
                        ' Cleared after either branch whenever the permission check passes,
                        ' including when no client was found.
                        BG_Fee.PrevProcessFee = Nothing
                    Else
                        If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & String.Format(Strings(1125), ParentCashier.CashierLogin), False, Nothing, Nothing)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & ex.Message & NewLineConst & ex.StackTrace, False, Nothing, Nothing)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Needs the PromisePayment permission. Fields 1 to 5 are an Integer, a Single, a Boolean, a
    ''' binary date and a Boolean, and fields 6 to the end are client GUIDs. Denial sends no reply,
    ''' and field 4 is read even though only a length above 1 is checked.
    ''' </summary>
    Friend Sub Waiter_SET_PERSONAL_CREDIT(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal WBG As Waiter_BG, ByVal MyCommand() As String)
        Try
            If MyCommand.Length > 1 Then
                Dim ParentCashier As Settings.CashierInfo = ConnectedTerminal.ParentCashier
                If Not IsNothing(ParentCashier) Then
                    If ParentCashier.CheckPermission(CashierPermission.PromisePayment) Then
                        Dim DT As Date = DateFromBinary(CLng(MyCommand(4)))
                        ' When the flag in field 3 is set and the date has already passed, the
                        ' Integer in field 1 is forced to 0 for every client. For example, a date
                        ' one hour ago gives TotalSeconds of 3600, which is above 0, so 0 is used.
                        If CBool(MyCommand(3)) Then
                            If (Now - DT).TotalSeconds > 0 Then
                                MyCommand(1) = CStr(0)
                            End If
                        End If
                        For i = 6 To MyCommand.Length - 1
                            Dim MyUser As User = FindIndexCore.FindUSRindexFromShortGUID(CLng(MyCommand(i)), 0, Nothing, -1)
                            If Not IsNothing(MyUser) Then
                                ' Field 2 is normalized for the decimal separator just before
                                ' CSng.
                                SetPersonalCredit(MyUser, CInt(MyCommand(1)), CSng(MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator)), CBool(MyCommand(3)), DT, InitiatorType.Cashier, ParentCashier.GUID, CBool(MyCommand(5)))
                                ' PersonalFeeAutomaticChanged is cleared after each call.
                                MyUser.Billing.PersonalFeeAutomaticChanged = False
                            End If
                        Next
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & ex.Message & NewLineConst & ex.StackTrace, False, Nothing, Nothing)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Needs the PersonalPayments permission. Fields 1 to 6 are an Integer, a Single, a Boolean, a
    ''' binary date and two Booleans, and fields 7 to the end are client GUIDs. Denial sends no
    ''' reply.
    ''' </summary>
    Friend Sub Waiter_SET_PERSONAL_PLAT(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal WBG As Waiter_BG, ByVal MyCommand() As String)
        Try
            If MyCommand.Length > 1 Then
                Dim ParentCashier As Settings.CashierInfo = ConnectedTerminal.ParentCashier
                If Not IsNothing(ParentCashier) Then
                    If ParentCashier.CheckPermission(CashierPermission.PersonalPayments) Then
                        For i = 7 To MyCommand.Length - 1
                            Dim MyUser As User = FindIndexCore.FindUSRindexFromShortGUID(CLng(MyCommand(i)), 0, Nothing, -1)
                            If Not IsNothing(MyUser) Then
                                ' The date in field 4 is converted again for each client.
                                SetPersonalPlat(MyUser, CInt(MyCommand(1)), CSng(MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator)), CBool(MyCommand(3)), DateFromBinary(CLng(MyCommand(4))), CBool(MyCommand(5)), InitiatorType.Cashier, ParentCashier.GUID, CBool(MyCommand(6)))
                            End If
                        Next
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & ex.Message & NewLineConst & ex.StackTrace, False, Nothing, Nothing)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Sets the personal fee day of the month on each client listed from field 2 on, using the
    ''' value in field 1.
    ''' </summary>
    Friend Sub Waiter_SET_PERSONAL_FEE_DAY(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal WBG As Waiter_BG, ByVal MyCommand() As String)
        Try
            If MyCommand.Length > 1 Then
                Dim ParentCashier As Settings.CashierInfo = ConnectedTerminal.ParentCashier
                If Not IsNothing(ParentCashier) Then
                    If ParentCashier.CheckPermission(CashierPermission.PersonalPayments) Then
                        Dim n As Integer = CInt(MyCommand(1))
                        ' Accepts -1 or 1 to 31. For example, "0" or "32" changes nothing and
                        ' sends no reply.
                        If (n >= -1) And (n <= 31) And (n <> 0) Then
                            For i = 2 To MyCommand.Length - 1
                                Dim MyUser As User = FindIndexCore.FindUSRindexFromShortGUID(CLng(MyCommand(i)), 0, Nothing, -1)
                                If Not IsNothing(MyUser) Then
                                    MyUser.Billing.PersonalFeeDayOfMonth = n
                                    ' The change time is stamped with Now for each client.
                                    MyUser.Billing.PersonalFeeDayOfMonthChangeDate = Now
                                    Dim Lst1 As New List(Of Date)
                                    Dim Lst2 As New List(Of Date)
                                    Lst1.AddRange(MyUser.Billing.DaysInLastMonthWithNegativeBallance2)
                                    Lst2.AddRange(MyUser.Billing.DaysInLastMonthWithPositiveBallance2)
                                    ' Both conditions use And, so both are always evaluated. The
                                    ' unblock check is added only for a client blocked for
                                    ' NoMoneyToFee on a PreFee tariff.
                                    If MyUser.Billing.BlockReason = BlockReasonInfo.NoMoneyToFee And MyUser.Billing.Tarif.PayTime = Settings.PayTimeInfo.PreFee Then
                                        AddCheckUnblock(MyUser)
                                    End If
                                    ' Tells other code to rebuild this client's recommendations.
                                    MyUser.Billing.NeedToUpdateRecomendations = True
                                End If
                            Next
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & ex.Message & NewLineConst & ex.StackTrace, False, Nothing, Nothing)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Needs the EditClient permission. Fields 1 to 5 are shared by all targets, and pairs from
    ''' field 6 on give a client GUID in field i and a service GUID in field i + 1. A pair is
    ''' skipped when either lookup fails.
    ''' </summary>
    Friend Sub Waiter_SET_SERVICE_PERSONAL_PLAT(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal WBG As Waiter_BG, ByVal MyCommand() As String)
        Try
            If MyCommand.Length > 1 Then
                Dim ParentCashier As Settings.CashierInfo = ConnectedTerminal.ParentCashier
                If Not IsNothing(ParentCashier) Then
                    If ParentCashier.CheckPermission(CashierPermission.EditClient) Then
                        ' The date and the auto flag are converted once, before the loop, and
                        ' reused for every pair.
                        Dim MyDate As Date = DateFromBinary(CLng(MyCommand(4)))
                        Dim MyAuto As Boolean = CBool(MyCommand(5))
                        For i = 6 To MyCommand.Length - 1 Step 2
                            Dim MyUser As User = FindIndexCore.FindUSRindexFromShortGUID(CLng(MyCommand(i)), 0, Nothing, -1)
                            If Not IsNothing(MyUser) Then
                                ' Finds the client's current service that matches the service GUID
                                ' in the second field of the pair.
                                Dim W As CurServiceInfo = FindIndexCore.FindServiceHandlerFromGUID(MyUser, CLng(MyCommand(i + 1)))
                                If Not IsNothing(W) Then
                                    ' Field 2 is normalized for the decimal separator before CSng,
                                    ' and Cashier is recorded as the initiator.
                                    SetServicePersonalPlat(MyUser, W, CInt(MyCommand(1)), CSng(MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator)), CBool(MyCommand(3)), MyDate, InitiatorType.Cashier, ParentCashier.GUID, MyAuto)
                                End If
                            End If
                        Next
                    End If
                End If
            End If
        Catch ex As Exception
            ' The exception is logged, and only an API_Engine terminal gets the failure back with
            ' the token from field 1.
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & ex.Message & NewLineConst & ex.StackTrace, False, Nothing, Nothing)
            End If
        End Try
    End Sub
End Module
End Namespace
