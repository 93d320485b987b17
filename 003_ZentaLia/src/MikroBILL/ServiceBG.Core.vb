Imports System.Threading

Namespace ZentaLia
Partial Module ServiceBG_Core
#Region "GLOBAL VARS DIM"
#Enable Warning BC42105 ' Function doesn't return a value on all code paths

    Public ConnectedTerminals As New List(Of Settings.ConnectedTerminalInfo)
    Public ConnectedPHPTerminals As New List(Of Settings.ConnectedPHPTerminalInfo)
    Friend SVCc As New ServiceBG


    Friend Function GetCommandFromArray(ByRef MyCommand() As String, ByRef StartPos As Integer) As String()
        Dim Result As New List(Of String)
        Try
            For i = StartPos To MyCommand.Length - 2
                If MyCommand(i) = vbNullChar Then
                    StartPos = i
                    Return Result.ToArray
                End If
                Result.Add(MyCommand(i))
            Next
            StartPos = MyCommand.Length
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Result.ToArray
    End Function
#End Region

    Friend Sub Service_COMMAND_PACK(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            For cacheStart = 1 To MyCommand.Length - 1
                Dim tmp_s() As String = GetCommandFromArray(MyCommand, cacheStart)
                SBG.ProcessCommand2(tmp_s, ConnectedTerminal)
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    Friend Sub Service_Ping(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            ConnectedTerminal.LastPingTime = Now
            If IsNothing(CIND) Then Exit Sub
            If MyParams.MySLQ_Update_Errors_Showned = False And MyParams.MySLQ_Update_Errors.ToString.Length > 0 Then
                If Not ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                    If CIND.CheckPermission(CashierPermission.Administration) Then
                        MyParams.MySLQ_Update_Errors_Showned = True
                        SBG.Send(ConnectedTerminal, "SHOW_MYSQL_ERRORS", MyParams.MySLQ_Update_Errors.ToString)
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    Friend Sub Service_PROCESS_UNKNOWN_PAYMENTS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) Then Exit Sub
            If Not CIND.CheckPermission(CashierPermission.EditClient) Then Exit Sub
            Dim MyUser = FindUSRindexFromShortGUID(CLng(MyCommand(1)))
            If Not IsNothing(MyUser) Then
                SendMoneyOfDay(MyUser)
                WaitNewCash(MyUser)

                Dim StrCash As Single = CSng(MyCommand(2))
                Dim StrCash2 As String = ""
                StrCash2 = StrCash.ToString.Replace(",", ".")
                If IsPromisedPay(MyUser, 0, False) Then MyUser.Billing.PayedAfterDelayedFee += StrCash
                Dim NewMoney As Single = CSng(Math.Round(CDec(MyUser.Billing.Money) + CDec(StrCash), 2, MidpointRounding.AwayFromZero))
                Dim UnixTimeInt As Date = Now
                Dim actionid As Integer = 1
                Dim actionsubid As Long = CIND.GUID
                Dim LogText As String = GetPaymentNameByID(CInt(MyCommand(3))) & " (" & MyCommand(4) & ")"
                AddToSQLStack("INSERT INTO `moneys` (`user_name`,`moneytime`,`cash`,`cash_name`,`value1`,`actball`,`client_login`,`actionid`,`actionsubid`,`corrected`,`basevalue`,`actionsubsubid`,`moneytype`) VALUES ('" & EscapeString(CStr(MyUser.Autorize.MoneyAccountOrShortGUID)) & "','" & DateToUNIXtime2(UnixTimeInt) & "', '" & StrCash2 & "','" & EscapeString(MyParams.CurrencyName) & "','" & EscapeString(LogText) & "','" & Math.Round(CDec(NewMoney), 2, MidpointRounding.AwayFromZero).ToString.Replace(",", ".") & "','" & EscapeString(MyUser.Autorize.ShortGUID) & "'," & actionid & ", '" & CStr(actionsubid) & "', 0, '" & StrCash2 & "', '', 0);", True, "-1", Settings.PaymentTypeID.BusinessRU)

                MyUser.Billing.Money = NewMoney
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    Friend Sub Service_SET_DEFAULT_MASTER(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) Then Exit Sub
            If Not CIND.CheckPermission(CashierPermission.ProcessCashiers) Then Exit Sub
            MyParams.DefMasterGUID = CLng(MyCommand(1))
            For CT = ConnectedTerminals.Count - 1 To 0 Step -1
                Dim NetCMD As New Settings.ConnectedTerminalInfo.ActionCommand("SET_DEFAULT_MASTER" & ChrW(1) & MyCommand(1), Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Unknown, -1, False)
                ConnectedTerminals(CT).CMD_Stack.Add(NetCMD)
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    Friend Sub Service_GET_THREADS_CONFIG(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) Then Exit Sub
            If Not CIND.CheckPermission(CashierPermission.Administration) Then Exit Sub
            SBG.Send(ConnectedTerminal, "SET_THREADS_CONFIG", Int(MyParams.UseManualThreadConfig), MyParams.MaxThreadsCount, Int(MyParams.UseManualSlowThreads), MyParams.MaxSlowThreads)
            SBG.Send(ConnectedTerminal, "WAITER", MyCommand(1), True)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    Friend Sub Service_SET_THREADS_CONFIG(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) Then Exit Sub
            If Not CIND.CheckPermission(CashierPermission.Administration) Then Exit Sub
            MyParams.UseManualThreadConfig = CBool(MyCommand(1))
            MyParams.MaxThreadsCount = CInt(MyCommand(2))
            MyParams.UseManualSlowThreads = CBool(MyCommand(3))
            MyParams.MaxSlowThreads = CInt(MyCommand(4))
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    Friend Sub Service_SET_TELEGRAM_ALLOWED_IP(MyCommand() As String)
        Try
            MyParams.UseTelegramIPFilter = CBool(MyCommand(1))
            MyParams.TelegramAllowedIP.Clear()
            MyParams.TelegramAllowedIP.AddRange(Split(MyCommand(2).Trim(";"c), ";"))
            MyParams.TelegramAllowedIP.Remove("")
            WriteWEBConfig(True)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    Friend Sub Service_GET_TELEGRAM_ALLOWED_IP(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String)
        Try
            Dim CommStr As String = MyParams.TelegramAllowedIP.ToArray.MyJoin(";")
            If IsNothing(CommStr) Then CommStr = ""
            Dim tmpStr As New System.Text.StringBuilder
            AddArgsToString(tmpStr, Int(MyParams.UseTelegramIPFilter), CommStr)
            SBG.Send(ConnectedTerminal, "SET_TELEGRAM_ALLOWED_IP", tmpStr.ToString)
            SBG.Send(ConnectedTerminal, "WAITER", MyCommand(1), True)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    Friend Sub Service_CREATE_HTTPS_CERT(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) Then Exit Sub
            If Not CIND.CheckPermission(CashierPermission.Administration) Then Exit Sub
            Try
                Dim MyWaiter As New Waiter_BG(ConnectedTerminal, MyCommand)
                Dim thread3 As New System.Threading.Thread(AddressOf MyWaiter.Go)
                thread3.Start()
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    Friend Sub Service_GET_ACTIVATION_INFO(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) Then Exit Sub
            Try
                SBG.Send(ConnectedTerminal, "WAITER", MyCommand(1), Int(MyParams.Activation.NoProblem), Int(MyParams.Activation.NoProblemPayEngine), Int(MyParams.Activation.NoProblemTV), Int(MyParams.Activation.NoProblemSoft), Int(MyParams.Activation.NoProblemStaff), Int(MyParams.Activation.NoProblemMikroEXPORT), Int(MyParams.Activation.NoProblemStock), MyParams.Activation.Login)
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    Friend Sub Service_SEND_MONEY(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) Then Exit Sub
            Try
                Dim MySender = FindUSRindexFromShortGUID(CLng(MyCommand(1)))
                Dim MyRecipient = FindUSRindexFromShortGUID(CLng(MyCommand(2)))
                MyCommand(3) = MyCommand(3).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                If IsNumeric(MyCommand(3)) And Not IsNothing(MySender) And Not IsNothing(MyRecipient) Then
                    SendMoney(MySender, MyRecipient, CSng(MyCommand(3)), True, CIND)
                End If

            Catch ex As Exception
                ErrorToLog(ex)
            End Try
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    Friend Sub Service_SET_CREATE_CARDS_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) Then Exit Sub
            If Not CIND.CheckPermission(CashierPermission.Administration) And Not CIND.CheckPermission(CashierPermission.ProcessCards) Then Exit Sub
            Try
                ReDim MyParams.CharsToLogin2(MyCommand(1).Length - 1)
                For CI = 0 To MyParams.CharsToLogin2.Length - 1
                    MyParams.CharsToLogin2(CI) = MyCommand(1)(CI)
                Next
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    Friend Sub Service_SET_SERVICE_HANDLER_DATA(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) And ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                If Not CIND.CheckPermission(CashierPermission.ChangeBallance) Then
                    SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin))
                    Exit Sub
                End If
                Dim MyUser As User = FindUSRindexFromShortGUID(CLng(MyCommand(2)))
                If Not IsNothing(MyUser) Then
                    Dim CurService As CurServiceInfo = FindServiceHandlerFromGUID(MyUser, CLng(MyCommand(3)))
                    If Not IsNothing(CurService) Then
                        WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, MyUser.Autorize.ShortGUID, 0, MyUser.Autorize.Client)
                        Select Case Int(MyCommand(4))
                            Case 0
                                CurService.PersonalFee = CSng(MyCommand(4).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                            Case 1
                                CurService.PersonalFeeAlgoritm = CType(CInt(MyCommand(4)), CurServiceInfo.PersonalFeeAlgoritmType)
                            Case 2
                                CurService.PersonalFeePlaneDisable = CBool(MyCommand(4))
                            Case 3
                                CurService.PersonalFeeDisableTime = DateFromBinary(CLng(MyCommand(4)))
                            Case 4
                                CurService.PersonalFeeDisableAtTariffChanged = CBool(MyCommand(4))
                            Case Else
                                SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), "Unknown property!")
                        End Select
                    Else
                        SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), "Service not found!")
                        Exit Sub
                    End If
                    SBG.Send(ConnectedTerminal, "WAITER", MyCommand(1), True)
                Else
                    SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), "Client not found!")
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), ex.Message & NewLineConst & ex.StackTrace)
        End Try
    End Sub

    Friend Sub Service_RENEW_IP(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If MyCommand.Length > 1 Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.EditClient) Then
                        Dim MyWaiter As New Waiter_BG(ConnectedTerminal, MyCommand)
                        Dim thread3 As New Thread(AddressOf MyWaiter.Go)
                        thread3.Start()
                    Else
                        If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin))
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), ex.Message & NewLineConst & ex.StackTrace)
        End Try
    End Sub

    Friend Sub Service_SET_NAME(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                If Not IsNothing(CIND) Then
                    If Not CIND.CheckPermission(CashierPermission.EditClient) Then
                        SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin))
                        Exit Sub
                    End If
                    Dim MyClient As User = FindUSRindexFromShortGUID(CLng(MyCommand(2)))
                    If IsNothing(MyClient) Then MyClient = FindRemovedUSRindexFromShortGUID(CLng(MyCommand(2)))
                    If Not IsNothing(MyClient) Then
                        Try
                            For i = UsersArray.Count - 1 To 0 Step -1
                                Dim MyUsr As User = UsersArray(i)
                                If Not MyClient.Autorize.ShortGUID = MyUsr.Autorize.ShortGUID Then
                                    If MyClient.Autorize.Client = MyUsr.Autorize.Client Then
                                        Dim NetCMD As Settings.ConnectedTerminalInfo.ActionCommand = New Settings.ConnectedTerminalInfo.ActionCommand("WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & $"Client with name '{MyCommand(3)}' already exist!", Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Waiter)
                                        If Not IsNothing(NetCMD) Then ConnectedTerminal.CMD_Stack.Add(NetCMD)
                                        Exit Sub
                                    End If
                                End If
                            Next
                            MyClient.Autorize.Client = MyCommand(3)
                            WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.Cashier, CIND.GUID, MyClient.Autorize.ShortGUID, 0, MyClient.Autorize.Client)
                            SBG.Send(ConnectedTerminal, "WAITER", MyCommand(1), True)
                        Catch ex As Exception
                            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), ex.Message & NewLineConst & ex.StackTrace)
                        End Try
                        MyParams.TriggerActions.Add(New Settings.TriggerActionInfo(MyClient, Settings.TriggerAction.Edited, True, True, True, True))
                    Else
                        SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), "Client not found!")
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), ex.Message & NewLineConst & ex.StackTrace)
        End Try
    End Sub
End Module
End Namespace
