Namespace ZentaLia
Partial Class SyncStates

    ''' <summary>
    ''' Matches the router's group address-list entries against the users of this router. Found
    ''' entries are linked to their IPs (a second entry for the same IP is removed), IPs without an
    ''' entry get an Add, entries whose comment or list name no longer fit get a Change, and
    ''' entries without an owner are removed.
    ''' </summary>
    Public Sub CheckAddressList_Groups(ByVal MyTik As MikroTik, ByRef AddressLists As List(Of MTRI), ByRef AdrListsHandle As List(Of Long)(), ByVal MyConnection As Settings.Connection, ByVal tmp_UsersArray As List(Of User))
        Dim DelayedCommands As New List(Of Text.StringBuilder)
        Try
            If NO_ADDRESS_LISTS Then Exit Sub
            If MyConnection.Address_Lists_CreateFor_Groups Then
                For UsersOnThisTikIndex As Integer = UsersOnThisTik.Count - 1 To 0 Step -1
                    Dim CurrentUser As User = UsersOnThisTik(UsersOnThisTikIndex)
                    Try
                        Dim my_ind As Integer = CurrentUser.Ind
                        If my_ind <= -1 Then Continue For
                        Dim GroupFound(CurrentUser.Autorize.IP_MAC.Count - 1) As Boolean
                        If Not IsNothing(AdrListsHandle(my_ind)) Then
                            For Each AddListIndex As Integer In AdrListsHandle(my_ind)
                                Try
                                    If AddressLists(AddListIndex).MTRI_Type = AdrListType.GroupAdrList Then
                                        Dim Ind_Change_IP As Integer = 0
                                        Dim TMP_MB_IP_Info As Settings.IP_MAC_Info
                                        If AddressLists(AddListIndex).address2 <> 0 Then
                                            TMP_MB_IP_Info = FindIPIndex(CurrentUser, AddressLists(AddListIndex).address2, False, "", Ind_Change_IP, Nothing, False)
                                        Else
                                            TMP_MB_IP_Info = FindIPIndex(CurrentUser, AddressLists(AddListIndex).address, Ind_Change_IP)
                                        End If
                                        If Not IsNothing(TMP_MB_IP_Info) Then
                                            TMP_MB_IP_Info.SetGroupUsersAdrListID(AddressLists(AddListIndex).ID, MyConnection.GUID)
                                            If GroupFound(Ind_Change_IP) Then
                                                Dim Dup As New DelayedAction2(Nothing, TMP_MB_IP_Info, DelayedAction2.DelayedActionID.GroupAdrListID, Nothing, DelayedAction2.ActionType.Remove, False, "")
                                                AddToActionStack(Dup, Back_MT_Controller.Parent)
                                            End If
                                            GroupFound(Ind_Change_IP) = True
                                        End If
                                    End If
                                Catch ex As Exception
                                    ErrorToLog(ex, "", False, False, False)
                                End Try
                            Next
                        End If
                        For ind As Integer = CurrentUser.Autorize.IP_MAC.Count - 1 To 0 Step -1
                            Dim tmpIP_Info As Settings.IP_MAC_Info = CurrentUser.Autorize.IP_MAC(ind)
                            If GroupFound(ind) = False And tmpIP_Info.IsCorrectIP Then
                                tmpIP_Info.SetGroupUsersAdrListID("", MyConnection.GUID)
                                Dim AddAct As New DelayedAction2(Nothing, tmpIP_Info, DelayedAction2.DelayedActionID.GroupAdrListID, Nothing, DelayedAction2.ActionType.Add, False, "")
                                AddToActionStack(AddAct, Back_MT_Controller.Parent)
                            End If
                        Next
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                Next
                For alIndex As Integer = AddressLists.Count - 1 To 0 Step -1
                    Try
                        If AddressLists(alIndex).MTRI_Type = AdrListType.GroupAdrList Then
                            Dim CU As User = Nothing
                            Dim TMP_MB_IP_Info As Settings.IP_MAC_Info = Nothing
                            If AddressLists(alIndex).address2 <> 0 Then
                                CU = FindUserFromIP3(AddressLists(alIndex).address2, GetStartIndex(AddressLists(alIndex).Comment)(0), False, -1, TMP_MB_IP_Info, UsersOnThisTik, -1)
                            Else
                                CU = FindUserFromIP3withRanger(AddressLists(alIndex).address, GetStartIndex(AddressLists(alIndex).Comment)(0), False, -1, TMP_MB_IP_Info, UsersOnThisTik, -1)
                            End If
                            If Not IsNothing(CU) And Not IsNothing(TMP_MB_IP_Info) Then
                                Dim GroupName As String = If(CU.Billing.Group.Name.Length = 0, "NullGroup", CU.Billing.Group.Name)
                                If (GetComment(CU, False) <> AddressLists(alIndex).Comment) AndAlso (AddressLists(alIndex).CommentEncodeProblem = False) Or ("MikroBILL_Group_" & GroupName <> AddressLists(alIndex).list) Then
                                    Dim a As New DelayedAction2(Nothing, TMP_MB_IP_Info, DelayedAction2.DelayedActionID.GroupAdrListID, Nothing, DelayedAction2.ActionType.Change, False, "")
                                    AddToActionStack(a, Back_MT_Controller.Parent)
                                End If
                            Else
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
        ProcessDelayed(DelayedCommands)
    End Sub

    ''' <summary>
    ''' Matches the router's simple queues against the users of this router. A billing queue is
    ''' named "MikroBILL_" or "EldaTor_" (the name GetSpdCMD gives it) and the user's login: a found
    ''' queue is linked to its user (its ID kept
    ''' for the user and this router) and gets a Change when its comment no longer fits; a billing
    ''' queue without a user, a second one for the same user or one the user should not have is
    ''' removed; a user who should have a queue and has none gets an Add. Other queues are left
    ''' alone.
    ''' </summary>
    Friend Sub SetMTLimits(ByVal TikUsers As List(Of User), ByVal QueueSimple As List(Of MTRI), ByVal MyConnection As Settings.Connection, ByVal tmp_UsersArray As List(Of User), ByVal MTObj As MikroTikObjects)
        Dim DelayedCommands As New List(Of Text.StringBuilder)
        Try
            Dim Linked As New HashSet(Of User)
            Dim UsersByLogin As New Dictionary(Of String, User)
            For Each U As User In TikUsers
                If IsNothing(U) Then Continue For
                If Not UsersByLogin.ContainsKey(U.Autorize.Login) Then UsersByLogin.Add(U.Autorize.Login, U)
            Next
            For qi As Integer = 0 To QueueSimple.Count - 1
                Dim Q As MTRI = QueueSimple(qi)
                Try
                    Dim Prefix As String = If(Q.Name.StartsWith("MikroBILL_"), "MikroBILL_", If(Q.Name.StartsWith("EldaTor_"), "EldaTor_", ""))
                    If Prefix.Length = 0 Then Continue For
                    Dim Usr As User = Nothing
                    UsersByLogin.TryGetValue(Q.Name.Substring(Prefix.Length), Usr)
                    Dim Keep As Boolean = Not IsNothing(Usr)
                    If Keep Then Keep = Not Linked.Contains(Usr) And Usr.Autorize.IP_MAC.Count > 0
                    If Keep Then Keep = MyConnection.UseSimpleQueues And MTObj.DelayedActionsObj.IsNeedCreateSimpleQueue(Usr, MyConnection)
                    If Keep Then
                        Linked.Add(Usr)
                        Usr.ActiveState.SetSPDLimID(Q.ID, qi, MyConnection.GUID)
                        If GetComment(Usr, False) <> Q.Comment And Not Q.CommentEncodeProblem Then
                            Dim a As New DelayedAction2(Nothing, Usr.Autorize.IP_MAC(0), DelayedAction2.DelayedActionID.SpdLimID, Nothing, DelayedAction2.ActionType.Change, False, "")
                            AddToActionStack(a, MTObj)
                        End If
                    Else
                        Dim StrBuilder2 As New Text.StringBuilder
                        StrBuilder2.Append(ReturnWithLen("/queue/simple/remove"))
                        StrBuilder2.Append(ReturnWithLen("=numbers=" + Q.ID) + vbNullChar)
                        DelayedCommands.Add(StrBuilder2)
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
            Next
            For Each Usr As User In TikUsers
                Try
                    If IsNothing(Usr) Then Continue For
                    If Linked.Contains(Usr) Then Continue For
                    Usr.ActiveState.SetSPDLimID("", 0, MyConnection.GUID)
                    If Usr.Autorize.IP_MAC.Count = 0 Then Continue For
                    If MyConnection.UseSimpleQueues And MTObj.DelayedActionsObj.IsNeedCreateSimpleQueue(Usr, MyConnection) Then
                        Dim a As New DelayedAction2(Nothing, Usr.Autorize.IP_MAC(0), DelayedAction2.DelayedActionID.SpdLimID, Nothing, DelayedAction2.ActionType.Add, False, "")
                        AddToActionStack(a, MTObj)
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        ProcessDelayed(DelayedCommands)
    End Sub

End Class
End Namespace
