' Handles service commands from connected terminals. Every handler gets the terminal, the
' ServiceBG used to reply, the split command array and the cashier, and it does nothing useful
' when the cashier is Nothing. Most handlers then check permissions, read or change the shared
' MyParams settings or a client's or money account's billing data, and answer through SBG.Send
' with "WAITER" or "WAITER_BAD", usually echoing MyCommand(1) as the first reply argument. The
' commands cover good-hosts settings, browsing server folders and drives, the LAN list refresh
' interval, the anonymous statistics flag, named per-cashier binary data, a toponym refresh and
' removing or editing scheduled payments. Exceptions are caught and logged, and some handlers also
' send a reply after an exception.
Imports System.Text
Imports MikroBILL.Settings.ConnectedTerminalInfo

Namespace ZentaLia
Partial Module ServiceBG_Core

    ''' <summary>
    ''' Fields are read by position from MyCommand(1) to MyCommand(10), and index 6 is skipped.
    ''' CBool accepts numeric text, so the "-1" that Int(True) gives in the GET reply reads back as
    ''' True. If the array is too short, the fields before the missing index are already assigned,
    ''' and the resets below do not run.
    ''' </summary>
    Friend Sub Service_SET_GOODHOSTS_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                'Only with critical permission
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Try
                        With MyParams
                            .ImportGoodHosts = CBool(MyCommand(1))
                            .GoodHost_Operator = MyCommand(2)
                            .GoodHost_INN = MyCommand(3)
                            .GoodHost_OGRN = MyCommand(4)
                            .GoodHost_Email = MyCommand(5) 'Commands(6) 'пароль прячем
                            .GoodHosts_PEM_FilePath = MyCommand(7)
                            .NewGoodHostsWithoutDomains = CBool(MyCommand(8))
                            .NewGoodHostsWithoutIPs = CBool(MyCommand(9))
                            .NewGoodHostsAlgoritm = CBool(MyCommand(10))

                            ' Clears the error flag and both last-check timestamps, so no read
                            ' state from the previous settings stays behind once new values are
                            ' stored.
                            MyParams.GoodHostError = False
                            MyParams.LastGoodHostsReadTime = Nothing
                            BG_Worker.PrevCheckGoodHosts = Nothing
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
    ''' Sends the current good-hosts settings back as a SET_GOODHOSTS_PARAMS message with the same
    ''' field order that the SET handler reads. A separate WAITER message with True then
    ''' acknowledges the request tag in MyCommand(1).
    ''' </summary>
    Friend Sub Service_GET_GOODHOSTS_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                'Only with critical permission
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim SLBd As New Text.StringBuilder
                    Try
                        With MyParams
                            ' The empty sixth argument fills the slot that the SET handler skips,
                            ' which keeps every later field at the index that handler expects.
                            ' Booleans go through Int, so True travels as -1 and False as 0.
                            AddArgsToString(SLBd, Int(.ImportGoodHosts), .GoodHost_Operator, .GoodHost_INN, .GoodHost_OGRN, .GoodHost_Email, "", .GoodHosts_PEM_FilePath, Int(.NewGoodHostsWithoutDomains), Int(.NewGoodHostsWithoutIPs), Int(.NewGoodHostsAlgoritm))
                            SBG.Send(ConnectedTerminal, "SET_GOODHOSTS_PARAMS", SLBd.ToString)
                            SBG.Send(ConnectedTerminal, "WAITER", MyCommand(1), True)
                        End With
                    Catch ex As Exception
                        ' The catch sends WAITER_BAD, so the request tag always gets an answer
                        ' once the permission check has passed.
                        SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1))
                    End Try
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Lists a server folder for an administrator: MyCommand(2) is the path, passed through
    ''' PreparePath, and MyCommand(3) holds file masks separated by "|". Each record has three
    ''' fields and ends with "|". Folders come first as "1|name||", with an empty size field, and
    ''' files follow as "0|name|length|". For example, a subfolder logs and a 120-byte a.txt under
    ''' mask "*.txt" give "1|logs||0|a.txt|120|".
    ''' </summary>
    Friend Sub Service_GET_OBJECTS_FROM_PATH(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                'Only with critical permission
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim SLBd As New Text.StringBuilder
                    Try
                        Dim CurPath As String = PreparePath(MyCommand(2))
                        Dim di As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(CurPath)
                        Dim dis() As System.IO.DirectoryInfo = di.GetDirectories
                        For Each CurSubdir As IO.DirectoryInfo In dis
                            SLBd.Append("1" + "|" + CurSubdir.Name + "||")
                        Next
                        ' Masks are applied one after another with no merging, so a file that
                        ' matches two masks is listed twice.
                        For Each Mask As String In MyCommand(3).Split("|"c)
                            Dim fis() As System.IO.FileInfo = di.GetFiles(Mask)
                            For Each CurFile As IO.FileInfo In fis
                                SLBd.Append("0" + "|" + CurFile.Name + "|" + CStr(CurFile.Length) + "|")
                            Next
                        Next
                        SBG.Send(ConnectedTerminal, "WAITER", MyCommand(1), SLBd.ToString)
                    Catch ex As Exception
                        ' A missing folder, a denied access or a bad mask ends here with
                        ' WAITER_BAD for the request tag.
                        SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1))
                    End Try
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Replies with the server's drive roots joined by "|", for example "C:\|D:\".
    ''' </summary>
    Friend Sub Service_GET_REMOTE_LOGICAL_DRIVES(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                'Only with critical permission
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim SLBd As New Text.StringBuilder
                    Try
                        SLBd.Append(Join(System.IO.Directory.GetLogicalDrives, "|"))
                        SBG.Send(ConnectedTerminal, "WAITER", MyCommand(1), SLBd.ToString)
                    Catch ex As Exception
                        SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), "")
                    End Try
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Stores the refresh interval from MyCommand(1). No reply is sent, and text that CInt cannot
    ''' convert only gets logged, leaving the old value in place.
    ''' </summary>
    Friend Sub Service_SET_LAN_LIST_REF_INTERVAL(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    MyParams.RefreshLanListsInterval = CInt(MyCommand(1))
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Replies only to administrators. Other cashiers get no answer at all, not even WAITER_BAD.
    ''' </summary>
    Friend Sub Service_GET_LAN_LIST_REF_INTERVAL(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    SBG.Send(ConnectedTerminal, "WAITER", MyCommand(1), CStr(MyParams.RefreshLanListsInterval))
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the anonymous statistics flag from MyCommand(1) through CBool. No reply is sent.
    ''' </summary>
    Friend Sub Service_SET_ANON_STAT(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                'Only with critical permission
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    MyParams.AnonymStat = CBool(MyCommand(1))
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' MyCommand(1) is the client's short GUID. The action is logged before both stored values are
    ''' cleared, and an unknown client or a missing permission ends silently with no reply.
    ''' </summary>
    Friend Sub Service_RESET_SMOTRESHKA_LOGIN(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim hClientHash As Int64 = CLng(MyCommand(1))
                    Dim ClientIDX As User = FindUSRindexFromShortGUID(hClientHash, 0, Nothing, -1)
                    If Not IsNothing(ClientIDX) Then
                        WriteActionLog(InitiatorAction.ClientResetSmotreshkaLogin, InitiatorType.Cashier, CIND.GUID, ClientIDX.Autorize.ShortGUID, 0, ClientIDX.Autorize.Client, "", "")
                        ClientIDX.Billing.SmotreshkaLogin = ""
                        ClientIDX.Billing.SmotreshkaUserID = ""
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    Friend Sub Service_GET_BINARY_DATA_NAMES(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Dim SLB As New Text.StringBuilder
        Try
            If Not IsNothing(CIND) Then
                ' Names are collected from this cashier's own entries only. They run
                ' newest first, because SET_BINARY_DATA appends new entries. A missing cashier
                ' still gets an empty reply.
                For i As Integer = MyParams.BinaryData.Count - 1 To 0 Step -1
                    If MyParams.BinaryData.Item(i).CashierGUID = CIND.GUID Then
                        AddArgsToString(SLB, MyParams.BinaryData(i).Name)
                    End If
                Next
            End If
            SBG.Send(ConnectedTerminal, "WAITER", MyCommand(1), SLB.ToString)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            ' After an error the request tag still gets a WAITER reply, with an empty name list.
            SBG.Send(ConnectedTerminal, "WAITER", MyCommand(1), "")
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the cashier's entry whose name equals MyCommand(2). The scan runs from the end, so
    ''' if names repeat, only the most recently added entry is removed.
    ''' </summary>
    Friend Sub Service_REMOVE_BINARY_DATA(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                For i As Integer = MyParams.BinaryData.Count - 1 To 0 Step -1
                    If MyParams.BinaryData.Item(i).CashierGUID = CIND.GUID Then
                        If MyParams.BinaryData.Item(i).Name = MyCommand(2) Then
                            MyParams.BinaryData.RemoveAt(i)
                            ' The reply is False whether the entry was removed or not found, so
                            ' the terminal cannot tell the two cases apart. A Nothing cashier gets
                            ' no reply.
                            SBG.Send(ConnectedTerminal, "WAITER", MyCommand(1), False)
                            Exit Sub
                        End If
                    End If
                Next
                SBG.Send(ConnectedTerminal, "WAITER", MyCommand(1), False)
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            SBG.Send(ConnectedTerminal, "WAITER", MyCommand(1), False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the cashier's newest entry named MyCommand(2), serialised by
    ''' SLC3.GetBinaryDataXMLstring. An unknown name gives an empty string, and an exception gives
    ''' False.
    ''' </summary>
    Friend Sub Service_GET_BINARY_DATA(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                For i As Integer = MyParams.BinaryData.Count - 1 To 0 Step -1
                    If MyParams.BinaryData.Item(i).CashierGUID = CIND.GUID Then
                        If MyParams.BinaryData.Item(i).Name = MyCommand(2) Then
                            SBG.Send(ConnectedTerminal, "WAITER", MyCommand(1), SLC3.GetBinaryDataXMLstring(MyParams.BinaryData.Item(i)))
                            Exit Sub
                        End If
                    End If
                Next
                SBG.Send(ConnectedTerminal, "WAITER", MyCommand(1), "")
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            SBG.Send(ConnectedTerminal, "WAITER", MyCommand(1), False)
        End Try
    End Sub

    ''' <summary>
    ''' Updates an existing entry or adds a new one. The newest entry with this cashier and name
    ''' MyCommand(2) gets MyCommand(3) as its data, and otherwise a new entry is appended. Appending
    ''' is what keeps newer entries at the end for the backward scans in the other handlers.
    ''' </summary>
    Friend Sub Service_SET_BINARY_DATA(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                For i As Integer = MyParams.BinaryData.Count - 1 To 0 Step -1
                    If MyParams.BinaryData.Item(i).CashierGUID = CIND.GUID Then
                        If MyParams.BinaryData.Item(i).Name = MyCommand(2) Then
                            MyParams.BinaryData.Item(i).Data = MyCommand(3)
                            SBG.Send(ConnectedTerminal, "WAITER", MyCommand(1), True)
                            Exit Sub
                        End If
                    End If
                Next
                ' An empty name stores nothing, but the reply is still True, just as after a real
                ' save.
                If MyCommand(2).Length > 0 Then
                    MyParams.BinaryData.Add(New Settings.BinaryDataInfo(CIND.GUID, MyCommand(2), MyCommand(3)))
                End If
                SBG.Send(ConnectedTerminal, "WAITER", MyCommand(1), True)
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            SBG.Send(ConnectedTerminal, "WAITER", MyCommand(1), False)
        End Try
    End Sub

    ''' <summary>
    ''' Raises the toponym resend flag and starts a Waiter_BG on a new thread with the command. This
    ''' handler returns without waiting for that thread and sends no reply of its own.
    ''' </summary>
    Friend Sub Service_REFRESH_TOPONYMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                NeedToResend_Toponyms = True
                Dim WBG As New Waiter_BG(ConnectedTerminal, MyCommand, Nothing)
                Dim T As New Threading.Thread(AddressOf WBG.Go)
                T.Start()
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Removes a scheduled payment, and the command layout depends on the terminal type. For
    ''' non-API terminals, MyCommand(1) is the owner id, (2) is the payment GUID and (3) is "0" for
    ''' a client, with any other value meaning a money account. For API terminals, (1) is the
    ''' request tag, (2) is the client's short GUID and (3) is the payment GUID. Both paths need the
    ''' EditMoneyStat and ChangeBallance permissions.
    ''' </summary>
    Friend Sub Service_REMOVE_SCHEDULED_PAY(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            ' This only checks that index 1 exists. Both branches read indexes 2 and 3, so a
            ' shorter array throws and ends in the catch below.
            If MyCommand.Length > 1 Then
                If Not IsNothing(CIND) Then
                    Dim ClientIDX As User
                    If ConnectedTerminal.ConnectionType <> ConnectionTypeInfo.API_Engine Then
                        If CIND.CheckPermission(CashierPermission.EditMoneyStat) And CIND.CheckPermission(CashierPermission.ChangeBallance) Then
                            If MyCommand(3) = "0" Then
                                ClientIDX = FindUSRindexFromShortGUID(CLng(MyCommand(1)), 0, Nothing, -1)
                                If Not IsNothing(ClientIDX) Then
                                    ' Access rule: the cashier must be linked to the client's
                                    ' tariff or group, or be an administrator when the client has
                                    ' both the null tariff and the null group.
                                    If CIND.LinkedObjects.IndexOf(ClientIDX.Billing.Tarif.GUID) > -1 Or
                            CIND.LinkedObjects.IndexOf(ClientIDX.Billing.Group.GUID) > -1 Or
                            (CIND.CheckPermission(CashierPermission.Administration) And
                            ClientIDX.Billing.Tarif.GUID = NullTarif.GUID And
                            ClientIDX.Billing.Group.GUID = NullGroup.GUID) Then
                                        Dim SPGUID% = CInt(MyCommand(2))
                                        ' Only one payment is removed, the last one in the list
                                        ' with this GUID. UpdateUserInWEB runs even when no
                                        ' payment matched.
                                        For Rep As Integer = ClientIDX.Billing.ScheduledPaying.Count - 1 To 0 Step -1
                                            Dim SPs As User.BillingInfo.ScheduledPayingInfo = ClientIDX.Billing.ScheduledPaying.Item(Rep)
                                            If Not IsNothing(SPs) Then
                                                If SPs.GUID = SPGUID Then
                                                    WriteActionLog(InitiatorAction.ClientScheduledPaymentRemove, InitiatorType.Cashier, CIND.GUID, ClientIDX.Autorize.ShortGUID, SPs.GUID, SPs.Comment, "", "")
                                                    ClientIDX.Billing.ScheduledPaying.RemoveAt(Rep)
                                                    Exit For
                                                End If
                                            End If
                                        Next
                                        UpdateUserInWEB(ClientIDX)
                                    End If
                                End If
                            Else
                                ' In the money account branch, NeedToResend_MoneyAccounts is set
                                ' only when a payment was actually removed, and UpdateUserInWEB is
                                ' not called. Non-API terminals get no reply in either branch.
                                Dim MSP As Settings.MoneyAccountInfo = FindMoneyAccountFromGUID(CLng(MyCommand(1)))
                                If Not IsNothing(MSP) Then
                                    Dim SPGUID% = CInt(MyCommand(2))
                                    For Rep As Integer = MSP.ScheduledPaying.Count - 1 To 0 Step -1
                                        Dim SPs As User.BillingInfo.ScheduledPayingInfo = MSP.ScheduledPaying.Item(Rep)
                                        If Not IsNothing(SPs) Then
                                            If SPs.GUID = SPGUID Then
                                                WriteActionLog(InitiatorAction.ClientScheduledPaymentRemove, InitiatorType.Cashier, CIND.GUID, MSP.GUID, SPs.GUID, SPs.Comment, "", "")
                                                MSP.ScheduledPaying.RemoveAt(Rep)
                                                NeedToResend_MoneyAccounts = True
                                                Exit For
                                            End If
                                        End If
                                    Next
                                End If
                            End If
                        End If
                    Else
                        If CIND.CheckPermission(CashierPermission.EditMoneyStat) And CIND.CheckPermission(CashierPermission.ChangeBallance) Then
                            ClientIDX = FindUSRindexFromShortGUID(CLng(MyCommand(2)), 0, Nothing, -1)
                            If Not IsNothing(ClientIDX) Then
                                If CIND.LinkedObjects.IndexOf(ClientIDX.Billing.Tarif.GUID) > -1 Or
                        CIND.LinkedObjects.IndexOf(ClientIDX.Billing.Group.GUID) > -1 Or
                        (CIND.CheckPermission(CashierPermission.Administration) And
                        ClientIDX.Billing.Tarif.GUID = NullTarif.GUID And
                        ClientIDX.Billing.Group.GUID = NullGroup.GUID) Then
                                    ' Payment GUID for the API layout. A True WAITER reply is sent
                                    ' only when a payment is removed, so a payment GUID that
                                    ' matches nothing gets no reply at all.
                                    Dim SPGUID% = CInt(MyCommand(3))
                                    For Rep As Integer = ClientIDX.Billing.ScheduledPaying.Count - 1 To 0 Step -1
                                        Dim SPs As User.BillingInfo.ScheduledPayingInfo = ClientIDX.Billing.ScheduledPaying.Item(Rep)
                                        If Not IsNothing(SPs) Then
                                            If SPs.GUID = SPGUID Then
                                                WriteActionLog(InitiatorAction.ClientScheduledPaymentRemove, InitiatorType.CashierAPI, CIND.GUID, ClientIDX.Autorize.ShortGUID, SPs.GUID, SPs.Comment, "", "")
                                                ClientIDX.Billing.ScheduledPaying.RemoveAt(Rep)
                                                SBG.Send(ConnectedTerminal, "WAITER", MyCommand(1), True)
                                                Exit For
                                            End If
                                        End If
                                    Next
                                    UpdateUserInWEB(ClientIDX)
                                Else
                                    ' Both failed access checks in the API branch reply with
                                    ' resource string 1125, formatted with the cashier's login.
                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin))
                                End If
                            Else
                                SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), "Client not found!")
                            End If
                        Else
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin))
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            ' Only API terminals are sent the exception message and stack trace; other terminals
            ' get nothing after an error.
            If ConnectedTerminal.ConnectionType = ConnectionTypeInfo.API_Engine Then
                SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), ex.Message + NewLineConst + ex.StackTrace)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Edits one field of a client's scheduled payment. Non-API terminals are passed on to
    ''' Service_ADD_SCHEDULED_PAY with the same arguments. For API terminals, MyCommand(2) is the
    ''' client's short GUID, (3) is the payment GUID, (4) is the field number and (5) is the new
    ''' value. Unlike removal, only EditMoneyStat is required.
    ''' </summary>
    Friend Sub Service_EDIT_SCHEDULED_PAY(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If ConnectedTerminal.ConnectionType <> ConnectionTypeInfo.API_Engine Then
                Service_ADD_SCHEDULED_PAY(ConnectedTerminal, SBG, MyCommand, CIND)
                Exit Sub
            End If
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.EditMoneyStat) Then
                    Dim ClientIDX As User = FindUSRindexFromShortGUID(CLng(MyCommand(2)), 0, Nothing, -1)
                    If Not IsNothing(ClientIDX) Then
                        If CIND.LinkedObjects.IndexOf(ClientIDX.Billing.Tarif.GUID) > -1 Or
                        CIND.LinkedObjects.IndexOf(ClientIDX.Billing.Group.GUID) > -1 Or
                        (CIND.CheckPermission(CashierPermission.Administration) And
                        ClientIDX.Billing.Tarif.GUID = NullTarif.GUID And
                        ClientIDX.Billing.Group.GUID = NullGroup.GUID) Then
                            ' Field numbers: 0 is PayDate, from a binary Int64 through
                            ' DateFromBinary; 1 is PaySize, as a Single after the decimal
                            ' separator swap; 2 is Comment; 3 is PeriodType. Any other number
                            ' changes nothing, but it still gets a True reply and the
                            ' recalculation below.
                            Dim PropNum = CInt(MyCommand(4))
                            Dim SPGUID% = CInt(MyCommand(3))
                            For Rep As Integer = ClientIDX.Billing.ScheduledPaying.Count - 1 To 0 Step -1
                                Dim SPs As User.BillingInfo.ScheduledPayingInfo = ClientIDX.Billing.ScheduledPaying.Item(Rep)
                                If Not IsNothing(SPs) Then
                                    If SPs.GUID = SPGUID Then
                                        ' The log entry is written before the change, so for field
                                        ' 2 it records the old comment, not the new one.
                                        WriteActionLog(InitiatorAction.ClientScheduledPaymentEdit, InitiatorType.CashierAPI, CIND.GUID, ClientIDX.Autorize.ShortGUID, SPs.GUID, SPs.Comment, "", "")
                                        If PropNum = 0 Then
                                            SPs.PayDate = DateFromBinary(CLng(MyCommand(5)))
                                        ElseIf PropNum = 1 Then
                                            SPs.PaySize = CSng(MyCommand(5).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                                        ElseIf PropNum = 2 Then
                                            SPs.Comment = MyCommand(5)
                                        ElseIf PropNum = 3 Then
                                            SPs.PeriodType = CType(CInt(MyCommand(5)), User.BillingInfo.ScheduledPayingPeriod)
                                        End If
                                        ' Success is reported before PlannedPaySize is
                                        ' recalculated. An exception during the recalculation is
                                        ' only logged, after the terminal has already received
                                        ' True.
                                        SBG.Send(ConnectedTerminal, "WAITER", MyCommand(1), True)

                                        ' ProcessNewFee gets new copies of the client's two day
                                        ' lists, so any change it makes to the lists does not
                                        ' reach the client's own lists.
                                        Dim DaysInLastMonthWithNegativeBallance2 As New List(Of Date)
                                        Dim DaysInLastMonthWithPositiveBallance2 As New List(Of Date)

                                        DaysInLastMonthWithNegativeBallance2.AddRange(ClientIDX.Billing.DaysInLastMonthWithNegativeBallance2)
                                        DaysInLastMonthWithPositiveBallance2.AddRange(ClientIDX.Billing.DaysInLastMonthWithPositiveBallance2)

                                        ' Recalculates the planned amount with the edited values.
                                        ' System payments are also marked Changed, and
                                        ' BG_Fee.ShortCycle is set for every edit.
                                        SPs.PlannedPaySize = BG_Fee.ProcessNewFee(SPs, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, 0, False, False, 0, True, False, 0, False, False, False, False, False)
                                        If SPs.IsSystemPayment Then SPs.Changed = True
                                        BG_Fee.ShortCycle = True

                                        UpdateUserInWEB(ClientIDX)
                                        Exit Sub
                                    End If
                                End If
                            Next
                            ' Reached only when no payment in the client's list has the requested
                            ' GUID.
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), "Scheduled pay not found!")
                        Else
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin))
                        End If
                    Else
                        SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), "Client not found!")
                    End If
                Else
                    SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin))
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub


End Module
End Namespace
