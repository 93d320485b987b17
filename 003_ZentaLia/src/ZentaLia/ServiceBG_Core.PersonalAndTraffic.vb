' Handlers for cashier-terminal commands that edit per-client billing data: traffic counters, last
' fee dates, the creation date, last service fee dates, personal credit, personal payment, the
' personal fee day and per-service personal payment. Each handler checks a minimum array length,
' requires a ParentCashier holding a specific permission, and looks up clients by short GUID
' through FindIndexCore.FindUSRindexFromShortGUID before calling a billing helper or writing
' Billing fields directly. Several handlers take two wire layouts: non-API terminals send one set
' of values followed by a batch of client GUIDs, while API_Engine terminals address a single
' client. Replies are "WAITER" or "WAITER_BAD" strings joined by ChrW(1), with MyCommand(1) echoed
' as the request id. Exceptions are logged, and only API_Engine terminals receive the error text.
Namespace ZentaLia
Partial Module ServiceBG_Core

#Region "Waiter"
    ''' <summary>
    ''' Non-API layout: MyCommand(1..6) hold six decimal values passed to SetUserTraffic, and every
    ''' element from index 7 on is a client short GUID. API layout: (1) request id, (2) client GUID,
    ''' (3) account number, (4) counter selector, (5) new value. Non-API callers get no reply.
    ''' </summary>
    Friend Sub Waiter_USERS_SET_TRAFFIC(ConnectedTerminal As ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand() As String)
        Try
            ' Both layouts need at least seven elements, so an API request must carry at least one
            ' element after index 5 even though that branch reads nothing beyond index 5.
            If MyCommand.Length > 6 Then
                Dim ParentCashier As CashierInfo = ConnectedTerminal.ParentCashier
                ' With no parent cashier the handler returns silently, and even API terminals get
                ' no reply.
                If Not IsNothing(ParentCashier) Then
                    If ParentCashier.CheckPermission(CashierPermission.ChangeBallance) Then
                        If ConnectedTerminal.ConnectionType <> ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            For i = 1 To 6
                                ' The six value fields are normalised in place so that the CType
                                ' conversions to Decimal below parse them. Because the array
                                ' itself is changed, later reads see the normalised text.
                                MyCommand(i) = MyCommand(i).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                            Next

                            ' Unknown GUIDs are skipped. A non-numeric GUID throws inside CType,
                            ' which ends the loop, and clients already handled keep their new
                            ' traffic values.
                            For i = 7 To MyCommand.Length - 1
                                Dim _UserShortGUID As Long = CType(MyCommand(i), Long)
                                Dim _User As User = FindIndexCore.FindUSRindexFromShortGUID(_UserShortGUID)
                                If Not IsNothing(_User) Then
                                    ' The six decimals are passed in field order, and the change
                                    ' is recorded with the Cashier initiator and this cashier's
                                    ' GUID.
                                    SetUserTraffic(_User, CType(MyCommand(1), Decimal), CType(MyCommand(2), Decimal), CType(MyCommand(3), Decimal), CType(MyCommand(4), Decimal), CType(MyCommand(5), Decimal), CType(MyCommand(6), Decimal), InitiatorType.Cashier, ParentCashier.GUID, ConnectedTerminal)
                                End If
                            Next
                        Else

                            ' API branch: only one client and one account counter are changed per
                            ' request.
                            Dim Index As Integer
                            Dim _UserShortGUID As Long = CType(MyCommand(2), Long)
                            Dim _User As User = FindIndexCore.FindUSRindexFromShortGUID(_UserShortGUID)
                            If Not IsNothing(_User) Then
                                'MyCommand(1), WID
                                'MyCommand(2), Short GUID User
                                'MyCommand(3), AccountIndex
                                'MyCommand(4), Traffic type
                                'MyCommand(5), Traffic
                                MyCommand(5) = MyCommand(5).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                ' Turns the account number in MyCommand(3) into a position in the
                                ' client's IP_MAC collection. The code below treats -1 as "not
                                ' found".
                                Index = FindIndexCore.FindAccIndex2(_User, CType(MyCommand(3), Integer))
                                If Index > -1 Then
                                    ' Int truncates the selector text, so "2" writes
                                    ' CurMonthTraffic and "5" writes TrafficOut. A value outside
                                    ' 0..5 falls to Case Else.
                                    Select Case Int(MyCommand(4))
                                        Case 0
                                            ' Counters are written as Double through CDbl, unlike
                                            ' the Decimal values in the batch branch. MyCommand(5)
                                            ' was normalised just above.
                                            _User.Autorize.IP_MAC(Index).CurDayTraffic = CDbl(MyCommand(5))
                                        Case 1
                                            _User.Autorize.IP_MAC(Index).CurDayTrafficOut = CDbl(MyCommand(5))
                                        Case 2
                                            _User.Autorize.IP_MAC(Index).CurMonthTraffic = CDbl(MyCommand(5))
                                        Case 3
                                            _User.Autorize.IP_MAC(Index).CurMonthTrafficOut = CDbl(MyCommand(5))
                                        Case 4
                                            _User.Autorize.IP_MAC(Index).Traffic = CDbl(MyCommand(5))
                                        Case 5
                                            _User.Autorize.IP_MAC(Index).TrafficOut = CDbl(MyCommand(5))
                                        Case Else
                                            'WaiterREQUESTAccepted/Res
                                            WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & "Unknown parameter!", False)
                                            ' Leaving here skips the success reply that follows
                                            ' the Select.
                                            Exit Sub
                                    End Select

                                    'WaiterREQUESTAccepted/Res
                                    WBG.Send(ConnectedTerminal, "WAITER" & ChrW(1) & MyCommand(1) & ChrW(1) & True, False)
                                Else
                                    ' When the account number is not found, the refusal is queued
                                    ' on the terminal's CMD_Stack as a Waiter action instead of
                                    ' being sent at once through WBG.
                                    Dim _Output As New ConnectedTerminalInfo.ActionCommand("WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & "Unknown parameter!", ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Waiter, -1)
                                    If Not IsNothing(_Output) Then
                                        ConnectedTerminal.CMD_Stack.Add(_Output)
                                    End If
                                End If
                            Else
                                'WaiterREQUESTAccepted/Res
                                WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & "Client not found!", False)
                            End If
                        End If
                    Else
                        ' Only API_Engine terminals are told about a missing permission. The
                        ' message is built from a localised template filled with the cashier's
                        ' login.
                        If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & String.Format(Strings(StringsID.Cashier_0_dont_have_permission_for_change_client_ballance), ParentCashier.CashierLogin), False)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' Any parse or lookup failure ends up here. Changes already applied before the
            ' exception are kept.
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & ex.Message & NewLineConst & ex.StackTrace, False)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Non-API layout: (1) request id, (2) binary-encoded start time, (3) flag for resetting the
    ''' current month's fee time, then client GUIDs from index 4. API layout: (2) client GUID, (3)
    ''' binary date. The API branch always passes False for the reset flag and uses the CashierAPI
    ''' initiator.
    ''' </summary>
    Friend Sub Waiter_SET_LAST_FEE_DATE(ConnectedTerminal As ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand() As String)
        Try
            If MyCommand.Length > 2 Then
                Dim ParentCashier As CashierInfo = ConnectedTerminal.ParentCashier
                If Not IsNothing(ParentCashier) Then
                    If ParentCashier.CheckPermission(CashierPermission.ChangeBallance) Then
                        If ConnectedTerminal.ConnectionType <> ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            ' Dates travel as Long values and are decoded by DateFromBinary.
                            Dim CustomStartTime As Date = DateFromBinary(CLng(MyCommand(2)))
                            Dim ResetFeeTimeCurMonth As Boolean = CBool(MyCommand(3))
                            For i = 4 To MyCommand.Length - 1
                                Dim _UserShortGUID As Long = CType(MyCommand(i), Long)
                                Dim _User As User = FindIndexCore.FindUSRindexFromShortGUID(_UserShortGUID)
                                If Not IsNothing(_User) Then
                                    SetLastFeeDate(_User, CustomStartTime, ResetFeeTimeCurMonth, InitiatorType.Cashier, ParentCashier.GUID, False, Nothing)
                                    ' Reset right after SetLastFeeDate for each client that was
                                    ' found, in both branches.
                                    _User.Billing.LastProcessSubscriptionFee = Nothing
                                End If
                            Next

                            'WaiterREQUESTAccepted/Res
                            WBG.Send(ConnectedTerminal, "WAITER" & ChrW(1) & MyCommand(1) & ChrW(1) & True, False)
                        Else
                            Dim _Date As Date = DateFromBinary(CLng(MyCommand(3)))
                            Dim _UserShortGUID As Long = CType(MyCommand(2), Long)
                            Dim _User As User = FindIndexCore.FindUSRindexFromShortGUID(_UserShortGUID)
                            If Not IsNothing(_User) Then
                                SetLastFeeDate(_User, _Date, False, InitiatorType.CashierAPI, ParentCashier.GUID, False, Nothing)
                                _User.Billing.LastProcessSubscriptionFee = Nothing
                                'WaiterREQUESTAccepted/Res
                                WBG.Send(ConnectedTerminal, "WAITER" & ChrW(1) & MyCommand(1) & ChrW(1) & True, False)
                            Else
                                'WaiterREQUESTAccepted/Res
                                WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & "Client not found!", False)
                            End If
                        End If

                        ' Cleared once per command after either branch has run, even when the API
                        ' client was not found. It is not cleared when the permission check fails.
                        BG_Fee.PrevProcessFee = Nothing
                    Else
                        If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & String.Format(Strings(StringsID.Cashier_0_dont_have_permission_for_change_client_ballance), ParentCashier.CashierLogin), False)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & ex.Message & NewLineConst & ex.StackTrace, False)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Requires the Administration permission and acts only for non-API terminals. Layout: (1)
    ''' binary creation date, then client GUIDs from index 2. No reply is sent on success, and an
    ''' API terminal with the permission gets no reply at all.
    ''' </summary>
    Friend Sub Waiter_SET_CREATION_DATE(ConnectedTerminal As ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand() As String)
        Try
            If MyCommand.Length > 2 Then
                Dim ParentCashier As CashierInfo = ConnectedTerminal.ParentCashier
                If Not IsNothing(ParentCashier) Then
                    If ParentCashier.CheckPermission(CashierPermission.Administration) Then
                        If ConnectedTerminal.ConnectionType <> ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            Dim CreationDate As Date = DateFromBinary(CLng(MyCommand(1)))
                            For i = 2 To MyCommand.Length - 1
                                Dim _UserShortGUID As Long = CType(MyCommand(i), Long)
                                Dim _User As User = FindIndexCore.FindUSRindexFromShortGUID(_UserShortGUID)
                                If Not IsNothing(_User) Then
                                    _User.Billing.CreationDate = CreationDate
                                    ' Only tariffs billed FromCreationDate or Everymonth have
                                    ' their fee dates moved to match the new creation day.
                                    If _User.Billing.Tarif.DayOrMonthCost = TarifInfo.TariffPaymentType.FromCreationDate Or _User.Billing.Tarif.DayOrMonthCost = TarifInfo.TariffPaymentType.Everymonth Then
                                        ' First moves back to the 1st of the fee month, then adds
                                        ' CreationDate.Day - 1 days. With FeeDate 10 March and a
                                        ' creation day of 31: 1 March + 30 days = 31 March. With
                                        ' FeeDate in a non-leap February and a creation day of 31:
                                        ' 1 Feb + 30 days = 3 March, so the date rolls into the
                                        ' next month.
                                        _User.Billing.FeeDate = _User.Billing.FeeDate.AddDays(-_User.Billing.FeeDate.Day + 1).AddDays(CreationDate.Day - 1)
                                        _User.Billing.FeeTime = _User.Billing.FeeTime.AddDays(-_User.Billing.FeeTime.Day + 1).AddDays(CreationDate.Day - 1)
                                        ' For each call, fresh lists are filled from the billing
                                        ' day collections and handed to the fee check.
                                        Dim NegativeDays As New List(Of Date)
                                        Dim PositiveDays As New List(Of Date)
                                        NegativeDays.AddRange(_User.Billing.DaysInLastMonthWithNegativeBallance2)
                                        PositiveDays.AddRange(_User.Billing.DaysInLastMonthWithPositiveBallance2)
                                        ' Re-evaluates the tariff fee after FeeDate and FeeTime
                                        ' have moved, so this call must stay after the two
                                        ' assignments above.
                                        BG_Fee.CheckTariffFeeExist(_User, NegativeDays, PositiveDays, False, False, Nothing, Nothing, False, False)
                                    End If

                                    ' The loop walks from the last index down, with the bound
                                    ' fixed at the start. An entry removed at or after p while the
                                    ' loop runs therefore does not shift the entries still to be
                                    ' visited. Services without a DstService are skipped.
                                    For p = _User.Billing.CurServices.Count - 1 To 0 Step -1
                                        Dim _CurService As CurServiceInfo = _User.Billing.CurServices(p)

                                        Dim CurServiceHandler As CustomServiceInfo = _CurService.DstService
                                        If Not IsNothing(CurServiceHandler) Then
                                            Dim NegativeDays As New List(Of Date)
                                            Dim PositiveDays As New List(Of Date)
                                            NegativeDays.AddRange(_User.Billing.DaysInLastMonthWithNegativeBallance2)
                                            PositiveDays.AddRange(_User.Billing.DaysInLastMonthWithPositiveBallance2)
                                            BG_Fee.CheckServiceFeeExist(_User, CurServiceHandler, NegativeDays, PositiveDays, False, False, Nothing, Nothing)
                                        End If
                                    Next
                                End If
                            Next
                        End If
                    Else
                        If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & String.Format(Strings(StringsID.Cashier_0_dont_have_permission_for_change_client_ballance), ParentCashier.CashierLogin), False)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & ex.Message & NewLineConst & ex.StackTrace, False)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Non-API layout: (1) binary start time, then pairs from index 2 made of (service id, client
    ''' GUID). API layout: (1) request id, (2) client GUID, (3) binary date, (4) service id. The API
    ''' branch uses the CashierAPI initiator.
    ''' </summary>
    Friend Sub Waiter_SET_LAST_SERVICE_FEE_DATE(ConnectedTerminal As ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand() As String)
        Try
            If MyCommand.Length > 3 Then
                Dim ParentCashier As CashierInfo = ConnectedTerminal.ParentCashier
                If Not IsNothing(ParentCashier) Then
                    If ParentCashier.CheckPermission(CashierPermission.ChangeBallance) Then
                        If ConnectedTerminal.ConnectionType <> ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            Dim CustomStartTime As Date = DateFromBinary(CLng(MyCommand(1)))
                            ' Pairs are read two at a time. With six elements, i = 2 reads service
                            ' 2 and client 3, then i = 4 reads service 4 and client 5.
                            For i = 2 To MyCommand.Length - 1 Step 2
                                Dim _UserShortGUID As Long = CType(MyCommand(i + 1), Long)
                                Dim _User As User = FindIndexCore.FindUSRindexFromShortGUID(_UserShortGUID)
                                If Not IsNothing(_User) Then
                                    Dim NegativeDays As New List(Of Date)
                                    Dim PositiveDays As New List(Of Date)
                                    NegativeDays.AddRange(_User.Billing.DaysInLastMonthWithNegativeBallance2)
                                    PositiveDays.AddRange(_User.Billing.DaysInLastMonthWithPositiveBallance2)
                                    ' The service id from the pair's first element is passed as a
                                    ' Long, together with fresh copies of the client's negative
                                    ' and positive day lists.
                                    SetLastServiceFeeDate(_User, CType(MyCommand(i), Long), CustomStartTime, InitiatorType.Cashier, ParentCashier.GUID, NegativeDays, PositiveDays, ConnectedTerminal)
                                End If
                            Next
                        Else
                            Dim _Date As Date = DateFromBinary(CLng(MyCommand(3)))
                            Dim _UserShortGUID As Long = CType(MyCommand(2), Long)
                            Dim _User As User = FindIndexCore.FindUSRindexFromShortGUID(_UserShortGUID)
                            If Not IsNothing(_User) Then
                                Dim NegativeDays As New List(Of Date)
                                Dim PositiveDays As New List(Of Date)
                                NegativeDays.AddRange(_User.Billing.DaysInLastMonthWithNegativeBallance2)
                                PositiveDays.AddRange(_User.Billing.DaysInLastMonthWithPositiveBallance2)
                                SetLastServiceFeeDate(_User, CType(MyCommand(4), Long), _Date, InitiatorType.CashierAPI, ParentCashier.GUID, NegativeDays, PositiveDays, ConnectedTerminal)

                                'WaiterREQUESTAccepted/Res
                                WBG.Send(ConnectedTerminal, "WAITER" & ChrW(1) & MyCommand(1) & ChrW(1) & True, False)
                            Else
                                'WaiterREQUESTAccepted/Res
                                WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & "Client not found!", False)
                            End If
                        End If

                        ' Cleared once after either branch, so the next fee pass does not rely on
                        ' the previous PrevProcessFee value.
                        BG_Fee.PrevProcessFee = Nothing
                    Else
                        If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & String.Format(Strings(StringsID.Cashier_0_dont_have_permission_for_change_client_ballance), ParentCashier.CashierLogin), False)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & ex.Message & NewLineConst & ex.StackTrace, False)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Requires PromisePayment. Layout: (1) integer value, (2) single value, (3) flag, (4) binary
    ''' payment limit, (5) flag, then client GUIDs from index 6. No reply is sent for success or for
    ''' a missing permission, whatever the terminal type.
    ''' </summary>
    Friend Sub Waiter_SET_PERSONAL_CREDIT(ConnectedTerminal As ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand() As String)
        Try
            If MyCommand.Length > 1 Then
                Dim ParentCashier As CashierInfo = ConnectedTerminal.ParentCashier
                If Not IsNothing(ParentCashier) Then
                    If ParentCashier.CheckPermission(CashierPermission.PromisePayment) Then
                        Dim _PaymentLimit As Date = DateFromBinary(CType(MyCommand(4), Long))
                        If CBool(MyCommand(3)) Then
                            ' When flag (3) is set and the payment limit is already past, field
                            ' (1) is forced to "0" before the loop, so every client in the batch
                            ' gets 0. For example, a limit of yesterday gives positive seconds.
                            If (Now - _PaymentLimit).TotalSeconds > 0 Then MyCommand(1) = CStr(0)
                        End If
                        For i = 6 To MyCommand.Length - 1
                            Dim _UserShortGUID As Long = CType(MyCommand(i), Long)
                            Dim _User As User = FindIndexCore.FindUSRindexFromShortGUID(_UserShortGUID)
                            If Not IsNothing(_User) Then
                                SetPersonalCredit(_User, CInt(MyCommand(1)), CSng(MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator)), CBool(MyCommand(3)), _PaymentLimit, InitiatorType.Cashier, ParentCashier.GUID, CBool(MyCommand(5)))
                                ' Cleared after each manual change for the client.
                                _User.Billing.PersonalFeeAutomaticChanged = False
                            End If
                        Next
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & ex.Message & NewLineConst & ex.StackTrace, False)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Requires PersonalPayments. Fields (1..6) are shared by the whole batch, and client GUIDs
    ''' start at index 7. The date in field (4) is decoded again for each client, and nothing is
    ''' sent on success.
    ''' </summary>
    Friend Sub Waiter_SET_PERSONAL_PLAT(ConnectedTerminal As ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand() As String)
        Try
            If MyCommand.Length > 1 Then
                Dim ParentCashier As CashierInfo = ConnectedTerminal.ParentCashier
                If Not IsNothing(ParentCashier) Then
                    If ParentCashier.CheckPermission(CashierPermission.PersonalPayments) Then
                        For i = 7 To MyCommand.Length - 1
                            Dim _UserShortGUID As Long = CType(MyCommand(i), Long)
                            Dim _User As User = FindIndexCore.FindUSRindexFromShortGUID(_UserShortGUID)
                            If Not IsNothing(_User) Then
                                ' Field (2) is normalised and then converted with CSng, so the
                                ' amount is held as Single.
                                SetPersonalPlat(_User, CInt(MyCommand(1)), CSng(MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator)), CBool(MyCommand(3)), DateFromBinary(CType(MyCommand(4), Long)), CBool(MyCommand(5)), InitiatorType.Cashier, ParentCashier.GUID, CBool(MyCommand(6)))
                            End If
                        Next
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & ex.Message & NewLineConst & ex.StackTrace, False)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Requires PersonalPayments. Layout: (1) new fee day, then client GUIDs from index 2. No reply
    ''' is sent.
    ''' </summary>
    Friend Sub Waiter_SET_PERSONAL_FEE_DAY(ConnectedTerminal As ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand() As String)
        Try
            If MyCommand.Length > 1 Then
                Dim ParentCashier As CashierInfo = ConnectedTerminal.ParentCashier
                If Not IsNothing(ParentCashier) Then
                    If ParentCashier.CheckPermission(CashierPermission.PersonalPayments) Then
                        Dim NewDayOfFee As Integer = CInt(MyCommand(1))
                        ' Accepts -1 or 1..31. For example, 0 and 32 are both rejected, and the
                        ' whole command is then ignored without a reply.
                        If (NewDayOfFee >= -1) And (NewDayOfFee <= 31) And (NewDayOfFee <> 0) Then
                            For i = 2 To MyCommand.Length - 1
                                Dim _UserShortGUID As Long = CType(MyCommand(i), Long)
                                Dim _User As User = FindIndexCore.FindUSRindexFromShortGUID(_UserShortGUID)
                                If Not IsNothing(_User) Then
                                    _User.Billing.PersonalFeeDayOfMonth = NewDayOfFee
                                    ' The change is stamped with the local current time.
                                    _User.Billing.PersonalFeeDayOfMonthChangeDate = Now

                                    Dim NegativeDays As New List(Of Date)
                                    Dim PositiveDays As New List(Of Date)
                                    NegativeDays.AddRange(_User.Billing.DaysInLastMonthWithNegativeBallance2)
                                    PositiveDays.AddRange(_User.Billing.DaysInLastMonthWithPositiveBallance2)

                                    ' The unblock check runs only for clients blocked with
                                    ' NoMoneyToFee on a PreFee tariff. It runs before the tariff
                                    ' fee check, and both calls receive the same two list
                                    ' instances.
                                    If _User.Billing.BlockReason = BlockReasonInfo.NoMoneyToFee And _User.Billing.Tarif.PayTime = PayTimeInfo.PreFee Then
                                        CheckUnblock(_User, NegativeDays, PositiveDays)
                                    End If

                                    ' Recomputes the tariff fee against the new fee day.
                                    BG_Fee.CheckTariffFeeExist(_User, NegativeDays, PositiveDays, False, False, Nothing, Nothing, False, False)

                                    ' Pushes the updated client out only after the fee recheck,
                                    ' then flags recommendations to be rebuilt.
                                    UpdateUserInREMOTE(_User)

                                    _User.Billing.NeedToUpdateRecomendations = True
                                End If
                            Next
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & ex.Message & NewLineConst & ex.StackTrace, False)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Requires EditClient. Layout: (1) integer, (2) single, (3) flag, (4) binary block time, (5)
    ''' hide-when-positive flag, then pairs from index 6 made of (client GUID, service GUID). This
    ''' is the reverse of the pair order in Waiter_SET_LAST_SERVICE_FEE_DATE. No reply is sent.
    ''' </summary>
    Friend Sub Waiter_SET_SERVICE_PERSONAL_PLAT(ConnectedTerminal As ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand() As String)
        Try
            If MyCommand.Length > 1 Then
                Dim ParentCashier As CashierInfo = ConnectedTerminal.ParentCashier
                If Not IsNothing(ParentCashier) Then
                    If ParentCashier.CheckPermission(CashierPermission.EditClient) Then
                        Dim CustomBlockTime As Date = DateFromBinary(CLng(MyCommand(4)))
                        Dim dHideClientWhenBalanceIsPOSITIVE As Boolean = CBool(MyCommand(5))
                        For i = 6 To MyCommand.Length - 1 Step 2
                            Dim _UserShortGUID As Long = CType(MyCommand(i), Long)
                            Dim _User As User = FindIndexCore.FindUSRindexFromShortGUID(_UserShortGUID)
                            If Not IsNothing(_User) Then
                                ' The service is looked up by its GUID among this client's
                                ' services. A client or service that is not found skips that pair
                                ' silently.
                                Dim _CurService As CurServiceInfo = FindIndexCore.FindServiceHandlerFromGUID(_User, CType(MyCommand(i + 1), Long))
                                If Not IsNothing(_CurService) Then
                                    ' Every pair receives the same shared values from fields
                                    ' (1..5), with field (2) normalised before CSng.
                                    SetServicePersonalPlat(_User, _CurService, CInt(MyCommand(1)), CSng(MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator)), CBool(MyCommand(3)), CustomBlockTime, InitiatorType.Cashier, ParentCashier.GUID, dHideClientWhenBalanceIsPOSITIVE)
                                End If
                            End If
                        Next
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & ex.Message & NewLineConst & ex.StackTrace, False)
            End If
        End Try
    End Sub
#End Region

End Module
End Namespace
