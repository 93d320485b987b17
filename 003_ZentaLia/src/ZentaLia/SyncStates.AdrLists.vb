' Reads a router's static firewall address-list entries over the RouterOS API, keeps the
' MikroBILL_ ones and the requested LAN lists, types the MikroBILL_ ones by list-name prefix and
' deletes duplicate typed entries on the router. ProcessAdrLists runs a list of such entries
' through five category checks in a fixed order. RefAdrLists drains the pending LAN-list edit
' queue, applying each list name once. SetUserManagerRule builds a User Manager add or set
' sentence for one user IP and queues follow-up actions. CheckPPPSrv compares PPP server state
' with what linked dial-in users need and queues enable, add and remove commands. Every router
' read here is followed by a MyTik.Connected check that abandons the method when the link is gone.
Imports System.Text

Namespace ZentaLia
Partial Friend Class SyncStates

    ''' <summary>
    ''' Returns the kept entries, or an empty list when QuickAct is set or the session is down after
    ''' reading, or Nothing when the connection drops during a read or a removal; callers must
    ''' handle all three.
    ''' </summary>
    Friend Function ReadAdrLists(ByVal MyTik As MikroTik,
                                 ByVal LanLists As List(Of String),
                                 ByVal ParentMTikObject As MikroTikObjects,
                                 ByVal QuickAct As Boolean) As List(Of MTRI)
        ReadAdrLists = New List(Of MTRI)
        Try
            If QuickAct Then Exit Function
            Dim GetLANS As New List(Of String)()

            Dim NeAll As New Boolean
            ' With no pending LAN-list edits, or with Quick set, only MikroBILL lists are fetched;
            ' otherwise nearly every static list is read so that LanLists names can be matched.
            If ParentMTikObject.Mikro.LansListToEdit.Count = 0 Or Quick Then NeAll = True

            Dim dbg1 As Date = Now()
            ' Two queries are needed because each can express only one range; together they return
            ' every static entry except lists sorting from "BadHosts" through "BadHostt", which
            ' includes BadHosts itself.
            If Not NeAll Then
                MyTik.TemporaryNoWriteAPIlogs = True
                ' API logging is suppressed while the query words are sent and restored before the
                ' reply is read; only the last word of each query is sent with True.
                MyTik.Send("/ip/firewall/address-list/print", False)
                MyTik.Send("=.proplist=.id,address,list,disabled,comment", False)
                MyTik.Send("?=dynamic=false", False)
                MyTik.Send("?<list=BadHosts", False)
                MyTik.Send("?#&", True)
                MyTik.TemporaryNoWriteAPIlogs = False
                GetLANS = MyTik.ReadToEnd(False, 0L, False, False)
                ' Nothing, not an empty list, is returned on a mid-read disconnect, so the caller
                ' can tell a lost link from a router with no entries.
                If Not MyTik.Connected Then
                    WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                    Return Nothing
                End If

                MyTik.TemporaryNoWriteAPIlogs = True
                MyTik.Send("/ip/firewall/address-list/print", False)
                MyTik.Send("=.proplist=.id,address,list,disabled,comment", False)
                MyTik.Send("?=dynamic=false", False)
                MyTik.Send("?>list=BadHostt", False)
                MyTik.Send("?#&", True)
                MyTik.TemporaryNoWriteAPIlogs = False
                GetLANS.AddRange(MyTik.ReadToEnd(False, 0L, False, False))
                If Not MyTik.Connected Then
                    WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                    Return Nothing
                End If

            Else

                ' String comparison is case-sensitive, so the names strictly between "MikroBILL"
                ' and "MikroBILM" (for example "MikroBILL_USERS") need one query, and the
                ' mixed-case "MikroBill..." names need the second query.
                MyTik.TemporaryNoWriteAPIlogs = True
                MyTik.Send("/ip/firewall/address-list/print", False)
                MyTik.Send("=.proplist=.id,address,list,disabled,comment", False)
                MyTik.Send("?=dynamic=false", False)
                MyTik.Send("?>list=MikroBILL", False)
                MyTik.Send("?<list=MikroBILM", False)
                MyTik.Send("?#&", True)
                MyTik.TemporaryNoWriteAPIlogs = False
                GetLANS = MyTik.ReadToEnd(False, 0L, False, False)
                If Not MyTik.Connected Then
                    WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                    Return Nothing
                End If

                MyTik.TemporaryNoWriteAPIlogs = True
                MyTik.Send("/ip/firewall/address-list/print", False)
                MyTik.Send("=.proplist=.id,address,list,disabled,comment", False)
                MyTik.Send("?=dynamic=false", False)
                MyTik.Send("?>list=MikroBill", False)
                MyTik.Send("?<list=MikroBilm", False)
                MyTik.Send("?#&", True)
                MyTik.TemporaryNoWriteAPIlogs = False
                GetLANS.AddRange(MyTik.ReadToEnd(False, 0L, False, False))
                If Not MyTik.Connected Then
                    WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                    Return Nothing
                End If

            End If

            ' This check is made after both reads, so a dropped login also yields an empty result
            ' rather than a partly parsed one.
            If (Not MyTik.Connected) Or (Not MyTik.LogedIn) Then Return New List(Of MTRI)

            Dim dbg1Delta = Now - dbg1
            Dim ft = CSng(dbg1Delta.TotalSeconds)

            Dim ListMTRI As New List(Of MTRI)
            ' Each reply line becomes one MTRI through FindParams_AddressList, in reply order.
            For i1 = 0 To GetLANS.Count - 1
                Dim MTRI = FindParams_AddressList(GetLANS(i1))
                ListMTRI.Add(MTRI)
            Next

            Dim dbg = Now
            Dim difff = Now - dbg
            Dim difftext = CSng(difff.TotalSeconds)
            Dim dbgtext As String = ""

            Dim TemList As New List(Of MTRI)

            ' Each entry has its own Try, so a bad entry is logged and the rest are still
            ' classified.
            For Each MTRI In ListMTRI
                Try
                    Dim TryAddToReturn As Boolean = False
                    ' Upper-cased list names make the prefix test case-blind; entries tagged only
                    ' by comment are kept but then typed by their list name.
                    If MTRI.listUP.StartsWith("MIKROBILL_") Then
                        ReadAdrLists.Add(MTRI)
                        TryAddToReturn = True
                    Else
                        If MTRI.CommentUP.StartsWith("MIKROBILL_") Then
                            ReadAdrLists.Add(MTRI)
                            TryAddToReturn = True
                        Else
                            ' LanLists is compared with the upper-cased name by exact match, so
                            ' its entries must be in that same form; entries kept this way are not
                            ' typed and skip the duplicate check.
                            If LanLists.IndexOf(MTRI.listUP) > -1 Then ReadAdrLists.Add(MTRI)
                        End If
                    End If

                    If TryAddToReturn Then
                        ' Order matters because several prefixes overlap: CREDIT, TURBO and OFF_
                        ' must be tested before the generic MIKROBILL_TARIF_. For example,
                        ' "MIKROBILL_TARIF_OFF_5" becomes TariffOffAdrList, and
                        ' "MIKROBILL_TARIF_GOLD" falls through to TariffOnAdrList.
                        If MTRI.listUP.StartsWith("MIKROBILL_LANBALL") Then
                            MTRI.MTRI_Type = AdrListType.BalanceAdrListID
                        ElseIf MTRI.listUP.StartsWith("MIKROBILL_TARIF_CREDIT") Then
                            MTRI.MTRI_Type = AdrListType.CreditAdrList
                        ElseIf MTRI.listUP.StartsWith("MIKROBILL_TARIF_TURBO") Then
                            MTRI.MTRI_Type = AdrListType.TurboAdrListID
                        ElseIf MTRI.listUP.StartsWith("MIKROBILL_PROMISEDP") Then
                            MTRI.MTRI_Type = AdrListType.DelayedPayAdrListID
                        ElseIf MTRI.listUP.StartsWith("MIKROBILL_GROUP_") Then
                            MTRI.MTRI_Type = AdrListType.GroupAdrList
                        ElseIf MTRI.listUP.StartsWith("MIKROBILL_OFF_US") Then
                            MTRI.MTRI_Type = AdrListType.OffUsrAdrList
                        ElseIf MTRI.listUP.StartsWith("MIKROBILL_USERS") Then
                            MTRI.MTRI_Type = AdrListType.OnUsrAdrList
                        ElseIf MTRI.listUP.StartsWith("MIKROBILL_WHITEIP_US") Then
                            MTRI.MTRI_Type = AdrListType.WhiteUsrAdrList
                        ElseIf MTRI.listUP.StartsWith("MIKROBILL_ALL_USERS") Then
                            MTRI.MTRI_Type = AdrListType.AllUsrAdrList
                        ElseIf MTRI.listUP.StartsWith("MIKROBILL_LINKEDS") Then
                            MTRI.MTRI_Type = AdrListType.ServiceAdrList
                        ElseIf MTRI.listUP.StartsWith("MIKROBILL_TARIF_OFF_") Then
                            MTRI.MTRI_Type = AdrListType.TariffOffAdrList
                        ElseIf MTRI.listUP.StartsWith("MIKROBILL_TARIF_") And Not MTRI.listUP.StartsWith("MIKROBILL_TARIF_OFF_") Then
                            MTRI.MTRI_Type = AdrListType.TariffOnAdrList
                        ElseIf MTRI.listUP.StartsWith("MIKROBILL_ALL_DROP") Then
                            MTRI.MTRI_Type = AdrListType.AllDrop
                        End If
                        ' Only typed entries join TemList, so entries still at Def are never
                        ' considered as duplicates.
                        If Not MTRI.MTRI_Type = AdrListType.Def Then TemList.Add(MTRI)
                    Else
                        Dim ddd As String = ""
                    End If

                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
            Next

            ' Any exception in the duplicate pass is discarded, and the result built so far is
            ' returned.
            Try
                ' Two entries count as duplicates when address2 and ListUP_IntHash both match.
                ' Both branches of the comment-hash test apply the same list check, so the comment
                ' never decides. The entry at i12 is removed from the router, from TemList and
                ' from ReadAdrLists.
                For i11 = TemList.Count - 1 To 0 Step -1
                    Dim tmpMTRI = TemList(i11)
                    ' Entries whose address2 is zero are never compared, so they are never removed
                    ' as duplicates.
                    If Not tmpMTRI.address2 = 0 Then
                        For i12 = TemList.Count - 1 To 0 Step -1
                            Dim tmpMTRI2 = TemList(i12)
                            If tmpMTRI.address2 = tmpMTRI2.address2 Then
                                ' Both loops run downward, so of two matching entries the one
                                ' later in TemList is kept. For example, in [A(10, X), B(10, X)]
                                ' the outer loop takes B first, finds A at index 0 and removes A.
                                If Not i12 = i11 Then
                                    If Not tmpMTRI.CommentIntHash = tmpMTRI2.CommentIntHash Then
                                        If Not tmpMTRI.ListUP_IntHash = tmpMTRI2.ListUP_IntHash Then Continue For
                                    Else
                                        If Not tmpMTRI.ListUP_IntHash = tmpMTRI2.ListUP_IntHash Then Continue For
                                    End If
                                    ' The router entry is deleted by its .id before the local
                                    ' lists change, so a lost connection leaves the local lists
                                    ' untouched for that entry.
                                    Dim Dok As New List(Of String)
                                    Dok.Add("/ip/firewall/address-list/remove")
                                    Dok.Add("=numbers=" & TemList(i12).ID)
                                    MyTik.Send3(Dok)
                                    Dim rep As List(Of String) = MyTik.ReadToEnd(False, 0L, False, False)
                                    If Not MyTik.Connected Then
                                        WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                                        Return Nothing
                                    End If


                                    ' The entry is removed from ReadAdrLists by reference and from
                                    ' TemList by index; the inner index stays valid because the
                                    ' inner loop is moving downward.
                                    ReadAdrLists.Remove(tmpMTRI2)
                                    TemList.RemoveAt(i12)
                                End If
                            End If

                        Next
                    End If

                Next
                Dim DBGDB5 As String = ""
            Catch ex As Exception
            End Try

        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Function

    ''' <summary>
    ''' Each check reads the shared address lists and the user list and may act on the router
    ''' through MyTik.
    ''' </summary>
    Friend Sub ProcessAdrLists(ByVal ParentMTikObject As MikroTikObjects,
                               ByVal MyTik As MikroTik,
                               ByVal AddressLists As List(Of MTRI),
                               ByVal ParentConnection As Settings.Connection,
                               ByVal tmp_UsersArray As List(Of User))
        Try

            Dim UserArrayCount As Integer = 0
            ' The result array is sized from UsersArray, not from tmp_UsersArray, with one slot
            ' per user; an empty UsersArray gives Count - 1 = -1, which makes a zero-length array.
            UserArrayCount = UsersArray.Count - 1
            ' The slots start as Nothing, since no List(Of Long) is created here.
            Dim MikBillAdrResult(UserArrayCount) As List(Of Long)
            Dim StatusFirstPoint(999, UserArrayCount) As Boolean

            ' The same MikBillAdrResult array goes to the first four checks, so anything one check
            ' stores in it is seen by the checks after it; the services check does not receive it.
            CheckAddressList_OnOffCredit(MyTik, AddressLists, MikBillAdrResult, ParentConnection, tmp_UsersArray, ParentMTikObject)
            CheckAddressList_Groups(MyTik, AddressLists, MikBillAdrResult, ParentConnection, tmp_UsersArray)
            CheckAddressList_Turbos(MyTik, AddressLists, MikBillAdrResult, ParentConnection, tmp_UsersArray)
            CheckAddressList_DelayedPays(MyTik, AddressLists, MikBillAdrResult, ParentConnection, tmp_UsersArray)
            CheckAddressList_Services(MyTik, AddressLists, ParentConnection, tmp_UsersArray)

        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Drains the LAN-list edit queue, applying each list name once per pass.
    ''' </summary>
    Friend Sub RefAdrLists(ByVal ParentMTikObject As MikroTikObjects,
                           ByVal MyTik As MikroTik,
                           ByVal AddressLists As List(Of MTRI),
                           ByVal ParentConnection As Settings.Connection)

        Try

            ' Тут добавляем объекты, которые не существуют

            ' Sync_LanList

            Dim AcceptList As New List(Of String)
            ' Walking from the end keeps lower indexes valid after RemoveAt, and it lets the last
            ' queued edit for a name win. For example, with [X(old), X(new)], index 1 is applied
            ' and X enters AcceptList, then index 0 is skipped and dropped.
            For i1 = ParentMTikObject.Mikro.LansListToEdit.Count - 1 To 0 Step -1
                Try
                    ' The empty Then branch deliberately skips a name already applied in this
                    ' pass; the entry is still removed below.
                    If Not IsNothing(Back_MT_Controller.LansListToEdit(i1)) AndAlso AcceptList.IndexOf(Back_MT_Controller.LansListToEdit(i1)(0)) > -1 Then
                    ElseIf Not IsNothing(Back_MT_Controller.LansListToEdit) Then
                        If Not IsNothing(Back_MT_Controller.LansListToEdit(i1)) Then
                            ' Field 3 of an entry is a GUID that must resolve to a LAN index;
                            ' field 0 is the list name.
                            Dim Lans = FindIndexCore.FindLanIndexFromGUID(Back_MT_Controller.LansListToEdit(i1)(3))

                            ' An entry whose GUID matches no LAN is dropped without being applied.
                            If Lans > -1 Then
                                Try
                                    ' Non-BadHosts lists are edited right away, and field 2 is
                                    ' then cleared on the entry.
                                    If Not Back_MT_Controller.LansListToEdit(i1)(0) = "BadHosts" Then

                                        EDIT_LAN_LIST(Back_MT_Controller.LansListToEdit(i1), AddressLists, ParentConnection, ParentMTikObject)
                                        AcceptList.Add(Back_MT_Controller.LansListToEdit(i1)(0))
                                        Back_MT_Controller.LansListToEdit(i1)(2) = ""
                                    Else
                                        ' BadHosts entries are not added to AcceptList, so each
                                        ' one starts its own lowest-priority thread; the thread is
                                        ' not awaited, and the entry itself is not passed to it.
                                        Dim bhc As New BadHostClass(Me, ParentConnection, ParentMTikObject)
                                        Dim SubThred As New Threading.Thread(AddressOf bhc.BadHost_EDIT_LAN_LIST)
                                        SubThred.Priority = Threading.ThreadPriority.Lowest
                                        SubThred.Start()
                                    End If
                                Catch ex As Exception
                                    ErrorToLog(ex, "", True, False, False)
                                End Try
                            End If
                        End If
                    End If
                    ' Every entry that gets this far is dequeued, whether it was applied, skipped
                    ' or unmatched; errors inside the edit are caught above, so they do not block
                    ' removal.
                    Back_MT_Controller.LansListToEdit.RemoveAt(i1)
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try

            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try

    End Sub
    'PPPSRV
    Public Function SetUserManagerRule(ByVal IPobj As Settings.IP_MAC_Info, Optional ByVal SetID As String = "") As StringBuilder
        ' Returns the sentence for the caller to send; on an exception the partly built sentence
        ' is returned after logging.
        Dim tmpsb As New StringBuilder

        Try
            Dim User As User = IPobj.Parent

            ' In add mode nothing is built unless the group names a User Manager customer, and the
            ' empty builder tells the caller there is nothing to send.
            If String.IsNullOrEmpty(SetID) Then
                If String.IsNullOrEmpty(User.Billing.Group.UserManagerCustomer) Then
                    Return tmpsb
                Else
                    tmpsb.Append(ReturnWithLen("/tool/user-manager/user/add"))
                End If
            Else
                tmpsb.Append(ReturnWithLen("/tool/user-manager/user/set"))
                tmpsb.Append(ReturnWithLen("=.id=" & SetID))
            End If

            ' A negative user index is clamped to 0.
            Dim findex = User.Ind
            If findex < 0 Then findex = 0

            Dim Groupp = "MikroBILL_" & If(Not String.IsNullOrEmpty(User.Billing.Tarif.Name),
                    User.Billing.Tarif.Name & "\" & User.Autorize.Client & "|" & findex & "|" & User.Autorize.ShortGUID,
                    User.Autorize.Client & "|" & findex & "|" & User.Autorize.ShortGUID)

            ' Caller ID is sent only when the tariff asks for it.
            If User.Billing.Tarif.UseCallerID Then tmpsb.Append(ReturnWithLen("=caller-id=" & GetCallerID(IPobj)))
            ' The router account is disabled only when the user's status is off and the group
            ' allows User Manager state changes; otherwise it stays enabled.
            tmpsb.Append(ReturnWithLen("=disabled=" & If(User.Billing.StatusON Or Not User.Billing.Group.UserManagerChangeUserState, "no", "yes")))
            ' The customer word is optional here, so in set mode with no customer the field is
            ' left out of the sentence.
            If Not String.IsNullOrEmpty(User.Billing.Group.UserManagerCustomer) Then tmpsb.Append(ReturnWithLen("=customer=" & User.Billing.Group.UserManagerCustomer))

            tmpsb.Append(ReturnWithLen("=email=" & User.PersonalInfo.Mail))
            tmpsb.Append(ReturnWithLen("=first-name=" & User.PersonalInfo.Name_Translit))
            tmpsb.Append(ReturnWithLen("=last-name=" & User.PersonalInfo.SecondName_Translit))
            tmpsb.Append(ReturnWithLen("=ip-address=" & IPobj.IP))
            tmpsb.Append(ReturnWithLen("=password=" & User.Autorize.Pass))
            tmpsb.Append(ReturnWithLen("=comment=" & GetComment(User, True)))
            tmpsb.Append(ReturnWithLen("=username=" & User.Autorize.Login))

            ' The zero byte closes the sentence.
            tmpsb.Append(Chr(0))

            ' In add mode a UserManager Add action with no sentence is queued for this IP,
            ' separate from the returned sentence.
            If String.IsNullOrEmpty(SetID) Then
                Dim da As New DelayedAction2(Nothing, IPobj,
                                             DelayedAction2.DelayedActionID.UserManager, Nothing,
                                             DelayedAction2.ActionType.Add, False, "")
                AddToActionStack(da, Back_MT_Controller.Parent)
            Else
                ' The group profile takes precedence, and the tariff profile is used only when the
                ' group has none.
                Dim ProfileName = User.Billing.Group.UserManagerProfile
                If ProfileName.Length = 0 Then ProfileName = User.Billing.Tarif.UserManagerProfile

                ' With no profile at all, no profile actions are queued. Otherwise two Change
                ' actions are queued in order, clear-profiles and then
                ' create-and-activate-profile, both addressed by login.
                If ProfileName.Length > 0 Then
                    Dim tmp_sb As New StringBuilder
                    tmp_sb.Append(ReturnWithLen("/tool/user-manager/user/clear-profiles"))
                    tmp_sb.Append(ReturnWithLen("=numbers=" & User.Autorize.Login))
                    tmp_sb.Append(Chr(0))
                    Dim da As New DelayedAction2(tmp_sb, IPobj,
                                             DelayedAction2.DelayedActionID.NoAction, Nothing,
                                             DelayedAction2.ActionType.Change, False, "")
                    AddToActionStack(da, Back_MT_Controller.Parent)


                    tmp_sb = New StringBuilder
                    tmp_sb.Append(ReturnWithLen("/tool/user-manager/user/create-and-activate-profile"))
                    tmp_sb.Append(ReturnWithLen("=numbers=" & User.Autorize.Login))
                    tmp_sb.Append(ReturnWithLen("=customer=" & User.Billing.Group.UserManagerCustomer))
                    tmp_sb.Append(ReturnWithLen("=profile=" & ProfileName))
                    tmp_sb.Append(Chr(0))
                    da = New DelayedAction2(tmp_sb, IPobj,
                                             DelayedAction2.DelayedActionID.NoAction, Nothing,
                                             DelayedAction2.ActionType.Change, False, "")
                    AddToActionStack(da, Back_MT_Controller.Parent)
                End If
            End If

            Return tmpsb

        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
        Return tmpsb

    End Function

    ''' <summary>
    ''' Runs only when the connection asks for PPP servers. The queued commands run through
    ''' ProcessDelayed at the end, even after a caught exception, but an early Return on a lost
    ''' connection skips them.
    ''' </summary>
    Public Sub CheckPPPSrv(ByVal MyTik As MikroTik,
                            ByVal MyConnection As Settings.Connection)

        Dim ActionSB As New List(Of StringBuilder)

        Try
            If MyConnection.CreatePPPserv Then
                Dim pptp = False
                Dim sstp = False
                Dim l2tp = False
                Dim pppoe = False

                Dim ListIfacesToEnable As New List(Of String)
                Dim ListIfacesToManage As New List(Of String)

                ' Only users linked to this router with dial-in enabled set the protocol flags and
                ' interface lists.
                For i3 = UsersOnThisTik.Count - 1 To 0 Step -1
                    Try
                        Dim User As User = UsersOnThisTik(i3)

                        If User.Billing.LinkedToTik3(MyConnection, False) Then
                            If User.Autorize.DialIn Then

                                Select Case User.Autorize.DialInName
                                    Case Is = "pptp"
                                        pptp = True
                                    Case Is = "sstp"
                                        sstp = True
                                    Case Is = "l2tp"
                                        l2tp = True
                                    Case Is = "pppoe"
                                        pppoe = True
                                        ' A pppoe user with an interface both asks for a server on
                                        ' that interface and protects it from removal.
                                        If User.Autorize.InterfaseName.Length > 0 Then
                                            If ListIfacesToEnable.IndexOf(User.Autorize.InterfaseName) < 0 Then ListIfacesToEnable.Add(User.Autorize.InterfaseName)
                                            If ListIfacesToManage.IndexOf(User.Autorize.InterfaseName) < 0 Then ListIfacesToManage.Add(User.Autorize.InterfaseName)
                                        End If
                                    ' An "any" user only protects existing servers on its
                                    ' interface from removal, without causing one to be created.
                                    Case Is = "any"
                                        If ListIfacesToManage.IndexOf(User.Autorize.InterfaseName) < 0 Then ListIfacesToManage.Add(User.Autorize.InterfaseName)
                                End Select
                            End If
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                Next


                MyTik.ErrText = ""
                MyTik.TemporaryNoWriteAPIlogs = True
                MyTik.Send("/interface/pptp-server/server/print", True)
                MyTik.TemporaryNoWriteAPIlogs = False
                Dim read As List(Of String) = MyTik.ReadToEnd(False, 0L, False, False)
                If Not MyTik.Connected Then
                    WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                    Return
                End If

                ' An empty reply queues the enable command only when a user needs the protocol.
                ' With a reply, the command is queued only when the
                ' protocol is needed and the server is disabled. Servers are never disabled here.
                Dim EnableSrv As Boolean = pptp
                If read.Count > 0 Then
                    ' Only the first reply line is parsed, since the pptp, sstp and l2tp commands
                    ' each return a single server record.
                    Dim MTRI As MTRI = FindParams(read(0), Nothing)

                    If Not MTRI.Disabled And pptp Then
                        'OK
                        EnableSrv = False
                    ElseIf Not pptp Then
                        'OK
                        EnableSrv = False
                    End If
                End If
                If EnableSrv Then
                    Dim sb As New StringBuilder
                    sb.Append(ReturnWithLen("/interface/pptp-server/server/set"))
                    sb.Append(ReturnWithLen("=enabled=yes"))
                    sb.Append(Chr(0))
                    ActionSB.Add(sb)
                End If

                MyTik.ErrText = ""
                MyTik.TemporaryNoWriteAPIlogs = True
                MyTik.Send("/interface/sstp-server/server/print", True)
                MyTik.TemporaryNoWriteAPIlogs = False
                read = MyTik.ReadToEnd(False, 0L, False, False)
                If Not MyTik.Connected Then
                    WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                    Return
                End If


                ' For example, sstp needed with a reply showing the server disabled queues an
                ' enable; with sstp not needed nothing is queued whatever the router state.
                EnableSrv = sstp
                If read.Count > 0 Then
                    Dim MTRI As MTRI = FindParams(read(0), Nothing)

                    If Not MTRI.Disabled And sstp Then
                        'OK
                        EnableSrv = False
                    ElseIf Not sstp Then
                        'OK
                        EnableSrv = False
                    End If
                End If
                If EnableSrv Then
                    Dim sb As New StringBuilder
                    sb.Append(ReturnWithLen("/interface/sstp-server/server/set"))
                    sb.Append(ReturnWithLen("=enabled=yes"))
                    sb.Append(Chr(0))
                    ActionSB.Add(sb)
                End If

                ' l2tp
                MyTik.ErrText = ""
                MyTik.TemporaryNoWriteAPIlogs = True
                MyTik.Send("/interface/l2tp-server/server/print", True)
                MyTik.TemporaryNoWriteAPIlogs = False
                read = MyTik.ReadToEnd(False, 0L, False, False)
                If Not MyTik.Connected Then
                    WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                    Return
                End If


                EnableSrv = l2tp
                If read.Count > 0 Then
                    Dim MTRI As MTRI = FindParams(read(0), Nothing)

                    If Not MTRI.Disabled And l2tp Then
                        'OK
                        EnableSrv = False
                    ElseIf Not l2tp Then
                        'OK
                        EnableSrv = False
                    End If
                End If
                If EnableSrv Then
                    Dim sb As New StringBuilder
                    sb.Append(ReturnWithLen("/interface/l2tp-server/server/set"))
                    sb.Append(ReturnWithLen("=enabled=yes"))
                    sb.Append(Chr(0))
                    ActionSB.Add(sb)
                End If

                ' pppoe
                MyTik.ErrText = ""
                MyTik.TemporaryNoWriteAPIlogs = True
                MyTik.Send("/interface/pppoe-server/server/print", True)
                MyTik.TemporaryNoWriteAPIlogs = False
                read = MyTik.ReadToEnd(False, 0L, False, False)
                If Not MyTik.Connected Then
                    WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                    Return
                End If

                ' Every PPPoE server record is parsed, because there can be one server per
                ' interface.
                Dim SrvData = GetMTRI(read, Back_MT_Controller.Parent)

                ' A server already bound to the interface, under any service name, stops a second
                ' one from being added.
                For Each ifacename In ListIfacesToEnable
                    Dim SrvExists As Boolean = False
                    For Each SrvObj In SrvData
                        If SrvObj.InterfaceName = ifacename Then
                            SrvExists = True
                            Exit For
                        End If
                    Next
                    If SrvExists Then Continue For

                    ' A server is added only for interfaces known to this connection, so unknown
                    ' interface names are ignored.
                    If MyConnection.InterfacesList.IndexOf(ifacename) > -1 Then
                        Dim sb As New StringBuilder
                        sb.Append(ReturnWithLen("/interface/pppoe-server/server/add"))
                        sb.Append(ReturnWithLen("=service-name=MikroBILL_PPPoE"))
                        sb.Append(ReturnWithLen("=disabled=no"))
                        sb.Append(ReturnWithLen("=interface=" & ifacename))
                        sb.Append(Chr(0))
                        ActionSB.Add(sb)
                    End If
                Next

                ' A server is removed only when no user needs or protects its interface and its
                ' service name starts with "MikroBILL_" (case-sensitive), so servers with other
                ' names are left alone.
                For Each SrvObj In SrvData
                    If ListIfacesToEnable.IndexOf(SrvObj.InterfaceName) < 0 And
                       ListIfacesToManage.IndexOf(SrvObj.InterfaceName) < 0 Then
                        If SrvObj.Service_Name.StartsWith("MikroBILL_") Then
                            Dim sb As New StringBuilder
                            sb.Append(ReturnWithLen("/interface/pppoe-server/server/remove"))
                            sb.Append(ReturnWithLen("=numbers=" & SrvObj.ID))
                            sb.Append(Chr(0))
                            ActionSB.Add(sb)
                        End If
                    End If
                Next


            End If

        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try

        ' Commands run in the order they were queued: server enables first, then PPPoE adds, then
        ' PPPoE removals.
        ProcessDelayed(ActionSB)

    End Sub


End Class
End Namespace
