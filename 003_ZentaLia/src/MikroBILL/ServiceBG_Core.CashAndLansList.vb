' Handles cashier terminal commands that change user balances and that create or replace LAN
' lists. The two set-cash commands pass the whole command to a Waiter_BG started on its own thread
' and return at once. The add-cash command checks permission and the waiter state, then reads the
' command in seven-field records and calls AddCash once per user. The LAN-list handler parses an
' XML list, stores it in MyParams.LansList, and queues a per-router edit plus a lists-only sync
' action on each affected router. It then sets NeedToSync on those routers and NeedToResend_Lans,
' while errors are logged and API-engine terminals get a WAITER_BAD reply.
Namespace ZentaLia
Partial Module ServiceBG_Core

    ''' <summary>
    ''' The work runs on a new thread and the handler returns without waiting, so it sends no reply
    ''' of its own. Waiter_BG gets the terminal and the full command, with Nothing as its third
    ''' argument. Only a failure to create or start the thread reaches the Catch.
    ''' </summary>
    Friend Sub Service_USERS_SET_CASH(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As CashierInfo)
        Try
            Dim xw As New Waiter_BG(ConnectedTerminal, MyCommand, Nothing)
            Dim thW As New Threading.Thread(AddressOf xw.Go)
            thW.Start()
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub
    ''' <summary>
    ''' Same body as Service_USERS_SET_CASH, so any difference between the two commands comes from
    ''' the content of MyCommand as read by Waiter_BG.
    ''' </summary>
    Friend Sub Service_USERS_SET_CASH_DIFF(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As CashierInfo)
        Try
            Dim xw As New Waiter_BG(ConnectedTerminal, MyCommand, Nothing)
            Dim thW As New Threading.Thread(AddressOf xw.Go)
            thW.Start()
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub
    '1                                                                   2
    'USERS+ADD+CASH+
    '['0=GUID_Пользователя(long)_1_
    'Кол-во_вносимых_денег(float)_2_
    'ЭТО_АВАНС?_ИЛИ_ЗАЧЁТ_ОТ_БАЛАНСА?(Boolean)_3_
    'ЭТО_ЗАЧЁТ_ДЕНЕГ_ОТ_КОМИССИОННЫХ_ЗА_ПРОДАННЫЕ_ТАЛОНЫ?(Boolean)_4_
    'Описание(string)_5_
    'IgnoreBalance(Boolean)_6_]@7
    'УНИКАЛЬНЫЙ_НОМЕР_КЛИЕНТА
    Friend Sub Service_USERS_ADD_CASH(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As CashierInfo)
        Try
            ' Index 1 holds the waiter key that is echoed in every reply. With a shorter command,
            ' or with no cashier, nothing is sent back.
            If MyCommand.Length > 1 Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.ChangeBallance) Then
                        Try
                            Dim CashierChecked As Boolean = False
                            ' When CheckWaiter fails, an API-engine terminal gets WAITER with True
                            ' and the handler stops. Any other terminal falls through with
                            ' CashierChecked still False, gets the same WAITER reply from the Else
                            ' branch below, and no cash is added.
                            If Not CheckWaiter(MyCommand(1), CIND) Then
                                If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                    Exit Sub
                                End If
                            Else
                                CashierChecked = True
                            End If
                            If CashierChecked Then
                                ' Records are 7 fields wide and start at index 2. For example,
                                ' with Length 16, records start at i = 2 and i = 9. A trailing
                                ' record runs only when it holds at least its first six fields.
                                For i As Integer = 2 To MyCommand.Length - 6 Step 7
                                    ' The amount field is normalised to GoodDecimalSeparator
                                    ' before it is passed to AddCash, so either separator is
                                    ' accepted in the command.
                                    MyCommand(i + 1) = MyCommand(i + 1).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                    ' The user field is converted implicitly to Long. A
                                    ' non-numeric value throws into the inner Catch, which logs it
                                    ' and replies WAITER_BAD, so the records after it are not
                                    ' processed.
                                    Dim UserNumber As Long = MyCommand(i)
                                    Dim USR As User = FindIndexCore.FindUSRindexFromShortGUID(UserNumber, 0, Nothing, -1)
                                    If Not IsNothing(USR) Then
                                        ' Cash is applied only when the user's MoneyAccount is 0
                                        ' or MyParams.CashFromUsersToMoneyAcc is set. Otherwise
                                        ' the record is skipped and no reply is sent for it.
                                        Dim FromUsersCash As Boolean = (USR.Billing.MoneyAccount = 0 Or MyParams.CashFromUsersToMoneyAcc)
                                        If FromUsersCash Then
                                            Dim zFiscal As Boolean = True
                                            ' The fiscal flag is the optional seventh field and is
                                            ' used only when present, numeric and equal to 0 or 1;
                                            ' otherwise it stays True. For example, with Length 15
                                            ' the second record starts at i = 9, so i + 6 = 15 is
                                            ' past the end and that record keeps True.
                                            If MyCommand.Length > i + 6 Then
                                                If IsNumeric(MyCommand(i + 6)) Then
                                                    If Int(MyCommand(i + 6)) >= 0 And Int(MyCommand(i + 6)) <= 1 Then
                                                        zFiscal = MyCommand(i + 6)
                                                    End If
                                                End If
                                            End If
                                            AddCash(USR, MyCommand(i + 1), MyCommand(i + 2), MyCommand(i + 3), MyCommand(i + 4), Nothing, CIND, MyCommand(i + 5), -1, True, Int(zFiscal), ConnectedTerminal)
                                            ' One WAITER reply goes out per applied record, so a
                                            ' command with several records can produce several
                                            ' replies with the same key. The message is built as
                                            ' one string with ChrW(1) between fields, with no
                                            ' argument array.
                                            SBG.Send(ConnectedTerminal, "WAITER" + ChrW(1) + MyCommand(1) + ChrW(1) + CStr(True), Nothing)
                                        Else
                                            Dim oErr As String = ""
                                        End If
                                    Else
                                        ' An unknown user produces a reply only for API-engine
                                        ' terminals, and the loop then continues with the next
                                        ' record.
                                        If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                                            SBG.Send(ConnectedTerminal, "WAITER_BAD" + ChrW(1) + MyCommand(1) + ChrW(1) + "Unknown client!", Nothing)
                                        End If
                                    End If
                                Next
                            Else
                                SBG.Send(ConnectedTerminal, "WAITER" + ChrW(1) + MyCommand(1) + ChrW(1) + CStr(True), Nothing)
                            End If
                        Catch ex As Exception
                            ErrorToLog(ex, "", False, False, False)
                            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                                SBG.Send(ConnectedTerminal, "WAITER_BAD" + ChrW(1) + MyCommand(1) + ChrW(1) + ex.Message & NewLineConst & ex.StackTrace, Nothing)
                            End If
                        End Try
                    Else
                        If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            ' The denied reply carries the cashier login, formatted into
                            ' Strings(1125).
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Reads the list XML from MyCommand(1). Without a cashier or ProcessLanLists permission
    ''' nothing happens and nothing is replied, and no reply is sent on success either.
    ''' </summary>
    Friend Sub Service_ADD_LANS_LIST(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.ProcessLanLists) Then
                    'net+add+lan+list+<xml>
                    If MyCommand.Length > 1 Then
                        Dim MyCommandStr As String = MyCommand(1)
                        Dim xDoc As New Xml.XmlDocument
                        ' LoadXml throws on malformed text. That lands in the Catch, which yields
                        ' WAITER_BAD for API-engine terminals.
                        xDoc.LoadXml(MyCommandStr)
                        Dim tlist As New List(Of Int64)
                        ' tlist is handed to the parser and afterwards read as a list of router
                        ' GUIDs. A Nothing result skips all the remaining work.
                        Dim STIfromXML As LanListInfo = SLC2.GetLanListFromXML(xDoc.FirstChild, False, tlist)
                        If Not IsNothing(STIfromXML) Then
                            ' The parsed list is matched to a stored one by GUID; -1 means the
                            ' list is new.
                            Dim iFind As Int32 = FindLanIndexFromGUID(STIfromXML.GUID)
                            ' When an IsBadHosts list replaces a stored one, the stored LanText
                            ' and IpRanges are kept instead of the parsed ones. Every other parsed
                            ' list has ProcessBad run on it instead.
                            If STIfromXML.IsBadHosts Then
                                If iFind > -1 Then
                                    STIfromXML.LanText = MyParams.LansList(iFind).LanText
                                    STIfromXML.IpRanges = MyParams.LansList(iFind).IpRanges
                                End If
                            Else
                                STIfromXML.ProcessBad()
                            End If
                            ' Command holds new name, old name, text and GUID. For a new list both
                            ' names are the new name. For an edit, the old name is read before the
                            ' stored entry is overwritten, which is why that read comes first.
                            Dim Command As String() = Nothing
                            If iFind < 0 Then
                                Command = {STIfromXML.Name, STIfromXML.Name, STIfromXML.LanText, CStr(STIfromXML.GUID)}
                                WriteActionLog(InitiatorAction.LanListAdd, InitiatorType.Cashier, CIND.GUID, STIfromXML.GUID, 0, STIfromXML.Name, "", "")
                                MyParams.LansList.Add(STIfromXML)
                            Else
                                WriteActionLog(InitiatorAction.LanListEdit, InitiatorType.Cashier, CIND.GUID, STIfromXML.GUID, 0, STIfromXML.Name, "", "")
                                Command = {STIfromXML.Name, MyParams.LansList(iFind).Name, STIfromXML.LanText, CStr(STIfromXML.GUID)}
                                MyParams.LansList(iFind) = STIfromXML
                            End If
                            MyParams.LastRefHostIPs = Nothing
                            BG_Worker.CheckToResolveHosts()

                            Dim mt_2_edit As New List(Of MikroTikObjects)
                            For ilan As Integer = STIfromXML.LinkedToTik.Count - 1 To 0 Step -1
                                For j As Integer = MyParams.MTikObjects.Count - 1 To 0 Step -1
                                    Dim ConnectedMikroTik As MikroTikObjects = MyParams.MTikObjects(j)
                                    ' A router without sync state gets one on demand, with its own
                                    ' MT_Controller, so the MT_Sync checks below find it set.
                                    If IsNothing(ConnectedMikroTik.MT_Sync) Then ConnectedMikroTik.MT_Sync = New SyncStates With {.Back_MT_Controller = New MT_Controller(ConnectedMikroTik)}
                                    Dim elem = ConnectedMikroTik.MyConnection
                                    If Not IsNothing(elem) Then
                                        If elem.Enabled Then
                                            ' A router qualifies when its connection is enabled
                                            ' and its GUID is in LinkedToTik, or when LinkedToTik
                                            ' contains 12211221122112, which then matches every
                                            ' enabled router.
                                            If STIfromXML.LinkedToTik.IndexOf(elem.GUID) > -1 Or STIfromXML.LinkedToTik.IndexOf(12211221122112) > -1 Then
                                                For ilst = ConnectedMikroTik.Mikro.LansListToEdit.Count - 1 To 0 Step -1
                                                    ' A queued edit for this list name already exists on
                                                    ' this router, so that entry keeps its old name, takes
                                                    ' the newer text, and the jump moves on to the next router.
                                                    If ConnectedMikroTik.Mikro.LansListToEdit(ilst)(0) = Command(0) Then
                                                        ConnectedMikroTik.Mikro.LansListToEdit(ilst) = {Command(0), ConnectedMikroTik.Mikro.LansListToEdit(ilst)(1), If(STIfromXML.IsBadHosts, STIfromXML.LanText, Command(2)), Command(3)}
                                                        GoTo NextConnectedLAn
                                                    End If
                                                Next
                                                ' If no queued edit has that name, a new one is
                                                ' appended. The router is then given the
                                                ' OnlyLansLists action once and collected once in
                                                ' mt_2_edit.
                                                ConnectedMikroTik.Mikro.LansListToEdit.Add({Command(0), Command(1), If(STIfromXML.IsBadHosts, STIfromXML.LanText, Command(2)), Command(3)})
                                                If Not IsNothing(ConnectedMikroTik.MT_Sync) Then
                                                    If ConnectedMikroTik.MT_Sync.OnlyActionList.IndexOf(SyncStates.SyncActions.OnlyLansLists) < 0 Then ConnectedMikroTik.MT_Sync.OnlyActionList.Add(SyncStates.SyncActions.OnlyLansLists)
                                                    If mt_2_edit.IndexOf(ConnectedMikroTik) < 0 Then mt_2_edit.Add(ConnectedMikroTik)
                                                End If
                                            End If
                                        End If
                                    End If
NextConnectedLAn:
                                Next
                            Next
                            ' If tlist holds 12211221122112, that value is replaced by the GUID of
                            ' every entry in MyParams.ConnectParams, so the next loop covers all
                            ' of them.
                            If tlist.IndexOf(12211221122112) > -1 Then
                                tlist.Remove(12211221122112)
                                For ktikx As Integer = MyParams.ConnectParams.Count - 1 To 0 Step -1
                                    Dim elem = MyParams.ConnectParams(ktikx)
                                    tlist.Add(elem.GUID)
                                Next
                            End If
                            ' Routers named in tlist but absent from LinkedToTik get the same
                            ' queued edit, provided their connection is found and enabled.
                            For itik As Integer = tlist.Count - 1 To 0 Step -1
                                If STIfromXML.LinkedToTik.IndexOf(tlist(itik)) < 0 Then
                                    Dim con As Connection = FindTikIndexFromGUID2(tlist(itik))
                                    If Not IsNothing(con) Then
                                        If con.Enabled Then
                                            ' Unlike the first pass, MT_Sync is not created here.
                                            ' A router without one gets the queued edit but is
                                            ' neither given a sync action nor put in mt_2_edit.
                                            Dim ConnectedMikroTik As MikroTikObjects = FindTikIndexFromGUID3(tlist(itik))
                                            If Not IsNothing(ConnectedMikroTik) Then
                                                For ilst = ConnectedMikroTik.Mikro.LansListToEdit.Count - 1 To 0 Step -1
                                                    ' This is the same merge as in the first pass, and
                                                    ' the jump continues with the next tlist entry.
                                                    If ConnectedMikroTik.Mikro.LansListToEdit(ilst)(0) = Command(0) Then
                                                        ConnectedMikroTik.Mikro.LansListToEdit(ilst) = {Command(0), ConnectedMikroTik.Mikro.LansListToEdit(ilst)(1), If(STIfromXML.IsBadHosts, STIfromXML.LanText, Command(2)), Command(3)}
                                                        GoTo NextConnectedLAn_xtix
                                                    End If
                                                Next
                                                ConnectedMikroTik.Mikro.LansListToEdit.Add({Command(0), Command(1), If(STIfromXML.IsBadHosts, STIfromXML.LanText, Command(2)), Command(3)})
                                                If Not IsNothing(ConnectedMikroTik.MT_Sync) Then
                                                    If ConnectedMikroTik.MT_Sync.OnlyActionList.IndexOf(SyncStates.SyncActions.OnlyLansLists) < 0 Then ConnectedMikroTik.MT_Sync.OnlyActionList.Add(SyncStates.SyncActions.OnlyLansLists)
                                                    If mt_2_edit.IndexOf(ConnectedMikroTik) < 0 Then mt_2_edit.Add(ConnectedMikroTik)
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
NextConnectedLAn_xtix:

                            Next
                            ' Only routers collected above can be flagged. Each of them had
                            ' OnlyLansLists added, so their action list is non-empty when checked
                            ' here.
                            For Each nMT In mt_2_edit
                                If nMT.MT_Sync.OnlyActionList.Count > 0 Then nMT.NeedToSync = True
                            Next

                            ' NeedToResend_Lans is set even when no router was queued.
                            NeedToResend_Lans = True

                            '#RELOAD_LANS_FROM_CASHIER
                        End If
                    End If

                End If
            End If

        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})

        End Try
    End Sub

End Module
End Namespace
