' Command handlers of the service module that change shared configuration held in memory: money
' accounts, timely-payment discounts, selling points, the IP ranges of DHCP pools, groups and
' tariffs, and the RADIUS attributes of groups and tariffs. Every handler takes the sending
' terminal, the service used to reply, the split command parts and the cashier, and does nothing
' unless that cashier exists and has the needed permission. Edits go to MyParams, UsersArray or
' objects found by GUID, and are then marked with NeedToResend_*, NeedToSync or
' NeedToSync_Config_Finance flags, or written out through WriteWEBConfig and AddToSQLStack. The
' pool and RADIUS handlers answer "WAITER" or "WAITER_BAD" keyed by command part 1. The money
' account and discount handlers carry their payload in part 1 instead, and reply only when an
' exception occurs.
Imports System.Net.Sockets
Imports System.Text
Imports System.Xml.Serialization

Namespace ZentaLia
Partial Module ServiceBG_Core


    ''' <summary>
    ''' Deletes one money account whose GUID is command part 1, unlinks it from every user, logs the
    ''' removal and flags the account list for resending.
    ''' </summary>
    Friend Sub Service_REMOVE_MONEY_ACCOUNT(ByVal ConnectedTerminal As ConnectedTerminalInfo,
                                           ByVal SBG As ServiceBG,
                                           ByVal MyCommand() As String,
                                           ByVal CIND As CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.MoneyAccounts) Then
                    If MyCommand.Length > 1 Then
                        ' CLng throws on a non-numeric part; the catch below then logs it and, for
                        ' API_Engine terminals, replies WAITER_BAD.
                        Dim TempMA As MoneyAccountInfo = FindMoneyAccountFromGUID(CLng(MyCommand(1)))
                        If Not IsNothing(TempMA) Then
                            ' The GUID is kept in a local before the account leaves the list, so
                            ' the user loop and the log still have it.
                            Dim ID As Long = TempMA.GUID
                            ' The delete goes onto the SQL stack, and the in-memory list is only
                            ' changed further down.
                            AddToSQLStack("DELETE FROM `money_accounts` WHERE `id` = " & TempMA.GUID & ";", , , PaymentTypeID.BusinessRU)
                            ' Walks all users and resets a reference to the removed account to 0,
                            ' recording the cashier as the last changer; the loop removes nothing,
                            ' so its backward direction does not affect the result.
                            For i = UsersArray.Count - 1 To 0 Step -1
                                With UsersArray(i)
                                    If .Billing.MoneyAccount = ID Then
                                        .Billing.LastMoneyAccountChanger = CIND.GUID
                                        .Billing.MoneyAccount = 0
                                    End If
                                End With
                            Next
                            WriteActionLog(InitiatorAction.MoneyAccountRemove, InitiatorType.Cashier, CIND.GUID, ID, 0, TempMA.Name)
                            MyParams.MoneyAccounts.Remove(TempMA)
                        End If
                        ' These two steps run whenever a GUID part was given, even if no account
                        ' matched it.
                        NeedToResend_MoneyAccounts = True
                        WriteWEBConfig()
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            ' Only API_Engine connections get the error reply, and the echoed part 1 is the GUID
            ' text that was sent.
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub
    ''' <summary>
    ''' Adds or replaces a money account parsed from the XML in command part 1; the account is
    ''' matched by its GUID, so sending an existing GUID edits that account.
    ''' </summary>
    Friend Sub Service_ADD_MONEY_ACCOUNT(ByVal ConnectedTerminal As ConnectedTerminalInfo,
                                        ByVal SBG As ServiceBG,
                                        ByVal MyCommand() As String,
                                        ByVal CIND As CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.MoneyAccounts) Then
                    If MyCommand.Length > 1 Then
                        Dim XMLDOC As New Xml.XmlDocument
                        XMLDOC.LoadXml(MyCommand(1))
                        ' FirstChild is the first top-level node, so the account element must come
                        ' first in the payload, with no XML declaration before it.
                        Dim MA As MoneyAccountInfo = SLC2.GetMoneyAccountFromXML(XMLDOC.FirstChild)
                        If Not IsNothing(MA) Then
                            ' The database is updated for both new and edited accounts, before the
                            ' in-memory list changes.
                            UpdateMoneyAccountInDB(MA)
                            Dim Idx As Integer = -1
                            ' A negative index means no account in MyParams has this GUID.
                            Idx = FindMoneyAccountFromGUID2(MA.GUID)
                            If Idx < 0 Then
                                WriteActionLog(InitiatorAction.MoneyAccountAdd, InitiatorType.Cashier, CIND.GUID, MA.GUID, 0, MA.Name)
                                MyParams.MoneyAccounts.Add(MA)
                            Else
                                WriteActionLog(InitiatorAction.MoneyAccountEdit, InitiatorType.Cashier, CIND.GUID, MA.GUID, 0, MA.Name)
                                ' Replacing at the same index keeps the account's position in the
                                ' list.
                                MyParams.MoneyAccounts(Idx) = MA
                            End If
                            ' Unlike the remove handler, no web config is written here; only the
                            ' resend flag is set.
                            NeedToResend_MoneyAccounts = True
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub

    ''' <summary>
    ''' Sets the ManyBonuses switch from command part 1; this needs Administration permission, not
    ''' the MoneyAccounts permission used above.
    ''' </summary>
    Friend Sub Service_BONUSES_CONFIG(ByVal ConnectedTerminal As ConnectedTerminalInfo,
                                      ByVal SBG As ServiceBG,
                                      ByVal MyCommand() As String,
                                      ByVal CIND As CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    If MyCommand.Length > 1 Then
                        ' Включить/Отключить многоразовые скидки
                        MyParams.ManyBonuses = CBool(MyCommand(1))
                        ' A CBool failure throws before this line, so the finance sync is flagged
                        ' only after a successful change, and the error is only logged with no
                        ' reply.
                        MyParams.NeedToSync_Config_Finance = True
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Removes the discount whose GUID is part 1, logging its maximum size rounded to two places
    ''' away from zero; for example, 7.125 is logged as 7.13 in the current culture's number format.
    ''' </summary>
    Friend Sub Service_REMOVE_DISCOUNT(ByVal ConnectedTerminal As ConnectedTerminalInfo,
                                       ByVal SBG As ServiceBG,
                                       ByVal MyCommand() As String,
                                       ByVal CIND As CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    If MyCommand.Length > 1 Then
                        Dim TempDiscount As TimelyPaymentDiscountInfo = FindDiscountFromGUID(CLng(MyCommand(1)))
                        If Not IsNothing(TempDiscount) Then
                            WriteActionLog(InitiatorAction.DiscountRemove, InitiatorType.Cashier, CIND.GUID, TempDiscount.GUID, 0, CStr(Math.Round(TempDiscount.DiscountMaxSize, 2, MidpointRounding.AwayFromZero)))
                            MyParams.TimelyPaymentDiscounts.Remove(TempDiscount)
                        End If
                        ' The resend, sync and web config steps run even when no discount matched
                        ' the GUID.
                        NeedToResend_Discounts = True
                        MyParams.NeedToSync_Config_Finance = True
                        WriteWEBConfig()
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub
    ''' <summary>
    ''' Adds or replaces a discount parsed from the XML in part 1; both paths log DiscountStepSize,
    ''' rounded as in the remove handler, and then flag a resend, a finance sync and a web config
    ''' write.
    ''' </summary>
    Friend Sub Service_ADD_DISCOUNT(ByVal ConnectedTerminal As ConnectedTerminalInfo,
                                    ByVal SBG As ServiceBG,
                                    ByVal MyCommand() As String,
                                    ByVal CIND As CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    If MyCommand.Length > 1 Then
                        Dim XMLDOC As New Xml.XmlDocument
                        XMLDOC.LoadXml(MyCommand(1))
                        Dim Discount As TimelyPaymentDiscountInfo = SLC2.GetDiscountFromXML(XMLDOC.FirstChild)
                        If Not IsNothing(Discount) Then
                            ' Lookup is by the GUID carried in the parsed XML, so a known GUID
                            ' turns the add into an edit.
                            Dim CurrentDiscount As TimelyPaymentDiscountInfo = FindDiscountFromGUID(Discount.GUID)
                            If IsNothing(CurrentDiscount) Then
                                WriteActionLog(InitiatorAction.DiscountAdd, InitiatorType.Cashier, CIND.GUID, Discount.GUID, 0, CStr(Math.Round(Discount.DiscountStepSize, 2, MidpointRounding.AwayFromZero)))
                                MyParams.TimelyPaymentDiscounts.Add(Discount)
                            Else
                                WriteActionLog(InitiatorAction.DiscountEdit, InitiatorType.Cashier, CIND.GUID, Discount.GUID, 0, CStr(Math.Round(Discount.DiscountStepSize, 2, MidpointRounding.AwayFromZero)))
                                ' The new object takes the list slot of the entry found by GUID.
                                MyParams.TimelyPaymentDiscounts(MyParams.TimelyPaymentDiscounts.IndexOf(CurrentDiscount)) = Discount
                            End If
                            NeedToResend_Discounts = True
                            MyParams.NeedToSync_Config_Finance = True
                            WriteWEBConfig()
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub

    ''' <summary>
    ''' Removes every selling point whose GUID is listed in parts 1 onward, so one command can
    ''' remove several. Unknown GUIDs are skipped. Nothing is flagged for resending and no reply is
    ''' sent on success.
    ''' </summary>
    Friend Sub Service_REMOVE_SELL_POINT(ByVal ConnectedTerminal As ConnectedTerminalInfo,
                                            ByVal SBG As ServiceBG,
                                            ByVal MyCommand() As String,
                                            ByVal CIND As CashierInfo)
        Try
            If MyCommand.Length > 1 Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.ProcessCards) Then
                        For i = 1 To MyCommand.Length - 1
                            Dim Idx As Integer = -1
                            ' A non-numeric part throws here, and the removals already made by
                            ' earlier iterations stay in place.
                            Idx = FindSellingPointIndexFromGUID(CLng(MyCommand(i)))
                            If Idx > -1 Then MyParams.SellingPoints.RemoveAt(Idx)
                        Next
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub
    ''' <summary>
    ''' Inserts or replaces a selling point parsed from part 1's XML, matched by GUID, in memory
    ''' only, with no success reply and no flags.
    ''' </summary>
    Friend Sub Service_ADD_SELL_POINT(ByVal ConnectedTerminal As ConnectedTerminalInfo,
                                         ByVal SBG As ServiceBG,
                                         ByVal MyCommand() As String,
                                         ByVal CIND As CashierInfo)
        Try
            If MyCommand.Length > 1 Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.ProcessCards) Then
                        Dim XMLDOC As New Xml.XmlDocument
                        XMLDOC.LoadXml(MyCommand(1))
                        Dim Temp As SellingPointInfo = SLC2.GetSellingPointFromXML(XMLDOC.FirstChild)
                        If Not IsNothing(Temp) Then
                            Dim Idx As Integer = -1
                            Idx = FindSellingPointIndexFromGUID(Temp.GUID)
                            If Idx < 0 Then
                                MyParams.SellingPoints.Add(Temp)
                            Else
                                MyParams.SellingPoints(Idx) = Temp
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub
    ''' <summary>
    ''' Sends all selling points as one XML string wrapped in a SellingPoints element, with no
    ''' cashier or permission check; an empty list yields just the empty wrapper element.
    ''' </summary>
    Friend Sub Service_GET_SELL_POINTS(ByVal ConnectedTerminal As ConnectedTerminalInfo,
                                      ByVal SBG As ServiceBG,
                                      ByVal MyCommand() As String,
                                      ByVal CIND As CashierInfo)
        Try
            Dim SellingPointsString As New StringBuilder
            SellingPointsString.Append("<SellingPoints>")
            For Each CurrentSellingPoint As SellingPointInfo In MyParams.SellingPoints
                SellingPointsString.Append(SLC3.GetSellingPointXMLstring(CurrentSellingPoint))
            Next
            SellingPointsString.Append("</SellingPoints>")
            ' The whole list goes back as a single SELL_POINTS field.
            SBG.Send(ConnectedTerminal, "SELL_POINTS", {SellingPointsString.ToString})
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub

    Friend Sub Service_SET_DHCP_POOL_DATA(ByVal ConnectedTerminal As ConnectedTerminalInfo,
                                          ByVal SBG As ServiceBG,
                                          ByVal MyCommand() As String,
                                          ByVal CIND As CashierInfo)
        Try
            ' Other connection types get no reply at all, not even an error.
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.Administration) Then
                        ' The length test only guarantees part 1; a shorter command raises an
                        ' index error that the catch turns into a WAITER_BAD reply.
                        If MyCommand.Length > 1 Then
                            Dim TempPool As DHCPpool = FindPoolIndexFromGUID(CLng(MyCommand(2)))
                            If Not IsNothing(TempPool) Then
                                Dim TempRangeGUID As Long = CLng(MyCommand(3))
                                Dim TempRangeObj As IPRange = FindIPRangeFromGUID(TempRangeGUID, TempPool)
                                If Not IsNothing(TempRangeObj) Then
                                    ' A non-numeric selector throws and is reported through the
                                    ' catch, not through "Unknown parameter!".
                                    Select Case CInt(MyCommand(4))
                                        Case 0 'start ip
                                            TempRangeObj.StartIP = MyCommand(5)
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), CStr(True)})
                                        Case 1 'stop ip
                                            TempRangeObj.StopIP = MyCommand(5)
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), CStr(True)})
                                        Case Else
                                            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Unknown parameter!"})
                                    End Select
                                Else
                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "IP range not found!"})
                                End If
                                ' The pool is flagged for sync and resending once it is found,
                                ' even when the range or the selector was not recognised.
                                TempPool.NeedToSync = True
                                NeedToResend_Pools = True
                            Else
                                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Tariff not found!"})
                            End If
                        End If
                    Else
                        ' The denial text comes from string table entry 1125, formatted with the
                        ' cashier's login.
                        SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            ' Unlike the money account handlers, this error reply is sent for any connection type.
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub
    ''' <summary>
    ''' Same part layout and replies as the DHCP pool handler, but the range is looked up inside a
    ''' group, and the group itself is not flagged for sync.
    ''' </summary>
    Friend Sub Service_SET_GROUP_POOL_DATA(ByVal ConnectedTerminal As ConnectedTerminalInfo,
                                          ByVal SBG As ServiceBG,
                                          ByVal MyCommand() As String,
                                          ByVal CIND As CashierInfo)
        Try
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.Administration) Then
                        If MyCommand.Length > 1 Then
                            Dim TempPool As GroupInfo = FindGroupIndexFromGUID(CLng(MyCommand(2)))
                            If Not IsNothing(TempPool) Then
                                Dim TempRangeGUID As Long = CLng(MyCommand(3))
                                Dim TempRangeObj As IPRange = FindIPRangeFromGUID(TempRangeGUID, TempPool)
                                If Not IsNothing(TempRangeObj) Then
                                    Select Case CInt(MyCommand(4))
                                        Case 0 'start ip
                                            TempRangeObj.StartIP = MyCommand(5)
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), CStr(True)})
                                        Case 1 'stop ip
                                            TempRangeObj.StopIP = MyCommand(5)
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), CStr(True)})
                                        Case Else
                                            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Unknown parameter!"})
                                    End Select
                                Else
                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "IP range not found!"})
                                End If
                            Else
                                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Tariff not found!"})
                            End If
                            ' The pool resend flag is set after every command that has part 1,
                            ' even when the group was not found.
                            NeedToResend_Pools = True
                        End If
                    Else
                        SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, , True)
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub
    ''' <summary>
    ''' Same part layout and replies as the DHCP pool handler, applied to a range held by a tariff.
    ''' </summary>
    Friend Sub Service_SET_TARIFF_POOL_DATA(ByVal ConnectedTerminal As ConnectedTerminalInfo,
                                          ByVal SBG As ServiceBG,
                                          ByVal MyCommand() As String,
                                          ByVal CIND As CashierInfo)
        Try
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.Administration) Then
                        If MyCommand.Length > 1 Then
                            Dim TempPool As TarifInfo = FindTarifIndexFromGUID(CLng(MyCommand(2)))
                            If Not IsNothing(TempPool) Then
                                Dim TempRangeGUID As Long = CLng(MyCommand(3))
                                Dim TempRangeObj As IPRange = FindIPRangeFromGUID(TempRangeGUID, TempPool)
                                If Not IsNothing(TempRangeObj) Then
                                    Select Case CInt(MyCommand(4))
                                        Case 0 'start ip
                                            TempRangeObj.StartIP = MyCommand(5)
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), CStr(True)})
                                        Case 1 'stop ip
                                            TempRangeObj.StopIP = MyCommand(5)
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), CStr(True)})
                                        Case Else
                                            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Unknown parameter!"})
                                    End Select
                                    ' The tariff is flagged for sync only when its range was
                                    ' found, including when the selector was unknown and nothing
                                    ' changed.
                                    TempPool.NeedToSync = True
                                Else
                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "IP range not found!"})
                                End If
                            Else
                                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Tariff not found!"})
                            End If
                            ' As in the group handler, the pool resend flag is set whether or not
                            ' the tariff was found.
                            NeedToResend_Pools = True
                        End If
                    Else
                        SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, , True)
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub

    ''' <summary>
    ''' Edits one RADIUS attribute of a group for API_Engine terminals with ProcessGroups
    ''' permission. Part 2 is the group GUID, part 3 the attribute GUID, part 4 selects 0 for name
    ''' or 1 for value, and part 5 is the new text.
    ''' </summary>
    Friend Sub Service_SET_GROUP_RADIUS_DATA(ByVal ConnectedTerminal As ConnectedTerminalInfo,
                                      ByVal SBG As ServiceBG,
                                      ByVal MyCommand() As String,
                                      ByVal CIND As CashierInfo)
        Try
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.ProcessGroups) Then
                        If MyCommand.Length > 1 Then
                            Dim TempGroup As GroupInfo = FindGroupIndexFromGUID(CLng(MyCommand(2)))
                            If Not IsNothing(TempGroup) Then
                                Dim TempRangeGUID As Long = CLng(MyCommand(3))
                                ' The attribute is looked up in the group's own RADIUS_Attributes
                                ' collection.
                                Dim TempRangeObj As RADIUS_Attribute_Info = FindRadiusAttrFromGUID(TempRangeGUID, TempGroup.RADIUS_Attributes)
                                If Not IsNothing(TempRangeObj) Then
                                    ' No sync or resend flag is set in this handler after a
                                    ' change.
                                    Select Case CInt(MyCommand(4))
                                        Case 0 'name
                                            TempRangeObj.Name = MyCommand(5)
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), CStr(True)})
                                        Case 1 'value
                                            TempRangeObj.Value = MyCommand(5)
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), CStr(True)})
                                        Case Else
                                            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Unknown parameter!"})
                                    End Select
                                Else
                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Attribute not found!"})
                                End If
                            Else
                                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Group not found!"})
                            End If
                        End If
                    Else
                        SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, , True)
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub
    ''' <summary>
    ''' Same as the group RADIUS handler, but needs ProcessTarifs permission and works on a tariff's
    ''' attributes.
    ''' </summary>
    Friend Sub Service_SET_TARIFF_RADIUS_DATA(ByVal ConnectedTerminal As ConnectedTerminalInfo,
                                      ByVal SBG As ServiceBG,
                                      ByVal MyCommand() As String,
                                      ByVal CIND As CashierInfo)
        Try
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                        If MyCommand.Length > 1 Then
                            Dim TempGroup As TarifInfo = FindTarifIndexFromGUID(CLng(MyCommand(2)))
                            If Not IsNothing(TempGroup) Then
                                Dim TempRangeGUID As Long = CLng(MyCommand(3))
                                Dim TempRangeObj As RADIUS_Attribute_Info = FindRadiusAttrFromGUID(TempRangeGUID, TempGroup.RADIUS_Attributes)
                                If Not IsNothing(TempRangeObj) Then
                                    Select Case CInt(MyCommand(4))
                                        Case 0 'name
                                            TempRangeObj.Name = MyCommand(5)
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), CStr(True)})
                                        Case 1 'value
                                            TempRangeObj.Value = MyCommand(5)
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), CStr(True)})
                                        Case Else
                                            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Unknown parameter!"})
                                    End Select
                                    ' The tariff is flagged for sync once the attribute is found,
                                    ' whatever the selector was.
                                    TempGroup.NeedToSync = True
                                Else
                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Attribute not found!"})
                                End If
                            Else
                                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Tariff not found!"})
                            End If
                        End If
                    Else
                        SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, , True)
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub

    ''' <summary>
    ''' Appends a new RADIUS attribute to a group. Parts 3, 4 and 5 go to the constructor in order,
    ''' the first as an integer. Parts 4 and 5 pass through as text without validation.
    ''' </summary>
    Friend Sub Service_ADD_RADIUS_ATTR_FOR_GROUP(ByVal ConnectedTerminal As ConnectedTerminalInfo,
                                              ByVal SBG As ServiceBG,
                                              ByVal MyCommand() As String,
                                              ByVal CIND As CashierInfo)
        Try
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.ProcessGroups) Then
                        If MyCommand.Length > 1 Then
                            Dim TempGroup As GroupInfo = FindGroupIndexFromGUID(CLng(MyCommand(2)))
                            If Not IsNothing(TempGroup) Then
                                ' Nothing checks for an existing attribute with the same values,
                                ' so repeating the command adds a second copy.
                                Dim Temp As New RADIUS_Attribute_Info(CInt(MyCommand(3)), MyCommand(4), MyCommand(5))
                                If Not IsNothing(Temp) Then
                                    ' No sync or resend flag is set after adding, and the reply is
                                    ' WAITER with True.
                                    TempGroup.RADIUS_Attributes.Add(Temp)
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), CStr(True)})
                                Else
                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Unknown error!"})
                                End If
                            Else
                                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Group not found!"})
                            End If
                        End If
                    Else
                        SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, , True)
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub

End Module
End Namespace
