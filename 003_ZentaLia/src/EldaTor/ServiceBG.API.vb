' Handlers for commands that a connected terminal sends through ServiceBG; each receives the
' terminal, the ServiceBG instance, the split command fields and the acting cashier. Field 1
' usually carries a request identifier that is echoed back in a "WAITER" (success) or "WAITER_BAD"
' (failure) reply sent through SBG.Send. The handlers change the white-IP flag or caller ID of one
' account, run a command through SBG.ProcessPHPinternal and return its buffered output, clear the
' out-of-memory marker file and flag, and issue fiscal receipts for batches of payments. They
' share the module-level MyParams, ConfPath and OUT_OF_MEMORY_ERROR state, and every handler logs
' exceptions through ErrorToLog.
Imports System.IO
Imports EldaTor.Settings
Imports Newtonsoft

Namespace ZentaLia
Partial Module ServiceBG_Core

    ''' <summary>
    ''' Expects fields 2 to 5 as client short GUID, account GUID, parameter selector and new value;
    ''' only the ProcessTarifs permission allows the change.
    ''' </summary>
    Friend Sub Service_SET_IP_DATA(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, CIND As CashierInfo)
        Try
            ' Commands from other connection types, or with no request id, are dropped without a
            ' reply, and a Nothing cashier also gets no reply; an index past the end of the fields
            ' ends in the Catch below.
            If MyCommand.Length > 1 And ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                        Dim MyUser As User = FindIndexCore.FindUSRindexFromShortGUID(MyCommand(2), 0, Nothing, -1)
                        If Not IsNothing(MyUser) Then
                            Dim CurrentIP_MAC As IP_MAC_Info = FindIndexCore.FindIPindexFromGUID(MyUser, MyCommand(3))
                            If Not IsNothing(CurrentIP_MAC) Then
                                ' Int floors the converted text, so a selector of "1.7" picks case
                                ' 1, while non-numeric text throws and is reported by the Catch.
                                Select Case Int(MyCommand(4))
                                    Case 0
                                        ' CBool accepts "True"/"False" or numeric text, where any
                                        ' non-zero number gives True.
                                        CurrentIP_MAC.IsWhiteIP = CBool(MyCommand(5))
                                        ' The True element is stored in the string array as its
                                        ' text form.
                                        SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), True})
                                    Case 1
                                        CurrentIP_MAC.CallerID = MyCommand(5)
                                        SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), True})
                                    Case Else
                                        SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), "Unknown parameter!"})
                                End Select
                            Else
                                SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), "Account not found!"})
                            End If
                        Else
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), "Client not found!"})
                        End If
                    Else
                        ' The denial message comes from the Strings template, filled with the
                        ' cashier's login.
                        SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            ' The reply carries the message and stack trace, and only API_Engine connections
            ' receive it, as on the success path.
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
            End If
        End Try
    End Sub

    Friend Sub Service_EXECUTECOMMANDBYPATH(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)

        ' Declared before Try so the Catch can still echo the request id; if reading field 1
        ' fails, the reply carries an empty id.
        Dim DATAGUID As String = ""
        Try

            DATAGUID = MyCommand(1)

            ' A detached terminal object gathers the command's output in its OutBuffer instead of
            ' writing to a socket, and the acting cashier's GUID is passed on as its parent.
            Dim MyIDENT As New ConnectedPHPTerminalInfo(Nothing, 0)
            MyIDENT.ParentCashierGUID = CIND.GUID
            ' Field 2 holds the command text; the whole OutBuffer is returned as one string once
            ' processing ends.
            SBG.ProcessPHPinternal(MyIDENT, MyCommand(2))
            Dim OUT_BUFF As String = MyIDENT.OutBuffer.ToString
            SBG.Send(ConnectedTerminal, "WAITER", New String() {DATAGUID, OUT_BUFF})

        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            ' The error reply is assembled by concatenation, so a message "X" becomes
            ' {"return":"X", "code":99}; it is sent whatever the connection type.
            SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {DATAGUID, "{""return"":""" & ex.Message & """, ""code"":" & 99 & "}"})
        End Try

    End Sub

    ''' <summary>
    ''' No reply is sent here, either on success or when the cashier lacks Administration
    ''' permission; a Nothing cashier ends in the Catch and is only logged.
    ''' </summary>
    Friend Sub Service_NO_OUT_OF_MEMORY_ERROR(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try
            If CIND.CheckPermission(CashierPermission.Administration) Then
                ' The marker file under ConfPath is removed before the flag is cleared, so if the
                ' delete throws, OUT_OF_MEMORY_ERROR stays True.
                If File.Exists(PreparePath(ConfPath & "\OUT_OF_MEMORY_ERROR")) Then
                    File.Delete(PreparePath(ConfPath & "\OUT_OF_MEMORY_ERROR"))
                End If
                OUT_OF_MEMORY_ERROR = False
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try

    End Sub

    ''' <summary>
    ''' Field 1 picks the receipt provider (0, 1 or 2; other numbers do nothing) and the rest of the
    ''' fields come in triples of client short GUID, sum and payment-system number; nothing is sent
    ''' back on success.
    ''' </summary>
    Friend Sub Service_FISCALIZE(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then

                    ' Only complete triples are read: with 8 fields t takes 2 and 5, covering 2 to
                    ' 7, while with 7 fields only t = 2 runs and fields 5 and 6 are ignored.
                    For t As Integer = 2 To MyCommand.Length - 3 Step 3
                        ' A triple with any non-numeric part is skipped without logging, so the
                        ' client short GUID must itself be numeric.
                        If IsNumeric(MyCommand(t)) And IsNumeric(MyCommand(t + 1)) And IsNumeric(MyCommand(t + 2)) Then
                            Dim LUSR As User = FindIndexCore.FindUSRindexFromShortGUID(MyCommand(t), 0, Nothing, -1)
                            ' The decimal separator is normalised before the implicit conversion
                            ' to Single, so a sum written with the other separator still parses.
                            Dim TSUM As Single = MyCommand(t + 1).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                            ' The payment number is later matched as text against the configured
                            ' list, so "05" becomes 5 and matches an entry "5".
                            Dim PAYMENTDATA As Long = MyCommand(t + 2)

                            ' The text in field 1 is converted to a number for comparison, so
                            ' non-numeric text throws and reaches the outer Catch.
                            Select Case MyCommand(1)
                                Case 0
                                    'Бизнес.ру
                                    Try
                                        If MyParams.UseBusinessRU Then
                                            ' When the client's group links a payment, only that
                                            ' payment is checked and there is no fallback scan; a
                                            ' client that was not found fails here and is logged
                                            ' by this branch's own Catch, so later triples still
                                            ' run.
                                            Dim CurrentPayment As PaymentTypeInfo = FindIndexCore.FindPaymentByGUID(LUSR.Billing.Group.LinkedBusinessRU)
                                            If Not IsNothing(CurrentPayment) Then
                                                Try
                                                    Dim LPAY As New List(Of String)
                                                    LPAY.AddRange(CurrentPayment.Params("BusinessRUpaymentSystems").ToString.Split("*"))
                                                    ' The Params entry holds a "*"-separated list, so
                                                    ' with "3*5*7" and payment number 5 a receipt is
                                                    ' created.
                                                    If LPAY.IndexOf(PAYMENTDATA) > -1 Then
                                                        CreateBusinessRUreceipt(LUSR, CurrentPayment, TSUM, CIND, True, False)
                                                    End If
                                                Catch ex As Exception
                                                    ErrorToLog(ex, "", False, False, False)
                                                End Try
                                            Else
                                                ' With no linked payment, the configured payments
                                                ' are scanned from last to first, and the first one
                                                ' of this type whose list contains the number issues
                                                ' the receipt; Exit For stops a second receipt.
                                                For i As Integer = MyParams.Payments.Count - 1 To 0 Step -1
                                                    Dim CPYM As PaymentTypeInfo = MyParams.Payments(i)
                                                    If CPYM.PaymentType = PaymentTypeID.BusinessRU Then
                                                        Dim LPAY As New List(Of String)
                                                        LPAY.AddRange(CPYM.Params("BusinessRUpaymentSystems").ToString.Split("*"))
                                                        If LPAY.IndexOf(PAYMENTDATA) > -1 Then
                                                            CreateBusinessRUreceipt(LUSR, CPYM, TSUM, CIND, True, False)
                                                            Exit For
                                                        End If
                                                    End If
                                                Next
                                            End If
                                        End If
                                    Catch ex As Exception
                                        ErrorToLog(ex, "", False, False, False)
                                    End Try
                                ' Same linked-then-scan logic as case 0, using the InitPRO
                                ' settings and receipt call.
                                Case 1
                                    'INITPRO
                                    Try
                                        If MyParams.UseInitPRO Then
                                            Dim CurrentPayment As PaymentTypeInfo = FindIndexCore.FindPaymentByGUID(LUSR.Billing.Group.LinkedInitPRO)
                                            If Not IsNothing(CurrentPayment) Then
                                                Try
                                                    Dim LPAY As New List(Of String)
                                                    LPAY.AddRange(CurrentPayment.Params("InitPROpaymentSystems").ToString.Split("*"))
                                                    If LPAY.IndexOf(PAYMENTDATA) > -1 Then
                                                        CreateInitPROreceipt(LUSR, CurrentPayment, TSUM, CIND, True, False)
                                                    End If
                                                Catch ex As Exception
                                                    ErrorToLog(ex, "", False, False, False)
                                                End Try
                                            Else
                                                For i As Integer = MyParams.Payments.Count - 1 To 0 Step -1
                                                    Dim CPYM As PaymentTypeInfo = MyParams.Payments(i)
                                                    If CPYM.PaymentType = PaymentTypeID.InitPRO Then
                                                        Dim LPAY As New List(Of String)
                                                        LPAY.AddRange(CPYM.Params("InitPROpaymentSystems").ToString.Split("*"))
                                                        If LPAY.IndexOf(PAYMENTDATA) > -1 Then
                                                            CreateInitPROreceipt(LUSR, CPYM, TSUM, CIND, True, False)
                                                            Exit For
                                                        End If
                                                    End If
                                                Next
                                            End If
                                        End If
                                    Catch ex As Exception
                                        ErrorToLog(ex, "", False, False, False)
                                    End Try
                                ' Same linked-then-scan logic as case 0, using the KITonline
                                ' settings and receipt call.
                                Case 2
                                    'KITONLINE
                                    Try
                                        If MyParams.UseKITonline Then
                                            Dim CurrentPayment As PaymentTypeInfo = FindIndexCore.FindPaymentByGUID(LUSR.Billing.Group.LinkedKITonline)
                                            If Not IsNothing(CurrentPayment) Then
                                                Try
                                                    Dim LPAY As New List(Of String)
                                                    LPAY.AddRange(CurrentPayment.Params("KITonlinePaymentSystems").ToString.Split("*"))
                                                    If LPAY.IndexOf(PAYMENTDATA) > -1 Then
                                                        CreateKITonlineReceipt(LUSR, CurrentPayment, TSUM, CIND, True, False)
                                                    End If
                                                Catch ex As Exception
                                                    ErrorToLog(ex, "", False, False, False)
                                                End Try
                                            Else
                                                For i As Integer = MyParams.Payments.Count - 1 To 0 Step -1
                                                    Dim CPYM As PaymentTypeInfo = MyParams.Payments(i)
                                                    If CPYM.PaymentType = PaymentTypeID.KITonline Then
                                                        Dim LPAY As New List(Of String)
                                                        LPAY.AddRange(CPYM.Params("KITonlinePaymentSystems").ToString.Split("*"))
                                                        If LPAY.IndexOf(PAYMENTDATA) > -1 Then
                                                            CreateKITonlineReceipt(LUSR, CPYM, TSUM, CIND, True, False)
                                                            Exit For
                                                        End If
                                                    End If
                                                Next
                                            End If
                                        End If
                                    Catch ex As Exception
                                        ErrorToLog(ex, "", False, False, False)
                                    End Try
                            End Select

                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            ' Only exceptions outside the per-provider Try blocks arrive here, such as a cashier
            ' of Nothing or a bad provider selector, and they end the whole batch.
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
            End If
        End Try
    End Sub

End Module
End Namespace
