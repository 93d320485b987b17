' Handles terminal commands that list selling points and edit the IP ranges and RADIUS attributes
' held by DHCP pools, groups and tariffs. Each editing handler reads a string array in which
' element 1 is echoed back as the first reply element, element 2 is the GUID of the owning object,
' and elements 3 to 5 carry either a target GUID, a field selector and a new value, or the fields
' of a new attribute. The editors act only for API_Engine connections that have a cashier, then
' check a permission, resolve objects through FindIndexCore and change them in place. They reply
' WAITER with True on success or WAITER_BAD with a reason. The three range editors also set the
' shared NeedToResend_Pools flag, and exceptions such as failed numeric conversions are logged and
' reported back as WAITER_BAD.
Namespace ZentaLia
Partial Module ServiceBG_Core

    ''' <summary>
    ''' Sends every configured selling point to the terminal as a single XML document. It makes no
    ''' connection-type or permission check, so any terminal gets the list.
    ''' </summary>
    Friend Sub Service_GET_SELL_POINTS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            ' The whole document is built in memory first, so one SELL_POINTS message carries all
            ' points inside a single SellingPoints root.
            Dim sb = New System.Text.StringBuilder
            sb.Append("<SellingPoints>")
            ' Each element of MyParams.SellingPoints adds the fragment from
            ' SLC3.GetSellingPointXMLstring in collection order. With no selling points the
            ' payload is just the empty root element pair.
            For Each SPind In MyParams.SellingPoints
                sb.Append(SLC3.GetSellingPointXMLstring(SPind))
            Next
            sb.Append("</SellingPoints>")
            ' The XML goes out as the only element of the argument array.
            SBG.Send(ConnectedTerminal, "SELL_POINTS", {sb.ToString}, False)

        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            ' An error reply goes only to API_Engine connections, and it reuses element 1 of the
            ' command as the reply token. Other terminal types get no answer after a failure.
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace}, False)
        End Try
    End Sub

    ''' <summary>
    ''' Changes the start or stop address of one IP range inside a pool found by GUID. Element 4
    ''' picks the field and element 5 is the new text.
    ''' </summary>
    Friend Sub Service_SET_DHCP_POOL_DATA(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            ' Non-API connections and calls without a cashier fall through every branch and get no
            ' reply at all.
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine AndAlso Not IsNothing(CIND) Then
                ' Pool range edits need the Administration permission, unlike the RADIUS handlers
                ' below, which check ProcessGroups or ProcessTarifs.
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    If MyCommand.Length > 1 Then

                        ' Element 2 is passed to FindIndexCore.FindPoolIndexFromGUID as text. A
                        ' Nothing result leads to the not-found reply.
                        Dim TarifInfo = FindIndexCore.FindPoolIndexFromGUID(MyCommand(2))
                        If Not IsNothing(TarifInfo) Then
                            ' Assigning the string to an Int64 relies on implicit conversion.
                            ' Non-numeric text throws, which the Catch block turns into WAITER_BAD
                            ' with the exception text.
                            Dim RGUID As Int64 = MyCommand(3)
                            ' The range is looked up only among the ranges of the pool just found,
                            ' so a range GUID from another pool yields Nothing.
                            Dim IPR = FindIndexCore.FindIPRangeFromGUID(RGUID, TarifInfo)
                            If Not IsNothing(IPR) Then
                                ' Selector 0 targets StartIP and 1 targets StopIP. For example,
                                ' {token "42", pool P, range "7", "1", V} sets the StopIP of range
                                ' 7 in pool P to V and replies WAITER {"42", True}. Any other
                                ' number gets the Unknown parameter reply.
                                Select Case CInt(MyCommand(4))
                                    Case 0
                                        ' The value is stored as received, with no format check
                                        ' here.
                                        IPR.StartIP = MyCommand(5)
                                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                    Case 1
                                        IPR.StopIP = MyCommand(5)
                                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                    Case Else
                                        SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Unknown parameter!"}, False)
                                End Select
                            Else
                                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "IP range not found!"}, False)
                            End If
                        Else
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Tariff not found!"}, False)
                        End If
                        ' The flag is set once the length check passes, whichever reply was sent
                        ' above. That includes the not-found and unknown-selector cases, so the
                        ' pools are marked for resending after any such request.
                        NeedToResend_Pools = True
                    End If
                Else
                    ' String resource 1125 is formatted with the cashier's login to build the
                    ' permission-denied message.
                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)}, False)
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            ' This handler reaches this line for any exception, and MyCommand(1) is read again
            ' here as the reply token.
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace}, False)
        End Try
    End Sub

    ''' <summary>
    ''' Same start/stop edit as the pool handler, but the owner is resolved as a group through
    ''' FindGroupIndexFromGUID. The same IP-range search then runs against that group.
    ''' </summary>
    Friend Sub Service_SET_GROUP_POOL_DATA(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine AndAlso Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    If MyCommand.Length > 1 Then

                        Dim GRP = FindIndexCore.FindGroupIndexFromGUID(MyCommand(2))
                        If Not IsNothing(GRP) Then
                            Dim RGUID As Int64 = MyCommand(3)
                            ' FindIPRangeFromGUID is called with a group here, with a pool above
                            ' and with a tariff below. The range GUID must therefore belong to the
                            ' object given in element 2.
                            Dim IPR = FindIndexCore.FindIPRangeFromGUID(RGUID, GRP)
                            If Not IsNothing(IPR) Then
                                ' Selector values match the pool handler: 0 for StartIP and 1 for
                                ' StopIP.
                                Select Case CInt(MyCommand(4))
                                    Case 0
                                        IPR.StartIP = MyCommand(5)
                                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                    Case 1
                                        IPR.StopIP = MyCommand(5)
                                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                    Case Else
                                        SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Unknown parameter!"}, False)
                                End Select
                            Else
                                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "IP range not found!"}, False)
                            End If
                        Else
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Tariff not found!"}, False)
                        End If
                        ' Group range edits also raise NeedToResend_Pools, under the same
                        ' condition as the pool handler.
                        NeedToResend_Pools = True
                    End If
                Else
                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)}, False)
                End If
            End If
        Catch ex As Exception
            ' This handler and all the ones below pass True as the second ErrorToLog argument. The
            ' selling-point and pool handlers pass False.
            ErrorToLog(ex, "", True, False, False)
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace}, False)
        End Try
    End Sub

    ''' <summary>
    ''' Same start/stop edit again, with the owner resolved as a tariff through
    ''' FindTarifIndexFromGUID.
    ''' </summary>
    Friend Sub Service_SET_TARIFF_POOL_DATA(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine AndAlso Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    If MyCommand.Length > 1 Then

                        ' Element 2 must be a tariff GUID. A pool or group GUID gives the
                        ' not-found reply.
                        Dim TarifInfo = FindIndexCore.FindTarifIndexFromGUID(MyCommand(2))
                        If Not IsNothing(TarifInfo) Then
                            Dim RGUID As Int64 = MyCommand(3)
                            Dim IPR = FindIndexCore.FindIPRangeFromGUID(RGUID, TarifInfo)
                            If Not IsNothing(IPR) Then
                                ' As in the other range editors, selector 0 writes StartIP, 1
                                ' writes StopIP and anything else is rejected without change.
                                Select Case CInt(MyCommand(4))
                                    Case 0
                                        IPR.StartIP = MyCommand(5)
                                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                    Case 1
                                        IPR.StopIP = MyCommand(5)
                                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                    Case Else
                                        SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Unknown parameter!"}, False)
                                End Select
                            Else
                                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "IP range not found!"}, False)
                            End If
                        Else
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Tariff not found!"}, False)
                        End If
                        ' Tariff range edits mark the pools for resending too.
                        NeedToResend_Pools = True
                    End If
                Else
                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)}, False)
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace}, False)
        End Try
    End Sub

    ''' <summary>
    ''' Renames a RADIUS attribute of a group or replaces its value. The attribute is found by GUID
    ''' within that group's RADIUS_Attributes.
    ''' </summary>
    Friend Sub Service_SET_GROUP_RADIUS_DATA(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine AndAlso Not IsNothing(CIND) Then
                ' RADIUS edits on groups need ProcessGroups rather than Administration.
                If CIND.CheckPermission(CashierPermission.ProcessGroups) Then
                    If MyCommand.Length > 1 Then
                        Dim GroupInfo = FindIndexCore.FindGroupIndexFromGUID(MyCommand(2))
                        If Not IsNothing(GroupInfo) Then
                            Dim RGUID As Int64 = MyCommand(3)
                            ' The search covers only this group's attribute collection, so an
                            ' attribute GUID from a tariff yields Nothing here.
                            Dim Attr = FindIndexCore.FindRadiusAttrFromGUID(RGUID, GroupInfo.RADIUS_Attributes)
                            If Not IsNothing(Attr) Then
                                ' Selector 0 sets Name and 1 sets Value. For example, {"5", group
                                ' G, "3", "0", N} renames attribute 3 of group G to N and replies
                                ' WAITER {"5", True}.
                                Select Case CInt(MyCommand(4))
                                    Case 0
                                        Attr.Name = MyCommand(5)
                                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                    Case 1
                                        Attr.Value = MyCommand(5)
                                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                    Case Else
                                        ' An unknown selector leaves the attribute unchanged.
                                        SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Unknown parameter!"}, False)
                                End Select
                            Else
                                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Attribute not found!"}, False)
                            End If
                        Else
                            ' None of the RADIUS handlers set NeedToResend_Pools, whatever the
                            ' outcome.
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Group not found!"}, False)
                        End If
                    End If
                Else
                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)}, False)
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace}, False)
        End Try
    End Sub

    ''' <summary>
    ''' Tariff counterpart of the group attribute editor. It has the same selector meanings and
    ''' looks in the tariff's RADIUS_Attributes.
    ''' </summary>
    Friend Sub Service_SET_TARIFF_RADIUS_DATA(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine AndAlso Not IsNothing(CIND) Then
                ' Tariff attribute edits need ProcessTarifs.
                If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                    If MyCommand.Length > 1 Then
                        Dim TarifInfo = FindIndexCore.FindTarifIndexFromGUID(MyCommand(2))
                        If Not IsNothing(TarifInfo) Then
                            Dim RGUID As Int64 = MyCommand(3)
                            ' The attribute GUID is matched only within this tariff's own
                            ' collection.
                            Dim Attr = FindIndexCore.FindRadiusAttrFromGUID(RGUID, TarifInfo.RADIUS_Attributes)
                            If Not IsNothing(Attr) Then
                                ' 0 renames the attribute and 1 replaces its value. Other numbers
                                ' get the Unknown parameter reply.
                                Select Case CInt(MyCommand(4))
                                    Case 0
                                        Attr.Name = MyCommand(5)
                                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                    Case 1
                                        Attr.Value = MyCommand(5)
                                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                    Case Else
                                        SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Unknown parameter!"}, False)
                                End Select
                            Else
                                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Attribute not found!"}, False)
                            End If
                        Else
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Tariff not found!"}, False)
                        End If
                    End If
                Else
                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)}, False)
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace}, False)
        End Try
    End Sub

    ''' <summary>
    ''' Appends a new RADIUS attribute to a group. Element 3 is an integer passed as the first
    ''' constructor argument, and elements 4 and 5 are passed as the next two strings.
    ''' </summary>
    Friend Sub Service_ADD_RADIUS_ATTR_FOR_GROUP(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine AndAlso Not IsNothing(CIND) Then
                ' Adding to a group needs ProcessGroups, the same permission as editing or
                ' removing group attributes.
                If CIND.CheckPermission(CashierPermission.ProcessGroups) Then
                    If MyCommand.Length > 1 Then
                        Dim GroupInfo = FindIndexCore.FindGroupIndexFromGUID(MyCommand(2))
                        If Not IsNothing(GroupInfo) Then
                            ' CInt on element 3 throws for non-numeric text, and that reaches the
                            ' Catch block before anything is added.
                            Dim NewItem = New Settings.RADIUS_Attribute_Info(CInt(MyCommand(3)), MyCommand(4), MyCommand(5))
                            If Not IsNothing(NewItem) Then
                                ' The item is appended as built. No duplicate check on name or
                                ' GUID is made here, so repeated requests add repeated entries.
                                GroupInfo.RADIUS_Attributes.Add(NewItem)
                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                            Else
                                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Unknown error!"}, False)
                            End If
                        Else
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Group not found!"}, False)
                        End If
                    End If
                Else
                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)}, False)
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace}, False)
        End Try
    End Sub

    ''' <summary>
    ''' Appends a new RADIUS attribute to a tariff. It takes the same element layout as the group
    ''' version.
    ''' </summary>
    Friend Sub Service_ADD_RADIUS_ATTR_FOR_TARIFF(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine AndAlso Not IsNothing(CIND) Then
                ' Adding to a tariff needs ProcessTarifs.
                If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                    If MyCommand.Length > 1 Then
                        Dim TarifInfo = FindIndexCore.FindTarifIndexFromGUID(MyCommand(2))
                        If Not IsNothing(TarifInfo) Then
                            ' The same three constructor arguments come from elements 3, 4 and 5.
                            ' A bad integer in element 3 throws before the tariff is changed.
                            Dim NewItem = New Settings.RADIUS_Attribute_Info(CInt(MyCommand(3)), MyCommand(4), MyCommand(5))
                            If Not IsNothing(NewItem) Then
                                ' The new attribute goes at the end of the tariff's collection,
                                ' after any existing entries.
                                TarifInfo.RADIUS_Attributes.Add(NewItem)
                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                            Else
                                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Unknown error!"}, False)
                            End If
                        Else
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Tariff not found!"}, False)
                        End If
                    End If
                Else
                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)}, False)
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace}, False)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes one RADIUS attribute from a group. Element 3 is the GUID of the attribute to remove.
    ''' </summary>
    Friend Sub Service_REMOVE_RADIUS_ATTR_FROM_GROUP(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine AndAlso Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.ProcessGroups) Then
                    If MyCommand.Length > 1 Then
                        Dim GroupInfo = FindIndexCore.FindGroupIndexFromGUID(MyCommand(2))
                        If Not IsNothing(GroupInfo) Then
                            ' Element 3 is converted with CLng, and non-numeric text throws into
                            ' the Catch block. The lookup searches only this group's attributes.
                            Dim RmvItem = FindIndexCore.FindRadiusAttrFromGUID(CLng(MyCommand(3)), GroupInfo.RADIUS_Attributes)
                            If Not IsNothing(RmvItem) Then
                                ' The object returned by the lookup is passed to Remove, so the
                                ' entry found above is the one deleted.
                                GroupInfo.RADIUS_Attributes.Remove(RmvItem)
                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                            Else
                                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Attribute not found!"}, False)
                            End If
                        Else
                            ' A missing group is reported before any attribute search takes place.
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Group not found!"}, False)
                        End If
                    End If
                Else
                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)}, False)
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace}, False)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes one RADIUS attribute from a tariff, with the same element layout as the group
    ''' removal.
    ''' </summary>
    Friend Sub Service_REMOVE_RADIUS_ATTR_FROM_TARIFF(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine AndAlso Not IsNothing(CIND) Then
                ' Removing from a tariff needs ProcessTarifs.
                If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                    If MyCommand.Length > 1 Then
                        Dim TarifInfo = FindIndexCore.FindTarifIndexFromGUID(MyCommand(2))
                        If Not IsNothing(TarifInfo) Then
                            ' The attribute must belong to this tariff. GUIDs from other tariffs
                            ' or groups give the not-found reply.
                            Dim RmvItem = FindIndexCore.FindRadiusAttrFromGUID(CLng(MyCommand(3)), TarifInfo.RADIUS_Attributes)
                            If Not IsNothing(RmvItem) Then
                                ' Only the entry returned by the lookup is removed, and WAITER
                                ' confirms it with the echoed token.
                                TarifInfo.RADIUS_Attributes.Remove(RmvItem)
                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                            Else
                                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Attribute not found!"}, False)
                            End If
                        Else
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Tariff not found!"}, False)
                        End If
                    End If
                Else
                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)}, False)
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
            ' As in every editing handler, the exception message and stack trace are joined by
            ' NewLineConst into the single reason element.
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace}, False)
        End Try
    End Sub

End Module

End Namespace
