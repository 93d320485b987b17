' Reconciles three kinds of RouterOS state on one router with the billing's users: firewall
' address-list entries for users on promised pay, address-list entries for turbo tariffs, and
' hotspot users along with the hotspot IP and login-page redirect. Each method compares what the
' router holds with the users, records each matched router ID on the user's IP_MAC slot or active
' state, queues Add or Change work through AddToActionStack for missing or stale entries, and
' collects remove commands for entries that no longer belong. The address-list methods work on
' AddressLists, already read from the router, and on AdrListsHandle, which maps a user's Ind to
' indexes into that list; CheckHotSpot reads its own data from the router. Each method hands its
' collected remove commands to ProcessDelayed once at the end, outside its Try, so removals
' gathered before a caught error are still sent.
Imports System.Text

Namespace ZentaLia
Partial Class SyncStates

    ''' <summary>
    ''' Two passes. The first walks users on this router who are on promised pay, matches their
    ''' DelayedPayAdrListID entries to IP_MAC slots and queues an Add for each usable slot left
    ''' without an entry. The second walks the router's entries of that type and removes, updates or
    ''' leaves each one. Entries whose owner cannot be found are left on the router here, unlike in
    ''' the turbo method.
    ''' </summary>
    Public Sub CheckAddressList_DelayedPays(ByVal MyTik As MikroTik, ByRef AddressLists As List(Of MTRI), ByRef AdrListsHandle() As List(Of Long), ByVal MyConnection As Settings.Connection, ByVal tmp_UsersArray As List(Of User))
        Dim commands As New List(Of StringBuilder)
        Try
            If NO_ADDRESS_LISTS = True Then Exit Sub
            If MyConnection.Address_Lists_CreateFor_DelayedFee Then
                ' Marks, by IP slot and then by the user's position z in UsersOnThisTik, which
                ' slots already have a promised-pay entry.
                Dim UsersInAddressListDelay(999, tmp_UsersArray.Count - 1) As Boolean
                For z = UsersOnThisTik.Count - 1 To 0 Step -1
                    Try
                        Dim element As User = UsersOnThisTik(z)
                        If IsPromisedPay(element, 0, False, False) Then
                            Dim c As Integer = element.Ind
                            ' A negative Ind means the user has no slot in AdrListsHandle, so the
                            ' whole user is skipped, the Add loop included.
                            If c < 0 Then GoTo skip1
                            ' One flag per IP_MAC slot; a slot still False after the match loop
                            ' gets an Add action.
                            Dim IPinListd(element.Autorize.IP_MAC.Count - 1) As Boolean
                            If Not IsNothing(AdrListsHandle(c)) Then
                                For Each x In AdrListsHandle(c)
                                    Try
                                        If AddressLists(x).MTRI_Type = AdrListType.DelayedPayAdrListID Then
                                            Dim IDX As Integer = 0, zIDX As Integer = 0
                                            Dim entry As Settings.IP_MAC_Info
                                            IDX = AddressLists(x).address2
                                            ' address2 holds the entry's address as an integer.
                                            ' When it is zero (Nothing compares as 0 for Integer),
                                            ' matching falls back to the textual address through
                                            ' the other FindIPIndex overload. zIDX receives the
                                            ' index of the matched slot.
                                            If IDX <> Nothing Then
                                                entry = FindIPIndex(element, IDX, False, "", zIDX, Nothing, False)
                                            Else
                                                entry = FindIPIndex(element, AddressLists(x).address, zIDX)
                                            End If
                                            If Not IsNothing(entry) Then
                                                ' Stores the router's entry ID on the matched slot
                                                ' with this connection's GUID and flags the slot, so
                                                ' the Add loop below passes it over.
                                                entry.SetDelayedPayAdrListID(AddressLists(x).ID, MyConnection.GUID)
                                                IPinListd(zIDX) = True
                                                UsersInAddressListDelay(zIDX, z) = True
                                            End If
                                        End If
                                    Catch ex As Exception
                                        ErrorToLog(ex, "", False, False, False)
                                    End Try
                                Next
                            End If

                            For y = element.Autorize.IP_MAC.Count - 1 To 0 Step -1
                                Try
                                    Dim tmp As Settings.IP_MAC_Info = element.Autorize.IP_MAC(y)
                                    If IPinListd(y) = False Then
                                        If tmp.IP.Length > 6 Then
                                            tmp.SetDelayedPayAdrListID("", MyConnection.GUID)
                                            Dim dact As New DelayedAction2(Nothing, tmp, DelayedAction2.DelayedActionID.DelayedPayAdrListID, Nothing, DelayedAction2.ActionType.Add, False, "")
                                            AddToActionStack(dact, Back_MT_Controller.Parent)
                                        End If
                                    End If
                                Catch ex As Exception
                                    ErrorToLog(ex, "", False, False, False)
                                End Try
                            Next
                        End If
skip1:
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                Next

                ' Second pass, from the router's side. Each DelayedPayAdrListID entry is traced
                ' back to a user through its address, with the first number from GetStartIndex on
                ' its comment as the index hint; the matched slot comes back through tmp.
                For y = AddressLists.Count - 1 To 0 Step -1
                    Try
                        If AddressLists(y).MTRI_Type = AdrListType.DelayedPayAdrListID Then
                            Dim tmpuser As User
                            Dim tmp As Settings.IP_MAC_Info = Nothing
                            Dim adr2 As Integer = AddressLists(y).address2
                            If adr2 <> Nothing Then
                                tmpuser = FindUserFromIP3(adr2, GetStartIndex(AddressLists(y).Comment)(0), False, -1, tmp, UsersOnThisTik, -1)
                            Else
                                tmpuser = FindUserFromIP3withRanger(AddressLists(y).address, GetStartIndex(AddressLists(y).Comment)(0), False, -1, tmp, UsersOnThisTik, -1)
                            End If
                            If Not IsNothing(tmpuser) Then
                                ' The entry is for a user no longer on promised pay. The
                                ' stored ID is cleared and the entry is removed on the router.
                                If Not IsPromisedPay(tmpuser, 0, False, False) Then
                                    tmp.SetDelayedPayAdrListID("", MyConnection.GUID)
                                    Dim rem1 As New StringBuilder
                                    rem1.Append(ReturnWithLen("/ip/firewall/address-list/remove"))
                                    ' The remove is collected in commands rather than put on the
                                    ' action stack, and it is sent by ProcessDelayed after both
                                    ' passes; vbNullChar closes the API sentence.
                                    rem1.Append(ReturnWithLen("=numbers=" & AddressLists(y).ID) & vbNullChar)
                                    commands.Add(rem1)
                                    Continue For
                                End If
                                tmp.SetDelayedPayAdrListID(AddressLists(y).ID, MyConnection.GUID)

                                ' A negative Ind skips the refresh check, but the router ID has
                                ' already been recorded above.
                                Dim tmpint As Integer = tmpuser.Ind
                                If tmpint < 0 Then Continue For
                                ' The entry is refreshed when its comment differs from GetComment
                                ' for the user, or its list name differs from
                                ' MikroBILL_PromisedPay_ plus the user's delayed-fee name. A
                                ' comment mismatch is ignored when CommentEncodeProblem is set.
                                ' Example: an entry in MikroBILL_PromisedPay_Week whose user's
                                ' DelayedFee.Name is Month gets a Change.
                                Dim com As String = GetComment(tmpuser, False)
                                Dim cond As Boolean = com <> AddressLists(y).Comment
                                If cond Then
                                    If AddressLists(y).CommentEncodeProblem Then cond = False
                                End If

                                If cond Or ("MikroBILL_PromisedPay_" & tmpuser.Billing.Tarif.DelayedFee.Name) <> AddressLists(y).list Then
                                    Dim dact As New DelayedAction2(Nothing, tmp, DelayedAction2.DelayedActionID.DelayedPayAdrListID, Nothing, DelayedAction2.ActionType.Change, False, "")
                                    AddToActionStack(dact, Back_MT_Controller.Parent)
                                End If
                            Else
                                ' No owner found: the entry stays on the router untouched.
                                tmp = Nothing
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
        ProcessDelayed(commands)
    End Sub

    ''' <summary>
    ''' Same two-pass shape as the promised-pay method, for TurboAdrListID entries. It differs in
    ''' two ways: a second router entry that matches an already matched slot is queued for Remove,
    ''' and the second pass removes entries that have no owner or whose owner no longer qualifies.
    ''' </summary>
    Public Sub CheckAddressList_Turbos(ByVal MyTik As MikroTik, ByRef AddressLists As List(Of MTRI), ByRef AdrListsHandle() As List(Of Long), ByVal MyConnection As Settings.Connection, ByVal tmp_UsersArray As List(Of User))
        Dim commands As New List(Of StringBuilder)
        Try
            If NO_ADDRESS_LISTS = True Then Exit Sub
            If MyConnection.Address_Lists_CreateFor_Turbo Then
                Dim UsersInAddressListDelay(999, tmp_UsersArray.Count - 1) As Boolean
                For z = UsersOnThisTik.Count - 1 To 0 Step -1
                    Dim element As User = UsersOnThisTik(z)
                    Try
                        ' Enabled users at or below BlockMoneySize are skipped. Disabled users
                        ' pass this test but are then forced to not-turbo, so only enabled users
                        ' with Money above BlockMoneySize and IsTurbo true reach the list
                        ' handling.
                        If element.Billing.Money > MyParams.BlockMoneySize Or element.Billing.StatusON = False Then

                            Dim tstad As Boolean = IsTurbo(element, 0)
                            If element.Billing.StatusON = False Then tstad = False
                            If tstad Then
                                Dim c As Integer = element.Ind
                                If c > -1 Then
                                    Dim IPinListd(element.Autorize.IP_MAC.Count - 1) As Boolean

                                    ' As in the promised-pay pass, an unset AdrListsHandle(c)
                                    ' means the user has no entries yet, so only the Add loop runs.
                                    If Not IsNothing(AdrListsHandle(c)) Then
                                    For Each x In AdrListsHandle(c)
                                        Try
                                            If AddressLists(x).MTRI_Type = AdrListType.TurboAdrListID Then
                                                Dim IDX As Integer = 0, zIDX As Integer = 0
                                                Dim entry As Settings.IP_MAC_Info
                                                IDX = AddressLists(x).address2
                                                If IDX <> Nothing Then
                                                    entry = FindIPIndex(element, IDX, False, "", zIDX, Nothing, False)
                                                Else
                                                    entry = FindIPIndex(element, AddressLists(x).address, zIDX)
                                                End If
                                                If Not IsNothing(entry) Then
                                                    entry.SetTurboUsersAdrListID(AddressLists(x).ID, MyConnection.GUID)
                                                    IPinListd(zIDX) = True
                                                    ' UsersInAddressListDelay marks slot zIDX of user z
                                                    ' as already covered. When a later entry matches the
                                                    ' same slot, the slot takes this entry's ID and a
                                                    ' Remove action is queued. Example: a user at z = 3
                                                    ' has two turbo entries, both matching slot 0; the
                                                    ' first sets (0, 3), and the second finds the flag
                                                    ' set and is queued for removal.
                                                    If UsersInAddressListDelay(zIDX, z) Then
                                                        entry.SetTurboUsersAdrListID(AddressLists(x).ID, MyConnection.GUID)
                                                        Dim dact As New DelayedAction2(Nothing, entry, DelayedAction2.DelayedActionID.TurboAdrListID, Nothing, DelayedAction2.ActionType.Remove, False, "")
                                                        AddToActionStack(dact, Back_MT_Controller.Parent)
                                                    End If
                                                    UsersInAddressListDelay(zIDX, z) = True
                                                End If
                                            End If
                                        Catch ex As Exception
                                            ErrorToLog(ex, "", False, False, False)
                                        End Try
                                    Next
                                    End If

                                    For y = element.Autorize.IP_MAC.Count - 1 To 0 Step -1
                                        Try
                                            Dim tmp As Settings.IP_MAC_Info = element.Autorize.IP_MAC(y)
                                            If IPinListd(y) = False Then
                                                If tmp.IP.Length > 6 Then
                                                    tmp.SetTurboUsersAdrListID("", MyConnection.GUID)
                                                    Dim dact As New DelayedAction2(Nothing, tmp, DelayedAction2.DelayedActionID.TurboAdrListID, Nothing, DelayedAction2.ActionType.Add, False, "")
                                                    AddToActionStack(dact, Back_MT_Controller.Parent)
                                                End If
                                            End If
                                        Catch ex As Exception
                                            ErrorToLog(ex, "", False, False, False)
                                        End Try
                                    Next

                                End If
                            End If
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                Next

                ' Second pass over TurboAdrListID entries. An entry is removed when no user
                ' matches it, when its user is enabled with Money at or below BlockMoneySize, or
                ' when its user is disabled or IsTurbo is false; the last case also clears the
                ' slot's stored ID.
                For y = AddressLists.Count - 1 To 0 Step -1
                    Try
                        If AddressLists(y).MTRI_Type = AdrListType.TurboAdrListID Then
                            Dim tmpuser As User
                            Dim tmp As Settings.IP_MAC_Info = Nothing
                            Dim adr2 As Integer = AddressLists(y).address2
                            If adr2 <> Nothing Then
                                tmpuser = FindUserFromIP3(adr2, GetStartIndex(AddressLists(y).Comment)(0), False, -1, tmp, UsersOnThisTik, -1)
                            Else
                                tmpuser = FindUserFromIP3withRanger(AddressLists(y).address, GetStartIndex(AddressLists(y).Comment)(0), False, -1, tmp, UsersOnThisTik, -1)
                            End If
                            If Not IsNothing(tmpuser) Then
                                ' GoTo skip jumps to the remove code inside the Else branch below.
                                If tmpuser.Billing.Money <= MyParams.BlockMoneySize And tmpuser.Billing.StatusON Then GoTo skip
                                Dim tstad As Boolean = IsTurbo(tmpuser, 0)
                                If tmpuser.Billing.StatusON = False Then tstad = False
                                If tstad = False Then
                                    tmp.SetTurboUsersAdrListID("", MyConnection.GUID)
                                    GoTo skip
                                End If
                                ' The ID is recorded only when a slot came back through tmp.
                                If Not IsNothing(tmp) Then
                                    tmp.SetTurboUsersAdrListID(AddressLists(y).ID, MyConnection.GUID)
                                End If

                                Dim tmpint As Integer = tmpuser.Ind
                                If tmpint > -1 Then
                                    Dim com As String = GetComment(tmpuser, False)
                                    Dim cond As Boolean = com <> AddressLists(y).Comment
                                    If cond Then
                                        If AddressLists(y).CommentEncodeProblem Then cond = False
                                    End If

                                    ' Same refresh test as for promised pay, with the list name
                                    ' built from MikroBILL_Tarif_Turbo_ plus the tariff's
                                    ' NameToMangle. Example: an entry still in
                                    ' MikroBILL_Tarif_Turbo_Slow whose user's tariff now has
                                    ' NameToMangle Fast gets a Change.
                                    If cond Or ("MikroBILL_Tarif_Turbo_" & tmpuser.Billing.Tarif.NameToMangle <> AddressLists(y).list) Then
                                        Dim dact As New DelayedAction2(Nothing, tmp, DelayedAction2.DelayedActionID.TurboAdrListID, Nothing, DelayedAction2.ActionType.Change, False, "")
                                        AddToActionStack(dact, Back_MT_Controller.Parent)
                                    End If
                                End If
                            Else
                                tmp = Nothing
skip:
                                ' Reached for unmatched entries and through GoTo skip from the two
                                ' cases above; the command is sent later by ProcessDelayed.
                                Dim rem1 As New StringBuilder
                                rem1.Append(ReturnWithLen("/ip/firewall/address-list/remove"))
                                rem1.Append(ReturnWithLen("=numbers=" & AddressLists(y).ID) & vbNullChar)
                                commands.Add(rem1)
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
        ProcessDelayed(commands)
    End Sub


    ''' <summary>
    ''' Does nothing when Quick is True. Otherwise it works in order: it takes the hotspot IP from
    ''' the enabled hotspot servers, adjusts the login-page redirect when that is on, then
    ''' reconciles /ip/hotspot/user entries with users whose Autorize.HotSpot is set. Each send runs
    ''' under NetworkLock with API logging turned off. A lost connection after a read ends the
    ''' method, and no removals have been queued at any of those points.
    ''' </summary>
    Public Sub CheckHotSpot(ByVal MyTik As MikroTik, ByVal MyConnection As Settings.Connection)
        Dim commands As New List(Of StringBuilder)
        Try
            Dim MikroTik_Result1 As New List(Of String)
            If Quick = False Then
                MyTik.TemporaryNoWriteAPIlogs = True
                SyncLock MyTik.NetworkLock
                    MyTik.Send("/ip/hotspot/print", True)
                End SyncLock
                MyTik.TemporaryNoWriteAPIlogs = False
                MikroTik_Result1 = MyTik.ReadToEnd(False, 0, False, False)
                If MyTik.Connected = False Then
                    WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                    Exit Sub
                End If
                For Each result In MTstackF.GetMTRI(MikroTik_Result1, Back_MT_Controller.Parent)
                    If result.Disabled = False Then
                        If result.InterfaceName.Length > 0 Then
                            For Each host In AdrS
                                If host.InterfaceName = result.InterfaceName Then
                                    Dim zIDX As Integer = FindTikIndexFromGUID(MyTik.ParentGUID)
                                    If zIDX > -1 Then
                                        MyParams.ConnectParams(zIDX).HotSpotIP = host.address.Split("/"c)(0)
                                        MyConnection.HotSpotIP = MyParams.ConnectParams(zIDX).HotSpotIP
                                    End If
                                End If
                            Next
                        End If
                    End If
                Next

                Try
                    If MyConnection.UseHotSpotRedirect Then
                        MyTik.TemporaryNoWriteAPIlogs = True
                        SyncLock MyTik.NetworkLock
                            MyTik.Send("/file/print", False)
                            ' The .proplist word limits the reply to .id and name, the only fields
                            ' the file scan reads.
                            MyTik.Send("=.proplist=.id,name", True)
                        End SyncLock
                        MyTik.TemporaryNoWriteAPIlogs = False
                        Dim MikroTik_Result2 As List(Of String) = MyTik.ReadToEnd(False, 0, False, False)
                        If MyTik.Connected = False Then
                            WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                            Exit Sub
                        End If
                        If MikroTik_Result2.Count > 0 Then
                            Dim RES As New List(Of String)
                            ' Collects the IDs of files whose lower-cased name contains
                            ' /login.html. An exact hotspot/login.html replaces whatever was
                            ' collected with that single ID and ends the scan.
                            For Each result In MikroTik_Result2
                                Dim tmp As MTRI = FindParams(result, Nothing)
                                If tmp.Name.ToLower.Contains("/login.html") Then RES.Add(tmp.ID)
                                If tmp.Name.ToLower = "hotspot/login.html" Then
                                    RES.Clear()
                                    RES.Add(tmp.ID)
                                    Exit For
                                End If
                            Next
                            ' ModifyHotSpotRediretc runs once per collected file, with
                            ' UseHotSpotRedirect passed as the string True; it is not called when
                            ' no login page was found.
                            For Each element In RES
                                ModifyHotSpotRediretc(MyTik, CStr(MyConnection.UseHotSpotRedirect), True)
                            Next
                        Else
                            WriteToLog("HotSpot files on router '" & MyTik.ConnectID & "' not found!", False)
                        End If
                    End If
                Catch ex As Exception
                    ' A failure in the redirect step is logged and does not stop the hotspot user
                    ' sync below.
                    ErrorToLog(ex, "", True, False, False)
                End Try

                MyTik.TemporaryNoWriteAPIlogs = True
                SyncLock MyTik.NetworkLock
                    MyTik.Send("/ip/hotspot/user/print", True)
                End SyncLock
                MyTik.TemporaryNoWriteAPIlogs = False
                MikroTik_Result1 = MyTik.ReadToEnd(False, 0, False, False)
                If MyTik.Connected = False Then
                    WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                    Exit Sub
                End If

                ' Each reply line becomes one MTRI through FindParams_HotSpot; result1 shrinks
                ' later as entries are queued for removal.
                Dim result1 As New List(Of MTRI)
                For q = 0 To MikroTik_Result1.Count - 1
                    result1.Add(FindParams_HotSpot(MikroTik_Result1(q)))
                Next

                Dim mybuild As New StringBuilder
                Dim mybuildcount As Integer = 0
                Dim onlyHotspot As New List(Of User)
                ' onlyHotspot is filled in reverse order of UsersOnThisTik, and IsolatedHotSpot
                ' runs parallel to it: True at position i means onlyHotspot(i) kept a router entry
                ' and needs no Add.
                For i = UsersOnThisTik.Count - 1 To 0 Step -1
                    If UsersOnThisTik(i).Autorize.HotSpot Then onlyHotspot.Add(UsersOnThisTik(i))
                Next

                Dim IsolatedHotSpot(onlyHotspot.Count - 1) As Boolean

                Try
                    ' Walks router entries backward, so result1.Remove on the current entry leaves
                    ' the indexes of entries not yet visited unchanged.
                    For j = result1.Count - 1 To 0 Step -1
                        Try
                        Dim element As MTRI = result1(j)

                        Dim tmpNumbers As Long() = GetStartIndex(element.Comment)
                        Dim UserMikrobillGUID As Long = tmpNumbers(1) 'Найден GUID пользователя микробиллинга
                        Dim UserMikrobillIndOnTik As Integer = tmpNumbers(0) 'abs index

                        ' Find user on this MikroTik
                        Dim tmpuser As User = Nothing
                        ' A GUID from the comment allows a direct lookup with the index as a hint.
                        ' Without one, only entries whose comment contains (Mikro are looked up,
                        ' by login hash; entries with neither are left alone and never removed.
                        If UserMikrobillGUID > -1 Then
                            tmpuser = FindUSRindexFromShortGUID(UserMikrobillGUID, UserMikrobillIndOnTik, MyConnection, -1)
                        Else
                            If element.Comment.Contains("(Mikro") = False Then Continue For
                            tmpuser = FindUSRindex2I(element.NameIntHash, UsersOnThisTik, False, UserMikrobillIndOnTik, -1, -1, Nothing)
                        End If

                        If Not IsNothing(tmpuser) Then
                            ' A matched user who is no longer a hotspot user has the stored ID
                            ' cleared, and the entry falls through to the removal below.
                            If tmpuser.Autorize.HotSpot = False Then
                                tmpuser.ActiveState.SetHotSpotUserID("", MyConnection.GUID)
                            Else

                                tmpuser.ActiveState.SetHotSpotUserID(element.ID, MyConnection.GUID)

                                Dim com As String = GetComment(tmpuser, True)
                                Dim cond As Boolean = (com <> element.Comment)
                                If cond Then
                                    If element.CommentEncodeProblem Then cond = False
                                End If

                                ' Any difference in login hash, password, first IP or MAC, or a
                                ' stale comment, calls for a rebuild, and so does a MAC on the
                                ' router while WriteMACtoHotSpot is off. And binds tighter than
                                ' Or, so that MAC clause forms one pair. Or does not
                                ' short-circuit, so IP_MAC(0) is read for every matched user; a
                                ' user with no slots throws, and the catch skips just this entry.
                                If tmpuser.Autorize.LoginIntHash <> element.NameIntHash _
                    Or tmpuser.Autorize.Pass <> element.Pass _
                    Or tmpuser.Autorize.IP_MAC(0).IP_INT <> element.address2 _
                    Or tmpuser.Autorize.IP_MAC(0).MAC_INT <> element.MAC_address2 _
                    Or element.MAC_address2 <> Nothing And MyConnection.WriteMACtoHotSpot = False _
                    Or cond Then

                                    ' Before a Change is queued, every other entry is checked for
                                    ' sharing the user's login hash, password, nonzero IP or
                                    ' nonzero MAC. Any such overlap sends this entry to
                                    ' skiprecreate, where it is removed if its comment starts with
                                    ' MikroBILL_, and the user stays unmarked at this step.
                                    ' Example: two entries carry the user's login and this one has
                                    ' a stale password, so this one is removed and the other is
                                    ' judged on its own turn of j.
                                    For q = result1.Count - 1 To 0 Step -1
                                        If j = q Then Continue For
                                        Dim element1 As MTRI = result1(q)
                                        If tmpuser.Autorize.LoginIntHash = element1.NameIntHash _
                        Or tmpuser.Autorize.Pass = element1.Pass _
                        Or tmpuser.Autorize.IP_MAC(0).IP_INT = element1.address2 And element1.address2 <> Nothing _
                        Or tmpuser.Autorize.IP_MAC(0).MAC_INT = element1.MAC_address2 And element1.MAC_address2 <> Nothing Then
                                            GoTo skiprecreate
                                        End If
                                    Next
                                    Dim dact As New DelayedAction2(Nothing, tmpuser.Autorize.IP_MAC(0), DelayedAction2.DelayedActionID.HotSpotID, Nothing, DelayedAction2.ActionType.Change, False, "")
                                    AddToActionStack(dact, Back_MT_Controller.Parent)
                                Else
                                    ' The fields match, so only the enabled state is checked.
                                    ' StatusON equal to Disabled means the two disagree, e.g. a
                                    ' billing-enabled user whose router entry is disabled, and a
                                    ' Change is queued.
                                    If tmpuser.Billing.StatusON = element.Disabled Then
                                        Dim dact As New DelayedAction2(Nothing, tmpuser.Autorize.IP_MAC(0), DelayedAction2.DelayedActionID.HotSpotID, Nothing, DelayedAction2.ActionType.Change, False, "")
                                        AddToActionStack(dact, Back_MT_Controller.Parent)
                                    End If
                                End If

                                ' tmpuser is expected to be in onlyHotspot. An index of -1 throws,
                                ' and the catch below then skips only this router entry.
                                Dim tmpNE As Integer = onlyHotspot.IndexOf(tmpuser)
                                IsolatedHotSpot(tmpNE) = True

                                ' A kept entry skips the removal below.
                                Continue For
                            End If
                        End If
skiprecreate:

                        ' Only entries whose comment starts with MikroBILL_ are removed. The entry
                        ' also leaves result1, so it no longer counts as a duplicate for entries
                        ' checked later.
                        If element.Comment.StartsWith("MikroBILL_") Then
                            Dim rem1 As New StringBuilder
                            rem1.Append(ReturnWithLen("/ip/hotspot/user/remove"))
                            rem1.Append(ReturnWithLen("=numbers=" & element.ID) & vbNullChar)

                            result1.Remove(element)

                            commands.Add(rem1)
                        End If
                        Catch ex As Exception
                            ErrorToLog(ex, "", False, False, False)
                        End Try
                    Next
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try

                ' Hotspot users still unmarked kept no router entry in this pass, so their stored
                ' ID is cleared and an Add is queued.
                For iter = onlyHotspot.Count - 1 To 0 Step -1
                    Try
                        Dim element As User = onlyHotspot(iter)
                        If element.Autorize.HotSpot Then
                            If IsolatedHotSpot(iter) = False Then
                                element.ActiveState.SetHotSpotUserID("", MyConnection.GUID)

                                Dim dact As New DelayedAction2(Nothing, element.Autorize.IP_MAC(0), DelayedAction2.DelayedActionID.HotSpotID, Nothing, DelayedAction2.ActionType.Add, False, "")
                                AddToActionStack(dact, Back_MT_Controller.Parent)
                            End If
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                Next
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
        ProcessDelayed(commands)
    End Sub
End Class
End Namespace
