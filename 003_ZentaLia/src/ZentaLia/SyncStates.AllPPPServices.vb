' Reconciles one connection's PPP secrets and service address-list entries with the billing users,
' collecting router commands in a StringBuilder list that is handed to ProcessDelayed at the end.
' CheckAllPPP runs four passes: it clears the per-connection found marks, checks each secret with
' CheckPPP, queues removal of unmatched secrets that carry the billing prefix, and then adds
' secrets for dial-in entries that are still unmarked. CheckAddressList_Services first maps each
' service to the users holding it. It then removes service address-list entries that have no
' holder, and queues change or add actions through AddToActionStack. Both methods share class
' state such as UsersOnThisTik and the one-shot BreakSyncOneTime flag.
Imports System.Text

Namespace ZentaLia
Partial Friend Class SyncStates

    ''' <summary>
    ''' When ProcessPPP2 is off the passes are skipped, but ProcessDelayed still runs on the empty
    ''' command list.
    ''' </summary>
    Public Sub CheckAllPPP(PPP_Secrets As IList(Of String), MyConnection As Settings.Connection, tmp_UsersArray As List(Of User))
        Dim BackCommand As New List(Of StringBuilder)
        If MyConnection.ProcessPPP2 Then
            Try
                If IsNothing(MyConnection) Then Return
                'первый проход - сброс поиска
                For i = tmp_UsersArray.Count - 1 To 0 Step -1
                    Dim tmpuser = tmp_UsersArray(i)
                    For j = tmpuser.Autorize.IP_MAC.Count - 1 To 0 Step -1
                        Dim tmpIPMACInfo = (tmpuser.Autorize.IP_MAC(j))
                        ' Only the mark for this connection's GUID is cleared. Without this reset,
                        ' marks left from an earlier sync would stop pass four from adding missing
                        ' secrets.
                        tmpIPMACInfo.SetFindedPPP(False, MyConnection.GUID)
                    Next
                Next
                ' Holds one flag per secret, at the same index as PPP_Secrets. A secret whose
                ' CheckPPP throws keeps the default False, so the removal pass treats it as
                ' unmatched.
                Dim _isFindPPP(PPP_Secrets.Count - 1) As Boolean
                'второй - поиск
                For c = 0 To PPP_Secrets.Count - 1
                    Try
                        _isFindPPP(c) = CheckPPP(PPP_Secrets(c), MyConnection, BackCommand)
                    Catch ex As Exception
                        ErrorToLog(ex, "", True, False, False)
                    End Try
                Next
                'третий проход - удаление
                For i = _isFindPPP.Length - 1 To 0 Step -1
                    If Not _isFindPPP(i) Then
                        Dim tmpMTRI = FindParams(PPP_Secrets(i), Nothing)
                        ' An unmatched secret is removed only when its CommentUP begins with the
                        ' billing prefix. Secrets without that prefix are never removed here.
                        If tmpMTRI.CommentUP.StartsWith("MIKROBILL_") Then
                            Dim command As New StringBuilder

                            command.Append(ReturnWithLen("/ppp/secret/remove"))
                            ' The secret is addressed by its .id, and both pieces go into one
                            ' StringBuilder that is queued for ProcessDelayed.
                            command.Append(ReturnWithLen("=.id=" & tmpMTRI.ID) & vbNullChar)
                            BackCommand.Add(command)
                        End If
                    End If
                Next
                'четвертый проход -добавление
                For i = tmp_UsersArray.Count - 1 To 0 Step -1
                    Dim tmpuser = tmp_UsersArray(i)
                    ' Secrets are added only for users linked to this connection whose
                    ' Autorize.DialIn is set.
                    If tmpuser.Billing.LinkedToTik3(MyConnection, False) Then
                        If tmpuser.Autorize.DialIn Then
                            For j = tmpuser.Autorize.IP_MAC.Count - 1 To 0 Step -1
                                Dim tmpIPMAC = (tmpuser.Autorize.IP_MAC(j))
                                'add
                                If Not tmpIPMAC.GetFindedPPP(MyConnection.GUID) Then
                                    ' Entry 0 uses the user's main login, and later entries use
                                    ' their own AdditionalCrendential login. A login shorter than
                                    ' 3 characters, such as "ab" (length 2), skips that entry.
                                    If j = 0 Then
                                        If tmpuser.Autorize.Login.Length < 3 Then Continue For
                                    Else
                                        If tmpIPMAC.AdditionalCrendential.Login.Length < 3 Then Continue For

                                    End If
                                    ' Clears the stored users ID for this connection before AddPPP
                                    ' queues the new secret.
                                    tmpIPMAC.SetPPPUsersID("", MyConnection.GUID)
                                    AddPPP(tmpuser, tmpIPMAC, BackCommand)
                                End If
                            Next
                        End If
                    End If

                Next


                Dim Command2 As String = ""
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
        End If
        ' Sits outside both the If and the Try, so commands queued before an exception are still
        ' handed on.
        ProcessDelayed(BackCommand)
    End Sub

    Public Sub CheckAddressList_Services(ByVal MyTik As MikroTik, ByRef AddressLists As List(Of MTRI), ByVal MyConnection As Settings.Connection, tmp_UsersArray As List(Of User))
        Dim BackCommand As New List(Of StringBuilder)
        Try
            If NO_ADDRESS_LISTS Then Return
            If MyConnection.Address_Lists_CreateFor_Services Then
                ' Slot k holds the tmp_UsersArray indexes of users holding the service at position
                ' k of MyParams.ClientServices. The upper bound of Count - 1 gives one list per
                ' service.
                Dim tmpUsersOnService(MyParams.ClientServices.Count - 1) As List(Of Long)
                For i = 0 To tmpUsersOnService.Length - 1
                    tmpUsersOnService(i) = New List(Of Long)

                Next
                For i = 0 To tmp_UsersArray.Count - 1
                    Try
                        Dim tmpUser = tmp_UsersArray(i)
                        For j = tmpUser.Billing.CurServices.Count - 1 To 0 Step -1
                            ' Services whose LastFeeDate is Date.MaxValue are not counted as held,
                            ' and services not found by GUID (index -1) are skipped.
                            If tmpUser.Billing.CurServices(j).LastFeeDate <> Date.MaxValue Then
                                Dim k = FindIndexCore.FindServiceIndexFromGUID2(tmpUser.Billing.CurServices(j).DstGUID)
                                If k > -1 Then
                                    tmpUsersOnService(k).Add(i)
                                End If
                            End If
                        Next
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                    ' BreakSyncOneTime is a one-shot stop. The flag is cleared, whatever is queued
                    ' so far goes to ProcessDelayed, and the method returns without running the
                    ' later loops.
                    If BreakSyncOneTime Then
                        BreakSyncOneTime = False
                        ProcessDelayed(BackCommand)
                        Return
                    End If
                Next


                For i = AddressLists.Count - 1 To 0 Step -1
                    Try
                        Dim tmpMTRI = AddressLists(i)
                        If tmpMTRI.MTRI_Type = AdrListType.ServiceAdrList Then
                            ' Mid is 1-based, so starting at 26 drops the 25-character list prefix
                            ' that the third loop compares against, leaving only the service name.
                            Dim tmpName As String = Mid(tmpMTRI.list, 26)
                            Dim tmpService = FindIndexCore.FindServiceIndex(tmpName)
                            Dim tmpUser4 As User = Nothing
                            Dim tmpIP_MAC4 As Settings.IP_MAC_Info = Nothing
                            ' An entry is kept only when its service exists and has AddressList
                            ' on, its address resolves to a user, and that user's Ind is among the
                            ' service's holders. Every other case removes it.
                            Dim NeedRemove As Boolean = True
                            If Not IsNothing(tmpService) Then
                                If tmpService.AddressList Then
                                    Dim tmpIP_MAC5 As Settings.IP_MAC_Info = Nothing
                                    ' The choice between address2 and a range lookup on address
                                    ' decides which finder is used. The first value from
                                    ' GetStartIndex on the comment is passed as the start index.
                                    If tmpMTRI.address2 Then
                                        tmpUser4 = FindIndexCore.FindUserFromIP3(tmpMTRI.address2, CInt(GetStartIndex(tmpMTRI.Comment)(0)), False, -1, tmpIP_MAC5, UsersOnThisTik, -1)
                                    Else
                                        tmpUser4 = FindIndexCore.FindUserFromIP3withRanger(tmpMTRI.address, CInt(GetStartIndex(tmpMTRI.Comment)(0)), False, -1, tmpIP_MAC5, UsersOnThisTik, -1)
                                    End If
                                    If Not IsNothing(tmpUser4) Then
                                        Dim tmpIndex5 = MyParams.ClientServices.IndexOf(tmpService)
                                        If tmpIndex5 > -1 Then
                                            If tmpUsersOnService(tmpIndex5).IndexOf(tmpUser4.Ind) >= 0 Then
                                                ' Records the kept entry's ID against the matched
                                                ' IP/MAC for this service and connection.
                                                tmpIP_MAC5.SetServicesAdrListIDs(tmpMTRI.ID, tmpService.GUID, MyConnection.GUID)
                                                NeedRemove = False
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                            If NeedRemove Then
                                Dim command As New StringBuilder

                                command.Append(ReturnWithLen("/ip/firewall/address-list/remove"))
                                command.Append(ReturnWithLen("=numbers=" & tmpMTRI.ID) & vbNullChar)
                                BackCommand.Add(command)

                                ' The owner is looked up again into tmpIP_MAC4 so the removed ID
                                ' can also be dropped from that IP/MAC's records. If no user is
                                ' found, only the remove command is queued.
                                If tmpMTRI.address2 Then
                                    tmpUser4 = FindIndexCore.FindUserFromIP3(tmpMTRI.address2, CInt(GetStartIndex(tmpMTRI.Comment)(0)), False, -1, tmpIP_MAC4, UsersOnThisTik, -1)
                                Else
                                    tmpUser4 = FindIndexCore.FindUserFromIP3withRanger(tmpMTRI.address, CInt(GetStartIndex(tmpMTRI.Comment)(0)), False, -1, tmpIP_MAC4, UsersOnThisTik, -1)
                                End If
                                If Not IsNothing(tmpUser4) Then
                                    tmpIP_MAC4.RemoveServiceAdrListID(tmpMTRI.ID, MyConnection.GUID)
                                End If
                            End If
                        End If

                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try

                    If BreakSyncOneTime Then
                        BreakSyncOneTime = False
                        ProcessDelayed(BackCommand)
                        Return
                    End If
                Next

                ' For every user on this connection, each current service and each IP/MAC is
                ' matched against the service address lists, which queues either a change or an
                ' add.
                For i = UsersOnThisTik.Count - 1 To 0 Step -1
                    Dim user As User = UsersOnThisTik(i)
                    Dim tmpComment As String = GetComment(user, False)
                    For j = user.Billing.CurServices.Count - 1 To 0 Step -1
                        Dim tmpServ = (user.Billing.CurServices(j))
                        Dim tmpCustomServInfo As Settings.CustomServiceInfo = tmpServ.DstService
                        If Not IsNothing(tmpCustomServInfo) Then
                            For l = user.Autorize.IP_MAC.Count - 1 To 0 Step -1
                                Dim tmpIP_MAC As Settings.IP_MAC_Info = user.Autorize.IP_MAC(l)

                                For t = AddressLists.Count - 1 To 0 Step -1
                                    Dim tmpMTRI As MTRI = AddressLists(t)

                                    If tmpMTRI.MTRI_Type = AdrListType.ServiceAdrList Then
                                        If CompareIPwithMTRI(tmpIP_MAC, tmpMTRI) Then
                                            ' A match requires the IP comparison to pass and the
                                            ' list name to equal the prefix followed by the
                                            ' service name.
                                            If tmpMTRI.list = "MikroBill_LinkedServices_" & tmpCustomServInfo.Name Then
                                                Dim NeedChange As Boolean = tmpMTRI.Comment <> tmpComment
                                                ' A comment difference is ignored when
                                                ' CommentEncodeProblem is set, but a disabled-state
                                                ' mismatch still forces a change. For example, equal
                                                ' comments with Disabled True and
                                                ' BlockedWithNoMoney2 False give NeedChange True.
                                                If NeedChange AndAlso tmpMTRI.CommentEncodeProblem Then NeedChange = False
                                                NeedChange = NeedChange OrElse tmpMTRI.Disabled <> tmpServ.BlockedWithNoMoney2
                                                If NeedChange Then
                                                    tmpIP_MAC.SetServicesAdrListIDs(tmpMTRI.ID, tmpCustomServInfo.GUID, MyConnection.GUID)

                                                    AddToActionStack(New DelayedAction2(Nothing, tmpIP_MAC, DelayedAction2.DelayedActionID.ServiceAdrList, tmpCustomServInfo, DelayedAction2.ActionType.Change, False, ""), Back_MT_Controller.Parent)
                                                End If
                                                ' Jumping to Label3 skips the add step, so an IP/MAC
                                                ' that matched an entry gets at most one queued
                                                ' action for this service.
                                                GoTo Label3
                                            End If
                                        End If
                                    End If
                                Next
                                ' Reached only when no entry matched. The stored ID is cleared and
                                ' an Add is queued, but only when IsCorrectIP is true.
                                If tmpIP_MAC.IsCorrectIP Then
                                    tmpIP_MAC.SetServicesAdrListIDs("", tmpCustomServInfo.GUID, MyConnection.GUID)
                                    AddToActionStack(New DelayedAction2(Nothing, tmpIP_MAC, DelayedAction2.DelayedActionID.ServiceAdrList, tmpCustomServInfo, DelayedAction2.ActionType.Add, False, ""), Back_MT_Controller.Parent)
                                End If
Label3:
                            Next
                        End If
                    Next
                    If BreakSyncOneTime Then
                        BreakSyncOneTime = False
                        ProcessDelayed(BackCommand)
                        Return
                    End If
                Next
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try

        ' Both the normal end and a logged exception reach this call, while the BreakSyncOneTime
        ' exits hand off their commands on their own path.
        ProcessDelayed(BackCommand)
    End Sub


End Class
End Namespace
