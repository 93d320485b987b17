' Reconciles the firewall address-list entries read from a MikroTik router with the billing state
' of the users served by one connection, queuing router commands instead of sending them at once.
' A first pass walks the existing entries from last to first and checks each one against the user
' its comment points to. It removes orphans, handles the entries for the server addresses, and
' records each kept entry's position under its owner's index in AdrListsHandle. A per-user pass
' then reads those positions to decide, for every IP, which entries to keep, change or add, while
' filling pending lists that the later tariff, tariff-off and credit passes strike out and add
' from. Raw remove, set and add sentences collect in list_Temp and reach ProcessDelayed at the
' end, or earlier whenever BreakSyncOneTime stops a loop; per-IP changes go through
' AddToActionStack as DelayedAction2 objects instead.
Imports System.Text.RegularExpressions
Imports OpenPop.Mime.Header

Namespace ZentaLia
Partial Friend Class SyncStates

    ''' <summary>
    ''' AddressLists holds the router's current entries, and the positions stored in AdrListsHandle
    ''' index into it, so the order of its items must not change while this runs. AdrListsHandle is
    ''' indexed by User.Ind. It is passed ByRef because it can be grown with ReDim Preserve and the
    ''' caller must see the new array. MyConnection.GUID is the key under which every per-router
    ''' list ID is stored on an IP_MAC_Info. Balance actions from the first two passes go to
    ''' ParentMTikObject; the later per-IP actions go to Back_MT_Controller.Parent.
    ''' </summary>
    Sub CheckAddressList_OnOffCredit(ByVal MyTik As MikroTik, ByRef AddressLists As List(Of MTRI), ByRef AdrListsHandle As List(Of Long)(), ByVal MyConnection As Settings.Connection, ByVal tmp_UsersArray As List(Of User), ByVal ParentMTikObject As MikroTikObjects)
        ' Leaving here queues nothing and skips the final ProcessDelayed call, so no command
        ' reaches the router in this run.
        If NO_ADDRESS_LISTS Then Exit Sub
        'Проверяем пул адресов
        'Дата - 12.12.2013

        Dim list_Temp As New List(Of System.Text.StringBuilder)
        ' list0 and list1 are parallel: an IP of a user who has a tariff, and that user's expected
        ' comment at the same position. Tariff-on entries already on the router strike their pair
        ' out. Every pair still left later gets an Add for the tariff-on list.
        Dim list0 As New List(Of String)  'IPs ONLINE
        Dim list1 As New List(Of String)  'Coments ONLINE
        ' list2 and list3 are the same kind of parallel pair for the tariff-off lists. They are
        ' filled together with list0 and list1, struck by existing tariff-off entries, and the
        ' leftovers get an Add.
        Dim list2 As New List(Of String)   'IPs OFFLINE
        Dim list3 As New List(Of String)   'Coments OFFLINE
        ' list3_1 holds the IPs of users whose balance is in the credit range, and list3_2 holds
        ' "|" followed by the user index at the same position (for example "|12"). GetStartIndex
        ' later reads this as a start index for the lookup.
        Dim list3_1 As New List(Of String)
        Dim list3_2 As New List(Of String)
        ' Router IDs of tariff and credit entries whose comment cannot be parsed or that no longer
        ' belong to anyone. They are all turned into remove sentences after the add passes.
        Dim list_AD_delLans As New List(Of String)
        ' list4 collects the numeric keys of the networks used by users' IPs in this run. At the
        ' very end, every all-drop entry whose network key is not in list4 is removed.
        Dim list4 As New List(Of Long)

        ' list5 collects the network keys that already have an all-drop entry on the router, plus
        ' those queued for adding in this run, so each network is added only once. It becomes
        ' MyConnection.DropLans after the per-user pass.
        Dim list5 As New List(Of Long)
        ' Counts users in the per-user pass. Before each later pending-list loop it is reset to 0,
        ' and there it advances with gfr, so it indexes list1 and list3_2 in step with the address
        ' lists.
        Dim s As Integer = -1

        ' Server addresses that no user may hold. Their entries in the all-users and all-drop
        ' lists are managed separately from user entries.
        Dim adm_List As New List(Of String)
        ' Positions 0, 1 and 2 stand for WEB_CapIP, WEB_CapIP2 and Server_IP. A True value means
        ' the address belongs to no user on this connection, which is the condition for setting or
        ' adding its server entry.
        Dim DoNeed_CORE_AddressList As New List(Of Boolean) From {False, False, False}
        If MyParams.WEB_CapIP.Length > 6 And
            MyParams.WEB_CapIP.Length < 16 Then

            ' WEB_CapIP enters adm_List even when a user holds it, but its flag is raised only
            ' when no user does. The other two addresses enter the list only when no user holds
            ' them and they are not already in it.
            adm_List.Add(MyParams.WEB_CapIP)
            Dim ind_Web As Integer = FindIndexCore.FindUserFromIP2I(Core_Base.ConvertIPtoINT(MyParams.WEB_CapIP), MyConnection, 0, False)
            If ind_Web < 0 Then DoNeed_CORE_AddressList(0) = True
        End If
        If MyParams.WEB_CapIP2.Length > 6 And
            MyParams.WEB_CapIP2.Length < 16 Then
            Dim ind_Web As Integer = FindIndexCore.FindUserFromIP2I(Core_Base.ConvertIPtoINT(MyParams.WEB_CapIP2), MyConnection, 0, False)
            ' If WEB_CapIP2 equals WEB_CapIP, the IndexOf test fails, so flag 1 stays False and no
            ' separate Server2 entry is set or added for the same address.
            If ind_Web < 0 And adm_List.IndexOf(MyParams.WEB_CapIP2) < 0 Then
                DoNeed_CORE_AddressList(1) = True
                adm_List.Add(MyParams.WEB_CapIP2)
            End If
        End If
        If MyParams.Server_IP.Length > 6 And
            MyParams.Server_IP.Length < 16 Then
            Dim ind_Web As Integer = FindIndexCore.FindUserFromIP2I(Core_Base.ConvertIPtoINT(MyParams.Server_IP), MyConnection, 0, False)
            If ind_Web < 0 And adm_List.IndexOf(MyParams.Server_IP) < 0 Then
                DoNeed_CORE_AddressList(2) = True

                adm_List.Add(MyParams.Server_IP)
            End If
        End If

        ' These are String.GetHashCode values, not digests, and they are compared with an entry's
        ' CommentIntHash. A match holds only if CommentIntHash was computed with the same hash
        ' function in the same process, since String.GetHashCode is not guaranteed to be stable
        ' across runtimes or processes.
        Dim MD5_Server_Name_INT As Integer = "SERVER".GetHashCode
        Dim MD5_Web1_Name_INT As Integer = "Server1".GetHashCode
        Dim MD5_Web2_Name_INT As Integer = "Server2".GetHashCode
        Dim MD5_WebServer_Name_INT As Integer = "Server3".GetHashCode
        ' An exception that escapes the inner handlers ends all remaining passes and is logged as
        ' "#0". The final ProcessDelayed call still runs afterward with whatever was already
        ' queued.
        Try


            ' These six strings hold the router IDs of the server entries found in the first pass:
            ' Server1, Server2 and Server3, each in the all-users list (the "1" variants, plus the
            ' ONLINE_LINE one for Server3) or in the all-drop list. An empty string means no such
            ' entry was found, which later allows an add.
            Dim strTemp1_ONLINE As String = ""
            Dim strTemp0_ONLINE As String = ""
            Dim strTemp1_OFFLINE As String = ""
            Dim strTemp0_OFFLINE As String = ""

            Dim strTemp1_ONLINE_LINE As String = ""
            Dim strTemp1_OFFLINE_LINE As String = ""

            ' Any user IP equal to a server address loses it: both IP fields are cleared and a log
            ' line names the client. The numeric form of the address is matched with start index
            ' 0.
            For Each wwa In adm_List
                Dim mii As Settings.IP_MAC_Info = Nothing
                Dim dkii As Integer = -1
                Dim uuu As User = FindIndexCore.FindUserFromIP3(ConvertIPtoINT(wwa), 0, False, -1, mii, UsersOnThisTik, dkii)
                If Not IsNothing(mii) Then
                    If mii._IP.Length > 0 Then
                        WriteToLog("IP " & mii.IP & " у клиента " & uuu.Autorize.Client & " удалён, т.к. является адресом сервера.", False)
                        mii.IP = ""
                        mii._IP = ""
                        ' The entry is taken out of the user's IP list and disposed only when the
                        ' returned position is above zero. At position zero it stays in place with
                        ' an empty IP, which the per-user pass then skips because of the length
                        ' check.
                        If dkii > 0 Then
                            uuu.Autorize.IP_MAC.Remove(mii)
                            mii.Dispose(0, False, False, True)
                        End If
                    End If
                End If
            Next

            ' GUIDs of IP entries whose balance entry was found on the router. The balance pass
            ' below removes one occurrence per match, so it knows which IPs still need an Add.
            Dim GUIDAdrList As New List(Of Long)
            ' The loop runs backward by index, and each index kiki is what gets stored in
            ' AdrListsHandle. Stored positions therefore refer directly to AddressLists items.
            For kiki As Integer = AddressLists.Count - 1 To 0 Step -1
                Try
                    If AddressLists.Count > kiki Then
                        Dim ADRList As MTRI = AddressLists.Item(kiki)
                        Dim ADList_iND As Integer = -1
                        Dim USER_IND_Ballance As User = Nothing
                        ' Balance entries are checked against the user found from their address
                        ' and comment. They are kept and marked for a Change only when that user
                        ' still has a balance LAN for this connection.
                        If ADRList.MTRI_Type = Core_Base.AdrListType.BalanceAdrListID Then

                            Dim mkj As Settings.IP_MAC_Info = Nothing
                            Dim mIP2i As Integer = ADRList.address2
                            ' GetStartIndex parses the comment. Element 0 is passed as the start
                            ' index to the user lookup, and element 1 must be above -1 for the
                            ' comment to count as valid. A result with fewer than two elements is
                            ' logged and the entry removed.
                            Dim mssIP As Long() = GetStartIndex(ADRList.Comment)
                            If mssIP.Length > 1 Then
                                Dim tempChekInt = mssIP(1)
                                Dim mmm As Integer = mssIP(0)

                                If tempChekInt > -1 Then
                                    ' A nonzero address2 is the numeric single-host address and is
                                    ' looked up directly. Zero sends the text address to the
                                    ' range-aware lookup instead.
                                    If mIP2i <> 0 Then
                                        USER_IND_Ballance = FindIndexCore.FindUserFromIP3(mIP2i, mmm, False, -1, mkj, UsersOnThisTik, -1)
                                    Else
                                        USER_IND_Ballance = FindIndexCore.FindUserFromIP3withRanger(ADRList.address, mmm, False, -1, mkj, UsersOnThisTik, -1)
                                    End If
                                Else

                                    GoTo mdropBallance
                                End If
                            Else

                                WriteToLog("[DBG] Ballance wrong comment = " & ADRList.Comment, False)
                                GoTo mdropBallance
                            End If
                            'ПЕРЕПИСАТЬ
                            'Дата правки - 01.12.2013
                            If Not IsNothing(USER_IND_Ballance) Then
                                ' If the user is found but the lookup returns no IP entry, or the
                                ' user has no balance LAN, nothing is queued. The entry is then
                                ' neither removed nor recorded in GUIDAdrList.
                                If Not IsNothing(mkj) Then
                                    Dim ballanceLan As String = USER_IND_Ballance.Billing.GetLanFromBallance(MyConnection.GUID)
                                    If ballanceLan.Length > 0 Then
                                        ' The router ID is stored on the IP under this
                                        ' connection's GUID before the Change is queued, so the
                                        ' action works on the existing entry.
                                        mkj.SetLanBallanceID(ADRList.ID, MyConnection.GUID)
                                        Dim tmppAct = New Core_Base.DelayedAction2(Nothing, mkj, Core_Base.DelayedAction2.DelayedActionID.BalanceAdrListID,
                                                                           Nothing, Core_Base.DelayedAction2.ActionType.Change, False, "")
                                        AddToActionStack(tmppAct, ParentMTikObject)

                                        GUIDAdrList.Add(mkj.GUID)

                                    End If
                                End If
                            Else
' Reached when a balance entry's user is not found, when its comment fails to parse, and by jump
' from the typed-list branch for unparsable comments that do not start with "Server". In each case
' the entry is removed by its router ID.
mdropBallance:
                                Dim EditAddresslist_temp1 As New System.Text.StringBuilder
                                EditAddresslist_temp1.Append(Core_Base.ReturnWithLen("/ip/firewall/address-list/remove"))
                                EditAddresslist_temp1.Append(Core_Base.ReturnWithLen("=numbers=" & ADRList.ID) & vbNullChar)
                                list_Temp.Add(EditAddresslist_temp1)
                            End If








                        ElseIf Not ADRList.MTRI_Type = Core_Base.AdrListType.Def And
                       Not ADRList.MTRI_Type = Nothing Then

                            ' An on-user entry whose comment hash matches "SERVER" is kept and
                            ' skipped when its address is one of the server addresses. Otherwise a
                            ' remove is queued, and the entry still falls through to the comment
                            ' parse below.
                            If ADRList.MTRI_Type = Core_Base.AdrListType.OnUsrAdrList Then
                                If ADRList.CommentIntHash = MD5_Server_Name_INT Then
                                    Dim dkii As Integer = adm_List.IndexOf(ADRList.address.Replace("/32", ""))
                                    If dkii < 0 Then
                                        Dim EditAddresslist_temp1 As New System.Text.StringBuilder
                                        EditAddresslist_temp1.Append(Core_Base.ReturnWithLen("/ip/firewall/address-list/remove"))
                                        EditAddresslist_temp1.Append(Core_Base.ReturnWithLen("=numbers=" & ADRList.ID) & vbNullChar)
                                        list_Temp.Add(EditAddresslist_temp1)
                                    Else
                                        GoTo miknext
                                    End If
                                End If
                            End If


                            ' Same comment parse and two-way user lookup as in the balance branch,
                            ' applied to every typed list other than balance.
                            Dim mIP2i As Integer = ADRList.address2
                            Dim mssIP As Long() = GetStartIndex(ADRList.Comment)
                            Dim tempChekInt = mssIP(1)
                            Dim mmm As Integer = mssIP(0)
                            Dim mkj As Settings.IP_MAC_Info = Nothing

                            If tempChekInt > -1 Then
                                If mIP2i <> 0 Then
                                    USER_IND_Ballance = FindIndexCore.FindUserFromIP3(mIP2i, mmm, False, -1, mkj, UsersOnThisTik, -1)
                                Else
                                    USER_IND_Ballance = FindIndexCore.FindUserFromIP3withRanger(ADRList.address, mmm, False, -1, mkj, UsersOnThisTik, -1)
                                End If
                            Else


                                ' Comments starting with "Server" are not dropped here. With no
                                ' user found, they reach the server-entry matching below, where
                                ' all-users and all-drop entries are compared by comment hash.
                                If Not ADRList.Comment.StartsWith("Server") Then
                                    GoTo mdropBallance
                                End If
                            End If
                            ' The found user's index becomes the slot in AdrListsHandle where this
                            ' entry's position is recorded.
                            If Not IsNothing(USER_IND_Ballance) Then
                                ADList_iND = USER_IND_Ballance.Ind
                            End If

                            ' A second lookup by numeric address alone, from start index 0,
                            ' decides what happens to an entry whose comment led to no user. If
                            ' this lookup does find a user, the entry is left untouched: it is
                            ' neither removed nor recorded.
                            If IsNothing(USER_IND_Ballance) Then
                                Dim hkj As Settings.IP_MAC_Info = Nothing

                                Dim USER_IND_TEMP_Out1 As User = FindIndexCore.FindUserFromIP3(ADRList.address2, 0, False, -1, hkj, UsersOnThisTik, -1)

                                If IsNothing(USER_IND_TEMP_Out1) Then
                                    ' Only all-users and all-drop entries can be server entries.
                                    ' Any other typed entry without a user is removed after this
                                    ' block.
                                    If ADRList.MTRI_Type = Core_Base.AdrListType.AllUsrAdrList Or
                                        ADRList.MTRI_Type = Core_Base.AdrListType.AllDrop Then

' Also entered by jump from the all-drop branch for comments that start with "Server", so those
' entries get the same ID recording and address checks.
WebServerAddressList:
                                        ' Handles the Server1 entry. Its ID is recorded by list
                                        ' type; the entry is removed when WEB_CapIP converts to 0.
                                        ' When its address differs, it is rewritten if flag 0
                                        ' allows, and otherwise removed through AnotherIPChecks.
                                        If ADRList.CommentIntHash = MD5_Web1_Name_INT Then
                                            Dim mip2_webSer1 As Integer = ConvertIPtoINT(MyParams.WEB_CapIP)
                                            ' Comparing an Integer with Nothing compares it with
                                            ' 0, so an address that converts to 0 counts as not
                                            ' configured.
                                            If Not mip2_webSer1 = Nothing Then
                                                If ADRList.MTRI_Type = Core_Base.AdrListType.AllUsrAdrList Then
                                                    ' The ID is recorded before the address check. An
                                                    ' entry then removed through AnotherIPChecks still
                                                    ' counts as found in the server-entry block below,
                                                    ' so no add for that slot is queued in the same run.
                                                    strTemp1_ONLINE = ADRList.ID
                                                Else
                                                    strTemp0_ONLINE = ADRList.ID
                                                End If
                                                If Not ADRList.address2 = mip2_webSer1 Then
                                                    If DoNeed_CORE_AddressList(0) Then

                                                        Dim EditAddresslist_temp As New System.Text.StringBuilder
                                                        EditAddresslist_temp.Append(Core_Base.ReturnWithLen("/ip/firewall/address-list/set"))
                                                        ' The set sentence rewrites both the comment and the
                                                        ' address of the existing entry, so it again matches
                                                        ' the configured WEB_CapIP.
                                                        EditAddresslist_temp.Append(Core_Base.ReturnWithLen("=numbers=" & ADRList.ID))
                                                        EditAddresslist_temp.Append(Core_Base.ReturnWithLen("=comment=Server1"))
                                                        EditAddresslist_temp.Append(Core_Base.ReturnWithLen("=address=" & MyParams.WEB_CapIP) & vbNullChar)
                                                        list_Temp.Add(EditAddresslist_temp)
                                                    Else
                                                        GoTo AnotherIPChecks
                                                    End If
                                                End If
                                            Else
                                                Dim EditAddresslist_temp As New System.Text.StringBuilder
                                                EditAddresslist_temp.Append(Core_Base.ReturnWithLen("/ip/firewall/address-list/remove"))
                                                EditAddresslist_temp.Append(Core_Base.ReturnWithLen("=numbers=" & ADRList.ID) & vbNullChar)
                                                list_Temp.Add(EditAddresslist_temp)
                                            End If
                                            ' Jumping to miknext skips the handle recording, since
                                            ' a server entry belongs to no user index.
                                            GoTo miknext
                                        ElseIf ADRList.CommentIntHash = MD5_Web2_Name_INT Then
                                            Dim mip2_webSer2 As Integer = ConvertIPtoINT(MyParams.WEB_CapIP2)
                                            If Not mip2_webSer2 = Nothing Then
                                                If ADRList.MTRI_Type = Core_Base.AdrListType.AllUsrAdrList Then
                                                    strTemp1_OFFLINE = ADRList.ID
                                                Else
                                                    strTemp0_OFFLINE = ADRList.ID
                                                End If
                                                If Not ADRList.address2 = mip2_webSer2 Then
                                                    If DoNeed_CORE_AddressList(1) Then

                                                        Dim EditAddresslist_temp As New System.Text.StringBuilder
                                                        EditAddresslist_temp.Append(Core_Base.ReturnWithLen("/ip/firewall/address-list/set"))
                                                        EditAddresslist_temp.Append(Core_Base.ReturnWithLen("=numbers=" & ADRList.ID))
                                                        EditAddresslist_temp.Append(Core_Base.ReturnWithLen("=comment=Server2"))
                                                        EditAddresslist_temp.Append(Core_Base.ReturnWithLen("=address=" & MyParams.WEB_CapIP2) & vbNullChar)
                                                        list_Temp.Add(EditAddresslist_temp)
                                                    Else
                                                        GoTo AnotherIPChecks
                                                    End If
                                                End If
                                            Else
                                                Dim EditAddresslist_temp As New System.Text.StringBuilder
                                                EditAddresslist_temp.Append(Core_Base.ReturnWithLen("/ip/firewall/address-list/remove"))
                                                EditAddresslist_temp.Append(Core_Base.ReturnWithLen("=numbers=" & ADRList.ID) & vbNullChar)
                                                list_Temp.Add(EditAddresslist_temp)
                                            End If
                                            GoTo miknext
                                        ElseIf ADRList.CommentIntHash = MD5_WebServer_Name_INT Then
                                            Dim mip2_Ser_IP As Integer = ConvertIPtoINT(MyParams.Server_IP)
                                            If Not mip2_Ser_IP = Nothing Then
                                                If ADRList.MTRI_Type = Core_Base.AdrListType.AllUsrAdrList Then
                                                    strTemp1_ONLINE_LINE = ADRList.ID
                                                Else
                                                    strTemp1_OFFLINE_LINE = ADRList.ID
                                                End If
                                                If Not ADRList.address2 = mip2_Ser_IP Then
                                                    If DoNeed_CORE_AddressList(2) Then

                                                        Dim EditAddresslist_temp As New System.Text.StringBuilder
                                                        EditAddresslist_temp.Append(Core_Base.ReturnWithLen("/ip/firewall/address-list/set"))
                                                        EditAddresslist_temp.Append(Core_Base.ReturnWithLen("=numbers=" & ADRList.ID))
                                                        EditAddresslist_temp.Append(Core_Base.ReturnWithLen("=comment=Server3"))
                                                        EditAddresslist_temp.Append(Core_Base.ReturnWithLen("=address=" & MyParams.Server_IP) & vbNullChar)
                                                        list_Temp.Add(EditAddresslist_temp)
                                                    Else
                                                        GoTo AnotherIPChecks
                                                    End If
                                                End If
                                            Else
                                                Dim EditAddresslist_temp As New System.Text.StringBuilder
                                                EditAddresslist_temp.Append(Core_Base.ReturnWithLen("/ip/firewall/address-list/remove"))
                                                EditAddresslist_temp.Append(Core_Base.ReturnWithLen("=numbers=" & ADRList.ID) & vbNullChar)
                                                list_Temp.Add(EditAddresslist_temp)
                                            End If
                                            GoTo miknext

                                        Else '= None Web
' All-users and all-drop entries that match no user and no server hash end here and are removed.
' Server entries whose address differs and whose flag is off also land here by jump.
AnotherIPChecks:

                                            Dim EditAddresslist_temp As New System.Text.StringBuilder
                                            EditAddresslist_temp.Append(Core_Base.ReturnWithLen("/ip/firewall/address-list/remove"))
                                            EditAddresslist_temp.Append(Core_Base.ReturnWithLen("=numbers=" & ADRList.ID) & vbNullChar)
                                            list_Temp.Add(EditAddresslist_temp)
                                        End If


                                        GoTo miknext
                                    End If

                                    ' Typed entries of other kinds that match no user by comment
                                    ' or by address are removed.
                                    Dim EditAddresslist_temp1 As New System.Text.StringBuilder
                                    EditAddresslist_temp1.Append(Core_Base.ReturnWithLen("/ip/firewall/address-list/remove"))
                                    EditAddresslist_temp1.Append(Core_Base.ReturnWithLen("=numbers=" & ADRList.ID) & vbNullChar)
                                    list_Temp.Add(EditAddresslist_temp1)
                                End If
                            End If
                            ' Records this entry's position under the owner's index. For example,
                            ' with an array of Length 5 and an owner index of 7, ReDim Preserve
                            ' raises the upper bound to 7 (Length 8). The new slots are Nothing,
                            ' which is why the list is created on the next line.
                            If Not IsNothing(USER_IND_Ballance) Then
                                If AdrListsHandle.Length <= ADList_iND Then
                                    ReDim Preserve AdrListsHandle(ADList_iND)
                                End If
                                If IsNothing(AdrListsHandle(ADList_iND)) Then AdrListsHandle(ADList_iND) = New List(Of Long)
                                ' The IndexOf test keeps positions unique, so each entry is
                                ' counted once per user.
                                If AdrListsHandle(ADList_iND).IndexOf(kiki) < 0 Then
                                    AdrListsHandle(ADList_iND).Add(kiki)
                                End If
                                ' A set sentence for the comment is queued only when the stored
                                ' comment differs from GetComment's result and the entry is not
                                ' flagged CommentEncodeProblem. The same comparison, with the same
                                ' flag check, decides comment-driven changes throughout the passes
                                ' below.
                                Dim tmmkkmkmmLo As String = GetComment(USER_IND_Ballance, False)
                                Dim ChCom As Boolean = ADRList.Comment <> tmmkkmkmmLo
                                If ChCom Then
                                    If ADRList.CommentEncodeProblem Then ChCom = False
                                End If
                                If ChCom Then
                                    Dim EditAddresslist_temp As New System.Text.StringBuilder
                                    EditAddresslist_temp.Append(Core_Base.ReturnWithLen("/ip/firewall/address-list/set"))
                                    EditAddresslist_temp.Append(Core_Base.ReturnWithLen("=numbers=" & ADRList.ID))
                                    EditAddresslist_temp.Append(Core_Base.ReturnWithLen("=comment=" & tmmkkmkmmLo) & vbNullChar)
                                    list_Temp.Add(EditAddresslist_temp)
                                End If

                            End If
' Every branch that is done with an entry jumps here and goes on to the break check.
miknext:


                        Else
                            ' In this branch, all-drop entries are the only ones acted on. Their
                            ' network goes into list5; a malformed address is removed; a "Server"
                            ' comment jumps to the server matching.
                            If ADRList.MTRI_Type = Core_Base.AdrListType.AllDrop Then
                                Dim chki As Integer = InStrRev(ADRList.address, "/") - 1
                                If chki > 0 Then
                                    Dim ggg As String = Mid(ADRList.address, 1, chki)
                                    list5.Add(ConvertIPtoINT2(ggg))
                                    If ADRList.Comment.StartsWith("Server") Then
                                        GoTo WebServerAddressList
                                    End If

                                Else
                                    Dim EditAddresslist_temp1 As New System.Text.StringBuilder
                                    EditAddresslist_temp1.Append(Core_Base.ReturnWithLen("/ip/firewall/address-list/remove"))
                                    EditAddresslist_temp1.Append(Core_Base.ReturnWithLen("=numbers=" & ADRList.ID) & vbNullChar)
                                    list_Temp.Add(EditAddresslist_temp1)
                                End If

                            End If
                        End If

                    End If
                Catch ex As Exception
                    ' A failure on one entry is logged as "#23" and the loop goes on with the next
                    ' one.
                    ErrorToLog(ex, "#23", True, False, False)

                End Try
                ' An early break still sends what was queued: the flag is reset, list_Temp is
                ' flushed, and the method returns without running the later passes.
                If BreakSyncOneTime Then
                    BreakSyncOneTime = False
                    ProcessDelayed(list_Temp)
                    Exit Sub
                End If

            Next

            'Process Balances AND Add New
            If MyConnection.UseOutBalance Then
                ' For every user with a balance LAN on this connection, each IP without a matched
                ' balance entry gets its stored ID cleared and an Add queued. Matched IPs consume
                ' one GUID occurrence, so the matching is one to one.
                For askkas As Integer = tmp_UsersArray.Count - 1 To 0 Step -1
                    Dim tempUSER As User = tmp_UsersArray.Item(askkas)
                    Dim ballanceLan As String = tempUSER.Billing.GetLanFromBallance(MyConnection.GUID)

                    If ballanceLan.Length > 0 Then
                        For ssakak As Integer = tempUSER.Autorize.IP_MAC.Count - 1 To 0 Step -1
                            Dim ip_Mac As Settings.IP_MAC_Info = tempUSER.Autorize.IP_MAC.Item(ssakak)
                            Dim dki As Integer = GUIDAdrList.IndexOf(ip_Mac.GUID)
                            If dki < 0 Then
                                ' The stored ID is cleared first, so no old router ID stays on an
                                ' IP whose entry was not found.
                                ip_Mac.SetLanBallanceID("", MyConnection.GUID)
                                Dim tmppAct = New Core_Base.DelayedAction2(Nothing, ip_Mac, Core_Base.DelayedAction2.DelayedActionID.BalanceAdrListID, Nothing, Core_Base.DelayedAction2.ActionType.Add, False, "")
                                AddToActionStack(tmppAct, ParentMTikObject)
                            Else
                                GUIDAdrList.RemoveAt(dki)
                            End If
                        Next
                    End If
                Next
            End If

            '##########################################################

            Dim WebUserSERVER1_AddrList_OK As Boolean = False
            ' From here on, 0 means WEB_CapIP is not configured. The same value also keeps the
            ' off-user Add away from that address in the per-user pass.
            Dim CHIP_Web2011 As Integer = ConvertIPtoINT(MyParams.WEB_CapIP)
            ' System entries for the three server addresses are checked only when system address
            ' lists are enabled. Found entries were recorded in the first pass, and missing ones
            ' are added here.
            If Not NO_SYSTEM_ADRDRESS_LISTS Then
                ' Server1 in the all-users list: a found entry is removed when WEB_CapIP is not
                ' configured and marked OK otherwise. A missing entry is added when the address is
                ' configured and flag 0 is set.
                If Not strTemp1_ONLINE = "" Then
                    If CHIP_Web2011 = Nothing Then
                        Dim EditAddresslist_temp As New System.Text.StringBuilder
                        EditAddresslist_temp.Append(Core_Base.ReturnWithLen("/ip/firewall/address-list/remove"))
                        EditAddresslist_temp.Append(Core_Base.ReturnWithLen("=numbers=" & strTemp1_ONLINE) & vbNullChar)
                        list_Temp.Add(EditAddresslist_temp)
                    Else
                        WebUserSERVER1_AddrList_OK = True
                    End If
                Else
                    If Not CHIP_Web2011 = Nothing And DoNeed_CORE_AddressList(0) Then

                        Dim EditAddresslist_temp As New System.Text.StringBuilder
                        EditAddresslist_temp.Append(Core_Base.ReturnWithLen("/ip/firewall/address-list/add"))
                        EditAddresslist_temp.Append(Core_Base.ReturnWithLen("=list=MikroBill_All_Users"))
                        EditAddresslist_temp.Append(Core_Base.ReturnWithLen("=comment=Server1"))
                        EditAddresslist_temp.Append(Core_Base.ReturnWithLen("=address=" & MyParams.WEB_CapIP) & vbNullChar)
                        list_Temp.Add(EditAddresslist_temp)
                        WebUserSERVER1_AddrList_OK = True
                    End If
                    '##########################################################
                End If

                ' Server1 in the all-drop list: kept only while WEB_CapIP is configured and
                ' AutoLogonIfIPMatch is off. It is added under the same conditions, plus flag 0.
                Dim WebUserSERVER1_AddrList_OK1_2 As Boolean = False
                If Not strTemp0_ONLINE = "" Then
                    If CHIP_Web2011 = Nothing Or MyParams.AutoLogonIfIPMatch Then
                        Dim EditAddresslist_temp As New System.Text.StringBuilder
                        EditAddresslist_temp.Append(Core_Base.ReturnWithLen("/ip/firewall/address-list/remove"))
                        EditAddresslist_temp.Append(Core_Base.ReturnWithLen("=numbers=" & strTemp0_ONLINE) & vbNullChar)
                        list_Temp.Add(EditAddresslist_temp)
                    Else
                        WebUserSERVER1_AddrList_OK1_2 = True
                    End If
                Else
                    If Not CHIP_Web2011 = Nothing And Not MyParams.AutoLogonIfIPMatch And DoNeed_CORE_AddressList(0) Then

                        Dim EditAddresslist_temp As New System.Text.StringBuilder
                        EditAddresslist_temp.Append(Core_Base.ReturnWithLen("/ip/firewall/address-list/add"))
                        EditAddresslist_temp.Append(Core_Base.ReturnWithLen("=list=MikroBill_All_Drop"))
                        EditAddresslist_temp.Append(Core_Base.ReturnWithLen("=comment=Server1"))
                        EditAddresslist_temp.Append(Core_Base.ReturnWithLen("=address=" & MyParams.WEB_CapIP) & vbNullChar)
                        list_Temp.Add(EditAddresslist_temp)
                        WebUserSERVER1_AddrList_OK1_2 = True
                    End If

                End If
                '############################################
                Dim CHIP_Web2024 As Integer = ConvertIPtoINT(MyParams.WEB_CapIP2)
                ' Server2 in the all-users list: removed when WEB_CapIP2 is not configured or
                ' AutoLogonIfIPMatch is on. Unlike Server1's all-users entry, it depends on
                ' AutoLogonIfIPMatch.
                If Not strTemp1_OFFLINE = "" Then
                    If CHIP_Web2024 = Nothing Or MyParams.AutoLogonIfIPMatch Then
                        Dim EditAddresslist_temp As New System.Text.StringBuilder
                        EditAddresslist_temp.Append(Core_Base.ReturnWithLen("/ip/firewall/address-list/remove"))
                        EditAddresslist_temp.Append(Core_Base.ReturnWithLen("=numbers=" & strTemp1_OFFLINE) & vbNullChar)
                        list_Temp.Add(EditAddresslist_temp)
                    End If
                Else
                    If Not CHIP_Web2024 = Nothing And Not MyParams.AutoLogonIfIPMatch Then
                        If CHIP_Web2011 = CHIP_Web2024 Then
                            If WebUserSERVER1_AddrList_OK Then
                                GoTo P10MIKTOSWEBSERVER2
                            End If
                        End If
                        If DoNeed_CORE_AddressList(1) Then

                            Dim EditAddresslist_temp As New System.Text.StringBuilder
                            EditAddresslist_temp.Append(Core_Base.ReturnWithLen("/ip/firewall/address-list/add"))
                            EditAddresslist_temp.Append(Core_Base.ReturnWithLen("=list=MikroBill_All_Users"))
                            EditAddresslist_temp.Append(Core_Base.ReturnWithLen("=comment=Server2"))
                            EditAddresslist_temp.Append(Core_Base.ReturnWithLen("=address=" & MyParams.WEB_CapIP2) & vbNullChar)
                            list_Temp.Add(EditAddresslist_temp)
                        End If
                    End If
P10MIKTOSWEBSERVER2:
                End If
                ' Server2 in the all-drop list: removed when WEB_CapIP2 is not configured or flag
                ' 1 is off. It is added only for an address that differs from WEB_CapIP, when
                ' Server1 has no OK drop entry, flag 1 is set and AutoLogonIfIPMatch is off.
                If Not strTemp0_OFFLINE = "" Then
                    If CHIP_Web2024 = Nothing Or Not DoNeed_CORE_AddressList(1) Then
                        Dim EditAddresslist_temp As New System.Text.StringBuilder
                        EditAddresslist_temp.Append(Core_Base.ReturnWithLen("/ip/firewall/address-list/remove"))
                        EditAddresslist_temp.Append(Core_Base.ReturnWithLen("=numbers=" & strTemp0_OFFLINE) & vbNullChar)
                        list_Temp.Add(EditAddresslist_temp)
                    End If
                Else
                    If Not CHIP_Web2024 = Nothing Then
                        If Not CHIP_Web2011 = CHIP_Web2024 Then
                            If Not WebUserSERVER1_AddrList_OK1_2 Then
                                If DoNeed_CORE_AddressList(1) And Not MyParams.AutoLogonIfIPMatch Then

                                    Dim EditAddresslist_temp As New System.Text.StringBuilder
                                    EditAddresslist_temp.Append(Core_Base.ReturnWithLen("/ip/firewall/address-list/add"))
                                    EditAddresslist_temp.Append(Core_Base.ReturnWithLen("=list=MikroBill_All_Drop"))
                                    EditAddresslist_temp.Append(Core_Base.ReturnWithLen("=comment=Server2"))
                                    EditAddresslist_temp.Append(Core_Base.ReturnWithLen("=address=" & MyParams.WEB_CapIP2) & vbNullChar)
                                    list_Temp.Add(EditAddresslist_temp)
                                End If
                            End If
                        End If
                    End If
                End If
                ' Server3 follows the same rules for Server_IP with flag 2. Its all-drop entry is
                ' also removed when AutoLogonIfIPMatch is on or flag 2 is off.
                Dim CHIP_Web2012 As Integer = ConvertIPtoINT(MyParams.Server_IP)
                If Not strTemp1_ONLINE_LINE = "" Then
                    If CHIP_Web2012 = Nothing Then
                        Dim EditAddresslist_temp As New System.Text.StringBuilder
                        EditAddresslist_temp.Append(Core_Base.ReturnWithLen("/ip/firewall/address-list/remove"))
                        EditAddresslist_temp.Append(Core_Base.ReturnWithLen("=numbers=" & strTemp1_ONLINE_LINE) & vbNullChar)
                        list_Temp.Add(EditAddresslist_temp)
                    End If
                Else
                    If Not CHIP_Web2012 = Nothing And DoNeed_CORE_AddressList(2) Then

                        Dim EditAddresslist_temp As New System.Text.StringBuilder
                        EditAddresslist_temp.Append(Core_Base.ReturnWithLen("/ip/firewall/address-list/add"))
                        EditAddresslist_temp.Append(Core_Base.ReturnWithLen("=list=MikroBill_All_Users"))
                        EditAddresslist_temp.Append(Core_Base.ReturnWithLen("=comment=Server3"))
                        EditAddresslist_temp.Append(Core_Base.ReturnWithLen("=address=" & MyParams.Server_IP) & vbNullChar)
                        list_Temp.Add(EditAddresslist_temp)
                    End If
                    '##########################################################
                End If
                If Not strTemp1_OFFLINE_LINE = "" Then
                    If CHIP_Web2012 = Nothing Or MyParams.AutoLogonIfIPMatch Or Not DoNeed_CORE_AddressList(2) Then
                        Dim EditAddresslist_temp As New System.Text.StringBuilder
                        EditAddresslist_temp.Append(Core_Base.ReturnWithLen("/ip/firewall/address-list/remove"))
                        EditAddresslist_temp.Append(Core_Base.ReturnWithLen("=numbers=" & strTemp1_OFFLINE_LINE) & vbNullChar)
                        list_Temp.Add(EditAddresslist_temp)
                    End If
                Else
                    If Not CHIP_Web2012 = Nothing And Not MyParams.AutoLogonIfIPMatch Then
                        If DoNeed_CORE_AddressList(2) Then

                            Dim EditAddresslist_temp As New System.Text.StringBuilder
                            EditAddresslist_temp.Append(Core_Base.ReturnWithLen("/ip/firewall/address-list/add"))
                            EditAddresslist_temp.Append(Core_Base.ReturnWithLen("=list=MikroBill_All_Drop"))
                            EditAddresslist_temp.Append(Core_Base.ReturnWithLen("=comment=Server3"))
                            EditAddresslist_temp.Append(Core_Base.ReturnWithLen("=address=" & MyParams.Server_IP) & vbNullChar)
                            list_Temp.Add(EditAddresslist_temp)
                            WebUserSERVER1_AddrList_OK1_2 = True
                        End If
                    End If
                End If
            End If

            Try
                ' Brings each user's balance entries in line with the WAN interfaces configured
                ' for this connection. Errors in this block are logged as "#22" and end only this
                ' block.
                If MyConnection.UseOutBalance Then

                    For iiio As Integer = UsersOnThisTik.Count - 1 To 0 Step -1
                        Dim tempUSER As User = UsersOnThisTik.Item(iiio)
                        Dim balLan As String = tempUSER.Billing.GetLanFromBallance(MyConnection.GUID)
                        If tempUSER.Billing.Connected Then

                            If balLan.Length > 0 Then
                                Dim iui = False
                                ' Searches the connection's WAN interfaces for one whose
                                ' upper-case name equals the user's balance LAN in upper case, so
                                ' the match ignores letter case.
                                For hkhk As Integer = MyConnection.InterfaceBallance.Count - 1 To 0 Step -1
                                    Dim iiii As InterfaceBallanceInfo = MyConnection.InterfaceBallance.Item(hkhk)
                                    If iiii.IsWAN Then
                                        If iiii.InterfaceNameUP = balLan.ToUpper Then
                                            iui = True
                                            Exit For
                                        End If
                                    End If
                                Next

                                ' The balance LAN names no WAN interface of this connection.
                                ' Unless the user's group has InfineteAdrList, the LAN is cleared
                                ' and every IP holding a balance ID gets a Remove.
                                If Not iui Then
                                    '+ Check InfineteAdrList
                                    If Not tempUSER.Billing.Group.InfineteAdrList Then
                                        tempUSER.Billing.AddLanFromBallance(MyConnection.GUID, "") 'DD 02022017

                                        For iiii As Integer = tempUSER.Autorize.IP_MAC.Count - 1 To 0 Step -1
                                            Dim tip_mac As Settings.IP_MAC_Info = tempUSER.Autorize.IP_MAC.Item(iiii)
                                            Dim cmpr = tip_mac.GetLanBallanceID(MyConnection.GUID)
                                            If Not String.IsNullOrEmpty(cmpr) Then
                                                Dim tmppAct = New Core_Base.DelayedAction2(Nothing, tip_mac, Core_Base.DelayedAction2.DelayedActionID.BalanceAdrListID, Nothing, Core_Base.DelayedAction2.ActionType.Remove, False, "")
                                                AddToActionStack(tmppAct, Back_MT_Controller.Parent)
                                            End If
                                        Next
                                    End If
                                Else

                                    ' The LAN is valid: each IP without a balance ID for this
                                    ' connection gets an Add.
                                    For tyut As Integer = tempUSER.Autorize.IP_MAC.Count - 1 To 0 Step -1
                                        Dim tip_mac As Settings.IP_MAC_Info = tempUSER.Autorize.IP_MAC.Item(tyut)
                                        If String.IsNullOrEmpty(tip_mac.GetLanBallanceID(MyConnection.GUID)) Then

                                            Dim tmppAct = New Core_Base.DelayedAction2(Nothing, tip_mac, Core_Base.DelayedAction2.DelayedActionID.BalanceAdrListID,
                                                                          Nothing, Core_Base.DelayedAction2.ActionType.Add, False, "")
                                            AddToActionStack(tmppAct, Back_MT_Controller.Parent)
                                        End If
                                    Next
                                End If

                            Else
                                ' A connected user without a balance LAN loses the balance entries
                                ' of any IP still holding an ID, unless InfineteAdrList is set.
                                If Not tempUSER.Billing.Group.InfineteAdrList Then

                                    For iiii As Integer = tempUSER.Autorize.IP_MAC.Count - 1 To 0 Step -1
                                        Dim tip_mac As Settings.IP_MAC_Info = tempUSER.Autorize.IP_MAC.Item(iiii)
                                        If tip_mac.GetLanBallanceID(MyConnection.GUID).Length > 0 Then
                                            Dim tmppAct = New Core_Base.DelayedAction2(Nothing, tip_mac, Core_Base.DelayedAction2.DelayedActionID.BalanceAdrListID, Nothing, Core_Base.DelayedAction2.ActionType.Remove, False, "")
                                            AddToActionStack(tmppAct, Back_MT_Controller.Parent)
                                        End If
                                    Next
                                End If

                            End If

                        Else
                            ' A user who is not connected loses the balance entries in the same
                            ' way, under the same InfineteAdrList exception.
                            If Not tempUSER.Billing.Group.InfineteAdrList Then
                                For iiii As Integer = tempUSER.Autorize.IP_MAC.Count - 1 To 0 Step -1

                                    Dim tip_mac As Settings.IP_MAC_Info = tempUSER.Autorize.IP_MAC.Item(iiii)
                                    If tip_mac.GetLanBallanceID(MyConnection.GUID).Length > 0 Then
                                        Dim tmppAct = New Core_Base.DelayedAction2(Nothing, tip_mac, Core_Base.DelayedAction2.DelayedActionID.BalanceAdrListID, Nothing, Core_Base.DelayedAction2.ActionType.Remove, False, "")
                                        AddToActionStack(tmppAct, Back_MT_Controller.Parent)
                                    End If
                                Next
                            End If

                        End If
                    Next

                End If
            Catch ex As Exception
                ErrorToLog(ex, "#22", True, False, False)
            End Try

            ' The per-user pass runs backward over UsersOnThisTik and reads the positions recorded
            ' in the first pass. A user whose index is negative or beyond AdrListsHandle is
            ' skipped, so nothing is queued for that user in this pass.
            For riir As Integer = UsersOnThisTik.Count - 1 To 0 Step -1
                If UsersOnThisTik.Count < riir Then GoTo rimlast

                Try
                    Dim wemUser As User = UsersOnThisTik.Item(riir)
                    Dim miusd As Integer = wemUser.Ind
                    If miusd < 0 Then GoTo rimlast
                    If AdrListsHandle.Count <= miusd Then GoTo rimlast
                    'Check handle
                    If IsNothing(AdrListsHandle(miusd)) Then AdrListsHandle(miusd) = New List(Of Long)


                    ' s counts the users processed; in this pass it is only advanced.
                    s += 1
                    ' STR_CO is the expected comment. Every list entry of this user is compared
                    ' with it.
                    Dim STR_CO = GetComment(wemUser, False)


                    For h_ip_mac As Integer = wemUser.Autorize.IP_MAC.Count - 1 To 0 Step -1

                        Dim ip_mac As Settings.IP_MAC_Info = wemUser.Autorize.IP_MAC.Item(h_ip_mac)
                        Dim chip As Boolean = False
                        Dim bCheckTarif As Boolean = False
                        ' IP text shorter than 7 characters cannot be dotted IPv4, so that IP
                        ' entry is skipped in every list check below.
                        If ip_mac.IP.Length < 7 Then Continue For

                        ' Each IP of a user with a tariff becomes pending for both the tariff-on
                        ' and the tariff-off lists. The tariff passes strike out the IPs that
                        ' already have entries.
                        If wemUser.Billing.Tarif.Name.Length > 0 Then
                            'STR
                            list0.Add(ip_mac.IP)
                            list1.Add(STR_CO)

                            list2.Add(ip_mac.IP)
                            list3.Add(STR_CO)

                            If wemUser.Billing.StatusON Then
                                ' Balances are rounded to cents, away from zero, before comparing.
                                ' For example, with BlockMoneySize 0 and MyCredit 100, a balance
                                ' of -40.005 rounds to -40.01, which is not above 0 and is above
                                ' -100, so the IP becomes a credit candidate. A balance of -100 is
                                ' not a candidate.
                                If Math.Round(CDec(wemUser.Billing.Money), 2, MidpointRounding.AwayFromZero) <= Math.Round(CDec(MyParams.BlockMoneySize), 2, MidpointRounding.AwayFromZero) And Math.Round(CDec(wemUser.Billing.Money), 2, MidpointRounding.AwayFromZero) > Math.Round(CDec(-wemUser.Billing.MyCredit), 2, MidpointRounding.AwayFromZero) Then

                                    list3_1.Add(ip_mac.IP)
                                    list3_2.Add("|" & miusd)

                                End If

                            Else
                                ' For a user whose billing status is off, chip makes the next
                                ' block look for an existing credit entry on this IP.
                                chip = True
                                bCheckTarif = True

                            End If

                        End If

                        If chip Then
                            ' Each loop wrapped in For 0 To 0 runs exactly once. Exit For inside
                            ' it leaves only the inner For Each. Entries are matched by comparing
                            ' the numeric address with IP_INT.
                            For dkdk As Integer = 0 To 0
                                For Each gemii2 In AdrListsHandle(miusd)
                                    Dim gemii As MTRI = AddressLists.Item(CInt(gemii2))
                                    If gemii.address2 = ip_mac.IP_INT Then
                                        If gemii.MTRI_Type = Core_Base.AdrListType.CreditAdrList Then

                                            ' Storing the credit entry's router ID lets later
                                            ' actions on this IP find it.
                                            ip_mac.SetCreditUsersTariffAdrListID(gemii.ID, MyConnection.GUID)
                                            Exit For
                                        End If
                                    End If
                                Next
                            Next
                        Else

                            ' For any other user, meaning status on or no tariff, an IP that still
                            ' carries a credit ID for this connection gets a Remove.
                            Dim gemiiS1 As String = ip_mac.GetCreditUsersTariffAdrListID(MyConnection.GUID)
                            If gemiiS1.Length > 0 Then

                                Dim tmppActCr = New Core_Base.DelayedAction2(Nothing, ip_mac, Core_Base.DelayedAction2.DelayedActionID.CreditAdrListID,
                                                                   Nothing, Core_Base.DelayedAction2.ActionType.Remove, False, "")
                                AddToActionStack(tmppActCr, Back_MT_Controller.Parent)
                            End If
                        End If
                        ' A tariff-off entry has its ID recorded. A Change is queued when its
                        ' Disabled value differs from the user's StatusON: for example, a user who
                        ' is on with an enabled off-entry gets a Change.
                        For dkdk As Integer = 0 To 0
                            For Each gemii2 In AdrListsHandle(miusd)
                                Dim gemii As MTRI = AddressLists.Item(CInt(gemii2))

                                If gemii.address2 = ip_mac.IP_INT Then

                                    If gemii.MTRI_Type = Core_Base.AdrListType.TariffOffAdrList Then
                                        ip_mac.SetTarifOffUsersAdrListID(gemii.ID, MyConnection.GUID)
                                        If Not gemii.Disabled = wemUser.Billing.StatusON Then

                                            Dim tmppAct = New Core_Base.DelayedAction2(Nothing, ip_mac, Core_Base.DelayedAction2.DelayedActionID.TariffOffAdrListID,
                                                                              Nothing, Core_Base.DelayedAction2.ActionType.Change, False, "")
                                            AddToActionStack(tmppAct, Back_MT_Controller.Parent)
                                        End If
                                        Exit For
                                    End If
                                End If
                            Next
                        Next
                        ' A user with a tariff has the ID of a matching tariff-on entry recorded.
                        ' Without a tariff, an IP that still holds a tariff-on ID gets a Remove.
                        If wemUser.Billing.Tarif.Name.Length > 0 Then
                            For dkdk As Integer = 0 To 0

                                For Each gemii2 In AdrListsHandle(miusd)
                                    Dim gemii As MTRI = AddressLists.Item(CInt(gemii2))

                                    If gemii.address2 = ip_mac.IP_INT Then
                                        If gemii.MTRI_Type = Core_Base.AdrListType.TariffOnAdrList Then
                                            ip_mac.SetTarifUsersAdrListID(gemii.ID, MyConnection.GUID)
                                            Exit For
                                        End If
                                    End If
                                Next
                            Next
                        Else
                            Dim gemiiS As String = ip_mac.GetTarifUsersAdrListID(MyConnection.GUID)

                            If gemiiS.Length > 0 Then
                                Dim tmppAct = New Core_Base.DelayedAction2(Nothing, ip_mac, Core_Base.DelayedAction2.DelayedActionID.TariffOnAdrListID,
                                                                  Nothing, Core_Base.DelayedAction2.ActionType.Remove, False, "")
                                AddToActionStack(tmppAct, Back_MT_Controller.Parent)
                            End If
                        End If
                        ' Every usable IP ends up with an all-users entry. A found entry has its
                        ' ID recorded and gets a Change on a comment mismatch, and the Add below
                        ' is skipped. With no entry found, the ID is cleared and an Add is queued.
                        For mimiki As Integer = 0 To 0
                            For Each tuj As Integer In AdrListsHandle(miusd)
                                If tuj <= AddressLists.Count - 1 Then

                                    Dim MyADListItem As MTRI = AddressLists.Item(tuj)
                                    If MyADListItem.address2 = ip_mac.IP_INT Then
                                        If MyADListItem.MTRI_Type = Core_Base.AdrListType.AllUsrAdrList Then
                                            ip_mac.SetAllUsersAdrListID(MyADListItem.ID, MyConnection.GUID)
                                            Dim ChCom As Boolean = MyADListItem.Comment <> STR_CO
                                            If ChCom Then
                                                If MyADListItem.CommentEncodeProblem Then ChCom = False
                                            End If
                                            If ChCom Then
                                                ip_mac.SetAllUsersAdrListID(MyADListItem.ID, MyConnection.GUID)

                                                Dim tmppAct = New Core_Base.DelayedAction2(Nothing, ip_mac, Core_Base.DelayedAction2.DelayedActionID.AllUsrAdrListID, Nothing, Core_Base.DelayedAction2.ActionType.Change, False, "")
                                                AddToActionStack(tmppAct, Back_MT_Controller.Parent)
                                            End If

                                            GoTo allusrnext
                                        End If
                                    End If
                                End If
                            Next

                        Next

                        ip_mac.SetAllUsersAdrListID("", MyConnection.GUID)
                        Dim tmppAct1 = New Core_Base.DelayedAction2(Nothing, ip_mac, Core_Base.DelayedAction2.DelayedActionID.AllUsrAdrListID, Nothing, Core_Base.DelayedAction2.ActionType.Add, False, "")
                        AddToActionStack(tmppAct1, Back_MT_Controller.Parent)
allusrnext:

                        For mimiki As Integer = 0 To 0
                            For Each tuj As Integer In AdrListsHandle(miusd)
                                If tuj <= AddressLists.Count - 1 Then
                                    If AddressLists.Count > tuj Then

                                        Dim MyADListItem As MTRI = AddressLists.Item(tuj)
                                        If MyADListItem.address2 = ip_mac.IP_INT Then
                                            ' A white-list entry is removed at once by raw command
                                            ' when CheckIsWhiteIP no longer holds. Otherwise its
                                            ' ID is recorded and it gets a Change on a comment
                                            ' mismatch. Either way the Add below is skipped.
                                            If MyADListItem.MTRI_Type = Core_Base.AdrListType.WhiteUsrAdrList Then
                                                If CBool(Not CheckIsWhiteIP(ip_mac)) Then
                                                    ip_mac.SetWhiteUsersAdrListID("", MyConnection.GUID)

                                                    Dim EditAddresslist_temp As New System.Text.StringBuilder
                                                    EditAddresslist_temp.Append(Core_Base.ReturnWithLen("/ip/firewall/address-list/remove"))
                                                    EditAddresslist_temp.Append(Core_Base.ReturnWithLen("=numbers=" & MyADListItem.ID) & vbNullChar)
                                                    list_Temp.Add(EditAddresslist_temp)

                                                    GoTo gemiipu
                                                Else
                                                    ip_mac.SetWhiteUsersAdrListID(MyADListItem.ID, MyConnection.GUID)
                                                    Dim ChCom As Boolean = MyADListItem.Comment <> STR_CO
                                                    If ChCom Then
                                                        If MyADListItem.CommentEncodeProblem Then ChCom = False
                                                    End If
                                                    If ChCom Then
                                                        Dim tmppAct = New Core_Base.DelayedAction2(Nothing, ip_mac, Core_Base.DelayedAction2.DelayedActionID.WhiteUsrAdrListID,
                                                                             Nothing, Core_Base.DelayedAction2.ActionType.Change, False, "")
                                                        AddToActionStack(tmppAct, Back_MT_Controller.Parent)
                                                    End If
                                                    GoTo gemiipu
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                        Next
                        ' An IP that passes CheckIsWhiteIP but has no white-list entry gets its ID
                        ' cleared and an Add queued.
                        If CBool(CheckIsWhiteIP(ip_mac)) Then
                            ip_mac.SetWhiteUsersAdrListID("", MyConnection.GUID)

                            Dim tmppAct = New Core_Base.DelayedAction2(Nothing, ip_mac, Core_Base.DelayedAction2.DelayedActionID.WhiteUsrAdrListID,
                                                           Nothing, Core_Base.DelayedAction2.ActionType.Add, False, "")
                            AddToActionStack(tmppAct, Back_MT_Controller.Parent)
                        End If
gemiipu:
                        ' Emergency no-access mode counts only when all four settings hold and the
                        ' linked GUID list contains this connection's GUID or the fixed value
                        ' written here.
                        Dim TempAccident As Boolean = MyParams.UseAccidentMode And
                        MyParams.UseAccidentSpeed And
                        MyParams.AccidentSpeedType = Settings.AccidentSpeedTypeInfo.NoAccess And CBool((MyParams.AccidentLinkedGUIDs.IndexOf(MyConnection.GUID) > -1) Or (MyParams.AccidentLinkedGUIDs.IndexOf(12211221122112) > -1))

                        'Corrects
                        For mimiki As Integer = 0 To 0
                            For Each tuj As Integer In AdrListsHandle(miusd)
                                If tuj <= AddressLists.Count - 1 Then
                                    Dim MyADListItem As MTRI = AddressLists.Item(tuj)
                                    If MyADListItem.address2 = ip_mac.IP_INT Then
                                        ' An on-user entry should be enabled ("no") when the user
                                        ' is on or has friendly access and emergency no-access
                                        ' mode is not active. AccessWhenBlocked forces it enabled.
                                        If MyADListItem.MTRI_Type = Core_Base.AdrListType.OnUsrAdrList Then

                                            ip_mac.SetOnUsersAdrListID(MyADListItem.ID, MyConnection.GUID)

                                            Dim KON0 As String = If((wemUser.Billing.StatusON Or IsFriendlyAccess(wemUser)) And Not TempAccident, "no", "yes")
                                            If wemUser.Billing.Tarif.AccessWhenBlocked Then KON0 = "no"

                                            ' With ActivateInAllTiks off, a user whose non-empty
                                            ' last-activity list lacks this connection's GUID gets
                                            ' a disabled entry. This check comes last, so it
                                            ' overrides AccessWhenBlocked.
                                            If MyParams.ActivateInAllTiks = False Then
                                                Dim LastTiksSaved As New List(Of Long)
                                                LastTiksSaved.AddRange(wemUser.ActiveState.LastActivityTiksGUID)
                                                If LastTiksSaved.Count > 0 And LastTiksSaved.IndexOf(MyConnection.GUID) < 0 Then
                                                    KON0 = "yes"
                                                End If
                                            End If
                                            ' mmmD turns the "no"/"yes" decision into 0 or 1, and
                                            ' CBool compares it with Disabled. For example, a user
                                            ' who is off and has neither friendly access nor
                                            ' AccessWhenBlocked gives "yes", then 1, so an enabled
                                            ' entry gets a Change.
                                            Dim mmmD = If(KON0 = "no", 0, 1)
                                            Dim ChCom As Boolean = MyADListItem.Comment <> STR_CO
                                            If ChCom Then
                                                If MyADListItem.CommentEncodeProblem Then ChCom = False
                                            End If
                                            If ChCom Or MyADListItem.Disabled <> CBool(mmmD) Then


                                                Dim tmppAct = New Core_Base.DelayedAction2(Nothing, ip_mac, Core_Base.DelayedAction2.DelayedActionID.OnUsrAdrListID,
                                                                                      Nothing, Core_Base.DelayedAction2.ActionType.Change, False, "")
                                                AddToActionStack(tmppAct, Back_MT_Controller.Parent)
                                            End If

                                            GoTo onusrnext
                                        End If
                                    End If
                                End If
                            Next
                        Next

                        ' No on-user entry was found for this IP, so the stored ID is cleared and
                        ' an Add is queued.
                        ip_mac.SetOnUsersAdrListID("", MyConnection.GUID)
                        Dim tmppAct3 = New Core_Base.DelayedAction2(Nothing, ip_mac, Core_Base.DelayedAction2.DelayedActionID.OnUsrAdrListID, Nothing, Core_Base.DelayedAction2.ActionType.Add, False, "")
                        AddToActionStack(tmppAct3, Back_MT_Controller.Parent)
onusrnext:


                        ' Off-user entries are checked only when the connection enables them. Here
                        ' KON0 True means the entry should be disabled, which is the opposite
                        ' sense of the on-user check.
                        If MyConnection.Address_Lists_CreateFor_OFFClients = True Then
                            For mimiku As Integer = 0 To 0
                                For Each tuj As Integer In AdrListsHandle(miusd)

                                    Dim MyADListItem As MTRI = AddressLists.Item(tuj)
                                    If MyADListItem.address2 = ip_mac.IP_INT Then
                                        If MyADListItem.MTRI_Type = Core_Base.AdrListType.OffUsrAdrList Then
                                            ip_mac.SetOffUsersAdrListID(MyADListItem.ID, MyConnection.GUID)
                                            Dim KON0 As Boolean = wemUser.Billing.StatusON Or IsFriendlyAccess(wemUser)
                                            If wemUser.Billing.Tarif.AccessWhenBlocked = True Then KON0 = True
                                            If MyParams.ActivateInAllTiks = False Then
                                                Dim LastTiksSaved As New List(Of Long)
                                                LastTiksSaved.AddRange(wemUser.ActiveState.LastActivityTiksGUID)
                                                If LastTiksSaved.Count > 0 And LastTiksSaved.IndexOf(MyConnection.GUID) < 0 Then
                                                    KON0 = True
                                                End If
                                            End If
                                            Dim mmmD = If(KON0 = True, "yes", "no")
                                            Dim ChCom As Boolean = MyADListItem.Comment <> STR_CO
                                            If ChCom Then
                                                If MyADListItem.CommentEncodeProblem Then ChCom = False
                                            End If
                                            ' A Change is queued when Disabled differs from KON0
                                            ' or the comment differs. For example, a user who is
                                            ' on gives KON0 True, so an enabled off-entry is
                                            ' disabled.
                                            If MyADListItem.Disabled <> CBool(KON0) Or ChCom Then
                                                ip_mac.SetOffUsersAdrListID(MyADListItem.ID, MyConnection.GUID)

                                                Dim tmppAct = New Core_Base.DelayedAction2(Nothing, ip_mac, Core_Base.DelayedAction2.DelayedActionID.OffUsrAdrListID,
                                                                            Nothing, Core_Base.DelayedAction2.ActionType.Change, False, "")
                                                AddToActionStack(tmppAct, Back_MT_Controller.Parent)
                                            End If

                                            GoTo offusrnext
                                        End If
                                    End If
                                Next
                            Next

                            Dim kds0 = Not wemUser.Billing.StatusON
                            If MyParams.ActivateInAllTiks = False Then
                                Dim LastTiksSaved As New List(Of Long)
                                LastTiksSaved.AddRange(wemUser.ActiveState.LastActivityTiksGUID)
                                If LastTiksSaved.Count > 0 And LastTiksSaved.IndexOf(MyConnection.GUID) < 0 Then
                                    kds0 = True
                                End If
                            End If


                            If wemUser.Billing.Tarif.AccessWhenBlocked = True Then kds0 = False
                            If Not NO_SYSTEM_ADRDRESS_LISTS Then

                                ' A missing off-user entry is added unless the IP equals WEB_CapIP
                                ' numerically. The add happens only while system address lists are
                                ' enabled.
                                If Not CHIP_Web2011 = ip_mac.IP_INT Then
                                    ip_mac.SetOffUsersAdrListID("", MyConnection.GUID)

                                    Dim tmppAct4 = New Core_Base.DelayedAction2(Nothing, ip_mac, Core_Base.DelayedAction2.DelayedActionID.OffUsrAdrListID, Nothing, Core_Base.DelayedAction2.ActionType.Add, False, "")
                                    AddToActionStack(tmppAct4, Back_MT_Controller.Parent)
                                End If
                            End If
offusrnext:
                        End If
                        ' Single IPs contribute their network key and network text. The key is
                        ' marked in use in list4, and an all-drop add is queued only if list5 does
                        ' not already hold it.
                        If Not NO_SYSTEM_ADRDRESS_LISTS Then
                            If ip_mac.IsCorrectIP Then

                                If Not ip_mac.IsRangeIP Then
                                    If ip_mac.IP_HALF_LONG > 0 Then
                                        If list4.IndexOf(ip_mac.IP_HALF_LONG) < 0 Then list4.Add(ip_mac.IP_HALF_LONG)
                                        If list5.IndexOf(ip_mac.IP_HALF_LONG) < 0 Then
                                            list5.Add(ip_mac.IP_HALF_LONG)
                                            Dim EditAddresslist_temp As New System.Text.StringBuilder
                                            EditAddresslist_temp.Append(Core_Base.ReturnWithLen("/ip/firewall/address-list/add"))
                                            EditAddresslist_temp.Append(Core_Base.ReturnWithLen("=list=MikroBill_All_Drop"))
                                            EditAddresslist_temp.Append(Core_Base.ReturnWithLen("=comment=" & "All Drop in " & ip_mac.IP_HALF)) '< NOT MD5, It's BUG
                                            EditAddresslist_temp.Append(Core_Base.ReturnWithLen("=address=" & ip_mac.IP_HALF) & vbNullChar)
                                            list_Temp.Add(EditAddresslist_temp)
                                        End If
                                    End If
                                Else
                                    ''############################
                                    For ssww As Integer = ip_mac.AdditionalIPs2.Count - 1 To 0 Step -1
                                        Dim twedf = ip_mac.AdditionalIPs2.Item(ssww)
                                        Dim gg = Mid(twedf, 1, InStrRev(twedf, ".")) & "0"
                                        If gg.Length > 5 Then

                                            Dim vw As Long = ConvertIPtoINT2(gg)
                                            If list4.IndexOf(vw) < 0 Then list4.Add(vw)
                                            If list5.IndexOf(vw) < 0 Then
                                                list5.Add(vw)

                                                gg &= "/24"
                                                Dim EditAddresslist_temp As New System.Text.StringBuilder
                                                EditAddresslist_temp.Append(Core_Base.ReturnWithLen("/ip/firewall/address-list/add"))
                                                EditAddresslist_temp.Append(Core_Base.ReturnWithLen("=list=MikroBill_All_Drop"))
                                                EditAddresslist_temp.Append(Core_Base.ReturnWithLen("=comment=" & "All Drop in " & gg))
                                                EditAddresslist_temp.Append(Core_Base.ReturnWithLen("=address=" & gg) & vbNullChar)
                                                list_Temp.Add(EditAddresslist_temp)
                                            End If
                                        End If
                                    Next
                                End If

                            End If
                        End If
                    Next

                    'Good Work

                Catch ex As Exception
                    ' An error is logged as "#21" and ends the handling of the current user; the
                    ' loop continues with the next user.
                    ErrorToLog(ex, "#21", False, False, False)
                End Try
rimlast:
                If BreakSyncOneTime Then
                    BreakSyncOneTime = False
                    ProcessDelayed(list_Temp)
                    Exit Sub
                End If

            Next

            ' DropLans is replaced with the networks that have an all-drop entry on the router or
            ' queued in this run.
            MyConnection.DropLans.Clear()
            MyConnection.DropLans.AddRange(list5)

            ' First tariff-on pass: each tariff-on entry is checked against its user and tariff
            ' and gets a Change if needed. Its address is then struck from the list0/list1 pending
            ' list.
            If MyConnection.Address_Lists_CreateFor_Tarifs Then
                Dim noonNeed_add As Boolean = True
                Dim Lists_Ranks = New Boolean(999, tmp_UsersArray.Count - 1) {}

                For Each Dam As MTRI In AddressLists
                    Try
                        If Dam.MTRI_Type = Core_Base.AdrListType.TariffOnAdrList Then
                            Dim user_tmp As User = Nothing

                            Dim mkj As Settings.IP_MAC_Info = Nothing
                            ' Element 1 of the parse must be above -1; otherwise the entry's ID
                            ' goes to list_AD_delLans and nothing else is done with it.
                            Dim tempChekInt = GetStartIndex(Dam.Comment)(1)
                            Dim mmm As Integer = GetStartIndex(Dam.Comment)(0)
                            If tempChekInt > -1 Then
                                If Dam.address2 <> Nothing Then
                                    user_tmp = FindIndexCore.FindUserFromIP3(Dam.address2, mmm, False, -1, mkj, UsersOnThisTik, -1)
                                Else
                                    user_tmp = FindIndexCore.FindUserFromIP3withRanger(Dam.address, mmm, False, -1, mkj, UsersOnThisTik, -1)
                                End If
                            Else
                                list_AD_delLans.Add(Dam.ID)
                                Continue For
                            End If
                            Dim chTarifNAme = ""

                            ' Skips the 16-character prefix that is written in front of a tariff
                            ' list name when str_tarf is built, leaving the tariff part of the
                            ' list name.
                            chTarifNAme = Mid(Dam.list, 17)

                            Dim ChInd_TarifName = FindIndexCore.FindTarifIndex(chTarifNAme, False, Nothing)
                            ' All three lookups must succeed: user, tariff and IP entry. The ID is
                            ' recorded, and a Change is queued when the list name, the comment or
                            ' the disabled state differs.
                            If Not IsNothing(user_tmp) And Not IsNothing(ChInd_TarifName) And Not IsNothing(mkj) Then
                                Try
                                    'Access
                                    mkj.SetTarifUsersAdrListID(Dam.ID, MyConnection.GUID)
                                Catch ex As Exception
                                    ErrorToLog(ex, "#20", True, False, False)
                                End Try
                                Dim myCOmML As String = ""


                                myCOmML = GetComment(user_tmp, False)
                                '_Create
                                If user_tmp.Billing.Tarif.Name.Length > 0 Then

                                    Dim str_tarf As String = If(user_tmp.Billing.Tarif.Name.Length > 0, "MikroBILL_Tarif_" & user_tmp.Billing.Tarif.NameToMangle, "")

                                    ' The entry should be disabled when the user is off or IsTurbo
                                    ' holds. For example, a user who is on with no turbo gives
                                    ' False, so a disabled entry gets a Change.
                                    Dim ssTRu As Boolean = Not user_tmp.Billing.StatusON Or IsTurbo(user_tmp, 0)
                                    Dim ChCom As Boolean = Dam.Comment <> myCOmML
                                    If ChCom Then
                                        If Dam.CommentEncodeProblem Then ChCom = False
                                    End If


                                    If Not Dam.list = str_tarf Or ChCom Or ssTRu <> Dam.Disabled Then
                                        Try
                                            Dim tmppAct = New Core_Base.DelayedAction2(Nothing, mkj, Core_Base.DelayedAction2.DelayedActionID.TariffOnAdrListID, Nothing, Core_Base.DelayedAction2.ActionType.Change, False, "")
                                            AddToActionStack(tmppAct, Back_MT_Controller.Parent)

                                        Catch ex As Exception
                                            ErrorToLog(ex, "#19", True, False, False)
                                        End Try
                                    End If
                                End If
                            Else
                                ' A user whose tariff lookup fails still has a comment mismatch
                                ' corrected. Continue For then skips the strike below, so the
                                ' address stays pending in list0.
                                If IsNothing(ChInd_TarifName) And Not IsNothing(user_tmp) Then
                                    Dim myCOmML As String = ""
                                    myCOmML = GetComment(user_tmp, False)
                                    Dim ChCom As Boolean = Dam.Comment <> myCOmML
                                    If ChCom Then
                                        If Dam.CommentEncodeProblem Then ChCom = False
                                    End If
                                    If ChCom Then
                                        Try


                                            mkj.SetTarifUsersAdrListID(Dam.ID, MyConnection.GUID)
                                            Dim tmppAct = New Core_Base.DelayedAction2(Nothing, mkj, Core_Base.DelayedAction2.DelayedActionID.TariffOnAdrListID, Nothing, Core_Base.DelayedAction2.ActionType.Change, False, "")
                                            AddToActionStack(tmppAct, Back_MT_Controller.Parent)
                                            Continue For
                                        Catch ex As Exception
                                            ErrorToLog(ex, "#18", True, False, False)
                                        End Try
                                    End If
                                End If
                                Try
                                    ' Otherwise the IP's tariff-on ID is cleared, so no stale ID
                                    ' stays on it.
                                    If Not IsNothing(mkj) Then mkj.SetTarifUsersAdrListID("", MyConnection.GUID)
                                Catch ex As Exception
                                    ErrorToLog(ex, "#17", True, False, False)
                                End Try
                            End If
                            Try
                                ' Striking the address and the comment at its position from
                                ' list0/list1 marks them as present. Only the first equal address
                                ' is taken out.
                                StrikePending(list0, list1, Dam.address)
                            Catch ex As Exception
                                ErrorToLog(ex, "#16", True, False, False)
                            End Try
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex, "#15", True, False, False)
                    End Try
                    If BreakSyncOneTime Then
                        BreakSyncOneTime = False
                        ProcessDelayed(list_Temp)
                        Exit Sub
                    End If

                Next

            End If

            ' Tariff-off pass: the same checks against the tariff-off lists, striking addresses
            ' from list2/list3.
            If MyConnection.Address_Lists_CreateFor_Tarifs_OFF Then
                For Each Dam As MTRI In AddressLists
                    Try
                        If Dam.MTRI_Type = Core_Base.AdrListType.TariffOffAdrList Then
                            Dim user_tmp As User = Nothing
                            Dim mkj As Settings.IP_MAC_Info = Nothing

                            Dim mLAk = Dam.address2
                            ' A lookup failure is swallowed and leaves the user Nothing, so the
                            ' entry is handled as unmatched and the IP's ID is cleared.
                            Try
                                Dim tempChekInt = GetStartIndex(Dam.Comment)(1)
                                Dim mmm As Integer = GetStartIndex(Dam.Comment)(0)
                                If tempChekInt > -1 Then
                                    If Dam.address2 <> Nothing Then

                                        user_tmp = FindIndexCore.FindUserFromIP3(mLAk, mmm, False, -1, mkj, UsersOnThisTik, -1)
                                    Else
                                        user_tmp = FindIndexCore.FindUserFromIP3withRanger(Dam.address, mmm, False, -1, mkj, UsersOnThisTik, -1)
                                    End If
                                Else
                                    list_AD_delLans.Add(Dam.ID)
                                    Continue For
                                End If
                            Catch

                            End Try
                            Dim chTarifNAme = ""
                            ' Skips the 20-character prefix written in front of a tariff-off list
                            ' name, leaving the tariff part.
                            chTarifNAme = Mid(Dam.list, 21)
                            Dim ChInd_TarifName = FindIndexCore.FindTarifIndex(chTarifNAme, False, Nothing)
                            If Not IsNothing(user_tmp) And Not IsNothing(ChInd_TarifName) And Not IsNothing(mkj) Then
                                'UpdateTarifOff
                                mkj.SetTarifOffUsersAdrListID(Dam.ID, MyConnection.GUID)

                                Dim myCOmML As String = ""
                                Dim cR = False

                                myCOmML = GetComment(user_tmp, False)
                                If user_tmp.Billing.Tarif.Name.Length > 0 Then


                                    Dim str_tarf As String = If(user_tmp.Billing.Tarif.Name.Length > 0, "MikroBILL_Tarif_OFF_" & user_tmp.Billing.Tarif.NameToMangle, "")
                                    Dim qq = If(user_tmp.Billing.StatusON, "yes", "no")
                                    ' The desired Disabled value follows StatusON, is forced True
                                    ' by AccessWhenBlocked, and is forced False when the user was
                                    ' last active only on other routers. qq moves in parallel, but
                                    ' only dif_kkrk is compared.
                                    Dim dif_kkrk = user_tmp.Billing.StatusON
                                    If user_tmp.Billing.Tarif.AccessWhenBlocked Then qq = "yes" : dif_kkrk = True
                                    If MyParams.ActivateInAllTiks = False Then
                                        Dim LastTiksSaved As New List(Of Long)
                                        LastTiksSaved.AddRange(user_tmp.ActiveState.LastActivityTiksGUID)
                                        If LastTiksSaved.Count > 0 And LastTiksSaved.IndexOf(MyConnection.GUID) < 0 Then qq = "no" : dif_kkrk = False
                                    End If
                                    If Not Dam.list = str_tarf Or Dam.Disabled <> dif_kkrk Then
                                        cR = True
                                        Dim tmppAct = New Core_Base.DelayedAction2(Nothing, mkj, Core_Base.DelayedAction2.DelayedActionID.TariffOffAdrListID, Nothing, Core_Base.DelayedAction2.ActionType.Change, False, "")
                                        AddToActionStack(tmppAct, Back_MT_Controller.Parent)

                                    End If
                                End If
                                ' The comment is checked only if no Change was queued yet, so at
                                ' most one Change per entry comes from this pass.
                                If Not cR Then
                                    Dim CHhh As Boolean = Not Dam.Comment = myCOmML
                                    If CHhh Then
                                        If Dam.CommentEncodeProblem Then CHhh = False
                                    End If
                                    If CHhh Then

                                        Dim tmppAct = New Core_Base.DelayedAction2(Nothing, mkj, Core_Base.DelayedAction2.DelayedActionID.TariffOffAdrListID, Nothing, Core_Base.DelayedAction2.ActionType.Change, False, "")
                                        AddToActionStack(tmppAct, Back_MT_Controller.Parent)

                                    End If
                                End If
                            Else
                                If Not IsNothing(mkj) Then mkj.SetTarifOffUsersAdrListID("", MyConnection.GUID)
                            End If

                            StrikePending(list2, list3, Dam.address)
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex, "#14", False, False, False)
                    End Try
                    If BreakSyncOneTime Then
                        BreakSyncOneTime = False
                        ProcessDelayed(list_Temp)
                        Exit Sub
                    End If

                Next
            End If
            ' Credit pass: entries of users who are off or whose balance is above zero are
            ' deleted. Kept entries are checked against the tariff-based list name and a rebuilt
            ' comment.
            If MyConnection.Address_Lists_CreateFor_Tarifs_Credit Then
                For Each Dam As MTRI In AddressLists
                    Try
                        If Dam.MTRI_Type = Core_Base.AdrListType.CreditAdrList Then
                            Dim user_tmp As User = Nothing
                            Dim mkj As Settings.IP_MAC_Info = Nothing
                            Dim mme3 As Integer = Dam.address2
                            Try
                                Dim tempChekInt = GetStartIndex(Dam.Comment)(1)
                                Dim mmm As Integer = GetStartIndex(Dam.Comment)(0)
                                If tempChekInt > -1 Then
                                    If Dam.address2 <> Nothing Then

                                        user_tmp = FindIndexCore.FindUserFromIP3(mme3, mmm, False, -1, mkj, UsersOnThisTik, -1)
                                    Else
                                        user_tmp = FindIndexCore.FindUserFromIP3withRanger(Dam.address, mmm, False, -1, mkj, UsersOnThisTik, -1)
                                    End If
                                Else
                                    list_AD_delLans.Add(Dam.ID)
                                End If
                            Catch

                            End Try

                            ' The tariff name is the text between the first "__" and the last
                            ' backslash. Example: "ab__Basic\c1|7" has "__" at 3 and "\" at 10, so
                            ' Mid from 5 for 5 characters gives "Basic". Without "__" the name
                            ' runs from the start. If the last backslash lies less than three
                            ' positions after the start of "__", the name stays empty.
                            Dim ZZZ As Integer = InStr(Dam.Comment, "__") '/bzzz_Tarif_Name/?IP1  
                            If ZZZ = 0 Then ZZZ = -1
                            Dim ZZ As Integer = InStrRev(Dam.Comment, "\") '/bzzz_Tarif_Name/?IP1  ~~  ?IP1
                            Dim chTarifNAme = ""
                            If ZZ - ZZZ - 2 > 0 Then
                                chTarifNAme = Mid(Dam.Comment, ZZZ + 2, ZZ - ZZZ - 2)
                            End If
                            ' FindTarifIndex returns Nothing for an empty or unknown name, which
                            ' sends the entry to the delete path.
                            Dim ChInd_TarifName = FindIndexCore.FindTarifIndex(chTarifNAme, False, Nothing)
                            If Not IsNothing(user_tmp) And Not IsNothing(ChInd_TarifName) And Not IsNothing(mkj) Then
                                '_Create
                                Dim iUser = user_tmp.Ind

                                ' A negative user index deletes the entry, as do a user who is off
                                ' and a positive balance.
                                If iUser < 0 Then GoTo tarcredomwe

                                mkj.SetCreditUsersTariffAdrListID(Dam.ID, MyConnection.GUID)

                                Dim myCOmML As String = ""

                                myCOmML = GetComment(user_tmp, False)
                                Dim ChCredoc As Boolean = False
                                If user_tmp.Billing.Tarif.Name.Length > 0 Then

                                    ' For example, a user who is on with a balance of 0.5 has the
                                    ' entry deleted; a balance of 0 or less keeps it.
                                    If Not user_tmp.Billing.StatusON Or user_tmp.Billing.Money > (0) Then
                                        GoTo tarcredomwe
                                    End If
                                    Dim str_tarf As String = If(user_tmp.Billing.Tarif.Name.Length > 0, "MikroBILL_Tarif_Credit_" & user_tmp.Billing.Tarif.NameToMangle, "")

                                    If Not Dam.list = str_tarf Then


                                        ChCredoc = True
                                        Dim tmppAct = New Core_Base.DelayedAction2(Nothing, mkj, Core_Base.DelayedAction2.DelayedActionID.CreditAdrListID,
                                                                                      Nothing, Core_Base.DelayedAction2.ActionType.Change, False, "")
                                        AddToActionStack(tmppAct, Back_MT_Controller.Parent)

                                    End If
                                End If

                                ' The credit comment is rebuilt as tariff name, backslash, client,
                                ' "|", index, replacing the GetComment result. For example, tariff
                                ' "Basic", client "c1" and index 7 give "Basic\c1|7"; without a
                                ' tariff name this gives "c1|7".
                                myCOmML = If(user_tmp.Billing.Tarif.Name.Length > 0, user_tmp.Billing.Tarif.Name & "\" & user_tmp.Autorize.Client & "|" & iUser,
                                             user_tmp.Autorize.Client & "|" & iUser)


                                ' The comment is compared only if no list-name Change was queued.
                                If Not ChCredoc Then
                                    Dim CHhh As Boolean = Not Dam.Comment = myCOmML
                                    If CHhh Then
                                        If Dam.CommentEncodeProblem Then CHhh = False
                                    End If
                                    If CHhh Then
                                        Dim tmppAct = New Core_Base.DelayedAction2(Nothing, mkj, Core_Base.DelayedAction2.DelayedActionID.CreditAdrListID,
                                                                             Nothing, Core_Base.DelayedAction2.ActionType.Change, False, "")
                                        AddToActionStack(tmppAct, Back_MT_Controller.Parent)
                                    End If
                                End If
                            Else

' Reached when a lookup fails or the jumps above apply: the IP's credit ID is cleared and the
' entry's ID is queued for removal.
tarcredomwe:
                                '_Delete
                                If Not IsNothing(mkj) Then mkj.SetCreditUsersTariffAdrListID("", MyConnection.GUID)
                                list_AD_delLans.Add(Dam.ID)
                            End If
                            ' Credit entries strike their address and the comment at its
                            ' position from list3_1/list3_2, the credit candidates.
                            StrikePending(list3_1, list3_2, Dam.address)
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex, "#13", False, False, False)
                    End Try
                    If BreakSyncOneTime Then
                        BreakSyncOneTime = False
                        ProcessDelayed(list_Temp)
                        Exit Sub
                    End If

                Next
            End If


nextusdd:
            ' s restarts at 0 and advances with gfr, indexing list1 in step with list0.
            s = 0
            ' A second tariff-on pass repeats the checks with an index guard and a length guard on
            ' the list name, then strikes from list0/list1 again.
            If MyConnection.Address_Lists_CreateFor_Tarifs Then

                For Each Dam As MTRI In AddressLists
                    Try
                        If Dam.MTRI_Type = Core_Base.AdrListType.TariffOnAdrList Then
                            Dim user_tmp As User = Nothing
                            Dim mkj As Settings.IP_MAC_Info = Nothing
                            Dim mLA As Integer = Dam.address2
                            Try
                                Dim tempChekInt = GetStartIndex(Dam.Comment)(1)
                                Dim mmm As Integer = GetStartIndex(Dam.Comment)(0)
                                If tempChekInt > -1 Then
                                    If Dam.address2 <> Nothing Then
                                        user_tmp = FindIndexCore.FindUserFromIP3(mLA, mmm, False, -1, mkj, UsersOnThisTik, -1)
                                    Else
                                        user_tmp = FindIndexCore.FindUserFromIP3withRanger(Dam.address, mmm, False, -1, mkj, UsersOnThisTik, -1)
                                    End If
                                Else
                                    list_AD_delLans.Add(Dam.ID)
                                    Continue For
                                End If
                            Catch ex As Exception
                                ErrorToLog(ex, "#12", True, False, False)
                            End Try

                            Dim chTarifNAme = ""
                            ' A list name of 16 characters or fewer leaves the tariff name empty,
                            ' and FindTarifIndex then finds no tariff.
                            If Dam.list.Length > 16 Then chTarifNAme = Mid(Dam.list, 17)
                            Dim ChInd_TarifName = FindIndexCore.FindTarifIndex(chTarifNAme, False, Nothing)
                            If Not IsNothing(user_tmp) And Not IsNothing(ChInd_TarifName) And Not IsNothing(mkj) Then
                                Dim iUser = user_tmp.Ind

                                ' A negative user index skips the update, but the address is still
                                ' struck below.
                                If iUser < 0 Then GoTo tar0online
                                Try
                                    mkj.SetTarifUsersAdrListID(Dam.ID, MyConnection.GUID)
                                Catch ex As Exception
                                    ErrorToLog(ex, "#11", True, False, False)
                                End Try
                                Dim myCOmML As String = ""
                                Dim ChUpdAp As Boolean = False

                                myCOmML = GetComment(user_tmp, False)
                                If user_tmp.Billing.Tarif.Name.Length > 0 Then

                                    Dim str_tarf As String = If(user_tmp.Billing.Tarif.Name.Length > 0, "MikroBILL_Tarif_" & user_tmp.Billing.Tarif.NameToMangle, "")
                                    Dim cong0 As Boolean = Not user_tmp.Billing.StatusON Or IsTurbo(user_tmp, 0)
                                    If Not Dam.list = str_tarf Or cong0 <> Dam.Disabled Then
                                        Try
                                            ChUpdAp = True

                                            Dim tmppAct = New Core_Base.DelayedAction2(Nothing, mkj, Core_Base.DelayedAction2.DelayedActionID.TariffOnAdrListID,
                                                                          Nothing, Core_Base.DelayedAction2.ActionType.Change, False, "")
                                            AddToActionStack(tmppAct, Back_MT_Controller.Parent)

                                        Catch ex As Exception
                                            ErrorToLog(ex, "#10", True, False, False)
                                        End Try
                                    End If

                                End If
                                If Not ChUpdAp Then

                                    Dim CHhh As Boolean = Dam.Comment <> myCOmML
                                    If CHhh Then
                                        If Dam.CommentEncodeProblem Then CHhh = False
                                    End If
                                    If CHhh Then
                                        Try

                                            Dim tmppAct = New Core_Base.DelayedAction2(Nothing, mkj, Core_Base.DelayedAction2.DelayedActionID.TariffOnAdrListID,
                                                                            Nothing, Core_Base.DelayedAction2.ActionType.Change, False, "")
                                            AddToActionStack(tmppAct, Back_MT_Controller.Parent)
                                        Catch ex As Exception
                                            ErrorToLog(ex, "#9", True, False, False)
                                        End Try
                                    End If
                                End If
                            Else

                                Try
                                    If Not IsNothing(mkj) Then mkj.SetTarifUsersAdrListID("", MyConnection.GUID)
                                Catch ex As Exception
                                    ErrorToLog(ex, "#8", True, False, False)
                                End Try

tar0online:
                            End If

                            Try
                                StrikePending(list0, list1, Dam.address)
                            Catch ex As Exception
                                ErrorToLog(ex, "#7", True, False, False)
                            End Try
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex, "#6", False, False, False)
                    End Try
                    If BreakSyncOneTime Then
                        BreakSyncOneTime = False
                        ProcessDelayed(list_Temp)
                        Exit Sub
                    End If

                Next

                '############################

gowebadr:
                ' Addresses still pending in list0 have no tariff-on entry. Each one whose user
                ' has a tariff and whose IP entry is found gets its ID cleared and an Add queued.
                For gfr As Integer = 0 To list0.Count - 1

                    Try
                        Dim mkj As Settings.IP_MAC_Info = Nothing
                        Dim wemUser As User = Nothing
                        Dim mip2 As Integer = ConvertIPtoINT(list0.Item(gfr))
                        Try
                            If s < list1.Count Then
                                Dim tempChekInt = GetStartIndex(list1.Item(s))(1)
                                Dim mmm As Integer = GetStartIndex(list1.Item(s))(0)
                                If tempChekInt > -1 Then
                                    If mip2 <> 0 Then
                                        wemUser = FindIndexCore.FindUserFromIP3(mip2, mmm, False, -1, mkj, UsersOnThisTik, -1)
                                    Else
                                        wemUser = FindIndexCore.FindUserFromIP3withRanger(list0.Item(gfr), mmm, False, -1, mkj, UsersOnThisTik, -1)
                                    End If
                                End If
                            End If
                        Catch

                        End Try
                        If Not IsNothing(wemUser) Then
                            If wemUser.Billing.Tarif.Name.Length > 0 Then
                                If list0.Item(gfr).Length > 6 Then
                                    If Not IsNothing(mkj) Then
                                        mkj.SetTarifUsersAdrListID("", MyConnection.GUID)

                                        Dim tmppAct = New Core_Base.DelayedAction2(Nothing, mkj, Core_Base.DelayedAction2.DelayedActionID.TariffOnAdrListID,
                                                                     Nothing, Core_Base.DelayedAction2.ActionType.Add, False, "")
                                        AddToActionStack(tmppAct, Back_MT_Controller.Parent)
                                    End If

                                End If
                            End If
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex, "#5", True, False, False)

                    End Try
                    If BreakSyncOneTime Then
                        BreakSyncOneTime = False
                        ProcessDelayed(list_Temp)
                        Exit Sub
                    End If

                    s += 1
                Next
            End If

            s = 0
            If MyConnection.Address_Lists_CreateFor_Tarifs_OFF Then
                ' Addresses still pending in list2 get a tariff-off Add the same way. Here the
                ' comment list is indexed by gfr directly.
                For gfr As Integer = 0 To list2.Count - 1

                    Try
                        Dim wemUser As User = Nothing
                        Dim mkj As Settings.IP_MAC_Info = Nothing
                        Dim mip2 As Integer = ConvertIPtoINT(list2.Item(gfr))
                        If Not gfr > list3.Count - 1 Then

                            Try
                                Dim tempChekInt = GetStartIndex(list3.Item(gfr))(1)
                                Dim mmm As Integer = GetStartIndex(list3.Item(gfr))(0)
                                If tempChekInt > -1 Then
                                    If mip2 <> 0 Then
                                        wemUser = FindIndexCore.FindUserFromIP3(mip2, mmm, False, -1, mkj, UsersOnThisTik, -1)
                                    Else
                                        wemUser = FindIndexCore.FindUserFromIP3withRanger(list2.Item(gfr), mmm, False, -1, mkj, UsersOnThisTik, -1)
                                    End If
                                End If
                            Catch

                            End Try
                            If Not IsNothing(wemUser) Then
                                If wemUser.Billing.Tarif.Name.Length > 0 Then
                                    If wemUser.Billing.Tarif.Name.Length > 0 Then
                                        If list2.Item(gfr).Length > 6 Then
                                            If Not IsNothing(mkj) Then
                                                mkj.SetTarifOffUsersAdrListID("", MyConnection.GUID)

                                                Dim tmppAct = New Core_Base.DelayedAction2(Nothing, mkj, Core_Base.DelayedAction2.DelayedActionID.TariffOffAdrListID,
                                                                              Nothing, Core_Base.DelayedAction2.ActionType.Add, False, "")
                                                AddToActionStack(tmppAct, Back_MT_Controller.Parent)
                                            End If

                                        End If
                                    End If
                                End If
                            End If

                        End If
                    Catch ex As Exception
                        ErrorToLog(ex, "#4", False, False, False)

                    End Try
                    If BreakSyncOneTime Then
                        BreakSyncOneTime = False
                        ProcessDelayed(list_Temp)
                        Exit Sub
                    End If

                    s += 1
                Next

            End If

            If MyConnection.Address_Lists_CreateFor_Tarifs_Credit Then
                s = 0
                ' Credit candidates get their entry checked or added. An IP whose entry text
                ' already appears among the credit entries has it recorded and changed if needed;
                ' otherwise its IP entry is found on the user and an Add is queued.
                For gfr As Integer = 0 To list3_1.Count - 1

                    Try
                        Dim wemUser As User = Nothing
                        Dim mkj As Settings.IP_MAC_Info = Nothing
                        Dim mip2 As Integer = ConvertIPtoINT(list3_1.Item(gfr))
                        If mip2 <> 0 Then
                            ' Without a matching comment for this position, the loop jumps
                            ' straight to the break check, yet s is still advanced.
                            If list3_2.Count <= s Then GoTo tarcreditnwow
                            Try
                                If s < list3_2.Count Then
                                    Dim mmm As Integer = GetStartIndex(list3_2.Item(s))(0)
                                    wemUser = FindIndexCore.FindUserFromIP3(mip2, mmm, False, -1, mkj, UsersOnThisTik, -1)
                                End If
                            Catch

                            End Try
                        Else

                            Try
                                ' A candidate whose address converts to 0 is looked up through
                                ' FindUserFromIP_old, which uses the connection and takes the
                                ' start index from list3_2.
                                wemUser = FindIndexCore.FindUserFromIP_old(list3_1.Item(gfr), GetStartIndex(list3_2.Item(gfr))(0), MyConnection, mkj, -1, True)
                            Catch

                            End Try
                        End If

                        Dim myCOM As String = ""
                        If Not IsNothing(wemUser) Then
                            If wemUser.Billing.Tarif.Name.Length > 0 Then
                                If wemUser.Billing.Tarif.Name.Length > 0 Then
                                    If list3_1.Item(gfr).Length > 6 Then

                                        Dim iUser = wemUser.Ind
                                        If iUser < 0 Then GoTo tarcreditnwow
                                        For Each dtm As MTRI In AddressLists
                                            If dtm.MTRI_Type = Core_Base.AdrListType.CreditAdrList Then
                                                If dtm.address = list3_1.Item(gfr) Then
                                                    If Not IsNothing(mkj) Then
                                                        mkj.SetCreditUsersTariffAdrListID(dtm.ID, MyConnection.GUID)
                                                    End If
                                                    myCOM = GetComment(wemUser, False)
                                                    Dim ChCommm As Boolean = Not dtm.Comment = myCOM
                                                    If ChCommm Then
                                                        If dtm.CommentEncodeProblem Then ChCommm = False
                                                    End If


                                                    Dim str_tarf As String = If(wemUser.Billing.Tarif.Name.Length > 0, "MikroBILL_Tarif_Credit_" & wemUser.Billing.Tarif.NameToMangle, "")
                                                    If Not dtm.list = str_tarf Or ChCommm Then

                                                        Dim tmppAct = New Core_Base.DelayedAction2(Nothing, mkj, Core_Base.DelayedAction2.DelayedActionID.CreditAdrListID,
                                                                                      Nothing, Core_Base.DelayedAction2.ActionType.Change, False, "")
                                                        AddToActionStack(tmppAct, Back_MT_Controller.Parent)
                                                    End If

                                                    GoTo tarcreditnwow
                                                End If
                                            End If
                                        Next

                                        ' No credit entry was found, so the IP entry is located on
                                        ' the user by its numeric address. Its ID is cleared and
                                        ' an Add is queued.
                                        Dim wemUser1 As Settings.IP_MAC_Info = FindIndexCore.FindIPIndex(wemUser, ConvertIPtoINT(list3_1.Item(gfr)), False, "", -1, Nothing, False)
                                        If Not IsNothing(wemUser1) Then
                                            wemUser1.SetCreditUsersTariffAdrListID("", MyConnection.GUID)

                                            Dim tmppAct = New Core_Base.DelayedAction2(Nothing, wemUser1, Core_Base.DelayedAction2.DelayedActionID.CreditAdrListID,
                                                                              Nothing, Core_Base.DelayedAction2.ActionType.Add, False, "")
                                            AddToActionStack(tmppAct, Back_MT_Controller.Parent)


                                        End If

                                    End If
                                End If
                            End If

                        End If
                    Catch ex As Exception
                        ErrorToLog(ex, "#3", False, False, False)

                    End Try
tarcreditnwow:
                    If BreakSyncOneTime Then
                        BreakSyncOneTime = False
                        ProcessDelayed(list_Temp)
                        Exit Sub
                    End If

                    s += 1
                Next
            End If
            '################
            '############################

            '? 13.09.2013
            For Each pli As String In list_AD_delLans
                ' Each ID collected for deletion becomes a remove sentence. An ID listed twice
                ' produces two sentences.
                Try
                    Dim EditAddresslist_temp As New System.Text.StringBuilder
                    EditAddresslist_temp.Append(Core_Base.ReturnWithLen("/ip/firewall/address-list/remove"))
                    EditAddresslist_temp.Append(Core_Base.ReturnWithLen("=numbers=" & pli) & vbNullChar)
                    list_Temp.Add(EditAddresslist_temp)
                Catch ex As Exception
                    ErrorToLog(ex, "#2", False, False, False)

                End Try
                If BreakSyncOneTime Then
                    BreakSyncOneTime = False
                    ProcessDelayed(list_Temp)
                    Exit Sub
                End If
            Next

            ' Final sweep: every all-drop entry whose network key was not marked in use this run
            ' is removed, except entries whose comment starts with "Server".
            For gfr As Integer = AddressLists.Count - 1 To 0 Step -1
                Try
                    Dim ADRList As MTRI = AddressLists.Item(gfr)
                    'AddToAddrList

                    If ADRList.MTRI_Type = Core_Base.AdrListType.AllDrop Then
                        Dim fgh = ConvertIPtoINT2(ADRList.address.Split("/"c)(0))
                        If Not list4.IndexOf(fgh) > -1 Then
                            If Not ADRList.Comment.StartsWith("Server") Then
                                Dim EditAddresslist_temp As New System.Text.StringBuilder
                                EditAddresslist_temp.Append(Core_Base.ReturnWithLen("/ip/firewall/address-list/remove"))
                                EditAddresslist_temp.Append(Core_Base.ReturnWithLen("=numbers=" & ADRList.ID) & vbNullChar)
                                list_Temp.Add(EditAddresslist_temp)
                            End If

                        End If
                    End If

                Catch ex As Exception
                    ErrorToLog(ex, "#1", False, False, False)

                End Try
                If BreakSyncOneTime Then
                    BreakSyncOneTime = False
                    ProcessDelayed(list_Temp)
                    Exit Sub
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex, "#0", False, False, False)

        End Try

        ' Sends everything queued in list_Temp. This runs after a normal finish and after the
        ' outer handler, while early breaks flush and return on their own.
        ProcessDelayed(list_Temp)
    End Sub

End Class
End Namespace
