' Reads firewall address-list entries from a MikroTik router over its API, sorts the billing-owned
' entries into list types, and deletes duplicate entries on the router. It also drives the
' per-list checks and the queued LAN-list edits, and builds user-manager user sentences.
' ReadAdrLists returns a list of MTRI entries, and ProcessAdrLists and RefAdrLists each take a
' list of that type as AddressLists. Each read holds MyTik.NetworkLock only while sending; the
' reply is read after the lock is released. SetUserManagerRule returns a sentence for its caller
' to send and also queues follow-up actions on the action stack.
Imports System.Text

Namespace ZentaLia
Partial Class SyncStates
    ''' <summary>
    ''' Returns three kinds of result. An empty list comes back when QuickAct is set or the session
    ''' is not connected and logged in. Nothing comes back when the connection drops after a read or
    ''' a removal. Otherwise it returns the entries owned by the billing prefixes or by a name in
    ''' LanLists, even if an exception cut the work short.
    ''' </summary>
    Friend Function ReadAdrLists(MyTik As MikroTik, LanLists As List(Of String), ParentMTikObject As MikroTikObjects, QuickAct As Boolean) As List(Of MTRI)
        Dim AddressLists_tmp As New List(Of MTRI)
        Try
            ' QuickAct skips all router traffic and yields an empty list rather than Nothing.
            If QuickAct Then
                Return AddressLists_tmp
            End If
            Dim Data1 As New List(Of String)

            Dim FullLists As Boolean = False

            ' With no LAN lists queued for editing, or when Quick is set, only the
            ' billing-prefixed lists are fetched; otherwise nearly every static list is fetched.
            If ParentMTikObject.Mikro.LansListToEdit.Count = 0 Or Quick Then
                FullLists = True
            End If

            Dim FUll As Date = Now

            If Not FullLists Then
                ' API logging is muted only for the sends and is turned back on before the reply
                ' is read.
                MyTik.TemporaryNoWriteAPIlogs = True
                SyncLock MyTik.NetworkLock
                    MyTik.Send("/ip/firewall/address-list/print")
                    MyTik.Send("=.proplist=.id,address,list,disabled,comment")
                    MyTik.Send("?=dynamic=false")
                    ' RouterOS compares names case-sensitively, so this query returns static
                    ' entries whose list sorts before "BadHosts".
                    MyTik.Send("?<list=BadHosts")
                    ' "?#&" ANDs the preceding query conditions, so static-only and the name bound
                    ' must both hold.
                    MyTik.Send("?#&", True)
                End SyncLock
                MyTik.TemporaryNoWriteAPIlogs = False
                ' Each returned string is parsed into one MTRI further down.
                Data1 = MyTik.ReadToEnd

                ' Nothing, unlike the empty list returned further down, tells the caller that the
                ' link dropped mid-read.
                If Not MyTik.Connected Then
                    WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & vbNewLine & GetStackTrace, False)
                    Return Nothing
                End If

                MyTik.TemporaryNoWriteAPIlogs = True
                SyncLock MyTik.NetworkLock
                    MyTik.Send("/ip/firewall/address-list/print")
                    MyTik.Send("=.proplist=.id,address,list,disabled,comment")
                    MyTik.Send("?=dynamic=false")
                    ' Together with the first query, this skips names from "BadHosts" up to
                    ' "BadHostt". For example, "BadHosts" and "BadHosts2" are skipped, while
                    ' "BadGuys" and "Clients" are returned.
                    MyTik.Send("?>list=BadHostt")
                    MyTik.Send("?#&", True)
                End SyncLock
                MyTik.TemporaryNoWriteAPIlogs = False
                Data1.AddRange(MyTik.ReadToEnd)

                If Not MyTik.Connected Then
                    WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & vbNewLine & GetStackTrace, False)
                    Return Nothing
                End If
            Else
                MyTik.TemporaryNoWriteAPIlogs = True
                SyncLock MyTik.NetworkLock
                    MyTik.Send("/ip/firewall/address-list/print")
                    MyTik.Send("=.proplist=.id,address,list,disabled,comment")
                    MyTik.Send("?=dynamic=false")
                    ' The two bounds select names strictly between "MikroBILL" and "MikroBILM".
                    ' For example, "MikroBILL_USERS" matches, but a bare "MikroBILL" does not.
                    MyTik.Send("?>list=MikroBILL")
                    MyTik.Send("?<list=MikroBILM")
                    MyTik.Send("?#&", True)
                End SyncLock
                MyTik.TemporaryNoWriteAPIlogs = False
                Data1 = MyTik.ReadToEnd

                If Not MyTik.Connected Then
                    WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & vbNewLine & GetStackTrace, False)
                    Return Nothing
                End If

                MyTik.TemporaryNoWriteAPIlogs = True
                SyncLock MyTik.NetworkLock
                    MyTik.Send("/ip/firewall/address-list/print")
                    MyTik.Send("=.proplist=.id,address,list,disabled,comment")
                    MyTik.Send("?=dynamic=false")
                    ' A second range catches the same prefix written as "MikroBill", because the
                    ' router's comparison is case-sensitive.
                    MyTik.Send("?>list=MikroBill")
                    MyTik.Send("?<list=MikroBilm")
                    MyTik.Send("?#&", True)
                End SyncLock
                MyTik.TemporaryNoWriteAPIlogs = False
                Data1.AddRange(MyTik.ReadToEnd)

                If Not MyTik.Connected Then
                    WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & vbNewLine & GetStackTrace, False)
                    Return Nothing
                End If
            End If


            ' A session that is no longer connected or logged in yields an empty list, not
            ' Nothing.
            If Not MyTik.Connected Or Not MyTik.LogedIn Then
                Return New List(Of MTRI)
            End If

            Dim DoneREcive As Single = (Now - FUll).TotalSeconds

            Dim FindedRecord As New List(Of MTRI)
            For I As Integer = 0 To Data1.Count - 1
                Dim Ind1 As MTRI = FindParams_AddressList(Data1(I))
                FindedRecord.Add(Ind1)
            Next

            Dim GetList As Date = Now
            Dim FindCheckes As Single = (Now - GetList).TotalSeconds
            Dim Workout As String = ""
            Dim ResultsToWork As New List(Of MTRI)


            For Each ind In FindedRecord
                ' A failure on one record is logged and the loop moves on to the next record. An
                ' entry already added to AddressLists_tmp stays there.
                Try
                    Dim SetToServerLists As Boolean = False

                    ' An entry is billing-owned when either its upper-cased list name or its
                    ' comment starts with "MIKROBILL_". Only billing-owned entries get a type.
                    If ind.listUP.StartsWith("MIKROBILL_") Then
                        AddressLists_tmp.Add(ind)
                        SetToServerLists = True
                    ElseIf ind.CommentUP.StartsWith("MIKROBILL_") Then
                        AddressLists_tmp.Add(ind)
                        SetToServerLists = True
                    ElseIf LanLists.IndexOf(ind.listUP) > -1 Then
                        AddressLists_tmp.Add(ind)
                    End If

                    If SetToServerLists Then
                        ' Order matters, because the first matching prefix wins. CREDIT, TURBO and
                        ' OFF_ are tested before the generic "MIKROBILL_TARIF_" branch.
                        If ind.listUP.StartsWith("MIKROBILL_LANBALL") Then
                            ind.MTRI_Type = AdrListType.BalanceAdrListID
                        ElseIf ind.listUP.StartsWith("MIKROBILL_TARIF_CREDIT") Then
                            ind.MTRI_Type = AdrListType.CreditAdrList
                        ElseIf ind.listUP.StartsWith("MIKROBILL_TARIF_TURBO") Then
                            ind.MTRI_Type = AdrListType.TurboAdrListID
                        ElseIf ind.listUP.StartsWith("MIKROBILL_PROMISEDP") Then
                            ind.MTRI_Type = AdrListType.DelayedPayAdrListID
                        ElseIf ind.listUP.StartsWith("MIKROBILL_GROUP_") Then
                            ind.MTRI_Type = AdrListType.GroupAdrList
                        ElseIf ind.listUP.StartsWith("MIKROBILL_OFF_US") Then
                            ind.MTRI_Type = AdrListType.OffUsrAdrList
                        ElseIf ind.listUP.StartsWith("MIKROBILL_USERS") Then
                            ind.MTRI_Type = AdrListType.OnUsrAdrList
                        ElseIf ind.listUP.StartsWith("MIKROBILL_WHITEIP_US") Then
                            ind.MTRI_Type = AdrListType.WhiteUsrAdrList
                        ElseIf ind.listUP.StartsWith("MIKROBILL_ALL_USERS") Then
                            ind.MTRI_Type = AdrListType.AllUsrAdrList
                        ElseIf ind.listUP.StartsWith("MIKROBILL_LINKEDS") Then
                            ind.MTRI_Type = AdrListType.ServiceAdrList
                        ElseIf ind.listUP.StartsWith("MIKROBILL_TARIF_OFF_") Then
                            ind.MTRI_Type = AdrListType.TariffOffAdrList
                        ElseIf ind.listUP.StartsWith("MIKROBILL_TARIF_") And Not ind.listUP.StartsWith("MIKROBILL_TARIF_OFF_") Then
                            ind.MTRI_Type = AdrListType.TariffOnAdrList
                        ElseIf ind.listUP.StartsWith("MIKROBILL_ALL_DROP") Then
                            ind.MTRI_Type = AdrListType.AllDrop
                        End If
                        ' Billing-owned entries whose list matched no prefix keep type Def. They
                        ' stay in the result but are left out of the duplicate pass.
                        If Not ind.MTRI_Type = AdrListType.Def Then
                            ResultsToWork.Add(ind)
                        End If
                    Else
                        Dim stop22 As String = ""
                    End If
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
            Next


            ' If an exception occurs here, the duplicate pass ends without logging, and the
            ' entries gathered so far are still returned.
            Try

                ' Both loops run from the end of ResultsToWork so that RemoveAt on the inner index
                ' does not shift entries the inner loop has yet to visit.
                For I = ResultsToWork.Count - 1 To 0 Step -1
                    Dim R_item = ResultsToWork(I)
                    ' An entry whose address2 is zero is never compared with others, so it is
                    ' never removed as a duplicate.
                    If Not R_item.address2 = 0 Then
                        For XI = ResultsToWork.Count - 1 To 0 Step -1

                            Dim R_itemX = ResultsToWork(XI)
                            ' Whether or not the comment hashes match, entries with the same
                            ' address2 and list hash count as duplicates. The entry at the outer
                            ' index is kept. For example, with equal entries at indexes 0 and 2,
                            ' the pass with I=2 removes index 0, so the entry read later survives.
                            If R_item.address2 = R_itemX.address2 Then
                                If Not XI = I Then

                                    If R_item.CommentIntHash = R_itemX.CommentIntHash Then
                                        If R_item.ListUP_IntHash = R_itemX.ListUP_IntHash Then


                                            ' The duplicate is deleted on the router by its .id
                                            ' before it is dropped from both local lists.
                                            Dim result4 = New List(Of String) From {
                                                "/ip/firewall/address-list/remove",
                                                "=numbers=" & ResultsToWork(XI).ID
                                            }
                                            MyTik.Send3(result4)

                                            Dim tmp3 As List(Of String) = MyTik.ReadToEnd
                                            If Not MyTik.Connected Then
                                                WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & vbNewLine & GetStackTrace, False)
                                                Return Nothing
                                            End If
                                            ' The entry leaves both ResultsToWork and
                                            ' AddressLists_tmp, which is what gets returned.
                                            AddressLists_tmp.Remove(R_itemX)
                                            ResultsToWork.RemoveAt(XI)
                                            ' Continue For resumes the inner XI loop, so the
                                            ' remaining entries are still compared against the
                                            ' same R_item.
                                            Continue For
                                        End If
                                    Else
                                        ' An entry whose comment differs is still removed when the
                                        ' address and list match.
                                        If R_item.ListUP_IntHash = R_itemX.ListUP_IntHash Then


                                            Dim result4 = New List(Of String) From {
                                                "/ip/firewall/address-list/remove",
                                                "=numbers=" & ResultsToWork(XI).ID
                                            }
                                            MyTik.Send3(result4)

                                            Dim tmp3 As List(Of String) = MyTik.ReadToEnd
                                            If Not MyTik.Connected Then
                                                WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & vbNewLine & GetStackTrace, False)
                                                Return Nothing
                                            End If
                                            AddressLists_tmp.Remove(R_itemX)
                                            ResultsToWork.RemoveAt(XI)
                                            Continue For
                                        End If
                                    End If

                                End If
                            End If

                        Next
                    End If
                Next

                Dim D2 As String = ""

            Catch ex As Exception
            End Try

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        ' Also reached after an outer exception has been logged, so callers may receive a partly
        ' filtered list.
        Return AddressLists_tmp
    End Function

    ''' <summary>
    ''' Runs the address-list checks against the entries that ReadAdrLists produced.
    ''' </summary>
    Friend Sub ProcessAdrLists(ParentMTikObject As MikroTikObjects, MyTik As MikroTik, AddressLists As List(Of MTRI), ParentConnection As Settings.Connection, tmp_UsersArray As List(Of User))
        Try
            Dim USA As Integer = 0
            ' Groops is sized from UsersArray, not from tmp_UsersArray. With an empty UsersArray,
            ' USA is -1 and Groops becomes an empty array.
            USA = UsersArray.Count - 1
            Dim Groops(USA) As List(Of Long)
            Dim TarifDataKeyAdress(999, USA) As Boolean


            ' Groops is passed to the first four checks, so anything one of them stores in it is
            ' seen by the checks after it. An exception in any check skips every later one.
            CheckAddressList_OnOffCredit(MyTik, AddressLists, Groops, ParentConnection, tmp_UsersArray, ParentMTikObject)
            CheckAddressList_Groups(MyTik, AddressLists, Groops, ParentConnection, tmp_UsersArray)
            CheckAddressList_Turbos(MyTik, AddressLists, Groops, ParentConnection, tmp_UsersArray)
            CheckAddressList_DelayedPays(MyTik, AddressLists, Groops, ParentConnection, tmp_UsersArray)
            ' The services check is the only one that does not receive Groops.
            CheckAddressList_Services(MyTik, AddressLists, ParentConnection, tmp_UsersArray)

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Handles each queued LAN-list edit once and removes it from the queue.
    ''' </summary>
    Friend Sub RefAdrLists(ParentMTikObject As MikroTikObjects, MyTik As MikroTik, AddressLists As List(Of MTRI), ParentConnection As Settings.Connection)
        Try
            Dim WorkedNames As New List(Of String)

            ' The bound comes from ParentMTikObject.Mikro.LansListToEdit, while entries are read
            ' and removed through Back_MT_Controller.LansListToEdit. Walking backwards keeps the
            ' indexes valid after each RemoveAt.
            For I As Integer = ParentMTikObject.Mikro.LansListToEdit.Count - 1 To 0 Step -1

                Try
                    ' Because the walk starts at the end, the most recently queued edit for a name
                    ' is applied, and older edits for that name are dropped. For example, if
                    ' "Clients" is queued at indexes 1 and 4, only index 4 is applied.
                    If WorkedNames.IndexOf(Back_MT_Controller.LansListToEdit(I)(0)) > -1 Then
                    ElseIf IsNothing(Back_MT_Controller.LansListToEdit) Then
                    ElseIf IsNothing(Back_MT_Controller.LansListToEdit(I)) Then
                    Else
                        ' Element 3 holds the LAN GUID. An edit whose GUID matches no LAN is
                        ' removed from the queue without being applied.
                        Dim INdex = FindLanIndexFromGUID(Back_MT_Controller.LansListToEdit(I)(3))


                        If INdex > -1 Then
                            Try

                                ' A "BadHosts" edit runs on its own lowest-priority thread, which
                                ' is not waited for. Its name is not recorded, so a second
                                ' "BadHosts" request in the same pass starts another thread.
                                If Not Back_MT_Controller.LansListToEdit(I)(0) = "BadHosts" Then
                                    EDIT_LAN_LIST(Back_MT_Controller.LansListToEdit(I), AddressLists, ParentConnection, ParentMTikObject)

                                    WorkedNames.Add(Back_MT_Controller.LansListToEdit(I)(0))
                                    ' Element 2 is cleared once the edit has been applied
                                    ' synchronously.
                                    Back_MT_Controller.LansListToEdit(I)(2) = ""
                                Else
                                    Dim BadHostWorker As New BadHostClass(Me, ParentConnection, ParentMTikObject)

                                    Dim MySpeedLimiterThread As New Threading.Thread(AddressOf BadHostWorker.BadHost_EDIT_LAN_LIST)
                                    MySpeedLimiterThread.Priority = Threading.ThreadPriority.Lowest
                                    MySpeedLimiterThread.Start()
                                End If

                            Catch ex As Exception
                                ErrorToLog(ex, , True)
                            End Try


                        End If
                    End If

                    ' Every entry that reaches this point is dequeued, whether it was applied,
                    ' skipped or failed. An exception thrown by the name check above bypasses this
                    ' removal.
                    Back_MT_Controller.LansListToEdit.RemoveAt(I)
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a user-manager add or set sentence, one word per ReturnWithLen call, and queues
    ''' related actions.
    ''' </summary>
    Public Function SetUserManagerRule(IPobj As Settings.IP_MAC_Info, Optional SetID As String = "") As StringBuilder
        Dim Result_s As New StringBuilder
        Try
            Dim CurrentUser = IPobj.Parent
            ' An empty SetID means the user is being added. An add is skipped entirely, and an
            ' empty builder returned, when the group has no user-manager customer.
            If String.IsNullOrEmpty(SetID) Then
                If String.IsNullOrEmpty(CurrentUser.Billing.Group.UserManagerCustomer) Then
                    Return Result_s
                End If
                Result_s.Append(ReturnWithLen("/tool/user-manager/user/add"))
            Else
                Result_s.Append(ReturnWithLen("/tool/user-manager/user/set"))
                Result_s.Append(ReturnWithLen("=.id=" & SetID))
            End If
            Dim IndX = CurrentUser.Ind
            ' A negative Ind is clamped to zero before it is used in the name text.
            If IndX < 0 Then IndX = 0
            Dim tmp8 As String = "MikroBILL_" & If(Not String.IsNullOrEmpty(CurrentUser.Billing.Tarif.Name), CurrentUser.Billing.Tarif.Name & "\" & CurrentUser.Autorize.Client & "|" & IndX & "|" & CurrentUser.Autorize.ShortGUID, CurrentUser.Autorize.Client & "|" & IndX & "|" & CurrentUser.Autorize.ShortGUID)

            If CurrentUser.Billing.Tarif.UseCallerID Then Result_s.Append(ReturnWithLen("=caller-id=" & GetCallerID(IPobj)))
            ' The user is enabled if billing status is on, weekend access applies, or the group
            ' does not let user-manager change user state. For example, a user with status off, no
            ' weekend access and state changes allowed gets "yes".
            Result_s.Append(ReturnWithLen("=disabled=" & If(CurrentUser.Billing.StatusON = True Or CurrentUser.Billing.CheckAccessInWeekend = True Or CurrentUser.Billing.Group.UserManagerChangeUserState = False, "no", "yes")))
            ' On a set, the customer word is left out when the group has none.
            If Not String.IsNullOrEmpty(CurrentUser.Billing.Group.UserManagerCustomer) Then Result_s.Append(ReturnWithLen("=customer=" & CurrentUser.Billing.Group.UserManagerCustomer))
            Result_s.Append(ReturnWithLen("=email=" & CurrentUser.PersonalInfo.Mail))
            Result_s.Append(ReturnWithLen("=first-name=" & CurrentUser.PersonalInfo.Name_Translit))
            Result_s.Append(ReturnWithLen("=last-name=" & CurrentUser.PersonalInfo.SecondName_Translit))
            Result_s.Append(ReturnWithLen("=ip-address=" & IPobj.IP))
            Result_s.Append(ReturnWithLen("=password=" & CurrentUser.Autorize.Pass))
            Result_s.Append(ReturnWithLen("=comment=" & GetComment(CurrentUser, True)))
            ' The trailing null character ends the sentence after the username word.
            Result_s.Append(ReturnWithLen("=username=" & CurrentUser.Autorize.Login) & vbNullChar)

            If String.IsNullOrEmpty(SetID) Then

                ' An add also queues a delayed UserManager Add action for the same IP object.
                Dim newworker As New DelayedAction2(Nothing, IPobj, DelayedAction2.DelayedActionID.UserManager, Nothing, DelayedAction2.ActionType.Add)
                AddToActionStack(newworker, Back_MT_Controller.Parent)
            Else
                Dim workProfile = CurrentUser.Billing.Group.UserManagerProfile
                ' The group profile takes priority, and the tariff profile is used only when the
                ' group's profile is empty. When both are empty, no profile actions are queued.
                If workProfile.Length = 0 Then workProfile = CurrentUser.Billing.Tarif.UserManagerProfile

                If workProfile.Length > 0 Then
                    Dim sbUM_Active = New StringBuilder

                    ' The profile clear is queued first and the create-and-activate action second,
                    ' so the old profiles are cleared before the new one is applied.
                    sbUM_Active.Append(ReturnWithLen("/tool/user-manager/user/clear-profiles"))
                    sbUM_Active.Append(ReturnWithLen("=numbers=" & CurrentUser.Autorize.Login) & vbNullChar)
                    Dim newworker1 As New DelayedAction2(sbUM_Active, IPobj, DelayedAction2.DelayedActionID.NoAction, Nothing, DelayedAction2.ActionType.Change)

                    AddToActionStack(newworker1, Back_MT_Controller.Parent)

                    sbUM_Active = New StringBuilder
                    sbUM_Active.Append(ReturnWithLen("/tool/user-manager/user/create-and-activate-profile"))
                    sbUM_Active.Append(ReturnWithLen("=numbers=" & CurrentUser.Autorize.Login))
                    sbUM_Active.Append(ReturnWithLen("=customer=" & CurrentUser.Billing.Group.UserManagerCustomer))
                    sbUM_Active.Append(ReturnWithLen("=profile=" & workProfile) & vbNullChar)

                    Dim newworker2 As New DelayedAction2(sbUM_Active, IPobj, DelayedAction2.DelayedActionID.NoAction, Nothing, DelayedAction2.ActionType.Change)

                    AddToActionStack(newworker2, Back_MT_Controller.Parent)


                End If
            End If

            Return Result_s
        Catch ex As Exception
            ' After an exception, the builder is returned with whatever words were appended before
            ' the failure.
            ErrorToLog(ex, , True)
        End Try

        Return Result_s
    End Function
End Class
End Namespace
