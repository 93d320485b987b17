Imports System.Collections.Generic
Imports System.Text
Imports System.Net.Sockets
Imports System.Web.Script.Serialization
Imports System.Threading
Imports System.Text.RegularExpressions
Imports OpenPop.Pop3
Imports OpenPop.Common
Imports OpenPop.Common.Logging
Imports OpenPop.Mime
Imports OpenPop.Mime.Header
Imports System.Management

Namespace ZentaLia
Partial Module ServiceBG_Core
    Friend Sub Service_GET_GOODHOSTS_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand As String(), CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(Core_Base.CashierPermission.Administration) = True Then
                    Dim MyAnswer As New StringBuilder
                    Try
                        With Core_Base.MyParams
                            Core_Base.AddArgsToString(MyAnswer, {CStr(Int(.ImportGoodHosts)),
                                                                   .GoodHost_Operator,
                                                                   .GoodHost_INN,
                                                                   .GoodHost_OGRN,
                                                                   .GoodHost_Email,
                                                                   "",
                                                                   .GoodHosts_PEM_FilePath,
                                                                   CStr(Int(.NewGoodHostsWithoutDomains)),
                                                                   CStr(Int(.NewGoodHostsWithoutIPs)),
                                                                   CStr(Int(.NewGoodHostsAlgoritm))})
                            SBG.Send(ConnectedTerminal, "SET_GOODHOSTS_PARAMS", {MyAnswer.ToString}, False)

                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True.ToString}, False)
                        End With
                    Catch ex As Exception
                        SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1)}, False)
                    End Try
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    Friend Sub Service_GET_OBJECTS_FROM_PATH(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand As String(), CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(Core_Base.CashierPermission.Administration) = True Then
                    Dim MyAnswer As New StringBuilder
                    Try
                        Dim vcPath As String = Core_Base.PreparePath(MyCommand(2))
                        Dim di As New IO.DirectoryInfo(vcPath)

                        'добавляем в ответ список папок
                        Dim dira() As IO.DirectoryInfo = di.GetDirectories
                        For Each diV In dira
                            MyAnswer.Append("1" & "|" & diV.Name & "||")
                        Next

                        'добавляем в ответ список файлов
                        For Each filtr As String In MyCommand(3).Split("|")
                            Dim fia() As IO.FileInfo = di.GetFiles(filtr)
                            For Each fiV In fia
                                MyAnswer.Append("0" & "|" & fiV.Name & "|" & fiV.Length & "|")
                            Next
                        Next

                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), MyAnswer.ToString}, False)
                    Catch Pex As Exception
                        SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1)}, False)
                    End Try
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    Friend Sub Service_GET_REMOTE_LOGICAL_DRIVES(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand As String(), CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(Core_Base.CashierPermission.Administration) = True Then
                    Dim MyAnswer As New StringBuilder
                    Try
                        MyAnswer.Append(Join(IO.Directory.GetLogicalDrives(), "|"))
                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), MyAnswer.ToString}, False)
                    Catch Pex As Exception
                        SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ""}, False)
                    End Try
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    Friend Sub Service_SET_LAN_LIST_REF_INTERVAL(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand As String(), CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(Core_Base.CashierPermission.Administration) = True Then
                    MyParams.RefreshLanListsInterval = CInt(MyCommand(1))
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    Friend Sub Service_GET_LAN_LIST_REF_INTERVAL(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand As String(), CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(Core_Base.CashierPermission.Administration) = True Then
                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), MyParams.RefreshLanListsInterval.ToString}, False)
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    Friend Sub Service_SET_ANON_STAT(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand As String(), CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(Core_Base.CashierPermission.Administration) = True Then
                    MyParams.AnonymStat = CBool(MyCommand(1))
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    Friend Sub Service_RESET_SMOTRESHKA_LOGIN(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand As String(), CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(Core_Base.CashierPermission.Administration) = True Then
                    Dim Usr As User = FindIndexCore.FindUSRindexFromShortGUID(CLng(MyCommand(1)))
                    If IsNothing(Usr) = False Then
                        WriteActionLog(InitiatorAction.ClientResetSmotreshkaLogin, InitiatorType.Cashier, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")
                        With Usr.Billing
                            .SmotreshkaLogin = ""
                            .SmotreshkaUserID = ""
                        End With
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    Friend Sub Service_GET_BINARY_DATA_NAMES(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand As String(), CIND As Settings.CashierInfo)
        Try
            Dim MyAnswer As New StringBuilder
            If IsNothing(CIND) = False Then
                For i As Integer = MyParams.BinaryData.Count - 1 To 0 Step -1
                    If MyParams.BinaryData(i).CashierGUID = CIND.GUID Then
                        AddArgsToString(MyAnswer, {MyParams.BinaryData(i).Name})
                    End If
                Next
            End If
            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), MyAnswer.ToString}, False)
        Catch ex As Exception
            ErrorToLog(ex)
            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), ""}, False)
        End Try
    End Sub
    Friend Sub Service_REMOVE_BINARY_DATA(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand As String(), CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                For i As Integer = MyParams.BinaryData.Count - 1 To 0 Step -1
                    If MyParams.BinaryData(i).CashierGUID = CIND.GUID Then
                        If MyParams.BinaryData(i).Name = MyCommand(2) Then
                            MyParams.BinaryData.RemoveAt(i)
                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), False.ToString}, False)
                            Exit Sub
                        End If
                    End If
                Next
                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), False.ToString}, False)
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), False.ToString}, False)
        End Try
    End Sub
    Friend Sub Service_GET_BINARY_DATA(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand As String(), CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                For i As Integer = MyParams.BinaryData.Count - 1 To 0 Step -1
                    If MyParams.BinaryData(i).CashierGUID = CIND.GUID Then
                        If MyParams.BinaryData(i).Name = MyCommand(2) Then
                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), SLC3.GetBinaryDataXMLstring(MyParams.BinaryData(i))}, False)
                            Exit Sub
                        End If
                    End If
                Next
                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), ""}, False)
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), False.ToString}, False)
        End Try
    End Sub
    Friend Sub Service_SET_BINARY_DATA(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand As String(), CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                For i As Integer = MyParams.BinaryData.Count - 1 To 0 Step -1
                    If MyParams.BinaryData(i).CashierGUID = CIND.GUID Then
                        If MyParams.BinaryData(i).Name = MyCommand(2) Then
                            MyParams.BinaryData(i).Data = MyCommand(3)
                            GoTo ExitFromAddBinaryData
                        End If
                    End If
                Next
                If MyCommand(2).Length > 0 Then MyParams.BinaryData.Add(New Settings.BinaryDataInfo(CIND.GUID, MyCommand(2), MyCommand(3)))
ExitFromAddBinaryData:
                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True.ToString}, False)
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), False.ToString}, False)
        End Try
    End Sub
    Friend Sub Service_REFRESH_TOPONYMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand As String(), CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                NeedToResend_Toponyms = True
                Dim ti As New Waiter_BG(ConnectedTerminal, MyCommand)
                Dim th As New Thread(AddressOf ti.Go)
                th.Start()
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    Friend Sub Service_REMOVE_SCHEDULED_PAY(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand As String(), CIND As Settings.CashierInfo)
        Try
            If MyCommand.Length > 1 Then
                If IsNothing(CIND) = False Then
                    Dim Usr As User
                    Dim Y As Integer
                    Dim ind As Integer = -1
                    If ConnectedTerminal.ConnectionType <> Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                        If CIND.CheckPermission(Core_Base.CashierPermission.EditMoneyStat) And CIND.CheckPermission(Core_Base.CashierPermission.ChangeBallance) Then
                            If MyCommand(3) = "0" Then
                                Usr = FindIndexCore.FindUSRindexFromShortGUID(CLng(MyCommand(1)), , , ind)
                                If IsNothing(Usr) = False Then
                                    If (CIND.LinkedObjects.IndexOf(Usr.Billing.Tarif.GUID) > -1) Or (CIND.LinkedObjects.IndexOf(Usr.Billing.Group.GUID) > -1) Or (CIND.CheckPermission(Core_Base.CashierPermission.Administration) And Usr.Billing.Tarif.GUID = NullTarif.GUID And Usr.Billing.Group.GUID = NullGroup.GUID) Then
                                        Dim SchedID As Integer = CInt(MyCommand(2))
                                        For Y = Usr.Billing.ScheduledPaying.Count - 1 To 0 Step -1
                                            If IsNothing(Usr.Billing.ScheduledPaying(Y)) = False Then
                                                If Usr.Billing.ScheduledPaying(Y).GUID = SchedID Then
                                                    WriteActionLog(InitiatorAction.ClientScheduledPaymentRemove, InitiatorType.Cashier, CIND.GUID, Usr.Autorize.ShortGUID, Usr.Billing.ScheduledPaying(Y).GUID, Usr.Billing.ScheduledPaying(Y).Comment)
                                                    Usr.Billing.ScheduledPaying.RemoveAt(Y)
                                                    Exit For
                                                End If
                                            End If
                                        Next
                                    End If
                                End If
                            Else
                                Dim mAcc As Settings.MoneyAccountInfo
                                mAcc = FindIndexCore.FindMoneyAccountFromGUID(CLng(MyCommand(1)))
                                If IsNothing(mAcc) = False Then
                                    Dim SchedID As Integer = CInt(MyCommand(2))
                                    For Y = mAcc.ScheduledPaying.Count - 1 To 0 Step -1
                                        If IsNothing(mAcc.ScheduledPaying(Y)) = False Then
                                            If mAcc.ScheduledPaying(Y).GUID = SchedID Then
                                                WriteActionLog(InitiatorAction.ClientScheduledPaymentRemove, InitiatorType.Cashier, CIND.GUID, mAcc.GUID, mAcc.ScheduledPaying(Y).GUID, mAcc.ScheduledPaying(Y).Comment)
                                                mAcc.ScheduledPaying.RemoveAt(Y)
                                                NeedToResend_MoneyAccounts = True
                                                Exit For
                                            End If
                                        End If
                                    Next
                                End If
                            End If
                        End If
                    Else
                        If CIND.CheckPermission(Core_Base.CashierPermission.EditMoneyStat) And CIND.CheckPermission(Core_Base.CashierPermission.ChangeBallance) Then
                            Usr = FindIndexCore.FindUSRindexFromShortGUID(CLng(MyCommand(2)), , , ind)
                            If IsNothing(Usr) = False Then
                                If (CIND.LinkedObjects.IndexOf(Usr.Billing.Tarif.GUID) > -1) Or (CIND.LinkedObjects.IndexOf(Usr.Billing.Group.GUID) > -1) Or (CIND.CheckPermission(Core_Base.CashierPermission.Administration) And Usr.Billing.Tarif.GUID = NullTarif.GUID And Usr.Billing.Group.GUID = NullGroup.GUID) Then
                                    Dim SchedID As Integer = CInt(MyCommand(3))
                                    For Y = Usr.Billing.ScheduledPaying.Count - 1 To 0 Step -1
                                        If IsNothing(Usr.Billing.ScheduledPaying(Y)) = False Then
                                            If Usr.Billing.ScheduledPaying(Y).GUID = SchedID Then
                                                WriteActionLog(InitiatorAction.ClientScheduledPaymentEdit, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, Usr.Billing.ScheduledPaying(Y).GUID, Usr.Billing.ScheduledPaying(Y).Comment)
                                                Usr.Billing.ScheduledPaying.RemoveAt(Y)
                                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True.ToString}, False)
                                                Exit For
                                            End If
                                        End If
                                    Next
                                Else
                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)}, False)
                                End If
                            Else
                                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Client not found!"}, False)
                            End If
                        Else
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)}, False)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace}, False)
            End If
        End Try
    End Sub
    Friend Sub Service_EDIT_SCHEDULED_PAY(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand As String(), CIND As Settings.CashierInfo)
        Try
            If ConnectedTerminal.ConnectionType <> Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                Service_ADD_SCHEDULED_PAY(ConnectedTerminal, SBG, MyCommand, CIND)
                Exit Sub
            End If
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(Core_Base.CashierPermission.EditMoneyStat) Then
                    Dim Usr As User
                    Dim ind As Integer = -1
                    Usr = FindIndexCore.FindUSRindexFromShortGUID(CLng(MyCommand(2)), , , ind)
                    If IsNothing(Usr) = False Then
                        If (CIND.LinkedObjects.IndexOf(Usr.Billing.Tarif.GUID) > -1) Or (CIND.LinkedObjects.IndexOf(Usr.Billing.Group.GUID) > -1) Or (CIND.CheckPermission(Core_Base.CashierPermission.Administration) And Usr.Billing.Tarif.GUID = NullTarif.GUID And Usr.Billing.Group.GUID = NullGroup.GUID) Then
                            Dim ParamID As Integer = CInt(MyCommand(4))
                            Dim SchedID As Integer = CInt(MyCommand(3))
                            For i As Integer = Usr.Billing.ScheduledPaying.Count - 1 To 0 Step -1
                                If IsNothing(Usr.Billing.ScheduledPaying(i)) = False Then
                                    If Usr.Billing.ScheduledPaying(i).GUID = SchedID Then
                                        WriteActionLog(InitiatorAction.ClientScheduledPaymentEdit, InitiatorType.Cashier, CIND.GUID, Usr.Autorize.ShortGUID, Usr.Billing.ScheduledPaying(i).GUID, Usr.Billing.ScheduledPaying(i).Comment)

                                        Select Case ParamID
                                            Case 0
                                                Usr.Billing.ScheduledPaying(i).PayDate = DateFromBinary(CLng(MyCommand(5)))
                                            Case 1
                                                Usr.Billing.ScheduledPaying(i).PaySize = CSng(MyCommand(5).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                                            Case 2
                                                Usr.Billing.ScheduledPaying(i).Comment = MyCommand(5)
                                            Case 3
                                                Usr.Billing.ScheduledPaying(i).PeriodType = CInt(MyCommand(5))
                                        End Select
                                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True.ToString}, False)

                                        'recalc ballance
                                        Dim DaysInLastMonthWithNegativeBallance As New List(Of DateTime)
                                        Dim DaysInLastMonthWithPositiveBallance As New List(Of DateTime)

                                        DaysInLastMonthWithNegativeBallance.AddRange(Usr.Billing.DaysInLastMonthWithNegativeBallance2)
                                        DaysInLastMonthWithPositiveBallance.AddRange(Usr.Billing.DaysInLastMonthWithPositiveBallance2)

                                        Usr.Billing.ScheduledPaying(i).PlannedPaySize = Core_Base.BG_Fee.ProcessNewFee(Usr.Billing.ScheduledPaying(i), DaysInLastMonthWithNegativeBallance, DaysInLastMonthWithPositiveBallance)

                                        'ДОБАВЛЯЕМ ВЫСТАВЛЕНИЕ СЛЕДУЮЩЕЙ ОПЛАТЫ В STACK
                                        Dim ts As Settings.TriggerStackInfo
                                        Try
                                            For TSindex As Integer = Core_Base.MyParams.TriggerStack.Count - 1 To 0 Step -1
                                                Dim me_ts As Settings.TriggerStackInfo = Core_Base.MyParams.TriggerStack(TSindex)
                                                If IsNothing(me_ts) = False Then
                                                    If IsNothing(me_ts.Usr) = False Then
                                                        If me_ts.Usr.Autorize.ShortGUID = Usr.Autorize.ShortGUID Then
                                                            If me_ts.TriggerGUID = 123456789 Then
                                                                GoTo ExitFromAddToTS0
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            Next
                                        Catch ex As Exception
                                        End Try
                                        ts = New Settings.TriggerStackInfo(123456789, Usr, Settings.ScritStackObjectType.Other, 0, Nothing, Nothing)
                                        If IsNothing(ts) = False Then Core_Base.MyParams.TriggerStack.Add(ts)
                                        Core_Base.BG_Fee.ShortCycle = True
ExitFromAddToTS0:
                                        'ДОБАВЛЯЕМ ВЫСТАВЛЕНИЕ СЛЕДУЮЩЕЙ ОПЛАТЫ В STACK

                                        GoTo ExitFromEditScheduledPay
                                    End If
                                End If
                            Next
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Scheduled pay not found!"}, False)
ExitFromEditScheduledPay:
                        Else
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)}, False)
                        End If
                    Else
                        SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Client not found!"}, False)
                    End If
                Else
                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)}, False)
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
End Module
End Namespace
