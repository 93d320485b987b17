' Reconciles the router's ARP table with the users assigned to this router during a sync pass. The
' first loop walks the ARP records and links each to a user by IP. It stores each record's ID and
' position on the matching IP/MAC entry, and it queues removal of records that belong to no user
' or break that user's settings. The second loop walks the users and compares each linked record
' with the entry's IP, MAC, interface and comment. It then schedules Change, Remove or Add actions
' through AddToActionStack. Raw remove commands collect in DelayedList, and ProcessDelayed sends
' them on every exit past the opening guards.
Imports System.Text
Imports MikroBILL.FindIndexCore

Namespace ZentaLia
Partial Class SyncStates

    ''' <summary>
    ''' Returns False when the pass is skipped or interrupted by BreakSyncOneTime. Returns True when
    ''' ARP reading is off for this connection, when the pass completes, and also after an exception
    ''' has been logged.
    ''' </summary>
    Public Function ProcessARP(ARPList As List(Of MTRI), MyTik As MikroTik, MyConnection As Settings.Connection) As Boolean
        ' Remove command sentences from both loops gather here and are sent together by
        ' ProcessDelayed.
        Dim DelayedList As New List(Of StringBuilder)
        Try

            If NO_READ_DHCP_LEASE Then Return False
            If Not MyConnection.ReadARPFromList Then Return True
            If IsNothing(UsersOnThisTik) Then Return False

            ' Row is the user index and column is the entry index in that user's IP_MAC list, as
            ' reported by the lookup below. The third loop re-adds ARP for every valid entry whose
            ' cell stayed False.
            Dim UsersIPtoIndex As Boolean(,) = New Boolean(UsersOnThisTik.Count - 1, 1000 - 1) {}

            ' The position i is stored through SetARPrecordID and is read back later as
            ' UserARPfrombase. ARPList itself is never modified here, so stored positions stay
            ' valid for the whole call.
            For i As Integer = ARPList.Count - 1 To 0 Step -1
                Dim RecordUser As User = Nothing
                ' GetStartIndex derives a search start from the record's comment, and only its
                ' first element is used.
                Dim tmArr = GetStartIndex(ARPList(i).Comment)
                Dim UsersArrayStartIndex As Integer = tmArr(0)
                Dim ipinfo As Settings.IP_MAC_Info = Nothing
                Dim iparray As Integer = 0

                ' The user is matched by numeric IP. ipinfo and iparray come back pointing at the
                ' matched IP/MAC entry.
                RecordUser = FindUserFromIP3(ARPList(i).address2, UsersArrayStartIndex, False, UsersArrayStartIndex, ipinfo, UsersOnThisTik, iparray)
                If Not IsNothing(RecordUser) Then UsersIPtoIndex(UsersArrayStartIndex, iparray) = True

                If Not IsNothing(RecordUser) Then
                    If Not ARPList(i).InterfaceName = RecordUser.Autorize.InterfaseName Then UsersArrayStartIndex = -1

                End If


                'If link to user
                If Not IsNothing(RecordUser) Then

                    ' A record is bound only if it sits on the user's interface or is static. A
                    ' dynamic record on another interface is left alone.
                    If (ARPList(i).InterfaceName = RecordUser.Autorize.InterfaseName) Or Not ARPList(i).Dynamic Then
                        ipinfo.SetARPrecordID(ARPList(i).ID, MyConnection.GUID, i)

                        ' A static record whose entry has no valid MAC, or any matched record of a
                        ' dial-in user whose group has NoDHCPandARPForPPP, goes to RemoveARP.
                        If Not ipinfo.IsCorrectMAC And Not ARPList(i).Dynamic Then
                            GoTo RemoveARP
                        End If
                        If RecordUser.Autorize.DialIn And RecordUser.Billing.Group.NoDHCPandARPForPPP Then GoTo RemoveARP

                        ' A dynamic record for an entry with a known MAC is replaced by queuing
                        ' Remove and then Add for that entry, in that order.
                        If ARPList(i).Dynamic And ipinfo.MAC_INT <> 0 Then
                            Dim a1 = New Core_Base.DelayedAction2(Nothing, ipinfo, Core_Base.DelayedAction2.DelayedActionID.ARPrecordID, Nothing, Core_Base.DelayedAction2.ActionType.Remove, False, "")
                            AddToActionStack(a1, Back_MT_Controller.Parent)
                            a1 = New Core_Base.DelayedAction2(Nothing, ipinfo, Core_Base.DelayedAction2.DelayedActionID.ARPrecordID, Nothing, Core_Base.DelayedAction2.ActionType.Add, False, "")
                            AddToActionStack(a1, Back_MT_Controller.Parent)
                        End If
                    End If

                    ' Only a non-empty tariff is checked. MakeStaticMACOnly forces DropStaticARP
                    ' off.
                    If RecordUser.Billing.Tarif.Name.Length > 0 Then
                        If RecordUser.Billing.Tarif.MakeStaticMACOnly Then RecordUser.Billing.DropStaticARP = False
                    End If
                ElseIf ARPList(i).Comment.Contains("MikroBill") Or ARPList(i).Comment.Contains("|") Then
RemoveARP:          'удаляем ARP если в комментах в дата базе нет пользователя, но в микротике элементы геерированы

                    Dim arpRemove = New StringBuilder
                    arpRemove.Append(ReturnWithLen("/ip/arp/remove"))
                    arpRemove.Append(ReturnWithLen("=numbers=" & ARPList(i).ID) & vbNullChar)
                    DelayedList.Add(arpRemove)
                    ' A removed record skips the interruption check for this iteration.
                    Continue For
                End If

                ' The flag is one-shot, so it is reset, and pending removals are still flushed
                ' before quitting.
                If BreakSyncOneTime Then
                    BreakSyncOneTime = False
                    ProcessDelayed(DelayedList)
                    Return False
                End If

            Next


            Dim AllUsersListARPSets As Boolean = True

            For J As Integer = UsersOnThisTik.Count - 1 To 0 Step -1
                Dim CurUser As User = UsersOnThisTik(J)
                ' This is the comment a record owned by this user should carry. A mismatch forces
                ' a rewrite below.
                Dim Comment As String = GetComment(CurUser, False) & " (MikroBill)"


                For Each ipinfo As Settings.IP_MAC_Info In CurUser.Autorize.IP_MAC
                    If ipinfo.IsCorrectIP Then
                        If ipinfo.IsCorrectMAC Then
                            Dim IgnoreCommentCheck As Boolean = False
                            ' The position stored by the first loop for this connection. A value
                            ' of -1 or one past the list end means no linked record.
                            Dim UserARPfrombase = ipinfo.GetARPrecordIndex(MyConnection.GUID)

                            If (UserARPfrombase > -1) And (UserARPfrombase <= ARPList.Count - 1) Then

                                'Если по итогу тот же IP то ок
                                If ipinfo.IP_INT = ARPList(UserARPfrombase).address2 Then

                                    Dim ARPMAC As String = ARPList(UserARPfrombase).MAC_address
                                    Dim ARPMACint As Long = ARPList(UserARPfrombase).MAC2
                                    If String.IsNullOrEmpty(ARPMAC) Then ARPMAC = ARPList(UserARPfrombase).MAC

                                    ' A user with no interface name adopts the interface of its
                                    ' linked record.
                                    If String.IsNullOrEmpty(CurUser.Autorize.InterfaseName) Then CurUser.Autorize.InterfaseName = ARPList(UserARPfrombase).InterfaceName
                                    Dim NeedRewriteComment As Boolean = ARPList(UserARPfrombase).Comment <> Comment
                                    ' A comment that differs only because of an encoding problem
                                    ' does not trigger a rewrite.
                                    If NeedRewriteComment Then If ARPList(UserARPfrombase).CommentEncodeProblem Then NeedRewriteComment = False
                                    ' An update is needed on a MAC mismatch, a comment mismatch,
                                    ' or a different user interface that exists in this
                                    ' connection. For example, same IP, same MAC, same interface
                                    ' and equal comment queue nothing and move to the next entry.
                                    If (Not ipinfo.MAC_INT = ARPMACint) Or (CurUser.Autorize.InterfaseName <> ARPList(UserARPfrombase).InterfaceName And MyConnection.InterfacesList.IndexOf(CurUser.Autorize.InterfaseName) > -1) Or NeedRewriteComment Then
                                        ' DropDynamicARP skips the in-place update and goes to the
                                        ' full remove-and-re-add path.
                                        If CurUser.Billing.DropDynamicARP Then GoTo ReAddARP

                                        ipinfo.SetARPrecordID(ARPList(UserARPfrombase).ID, MyConnection.GUID, UserARPfrombase)

                                        ' A dynamic record gets a queued Remove and then the
                                        ' re-add path instead of a Change.
                                        If ARPList(UserARPfrombase).Dynamic Then
                                            Dim act = New Core_Base.DelayedAction2(Nothing, ipinfo, Core_Base.DelayedAction2.DelayedActionID.ARPrecordID, Nothing, Core_Base.DelayedAction2.ActionType.Remove, False, "")
                                            AddToActionStack(act, Back_MT_Controller.Parent)
                                            GoTo ReAddARP
                                        End If


                                        If Not (CurUser.Autorize.DialIn And CurUser.Billing.Group.NoDHCPandARPForPPP) Then
                                            Dim ActUserIPadd = New Core_Base.DelayedAction2(Nothing, ipinfo, Core_Base.DelayedAction2.DelayedActionID.ARPrecordID, Nothing, Core_Base.DelayedAction2.ActionType.Change, False, "")
                                            AddToActionStack(ActUserIPadd, Back_MT_Controller.Parent)
                                        End If

                                        IgnoreCommentCheck = True
                                    End If

                                    Continue For
                                ElseIf ARPList(UserARPfrombase).MAC_address2 = ipinfo.MAC_INT Then

                                    Dim arpRemove = New StringBuilder
                                    arpRemove.Append(ReturnWithLen("/ip/arp/remove"))
                                    arpRemove.Append(ReturnWithLen("=numbers=" & ARPList(UserARPfrombase).ID) & vbNullChar)
                                    DelayedList.Add(arpRemove)

                                    IgnoreCommentCheck = True
                                End If

                            End If
                            ' DropDynamicARP is consumed after one use.
                            If CurUser.Billing.DropDynamicARP Then CurUser.Billing.DropDynamicARP = False

                            'удаляем дублирующиеся ARP'шки
                            If IgnoreCommentCheck Then Continue For

' Reached when no valid linked record exists, or by jump from the update branch.
ReAddARP:
                            If (CurUser.Autorize.InterfaseName.Length > 0) Then
                                ' Nothing is re-added if the user's interface is not known on this
                                ' connection.
                                If Not MyConnection.InterfacesList.IndexOf(CurUser.Autorize.InterfaseName) > -1 Then Continue For

                                ' Every record sharing the entry's IP or MAC is removed. For
                                ' example, an entry with IP A and MAC X removes both a record with
                                ' IP A and MAC Y and a record with IP B and MAC X.
                                For z As Integer = ARPList.Count - 1 To 0 Step -1
                                    If (ARPList(z).address2 = ipinfo.IP_INT) Or (ARPList(z).MAC2 = ipinfo.MAC_INT) Then

                                        Dim arpRemove = New StringBuilder
                                        arpRemove.Append(ReturnWithLen("/ip/arp/remove"))
                                        arpRemove.Append(ReturnWithLen("=numbers=" & ARPList(z).ID) & vbNullChar)
                                        DelayedList.Add(arpRemove)
                                    End If
                                Next

                                ' Remove is queued before Add, so the entry's record is rebuilt in
                                ' that order.
                                Dim ActRemoveIncorectARP = New Core_Base.DelayedAction2(Nothing, ipinfo, Core_Base.DelayedAction2.DelayedActionID.ARPrecordID, Nothing, Core_Base.DelayedAction2.ActionType.Remove, False, "")
                                AddToActionStack(ActRemoveIncorectARP, Back_MT_Controller.Parent)

                                If Not (CurUser.Autorize.DialIn And CurUser.Billing.Group.NoDHCPandARPForPPP) Then
                                    Dim ActBackAddIP = New Core_Base.DelayedAction2(Nothing, ipinfo, Core_Base.DelayedAction2.DelayedActionID.ARPrecordID, Nothing, Core_Base.DelayedAction2.ActionType.Add, False, "")
                                    AddToActionStack(ActBackAddIP, Back_MT_Controller.Parent)
                                End If

                            End If
                        End If
                    End If
                Next

                'Удаляем или добавляем статические АРП для current юзера

                If CurUser.Billing.DropDynamicARP Then CurUser.Billing.DropDynamicARP = False

                ' Valid entries that no ARP record matched in the first loop have their stored ID
                ' cleared, and an Add is queued for them.
                For i As Integer = CurUser.Autorize.IP_MAC.Count - 1 To 0 Step -1

                    ' Row J exists only if the user list has not grown since the array was sized.
                    If UsersIPtoIndex.GetLength(0) > J Then
                        Dim NevEnable As Boolean = UsersIPtoIndex(J, i)
                        Dim ipinfo = CurUser.Autorize.IP_MAC(i)
                        ' The MAC must also be longer than 10 characters.
                        If ipinfo.IsCorrectMAC And ipinfo.IsCorrectIP And Not NevEnable And ipinfo.MAC.Length > 10 Then
                            ipinfo.SetARPrecordID("", Back_MT_Controller.Parent.MyConnection.GUID, -1)

                            If Not (CurUser.Autorize.DialIn And CurUser.Billing.Group.NoDHCPandARPForPPP) Then
                                Dim ActBackAddIP = New Core_Base.DelayedAction2(Nothing, ipinfo, Core_Base.DelayedAction2.DelayedActionID.ARPrecordID, Nothing, Core_Base.DelayedAction2.ActionType.Add, False, "")
                                AddToActionStack(ActBackAddIP, Back_MT_Controller.Parent)
                            End If
                        End If
                    End If

                Next

                ' Interruption is checked once per user, after all of its entries.
                If BreakSyncOneTime Then
                    BreakSyncOneTime = False
                    ProcessDelayed(DelayedList)
                    Return False
                End If
            Next

        Catch ex As Exception
            ' The error is logged and not rethrown. Execution continues to the flush and returns
            ' True.
            ErrorToLog(ex, "", False, False, False)
        End Try

        ProcessDelayed(DelayedList)
        Return True
    End Function

End Class
End Namespace
