Option Explicit On
Option Strict On

Imports ZentaLia.Settings
Namespace ZentaLia
Partial Module ServiceBG_Core

    Friend Sub Waiter_SET_WINK_USER_PARAMS(ConnectedTerminal As ConnectedTerminalInfo, MyCommand() As String)
        Try
            Dim ReasonStr = ""
            Dim userSGuid As Long = CLng(MyCommand(1))

            Dim User = FindIndexCore.FindUSRindexFromShortGUID(userSGuid)
            If IsNothing(User) Then Exit Sub
            User.Billing.Wink_UserName = MyCommand(2)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    Friend Sub Waiter_GET_PING(ConnectedTerminal As ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand() As String)
        Try
            Dim MyFoundedIndex As Integer = -1


            Dim User = If(ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine, FindIndexCore.FindUSRindexFromShortGUID(CLng(MyCommand(2)), 0, Nothing, MyFoundedIndex), FindIndexCore.FindUSRindexFromShortGUID(CLng(MyCommand(1)), 0, Nothing, MyFoundedIndex))
            If IsNothing(User) Then Exit Sub

            Dim Acc As Integer = 0
            Dim Minimal As Integer = 1024
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                Acc = FindIndexCore.FindAccIndex2(User, CInt(MyCommand(3)))
            Else
                Minimal = CInt(MyCommand(3))
            End If
            If Acc > -1 Then
                Dim LogError = False
                Dim ResultPing = GetPing(User, Acc, LogError, Minimal)
                Dim sb As New Text.StringBuilder
                Core_Base.AddArgsToString(sb, {If(ConnectedTerminal.ConnectionType <> ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine, MyCommand(2), MyCommand(1)), ResultPing, CStr(LogError)})
                WBG.Send(ConnectedTerminal, "WAITER" & FieldsDivider & sb.ToString.TrimEnd(FieldsDivider))
                sb.Length = 0
                sb = Nothing
            Else
                WBG.Send(ConnectedTerminal, "WAITER_BAD" & FieldsDivider & MyCommand(1) & FieldsDivider & "Unknown parameter!")
            End If

        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then WBG.Send(ConnectedTerminal, "WAITER_BAD" & FieldsDivider & MyCommand(1) & FieldsDivider & ex.Message & NewLineConst & ex.StackTrace)
        End Try
    End Sub
    Friend Sub Waiter_GET_MAC(ConnectedTerminal As ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand() As String)
        Try
            Dim User As User = Nothing
            User = New User(False)
            User.Autorize.ShortGUID = CLng(Core_Base.GetRandomString(12, {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9"}))
            Dim tarifI = FindIndexCore.FindTarifIndexFromGUID(CLng(MyCommand(3)))
            If Not IsNothing(tarifI) Then User.Billing.Tarif = tarifI
            Dim groupI = FindIndexCore.FindGroupIndexFromGUID(CLng(MyCommand(4)))
            If Not IsNothing(groupI) Then User.Billing.Group = groupI
            If Not IsNothing(User) Then
                Dim Mac = GetMac(MyCommand(2), User)
                Dim sb As New Text.StringBuilder
                Core_Base.AddArgsToString(sb, {MyCommand(1), Mac})
                WBG.Send(ConnectedTerminal, "WAITER" & FieldsDivider & sb.ToString.TrimEnd(FieldsDivider))
                sb.Length = 0
                sb = Nothing
            Else
                WBG.Send(ConnectedTerminal, "WAITER_BAD" & FieldsDivider & MyCommand(1) & FieldsDivider & "Unknown client!")
            End If
        Catch ex As Exception
            ErrorToLog(ex, EnableSTCErrorHandler:=False)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then WBG.Send(ConnectedTerminal, "WAITER_BAD" & FieldsDivider & MyCommand(1) & FieldsDivider & ex.Message & NewLineConst & ex.StackTrace)
        End Try
    End Sub
    Friend Sub Waiter_USERS_ADD_CASH(ConnectedTerminal As ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand() As String)
        Try
            Dim IsUnknowTemplate As Boolean = False
            Dim Cashier = ConnectedTerminal.ParentCashier
            If IsNumeric(MyCommand(1)) Then
                IsUnknowTemplate = Cashier.LastGuids.IndexOf(CLng(MyCommand(1))) < 0
                If Cashier.LastGuids.Count > 10000 Then Cashier.LastGuids.RemoveRange(0, 1000)
            End If
            Dim SendedOk = False
            If IsUnknowTemplate Then
                Cashier.LastGuids.Add(CLng(MyCommand(1)))
                For i As Integer = 2 To MyCommand.Length - 6 Step 6
                    MyCommand(i + 1) = MyCommand(i + 1).Replace(Core_Base.BadDecimalSeparator, Core_Base.GoodDecimalSeparator)
                    Dim DoThat = True

                    Dim User = FindIndexCore.FindUSRindexFromShortGUID(CLng(MyCommand(i)))
                    If IsNothing(User) Then
                        If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then WBG.Send(ConnectedTerminal, "WAITER_BAD" & FieldsDivider & MyCommand(1) & FieldsDivider & "Unknown client!")
                        DoThat = False
                    End If

                    If DoThat Then
                        If User.Billing.MoneyAccount = 0 Or MyParams.CashFromUsersToMoneyAcc Then
                            AddCash(User, CDec(MyCommand(i + 1)), CBool(MyCommand(i + 2)), CBool(MyCommand(i + 3)), MyCommand(i + 4), Nothing, Cashier, CBool(MyCommand(i + 5)))
                            If Not SendedOk Then
                                SendedOk = True
                                WBG.Send(ConnectedTerminal, "WAITER" & FieldsDivider & MyCommand(1) & FieldsDivider & CStr(True))
                            End If
                        End If
                    End If

                Next
            End If
        Catch ex As Exception
            ErrorToLog(ex, EnableSTCErrorHandler:=False)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then WBG.Send(ConnectedTerminal, "WAITER_BAD" & FieldsDivider & MyCommand(1) & FieldsDivider & ex.Message & NewLineConst & ex.StackTrace)
        End Try
    End Sub
    Friend Sub Waiter_UPDATE_PAYMENT_PARAMS(ConnectedTerminal As ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand() As String)
        Try
            Dim Cashier As Settings.CashierInfo = FindIndexCore.FindCashierIndexFromGUID(ConnectedTerminal.ParentCashierGUID)
            If IsNothing(Cashier) Then Exit Sub
            If Not Cashier.CheckPermission(CashierPermission.Administration) Then Exit Sub
            If Not IsNothing(SVCc) Then NeedToUpdate_PaymentParams = True
            MyParams.PaymentParamsInitialized = False
            ReadPaymentParams()
            UpdGroupsInDB2()
            WriteWEBConfig()
        Catch ex As Exception
            ErrorToLog(ex, EnableSTCErrorHandler:=False)
        End Try
    End Sub
    Friend Sub Waiter_CREATE_HTTPS_CERT(ConnectedTerminal As ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand() As String)
        Try
            Dim Cashier As Settings.CashierInfo = FindIndexCore.FindCashierIndexFromGUID(ConnectedTerminal.ParentCashierGUID)
            If IsNothing(Cashier) Then Exit Sub
            If Not Cashier.CheckPermission(CashierPermission.Administration) Then Exit Sub
            MyParams.HTTPS_CertType = CType(CInt(MyCommand(1)), HTTPS_CertTypeInfo)
            If MyParams.HTTPS_CertType = HTTPS_CertTypeInfo.WinACME Then
                BG_Worker._ProcessHTTPS_WinACME()
            ElseIf MyParams.HTTPS_CertType = HTTPS_CertTypeInfo.OpenSSL Then
                InitHTTPS(True)
            End If
        Catch ex As Exception
            ErrorToLog(ex, EnableSTCErrorHandler:=False)
        End Try
    End Sub
    Friend Sub Waiter_SEND_MAIL(ConnectedTerminal As ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand() As String)
        Try
            Dim Mail As New Mail("", MyCommand(2), Nothing)
            Mail.Subject = MyCommand(3)
            Mail.Yell = False
            Mail.ToAdr = MyCommand(6)
            If MyCommand.Length > 9 Then
                Mail.DeleteAttachAfterSend = True
                Dim path As String = Core_Base.PreparePath(System.IO.Path.GetTempPath & "\" & MyCommand(7)).Replace("\\", "\").Replace("//", "/")
                If IsInsideTempFolder(path) Then
                    Core_Base.UnpackFile(8, MyCommand, path)
                    If System.IO.File.Exists(path) Then Mail.AttachFile.Add(path)
                End If
            End If
            For Each User As String In MyCommand(1).Split(CChar(","))
                If IsNumeric(User) Then
                    Dim TargetUser = FindIndexCore.FindUSRindexFromShortGUID(CLng(User))
                    Dim UserR = TargetUser
                    If Not IsNothing(UserR) Then
                        Mail.HTML_File = MyCommand(4)
                        If Mail.HTML_File = "-1" Then
                            Mail.HTML_File = ""
                        Else
                            If IsNumeric(Mail.HTML_File) Then
                                Dim WebTID = FindIndexCore.FindWEBTemplateByID(CLng(Mail.HTML_File))
                                If Not IsNothing(WebTID) Then
                                    Mail.HTML_File = WebTID.FileName
                                Else
                                    Mail.HTML_File = ""
                                End If
                            End If
                        End If
                        Mail.ToAdr = MyCommand(6)
                        Mail.IsHTML = CBool(MyCommand(5))
                        Mail.User = UserR
                        Mail.SendMail()
                        Mail.ToAdr = ""
                    End If
                End If
            Next
            If Mail.ToAdr.Length > 0 Then Mail.SendMail()
        Catch ex As Exception
            ErrorToLog(ex, EnableSTCErrorHandler:=False)
        End Try
    End Sub
    Private Function IsInsideTempFolder(FilePath As String) As Boolean
        Dim TempDir As String = System.IO.Path.GetFullPath(System.IO.Path.GetTempPath)
        If Not TempDir.EndsWith(System.IO.Path.DirectorySeparatorChar) Then TempDir &= System.IO.Path.DirectorySeparatorChar
        Dim FullPath As String = System.IO.Path.GetFullPath(FilePath)
        Return FullPath.StartsWith(TempDir, StringComparison.OrdinalIgnoreCase) AndAlso FullPath.Length > TempDir.Length
    End Function
    Friend Sub Waiter_STOP_DELAYED_FEE(ConnectedTerminal As ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand() As String)
        Try
            If MyCommand.Length <= 1 Then Exit Sub
            Dim Cashier As Settings.CashierInfo = ConnectedTerminal.ParentCashier
            If IsNothing(Cashier) Then Exit Sub
            If Not Cashier.CheckPermission(CashierPermission.PromisePayment) Then
                If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then WBG.Send(ConnectedTerminal, "WAITER_BAD" & FieldsDivider & MyCommand(1) & FieldsDivider & String.Format(Core_Base.Strings(1125), Cashier.CashierLogin))
                Exit Sub
            End If
            If ConnectedTerminal.ConnectionType <> ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                For i As Integer = 2 To MyCommand.Length - 1
                    Dim User = FindIndexCore.FindUSRindexFromShortGUID(CLng(MyCommand(i)))
                    If Not IsNothing(User) Then
                        StopPromisePay(User, CBool(MyCommand(1)), True, Cashier.GUID, InitiatorType.Cashier)
                    End If
                Next
            Else
                Dim User = FindIndexCore.FindUSRindexFromShortGUID(CLng(MyCommand(2)))
                If Not IsNothing(User) Then
                    StopPromisePay(User, CBool(MyCommand(3)), True, Cashier.GUID, InitiatorType.Cashier)
                    WBG.Send(ConnectedTerminal, "WAITER" & FieldsDivider & MyCommand(1) & FieldsDivider & CStr(True))
                Else
                    WBG.Send(ConnectedTerminal, "WAITER_BAD" & FieldsDivider & MyCommand(1) & FieldsDivider & "Unknown client!")
                End If
            End If
            BG_Fee.PrevProcessFee = Date.MinValue

        Catch ex As Exception
            ErrorToLog(ex, EnableSTCErrorHandler:=False)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then WBG.Send(ConnectedTerminal, "WAITER_BAD" & FieldsDivider & MyCommand(1) & FieldsDivider & ex.Message & NewLineConst & ex.StackTrace)
        End Try
    End Sub
    Friend Sub Waiter_RESET_DELAYED_FEE_COUNTER(ConnectedTerminal As ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand() As String)
        Try
            If MyCommand.Length <= 1 Then Exit Sub
            Dim Cashier As Settings.CashierInfo = ConnectedTerminal.ParentCashier
            If IsNothing(Cashier) Then Exit Sub
            If Not Cashier.CheckPermission(CashierPermission.PromisePayment) Then
                If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then WBG.Send(ConnectedTerminal, "WAITER_BAD" & FieldsDivider & MyCommand(1) & FieldsDivider & String.Format(Core_Base.Strings(1125), Cashier.CashierLogin))
                Exit Sub
            End If
            If ConnectedTerminal.ConnectionType <> ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                For i As Integer = 1 To MyCommand.Length - 1
                    Dim User = FindIndexCore.FindUSRindexFromShortGUID(CLng(MyCommand(i)))
                    If Not IsNothing(User) Then
                        User.Billing.RealDelayedPayPrevStart = Date.MinValue
                    End If
                Next
            Else
                Dim User = FindIndexCore.FindUSRindexFromShortGUID(CLng(MyCommand(2)))
                If Not IsNothing(User) Then
                    User.Billing.RealDelayedPayPrevStart = Date.MinValue
                    WBG.Send(ConnectedTerminal, "WAITER" & FieldsDivider & MyCommand(1) & FieldsDivider & CStr(True))
                Else
                    WBG.Send(ConnectedTerminal, "WAITER_BAD" & FieldsDivider & MyCommand(1) & FieldsDivider & "Unknown client!")
                End If
            End If
            BG_Fee.PrevProcessFee = Date.MinValue

        Catch ex As Exception
            ErrorToLog(ex, EnableSTCErrorHandler:=False)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then WBG.Send(ConnectedTerminal, "WAITER_BAD" & FieldsDivider & MyCommand(1) & FieldsDivider & ex.Message & NewLineConst & ex.StackTrace)
        End Try
    End Sub
    Friend Sub Waiter_START_DELAYED_FEE(ConnectedTerminal As ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand() As String)
        Try
            If MyCommand.Length <= 1 Then Exit Sub
            Dim Cashier As Settings.CashierInfo = ConnectedTerminal.ParentCashier
            If IsNothing(Cashier) Then Exit Sub
            If Not Cashier.CheckPermission(CashierPermission.PromisePayment) Then
                If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then WBG.Send(ConnectedTerminal, "WAITER_BAD" & FieldsDivider & MyCommand(1) & FieldsDivider & String.Format(Core_Base.Strings(1125), Cashier.CashierLogin))
                Exit Sub
            End If
            If ConnectedTerminal.ConnectionType <> ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                Dim PayInfo = FindIndexCore.FindDelayedPayFromGUID(CLng(MyCommand(1)))
                Dim Name As Long = 0
                If Not IsNothing(PayInfo) Then
                    Name = PayInfo.GUID
                End If
                For i As Integer = 2 To MyCommand.Length - 1
                    Dim User = FindIndexCore.FindUSRindexFromShortGUID(CLng(MyCommand(i)))
                    If Not IsNothing(User) Then
                        StartPromisePay(User, "*", True, Name, False, False, Cashier.GUID, InitiatorType.Cashier)
                    End If
                Next
            Else
                Dim User = FindIndexCore.FindUSRindexFromShortGUID(CLng(MyCommand(2)))
                If Not IsNothing(User) Then

                    If IsPromisedPay(User) Then
                        WBG.Send(ConnectedTerminal, "WAITER_BAD" & FieldsDivider & MyCommand(1) & FieldsDivider & "Client is already using the promised payment or temporary access!")
                        Exit Sub
                    End If
                    Dim GUID As Long = 0
                    If MyCommand(3).Length > 4 Then
                        Dim PayInfo = FindIndexCore.FindDelayedPayFromGUID(CLng(MyCommand(3)))
                        If IsNothing(PayInfo) Then
                            WBG.Send(ConnectedTerminal, "WAITER_BAD" & FieldsDivider & MyCommand(1) & FieldsDivider & "Promised payment service not found!")
                            Exit Sub
                        Else
                            GUID = PayInfo.GUID
                        End If
                    End If
                    WBG.Send(ConnectedTerminal, "WAITER" & FieldsDivider & MyCommand(1) & FieldsDivider & CStr(StartPromisePay(User, "*", True, GUID, False, False, Cashier.GUID, InitiatorType.CashierAPI)))
                Else
                    WBG.Send(ConnectedTerminal, "WAITER_BAD" & FieldsDivider & MyCommand(1) & FieldsDivider & "Client not found!")
                End If
            End If

        Catch ex As Exception
            ErrorToLog(ex, EnableSTCErrorHandler:=False)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then WBG.Send(ConnectedTerminal, "WAITER_BAD" & FieldsDivider & MyCommand(1) & FieldsDivider & ex.Message & NewLineConst & ex.StackTrace)
        End Try
    End Sub

End Module
End Namespace
