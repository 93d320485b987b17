' Reconciles the router's firewall address-list entries for promised-pay users and for
' turbo-tariff users with the billing state of the users on this router. Each method makes two
' passes. The user pass walks UsersOnThisTik, records the matching entry ID on each IP for this
' connection's GUID, and queues a DelayedAction2 Add for every IP without an entry. The list pass
' walks the router entries of the same type, looks up each entry's owner, stores or clears the
' IP's ID, and queues a Change when the comment or list name is out of date. Raw remove commands
' are collected in DelayedCommands and handed to ProcessDelayed only at the end; Add, Change and
' Remove actions go through AddToActionStack.
Namespace ZentaLia
Partial Class SyncStates
    ''' <summary>
    ''' AdrListsHandle is indexed by a user's Ind and holds positions into AddressLists for that
    ''' user's entries; tmp_UsersArray is used only to size the ya table.
    ''' </summary>
    Public Sub CheckAddressList_DelayedPays(ByVal MyTik As MikroTik, ByRef AddressLists As List(Of MTRI), ByRef AdrListsHandle As List(Of Long)(), ByVal MyConnection As Settings.Connection, ByVal tmp_UsersArray As List(Of User))
        Dim DelayedCommands As New List(Of Text.StringBuilder)
        Try
            ' Exit Sub inside the Try also skips ProcessDelayed, but no command has been collected
            ' at this point.
            If NO_ADDRESS_LISTS Then Exit Sub
            If MyConnection.Address_Lists_CreateFor_DelayedFee Then
                'проверяем спецадреслист всем здконектом в дефлот если DelayedFee


                Dim ya(999, tmp_UsersArray.Count - 1) As Boolean
                ' The per-user Try means a failure on one user is logged and the loop moves on to
                ' the next user.
                For UsersOnThisTikIndex As Integer = UsersOnThisTik.Count - 1 To 0 Step -1
                    Try
                        Dim CurrentUser As User = UsersOnThisTik(UsersOnThisTikIndex)
                        If IsPromisedPay(CurrentUser, 0, False, False) Then
                            Dim my_ind As Integer = CurrentUser.Ind
                            ' Exit Try leaves only this user's block. A negative Ind has no slot
                            ' in AdrListsHandle, so the user is skipped.
                            If my_ind < 0 Then Exit Try
                            ' There is one flag per IP_MAC entry. With no IP_MAC entries the array
                            ' is empty and both inner loops do nothing.
                            Dim DelayedFound(CurrentUser.Autorize.IP_MAC.Count - 1) As Boolean
                            ' Nothing here means the router holds no entries for this user, so
                            ' every qualifying IP falls through to the Add step below.
                            If Not IsNothing(AdrListsHandle(my_ind)) Then
                                For Each AddListIndex As Integer In AdrListsHandle(my_ind)
                                    Try
                                        If AddressLists(AddListIndex).MTRI_Type = AdrListType.DelayedPayAdrListID Then
                                            Dim ChangeAddressListId As Integer = 0
                                            Dim Ind_Change_IP As Integer = 0
                                            ChangeAddressListId = AddressLists(AddListIndex).address2
                                            Dim TMP_MB_IP_Info As Settings.IP_MAC_Info
                                            ' A nonzero address2 selects the FindIPIndex call that
                                            ' takes it. Otherwise the entry's address field is
                                            ' matched. Ind_Change_IP is then used as the position
                                            ' in the user's IP_MAC list.
                                            If ChangeAddressListId <> 0 Then
                                                TMP_MB_IP_Info = FindIPIndex(CurrentUser, ChangeAddressListId, False, "", Ind_Change_IP, Nothing, False)
                                            Else
                                                TMP_MB_IP_Info = FindIPIndex(CurrentUser, AddressLists(AddListIndex).address, Ind_Change_IP)

                                            End If
                                            If Not IsNothing(TMP_MB_IP_Info) Then
                                                ' The router's entry ID is kept on the IP under this
                                                ' connection's GUID, so the later Change or Remove
                                                ' actions can target that entry.
                                                TMP_MB_IP_Info.SetDelayedPayAdrListID(AddressLists(AddListIndex).ID, MyConnection.GUID)
                                                DelayedFound(Ind_Change_IP) = True
                                                ya(Ind_Change_IP, UsersOnThisTikIndex) = True
                                            End If
                                        End If
                                    Catch ex As Exception
                                        ErrorToLog(ex, "", False, False, False)
                                    End Try

                                Next
                            End If
                            ' Example: a user has three IPs and only IP 1 matched an entry, so
                            ' DelayedFound is {False, True, False}. IPs 2 and 0 each get their ID
                            ' cleared and an Add action queued.
                            For ind As Integer = CurrentUser.Autorize.IP_MAC.Count - 1 To 0 Step -1
                                Try
                                    Dim tmpIP_Info As Settings.IP_MAC_Info = CurrentUser.Autorize.IP_MAC(ind)
                                    If DelayedFound(ind) = False Then
                                        If tmpIP_Info.IP.Length > 6 Then
                                            tmpIP_Info.SetDelayedPayAdrListID("", MyConnection.GUID)
                                            Dim test As New DelayedAction2(Nothing, tmpIP_Info, DelayedAction2.DelayedActionID.DelayedPayAdrListID, Nothing, DelayedAction2.ActionType.Add, False, "")
                                            AddToActionStack(test, Back_MT_Controller.Parent)
                                        End If

                                    End If
                                Catch ex As Exception
                                    ErrorToLog(ex, "", False, False, False)
                                End Try
                            Next
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                Next
                ' This second pass works from the router side, so it also reaches entries whose
                ' owner was skipped or not found in the user pass.
                For alIndex As Integer = AddressLists.Count - 1 To 0 Step -1
                    Try
                        If AddressLists(alIndex).MTRI_Type = AdrListType.DelayedPayAdrListID Then
                            Dim CU As User = Nothing
                            Dim TMP_MB_IP_Info As Settings.IP_MAC_Info = Nothing
                            Dim ChangeAddressListId As Integer = AddressLists(alIndex).address2
                            If ChangeAddressListId <> 0 Then
                                ' The owner is looked up by address2 when it is nonzero, otherwise
                                ' by the address text. The first number from the entry's comment
                                ' is passed as a start index, and TMP_MB_IP_Info receives the
                                ' matched IP.
                                CU = FindUserFromIP3(ChangeAddressListId, GetStartIndex(AddressLists(alIndex).Comment)(0), False, -1, TMP_MB_IP_Info, UsersOnThisTik, -1)
                            Else
                                CU = FindUserFromIP3withRanger(AddressLists(alIndex).address, GetStartIndex(AddressLists(alIndex).Comment)(0), False, -1, TMP_MB_IP_Info, UsersOnThisTik, -1)
                            End If
                            If Not IsNothing(CU) Then
                                ' If the owner is no longer on promised pay, the IP's stored ID is
                                ' cleared and the entry is removed on the router.
                                If Not IsPromisedPay(CU, 0, False, False) Then
                                    TMP_MB_IP_Info.SetDelayedPayAdrListID("", MyConnection.GUID)
                                    Dim StrBuilder1 As New Text.StringBuilder
                                    StrBuilder1.Append(ReturnWithLen("/ip/firewall/address-list/remove"))
                                    ' The entry's ID goes in the =numbers= word. The trailing
                                    ' vbNullChar after the last word matches the zero byte that
                                    ' ends a sentence in the RouterOS API.
                                    StrBuilder1.Append(ReturnWithLen("=numbers=" + AddressLists(alIndex).ID) + vbNullChar)
                                    DelayedCommands.Add(StrBuilder1)
                                    ' A removed entry does not go on to the comment and list-name
                                    ' check.
                                    Continue For
                                Else
                                    TMP_MB_IP_Info.SetDelayedPayAdrListID(AddressLists(alIndex).ID, MyConnection.GUID)
                                End If
                                Dim ind As Integer = CU.Ind
                                ' With a negative Ind, the stored ID is kept but the comment check
                                ' is skipped.
                                If ind < 0 Then Continue For
                                Dim against_comment As String = GetComment(CU, False)
                                ' AndAlso binds tighter than Or, so this reads (comment differs
                                ' AndAlso no encode problem) Or list name differs. A list name
                                ' built from the prefix and the tariff's DelayedFee name forces a
                                ' Change even when the comment could not be decoded.
                                If (against_comment <> AddressLists(alIndex).Comment) AndAlso (AddressLists(alIndex).CommentEncodeProblem = False) Or ("MikroBILL_PromisedPay_" & CU.Billing.Tarif.DelayedFee.Name <> AddressLists(alIndex).list) Then
                                    Dim a As New DelayedAction2(Nothing, TMP_MB_IP_Info, DelayedAction2.DelayedActionID.DelayedPayAdrListID, Nothing, DelayedAction2.ActionType.Change, False, "")
                                    AddToActionStack(a, Back_MT_Controller.Parent)
                                End If
                            Else
                                ' An entry with no owner gets no command in this method, so it
                                ' stays on the router.
                                TMP_MB_IP_Info = Nothing
                            End If

                        End If


                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                Next

            End If
        Catch ex As Exception
            ' Any failure outside the per-item handlers is logged, and the commands collected so
            ' far are still sent below.
            ErrorToLog(ex, "", False, False, False)
        End Try
        ' This runs even after a logged exception.
        ProcessDelayed(DelayedCommands)
    End Sub
    ''' <summary>
    ''' Follows the same two-pass scheme for TurboAdrListID entries. Turbo status comes from IsTurbo
    ''' plus the money and StatusON checks, and owners that no longer qualify have their entries
    ''' removed.
    ''' </summary>
    Public Sub CheckAddressList_Turbos(ByVal MyTik As MikroTik, ByRef AddressLists As List(Of MTRI), ByRef AdrListsHandle As List(Of Long)(), ByVal MyConnection As Settings.Connection, ByVal tmp_UsersArray As List(Of User))
        Dim DelayedCommands As New List(Of Text.StringBuilder)
        Try
            If NO_ADDRESS_LISTS Then Exit Sub
            If MyConnection.Address_Lists_CreateFor_Turbo Then
                ' ya(IP position, user loop index) marks an IP that already has a turbo entry in
                ' this pass. The table is new on each call, so marks never carry over between
                ' calls.
                Dim ya(999, tmp_UsersArray.Count - 1) As Boolean
                'проверяем спецадреслист всем здконектом в дефлот если DelayedFee
                For UsersOnThisTikIndex As Integer = UsersOnThisTik.Count - 1 To 0 Step -1
                    Dim CurrentUser As User = UsersOnThisTik(UsersOnThisTikIndex)
                    Try
                        'проверяем бабки
                        If CurrentUser.Billing.Money <= MyParams.BlockMoneySize And CurrentUser.Billing.StatusON = True Then Continue For
                        'проверяем время (может юзер только включен)
                        Dim flag As Boolean = IsTurbo(CurrentUser, 0)
                        ' A disabled user never counts as turbo, whatever IsTurbo returns.
                        If CurrentUser.Billing.StatusON = False Then flag = False
                        If flag Then
                            Dim my_ind As Integer = CurrentUser.Ind
                            ' Exit Try ends this user's block, and the loop continues with the
                            ' next user.
                            If my_ind <= -1 Then Exit Try
                            Dim TurboFound(CurrentUser.Autorize.IP_MAC.Count - 1) As Boolean
                            If Not IsNothing(AdrListsHandle(my_ind)) Then
                            For Each AddListIndex As Integer In AdrListsHandle(my_ind)
                                Try
                                    If AddressLists(AddListIndex).MTRI_Type = AdrListType.TurboAdrListID Then
                                        Dim ChangeAddressListId As Integer = 0
                                        Dim Ind_Change_IP As Integer = 0
                                        ChangeAddressListId = AddressLists(AddListIndex).address2
                                        Dim TMP_MB_IP_Info As Settings.IP_MAC_Info
                                        If ChangeAddressListId <> 0 Then
                                            TMP_MB_IP_Info = FindIPIndex(CurrentUser, ChangeAddressListId, False, "", Ind_Change_IP, Nothing, False)
                                        Else
                                            TMP_MB_IP_Info = FindIPIndex(CurrentUser, AddressLists(AddListIndex).address, Ind_Change_IP)
                                        End If
                                        If Not IsNothing(TMP_MB_IP_Info) Then
                                            TMP_MB_IP_Info.SetTurboUsersAdrListID(AddressLists(AddListIndex).ID, MyConnection.GUID)
                                            TurboFound(Ind_Change_IP) = True
                                            ' Example: two router entries both match IP 0 of the
                                            ' same user. The first sets ya(0, i). The second finds
                                            ' it set and queues a Remove action for the IP.
                                            If ya(Ind_Change_IP, UsersOnThisTikIndex) = True Then
                                                TMP_MB_IP_Info.SetTurboUsersAdrListID(AddressLists(AddListIndex).ID, MyConnection.GUID)
                                                Dim test As New DelayedAction2(Nothing, TMP_MB_IP_Info, DelayedAction2.DelayedActionID.TurboAdrListID, Nothing, DelayedAction2.ActionType.Remove, False, "")
                                                AddToActionStack(test, Back_MT_Controller.Parent)

                                            End If
                                            ya(Ind_Change_IP, UsersOnThisTikIndex) = True
                                        End If
                                    End If
                                Catch ex As Exception
                                    ErrorToLog(ex, "", False, False, False)
                                End Try

                            Next
                            End If
                            ' This is the same gap-filling step as in the promised-pay check. Each
                            ' IP with no matched turbo entry and an IP longer than 6 characters
                            ' gets its ID cleared and an Add action queued.
                            For ind As Integer = CurrentUser.Autorize.IP_MAC.Count - 1 To 0 Step -1
                                Try
                                    Dim tmpIP_Info As Settings.IP_MAC_Info = CurrentUser.Autorize.IP_MAC(ind)
                                    If TurboFound(ind) = False Then
                                        If tmpIP_Info.IP.Length > 6 Then
                                            tmpIP_Info.SetTurboUsersAdrListID("", MyConnection.GUID)
                                            Dim test As New DelayedAction2(Nothing, tmpIP_Info, DelayedAction2.DelayedActionID.TurboAdrListID, Nothing, DelayedAction2.ActionType.Add, False, "")
                                            AddToActionStack(test, Back_MT_Controller.Parent)
                                        End If
                                    End If
                                Catch ex As Exception
                                    ErrorToLog(ex, "", False, False, False)
                                End Try
                            Next
                        End If

                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                Next
                'проверяем спецадреслист всем бабокконектом есть ли классный тариф в адреслистах
                For alIndex As Integer = AddressLists.Count - 1 To 0 Step -1
                    Try
                        If AddressLists(alIndex).MTRI_Type = AdrListType.TurboAdrListID Then
                            Dim CU As User = Nothing
                            Dim TMP_MB_IP_Info As Settings.IP_MAC_Info = Nothing
                            Dim ChangeAddressListId As Integer = AddressLists(alIndex).address2
                            If ChangeAddressListId <> 0 Then
                                CU = FindUserFromIP3(ChangeAddressListId, GetStartIndex(AddressLists(alIndex).Comment)(0), False, -1, TMP_MB_IP_Info, UsersOnThisTik, -1)
                            Else
                                CU = FindUserFromIP3withRanger(AddressLists(alIndex).address, GetStartIndex(AddressLists(alIndex).Comment)(0), False, -1, TMP_MB_IP_Info, UsersOnThisTik, -1)
                            End If
                            If Not IsNothing(CU) Then
                                ' A blocked owner goes straight to the remove command without the
                                ' IP's stored ID being cleared.
                                If CU.Billing.Money <= MyParams.BlockMoneySize And CU.Billing.StatusON = True Then GoTo skipstep1
                                'проверяем время (может юзер только включен)
                                Dim flag As Boolean = IsTurbo(CU, 0)
                                If CU.Billing.StatusON = False Then flag = False
                                ' An owner that is no longer turbo has the IP's ID cleared first,
                                ' then the entry is removed.
                                If flag = False Then
                                    TMP_MB_IP_Info.SetTurboUsersAdrListID("", MyConnection.GUID)
                                    GoTo skipstep1
                                End If
                                If Not IsNothing(TMP_MB_IP_Info) Then
                                    TMP_MB_IP_Info.SetTurboUsersAdrListID(AddressLists(alIndex).ID, MyConnection.GUID)
                                End If
                                Dim ind As Integer = CU.Ind
                                ' With a negative Ind the entry is kept, and only the comment and
                                ' list-name check is skipped.
                                If ind <= -1 Then Continue For
                                Dim against_comment As String = GetComment(CU, False)
                                ' As in the promised-pay check, a list name built from the prefix
                                ' and the tariff's NameToMangle forces a Change regardless of the
                                ' comment.
                                If (against_comment <> AddressLists(alIndex).Comment) AndAlso (AddressLists(alIndex).CommentEncodeProblem = False) Or ("MikroBILL_Tarif_Turbo_" & CU.Billing.Tarif.NameToMangle <> AddressLists(alIndex).list) Then
                                    Dim a As New DelayedAction2(Nothing, TMP_MB_IP_Info, DelayedAction2.DelayedActionID.TurboAdrListID, Nothing, DelayedAction2.ActionType.Change, False, "")
                                    AddToActionStack(a, Back_MT_Controller.Parent)
                                End If
                            Else
                                TMP_MB_IP_Info = Nothing
' This label is reached both by the no-owner Else branch and by the GoTo jumps above, so the same
' remove command serves all of these cases.
skipstep1:
                                Dim StrBuilder2 As New Text.StringBuilder
                                StrBuilder2.Append(ReturnWithLen("/ip/firewall/address-list/remove"))

                                StrBuilder2.Append(ReturnWithLen("=numbers=" + AddressLists(alIndex).ID) + vbNullChar)
                                DelayedCommands.Add(StrBuilder2)
                            End If

                        End If

                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                Next
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        ' The collected remove commands are sent in one batch after both passes, even when the
        ' outer handler has logged an exception.
        ProcessDelayed(DelayedCommands)
    End Sub

End Class

End Namespace
